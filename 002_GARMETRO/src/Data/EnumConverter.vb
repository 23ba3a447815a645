' Binds an enum value to a Boolean such as a radio button's IsChecked. The converter parameter
' names one member; Convert reports whether the value equals it, and ConvertBack returns that
' member.
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data

Namespace Data
Public Class EnumConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' A null parameter throws here, before the empty check.
        Dim ParameterString As String = parameter.ToString()
        If String.IsNullOrEmpty(ParameterString) Then Return DependencyProperty.UnsetValue
        ' Undefined values, such as combined flags or out-of-range numbers, give UnsetValue, so
        ' the binding uses its fallback.
        If Not [Enum].IsDefined(value.GetType, value) Then Return DependencyProperty.UnsetValue

        ' Parsed against the value's own enum type. For example, a value of Red with parameter
        ' "Red" returns True; an unknown name makes Parse throw.
        Dim parameterValue As Object = [Enum].Parse(value.GetType, ParameterString)

        If value.Equals(parameterValue) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim ParameterString As String = parameter.ToString()
        If String.IsNullOrEmpty(ParameterString) Then Return DependencyProperty.UnsetValue
        ' An unchecked button leaves the source alone; otherwise the member named by the parameter
        ' is parsed against the binding target type and returned.
        If Not True.Equals(value) Then Return Binding.DoNothing
        Return [Enum].Parse(targetType, ParameterString)
    End Function
End Class
End Namespace
