' Runs a resource's SQL query against the SQL Server Compact connection of
' LoggingContext.DbContext and caches the result as a list of string dictionaries, one per row,
' keyed by column name. Reflesh clears the cache and reloads it. GetAll and GetSample only read
' the cache, so Reflesh has to run first. GetSample falls back to a single row built from the
' column names when no rows were read.
Imports Models
Imports System.Data.SqlServerCe

Public Class IB_PUMPResourceDatastore(Of IEnumerable)
    Implements IResourceDatastore(Of IEnumerable)

    ''' <summary>
    ''' Cached rows. Each dictionary maps a column name to the cell text. The whole list is replaced
    ''' only when a read finishes.
    ''' </summary>
    Private Data As New System.Collections.Generic.List(Of Dictionary(Of String, String))
    ''' <summary>
    ''' Column names in result order. ReadValues uses them to build each row and GetSample uses them
    ''' for its fallback row.
    ''' </summary>
    Private ColumnNames As New List(Of String)
    Private Sub ReadValues(resource As Models.Resource)

        Try
            Dim data_table As New DataTable
            data_table = ExecuteSql(resource.SQL)
            Dim row_list As New List(Of Dictionary(Of String, String))
            Dim dict_row As Dictionary(Of String, String)

            ' Names are appended, not replaced, so Reflesh must clear them first. Otherwise a
            ' repeated name would make dict_row.Add throw on a duplicate key.
            For columnindex = 0 To data_table.Columns.Count - 1 Step 1
                ColumnNames.Add(data_table.Columns(columnindex).ColumnName)
            Next

            For rowindex = 0 To data_table.Rows.Count - 1 Step 1
                dict_row = New Dictionary(Of String, String)
                For Each columnname In ColumnNames
                    ' ToString turns a DBNull cell into an empty string, so every value is
                    ' non-null text.
                    dict_row.Add(columnname, data_table.Rows(rowindex).Item(columnname).ToString)
                Next

                row_list.Add(dict_row)
            Next

            ' Assigned only after every row is built. After a failed read, Data stays as Reflesh
            ' cleared it.
            Data = row_list
        Catch ex As Exception

        End Try
    End Sub
    Private Function GetValues(resource As Models.Resource) As System.Collections.Generic.IEnumerable(Of Dictionary(Of String, String))
        Return Data
    End Function
    Public Function ExecuteSql(ByVal sql As String, Optional ByVal timeout As Integer = -1) As DataTable
        Dim data_table As DataTable = New DataTable
        Dim connection As SqlCeConnection
        ' Reuses the Entity Framework context's connection. It is opened only when closed, and the
        ' Finally block closes it again.
        connection = CType(LoggingContext.DbContext.Database.Connection, SqlCeConnection)
        Try
            If connection IsNot Nothing AndAlso connection.State = ConnectionState.Closed Then
                connection.Open()
            End If
            Using sqlAdapter As New SqlCeDataAdapter(sql, connection), sqlCommand = sqlAdapter.SelectCommand
                sqlAdapter.Fill(data_table)
                'Select data from db
            End Using
        Catch ex As Exception
            Throw New Exception("ExecuteSql Error", ex)
        Finally
            connection.Close()
        End Try
        Return data_table
    End Function
    Public Function GetAll(resource As Models.Resource) As System.Collections.Generic.IEnumerable(Of Dictionary(Of String, String)) Implements IResourceDatastore(Of IEnumerable).GetAll
        Return GetValues(resource)
    End Function
    Public Function GetSample(resource As Models.Resource) As System.Collections.Generic.IEnumerable(Of Dictionary(Of String, String)) Implements IResourceDatastore(Of IEnumerable).GetSample
        Dim vals = GetValues(resource)
        ' With columns Id and Name and no rows, this returns one row {Id: "Id", Name: "Name"}.
        ' With no columns it returns the empty list.
        If vals.Any = True Then
            Return vals
        Else
            If ColumnNames.Any = True Then
                Dim sample_list As New List(Of Dictionary(Of String, String))

                Dim sample_rows As New Dictionary(Of String, String)
                For columnindex = 0 To ColumnNames.Count - 1 Step 1
                    sample_rows.Add(ColumnNames(columnindex), ColumnNames(columnindex))
                Next
                sample_list.Add(sample_rows)

                Return sample_list
            Else
                Return vals
            End If
        End If
    End Function
    Public Function GetTarget(resource As Models.Resource, targetKeys As Dictionary(Of String, String)) As Dictionary(Of String, String) Implements IResourceDatastore(Of IEnumerable).GetTarget
        Return Nothing
    End Function
    Public Sub Reflesh(resource As Models.Resource, isComplement As Boolean) Implements IResourceDatastore(Of IEnumerable).Reflesh
        ' Both caches are cleared before reading, because ReadValues appends column names.
        Data.Clear()
        ColumnNames.Clear()
        ReadValues(resource)
    End Sub
End Class
