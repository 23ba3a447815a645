' Turns a bound Base64 string into a bitmap image through the ToBitmapImageFromBase64String
' extension; converting back is not supported.
Imports System.Globalization
Imports System.Windows.Data

Namespace Data
Public Class ImageConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' CStr coerces the bound object to text before it is decoded.
        Return CStr(value).ToBitmapImageFromBase64String
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function
End Class
End Namespace
