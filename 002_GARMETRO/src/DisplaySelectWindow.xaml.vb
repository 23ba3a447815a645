' Checkbox-list dialog whose constructor applies the "BlankWindow" style as a dynamic resource.
Public Class DisplaySelectWindow

    Sub New()
        InitializeComponent()

        Me.SetResourceReference(StyleProperty, "BlankWindow")
    End Sub

End Class
