' Backs the edit screen for one display part: it exposes the part's name, memo and size to a
' property grid, keeps view-model wrappers for the part's placed items, and provides commands to
' add, copy, delete and step through those items. Every edit to the part or its item list is
' recorded with UndoRedoService as a paired undo/redo action and marks the screen as changed,
' which controls saving and the prompt on leaving. Navigating in supplies the part through
' Parameter; the undo history and the cached item list are reset first so nothing from an earlier
' session carries over. Saving or deleting writes through PartsDatastoreService and returns to the
' parts list page, while leaving with unsaved changes asks whether to discard them.
Option Explicit On
Option Strict On

Imports System.ComponentModel
Imports FirstFloor.ModernUI.Presentation
Imports FirstFloor.ModernUI.Windows.Controls
Imports FirstFloor.ModernUI.Windows.Navigation
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.IO
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GARMETRO.Attribute
Imports GARMETRO.Editor
Imports Models
Imports Services

Namespace ViewModels
    ''' <summary>
    ''' The two interfaces expose UndoCommand, RedoCommand and the item-delete command under shared
    ''' names, so shell-level bindings can reach them without knowing this class.
    ''' </summary>
    Public Class PartsEditViewModel
        Inherits ViewModelBase(Of Parts)

        Implements IHasUndoRedoCommand, IHasDeleteCommand


#Region "Override"

        ''' <summary>
        ''' Called on each arrival at the page; the part to edit comes from Parameter, which the
        ''' base class fills during MyBase.OnNavigatedTo.
        ''' </summary>
        Public Overrides Sub OnNavigatedTo(e As NavigationEventArgs)
            MyBase.OnNavigatedTo(e)

            ' Earlier operations capture an earlier part and its wrappers, so replaying them here
            ' would change the wrong objects.
            Services.UndoRedoService.Clear()
            ' Dropping the cache before Parts is assigned matters: the Parts setter raises
            ' ContentsList, and the getter then rebuilds the wrappers from the new part's items
            ' rather than returning the old ones.
            _ContentsList = Nothing

            ' The private setter refreshes every property and command that reads through Parts.
            Me.Parts = Parameter
        End Sub

#End Region

#Region "Parts"

#Region " CreateFlag "
        ''' <summary>作成フラグ</summary>
        <Browsable(False)>
        Public ReadOnly Property CreateFlag As Boolean
            Get
                ' An ID of 0 marks a part that has not been stored yet; with no part loaded the
                ' flag is False.
                Return If(IsNothing(Parts), False,
                    If(Parts.ID = 0, True, False))
            End Get
        End Property
#End Region

#Region " IsChanged "

        Private _IsChanged As Boolean

        ''' <summary>変更済みフラグを取得または設定します。</summary>
        <Browsable(False)>
        Public Property IsChanged As Boolean
            Get
                Return _IsChanged
            End Get
            Set(value As Boolean)
                ' These run even when the value does not change, because every recorded edit sets
                ' IsChanged to True afterwards; this is how undo and redo availability gets
                ' refreshed after each new operation while the screen is already dirty.
                UndoCommand.RaiseCanExecuteChanged()
                RedoCommand.RaiseCanExecuteChanged()
                If _IsChanged <> value Then
                    _IsChanged = value
                    RaisePropertyChanged()
                    ' The save caption and the save command's enabled state both depend on this
                    ' flag, so they are refreshed only when it actually flips.
                    RaisePropertyChanged("SaveButtonContent")
                    SaveCommand.RaiseCanExecuteChanged()
                End If
            End Set
        End Property

#End Region

#Region " Parts "
        Private _Parts As Parts

        ''' <summary>編集対象を取得または設定します。</summary>
        <Browsable(False)>
        Public Property Parts As Parts
            Get
                Return _Parts
            End Get
            Private Set(value As Parts)
                ' Title, Memo, Width, Height, ContentsList, CreateFlag and SelectedContents all
                ' read through this field, so replacing it must re-announce all of them and
                ' re-evaluate every command's CanExecute.
                _Parts = value
                RaisePropertyChanged()
                RaisePropertyChanged("Title")
                RaisePropertyChanged("Memo")
                RaisePropertyChanged("Width")
                RaisePropertyChanged("Height")
                RaisePropertyChanged("ContentsList")
                RaisePropertyChanged("SaveButtonContent")
                RaisePropertyChanged("IsChanged")
                RaisePropertyChanged("CreateFlag")
                RaisePropertyChanged("ViewStretch")
                SaveCommand.RaiseCanExecuteChanged()
                UndoCommand.RaiseCanExecuteChanged()
                RedoCommand.RaiseCanExecuteChanged()
                GoBackCommand.RaiseCanExecuteChanged()
                GoForwardCommand.RaiseCanExecuteChanged()
            End Set
        End Property
#End Region

#Region " Title "

        ''' <summary>名称を取得または設定します。</summary>
        <LocalizedDisplayName("Title")>
        <PropertyOrder(1)>
        Public Property Title As String
            Get
                ' With no part loaded the grid shows Nothing instead of failing.
                Return If(IsNothing(Parts), Nothing, Parts.Title)
            End Get
            Set(value As String)
                ' The setter expects Parts to be loaded. Equal values return early, so no empty
                ' operation is recorded and the changed flag stays as it is.
                If Parts.Title <> value Then
                    ' The old and new values are recorded against the part and the property name;
                    ' the callback only raises the change notice so the grid re-reads the value
                    ' when the service calls it.
                    Services.UndoRedoService.AddOperation(New Operation(Of String)(Parts, "Title",
                        Parts.Title, value,
                        Sub()
                            RaisePropertyChanged("Title")
                        End Sub), False)
                    Parts.Title = value
                    IsChanged = True
                    ' CanSave also checks that Title is not blank, so clearing or filling in the
                    ' name has to re-evaluate the save button even when IsChanged was already
                    ' True.
                    SaveCommand.RaiseCanExecuteChanged()
                    RaisePropertyChanged("Title")
                End If
            End Set
        End Property

#End Region

#Region " Memo "

        ''' <summary>メモを取得または設定します。</summary>
        <LocalizedDisplayName("Memo")>
        <PropertyOrder(2)>
        <Editor(GetType(MultilineTextBoxEditor), GetType(MultilineTextBoxEditor))>
        Public Property Memo As String
            Get
                Return If(IsNothing(Parts), Nothing, Parts.Memo)
            End Get
            Set(value As String)
                If Parts.Memo <> value Then
                    Services.UndoRedoService.AddOperation(New Operation(Of String)(Parts, "Memo",
                        Parts.Memo, value,
                        Sub()
                            RaisePropertyChanged("Memo")
                        End Sub), False)
                    Parts.Memo = value
                    IsChanged = True
                    RaisePropertyChanged("Memo")
                End If
            End Set
        End Property

#End Region

#Region " Width "

        ''' <summary>幅を取得または設定します。</summary>
        <LocalizedDisplayName("Width")>
        <PropertyOrder(3)>
        Public Property Width As Integer
            Get
                ' For an Integer result, Nothing becomes 0, so with no part loaded the grid shows
                ' a width of 0.
                Return If(IsNothing(Parts), Nothing, Parts.Width)
            End Get
            Set(value As Integer)
                ' Same pattern as Title: compare, record the old and new value, write to the
                ' model, then mark the screen changed.
                If Parts.Width <> value Then
                    Services.UndoRedoService.AddOperation(New Operation(Of Integer)(Parts, "Width",
                           Parts.Width, value,
                           Sub()
                               RaisePropertyChanged("Width")
                           End Sub), False)
                    Parts.Width = value
                    IsChanged = True
                    RaisePropertyChanged("Width")
                End If
            End Set
        End Property

#End Region

#Region " Height "

        ''' <summary>高さを取得または設定します。</summary>
        <LocalizedDisplayName("Height")>
        <PropertyOrder(4)>
        Public Property Height As Integer
            Get
                ' Returns 0 when no part is loaded, for the same reason as Width.
                Return If(IsNothing(Parts), Nothing, Parts.Height)
            End Get
            Set(value As Integer)
                If Parts.Height <> value Then
                    Services.UndoRedoService.AddOperation(New Operation(Of Integer)(Parts, "Height",
                        Parts.Height, value,
                        Sub()
                            RaisePropertyChanged("Height")
                        End Sub), False)
                    Parts.Height = value
                    IsChanged = True
                    RaisePropertyChanged("Height")
                End If
            End Set
        End Property

#End Region

#End Region

#Region "Contents"

#Region " ContextItems "

        Private _ContextItems As ObservableSynchronizedCollection(Of AddContextItemViewModel(Of Contents.ContentsTypes))

        ''' <summary>右クリックメニューアイテム一覧を取得します。</summary>
        <Browsable(False)>
        Public ReadOnly Property ContextItems As ObservableSynchronizedCollection(Of AddContextItemViewModel(Of Contents.ContentsTypes))
            Get
                ' The menu items and their shared handler are built once, on first access, and
                ' reused for the life of this view model.
                If IsNothing(_ContextItems) Then

                    ' Shared handler for every "add" menu entry; it receives the chosen item type
                    ' and the point where the menu was opened.
                    Dim Act As Action(Of Contents.ContentsTypes, Point) =
                            Sub(contentType As Contents.ContentsTypes, location As Point)

                                ' The suffix counts existing items of the same type plus one,
                                ' padded to two digits: with two Text items already present, the
                                ' new one is named GetName(Text) followed by "03"; a hundredth
                                ' item gets "100".
                                Dim name As String =
                                    ContentsViewModelBase.GetName(contentType) & (
                                        Parts.Contents.Where(Function(c) c.ContentsType = contentType).Count + 1).ToString("00")

                                ' The point's Y is passed before its X. The new item starts at one
                                ' tenth of the part's size; CInt rounds halves to even, so a width
                                ' of 85 gives 8 and a width of 95 gives 10.
                                Parts.AddContents(contentType, CInt(location.Y), CInt(location.X), CInt(Width / 10), CInt(Height / 10), name)

                                ' Assumes AddContents appends, so Last() is the item just created;
                                ' the callback lets edits made inside the item mark this screen as
                                ' changed.
                                ContentsList.Add(ContentsViewModelFactory.Create(Parts.Contents.Last(), Sub() IsChanged = True))

                                ' Selects the new item so the property grid switches to it.
                                SelectedContents = ContentsList.LastOrDefault

                                ' For an image, the file dialog is opened right away so the new
                                ' item gets a picture.
                                If SelectedContents.ContentsType = Contents.ContentsTypes.Image Then
                                    Dim openFile = New OpeningFileSelectionMessage("Open") With {
                                        .Title = My.Resources.Resources.Open,
                                        .Filter = My.Resources.Resources.ImageFileFilter,
                                        .MultiSelect = False
                                        }

                                    ' Raising the message lets the view show the open-file dialog
                                    ' and write the user's choice back into the same message
                                    ' object.
                                    Messenger.Raise(openFile)

                                    ' The same message, now holding the dialog's result, is handed
                                    ' to the item's own file-open command.
                                    SelectedContents.FileOpenCommand.Execute(openFile)
                                End If

                                ' Captured in a local so the undo and redo actions always refer to
                                ' this item, whatever SelectedContents holds later.
                                Dim target = SelectedContents

                                ' Undo removes the item from both the model and the wrapper list;
                                ' redo puts the same instances back. Both refresh the stepping
                                ' commands, whose availability depends on the item count.
                                Services.UndoRedoService.AddOperation(
                                    New Operation(Sub()

                                                      Parts.RemoveContents(target.Contents)
                                                      ContentsList.Remove(target)
                                                      GoBackCommand.RaiseCanExecuteChanged()
                                                      GoForwardCommand.RaiseCanExecuteChanged()
                                                  End Sub,
                                                  Sub()
                                                      Parts.AddContents(target.Contents)
                                                      ContentsList.Add(target)
                                                      GoBackCommand.RaiseCanExecuteChanged()
                                                      GoForwardCommand.RaiseCanExecuteChanged()
                                                  End Sub), False)
                                IsChanged = True
                                GoBackCommand.RaiseCanExecuteChanged()
                                GoForwardCommand.RaiseCanExecuteChanged()
                            End Sub

                    ' Entries appear in the menu in the order they are added here.
                    _ContextItems = New ObservableSynchronizedCollection(Of AddContextItemViewModel(Of Contents.ContentsTypes))

                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddText, Contents.ContentsTypes.Text, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddRectangle, Contents.ContentsTypes.Rectangle, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddCircle, Contents.ContentsTypes.Circle, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddImage, Contents.ContentsTypes.Image, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddLineChart, Contents.ContentsTypes.LineChart, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddBarChart, Contents.ContentsTypes.BarChart, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddColumnChart, Contents.ContentsTypes.ColumnChart, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddStackedBarChart, Contents.ContentsTypes.StackedBarChart, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddStackedColumnChart, Contents.ContentsTypes.StackedColumnChart, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddPieChart, Contents.ContentsTypes.PieChart, Act))
                    _ContextItems.Add(New AddContextItemViewModel(Of Contents.ContentsTypes)(My.Resources.Resources.AddProgressBar, Contents.ContentsTypes.ProgressBar, Act))
                End If
                Return _ContextItems
            End Get
        End Property

#End Region

#Region " ContentsList "

        Private _ContentsList As ObservableSynchronizedCollection(Of ContentsViewModelBase)

        ''' <summary>コンテンツ一覧を取得します。</summary>
        <Browsable(False)>
        Public ReadOnly Property ContentsList As ObservableSynchronizedCollection(Of ContentsViewModelBase)
            Get
                ' Without a part there is no list, and anything bound to it gets Nothing.
                If IsNothing(Parts) Then
                    Return Nothing
                Else
                    ' Wrappers are built lazily and cached until OnNavigatedTo clears the field;
                    ' each one gets a callback that sets IsChanged, so edits made inside an item
                    ' dirty the screen.
                    If IsNothing(_ContentsList) Then
                        _ContentsList = New ObservableSynchronizedCollection(Of ContentsViewModelBase)(
                            Parts.Contents.Select(Function(c) ContentsViewModelFactory.Create(c, Sub() IsChanged = True)))
                    End If

                    Return _ContentsList
                End If
            End Get

        End Property

#End Region

#Region " SelectedContents "

        Private _SelectedContents As ContentsViewModelBase

        ''' <summary>選択中コンテンツを取得または設定します。</summary>
        <Browsable(False)>
        Public Property SelectedContents As ContentsViewModelBase
            Get
                ' Hides a stale selection while no part is loaded.
                Return If(IsNothing(Parts), Nothing, _SelectedContents)
            End Get
            Set(value As ContentsViewModelBase)
                _SelectedContents = value
                RaisePropertyChanged()
            End Set
        End Property

#End Region

#End Region

#Region "コマンド"

#Region " SaveCommand "

        Private _SaveCommand As ViewModelCommand

        ''' <summary>保存</summary>
        <Browsable(False)>
        Public ReadOnly Property SaveCommand As ViewModelCommand
            Get
                If _SaveCommand Is Nothing Then
                    _SaveCommand = New ViewModelCommand(AddressOf Save, AddressOf CanSave)
                End If

                Return _SaveCommand
            End Get
        End Property

        ''' <summary>
        ''' Saving needs a loaded part, a non-blank name and at least one unsaved change.
        ''' </summary>
        Private Function CanSave() As Boolean
            If IsNothing(Parts) Then Return False
            If String.IsNullOrWhiteSpace(Title) Then Return False
            If Not IsChanged Then Return False
            Return True
        End Function

        Private Sub Save()
            ' Raised before persisting so that the view can capture the canvas through
            ' GetCanvasImageCommand and set OutlineImage on the part before it is written.
            Messenger.Raise(New InteractionMessage("GetViewImage"))

            ' Inserts or updates the part as a one-element array, then commits the pending
            ' changes.
            Services.PartsDatastoreService.InsertOrUpdateParts({Parts})
            Services.PartsDatastoreService.SaveChanges()

            ' Cleared before navigating, so OnNavigatingFrom does not ask about discarding changes
            ' that were just saved.
            IsChanged = False

            NavigationCommands.GoToPage.Execute("/Pages/Parts/Parts.xaml", Nothing)
        End Sub

#End Region

#Region " SaveButtonContent "

        ''' <summary>保存ボタンの表示用コンテンツを取得します。</summary>
        <Browsable(False)>
        Public ReadOnly Property SaveButtonContent As String
            Get
                ' When there are unsaved changes, the caption gets a "(*)" prefix, as in
                ' "(*)Save"; otherwise it is just the resource text.
                Return If(IsChanged, "(*)", String.Empty) & My.Resources.Resources.Save
            End Get
        End Property

#End Region

#Region "OnNavigatingFrom"

        Public Overrides Sub OnNavigatingFrom(e As NavigatingCancelEventArgs)
            MyBase.OnNavigatingFrom(e)

            ' Only asks when no other handler has cancelled the navigation already and there are
            ' unsaved changes.
            If Not e.Cancel AndAlso IsChanged Then
                Select Case ModernDialog.ShowMessage(My.Resources.Resources.ConfirmEditCancel,
                    My.Resources.Resources.ConfirmDialogTitle,
                    MessageBoxButton.YesNo)
                    ' Yes discards the edits: the flag and undo history are cleared and the
                    ' pending changes in the data store are rejected, so the navigation goes
                    ' ahead.
                    Case MessageBoxResult.Yes
                        IsChanged = False
                        Services.UndoRedoService.Clear()
                        Services.PartsDatastoreService.RejectChanges()
                    Case MessageBoxResult.No
                        ' No keeps the user on this page by cancelling the navigation.
                        e.Cancel = True
                End Select
            End If
        End Sub

#End Region

#Region " DeleteCommand "

        Private _DeleteCommand As ViewModelCommand

        ''' <summary>削除</summary>
        <Browsable(False)>
        Public ReadOnly Property DeleteCommand As ViewModelCommand
            Get
                If _DeleteCommand Is Nothing Then
                    _DeleteCommand = New ViewModelCommand(AddressOf Delete)
                End If

                Return _DeleteCommand
            End Get
        End Property

        Private Sub Delete()
            ' Deletes the whole part, not a placed item, and only after the user confirms.
            If ModernDialog.ShowMessage(My.Resources.Resources.ConfirmDelete,
                My.Resources.Resources.WarningDialogTitle,
                MessageBoxButton.YesNo) <> MessageBoxResult.Yes Then
                Return
            End If

            Services.PartsDatastoreService.DeleteParts({Parts})
            Services.PartsDatastoreService.SaveChanges()

            ' Cleared so the page change below does not trigger the discard prompt.
            IsChanged = False

            NavigationCommands.GoToPage.Execute("/Pages/Parts/Parts.xaml", Nothing)
        End Sub

#End Region

        Private _GetCanvasImageCommand As ListenerCommand(Of Canvas)

        ''' <summary>キャンバスの画像取得</summary>
        <Browsable(False)>
        Public ReadOnly Property GetCanvasImageCommand As ListenerCommand(Of Canvas)
            Get
                If _GetCanvasImageCommand Is Nothing Then
                    _GetCanvasImageCommand = New ListenerCommand(Of Canvas)(AddressOf GetCanvas)
                End If

                Return _GetCanvasImageCommand
            End Get
        End Property

        Private Sub GetCanvas(parameter As Canvas)
            ' The canvas is converted to a Base64 string and stored as the part's outline image;
            ' Save requests this through the GetViewImage message.
            Parts.OutlineImage = parameter.ToBase64String()
        End Sub

        ''' <summary>画面切替コマンド</summary>
        Private _ChangeStretchCommand As ViewModelCommand

        <Browsable(False)>
        Public ReadOnly Property ChangeStretchCommand As ViewModelCommand
            Get
                If _ChangeStretchCommand Is Nothing Then
                    _ChangeStretchCommand = New ViewModelCommand(AddressOf ChangeStretch)
                End If

                Return _ChangeStretchCommand
            End Get
        End Property

        Private Sub ChangeStretch()
            ' Toggles between fitting the whole part into the view (Uniform) and showing it at its
            ' real size (None).
            If ViewStretch = Stretch.Uniform Then
                ViewStretch = Stretch.None
            Else
                ViewStretch = Stretch.Uniform
            End If
        End Sub

        ''' <summary>画面表示制御方法</summary>
        Private _ViewStretch As Stretch = Stretch.Uniform

        <Browsable(False)>
        Public Property ViewStretch As Stretch
            Get
                Return _ViewStretch
            End Get
            Set
                ' ScrollBarVisibility is derived from this value, so it is announced together with
                ' it.
                _ViewStretch = Value
                RaisePropertyChanged()
                RaisePropertyChanged("ScrollBarVisibility")
            End Set
        End Property

        ''' <summary>スクロールバータッチ表示設定</summary>
        <Browsable(False)>
        Public ReadOnly Property ScrollBarVisibility As ScrollBarVisibility
            Get
                ' A uniformly scaled view always fits, so scrollbars are turned off; at real size
                ' they appear when needed.
                If ViewStretch = Stretch.Uniform Then
                    Return ScrollBarVisibility.Disabled
                Else
                    Return ScrollBarVisibility.Auto
                End If
            End Get
        End Property

        Private _SetKeyboardFocusCommand As ListenerCommand(Of ListBox)

        ''' <summary>キーボードフォーカスセット</summary>
        <Browsable(False)>
        Public ReadOnly Property SetKeyboardFocusCommand As ListenerCommand(Of ListBox)
            Get
                If _SetKeyboardFocusCommand Is Nothing Then
                    _SetKeyboardFocusCommand = New ListenerCommand(Of ListBox)(AddressOf SetKeyboardFocus)
                End If

                Return _SetKeyboardFocusCommand
            End Get
        End Property

        Private Sub SetKeyboardFocus(parameter As ListBox)
            ' Focuses the container of the selected row rather than the ListBox itself, so that
            ' keyboard navigation starts from the selected item.
            Keyboard.Focus(DirectCast(parameter.ItemContainerGenerator.ContainerFromItem(parameter.SelectedItem), ListBoxItem))
        End Sub

        ''' <summary>コンテンツコピーコマンド</summary>
        Private _ContentsCopyCommand As ViewModelCommand

        <Browsable(False)>
        Public ReadOnly Property ContentsCopyCommand As ViewModelCommand
            Get
                If _ContentsCopyCommand Is Nothing Then
                    _ContentsCopyCommand = New ViewModelCommand(AddressOf ContentsCopy)
                End If

                Return _ContentsCopyCommand
            End Get
        End Property

        Private Sub ContentsCopy()
            ' Does nothing when no item is selected.
            If Not IsNothing(SelectedContents) Then
                Parts.AddCopyContents(SelectedContents.Contents)

                ' As with adding, this relies on the copy being appended last; the new wrapper
                ' becomes the selection.
                ContentsList.Add(ContentsViewModelFactory.Create(Parts.Contents.Last(), Sub() IsChanged = True))

                SelectedContents = ContentsList.LastOrDefault

                ' Captured so undo and redo act on this copy, following the same remove/re-add
                ' pattern as adding from the menu.
                Dim target = SelectedContents

                Services.UndoRedoService.AddOperation(
                    New Operation(Sub()
                                      Parts.RemoveContents(target.Contents)
                                      ContentsList.Remove(target)
                                      GoBackCommand.RaiseCanExecuteChanged()
                                      GoForwardCommand.RaiseCanExecuteChanged()
                                  End Sub,
                                  Sub()
                                      Parts.AddContents(target.Contents)
                                      ContentsList.Add(target)
                                      GoBackCommand.RaiseCanExecuteChanged()
                                      GoForwardCommand.RaiseCanExecuteChanged()
                                  End Sub), False)
                IsChanged = True
                GoBackCommand.RaiseCanExecuteChanged()
                GoForwardCommand.RaiseCanExecuteChanged()
            End If
        End Sub

        ''' <summary>コンテンツ削除コマンド</summary>
        Private _ContentsDeleteCommand As ViewModelCommand

        ''' <summary>
        ''' Private, but exposed as IHasDeleteCommand.DeleteCommand; it removes the selected placed
        ''' items, while the public DeleteCommand deletes the whole part.
        ''' </summary>
        <Browsable(False)>
        Private ReadOnly Property ContentsDeleteCommand As ViewModelCommand Implements IHasDeleteCommand.DeleteCommand
            Get
                If _ContentsDeleteCommand Is Nothing Then
                    _ContentsDeleteCommand = New ViewModelCommand(AddressOf ContentsDelete)
                End If

                Return _ContentsDeleteCommand
            End Get
        End Property

        Private Sub ContentsDelete()
            ' Takes the items marked IsSelected, which allows several at once. The snapshot is
            ' needed because the loop below removes items from ContentsList, and the undo/redo
            ' actions replay this same list.
            Dim targets = ContentsList.Where(Function(c) c.IsSelected).ToList

            If targets.Any() Then
                For Each target As ContentsViewModelBase In targets
                    ' Each item is removed from the model, from the wrapper list and from the data
                    ' store, so it stays consistent in all three places.
                    Parts.RemoveContents(target.Contents)
                    ContentsList.Remove(target)
                    Services.PartsDatastoreService.DeleteContents({target.Contents})
                Next

                ' Undo first re-adds each item to the data store and then to the model and the
                ' list, in the original order; redo removes them from all three again.
                Services.UndoRedoService.AddOperation(
                    New Operation(Sub()
                                      For Each target As ContentsViewModelBase In targets
                                          Services.PartsDatastoreService.ReAddContents({target.Contents})
                                          Parts.AddContents(target.Contents)
                                          ContentsList.Add(target)
                                      Next

                                      GoBackCommand.RaiseCanExecuteChanged()
                                      GoForwardCommand.RaiseCanExecuteChanged()
                                  End Sub,
                                  Sub()
                                      For Each target As ContentsViewModelBase In targets
                                          Parts.RemoveContents(target.Contents)
                                          ContentsList.Remove(target)
                                          Services.PartsDatastoreService.DeleteContents({target.Contents})
                                      Next
                                      GoBackCommand.RaiseCanExecuteChanged()
                                      GoForwardCommand.RaiseCanExecuteChanged()
                                  End Sub), False)
                ' Marks the screen changed and refreshes the stepping commands, which need at
                ' least two items.
                IsChanged = True
                GoBackCommand.RaiseCanExecuteChanged()
                GoForwardCommand.RaiseCanExecuteChanged()
            End If
        End Sub

        ''' <summary>UNDOコマンド</summary>
        Private _UndoCommand As ViewModelCommand

        Public ReadOnly Property UndoCommand As ViewModelCommand Implements IHasUndoRedoCommand.UndoCommand
            Get
                If _UndoCommand Is Nothing Then
                    _UndoCommand = New ViewModelCommand(AddressOf Undo, AddressOf CanUndo)
                End If

                Return _UndoCommand
            End Get
        End Property

        ''' <summary>
        ''' Availability simply mirrors the service's own undo command.
        ''' </summary>
        Private Function CanUndo() As Boolean
            Return Services.UndoRedoService.UndoCommand.CanExecute
        End Function

        Private Sub Undo()
            ' The selection is cleared first, because undoing may remove the selected item from
            ' the list.
            SelectedContents = Nothing
            Services.UndoRedoService.UndoCommand.Execute()
            ' Both are refreshed because one undo step can enable redo and disable undo at the
            ' same time.
            UndoCommand.RaiseCanExecuteChanged()
            RedoCommand.RaiseCanExecuteChanged()
        End Sub

        ''' <summary>REDOコマンド</summary>
        Private _RedoCommand As ViewModelCommand

        Public ReadOnly Property RedoCommand As ViewModelCommand Implements IHasUndoRedoCommand.RedoCommand
            Get
                If _RedoCommand Is Nothing Then
                    _RedoCommand = New ViewModelCommand(AddressOf Redo, AddressOf CanRedo)
                End If

                Return _RedoCommand
            End Get
        End Property

        Private Function CanRedo() As Boolean
            Return Services.UndoRedoService.RedoCommand.CanExecute
        End Function

        Private Sub Redo()
            ' Cleared for the same reason as in Undo: redoing a delete removes items from the
            ' list.
            SelectedContents = Nothing
            Services.UndoRedoService.RedoCommand.Execute()
            UndoCommand.RaiseCanExecuteChanged()
            RedoCommand.RaiseCanExecuteChanged()
        End Sub

        ''' <summary>前のコンテンツへコマンド</summary>
        Private _GoBackCommand As ViewModelCommand

        <Browsable(False)>
        Public ReadOnly Property GoBackCommand As ViewModelCommand
            Get
                If _GoBackCommand Is Nothing Then
                    _GoBackCommand = New ViewModelCommand(AddressOf GoBack, AddressOf CanGoBack)
                End If

                Return _GoBackCommand
            End Get
        End Property

        Private Function CanGoBack() As Boolean
            ' Reads the field rather than the property, so this stays False until the list has
            ' been built; stepping needs at least two items.
            If IsNothing(_ContentsList) OrElse _ContentsList.Count < 2 Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Sub GoBack()
            ' CanGoBack has already ensured the list exists. With no selection, stepping back
            ' starts at the last item in the order.
            If _ContentsList.Any() Then
                If IsNothing(_SelectedContents) Then
                    SelectedContents = GetLastContents()
                Else
                    ' Stepping order is ZIndex ascending, then Name ascending, then ID descending.
                    ' This finds the nearest item before the current one. Example:
                    ' A(Z0,"Text01",ID5), B(Z0,"Text01",ID7), C(Z1,"Rect01",ID3) are ordered B, A,
                    ' C, so going back from A picks B.
                    Dim target = _ContentsList.Where(Function(c) c.ZIndex <= _SelectedContents.ZIndex AndAlso
                        If(c.ZIndex = _SelectedContents.ZIndex, If(c.Name = _SelectedContents.Name, If(c.Contents.ID > _SelectedContents.Contents.ID, True, False), If(c.Name < _SelectedContents.Name, True, False)), True)) _
                        .OrderByDescending(Function(c) c.ZIndex) _
                        .ThenByDescending(Function(c) c.Name) _
                        .ThenBy(Function(c) c.Contents.ID).FirstOrDefault

                    ' When nothing comes before the current item, the selection wraps around to
                    ' the last item.
                    If IsNothing(target) Then
                        SelectedContents = GetLastContents()
                    Else
                        SelectedContents = target
                    End If
                End If
            End If
        End Sub

        ''' <summary>次のコンテンツへコマンド</summary>
        Private _GoForwardCommand As ViewModelCommand

        <Browsable(False)>
        Public ReadOnly Property GoForwardCommand As ViewModelCommand
            Get
                If _GoForwardCommand Is Nothing Then
                    _GoForwardCommand = New ViewModelCommand(AddressOf GoForward, AddressOf CanGoForward)
                End If

                Return _GoForwardCommand
            End Get
        End Property

        Private Function CanGoForward() As Boolean
            If IsNothing(_ContentsList) OrElse _ContentsList.Count < 2 Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Sub GoForward()
            If _ContentsList.Any() Then
                ' With no selection, stepping forward starts at the first item in the order.
                If IsNothing(_SelectedContents) Then
                    SelectedContents = GetFirstContents()
                Else
                    ' Mirror of GoBack: this finds the nearest item after the current one. In the
                    ' example, going forward from B picks A, and from A picks C.
                    Dim target = _ContentsList.Where(Function(c) c.ZIndex >= _SelectedContents.ZIndex AndAlso
                        If(c.ZIndex = _SelectedContents.ZIndex, If(c.Name = _SelectedContents.Name, If(c.Contents.ID < _SelectedContents.Contents.ID, True, False), If(c.Name > _SelectedContents.Name, True, False)), True)) _
                        .OrderBy(Function(c) c.ZIndex) _
                        .ThenBy(Function(c) c.Name) _
                        .ThenByDescending(Function(c) c.Contents.ID).FirstOrDefault

                    ' From the last item (C in the example) nothing comes after it, so the
                    ' selection wraps around to the first (B).
                    If IsNothing(target) Then
                        SelectedContents = GetFirstContents()
                    Else
                        SelectedContents = target
                    End If
                End If
            End If
        End Sub

        ''' <summary>
        ''' First item in stepping order: the lowest ZIndex, then the lowest Name, then the highest
        ''' ID. Returns Nothing when the list is empty.
        ''' </summary>
        Private Function GetFirstContents() As ContentsViewModelBase
            Return _ContentsList.OrderBy(Function(c) c.ZIndex) _
                .ThenBy(Function(c) c.Name) _
                .ThenByDescending(Function(c) c.Contents.ID).FirstOrDefault
        End Function

        ''' <summary>
        ''' Exact reverse of GetFirstContents, so it returns the item that GoForward reaches last.
        ''' </summary>
        Private Function GetLastContents() As ContentsViewModelBase
            Return _ContentsList.OrderByDescending(Function(c) c.ZIndex) _
                .ThenByDescending(Function(c) c.Name) _
                .ThenBy(Function(c) c.Contents.ID).FirstOrDefault
        End Function

#End Region

    End Class
End Namespace
