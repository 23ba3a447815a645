' Wraps a BindSetting model so it can be edited in a property grid. The default value is stored in
' the model as text and exposed typed as T, and each change is registered with UndoRedoService
' together with closures that restore the old or the new value. The columns offered for binding
' come from SetResource. Conditions are wrapped lazily into ConditionViewModel instances sorted by
' Order, and commands add, remove, reorder and open them in a separate view through a Livet
' transition message. Edits to the default value, the bound column and the condition list call the
' PropertyChangeAction given to the constructor, so the owner learns the setting changed.
Imports System.ComponentModel
Imports Models
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.Windows
Imports Services
Imports GARMETRO.Attribute
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels

    ''' <summary>
    ''' T is the type of the default value and of the condition view models; the model itself holds
    ''' the default value as a string.
    ''' </summary>
    Public Class BindSettingViewModel(Of T)
        Inherits ViewModelBase
        Implements IBindSettingViewModel

        ''' <summary>
        ''' Invoked without a null check after every edit and also handed to each
        ''' ConditionViewModel, so callers must supply a non-null action.
        ''' </summary>
        Protected Property PropertyChangeAction As Action

        ''' <summary>
        ''' May be Nothing; every loop over it checks for that first, so no callbacks run in that
        ''' case.
        ''' </summary>
        Protected Property DefaultValueChangeActions As List(Of Action(Of T))

        ''' <summary>
        ''' SettingColumn starts empty and stays so until SetResource is called.
        ''' </summary>
        Public Sub New(bindName As String, bindSetting As BindSetting, propertyChangeAction As Action, Optional defaultValueChangeActions As List(Of Action(Of T)) = Nothing)
            _BindName = bindName
            _BindSetting = bindSetting
            Me.PropertyChangeAction = propertyChangeAction
            Me.DefaultValueChangeActions = defaultValueChangeActions
        End Sub

        Public ReadOnly Property BindSetting As BindSetting Implements IBindSettingViewModel.BindSetting

        <Browsable(False)>
        Public ReadOnly Property BindName As String

        ''' <summary>
        ''' Read-only and initialised to an empty list; SetResource swaps in a new list through the
        ''' backing field and raises the change itself.
        ''' </summary>
        Public ReadOnly Property SettingColumn As New List(Of ColumnDefinition) Implements IBindSettingViewModel.SettingColumn

        <LocalizedDisplayName("DefaultValue")>
        <PropertyOrder(1)>
        Public Overridable Property DefaultValue As T
            Get
                ' The stored string is converted on every read, so the value always reflects the
                ' model, including after undo or redo.
                Return TConverter.ChangeType(Of T)(Me.BindSetting.DefaultValue)
            End Get
            Set(value As T)
                ' The old value is captured before the model is overwritten so the undo closure
                ' can restore it; newValue is the copy the redo closure writes back.
                Dim oldValue As T = TConverter.ChangeType(Of T)(Me.BindSetting.DefaultValue)
                Dim newValue As T = value
                Me.BindSetting.DefaultValue = value.ToString
                ' Callbacks receive the new value before the undo operation is registered.
                If Not IsNothing(Me.DefaultValueChangeActions) Then
                    For Each action As Action(Of T) In Me.DefaultValueChangeActions
                        action.Invoke(value)

                    Next
                End If
                ' Undo and redo each rewrite the model string, rerun the callbacks and raise
                ' PropertyChanged, but they do not call PropertyChangeAction. For example,
                ' changing 5 to 8 makes undo write "5" and pass 5 to the callbacks, and makes redo
                ' write "8" and pass 8.
                Services.UndoRedoService.AddOperation(New Operation(Me.BindSetting, "DefaultValue",
                                                                               Sub()
                                                                                   ' to OLD value
                                                                                   Me.BindSetting.DefaultValue = oldValue.ToString
                                                                                   If Not IsNothing(Me.DefaultValueChangeActions) Then
                                                                                       For Each action As Action(Of T) In Me.DefaultValueChangeActions
                                                                                           action.Invoke(oldValue)

                                                                                       Next
                                                                                   End If
                                                                                   RaisePropertyChanged(NameOf(DefaultValue))
                                                                               End Sub,
                                                                               Sub()
                                                                                   ' to NEW value
                                                                                   Me.BindSetting.DefaultValue = newValue.ToString
                                                                                   If Not IsNothing(Me.DefaultValueChangeActions) Then
                                                                                       For Each action As Action(Of T) In Me.DefaultValueChangeActions
                                                                                           action.Invoke(value)

                                                                                       Next
                                                                                   End If
                                                                                   RaisePropertyChanged(NameOf(DefaultValue))
                                                                               End Sub), False)
                ' The owner is notified before the UI, and only on a direct set, not on undo or
                ' redo.
                Me.PropertyChangeAction.Invoke()
                RaisePropertyChanged(NameOf(DefaultValue))
            End Set
        End Property

        Public Property BindColmun As ColumnDefinition Implements IBindSettingViewModel.BindColmun
            Get
                Return Me.BindSetting.BindColmun
            End Get
            Set(value As ColumnDefinition)
                ' Unlike DefaultValue, a column change registers no undo operation.
                Me.BindSetting.BindColmun = value
                Me.PropertyChangeAction.Invoke()
                RaisePropertyChanged(NameOf(BindColmun))
            End Set
        End Property

        <LocalizedDisplayName("Conditions")>
        <PropertyOrder(4)>
        Public Property Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of T))
            Get
                ' The collection is built on first read from the model's conditions, sorted by
                ' Order, so list position follows Order; Orders 3, 1, 2 appear as 1, 2, 3. With no
                ' model conditions, an empty collection is used.
                If IsNothing(_Conditions) Then
                    If Not IsNothing(Me.BindSetting.Conditions) Then
                        _Conditions = New ObservableSynchronizedCollection(Of ConditionViewModel(Of T))(Me.BindSetting.Conditions.OrderBy(Function(c) c.Order).Select(Function(c) New ConditionViewModel(Of T)(c, Me.PropertyChangeAction)))
                    Else
                        _Conditions = New ObservableSynchronizedCollection(Of ConditionViewModel(Of T))
                    End If
                    ' Selecting the first item here enables RemoveConditionCommand as soon as the
                    ' list is shown; an empty list leaves the selection as Nothing.
                    SelectedCondition = _Conditions.FirstOrDefault
                End If
                Return _Conditions
            End Get
            Set(value As ObservableSynchronizedCollection(Of ConditionViewModel(Of T)))
                ' Replacing the whole collection is how UpCondition and DownCondition refresh the
                ' order; SelectedCondition is left unchanged.
                _Conditions = value
                Me.PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged(NameOf(Conditions))
            End Set
        End Property
        Private _Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of T))

        <Browsable(False)>
        Public Property SelectedCondition As ConditionViewModel(Of T)
            Get
                Return _SelectedCondition
            End Get
            Set(value As ConditionViewModel(Of T))
                _SelectedCondition = value
                RaisePropertyChanged(NameOf(SelectedCondition))
                ' Re-evaluates CanRemoveCondition so the remove button tracks the selection.
                RemoveConditionCommand.RaiseCanExecuteChanged()
            End Set
        End Property
        Private _SelectedCondition As ConditionViewModel(Of T)

        <Browsable(False)>
        Public ReadOnly Property ConditionsCount As String
            Get
                ' Counts the model's conditions rather than the view model collection, and shows
                ' the Unset resource text when there are none.
                If Me.BindSetting.Conditions.Any Then
                    Return Me.BindSetting.Conditions.Count.ToString
                Else
                    Return My.Resources.Resources.Unset
                End If
            End Get
        End Property

        Public Overridable Sub ResetBindColumn() Implements IBindSettingViewModel.ResetBindColumn
            ' Goes through the BindColmun setter so the owner and UI are notified.
            Me.BindColmun = Nothing
        End Sub

        Public Overridable Sub SetResource(resource As Resource) Implements IBindSettingViewModel.SetResource
            If IsNothing(resource) Then
                ' A Nothing resource yields an empty choice list rather than leaving the old
                ' columns in place.
                _SettingColumn = New List(Of ColumnDefinition)
            Else
                _SettingColumn = resource.ColumnDefinitions.ToList
            End If
            RaisePropertyChanged(NameOf(SettingColumn))
        End Sub

        <Browsable(False)>
        Public ReadOnly Property AddConditionCommand As ViewModelCommand
            Get
                ' Each command is created once on first access and then reused.
                If AddConditionCommandValue Is Nothing Then
                    AddConditionCommandValue = New ViewModelCommand(AddressOf AddCondition)
                End If
                Return AddConditionCommandValue
            End Get
        End Property
        Private AddConditionCommandValue As ViewModelCommand

        Private Sub AddCondition()
            ' The model creates the condition first; the view model wrapper is then appended,
            ' given the current bound column and selected.
            Dim newCondition As Condition = Me.BindSetting.AddCondition()
            Me.Conditions.Add(New ConditionViewModel(Of T)(newCondition, Me.PropertyChangeAction))
            Me.Conditions.LastOrDefault.BindColmun = Me.BindColmun
            Me.SelectedCondition = Me.Conditions.LastOrDefault
            Me.PropertyChangeAction.Invoke()
            ' ConditionsCount is computed, so its change must be raised by hand after each add or
            ' remove.
            RaisePropertyChanged(NameOf(ConditionsCount))
        End Sub

        <Browsable(False)>
        Public ReadOnly Property RemoveConditionCommand As ViewModelCommand
            Get
                If RemoveConditionCommandValue Is Nothing Then
                    RemoveConditionCommandValue = New ViewModelCommand(AddressOf RemoveCondition, AddressOf CanRemoveCondition)
                End If
                Return RemoveConditionCommandValue
            End Get
        End Property
        Private RemoveConditionCommandValue As ViewModelCommand

        ''' <summary>
        ''' Removal is possible only while a condition is selected.
        ''' </summary>
        Private Function CanRemoveCondition() As Boolean
            If IsNothing(Me.SelectedCondition) Then
                Return False
            Else
                Return True
            End If
        End Function

        Private Sub RemoveCondition()
            ' The condition is removed from the model, deleted through ViewDatastoreService and
            ' then dropped from the list. Afterwards the selection falls back to the first
            ' remaining item, or to Nothing, which disables the command.
            Me.BindSetting.RemoveCondition(Me.SelectedCondition.Condition)
            Services.ViewDatastoreService.DeleteConditions({Me.SelectedCondition.Condition})
            Me.Conditions.Remove(Me.SelectedCondition)
            SelectedCondition = Me.Conditions.FirstOrDefault
            Me.PropertyChangeAction.Invoke()
            RaisePropertyChanged(NameOf(ConditionsCount))
        End Sub

        <Browsable(False)>
        Public ReadOnly Property OpenBindSettingCommand As ListenerCommand(Of InteractionMessenger)
            Get
                If OpenBindSettingCommandVlaue Is Nothing Then
                    OpenBindSettingCommandVlaue = New ListenerCommand(Of InteractionMessenger)(AddressOf OpenBindSetting)
                End If
                Return OpenBindSettingCommandVlaue
            End Get
        End Property
        Private OpenBindSettingCommandVlaue As ListenerCommand(Of InteractionMessenger)

        Private Sub OpenBindSetting(parameter As InteractionMessenger)
            ' Each condition receives the current bound column before the window opens, since the
            ' column may have changed after the conditions were wrapped.
            For Each condition In Me.Conditions
                condition.SetBindColumn(Me.BindColmun)
            Next
            ' Livet opens the view registered for the "BindSetting" key on the messenger, passing
            ' this view model as its data.
            Dim view As New TransitionMessage(Me, "BindSetting")
            parameter.Raise(view)
        End Sub

        <Browsable(False)>
        Public ReadOnly Property UpConditionCommand As ViewModelCommand
            Get
                If UpConditionCommandValue Is Nothing Then
                    UpConditionCommandValue = New ViewModelCommand(AddressOf UpCondition)
                End If
                Return UpConditionCommandValue
            End Get
        End Property
        Private UpConditionCommandValue As ViewModelCommand

        Private Sub UpCondition()
            If Not IsNothing(Me.SelectedCondition) Then
                ' Swaps Order with the nearest condition that has a lower Order, so gaps are
                ' handled. With Orders 1, 4, 9 and 9 selected, the selected condition gets 4 and
                ' the other gets 9. The top item has no lower neighbour and is left as it is.
                Dim tSelectedOrder As Integer = Me._SelectedCondition.Condition.Order
                Dim conditionUp As ConditionViewModel(Of T) = Me.Conditions.Where(Function(c) c.Condition.Order < tSelectedOrder).OrderByDescending(Function(c) c.Condition.Order).FirstOrDefault
                If Not IsNothing(conditionUp) Then
                    Dim temp As Integer = conditionUp.Condition.Order
                    conditionUp.Condition.Order = tSelectedOrder
                    Me._SelectedCondition.Condition.Order = temp
                    ' Order changes alone do not move items, so a re-sorted collection is assigned
                    ' through the Conditions setter, which notifies both the owner and the UI.
                    Dim orderedCollection As New ObservableSynchronizedCollection(Of ConditionViewModel(Of T))(Me.Conditions.OrderBy(Function(c) c.Condition.Order))
                    Me.Conditions = orderedCollection
                End If
            End If
        End Sub

        <Browsable(False)>
        Public ReadOnly Property DownConditionCommand As ViewModelCommand
            Get
                If DownConditionCommandValue Is Nothing Then
                    DownConditionCommandValue = New ViewModelCommand(AddressOf DownCondition)
                End If
                Return DownConditionCommandValue
            End Get
        End Property
        Private DownConditionCommandValue As ViewModelCommand

        Private Sub DownCondition()
            If Not IsNothing(Me.SelectedCondition) Then
                Dim tSelectedOrder As Integer = Me._SelectedCondition.Condition.Order
                ' Mirrors UpCondition using the nearest higher Order; the last item does not move.
                Dim conditionDown As ConditionViewModel(Of T) = Me.Conditions.Where(Function(c) c.Condition.Order > tSelectedOrder).OrderBy(Function(c) c.Condition.Order).FirstOrDefault
                If Not IsNothing(conditionDown) Then
                    Dim temp As Integer = conditionDown.Condition.Order
                    conditionDown.Condition.Order = tSelectedOrder
                    Me._SelectedCondition.Condition.Order = temp
                    Dim orderedCollection As New ObservableSynchronizedCollection(Of ConditionViewModel(Of T))(Me.Conditions.OrderBy(Function(c) c.Condition.Order))
                    Me.Conditions = orderedCollection
                End If
            End If
        End Sub

    End Class

End Namespace
