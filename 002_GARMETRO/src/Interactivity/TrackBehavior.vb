' Records where the mouse was, relative to a ContextMenu's placement target, when the menu opens,
' so menu commands can act at that point. Setting TrackOpenLocation to True on a ContextMenu
' subscribes the shared menu_Opened handler, and False unsubscribes it. The handler writes the
' point into the OpenLocation attached property, which stays (0,0) until the first opening.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Interactivity

Namespace Interactivity
Public Class TrackBehavior
      Inherits Behavior(Of ContextMenu)
    ''' <summary>
    ''' With a private constructor, the class is used only through its attached properties and
    ''' cannot be created as a behavior instance.
    ''' </summary>
    Private Sub New()
    End Sub
    ' Using a DependencyProperty as the backing store for TrackOpenLocation.  This enables animation, styling, binding, etc...

    Public Shared ReadOnly TrackOpenLocationProperty As DependencyProperty = DependencyProperty.RegisterAttached("TrackOpenLocation", GetType(Boolean), GetType(TrackBehavior),
    New UIPropertyMetadata(False, AddressOf OnTrackOpenLocationChanged))

    Public Shared Function GetTrackOpenLocation(ByVal item As ContextMenu) As Boolean
        Return CBool(item.GetValue(TrackOpenLocationProperty))
    End Function

    Public Shared Sub SetTrackOpenLocation(ByVal item As ContextMenu, ByVal value As Boolean)
        item.SetValue(TrackOpenLocationProperty, value)
    End Sub

    ' Using a DependencyProperty as the backing store for OpenLocation.  This enables animation, styling, binding, etc...
    Public Shared ReadOnly OpenLocationProperty As DependencyProperty = DependencyProperty.RegisterAttached("OpenLocation", GetType(Point), GetType(TrackBehavior),
    New UIPropertyMetadata(New Point))

    Public Shared Function GetOpenLocation(ByVal item As ContextMenu) As Point
        Return CType(item.GetValue(OpenLocationProperty), Point)
    End Function

    Public Shared Sub SetOpenLocation(ByVal item As ContextMenu, ByVal value As Point)
        item.SetValue(OpenLocationProperty, value)
    End Sub

    Private Shared Sub OnTrackOpenLocationChanged(ByVal dependencyObject As DependencyObject, ByVal e As DependencyPropertyChangedEventArgs)
        Dim menu As ContextMenu = TryCast(dependencyObject, ContextMenu)
        ' Targets that are not ContextMenus are ignored; because the handler is shared,
        ' RemoveHandler on False undoes exactly the earlier AddHandler.
        If menu IsNot Nothing AndAlso TypeOf e.NewValue Is Boolean Then
            If CBool(e.NewValue) = True Then
                AddHandler menu.Opened, AddressOf menu_Opened
            Else
                RemoveHandler menu.Opened, AddressOf menu_Opened
            End If
        End If
    End Sub

    Private Shared Sub menu_Opened(ByVal sender As Object, ByVal e As RoutedEventArgs)
        ' Keeps only Opened events this menu raised itself, not ones routed to it from another
        ' element.
        If sender Is e.OriginalSource Then
            Dim menu As ContextMenu = TryCast(e.OriginalSource, ContextMenu)
            If menu IsNot Nothing Then
                ' A right-click 40 px from the target's left edge and 25 px from its top stores
                ' (40, 25).
                SetOpenLocation(menu, Mouse.GetPosition(menu.PlacementTarget))
            End If
        End If
    End Sub
End Class
End Namespace
