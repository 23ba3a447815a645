' Activation settings page that binds a new ActivateViewModel as its data context after loading
' its XAML.
Imports System.Windows.Controls

Public Class Activate
    Inherits UserControl

    Public Sub New()

        Me.InitializeComponent()

        Me.DataContext = New ViewModels.ActivateViewModel

    End Sub

End Class
