' Lists the catalogue of parts for the user to choose from and reports the choice back through
' SelectedParts and IsList. The constructor wraps each part from the datastore service in a detail
' view model, ordered by title. Either select command then records the picked item and the
' single-versus-list flag before raising a Close interaction message, so anything reading the two
' properties after the window closes sees the final choice.
Imports Models
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.EventListeners
Imports Livet.Messaging.IO
Imports System.Windows
Imports System.Windows.Controls

Namespace ViewModels
Public Class PartsSelectWindowViewModel
    Inherits ViewModelBase

#Region "Parts変更通知プロパティ"
    ''' <summary>
    ''' Filled once in the constructor; Livet's synchronized collection raises collection-change
    ''' notifications for the bound list.
    ''' </summary>
    Private _Parts As New ObservableSynchronizedCollection(Of PartsSelectWindowDetailViewModel)
    Public ReadOnly Property Parts As ObservableSynchronizedCollection(Of PartsSelectWindowDetailViewModel)
        Get
            Return Me._Parts
        End Get
    End Property
#End Region

#Region "SelectedParts変更通知プロパティ"
    ''' <summary>
    ''' Stays Nothing until one of the two select commands sets it.
    ''' </summary>
    Private _SelectedParts As PartsSelectWindowDetailViewModel

    Public Property SelectedParts As PartsSelectWindowDetailViewModel
        Get
            Return Me._SelectedParts
        End Get
        Set(value As PartsSelectWindowDetailViewModel)
            Me._SelectedParts = value
            Me.RaisePropertyChanged("SelectedParts")
        End Set
    End Property
#End Region

#Region "IsList変更通知プロパティ"
    ''' <summary>
    ''' False means the part was picked as a single item (SelectItem), True as a list
    ''' (SelectListItem); it is False before any command runs.
    ''' </summary>
    Private _IsList As Boolean

    Public Property IsList As Boolean
        Get
            Return Me._IsList
        End Get
        Set(value As Boolean)
            Me._IsList = value
            Me.RaisePropertyChanged("IsList")
        End Set
    End Property
#End Region

    Public Sub New()
        Me._Parts.Clear()

        ' Ordering by Title gives the catalogue alphabetical order by string comparison, e.g.
        ' titles Gauge, Alarm are shown as Alarm, Gauge.
        For Each items As Parts In Services.PartsDatastoreService.GetParts.OrderBy(Function(c) c.Title)
            Me._Parts.Add(New PartsSelectWindowDetailViewModel(items))
        Next
    End Sub

#Region "SelectItemCommand"
    Private _SelectItemCommand As ListenerCommand(Of PartsSelectWindowDetailViewModel)

    Public ReadOnly Property SelectItemCommand As ListenerCommand(Of PartsSelectWindowDetailViewModel)
        Get

            ' Created on first access and cached, so the view always binds to the same command
            ' instance.
            If _SelectItemCommand Is Nothing Then
                _SelectItemCommand = New ListenerCommand(Of PartsSelectWindowDetailViewModel)(AddressOf SelectItem)
            End If

            Return _SelectItemCommand
        End Get
    End Property

    Private Sub SelectItem(parameter As PartsSelectWindowDetailViewModel)
        ' Both properties are set before Close is raised, so they already hold their final values
        ' when the window shuts.
        Me.SelectedParts = parameter
        Me.IsList = False

        Me.Messenger.Raise(New InteractionMessage("Close"))
    End Sub
#End Region

#Region "SelectListItemCommand"
    Private _SelectListItemCommand As ListenerCommand(Of PartsSelectWindowDetailViewModel)

    Public ReadOnly Property SelectListItemCommand As ListenerCommand(Of PartsSelectWindowDetailViewModel)
        Get

            If _SelectListItemCommand Is Nothing Then
                _SelectListItemCommand = New ListenerCommand(Of PartsSelectWindowDetailViewModel)(AddressOf SelectListItem)
            End If

            Return _SelectListItemCommand
        End Get
    End Property

    Private Sub SelectListItem(parameter As PartsSelectWindowDetailViewModel)
        ' Same order as SelectItem, differing only in IsList being True.
        Me.SelectedParts = parameter
        Me.IsList = True

        Me.Messenger.Raise(New InteractionMessage("Close"))
    End Sub
#End Region

End Class
End Namespace
