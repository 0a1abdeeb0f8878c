' Stand-in for WSE 3.0 (Microsoft.Web.Services3): the policy that the client hands its proxy.

Namespace Microsoft.Web.Services3.Design

    Public Class Policy
        Public ReadOnly Property Assertions As New List(Of Object)
    End Class

    ''' <summary>
    ''' Asks for the UsernameToken to be sent in a WS-Security header; the transport protects it.
    ''' </summary>
    Public Class UsernameOverTransportAssertion
    End Class

End Namespace
