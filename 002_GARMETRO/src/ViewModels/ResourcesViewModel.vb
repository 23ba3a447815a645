' Rebuilds the bindable resource list from the datastore service each time Initialize runs, then
' sets the selection again. The selection is exposed through a notifying property, so bound views
' follow every change.
Imports Livet
Imports Models

Namespace ViewModels
Public Class ResourcesViewModel
    Inherits ViewModelBase

    Private ReadOnly _Resources As ObservableSynchronizedCollection(Of ResourcesDetailViewModel) = New ObservableSynchronizedCollection(Of ResourcesDetailViewModel)()
    Public Sub New()
    End Sub

    Public Overrides Sub Initialize()
        ' The old detail objects are replaced by new ones, so the selection is matched again by
        ' resource ID rather than by reference, and the ID must be read before the list is
        ' cleared.
        Dim isChanged As Boolean = False
        Dim currentResourceID As Integer = 0
        If Not IsNothing(SelectedResource) Then
            currentResourceID = SelectedResource.Resource.ID
            isChanged = True
        End If

        ' Clearing first keeps repeated Initialize calls from stacking duplicate entries.
        _Resources.Clear()

        For Each item In Services.ResourceDatastoreService.GetResources() _
                        .OrderBy(Function(w) w.Title)
            _Resources.Add(New ResourcesDetailViewModel(item, False, 1))
        Next

        Dim model As Resource = Resource.Create()
        model.Title = My.Resources.Resources.NewTitle
        model.Memo = My.Resources.Resources.NewMemo
        model.DataStoreType = 0
        ' Count already includes the stored entries, so with three stored resources this entry
        ' gets 4, while each stored entry gets 1.
        _Resources.Add(New ResourcesDetailViewModel(model, True, _Resources.Count + 1))

        If isChanged Then
            Dim item As ResourcesDetailViewModel = Me.Resources.FirstOrDefault(Function(c) c.Resource.ID = currentResourceID)

            ' A previously selected resource that no longer comes back from the service falls back
            ' to the first entry.
            If IsNothing(item) Then
                Me.SelectedResource = Me.Resources.FirstOrDefault
            Else
                Me.SelectedResource = item
            End If
        Else
            Me.SelectedResource = Me.Resources.FirstOrDefault
        End If

    End Sub

    Public ReadOnly Property Resources As ObservableSynchronizedCollection(Of ResourcesDetailViewModel)
        Get
            Return _Resources
        End Get
    End Property

    Private _SelectedResource As ResourcesDetailViewModel
    Public Property SelectedResource As ResourcesDetailViewModel
        Get
            Return _SelectedResource
        End Get
        Set
            ' Notification is raised on every set, even when the value is unchanged.
            _SelectedResource = Value
            RaisePropertyChanged("SelectedResource")
        End Set
    End Property

End Class
End Namespace
