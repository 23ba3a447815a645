' Static helpers that turn font family, style and weight names into WPF values through WPF's type
' converters, and turn those values back into strings. An empty name falls back to the family name
' of the System.Drawing default font, or to Normal style and weight.
Imports System.Windows.Media
Namespace Data
Public Class FontConverter
    Public Shared Function NameToFontFamilyConvert(value As String) As FontFamily
        Dim name As String
        If String.IsNullOrEmpty(value) Then
            ' The default comes from System.Drawing (GDI+) SystemFonts, and only its family name
            ' is used.
            name = System.Drawing.SystemFonts.DefaultFont.FontFamily.Name
        Else
            name = value
        End If
        Dim c As New System.Windows.Media.FontFamilyConverter
        ' ConvertFromString returns Object, which is narrowed implicitly to FontFamily.
        Return c.ConvertFromString(name)
    End Function

    Public Shared Function FontFamilyToNameConvert(value As FontFamily) As String
        Dim name As String
        If IsNothing(value) Then
            name = System.Drawing.SystemFonts.DefaultFont.FontFamily.Name
        Else
            ' A null family maps back to the same default name that NameToFontFamilyConvert uses
            ' for an empty one, so the two stay symmetric.
            name = value.ToString()
        End If
        Return name
    End Function

    Public Shared Function NameToFontStyleConvert(value As String) As System.Windows.FontStyle
        If String.IsNullOrEmpty(value) Then
            Return System.Windows.FontStyles.Normal
        End If

        Dim c As New System.Windows.FontStyleConverter
        ' Only names the FontStyleConverter recognises parse; other text makes it throw.
        Return c.ConvertFromString(value)
    End Function

    Public Shared Function FontStyleToNameConvert(value As System.Windows.FontStyle) As String
        If IsNothing(value) Then
            Return System.Windows.FontStyles.Normal.ToString
        End If
        Return value.ToString
    End Function

    Public Shared Function NameToFontWeightConvert(value As String) As System.Windows.FontWeight
        If String.IsNullOrEmpty(value) Then
            Return System.Windows.FontWeights.Normal
        End If

        Dim c As New System.Windows.FontWeightConverter
        ' Only names the FontWeightConverter accepts parse; an empty name already returned Normal
        ' above.
        Return c.ConvertFromString(value)
    End Function

    Public Shared Function FontWeightToNameConvert(value As System.Windows.FontWeight) As String
        If IsNothing(value) Then
            Return System.Windows.FontWeights.Normal.ToString
        End If
        Return value.ToString
    End Function


End Class
End Namespace
