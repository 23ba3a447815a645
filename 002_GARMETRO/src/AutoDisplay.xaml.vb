' Code-behind for the automatic display window; its XAML sets AutoDisplayViewModel as the data
' context.
Imports System.Windows.Interop
Public Class AutoDisplay
End Class
