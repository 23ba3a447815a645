' Builds the vertical column-chart preview: CreateFrameworkElement puts one ColumnSeries with a
' vertical linear value axis into a WPF Toolkit Chart. It makes this view model the chart's
' DataContext, so OneWay bindings track the edited axis limits, font size and text colour. The
' column colour is instead copied into a data-point style when the chart is built. Sample items
' are assigned afterwards on the Livet UI dispatcher.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization
Imports System.Windows.Data
Imports System.Windows.Media
Imports Models

Namespace ViewModels

	''' <summary>
	''' 棒グラフViewModel
	''' </summary>
	Public Class ColumnChartViewContentsViewModel
		Inherits ChartViewContentsBaseViewModelBase

#Region "BindSettings"

		Private _BindSettings As List(Of IBindSettingViewModel)

		Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
			Get
				' Created once on first read; every later read returns this same list, ordered as
				' added.
				If IsNothing(_BindSettings) Then
					_BindSettings = New List(Of IBindSettingViewModel)
					_BindSettings.Add(FontSizeBindSetting)
					_BindSettings.Add(ForegroundBindSetting)
					_BindSettings.Add(IndependentValuePathBindSetting)
					_BindSettings.Add(DependentValuePathBindSetting)
					_BindSettings.Add(ChartSeriesColorBindSetting)
					_BindSettings.Add(MaximumBindSetting)
					_BindSettings.Add(MinimumBindSetting)
					_BindSettings.Add(LegendFontSizeBindSetting)
					_BindSettings.Add(TooltipFontSizeBindSetting)
					_BindSettings.Add(IsTickLabelAutoSkipBindSetting)
					_BindSettings.Add(IsVisibleValueAxisLabelTicksBindSetting)
					' This list has the value-label visibility setting and no grid-line colour
					' setting, unlike the bar chart's list.
					_BindSettings.Add(IsVisibleValueLabelBindSetting)
					_BindSettings.Add(IsDisplayChartLegendBindSetting)
					_BindSettings.Add(SortBindSetting)
					_BindSettings.Add(OrderBindSetting)
					_BindSettings.Add(VisibilityBindSetting)
				End If
				Return _BindSettings
			End Get
		End Property

#End Region

		Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
			MyBase.New(viewContents, propertyChangeAction)
		End Sub

		''' <summary>
		''' フレームワークエレメント作成処理
		''' </summary>
		''' <returns>フレームワークエレメント</returns>
		Public Overrides Function CreateFrameworkElement() As FrameworkElement

			'棒グラフの生成
			Dim ColumnChart As New Charting.Chart()

			'ベース値設定
			SetBaseValue(ColumnChart, True)
			' Binding paths such as MinimumBindSetting.DefaultValue below are resolved against
			' this view model through this DataContext.
			ColumnChart.SetValue(FrameworkElement.DataContextProperty, Me)

			'棒グラフシリーズの生成
			Dim series As New Charting.ColumnSeries()

			'Y軸生成
			Dim axis As New Charting.LinearAxis()
			' Columns grow upward, so the value axis is vertical.
			axis.Orientation = Charting.AxisOrientation.Y

			With series
				.Title = String.Empty
				' These are fixed strings, not taken from IndependentValuePathBindSetting or
				' DependentValuePathBindSetting, so sample items need Name and Value properties.
				.IndependentValuePath = "Name"
				.DependentValuePath = "Value"
				axis.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
				' The axis limits follow the Maximum and Minimum settings one way; the axis never
				' pushes values back.
				axis.SetBinding(Charting.NumericAxis.MaximumProperty, New Binding() With {.Path = New PropertyPath("MaximumBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
				axis.SetBinding(Charting.NumericAxis.MinimumProperty, New Binding() With {.Path = New PropertyPath("MinimumBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
				.DependentRangeAxis = axis

				'DataPoint用のスタイルを作成
				Dim pointStyle As New Style(GetType(Charting.DataPoint))
				' Both brushes take the colour as it is at this moment; the style is not bound, so
				' colour edits need a rebuilt chart to show.
				pointStyle.Setters.Add(New Setter(Control.BackgroundProperty, New SolidColorBrush(ChartSeriesColorBindSetting.DefaultValue)))
				pointStyle.Setters.Add(New Setter(Control.BorderBrushProperty, New SolidColorBrush(ChartSeriesColorBindSetting.DefaultValue)))
				pointStyle.Setters.Add(New Setter(Control.BorderThicknessProperty, New System.Windows.Thickness(200)))

				'Series に style を適用
				.DataPointStyle = pointStyle

			End With

			'Chartコントロールにシリーズを追加
			ColumnChart.Series.Add(series)

			'Chartコントロールにデータソースバインディングを設定
			ColumnChart.SetBinding(Control.FontSizeProperty, New Binding() With {.Path = New PropertyPath("FontSizeBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
			ColumnChart.SetBinding(Control.ForegroundProperty, New Binding() With {.Path = New PropertyPath("ForegroundBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})

			ColumnChart.SetResourceReference(Charting.Chart.LegendStyleProperty, "LegendStyle2")
			ColumnChart.SetResourceReference(Charting.Chart.TitleStyleProperty, "TitleStyle2")
			' The chart's style comes from the BaseChartStyle resource by key at runtime; the
			' local bindings set above take precedence over its setters.
			ColumnChart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")

			'コントロールの背景色を明示的に設定しないと、マウスクリックを拾わない
			ColumnChart.Background = Media.Brushes.Transparent

			'Uniface用設定(表示のためのスリープ対策)
			Livet.DispatcherHelper.UIDispatcher.InvokeAsync(
			Sub() series.ItemsSource = SampleData.GetChartSampleData(),
			System.Windows.Threading.DispatcherPriority.ApplicationIdle
			)

			' Items are not yet assigned: ItemsSource is set only when the dispatcher reaches
			' ApplicationIdle, after queued layout and render work.
			Return ColumnChart

		End Function

	End Class
End Namespace
