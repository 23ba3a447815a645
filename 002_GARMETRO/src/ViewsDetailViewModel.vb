' Backs a detail panel for one view record. It shows the record's title, memo and outline image,
' and offers two commands that navigate onward. In create mode, the edit command writes a default
' title and an empty memo into the held view and passes that view to the edit page. Otherwise it
' looks the record up again by ID. The display command looks the record up by ID in either mode.
' Mode, record and number are set only by the constructor, since their setters are private.
Imports FirstFloor.ModernUI.Windows.Controls
Imports FirstFloor.ModernUI.Windows
Imports FirstFloor.ModernUI.Windows.Navigation
Imports Livet.Commands
Imports Livet.EventListeners
Imports Livet.Messaging
Imports Livet.Messaging.IO
Imports Livet.Messaging.Windows
Imports GARMETRO.ViewModels
Imports Models
Imports Services
Imports System.IO
Imports System.Windows
Imports Livet

Public Class ViewsDetailViewModel
    Inherits ViewModelBase

#Region "public properties"
    ''' <summary>
    ''' C_Secondaryに対する遷移用。生成・編集を判定するフラグ。
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>
    ''' このフラグでも判定可能だが可読性向上の為設けたプロパティ。
    ''' </remarks>
    Public Property CreateFlag As Boolean
        Get
            Return _CreateFlag
        End Get
        Private Set(value As Boolean)
            _CreateFlag = value
        End Set
    End Property
    Private _CreateFlag As Boolean

    ''' <summary>
    ''' QUERY　Viewテーブルのレコードに生成日時順で振られたナンバリング
    ''' </summary>
    Public Property ViewNumber As Integer
        Get
            Return _ViewNumber
        End Get
        Private Set(value As Integer)
            _ViewNumber = value
        End Set
    End Property
    Private _ViewNumber As Integer
#End Region

#Region "View property"

    ''' <summary>
    ''' Primaryの表示情報
    ''' </summary>
    Public Property View As View
        Get
            Return _View
        End Get
        Private Set(value As View)
            _View = value
        End Set
    End Property
    Private _View As View

    ''' <summary>
    ''' Title, Memo and OutlineImage read through View on every get and raise no change notification
    ''' of their own.
    ''' </summary>
    Public ReadOnly Property Title As String
        Get
            Return Me.View.Title
        End Get
    End Property

    Public ReadOnly Property Memo As String
        Get
            Return Me.View.Memo
        End Get
    End Property

    Public ReadOnly Property OutlineImage As String
        Get
            Return Me.View.OutlineImage
        End Get
    End Property

    ''' <summary>
    ''' The caption depends only on CreateFlag, which is fixed after construction.
    ''' </summary>
    Public ReadOnly Property EditButtonContent As String
        Get
            If CreateFlag Then
                Return My.Resources.Create
            Else
                Return My.Resources.Edit
            End If
        End Get
    End Property
#End Region

#Region "Closed"
    ''' <summary>
    ''' 編集・生成ボタンが押された時のコマンド
    ''' </summary>
    Public ReadOnly Property EditOrCreateCommand As ListenerCommand(Of IInputElement)
        Get
            ' Created on first get and then cached, so every binding shares one command instance.
            If _EditOrCreateCommand Is Nothing Then
                _EditOrCreateCommand = New ListenerCommand(Of IInputElement)(AddressOf EditOrCreate)
            End If
            Return _EditOrCreateCommand
        End Get
    End Property
    Private _EditOrCreateCommand As ListenerCommand(Of IInputElement)

    ''' <summary>
    ''' Editボタンクリック時の処理
    ''' </summary>
    ''' <param name="parameter"></param>
    Private Sub EditOrCreate(parameter As IInputElement)
        ' In create mode the held View object itself is changed and sent on. With ViewNumber 3,
        ' the title becomes the View resource string followed by "3". In edit mode the object
        ' returned by GetView is sent instead, and View is left untouched.
        Dim targetView As View = View
        If CreateFlag Then
            View.Title = My.Resources.View + ViewNumber.ToString
            View.Memo = String.Empty
        Else
            targetView = Services.ViewDatastoreService.GetView(View.ID, False)
        End If

        ' GoToPage is routed up from the input element that raised the command. The target page's
        ' view model gets targetView only if it derives from ViewModelBase(Of Models.View),
        ' because that type match is exact.
        Input.NavigationCommands.GoToPage.Execute(New NavigateUri(Of Models.View)("/Pages/ViewEdits/ViewEdit.xaml", targetView), parameter)
    End Sub

    ''' <summary>
    ''' 閲覧ボタンが押された時の処理
    ''' </summary>
    Public ReadOnly Property DisplayViewCommand As ListenerCommand(Of IInputElement)
        Get
            If _DisplayViewCommand Is Nothing Then
                _DisplayViewCommand = New ListenerCommand(Of IInputElement)(AddressOf DisplayView)
            End If
            Return _DisplayViewCommand
        End Get
    End Property
    Private _DisplayViewCommand As ListenerCommand(Of IInputElement)

    ''' <summary>
    ''' DisplayViewコマンド遷移処理
    ''' </summary>
    ''' <param name="parameter"></param>
    Private Sub DisplayView(parameter As IInputElement)
        ' Unlike EditOrCreate, this always looks up by View.ID whatever CreateFlag is, and passes
        ' True rather than False.
        Dim targetview = Services.ViewDatastoreService.GetView(View.ID, True)

        Input.NavigationCommands.GoToPage.Execute(New NavigateUri(Of Models.View)("/Pages/DisplayView/DisplayView.xaml", targetview), parameter)
    End Sub

#End Region

#Region "Constructor"
    ''' <summary>
    ''' コンストラクタ　Viewの生成、更新
    ''' </summary>
    ''' <param name="view">表示するviewのm_view</param>
    ''' <param name="createFlag">生成・編集判定フラグ 生成ならTrue</param>
    Public Sub New(view As Models.View, Optional createFlag As Boolean = False, Optional viewNumber As Integer = 1)
        ' viewNumber defaults to 1 and is used only in create mode, as the suffix of the generated
        ' title.
        Me.View = view
        Me.CreateFlag = createFlag
        Me.ViewNumber = viewNumber
    End Sub
#End Region

End Class
