' Builds the ordered list of help pages for the current language and tracks which page is shown,
' with back and forward commands that step through that list. The constructor fills the collection
' once from disk and then picks a starting page. Every later selection change goes through
' SelectedHelp, which also refreshes ImageSource and both commands' enabled state. The
' collection's order is the paging order.
Imports System.IO
Imports System.Windows.Threading
Imports Livet
Imports Livet.Commands
Imports GARMETRO.ViewModels
Imports GARMETRO.Models

Namespace ViewModels
Public Class HelpWindowViewModel
    Inherits ViewModelBase

    Private _Helps As New ObservableSynchronizedCollection(Of HelpWindowDetailViewModel)
    Private _SelectedHelp As HelpWindowDetailViewModel

    ''' <summary>
    ''' 侧边栏显示ViewModel的ObservableSynchronizedCollection
    ''' </summary>
    ''' <param name="showIndex">指定活动页面的画面ID</param>
    Public Sub New(showIndex As String)

        ' The folder is the application directory, then the configured help folder, then the
        ' current language's name, so each language keeps its own pages; a missing folder leaves
        ' the list empty.
        Dim directoryPath = Path.Combine(My.Application.Info.DirectoryPath, My.Settings.HelpDirectoryPath, My.Settings.Language.Name)

        _Helps.Clear()

        If Directory.Exists(directoryPath) Then
            ' Each matching file becomes a detail item, and ToList builds them all before sorting.
            ' The sort is by Index1, Index2, Index3 and finally Title, and that order decides
            ' which page back and forward reach.
            Dim helpItems = Directory.GetFiles(directoryPath, My.Settings.HelpFileExtension).Select(Function(c) New HelpWindowDetailViewModel(c)).ToList().OrderBy(Function(c) c.Index1).ThenBy(Function(c) c.Index2).ThenBy(Function(c) c.Index3).ThenBy(Function(c) c.Title)

            For Each helpItem In helpItems
                _Helps.Add(helpItem)
            Next
        End If

        ' This runs after loading so that the requested page is searched for in the finished,
        ' sorted list.
        SetShowIndex(showIndex)
    End Sub

    Public ReadOnly Property Helps As ObservableSynchronizedCollection(Of HelpWindowDetailViewModel)
        Get
            Return _Helps
        End Get
    End Property

    Public Property SelectedHelp As HelpWindowDetailViewModel
        Get
            Return _SelectedHelp
        End Get
        Set(value As HelpWindowDetailViewModel)
            _SelectedHelp = value
            RaisePropertyChanged("SelectedHelp")
            ' ImageSource is derived from the selection, so it needs its own notification whenever
            ' the selection changes.
            RaisePropertyChanged("ImageSource")
            ' Re-querying both commands here keeps the buttons in step with every selection
            ' change, including the one made in the constructor.
            Me.GoBackCommand.RaiseCanExecuteChanged()
            Me.GoForwardCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public ReadOnly Property ImageSource As String
        Get
            ' This is Nothing when no page is selected, and otherwise the selected item's file
            ' path.
            Return If(IsNothing(_SelectedHelp), Nothing, _SelectedHelp.Path)
        End Get
    End Property

    ''' <summary>
    ''' 设置活动页面的画面ID
    ''' </summary>
    ''' <param name="showIndex">指定活动页面的画面ID</param>
    Private Sub SetShowIndex(showIndex As String)
        If _Helps.Any() Then

            ' This picks the first item in sorted order whose Title starts with showIndex; if none
            ' matches, the first page is shown. With an empty list nothing is selected.
            Dim showFolder = _Helps.FirstOrDefault(Function(c) c.Title.IndexOf(showIndex) = 0)

            If IsNothing(showFolder) Then
                SelectedHelp = _Helps(0)
            Else
                SelectedHelp = showFolder
            End If
        End If
    End Sub

    Private _GoBackCommand As ViewModelCommand
    Public ReadOnly Property GoBackCommand As ViewModelCommand
        Get
            If _GoBackCommand Is Nothing Then
                _GoBackCommand = New ViewModelCommand(AddressOf GoBack, AddressOf CanGoBack)
            End If
            Return _GoBackCommand
        End Get
    End Property

    Private Function CanGoBack() As Boolean
        ' IndexOf gives -1 when the selection is Nothing or not in the list, so back is disabled
        ' then as well as on the first page.
        If _Helps.IndexOf(_SelectedHelp) > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub GoBack()
        If _Helps.Any() Then
            Dim currentIdx = _Helps.IndexOf(_SelectedHelp)
            If currentIdx = 0 Then
                Exit Sub
            End If
            SelectedHelp = _Helps(currentIdx - 1)
        End If
    End Sub

    Private _GoForwardCommand As ViewModelCommand
    Public ReadOnly Property GoForwardCommand As ViewModelCommand
        Get
            If _GoForwardCommand Is Nothing Then
                _GoForwardCommand = New ViewModelCommand(AddressOf GoForward, AddressOf CanGoForward)
            End If
            Return _GoForwardCommand
        End Get
    End Property

    Private Function CanGoForward() As Boolean
        ' With three pages the last index is 2, so forward is enabled at 0 and 1. An empty list
        ' gives -1 < -1, which is false.
        If _Helps.IndexOf(_SelectedHelp) < _Helps.Count - 1 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Sub GoForward()
        If _Helps.Any() Then
            Dim currentIdx = _Helps.IndexOf(_SelectedHelp)
            ' This uses the same bound as CanGoForward, so a direct call on the last page changes
            ' nothing.
            If currentIdx < _Helps.Count - 1 Then
                SelectedHelp = _Helps(currentIdx + 1)
            End If
        End If
    End Sub

End Class
End Namespace
