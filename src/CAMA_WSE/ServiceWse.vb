' Client proxy for a SOAP web service with five operations: Ping, DownloadCRS, DownloadAdHoc,
' RunQuery and RunQuerySH. Each operation has a blocking call, two async overloads and a private
' completion handler. The blocking call reads the service's ByRef outputs back from the results
' array. The async path hands a lazily created callback to InvokeAsync, and that callback raises
' the matching public event. The constructor, Url and UseDefaultCredentials share one flag so that
' Windows credentials stay on only for a local development endpoint the caller never configured by
' hand.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization


Namespace CAMA_WSE
    
    ''' <summary>
    ''' The binding attribute names the SOAP binding and namespace that every operation below is
    ''' sent under. The class inherits its transport and the Invoke and InvokeAsync plumbing from
    ''' the base protocol class.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="https://www.countydata.example/Services/CAMA_WSE"),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class ServiceWse
        Inherits Microsoft.Web.Services3.WebServicesClientProtocol
        
        ''' <summary>
        ''' Each of these five callbacks stays Nothing until its operation's first async call, then
        ''' is reused for every later call of that operation.
        ''' </summary>
        Private PingOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DownloadCRSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DownloadAdHocOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunQueryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunQuerySHOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' True once the caller has chosen credentials, or when the starting URL is not local.
        ''' While it is false, moving Url away from localhost turns default credentials back off.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' The endpoint comes from application settings, so the same build can point at a
            ' different server without code changes.
            Me.Url = Global.CAMA_WSE_Client.My.MySettings.Default.CAMA_WSE_Client_localhost_Service
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' Assigning through the shadowed property also sets the flag to True, so the next
                ' line must run after it to mark this choice as automatic rather than explicit.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Default credentials are turned off only when all three hold: the old URL is
                ' local, the credentials were enabled automatically, and the new URL is not local.
                ' Example: moving from localhost:8080 to a remote host clears them, but not if the
                ' caller had set UseDefaultCredentials.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writing to MyBase rather than Me keeps the flag unchanged, so the switch-off
                    ' still counts as automatic.
                    MyBase.UseDefaultCredentials = false
                End If
                ' The local check above reads MyBase.Url, so the old address must still be in
                ' place when it runs and is replaced only here.
                MyBase.Url = value
            End Set
        End Property
        
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                ' Any assignment by the caller, even one that keeps the current value, stops Url
                ' changes from overriding it afterwards.
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event PingCompleted As PingCompletedEventHandler
        
        Public Event DownloadCRSCompleted As DownloadCRSCompletedEventHandler
        
        Public Event DownloadAdHocCompleted As DownloadAdHocCompletedEventHandler
        
        Public Event RunQueryCompleted As RunQueryCompletedEventHandler
        
        Public Event RunQuerySHCompleted As RunQuerySHCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.countydata.example/Services/CAMA_WSE/Ping", RequestNamespace:="https://www.countydata.example/Services/CAMA_WSE", ResponseNamespace:="https://www.countydata.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ping(ByRef ReturnSystemInformation As String) As ReturnCode
            ' The request carries the current value of the ByRef argument. In the reply,
            ' results(0) is the return code and results(1) is the updated string.
            Dim results() As Object = Me.Invoke("Ping", New Object() {ReturnSystemInformation})
            ReturnSystemInformation = CType(results(1),String)
            ' The return code is cast directly, so a reply that lacks it or has a different type
            ' throws here instead of returning a default.
            Return CType(results(0),ReturnCode)
        End Function
        
        ''' <summary>
        ''' Passing Nothing as the state means this call cannot be singled out later by CancelAsync
        ''' with a state object.
        ''' </summary>
        Public Overloads Sub PingAsync(ByVal ReturnSystemInformation As String)
            Me.PingAsync(ReturnSystemInformation, Nothing)
        End Sub
        
        Public Overloads Sub PingAsync(ByVal ReturnSystemInformation As String, ByVal userState As Object)
            If (Me.PingOperationCompleted Is Nothing) Then
                Me.PingOperationCompleted = AddressOf Me.OnPingOperationCompleted
            End If
            ' The argument is passed ByVal here, so the service's updated string is not written
            ' back and is available only through the PingCompleted event arguments.
            Me.InvokeAsync("Ping", New Object() {ReturnSystemInformation}, Me.PingOperationCompleted, userState)
        End Sub
        
        Private Sub OnPingOperationCompleted(ByVal arg As Object)
            ' PingCompletedEvent is the delegate field VB keeps behind the PingCompleted event. It
            ' is Nothing when no handler is attached, and then the result is dropped without
            ' building event arguments.
            If (Not (Me.PingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' The raw results array, error, cancel flag and user state are passed on
                ' unchanged. Any failure reaches the handler through Error rather than being
                ' thrown here.
                RaiseEvent PingCompleted(Me, New PingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.countydata.example/Services/CAMA_WSE/DownloadCRS", RequestNamespace:="https://www.countydata.example/Services/CAMA_WSE", ResponseNamespace:="https://www.countydata.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadCRS(ByRef lDataToRead As Long, ByRef iLen As Integer, ByRef lOffset As Long, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef CRSZip() As Byte) As ReturnCode
            ' The four ByRef arguments go out in declaration order, and the reply mirrors them
            ' after the return code: results(1) to results(4) hold lDataToRead, iLen, lOffset and
            ' CRSZip.
            Dim results() As Object = Me.Invoke("DownloadCRS", New Object() {lDataToRead, iLen, lOffset, CRSZip})
            lDataToRead = CType(results(1),Long)
            iLen = CType(results(2),Integer)
            lOffset = CType(results(3),Long)
            ' The byte array crosses the wire as base64 text, as the XmlElement attribute on the
            ' parameter declares. Here it is taken back already decoded.
            CRSZip = CType(results(4),Byte())
            Return CType(results(0),ReturnCode)
        End Function
        
        Public Overloads Sub DownloadCRSAsync(ByVal lDataToRead As Long, ByVal iLen As Integer, ByVal lOffset As Long, ByVal CRSZip() As Byte)
            Me.DownloadCRSAsync(lDataToRead, iLen, lOffset, CRSZip, Nothing)
        End Sub
        
        Public Overloads Sub DownloadCRSAsync(ByVal lDataToRead As Long, ByVal iLen As Integer, ByVal lOffset As Long, ByVal CRSZip() As Byte, ByVal userState As Object)
            If (Me.DownloadCRSOperationCompleted Is Nothing) Then
                Me.DownloadCRSOperationCompleted = AddressOf Me.OnDownloadCRSOperationCompleted
            End If
            ' The async form sends the same four values, but none of them is updated in place.
            ' Callers read the new offset and data from the completed event's results.
            Me.InvokeAsync("DownloadCRS", New Object() {lDataToRead, iLen, lOffset, CRSZip}, Me.DownloadCRSOperationCompleted, userState)
        End Sub
        
        Private Sub OnDownloadCRSOperationCompleted(ByVal arg As Object)
            If (Not (Me.DownloadCRSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DownloadCRSCompleted(Me, New DownloadCRSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.countydata.example/Services/CAMA_WSE/DownloadAdHoc", RequestNamespace:="https://www.countydata.example/Services/CAMA_WSE", ResponseNamespace:="https://www.countydata.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadAdHoc(ByRef lDataToRead As Long, ByRef iLen As Integer, ByRef lOffset As Long, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef AdHocZip() As Byte) As ReturnCode
            ' Same layout as DownloadCRS: the return code comes first, followed by the four ByRef
            ' values in parameter order.
            Dim results() As Object = Me.Invoke("DownloadAdHoc", New Object() {lDataToRead, iLen, lOffset, AdHocZip})
            lDataToRead = CType(results(1),Long)
            iLen = CType(results(2),Integer)
            lOffset = CType(results(3),Long)
            AdHocZip = CType(results(4),Byte())
            Return CType(results(0),ReturnCode)
        End Function
        
        Public Overloads Sub DownloadAdHocAsync(ByVal lDataToRead As Long, ByVal iLen As Integer, ByVal lOffset As Long, ByVal AdHocZip() As Byte)
            Me.DownloadAdHocAsync(lDataToRead, iLen, lOffset, AdHocZip, Nothing)
        End Sub
        
        Public Overloads Sub DownloadAdHocAsync(ByVal lDataToRead As Long, ByVal iLen As Integer, ByVal lOffset As Long, ByVal AdHocZip() As Byte, ByVal userState As Object)
            If (Me.DownloadAdHocOperationCompleted Is Nothing) Then
                Me.DownloadAdHocOperationCompleted = AddressOf Me.OnDownloadAdHocOperationCompleted
            End If
            Me.InvokeAsync("DownloadAdHoc", New Object() {lDataToRead, iLen, lOffset, AdHocZip}, Me.DownloadAdHocOperationCompleted, userState)
        End Sub
        
        Private Sub OnDownloadAdHocOperationCompleted(ByVal arg As Object)
            If (Not (Me.DownloadAdHocCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DownloadAdHocCompleted(Me, New DownloadAdHocCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.countydata.example/Services/CAMA_WSE/RunQuery", RequestNamespace:="https://www.countydata.example/Services/CAMA_WSE", ResponseNamespace:="https://www.countydata.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunQuery(ByVal QueryXML As String, ByVal FileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef QueryResultZip() As Byte) As ReturnCode
            ' QueryXML and FileName are input only, so only the zip array comes back, as
            ' results(1).
            Dim results() As Object = Me.Invoke("RunQuery", New Object() {QueryXML, FileName, QueryResultZip})
            QueryResultZip = CType(results(1),Byte())
            Return CType(results(0),ReturnCode)
        End Function
        
        Public Overloads Sub RunQueryAsync(ByVal QueryXML As String, ByVal FileName As String, ByVal QueryResultZip() As Byte)
            Me.RunQueryAsync(QueryXML, FileName, QueryResultZip, Nothing)
        End Sub
        
        Public Overloads Sub RunQueryAsync(ByVal QueryXML As String, ByVal FileName As String, ByVal QueryResultZip() As Byte, ByVal userState As Object)
            If (Me.RunQueryOperationCompleted Is Nothing) Then
                Me.RunQueryOperationCompleted = AddressOf Me.OnRunQueryOperationCompleted
            End If
            ' The QueryResultZip array is sent with the request even though the async caller never
            ' sees it updated. The reply bytes arrive only in RunQueryCompleted.
            Me.InvokeAsync("RunQuery", New Object() {QueryXML, FileName, QueryResultZip}, Me.RunQueryOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunQueryOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunQueryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunQueryCompleted(Me, New RunQueryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.countydata.example/Services/CAMA_WSE/RunQuerySH", RequestNamespace:="https://www.countydata.example/Services/CAMA_WSE", ResponseNamespace:="https://www.countydata.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunQuerySH(ByVal QueryXML As String, ByVal FileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef QueryResultZip() As Byte) As ReturnCode
            ' Uses the same argument and result layout as RunQuery, but is sent under the
            ' RunQuerySH SOAP action.
            Dim results() As Object = Me.Invoke("RunQuerySH", New Object() {QueryXML, FileName, QueryResultZip})
            QueryResultZip = CType(results(1),Byte())
            Return CType(results(0),ReturnCode)
        End Function
        
        Public Overloads Sub RunQuerySHAsync(ByVal QueryXML As String, ByVal FileName As String, ByVal QueryResultZip() As Byte)
            Me.RunQuerySHAsync(QueryXML, FileName, QueryResultZip, Nothing)
        End Sub
        
        Public Overloads Sub RunQuerySHAsync(ByVal QueryXML As String, ByVal FileName As String, ByVal QueryResultZip() As Byte, ByVal userState As Object)
            If (Me.RunQuerySHOperationCompleted Is Nothing) Then
                Me.RunQuerySHOperationCompleted = AddressOf Me.OnRunQuerySHOperationCompleted
            End If
            ' Follows the same async pattern as RunQueryAsync, with its own callback field and
            ' event, so completions of the two query kinds never cross.
            Me.InvokeAsync("RunQuerySH", New Object() {QueryXML, FileName, QueryResultZip}, Me.RunQuerySHOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunQuerySHOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunQuerySHCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunQuerySHCompleted(Me, New RunQuerySHCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Passes through to the base class, which cancels a pending async call started with the
        ''' same userState object.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats an endpoint as local only when its host is localhost, in any letter case, and its
        ''' port is at least 1024. Example: a localhost URL on port 8080 gives True, while one on
        ''' the default port 80 gives False.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            ' A relative or malformed URL makes the Uri constructor throw, so both the constructor
            ' and the Url setter can fail on such a value.
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
End Namespace
