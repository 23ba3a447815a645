' Page code-behind that gains view-model navigation forwarding by inheriting NavigateUserControl.
Public Class ViewEdit
    Inherits NavigateUserControl

    ' The "+" button opens its add menu on a click, as on a right click.
    Private Sub AddViewParts_Click(sender As Object, e As System.Windows.RoutedEventArgs)
        AddViewParts.ContextMenu.PlacementTarget = AddViewParts
        AddViewParts.ContextMenu.IsOpen = True
    End Sub
End Class
