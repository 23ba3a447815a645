' Window for picking automatic views, whose constructor applies the BlankWindow style as a dynamic
' resource reference.
Public Class AutoViewSelectWindow

#Region " Constructors "
    
    Public Sub New()

        ' この呼び出しは、Windows フォーム デザイナで必要です。
        InitializeComponent()

        Me.SetResourceReference(StyleProperty, "BlankWindow")

        ' InitializeComponent() 呼び出しの後で初期化を追加します。

    End Sub

#End Region

End Class
