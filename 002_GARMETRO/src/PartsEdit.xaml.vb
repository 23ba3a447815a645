' Declares the parts edit page, whose XAML creates a PartsEditViewModel as its data context.
Imports System.Windows.Controls
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet.Behaviors.Messaging.Windows
Imports Livet.Messaging
Imports Livet.Messaging.Windows

Public Class PartsEdit
    Inherits NavigateUserControl

    ' The "+" button opens its add menu on a click, as on a right click.
    Private Sub AddContents_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AddContents.ContextMenu.PlacementTarget = AddContents
        AddContents.ContextMenu.IsOpen = True
    End Sub
End Class
