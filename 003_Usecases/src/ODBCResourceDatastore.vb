' Runs a Resource's SQL over an ODBC connection and caches the result as rows mapping column names
' to string values, along with the column names. GetAll and GetSample run the query themselves
' when the cache is empty, while Reflesh clears the cache and reloads. Errors while loading are
' swallowed, leaving the previous cache, or an empty one after Reflesh. When the query returned
' columns but no rows, GetSample returns one row made of the column names.
Imports System.Data.Odbc
Imports Models

Public Class ODBCResourceDatastore(Of IEnumerable)
    Implements IResourceDatastore(Of IEnumerable)

    Private Data As New List(Of Dictionary(Of String, String))
    Private ColumnNames As New List(Of String)
    ''' <summary>
    ''' CommandTimeout is in seconds, so queries may run for up to 600 seconds; the field is shared
    ''' by all instances.
    ''' </summary>
    Private Shared QueryTimeOut As Integer = 600

#Region "Read"
    ''' <summary>
    ''' SQLを実行する
    ''' </summary>
    ''' <param name="resource"></param>
    Private Sub ReadValues(resource As Resource)
        Try
            Using connection As OdbcConnection = New OdbcConnection(resource.Connection)
                ' A newly built connection is always closed, so Open always runs here.
                If connection.State <> ConnectionState.Open Then
                    connection.Open()
                End If

                Dim table As New DataTable

                'データテーブル取得
                table = ExecuteSql(resource.SQL, connection, QueryTimeOut)

                Dim values As New List(Of Dictionary(Of String, String))
                Dim columns As New List(Of String)


                'すべての列数の繰り返す
                For i = 0 To table.Columns.Count - 1

                    ' The string comparison is case-sensitive, and repeated names are added only
                    ' once.
                    If columns.Any(Function(column) column = table.Columns(i).ColumnName) = False Then

                        Try
                            columns.Add(table.Columns(i).ColumnName)
                        Catch ex As Exception

                        End Try
                    End If


                Next
                ' Column names are stored before the rows are read, so they stay set even if
                ' building the rows later fails.
                Me.ColumnNames = columns

                'すべての行数の繰り返す
                For j = 0 To table.Rows.Count - 1

                    Dim row As New Dictionary(Of String, String)

                    'すべての列数の繰り返す
                    For Each column In columns
                        Try
                            ' DBNull.ToString returns an empty string, so SQL NULLs become "" in
                            ' the row.
                            row.Add(column, table.Rows(j)(column).ToString)
                        Catch ex As Exception
                        End Try
                    Next

                    values.Add(row)
                Next

                Me.Data = values
            End Using
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' ODBCから読み込む
    ''' </summary>
    ''' <param name="resource"></param>
    ''' <returns></returns>
    Private Function GetValues(resource As Resource) As IEnumerable(Of Dictionary(Of String, String))

        '値がない場合は読み込む
        If IsNothing(Me.Data) OrElse Not Me.Data.Any Then
            ' A query that returns no rows leaves Data empty, so every later GetAll or GetSample
            ' runs the query again.
            ReadValues(resource)
        End If
        Return Me.Data
    End Function

    ''' <summary>
    ''' SQLを実行する
    ''' </summary>
    ''' <param name="sql"></param>
    ''' <param name="con"></param>
    ''' <param name="timeout"></param>
    ''' <returns></returns>
    Public Function ExecuteSql(sql As String, con As OdbcConnection, Optional timeout As Integer = -1) As DataTable
        'DataTableの生成
        Dim dt As DataTable = New DataTable

        Try
            'SQLとコネクションからコマンドを作成
            Using cmd As OdbcCommand = New OdbcCommand(sql, con)

                ' The default of -1 leaves the command's own timeout unchanged.
                If timeout > -1 Then
                    cmd.CommandTimeout = timeout
                End If
                'コマンドからアダプタを作成
                Using da As OdbcDataAdapter = New OdbcDataAdapter(cmd)

                    'アダプタを使ってDataTableに値を設定
                    da.Fill(dt)

                End Using
            End Using
        Catch ex As Exception
            ' Any failure is wrapped with the original exception as its inner exception, and
            ' ReadValues catches it.
            Throw New Exception("ExecuteSql Error", ex)
        End Try
        Return dt
    End Function
#End Region

    Public Function GetAll(resource As Resource) As IEnumerable(Of Dictionary(Of String, String)) Implements IResourceDatastore(Of IEnumerable).GetAll
        Return GetValues(resource)
    End Function

    Public Function GetSample(resource As Resource) As IEnumerable(Of Dictionary(Of String, String)) Implements IResourceDatastore(Of IEnumerable).GetSample
        Dim values = GetValues(resource)

        If values.Any Then
            Return values
        End If

        ' For example, a query that returns columns ID and Name with no rows gives one sample row
        ' where ID maps to "ID" and Name maps to "Name".
        If ColumnNames.Any Then
            Dim samples As New List(Of Dictionary(Of String, String))
            Dim row As New Dictionary(Of String, String)
            For i = 0 To Me.ColumnNames.Count - 1
                row.Add(ColumnNames(i), ColumnNames(i))
            Next
            samples.Add(row)

            Return samples
        Else
            ' With neither rows nor columns, the empty cached list is returned.
            Return values
        End If

    End Function

    Public Function GetTarget(resource As Resource, targetKeys As Dictionary(Of String, String)) As Dictionary(Of String, String) Implements IResourceDatastore(Of IEnumerable).GetTarget
        Return Nothing
    End Function

    Public Sub Reflesh(resource As Resource, isComplement As Boolean) Implements IResourceDatastore(Of IEnumerable).Reflesh
        'データを一度クリアする
        Me.Data.Clear()
        ' The lists are cleared in place, so a list returned earlier by GetAll is emptied as well.
        ' If the reload then fails, the cache stays empty.
        Me.ColumnNames.Clear()

        'すべてのデータを読み込む
        ReadValues(resource)
    End Sub
End Class
