' Flips a Boolean in both directions, so a binding can act on the opposite of a flag.
Imports System.Globalization
Imports System.Windows.Data

Namespace Data
Public Class InverseBooleanConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' DirectCast requires a boxed Boolean; any other type throws InvalidCastException.
        Return Not DirectCast(value, Boolean)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Not DirectCast(value, Boolean)
    End Function

End Class
End Namespace
