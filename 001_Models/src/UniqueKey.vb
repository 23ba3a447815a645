' Pairs a column definition with a key value and default, where the value may denote a parameter.
' IsParameter and GetParameterName delegate to Parameter's helpers.
Imports System.ComponentModel.DataAnnotations

Public Class UniqueKey
    Inherits EntityBase
    Implements ICloneable

    Public Shared Function Create(col As ColumnDefinition) As UniqueKey
        Return New UniqueKey With {.ColumnDefinition = col}
    End Function

    Public Property ColumnDefinition As ColumnDefinition
    Public Property Value As String
    Public Property DefaultValue As String

    Public Function Clone() As UniqueKey
        Dim newone = Create(Me.ColumnDefinition)
        newone.Value = Me.Value
        newone.DefaultValue = Me.DefaultValue
        Return newone
    End Function

    Public ReadOnly Property IsParameter As Boolean
        Get
            Return Parameter.IsParameter(Me.Value)
        End Get
    End Property

    Public Function GetParameterName() As String
        Return Parameter.RemoveParameterCharacter(Me.Value)
    End Function

    ''' <summary>
    ''' True when some parameter's Name equals this key's raw Value and that parameter's Value
    ''' equals the given value; an empty parameter sequence gives False.
    ''' </summary>
    Public Function IsMatchParameter(value As String, parameters As IEnumerable(Of Parameter)) As Boolean
        Return parameters.Any(Function(p) p.Name = Me.Value AndAlso p.Value = value)
    End Function

    Private Function ICloneableClone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function
End Class
