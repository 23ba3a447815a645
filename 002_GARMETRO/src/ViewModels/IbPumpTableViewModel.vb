' Pairs a table name with its column view models; both are fixed in the constructor and exposed
' read-only, though the list reference is kept as given and shared with the caller.
Namespace ViewModels
	Public Class IbPumpTableViewModel
		Inherits ViewModelBase

#Region "Field"
		Private _TableName As String
		Private _Columns As List(Of ColumnViewModelBase)
#End Region

		Public Sub New(tableName As String, columns As List(Of ColumnViewModelBase))
			Me._TableName = tableName
			Me._Columns = columns
		End Sub

		Public ReadOnly Property TableName() As String
			Get
				Return Me._TableName
			End Get
		End Property

		Public ReadOnly Property Columns() As List(Of ColumnViewModelBase)
			Get
				Return Me._Columns
			End Get
		End Property
	End Class
End Namespace
