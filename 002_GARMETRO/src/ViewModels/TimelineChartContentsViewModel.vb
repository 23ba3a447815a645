' Supplies the editor's bindable settings for a timeline chart element and builds a WPF Rectangle
' as its preview. Chart start and end times, element colour, stroke and fill use
' BindSettingViewModel. Element start time, end time and label use ColmunBindSettingViewModel.
' Each setting is created on first read from a timeline-specific setting on the wrapped
' ViewContents and shares the owner's change callback. BindSettings gathers the eight settings
' declared here and the inherited visibility setting in one fixed order. The preview reflects only
' fill and stroke; times, colour and label have no effect on it.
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
    ''' ビューコンテンツViewModel(タイムラインチャート専用)
    ''' </summary>
    ''' <remarks></remarks>
    Public Class TimelineChartContentsViewModel
        Inherits ViewContentsViewModelBase

        Public Sub New(viewContents As Models.ViewContents, propertyChangeAction As Action)
            MyBase.New(viewContents, propertyChangeAction)
        End Sub

        Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
            Get
                ' Built once on first read and cached. The order here is the enumeration order:
                ' chart range first, then element times, colour, label, stroke, fill and
                ' visibility. It differs from the declaration order of the properties below.
                If IsNothing(_BindSettings) Then
                    _BindSettings = New List(Of IBindSettingViewModel)()
                    _BindSettings.Add(StartTimeOfChartBindSetting)
                    _BindSettings.Add(EndTimeOfChartBindSetting)
                    _BindSettings.Add(StartTimeOfElementBindSetting)
                    _BindSettings.Add(EndTimeOfElementBindSetting)
                    _BindSettings.Add(ColorBindSetting)
                    _BindSettings.Add(LabelBindSetting)
                    _BindSettings.Add(StrokeBindSetting)
                    _BindSettings.Add(FillBindSetting)
                    ' VisibilityBindSetting is not declared in this class, so it is inherited from
                    ' ViewContentsViewModelBase.
                    _BindSettings.Add(VisibilityBindSetting)
                End If

                Return _BindSettings
            End Get
        End Property

        Private _BindSettings As List(Of IBindSettingViewModel)

        ''' <summary>
        ''' 塗りつぶしバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property FillBindSetting As BindSettingViewModel(Of System.Windows.Media.Color)
            Get
                ' Created on first read and cached like every setting here; it wraps the model's
                ' fill setting, which the preview Rectangle also reads through
                ' FillBindSetting.DefaultValue.
                If IsNothing(_FillBindSetting) Then _FillBindSetting = New BindSettingViewModel(Of System.Windows.Media.Color)(My.Resources.Resources.Fill, ViewContents.FillBindSetting, PropertyChangeAction, Nothing)
                Return _FillBindSetting
            End Get
        End Property
        Private _FillBindSetting As BindSettingViewModel(Of System.Windows.Media.Color)

        ''' <summary>
        '''  ストロークバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property StrokeBindSetting As BindSettingViewModel(Of System.Windows.Media.Color)
            Get
                ' Wraps the model's stroke setting, which feeds the preview Rectangle's outline.
                If IsNothing(_StrokeBindSetting) Then _StrokeBindSetting = New BindSettingViewModel(Of System.Windows.Media.Color)(My.Resources.Resources.Stroke, ViewContents.StrokeBindSetting, PropertyChangeAction, Nothing)
                Return _StrokeBindSetting
            End Get
        End Property
        Private _StrokeBindSetting As BindSettingViewModel(Of System.Windows.Media.Color)

        ''' <summary>
        ''' 表示要素開始時刻のバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property StartTimeOfElementBindSetting As ColmunBindSettingViewModel(Of String)
            Get
                ' Uses ColmunBindSettingViewModel rather than BindSettingViewModel, with no fourth
                ' argument, and wraps TimelineChartTimeUnitStartTimeColumnBindSetting.
                If IsNothing(_StartTimeOfElementBindSetting) Then _StartTimeOfElementBindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.StartTimeOfElement, ViewContents.TimelineChartTimeUnitStartTimeColumnBindSetting, PropertyChangeAction)
                Return _StartTimeOfElementBindSetting
            End Get
        End Property
        Private _StartTimeOfElementBindSetting As ColmunBindSettingViewModel(Of String)

        ''' <summary>
        ''' 表示要素終了時刻のバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property EndTimeOfElementBindSetting As ColmunBindSettingViewModel(Of String)
            Get
                ' Same pattern as the element start time, paired with
                ' TimelineChartTimeUnitEndTimeColumnBindSetting.
                If IsNothing(_EndTimeOfElementBindSetting) Then _EndTimeOfElementBindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.EndTimeOfElement, ViewContents.TimelineChartTimeUnitEndTimeColumnBindSetting, PropertyChangeAction)
                Return _EndTimeOfElementBindSetting
            End Get
        End Property
        Private _EndTimeOfElementBindSetting As ColmunBindSettingViewModel(Of String)

        ''' <summary>
        ''' チャート開始時刻のバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property StartTimeOfChartBindSetting As BindSettingViewModel(Of String)
            Get
                ' Unlike the element times, the chart start time uses BindSettingViewModel(Of
                ' String) with Nothing as its last argument, though the model setting it wraps is
                ' TimelineChartStartTimeColumnBindSetting.
                If IsNothing(_StartTimeOfChartBindSetting) Then _StartTimeOfChartBindSetting = New BindSettingViewModel(Of String)(My.Resources.Resources.StartTimeOfChart, ViewContents.TimelineChartStartTimeColumnBindSetting, PropertyChangeAction, Nothing)
                Return _StartTimeOfChartBindSetting
            End Get
        End Property
        Private _StartTimeOfChartBindSetting As BindSettingViewModel(Of String)

        ''' <summary>
        ''' チャート終了時刻のバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property EndTimeOfChartBindSetting As BindSettingViewModel(Of String)
            Get
                ' Mirrors the chart start time for the chart end, wrapping
                ' TimelineChartEndTimeColumnBindSetting.
                If IsNothing(_EndTimeOfChartBindSetting) Then _EndTimeOfChartBindSetting = New BindSettingViewModel(Of String)(My.Resources.Resources.EndTimeOfChart, ViewContents.TimelineChartEndTimeColumnBindSetting, PropertyChangeAction, Nothing)
                Return _EndTimeOfChartBindSetting
            End Get
        End Property
        Private _EndTimeOfChartBindSetting As BindSettingViewModel(Of String)

        ''' <summary>
        ''' 表示要素の色のバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property ColorBindSetting As BindSettingViewModel(Of System.Windows.Media.Color)
            Get
                ' Wraps the model's per-row colour setting,
                ' TimelineChartTimeUnitRowColorBindSetting, which is separate from the fill and
                ' stroke used by the preview.
                If IsNothing(_ColorBindSetting) Then _ColorBindSetting = New BindSettingViewModel(Of System.Windows.Media.Color)(My.Resources.Resources.Color, ViewContents.TimelineChartTimeUnitRowColorBindSetting, PropertyChangeAction, Nothing)
                Return _ColorBindSetting
            End Get
        End Property
        Private _ColorBindSetting As BindSettingViewModel(Of System.Windows.Media.Color)

        ''' <summary>
        ''' 表示要素ラベルのバインディング設定ビューモデル
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property LabelBindSetting As ColmunBindSettingViewModel(Of String)
            Get
                ' The label, like the element times, uses ColmunBindSettingViewModel and wraps
                ' TimelineChartTimeUnitLabelColumnBindSetting.
                If IsNothing(_LabelBindSetting) Then _LabelBindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.Label, ViewContents.TimelineChartTimeUnitLabelColumnBindSetting, PropertyChangeAction)
                Return _LabelBindSetting
            End Get
        End Property
        Private _LabelBindSetting As ColmunBindSettingViewModel(Of String)


        ''' <summary>
        ''' IFrameworkElementを生成する
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim fe As New Rectangle()
            ' Base placement values are applied before the DataContext is set.
            SetBaseValue(fe, True)
            ' With this view model as DataContext, the paths FillBindSetting.DefaultValue and
            ' StrokeBindSetting.DefaultValue reach the fill and stroke settings. Both bindings are
            ' OneWay and pass through ColorToBrushConverter, because Shape.Fill and Shape.Stroke
            ' take a Brush, not a Color.
            fe.SetValue(FrameworkElement.DataContextProperty, Me)

            '値のバインディング
            fe.SetBinding(Shape.FillProperty, New Binding() With
                                {.Path = New PropertyPath("FillBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay,
                                .Converter = New GARMETRO.Data.ColorToBrushConverter()})
            '値のバインディング
            fe.SetBinding(Shape.StrokeProperty, New Binding() With
                                {.Path = New PropertyPath("StrokeBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay,
                                .Converter = New GARMETRO.Data.ColorToBrushConverter()})
            ' The returned Rectangle stands for the whole chart in the designer; no time or label
            ' data is drawn on it.
            Return fe
        End Function
    End Class
End Namespace
