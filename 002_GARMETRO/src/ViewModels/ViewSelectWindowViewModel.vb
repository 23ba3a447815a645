' Builds the list of selectable views and records the one picked. Construction loads every view
' from the datastore service, sorted by title and wrapped one item per view; the select command
' stores the chosen item in SelectedView, with change notification, and then raises a "Close"
' message for the window side to act on.
Imports Livet.Commands
Imports Livet.Messaging

Namespace ViewModels

Public Class ViewSelectWindowViewModel
    Inherits ViewModelBase

    Public Sub New()
        GetViews()
    End Sub
    Public Sub GetViews()
        ' Safe on the first call because the field initializer runs before the constructor body;
        ' the cleared list is then replaced by the reassignment below.
        _Views.Clear()
        _Views = Services.ViewDatastoreService.GetViews().OrderBy(Function(c) c.Title).Select(Function(p) New ViewSelectWindowDetailViewModel(p)).ToList
    End Sub

    Private _Views As New List(Of ViewSelectWindowDetailViewModel)
    Public ReadOnly Property Views As List(Of ViewSelectWindowDetailViewModel)
        Get
            Return _Views
        End Get
    End Property

    Private _SelectedView As ViewSelectWindowDetailViewModel
    Public Property SelectedView As ViewSelectWindowDetailViewModel
        Get
            Return _SelectedView
        End Get
        Set(value As ViewSelectWindowDetailViewModel)
            _SelectedView = value
            Me.RaisePropertyChanged(NameOf(Me.SelectedView))
        End Set
    End Property

    Private _SelectItemCommand As ListenerCommand(Of ViewSelectWindowDetailViewModel)
    Public ReadOnly Property SelectItemCommand As ListenerCommand(Of ViewSelectWindowDetailViewModel)
        Get
            If _SelectItemCommand Is Nothing Then
                _SelectItemCommand = New ListenerCommand(Of ViewSelectWindowDetailViewModel)(AddressOf SelectItem)
            End If
            Return _SelectItemCommand
        End Get
    End Property

    Private Sub SelectItem(parameter As ViewSelectWindowDetailViewModel)
        ' Stored before the close message is raised, so the choice is already in place when the
        ' window reacts to it.
        Me.SelectedView = parameter
        Me.Messenger.Raise(New InteractionMessage("Close"))

    End Sub

End Class
End Namespace
