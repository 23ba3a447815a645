' Backs the import and export buttons through Livet file-selection messages, whose Response holds
' the chosen paths when the command runs. Import hands the first chosen file to an action window
' that runs the import, then opens an item-selection window for the same file. Export copies the
' database file to the chosen path, but only outside trial mode.
Imports System.IO
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.IO
Imports Usecases

Namespace ViewModels
Public Class ImportExportViewModel
    Inherits ViewModelBase

    Public ReadOnly Property IsTrial As Boolean
        Get
            Return Services.ActivateService.IsTrial
        End Get
    End Property

#Region "Import"
    Private _ImportCommand As ListenerCommand(Of OpeningFileSelectionMessage)
    Public ReadOnly Property ImportCommand As ListenerCommand(Of OpeningFileSelectionMessage)
        Get
            If _ImportCommand Is Nothing Then
                _ImportCommand = New ListenerCommand(Of OpeningFileSelectionMessage)(AddressOf Import)
            End If
            Return _ImportCommand
        End Get
    End Property
    Private Sub Import(parameter As OpeningFileSelectionMessage)
        ' No response means no file was chosen, so both windows are skipped.
        If IsNothing(parameter.Response) Then
            Exit Sub
        End If

        '実処理
        Dim actionWindowModel As New ActionWindowViewModel(
            Sub()
                ImportService.ImportItem(parameter.Response(0))
            End Sub,
            My.Resources.Importing
            )
        ' The import action window is raised before the item-selection window below, and both get
        ' the same first path.
        Me.Messenger.Raise(New TransitionMessage(actionWindowModel, "Import"))

        'インポートする項目を選択
        Dim viewModel As New ImportItemSelectWindowViewModel(parameter.Response(0))
        Dim m As New TransitionMessage(viewModel, "ImportItemSelect")
        Me.Messenger.Raise(m)
    End Sub
#End Region


#Region "Export"
    Private _ExportCommand As ListenerCommand(Of SavingFileSelectionMessage)
    Public ReadOnly Property ExportCommand As ListenerCommand(Of SavingFileSelectionMessage)
        Get
            If _ExportCommand Is Nothing Then
                _ExportCommand = New ListenerCommand(Of SavingFileSelectionMessage)(AddressOf Export)
            End If
            Return _ExportCommand
        End Get
    End Property
    Private Sub Export(parameter As SavingFileSelectionMessage)
        ' Trial mode, or no chosen path, makes the export do nothing and show no message.
        If Not Me.IsTrial AndAlso
            Not IsNothing(parameter.Response) Then
            ' True overwrites an existing file at the target; if the copy throws, the completion
            ' dialog is not shown.
            File.Copy(ApplicationPathService.GetDatabasePath, parameter.Response(0), True)
            ModernDialog.ShowMessage(My.Resources.ExportCompleted, My.Resources.Notice, System.Windows.MessageBoxButton.OK)
        End If
    End Sub
#End Region


End Class

End Namespace
