' Import and export settings page, bound to a new ImportExportViewModel after loading.
Imports System.Windows.Controls

Public Class ImportExport
    Inherits UserControl

    Public Sub New()

        Me.InitializeComponent()

        Me.DataContext = New ViewModels.ImportExportViewModel

    End Sub

End Class
