' These tests read rows of a file resource through ResourceDataDatastoreService, using a CSV file
' written to a unique temporary path. CsvResource writes no file when given Nothing, which lets a
' test cover a missing file.
Imports System.IO
Imports Models
Imports Usecases

Public Class ResourceReaderTests

    Private Function CsvResource(content As String) As Resource
        Dim r = Resource.Create()
        r.ID = 1
        r.DataStoreType = Resource.DataStoreTypes.FileDataStore
        r.FileDelimiterType = Resource.FileDelimiterTypes.CsvFile
        r.FilePath = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString() & ".csv")
        If content IsNot Nothing Then File.WriteAllText(r.FilePath, content)
        Return r
    End Function

    <Fact>
    Public Sub ReadsFileRowsThroughTheDataService()
        ' The header row names the columns. Extra is added to the resource but is not in the file,
        ' so each row gets an empty value for it.
        Dim r = CsvResource("Name,Count" & vbLf & "a,1" & vbLf & "b,2" & vbLf)
        r.AddColumns(New Dictionary(Of String, String) From {{"Extra", ""}})
        Dim rows = New ResourceDataDatastoreService().GetResources(r, True).ToList()
        Assert.Equal(2, rows.Count)
        Assert.Equal("b", rows(1)("Name"))
        Assert.Equal("2", rows(1)("Count"))
        Assert.Equal(String.Empty, rows(0)("Extra"))
        ' A resource's first read loads its rows even when no refresh is asked for.
        Assert.Equal(2, New ResourceDataDatastoreService().GetResources(r, False).Count())
    End Sub

    <Fact>
    Public Sub MissingFileGivesNoRows()
        ' With no file written, reading the sample rows gives none.
        Dim r = CsvResource(Nothing)
        Assert.Empty(New ResourceDataDatastoreService().GetSampleResources(r))
    End Sub
End Class
