' Stand-in for the PresentationCore types that the Models entities hold (test run under Mono only).
Namespace System.Windows
    Public Enum TextAlignment
        Left
        Right
        Center
        Justify
    End Enum

    Public Structure FontStyle
        Friend Name As String
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Structure

    Public NotInheritable Class FontStyles
        ''' <summary>
        ''' Only Normal is offered here, while WPF's FontStyles also has Italic and Oblique.
        ''' </summary>
        Public Shared ReadOnly Property Normal As New FontStyle With {.Name = "Normal"}
    End Class

    Public Structure FontWeight
        Friend Name As String
        Public Overrides Function ToString() As String
            Return Name
        End Function
    End Structure

    Public NotInheritable Class FontWeights
        Public Shared ReadOnly Property Normal As New FontWeight With {.Name = "Normal"}
    End Class
End Namespace

Namespace System.Windows.Media
    Public Enum Stretch
        None
        Fill
        Uniform
        UniformToFill
    End Enum

    Public Structure Color
        Public Property A As Byte
        Public Property R As Byte
        Public Property G As Byte
        Public Property B As Byte
        Public Overrides Function ToString() As String
            Return $"#{A:X2}{R:X2}{G:X2}{B:X2}"
        End Function
    End Structure

    Public NotInheritable Class Colors
        Public Shared ReadOnly Property Black As New Color With {.A = 255}
        Public Shared ReadOnly Property Lime As New Color With {.A = 255, .G = 255}
        Public Shared ReadOnly Property Transparent As New Color With {.R = 255, .G = 255, .B = 255}
    End Class
End Namespace
