' Binding window code-behind; attaches the BlankWindow style by resource reference after loading.
Public Class BindSettingWindow

    Public Sub New()
        InitializeComponent()
        SetResourceReference(StyleProperty, "BlankWindow")
    End Sub

End Class
