' Supplies the editor's bindable settings for a link-button element and builds a transparent WPF
' Button as its preview. Each setting view model is created on first read from the matching
' setting on the wrapped ViewContents and shares the owner's change callback. The parameter
' setting receives both its own model setting and the view-transition model setting. BindSettings
' lists target view, URL, new-window flag, parameter and inherited visibility, in that order.
Imports System.ComponentModel
Imports Livet

Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls
Imports GARMETRO.Libs

Namespace ViewModels
    ''' <summary>
    ''' ビューコンテンツViewModel(LinkButton専用)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class LinkButtonVewContentsViewModel
        Inherits ViewContentsViewModelBase

        Public Sub New(viewContents As Models.ViewContents, propertyChangeAction As Action)
            MyBase.New(viewContents, propertyChangeAction)
        End Sub

        Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
            Get
                ' Built once on first read and cached, so every later read returns the same list
                ' and the same setting instances.
                If IsNothing(_BindSettings) Then
                    _BindSettings = New List(Of IBindSettingViewModel)()
                    _BindSettings.Add(ViewBindSetting)
                    _BindSettings.Add(URLBindSetting)
                    _BindSettings.Add(ShouldOpenLinkInNewWindowBindSetting)
                    _BindSettings.Add(ParameterBindSetting)
                    _BindSettings.Add(VisibilityBindSetting)
                End If

                Return _BindSettings
            End Get
        End Property

        Private _BindSettings As List(Of IBindSettingViewModel)

        ''' <summary>
        ''' ボタンクリック時の動作画面遷移バインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ViewBindSetting As BindSettingViewModel(Of Integer)
            Get
                ' The field and property are typed as BindSettingViewModel(Of Integer) but hold a
                ' ViewValueBindSettingViewModel(Of Integer), so callers see only the base members.
                If IsNothing(_ViewBindSetting) Then _ViewBindSetting = New ViewValueBindSettingViewModel(Of Integer)(My.Resources.Resources.View, ViewContents.ViewBindSetting, PropertyChangeAction)
                Return _ViewBindSetting
            End Get
        End Property
        Private _ViewBindSetting As BindSettingViewModel(Of Integer)

        ''' <summary>
        ''' URLバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property URLBindSetting As ValueBindSettingViewModel(Of String)
            Get
                ' The label is the literal URL rather than a resource string, so it reads the same
                ' in every language.
                If IsNothing(_URLBindSetting) Then _URLBindSetting = New ValueBindSettingViewModel(Of String)("URL", ViewContents.UrlBindSetting, PropertyChangeAction)
                Return _URLBindSetting
            End Get
        End Property
        Private _URLBindSetting As ValueBindSettingViewModel(Of String)

        ''' <summary>
        ''' パラメータ設定ビュモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ParameterBindSetting As ParameterBindSettingViewModel
            Get
                ' Also receives ViewContents.ViewBindSetting, the same model setting that
                ' ViewBindSetting wraps, alongside its own parameter setting.
                If IsNothing(_ParameterSetting) Then _ParameterSetting = New ParameterBindSettingViewModel(My.Resources.Resources.Parameter, ViewContents.ParameterBindSetting, ViewContents.ViewBindSetting, PropertyChangeAction, Nothing)
                Return _ParameterSetting
            End Get
        End Property
        Private _ParameterSetting As ParameterBindSettingViewModel

        ''' <summary>
        ''' URLをクリック時に別ウィンドウでURLを開くか否かのバインドセッティング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ShouldOpenLinkInNewWindowBindSetting As ValueBindSettingViewModel(Of Boolean)
            Get
                If IsNothing(_ShouldOpenLinkInNewWindowBindSetting) Then _ShouldOpenLinkInNewWindowBindSetting = New ValueBindSettingViewModel(Of Boolean)(My.Resources.Resources.OpenLinkInNewWindow, ViewContents.ShouldOpenLinkInNewWindowBindSetting, PropertyChangeAction)
                Return _ShouldOpenLinkInNewWindowBindSetting
            End Get
        End Property
        Private _ShouldOpenLinkInNewWindowBindSetting As ValueBindSettingViewModel(Of Boolean)


        ''' <summary>
        ''' IFrameworkElementを生成する
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim fe As New Button()
            SetBaseValue(fe, True)
            fe.BorderBrush = Brushes.Transparent
            ' Border and background are transparent, so only the values applied by SetBaseValue
            ' shape the preview; no setting is bound to the button here.
            fe.Background = Brushes.Transparent
            fe.SetValue(FrameworkElement.DataContextProperty, Me)
            Return fe
        End Function
    End Class
End Namespace
