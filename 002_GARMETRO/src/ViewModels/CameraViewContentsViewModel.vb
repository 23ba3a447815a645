' Supplies the editor's bindable settings for a camera-view element and builds a gray WPF Border
' as its preview. Each setting view model is created on first read from the matching setting on
' the wrapped ViewContents and shares the owner's change callback. BindSettings exposes the eight
' settings declared here plus the inherited visibility setting in a fixed order. Only opacity
' reaches the preview, which shows no camera image.
Imports System.ComponentModel
Imports Livet

Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports System.Windows.Shapes
Imports System.Windows.Data
Imports System.Windows.Controls
Imports GARMETRO.Libs

Namespace ViewModels
    ''' <summary>
    ''' ビューコンテンツViewModel(カメラビュー画面用)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CameraViewContentsViewModel
        Inherits ViewContentsViewModelBase

        Public Sub New(viewContents As Models.ViewContents, propertyChangeAction As Action)
            MyBase.New(viewContents, propertyChangeAction)
        End Sub

        Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
            Get
                ' Built once on first read and cached. The add order, camera moniker first and
                ' visibility last, is the order callers enumerate and differs from the declaration
                ' order below.
                If IsNothing(_BindSettings) Then
                    _BindSettings = New List(Of IBindSettingViewModel)()
                    _BindSettings.Add(MonikerStringBindSetting)
                    _BindSettings.Add(IsNetworkdBindSetting)
                    _BindSettings.Add(UrlBindSetting)
                    _BindSettings.Add(IsDisplayControlPanelBindSetting)
                    _BindSettings.Add(UserBindSetting)
                    _BindSettings.Add(PasswordBindSetting)
                    _BindSettings.Add(ImageStretchBindSetting)
                    _BindSettings.Add(OpacityBindSetting)
                    ' VisibilityBindSetting is not declared in this class, so it is inherited from
                    ' ViewContentsViewModelBase.
                    _BindSettings.Add(VisibilityBindSetting)
                End If

                Return _BindSettings
            End Get
        End Property

        Private _BindSettings As List(Of IBindSettingViewModel)

        Public ReadOnly Property MonikerStringBindSetting As MonikerStringValueBindSettingViewModel(Of String)
            Get
                ' Uses MonikerStringValueBindSettingViewModel, labelled with the CameraView
                ' resource, over the model's MonikerStringBindSetting.
                If IsNothing(_MonikerStringBindSetting) Then _MonikerStringBindSetting = New MonikerStringValueBindSettingViewModel(Of String)(My.Resources.Resources.CameraView, ViewContents.MonikerStringBindSetting, PropertyChangeAction)
                Return _MonikerStringBindSetting
            End Get
        End Property
        Private _MonikerStringBindSetting As MonikerStringValueBindSettingViewModel(Of String)

        ''' <summary>
        ''' カメラURL
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property UrlBindSetting As ValueBindSettingViewModel(Of String)
            Get
                ' Like the other plain value settings here, a ValueBindSettingViewModel created on
                ' first read and cached; this one wraps the model's UrlBindSetting.
                If IsNothing(_UrlBindSetting) Then _UrlBindSetting = New ValueBindSettingViewModel(Of String)(My.Resources.Resources.NetworkCameraUrl, ViewContents.UrlBindSetting, PropertyChangeAction)
                Return _UrlBindSetting
            End Get
        End Property
        Private _UrlBindSetting As ValueBindSettingViewModel(Of String)

        ''' <summary>
        ''' カメラユーザーID
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property UserBindSetting As ValueBindSettingViewModel(Of String)
            Get
                ' User and password are separate string value settings wrapping UserBindSetting
                ' and PasswordBindSetting on the model.
                If IsNothing(_UserBindSetting) Then _UserBindSetting = New ValueBindSettingViewModel(Of String)(My.Resources.Resources.NetworkCameraUser, ViewContents.UserBindSetting, PropertyChangeAction)
                Return _UserBindSetting
            End Get
        End Property
        Private _UserBindSetting As ValueBindSettingViewModel(Of String)

        ''' <summary>
        ''' カメラパスワード
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property PasswordBindSetting As ValueBindSettingViewModel(Of String)
            Get
                If IsNothing(_PasswordBindSetting) Then _PasswordBindSetting = New ValueBindSettingViewModel(Of String)(My.Resources.Resources.NetworkCameraPassword, ViewContents.PasswordBindSetting, PropertyChangeAction)
                Return _PasswordBindSetting
            End Get
        End Property
        Private _PasswordBindSetting As ValueBindSettingViewModel(Of String)

        ''' <summary>
        ''' ネットワークカメラフラグ
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsNetworkdBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                ' Wraps the model's IsNetworkBindSetting as a Boolean value setting.
                If IsNothing(_IsNetworkdBindSetting) Then _IsNetworkdBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.IsNetworkCamera, ViewContents.IsNetworkBindSetting, PropertyChangeAction)
                Return _IsNetworkdBindSetting
            End Get
        End Property
        Private _IsNetworkdBindSetting As ValueBindSettingViewModel(Of Boolean)

        ''' <summary>
        ''' デフォルトコントロールパネル表示フラグ
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsDisplayControlPanelBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                ' Boolean value setting over the model's IsDisplayControlPanelBindSetting, listed
                ' fourth in BindSettings.
                If IsNothing(_IsDisplayControlPanelBindSetting) Then _IsDisplayControlPanelBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.IsDisplayCameraControlPanel, ViewContents.IsDisplayControlPanelBindSetting, PropertyChangeAction)
                Return _IsDisplayControlPanelBindSetting
            End Get
        End Property
        Private _IsDisplayControlPanelBindSetting As ValueBindSettingViewModel(Of Boolean)


        ''' <summary>
        ''' 表示形式
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ImageStretchBindSetting As ValueBindSettingViewModel(Of System.Windows.Media.Stretch)
            Get
                ' Typed as the WPF Stretch enumeration, so the setting holds one of None, Fill,
                ' Uniform or UniformToFill.
                If IsNothing(_ImageStretchBindSetting) Then _ImageStretchBindSetting = New ValueBindSettingViewModel(Of System.Windows.Media.Stretch)(My.Resources.Resources.Stretch, ViewContents.ImageStretchBindSetting, PropertyChangeAction)
                Return _ImageStretchBindSetting
            End Get
        End Property
        Private _ImageStretchBindSetting As ValueBindSettingViewModel(Of System.Windows.Media.Stretch)

        ''' <summary>
        ''' 不透明度のバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>設定不可</remarks>
        Public ReadOnly Property OpacityBindSetting As OpacityValueBindSettingViewModel(Of Double)
            Get
                ' Wraps the model's OpacityBindSetting; its DefaultValue is what the preview
                ' Border's Opacity is bound to.
                If IsNothing(_OpacityBindSetting) Then _OpacityBindSetting = New OpacityValueBindSettingViewModel(Of Double)(My.Resources.Resources.Opacity, ViewContents.OpacityBindSetting, PropertyChangeAction)
                Return _OpacityBindSetting
            End Get
        End Property
        Private _OpacityBindSetting As OpacityValueBindSettingViewModel(Of Double)

        ''' <summary>
        ''' IFrameworkElementを生成する
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim fe As New Border()
            ' Base placement values are applied first, then the DataContext and a fixed gray
            ' background that no setting changes.
            SetBaseValue(fe, True)
            fe.SetValue(FrameworkElement.DataContextProperty, Me)
            fe.SetValue(Border.BackgroundProperty, Brushes.Gray)
            '値のバインディング
            fe.SetBinding(Border.OpacityProperty, New Binding() With
                                {.Path = New PropertyPath("OpacityBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay})

            ' The preview's Opacity follows OpacityBindSetting.DefaultValue one way. WPF opacity
            ' runs from 0.0, fully transparent, to 1.0, opaque, so a value of 0.5 shows the gray
            ' box half see-through.
            Return fe
        End Function
    End Class
End Namespace
