' Code-behind for the size dialog; its layout and bindings are all in XAML.
Public Class PositionSettingWindow

End Class
