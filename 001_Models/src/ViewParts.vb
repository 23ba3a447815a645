''' <summary>
''' ViewParts holds the position, size, rotation, layer order, sort settings and content list of one
''' element placed on a view. Create builds a new element. For a PartsList it doubles the given size
''' and adds a 10 margin. It then either makes a single ViewContents whose type is parsed from the
''' element type's name, or converts each content of the supplied Parts. OriginalWidth and
''' OriginalHeight keep the size passed to Create, so XRatio and YRatio can report how far a Parts
''' element has been resized. Clone copies the values, assigns Resource as is, and clones each
''' unique key and content.
''' </summary>
Public Class ViewParts
    Inherits EntityBase
    Implements ICloneable

    ''' <summary>
    ''' グラフタイプ
    ''' </summary>
    Public Enum ChartType
        なし
        線グラフ
        棒グラフ
    End Enum


    Public Enum ViewPartsTypes
        Parts
        PartsList
        Text
        Rectangle
        Circle
        Image
        DataGrid
        ColumnChart
        PieChart
        BarChart
        ProgressBar
        CameraView
        LineChart
        LinkButton
        Audio
        TimelineChart
        StackedBarChart
        StackedColumnChart
    End Enum

    ''' <summary>
    ''' デフォルトのビュー部品を生成する
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function Create(viewPartsType As ViewPartsTypes, top As Integer, left As Integer, width As Integer, height As Integer, Optional parts As Parts = Nothing, Optional name As String = Nothing) As ViewParts
        Dim item = New ViewParts()
        item.ViewPartsType = viewPartsType
        item.Top = top
        item.Left = left

        ' For example, a PartsList created at width 100 and height 50 becomes 210 by 110, while
        ' OriginalWidth and OriginalHeight stay 100 and 50.
        If item.ViewPartsType = ViewPartsTypes.PartsList Then
            item.Width = width * 2 + 10
            item.Height = height * 2 + 10

            item.Order = True
        Else
            item.Width = width
            item.Height = height
        End If
        item.OriginalWidth = width
        item.OriginalHeight = height

        If IsNothing(parts) Then
            Dim contents = Models.ViewContents.Create()
            ' Parsing by name needs ViewContentsTypes to have a member spelled like the element
            ' type, otherwise Enum.Parse throws.
            contents.ViewContentsType = [Enum].Parse(GetType(ViewContents.ViewContentsTypes), viewPartsType.ToString())
            contents.Name = name
            contents.Width = width
            contents.Height = height
            item.ViewContents = {contents}.ToList()
        Else
            item.ViewContents = parts.Contents.Select(Function(c) c.GetViewContents()).ToList()
        End If
        ' Starting with an empty list lets SetUniqueKey(Nothing) call Clear and lets Clone select
        ' over the keys.
        item.UniqueKey = New List(Of UniqueKey)()
        Return item
    End Function

    ''' <summary>
    ''' コンテンツタイプ
    ''' </summary>
    Public Property ViewPartsType As ViewPartsTypes

    ''' <summary>
    ''' コンテンツ位置（上）
    ''' </summary>
    Public Property Top As Integer

    ''' <summary>
    ''' コンテンツ位置（左）
    ''' </summary>
    Public Property Left As Integer

    ''' <summary>
    ''' コンテンツ幅
    ''' </summary>
    Public Property Width As Integer

    ''' <summary>
    ''' コンテンツ高さ
    ''' </summary>
    Public Property Height As Integer

    ''' <summary>
    ''' コンテンツ初期幅
    ''' </summary>
    Public Property OriginalWidth As Integer

    ''' <summary>
    ''' コンテンツ初期高さ
    ''' </summary>
    Public Property OriginalHeight As Integer

    ''' <summary>
    ''' レイヤー順序
    ''' </summary>
    Public Property ZIndex As Integer

    Public Property Resource As Resource

    ''' <summary>
    ''' ユニークキー
    ''' </summary>
    ''' <returns></returns>
    Public Property UniqueKey As List(Of UniqueKey)

    ''' <summary>
    ''' A Nothing resource empties the current list in place; otherwise the list is replaced by one
    ''' key per column definition whose Key flag is set.
    ''' </summary>
    Public Sub SetUniqueKey(resource As Resource)
        If IsNothing(resource) Then
            UniqueKey.Clear()
        Else
            UniqueKey = resource.ColumnDefinitions.Where(Function(c) c.Key).Select(Function(c) Models.UniqueKey.Create(c)).ToList()
        End If
    End Sub
    ''' <summary>
    ''' Stores the caller's list itself, so later changes the caller makes to it show up here.
    ''' </summary>
    Public Sub SetUniqueKey(uniqueKeys As List(Of UniqueKey))
        UniqueKey = uniqueKeys
    End Sub

    Public Property ViewContents As List(Of ViewContents)

    Public Property Sort As String

    Public Property Order As Boolean

    Public Property Angle As Double

    Public Function Clone() As ViewParts
        Dim item = New ViewParts() With {
            .ViewPartsType = ViewPartsType,
            .Top = Top,
            .Left = Left,
            .Width = Width,
            .Height = Height,
            .OriginalWidth = OriginalWidth,
            .OriginalHeight = OriginalHeight,
            .ZIndex = ZIndex,
            .Angle = Angle,
            .Sort = Sort,
            .Order = Order,
            .Resource = Resource
        }
        ' Both lists must be non-null here, which Create ensures.
        item.UniqueKey = UniqueKey.Select(Function(c) c.Clone()).ToList()
        item.ViewContents = ViewContents.Select(Function(c) c.Clone()).ToList()
        Return item
    End Function

    'コントロールサイズ変更対応
    Public ReadOnly Property XRatio() As Double
        Get
            ' Only Parts elements report scaling; every other type returns 1. A Parts element
            ' created 100 wide and resized to 150 gives 1.5.
            If ViewPartsType <> ViewPartsTypes.Parts Then
                Return 1
            Else
                Return Width / OriginalWidth
            End If
        End Get
    End Property
    Public ReadOnly Property YRatio() As Double
        Get
            If ViewPartsType <> ViewPartsTypes.Parts Then
                Return 1
            Else
                Return Height / OriginalHeight
            End If
        End Get
    End Property

    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    '選択範囲コピー用
    Public Function GetRect() As System.Windows.Rect
        Dim r As New System.Windows.Rect
        r.Location = New System.Windows.Point With {.X = Left, .Y = Top}
        r.Width = Width
        r.Height = Height

        Return r
    End Function
    ''' <summary>
    ''' Each Double from the Rect is converted to Integer with rounding to even, so 10.5 becomes 10
    ''' and 11.5 becomes 12.
    ''' </summary>
    Public Sub SetRect(r As System.Windows.Rect)
        Top = r.Top
        Left = r.Left
        Width = r.Width
        Height = r.Height
    End Sub

End Class
