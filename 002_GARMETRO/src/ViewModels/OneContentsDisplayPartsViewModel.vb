' Produces one canvas, sized to the part's width and height, that holds the framework element of
' each view content of the part and is rotated about its centre by the part's angle.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace ViewModels

Public Class OneContentsDisplayPartsViewModel
    Inherits DisplayPartsViewModel
    Sub New(viewParts As Models.ViewParts)
        MyBase.New(viewParts)
    End Sub

    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Dim canvas = New Canvas With {
            .Width = Width,
            .Height = Height,
            .HorizontalAlignment = HorizontalAlignment.Left,
            .VerticalAlignment = VerticalAlignment.Top
        }

        For Each content As DisplayContentsViewModelBase In ViewContents
            Dim elm As FrameworkElement = content.CreateFrameworkElement()
            ' An element can have only one logical parent, so an element still held by an earlier
            ' canvas is removed from it before being added here; that parent is cast as a Canvas.
            If Not IsNothing(elm.Parent) Then
                DirectCast(elm.Parent, Canvas).Children.Remove(elm)
            End If
            elm.SetBinding(FrameworkElement.WidthProperty, "Width")
            elm.SetBinding(FrameworkElement.HeightProperty, "Height")
            canvas.Children.Add(elm)
        Next

        Dim t As New RotateTransform With {
            .Angle = Angle
        }
        canvas.RenderTransformOrigin = New Point(0.5, 0.5)
        canvas.RenderTransform = t

        Return canvas
    End Function

End Class


End Namespace
