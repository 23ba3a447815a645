' Stand-in for the PresentationCore types that the Models entities hold (test run under Mono only).
Namespace System.Windows
    Public Enum TextAlignment
        Left
        Right
        Center
        Justify
    End Enum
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
    End Structure
End Namespace
