' Supplies the editor view model for an image part. It exposes stretch, opacity, visibility and
' animation settings, and it builds an Image preview bound to them. It also loads a picture chosen
' through a file dialog into the image source setting. That source setting is filled through
' FileOpenCommand rather than the BindSettings list: the command handler reads the file, stores
' its string form and raises change notifications so the preview reloads.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GARMETRO.Data
Imports GARMETRO.My.Resources
Imports Livet.Messaging.IO
Imports Livet.Commands
Imports Models
Imports System.ComponentModel

Namespace ViewModels
Public Class ImageViewContentsViewModel
    Inherits ViewContentsViewModelBase

    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub

    Private _BindSettings As List(Of IBindSettingViewModel)
    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            ' The list is built once and cached. The image source setting is deliberately absent
            ' from it.
            If IsNothing(_BindSettings) Then
                _BindSettings = New List(Of IBindSettingViewModel)
                _BindSettings.Add(ImageStretchBindSetting)
                _BindSettings.Add(OpacityBindSetting)
                _BindSettings.Add(VisibilityBindSetting)
                _BindSettings.Add(RotateAnimationBindSetting)
                _BindSettings.Add(BlinkAnimationBindSetting)
            End If
            Return _BindSettings
        End Get
    End Property

    Private _ImageStretchBindSetting As ValueBindSettingViewModel(Of Media.Stretch)
    Public ReadOnly Property ImageStretchBindSetting As ValueBindSettingViewModel(Of Media.Stretch)
        Get
            If IsNothing(_ImageStretchBindSetting) Then _ImageStretchBindSetting = New ValueBindSettingViewModel(Of Media.Stretch)(My.Resources.Resources.Stretch, ViewContents.ImageStretchBindSetting, PropertyChangeAction)
            Return _ImageStretchBindSetting
        End Get
    End Property


    ''' <summary>
    ''' The source is held as a String. FileOpen writes its DefaultValue.
    ''' </summary>
    Private _ImageSourceBindSetting As BindSettingViewModel(Of String)
    Public ReadOnly Property ImageSourceBindSetting As BindSettingViewModel(Of String)
        Get
            If IsNothing(_ImageSourceBindSetting) Then _ImageSourceBindSetting = New BindSettingViewModel(Of String)(My.Resources.Resources.Image, ViewContents.ImageSourceBindSetting, PropertyChangeAction, Nothing)
            Return _ImageSourceBindSetting
        End Get
    End Property

    Private _OpacityBindSetting As OpacityValueBindSettingViewModel(Of Double)
    Public ReadOnly Property OpacityBindSetting As OpacityValueBindSettingViewModel(Of Double)
        Get
            If IsNothing(_OpacityBindSetting) Then _OpacityBindSetting = New OpacityValueBindSettingViewModel(Of Double)(My.Resources.Resources.Opacity, ViewContents.OpacityBindSetting, PropertyChangeAction)
            Return _OpacityBindSetting
        End Get
    End Property

    Public Overrides Function CreateFrameworkElement() As FrameworkElement

        Dim Image = New Image()
        SetBaseValue(Image, True)

        Image.SetValue(FrameworkElement.DataContextProperty, Me)

        Image.SetBinding(Image.StretchProperty, New Binding() With {.Path = New PropertyPath("ImageStretchBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        ' Because the source is stored as a string, ImageConverter turns it into an image source
        ' for the Source binding. Stretch and Opacity values pass through unconverted.
        Image.SetBinding(Image.SourceProperty, New Binding() With {.Path = New PropertyPath("ImageSourceBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New ImageConverter()})
        Image.SetBinding(Image.OpacityProperty, New Binding() With {.Path = New PropertyPath("OpacityBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        ' BooleanToVisibilityConverter maps True to Visible and False to Collapsed, so a hidden
        ' image takes no layout space in the preview.
        Image.SetBinding(Image.VisibilityProperty, New Binding() With {.Path = New PropertyPath("VisibilityBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New BooleanToVisibilityConverter()})

        Return Image
    End Function


    Private _FileOpenCommand As ListenerCommand(Of OpeningFileSelectionMessage)
    ''' <summary>
    ''' ファイルオープン処理実行用コマンド
    ''' </summary>
    <Browsable(False)>
    Public Overrides ReadOnly Property FileOpenCommand As ListenerCommand(Of OpeningFileSelectionMessage)
        Get
            ' The command is created once and cached. It calls FileOpen with the selection message
            ' it receives.
            If _FileOpenCommand Is Nothing Then _FileOpenCommand = New ListenerCommand(Of OpeningFileSelectionMessage)(AddressOf FileOpen)

            Return _FileOpenCommand
        End Get
    End Property

    ''' <summary>
    ''' Response stays Nothing when no file was chosen, and then nothing changes. Only the first
    ''' selected path is used. ReadAllBytes loads the whole file into memory, and any read error
    ''' propagates out before the setting is touched.
    ''' </summary>
    Private Sub FileOpen(parameter As OpeningFileSelectionMessage)
        If Not IsNothing(parameter.Response) Then
            Dim BinData As Byte()
            BinData = System.IO.File.ReadAllBytes(parameter.Response(0))
            ' The order matters. The value is stored first, then PropertyChangeAction reports the
            ' edit. Raising change on ImageSourceBindSetting then makes the preview binding, whose
            ' path starts at that property, re-read DefaultValue.
            ImageSourceBindSetting.DefaultValue = BinData.ToBase64String()
            PropertyChangeAction.Invoke()
            RaisePropertyChanged("ImageSourceBindSetting")
        End If
    End Sub
End Class
End Namespace
