' Exposes a text item's settings as setting view models, each created on first read, and turns
' them into a WPF element for the designer canvas. Each setting property wraps the matching
' setting on the shared ViewContents model and is given the same PropertyChangeAction the
' constructor received. CreateFrameworkElement builds a Border holding a TextBlock. Placement,
' rotation, visibility and the blink and rotate animations come from the base class's
' SetBaseValue. The text styling comes from one-way bindings to each setting's DefaultValue.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Media
Imports GARMETRO.Data
Imports Models
Imports Models.Contents
Imports Livet.Messaging.Windows
Imports System.Windows.Media.Animation
Imports Livet.Messaging.IO
Imports Microsoft.Win32

Namespace ViewModels
Public Class TextViewContentsViewModel
    Inherits ViewContentsViewModelBase

    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub

    ''' <summary>
    ''' Built on first read and then cached, so callers always get the same list and the same
    ''' setting instances that the element bindings reach through their property paths. The order
    ''' here is the order callers enumerate the settings in. VisibilityBindSetting and
    ''' BlinkAnimationBindSetting are inherited from the base class.
    ''' </summary>
    Private _BindSettings As List(Of IBindSettingViewModel)
    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            If IsNothing(_BindSettings) Then
                _BindSettings = New List(Of IBindSettingViewModel) From {
                    TextBindSetting,
                    DisplayFormatBindSetting,
                    FontSizeBindSetting,
                    ForegroundBindSetting,
                    FontFamilyBindSetting,
                    FontStyleBindSetting,
                    FontWeightBindSetting,
                    TextHorizontalAlignmentBindSetting,
                    TextVerticalAlignmentBindSetting,
                    VisibilityBindSetting,
                    IsTextWrapBindSetting,
                    BlinkAnimationBindSetting,
                    MoveAnimationBindSetting
                }
            End If
            Return _BindSettings
        End Get
    End Property

    Private _TextBindSetting As BindSettingViewModel(Of String)
    Public ReadOnly Property TextBindSetting As BindSettingViewModel(Of String)
        Get
            If IsNothing(_TextBindSetting) Then
                ' Each getter follows the same pattern: on first access it creates the view model
                ' from the model's setting of the same kind, and afterwards it returns the cached
                ' instance. The last argument is Nothing here, whereas the base class's blink and
                ' rotate settings pass their animation action lists.
                _TextBindSetting = New BindSettingViewModel(Of String)(My.Resources.Text, ViewContents.TextBindSetting, PropertyChangeAction, Nothing)
            End If
            Return _TextBindSetting
        End Get
    End Property

    Private _FontSizeBindSetting As ValueBindSettingViewModel(Of Double)
    Public ReadOnly Property FontSizeBindSetting As ValueBindSettingViewModel(Of Double)
        Get
            If IsNothing(_FontSizeBindSetting) Then
                ' ValueBindSettingViewModel takes no fourth argument, only the label, the model
                ' setting and the change callback.
                _FontSizeBindSetting = New ValueBindSettingViewModel(Of Double)(My.Resources.FontSize, ViewContents.FontSizeBindSetting, PropertyChangeAction)
            End If
            Return _FontSizeBindSetting
        End Get
    End Property

    Private _ForegroundBindSetting As BindSettingViewModel(Of Color)
    Public ReadOnly Property ForegroundBindSetting As BindSettingViewModel(Of Color)
        Get
            If IsNothing(_ForegroundBindSetting) Then
                _ForegroundBindSetting = New BindSettingViewModel(Of Color)(My.Resources.FontColor, ViewContents.ForegroundBindSetting, PropertyChangeAction, Nothing)
            End If
            Return _ForegroundBindSetting
        End Get
    End Property

    Private _FontFamilyBindSetting As ValueBindSettingViewModel(Of FontFamily)
    Public ReadOnly Property FontFamilyBindSetting As ValueBindSettingViewModel(Of FontFamily)
        Get
            If IsNothing(_FontFamilyBindSetting) Then
                _FontFamilyBindSetting = New ValueBindSettingViewModel(Of FontFamily)(My.Resources.FontFamily, ViewContents.FontFamilyBindSetting, PropertyChangeAction)
            End If
            Return _FontFamilyBindSetting
        End Get
    End Property

    Private _FontStyleBindSetting As ValueBindSettingViewModel(Of FontStyle)
    Public ReadOnly Property FontStyleBindSetting As ValueBindSettingViewModel(Of FontStyle)
        Get
            If IsNothing(_FontStyleBindSetting) Then
                _FontStyleBindSetting = New ValueBindSettingViewModel(Of FontStyle)(My.Resources.FontStyle, ViewContents.FontStyleBindSetting, PropertyChangeAction)
            End If
            Return _FontStyleBindSetting
        End Get
    End Property

    Private _FontWeightBindSetting As ValueBindSettingViewModel(Of FontWeight)
    Public ReadOnly Property FontWeightBindSetting As ValueBindSettingViewModel(Of FontWeight)
        Get
            If IsNothing(_FontWeightBindSetting) Then
                _FontWeightBindSetting = New ValueBindSettingViewModel(Of FontWeight)(My.Resources.FontWeight, ViewContents.FontWeightBindSetting, PropertyChangeAction)
            End If
            Return _FontWeightBindSetting
        End Get
    End Property

    Private _TextHorizontalAlignmentBindSetting As ValueBindSettingViewModel(Of TextAlignment)
    Public ReadOnly Property TextHorizontalAlignmentBindSetting As ValueBindSettingViewModel(Of TextAlignment)
        Get
            If IsNothing(_TextHorizontalAlignmentBindSetting) Then
                ' The horizontal setting wraps the model's TextAlignmentBindSetting, and its
                ' TextAlignment type is what TextBlock.TextAlignment takes in
                ' CreateFrameworkElement.
                _TextHorizontalAlignmentBindSetting = New ValueBindSettingViewModel(Of TextAlignment)(My.Resources.TextAlignment, ViewContents.TextAlignmentBindSetting, PropertyChangeAction)
            End If
            Return _TextHorizontalAlignmentBindSetting
        End Get
    End Property

    Private _TextVerticalAlignmentBindSetting As ValueBindSettingViewModel(Of VerticalAlignment)
    Public ReadOnly Property TextVerticalAlignmentBindSetting As ValueBindSettingViewModel(Of VerticalAlignment)
        Get
            If IsNothing(_TextVerticalAlignmentBindSetting) Then
                ' This is a FrameworkElement VerticalAlignment. It positions the TextBlock itself
                ' inside the Border rather than the lines of text within it.
                _TextVerticalAlignmentBindSetting = New ValueBindSettingViewModel(Of VerticalAlignment)(My.Resources.VerticalAlignment, ViewContents.VerticalAlignmentBindSetting, PropertyChangeAction)
            End If
            Return _TextVerticalAlignmentBindSetting
        End Get
    End Property

    Private _DisplayFormatBindSetting As DisplayFormatBindSettingViewModel
    Public ReadOnly Property DisplayFormatBindSetting As DisplayFormatBindSettingViewModel
        Get
            If IsNothing(_DisplayFormatBindSetting) Then
                ' The display-format setting has its own view model type. Its DefaultValue is the
                ' second input of the text MultiBinding below.
                _DisplayFormatBindSetting = New DisplayFormatBindSettingViewModel(My.Resources.DisplayFormat, ViewContents.DisplayFormatBindSetting, PropertyChangeAction)
            End If
            Return _DisplayFormatBindSetting
        End Get
    End Property

    Private _MoveAnimationBindSetting As BindSettingViewModel(Of MoveAnimationTypes)
    Public ReadOnly Property MoveAnimationBindSetting As BindSettingViewModel(Of MoveAnimationTypes)
        Get
            If IsNothing(_MoveAnimationBindSetting) Then
                _MoveAnimationBindSetting = New BindSettingViewModel(Of MoveAnimationTypes)(My.Resources.MoveAnimation, ViewContents.MoveAnimationBindSetting, PropertyChangeAction, Nothing)
            End If
            Return _MoveAnimationBindSetting
        End Get
    End Property

    Private _IsTextWrapBindSetting As ValueBindSettingViewModel(Of Boolean)
    Public ReadOnly Property IsTextWrapBindSetting As ValueBindSettingViewModel(Of Boolean)
        Get
            If IsNothing(_IsTextWrapBindSetting) Then
                _IsTextWrapBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.TextWrap, ViewContents.IsTextWrapBindSetting, PropertyChangeAction)
            End If
            Return _IsTextWrapBindSetting
        End Get
    End Property

    ''' <summary>
    ''' Builds a new element tree on every call, with nothing cached. Because SetBaseValue runs for
    ''' both the Border and the TextBlock, each call adds two rotate actions and two blink actions
    ''' to the base class's lists.
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Dim b = New Border()
        ' The Border gets the full base treatment: fixed Width and Height from the model, Canvas
        ' position, z-order, rotation about its centre bound to Angle, the visibility binding and
        ' both animations.
        SetBaseValue(b)
        b.SetValue(FrameworkElement.DataContextProperty, Me)

        Dim t = New TextBlock()
        ' Passing False leaves the TextBlock without a fixed size, so it lays out inside the
        ' Border. It still receives the rotation, the visibility binding and the animation
        ' registrations from SetBaseValue.
        SetBaseValue(t, False)

        ' The shown text depends on two sources, the raw text and the display format. The
        ' MultiBinding therefore hands both values to DisplayFormatConverter in the order they are
        ' added, and a change to either one re-runs the converter.
        Dim mb = New MultiBinding With {
            .Converter = New DisplayFormatConverter()
        }
        mb.Bindings.Add(New Binding() With {
                .Path = New PropertyPath("TextBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
        })
        mb.Bindings.Add(New Binding() With {
                .Path = New PropertyPath("DisplayFormatBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
        })
        mb.NotifyOnSourceUpdated = True
        ' The DataContext is set on the TextBlock itself, so all of its path bindings resolve
        ' against this view model whatever the Border inherits. This includes the Angle and
        ' visibility bindings that SetBaseValue created before this line.
        t.SetValue(FrameworkElement.DataContextProperty, Me)
        t.SetBinding(TextBlock.TextProperty, mb)

        ' Every styling binding is OneWay: the element only reflects each setting's DefaultValue
        ' and never writes back to it.
        t.SetBinding(TextBlock.FontSizeProperty, New Binding() With {
                .Path = New PropertyPath("FontSizeBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
                })
        ' Foreground takes a Brush while the setting holds a Color, so ColorToBrushConverter
        ' bridges the two types.
        t.SetBinding(TextBlock.ForegroundProperty, New Binding() With {
                .Path = New PropertyPath("ForegroundBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay,
                .Converter = New ColorToBrushConverter()
                })
        t.SetBinding(TextBlock.FontFamilyProperty, New Binding() With {
                .Path = New PropertyPath("FontFamilyBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
                })
        t.SetBinding(TextBlock.FontStyleProperty, New Binding() With {
                .Path = New PropertyPath("FontStyleBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
                })
        t.SetBinding(TextBlock.FontWeightProperty, New Binding() With {
                .Path = New PropertyPath("FontWeightBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
                })
        t.SetBinding(TextBlock.TextAlignmentProperty, New Binding() With {
                .Path = New PropertyPath("TextHorizontalAlignmentBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
                })
        t.SetBinding(TextBlock.VerticalAlignmentProperty, New Binding() With {
                .Path = New PropertyPath("TextVerticalAlignmentBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay
                })
        ' TextWrapping is an enum, not a Boolean, so TextWrappingConverter maps the on/off setting
        ' onto it.
        t.SetBinding(TextBlock.TextWrappingProperty, New Binding() With {
                .Path = New PropertyPath("IsTextWrapBindSetting.DefaultValue"),
                .Mode = BindingMode.OneWay,
                .Converter = New TextWrappingConverter()
                })

        ' The Border is what the caller places on the canvas; the TextBlock exists only as its
        ' child.
        b.Child = t
        Return b
    End Function
End Class
End Namespace
