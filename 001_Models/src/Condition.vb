' Holds one rule of a bind setting: a comparison of a column value against ConditionValue, the
' SettingValue produced on a match, and an Order that ranks it among its siblings. Clone copies
' these fields into a fresh instance.
Imports System.ComponentModel.DataAnnotations

Public Class Condition
    Inherits EntityBase
    Implements ICloneable

    Public Shared Function Create() As Condition
        Return New Condition
    End Function

    Public Property Name As String

    <MaxLength>
    Public Property ConditionValue As String
    Public Property Comparison As ComparisonPredicate

    Public Property SettingValue As String
    Public Property Order As Integer

    Public Function Clone() As Condition
        Dim newone = Create()
        newone.Name = Me.Name
        newone.ConditionValue = Me.ConditionValue
        newone.Comparison = Me.Comparison
        newone.SettingValue = Me.SettingValue
        newone.Order = Me.Order
        Return newone
    End Function

    Private Function ICloneableClone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function
End Class
