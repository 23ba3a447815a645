' Backs one entry in the list of automatic views. It exposes the view's title and memo, and it
' picks the outline image and button text by whether the entry is a placeholder for a new view. It
' offers two commands. Edit-or-create opens the edit page with a view to work on. Create-shortcut
' runs three steps in order: a screen-selection window, then a save-file dialog, then a WSH COM
' call that writes a .lnk launching this program with the view ID and the screen's device name;
' cancelling any step ends the chain quietly.
Imports FirstFloor.ModernUI.Presentation
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.IO
Imports Livet.EventListeners
Imports System.Windows
Imports System.Windows.Input
Imports System.IO
Imports Microsoft.Win32
Imports Models
Imports Usecases
Imports GARMETRO.ViewModels

Public Class AutoViewsDetailViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' createFlag marks a placeholder entry used to make a new view, and autoViewNumber only feeds
    ''' that view's default title (3 gives My.Resources.AutoView followed by "3").
    ''' </summary>
    Sub New(AutoView As AutoView, Optional createFlag As Boolean = False, Optional autoViewNumber As Integer = 1)
        MyBase.New

        Me.AutoView = AutoView
        Me.CreateFlag = createFlag
        Me.AutoViewNumber = autoViewNumber
    End Sub

    Private _AutoView As AutoView
    Public Property AutoView As AutoView
        Get
            Return _AutoView
        End Get
        Private Set(value As AutoView)
            _AutoView = value
        End Set
    End Property

    Private _CreateFlag As Boolean
    Public Property CreateFlag As Boolean
        Get
            Return _CreateFlag
        End Get
        Private Set(value As Boolean)
            _CreateFlag = value
        End Set
    End Property

    Public ReadOnly Property Title As String
        Get
            Return AutoView.Title
        End Get
    End Property

    Public ReadOnly Property ShortcutFileName As String
        Get
            ' Suggested name in the save dialog, for example a title of "Lobby" gives "Lobby.lnk".
            Return AutoView.Title + ".lnk"
        End Get
    End Property

    Public ReadOnly Property Memo As String
        Get
            Return AutoView.Memo
        End Get
    End Property

    Public ReadOnly Property OutlineImage As String
        Get
            ' Placeholder entries show no outline image; real views share one resource image.
            If CreateFlag Then Return Nothing Else Return My.Resources.AutoViewImage
        End Get
    End Property

    Public ReadOnly Property EditButtonContent As String
        Get
            If CreateFlag Then Return My.Resources.Create Else Return My.Resources.Edit
        End Get
    End Property

    Private _AutoViewNumber As Integer
    Public Property AutoViewNumber As Integer
        Get
            Return _AutoViewNumber
        End Get
        Private Set(value As Integer)
            _AutoViewNumber = value
        End Set
    End Property

    Private _EditOrCreateCommand As ListenerCommand(Of IInputElement)
    Public ReadOnly Property EditOrCreateCommand As ListenerCommand(Of IInputElement)
        Get
            ' Built lazily on first read and then reused, so every binding gets the same command
            ' instance.
            If _EditOrCreateCommand Is Nothing Then
                _EditOrCreateCommand = New ListenerCommand(Of IInputElement)(AddressOf EditOrCreate)
            End If
            Return _EditOrCreateCommand
        End Get
    End Property

    ''' <summary>
    ''' In create mode the entry's own AutoView is renamed and its memo cleared in place before
    ''' navigating. In edit mode the page receives whatever the datastore service returns for this
    ''' ID instead of the list's instance. The input element is passed on as the GoToPage target.
    ''' </summary>
    Private Sub EditOrCreate(ByVal parameter As IInputElement)
        Dim targetAutoView As AutoView = Me.AutoView
        If CreateFlag Then
            targetAutoView.Title = My.Resources.AutoView + AutoViewNumber.ToString
            targetAutoView.Memo = String.Empty
        Else
            targetAutoView = Services.AutoViewDatastoreService.GetAutoView(AutoView.ID)
        End If
        NavigationCommands.GoToPage.Execute(New NavigateUri(Of AutoView)("/Pages/AutoViewEdits/AutoViewEdit.xaml", targetAutoView), parameter)
    End Sub

    Private _CreateShortcutCommand As ViewModelCommand
    Public ReadOnly Property CreateShortcutCommand As ViewModelCommand
        Get
            If _CreateShortcutCommand Is Nothing Then
                _CreateShortcutCommand = New ViewModelCommand(AddressOf CreateShortcut)
            End If
            Return _CreateShortcutCommand
        End Get

    End Property

    Private Sub CreateShortcut()
        Dim selectDisplayWindowViewModel = New DisplaySelectWindowViewModel
        Dim selectDisplayMessage As TransitionMessage
        selectDisplayMessage = New TransitionMessage(selectDisplayWindowViewModel, "DisplaySelect")
        Messenger.Raise(selectDisplayMessage)

        ' SelectedScreen is read right after Raise, so the selection window must have closed by
        ' this point; Nothing means the user chose no screen.
        If IsNothing(selectDisplayWindowViewModel.SelectedScreen) Then Return


        Dim savingFileSelectionMessage = New SavingFileSelectionMessage("SaveingFile")
        savingFileSelectionMessage.Filter = My.Resources.ShortcutFilter
        savingFileSelectionMessage.FileName = ShortcutFileName
        Messenger.Raise(savingFileSelectionMessage)
        ' A Nothing response means the save dialog was cancelled, so no shortcut is written.
        If IsNothing(savingFileSelectionMessage.Response) Then Return

        Dim shell As IWshRuntimeLibrary.WshShell = New IWshRuntimeLibrary.WshShell()
        Dim startup As IWshRuntimeLibrary.IWshShortcut = Nothing

        Try
            ' Path.Combine with one argument returns that path unchanged.
            Dim shortcutPath = Path.Combine(savingFileSelectionMessage.Response)
            Dim selfPath = System.Reflection.Assembly.GetExecutingAssembly().Location
            startup = shell.CreateShortcut(shortcutPath)
            startup.TargetPath = selfPath
            ' Each option and its value are quoted as one argument, for example ID 12 on
            ' "\\.\DISPLAY2" gives "-P 12" "-DN \\.\DISPLAY2".
            startup.Arguments = """-P " & AutoView.ID & """" + " ""-DN " + selectDisplayWindowViewModel.SelectedScreen.DeviceName + """"
            ' In WSH, 1 means the target opens in a normal window.
            startup.WindowStyle = 1
            ' ",0" selects the first icon embedded in the running executable.
            startup.IconLocation = selfPath + ",0"
            startup.Save()

            ModernDialog.ShowMessage(My.Resources.CreateShortcutCompleted, My.Resources.Notice, MessageBoxButton.OK)
        Catch ex As Exception
            ' Any failure while creating or saving shows the same generic error notice, and the
            ' exception details are not shown.
            ModernDialog.ShowMessage(My.Resources.ErrorCreateShortcut, My.Resources.Notice, MessageBoxButton.OK)
        Finally
            ' Runs on success and on failure; startup is still Nothing if shell.CreateShortcut
            ' threw, so only the shell is released in that case.
            ' Only COM objects are released; a shell object that is not one has nothing to release.
            If Not IsNothing(startup) AndAlso System.Runtime.InteropServices.Marshal.IsComObject(startup) Then
                System.Runtime.InteropServices.Marshal.FinalReleaseComObject(startup)
            End If
            If System.Runtime.InteropServices.Marshal.IsComObject(shell) Then System.Runtime.InteropServices.Marshal.FinalReleaseComObject(shell)
        End Try
    End Sub

End Class
