' Lists the saved views sorted by title and copies a view on command. Initialize rebuilds the
' bound list from the view datastore each time. It appends an unsaved "new view" entry at the end
' and keeps the earlier selection when its ID is still present. CopyView clones through the same
' datastore, saves, and then calls Initialize so the copy shows up in the list.
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.Windows
Imports Models
Imports Usecases

Namespace ViewModels
    Public Class ViewsViewModel
        Inherits ViewModelBase

        Private _Views As ObservableSynchronizedCollection(Of ViewsDetailViewModel) = New ObservableSynchronizedCollection(Of ViewsDetailViewModel)
        Private _SelectedView As ViewsDetailViewModel

        ''' <summary>
        ''' Runs through CopyViewCommand. The clone's title gets a prefix so it can be told apart,
        ''' e.g. "Home" becomes "(&lt;Copy text&gt;) Home".
        ''' </summary>
        Private Sub CopyView(cloneTargetView As Models.View)
            Dim cloneHideView As Models.View = Services.ViewDatastoreService.CloneView(cloneTargetView)

            cloneHideView.Title = "("c & My.Resources.Copy & ") " & cloneHideView.Title

            ' Saves before reloading, because Initialize reads the list back from the datastore.
            Services.ViewDatastoreService.SaveChanges()

            Me.Initialize()
        End Sub

        ''' <summary>
        ''' Can be called repeatedly: the selected view's ID is remembered first so the selection
        ''' can be restored after the list is rebuilt.
        ''' </summary>
        Public Overrides Sub Initialize()
            Dim needsLast As Boolean = False
            Dim lastId As Integer = 0
            If Not IsNothing(SelectedView) Then
                lastId = SelectedView.View.ID
                needsLast = True
            End If

            _Views.Clear()

            ' Saved views are passed False and 1; only the trailing template entry below is passed
            ' True.
            For Each view In Services.ViewDatastoreService.GetViews().OrderBy(Function(c) c.Title)
                Views.Add(New ViewsDetailViewModel(view, False, 1))
            Next

            ' The trailing entry is a 1920x1080 template built in memory and not saved here. Its
            ' last argument is Views.Count + 1, e.g. 4 when three saved views were loaded.
            Dim newView As Models.View = Models.View.Create()
            newView.Width = 1920
            newView.Height = 1080

            newView.Title = My.Resources.NewTitle
            newView.Memo = My.Resources.NewMemo
            Views.Add(New ViewsDetailViewModel(newView, True, Views.Count + 1))

            ' Falls back to the first entry when the remembered ID no longer exists. With no
            ' earlier selection it also picks the first entry, which is never Nothing because the
            ' template is always added.
            If needsLast Then
                Dim last = Views.FirstOrDefault(Function(c) c.View.ID = lastId)
                If IsNothing(last) Then
                    Me.SelectedView = Views.FirstOrDefault
                Else
                    Me.SelectedView = last
                End If
            Else
                Me.SelectedView = Views.FirstOrDefault
            End If
        End Sub

        Public ReadOnly Property Views As ObservableSynchronizedCollection(Of ViewsDetailViewModel)
            Get
                Return _Views
            End Get
        End Property

        Public Property SelectedView As ViewsDetailViewModel
            Get
                Return _SelectedView
            End Get
            Set(value As ViewsDetailViewModel)
                _SelectedView = value
                RaisePropertyChanged(NameOf(SelectedView))
            End Set
        End Property

        Private _CopyViewCommand As ListenerCommand(Of Models.View)

        Public ReadOnly Property CopyViewCommand As ListenerCommand(Of Models.View)
            Get
                If _CopyViewCommand Is Nothing Then
                    _CopyViewCommand = New ListenerCommand(Of Models.View)(AddressOf CopyView)
                End If
                Return _CopyViewCommand
            End Get
        End Property
    End Class

End Namespace
