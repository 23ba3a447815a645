' Wraps one view as an import item that can be forced on from the automatic-view selection.
' IsImport ORs the user's stored choice with IsImportOfAutoView, and IsEnabled locks the item
' while that flag is set. Both setters store their value first, then re-evaluate the parent's
' ImportCommand and have the parent run SetResourcesOfView, so the parent sees every change to
' either flag.
Imports Models

Namespace ViewModels
    Public Class ImportItemViewDetaliViewModel
        Inherits ViewModelBase

        Sub New(View As View, ImportItemSelectWindowViewModel As ImportItemSelectWindowViewModel)
            _View = View
            ImportItemSelectWindowVM = ImportItemSelectWindowViewModel
        End Sub

        Public ReadOnly Property View As View
            Get
                Return _View
            End Get
        End Property
        Private _View As View

        Private ImportItemSelectWindowVM As ImportItemSelectWindowViewModel

        Public ReadOnly Property ID As Integer
            Get
                Return _View.ID
            End Get
        End Property

        Public Property IsImportOfAutoView As Boolean
            Set
                _IsImportOfAutoView = Value
                ' Notifies IsImport and IsEnabled, the two properties computed from this flag.
                RaisePropertyChanged(NameOf(IsImport))
                RaisePropertyChanged(NameOf(IsEnabled))
                ImportItemSelectWindowVM.ImportCommand.RaiseCanExecuteChanged()
                ImportItemSelectWindowVM.SetResourcesOfView()
            End Set
            Get
                Return _IsImportOfAutoView
            End Get
        End Property
        Private _IsImportOfAutoView As Boolean = False

        Public Property IsImport As Boolean
            Set
                _IsImport = Value
                RaisePropertyChanged(NameOf(IsImport))
                ImportItemSelectWindowVM.ImportCommand.RaiseCanExecuteChanged()
                ' SetResourcesOfView runs even when IsImportOfAutoView keeps the effective value
                ' at True.
                ImportItemSelectWindowVM.SetResourcesOfView()
            End Set
            Get
                ' Example: IsImportOfAutoView True with a stored False gives True and a locked
                ' item; clearing IsImportOfAutoView makes it False again.
                If _IsImportOfAutoView OrElse _IsImport Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        ''' <summary>
        ''' Views start selected for import.
        ''' </summary>
        Private _IsImport As Boolean = True

        Public ReadOnly Property IsEnabled As Boolean
            Get
                If _IsImportOfAutoView Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return _View.Title
            End Get
        End Property

        Public ReadOnly Property OutlineImage As String
            Get
                Return _View.OutlineImage
            End Get
        End Property

    End Class
End Namespace
