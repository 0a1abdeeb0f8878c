Public Class DownloadTests

    <Theory>
    <InlineData("adhoc")>
    <InlineData("crs")>
    Public Sub DownloadExtractsTheServedFiles(ByVal task As String)
        ' Random bytes don't compress, so the archive takes several chunks.
        Dim data As String = NewFolder()
        ' A fixed seed makes the served bytes the same on every run.
        Dim random As New Random(7)
        Dim served As New Dictionary(Of String, Byte())
        Directory.CreateDirectory(Path.Combine(data, task))
        For Each name As String In {"parcels.dat", "values.dat"}
            ' content(20000) holds 20001 bytes because VB array bounds are inclusive. Two such
            ' files put more than 40000 bytes into the archive.
            Dim content(20000) As Byte
            random.NextBytes(content)
            served(name) = content
            File.WriteAllBytes(Path.Combine(data, task, name), content)
        Next
        ' The other data set holds a file of its own, which must not come along.
        Dim other As String = Directory.CreateDirectory(Path.Combine(data, If(task = "adhoc", "crs", "adhoc"))).FullName
        File.WriteAllText(Path.Combine(other, "other.txt"), "other")
        Dim target As String = NewFolder()
        Dim extracted As String = NewFolder()

        Using service As New StandInService(data)
            service.Run(task, "-path=" & Path.Combine(target, task & ".zip"), "-uncompress=" & extracted)
        End Using

        ' More than 40000 bytes shows the archive was put together from every chunk, not only the
        ' first 4096 bytes.
        Assert.True(New FileInfo(Path.Combine(target, task & ".zip")).Length > 40000)
        ' Sorted names are compared, so a missing file fails the test, and so does other.txt from
        ' the other data set.
        Assert.Equal(served.Keys.OrderBy(Function(name) name), Directory.GetFiles(extracted).Select(Function(file) Path.GetFileName(file)).OrderBy(Function(name) name))
        For Each name As String In served.Keys
            Assert.Equal(served(name), File.ReadAllBytes(Path.Combine(extracted, name)))
        Next
    End Sub

End Class
