' Stand-in for the PresentationFramework types that the Models entities hold (test run under Mono only).
Namespace System.Windows
    Public Enum VerticalAlignment
        Top
        Center
        Bottom
        Stretch
    End Enum
End Namespace
