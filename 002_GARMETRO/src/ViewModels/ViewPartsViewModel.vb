' Wraps one part model for the property grid and the drag surface, turning each edit into a model
' write, an undo/redo operation and a notification. Position and size setters snapshot the part's
' rectangle before and after the change. The operation they record restores a snapshot, re-raises
' all four geometry notifications and resizes the contents. Contents and unique-key view models
' are built lazily from the model and cached. Changing the resource clears the key cache and
' rebinds every content's bind settings. CreateFrameworkElement renders the non-ellipse contents
' onto a canvas at the original size, scaled by a Viewbox and rotated by Angle.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports GARMETRO.Attribute
Imports GARMETRO.Models
Imports GARMETRO.Services
Imports Livet
Imports PropertyGrid = Xceed.Wpf.Toolkit.PropertyGrid

Namespace ViewModels
    ''' <summary>
    ''' ビューパーツ用ViewModel
    ''' </summary>
    Public Class ViewPartsViewModel
        Inherits ViewModelBase
        Implements ICreatableFrameworkElement, IDragableObject

        ''' <summary>
        ''' プロパティ変更時イベントトリガー
        ''' </summary>
        ''' <returns></returns>
        Protected Property PropertyChangeAction As Action

        ''' <summary>
        ''' ビューパーツデータ
        ''' </summary>
        Private _ViewParts As Models.ViewParts

        ''' <summary>
        ''' 選択済みフラグ
        ''' </summary>
        Private _IsSelected As Boolean

        ''' <summary>
        ''' ビューのコンテンツ
        ''' </summary>
        Private _ViewContents As List(Of ViewContentsViewModelBase)

        ''' <summary>
        ''' 選択中のビューのコンテンツ
        ''' </summary>
        Private _SelectedViewContents As ViewContentsViewModelBase

        ''' <summary>
        ''' リソースのキー
        ''' </summary>
        Private _UniqueKey As List(Of UniqueKeyViewModel)

        ''' <summary>
        ''' Reassigned on every CreateFrameworkElement call, so it refers to the canvas built most
        ''' recently. For a list part, that is the last sample's canvas.
        ''' </summary>
        Private can As System.Windows.Controls.Canvas


        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="viewParts"></param>
        ''' <param name="propertyChangeAction"></param>
        Public Sub New(viewParts As Models.ViewParts, propertyChangeAction As Action)
            ' The model is stored as given and never replaced, so every property reads and writes
            ' this same instance.
            _ViewParts = viewParts
            Me.PropertyChangeAction = propertyChangeAction

        End Sub

#Region "プロパティ"

        ''' <summary>
        ''' ビューパーツデータ
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property ViewParts As Models.ViewParts
            Get
                Return _ViewParts
            End Get
        End Property


        ''' <summary>
        ''' ビューパーツ種別
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property ViewPartsType() As Models.ViewParts.ViewPartsTypes
            Get
                Return ViewParts.ViewPartsType
            End Get
        End Property

        ''' <summary>
        ''' 選択済みフラグ
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Property IsSelected() As Boolean
            Get
                Return _IsSelected
            End Get
            Set
                _IsSelected = Value
                Me.RaisePropertyChanged("IsSelected")
            End Set
        End Property

        ''' <summary>
        ''' ビューのコンテンツのリスト
        ''' </summary>
        ''' <returns>コンテンツのリスト</returns>
        <Browsable(False)>
        Public ReadOnly Property ViewContents() As List(Of ViewContentsViewModelBase)
            Get
                'まだ生成されていなければ生成
                If IsNothing(_ViewContents) Then
                    ' First access builds one view model per model content through the factory,
                    ' sharing PropertyChangeAction, sorted by ContentsName. Later accesses return
                    ' the cached list even if the model's contents change.
                    _ViewContents = ViewParts.ViewContents.Select(Function(c)
                                                                      Dim ret = ViewContentsViewModelFactory.Create(c, PropertyChangeAction)

                                                                      Return ret
                                                                  End Function).OrderBy(Function(c) c.ContentsName).ToList()
                    ' Each bind setting receives the resource current at build time, which is
                    ' Nothing if none has been chosen yet.
                    For Each bindSetting In _ViewContents.SelectMany(Function(c) c.BindSettings)
                        bindSetting.SetResource(SelectedResource)
                    Next

                    '初期選択
                    SelectedViewContents = _ViewContents.FirstOrDefault
                End If

                ' On first access the SelectedViewContents setter has already raised its
                ' notification from inside this getter. An empty model gives an empty list and a
                ' Nothing selection.
                Return _ViewContents
            End Get
        End Property

        ''' <summary>
        ''' 選択済みコンテンツ
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public Property SelectedViewContents() As ViewContentsViewModelBase
            Get
                Return _SelectedViewContents
            End Get
            Set
                _SelectedViewContents = Value
                Me.RaisePropertyChanged("SelectedViewContents")
            End Set
        End Property

        ''' <summary>
        ''' デフォルト幅
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property OriginalWidth As Integer
            Get
                ' Used as the canvas size in CreateFrameworkElement. The Viewbox scales from this
                ' size, not from Width/Height.
                Return ViewParts.OriginalWidth
            End Get
        End Property

        ''' <summary>
        ''' デフォルト高さ
        ''' </summary>
        ''' <returns></returns>
        <Browsable(False)>
        Public ReadOnly Property OriginalHeight As Integer
            Get
                Return ViewParts.OriginalHeight
            End Get
        End Property

        ''' <summary>
        ''' 位置情報（左）
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Left")>
        <PropertyGrid.Attributes.PropertyOrder(2)>
        Public Property Left() As Integer Implements IDragableObject.Left
            Get
                Return ViewParts.Left
            End Get
            Set
                ' The whole rectangle is captured on both sides of the change, so undo and redo
                ' restore every coordinate together, not just Left.
                Dim beforeRect = ViewParts.GetRect
                ViewParts.Left = Value
                Dim afterRect = ViewParts.GetRect
                ' The undo closure sets the old rectangle and raises all four geometry properties,
                ' because SetRect may change any of them.
                Services.UndoRedoService.AddOperation(New Operation(ViewParts, "Move",
                                             Sub()
                                                 ViewParts.SetRect(beforeRect)
                                                 RaisePropertyChanged("Left")
                                                 RaisePropertyChanged("Top")
                                                 RaisePropertyChanged("Width")
                                                 RaisePropertyChanged("Height")

                                                 'サイズ幅変更
                                                 If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                     For Each content In ViewContents
                                                         content.SetSize(beforeRect.Size)
                                                     Next
                                                 End If
                                             End Sub,
                                             Sub()
                                                 ViewParts.SetRect(afterRect)
                                                 RaisePropertyChanged("Left")
                                                 RaisePropertyChanged("Top")
                                                 RaisePropertyChanged("Width")
                                                 RaisePropertyChanged("Height")

                                                 'サイズ幅変更
                                                 If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                     For Each content In ViewContents
                                                         content.SetSize(afterRect.Size)
                                                     Next
                                                 End If
                                             End Sub), True)
                ' Unlike Width and Height, a move does not resize contents right away, since the
                ' size is unchanged. Only the undo and redo closures reapply a size.
                PropertyChangeAction.Invoke()
                
                RaisePropertyChanged("Left")
            End Set
        End Property

        ''' <summary>
        ''' 位置情報（上）
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Top")>
        <PropertyGrid.Attributes.PropertyOrder(3)>
        Public Property Top() As Integer Implements IDragableObject.Top
            Get
                Return ViewParts.Top
            End Get
            Set
                ' Same snapshot pattern as Left, with Top as the changed coordinate.
                Dim beforeRect = ViewParts.GetRect
                ViewParts.Top = Value
                Dim afterRect = ViewParts.GetRect
                Services.UndoRedoService.AddOperation(New Operation(ViewParts, "Move",
                                             Sub()
                                                 ViewParts.SetRect(beforeRect)
                                                 RaisePropertyChanged("Left")
                                                 RaisePropertyChanged("Top")
                                                 RaisePropertyChanged("Width")
                                                 RaisePropertyChanged("Height")

                                                 'サイズ幅変更
                                                 If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                     For Each content In ViewContents
                                                         content.SetSize(beforeRect.Size)
                                                     Next
                                                 End If
                                             End Sub,
                                             Sub()
                                                 ViewParts.SetRect(afterRect)
                                                 RaisePropertyChanged("Left")
                                                 RaisePropertyChanged("Top")
                                                 RaisePropertyChanged("Width")
                                                 RaisePropertyChanged("Height")

                                                 'サイズ幅変更
                                                 If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                     For Each content In ViewContents
                                                         content.SetSize(afterRect.Size)
                                                     Next
                                                 End If
                                             End Sub), True)
                PropertyChangeAction.Invoke()

                RaisePropertyChanged("Top")
            End Set
        End Property

        ''' <summary>
        ''' 幅情報
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Width")>
        <PropertyGrid.Attributes.PropertyOrder(4)>
        Public Property Width() As Integer Implements IDragableObject.Width
            Get
                Return ViewParts.Width
            End Get
            Set
                ' Example: Width going from 100 to 150 gives beforeRect with width 100 and
                ' afterRect with width 150. Contents are sized to afterRect now. Undo restores
                ' width 100 and sizes them back to beforeRect.
                Dim beforeRect = ViewParts.GetRect
                ViewParts.Width = Value
                Dim afterRect = ViewParts.GetRect
                'サイズ幅変更
                If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                    ' Reading ViewContents here may trigger its lazy construction the first time.
                    For Each content In ViewContents
                        content.SetSize(afterRect.Size)
                    Next
                End If
                ' Every geometry setter records an operation named "Move" with explicit undo and
                ' redo closures and True. The scalar setters use Operation(Of T) with the property
                ' name, old and new values, and False.
                Services.UndoRedoService.AddOperation(New Operation(ViewParts, "Move",
                                                Sub()
                                                    ViewParts.SetRect(beforeRect)
                                                    RaisePropertyChanged("Left")
                                                    RaisePropertyChanged("Top")
                                                    RaisePropertyChanged("Width")
                                                    RaisePropertyChanged("Height")

                                                    'サイズ幅変更
                                                    If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                        For Each content In ViewContents
                                                            content.SetSize(beforeRect.Size)
                                                        Next
                                                    End If
                                                End Sub,
                                                Sub()
                                                    ViewParts.SetRect(afterRect)
                                                    RaisePropertyChanged("Left")
                                                    RaisePropertyChanged("Top")
                                                    RaisePropertyChanged("Width")
                                                    RaisePropertyChanged("Height")

                                                    'サイズ幅変更
                                                    If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                        For Each content In ViewContents
                                                            content.SetSize(afterRect.Size)
                                                        Next
                                                    End If
                                                End Sub), True)
                PropertyChangeAction.Invoke()

                RaisePropertyChanged("Width")
            End Set
        End Property

        ''' <summary>
        ''' 高さ情報
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Height")>
        <PropertyGrid.Attributes.PropertyOrder(5)>
        Public Property Height() As Integer Implements IDragableObject.Height
            Get
                Return ViewParts.Height
            End Get
            Set
                ' Mirrors Width: contents are resized immediately to the new size, then the
                ' operation is recorded.
                Dim beforeRect = ViewParts.GetRect
                ViewParts.Height = Value
                Dim afterRect = ViewParts.GetRect
                'サイズ幅変更
                If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                    For Each content In ViewContents
                        content.SetSize(afterRect.Size)
                    Next
                End If
                Services.UndoRedoService.AddOperation(New Operation(ViewParts, "Move",
                                            Sub()
                                                ViewParts.SetRect(beforeRect)
                                                RaisePropertyChanged("Left")
                                                RaisePropertyChanged("Top")
                                                RaisePropertyChanged("Width")
                                                RaisePropertyChanged("Height")

                                                'サイズ幅変更
                                                If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                    For Each content In ViewContents
                                                        content.SetSize(beforeRect.Size)
                                                    Next
                                                End If
                                            End Sub,
                                            Sub()
                                                ViewParts.SetRect(afterRect)
                                                RaisePropertyChanged("Left")
                                                RaisePropertyChanged("Top")
                                                RaisePropertyChanged("Width")
                                                RaisePropertyChanged("Height")

                                                'サイズ幅変更
                                                If (ViewPartsType = 0 Or ViewPartsType = ViewParts.ViewPartsTypes.PartsList) = False Then
                                                    For Each content In ViewContents
                                                        content.SetSize(afterRect.Size)
                                                    Next
                                                End If
                                            End Sub), True)
                PropertyChangeAction.Invoke()

                RaisePropertyChanged("Height")
            End Set
        End Property

        ''' <summary>
        ''' Z軸
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("ZIndex")>
        <PropertyGrid.Attributes.PropertyOrder(5)>
        Public Property ZIndex() As Integer
            Get
                Return ViewParts.ZIndex
            End Get
            Set
                ' The old ZIndex is evaluated as an argument here, before the model is written
                ' below.
                Services.UndoRedoService.AddOperation(New Operation(Of Integer) _
                                             (ViewParts, "ZIndex", ViewParts.ZIndex, Value,
                                             Sub()
                                                 RaisePropertyChanged("ZIndex")
                                             End Sub), False)
                ViewParts.ZIndex = Value
                PropertyChangeAction.Invoke()

                RaisePropertyChanged("ZIndex")
            End Set
        End Property

        ''' <summary>
        ''' 角度
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Angle")>
        <PropertyGrid.Attributes.PropertyOrder(7)>
        Public Property Angle() As Double Implements IDragableObject.Angle
            Get
                Return ViewParts.Angle
            End Get
            Set
                ' Angle changes only the model value. The rotation of a built element follows
                ' through its "Angle" binding, not through this setter touching the element.
                Services.UndoRedoService.AddOperation(New Operation(Of Double) _
                                             (ViewParts, "Angle", ViewParts.Angle, Value,
                                             Sub()
                                                 RaisePropertyChanged("Angle")
                                             End Sub), False)
                ViewParts.Angle = Value
                PropertyChangeAction.Invoke()

                RaisePropertyChanged("Angle")
            End Set
        End Property

        ''' <summary>
        ''' 設定済みリソース
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("Resource")>
        <PropertyGrid.Attributes.PropertyOrder(7)>
        Public Property SelectedResource() As Resource
            Get
                Return ViewParts.Resource
            End Get
            Set
                ' The model resource is set first, so anything that reads SelectedResource later
                ' in this setter, including a first build of ViewContents, already sees the new
                ' value.
                ViewParts.Resource = Value

                '選択済みリソースデータ紐付け（掃除）
                Services.ViewDatastoreService.DeleteUniqueKeys(ViewParts.UniqueKey)
                ' DeleteUniqueKeys receives the key list the model holds before
                ' SetUniqueKey(Value) is called. That way the old resource's keys are cleaned out
                ' before keys for the new resource are set.
                ViewParts.SetUniqueKey(Value)

                ' Dropping the cache through the setter raises UniqueKey. The next read then
                ' rebuilds the key view models from the model's new keys.
                UniqueKey = Nothing

                'コンテンツによってはリソースの有無を確認
                For Each bindSetting In ViewContents.SelectMany(Function(c) c.BindSettings)
                    ' Each binding's column is reset before the new resource is attached, since
                    ' its old column choice belonged to the previous resource.
                    bindSetting.ResetBindColumn()
                    bindSetting.SetResource(Value)
                Next

                PropertyChangeAction.Invoke()

                RaisePropertyChanged("SelectedResource")
            End Set
        End Property

        ''' <summary>
        ''' 設定済みリソースのキー
        ''' </summary>
        ''' <returns></returns>
        <LocalizedDisplayName("ResourceColumnKey")>
        <PropertyGrid.Attributes.PropertyOrder(8)>
        Public Property UniqueKey() As List(Of UniqueKeyViewModel)
            Get
                ' Built lazily: one view model per model key, all sharing PropertyChangeAction.
                ' The cache stays in place until something sets UniqueKey, as the SelectedResource
                ' setter does with Nothing.
                If IsNothing(_UniqueKey) Then
                    _UniqueKey = ViewParts.UniqueKey.Select(Function(c)
                                                                Dim ret = New UniqueKeyViewModel(c, PropertyChangeAction)
                                                                Return ret
                                                            End Function).ToList()
                End If
                Return _UniqueKey
            End Get
            Set
                _UniqueKey = Value
                RaisePropertyChanged("UniqueKey")
            End Set
        End Property

#End Region

#Region "Public Method"

        ''' <summary>
        ''' パーツのインスタンス生成
        ''' </summary>
        ''' <returns></returns>
        Public Overridable Function CreateFrameworkElement() As FrameworkElement Implements ICreatableFrameworkElement.CreateFrameworkElement
            ' The canvas is remembered in can and sized to the original dimensions. Contents are
            ' laid out in that coordinate space and the Viewbox does any scaling.
            Dim ret = New System.Windows.Controls.Canvas
            can = ret

            ret.Width = OriginalWidth
            ret.Height = OriginalHeight
            ret.HorizontalAlignment = HorizontalAlignment.Left
            ret.VerticalAlignment = VerticalAlignment.Top

            ' Every content adds the element returned by its own CreateFrameworkElement.
            For Each viewContent In ViewContents
                ret.Children.Add(viewContent.CreateFrameworkElement())
            Next

            ' Rotation is about the canvas centre. The Binding has no Source, so Angle is resolved
            ' from the DataContext of the element once it is placed.
            ret.RenderTransform = New System.Windows.Media.RotateTransform
            ret.RenderTransformOrigin = New Point(0.5, 0.5)
            BindingOperations.SetBinding(CType(ret.RenderTransform, DependencyObject), System.Windows.Media.RotateTransform.AngleProperty,
                                         New Binding("Angle"))

            ' A Uniform Viewbox keeps the canvas's aspect ratio when scaled. Subclasses may rely
            ' on getting a Viewbox whose Child is the canvas, as the list view model does by
            ' casting.
            Return New Viewbox With {
                .Stretch = Stretch.Uniform,
                .Child = ret
            }
        End Function


        ''' <summary>
        ''' コントロール名取得
        ''' </summary>
        ''' <returns></returns>
        Public Shared Function GetName(type As Models.ViewParts.ViewPartsTypes) As String
            ' Maps each part type to its localized display name from the resources. Any type not
            ' listed falls to Case Else and gets String.Empty.
            Select Case type
                Case Models.ViewParts.ViewPartsTypes.Parts
                    Return My.Resources.Resources.Parts
                Case Models.ViewParts.ViewPartsTypes.PartsList
                    Return My.Resources.Resources.PartsList
                Case Models.ViewParts.ViewPartsTypes.Text
                    Return My.Resources.Resources.Text
                Case Models.ViewParts.ViewPartsTypes.Rectangle
                    Return My.Resources.Resources.Rectangle
                Case Models.ViewParts.ViewPartsTypes.Circle
                    Return My.Resources.Resources.Circle
                Case Models.ViewParts.ViewPartsTypes.Image
                    Return My.Resources.Resources.Image
                Case Models.ViewParts.ViewPartsTypes.DataGrid
                    Return My.Resources.Resources.Datagrid
                Case Models.ViewParts.ViewPartsTypes.ColumnChart
                    Return My.Resources.Resources.ColumnChart
                Case Models.ViewParts.ViewPartsTypes.PieChart
                    Return My.Resources.Resources.PieChart
                Case Models.ViewParts.ViewPartsTypes.BarChart
                    Return My.Resources.Resources.BarChart
                Case Models.ViewParts.ViewPartsTypes.StackedBarChart
                    Return My.Resources.Resources.StackedBarChart
                Case Models.ViewParts.ViewPartsTypes.StackedColumnChart
                    Return My.Resources.Resources.StackedColumnChart
                Case Models.ViewParts.ViewPartsTypes.ProgressBar
                    Return My.Resources.Resources.ProgressBar
                Case Models.ViewParts.ViewPartsTypes.CameraView
                    Return My.Resources.Resources.CameraView
                Case Models.ViewParts.ViewPartsTypes.LineChart
                    Return My.Resources.Resources.LineChart
                Case Models.ViewParts.ViewPartsTypes.LinkButton
                    Return My.Resources.Resources.LinkButton
                Case Models.ViewParts.ViewPartsTypes.TimelineChart
                    Return My.Resources.Resources.TimelineChart
                Case Else
                    Return String.Empty
            End Select

        End Function


#End Region

    End Class
End Namespace
