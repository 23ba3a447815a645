' Shows enum members as localized text, looked up in the project resources by member name. It maps
' either that text or the raw name back to the TEnum member.
Imports System.Globalization
Imports System.Windows.Data

Namespace Data
Public Class LocalizedEnumConverter(Of TEnum)
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
        Implements IValueConverter.Convert
        ' A missing resource key gives Nothing or empty, so the member name itself is shown.
        Dim value2 As String = My.Resources.ResourceManager.GetString(value.ToString())
        If Not String.IsNullOrEmpty(value2) Then Return value2
        Return value.ToString()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
        Implements IValueConverter.ConvertBack
        ' IsLiteral keeps the enum's constant fields and drops its instance value field. Each
        ' entry pairs a member name with its resource text, and a match on either one is accepted.
        Dim m = (From f In GetType(TEnum).GetFields() Where f.IsLiteral _
                Select New With { _
                    .Key = f.GetValue(targetType).ToString(), .Message = My.Resources.ResourceManager.GetString(f.GetValue(targetType).ToString())}) _
                        .FirstOrDefault(Function(x) x.Key = value.ToString() OrElse x.Message = value.ToString())
        ' If neither the name nor the text matches, m is Nothing and reading m.Key throws.
        Return [Enum].Parse(GetType(TEnum), m.Key)
    End Function

End Class
End Namespace
