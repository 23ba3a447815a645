' Puts one EmptyItem in front of any bound enumerable, so a combo box offers a blank choice before
' the real items; EmptyItemConverter turns that choice back into Nothing.
Imports System.Globalization
Imports System.Windows.Data

Namespace Data
Public Class ComboBoxEmptyItemConverter
    Implements IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim source As IEnumerable = TryCast(value, IEnumerable)
        If source IsNot Nothing Then
            Dim items As IEnumerable(Of Object) = _
                source.OfType(Of Object)()
            ' For example {A, B} becomes EmptyItem, A, B; Concat is lazy, so the source is read
            ' whenever the result is enumerated. A bound String is also IEnumerable and would be
            ' split into its characters.
            Return New Object() {New EmptyItem()}.Concat(items)
        End If
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Throw New NotImplementedException()
    End Function

End Class
End Namespace
