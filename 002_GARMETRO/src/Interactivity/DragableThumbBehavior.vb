' Turns a Thumb inside a ListBox item on a Canvas into a part that can be moved and resized.
' Hovering near the thumb's edges picks a resize direction, and anywhere else picks a move. Each
' drag delta is then applied to the bound IDragableObject and to every other selected item, each
' kept inside the canvas. Mouse down fixes the chosen direction for the whole gesture, and a mouse
' up with no drag toggles selection instead. The parent Canvas, ListBoxItem and ListBox are found
' once on attach and are then used without checks.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Interactivity
Public Class DragableThumbBehavior
    Inherits Behavior(Of Thumb)

#Region "fields"
    ''' <summary>
    ''' Filled on the first read of MinSize, so later changes to ResizeEdge no longer change the
    ''' minimum.
    ''' </summary>
    Private _MinSize As Integer?
    ''' <summary>
    ''' Edge flags set by hovering in Thumb_MouseMove. All four false means a move. Otherwise the
    ''' sides that are set get resized, and MouseMove never sets both Left and Right, or both Top
    ''' and Bottom.
    ''' </summary>
    Private IsLeft As Boolean = False
    Private IsTop As Boolean = False
    Private IsRight As Boolean = False
    Private IsBottom As Boolean = False
    ''' <summary>
    ''' Last whole-pixel delta of a resize, subtracted for right and bottom edges. Reset to zero on
    ''' each mouse down.
    ''' </summary>
    Private OldHorizontalChange As Double = 0
    Private OldVerticalChange As Double = 0
    Private ParentCanvas As Canvas
    Private ListBoxItem As ListBoxItem
    Private ListBox As ListBox
    ''' <summary>
    ''' True from mouse down to mouse up. While it is set, hovering no longer changes the edge flags
    ''' or the cursor.
    ''' </summary>
    Private IsDrugStarted As Boolean = False
    ''' <summary>
    ''' Set once a non-zero delta arrives, which tells mouse up that the gesture was a drag and not
    ''' a click.
    ''' </summary>
    Private IsDraged As Boolean = False
#End Region

#Region "DependencyProperty"
    ''' <summary>
    ''' リサイズ可能な枠のサイズを設定
    ''' ※実際のオブジェクトの外側に配置される
    ''' </summary>
    Public Shared ReadOnly ResizeEdgeProperty As DependencyProperty = DependencyProperty.Register("ResizeEdge", GetType(Integer), GetType(DragableThumbBehavior), New PropertyMetadata(5))

    ''' <summary>
    ''' リサイズ可能な枠のサイズを設定
    ''' ※実際のオブジェクトの外側に配置される
    ''' </summary>
    Public Property ResizeEdge As Integer
        Get
            Return CType(GetValue(ResizeEdgeProperty), Integer)
        End Get
        Set(value As Integer)
            SetValue(ResizeEdgeProperty, value)
        End Set
    End Property
    ''' <summary>
    ''' 最小サイズ((ResizeEdge * 2) + ResizeEdge)
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private ReadOnly Property MinSize As Integer
        Get
            If Not _MinSize.HasValue Then
                ' Three times ResizeEdge. With the default of 5, a part cannot shrink below 15 by
                ' 15.
                _MinSize = (ResizeEdge * 2) + ResizeEdge
            End If
            Return _MinSize.Value
        End Get
    End Property
#End Region

#Region "DragableObjectにアタッチ・デタッチ"
    ''' <summary>
    ''' DragableObjectにアタッチ
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        AddHandler Me.AssociatedObject.DragDelta, AddressOf Thumb_DragDelta
        AddHandler Me.AssociatedObject.MouseMove, AddressOf Thumb_MouseMove
        AddHandler Me.AssociatedObject.PreviewMouseLeftButtonDown, AddressOf Thumb_PreviewMouseLeftButtonDown
        AddHandler Me.AssociatedObject.PreviewMouseLeftButtonUp, AddressOf Thumb_PreviewMouseLeftButtonUp
        ' Looked up once here. Every later drag and selection change uses these ancestors
        ' directly.
        ParentCanvas = Me.AssociatedObject.TryFindParent(Of Canvas)()
        ListBoxItem = Me.AssociatedObject.TryFindParent(Of ListBoxItem)()
        ListBox = Me.AssociatedObject.TryFindParent(Of ListBox)()
    End Sub

    ''' <summary>
    ''' DragableObjectからデタッチ
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overrides Sub OnDetaching()
        MyBase.OnDetaching()
        RemoveHandler Me.AssociatedObject.DragDelta, AddressOf Thumb_DragDelta
        RemoveHandler Me.AssociatedObject.MouseMove, AddressOf Thumb_MouseMove
        RemoveHandler Me.AssociatedObject.PreviewMouseLeftButtonDown, AddressOf Thumb_PreviewMouseLeftButtonDown
        RemoveHandler Me.AssociatedObject.PreviewMouseLeftButtonUp, AddressOf Thumb_PreviewMouseLeftButtonUp
        ParentCanvas = Nothing
        ListBoxItem = Nothing
        ListBox = Nothing
    End Sub
#End Region

#Region "Thumb_DragDelta"
    ''' <summary>
    ''' Thumb_DragDelta
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Thumb_DragDelta(sender As Object, e As DragDeltaEventArgs)
        ' Deltas are floored to whole pixels, so 0.4 becomes 0 and is ignored unless it differs
        ' from the saved resize delta, while -0.4 becomes -1.
        Dim dragX = Math.Floor(e.HorizontalChange)
        Dim dragY = Math.Floor(e.VerticalChange)
        If dragX <> 0 OrElse dragY <> 0 OrElse dragX <> OldHorizontalChange OrElse dragY <> OldVerticalChange Then
            ' Dragging an unselected part selects it first, through the same Ctrl/Shift rules as a
            ' click, so the loop below moves the intended group.
            If Not ListBoxItem.IsSelected Then
                '未選択の場合選択状態に変更
                ChangeSelected()
            End If

            Me.IsDraged = True
            Dim dragableDataContext = TryCast(Me.AssociatedObject.DataContext, IDragableObject)
            If Not IsNothing(dragableDataContext) Then
                'この部品の処理
                Drug(dragableDataContext, e)

                '選択されている部品の処理
                For Each selectedItem In Me.ListBox.SelectedItems
                    ' Every other selected item gets the same delta and edge flags, so the group
                    ' moves or resizes together. Each item is clamped on its own, and the dragged
                    ' item is skipped because it was handled above.
                    If Not selectedItem.Equals(Me.AssociatedObject.DataContext) Then
                        Drug(selectedItem, e)
                    End If
                Next

                'Resize判定
                If IsLeft OrElse IsTop OrElse IsRight OrElse IsBottom Then
                    ' During a right or bottom resize the thumb's origin stays put, so Thumb
                    ' reports the total offset since mouse down. Saving it after all items are
                    ' processed lets Drug apply only the new part next time. For example, deltas 3
                    ' then 5 widen the part by 3 and then by 2.
                    OldHorizontalChange = dragX
                    OldVerticalChange = dragY
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Applies one delta to one part. It reads the part's current geometry, clamps it to the parent
    ''' canvas and MinSize, and writes the results back as integers.
    ''' </summary>
    Private Sub Drug(dragableDataContext As IDragableObject, e As DragDeltaEventArgs)
        Dim dragX = Math.Floor(e.HorizontalChange)
        Dim dragY = Math.Floor(e.VerticalChange)

        '開始時点の部品サイズ・位置情報
        Dim orgheight = dragableDataContext.Height
        Dim orgWidth = dragableDataContext.Width
        Dim orgTop = dragableDataContext.Top
        Dim orgLeft = dragableDataContext.Left

        '親の領域
        Dim parentWidth = ParentCanvas.Width
        Dim parentHeight = ParentCanvas.Height

        Dim angleOffsetV As Double = 0
        Dim angleOffsetH As Double = 0
        ' Any non-zero angle widens every canvas bound by half the part's size. With Height 40,
        ' Top may go as low as -20.
        If dragableDataContext.Angle <> 0 Then
            angleOffsetV = orgheight / 2
            angleOffsetH = orgWidth / 2
        End If

        If Not IsLeft AndAlso Not IsTop AndAlso Not IsRight AndAlso Not IsBottom Then
            'Move
            orgTop += dragY
            orgLeft += dragX

            ' A move keeps Top within -offset and parentHeight - height + offset. For example,
            ' with canvas 300, height 50, no rotation and Top 260 after the move, Top becomes 250.
            Dim calcBottom = parentHeight - orgheight + angleOffsetV
            Dim calcRight = parentWidth - orgWidth + angleOffsetH

            orgTop = If(orgTop < -angleOffsetV, -angleOffsetV, If(calcBottom < orgTop, calcBottom, orgTop))
            orgLeft = If(orgLeft < -angleOffsetH, -angleOffsetH, If(calcRight < orgLeft, calcRight, orgLeft))

            dragableDataContext.Top = CInt(orgTop)
            dragableDataContext.Left = CInt(orgLeft)
        Else
            'Resize
            Dim topCalcHeight As Double = 0
            Dim leftCalcWidth As Double = 0
            Dim topCalcTop As Double = 0
            Dim leftCalcLeft As Double = 0

            'Resize計算対象を取得
            If IsLeft Then
                ' A left-edge drag grows the width as the edge moves left. leftCalcWidth is the
                ' right edge, and leftCalcLeft is the furthest right Left may go while keeping
                ' MinSize. For example, Left 100, Width 80 and dragX 10 give Width 70, Left 110
                ' and a limit of 165.
                orgWidth += dragX * -1
                orgLeft += dragX
                leftCalcWidth = orgWidth + orgLeft
                leftCalcLeft = orgLeft + orgWidth - Me.MinSize
            End If
            If IsTop Then
                orgheight += dragY * -1
                orgTop += dragY
                topCalcHeight = orgheight + orgTop
                topCalcTop = orgTop + orgheight - Me.MinSize
            End If

            ' Right and bottom subtract the previous delta because their deltas add up over the
            ' gesture. Their caps are the space left up to the canvas edge, and their position
            ' limits equal the current position, so Left and Top stay unchanged.
            If IsRight Then
                orgWidth += dragX - Me.OldHorizontalChange
                leftCalcWidth = parentWidth - orgLeft
                leftCalcLeft = orgLeft
            End If
            If IsBottom Then
                orgheight += dragY - Me.OldVerticalChange
                topCalcHeight = parentHeight - orgTop
                topCalcTop = orgTop
            End If

            '高さ幅の計算
            If IsTop OrElse IsBottom Then
                orgheight = If(topCalcHeight + angleOffsetV < orgheight, topCalcHeight + angleOffsetV, orgheight)
            End If
            If IsLeft OrElse IsRight Then
                ' Width is capped at the cap plus the angle offset. For example, after a left drag
                ' to Left -10 with Width 190 and a right edge at 180, Width becomes 180 and Left
                ' is clamped to 0 below.
                orgWidth = If(leftCalcWidth + angleOffsetH < orgWidth, leftCalcWidth + angleOffsetH, orgWidth)
            End If

            '最小サイズチェック
            orgheight = If(orgheight < Me.MinSize, Me.MinSize, orgheight)
            orgWidth = If(orgWidth < Me.MinSize, Me.MinSize, orgWidth)
            '位置の計算。しきい値を考慮。
            If IsTop OrElse IsBottom Then
                ' Top stays at or above -offset. For a top resize it stays no lower than
                ' topCalcTop, which was worked out before the MinSize clamp, so shrinking past the
                ' minimum pins the bottom edge instead of pushing it down.
                orgTop = If(orgTop < -angleOffsetV, -angleOffsetV, If(topCalcTop < orgTop, topCalcTop, orgTop))
            End If
            If IsLeft OrElse IsRight Then
                orgLeft = If(orgLeft < -angleOffsetH, -angleOffsetH, If(leftCalcLeft < orgLeft, leftCalcLeft, orgLeft))
            End If
            ' CInt rounds half to even. The only fractional values come from halving an odd size
            ' for the angle offset.
            dragableDataContext.Top = CInt(orgTop)
            dragableDataContext.Left = CInt(orgLeft)
            dragableDataContext.Width = CInt(orgWidth)
            dragableDataContext.Height = CInt(orgheight)
        End If
    End Sub
#End Region

#Region "Thumb_MouseMove"
    Private Sub Thumb_MouseMove(sender As Object, e As MouseEventArgs)
        ' Runs only when no gesture is under way, so the flags chosen on hover stay fixed for the
        ' whole drag even if the pointer leaves the edge zone.
        If Not Me.IsDrugStarted Then
            Dim position As Point = e.GetPosition(Me.AssociatedObject)

            ' Each zone is ResizeEdge wide, inside the thumb's own Width and Height. Corners are
            ' tested before sides so a corner point resizes diagonally. For example, with
            ' ResizeEdge 5 on a 100 by 60 thumb, point (97, 58) counts as Bottom Right.
            If (position.X < Me.ResizeEdge AndAlso position.Y < Me.ResizeEdge) Then
                'Top Left
                Me.AssociatedObject.Cursor = Cursors.SizeNWSE
                IsLeft = True
                IsTop = True
                IsRight = False
                IsBottom = False
            ElseIf ((MyBase.AssociatedObject.Height - Me.ResizeEdge < position.Y AndAlso MyBase.AssociatedObject.Width - Me.ResizeEdge < position.X)) Then
                'Bottom Right
                Me.AssociatedObject.Cursor = Cursors.SizeNWSE
                IsLeft = False
                IsTop = False
                IsRight = True
                IsBottom = True
            ElseIf (position.X < Me.ResizeEdge AndAlso MyBase.AssociatedObject.Height - Me.ResizeEdge < position.Y) Then
                'Bottom Left
                Me.AssociatedObject.Cursor = Cursors.SizeNESW
                IsLeft = True
                IsTop = False
                IsRight = False
                IsBottom = True
            ElseIf (position.Y < Me.ResizeEdge AndAlso MyBase.AssociatedObject.Width - Me.ResizeEdge < position.X) Then
                'Top Right
                Me.AssociatedObject.Cursor = Cursors.SizeNESW
                IsLeft = False
                IsTop = True
                IsRight = True
                IsBottom = False
            ElseIf (position.X < Me.ResizeEdge) Then
                'Left
                Me.AssociatedObject.Cursor = Cursors.SizeWE
                IsLeft = True
                IsTop = False
                IsRight = False
                IsBottom = False
            ElseIf (position.Y < Me.ResizeEdge) Then
                'Top
                Me.AssociatedObject.Cursor = Cursors.SizeNS
                IsLeft = False
                IsTop = True
                IsRight = False
                IsBottom = False
            ElseIf (MyBase.AssociatedObject.Width - Me.ResizeEdge < position.X) Then
                'Right
                Me.AssociatedObject.Cursor = Cursors.SizeWE
                IsLeft = False
                IsTop = False
                IsRight = True
                IsBottom = False
            ElseIf (MyBase.AssociatedObject.Height - Me.ResizeEdge < position.Y) Then
                'Bottom
                Me.AssociatedObject.Cursor = Cursors.SizeNS
                IsLeft = False
                IsTop = False
                IsRight = False
                IsBottom = True
            Else
                'Drug
                Me.IsLeft = False
                Me.IsTop = False
                Me.IsRight = False
                Me.IsBottom = False
                Me.AssociatedObject.Cursor = Cursors.ScrollAll
            End If
        End If
    End Sub
#End Region

#Region "Thumb_MouseLeftButton"
    Private Sub Thumb_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        IsDrugStarted = True
        ' Reset so a new right or bottom resize does not subtract the last delta of the previous
        ' gesture.
        Me.OldHorizontalChange = 0
        Me.OldVerticalChange = 0
    End Sub

    Private Sub Thumb_PreviewMouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        ' A press and release with no non-zero delta counts as a click and toggles selection.
        If Not IsDraged Then
            '選択状態の変更
            ChangeSelected()
        End If
        IsDraged = False
        IsDrugStarted = False
    End Sub

#Region "private"
    Private Sub ChangeSelected()
        ' The test is an exact match. Ctrl alone or Shift alone toggles only this item. With
        ' neither, with both, or with other modifiers, the other selections are cleared first.
        If Keyboard.Modifiers = ModifierKeys.Control OrElse Keyboard.Modifiers = ModifierKeys.Shift Then
            ListBoxItem.IsSelected = Not ListBoxItem.IsSelected
        Else
            ' Clearing SelectedItem clears every selection, this item's included, so the toggle
            ' that follows always leaves this item selected on its own.
            ListBox.SelectedItem = Nothing
            ListBoxItem.IsSelected = Not ListBoxItem.IsSelected
        End If
    End Sub
#End Region
#End Region
End Class
End Namespace
