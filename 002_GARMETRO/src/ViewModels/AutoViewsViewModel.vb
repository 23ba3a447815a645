' Builds the list of saved AutoViews shown on the list page and keeps the user's selection across
' reloads.
Imports Livet
Imports GARMETRO.Services
Imports GARMETRO.Models

Namespace ViewModels
    Public Class AutoViewsViewModel
        Inherits ViewModelBase

        Public Overrides Sub Initialize()
            ' Remembers the selected item's ID before the list is cleared, so the same AutoView
            ' can be selected again after reloading.
            Dim selectedID As Integer = 0
            Dim selectedFlag = False
            If Not IsNothing(SelectedAutoView) Then

                selectedID = SelectedAutoView.AutoView.ID
                selectedFlag = True
            End If
            _AutoViews.Clear()

            For Each item In From c In Services.AutoViewDatastoreService.GetAutoViews Order By c.Title Select c
                _AutoViews.Add(New AutoViewsDetailViewModel(item, False, 1))
            Next
            ' A new, unsaved AutoView with a localized placeholder title and memo is appended
            ' after the stored ones, which are sorted by title; with three stored, it is created
            ' with 4.
            Dim newAutoView = Models.AutoView.Create()
            newAutoView.Title = My.Resources.Resources.NewTitle
            newAutoView.Memo = My.Resources.Resources.NewMemo
            _AutoViews.Add(New AutoViewsDetailViewModel(newAutoView, True, _AutoViews.Count + 1))
            If selectedFlag Then
                Dim selected = AutoViews.FirstOrDefault(Function(c) c.AutoView.ID = selectedID)
                ' If the remembered ID is no longer in the list, or nothing was selected before,
                ' the first item is selected.
                If IsNothing(selected) Then
                    SelectedAutoView = AutoViews.FirstOrDefault
                    Return
                End If
                SelectedAutoView = selected
            Else
                SelectedAutoView = AutoViews.FirstOrDefault
            End If
        End Sub

        Private _AutoViews As ObservableSynchronizedCollection(Of AutoViewsDetailViewModel) = New ObservableSynchronizedCollection(Of AutoViewsDetailViewModel)
        Public ReadOnly Property AutoViews As ObservableSynchronizedCollection(Of AutoViewsDetailViewModel)
            Get
                Return _AutoViews
            End Get
        End Property

        Private _SelectedAutoView As AutoViewsDetailViewModel
        Public Property SelectedAutoView As AutoViewsDetailViewModel
            Get
                Return _SelectedAutoView
            End Get
            Set(ByVal value As AutoViewsDetailViewModel)
                _SelectedAutoView = value
                RaisePropertyChanged("SelectedAutoView")
            End Set
        End Property

    End Class
End Namespace
