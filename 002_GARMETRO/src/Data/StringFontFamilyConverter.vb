' Implements the IConverter pair for font family names, with the same rules as FontConverter's
' family helpers: an empty name or a null family maps to the system default font family's name.
Imports System.Windows.Media

Namespace Data
Public Class StringFontFamilyConverter
    Implements IConverter(Of String, FontFamily)

    Public Function Convert(value As String) As FontFamily Implements IConverter(Of String, FontFamily).Convert
        Dim name As String
        If String.IsNullOrEmpty(value) Then
            name = System.Drawing.SystemFonts.DefaultFont.FontFamily.Name
        Else
            name = value
        End If
        Dim c As New FontFamilyConverter
        ' The converter returns Object, so the result is cast to FontFamily explicitly.
        Return CType(c.ConvertFromString(name), FontFamily)
    End Function

    Public Function ConvertBack(value As FontFamily) As String Implements IConverter(Of String, FontFamily).ConvertBack
        Dim name As String
        If IsNothing(value) Then
            name = System.Drawing.SystemFonts.DefaultFont.FontFamily.Name
        Else
            name = value.ToString()
        End If
        ' The ConvertBack result is the family's string form, or the default name for Nothing.
        Return name
    End Function
End Class
End Namespace
