''' <summary>
''' Checks that a DBError answer is printed as its message for every task and that nothing is
''' extracted.
''' </summary>
Public Class ReturnCodeTests

    <Theory>
    <InlineData("adhoc")>
    <InlineData("crs")>
    <InlineData("query")>
    <InlineData("querysh")>
    Public Sub ErrorCodeIsPrintedAndNothingIsExtracted(ByVal task As String)
        ' An empty data folder makes the stand-in answer DBError for every data set.
        Dim work As String = NewFolder()
        ' The query tasks are given an existing query file, so the missing data is the only cause
        ' of the error.
        File.WriteAllText(Path.Combine(work, "query.xml"), "<Query>//R</Query>")
        Dim extracted As String = NewFolder()
        Dim output As String

        Using service As New StandInService(NewFolder())
            output = service.Run(task, "-query=" & Path.Combine(work, "query.xml"), "-path=" & Path.Combine(work, "result.zip"), "-uncompress=" & extracted)
        End Using

        Assert.Equal("There was a database error, please try again later", output.Trim())
        ' An error code must leave the uncompress folder empty.
        Assert.Empty(Directory.GetFileSystemEntries(extracted))
    End Sub

End Class
