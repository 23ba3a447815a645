' Wraps one automatic view as a checkable import item for the import selection window. Changing
' IsImport re-evaluates the parent's ImportCommand and then has the parent run SetViewOfAutoView,
' so the parent reacts to each toggle.
Imports Models

Namespace ViewModels
    Public Class ImportItemAutoViewViewModel
        Inherits ViewModelBase

        Sub New(AutoView As AutoView, ImportItemSelectWindowViewModel As ImportItemSelectWindowViewModel)
            _AutoView = AutoView
            ImportItemSelectWindowVM = ImportItemSelectWindowViewModel
        End Sub

        Private ImportItemSelectWindowVM As ImportItemSelectWindowViewModel

        Public ReadOnly Property AutoView As AutoView
            Get
                Return _AutoView
            End Get
        End Property
        Public _AutoView As AutoView

        Public Property IsImport As Boolean
            Set
                ' The field is stored before the parent calls so that CanExecute and
                ' SetViewOfAutoView read the new value.
                _IsImport = Value
                RaisePropertyChanged(NameOf(IsImport))
                ImportItemSelectWindowVM.ImportCommand.RaiseCanExecuteChanged()
                ImportItemSelectWindowVM.SetViewOfAutoView()
            End Set
            Get
                Return _IsImport
            End Get
        End Property
        ''' <summary>
        ''' Items start selected for import.
        ''' </summary>
        Private _IsImport As Boolean = True

        Public ReadOnly Property Title As String
            Get
                Return _AutoView.Title
            End Get
        End Property

        Public ReadOnly Property OutlineImage As String
            Get
                ' Every automatic view shows the same resource image rather than one taken from
                ' its model.
                Return My.Resources.AutoViewImage
            End Get
        End Property

    End Class
End Namespace
