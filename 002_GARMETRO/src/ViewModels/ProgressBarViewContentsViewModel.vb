' Supplies the editor's bindable settings for a progress bar element and builds a WPF ProgressBar
' as its preview. Each setting view model is created on first read from the matching setting on
' the wrapped ViewContents and shares the owner's change callback. BindSettings collects
' foreground, maximum, minimum and value, plus the inherited visibility and animation settings, in
' a fixed order. The preview uses this view model as its DataContext, so its colour and range
' follow each setting's DefaultValue one way.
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
    ''' ビューコンテンツViewModel(ProgressBar専用)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class ProgressBarViewContentsViewModel
        Inherits ViewContentsViewModelBase

        Public Sub New(viewContents As Models.ViewContents, propertyChangeAction As Action)
            MyBase.New(viewContents, propertyChangeAction)
        End Sub

        Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
            Get
                ' Built once on first read and then cached, so every later read returns the same
                ' list and the same setting instances; the add order is the order callers
                ' enumerate.
                If IsNothing(_BindSettings) Then
                    _BindSettings = New List(Of IBindSettingViewModel)()
                    _BindSettings.Add(ForegroundBindSetting)
                    _BindSettings.Add(MaximumBindSetting)
                    _BindSettings.Add(MinimumBindSetting)
                    _BindSettings.Add(ValueBindSetting)
                    ' Visibility, rotate and blink settings are not declared in this class, so
                    ' they come from ViewContentsViewModelBase.
                    _BindSettings.Add(VisibilityBindSetting)
                    _BindSettings.Add(RotateAnimationBindSetting)
                    _BindSettings.Add(BlinkAnimationBindSetting)
                End If
                Return _BindSettings
            End Get
        End Property

        Private _BindSettings As List(Of IBindSettingViewModel)


        ''' <summary>
        ''' Foregroundバインド設定VM
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ForegroundBindSetting As BindSettingViewModel(Of Color)
            Get
                ' Created on first read and cached; the maximum, minimum and value settings below
                ' follow the same pattern.
                If IsNothing(_ForegroundBindSetting) Then _ForegroundBindSetting = New BindSettingViewModel(Of Color)(My.Resources.Resources.Foreground, ViewContents.ForegroundBindSetting, PropertyChangeAction, Nothing)
                Return _ForegroundBindSetting
            End Get
        End Property
        Private _ForegroundBindSetting As BindSettingViewModel(Of Color)

        ''' <summary>
        ''' 最大値の設定
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property MaximumBindSetting As BindSettingViewModel(Of Nullable(Of Double))
            Get
                ' Maximum, minimum and current value are nullable doubles, so a setting can be
                ' left without a value.
                If IsNothing(_MaximumBindSetting) Then _MaximumBindSetting = New BindSettingViewModel(Of Nullable(Of Double))(My.Resources.Resources.MaximumValue, ViewContents.MaximumBindSetting, PropertyChangeAction, Nothing)
                Return _MaximumBindSetting
            End Get
        End Property
        Private _MaximumBindSetting As BindSettingViewModel(Of Nullable(Of Double))

        ''' <summary>
        ''' 最小値の設定
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property MinimumBindSetting As BindSettingViewModel(Of Nullable(Of Double))
            Get
                If IsNothing(_MinimumBindSetting) Then _MinimumBindSetting = New BindSettingViewModel(Of Nullable(Of Double))(My.Resources.Resources.MinimumValue, ViewContents.MinimumBindSetting, PropertyChangeAction, Nothing)
                Return _MinimumBindSetting
            End Get
        End Property
        Private _MinimumBindSetting As BindSettingViewModel(Of Nullable(Of Double))

        ''' <summary>
        ''' 現在の値の設定
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ValueBindSetting As BindSettingViewModel(Of Nullable(Of Double))
            Get
                If IsNothing(_ValueBindSetting) Then _ValueBindSetting = New BindSettingViewModel(Of Nullable(Of Double))(My.Resources.Resources.PresentValue, ViewContents.ValueBindSetting, PropertyChangeAction, Nothing)
                Return _ValueBindSetting
            End Get
        End Property
        Private _ValueBindSetting As BindSettingViewModel(Of Nullable(Of Double))

        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim fe As New ProgressBar()
            ' Base placement values are applied first; the background is then fixed to white and
            ' is not tied to any setting.
            SetBaseValue(fe, True)
            fe.Background = Brushes.White
            ' With this view model as DataContext, the relative paths bound next, such as
            ' ForegroundBindSetting.DefaultValue, resolve against its setting properties. All four
            ' bindings are OneWay, so edits update the preview but the control never writes back.
            ' Foreground passes through ColorToBrushConverter because Control.Foreground takes a
            ' Brush, not a Color.
            fe.SetValue(Control.DataContextProperty, Me)


            '値のバインディング
            fe.SetBinding(Control.ForegroundProperty, New Binding() With
                                {.Path = New PropertyPath("ForegroundBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay,
                                .Converter = New GARMETRO.Data.ColorToBrushConverter()})
            '値のバインディング
            fe.SetBinding(RangeBase.MaximumProperty, New Binding() With
                                {.Path = New PropertyPath("MaximumBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay})
            '値のバインディング
            fe.SetBinding(RangeBase.MinimumProperty, New Binding() With
                                {.Path = New PropertyPath("MinimumBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay})
            '値のバインディング
            fe.SetBinding(RangeBase.ValueProperty, New Binding() With
                                {.Path = New PropertyPath("ValueBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay})

            ' ProgressBar, as a RangeBase, coerces Value into the Minimum to Maximum range, so
            ' with minimum 0, maximum 100 and value 150 the preview shows a full bar.
            Return fe
        End Function
    End Class
End Namespace
