' Supplies the editor view model for a rectangle part. It covers fill and stroke colors, stroke
' thickness, corner radius, visibility and two animations, each wrapped once and cached, and it
' builds a Rectangle preview bound one way to those wrappers. BindSettings holds the same
' instances the preview reads, so an edit made through that list shows in the preview.
Imports System.Windows
Imports System.Windows.Data
Imports GARMETRO.Data
Imports GARMETRO.My.Resources
Imports Models

Namespace ViewModels
Public Class RectangleViewContentsViewModel
    Inherits ViewContentsViewModelBase

    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub

    Private _BindSettings As List(Of IBindSettingViewModel)
    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            ' The list is built on the first read and reused. VisibilityBindSetting and the
            ' animation settings come from ViewContentsViewModelBase.
            If IsNothing(_BindSettings) Then
                _BindSettings = New List(Of IBindSettingViewModel)
                _BindSettings.Add(FillBindSetting)
                _BindSettings.Add(StrokeBindSetting)
                _BindSettings.Add(StrokeThicknessBindSetting)
                _BindSettings.Add(RadiusBindSetting)
                _BindSettings.Add(VisibilityBindSetting)
                _BindSettings.Add(RotateAnimationBindSetting)
                _BindSettings.Add(BlinkAnimationBindSetting)
            End If
            Return _BindSettings
        End Get
    End Property

    ''' <summary>
    ''' Both color settings use BindSettingViewModel with Nothing as the last constructor argument.
    ''' They hold a Media.Color, which the preview converts to a brush.
    ''' </summary>
    Private _FillBindSetting As BindSettingViewModel(Of Media.Color)
    Public ReadOnly Property FillBindSetting As BindSettingViewModel(Of Media.Color)
        Get
            If IsNothing(_FillBindSetting) Then _FillBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.Fill, ViewContents.FillBindSetting, PropertyChangeAction, Nothing)
            Return _FillBindSetting
        End Get
    End Property

    Private _StrokeBindSetting As BindSettingViewModel(Of Media.Color)
    Public ReadOnly Property StrokeBindSetting As BindSettingViewModel(Of Media.Color)
        Get
            If IsNothing(_StrokeBindSetting) Then _StrokeBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.Stroke, ViewContents.StrokeBindSetting, PropertyChangeAction, Nothing)
            Return _StrokeBindSetting
        End Get
    End Property

    ''' <summary>
    ''' A thickness of 0 makes the stroke invisible even when a stroke color is set.
    ''' </summary>
    Private _StrokeThicknessBindSetting As ValueBindSettingViewModel(Of Double)
    Public ReadOnly Property StrokeThicknessBindSetting As ValueBindSettingViewModel(Of Double)
        Get
            If IsNothing(_StrokeThicknessBindSetting) Then _StrokeThicknessBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.Resources.StrokeThickness, ViewContents.StrokeThicknessBindSetting, PropertyChangeAction)
            Return _StrokeThicknessBindSetting
        End Get
    End Property

    ''' <summary>
    ''' This single radius drives both corner axes in the preview.
    ''' </summary>
    Private _RadiusBindSetting As ValueBindSettingViewModel(Of Double)
    Public ReadOnly Property RadiusBindSetting As ValueBindSettingViewModel(Of Double)
        Get
            If IsNothing(_RadiusBindSetting) Then _RadiusBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.Resources.Radius, ViewContents.RadiusBindSetting, PropertyChangeAction)
            Return _RadiusBindSetting
        End Get
    End Property


    ''' <summary>
    ''' Builds a new Rectangle on each call. Setting DataContext to this view model is what lets the
    ''' relative binding paths below resolve.
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement

        Dim Rectangle = New System.Windows.Shapes.Rectangle()
        SetBaseValue(Rectangle, True)

        Rectangle.SetValue(FrameworkElement.DataContextProperty, Me)

        ' Fill and Stroke expect brushes, so each stored Color passes through
        ' ColorToBrushConverter.
        Rectangle.SetBinding(System.Windows.Shapes.Rectangle.FillProperty, New Binding() With {.Path = New PropertyPath("FillBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New ColorToBrushConverter()})
        Rectangle.SetBinding(System.Windows.Shapes.Rectangle.StrokeProperty, New Binding() With {.Path = New PropertyPath("StrokeBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New ColorToBrushConverter()})
        Rectangle.SetBinding(System.Windows.Shapes.Rectangle.StrokeThicknessProperty, New Binding() With {.Path = New PropertyPath("StrokeThicknessBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        ' RadiusX and RadiusY share one setting, so the corners are always circular. A radius of 8
        ' rounds each corner with an 8 by 8 arc, and 0 gives square corners.
        Rectangle.SetBinding(System.Windows.Shapes.Rectangle.RadiusXProperty, New Binding() With {.Path = New PropertyPath("RadiusBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        Rectangle.SetBinding(System.Windows.Shapes.Rectangle.RadiusYProperty, New Binding() With {.Path = New PropertyPath("RadiusBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})

        Return Rectangle


    End Function

End Class
End Namespace
