' Code-behind for the column property dialog; its layout and bindings are all in XAML.
Public Class ColumnPropertySettingWindow

End Class
