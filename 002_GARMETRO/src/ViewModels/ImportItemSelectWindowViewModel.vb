' Lets the user pick screens, resources, parts and automatic screens from the lists held by
' ImportService, then imports the picked ones. The constructor builds one row view model per
' pending item, sorts each list by title and gives every row a reference to this object. It then
' derives two kinds of implied selection: screens named by chosen automatic screens, and resources
' used by the parts of chosen screens. SelectedItem picks which of the four lists the view shows
' through the Is...List flags. ImportCommand passes the rows marked IsImport to ImportService
' behind a progress window, empties the service's lists, shows a notice and asks the view to
' close.
Imports Models
Imports Usecases

Namespace ViewModels
Public Class ImportItemSelectWindowViewModel
    Inherits ViewModelBase
    ''' <summary>
    ''' Holds one of the four labels in _SelectTypeList; while it is Nothing, every Is...List flag
    ''' is false.
    ''' </summary>
    Private _SelectedItem As String
    Private _SelectTypeList As List(Of String)
    ''' <summary>
    ''' Replaced in the constructor, so the initial empty list is never what the view sees.
    ''' </summary>
    Private _ViewList As New List(Of ImportItemViewDetaliViewModel)
    Private _ResourceList As List(Of ImportItemResourceViewModel)
    Private _PartsList As List(Of ImportItemPartsViewModel)
    Private _AutoViewList As List(Of ImportItemAutoViewViewModel)


    ''' <summary>
    ''' コンストラクタ
    ''' </summary>
    ''' <param name="ImportPath"></param>
    ''' <remarks></remarks>
    Public Sub New(ImportPath As String)
        ' The rows are built from the service's lists only here, so later changes to those lists
        ' are not reflected in this dialog.
        _ResourceList = (From c In ImportService.ImportResources Order By c.Title Select New ImportItemResourceViewModel(c, Me)).ToList
        _PartsList = (From c In ImportService.ImportParts Order By c.Title Select New ImportItemPartsViewModel(c, Me)).ToList
        _ViewList = (From c In ImportService.ImportViews Order By c.Title Select New ImportItemViewDetaliViewModel(c, Me)).ToList
        _AutoViewList = (From c In ImportService.ImportAutoViews Order By c.Title Select New ImportItemAutoViewViewModel(c, Me)).ToList
        ' The order of the labels here is the order of the choices, and index 0 (screens) is
        ' selected first.
        _SelectTypeList = New List(Of String)
        _SelectTypeList.Add(My.Resources.View)
        _SelectTypeList.Add(My.Resources.Resource)
        _SelectTypeList.Add(My.Resources.Parts)
        _SelectTypeList.Add(My.Resources.AutoView)
        ' Assigning through the property raises change notification for all four Is...List flags.
        Me.SelectedItem = _SelectTypeList(0)
        Me.SetViewOfAutoView()
        Me.SetResourcesOfView()
        Me.ImportCommand.RaiseCanExecuteChanged()
    End Sub

    ''' <summary>
    ''' 選択アイテム
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SelectedItem As String
            Get
                Return _SelectedItem
            End Get
            Set(value As String)
                _SelectedItem = value
                ' The four flags are computed from _SelectedItem rather than stored, so each must
                ' be announced here or its bound list would not switch.
                RaisePropertyChanged()
                RaisePropertyChanged("IsViewList")
                RaisePropertyChanged("IsResourceList")
                RaisePropertyChanged("IsPartsList")
                RaisePropertyChanged("IsAutoViewList")
                Me.ImportCommand.RaiseCanExecuteChanged()
        End Set
        End Property

    ''' <summary>
    ''' アイテムタイプリスト
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property SelectTypeList As List(Of String)
            Get
                Return Me._SelectTypeList
            End Get
        End Property

    ''' <summary>
    ''' ビュー一覧
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ViewList As List(Of ImportItemViewDetaliViewModel)
            Get
                Return _ViewList
            End Get
        End Property

    ''' <summary>
    ''' リソース一覧
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property ResourceList As List(Of ImportItemResourceViewModel)
            Get
                Return _ResourceList
            End Get
        End Property

    ''' <summary>
    ''' パーツ
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PartsList As List(Of ImportItemPartsViewModel)
            Get
                Return _PartsList
            End Get
        End Property

    ''' <summary>
    ''' 自動画面
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property AutoViewList As List(Of ImportItemAutoViewViewModel)
            Get
                Return _AutoViewList
            End Get
        End Property

    ''' <summary>
    ''' ビューリストを表示するか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsViewList As Boolean
            Get
                ' Each flag compares _SelectedItem with a localized label by exact string
                ' equality, so only one flag can be true at a time.
                If IsNothing(_SelectedItem) Then
                    Return False
                End If
                If _SelectedItem = My.Resources.View Then
                    Return True
                End If
                Return False
            End Get
        End Property

    ''' <summary>
    ''' リソースリストを表示するか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsResourceList As Boolean
            Get
                If IsNothing(_SelectedItem) Then
                    Return False
                End If
                If _SelectedItem = My.Resources.Resource Then
                    Return True
                End If
                Return False
            End Get
        End Property

    ''' <summary>
    ''' パーツリストを表示するか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsPartsList As Boolean
            Get
                If IsNothing(_SelectedItem) Then
                    Return False
                End If
                If _SelectedItem = My.Resources.Parts Then
                    Return True
                End If
                Return False
            End Get
        End Property

    ''' <summary>
    ''' 自動画面リストを表示するか
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property IsAutoViewList As Boolean
            Get
                If IsNothing(_SelectedItem) Then
                    Return False
                End If
                If _SelectedItem = My.Resources.AutoView Then
                    Return True
                End If
                Return False
            End Get
        End Property

    ''' <summary>
    ''' リソースを取り込み対象にする
    ''' </summary>
    ''' <remarks></remarks>
    Sub SetResourcesOfView()
        ' Used as a set of resource IDs, so a resource used by several parts or screens is kept
        ' once; for example, screens A and B both using resource 7 give the single key 7.
        Dim temp As New Dictionary(Of Integer, String)
        ' Skips screens whose ViewParts is Nothing and screens not marked IsImport; parts without
        ' a Resource are skipped below.
        Dim tempv = From c In _ViewList Where Not IsNothing(c.View.ViewParts) AndAlso c.IsImport Select c.View.ViewParts
        For Each tempvp In tempv
            For Each temp2 In tempvp
                If Not IsNothing(temp2.Resource) Then
                    If Not temp.ContainsKey(temp2.Resource.ID) Then
                        temp.Add(temp2.Resource.ID, temp2.Resource.ID.ToString)
                    End If

                End If
            Next
        Next

        ' Only rows whose flag must change are touched: referenced rows are switched on and rows
        ' no longer referenced are switched off. For example, after the only screen using resource
        ' 3 is unmarked, row 3 goes from True to False. IsImport itself is not changed.
        For Each rss In From c In _ResourceList Where temp.ContainsKey(c.ID) AndAlso Not c.IsImportOfView
            rss.IsImportOfView = True
        Next

        For Each rss In From c In _ResourceList Where Not temp.ContainsKey(c.ID) AndAlso c.IsImportOfView
            rss.IsImportOfView = False
        Next
    End Sub


    ''' <summary>
    ''' Marks each screen row whose ID appears among the AutoViewConfigs of the chosen automatic
    ''' screens. A Nothing config list adds no IDs, and an ID shared by several automatic screens is
    ''' stored once.
    ''' </summary>
    Sub SetViewOfAutoView()
        Dim temp As New Dictionary(Of Integer, String)
        Dim tempAutoView = From c In _AutoViewList Where c.IsImport Select c.AutoView.AutoViewConfigs
        For Each tempav In tempAutoView
            If Not IsNothing(tempav) Then
                For Each temp2 In tempav
                    If Not temp.ContainsKey(temp2.ID) Then
                        temp.Add(temp2.ID, temp2.ID.ToString)
                    End If
                Next
            End If
        Next

        ' As with resources, only rows whose IsImportOfAutoView must change are set, in one pass
        ' for newly referenced screens and one for screens no longer referenced.
        For Each rss In From c In _ViewList Where temp.ContainsKey(c.ID) AndAlso Not c.IsImportOfAutoView
            rss.IsImportOfAutoView = True
        Next

        For Each rss In From c In _ViewList Where Not temp.ContainsKey(c.ID) AndAlso c.IsImportOfAutoView
            rss.IsImportOfAutoView = False
        Next

    End Sub
    Private _ImportCommand As Livet.Commands.ViewModelCommand
    Public ReadOnly Property ImportCommand() As Livet.Commands.ViewModelCommand
        Get
            ' Created lazily on first access, which for each instance is the
            ' RaiseCanExecuteChanged call in the constructor.
            If (Me._ImportCommand Is Nothing) Then
                Me._ImportCommand = New Livet.Commands.ViewModelCommand(AddressOf Me.Import, AddressOf Me.CanImport)
            End If
            Return Me._ImportCommand
        End Get
    End Property

    ''' <summary>
    ''' Only each row's IsImport is counted. For example, three unmarked screens plus one marked
    ''' resource give True, and four empty lists give False.
    ''' </summary>
    Private Function CanImport() As Boolean
        If Not _ViewList.Any AndAlso Not _ResourceList.Any AndAlso Not _PartsList.Any AndAlso Not _AutoViewList.Any Then
            Return False
        End If

        If _ViewList.Where(Function(p) p.IsImport).Count = 0 AndAlso _ResourceList.Where(Function(p) p.IsImport).Count = 0 AndAlso _PartsList.Where(Function(p) p.IsImport).Count = 0 AndAlso _AutoViewList.Where(Function(p) p.IsImport).Count = 0 Then
            Return False
        End If
        Return True
    End Function


    Private Sub Import()

        ' ToList runs each query now, so the import action receives fixed lists of the items
        ' marked at the moment the command runs.
        Dim tempviews = (From c In _ViewList Where c.IsImport Select c.View).ToList
        Dim tempresources = (From c In _ResourceList Where c.IsImport Select c.Resource).ToList
        Dim tempparts = (From c In _PartsList Where c.IsImport Select c.Parts).ToList
        Dim tempautoview = (From c In _AutoViewList Where c.IsImport Select c.AutoView).ToList
        ' The action does the import through ImportService, and My.Resources.Importing is passed
        ' to the progress window along with it.
        Dim tempmodel As New ActionWindowViewModel(Sub() ImportService.AddImportItem(tempviews, tempresources, tempparts, tempautoview), My.Resources.Importing)
        ' The view handles the message key "Import"; the clearing below runs only after Raise
        ' returns.
        Me.Messenger.Raise(New Livet.Messaging.TransitionMessage(tempmodel, "Import"))
        ' Because the constructor reads these lists, emptying them leaves a later instance of this
        ' dialog with nothing to offer.
        ImportService.ImportResources.Clear()
        ImportService.ImportParts.Clear()
        ImportService.ImportViews.Clear()
        ImportService.ImportAutoViews.Clear()


        ' The completion notice comes first, and the "Close" message that the view uses to close
        ' the dialog is sent only after OK is pressed.
        FirstFloor.ModernUI.Windows.Controls.ModernDialog.ShowMessage(My.Resources.ImportCompleted, My.Resources.Notice, System.Windows.MessageBoxButton.OK)
        Me.Messenger.Raise(New Livet.Messaging.InteractionMessage("Close"))

    End Sub
End Class
End Namespace
