' Wraps one AutoView as a selectable list item, passing its title and memo through unchanged.
Public Class AutoViewSelectWindowDetailViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' This is a plain auto-property, so changing it raises no property-change notification.
    ''' </summary>
    Public Property IsSelected As Boolean

    Public Sub New(ByVal autoView As Models.AutoView)

        Me.AutoView = autoView

    End Sub

    Public ReadOnly Property Title As String
        Get
            Return AutoView.Title
        End Get
    End Property


    Public ReadOnly Property Memo As String
        Get
            Return AutoView.Memo
        End Get
    End Property

    ''' <summary>
    ''' Set only by the constructor, and Title and Memo throw if it is Nothing.
    ''' </summary>
    Public Property AutoView As Models.AutoView
        Get
            Return _AutoView
        End Get
        Private Set(value As Models.AutoView)
            _AutoView = value
        End Set
    End Property
    Private _AutoView As Models.AutoView

    ''' <summary>
    ''' Every item returns the same resource image, whatever its AutoView.
    ''' </summary>
    Public ReadOnly Property OutlineImage As String
        Get
            Return My.Resources.AutoViewImage
        End Get
    End Property

End Class
