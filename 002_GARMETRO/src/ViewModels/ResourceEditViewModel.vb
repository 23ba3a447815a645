' Edits one Resource: each field is a bindable property whose setter writes through to it and sets
' IsChanged. IsChanged controls whether Save and Read can run and whether the save caption carries
' a star, and leaving the page while it is set asks whether to discard the edits. Read fetches
' sample rows and either builds the column definitions from the first row or, when columns already
' exist, opens a mapping dialog and reconciles old and new columns. Save and Delete go through
' ResourceDatastoreService, clear IsChanged and return to the resources list.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports FirstFloor.ModernUI.Windows
Imports FirstFloor.ModernUI.Windows.Controls
Imports FirstFloor.ModernUI.Windows.Navigation
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.IO
Imports GARMETRO.Models
Imports GARMETRO.Services

Namespace ViewModels
	Public Class ResourceEditViewModel
		Inherits ViewModelBase(Of Resource)

		Public Sub New()
		End Sub

		Public Overrides Sub OnNavigatedTo(e As NavigationEventArgs)
			MyBase.OnNavigatedTo(e)
			' Each bound property reads through Resource, so assigning it here refreshes the whole
			' page.
			Me.Resource = Me.Parameter
		End Sub

#Region "Property"
		''' <summary>
		''' Dirty flag for the page. Setting it re-checks whether Save and Read can run and
		''' refreshes the save caption, which gains a (*) prefix while the flag is True.
		''' </summary>
		Public Property IsChanged As Boolean
			Get
				Return Me._IsChanged
			End Get
			Set(value As Boolean)
				Me._IsChanged = value
				SaveCommand.RaiseCanExecuteChanged()
				ReadCommand.RaiseCanExecuteChanged()
				RaisePropertyChanged()
				RaisePropertyChanged(NameOf(SaveButtonContent))
			End Set
		End Property

		''' <summary>
		''' Only navigation assigns Resource. Every other property derives from it, so each one is
		''' announced again here, and all three commands re-check whether they can run.
		''' </summary>
		Public Property Resource As Resource
			Get
				Return Me._Resource
			End Get
			Private Set(value As Resource)
				Me._Resource = value
				RaisePropertyChanged(NameOf(Resource))
				RaisePropertyChanged(NameOf(Title))
				RaisePropertyChanged(NameOf(Memo))
				RaisePropertyChanged(NameOf(FilePath))
				RaisePropertyChanged(NameOf(SQL))
				RaisePropertyChanged(NameOf(FileDelimiterType))
				RaisePropertyChanged(NameOf(DicFileDelimiterTypes))
				RaisePropertyChanged(NameOf(SelectedFileDelimiterTypeValue))
				RaisePropertyChanged(NameOf(AnyDelimiter))
				RaisePropertyChanged(NameOf(Connection))
				RaisePropertyChanged(NameOf(DataStoreType))
				RaisePropertyChanged(NameOf(ColumnDefinitions))
				RaisePropertyChanged(NameOf(CreateFlag))
				RaisePropertyChanged(NameOf(IsAnyDelimiterType))
				RaisePropertyChanged(NameOf(IsEnclosed))
				RaisePropertyChanged(NameOf(SaveButtonContent))
				RaisePropertyChanged(NameOf(IsChanged))
				Me.ReadCommand.RaiseCanExecuteChanged()
				Me.SaveCommand.RaiseCanExecuteChanged()
				Me.DeleteCommand.RaiseCanExecuteChanged()
			End Set
		End Property

		''' <summary>
		''' The getter returns Nothing until a Resource is loaded, but the setter has no guard and
		''' assumes one is set. Writing the current value again leaves IsChanged alone. The other
		''' text properties below follow the same pattern.
		''' </summary>
		Public Property Title As String
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.Title
			End Get
			Set(value As String)
				If Me.Resource.Title <> value Then
					Me.Resource.Title = value
					Me.IsChanged = True
					RaisePropertyChanged()
				End If
			End Set
		End Property

		Public Property Memo As String
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.Memo
			End Get
			Set(value As String)
				If Me.Resource.Memo <> value Then
					Me.Resource.Memo = value
					Me.IsChanged = True
					RaisePropertyChanged()
				End If
			End Set
		End Property

		Public Property FilePath As String
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.FilePath
			End Get
			Set(value As String)
				If Me.Resource.FilePath <> value Then
					Me.Resource.FilePath = value
					Me.IsChanged = True
					RaisePropertyChanged()
				End If
			End Set
		End Property

		Public Property SQL As String
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.SQL
			End Get
			Set(value As String)
				If Me.Resource.SQL <> value Then
					Me.Resource.SQL = value
					Me.IsChanged = True
					RaisePropertyChanged()
				End If
			End Set
		End Property

		''' <summary>
		''' Delimiter choices supplied by the Resource as pairs of name and integer value, or
		''' Nothing before a Resource is loaded.
		''' </summary>
		Public ReadOnly Property DicFileDelimiterTypes As Dictionary(Of String, Integer)
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.GetFileDelimiterTypes()
			End Get
		End Property

		''' <summary>
		''' A change here also announces IsAnyDelimiterType, because that flag depends on the
		''' delimiter type.
		''' </summary>
		Public Property FileDelimiterType As Resource.FileDelimiterTypes
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.FileDelimiterType
			End Get
			Set(value As Resource.FileDelimiterTypes)
				If Me.Resource.FileDelimiterType <> value Then
					Me.Resource.FileDelimiterType = value
					Me.IsChanged = True
					RaisePropertyChanged()
					RaisePropertyChanged(NameOf(IsAnyDelimiterType))
				End If
			End Set
		End Property

		''' <summary>
		''' The getter builds the pair from the enum's name and integer value, so it matches an
		''' entry of DicFileDelimiterTypes by content. The setter casts the integer back to the enum
		''' and passes it through FileDelimiterType. It then marks the page changed even when the
		''' same entry is picked again.
		''' </summary>
		Public Property SelectedFileDelimiterTypeValue As KeyValuePair(Of String, Integer)
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return New KeyValuePair(Of String, Integer)(Me.Resource.FileDelimiterType.ToString(), Me.Resource.FileDelimiterType)
			End Get
			Set(value As KeyValuePair(Of String, Integer))
				Me._SelectedFileDelimiterTypeValue = value
				Me.FileDelimiterType = CType(value.Value, Resource.FileDelimiterTypes)
				Me.IsChanged = True
				RaisePropertyChanged()
				RaisePropertyChanged(NameOf(IsAnyDelimiterType))
				RaisePropertyChanged(NameOf(FileDelimiterType))
			End Set
		End Property

		Public Property AnyDelimiter As String
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.AnyDelimiter
			End Get
			Set(value As String)
				If Me.Resource.AnyDelimiter <> value Then
					Me.Resource.AnyDelimiter = value
					Me.IsChanged = True
					RaisePropertyChanged()
				End If
			End Set
		End Property

		Private _SelectedFileDelimiterTypeValue As KeyValuePair(Of String, Integer)
		Private _IsChanged As Boolean
		Private _Resource As Resource

		Public Property IsEnclosed As Boolean
			Get
				If IsNothing(Me.Resource) Then
					Return False
				End If
				Return Me.Resource.IsEnclosed
			End Get
			Set(value As Boolean)
				If Me.Resource.IsEnclosed <> value Then
					Me.Resource.IsEnclosed = value
					Me.IsChanged = True
					RaisePropertyChanged()
				End If
			End Set
		End Property

		Public Property Connection As String
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.Connection
			End Get
			Set(value As String)
				If Me.Resource.Connection <> value Then
					Me.Resource.Connection = value
					Me.IsChanged = True
					RaisePropertyChanged()
				End If
			End Set
		End Property

		''' <summary>
		''' Switching between a file store and an ODBC store throws away the existing column
		''' definitions, both through the datastore service and in the Resource through
		''' ResetColumns. Columns read for one store type are therefore never carried over, and the
		''' column list is announced again.
		''' </summary>
		Public Property DataStoreType As Resource.DataStoreTypes
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return Me.Resource.DataStoreType
			End Get
			Set(value As Resource.DataStoreTypes)
				If Me.Resource.DataStoreType <> value Then
					Me.Resource.DataStoreType = value
					Me.IsChanged = True
					RaisePropertyChanged()
					RaisePropertyChanged(NameOf(IsAnyDelimiterType))

					Services.ResourceDatastoreService.DeleteColumnDefinitions(Me.Resource.ColumnDefinitions)
					Me.Resource.ResetColumns()
					RaisePropertyChanged(NameOf(ColumnDefinitions))
				End If
			End Set
		End Property

		''' <summary>
		''' Each read builds a new collection of column view models, one per definition, through
		''' ColumnViewModelFactory. Each view model gets a callback that sets IsChanged, so editing
		''' any column marks the whole source as changed.
		''' </summary>
		Public ReadOnly Property ColumnDefinitions As ObservableSynchronizedCollection(Of ColumnViewModelBase)
			Get
				If IsNothing(Me.Resource) Then
					Return Nothing
				End If
				Return New ObservableSynchronizedCollection(Of ColumnViewModelBase)(
					Me.Resource.ColumnDefinitions.Select(Function(c)
															 Return ColumnViewModelFactory.Create(c, Sub()
																										 Me.IsChanged = True
																									 End Sub)
														 End Function))
			End Get
		End Property

		''' <summary>
		''' True only when a Resource is loaded and its ID is 0.
		''' </summary>
		Public ReadOnly Property CreateFlag As Boolean
			Get
				If IsNothing(Me.Resource) Then
					Return False
				Else
					If Me.Resource.ID = 0 Then
						Return True
					Else
						Return False
					End If
				End If
			End Get
		End Property

		''' <summary>
		''' True only for a file store with UserSetDelimiter; an ODBC store gives False whatever
		''' delimiter type is stored.
		''' </summary>
		Public ReadOnly Property IsAnyDelimiterType As Boolean
			Get
				If IsNothing(Me.Resource) Then
					Return False
				End If
				If Me.Resource.FileDelimiterType = Resource.FileDelimiterTypes.UserSetDelimiter AndAlso Me.Resource.DataStoreType = Resource.DataStoreTypes.FileDataStore Then
					Return True
				Else
					Return False
				End If
			End Get
		End Property

		''' <summary>
		''' For example, while IsChanged is True the caption is "(*)" followed by the localized Save
		''' text; otherwise it is the Save text alone.
		''' </summary>
		Public ReadOnly Property SaveButtonContent As String
			Get
				Return If(Me.IsChanged, "(*)", String.Empty) + My.Resources.Save
			End Get
		End Property
#End Region

#Region "OnNavigatingFrom"
		''' <summary>
		''' Acts only if no earlier handler cancelled. With unsaved edits, Yes clears the flag and
		''' rolls back pending datastore changes, so navigation goes ahead; No cancels the
		''' navigation. Any other result lets navigation go ahead without a rollback.
		''' </summary>
		Public Overrides Sub OnNavigatingFrom(e As NavigatingCancelEventArgs)
			MyBase.OnNavigatingFrom(e)
			If Not e.Cancel Then
				If Me.IsChanged Then
					Dim result = ModernDialog.ShowMessage(My.Resources.ConfirmEditCancel, My.Resources.ConfirmDialogTitle, MessageBoxButton.YesNo)
					If result = MessageBoxResult.Yes Then
						Me.IsChanged = False
						Services.ResourceDatastoreService.RejectChanges()
					ElseIf result = MessageBoxResult.No Then
						e.Cancel = True
					End If
				End If
			End If
		End Sub
#End Region

#Region "SaveCommand"
		Private _SaveCommand As ViewModelCommand

		Public ReadOnly Property SaveCommand As ViewModelCommand
			Get
				If Me._SaveCommand Is Nothing Then
					Me._SaveCommand = New ViewModelCommand(AddressOf Me.Save, AddressOf CanSave)
				End If
				Return Me._SaveCommand
			End Get
		End Property

		''' <summary>
		''' Needs a loaded Resource, a title that is not blank and unsaved changes. Because saving
		''' clears IsChanged, the command turns itself off until the next edit.
		''' </summary>
		Private Function CanSave() As Boolean
			If IsNothing(Me.Resource) Then
				Return False
			End If
			If String.IsNullOrWhiteSpace(Me.Title) Then
				Return False
			End If
			If IsNothing(Me.DataStoreType) Then
				Return False
			End If
			If Not Me.IsChanged Then
				Return False
			End If
			Return True
		End Function

		''' <summary>
		''' IsChanged is cleared before navigating, so OnNavigatingFrom does not offer to discard
		''' what was just saved.
		''' </summary>
		Private Sub Save()
			Services.ResourceDatastoreService.InsertOrUpdateResources({Me.Resource})
			Services.ResourceDatastoreService.SaveChanges()
			Me.IsChanged = False
			NavigationCommands.GoToPage.Execute("/Pages/Resources/Resources.xaml", Nothing)
		End Sub
#End Region

#Region "ReadCommand"
		Private _ReadCommand As ViewModelCommand

		Public ReadOnly Property ReadCommand As ViewModelCommand
			Get
				If Me._ReadCommand Is Nothing Then
					Me._ReadCommand = New ViewModelCommand(AddressOf Me.Read, AddressOf CanRead)
				End If
				Return Me._ReadCommand
			End Get
		End Property

		''' <summary>
		''' Enabled only when the source can be queried. A file store needs FilePath, and also
		''' AnyDelimiter when the type is UserSetDelimiter; an ODBC store needs both Connection and
		''' SQL. For example, a file store with UserSetDelimiter and an empty AnyDelimiter stays
		''' disabled.
		''' </summary>
		Private Function CanRead() As Boolean
			If IsNothing(Me.Resource) Then
				Return False
			End If
			If IsNothing(Me.DataStoreType) Then
				Return False
			End If

			If Me.DataStoreType = Resource.DataStoreTypes.FileDataStore AndAlso IsNothing(Me.FileDelimiterType) Then
				Return False
			End If

			If Me.DataStoreType = Resource.DataStoreTypes.FileDataStore AndAlso Me.FileDelimiterType <> Resource.FileDelimiterTypes.UserSetDelimiter Then
				If String.IsNullOrEmpty(Me.FilePath) Then
					Return False
				End If
			End If
			If Me.DataStoreType = Resource.DataStoreTypes.FileDataStore AndAlso Me.FileDelimiterType = Resource.FileDelimiterTypes.UserSetDelimiter Then
				If String.IsNullOrEmpty(Me.FilePath) OrElse String.IsNullOrEmpty(Me.AnyDelimiter) Then
					Return False
				End If
			End If
			If Me.DataStoreType = Resource.DataStoreTypes.OdbcDataStore Then
				If String.IsNullOrEmpty(Me.Connection) OrElse String.IsNullOrEmpty(Me.SQL) Then
					Return False
				End If
			End If

			Return True
		End Function

		''' <summary>
		''' An empty sample shows an error for that store type and leaves the columns untouched.
		''' Otherwise only the first sample row is used: its keys are the column names and its
		''' values the sample data.
		''' </summary>
		Private Sub Read()
			Dim sampleData = Services.ResourceDataDatastoreService.GetSampleResources(Me.Resource).ToList()
			If sampleData.Any = False Then
				If Me.Resource.DataStoreType = Resource.DataStoreTypes.FileDataStore Then
					ModernDialog.ShowMessage(My.Resources.FileResourceReadError, My.Resources.ErrorDialogTitle, MessageBoxButton.OK)
				ElseIf Me.Resource.DataStoreType = Resource.DataStoreTypes.OdbcDataStore Then
					ModernDialog.ShowMessage(My.Resources.ODBCResourceReadError, My.Resources.ErrorDialogTitle, MessageBoxButton.OK)
				End If
			Else
				' Existing columns must be reconciled. Example: old columns A, B, C and new
				' columns B, C, D. D is added; each mapping the dialog returns with a target is
				' passed to ChangeColumnDefinitions; A, which is missing from the new row, is
				' deleted from the store and removed from the Resource.
				If Me.Resource.ColumnDefinitions.Any Then
					Dim oldColumns = Me.Resource.ColumnDefinitions.Select(Function(x) x.ColumnName).ToList()
					Dim newColumns = sampleData(0).Keys.ToList()
					Dim mappingDialogViewModel = New ColumnMappingWindowViewModel(oldColumns, newColumns)
					' The mappings are read as soon as Raise returns, so the dialog's choices have
					' to be in place by then.
					Messenger.Raise(New TransitionMessage(mappingDialogViewModel, "OpenMapping"))
					Dim newColumnsToAdd = newColumns.Where(Function(x) oldColumns.Contains(x) = False).ToList()

					' Only names missing from the old list are added, each taking its sample value
					' from the first row.
					Me.Resource.AddColumns(sampleData(0).Where(Function(c) newColumnsToAdd.Contains(c.Key)).ToDictionary(Function(c) c.Key, Function(c) c.Value))

					For Each mapping In mappingDialogViewModel.Mappings.Where(Function(x) Not String.IsNullOrEmpty(x.NewColumn)).ToList()
						'Oldカラムに存在しMapping先に更新されているカラムのSampleDataを読み込む
						Dim oldColumnDefinitionUpdated = Me.Resource.ColumnDefinitions.Where(Function(c) mapping.OldColumn = c.ColumnName).FirstOrDefault()
						' A property passed ByRef is copied back after the call, so this writes
						' the value found under the old name into the old definition. When that
						' name is missing from the row, the value written is Nothing.
						sampleData(0).TryGetValue(mapping.OldColumn, oldColumnDefinitionUpdated.SampleData)
						'Mapping先に更新されて存在しないカラムは名前を変更する
						If mapping.OldColumn <> mapping.NewColumn Then
							Dim oldColumnDefinitionNotExsists = Me.Resource.ColumnDefinitions.Where(Function(c) mapping.NewColumn = c.ColumnName).FirstOrDefault()
							Services.ResourceDatastoreService.ChangeColumnDefinitions(oldColumnDefinitionUpdated, oldColumnDefinitionNotExsists)
						End If
					Next
					'Newカラムに存在しないOldカラムは削除する
					Dim deleteColumns = oldColumns.Where(Function(x) newColumns.Contains(x) = False).ToList()
					' The service deletes these definitions before they leave the list, because
					' the query that selects them reads that same list.
					Services.ResourceDatastoreService.DeleteColumnDefinitions(Me.Resource.ColumnDefinitions.Where(Function(c) deleteColumns.Contains(c.ColumnName)))

					deleteColumns.ForEach(Function(deleteColumn) Me.Resource.ColumnDefinitions.RemoveAll(Function(c) c.ColumnName = deleteColumn))
				Else
					Me.Resource.AddColumns(sampleData(0))
				End If

				' Announcing ColumnDefinitions rebuilds the view models over the updated list. The
				' read counts as an edit, so IsChanged is set and Save becomes available.
				Me.RaisePropertyChanged(NameOf(ColumnDefinitions))

				Me.RaisePropertyChanged(NameOf(SQL))

				Me.IsChanged = True
				Me.SaveCommand.RaiseCanExecuteChanged()
			End If
		End Sub
#End Region

#Region "File Read Command"
		Private _FileOpenCommand As ListenerCommand(Of OpeningFileSelectionMessage)

		Public ReadOnly Property FileOpenCommand As ListenerCommand(Of OpeningFileSelectionMessage)
			Get
				If Me._FileOpenCommand Is Nothing Then
					Me._FileOpenCommand = New ListenerCommand(Of OpeningFileSelectionMessage)(AddressOf Me.FileOpen)
				End If
				Return Me._FileOpenCommand
			End Get
		End Property

		''' <summary>
		''' Without a response nothing changes; otherwise only the first selected path is taken.
		''' </summary>
		Private Sub FileOpen(parameter As OpeningFileSelectionMessage)
			If Not IsNothing(parameter.Response) Then
				Me.FilePath = parameter.Response(0)
				Me.IsChanged = True
				RaisePropertyChanged(NameOf(FilePath))
			End If
		End Sub
#End Region

#Region "DeleteCommand"
		Private _DeleteCommand As ViewModelCommand

		Public ReadOnly Property DeleteCommand As ViewModelCommand
			Get
				If Me._DeleteCommand Is Nothing Then
					Me._DeleteCommand = New ViewModelCommand(AddressOf Me.Delete)
				End If
				Return Me._DeleteCommand
			End Get
		End Property

		''' <summary>
		''' Only Yes deletes the resource and saves. IsChanged is cleared before
		''' returning to the list, so no discard prompt appears.
		''' </summary>
		Private Sub Delete()
			Dim result = ModernDialog.ShowMessage(My.Resources.ConfirmDelete, My.Resources.WarningDialogTitle, MessageBoxButton.YesNo)
			If result = MessageBoxResult.Yes Then
				Services.ResourceDatastoreService.DeleteResources(
					{Me.Resource})
				Services.ResourceDatastoreService.SaveChanges()
				Me.IsChanged = False
				NavigationCommands.GoToPage.Execute("/Pages/Resources/Resources.xaml", Nothing)
			End If
		End Sub
#End Region

	End Class
End Namespace
