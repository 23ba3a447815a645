' Shows the short type name of the bound object, for example "String" for a string value;
' converting back always throws.
Imports System.Globalization
Imports System.Windows.Data

Namespace Data
Public Class ObjectToTypeStringConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A null value throws here because GetType cannot be called on Nothing.
        Return value.GetType.Name
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New Exception("Can't convert back")
    End Function

End Class
End Namespace
