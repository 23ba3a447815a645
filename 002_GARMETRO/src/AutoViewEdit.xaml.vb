' Code-behind for AutoViewEdit; its XAML supplies the layout and view model.
Public Class AutoViewEdit

End Class
