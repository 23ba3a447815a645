' Edits one screen (a View) in memory. The page receives it on navigation, exposes its title, memo
' and size to a property grid, and wraps each of its ViewParts in a ViewPartsViewModel kept in
' ViewPartsList, which the canvas binds to. Changes to title, memo, width and height, and adding,
' copying and deleting parts, are recorded in Services.UndoRedoService as Operation objects, and
' edits set IsChanged, which drives the Save button, its label and the prompt on leaving.
' ViewPartsList, not View.ViewParts, decides which parts survive: Save deletes model parts that
' are no longer wrapped, deletes column properties that are gone since navigation, then writes and
' commits through ViewDatastoreService. GoBack and GoForward step the selection through the parts
' in ZIndex-then-ID order and wrap at both ends.
Imports System.Xaml
Imports System.Windows.Controls
Imports System.Windows.Input
Imports FirstFloor.ModernUI.Windows
Imports FirstFloor.ModernUI.Windows.Navigation
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet
Imports Livet.Messaging
Imports Livet.Messaging.IO
Imports Livet.Commands
Imports Models
Imports System.ComponentModel
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports System.Windows

Namespace ViewModels
Public Class ViewEditViewModel
    Inherits ViewModelBase(Of View)
    Implements IHasDeleteCommand, IHasUndoRedoCommand

    ''' <summary>
    ''' Resets per-screen state before taking the new View. The undo history, the cached parts list
    ''' and the resource list are cleared first, so the View setter's notifications rebuild
    ''' ViewPartsList from the new View and not from the previous screen's wrappers.
    ''' </summary>
    Public Overrides Sub OnNavigatedTo(e As NavigationEventArgs)
        MyBase.OnNavigatedTo(e)
        Services.UndoRedoService.Clear()
        Me._ViewPartsList = Nothing
        Me._Resource = Nothing
        ' Assigning through the View setter re-announces every bound property and command. Right
        ' after that, a snapshot of every column property across all parts and contents is kept;
        ' Save compares it with the current set and deletes the ones that disappeared.
        Me.View = Parameter
        '右クリックメニュー処理
        Me._ViewContentsColumnProperties = Parameter.ViewParts.SelectMany(Function(p) p.ViewContents.SelectMany(Function(v) v.ViewContentsColumnProperties)).ToList()
    End Sub


#Region "DataBinding"


    ''' <summary>
    ''' 新規作成フラグを取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property CreateFlag As Boolean
        Get
            ' True only for a loaded View whose ID is 0; with no View it is False.
            If IsNothing(Me.View) Then
                Return False
            ElseIf Me.View.ID = 0 Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Backing flag for unsaved edits; in this class it is set back to False only by Save, Delete
    ''' and the discard branch of OnNavigatingFrom.
    ''' </summary>
    Private _IsChanged As Boolean
    ''' <summary>
    ''' 変更フラグ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property IsChanged As Boolean
        Get
            Return Me._IsChanged
        End Get
        Set(value As Boolean)
            ' Undo and Redo availability is refreshed on every assignment, even when the flag
            ' keeps its value. Each edit sets IsChanged = True, and this is how the toolbar picks
            ' up a newly recorded operation while changes are already pending.
            Me.UndoCommand.RaiseCanExecuteChanged()
            Me.RedoCommand.RaiseCanExecuteChanged()
            ' Save availability and the "(*)" label depend only on the flag, so they are refreshed
            ' only when it flips.
            If Me._IsChanged <> value Then
                Me._IsChanged = value
                Me.SaveCommand.RaiseCanExecuteChanged()
                Me.RaisePropertyChanged()
                Me.RaisePropertyChanged(NameOf(Me.SaveButtonContent))
            End If
        End Set
    End Property

    ''' <summary>
    ''' The screen being edited; the private setter is used only from OnNavigatedTo.
    ''' </summary>
    Private _View As View
    ''' <summary>
    ''' View
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property View As View
        Get
            Return Me._View
        End Get
        Private Set(value As View)
            ' Everything derived from View is re-announced at once, including CanExecute of Save,
            ' Undo, Redo, GoBack and GoForward, because these values are computed on read and not
            ' stored.
            Me._View = value
            Me.RaisePropertyChanged()
            Me.RaisePropertyChanged(NameOf(Me.Title))
            Me.RaisePropertyChanged(NameOf(Me.Memo))
            Me.RaisePropertyChanged(NameOf(Me.Width))
            Me.RaisePropertyChanged(NameOf(Me.Height))
            Me.RaisePropertyChanged(NameOf(Me.ViewPartsList))
            Me.RaisePropertyChanged(NameOf(Me.SaveButtonContent))
            Me.RaisePropertyChanged(NameOf(Me.IsChanged))
            Me.RaisePropertyChanged(NameOf(Me.CreateFlag))
            Me.RaisePropertyChanged(NameOf(Me.ViewStretch))
            Me.SaveCommand.RaiseCanExecuteChanged()
            Me.UndoCommand.RaiseCanExecuteChanged()
            Me.RedoCommand.RaiseCanExecuteChanged()
            Me.GoBackCommand.RaiseCanExecuteChanged()
            Me.GoForwardCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    ''' <summary>
    ''' タイトル
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Attribute.LocalizedDisplayName("Title")>
    <PropertyOrder(1)>
    Public Property Title As String
        Get
            ' With no View loaded the grid shows Nothing; the setter, however, requires a loaded
            ' View.
            If IsNothing(Me.View) Then
                Return Nothing
            Else
                Return Me.View.Title
            End If
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so changing an unset title to
            ' empty records nothing. The operation stores the old and new value by property name
            ' on the View, plus a callback that raises a change notification, and it is recorded
            ' before the model itself changes.
            If Not Me.View.Title = value Then
                Services.UndoRedoService.AddOperation(New Operation(Of String)(
                                                          Me.View, NameOf(View.Title), Me.View.Title, value, Sub() Me.RaisePropertyChanged()), False)
                Me.View.Title = value
                Me.IsChanged = True
                ' CanSave also requires a non-blank title, and IsChanged refreshes Save only when
                ' the flag flips. This extra refresh keeps the button in step when the title is
                ' blanked or filled while changes are already pending.
                Me.SaveCommand.RaiseCanExecuteChanged()
                Me.RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' メモ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Attribute.LocalizedDisplayName("Memo")>
    <PropertyOrder(2)>
    <Editor(GetType(Editor.MultilineTextBoxEditor), GetType(Editor.MultilineTextBoxEditor))>
    Public Property Memo As String
        Get
            If IsNothing(Me.View) Then
                Return Nothing
            Else
                Return Me.View.Memo
            End If
        End Get
        Set(value As String)
            ' Same recording pattern as Title, without the extra Save refresh because the memo
            ' does not affect CanSave.
            If Not Me.View.Memo = value Then
                Services.UndoRedoService.AddOperation(New Operation(Of String)(
                                                          Me.View, NameOf(View.Memo), Me.View.Memo, value, Sub() Me.RaisePropertyChanged()), False)
                Me.View.Memo = value
                Me.IsChanged = True
                Me.RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' 幅
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Attribute.LocalizedDisplayName("Width")>
    <PropertyOrder(3)>
    Public Property Width As Integer
        Get
            ' Returning Nothing from an Integer property yields 0, so with no View loaded the
            ' editor shows a width of 0.
            If IsNothing(Me.View) Then
                Return Nothing
            Else
                Return Me.View.Width
            End If
        End Get
        Set(value As Integer)
            ' Recorded like Title. This width also sets the default size of newly added parts in
            ' ContextItems, at one tenth of its value.
            If Not Me.View.Width = value Then
                Services.UndoRedoService.AddOperation(New Operation(Of Integer)(
                                                          Me.View, NameOf(View.Width), Me.View.Width, value, Sub() Me.RaisePropertyChanged()), False)
                Me.View.Width = value
                Me.IsChanged = True
                Me.RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' 高さ
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Attribute.LocalizedDisplayName("Height")>
    <PropertyOrder(4)>
    Public Property Height As Integer
        Get
            If IsNothing(Me.View) Then
                Return Nothing
            Else
                Return Me.View.Height
            End If
        End Get
        Set(value As Integer)
            ' Recorded like Width; one tenth of the height becomes the default height of newly
            ' added parts.
            If Not Me.View.Height = value Then
                Services.UndoRedoService.AddOperation(New Operation(Of Integer)(
                                                          Me.View, NameOf(View.Height), Me.View.Height, value, Sub() Me.RaisePropertyChanged()), False)
                Me.View.Height = value
                Me.IsChanged = True
                Me.RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' 音声設定用ViewPartsリスト
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Attribute.LocalizedDisplayName("AudioSetting")>
    <PropertyOrder(5)>
    Public Property AudioViewParts As List(Of ViewParts)
        Get
            ' Each read builds a new filtered list of the audio parts in their View.ViewParts
            ' order, so changes made to the returned list do not reach the View until the list is
            ' assigned back.
            If IsNothing(Me.View) Then
                Return New List(Of ViewParts)()
            Else
                Return Me.View.ViewParts.Where(Function(vp) vp.ViewPartsType = ViewParts.ViewPartsTypes.Audio).ToList()
            End If
        End Get
        Set(value As List(Of ViewParts))
            ' Compares the current audio parts with the new list element by element; the value
            ' must not be Nothing. When they differ, all audio parts are removed and the new ones
            ' appended, so audio parts end up after every other part. This replacement is not
            ' recorded for undo and does not touch ViewPartsList.
            If Not Me.View.ViewParts.Where(Function(vp) vp.ViewPartsType = ViewParts.ViewPartsTypes.Audio).SequenceEqual(value) Then
                Me.View.ViewParts.RemoveAll(Function(vp) vp.ViewPartsType = ViewParts.ViewPartsTypes.Audio)
                Me.View.ViewParts.AddRange(value)
                Me.IsChanged = True
                Me.RaisePropertyChanged()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Menu entries for adding parts. They are built once, on first read, and then reused, so every
    ''' entry keeps the same closure over this view model.
    ''' </summary>
    Private _ContextItems As Livet.ObservableSynchronizedCollection(Of AddContextItemViewModel(Of ViewParts.ViewPartsTypes))
    ''' <summary>
    ''' 右クリックメニュー用の項目リストを取得します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property ContextItems As ObservableSynchronizedCollection(Of AddContextItemViewModel(Of ViewParts.ViewPartsTypes))
        Get
            If IsNothing(Me._ContextItems) Then
                ' Shared handler for every add entry; it receives the part type and the clicked
                ' location on the canvas.
                Dim addCommand As Action(Of ViewParts.ViewPartsTypes, Point) = Sub(viewPartsType As ViewParts.ViewPartsTypes, location As Point)
                                                                                   If viewPartsType = ViewParts.ViewPartsTypes.Parts Then
                                                                                       ''作成済み部品追加
                                                                                       Dim vm = New PartsSelectWindowViewModel()
                                                                                       ' The selection is read right after Raise; when none
                                                                                       ' was made the handler returns, so nothing is added
                                                                                       ' and no operation is recorded.
                                                                                       Dim message = New TransitionMessage(vm, "PartsSelect")
                                                                                       Me.Messenger.Raise(message)
                                                                                       If IsNothing(vm.SelectedParts) Then Return
                                                                                       ' Choosing the list form of a self-made part turns
                                                                                       ' the type into SelfMadeList. The new part's width
                                                                                       ' and height are copied from the chosen part.
                                                                                       If vm.IsList Then viewPartsType = ViewParts.ViewPartsTypes.PartsList
                                                                                       Me.View.AddViewParts(viewPartsType, CInt(location.Y), CInt(location.X), vm.SelectedParts.Parts.Width, vm.SelectedParts.Parts.Height, vm.SelectedParts.Parts, Nothing)
                                                                                   Else
                                                                                       ' Other types get one tenth of the screen size, and
                                                                                       ' CInt rounds halves to even: a 1920 by 1080 screen
                                                                                       ' gives 192 by 108, and a width of 1925 gives 192.5,
                                                                                       ' which becomes 192. In both calls Y is passed
                                                                                       ' before X.
                                                                                       Me.View.AddViewParts(viewPartsType, CInt(location.Y), CInt(location.X), CInt(Me.Width / 10), CInt(Me.Height / 10), Nothing, ViewPartsViewModel.GetName(viewPartsType))
                                                                                   End If
                                                                                   ' The new model part is taken as the last item of
                                                                                   ' View.ViewParts, so this relies on AddViewParts
                                                                                   ' appending. Its wrapper is added to ViewPartsList
                                                                                   ' and selected, and selecting it also loads its bind
                                                                                   ' settings.
                                                                                   Me.ViewPartsList.Add(ViewPartsModelFactory.Create(Me.View.ViewParts.Last, (Sub()
                                                                                                                                                                  Me.IsChanged = True
                                                                                                                                                              End Sub)))
                                                                                   Me.SelectedViewParts = Me.ViewPartsList.LastOrDefault
                                                                                   ' Image parts open a file chooser at once. The
                                                                                   ' message, holding whatever the user picked, is
                                                                                   ' handed to the selected contents' FileOpenCommand.
                                                                                   If Me.SelectedViewParts.ViewPartsType = ViewParts.ViewPartsTypes.Image Then
                                                                                       Dim message = New OpeningFileSelectionMessage("Open") With
                                                                                           {
                                                                                               .Title = My.Resources.Open,
                                                                                               .Filter = My.Resources.ImageFileFilter,
                                                                                               .MultiSelect = False
                                                                                           }
                                                                                       Me.Messenger.Raise(message)
                                                                                       Me.SelectedViewParts.SelectedViewContents.FileOpenCommand.Execute(message)
                                                                                   End If

                                                                                   ' The wrapper is captured in a local so that both
                                                                                   ' recorded actions act on this same instance. The
                                                                                   ' first action takes the part out of View.ViewParts
                                                                                   ' and ViewPartsList, and the second puts it back.
                                                                                   ' Both refresh GoBack and GoForward, whose
                                                                                   ' availability depends on the list count.
                                                                                   Dim v = Me.SelectedViewParts
                                                                                   Services.UndoRedoService.AddOperation(New Operation(Sub()
                                                                                                                                           Me.View.RemoveViewParts(v.ViewParts)
                                                                                                                                           Me.ViewPartsList.Remove(v)
                                                                                                                                           Me.GoBackCommand.RaiseCanExecuteChanged()
                                                                                                                                           Me.GoForwardCommand.RaiseCanExecuteChanged()
                                                                                                                                       End Sub, Sub()
                                                                                                                                               Me.View.AddViewParts(v.ViewParts)
                                                                                                                                               Me.ViewPartsList.Add(v)
                                                                                                                                               Me.GoBackCommand.RaiseCanExecuteChanged()
                                                                                                                                               Me.GoForwardCommand.RaiseCanExecuteChanged()
                                                                                                                                           End Sub), False)

                                                                                   Me.IsChanged = True
                                                                                   ' GoBack and GoForward need at least two wrappers,
                                                                                   ' so they are re-evaluated after every add.
                                                                                   Me.GoBackCommand.RaiseCanExecuteChanged()
                                                                                   Me.GoForwardCommand.RaiseCanExecuteChanged()
                                                                               End Sub
                ' The order of the Add calls is the menu order. The six chart types go into one
                ' nested entry built from the chartItems array. Audio has no entry here;
                ' OpenAudioSetting creates audio parts.
                Me._ContextItems = New ObservableSynchronizedCollection(Of AddContextItemViewModel(Of ViewParts.ViewPartsTypes))()
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddSelfMadeParts, ViewParts.ViewPartsTypes.Parts, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddText, ViewParts.ViewPartsTypes.Text, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddRectangle, ViewParts.ViewPartsTypes.Rectangle, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddCircle, ViewParts.ViewPartsTypes.Circle, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddImage, ViewParts.ViewPartsTypes.Image, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddDatagrid, ViewParts.ViewPartsTypes.DataGrid, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddTimelineChart, ViewParts.ViewPartsTypes.TimelineChart, addCommand))
                Dim chartItems = {
                        New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddBarChart, ViewParts.ViewPartsTypes.BarChart, addCommand),
                        New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddColumnChart, ViewParts.ViewPartsTypes.ColumnChart, addCommand),
                        New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddPieChart, ViewParts.ViewPartsTypes.PieChart, addCommand),
                        New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddLineChart, ViewParts.ViewPartsTypes.LineChart, addCommand),
                        New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddStackedBarChart, ViewParts.ViewPartsTypes.StackedBarChart, addCommand),
                        New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddStackedColumnChart, ViewParts.ViewPartsTypes.StackedColumnChart, addCommand)
                    }
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddChart, chartItems))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddProgressBar, ViewParts.ViewPartsTypes.ProgressBar, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddCameraView, ViewParts.ViewPartsTypes.CameraView, addCommand))
                Me._ContextItems.Add(New AddContextItemViewModel(Of ViewParts.ViewPartsTypes)(My.Resources.AddLinkButton, ViewParts.ViewPartsTypes.LinkButton, addCommand))
            End If
            Return Me._ContextItems
        End Get
    End Property

    ''' <summary>
    ''' Uploaded resources, loaded from ResourceDatastoreService on first read and cached until the
    ''' next navigation resets the field.
    ''' </summary>
    Private _Resource As List(Of Resource)
    ''' <summary>
    ''' アップロード済みファイルリスト
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property Resource As List(Of Resource)
        Get
            If IsNothing(Me._Resource) Then
                Me._Resource = New List(Of Resource)()
                Me._Resource.AddRange(Services.ResourceDatastoreService.GetResources())
            End If
            Return Me._Resource
        End Get
    End Property

    ''' <summary>
    ''' Working list of part wrappers bound to the canvas. It decides what is kept: deleting a part
    ''' only removes its wrapper, and Save deletes every model part that is no longer wrapped here.
    ''' </summary>
    Private _ViewPartsList As Livet.ObservableSynchronizedCollection(Of ViewPartsViewModel)
    ''' <summary>
    ''' コピーを作成してから戻す
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property ViewPartsList As Livet.ObservableSynchronizedCollection(Of ViewPartsViewModel)
        Get
            If IsNothing(Me.View) Then Return Nothing
            If IsNothing(Me._ViewPartsList) Then
                ' Built lazily from the current View's parts, with each wrapper given a callback
                ' that sets IsChanged. The property returns Nothing until a View is loaded.
                Me._ViewPartsList = New ObservableSynchronizedCollection(Of ViewPartsViewModel)(Me.View.ViewParts.Select(Function(c) ViewPartsModelFactory.Create(c, Sub()
                                                                                                                                                                              Me.IsChanged = True
                                                                                                                                                                          End Sub)))
            End If
            Return Me._ViewPartsList
        End Get
    End Property

    Private _SelectedViewParts As ViewPartsViewModel
    ''' <summary>
    ''' 選択中のViewPartsViewModel
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public Property SelectedViewParts As ViewPartsViewModel
        Get
            ' Hides the selection while no View is loaded, without clearing the field.
            If IsNothing(Me.View) Then Return Nothing
            Return Me._SelectedViewParts
        End Get
        Set(value As ViewPartsViewModel)
            If Not IsNothing(value) Then
                ' Bind settings are loaded from the datastore on every selection, including
                ' reselecting the same part, before the field changes. Assigning Nothing clears
                ' the selection without a load.
                Services.ViewDatastoreService.LoadBindSettings(value.ViewParts)
            End If
            Me._SelectedViewParts = value
            Me.RaisePropertyChanged()
        End Set
    End Property

    Private _OpenAudioSettingCommand As ViewModelCommand
    ''' <summary>
    ''' 音声設定用ウィンドウを開くコマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property OpenAudioSettingCommand As ViewModelCommand
        Get
            If Me._OpenAudioSettingCommand Is Nothing Then
                Me._OpenAudioSettingCommand = New ViewModelCommand(AddressOf OpenAudioSetting)
            End If
            Return Me._OpenAudioSettingCommand
        End Get
    End Property
    ''' <summary>
    ''' Gathers every audio part for editing in a separate window, then rebuilds all audio parts
    ''' from what the window returns. The window works on copies: each contents item's
    ''' AudioBindSetting and each unique key is cloned, so the models are not touched until the
    ''' rebuild below.
    ''' </summary>
    Private Sub OpenAudioSetting()
        Dim audioBinds = Me.View.ViewParts.Where(Function(vp) vp.ViewPartsType = ViewParts.ViewPartsTypes.Audio).Select(Function(vp) New With {.ViewParts = vp, .ViewContents = vp.ViewContents}) _
                                          .SelectMany(Function(o) o.ViewContents _
                                                                   .Select(Function(vc)
                                                                               ' Bind settings for the owning part are loaded once
                                                                               ' per contents item, before that item's audio
                                                                               ' setting is cloned.
                                                                               Services.ViewDatastoreService.LoadBindSettings(o.ViewParts)
                                                                               Dim audio = New AudioBindSettingViewModel(My.Resources.AudioSetting, vc.AudioBindSetting.Clone(), Sub()
                                                                                                                                                                                    Me.IsChanged = True
                                                                                                                                                                                End Sub, Nothing)
                                                                               Dim uniqueKeys = o.ViewParts.UniqueKey.Select(Function(key) New UniqueKeyViewModel(key.Clone(), Sub()
                                                                                                                                                                                   Me.IsChanged = True
                                                                                                                                                                               End Sub)).ToList()
                                                                               audio.ViewParts = o.ViewParts
                                                                               audio.Resource = o.ViewParts.Resource
                                                                               audio.UniqueKey = uniqueKeys
                                                                               Return audio
                                                                           End Function)).ToList()

        ' The window receives the _Resource field and not the Resource property. It therefore gets
        ' only what that property has loaded since navigation, or Nothing if the property has not
        ' been read.
        Dim vm = New AudioSettingWindowViewModel(Me._Resource, audioBinds, Sub()
                                                                               Me.IsChanged = True
                                                                           End Sub)
        vm.Audios = New Livet.ObservableSynchronizedCollection(Of AudioBindSettingViewModel)(audioBinds)
        ' The first audio entry is preselected; with no audio parts the selection is Nothing.
        vm.SelectedAudio = audioBinds.FirstOrDefault
        Dim window = New TransitionMessage(vm, "AudioSetting")
        ' The code after Raise treats vm.Audios as the final set, whichever way the window was
        ' closed.
        Me.Messenger.Raise(window)
        '音声設定更新
        Dim removeList = Me.View.ViewParts.Where(Function(vp) vp.ViewPartsType = ViewParts.ViewPartsTypes.Audio).ToList()
        ' Both lists of old audio parts are taken before any new part is appended, because the new
        ' parts are also of type Audio and would otherwise be removed along with the old ones.
        Dim removeVmList = Me.ViewPartsList.Where(Function(vp) vp.ViewPartsType = ViewParts.ViewPartsTypes.Audio).ToList()
        For Each audio In vm.Audios
            ' Each entry becomes a fresh zero-size Audio part at 0,0, found again as the last
            ' part. Its first contents item, which must exist, gets the edited bind setting as its
            ' only one, and the resource and cloned unique keys are copied over. The part is
            ' wrapped with New ViewPartsViewModel and not through the factory.
            Me.View.AddViewParts(ViewParts.ViewPartsTypes.Audio, 0, 0, 0, 0, Nothing, Nothing)
            Dim vp = Me.View.ViewParts.Last
            vp.Resource = audio.Resource
            vp.UniqueKey = audio.UniqueKey.Select(Function(uk) uk.UniqueKey.Clone()).ToList()
            Dim vc = vp.ViewContents.FirstOrDefault
            vc.BindSettings.Clear()
            vc.BindSettings.Add(audio.BindSetting)
            Me.ViewPartsList.Add(New ViewPartsViewModel(vp, Sub()
                                                                Me.IsChanged = True
                                                            End Sub))
        Next
        ' Old audio parts are deleted through the datastore and their wrappers removed from the
        ' list; none of this rebuild is recorded for undo.
        Services.ViewDatastoreService.DeleteViewParts(removeList)
        For Each removeVm In removeVmList
            Me.ViewPartsList.Remove(removeVm)
        Next
    End Sub

    Private _SaveCommand As ViewModelCommand
    ''' <summary>
    ''' 保存コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property SaveCommand As ViewModelCommand
        Get
            ' CanSave is re-queried when RaiseCanExecuteChanged is called, which the View setter,
            ' IsChanged and Title do.
            If Me._SaveCommand Is Nothing Then
                Me._SaveCommand = New ViewModelCommand(AddressOf Save, AddressOf CanSave)
            End If
            Return Me._SaveCommand
        End Get
    End Property
    ''' <summary>
    ''' Save needs a loaded View, a non-blank title and pending changes, checked in that order; any
    ''' failed check returns False.
    ''' </summary>
    Private Function CanSave() As Boolean
        If IsNothing(Me.View) Then
            Return False
        ElseIf String.IsNullOrWhiteSpace(Me.Title) Then
            Return False
        ElseIf Not Me.IsChanged Then
            Return False

        Else
            Return True
        End If
    End Function
    Private Sub Save()
        ' The GetViewImage interaction is raised before any datastore call, so changes to the View
        ' made in response to it are included in the write.
        Messenger.Raise(New InteractionMessage("GetViewImage"))
        'ViewPartsListから削除されたViewPartsを削除
        For Each parts In Me.View.ViewParts.ToList
            If Not Me.ViewPartsList.Select(Function(c) c.ViewParts).Contains(parts) Then
                Services.ViewDatastoreService.DeleteViewParts(New ViewParts() {parts})
            End If
        Next
        ' The snapshot taken in OnNavigatedTo, minus the column properties still found under the
        ' current parts, gives those removed during editing. Except yields distinct items and is
        ' evaluated only when Any and the delete call enumerate it.
        Dim currentList = Me.View.ViewParts.SelectMany(Function(vp) vp.ViewContents.SelectMany(Function(vc) vc.ViewContentsColumnProperties))
        Dim removeList = Me._ViewContentsColumnProperties.Except(currentList)
        '削除されたカラム属性を削除
        If Not IsNothing(removeList) AndAlso removeList.Any() Then
            Services.ViewDatastoreService.DeleteViewContentsColumnProperties(removeList)
        End If
        'Viewを更新
        Services.ViewDatastoreService.InsertOrUpdateViews(New View() {Me.View})
        'データストアに反映
        Services.ViewDatastoreService.SaveChanges()
        ' Cleared before navigating, so OnNavigatingFrom sees no pending changes and does not ask
        ' to discard.
        Me.IsChanged = False
        '一覧に戻る
        NavigationCommands.GoToPage.Execute("/Pages/Views/Views.xaml", Nothing)
    End Sub

    ''' <summary>
    ''' 保存ボタンのコンテンツを取得
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property SaveButtonContent As String
        Get
            ' While changes are pending, the label is "(*)" followed by the Save resource text;
            ' otherwise it is that text alone.
            Return If(Me.IsChanged, "(*)", String.Empty) & My.Resources.Save
        End Get
    End Property

    ''' <summary>
    ''' Acts only after the base handler, only if nothing has already canceled the navigation, and
    ''' only when there are unsaved edits.
    ''' </summary>
    Public Overrides Sub OnNavigatingFrom(e As NavigatingCancelEventArgs)
        MyBase.OnNavigatingFrom(e)
        If Not e.Cancel AndAlso Me.IsChanged Then
            ' Yes discards: the flag and the undo history are cleared, the datastore's pending
            ' changes are rejected, and navigation continues. No cancels navigation and keeps the
            ' editor open. Any other result lets navigation go on without rejecting anything.
            Dim ret = ModernDialog.ShowMessage(My.Resources.ConfirmEditCancel, My.Resources.ConfirmDialogTitle, MessageBoxButton.YesNo, Nothing)
            If ret = MessageBoxResult.Yes Then
                '変更を破棄
                Me.IsChanged = False
                Services.UndoRedoService.Clear()
                Services.ViewDatastoreService.RejectChanges()
            ElseIf ret = MessageBoxResult.No Then
                'キャンセル
                e.Cancel = True
            End If
        End If
    End Sub

    Private _DeleteCommand As ViewModelCommand
    ''' <summary>
    ''' 削除コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property DeleteCommand As ViewModelCommand
        Get
            If Me._DeleteCommand Is Nothing Then
                ' This public DeleteCommand removes the whole screen; the one reached through
                ' IHasDeleteCommand is a separate command that removes the selected parts.
                Me._DeleteCommand = New ViewModelCommand(AddressOf Delete)
            End If
            Return Me._DeleteCommand
        End Get
    End Property
    Private Sub Delete()
        Dim ret = ModernDialog.ShowMessage(My.Resources.ConfirmDelete, My.Resources.WarningDialogTitle, MessageBoxButton.YesNo, Nothing)
        ' Only an explicit Yes deletes the screen, commits, and returns to the
        ' list. IsChanged is cleared before navigating so that leaving does not prompt.
        If ret = MessageBoxResult.Yes Then
            Services.ViewDatastoreService.DeleteViews(New View() {Me.View})
            'データストアに反映
            Services.ViewDatastoreService.SaveChanges()
            Me.IsChanged = False
            '一覧に戻る
            NavigationCommands.GoToPage.Execute("/Pages/Views/Views.xaml", Nothing)
        End If
    End Sub

    Private _SetKeyboardFocusCommand As ListenerCommand(Of ListBox)
    ''' <summary>
    ''' キーボードフォーカスセット用コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property SetKeyboardFocusCommand As ListenerCommand(Of ListBox)
        Get
            If Me._SetKeyboardFocusCommand Is Nothing Then
                Me._SetKeyboardFocusCommand = New ListenerCommand(Of ListBox)(AddressOf SetKeyboardFocus)
            End If
            Return Me._SetKeyboardFocusCommand
        End Get
    End Property
    Private Sub SetKeyboardFocus(parameter As ListBox)
        ' The container for the selected item comes from the ListBox's generator.
        ' ContainerFromItem returns Nothing when no container exists for the item, for example
        ' when nothing is selected, and that result is passed to Keyboard.Focus as it is.
        Dim container As ListBoxItem = CType(parameter.ItemContainerGenerator.ContainerFromItem(parameter.SelectedItem), ListBoxItem)
        Keyboard.Focus(container)
    End Sub

    Private _GetCanvasImageCommand As ListenerCommand(Of Canvas)
    ''' <summary>
    ''' ビューの概略画像取得コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property GetCanvasImageCommand As ListenerCommand(Of Canvas)
        Get
            If Me._GetCanvasImageCommand Is Nothing Then
                Me._GetCanvasImageCommand = New ListenerCommand(Of Canvas)(AddressOf GetCanvas)
            End If
            Return Me._GetCanvasImageCommand
        End Get
    End Property
    Private Sub GetCanvas(parameter As Canvas)
        ' Stores the canvas, encoded by the ToBase64String extension, as the View's outline image.
        ' This does not set IsChanged and is not recorded for undo.
        Me.View.OutlineImage = parameter.ToBase64String()
    End Sub

    Private _ChangeStretchCommand As ViewModelCommand
    ''' <summary>
    ''' 表示サイズ変更コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property ChangeStretchCommand As ViewModelCommand
        Get
            If Me._ChangeStretchCommand Is Nothing Then
                Me._ChangeStretchCommand = New ViewModelCommand(AddressOf ChangeStretch)
            End If
            Return Me._ChangeStretchCommand
        End Get
    End Property
    ''' <summary>
    ''' Toggles between Uniform and None; any other value also goes to Uniform. This is
    ''' display-only: it is not saved and not recorded for undo.
    ''' </summary>
    Private Sub ChangeStretch()
        If Me.ViewStretch = System.Windows.Media.Stretch.Uniform Then
            Me.ViewStretch = System.Windows.Media.Stretch.None
        Else
            Me.ViewStretch = System.Windows.Media.Stretch.Uniform
        End If
    End Sub
    ''' <summary>
    ''' 表示サイズ変更ボタンコンテンツ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property ChangeStretchButtonContent As String
        Get
            ' The label names the mode the next click switches to, so while the canvas is scaled
            ' to fit it offers actual size.
            If Me.ViewStretch = System.Windows.Media.Stretch.Uniform Then
                Return My.Resources.ActualSize
            Else
                Return My.Resources.UniformSize
            End If
        End Get
    End Property
    ''' <summary>
    ''' Starts at Uniform for every new instance; the setter re-announces the button label and the
    ''' scrollbar mode that derive from it.
    ''' </summary>
    Private _ViewStretch As System.Windows.Media.Stretch = System.Windows.Media.Stretch.Uniform
    <Browsable(False)>
    Public Property ViewStretch As System.Windows.Media.Stretch
        Get
            Return Me._ViewStretch
        End Get
        Set(value As System.Windows.Media.Stretch)
            Me._ViewStretch = value
            Me.RaisePropertyChanged()
            Me.RaisePropertyChanged(NameOf(Me.ChangeStretchButtonContent))
            Me.RaisePropertyChanged(NameOf(Me.ScrollBarVisibility))
        End Set
    End Property
    ''' <summary>
    ''' スクロールバーの表示、非表示を制御する列挙値を取得します。
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property ScrollBarVisibility As System.Windows.Controls.ScrollBarVisibility
        Get
            ' Scrollbars are disabled while the canvas is scaled to fit and shown as needed at
            ' actual size.
            If Me.ViewStretch = System.Windows.Media.Stretch.Uniform Then
                Return System.Windows.Controls.ScrollBarVisibility.Disabled
            Else
                Return System.Windows.Controls.ScrollBarVisibility.Auto

            End If
        End Get
    End Property

    ''' <summary>
    ''' 右クリックメニュー用のViewContentsカラム属性変更情報一覧
    ''' </summary>
    ''' <remarks></remarks>
    Private _ViewContentsColumnProperties As List(Of ViewContentsColumnProperty)

#End Region

    Private _ViewPartsCopyCommand As ViewModelCommand
    ''' <summary>
    ''' ViewPartsコピーコマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property ViewPartsCopyCommand As ViewModelCommand
        Get
            If Me._ViewPartsCopyCommand Is Nothing Then
                Me._ViewPartsCopyCommand = New ViewModelCommand(AddressOf ViewPartsCopy)
            End If
            Return Me._ViewPartsCopyCommand
        End Get
    End Property
    ''' <summary>
    ''' Does nothing without a selection. The copy is taken as the last model part, then wrapped,
    ''' selected and recorded with the same pair of actions as an added part, so the first recorded
    ''' action removes only the copy.
    ''' </summary>
    Private Sub ViewPartsCopy()
        If Not IsNothing(Me.SelectedViewParts) Then
            Me.View.AddCopyViewParts(Me.SelectedViewParts.ViewParts)
            Me.ViewPartsList.Add(ViewPartsModelFactory.Create(Me.View.ViewParts.Last, (Sub()
                                                                                            Me.IsChanged = True
                                                                                        End Sub)))
            Me.SelectedViewParts = Me.ViewPartsList.LastOrDefault
            Dim v = Me.SelectedViewParts
            Services.UndoRedoService.AddOperation(New Operation(Sub()
                                                                    Me.View.RemoveViewParts(v.ViewParts)
                                                                    Me.ViewPartsList.Remove(v)
                                                                    Me.GoBackCommand.RaiseCanExecuteChanged()
                                                                    Me.GoForwardCommand.RaiseCanExecuteChanged()
                                                                End Sub, Sub()
                                                                             Me.View.AddViewParts(v.ViewParts)
                                                                             Me.ViewPartsList.Add(v)
                                                                             Me.GoBackCommand.RaiseCanExecuteChanged()
                                                                             Me.GoForwardCommand.RaiseCanExecuteChanged()
                                                                         End Sub), False)

            Me.IsChanged = True
            Me.GoBackCommand.RaiseCanExecuteChanged()
            Me.GoForwardCommand.RaiseCanExecuteChanged()
        End If
    End Sub

    ''' <summary>
    ''' ViewPartsDelete削除コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Private ReadOnly Property IHasDeleteCommand_DeleteCommand As ViewModelCommand Implements IHasDeleteCommand.DeleteCommand
        Get
            ' Private explicit implementation: callers going through IHasDeleteCommand get
            ' deletion of the selected parts, created once and cached in _ViewPartsDeleteCommand.
            If Me._ViewPartsDeleteCommand Is Nothing Then
                Me._ViewPartsDeleteCommand = New ViewModelCommand(AddressOf ViewPartsDelete)
            End If
            Return Me._ViewPartsDeleteCommand
        End Get
    End Property
    Private _ViewPartsDeleteCommand As ViewModelCommand
    Private Sub ViewPartsDelete()
        ' Works on every wrapper flagged IsSelected, which can be several, independently of
        ' SelectedViewParts. Only the wrappers are removed; the model parts stay in View.ViewParts
        ' until Save deletes them, which is why restoring only needs the wrappers added back.
        Dim selectedViewModelList = Me.ViewPartsList.Where(Function(c) c.IsSelected).ToList()
        If Not IsNothing(selectedViewModelList) AndAlso selectedViewModelList.Any Then
            For Each selectedViewModel In selectedViewModelList
                Me.ViewPartsList.Remove(selectedViewModel)
            Next
            Services.UndoRedoService.AddOperation(New Operation(Sub()
                                                                    ' The first action adds the wrappers back at the end
                                                                    ' of ViewPartsList, so their position in the list
                                                                    ' can change; the second removes them again.
                                                                    For Each selectedViewModel In selectedViewModelList
                                                                        Me.ViewPartsList.Add(selectedViewModel)
                                                                    Next
                                                                    Me.GoBackCommand.RaiseCanExecuteChanged()
                                                                    Me.GoForwardCommand.RaiseCanExecuteChanged()
                                                                End Sub, Sub()
                                                                             For Each selectedViewModel In selectedViewModelList
                                                                                 Me.ViewPartsList.Remove(selectedViewModel)
                                                                             Next
                                                                             Me.GoBackCommand.RaiseCanExecuteChanged()
                                                                             Me.GoForwardCommand.RaiseCanExecuteChanged()
                                                                         End Sub), False)

            Me.IsChanged = True
            Me.GoBackCommand.RaiseCanExecuteChanged()
            Me.GoForwardCommand.RaiseCanExecuteChanged()
        End If
    End Sub

    Private _ViewPartsPositionCommand As ViewModelCommand
    ''' <summary>
    ''' ViewParts位置編集コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property ViewPartsPositionCommand As ViewModelCommand
        Get
            If Me._ViewPartsPositionCommand Is Nothing Then
                Me._ViewPartsPositionCommand = New ViewModelCommand(AddressOf ViewPartsPosition)
            End If
            Return Me._ViewPartsPositionCommand
        End Get
    End Property
    Private Sub ViewPartsPosition()
        Dim selectedViewModelList = Me.ViewPartsList.Where(Function(c) c.IsSelected).ToList()
        ' Passes the selected wrappers themselves to the position window. Afterwards IsChanged is
        ' set whether or not anything moved, and no undo operation is recorded. With no selection
        ' nothing happens.
        If Not IsNothing(selectedViewModelList) AndAlso selectedViewModelList.Any Then
            Dim vm = New PositionSettingWindowViewModel(selectedViewModelList)
            Dim window = New TransitionMessage(vm, "PositionSetting")
            Me.Messenger.Raise(window)
            Me.IsChanged = True
            Me.GoBackCommand.RaiseCanExecuteChanged()
            Me.GoForwardCommand.RaiseCanExecuteChanged()
        End If
    End Sub

    Private _UndoCommand As ViewModelCommand
    ''' <summary>
    ''' 取り消しコマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property UndoCommand As ViewModelCommand Implements IHasUndoRedoCommand.UndoCommand
        Get
            If Me._UndoCommand Is Nothing Then
                Me._UndoCommand = New ViewModelCommand(AddressOf Undo, AddressOf CanUndo)
            End If
            Return Me._UndoCommand
        End Get
    End Property
    ''' <summary>
    ''' Availability mirrors the command of the shared UndoRedoService.
    ''' </summary>
    Private Function CanUndo() As Boolean
        Return Services.UndoRedoService.UndoCommand.CanExecute
    End Function
    Private Sub Undo()
        ' The selection is cleared before the operation runs, so undoing an add cannot leave the
        ' removed part selected.
        Me.SelectedViewParts = Nothing
        Services.UndoRedoService.UndoCommand.Execute()
        Me.UndoCommand.RaiseCanExecuteChanged()
        Me.RedoCommand.RaiseCanExecuteChanged()
    End Sub

    Private _RedoCommand As ViewModelCommand
    ''' <summary>
    ''' 戻すコマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property RedoCommand As ViewModelCommand Implements IHasUndoRedoCommand.RedoCommand
        Get
            If Me._RedoCommand Is Nothing Then
                Me._RedoCommand = New ViewModelCommand(AddressOf Redo, AddressOf CanRedo)
            End If
            Return Me._RedoCommand
        End Get
    End Property
    Private Function CanRedo() As Boolean
        Return Services.UndoRedoService.RedoCommand.CanExecute
    End Function
    Private Sub Redo()
        ' Same sequence as Undo: the selection is cleared, the step is replayed through the shared
        ' service, and both buttons are refreshed because one step can change either side.
        Me.SelectedViewParts = Nothing
        Services.UndoRedoService.RedoCommand.Execute()
        Me.UndoCommand.RaiseCanExecuteChanged()
        Me.RedoCommand.RaiseCanExecuteChanged()
    End Sub

    Private _GoBackCommand As ViewModelCommand
    ''' <summary>
    ''' 前に移動コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property GoBackCommand As ViewModelCommand
        Get
            If Me._GoBackCommand Is Nothing Then
                Me._GoBackCommand = New ViewModelCommand(AddressOf GoBack, AddressOf CanGoBack)
            End If
            Return Me._GoBackCommand
        End Get
    End Property
    Private Function CanGoBack() As Boolean
        ' Stepping needs at least two wrappers. Until ViewPartsList is first built the field is
        ' Nothing, and both directions stay disabled.
        If IsNothing(Me._ViewPartsList) OrElse Me._ViewPartsList.Count < 2 Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub GoBack()
        ' The walk order is ZIndex ascending, then ID descending. Example: with A (ZIndex 0, ID
        ' 5), B (0, 3) and C (1, 7) the order is A, B, C. GoBack picks the nearest earlier
        ' wrapper, so from B it picks A. With nothing selected it starts at the last wrapper, C.
        If Me._ViewPartsList.Any Then
            If IsNothing(Me._SelectedViewParts) Then
                '未選択の場合は最後の項目に移動(前へ・次へは上にあるListboxの順番に同じ)
                Me.SelectedViewParts = GetLastParts()
            Else
                '選択されている場合は1つ前にあるコントロールに移動する
                Dim model = Me._ViewPartsList.Where(Function(c) c.ZIndex <= Me._SelectedViewParts.ZIndex AndAlso If(c.ZIndex = Me._SelectedViewParts.ZIndex, c.ViewParts.ID > Me._SelectedViewParts.ViewParts.ID, True)) _
                                             .OrderByDescending(Function(c) c.ZIndex) _
                                             .ThenBy(Function(c) c.ViewParts.ID) _
                                             .FirstOrDefault
                ' No candidate means the selection is first in the walk order, so from A the
                ' selection wraps to C. Wrappers that share both ZIndex and ID with the selection
                ' are never candidates.
                If IsNothing(model) Then
                    '先頭のコントロールなら最後に移動する
                    Me.SelectedViewParts = GetLastParts()
                Else
                    Me.SelectedViewParts = model
                End If
            End If
        End If
    End Sub

    Private _GoForwardCommand As ViewModelCommand
    ''' <summary>
    ''' 次へ移動コマンド
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Browsable(False)>
    Public ReadOnly Property GoForwardCommand As ViewModelCommand
        Get
            If Me._GoForwardCommand Is Nothing Then
                Me._GoForwardCommand = New ViewModelCommand(AddressOf GoForward, AddressOf CanGoForward)
            End If
            Return Me._GoForwardCommand
        End Get
    End Property
    Private Function CanGoForward() As Boolean
        If IsNothing(Me._ViewPartsList) OrElse Me._ViewPartsList.Count < 2 Then
            Return False
        Else
            Return True
        End If
    End Function
    Private Sub GoForward()
        ' Candidates have a higher ZIndex, or the same ZIndex and a lower ID. Ordering them by
        ' ZIndex, then by ID descending, puts the immediate successor first: from A the candidates
        ' are B and C, and B is chosen.
        If Me._ViewPartsList.Any Then
            If IsNothing(Me._SelectedViewParts) Then
                '未選択の場合は最初の項目に移動(前へ・次へは上にあるListboxの順番に同じ)
                Me.SelectedViewParts = GetFirstParts()
            Else
                '選択されている場合は1つ後にあるコントロールに移動する
                Dim model = Me._ViewPartsList.Where(Function(c) c.ZIndex >= Me._SelectedViewParts.ZIndex AndAlso If(c.ZIndex = Me._SelectedViewParts.ZIndex, c.ViewParts.ID < Me._SelectedViewParts.ViewParts.ID, True)) _
                                             .OrderBy(Function(c) c.ZIndex) _
                                             .ThenByDescending(Function(c) c.ViewParts.ID) _
                                             .FirstOrDefault
                ' No candidate means the selection is last in the walk order, so from C the
                ' selection wraps to A.
                If IsNothing(model) Then
                    '最後のコントロールなら先頭に移動する
                    Me.SelectedViewParts = GetFirstParts()
                Else
                    Me.SelectedViewParts = model
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' First in the walk order: lowest ZIndex, highest ID among ties, which is A in the example;
    ''' Nothing when the list is empty.
    ''' </summary>
    Private Function GetFirstParts() As ViewPartsViewModel
        Return Me._ViewPartsList _
            .OrderBy(Function(c) c.ZIndex) _
            .ThenByDescending(Function(c) c.ViewParts.ID) _
            .FirstOrDefault
    End Function

    ''' <summary>
    ''' Last in the walk order: highest ZIndex, lowest ID among ties, which is C in the example;
    ''' Nothing when the list is empty.
    ''' </summary>
    Private Function GetLastParts() As ViewPartsViewModel
        Return Me._ViewPartsList _
            .OrderByDescending(Function(c) c.ZIndex) _
            .ThenBy(Function(c) c.ViewParts.ID) _
            .FirstOrDefault
    End Function

End Class
End Namespace
