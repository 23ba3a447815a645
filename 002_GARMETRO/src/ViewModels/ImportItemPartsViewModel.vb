' Wraps one part as a checkable import item; toggling IsImport only re-evaluates the parent's
' ImportCommand, with no further call into the parent, and the title and image come straight from
' the model.
Imports Models

Namespace ViewModels
    Public Class ImportItemPartsViewModel
        Inherits ViewModelBase

        ''' <summary>
        ''' Passing Nothing for the parent makes any later IsImport change throw, since the setter
        ''' calls into it.
        ''' </summary>
        Sub New(Parts As Parts, ImportItemSelectWindowViewModel As ImportItemSelectWindowViewModel)
            _Parts = Parts
            ImportItemSelectWindowVM = ImportItemSelectWindowViewModel
        End Sub

        Private ImportItemSelectWindowVM As ImportItemSelectWindowViewModel

        Public ReadOnly Property Parts As Parts
            Get
                Return _Parts
            End Get
        End Property
        Public _Parts As Parts

        Public Property IsImport As Boolean
            Set
                _IsImport = Value
                RaisePropertyChanged(NameOf(IsImport))
                ImportItemSelectWindowVM.ImportCommand.RaiseCanExecuteChanged()
            End Set
            Get
                Return _IsImport
            End Get
        End Property
        ''' <summary>
        ''' Parts start selected for import.
        ''' </summary>
        Private _IsImport As Boolean = True

        Public ReadOnly Property Title As String
            Get
                Return _Parts.Title
            End Get
        End Property

        Public ReadOnly Property OutlineImage As String
            Get
                Return _Parts.OutlineImage
            End Get
        End Property

    End Class
End Namespace
