' Web output settings page that binds a new WebOutputViewModel once its XAML is loaded.
Imports System.Windows.Controls

Public Class WebOutput
    Inherits UserControl

    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        Me.DataContext = New ViewModels.WebOutputViewModel

    End Sub

    ' InitializeComponent() 呼び出しの後で初期化を追加します。

End Class
