''' <summary>
''' A data source: a delimited file or an ODBC query, with its column definitions.
''' </summary>
Public Class Resource
    Inherits EntityBase

    ''' <summary>
    ''' Entity Framework stores enum properties by their integer value (0, 1, 2 here, in declaration
    ''' order), so adding a member anywhere but the end changes what saved rows mean.
    ''' </summary>
    Public Enum DataStoreTypes
        FileDataStore
        OdbcDataStore
        IB_PUMPDataStore
    End Enum

    Public Enum FileDelimiterTypes
        CsvFile
        TsvFile
        WhiteSpace
        UserSetDelimiter
    End Enum

    Public Shared Function Create() As Resource
        Return New Resource With {.ColumnDefinitions = New List(Of ColumnDefinition)}
    End Function

    Public Property Title As String
    Public Property Memo As String
    Public Property FilePath As String
    Public Property SQL As String
    Public Property FileDelimiterType As FileDelimiterTypes
    Public Property AnyDelimiter As String
    Public Property IsEnclosed As Boolean
    Public Property Connection As String
    Public Property DataStoreType As DataStoreTypes
    Public Property ColumnDefinitions As List(Of ColumnDefinition)

    Public Function GetFileDelimiterTypes() As Dictionary(Of String, Integer)
        ' Maps each member's name to its value in declaration order: "CsvFile" to 0, "TsvFile" to
        ' 1, "WhiteSpace" to 2, "UserSetDelimiter" to 3.
        Return [Enum].GetValues(GetType(FileDelimiterTypes)).Cast(Of FileDelimiterTypes).ToDictionary(Function(c) c.ToString, Function(c) CInt(c))
    End Function

    Public Sub ResetColumns()
        ' Replaces the list rather than clearing it, so a caller still holding the old list keeps
        ' its items.
        Me.ColumnDefinitions = New List(Of ColumnDefinition)
    End Sub

    ''' <summary>
    ''' Adds a column for each name, its value as the sample data.
    ''' </summary>
    Public Sub AddColumns(columns As Dictionary(Of String, String))
        ' Appends without removing earlier columns; call ResetColumns first to rebuild the set.
        For Each column In columns
            Me.ColumnDefinitions.Add(New ColumnDefinition With {.ColumnName = column.Key, .SampleData = column.Value})
        Next
    End Sub
End Class
