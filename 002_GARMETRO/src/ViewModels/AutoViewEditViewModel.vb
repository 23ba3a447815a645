' Edits one AutoView, an ordered list of screen configurations with a title and memo, received as
' the navigation parameter. Every edit goes straight into the AutoView model and sets IsChanged,
' which drives the Save button's label and whether SaveCommand can run. The config list is rebuilt
' from the model, sorted by DisplayOrder, each time it is read. Commands therefore change the
' model and then raise AutoViewConfigs to refresh the bound list. Saving renumbers and commits
' through AutoViewDatastoreService and returns to the list page, and leaving with unsaved edits
' asks whether to discard them.
Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports System.Windows
Imports System.Windows.Input
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging.Windows
Imports GARMETRO.Models
Imports GARMETRO.Services

Namespace ViewModels
    Public Class AutoViewEditViewModel
        Inherits ViewModelBase(Of AutoView)

#Region "OnNavigatedTo"
        Public Overrides Sub OnNavigatedTo(ByVal e As FirstFloor.ModernUI.Windows.Navigation.NavigationEventArgs)
            MyBase.OnNavigatedTo(e)
            ' Setting AutoView through its setter raises every dependent property, so bindings
            ' refresh once the parameter arrives.
            AutoView = Parameter
        End Sub
#End Region

#Region "IsChanged property"
        ''' <summary>
        ''' True once anything differs from the stored state; Save, Delete and the discard path of
        ''' OnNavigatingFrom reset it.
        ''' </summary>
        Private _IsChanged As Boolean
        Public Property IsChanged As Boolean
            Get
                Return _IsChanged
            End Get
            Set(ByVal value As Boolean)
                _IsChanged = value
                ' CanSave reads this flag, so the command's enabled state must be re-queried on
                ' every change.
                SaveCommand.RaiseCanExecuteChanged()
                RaisePropertyChanged("IsChanged")
                RaisePropertyChanged("SaveButtonContent")
            End Set
        End Property
#End Region

#Region "Models.AutoView property"

        Private _AutoView As AutoView
        Public Property AutoView As AutoView
            Get
                Return _AutoView
            End Get
            Private Set(ByVal value As AutoView)
                ' Title, Memo, AutoViewConfigs, CreateFlag and the rest all read from this object,
                ' so each is raised here to rebind the whole page.
                _AutoView = value
                RaisePropertyChanged("AutoView")
                RaisePropertyChanged("Title")
                RaisePropertyChanged("Memo")
                RaisePropertyChanged("AutoViewConfigs")
                RaisePropertyChanged("View")
                RaisePropertyChanged("CreateFlag")
                RaisePropertyChanged("SaveButtonContent")
                RaisePropertyChanged("IsChanged")
                SaveCommand.RaiseCanExecuteChanged()
            End Set
        End Property
#End Region

#Region "AutoViewTitle property"

        Public Property Title As String
            Get
                If IsNothing(AutoView) Then Return Nothing
                Return AutoView.Title
            End Get
            Set(ByVal value As String)
                ' Returning on an equal value keeps a binding that writes back the same text from
                ' marking the view as changed.
                If AutoView.Title = value Then Return
                AutoView.Title = value
                IsChanged = True
                ' Raised again because a blank title disables saving even while IsChanged stays
                ' True.
                SaveCommand.RaiseCanExecuteChanged()
                RaisePropertyChanged("Title")
            End Set
        End Property
#End Region

#Region "AutoViewMemo property"

        Public Property Memo As String
            Get
                If IsNothing(AutoView) Then Return Nothing
                Return AutoView.Memo
            End Get
            Set(ByVal value As String)
                ' Same guard as Title: writing back an unchanged memo leaves IsChanged alone.
                If AutoView.Memo = value Then Return
                AutoView.Memo = value
                IsChanged = True
                SaveCommand.RaiseCanExecuteChanged()
                RaisePropertyChanged("Memo")
            End Set
        End Property
#End Region

#Region "Views property"
        Private _Views As IEnumerable(Of View)
        Public ReadOnly Property Views As IEnumerable(Of View)
            Get
                If IsNothing(AutoView) Then Return Nothing
                ' Fetched once from ViewDatastoreService and cached; stays Nothing until an
                ' AutoView is loaded.
                If Not IsNothing(_Views) Then Return _Views
                _Views = Services.ViewDatastoreService.GetViews
                Return _Views
            End Get
        End Property
#End Region

#Region "AutoViewConfigs property"
        Public ReadOnly Property AutoViewConfigs As ObservableSynchronizedCollection(Of AutoViewConfigViewModelBase)
            Get
                If IsNothing(AutoView) Then Return Nothing
                ' A new collection of wrappers is built on every read, ordered by DisplayOrder, so
                ' raising AutoViewConfigs is how the list picks up model changes; each wrapper
                ' gets a callback that sets IsChanged when it reports an edit.
                Return New ObservableSynchronizedCollection(Of AutoViewConfigViewModelBase)(From c In AutoView.AutoViewConfigs.OrderBy(Function(c) c.DisplayOrder).Select(Function(c) c) Select AutoViewConfigViewModelFactory.Create(c, Sub()
                                                                                                                                                                                                                                                     IsChanged = True
                                                                                                                                                                                                                                                 End Sub))
            End Get
        End Property
#End Region

#Region "SelectedAutoViewConfig property"

        Private _SelectedAutoViewConfig As AutoViewConfigViewModelBase
        Public Property SelectedAutoViewConfig As AutoViewConfigViewModelBase
            Get
                Return _SelectedAutoViewConfig
            End Get
            Set(ByVal value As AutoViewConfigViewModelBase)
                _SelectedAutoViewConfig = value
                RaisePropertyChanged("SelectedAutoViewConfig")
            End Set
        End Property
#End Region

#Region "CreateFlag property"

        Public ReadOnly Property CreateFlag As Boolean
            Get
                If IsNothing(AutoView) Then Return False
                ' An ID of 0 is treated as an AutoView not yet stored.
                Return If(AutoView.ID = 0, True, False)
            End Get
        End Property
#End Region

#Region "SaveButtonContent property"

        Public ReadOnly Property SaveButtonContent As String
            Get
                ' Prefixes the localized Save text with (*) while there are unsaved edits.
                Return If(IsChanged, "(*)", String.Empty) + My.Resources.Resources.Save
            End Get
        End Property
#End Region

#Region "OnNavigatingFrom"
        Public Overrides Sub OnNavigatingFrom(ByVal e As FirstFloor.ModernUI.Windows.Navigation.NavigatingCancelEventArgs)
            MyBase.OnNavigatingFrom(e)

            ' A navigation already cancelled by the base class or another handler needs no prompt.
            If e.Cancel Then Return
            If IsChanged Then
                Dim result As MessageBoxResult = ModernDialog.ShowMessage(My.Resources.Resources.ConfirmEditCancel,
                                                                          My.Resources.Resources.ConfirmDialogTitle, MessageBoxButton.YesNo)
                If result = MessageBoxResult.Yes Then
                    ' Yes discards the edits through RejectChanges and lets navigation go on; No
                    ' cancels navigation and keeps the page open.
                    IsChanged = False
                    Services.AutoViewDatastoreService.RejectChanges()
                Else

                    If result = MessageBoxResult.No Then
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
                ' CanSave ties the button to a loaded AutoView, a non-blank title and pending
                ' changes.
                If _SaveCommand Is Nothing Then _SaveCommand = New ViewModelCommand(AddressOf Save, AddressOf CanSave)
                Return _SaveCommand
            End Get
        End Property

        Private Function CanSave() As Boolean
            If IsNothing(AutoView) Then Return False
            If String.IsNullOrWhiteSpace(Title) Then Return False
            If Not IsChanged Then Return False
            Return True
        End Function

        Private Sub Save()
            ' Renumbers the configs 1, 2, 3 and so on in their current sort order before storing,
            ' so gaps close; orders 2, 5, 9 become 1, 2, 3. Each pass re-reads AutoViewConfigs,
            ' which is sorted again.
            For i = 0 To AutoViewConfigs.Count - 1
                AutoViewConfigs(i).DisplayOrder = i + 1
            Next
            Services.AutoViewDatastoreService.InsertOrUpdateAutoViews(New AutoView() {AutoView})
            Services.AutoViewDatastoreService.SaveChanges()
            ' Cleared before navigating so OnNavigatingFrom does not ask to discard what was just
            ' saved.
            IsChanged = False
            NavigationCommands.GoToPage.Execute("/Pages/AutoViews/AutoViews.xaml", Nothing)
        End Sub

#End Region

#Region "AddViewCommand"
        Private _AddViewCommand As ViewModelCommand

        Public ReadOnly Property AddViewCommand As ViewModelCommand
            Get
                If _AddViewCommand Is Nothing Then _AddViewCommand = New ViewModelCommand(AddressOf AddView)
                Return _AddViewCommand
            End Get
        End Property

        ''' <summary>
        ''' Base billed at screen selection operation
        ''' </summary>
        Private Sub AddView()

            ' Messenger.Raise returns after the ViewSelect dialog closes, so SelectedView can be
            ' read right after; it stays Nothing when the user picks nothing, and then the
            ' AutoView is left untouched.
            Dim selectViewModel As New ViewSelectWindowViewModel
            Dim message = New Messaging.TransitionMessage(selectViewModel, "ViewSelect")

            Messenger.Raise(message)
            If Not IsNothing(selectViewModel.SelectedView) Then

                ' AddAutoViewConfig builds the new config from the chosen view; raising
                ' AutoViewConfigs rebuilds the list so it appears.
                AutoView.AddAutoViewConfig(selectViewModel.SelectedView.View)
                IsChanged = True
                SaveCommand.RaiseCanExecuteChanged()
                RaisePropertyChanged("AutoViewConfigs")
            End If
        End Sub

#End Region

#Region "UpDisplayOrderCommand"
        Private _UpDisplayOrderCommand As ListenerCommand(Of AutoViewConfigViewModelBase)

        Public ReadOnly Property UpDisplayOrderCommand As ListenerCommand(Of AutoViewConfigViewModelBase)
            Get
                If _UpDisplayOrderCommand Is Nothing Then _UpDisplayOrderCommand = New ListenerCommand(Of AutoViewConfigViewModelBase)(AddressOf UpDisplayOrder)
                Return _UpDisplayOrderCommand
            End Get
        End Property

        Private Sub UpDisplayOrder(parameter As AutoViewConfigViewModelBase)
            ' Finds the nearest config above, the one with the largest DisplayOrder still below
            ' the parameter's. With orders 1, 2, 3 and the item at 3, the target is 2 and the
            ' orders swap, giving the item 2 and the other 3.
            Dim target = (From c In AutoView.AutoViewConfigs.Where(Function(c) c.DisplayOrder < parameter.DisplayOrder)).OrderByDescending(Function(c) c.DisplayOrder).FirstOrDefault
            ' The first item has nothing above it, so the call returns without marking the view
            ' changed.
            If IsNothing(target) Then Return
            Dim previousOrder = target.DisplayOrder
            ' A swap keeps the set of order values intact, so no renumbering is needed until Save.
            target.DisplayOrder = parameter.DisplayOrder
            parameter.DisplayOrder = previousOrder
            IsChanged = True
            SaveCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("AutoViewConfigs")
        End Sub

#End Region

#Region "DownDisplayOrderCommand"
        Private _DownDisplayOrderCommand As ListenerCommand(Of AutoViewConfigViewModelBase)

        Public ReadOnly Property DownDisplayOrderCommand As ListenerCommand(Of AutoViewConfigViewModelBase)
            Get
                If _DownDisplayOrderCommand Is Nothing Then _DownDisplayOrderCommand = New ListenerCommand(Of AutoViewConfigViewModelBase)(AddressOf DownDisplayOrder)
                Return _DownDisplayOrderCommand
            End Get
        End Property

        Private Sub DownDisplayOrder(parameter As AutoViewConfigViewModelBase)
            ' Mirror of UpDisplayOrder: the smallest DisplayOrder above the parameter's is swapped
            ' with it, and the last item is left where it is.
            Dim target = (From c In AutoView.AutoViewConfigs.Where(Function(c) c.DisplayOrder > parameter.DisplayOrder)).OrderBy(Function(c) c.DisplayOrder).FirstOrDefault
            If IsNothing(target) Then Return
            Dim previousOrder = target.DisplayOrder
            target.DisplayOrder = parameter.DisplayOrder
            parameter.DisplayOrder = previousOrder
            IsChanged = True
            SaveCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("AutoViewConfigs")
        End Sub

#End Region

#Region "DeleteViewCommand"
        Private _DeleteViewCommand As ListenerCommand(Of AutoViewConfigViewModelBase)

        Public ReadOnly Property DeleteViewCommand As ListenerCommand(Of AutoViewConfigViewModelBase)
            Get
                If _DeleteViewCommand Is Nothing Then _DeleteViewCommand = New ListenerCommand(Of AutoViewConfigViewModelBase)(AddressOf DeleteView)
                Return _DeleteViewCommand
            End Get
        End Property

        Private Sub DeleteView(parameter As AutoViewConfigViewModelBase)
            ' Removes the config from the model and also asks the datastore to delete it, so the
            ' list rebuilt after the raise no longer holds it.
            AutoView.RemoveAutoViewConfig(parameter.AutoViewConfig)
            Services.AutoViewDatastoreService.DeleteAutoViewConfigs(New AutoViewConfig() {parameter.AutoViewConfig})
            IsChanged = True
            SaveCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("AutoViewConfigs")
        End Sub

#End Region

#Region "DeleteCommand"
        Private _DeleteCommand As ViewModelCommand

        Public ReadOnly Property DeleteCommand As ViewModelCommand
            Get
                If _DeleteCommand Is Nothing Then _DeleteCommand = New ViewModelCommand(AddressOf Delete)
                Return _DeleteCommand
            End Get
        End Property

        Private Sub Delete()
            ' Deletes the whole AutoView after a Yes; unlike Save, this commits at once without
            ' checking IsChanged.
            Dim result As MessageBoxResult = ModernDialog.ShowMessage(My.Resources.Resources.ConfirmDelete,
                                                                      My.Resources.Resources.WarningDialogTitle, MessageBoxButton.YesNo)

            If result <> MessageBoxResult.Yes Then Return
            Services.AutoViewDatastoreService.DeleteAutoViews(New AutoView() {AutoView})
            Services.AutoViewDatastoreService.SaveChanges()
            ' Cleared so the navigation below is not stopped by the discard prompt.
            IsChanged = False
            NavigationCommands.GoToPage.Execute("/Pages/AutoViews/AutoViews.xaml", Nothing)
        End Sub


#End Region

#Region "SettingParametersCommand"
        Private _SettingParametersCommand As ListenerCommand(Of AutoViewConfigViewModelBase)

        Public ReadOnly Property SettingParametersCommand As ListenerCommand(Of AutoViewConfigViewModelBase)
            Get
                If _SettingParametersCommand Is Nothing Then _SettingParametersCommand = New ListenerCommand(Of AutoViewConfigViewModelBase)(AddressOf SettingParameters)
                Return _SettingParametersCommand
            End Get
        End Property

        Private Sub SettingParameters(viewModel As AutoViewConfigViewModelBase)
            Dim config = viewModel.AutoViewConfig
            Dim parametersViewModel = New SettingParametersWindowViewModel
            ' Picks the config after the first one whose view has the same ID, wrapping to the
            ' first config when that match is last; with screens A, B, C and config B, C is taken,
            ' and with config C, A is taken.
            Dim prevAutoViewConfig = (From c In AutoViewConfigs.SkipWhile(Function(c) c.View.ID <> config.View.ID).Skip(1)).FirstOrDefault
            prevAutoViewConfig = If(IsNothing(prevAutoViewConfig), AutoViewConfigs.FirstOrDefault, prevAutoViewConfig)

            ' Parameter key names used by the picked screen's view parts, sorted and
            ' de-duplicated; keys B, A, A give A, B.
            Dim prevParameterNames = prevAutoViewConfig.View.ViewParts.SelectMany(Function(vp) vp.UniqueKey).Where(Function(key) key.IsParameter).Select(Function(key) _
                key.Value).OrderBy(Function(name) name).Distinct.ToList

            ' Works on a copy so config.Parameters is only replaced after the dialog; each name
            ' the picked screen uses but the config lacks is added as a new Parameter holding only
            ' that name.
            Dim SourceParameters = New List(Of Parameter)(config.Parameters)
            For Each parameterName In prevParameterNames

                If IsNothing(config.Parameters.FirstOrDefault(Function(p) p.Name = parameterName)) Then
                    SourceParameters.Add(New Parameter With {
                        .Name = parameterName
                    })
                End If

            Next

            parametersViewModel.Parameters = New ObservableCollection(Of Parameter)(SourceParameters)
            parametersViewModel.SelectedParameter = parametersViewModel.Parameters.FirstOrDefault

            Dim message = New Messaging.TransitionMessage(parametersViewModel, "SettingParameters")
            ' Raise returns after the dialog closes; entries left with an empty name are then
            ' dropped, and the view is marked changed whatever the dialog did.
            Messenger.Raise(message)

            config.Parameters = parametersViewModel.Parameters.Where(Function(p) Not String.IsNullOrEmpty(p.Name)).ToList
            IsChanged = True
            SaveCommand.RaiseCanExecuteChanged()
            RaisePropertyChanged("AutoViewConfigs")
        End Sub
#End Region

    End Class
End Namespace
