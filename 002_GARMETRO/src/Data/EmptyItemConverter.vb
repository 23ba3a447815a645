' Leaves a bound selection unchanged on the way to the view. On the way back it maps the EmptyItem
' placeholder from ComboBoxEmptyItemConverter to Nothing, so picking the blank entry clears the
' source.
Imports System.Globalization
Imports System.Windows.Data

Namespace Data
Public Class EmptyItemConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If TypeOf value Is EmptyItem Then Return Nothing
        Return value
    End Function

End Class
End Namespace
