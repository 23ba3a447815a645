' Code-behind for the display view; its XAML sets DisplayViewViewModel as the data context.
Public Class DisplayView
End Class
