' Drives the web output settings screen: licence activation for web output, the automatically
' output items with their shared folder and menu flag, and control of the background web service.
' Auto-output entries load from the datastore at construction and are written back with
' InsertOrUpdateAutoViews then SaveChanges after each edit. Activation and service state are read
' live from the services on every get, so commands raise change notices to make bindings re-read
' them. A dispatcher timer started in the constructor refreshes the service status every three
' seconds.
Imports System.Collections.ObjectModel
Imports System.ServiceProcess
Imports System.Windows
Imports System.Windows.Threading
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet.Commands
Imports Livet.Messaging
Imports Models
Imports Newtonsoft.Json
Imports Usecases

Namespace ViewModels
Public Class WebOutputViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Created on the thread that builds this view model, so its Tick handler runs on that thread's
    ''' dispatcher and can raise change notices for bindings directly.
    ''' </summary>
    Private _Timer As New DispatcherTimer

    Public Sub New()
        ' Shows the first web-activated key in the key box; the field is set directly, so no
        ' change notice fires and ActivateCommand is not re-queried during construction.
        If IsWebActivated Then
            Me._ProductKey = WebActivatedKeys.FirstOrDefault().ProductKey
        End If


        ' Entries that are Nothing or have no AutoView are dropped while loading, so every kept
        ' entry has an AutoView at this point.
        _AutoOutputs = Services.AutoOutputDatastoreService.GetAutoOutputs().Where(Function(x) Not IsNothing(x) AndAlso Not IsNothing(x.AutoView)).ToObservableCollection()
        ' Falls back to a single new AutoOutput when the loaded collection is Nothing, so later
        ' code has a collection to iterate.
        If IsNothing(_AutoOutputs) Then
            _AutoOutputs = {AutoOutput.Create()}.ToObservableCollection()
        End If

        AddHandler _Timer.Tick, Sub(s, e)
                                    StatusUpdate()
                                End Sub
        _Timer.Interval = TimeSpan.FromSeconds(3)
        _Timer.Start()
    End Sub

    Private _AutoOutputs As ObservableCollection(Of AutoOutput)
    ''' <summary>
    ''' Replacing the collection raises no notice for AutoOutputs itself; SelectAutoView raises
    ''' notices for the derived title properties after it swaps the collection.
    ''' </summary>
    Public Property AutoOutputs As ObservableCollection(Of AutoOutput)
        Get
            Return _AutoOutputs
        End Get
        Set
            _AutoOutputs = value
        End Set
    End Property

    Private _ProductKey As String
    ''' <summary>
    ''' Setting the key re-queries ActivateCommand, so the button is enabled only while CanActivate
    ''' sees a non-blank key.
    ''' </summary>
    Public Property ProductKey As String
        Get
            Return _ProductKey
        End Get
        Set(ByVal value As String)
            _ProductKey = value
            RaisePropertyChanged(NameOf(ProductKey))
            ActivateCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' Read-only unless some key is activated and no key is web-activated; for example, no
    ''' activated key gives True, an activated key with no web key gives False, and any web key
    ''' gives True.
    ''' </summary>
    Public ReadOnly Property IsProductKeyReadOnly As Boolean
        Get
            If Not Me.IsActivated Then
                Return True
            ElseIf Me.IsWebActivated Then
                Return True
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' A fresh list of wrappers is built from ActivateService on every get, so each read reflects
    ''' the service at that moment and repeated reads create new objects.
    ''' </summary>
    Public ReadOnly Property ActivatedKeys As List(Of ActivateKeyViewModel)
        Get
            Return Services.ActivateService.ActivatedKeys.Select(Function(c) New ActivateKeyViewModel(c)).ToList()
        End Get
    End Property
    Public ReadOnly Property IsActivated As Boolean
        Get
            Return Me.ActivatedKeys.Any()
        End Get
    End Property

    Public ReadOnly Property WebActivatedKeys As List(Of ActivateKeyViewModel)
        Get
            Return Services.WebActivateService.ActivatedKeys.Select(Function(c) New ActivateKeyViewModel(c)).ToList()
        End Get
    End Property
    Public ReadOnly Property IsWebActivated As Boolean
        Get
            Return Me.WebActivatedKeys.Any()
        End Get
    End Property

    ''' <summary>
    ''' Every entry carries the same folder because the setter writes it to all of them, so the
    ''' getter reads only the first; with no entries it gives Nothing.
    ''' </summary>
    Public Property OutputPath As String
        Get
            Return If(IsNothing(AutoOutputs) OrElse Not AutoOutputs.Any(), Nothing, AutoOutputs.FirstOrDefault().OutputPath)
        End Get
        Set
            ' With no entries, one new AutoOutput carrying the path is added first, and the loop
            ' below then covers it too.
            If IsNothing(AutoOutputs) OrElse Not AutoOutputs.Any() Then
                Dim x As New AutoOutput
                x.OutputPath = Value
                AutoOutputs.Add(x)
            End If

            For Each view In AutoOutputs
                view.OutputPath = Value
            Next
            ' The change is saved at once with InsertOrUpdateAutoViews then SaveChanges, the same
            ' pair used after every edit of the entries.
            RaisePropertyChanged(NameOf(OutputPath))
            Services.AutoOutputDatastoreService.InsertOrUpdateAutoViews(AutoOutputs)
            Services.AutoOutputDatastoreService.SaveChanges()
        End Set
    End Property

    Public ReadOnly Property AutoViewTitle As String
        Get
            ' All is True for an empty collection too, so no entries also yields an empty title.
            If AutoOutputs.All(Function(auto) IsNothing(auto.AutoView)) Then
                Return String.Empty
            End If

            ' Titles are joined in collection order; entries titled A and B give "A, B".
            Return String.Join(", ", AutoOutputs.Select(Function(auto) auto.AutoView.Title))
        End Get
    End Property
    Public ReadOnly Property SelectAutoViewContent As String
        Get
            ' An empty title means nothing is chosen yet, so the button offers SelectItem;
            ' otherwise it offers ChangeItem.
            If String.IsNullOrEmpty(AutoViewTitle) Then
                Return My.Resources.SelectItem
            Else
                Return My.Resources.ChangeItem
            End If
        End Get
    End Property

    Public Property IsDisplayMenu As Boolean
        Get
            ' Defaults to True when there are no entries; otherwise the first entry's flag stands
            ' for all, since the setter writes every entry.
            Return If(IsNothing(AutoOutputs) OrElse Not AutoOutputs.Any(), True, AutoOutputs.FirstOrDefault().IsDisplayMenu)
        End Get
        Set
            ' Mirrors the OutputPath setter: add one entry if empty, set the flag on each entry,
            ' notify, then save.
            If IsNothing(AutoOutputs) OrElse Not AutoOutputs.Any() Then
                Dim x As New AutoOutput
                x.IsDisplayMenu = Value
                AutoOutputs.Add(x)
            End If

            For Each view In AutoOutputs
                view.IsDisplayMenu = Value
            Next
            RaisePropertyChanged(NameOf(IsDisplayMenu))
            Services.AutoOutputDatastoreService.InsertOrUpdateAutoViews(AutoOutputs)
            Services.AutoOutputDatastoreService.SaveChanges()
        End Set
    End Property

    Public ReadOnly Property IsInstall As Boolean
        Get
            Return Services.WebInstallationService.IsInstall
        End Get
    End Property
    Public ReadOnly Property ServiceStatus As String
        Get
            If Not Me.IsInstall Then
                Return My.Resources.NotInstalled
            End If

            ' Each known state maps to its own resource string; a state not listed falls through
            ' to an empty string.
            Select Case Services.WebInstallationService.GetStatus()
                Case Services.WebInstallationService.ServiceStatus.Stopped
                    Return My.Resources.Stopped
                Case Services.WebInstallationService.ServiceStatus.StartPending
                    Return My.Resources.StartPending
                Case Services.WebInstallationService.ServiceStatus.StopPending
                    Return My.Resources.StopPending
                Case Services.WebInstallationService.ServiceStatus.Running
                    Return My.Resources.Running
                Case Services.WebInstallationService.ServiceStatus.ContinuePending
                    Return My.Resources.ContinuePending
                Case Services.WebInstallationService.ServiceStatus.PausePending
                    Return My.Resources.PausePending
                Case Services.WebInstallationService.ServiceStatus.Paused
                    Return My.Resources.Paused
            End Select

            Return String.Empty
        End Get
    End Property

#Region "有効化"
    Private _ActivateCommand As ViewModelCommand
    Public ReadOnly Property ActivateCommand As ViewModelCommand
        Get
            If _ActivateCommand Is Nothing Then
                _ActivateCommand = New ViewModelCommand(AddressOf Activate, AddressOf CanActivate)
            End If
            Return _ActivateCommand
        End Get
    End Property
    Private Function CanActivate() As Boolean
        ' Whitespace-only keys count as blank, so activation needs at least one visible character.
        Return Not String.IsNullOrWhiteSpace(Me.ProductKey)
    End Function
    Private Sub Activate()
        ' The activation state lives in the service, so after the call the three dependent
        ' properties are re-announced for bindings to re-read them.
        Dim result = Services.WebActivateService.Activate(Me.ProductKey)
        RaisePropertyChanged(NameOf(WebActivatedKeys))
        RaisePropertyChanged(NameOf(IsWebActivated))
        RaisePropertyChanged(NameOf(IsProductKeyReadOnly))
        ResultNotify(result)
    End Sub
    Private Sub ResultNotify(result As UnifaceActivator.Activator.ActivateResult)
        ' A result not listed here shows no dialog.
        Select Case result
            Case UnifaceActivator.Activator.ActivateResult.Success
                ModernDialog.ShowMessage(My.Resources.ActivateCompleted, My.Resources.Notice, MessageBoxButton.OK)
            Case UnifaceActivator.Activator.ActivateResult.NotFoundKey
                ModernDialog.ShowMessage(My.Resources.NotFoundKey, My.Resources.Notice, MessageBoxButton.OK)
            Case UnifaceActivator.Activator.ActivateResult.ActivatedKey
                ModernDialog.ShowMessage(My.Resources.ActivatedKey, My.Resources.Notice, MessageBoxButton.OK)
            Case UnifaceActivator.Activator.ActivateResult.NotConnectedServer
                ModernDialog.ShowMessage(My.Resources.NotConnectedServer, My.Resources.Notice, MessageBoxButton.OK)
            Case UnifaceActivator.Activator.ActivateResult.Exception
                ModernDialog.ShowMessage(My.Resources.Exception, My.Resources.Notice, MessageBoxButton.OK)
        End Select
    End Sub
#End Region

#Region "有効解除"
    Private _DeactivateCommand As ViewModelCommand
    Public ReadOnly Property DeactivateCommand As ViewModelCommand
        Get
            If _DeactivateCommand Is Nothing Then
                _DeactivateCommand = New ViewModelCommand(AddressOf Deactivate)
            End If
            Return _DeactivateCommand
        End Get
    End Property
    Private Sub Deactivate()
        ' Deactivates whatever key is currently in the key box, which the constructor seeds with
        ' the first web-activated key.
        Dim result = Services.WebActivateService.DeActivate(Me.ProductKey)
        RaisePropertyChanged(NameOf(WebActivatedKeys))
        RaisePropertyChanged(NameOf(IsWebActivated))
        RaisePropertyChanged(NameOf(IsProductKeyReadOnly))
        ResultNotify(result)

        ' The box is cleared only on success; clearing it through the setter also disables
        ' ActivateCommand until a new key is typed.
        If result = UnifaceActivator.Activator.ActivateResult.Success Then
            Me.ProductKey = String.Empty
        End If
    End Sub
#End Region

#Region "出力ディレクトリ選択"

    Private _SelectDirCommand As ViewModelCommand
    Public ReadOnly Property SelectDirCommand As ViewModelCommand
        Get
            If _SelectDirCommand Is Nothing Then
                _SelectDirCommand = New ViewModelCommand(AddressOf SelectDir)
            End If
            Return _SelectDirCommand
        End Get
    End Property
    Private Sub SelectDir()
        Dim dialog As New System.Windows.Forms.FolderBrowserDialog
        ' The dialog opens at the current folder when one is set, otherwise at its default
        ' location.
        If Not String.IsNullOrEmpty(OutputPath) Then
            dialog.SelectedPath = OutputPath
        End If

        If dialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' Assigning OutputPath writes the folder to every entry and saves through its setter;
            ' cancelling the dialog leaves everything unchanged.
            OutputPath = dialog.SelectedPath

            Services.AutoOutputDatastoreService.InsertOrUpdateAutoViews(AutoOutputs)
            Services.AutoOutputDatastoreService.SaveChanges()
        End If
    End Sub

#End Region

#Region "自動出力項目選択"

    Private _SelectAutoViewCommand As ViewModelCommand
    Public ReadOnly Property SelectAutoViewCommand As ViewModelCommand
        Get
            If _SelectAutoViewCommand Is Nothing Then
                _SelectAutoViewCommand = New ViewModelCommand(AddressOf SelectAutoView)
            End If
            Return _SelectAutoViewCommand
        End Get
    End Property
    Private Sub SelectAutoView()
        Dim viewModel As New AutoViewSelectWindowViewModel()

        Dim m As New TransitionMessage(viewModel, "AutoViewSelect")
        ' The result is read right after Raise, so the selection window must finish before Raise
        ' returns for IsChanged and SelectedAutoViews to hold the user's choice.
        Me.Messenger.Raise(m)

        ' An unchanged, empty or missing selection keeps the current entries as they are.
        If viewModel.IsChanged AndAlso
            Not IsNothing(viewModel.SelectedAutoViews) AndAlso
            viewModel.SelectedAutoViews.Any() Then

            ' The old entries are deleted from the datastore before the new set is built, so they
            ' are not kept alongside the new ones.
            Services.AutoOutputDatastoreService.DeleteAutoOutputs(Me.AutoOutputs)
            ' The path must be read before AutoOutputs is replaced, because OutputPath reads the
            ' first current entry; read afterwards it would come from the new entries.
            Dim currentPath = Me.OutputPath
            Dim currentMenu = Me.IsDisplayMenu
            ' Each distinct selected view becomes a new entry with the kept path, ordered by
            ' AutoView ID; choosing views with IDs 3 and 1 under folder P gives two entries, 1
            ' then 3, both with P.
            AutoOutputs = viewModel.SelectedAutoViews.Distinct().Select(Function(v)
                                                                            Dim result = AutoOutput.Create()
                                                                            result.AutoView = v.AutoView
                                                                            result.OutputPath = currentPath
                                                                            result.IsDisplayMenu = currentMenu

                                                                            Return result
                                                                        End Function).OrderBy(Function(v) v.AutoView.ID).ToObservableCollection()
            ' AutoViewTitle, SelectAutoViewContent and IsDisplayMenu derive from the new collection,
            ' so all three are re-announced before saving.
            RaisePropertyChanged(NameOf(AutoViewTitle))
            RaisePropertyChanged(NameOf(SelectAutoViewContent))
            RaisePropertyChanged(NameOf(IsDisplayMenu))
            Services.AutoOutputDatastoreService.InsertOrUpdateAutoViews(AutoOutputs)
            Services.AutoOutputDatastoreService.SaveChanges()
        End If
    End Sub
#End Region

#Region "インストール"
    Private _InstallCommand As ViewModelCommand
    Public ReadOnly Property InstallCommand As ViewModelCommand
        Get
            If _InstallCommand Is Nothing Then
                _InstallCommand = New ViewModelCommand(AddressOf InstallService)
            End If
            Return _InstallCommand
        End Get
    End Property

    Private Sub InstallService()
        ' The result dialog is shown before the status notices are raised, so the screen refreshes
        ' after the message is dismissed.
        Dim result = Services.WebInstallationService.Install()
        InstallResultNotify(result)
        RaisePropertyChanged(NameOf(IsInstall))
        RaisePropertyChanged(NameOf(ServiceStatus))
    End Sub
    Private Sub InstallResultNotify(result As WebInstallationService.InstallResult)
        Select Case result
            Case Services.WebInstallationService.InstallResult.Complete
                ModernDialog.ShowMessage(My.Resources.InstallCompleted, My.Resources.Notice, MessageBoxButton.OK)
            Case Services.WebInstallationService.InstallResult.Failure
                ModernDialog.ShowMessage(My.Resources.InstallFailure, My.Resources.Notice, MessageBoxButton.OK)
            Case Services.WebInstallationService.InstallResult.NotFoundInstaller
                ModernDialog.ShowMessage(My.Resources.NotFoundInstaller, My.Resources.Notice, MessageBoxButton.OK)
            Case Services.WebInstallationService.InstallResult.Exception
                ModernDialog.ShowMessage(My.Resources.Exception, My.Resources.Notice, MessageBoxButton.OK)
        End Select
    End Sub
#End Region

#Region "状態更新"
    Private _StatusUpdateCommand As ViewModelCommand
    Public ReadOnly Property StatusUpdateCommand As ViewModelCommand
        Get
            If _StatusUpdateCommand Is Nothing Then
                _StatusUpdateCommand = New ViewModelCommand(AddressOf StatusUpdate)
            End If
            Return _StatusUpdateCommand
        End Get
    End Property
    ''' <summary>
    ''' Shared by the timer tick and StatusUpdateCommand; raising the notices makes bindings re-read
    ''' IsInstall and ServiceStatus from the installation service.
    ''' </summary>
    Private Sub StatusUpdate()
        RaisePropertyChanged(NameOf(IsInstall))
        RaisePropertyChanged(NameOf(ServiceStatus))
    End Sub
#End Region

#Region "再起動"
    Private _RestartServiceCommand As ViewModelCommand
    Public ReadOnly Property RestartServiceCommand As ViewModelCommand
        Get
            If _RestartServiceCommand Is Nothing Then
                _RestartServiceCommand = New ViewModelCommand(AddressOf RestartService)
            End If
            Return _RestartServiceCommand
        End Get
    End Property
    Private Sub RestartService()
        ' The status is refreshed straight after the call and may still show a pending state; a
        ' later timer tick picks up the settled state.
        Services.WebInstallationService.RestartService()
        RaisePropertyChanged(NameOf(IsInstall))
        RaisePropertyChanged(NameOf(ServiceStatus))
    End Sub
#End Region

#Region "停止"
    Private _StopServiceCommand As ViewModelCommand
    Public ReadOnly Property StopServiceCommand As ViewModelCommand
        Get
            If _StopServiceCommand Is Nothing Then
                _StopServiceCommand = New ViewModelCommand(AddressOf StopService)
            End If
            Return _StopServiceCommand
        End Get
    End Property
    Private Sub StopService()
        ' As with restart, the immediate refresh may show a pending state until a later tick.
        Services.WebInstallationService.StopService()
        RaisePropertyChanged(NameOf(IsInstall))
        RaisePropertyChanged(NameOf(ServiceStatus))
    End Sub
#End Region

#Region "ウィンドウ表示"
    Private _ShowServiceWindowCommand As ViewModelCommand
    Public ReadOnly Property ShowServiceWindowCommand As ViewModelCommand
        Get
            If _ShowServiceWindowCommand Is Nothing Then
                _ShowServiceWindowCommand = New ViewModelCommand(AddressOf ShowServiceWindow)
            End If
            Return _ShowServiceWindowCommand
        End Get
    End Property
    Private Sub ShowServiceWindow()
        ' Only opens the service window; no status refresh follows, and the timer covers any
        ' change made there.
        Services.WebInstallationService.ShowServiceWindow()
    End Sub
#End Region

End Class
End Namespace
