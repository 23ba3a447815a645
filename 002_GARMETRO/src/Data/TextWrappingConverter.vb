' Maps a Boolean to TextWrapping.Wrap or NoWrap, and maps a wrapping mode back to a Boolean.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Data
Public Class TextWrappingConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim b As Boolean = False
        If IsNothing(value) Then Return TextWrapping.NoWrap
        ' Parsing the text form accepts both a Boolean and the strings "True" or "False"; anything
        ' else, such as "yes", gives NoWrap.
        If Not Boolean.TryParse(value.ToString(), b) Then Return TextWrapping.NoWrap
        Return If(b, TextWrapping.Wrap, TextWrapping.NoWrap)

    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        If IsNothing(value) Then Return False
        Dim b As TextWrapping = Windows.TextWrapping.NoWrap
        ' Text that does not parse as a TextWrapping member reads back as False.
        If Not [Enum].TryParse(Of TextWrapping)(value.ToString(), b) Then Return False

        ' Any mode other than NoWrap, including WrapWithOverflow, reads back as True.
        Return b <> TextWrapping.NoWrap
    End Function

End Class
End Namespace
