' Stand-in for WSE 3.0 (Microsoft.Web.Services3), which no package registry serves: only the
' members that the client calls. When the policy holds a UsernameOverTransportAssertion and a
' UsernameToken was set, every SOAP request carries a WS-Security header with that token.

Imports System.Web.Services.Protocols
Imports System.Xml
Imports Microsoft.Web.Services3.Design
Imports Microsoft.Web.Services3.Security.Tokens

Namespace Microsoft.Web.Services3

    Public Class WebServicesClientProtocol
        Inherits SoapHttpClientProtocol

        Private Const WsseNamespace As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
        Private Const PasswordTextType As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText"

        Private clientToken As UsernameToken
        Private clientPolicy As Policy

        Public Sub SetClientCredential(ByVal token As UsernameToken)
            clientToken = token
        End Sub

        Public Sub SetPolicy(ByVal policy As Policy)
            clientPolicy = policy
        End Sub

        Protected Overrides Function GetWriterForMessage(ByVal message As SoapClientMessage, ByVal bufferSize As Integer) As XmlWriter
            If clientToken IsNot Nothing AndAlso clientPolicy IsNot Nothing AndAlso
                    clientPolicy.Assertions.OfType(Of UsernameOverTransportAssertion)().Any() Then
                message.Headers.Add(New SoapUnknownHeader With {.Element = SecurityHeader(), .MustUnderstand = True})
            End If
            Return MyBase.GetWriterForMessage(message, bufferSize)
        End Function

        ''' <summary>
        ''' wsse:Security holding the client's UsernameToken with its password as plain text.
        ''' </summary>
        Private Function SecurityHeader() As XmlElement
            Dim doc As New XmlDocument()
            Dim security As XmlElement = doc.CreateElement("wsse", "Security", WsseNamespace)
            Dim token As XmlElement = doc.CreateElement("wsse", "UsernameToken", WsseNamespace)
            Dim username As XmlElement = doc.CreateElement("wsse", "Username", WsseNamespace)
            Dim password As XmlElement = doc.CreateElement("wsse", "Password", WsseNamespace)
            username.InnerText = clientToken.Username
            password.InnerText = clientToken.Password
            password.SetAttribute("Type", PasswordTextType)
            token.AppendChild(username)
            token.AppendChild(password)
            security.AppendChild(token)
            Return security
        End Function

    End Class

End Namespace
