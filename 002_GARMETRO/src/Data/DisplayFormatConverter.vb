' Formats the first bound value with DisplayFormatter.Format. The DisplayFormat comes from the
' second binding, or from the converter parameter when that binding is missing or null.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports Models

Namespace Data
Public Class DisplayFormatConverter
    Implements IMultiValueConverter

    Public Function Convert(values() As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IMultiValueConverter.Convert
        Dim value As Object = values(0)
        ' ElementAtOrDefault gives Nothing for a one-element array instead of throwing, which lets
        ' the parameter fallback take over.
        Dim formatType As Object = values.ElementAtOrDefault(1)
        If IsNothing(formatType) OrElse formatType Is DependencyProperty.UnsetValue Then formatType = parameter
        Return DisplayFormatter.Format(value, CType(formatType, DisplayFormat))
    End Function

    Public Function ConvertBack(value As Object, targetTypes() As Type, parameter As Object, culture As CultureInfo) As Object() Implements IMultiValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
