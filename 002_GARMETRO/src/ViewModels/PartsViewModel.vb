' Lists the stored parts library for selection and copying. Initialize rebuilds the list from
' PartsDatastoreService each time, sorted by title and followed by one unsaved template part, and
' keeps the previous selection by ID where it can. Copying clones a part in the store, saves, and
' then calls Initialize so the list shows the clone.
Imports Livet.Commands

Namespace ViewModels
    Public Class PartsViewModel
        Inherits ViewModelBase
        Public Sub New()
            _Parts = New Livet.ObservableSynchronizedCollection(Of PartsDetailViewModel)
        End Sub

        Public Overrides Sub Initialize()
            ' The ID is compared only when a selection existed, so the default 0 is never matched
            ' by accident.
            Dim selectedID As Integer = 0
            Dim isSelectedIndex As Boolean = False
            If Not IsNothing(Me.SelectedParts) Then
                selectedID = Me.SelectedParts.Parts.ID
                isSelectedIndex = True
            End If

            Me.Parts.Clear()
            For Each partsItem In Services.PartsDatastoreService.GetParts.OrderBy(Function(c) c.Title)
                Me.Parts.Add(New PartsDetailViewModel(partsItem, False, 1))
            Next

            'Add Parts ViewModel
            Dim newModel = Models.Parts.Create()
            ' The template is rebuilt on every Initialize and always comes last, 400 by 200 with
            ' localized placeholder text; with three stored parts the list holds four entries and
            ' the template receives 4 as the third argument.
            newModel.Title = My.Resources.NewTitle
            newModel.Memo = My.Resources.NewMemo
            newModel.Width = 400
            newModel.Height = 200
            Me.Parts.Add(New PartsDetailViewModel(newModel, True, Me.Parts.Count + 1))

            If isSelectedIndex Then
                ' If the previously selected part is no longer stored, selection falls back to the
                ' first entry; the list is never empty because the template is always added, so
                ' SelectedParts is always set after Initialize.
                Dim result = Me.Parts.FirstOrDefault(Function(c) c.Parts.ID = selectedID)
                If (IsNothing(result)) Then
                    Me.SelectedParts = Me.Parts.FirstOrDefault()
                Else
                    Me.SelectedParts = result
                End If
            Else
                Me.SelectedParts = Me.Parts.FirstOrDefault()
            End If
        End Sub

        Private _Parts As Livet.ObservableSynchronizedCollection(Of PartsDetailViewModel)
        Public ReadOnly Property Parts As Livet.ObservableSynchronizedCollection(Of PartsDetailViewModel)
            Get
                Return _Parts
            End Get
        End Property

        Private _SelectedParts As PartsDetailViewModel
        Public Property SelectedParts As PartsDetailViewModel
            Get
                Return _SelectedParts
            End Get
            Set(value As PartsDetailViewModel)
                _SelectedParts = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

        Private _CopyPartsCommand As ListenerCommand(Of Models.Parts)
        Public Overloads ReadOnly Property CopyPartsCommand As ListenerCommand(Of Models.Parts)
            Get
                If _CopyPartsCommand Is Nothing Then
                    _CopyPartsCommand = New ListenerCommand(Of Models.Parts)(AddressOf CopyParts)
                End If
                Return _CopyPartsCommand
            End Get
        End Property
        Private Overloads Sub CopyParts(cloneTargetParts As Models.Parts)
            Dim cloneParts = Services.PartsDatastoreService.CloneParts(cloneTargetParts)
            ' Only the clone's title changes: the localized Copy text in parentheses and a space
            ' go in front, so copying a copy adds a second prefix.
            cloneParts.Title = $"({My.Resources.Copy}) " + cloneParts.Title
            Services.PartsDatastoreService.SaveChanges()
            ' Reloading re-sorts by title; the selection stays on the part that was selected
            ' before the copy, not on the clone.
            Initialize()
        End Sub
    End Class
End Namespace
