' Builds the on-screen canvas for one part. Each content except slides adds its own element, and
' the canvas is sized to the part and rotated about its centre by the part's Angle.
Imports Models

Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

Namespace ViewModels
Public Class OneContentsViewPartsViewModel
    Inherits ViewPartsViewModel

    Public Sub New(viewParts As ViewParts, propertyChangeAction As Action)
        MyBase.New(viewParts, propertyChangeAction)
    End Sub

    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Dim g = New Canvas()
        g.Width = Width
        g.Height = Height
        g.HorizontalAlignment = HorizontalAlignment.Left
        g.VerticalAlignment = VerticalAlignment.Top
        For Each viewContent In ViewContents
            Dim el = viewContent.CreateFrameworkElement()
            ' These bindings replace the fixed sizes that SetBaseValue wrote, so each element
            ' follows the Width and Height of whatever DataContext it resolves against.
            el.SetBinding(FrameworkElement.WidthProperty, "Width")
            el.SetBinding(FrameworkElement.HeightProperty, "Height")
            g.Children.Add(el)
        Next
        g.SetBinding(FrameworkElement.WidthProperty, "Width")
        g.SetBinding(FrameworkElement.HeightProperty, "Height")
        g.RenderTransform = New RotateTransform
        g.RenderTransformOrigin = New Point(0.5, 0.5)
        BindingOperations.SetBinding(g.RenderTransform, RotateTransform.AngleProperty, New Binding("Angle"))
        Return g
    End Function

End Class
End Namespace
