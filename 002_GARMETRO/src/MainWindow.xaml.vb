' The main window: once shown, it runs the trial check, which in trial mode opens the help window
' and puts the sample database in place; the first page is then loaded again, so that it reads the
' sample database.
Public Class MainWindow
    Private Sub MainWindow_ContentRendered(sender As Object, e As EventArgs) Handles Me.ContentRendered
        CType(DataContext, ViewModels.MainWindowViewModel).TrialCheckCommand.Execute()
        If Services.ActivateService.IsTrial Then System.Windows.Input.NavigationCommands.GoToPage.Execute(ContentSource, Me)
    End Sub
End Class
