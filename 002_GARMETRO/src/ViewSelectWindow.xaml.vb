' Defines the view-selection window and a wrapper that exposes one view's title, memo and outline
' image for listing; the wrapper's view is fixed at construction and each property reads through
' to it on every get.
Imports FirstFloor.ModernUI.Windows.Controls
Public Class ViewSelectWindow
    Inherits ModernWindow
    Public Sub New()
        InitializeComponent()
        ' A dynamic resource reference, so the style is looked up at run time and follows later
        ' changes to the "BlankWindow" resource.
        Me.SetResourceReference(ModernWindow.StyleProperty, "BlankWindow")

    End Sub
End Class
Public Class ViewSelectWindowDetailViewModel
    Inherits ViewModelBase

    Public Sub New(view As Models.View)
        Me.View = view

    End Sub

    Private _View As Models.View
    Public Property View As Models.View
        Get
            Return _View
        End Get
        Private Set(value As Models.View)
            _View = value
        End Set
    End Property

    Public ReadOnly Property Title As String
        Get
            Return View.Title
        End Get
    End Property

    Public ReadOnly Property Memo As String
        Get
            Return View.Memo
        End Get
    End Property

    Public ReadOnly Property OutlineImage As String
        Get
            Return View.OutlineImage
        End Get
    End Property

End Class
