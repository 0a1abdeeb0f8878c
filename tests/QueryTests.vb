''' <summary>
''' Writes one XPath query and two XML data sets. It then checks that query runs against adhoc.xml
''' and querysh against saleshistory.xml, and that only the matching records are extracted.
''' </summary>
Public Class QueryTests

    <Theory>
    <InlineData("query", "A1 A3")>
    <InlineData("querysh", "S2")>
    Public Sub QueryExtractsTheMatchingRecordsOfItsDataSet(ByVal task As String, ByVal expected As String)
        Dim data As String = NewFolder()
        File.WriteAllText(Path.Combine(data, "adhoc.xml"), "<AdHoc><R><ID>A1</ID><City>Springfield</City></R><R><ID>A2</ID><City>Ogdenville</City></R><R><ID>A3</ID><City>Springfield</City></R></AdHoc>")
        File.WriteAllText(Path.Combine(data, "saleshistory.xml"), "<SalesHistory><R><ID>S1</ID><City>Ogdenville</City></R><R><ID>S2</ID><City>Springfield</City></R></SalesHistory>")
        Dim work As String = NewFolder()
        ' The query selects records whose City is Springfield: A1 and A3 in adhoc.xml, and S2 in
        ' saleshistory.xml.
        File.WriteAllText(Path.Combine(work, "query.xml"), "<Query>//R[City='Springfield']</Query>")
        Dim extracted As String = NewFolder()

        Using service As New StandInService(data)
            service.Run(task, "-query=" & Path.Combine(work, "query.xml"), "-path=" & Path.Combine(work, "result.zip"), "-uncompress=" & extracted)
        End Using

        ' The extracted file is named result.xml, which matches the result.zip name given in
        ' -path.
        Dim result As XDocument = XDocument.Load(Path.Combine(extracted, "result.xml"))
        Assert.Equal(expected, String.Join(" ", result.Root.Elements("R").Select(Function(record) record.Element("ID").Value)))
    End Sub

End Class
