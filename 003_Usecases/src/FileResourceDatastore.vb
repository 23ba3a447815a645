' Loads a delimited text file described by a Resource into memory as rows, each a dictionary from
' header name to field text. Only Reflesh reads the file; GetAll and GetSample return whatever the
' last successful load stored in Data. The first parsed line gives the headers, and columns that
' the resource defines but the file lacks can be added with empty values. Any exception while
' loading is swallowed and leaves the earlier Data in place.
Imports System.Data.Odbc
Imports System.IO
Imports System.Text
Imports Models

Public Class FileResourceDatastore(Of IEnumerable)
    Implements IResourceDatastore(Of IEnumerable)

    ''' <summary>
    ''' Replaced as a whole only after a load parses completely; it starts as an empty list.
    ''' </summary>
    Private Data As New List(Of Dictionary(Of String, String))
    ''' <summary>
    ''' Set only while GetAll is copying rows inside its lock.
    ''' </summary>
    Private IsLocked As Boolean = False

#Region "Read"
    ''' <summary>
    ''' ファイルから読み込む
    ''' </summary>
    ''' <param name="resource"></param>
    Private Sub ReadValues(resource As Resource, isComplement As Boolean)

        Try
            Dim targetFile As New FileInfo(resource.FilePath)
            targetFile.Refresh()

            ' A missing file ends the load without touching Data, so earlier results stay visible.
            If targetFile.Exists = False Then
                Exit Sub
            End If

            Dim values As New List(Of Dictionary(Of String, String))

            ' The lock is on the Resource object, so loads that share one Resource instance run
            ' one at a time.
            SyncLock resource
                ' FileShare.ReadWrite lets the file open even while another process has it open
                ' for writing.
                Using stream = File.Open(targetFile.FullName, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)

                    Using reader As New BinaryReader(stream)
                        Dim bytes As Byte() = New Byte() {}
                        ReDim bytes(stream.Length - 1)

                        ' The whole file is read into memory only to choose the text encoding
                        ' before parsing.
                        bytes = reader.ReadBytes(stream.Length)

                        Dim code As Encoding
                        If bytes.Length > 0 Then
                            code = Encode.GetCode(bytes)
                        Else
                            ' An empty file has no bytes to examine, so code page 65001 (UTF-8) is
                            ' used.
                            code = Encoding.GetEncoding(65001)
                        End If

                        bytes = Nothing

                        'csvファイル.
                        stream.Position = 0
                        ' The byte read left the stream at its end, so the position is reset to 0
                        ' first. The parser then reads the same stream with the chosen encoding.
                        Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(stream, code)
                            '--フィールドが文字で区切られているとする
                            Select Case resource.FileDelimiterType
                                Case Models.Resource.FileDelimiterTypes.CsvFile
                                    parser.Delimiters = {","}
                                Case Models.Resource.FileDelimiterTypes.TsvFile
                                    parser.Delimiters = {vbTab}
                                Case Models.Resource.FileDelimiterTypes.WhiteSpace
                                    ' The WhiteSpace type splits on both the ASCII space and the
                                    ' full-width ideographic space.
                                    parser.Delimiters = {" ", "　"}
                                Case Models.Resource.FileDelimiterTypes.UserSetDelimiter
                                    parser.Delimiters = {resource.AnyDelimiter}
                            End Select

                            '--フィールドが"で囲まれているとする
                            parser.HasFieldsEnclosedInQuotes = resource.IsEnclosed

                            Dim columns As New List(Of String)
                            While parser.EndOfData = False
                                'フィールドを読み込む
                                Dim currentData As String() = parser.ReadFields().ToArray

                                Dim row As New Dictionary(Of String, String)

                                'ヘッダーが取れていない場合は、ヘッダーとして使用
                                If columns.Any = False Then
                                    ' The first record read becomes the header list and adds no
                                    ' data row; TextFieldParser skips blank lines before it.
                                    columns = currentData.ToList
                                Else
                                    'すべての列数の繰り返す
                                    For i = 0 To currentData.Count - 1

                                        ' A data row with more fields than headers throws
                                        ' ArgumentOutOfRangeException here, which aborts the whole
                                        ' load. A row with fewer fields just lacks the keys for
                                        ' the missing columns.
                                        Dim column As String = columns(i)
                                        Dim currentColumns = currentData(i)

                                        'ヘッダーのないカラムは追加しない
                                        If String.IsNullOrEmpty(column) = False Then
                                            ' A repeated header name makes Add throw, which aborts
                                            ' the load and leaves Data unchanged. For example, a
                                            ' header of "A,A" fails on the first data row.
                                            row.Add(column, currentColumns)
                                        End If
                                    Next

                                    values.Add(row)
                                End If
                            End While

                            '列定義にのみ存在する列を追加
                            If isComplement Then
                                ' With file headers A and B and column definitions A, B and C,
                                ' column C is added to the headers and every row gets C set to an
                                ' empty string.
                                For Each column In resource.ColumnDefinitions.Where(Function(c) columns.Contains(c.ColumnName) = False)
                                    columns.Add(column.ColumnName)

                                    For Each row In values
                                        row.Add(column.ColumnName, String.Empty)
                                    Next

                                Next
                            End If

                            ' Data is assigned only after parsing finishes, so a partly read file
                            ' is never exposed.
                            Me.Data = values
                        End Using
                    End Using
                End Using
            End SyncLock
        Catch ex As ArgumentOutOfRangeException

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' ファイルから読み込む
    ''' </summary>
    ''' <param name="resource"></param>
    ''' <returns></returns>
    Private Function GetValues(resource As Resource) As IEnumerable(Of Dictionary(Of String, String))
        ' Returns the cached list itself, not a copy.
        Return Data
    End Function

    Public Function GetAll(resource As Resource) As IEnumerable(Of Dictionary(Of String, String)) Implements IResourceDatastore(Of IEnumerable).GetAll

        ' While another GetAll is copying, this call returns the live cached list at once,
        ' uncopied, instead of waiting for the lock.
        If IsLocked = True Then
            Return Me.Data
        End If

        ' The lock is on the current list object. A later load assigns a new list, so calls made
        ' after it lock a different object.
        SyncLock Me.Data
            Try
                IsLocked = True
                ' Each row is copied into a new dictionary, so callers can change what they get
                ' back without altering the cache. ToArray does the copying while the lock is
                ' held.
                Return GetValues(resource).Select(Function(d) New Dictionary(Of String, String)(d)).ToArray
            Finally
                IsLocked = False
            End Try
        End SyncLock

    End Function

    Public Function GetSample(resource As Resource) As IEnumerable(Of Dictionary(Of String, String)) Implements IResourceDatastore(Of IEnumerable).GetSample
        ' Unlike GetAll, this hands out the cached rows without copying them.
        Return GetValues(resource)
    End Function

#End Region

    Public Function GetTarget(resource As Resource, targetKeys As Dictionary(Of String, String)) As Dictionary(Of String, String) Implements IResourceDatastore(Of IEnumerable).GetTarget
        ' Always returns Nothing whatever keys are passed.
        Return Nothing
    End Function

    Public Sub Reflesh(resource As Resource, isComplement As Boolean) Implements IResourceDatastore(Of IEnumerable).Reflesh
        ReadValues(resource, isComplement)
    End Sub
End Class
