' Wraps one Models.Condition for editing in the Xceed property grid. It shows the condition's
' name, condition value, comparison and setting value as ordered, localized rows, plus a read-only
' summary row. Every browsable setter writes into the wrapped model first, then runs the callback
' passed to the constructor, then raises change notices, so the model is already updated when the
' callback or a binding reacts. The bound column lives only in this view model, not in the model.
' It can be set with notification through BindColmun or silently through SetBindColumn.
Imports System.ComponentModel
Imports GARMETRO.Attribute
Imports Models
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels
    Public Class ConditionViewModel(Of T)
        Inherits ViewModelBase

        ''' <summary>
        ''' Callback supplied by the owner and run after each edit through a setter; the setters
        ''' invoke it with no null check, so the constructor must receive a non-null action.
        ''' </summary>
        Private _PropertyChangeAction As Action
        Protected Property PropertyChangeAction As Action
            Get
                Return _PropertyChangeAction
            End Get
            Set(value As Action)
                _PropertyChangeAction = value
            End Set
        End Property

        Public Sub New(condition As Models.Condition, propertyChangeAction As Action)
            Me._Condition = condition
            Me.PropertyChangeAction = propertyChangeAction
        End Sub

        Private _Condition As Models.Condition
        ''' <summary>
        ''' Hidden from the property grid, so the raw model object is never shown as a row.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property Condition As Models.Condition
            Get
                Return _Condition
            End Get
        End Property

        ''' <summary>
        ''' 名称
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName(NameOf(My.Resources.Resources.Name))>
        <PropertyOrder(1)>
        Public Property Name As String
            Get
                Return Me.Condition.Name
            End Get
            Set(value As String)
                Me.Condition.Name = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged()
            End Set
        End Property


        ''' <summary>
        ''' 行参照条件の設定値
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName(NameOf(My.Resources.Resources.ConditionValue))>
        <PropertyOrder(2)>
        Public Property ConditionValue As String
            Get
                Return Me.Condition.ConditionValue
            End Get
            Set(value As String)
                Me.Condition.ConditionValue = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged()
                ' ConditionContent embeds this value, so its row is refreshed too; Name is not
                ' part of the summary, which is why the Name setter raises only its own notice.
                Me.RaisePropertyChanged(NameOf(ConditionContent))
            End Set
        End Property

        ''' <summary>
        ''' 比較術語
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName(NameOf(My.Resources.Resources.Comparison))>
        <PropertyOrder(3)>
        Public Property Comparison As Models.ComparisonPredicate
            Get
                Return Me.Condition.Comparison
            End Get
            Set(value As Models.ComparisonPredicate)
                Me.Condition.Comparison = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged()
                Me.RaisePropertyChanged(NameOf(ConditionContent))
            End Set
        End Property


        ''' <summary>
        ''' 設定値
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName(NameOf(My.Resources.Resources.SettingValue))>
        <PropertyOrder(4)>
        Public Overridable Property SettingValue As T
            Get
                ' The model stores the setting value as a string: each read converts it to T
                ' through TConverter, and each write stores value.ToString(), e.g. an Integer 30
                ' is kept as "30".
                Return TConverter.ChangeType(Of T)(Me.Condition.SettingValue)
            End Get
            Set(value As T)
                Me.Condition.SettingValue = value.ToString()
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged()
                Me.RaisePropertyChanged(NameOf(ConditionContent))
            End Set
        End Property

        Private _BindColmun As Models.ColumnDefinition
        ''' <summary>
        ''' バインドする列
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Property BindColmun As Models.ColumnDefinition
            Get
                Return _BindColmun
            End Get
            Set(value As Models.ColumnDefinition)
                _BindColmun = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' イベント触発なしにバインド列を設定
        ''' </summary>
        ''' <param name="bc"></param>
        Public Sub SetBindColumn(bc As Models.ColumnDefinition)
            ' Assigns the column without running PropertyChangeAction or raising PropertyChanged,
            ' unlike the BindColmun setter.
            _BindColmun = bc
        End Sub

        ''' <summary>
        ''' 設定内容
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName(NameOf(My.Resources.Resources.ConditionContent))>
        <PropertyOrder(5)>
        <[ReadOnly](True)>
        Public Overridable ReadOnly Property ConditionContent As String
            Get
                ' Starts from the enum name, so a ComparisonPredicate value not listed below still
                ' appears as its name; the six listed values are replaced by operator symbols.
                Dim comparisonText As String = Me.Comparison.ToString()
                Select Case Me.Comparison
                    Case ComparisonPredicate.Equal
                        comparisonText = "="
                        Exit Select
                    Case ComparisonPredicate.Unequal
                        comparisonText = "<>"
                        Exit Select
                    Case ComparisonPredicate.GreaterThan
                        comparisonText = ">"
                        Exit Select
                    Case ComparisonPredicate.GreaterThanOrEqualTo
                        comparisonText = ">="
                        Exit Select
                    Case ComparisonPredicate.LessThan
                        comparisonText = "<"
                        Exit Select
                    Case ComparisonPredicate.LessThanOrEqualTo
                        comparisonText = "<="
                        Exit Select
                End Select

                ' Each operand falls back to the localized Unset text when it is missing: a null
                ' column, a null or empty condition value, or a null setting value.
                Dim bindcolumnText As String = If(IsNothing(BindColmun), My.Resources.Resources.Unset, BindColmun.ColumnName)
                Dim conditionValueText As String = If(String.IsNullOrEmpty(Me.Condition.ConditionValue), My.Resources.Resources.Unset, Me.Condition.ConditionValue)
                Dim settingValueText As String = If(IsNothing(Me.SettingValue), My.Resources.Resources.Unset, Me.SettingValue.ToString())
                ' The localized format string receives column, operator, condition value and
                ' setting value as arguments 0 to 3; e.g. column Temp, GratherEqual, an empty
                ' condition value and setting 30 give Temp, >=, the Unset text and 30.
                Return String.Format(My.Resources.Resources.ConditionContent, bindcolumnText, comparisonText, conditionValueText, settingValueText)

            End Get
        End Property
    End Class

End Namespace
