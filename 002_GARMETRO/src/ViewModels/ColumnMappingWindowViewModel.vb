' Builds the rows of a column-mapping dialog for a data source whose columns changed. Each old
' column becomes a row whose target is pre-filled with the same name when the new source has it,
' and left empty otherwise. NewColumns supplies the choices, with an empty entry first that stands
' for no mapping.
Namespace ViewModels
    Public Class ColumnMappingWindowViewModel
        Inherits ViewModelBase

        Public Sub New(oldColumns As List(Of String), newColumns As List(Of String))
            ' Example: old A, B and new B, C give the choices empty, B, C and the rows A to empty
            ' and B to B; the match is case-sensitive, and a repeated old column yields repeated
            ' rows.
            Me.NewColumns = New List(Of String) From {String.Empty}
            Me.NewColumns.AddRange(newColumns)

            For Each column In oldColumns
                Dim oldColumn As String = column
                Dim newColumn As String = If(newColumns.Contains(column), column, String.Empty)
                Mappings.Add(New ColumnMapViewModel(oldColumn, newColumn))
            Next

        End Sub

        Private _NewColumns As List(Of String)
        Public Property NewColumns As List(Of String)
            Get
                Return _NewColumns
            End Get
            Set(value As List(Of String))
                _NewColumns = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' Initialized at declaration, so the collection already exists when the constructor body
        ''' adds rows.
        ''' </summary>
        Private _Mappings As New Livet.ObservableSynchronizedCollection(Of ColumnMapViewModel)
        Public Property Mappings As Livet.ObservableSynchronizedCollection(Of ColumnMapViewModel)
            Get
                Return _Mappings
            End Get
            Set(value As Livet.ObservableSynchronizedCollection(Of ColumnMapViewModel))
                _Mappings = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

    End Class

    Public Class ColumnMapViewModel
        Inherits ViewModelBase

        Public Sub New(oldColumn As String, newColumn As String)
            Me.OldColumn = oldColumn
            Me.NewColumn = newColumn
        End Sub

        Private _NowColumn As String
        ''' <summary>
        ''' The old name can be set only inside the class, here by the constructor; only NewColumn
        ''' can be changed from outside.
        ''' </summary>
        Public Property OldColumn As String
            Get
                Return _NowColumn
            End Get
            Private Set(value As String)
                _NowColumn = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

        Private _NewColumn As String
        Public Property NewColumn As String
            Get
                Return _NewColumn
            End Get
            Set(value As String)
                _NewColumn = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

    End Class
End Namespace
