Imports System.Net
Imports System.Net.Sockets

''' <summary>
''' Runs the client and the stand-in service from their build folders under Mono.
''' </summary>
Friend Module Programs

    Private ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", ".."))

    Friend Const User As String = "assessor"
    Friend Const Password As String = "s3cret"

    Private Function Start(ByVal exe As String, ByVal args As String()) As Process
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(Root, exe) & """ " & String.Join(" ", args.Select(Function(a) """" & a & """")))
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        Return Process.Start(info)
    End Function

    ''' <summary>
    ''' Runs the client to its end and returns what it printed.
    ''' </summary>
    Friend Function RunClient(ParamArray args As String()) As String
        Using client As Process = Start(Path.Combine("src", "bin", "Debug", "net48", "CAMAWSEClient.exe"), args)
            Dim output As String = client.StandardOutput.ReadToEnd()
            client.WaitForExit()
            Return output
        End Using
    End Function

    Friend Function NewFolder() As String
        Return Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "cama-" & Guid.NewGuid().ToString("N"))).FullName
    End Function

    ''' <summary>
    ''' The stand-in service on a free port of this machine, stopped on Dispose.
    ''' </summary>
    Friend Class StandInService
        Implements IDisposable

        Public ReadOnly Url As String
        Private ReadOnly userPassword As String
        Private ReadOnly service As Process

        Public Sub New(ByVal data As String, Optional ByVal userPassword As String = Password)
            Me.userPassword = userPassword
            Dim probe As New TcpListener(IPAddress.Loopback, 0)
            probe.Start()
            Url = String.Format("http://localhost:{0}/CAMA_WSE/Service.asmx", CType(probe.LocalEndpoint, IPEndPoint).Port)
            probe.Stop()
            service = Start(Path.Combine("stubs", "CAMA_WSE_Service", "bin", "Debug", "net48", "CAMA_WSE_Service.exe"),
                            {"-url=" & Url, "-user=" & User, "-password=" & userPassword, "-data=" & data})
            ' It prints its first line once it listens.
            service.StandardOutput.ReadLine()
        End Sub

        ''' <summary>
        ''' Runs a client task against this service as its user.
        ''' </summary>
        Public Function Run(ByVal task As String, ParamArray args As String()) As String
            Return RunClient({task, "-user=" & User, "-password=" & userPassword, "-url=" & Url}.Concat(args).ToArray())
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            service.Kill()
            service.Dispose()
        End Sub
    End Class

End Module
