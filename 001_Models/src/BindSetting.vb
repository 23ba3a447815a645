' Maps a row of named string values to a display setting value. A bound column is looked up in the
' row, and its value is tested against an ordered list of conditions. The first matching
' condition's SettingValue, the default, or the raw column value is then converted to the
' requested type. AddCondition builds the list that GetMatchData and IsMatchByPredicate walk in
' Order sequence, and Clone produces a copy whose conditions are cloned one by one.
Option Strict On

Imports System.ComponentModel.DataAnnotations

<Serializable>
Public Class BindSetting
    Inherits EntityBase
    Implements ICloneable

    Public Shared Function Create(type As BindSettingTypes) As BindSetting
        ' Starts with an empty condition list so AddCondition and the evaluation loops can use
        ' Conditions without a null check; instances built with New directly get no list.
        Return New BindSetting With {.BindSettingType = type, .Conditions = New List(Of Condition)}
    End Function

    Public Enum BindSettingTypes
        FontSize
        Text
        ImageSource
        ImageStretch
        Foreground
        Fill
        FontStyle
        FontWeight
        TextAlignment
        FontFamily
        Opacity
        IndependentValuePath
        DependentValuePath
        Radius
        Stroke
        StrokeThickness
        Sort
        Order
        Minimum
        Maximum
        Visibility
        Value
        RotateAnimation
        Angle
        BlinkAnimation
        MonikerString
        Url
        User
        Password
        IsNetwork
        View
        AutoPosition
        DataGridRowBackgroundColor
        ChartType2
        AutoScrollInterval
        AutoScrollRowCount
        Parameter
        Audio
        MoveAnimation
        IsDisplayCameraControlPanel
        DisplayFormat
        TimelineChartTimeUnitStartTimeColumn
        TimelineChartTimeUnitEndTimeColumn
        TimelineChartTimeUnitLabelColumn
        TimelineChartTimeUnitColor
        TimelineChartStartTime
        TimelineChartEndTime
        ChartSeriesColor
        ChartSeries2Color
        TextWrap
        TickLabelAutoSkip
        IsVisibleValueLabel
        GridLineColor
        ShouldOpenLinkInNewWindow
        VerticalAlginment
        IsDisplayChartLegend
        DataGridHeadBackgroundColor
        DataGridHeadVisible
        IsVisibleValueAxisLabelTicks
        LegendFontSize
        TooltipFontSize
    End Enum

    Public Property BindSettingType As BindSettingTypes

    <MaxLength>
    Public Overridable Property DefaultValue As String
    ''' <summary>
    ''' Column whose value is read from each row by its ColumnName. When it is Nothing, GetMatchData
    ''' returns DefaultValue and IsMatchByPredicate tests the conditions against an empty string.
    ''' </summary>
    Public Property BindColmun As ColumnDefinition

    Public Property Conditions As List(Of Condition)

    ''' <summary>
    ''' Appends a condition numbered after the current count: with two conditions present, the new
    ''' one is named Condition3 with Order 3. After removals a name or Order can repeat, and the
    ''' evaluation loops then keep list order for tied Order values because OrderBy is stable.
    ''' </summary>
    Public Function AddCondition() As Condition

        Dim c = Condition.Create
        c.ID = GetNewId(Me.Conditions)
        c.Name = "Condition" & (Me.Conditions.Count + 1).ToString
        c.Order = Me.Conditions.Count + 1
        Me.Conditions.Add(c)
        Return c
    End Function

    ''' <summary>
    ''' Adds the given condition unchanged, without assigning an ID, Name or Order.
    ''' </summary>
    Public Function AddCondition(con As Condition) As Condition
        Me.Conditions.Add(con)
        Return con
    End Function

    Public Sub RemoveCondition(target As Condition)
        Me.Conditions.Remove(target)
    End Sub

    ''' <summary>
    ''' Copies each row into a new dictionary, then evaluates it with GetMatchData. The Select is
    ''' deferred, so nothing is evaluated until the result is enumerated, and it runs again on each
    ''' enumeration.
    ''' </summary>
    Public Function GetAllMatchedData(Of T)(data As IEnumerable(Of Dictionary(Of String, String))) As IEnumerable(Of T)
        Return data.Select(Function(x) x.ToDictionary(Function(y) y.Key, Function(y) y.Value)).Select(Function(x) GetMatchData(Of T)(x))

    End Function

    ''' <summary>
    ''' Precedence runs as follows: DefaultValue when the row or bound column is missing or the row
    ''' lacks that column; else the SettingValue of the first condition by Order that matches; else
    ''' DefaultValue when conditions exist but none matches; otherwise the raw column value.
    ''' </summary>
    Public Function GetMatchData(Of T)(data As Dictionary(Of String, String)) As T

        If IsNothing(data) Then Return TConverter.ChangeType(Of T)(Me.DefaultValue)
        If IsNothing(Me.BindColmun) Then Return TConverter.ChangeType(Of T)(Me.DefaultValue)

        Dim targetValue = String.Empty
        If Not data.TryGetValue(Me.BindColmun.ColumnName, targetValue) Then Return TConverter.ChangeType(Of T)(Me.DefaultValue)

        For Each c In Me.Conditions.OrderBy(Function(x) x.Order)

            Dim isMatch = False
            Dim tv As Double
            Dim cv As Double
            ' Numeric comparison is used only when both sides parse as Double; otherwise both are
            ' compared as strings. For a target of 10 and a condition value of 9 with GreaterThan,
            ' the numeric path gives true, while the string path would give false because the
            ' character 1 sorts before 9.
            If Double.TryParse(targetValue, tv) AndAlso Double.TryParse(c.ConditionValue, cv) Then
                Select Case c.Comparison
                    Case ComparisonPredicate.Equal
                        isMatch = tv = cv
                    Case ComparisonPredicate.Unequal
                        isMatch = tv <> cv
                    Case ComparisonPredicate.LessThan
                        isMatch = tv < cv
                    Case ComparisonPredicate.LessThanOrEqualTo
                        isMatch = tv <= cv
                    Case ComparisonPredicate.GreaterThan
                        isMatch = tv > cv
                    Case ComparisonPredicate.GreaterThanOrEqualTo
                        isMatch = tv >= cv
                    Case Else
                        ' A Comparison value outside the six handled cases aborts evaluation with
                        ' an exception rather than counting as no match.
                        Throw New InvalidOperationException
                End Select
            Else
                Select Case c.Comparison
                    Case ComparisonPredicate.Equal
                        isMatch = targetValue = c.ConditionValue
                    Case ComparisonPredicate.Unequal
                        isMatch = targetValue <> c.ConditionValue
                    Case ComparisonPredicate.LessThan
                        isMatch = targetValue < c.ConditionValue
                    Case ComparisonPredicate.LessThanOrEqualTo
                        isMatch = targetValue <= c.ConditionValue
                    Case ComparisonPredicate.GreaterThan
                        isMatch = targetValue > c.ConditionValue
                    Case ComparisonPredicate.GreaterThanOrEqualTo
                        isMatch = targetValue >= c.ConditionValue
                    Case Else
                        Throw New InvalidOperationException
                End Select
            End If

            ' First match wins, so the Order values decide which SettingValue is used when several
            ' conditions hold.
            If isMatch Then Return TConverter.ChangeType(Of T)(c.SettingValue)
        Next
        If Me.Conditions.Any Then
            Return TConverter.ChangeType(Of T)(Me.DefaultValue)
        Else
            Return TConverter.ChangeType(Of T)(targetValue)
        End If

    End Function

    ''' <summary>
    ''' Answers whether any condition holds for the row, using the same numeric-then-string rules as
    ''' GetMatchData. A row without the bound column gives False, and so does an empty condition
    ''' list, since the loop never runs.
    ''' </summary>
    Public Function IsMatchByPredicate(data As Dictionary(Of String, String)) As Boolean
        Dim targetValue = String.Empty
        If Not IsNothing(Me.BindColmun) Then
            If Not data.TryGetValue(Me.BindColmun.ColumnName, targetValue) Then Return False
        End If

        For Each c In Me.Conditions.OrderBy(Function(x) x.Order)

            Dim isMatch As Boolean = False
            Dim tv As Double
            Dim cv As Double
            If Double.TryParse(targetValue, tv) AndAlso Double.TryParse(c.ConditionValue, cv) Then
                Select Case c.Comparison
                    Case ComparisonPredicate.Equal
                        isMatch = tv = cv
                    Case ComparisonPredicate.Unequal
                        isMatch = tv <> cv
                    Case ComparisonPredicate.LessThan
                        isMatch = tv < cv
                    Case ComparisonPredicate.LessThanOrEqualTo
                        isMatch = tv <= cv
                    Case ComparisonPredicate.GreaterThan
                        isMatch = tv > cv
                    Case ComparisonPredicate.GreaterThanOrEqualTo
                        isMatch = tv >= cv
                    Case Else
                        Throw New InvalidOperationException
                End Select
            Else
                Select Case c.Comparison
                    Case ComparisonPredicate.Equal
                        isMatch = targetValue = c.ConditionValue
                    Case ComparisonPredicate.Unequal
                        isMatch = targetValue <> c.ConditionValue
                    Case ComparisonPredicate.LessThan
                        isMatch = targetValue < c.ConditionValue
                    Case ComparisonPredicate.LessThanOrEqualTo
                        isMatch = targetValue <= c.ConditionValue
                    Case ComparisonPredicate.GreaterThan
                        isMatch = targetValue > c.ConditionValue
                    Case ComparisonPredicate.GreaterThanOrEqualTo
                        isMatch = targetValue >= c.ConditionValue
                    Case Else
                        Throw New InvalidOperationException
                End Select
            End If
            If isMatch Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Builds a new setting through Create, copies the default and the column, and appends a Clone
    ''' of each condition. A null Conditions list is treated as empty, so the copy always has a
    ''' list.
    ''' </summary>
    Public Function Clone() As BindSetting
        Dim newone = Create(Me.BindSettingType)
        newone.DefaultValue = Me.DefaultValue
        If Not IsNothing(Me.BindColmun) Then
            newone.BindColmun = Me.BindColmun
        End If

        Dim conditions = If(IsNothing(Me.Conditions), New List(Of Condition), Me.Conditions)
        For i = 0 To conditions.Count - 1
            newone.Conditions.Add(conditions(i).Clone)
        Next
        Return newone
    End Function

    ''' <summary>
    ''' Satisfies ICloneable by returning the strongly typed copy.
    ''' </summary>
    Private Function ICloneableClone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function
End Class
