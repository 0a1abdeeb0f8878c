' Client proxy for a SOAP web service with five operations, reached through the Service class,
' which extends SoapHttpClientProtocol. Each operation has a blocking method that passes its
' arguments to Invoke and copies the returned array back into ByRef variables, with element 0
' always the ReturnCode. Each operation also has two Async overloads that call InvokeAsync with a
' callback created on first use. That callback wraps the completion data in an operation-specific
' event args class and raises the matching event. Those event args classes read the same array at
' the same positions and throw from every getter when the call failed or was cancelled. The
' endpoint comes from application settings, and the shadowed Url and UseDefaultCredentials keep
' default credentials that were switched on automatically for a localhost address from carrying
' over to another host.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml.Serialization

Namespace CAMA_WSE
    
    ''' <summary>
    ''' Typed proxy: the blocking methods return the server's ReturnCode directly, while the Async
    ''' methods report only through the *Completed events, so callers using the Async path must
    ''' subscribe before starting a call.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Web.Services.WebServiceBindingAttribute(Name:="ServiceSoap", [Namespace]:="https://www.taxservice.example/Services/CAMA_WSE")>  _
    Public Class Service
        Inherits System.Web.Services.Protocols.SoapHttpClientProtocol
        
        ''' <summary>
        ''' Completion callback for Ping, created by the first PingAsync call and reused by later
        ''' ones; the four fields below do the same for their own operations.
        ''' </summary>
        Private PingOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DownloadCRSOperationCompleted As System.Threading.SendOrPostCallback
        
        Private DownloadAdHocOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunQueryOperationCompleted As System.Threading.SendOrPostCallback
        
        Private RunQuerySHOperationCompleted As System.Threading.SendOrPostCallback
        
        ''' <summary>
        ''' False only while UseDefaultCredentials holds the value the constructor chose for a
        ''' localhost endpoint; any assignment through the public property sets it True and stops
        ''' the Url setter from changing credentials.
        ''' </summary>
        Private useDefaultCredentialsSetExplicitly As Boolean
        
        Public Sub New()
            MyBase.New
            ' Assigning through Me.Url runs the shadowed setter below rather than setting the base
            ' property directly.
            Me.Url = My.MySettings.Default.CAMA_WSE_Client_localhost_Service
            ' Example: a localhost address on port 8080 counts as local and turns default
            ' credentials on, while localhost on port 80 or any other host leaves them as the base
            ' class had them.
            If (Me.IsLocalFileSystemWebService(Me.Url) = true) Then
                ' This goes through the shadowed setter, which sets the flag True, so the next
                ' line must come after it to mark the choice as automatic.
                Me.UseDefaultCredentials = true
                Me.useDefaultCredentialsSetExplicitly = false
            Else
                ' For a non-local endpoint the flag is set True up front, so the Url setter never
                ' clears credentials on later address changes.
                Me.useDefaultCredentialsSetExplicitly = true
            End If
        End Sub
        
        ''' <summary>
        ''' Shadows rather than overrides, so the credential reset below runs only when Url is set
        ''' through a reference typed as Service.
        ''' </summary>
        Public Shadows Property Url() As String
            Get
                Return MyBase.Url
            End Get
            Set
                ' Credentials are cleared only when all three hold: the old address was local, the
                ' credentials were the constructor's automatic choice, and the new address is not
                ' local. Example: moving from localhost:8080 to a remote host clears them; moving
                ' between two local ports keeps them.
                If (((Me.IsLocalFileSystemWebService(MyBase.Url) = true)  _
                            AndAlso (Me.useDefaultCredentialsSetExplicitly = false))  _
                            AndAlso (Me.IsLocalFileSystemWebService(value) = false)) Then
                    ' Writing MyBase directly leaves the flag False, so a later move back to a
                    ' local address does not switch credentials on again.
                    MyBase.UseDefaultCredentials = false
                End If
                MyBase.Url = value
            End Set
        End Property
        
        ''' <summary>
        ''' Shadowed so that any caller assignment, even False, marks the credential choice as
        ''' explicit.
        ''' </summary>
        Public Shadows Property UseDefaultCredentials() As Boolean
            Get
                Return MyBase.UseDefaultCredentials
            End Get
            Set
                MyBase.UseDefaultCredentials = value
                Me.useDefaultCredentialsSetExplicitly = true
            End Set
        End Property
        
        Public Event PingCompleted As PingCompletedEventHandler
        
        Public Event DownloadCRSCompleted As DownloadCRSCompletedEventHandler
        
        Public Event DownloadAdHocCompleted As DownloadAdHocCompletedEventHandler
        
        Public Event RunQueryCompleted As RunQueryCompletedEventHandler
        
        Public Event RunQuerySHCompleted As RunQuerySHCompletedEventHandler
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.taxservice.example/Services/CAMA_WSE/Ping", RequestNamespace:="https://www.taxservice.example/Services/CAMA_WSE", ResponseNamespace:="https://www.taxservice.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function Ping(ByRef ReturnSystemInformation As String) As ReturnCode
            ' The array passed to Invoke must match the parameter order of this method's
            ' signature; in the results array, index 0 is the return value and the ByRef
            ' parameters follow in declaration order.
            Dim results() As Object = Me.Invoke("Ping", New Object() {ReturnSystemInformation})
            ReturnSystemInformation = CType(results(1),String)
            Return CType(results(0),ReturnCode)
        End Function
        
        ''' <summary>
        ''' Passes Nothing as userState, so a call started through this overload cannot be singled
        ''' out by CancelAsync.
        ''' </summary>
        Public Overloads Sub PingAsync(ByVal ReturnSystemInformation As String)
            Me.PingAsync(ReturnSystemInformation, Nothing)
        End Sub
        
        ''' <summary>
        ''' Because ReturnSystemInformation is ByVal here, the server's updated value is available
        ''' only from PingCompletedEventArgs.ReturnSystemInformation.
        ''' </summary>
        Public Overloads Sub PingAsync(ByVal ReturnSystemInformation As String, ByVal userState As Object)
            If (Me.PingOperationCompleted Is Nothing) Then
                Me.PingOperationCompleted = AddressOf Me.OnPingOperationCompleted
            End If
            Me.InvokeAsync("Ping", New Object() {ReturnSystemInformation}, Me.PingOperationCompleted, userState)
        End Sub
        
        Private Sub OnPingOperationCompleted(ByVal arg As Object)
            ' With no PingCompleted handler attached, the completion, including any error, is
            ' dropped without notice.
            If (Not (Me.PingCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                ' On failure Results may hold nothing usable; the event args getters throw before
                ' indexing it, so handlers should check Error or Cancelled first.
                RaiseEvent PingCompleted(Me, New PingCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.taxservice.example/Services/CAMA_WSE/DownloadCRS", RequestNamespace:="https://www.taxservice.example/Services/CAMA_WSE", ResponseNamespace:="https://www.taxservice.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadCRS(ByRef lDataToRead As Long, ByRef iLen As Integer, ByRef lOffset As Long, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef CRSZip() As Byte) As ReturnCode
            ' Argument order here fixes the result positions: lDataToRead at 1, iLen at 2, lOffset
            ' at 3, CRSZip at 4.
            Dim results() As Object = Me.Invoke("DownloadCRS", New Object() {lDataToRead, iLen, lOffset, CRSZip})
            lDataToRead = CType(results(1),Long)
            iLen = CType(results(2),Integer)
            lOffset = CType(results(3),Long)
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
            ' The values are sent as they stand; the server's replacements reach the caller only
            ' through the DownloadCRSCompletedEventArgs properties, which read the same positions.
            Me.InvokeAsync("DownloadCRS", New Object() {lDataToRead, iLen, lOffset, CRSZip}, Me.DownloadCRSOperationCompleted, userState)
        End Sub
        
        Private Sub OnDownloadCRSOperationCompleted(ByVal arg As Object)
            ' Without a DownloadCRSCompleted subscriber the outcome of the asynchronous call is
            ' discarded.
            If (Not (Me.DownloadCRSCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DownloadCRSCompleted(Me, New DownloadCRSCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.taxservice.example/Services/CAMA_WSE/DownloadAdHoc", RequestNamespace:="https://www.taxservice.example/Services/CAMA_WSE", ResponseNamespace:="https://www.taxservice.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function DownloadAdHoc(ByRef lDataToRead As Long, ByRef iLen As Integer, ByRef lOffset As Long, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef AdHocZip() As Byte) As ReturnCode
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
            ' Like DownloadCRSAsync, updated values come back only in
            ' DownloadAdHocCompletedEventArgs.
            Me.InvokeAsync("DownloadAdHoc", New Object() {lDataToRead, iLen, lOffset, AdHocZip}, Me.DownloadAdHocOperationCompleted, userState)
        End Sub
        
        Private Sub OnDownloadAdHocOperationCompleted(ByVal arg As Object)
            If (Not (Me.DownloadAdHocCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent DownloadAdHocCompleted(Me, New DownloadAdHocCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.taxservice.example/Services/CAMA_WSE/RunQuery", RequestNamespace:="https://www.taxservice.example/Services/CAMA_WSE", ResponseNamespace:="https://www.taxservice.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunQuery(ByVal QueryXML As String, ByVal FileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef QueryResultZip() As Byte) As ReturnCode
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
            ' The reply bytes are available only from RunQueryCompletedEventArgs.QueryResultZip.
            Me.InvokeAsync("RunQuery", New Object() {QueryXML, FileName, QueryResultZip}, Me.RunQueryOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunQueryOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunQueryCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunQueryCompleted(Me, New RunQueryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        <System.Web.Services.Protocols.SoapDocumentMethodAttribute("https://www.taxservice.example/Services/CAMA_WSE/RunQuerySH", RequestNamespace:="https://www.taxservice.example/Services/CAMA_WSE", ResponseNamespace:="https://www.taxservice.example/Services/CAMA_WSE", Use:=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle:=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)>  _
        Public Function RunQuerySH(ByVal QueryXML As String, ByVal FileName As String, <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary")> ByRef QueryResultZip() As Byte) As ReturnCode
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
            ' The reply bytes are available only from RunQuerySHCompletedEventArgs.QueryResultZip.
            Me.InvokeAsync("RunQuerySH", New Object() {QueryXML, FileName, QueryResultZip}, Me.RunQuerySHOperationCompleted, userState)
        End Sub
        
        Private Sub OnRunQuerySHOperationCompleted(ByVal arg As Object)
            If (Not (Me.RunQuerySHCompletedEvent) Is Nothing) Then
                Dim invokeArgs As System.Web.Services.Protocols.InvokeCompletedEventArgs = CType(arg,System.Web.Services.Protocols.InvokeCompletedEventArgs)
                RaiseEvent RunQuerySHCompleted(Me, New RunQuerySHCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState))
            End If
        End Sub
        
        ''' <summary>
        ''' Cancels the pending Async call started with this same userState object; the matching
        ''' Completed event then reports Cancelled and its getters throw.
        ''' </summary>
        Public Shadows Sub CancelAsync(ByVal userState As Object)
            MyBase.CancelAsync(userState)
        End Sub
        
        ''' <summary>
        ''' Treats an address as local only when the host is localhost, compared without regard to
        ''' case, and the port is 1024 or above; a numeric loopback address does not match. A
        ''' Nothing or empty address returns False, and a relative or malformed one makes the Uri
        ''' constructor throw.
        ''' </summary>
        Private Function IsLocalFileSystemWebService(ByVal url As String) As Boolean
            If ((url Is Nothing)  _
                        OrElse (url Is String.Empty)) Then
                Return false
            End If
            Dim wsUri As System.Uri = New System.Uri(url)
            If ((wsUri.Port >= 1024)  _
                        AndAlso (String.Compare(wsUri.Host, "localHost", System.StringComparison.OrdinalIgnoreCase) = 0)) Then
                Return true
            End If
            Return false
        End Function
    End Class
    
    ''' <summary>
    ''' Completion data for PingAsync; the same pattern repeats in the four classes below.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class PingCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        ''' <summary>
        ''' The Results array from InvokeCompletedEventArgs, laid out as in the blocking Ping
        ''' method: ReturnCode at 0, ReturnSystemInformation at 1.
        ''' </summary>
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ReturnCode
            Get
                ' Throws if the call raised an error or was cancelled, so a result is only ever
                ' read from a completed call.
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReturnCode)
            End Get
        End Property
        
        Public ReadOnly Property ReturnSystemInformation() As String
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),String)
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for DownloadCRSAsync, holding the same five-slot array that DownloadCRS
    ''' reads.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownloadCRSCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ReturnCode
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReturnCode)
            End Get
        End Property
        
        ''' <summary>
        ''' Index 1, matching the blocking method; the positions of the five getters must stay in
        ''' step with the argument order used in DownloadCRSAsync.
        ''' </summary>
        Public ReadOnly Property lDataToRead() As Long
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Long)
            End Get
        End Property
        
        Public ReadOnly Property iLen() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),Integer)
            End Get
        End Property
        
        Public ReadOnly Property lOffset() As Long
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(3),Long)
            End Get
        End Property
        
        ''' <summary>
        ''' Index 4: the byte array decoded from the base64 reply element.
        ''' </summary>
        Public ReadOnly Property CRSZip() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(4),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for DownloadAdHocAsync, using the DownloadCRS layout with AdHocZip in slot
    ''' 4.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class DownloadAdHocCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ReturnCode
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReturnCode)
            End Get
        End Property
        
        Public ReadOnly Property lDataToRead() As Long
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Long)
            End Get
        End Property
        
        Public ReadOnly Property iLen() As Integer
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(2),Integer)
            End Get
        End Property
        
        Public ReadOnly Property lOffset() As Long
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(3),Long)
            End Get
        End Property
        
        ''' <summary>
        ''' Index 4, as read by the blocking DownloadAdHoc.
        ''' </summary>
        Public ReadOnly Property AdHocZip() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(4),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for RunQueryAsync: ReturnCode at 0, QueryResultZip at 1.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RunQueryCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ReturnCode
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReturnCode)
            End Get
        End Property
        
        Public ReadOnly Property QueryResultZip() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Completion data for RunQuerySHAsync, with the same two-slot layout as
    ''' RunQueryCompletedEventArgs.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433"),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code")>  _
    Public Class RunQuerySHCompletedEventArgs
        Inherits System.ComponentModel.AsyncCompletedEventArgs
        
        Private results() As Object
        
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub
        
        Public ReadOnly Property Result() As ReturnCode
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(0),ReturnCode)
            End Get
        End Property
        
        Public ReadOnly Property QueryResultZip() As Byte()
            Get
                Me.RaiseExceptionIfNecessary
                Return CType(Me.results(1),Byte())
            End Get
        End Property
    End Class
    
    ''' <summary>
    ''' Handler shape for Service.PingCompleted; sender is the Service instance that raised it.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub PingCompletedEventHandler(ByVal sender As Object, ByVal e As PingCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub DownloadCRSCompletedEventHandler(ByVal sender As Object, ByVal e As DownloadCRSCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub DownloadAdHocCompletedEventHandler(ByVal sender As Object, ByVal e As DownloadAdHocCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub RunQueryCompletedEventHandler(ByVal sender As Object, ByVal e As RunQueryCompletedEventArgs)
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.1433")>  _
    Public Delegate Sub RunQuerySHCompletedEventHandler(ByVal sender As Object, ByVal e As RunQuerySHCompletedEventArgs)
    
    ''' <summary>
    ''' Status returned by every operation. No explicit values are given, so OK is 0 and each later
    ''' member is one higher, up to UnknownError at 8. XmlSerializer writes and reads these by name,
    ''' so renaming a member breaks matching with the server's replies.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "2.0.50727.1433"),  _
     System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="https://www.taxservice.example/Services/CAMA_WSE")>  _
    Public Enum ReturnCode
        
        ''' <summary>
        ''' Only OK signals success; every other member is a server-reported failure returned
        ''' without an exception being thrown.
        ''' </summary>
        OK
        
        DBError
        
        ConnectionError
        
        FileError
        
        Missing_Security_Header
        
        Missing_Username_Token
        
        Password_Type_Invalid
        
        Username_Password_Invalid
        
        UnknownError
    End Enum
End Namespace
