' Window for choosing items to import, styled with the BlankWindow resource.
Public Class ImportItemSelectWindow


    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        Me.SetResourceReference(StyleProperty, "BlankWindow")

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

End Class
