' Activates and deactivates product keys from bindable commands. Each command passes the key to
' the activate service, then raises change notifications so bindings re-read the key list, shows a
' dialog for the result, and may restart the application when trial status changes. ActivatedKeys
' and IsActivated keep no state of their own; each read asks the service again.
Imports System.Windows
Imports UnifaceActivator
Imports FirstFloor.ModernUI.Windows.Controls

Namespace ViewModels
    Public Class ActivateViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' The setter re-evaluates ActivateCommand, so the activate button follows the text as it
        ''' is typed.
        ''' </summary>
        Public Property ProductKey As String
            Set
                _ProductKey = Value
                RaisePropertyChanged("ProductKey")
                ActivateCommand.RaiseCanExecuteChanged()
            End Set
            Get
                Return _ProductKey
            End Get
        End Property

        Public ReadOnly Property ActivatedKeys As List(Of ActivateKeyViewModel)
            Get
                ' A new list of wrappers is built on every read, so raising PropertyChanged for it
                ' is enough for bindings to see keys the service added or removed.
                Return Services.ActivateService.ActivatedKeys.Select(Function(ack) New ActivateKeyViewModel(ack)).ToList()
            End Get
        End Property

        Public ReadOnly Property IsActivated As Boolean
            Get
                Return ActivatedKeys.Any()
            End Get
        End Property

        Public ReadOnly Property ActivateCommand As New Livet.Commands.ViewModelCommand(AddressOf Activate, AddressOf CanActivate)

        Private Function CanActivate() As Boolean
            ' Null, empty and whitespace-only keys such as "   " leave the command disabled.
            Return Not String.IsNullOrWhiteSpace(ProductKey)
        End Function

        Private Sub Activate()
            ' Trial status is read before activating so a change from trial to activated can be
            ' detected afterwards; only that change triggers the restart notice.
            Dim isTrial = Services.ActivateService.IsTrial
            Dim result = Services.ActivateService.Activate(ProductKey)
            RaisePropertyChanged(NameOf(ActivatedKeys))
            RaisePropertyChanged(NameOf(IsActivated))
            ResultNotify(result)
            ' The key box is cleared only on success, so a failed key stays for correction;
            ' clearing it also disables ActivateCommand through the setter.
            If result = UnifaceActivator.Activator.ActivateResult.Success Then ProductKey = String.Empty
            If isTrial AndAlso Not Services.ActivateService.IsTrial Then
                ModernDialog.ShowMessage(My.Resources.ProductRestart, My.Resources.Notice, MessageBoxButton.OK)
                My.Application.Restart()
            End If
        End Sub

        Private Sub ResultNotify(result As UnifaceActivator.Activator.ActivateResult)
            ' Any result value without a Case here shows no dialog.
            Select Case result
                Case UnifaceActivator.Activator.ActivateResult.Success
                    ModernDialog.ShowMessage(My.Resources.ActivateCompleted, My.Resources.Notice, MessageBoxButton.OK)
                Case UnifaceActivator.Activator.ActivateResult.NotFoundKey
                    ModernDialog.ShowMessage(My.Resources.NotFoundKey, My.Resources.Notice, MessageBoxButton.OK)
                Case UnifaceActivator.Activator.ActivateResult.DuplicateKey
                    ModernDialog.ShowMessage(My.Resources.ActivatedKey, My.Resources.Notice, MessageBoxButton.OK)
                Case UnifaceActivator.Activator.ActivateResult.FailConnectServer
                    ModernDialog.ShowMessage(My.Resources.NotConnectedServer, My.Resources.Notice, MessageBoxButton.OK)
                Case UnifaceActivator.Activator.ActivateResult.Exception
                    ModernDialog.ShowMessage(My.Resources.Exception, My.Resources.Notice, MessageBoxButton.OK)
            End Select
        End Sub

        Public ReadOnly Property DeactivateCommand As New Livet.Commands.ListenerCommand(Of String)(AddressOf Deactivate)

        Private Sub Deactivate(deactivateKey As String)
            Dim result = Services.ActivateService.DeActivate(deactivateKey)
            RaisePropertyChanged(NameOf(ActivatedKeys))
            RaisePropertyChanged(NameOf(IsActivated))
            ResultNotify(result)
            If result = UnifaceActivator.Activator.ActivateResult.Success Then ProductKey = String.Empty
            ' Unlike Activate, this does not compare with the status before the call, so the
            ' restart follows whenever the service reports trial afterwards, whatever the result.
            If Services.ActivateService.IsTrial Then
                ModernDialog.ShowMessage(My.Resources.TrialRestart, My.Resources.Notice, MessageBoxButton.OK)
                My.Application.Restart()
            End If
        End Sub

        Private _ProductKey As String
    End Class
End Namespace
