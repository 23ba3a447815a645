' Builds the horizontal bar-chart preview: CreateFrameworkElement assembles a WPF Toolkit Chart
' with one BarSeries and a linear value axis, and makes this view model its DataContext so that
' OneWay bindings follow the edited settings. Axis limits, font size and text colour track edits,
' while the bar colour is copied into a style once per build. Sample items reach the series later
' through the Livet UI dispatcher.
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
	Public Class BarChartViewContentsViewModel
		Inherits ChartViewContentsBaseViewModelBase

#Region "BindSettings"

		Private _BindSettings As List(Of IBindSettingViewModel)

		Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
			Get
				' Built on first read and cached, so later reads return the same list in the order
				' of these Add calls.
				If IsNothing(_BindSettings) Then
					_BindSettings = New List(Of IBindSettingViewModel)
					_BindSettings.Add(FontSizeBindSetting)
					_BindSettings.Add(ForegroundBindSetting)
					_BindSettings.Add(IndependentValuePathBindSetting)
					_BindSettings.Add(DependentValuePathBindSetting)
					_BindSettings.Add(ChartSeriesColorBindSetting)
					' Unlike the column chart's list, this one carries the grid-line colour
					' setting and no value-label setting.
					_BindSettings.Add(GridLineColorBindSettingModel)
					_BindSettings.Add(MaximumBindSetting)
					_BindSettings.Add(MinimumBindSetting)
					_BindSettings.Add(LegendFontSizeBindSetting)
					_BindSettings.Add(TooltipFontSizeBindSetting)
					_BindSettings.Add(IsTickLabelAutoSkipBindSetting)
					_BindSettings.Add(IsVisibleValueAxisLabelTicksBindSetting)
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
			Dim BarChart As New Charting.Chart()

			'ベース値設定
			SetBaseValue(BarChart, True)
			' Paths such as MaximumBindSetting.DefaultValue in the bindings below resolve against
			' this view model through this DataContext.
			BarChart.SetValue(FrameworkElement.DataContextProperty, Me)

			'棒グラフシリーズの生成
			Dim series As New Charting.BarSeries()

			'X軸生成
			Dim axis As New Charting.LinearAxis()
			' BarSeries lays bars out horizontally, so the value axis runs along X.
			axis.Orientation = Charting.AxisOrientation.X

			With series
				.Title = String.Empty
				' These paths are fixed, so each sample item must expose Name for the category and
				' Value for the bar length.
				.IndependentValuePath = "Name"
				.DependentValuePath = "Value"
				axis.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
				' OneWay: edits to the limit settings move the axis, and the axis never writes
				' back.
				axis.SetBinding(Charting.NumericAxis.MaximumProperty, New Binding() With {.Path = New PropertyPath("MaximumBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
				axis.SetBinding(Charting.NumericAxis.MinimumProperty, New Binding() With {.Path = New PropertyPath("MinimumBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
				.DependentRangeAxis = axis

				'DataPoint用のスタイルを作成
				Dim pointStyle As New Style(GetType(Charting.DataPoint))
				' The colour is read once into a plain brush, not bound, so a changed series
				' colour shows only when CreateFrameworkElement runs again.
				pointStyle.Setters.Add(New Setter(Control.BackgroundProperty, New SolidColorBrush(ChartSeriesColorBindSetting.DefaultValue)))
				pointStyle.Setters.Add(New Setter(Control.BorderBrushProperty, New SolidColorBrush(ChartSeriesColorBindSetting.DefaultValue)))
				pointStyle.Setters.Add(New Setter(Control.BorderThicknessProperty, New System.Windows.Thickness(200)))

				'Series に style を適用
				.DataPointStyle = pointStyle

			End With

			'Chartコントロールにシリーズを追加
			BarChart.Series.Add(series)

			'Chartコントロールにデータソースバインディングを設定
			BarChart.SetBinding(Control.FontSizeProperty, New Binding() With {.Path = New PropertyPath("FontSizeBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
			BarChart.SetBinding(Control.ForegroundProperty, New Binding() With {.Path = New PropertyPath("ForegroundBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})

			' Resource references resolve by key at runtime and follow later changes to that
			' resource; the local FontSize and Foreground bindings outrank setters in
			' BaseChartStyle.
			BarChart.SetResourceReference(Charting.Chart.LegendStyleProperty, "LegendStyle2")
			BarChart.SetResourceReference(Charting.Chart.TitleStyleProperty, "TitleStyle2")
			BarChart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")

			'コントロールの背景色を明示的に設定しないと、マウスクリックを拾わない
			BarChart.Background = Media.Brushes.Transparent

			'Uniface用設定(表示のためのスリープ対策)
			Livet.DispatcherHelper.UIDispatcher.InvokeAsync(
			Sub() series.ItemsSource = SampleData.GetChartSampleData(),
			System.Windows.Threading.DispatcherPriority.ApplicationIdle
			)

			' The series is still empty here; the queued call fills it at ApplicationIdle
			' priority, after pending higher-priority dispatcher work such as layout and
			' rendering.
			Return BarChart

		End Function

	End Class
End Namespace
