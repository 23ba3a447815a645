' Implements the IConverter pair for font weight names: an empty name gives Normal, and other
' names go through WPF's FontWeightConverter.
Imports System.Windows

Namespace Data
Public Class StringFontWeightConverter
    Implements IConverter(Of String, FontWeight)

    Public Function Convert(value As String) As FontWeight Implements IConverter(Of String, FontWeight).Convert
        If String.IsNullOrEmpty(value) Then
            Return FontWeights.Normal
        End If

        Dim c As New FontWeightConverter
        ' The converter returns Object, so it is cast explicitly; unrecognised text makes the
        ' converter throw.
        Return CType(c.ConvertFromString(value), FontWeight)
    End Function

    Public Function ConvertBack(value As FontWeight) As String Implements IConverter(Of String, FontWeight).ConvertBack
        If IsNothing(value) Then
            Return FontWeights.Normal.ToString
        End If

        Return value.ToString
    End Function
End Class
End Namespace
