' Wraps one activated licence key for display: the constructor copies the key's text once, and the
' private setter stops bindings from changing it.
Namespace ViewModels
Public Class ActivateKeyViewModel
    Inherits ViewModelBase

    Private _ProductKey As String
    Public Property ProductKey As String
        Get
            Return _ProductKey
        End Get
        Private Set(ByVal value As String)
            _ProductKey = value
            RaisePropertyChanged(NameOf(ProductKey))
        End Set
    End Property

    Public Sub New(productKey As UnifaceActivator.ActivatedKey)
        Me.ProductKey = productKey.Key
    End Sub

End Class
End Namespace
