' Implements the IConverter pair for font style names: an empty name gives Normal, and other names
' go through WPF's FontStyleConverter.
Imports System.Windows

Namespace Data
Public Class StringFontStyleConverter
    Implements IConverter(Of String, FontStyle)

    Public Function Convert(value As String) As FontStyle Implements IConverter(Of String, FontStyle).Convert
        If String.IsNullOrEmpty(value) Then
            Return FontStyles.Normal
        End If

        Dim c As New FontStyleConverter
        ' Text the converter does not recognise makes it throw, so callers get no silent fallback.
        Return CType(c.ConvertFromString(value), FontStyle)
    End Function

    Public Function ConvertBack(value As FontStyle) As String Implements IConverter(Of String, FontStyle).ConvertBack
        If IsNothing(value) Then
            Return FontStyles.Normal.ToString
        End If

        Return value.ToString
    End Function
End Class
End Namespace
