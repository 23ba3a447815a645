' Lets the arrow keys nudge canvas items shown as ListBoxItems. A key moves the focused item and
' every other selected item by one unit, kept inside the parent Canvas. Setting the IsAttached
' attached property to True adds one instance of the behavior to the item's Behaviors collection,
' and False removes it, so it can be applied from a style. Data items must implement
' IDragableObject, whose Left, Top, Width and Height are read and written.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity
Imports GARMETRO.Extensions

Namespace Interactivity
    Public Class MoveListBoxItemKeyDownBehavior
        Inherits Behavior(Of ListBoxItem)

        Private ParentCanvas As Canvas
        Private ListBox As ListBox

        Public Shared Function GetIsAttached(ByVal o As DependencyObject) As Boolean
            Return CType(o.GetValue(IsAttachedProperty), Boolean)
        End Function

        Public Shared Sub SetIsAttached(ByVal o As DependencyObject, ByVal value As Boolean)
            o.SetValue(IsAttachedProperty, value)
        End Sub

        Public Shared IsAttachedProperty As DependencyProperty = DependencyProperty.RegisterAttached("IsAttached", GetType(Boolean), GetType(MoveListBoxItemKeyDownBehavior), New FrameworkPropertyMetadata(False, AddressOf OnIsAttachedChanged))

        Private Shared Sub OnIsAttachedChanged(ByVal o As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
            Dim element = TryCast(o, UIElement)
            If element IsNot Nothing Then
                Dim collection = System.Windows.Interactivity.Interaction.GetBehaviors(element)
                ' Matches the exact type, so setting True again never adds a second instance.
                Dim an = TryCast(collection.FirstOrDefault(Function(b) b.GetType() Is GetType(MoveListBoxItemKeyDownBehavior)), MoveListBoxItemKeyDownBehavior)
                If CBool(e.NewValue) = False Then
                    If an IsNot Nothing Then
                        collection.Remove(an)
                    End If
                ElseIf CBool(e.NewValue) Then
                    If an Is Nothing Then
                        collection.Add(New MoveListBoxItemKeyDownBehavior())
                    End If
                End If
            End If
        End Sub

        Protected Overrides Sub OnAttached()
            MyBase.OnAttached()
            AddHandler AssociatedObject.KeyDown, AddressOf Me.ListBox_KeyDown
            ' The Canvas and ListBox are looked up once on attach, so the item must already sit
            ' inside both for KeyDown to use them.
            ParentCanvas = AssociatedObject.TryFindParent(Of Canvas)
            ListBox = AssociatedObject.TryFindParent(Of ListBox)
        End Sub

        Protected Overrides Sub OnDetaching()
            MyBase.OnDetaching()
            RemoveHandler AssociatedObject.KeyDown, AddressOf Me.ListBox_KeyDown
        End Sub

        Private Sub ListBox_KeyDown(sender As Object, e As KeyEventArgs)
            ' The focused item moves first; the Equals check in the loop keeps it from moving
            ' twice when it is also selected.
            Move(CType(AssociatedObject.DataContext, IDragableObject), e)

            For Each sobj In ListBox.SelectedItems
                If sobj.Equals(AssociatedObject.DataContext) Then Continue For
                Move(CType(sobj, IDragableObject), e)
            Next
        End Sub

        Private Sub Move(ByVal dragableDataContext As IDragableObject, ByVal e As KeyEventArgs)
            ' Only arrow keys move anything; other keys are left unhandled for the rest of the
            ' control.
            If e.Key <> Key.Left AndAlso e.Key <> Key.Right AndAlso e.Key <> Key.Up AndAlso e.Key <> Key.Down Then Exit Sub

            e.Handled = True
            Dim xDiff As Integer = 0
            Dim yDiff As Integer = 0

            ' The step comes from every arrow held now, not only e.Key. Holding Up and Right gives
            ' xDiff 1 and yDiff -1, a diagonal move, while Left and Right together cancel out.
            If Keyboard.IsKeyDown(Key.Left) Then
                xDiff = xDiff - 1
            End If
            If Keyboard.IsKeyDown(Key.Right) Then
                xDiff = xDiff + 1
            End If
            If Keyboard.IsKeyDown(Key.Up) Then
                yDiff = yDiff - 1
            End If
            If Keyboard.IsKeyDown(Key.Down) Then
                yDiff = yDiff + 1
            End If

            Dim dragableHeight As Double = dragableDataContext.Height
            Dim dragableWidth As Double = dragableDataContext.Width
            Dim yValue As Double = dragableDataContext.Top + yDiff
            Dim xValue As Double = dragableDataContext.Left + xDiff

            Dim parentWidth = ParentCanvas.Width
            Dim maxHeight = ParentCanvas.Height - dragableHeight
            Dim maxWidth = parentWidth - dragableWidth

            ' Clamps to 0 through canvas size minus item size; with canvas width 800, item width
            ' 100 and Left 700, pressing Right gives 701, which becomes 700.
            yValue = If((yValue < 0), 0, If((maxHeight < yValue), maxHeight, yValue))
            xValue = If((xValue < 0), 0, If((maxWidth < xValue), maxWidth, xValue))

            ' CInt rounds to the nearest whole number, with halves going to even.
            dragableDataContext.Top = CInt(yValue)
            dragableDataContext.Left = CInt(xValue)
        End Sub

    End Class
End Namespace
