''' <summary>
''' Runs the client with missing or malformed command-line values and checks only what it prints.
''' Every error must be followed by the usage text, which the tests recognise by its opening
''' sentence.
''' </summary>
Public Class ArgumentTests

    <Fact>
    Public Sub NoArgumentsPrintsTheUsage()
        Dim output As String = RunClient()

        Assert.Contains("Parameters missing in call.", output)
        Assert.Contains("This program downloads from the CAMA Webservice.", output)
        Assert.Contains("-url=<url>", output)
    End Sub

    <Fact>
    Public Sub MalformedValuesPrintTheirMessageAndTheUsage()
        ' All four required keys are given, so "Parameters missing" must not appear. The path
        ' lacks a zip extension and the query file is taken to be absent, so two value messages
        ' come out of one run.
        Dim output As String = RunClient("adhoc", "-user=u", "-password=p", "-url=http://localhost:1/", "-path=/tmp/result.txt", "-query=/tmp/query.txt")

        Assert.Contains("Path must contain zip file archive.", output)
        Assert.Contains("XML query file missing.", output)
        Assert.DoesNotContain("Parameters missing in call.", output)
        Assert.Contains("This program downloads from the CAMA Webservice.", output)
    End Sub

    <Fact>
    Public Sub MissingFoldersAreReportedBeforeAnyCall()
        Dim folder As String = NewFolder()
        Dim missing As String = Path.Combine(folder, "missing")

        ' The archive's folder and the uncompress folder are the same folder, which is never
        ' created, so both path checks fail in one run.
        Dim output As String = RunClient("crs", "-user=u", "-password=p", "-url=http://localhost:1/", "-path=" & Path.Combine(missing, "crs.zip"), "-uncompress=" & missing)

        Assert.Contains("The specified Path doesn't exist. Path: " & Path.Combine(missing, "crs.zip"), output)
        Assert.Contains("Uncompress path doesn't exist.", output)
        Assert.Contains("This program downloads from the CAMA Webservice.", output)
    End Sub

End Class
