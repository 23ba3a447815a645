' Wraps one BindSetting for an offset-type parameter so a property grid can edit its integer
' default value, its bound column and an ordered list of conditions. Every edit writes straight
' into the BindSetting model and then invokes the owner's PropertyChangeAction, so the owner hears
' of each change; default-value edits are also recorded with UndoRedoService. Conditions are built
' lazily from the model on first read and sorted by Order. Moving a condition up or down swaps two
' Order values and replaces the whole collection. The column list stays empty until SetResource is
' called.
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.Windows
Imports GARMETRO.Models
Imports System.Linq
Imports GARMETRO.Services
Imports System.ComponentModel
Imports GARMETRO.Attribute
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels
    ''' <summary>
    ''' 自動位置決めパラメータで設定可能なバインド設定 ViewModel 
    ''' </summary>
    ''' <typeparam name="T">バインド対象型</typeparam>
    Public Class AutoPositionBindSettingViewModel(Of T)
        Inherits ViewModelBase
        Implements IBindSettingViewModel

#Region "Property Action"
        ''' <summary>
        ''' プロパティが変化した時の処理アクション
        ''' </summary>
        Protected Property PropertyChangeAction As Action
        ''' <summary>
        ''' プロパティ値をデフォルト値に変更した時の処理アクション
        ''' </summary>
        Protected Property DefaultValueChangeActions As List(Of Action(Of T))
#End Region

        ''' <summary>
        ''' バインド設定 ViewModel 初期化処理
        ''' </summary>
        ''' <param name="bindName">バインド名</param>
        ''' <param name="bindSetting">バインド設定</param>
        ''' <param name="propertyChangeAction">プロパティ変化アクション</param>
        ''' <param name="defaultValueChangeActions">デフォルト値変化アクション</param>
        Public Sub New(bindName As String,
                       bindSetting As BindSetting,
                       propertyChangeAction As Action,
                       Optional defaultValueChangeActions As List(Of Action(Of T)) = Nothing)

            _BindName = bindName
            _BindSetting = bindSetting
            ' Every setter and command below invokes this action without checking it, so it is
            ' expected to be non-Nothing.
            Me.PropertyChangeAction = propertyChangeAction
            Me.DefaultValueChangeActions = defaultValueChangeActions
        End Sub

#Region "Binding Property"
        ''' <summary>
        ''' バインド設定
        ''' </summary>
        Public ReadOnly Property BindSetting As BindSetting Implements IBindSettingViewModel.BindSetting
            Get
                Return _BindSetting
            End Get
        End Property
        ''' <summary>
        ''' バインド名
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property BindName As String
            Get
                Return _BindName
            End Get
        End Property
        ''' <summary>
        ''' 設定可能カラム
        ''' </summary>
        Public ReadOnly Property SettingColumn As List(Of ColumnDefinition) Implements IBindSettingViewModel.SettingColumn
            Get
                Return _SettingColumn
            End Get
        End Property
        ''' <summary>
        ''' バインドカラム
        ''' </summary>
        Public Property BindColmun As ColumnDefinition Implements IBindSettingViewModel.BindColmun
            Get
                ' There is no backing field: the value lives on BindSetting, so the grid and the
                ' model always agree. The setter writes the model first, then notifies the owner,
                ' then the view. Unlike DefaultValue, this change is not passed to
                ' UndoRedoService.
                Return BindSetting.BindColmun
            End Get
            Set(value As ColumnDefinition)
                BindSetting.BindColmun = value
                PropertyChangeAction.Invoke()
                RaisePropertyChanged(NameOf(BindColmun))
            End Set
        End Property
        ''' <summary>
        ''' 条件
        ''' </summary>
        <LocalizedDisplayName("Conditions")>
        <PropertyOrder(4)>
        Public Property Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of T))
            Get
                ' The collection is built once, on first read, from the model's conditions sorted
                ' by Order, and each is wrapped in a ConditionWithoutSettingValueViewModel that
                ' shares PropertyChangeAction. For model Orders 3, 1, 2 the list shows 1, 2, 3 and
                ' the Order-1 condition becomes selected. The model is not re-read later;
                ' AddCondition and RemoveCondition update both sides by hand.
                If IsNothing(_Conditions) Then
                    _Conditions = New ObservableSynchronizedCollection(Of ConditionViewModel(Of T))(
                        BindSetting.Conditions.OrderBy(
                            Function(c As Condition) As Integer
                                Return c.Order
                            End Function).Select(
                            Function(c As Condition) As ConditionWithoutSettingValueViewModel(Of T)
                                Return New ConditionWithoutSettingValueViewModel(Of T)(c, PropertyChangeAction)
                            End Function))

                    ' The selection is set through the property rather than the field, so it
                    ' raises SelectedCondition and refreshes RemoveConditionCommand. On an empty
                    ' list the selection is Nothing, which disables removal.
                    SelectedCondition = _Conditions.FirstOrDefault()
                End If
                Return _Conditions
            End Get
            Set(value As ObservableSynchronizedCollection(Of ConditionViewModel(Of T)))
                ' Replacing the collection wholesale is how UpCondition and DownCondition show a
                ' new order, so every reorder also notifies the owner.
                _Conditions = value
                PropertyChangeAction.Invoke()
                RaisePropertyChanged(NameOf(Conditions))
            End Set
        End Property
        <LocalizedDisplayName("Offset")>
        <PropertyOrder(5)>
        Public Property DefaultValue As Integer
            Get
                ' The model keeps the value as a string, and TConverter converts it to Integer on
                ' every read.
                Return TConverter.ChangeType(Of Integer)(BindSetting.DefaultValue)
            End Get
            Set(value As Integer)
                ' The undo operation is built before the assignment below, so it captures the old
                ' string as well as the new one; a change from 10 to 25 records "10" and "25". Its
                ' callback raises DefaultValue so the grid refreshes when the change is undone or
                ' redone.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(BindSetting,
                                                           NameOf(BindSetting.DefaultValue),
                                                           BindSetting.DefaultValue,
                                                           value.ToString(),
                                                           Sub() RaisePropertyChanged(NameOf(DefaultValue))), False)

                BindSetting.DefaultValue = value.ToString()
                PropertyChangeAction.Invoke()
                RaisePropertyChanged(NameOf(DefaultValue))
            End Set
        End Property
        ''' <summary>
        ''' 選択中の条件
        ''' </summary>
        <Browsable(False)>
        Public Property SelectedCondition As ConditionViewModel(Of T)
            Get
                Return _SelectedCondition
            End Get
            Set(value As ConditionViewModel(Of T))
                _SelectedCondition = value
                RaisePropertyChanged(NameOf(SelectedCondition))
                ' A new selection changes whether removal is possible, so the command's CanExecute
                ' is re-queried on every assignment.
                RemoveConditionCommand.RaiseCanExecuteChanged()
            End Set
        End Property
        ''' <summary>
        ''' 条件数
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property ConditionsCount As String
            Get
                ' This counts the model's conditions, not the view-model list, so it is correct
                ' even before Conditions has been read. With two conditions it shows "2"; with
                ' none it shows the localized Unset text instead of 0.
                If BindSetting.Conditions.Any Then
                    Return BindSetting.Conditions.Count.ToString()
                Else
                    Return My.Resources.Unset
                End If
            End Get
        End Property

        ''' <summary>
        ''' バインドカラムをリセット
        ''' </summary>
        Public Sub ResetBindColumn() Implements IBindSettingViewModel.ResetBindColumn
            ' This goes through the BindColmun setter, so the model is cleared and both the owner
            ' and the view are notified.
            BindColmun = Nothing
        End Sub
        Public Sub SetResource(resource As Resource) Implements IBindSettingViewModel.SetResource
            ' A missing resource yields an empty list rather than Nothing. Otherwise the columns
            ' are copied into a new list, so later changes to the resource's collection appear
            ' only after another SetResource call.
            If IsNothing(resource) Then
                _SettingColumn = New List(Of ColumnDefinition)
            Else
                _SettingColumn = resource.ColumnDefinitions.ToList()
            End If
            RaisePropertyChanged(NameOf(SettingColumn))
        End Sub

        Private _BindSetting As BindSetting
        Private _BindName As String
        ''' <summary>
        ''' The list starts empty, so SettingColumn is never Nothing, even before SetResource runs.
        ''' </summary>
        Private _SettingColumn As New List(Of ColumnDefinition)
        Private _SelectedCondition As ConditionViewModel(Of T)
        Private _Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of T))
        Private _Offset As Integer

#End Region

#Region "AddConditionCommand"
        ''' <summary>
        ''' 条件追加コマンド
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property AddConditionCommand As ViewModelCommand
            Get
                ' Each command is created lazily on first access and then reused, so the view
                ' always binds to the same instance.
                If _AddConditionCommand Is Nothing Then
                    _AddConditionCommand = New ViewModelCommand(AddressOf AddCondition)
                End If
                Return _AddConditionCommand
            End Get
        End Property
        Private _AddConditionCommand As ViewModelCommand
        Private Sub AddCondition()
            ' The model creates and stores the new condition. Its wrapper is appended to the
            ' displayed list so that view and model hold the same conditions.
            Dim condition = BindSetting.AddCondition()
            Conditions.Add(New ConditionWithoutSettingValueViewModel(Of T)(condition, PropertyChangeAction))
            ' The new condition takes the setting's current bound column. It then becomes the
            ' selection, which also enables RemoveConditionCommand.
            Conditions.LastOrDefault().BindColmun = BindColmun
            SelectedCondition = Conditions.LastOrDefault()
            PropertyChangeAction.Invoke()
            ' ConditionsCount has no setter, so its change is raised by hand after each add or
            ' remove.
            RaisePropertyChanged(NameOf(ConditionsCount))
        End Sub

#End Region
#Region "RemoveConditionCommand"
        ''' <summary>
        ''' 条件削除コマンド
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property RemoveConditionCommand As ViewModelCommand
            Get
                If _RemoveConditionCommand Is Nothing Then
                    ' CanRemoveCondition enables this command only while a condition is selected.
                    _RemoveConditionCommand = New ViewModelCommand(AddressOf RemoveCondition, AddressOf CanRemoveCondition)
                End If
                Return _RemoveConditionCommand
            End Get
        End Property
        Private _RemoveConditionCommand As ViewModelCommand

        Private Function CanRemoveCondition() As Boolean
            If IsNothing(SelectedCondition) Then Return False
            Return True
        End Function

        Private Sub RemoveCondition()
            ' The selected condition is removed in three places in turn: the BindSetting model,
            ' the ViewDatastoreService store and the displayed list. The selection then moves to
            ' the first remaining condition, or to Nothing when none are left, which disables the
            ' command.
            BindSetting.RemoveCondition(SelectedCondition.Condition)
            Services.ViewDatastoreService.DeleteConditions({SelectedCondition.Condition})
            Conditions.Remove(SelectedCondition)
            SelectedCondition = Conditions.FirstOrDefault()
            PropertyChangeAction.Invoke()
            RaisePropertyChanged(NameOf(ConditionsCount))
        End Sub
#End Region
#Region "OpenBindSettingCommand"
        ''' <summary>
        ''' バインドリソース選択ダイアログを開くコマンド
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property OpenBindSettingCommand As ListenerCommand(Of InteractionMessenger)
            Get
                If _OpenBindSettingCommand Is Nothing Then
                    _OpenBindSettingCommand = New ListenerCommand(Of InteractionMessenger)(AddressOf OpenBindSetting)
                End If
                Return _OpenBindSettingCommand
            End Get
        End Property
        Private _OpenBindSettingCommand As ListenerCommand(Of InteractionMessenger)

        Private Sub OpenBindSetting(parameter As InteractionMessenger)
            ' Before the dialog opens, every condition is given the setting's current bound
            ' column, so each one holds the same column as the setting.
            For Each condition In Conditions
                condition.SetBindColumn(BindColmun)
            Next
            ' The TransitionMessage carries this view model as its content under the key
            ' "BindSetting", so the dialog opened for that key edits this instance directly.
            Dim message = New TransitionMessage(Me, "BindSetting")
            parameter.Raise(message)
        End Sub
#End Region
#Region "UpConditionCommand"
        ''' <summary>
        ''' 条件一覧で上に移動するコマンド
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property UpConditionCommand As ViewModelCommand
            Get
                If _UpConditionCommand Is Nothing Then
                    _UpConditionCommand = New ViewModelCommand(AddressOf UpCondition)
                End If
                Return _UpConditionCommand
            End Get
        End Property
        Private _UpConditionCommand As ViewModelCommand

        Private Sub UpCondition()
            If IsNothing(SelectedCondition) Then Return

            ' The target is the nearest condition above: the one with the largest Order below the
            ' selected one. Orders need not be consecutive. With Orders 1, 2, 5 and 5 selected,
            ' the target is 2, so the selected condition gets 2 and the target gets 5.
            Dim selectedOrder = _SelectedCondition.Condition.Order
            Dim target = Conditions.Where(
                Function(c) c.Condition.Order < selectedOrder
                ).OrderByDescending(
                    Function(c) c.Condition.Order
                ).FirstOrDefault()

            ' The selected condition is already first, so there is nothing to swap.
            If IsNothing(target) Then Return

            Dim changingValue = target.Condition.Order
            target.Condition.Order = selectedOrder
            _SelectedCondition.Condition.Order = changingValue

            ' The sorted copy is assigned through the Conditions setter, which notifies the owner
            ' and the view. SelectedCondition still refers to the same object, so the moved item
            ' stays selected.
            Conditions = New ObservableSynchronizedCollection(Of ConditionViewModel(Of T))(
                Conditions.OrderBy(Function(c) c.Condition.Order))
        End Sub
#End Region
#Region "DownConditionCommand"
        ''' <summary>
        ''' 条件一覧でしたに移動するコマンド
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property DownConditionCommand As ViewModelCommand
            Get
                If _DownConditionCommand Is Nothing Then
                    _DownConditionCommand = New ViewModelCommand(AddressOf DownCondition)
                End If
                Return _DownConditionCommand
            End Get
        End Property
        Private _DownConditionCommand As ViewModelCommand

        Private Sub DownCondition()
            If IsNothing(SelectedCondition) Then Return

            ' This mirrors UpCondition, but the target is the condition with the smallest Order
            ' above the selected one. With Orders 1, 2, 5 and 1 selected, the target is 2, so the
            ' two swap to 2 and 1.
            Dim selectedOrder = _SelectedCondition.Condition.Order
            Dim target = Conditions.Where(
                Function(c) c.Condition.Order > selectedOrder
                ).OrderBy(
                    Function(c) c.Condition.Order
                ).FirstOrDefault()

            ' The selected condition is already last, so there is nothing to swap.
            If IsNothing(target) Then Return

            Dim changingValue = target.Condition.Order
            target.Condition.Order = selectedOrder
            _SelectedCondition.Condition.Order = changingValue

            Conditions = New ObservableSynchronizedCollection(Of ConditionViewModel(Of T))(
                Conditions.OrderBy(Function(c) c.Condition.Order))
        End Sub
#End Region
    End Class
End Namespace
