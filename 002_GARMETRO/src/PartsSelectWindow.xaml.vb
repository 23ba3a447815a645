' Defines the parts selection window and a read-only view model for one Models.Parts item. The
' window loads its XAML and then attaches the BlankWindow style. The view model passes the item's
' title, memo and outline image straight through for display.
Public Class PartsSelectWindow

    Public Sub New()
        InitializeComponent()
        ' A resource reference looks the style up at run time and follows later changes to that
        ' resource.
        SetResourceReference(StyleProperty, "BlankWindow")
    End Sub

End Class

Public Class PartsSelectWindowDetailViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' パーツの初期化
    ''' </summary>
    ''' <param name="parts"></param>
    Public Sub New(parts As Models.Parts)
        ' Parts must not be Nothing, because the Title, Memo and OutlineImage getters read it
        ' without a check.
        Me.Parts = parts
    End Sub
#Region "Parts 通知プロパティ"

    Private _Parts As Models.Parts
    Public Property Parts As Models.Parts
        Get
            Return _Parts
        End Get
        Private Set
            _Parts = Value
        End Set
    End Property

#End Region


    Public ReadOnly Property Title As String
        Get
            Return Parts.Title
        End Get
    End Property
    Public ReadOnly Property Memo As String
        Get
            Return Parts.Memo
        End Get
    End Property
    Public ReadOnly Property OutlineImage As String
        Get
            Return Parts.OutlineImage
        End Get
    End Property

End Class
