' Stand-in for the CAMA web service, which can't be had here: a small SOAP 1.1 server on
' HttpListener that answers the operations of the client's proxy (ServiceWse) from a data folder.
'   CAMA_WSE_Service.exe -url=<url> -user=<name> -password=<password> -data=<folder>
' It serves until it is stopped.

Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Xml
Imports System.Xml.XPath
Imports ICSharpCode.SharpZipLib.Zip

Module Service

    Private Const SoapNamespace As String = "http://schemas.xmlsoap.org/soap/envelope/"
    Private Const WsseNamespace As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-wssecurity-secext-1.0.xsd"
    Private Const PasswordTextType As String = "http://docs.oasis-open.org/wss/2004/01/oasis-200401-wss-username-token-profile-1.0#PasswordText"

    ''' <summary>
    ''' Downloads are sent in chunks of at most this many bytes.
    ''' </summary>
    Private Const ChunkSize As Integer = 4096

    ''' <summary>
    ''' The ByRef parameters of each operation, in the order that the proxy reads them back.
    ''' </summary>
    Private ReadOnly OutParameters As New Dictionary(Of String, String()) From {
        {"Ping", {"ReturnSystemInformation"}},
        {"DownloadAdHoc", {"lDataToRead", "iLen", "lOffset", "AdHocZip"}},
        {"DownloadCRS", {"lDataToRead", "iLen", "lOffset", "CRSZip"}},
        {"RunQuery", {"QueryResultZip"}},
        {"RunQuerySH", {"QueryResultZip"}}
    }

    Private ReadOnly DataSets As String() = {"adhoc", "crs", "adhoc.xml", "saleshistory.xml"}

    Private User As String
    Private Password As String
    Private DataFolder As String

    Function Main(ByVal args As String()) As Integer
        Dim settings As New Dictionary(Of String, String)
        For Each arg As String In args
            If arg.Contains("=") Then
                settings(arg.Substring(0, arg.IndexOf("=")).ToLower) = arg.Substring(arg.IndexOf("=") + 1)
            End If
        Next
        If Not ({"-url", "-user", "-password", "-data"}.All(Function(key) settings.ContainsKey(key))) Then
            Console.WriteLine("CAMA_WSE_Service -url=<url> -user=<name> -password=<password> -data=<folder>")
            Return 1
        End If
        User = settings("-user")
        Password = settings("-password")
        DataFolder = Path.GetFullPath(settings("-data"))

        Dim listener As New HttpListener()
        listener.Prefixes.Add(settings("-url").TrimEnd("/"c) & "/")
        listener.Start()
        Console.WriteLine("Serving {0} from {1}", settings("-url"), DataFolder)
        While True
            Handle(listener.GetContext())
        End While
        Return 0
    End Function

    Private Sub Handle(ByVal context As HttpListenerContext)
        Try
            Dim request As New XmlDocument()
            request.Load(context.Request.InputStream)
            Dim ns As New XmlNamespaceManager(request.NameTable)
            ns.AddNamespace("soap", SoapNamespace)
            ns.AddNamespace("wsse", WsseNamespace)
            Dim operation As XmlElement = request.SelectSingleNode("/soap:Envelope/soap:Body/*", ns)

            ' Each ByRef parameter goes back as it came unless the operation sets it.
            Dim results As New Dictionary(Of String, String)
            For Each name As String In OutParameters(operation.LocalName)
                results(name) = Parameter(operation, name)
            Next

            Dim code As String
            Dim token As XmlElement = request.SelectSingleNode("/soap:Envelope/soap:Header/wsse:Security/wsse:UsernameToken", ns)
            If request.SelectSingleNode("/soap:Envelope/soap:Header/wsse:Security", ns) Is Nothing Then
                code = "Missing_Security_Header"
            ElseIf token Is Nothing Then
                code = "Missing_Username_Token"
            ElseIf token.SelectSingleNode("wsse:Password/@Type", ns)?.Value <> PasswordTextType Then
                code = "Password_Type_Invalid"
            ElseIf token.SelectSingleNode("wsse:Username", ns)?.InnerText <> User OrElse
                    token.SelectSingleNode("wsse:Password", ns)?.InnerText <> Password Then
                WriteFault(context, "soap:Client", "The security token could not be authenticated or authorized")
                Return
            Else
                code = Run(operation, results)
            End If

            WriteEnvelope(context, 200,
                Sub(writer)
                    writer.WriteStartElement(operation.LocalName & "Response", operation.NamespaceURI)
                    writer.WriteElementString(operation.LocalName & "Result", operation.NamespaceURI, code)
                    For Each name As String In OutParameters(operation.LocalName)
                        writer.WriteElementString(name, operation.NamespaceURI, results(name))
                    Next
                    writer.WriteEndElement()
                End Sub)
        Catch ex As Exception
            Console.WriteLine(ex)
            WriteFault(context, "soap:Server", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Carries out an authenticated call, sets its ByRef results and returns its ReturnCode name.
    ''' </summary>
    Private Function Run(ByVal operation As XmlElement, ByVal results As Dictionary(Of String, String)) As String
        Select Case operation.LocalName
            Case "Ping"
                If Not Directory.Exists(DataFolder) Then Return "DBError"
                Dim found As IEnumerable(Of String) = DataSets.Where(Function(name) File.Exists(Path.Combine(DataFolder, name)) OrElse Directory.Exists(Path.Combine(DataFolder, name)))
                results("ReturnSystemInformation") = String.Format("CAMA_WSE stand-in for {0}, data sets: {1}", User, String.Join(", ", found))
                Return "OK"
            Case "DownloadAdHoc"
                Return Download(Path.Combine(DataFolder, "adhoc"), "AdHocZip", results)
            Case "DownloadCRS"
                Return Download(Path.Combine(DataFolder, "crs"), "CRSZip", results)
            Case "RunQuery"
                Return RunQuery(operation, Path.Combine(DataFolder, "adhoc.xml"), results)
            Case Else
                Return RunQuery(operation, Path.Combine(DataFolder, "saleshistory.xml"), results)
        End Select
    End Function

    ''' <summary>
    ''' Sends the chunk of the folder's zip archive that starts at lOffset.
    ''' </summary>
    Private Function Download(ByVal folder As String, ByVal zipName As String, ByVal results As Dictionary(Of String, String)) As String
        If Not Directory.Exists(folder) Then Return "DBError"
        Dim archive As Byte()
        Using buffer As New MemoryStream()
            Call New FastZip().CreateZip(buffer, folder, True, CStr(Nothing), CStr(Nothing))
            archive = buffer.ToArray()
        End Using
        Dim offset As Long = CLng(results("lOffset"))
        Dim length As Integer = CInt(Math.Min(ChunkSize, archive.Length - offset))
        results(zipName) = Convert.ToBase64String(archive, CInt(offset), length)
        results("iLen") = length.ToString()
        results("lOffset") = (offset + length).ToString()
        results("lDataToRead") = (archive.Length - offset - length).ToString()
        Return "OK"
    End Function

    ''' <summary>
    ''' Evaluates the XPath held by the query's root element against the data file and returns the
    ''' selected nodes in a zip archive with one entry named after FileName.
    ''' </summary>
    Private Function RunQuery(ByVal operation As XmlElement, ByVal dataFile As String, ByVal results As Dictionary(Of String, String)) As String
        If Not File.Exists(dataFile) Then Return "DBError"
        Dim data As New XmlDocument()
        data.Load(dataFile)
        Dim selected As XmlNodeList
        Try
            Dim query As New XmlDocument()
            query.LoadXml(Encoding.ASCII.GetString(Convert.FromBase64String(Parameter(operation, "QueryXML"))))
            selected = data.SelectNodes(query.DocumentElement.InnerText)
        Catch ex As Exception When TypeOf ex Is XmlException OrElse TypeOf ex Is XPathException
            Return "FileError"
        End Try

        Dim answer As New XmlDocument()
        answer.AppendChild(answer.CreateElement("Results"))
        For Each node As XmlNode In selected
            answer.DocumentElement.AppendChild(answer.ImportNode(node, True))
        Next
        Using buffer As New MemoryStream()
            Using zip As New ZipOutputStream(buffer)
                zip.PutNextEntry(New ZipEntry(Path.GetFileNameWithoutExtension(Parameter(operation, "FileName")) & ".xml"))
                answer.Save(zip)
            End Using
            results("QueryResultZip") = Convert.ToBase64String(buffer.ToArray())
        End Using
        Return "OK"
    End Function

    Private Function Parameter(ByVal operation As XmlElement, ByVal name As String) As String
        Return If(operation.Item(name, operation.NamespaceURI)?.InnerText, "")
    End Function

    Private Sub WriteFault(ByVal context As HttpListenerContext, ByVal faultCode As String, ByVal faultString As String)
        WriteEnvelope(context, 500,
            Sub(writer)
                writer.WriteStartElement("soap", "Fault", SoapNamespace)
                writer.WriteElementString("faultcode", faultCode)
                writer.WriteElementString("faultstring", faultString)
                writer.WriteEndElement()
            End Sub)
    End Sub

    Private Sub WriteEnvelope(ByVal context As HttpListenerContext, ByVal status As Integer, ByVal writeBody As Action(Of XmlWriter))
        context.Response.StatusCode = status
        context.Response.ContentType = "text/xml; charset=utf-8"
        Using writer As XmlWriter = XmlWriter.Create(context.Response.OutputStream, New XmlWriterSettings With {.Encoding = New UTF8Encoding(False)})
            writer.WriteStartElement("soap", "Envelope", SoapNamespace)
            writer.WriteStartElement("soap", "Body", SoapNamespace)
            writeBody(writer)
        End Using
        context.Response.Close()
    End Sub

End Module
