Namespace ViewModels
    Public Class AboutViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' The end year is read once, when the view model is constructed.
        ''' </summary>
        Public ReadOnly Property Copyright As String = $"Copyright (C) 2015-{DateTime.Now.Year} Example Software Co., Ltd. All Rights Reserved."

        Public ReadOnly Property NavigateCommand As New Livet.Commands.ListenerCommand(Of Uri)(AddressOf Navigate)

        Private Sub Navigate(parameter As Uri)
            Process.Start(parameter.AbsoluteUri)
        End Sub

    End Class
End Namespace
