' The main window: once shown, it runs the trial check, which in trial mode opens the help window.
Public Class MainWindow
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        CType(DataContext, ViewModels.MainWindowViewModel).TrialCheckCommand.Execute()
    End Sub
End Class
