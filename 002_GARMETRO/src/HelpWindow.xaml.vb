' Help browser window, styled from the BlankWindow resource after its components load.
Public Class HelpWindow

    Public Sub New()
        InitializeComponent()
        SetResourceReference(StyleProperty, "BlankWindow")
    End Sub

End Class
