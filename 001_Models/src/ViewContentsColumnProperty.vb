' Holds per-column display options for a view's tabular contents: header, format, alignment,
' visibility and a background color kept as text. BackgroundColor turns that text into a WPF Color
' through ColorConverter.
Imports System.ComponentModel.DataAnnotations

Public Class ViewContentsColumnProperty
    Inherits EntityBase
    Implements ICloneable

    Public Property HeaderName As String
    Public Property DisplayFormat As DisplayFormat
    Public Property HorizontalAlignment As System.Windows.TextAlignment
    Public Property IsVisible As Boolean = True
    ''' <summary>
    ''' Stored as the string form of Transparent, so a new column has no visible background until a
    ''' color string is set.
    ''' </summary>
    Public Property Background As String = System.Windows.Media.Colors.Transparent.ToString
    Public ReadOnly Property BackgroundColor As System.Windows.Media.Color
        Get
            Dim t = System.Windows.Media.ColorConverter.ConvertFromString(Background)
            ' Returning Nothing from a Color property yields the default Color value, with every
            ' channel zero.
            If t Is Nothing Then Return Nothing
            Return CType(t, System.Windows.Media.Color)
        End Get
    End Property

    Public Property ColumnDefinition As ColumnDefinition

    Public Shared Function Create(columnDefinition As ColumnDefinition) As ViewContentsColumnProperty
        Return New ViewContentsColumnProperty With {.ColumnDefinition = columnDefinition}
    End Function

    Public Shared Function Create() As ViewContentsColumnProperty
        Return New ViewContentsColumnProperty
    End Function

    Public Function Clone() As ViewContentsColumnProperty
        Return New ViewContentsColumnProperty With {
            .HorizontalAlignment = Me.HorizontalAlignment,
            .ColumnDefinition = Me.ColumnDefinition,
            .Background = Me.Background,
            .IsVisible = Me.IsVisible
        }
    End Function

    Private Function ICloneableClone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function
End Class
