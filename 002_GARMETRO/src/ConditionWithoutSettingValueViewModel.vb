' A condition view model for comparisons that have no separate setting value. SettingValue always
' reads as the default of T, is hidden from the grid, and rejects writes. ConditionContent turns
' the bound column, the comparison and the condition value into one read-only line of text.
Imports Models
Imports System.ComponentModel
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports GARMETRO.ViewModels
Public Class ConditionWithoutSettingValueViewModel(Of T)
    Inherits ConditionViewModel(Of T)

    Public Sub New(condition As Condition, propertyChangeAction As Action)
        MyBase.New(condition, propertyChangeAction)

    End Sub


#Region "SettingValue プロパティ"

    <Browsable(False)>
    Public Overrides Property SettingValue As T
        Get
            ' Gives Nothing for reference types and zero or the default for value types.
            Return DirectCast(Nothing, T)
        End Get
        Set
            Throw New InvalidOperationException()
        End Set
    End Property

#End Region


#Region "ConditionContent プロパティ"
    <Attribute.LocalizedDisplayName("")>
    <PropertyOrderAttribute(5)>
    <ReadOnlyAttribute(True)>
    Public Overrides ReadOnly Property ConditionContent As String
        Get
            Dim comparisonSymbol As String = Comparison.ToString()
            ' Each known comparison maps to its operator symbol; any other value keeps the name
            ' its ToString gives.
            Select Case Comparison
                Case ComparisonPredicate.Equal
                    comparisonSymbol = "="
                Case ComparisonPredicate.GreaterThan
                    comparisonSymbol = ">"
                Case ComparisonPredicate.GreaterThanOrEqualTo
                    comparisonSymbol = ">="
                Case ComparisonPredicate.LessThan
                    comparisonSymbol = "<"
                Case ComparisonPredicate.LessThanOrEqualTo
                    comparisonSymbol = "<="
                Case ComparisonPredicate.Unequal
                    comparisonSymbol = "<>"
                Case Else

            End Select
            ' A missing column or an empty condition value shows the localized Unset text.
            Dim column = If(IsNothing(Me.BindColmun), My.Resources.Unset, Me.BindColmun.ColumnName)
            Dim conditionValue = If(String.IsNullOrEmpty(Me.Condition.ConditionValue), My.Resources.Unset, Me.Condition.ConditionValue)
            Dim settingText = If(Not IsNothing(Me.SettingValue), Me.SettingValue.ToString(), My.Resources.Unset)
            ' For example, column "Price", Gt and value "100" give: Price > "100".
            Return $"{column} {comparisonSymbol} ""{conditionValue}"""
        End Get
    End Property
#End Region

End Class
