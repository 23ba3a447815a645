' Turns a bound Color into a new SolidColorBrush and reads the colour back out of a brush, using
' black when either side is null.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Data
Public Class ColorToBrushConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        If IsNothing(value) Then Return Brushes.Black
        ' A new brush is made on every call; a value that is not a Color makes CType throw.
        Return New SolidColorBrush(CType(value, Color))
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim brush As SolidColorBrush = value
        If IsNothing(brush) Then Return Colors.Black
        Return brush.Color
    End Function

End Class
End Namespace
