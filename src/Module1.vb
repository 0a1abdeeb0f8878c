' Command-line client that signs in to a WSE 3 SOAP service with a username token and runs one
' task, chosen by the first argument: a ping, a chunked download of one of two databases into a
' zip file, or an XML query whose result is saved as one file. Main parses key=value switches into
' local strings, checks them, sets up the proxy's credentials, policy and web proxy, then
' dispatches on the task. Every failed check sets one shared error flag, and if the flag is set at
' the end the usage text is printed. Downloaded archives can be extracted with SharpZipLib's
' FastZip, and return codes other than OK are turned into messages by DecodeError.
Imports CAMA_WSE_Client.CAMA_WSE
Imports Microsoft.Web.Services3.Security
Imports Microsoft.Web.Services3.Security.Tokens
Imports Microsoft.Web.Services3.Design
Imports ICSharpCode.SharpZipLib.Zip
Imports System.Web.Services.Protocols
Imports System.Net
Imports System.IO
Imports System.Text

''' <summary>
''' Holds the program's entry point and the return-code-to-message helper; all state lives in locals
''' of Main, so nothing is kept between runs.
''' </summary>
Module Module1

    ''' <summary>
    ''' Runs in three stages: parse and check switches, call the service for the chosen task, then
    ''' print usage if any stage set bParameterError. Exceptions other than authentication faults
    ''' are rethrown with only their message, and nothing catches them here, so they end the
    ''' process.
    ''' </summary>
    Sub Main()

        'create header section
        'write user and pass over to service and get answers
        Dim User As String = ""
        Dim Password As String = ""
        Dim Url As String = ""
        Dim Path As String = ""
        Dim Task As String = ""
        Dim XMLQuery As String = ""
        Dim UncompressPath As String = ""
        Dim bHelp As Boolean = True
        Dim bParameterError As Boolean = False
        Dim sAppName As String
        ' Keeps the text after the last backslash of the running module's full path, so
        ' "C:\tools\client.exe" gives "client.exe". With no backslash, LastIndexOf returns -1, the
        ' start becomes 0 and the whole path is kept.
        sAppName = System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName.Substring(System.Reflection.Assembly.GetExecutingAssembly.GetModules()(0).FullyQualifiedName.LastIndexOf("\") + 1)

        'Get the parameters passed to the application
        If My.Application.CommandLineArgs.Count <> 0 Then

            'This is a set of required values.
            Task = My.Application.CommandLineArgs.Item(0).ToLower

            'Get the parameters.
            For Each sCmd As String In My.Application.CommandLineArgs

                Dim sKey As String = ""
                Dim sValue As String = ""

                ' Arguments without "=", including the task word at position 0, get an empty key
                ' and match no case. Keys are lowercased and values keep their case. Split stops at
                ' the first "=", so "-password=a=b" yields "a=b".
                If sCmd.Contains("=") Then
                    sKey = Split(sCmd, "=")(0).ToLower
                    sValue = Split(sCmd, "=", 2)(1)
                Else
                    sKey = ""
                    sValue = ""
                End If
                ' A repeated switch overwrites the earlier value, but an error flag set by an
                ' earlier empty copy stays set. For example, "-user= -user=bob" still ends in the
                ' usage text.
                Select Case sKey
                    Case "-user"
                        User = sValue
                        If User.Trim.Length <= 0 Then
                            Console.WriteLine("No User was supplied.")
                            bParameterError = True
                        End If
                    Case "-password"
                        Password = sValue
                        If Password.Trim.Length <= 0 Then
                            Console.WriteLine("No Password was supplied.")
                            bParameterError = True
                        End If
                    Case "-url"
                        Url = sValue
                        If Url.Trim.Length <= 0 Then
                            Console.WriteLine("No URL was supplied.")
                            bParameterError = True
                        End If
                    Case "-path"
                        Path = sValue
                        If Path.Trim.Length > 0 Then
                            ' The test is a plain substring match on the lowercased path, so
                            ' "out.zip", "OUT.ZIP" and "out.zip.bak" all pass. Whether the file
                            ' exists is checked later, per task.
                            If Path.Trim.ToLower.Contains(".zip") Then
                                'this is ok.
                            Else
                                Console.WriteLine("Path must contain zip file archive.")
                                bParameterError = True
                            End If
                        Else
                            Console.WriteLine("No Path was supplied.")
                            bParameterError = True
                        End If
                    Case "-uncompress"
                        UncompressPath = sValue
                        If UncompressPath.Trim.Length > 0 Then
                            'this is ok.
                        Else
                            Console.WriteLine("No Uncompress Path was supplied.")
                            bParameterError = True
                        End If
                    Case "-query"
                        XMLQuery = sValue
                        If XMLQuery.Trim.Length > 0 Then
                            ' Like the zip check, this only looks for ".xml" anywhere in the text.
                            ' Whether the file is readable only shows when it is opened in the
                            ' query tasks.
                            If XMLQuery.Trim.ToLower.Contains(".xml") Then
                                'this is ok
                            Else
                                Console.WriteLine("XML query file missing.")
                                bParameterError = True
                            End If
                        Else
                            Console.WriteLine("No Path to Query XML was supplied.")
                            bParameterError = True
                        End If
                End Select
            Next

        Else
            ' No arguments at all goes straight to the usage text, and Task stays empty, so the
            ' check below also fails.
            bParameterError = True
        End If

        ' Only user, password, URL and task are required for every task. Path, query and
        ' uncompress paths are checked inside the tasks that use them, so ping runs without them,
        ' though any of those switches that is given empty or malformed has already set the flag.
        If User.Trim.Length > 0 And Password.Trim.Length > 0 And Url.Trim.Length > 0 And Task.Trim.Length > 0 Then
            'great, all required values are present.
        Else
            Console.WriteLine("Parameters missing in call.")
            bParameterError = True
        End If

        If Not bParameterError Then

            Dim testwse As New ServiceWse
            ' The token carries the password as plain text. The policy below adds WSE 3's
            ' UsernameOverTransportAssertion, the turnkey assertion for sending such a token over
            ' a secured transport such as HTTPS, and the service must accept that assertion.
            Dim Token As New UsernameToken(User, Password, PasswordOption.SendPlainText)
            testwse.SetClientCredential(Token)
            If Url = "" Then
                'dont do anything
                'we should already have the URL.
            Else
                testwse.Url = Url
            End If
            Dim testpolicy As New Policy()
            testpolicy.Assertions.Add(New UsernameOverTransportAssertion())
            testwse.SetPolicy(testpolicy)

            Dim ReturnCode As ReturnCode = Nothing
            ' Uses the system's default web proxy and authenticates to it as the current Windows
            ' user, so the client works behind a proxy without extra switches.
            testwse.Proxy = System.Net.WebRequest.DefaultWebProxy
            testwse.Proxy.Credentials = CredentialCache.DefaultCredentials

            ''allow auto redirection by default!!
            testwse.AllowAutoRedirect = True

            ' Task was already lowercased when read, so "PING" and "ping" take the same branch.
            ' Any other word, including a switch given first such as "-user=bob", falls to Case
            ' Else.
            Select Case Task.ToLower
                Case "ping"
                    Try
                        Dim PingMessage As String = String.Empty
                        ' The call fills PingMessage with the service's reply and reports success
                        ' through its return code, not by throwing.
                        ReturnCode = testwse.Ping(PingMessage)
                        If ReturnCode = CAMA_WSE_Client.CAMA_WSE.ReturnCode.OK Then
                            Console.WriteLine("Ping was successful, Returned message was ""{0}""", PingMessage)
                        Else
                            Console.WriteLine(DecodeError(ReturnCode))
                        End If
                    Catch ex As SoapHeaderException
                        Console.WriteLine("Error: Authentication Failed.")
                    Catch ex As Exception
                        Throw New Exception("Error in call to Ping: " & ex.Message)
                    End Try
                Case "adhoc"
                    'validate the user input.
                    'Check for path
                    If Path.Trim.Length > 0 Then
                        ' Only the parent folder of the target file must exist, because the file
                        ' itself is created below.
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(Path.Trim)) Then
                            'The Path is ok. keep going.
                        Else
                            Console.WriteLine("The specified Path doesn't exist. Path: {0}", Path.Trim)
                            bParameterError = True
                        End If
                    Else
                        Console.WriteLine("The Path and File name were not supplied.")
                        bParameterError = True
                    End If
                    'Check for Uncompress path
                    If UncompressPath.Trim.Length > 0 Then
                        If My.Computer.FileSystem.DirectoryExists(UncompressPath.Trim) Then
                            'It is ok, keep going;
                        Else
                            Console.WriteLine("Uncompress path doesn't exist.")
                            bParameterError = True
                        End If
                    End If
                    If Not bParameterError Then
                        Dim filebytes As Byte() = Nothing
                        Dim nFileSize As Integer
                        Dim nBytesRead As Long
                        ' The counters are handed to every call and come back updated, so the
                        ' service tracks how far the download has gone. nExcessSize starts at -1
                        ' for the first request.
                        Dim nExcessSize As Long = -1
                        Dim msg As FileStream = Nothing
                        Try
                            ' The file is deleted first because it is then opened in Append mode.
                            ' Without the delete, chunks would be appended after the contents of
                            ' an earlier run.
                            If File.Exists(Path.Trim) Then
                                File.Delete(Path.Trim)
                            End If

                            msg = New FileStream(Path.Trim, FileMode.Append, FileAccess.Write)

                            While True
                                ' Each call returns one chunk and updates nExcessSize with what
                                ' the service still has to send. The loop stops once that is zero
                                ' or less, after the last chunk has been written, or at the first
                                ' error code, which is printed and leaves the archive unextracted.
                                ReturnCode = testwse.DownloadAdHoc(nExcessSize, nFileSize, nBytesRead, filebytes)
                                If ReturnCode <> CAMA_WSE_Client.CAMA_WSE.ReturnCode.OK Then
                                    Console.WriteLine(DecodeError(ReturnCode))
                                    ' Leaving the Select from inside the Try still runs Finally,
                                    ' which closes the file. The partly written archive stays on
                                    ' disk and is not extracted.
                                    Exit Select
                                End If
                                ' Only the first nFileSize bytes of the returned array are
                                ' written, so that count must not exceed the array's length or
                                ' Write throws. For example, with replies of 2 MB left, 1 MB left
                                ' and 0 left, three chunks are appended and the loop ends after
                                ' the third.
                                msg.Write(filebytes, 0, nFileSize)
                                msg.Flush()
                                If nExcessSize > 0 Then
                                    'we're not done.
                                Else
                                    Exit While
                                End If
                            End While

                            ' The stream is closed before extraction so that FastZip, which opens
                            ' the archive by path, reads a complete file. Setting msg to Nothing
                            ' makes the Finally block skip a second close.
                            msg.Flush()
                            msg.Close()

                            filebytes = Nothing
                            msg = Nothing

                            If UncompressPath.Trim.Length > 0 Then

                                Dim unZip As New FastZip()
                                ' FastZip reads the saved archive and writes its entries under
                                ' UncompressPath. Failures such as a corrupt zip surface as
                                ' exceptions and are rethrown below with the adhoc prefix.
                                unZip.ExtractZip(Path.Trim, UncompressPath, "")

                            End If


                        Catch ex As SoapHeaderException
                            Console.WriteLine("Error: Authentication Failed.")
                        Catch ex As Exception
                            Throw New Exception("Error in call to adhoc: " & ex.Message)
                        Finally
                            If msg IsNot Nothing Then msg.Close()
                        End Try
                    End If

                ' Same validation, chunked download and optional extraction as adhoc, differing
                ' only in the service method that is called and in the error prefix.
                Case "crs"
                    'validate the user input.
                    'Check for path
                    If Path.Trim.Length > 0 Then
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(Path.Trim)) Then
                            'The Path is ok. keep going.
                        Else
                            Console.WriteLine("The specified Path doesn't exist. Path: {0}", Path.Trim)
                            bParameterError = True
                        End If
                    Else
                        Console.WriteLine("The Path and File name were not supplied.")
                        bParameterError = True
                    End If
                    'Check for Uncompress path
                    If UncompressPath.Trim.Length > 0 Then
                        If My.Computer.FileSystem.DirectoryExists(UncompressPath.Trim) Then
                            'It is ok, keep going;
                        Else
                            Console.WriteLine("Uncompress path doesn't exist.")
                            bParameterError = True
                        End If
                    End If
                    If Not bParameterError Then
                        Dim filebytes As Byte() = Nothing
                        Dim nFileSize As Integer
                        Dim nBytesRead As Long
                        Dim nExcessSize As Long = -1
                        Dim msg As FileStream = Nothing
                        Try
                            If File.Exists(Path.Trim) Then
                                File.Delete(Path.Trim)
                            End If

                            ' Append mode on a freshly deleted file means the file grows only by
                            ' the chunks received in this run.
                            msg = New FileStream(Path.Trim, FileMode.Append, FileAccess.Write)

                            While True
                                ' Same chunked loop as adhoc: append each chunk and stop when
                                ' nExcessSize is zero or less, or at an error code.
                                ReturnCode = testwse.DownloadCRS(nExcessSize, nFileSize, nBytesRead, filebytes)
                                If ReturnCode <> CAMA_WSE_Client.CAMA_WSE.ReturnCode.OK Then
                                    Console.WriteLine(DecodeError(ReturnCode))
                                    ' As in adhoc, an error code leaves a partial file behind, and
                                    ' Finally closes it.
                                    Exit Select
                                End If
                                msg.Write(filebytes, 0, nFileSize)
                                msg.Flush()
                                If nExcessSize > 0 Then
                                    'we're not done.
                                Else
                                    Exit While
                                End If
                            End While

                            msg.Flush()
                            msg.Close()

                            filebytes = Nothing
                            msg = Nothing

                            If UncompressPath.Trim.Length > 0 Then

                                Dim unZip As New FastZip()
                                ' Extraction runs only after the last chunk has been written and
                                ' the stream has been closed above.
                                unZip.ExtractZip(Path.Trim, UncompressPath, "")

                            End If

                        Catch ex As SoapHeaderException
                            Console.WriteLine("Error: Authentication Failed.")
                        Catch ex As Exception
                            Throw New Exception("Error in call to crs: " & ex.Message)
                        Finally
                            If msg IsNot Nothing Then msg.Close()
                        End Try
                    End If

                Case "query"
                    'validate the user input.
                    'Check for path
                    If Path.Trim.Length > 0 Then
                        ' The result file's folder must exist, and the query file's folder is
                        ' checked the same way below. For the query file, only its folder is
                        ' checked here, so a missing file is first noticed when StreamReader
                        ' throws, and that exception is rethrown with the query prefix.
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(Path.Trim)) Then
                            'The Path is ok. keep going.
                        Else
                            Console.WriteLine("The specified Path doesn't exist. Path: {0}", Path.Trim)
                            bParameterError = True
                        End If
                    Else
                        Console.WriteLine("The Path and File name were not supplied.")
                        bParameterError = True
                    End If
                    'Check for the Query XML
                    If XMLQuery.Trim.Length > 0 Then
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(XMLQuery.Trim)) Then
                            'It is ok, keep going;
                        Else
                            Console.WriteLine("The specified XML Path doesn't exist. Path: {0}", XMLQuery.Trim)
                            bParameterError = True
                        End If
                    Else
                        Console.WriteLine("The Path and XML File name were not supplied.")
                        bParameterError = True
                    End If
                    'Check for Uncompress path
                    If UncompressPath.Trim.Length > 0 Then
                        ' Optional, as in the download tasks: the zip is only extracted when a
                        ' folder is given and already exists.
                        If My.Computer.FileSystem.DirectoryExists(UncompressPath.Trim) Then
                            'It is ok, keep going;
                        Else
                            Console.WriteLine("Uncompress path doesn't exist.")
                            bParameterError = True
                        End If
                    End If
                    'if all is good, then run away.
                    If Not bParameterError Then
                        'Strip the XML to Sting
                        Try
                            Dim filebytes As Byte() = Nothing
                            Dim XMLBytes As Byte() = Nothing
                            Dim sr As New StreamReader(XMLQuery.Trim)
                            Dim StrXMLData As String = sr.ReadToEnd
                            sr.Close()
                            ' The query text is sent as Base64 of its ASCII bytes. For example,
                            ' "<q/>" becomes 4 bytes and then "PHEvPg==". Any non-ASCII character
                            ' is replaced with "?" by the ASCII encoder before encoding.
                            XMLBytes = System.Text.Encoding.ASCII.GetBytes(StrXMLData)
                            StrXMLData = System.Convert.ToBase64String(XMLBytes)

                            ' The whole result comes back in one array, not in chunks. Path is
                            ' passed as typed, untrimmed, both here and to WriteAllBytes, which
                            ' replaces any existing file. An error code is printed and nothing
                            ' is written.
                            ReturnCode = testwse.RunQuery(StrXMLData, Path, filebytes)
                            If ReturnCode <> CAMA_WSE_Client.CAMA_WSE.ReturnCode.OK Then
                                Console.WriteLine(DecodeError(ReturnCode))
                                Exit Select
                            End If
                            File.WriteAllBytes(Path, filebytes)

                            If UncompressPath.Trim.Length > 0 Then

                                Dim unZip As New FastZip()
                                ' Extraction reads the trimmed path while the file was written to
                                ' the untrimmed one, so the two match only when Path has no
                                ' surrounding spaces.
                                unZip.ExtractZip(Path.Trim, UncompressPath, "")

                            End If
                        Catch ex As SoapHeaderException
                            Console.WriteLine("Error: Authentication Failed.")
                        Catch ex As Exception
                            Throw New Exception("Error in call to query: " & ex.Message)
                        End Try
                    End If

                ' Identical to query except that it calls RunQuerySH, so any change to argument
                ' checks or encoding should be made in both branches.
                Case "querysh"
                    'validate the user input.
                    'Check for path
                    If Path.Trim.Length > 0 Then
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(Path.Trim)) Then
                            'The Path is ok. keep going.
                        Else
                            Console.WriteLine("The specified Path doesn't exist. Path: {0}", Path.Trim)
                            bParameterError = True
                        End If
                    Else
                        Console.WriteLine("The Path and File name were not supplied.")
                        bParameterError = True
                    End If
                    'Check for the Query XML
                    If XMLQuery.Trim.Length > 0 Then
                        If My.Computer.FileSystem.DirectoryExists(My.Computer.FileSystem.GetParentPath(XMLQuery.Trim)) Then
                            'It is ok, keep going;
                        Else
                            Console.WriteLine("The specified XML Path doesn't exist. Path: {0}", XMLQuery.Trim)
                            bParameterError = True
                        End If
                    Else
                        Console.WriteLine("The Path and XML File name were not supplied.")
                        bParameterError = True
                    End If
                    'Check for Uncompress path
                    If UncompressPath.Trim.Length > 0 Then
                        If My.Computer.FileSystem.DirectoryExists(UncompressPath.Trim) Then
                            'It is ok, keep going;
                        Else
                            Console.WriteLine("Uncompress path doesn't exist.")
                            bParameterError = True
                        End If
                    End If
                    'if all is good, then run away.
                    If Not bParameterError Then
                        'Strip the XML to Sting
                        Try
                            Dim filebytes As Byte() = Nothing
                            Dim XMLBytes As Byte() = Nothing
                            Dim sr As New StreamReader(XMLQuery.Trim)
                            Dim StrXMLData As String = sr.ReadToEnd
                            sr.Close()
                            ' Same ASCII-then-Base64 encoding as the query branch, so the service
                            ' receives both kinds of query in one format.
                            XMLBytes = System.Text.Encoding.ASCII.GetBytes(StrXMLData)
                            StrXMLData = System.Convert.ToBase64String(XMLBytes)

                            ' As with RunQuery, the whole result arrives in one array and no chunk
                            ' counters are involved.
                            ReturnCode = testwse.RunQuerySH(StrXMLData, Path, filebytes)
                            If ReturnCode <> CAMA_WSE_Client.CAMA_WSE.ReturnCode.OK Then
                                Console.WriteLine(DecodeError(ReturnCode))
                                Exit Select
                            End If
                            File.WriteAllBytes(Path, filebytes)

                            If UncompressPath.Trim.Length > 0 Then

                                Dim unZip As New FastZip()
                                unZip.ExtractZip(Path.Trim, UncompressPath, "")

                            End If
                        Catch ex As SoapHeaderException
                            Console.WriteLine("Error: Authentication Failed.")
                        Catch ex As Exception
                            ' Errors from this branch carry the same "Error in call to query"
                            ' prefix as the query branch, so the message alone does not tell the
                            ' two apart.
                            Throw New Exception("Error in call to query: " & ex.Message)
                        End Try
                    End If
                ' An unrecognised task sets the flag, so the usage text follows.
                Case Else
                    Console.WriteLine("Unknown task: {0}", Task)
                    bParameterError = True
            End Select

        End If

        If bParameterError Then
            Console.WriteLine(ControlChars.NewLine)
            Console.WriteLine("This program downloads from the CAMA Webservice.")
            Console.WriteLine(ControlChars.NewLine)
            Console.WriteLine("{0} < ping | adhoc | query | querysh > ", sAppName)
            Console.WriteLine(ControlChars.NewLine)
            Console.WriteLine("{0}ping{0}{0}Gets the status of the CAMA Webservice.", ControlChars.Tab)
            Console.WriteLine("{0}adhoc{0}{0}Downloads CAMA Adhoc database.", ControlChars.Tab)
            Console.WriteLine("{0}crs{0}{0}Downloads CAMA CRS database.", ControlChars.Tab)
            Console.WriteLine("{0}query{0}{0}Executes and retrieves Ad hoc query results from the CAMA Webservice.", ControlChars.Tab)
            Console.WriteLine("{0}querysh{0}{0}Executes and retrieves Sales History Ad hoc query results from the CAMA Webservice.", ControlChars.Tab)
            Console.WriteLine(ControlChars.NewLine)
            Console.WriteLine(ControlChars.NewLine)
            Console.WriteLine("{0}-user=<username>    {0}Orion user name.", ControlChars.Tab)
            Console.WriteLine("{0}-password=<password>{0}Orion password.", ControlChars.Tab)
            Console.WriteLine("{0}-url=<url>          {0}URL to the CAMA Webservice.", ControlChars.Tab)
            Console.WriteLine("{0}-path=<Path>        {0}Path and File name for results to be saved to.  Will overwrite!.", ControlChars.Tab)
            Console.WriteLine("{0}-query=<Path>       {0}Path and File name of the Query XML to be ran.", ControlChars.Tab)
            Console.WriteLine("{0}-uncompress=<Path>  {0}Path of which the contents to be extracted to from the zip file download.", ControlChars.Tab)
        Else
            'got the parameters
        End If

    End Sub

    ''' <summary>
    ''' Maps each known service return code to a user-facing sentence. Callers only pass codes other
    ''' than OK, and Case Else gives a generic message for values not listed here, so the result is
    ''' never empty.
    ''' </summary>
    Public Function DecodeError(ByVal rcReturnCode As CAMA_WSE_Client.CAMA_WSE.ReturnCode) As String

        ' Every branch of the Select below assigns sResult, so this starting value is never what
        ' gets returned.
        Dim sResult As String = vbNullString

        Select Case rcReturnCode
            Case ReturnCode.OK
                sResult = "Everything worked as expected"
            Case ReturnCode.UnknownError
                sResult = "An unknown error occured, if you continue to get this error please contact the Northwind Tax Office"
            Case ReturnCode.ConnectionError
                sResult = "There was a connection error, please try again later"
            Case ReturnCode.DBError
                sResult = "There was a database error, please try again later"
            Case ReturnCode.FileError
                sResult = "There was a problem with the file you uploaded, check the file and try again"
            Case ReturnCode.Missing_Security_Header
                sResult = "There was not a security header with this transmission"
            Case ReturnCode.Missing_Username_Token
                sResult = "The username token was missing from the transmission"
            Case ReturnCode.Password_Type_Invalid
                sResult = "Password types were not the same"
            Case ReturnCode.Username_Password_Invalid
                sResult = "Your username/password combination was invalid"
            Case Else
                sResult = "An Unknown error has occurred"
        End Select

        Return sResult

    End Function


End Module
