' Supplies the main window's title, the trial start-up routine and the Delete, Undo and Redo
' commands. TrialCheck acts only in trial mode: it arms a timer that ends the app, copies the
' database file, points the view datastore at sample data, copies sample files and repoints
' matching resources. It then shows the trial message and raises a help-window transition. Delete,
' Undo and Redo hold no state: each finds the NavigateUserControl in the main window and forwards
' to its view model's command when that command exists and can execute.
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports System.Windows
Imports System.Windows.Interop
Imports System.Windows.Threading
Imports Usecases

Namespace ViewModels
Public Class MainWindowViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Serves both as the timer interval and as the day count (10) formatted into both trial
    ''' messages.
    ''' </summary>
    Private ReadOnly TrialLimit As TimeSpan = TimeSpan.FromDays(10)

    Private TrialTimer As System.Windows.Threading.DispatcherTimer

    Public ReadOnly Property Title As String
        Get
            ' Builds "<ProductName>-<Version>", with "-<Trial text>" appended in trial mode.
            Dim ret As String = My.Application.Info.ProductName
            ret &= "-" & My.Application.Info.Version.ToString

            If Services.ActivateService.IsTrial Then
                ret &= "-" & My.Resources.Trial
            End If

            Return ret
        End Get
    End Property

    Private _TrialCheckCommand As ViewModelCommand

    Public ReadOnly Property TrialCheckCommand As ViewModelCommand
        Get
            If _TrialCheckCommand Is Nothing Then
                _TrialCheckCommand = New ViewModelCommand(AddressOf TrialCheck)
            End If
            Return _TrialCheckCommand
        End Get
    End Property

    ''' <summary>
    ''' Runs through TrialCheckCommand and does nothing outside trial mode.
    ''' </summary>
    Private Sub TrialCheck()

        If Services.ActivateService.IsTrial Then
            '体験版期限開始
            TrialTimer = New DispatcherTimer(TrialLimit, DispatcherPriority.Normal, Sub()
                                                                                        ' Fires on the UI dispatcher once TrialLimit has
                                                                                        ' elapsed, then shows the limit message and shuts
                                                                                        ' the application down.
                                                                                        ModernDialog.ShowMessage(String.Format(My.Resources.TrialLimitOverMessage, TrialLimit.TotalDays), My.Resources.TrialLimitOverTitle, MessageBoxButton.OK)
                                                                                        Application.Current.Shutdown()
                                                                                    End Sub, DispatcherHelper.UIDispatcher)
            TrialTimer.Start()

            Try
                'データベース保存
                Dim trialSourcePath = Usecases.ApplicationPathService.GetDatabasePath
                Dim trialDestinationPath = Usecases.ApplicationPathService.GetTrialRecreatePath
                ' Overwrite is enabled so a copy left by an earlier run is replaced. The copy is
                ' made before the context is switched to the sample data.
                System.IO.File.Copy(trialSourcePath, trialDestinationPath, True)

                'サンプルデータ
                Dim trialfolder As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, My.Settings.SampleDataPath)
                ' The view datastore is switched to the sample folder before resources are read
                ' and repointed below.
                Services.ViewDatastoreService.ReplaceContext(trialfolder)

                'サンプルファイル
                Dim stmpFileFolder As String = System.IO.Path.Combine(My.Application.Info.DirectoryPath, My.Settings.SampleFilePath)
                Dim trialFiles As IEnumerable(Of System.IO.FileInfo) = System.IO.Directory.GetFiles(stmpFileFolder) _
                    .Select(Function(c) New System.IO.FileInfo(c))
                Dim resources = Services.ResourceDatastoreService.GetResources
                For Each trialFile In trialFiles
                    Dim trialSourceFile = trialFile.FullName
                    Dim trialDestinationFile = System.IO.Path.Combine(Usecases.ApplicationPathService.GetSamplesPath, trialFile.Name)
                    System.IO.File.Copy(trialSourceFile, trialDestinationFile, True)
                    ' Matching is by substring on the file name, and the first hit wins. For
                    ' example, a resource path ending in "\logo.png" matches the sample file
                    ' "logo.png".
                    Dim matchResource = resources.FirstOrDefault(Function(c) c.FilePath.Contains(trialFile.Name))
                    If Not IsNothing(matchResource) Then
                        matchResource.FilePath = trialDestinationFile
                    End If
                Next
                ' A single save after the loop stores every repointed path at once.
                Services.ResourceDatastoreService.SaveChanges()

            Catch ex As Exception

            End Try

            ' Any exception in the steps above ends them early, but this message and the help
            ' transition still follow.
            ModernDialog.ShowMessage(String.Format(My.Resources.TrialMessage, TrialLimit.TotalDays), Me.Title, MessageBoxButton.OK)

            Dim vm = New HelpWindowViewModel(My.Settings.HelpMainWindowIndex)
            Dim trMsg = New TransitionMessage(vm, "TrialHelp")
            ' Raised asynchronously, so TrialCheck returns without waiting for the help window.
            Me.Messenger.RaiseAsync(trMsg)
        End If
    End Sub

    Private _DeleteCommand As ViewModelCommand

    Public ReadOnly Property DeleteCommand As ViewModelCommand
        Get
            If _DeleteCommand Is Nothing Then
                _DeleteCommand = New ViewModelCommand(AddressOf Delete)
            End If
            Return _DeleteCommand
        End Get
    End Property

    ''' <summary>
    ''' Each guard returns silently: no NavigateUserControl found, a view model without
    ''' IHasDeleteCommand, or a command that cannot run.
    ''' </summary>
    Private Sub Delete()
        Dim vm = Application.Current.MainWindow.TryFindChild(Of NavigateUserControl)
        If IsNothing(vm) Then
            Return
        End If

        Dim c = TryCast(vm.DataContext, IHasDeleteCommand)
        If IsNothing(c) Then
            Return
        End If

        ' CanExecute is checked here because calling Execute directly would bypass the command's
        ' own enabled state.
        If Not c.DeleteCommand.CanExecute Then
            Return
        End If

        c.DeleteCommand.Execute()
    End Sub

    Private _UndoCommand As ViewModelCommand

    Public ReadOnly Property UndoCommand As ViewModelCommand
        Get
            If _UndoCommand Is Nothing Then
                _UndoCommand = New ViewModelCommand(AddressOf Undo)
            End If
            Return _UndoCommand
        End Get
    End Property

    ''' <summary>
    ''' Uses the same lookup as Delete, but goes through IHasUndoRedoCommand.
    ''' </summary>
    Private Sub Undo()
        Dim vm = Application.Current.MainWindow.TryFindChild(Of NavigateUserControl)
        If IsNothing(vm) Then
            Return
        End If

        Dim c = TryCast(vm.DataContext, IHasUndoRedoCommand)
        If IsNothing(c) Then
            Return
        End If

        If Not c.UndoCommand.CanExecute Then
            Return
        End If

        c.UndoCommand.Execute()
    End Sub

    Private _RedoCommand As ViewModelCommand

    Public ReadOnly Property RedoCommand As ViewModelCommand
        Get
            If _RedoCommand Is Nothing Then
                _RedoCommand = New ViewModelCommand(AddressOf Redo)
            End If
            Return _RedoCommand
        End Get
    End Property

    ''' <summary>
    ''' Mirrors Undo, using the RedoCommand of the same interface.
    ''' </summary>
    Private Sub Redo()
        Dim vm = Application.Current.MainWindow.TryFindChild(Of NavigateUserControl)
        If IsNothing(vm) Then
            Return
        End If

        Dim c = TryCast(vm.DataContext, IHasUndoRedoCommand)
        If IsNothing(c) Then
            Return
        End If

        If Not c.RedoCommand.CanExecute Then
            Return
        End If

        c.RedoCommand.Execute()
    End Sub
End Class
End Namespace
