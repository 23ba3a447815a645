' Wraps one resource as an import item that can be forced on from outside. Two flags combine:
' IsImport stores the user's own choice, IsImportOfView is set by other code, the IsImport getter
' ORs them, and IsEnabled locks the item while IsImportOfView is set.
Imports Models

Namespace ViewModels
    Public Class ImportItemResourceViewModel
        Inherits ViewModelBase

        Sub New(Resource As Resource, ImportItemSelectWindowViewModel As ImportItemSelectWindowViewModel)
            _Resource = Resource
            RaisePropertyChanged(NameOf(DataStoreType))
            ImportItemSelectWindowVM = ImportItemSelectWindowViewModel
        End Sub

        Private ImportItemSelectWindowVM As ImportItemSelectWindowViewModel

        Public ReadOnly Property Resource As Resource
            Get
                Return _Resource
            End Get
        End Property
        Public _Resource As Resource

        Public ReadOnly Property ID As Integer
            Get
                Return _Resource.ID
            End Get
        End Property

        Public Property IsImportOfView As Boolean
            Set
                ' Raises IsImport and IsEnabled rather than itself, because both getters derive
                ' from this flag.
                _IsImportOfView = Value
                RaisePropertyChanged(NameOf(IsImport))
                RaisePropertyChanged(NameOf(IsEnabled))
                ImportItemSelectWindowVM.ImportCommand.RaiseCanExecuteChanged()
            End Set
            Get
                Return _IsImportOfView
            End Get
        End Property
        Private _IsImportOfView As Boolean = False

        Public Property IsImport As Boolean
            Set
                ' While IsImportOfView is True the stored value still changes, but the getter
                ' keeps returning True.
                _IsImport = Value
                RaisePropertyChanged(NameOf(IsImport))
                ImportItemSelectWindowVM.ImportCommand.RaiseCanExecuteChanged()
            End Set
            Get
                ' Example: with IsImportOfView True and the stored choice False this returns True;
                ' once IsImportOfView goes back to False it returns False again, so the user's
                ' choice survives being overridden.
                If _IsImportOfView OrElse _IsImport Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property
        Private _IsImport As Boolean = True

        Public ReadOnly Property IsEnabled As Boolean
            Get
                ' False exactly while IsImportOfView is True, so the user cannot untick an item
                ' that is forced on.
                If _IsImportOfView Then
                    Return False
                Else
                    Return True
                End If
            End Get
        End Property

        Public ReadOnly Property Title As String
            Get
                Return _Resource.Title
            End Get
        End Property

        Public ReadOnly Property DataStoreType As Resource.DataStoreTypes
            Get
                Return _Resource.DataStoreType
            End Get
        End Property

    End Class
End Namespace
