' Page code-behind that builds its XAML content and binds it to a new AboutViewModel when
' constructed.
Imports GARMETRO.ViewModels

Public Class About
    Public Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        Me.DataContext = New AboutViewModel
    End Sub
End Class
