' Runs a supplied action when its command fires and then asks the view to close, with a bindable
' caption text shown meanwhile.
Namespace ViewModels
    Public Class ActionWindowViewModel
        Inherits ViewModelBase

        Sub New(executeAction As System.Action, text As String)
            ExcecuteAction = executeAction
            ShowText = text
        End Sub

        Private ExcecuteAction As System.Action

        Public Property ShowText As String
            Set
                _ShowText = Value
                RaisePropertyChanged(NameOf(ShowText))
            End Set
            Get
                Return _ShowText
            End Get
        End Property
        Private _ShowText As String

        Public ReadOnly Property ActionCommand As New Livet.Commands.ViewModelCommand(AddressOf Action)

        Private Sub Action()
            ' The action runs on a task-pool thread, so the UI stays responsive; the Close message
            ' is raised after Invoke returns, and also if it throws.
            Task.Factory.StartNew(Sub()
                                      Try
                                          ExcecuteAction.Invoke
                                      Finally
                                          Messenger.Raise(New Livet.Messaging.InteractionMessage("Close"))
                                      End Try
                                  End Sub)

        End Sub

    End Class
End Namespace
