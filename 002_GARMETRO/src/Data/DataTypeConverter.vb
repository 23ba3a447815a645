' Returns the bound value's runtime Type object, for example System.Int32 for a boxed Integer. A
' null value throws, and converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace Data
Public Class DataTypeConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value.GetType()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
