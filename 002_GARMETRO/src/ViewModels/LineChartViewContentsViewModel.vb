' Turns the chart settings into a WPF Toolkit line chart preview and lists which settings the
' property editor offers for a line chart. BindSettings collects the cached wrappers from the base
' class plus the second-axis ones declared here into one list, built on first read.
' CreateFrameworkElement builds a Chart whose DataContext is this view model. Axis limits, font
' size and foreground follow their settings through one-way bindings, while the point colours are
' copied once, at creation. Sample rows are attached afterwards on the UI dispatcher at idle
' priority, so the returned chart starts without data.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization.Charting

Namespace ViewModels

    Public Class LineChartViewContentsViewModel
        Inherits ChartViewContentsBaseViewModelBase

        Public Sub New(viewContents As Models.ViewContents, propertyChangeAction As System.Action)
            MyBase.New(viewContents, propertyChangeAction)
        End Sub

        ''' <summary>
        ''' バインド設定
        ''' </summary>
        Private _BindSettings As List(Of IBindSettingViewModel)
        ''' <summary>
        ''' Built once and cached; it holds the same instances the individual properties return, so
        ''' editing an entry here changes that property's wrapper too. Entries keep the order of the
        ''' Add calls below. A base-class setting appears only if it is added here.
        ''' VisibilityBindSetting comes from the base view model.
        ''' </summary>
        Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
            Get
                If IsNothing(_BindSettings) Then
                    _BindSettings = New List(Of IBindSettingViewModel)
                    Me._BindSettings.Add(Me.FontSizeBindSetting)
                    Me._BindSettings.Add(Me.ForegroundBindSetting)
                    Me._BindSettings.Add(Me.IndependentValuePathBindSetting)
                    Me._BindSettings.Add(Me.DependentValuePathBindSetting)
                    Me._BindSettings.Add(Me.ChartSeriesColorBindSetting)
                    Me._BindSettings.Add(Me.MaximumBindSetting)
                    Me._BindSettings.Add(Me.MinimumBindSetting)
                    Me._BindSettings.Add(Me.ChartType2TypeAxis2BindSetting)
                    Me._BindSettings.Add(Me.DependentValuePath2BindSetting)
                    Me._BindSettings.Add(Me.ChartSeries2ColorBindSetting)
                    Me._BindSettings.Add(Me.GridLineColorBindSettingModel)
                    Me._BindSettings.Add(Me.Maximum2BindSetting)
                    Me._BindSettings.Add(Me.Minimum2BindSetting)
                    Me._BindSettings.Add(Me.LegendFontSizeBindSetting)
                    Me._BindSettings.Add(Me.TooltipFontSizeBindSetting)
                    Me._BindSettings.Add(Me.IsTickLabelAutoSkipBindSetting)
                    Me._BindSettings.Add(Me.IsVisibleValueAxisLabelTicksBindSetting)
                    Me._BindSettings.Add(Me.IsDisplayChartLegendBindSetting)
                    Me._BindSettings.Add(Me.SortBindSetting)
                    Me._BindSettings.Add(Me.OrderBindSetting)
                    Me._BindSettings.Add(Me.VisibilityBindSetting)
                End If
                Return Me._BindSettings
            End Get
        End Property

        ''' <summary>
        ''' Column for a second set of Y values; it wraps
        ''' ViewContents.DependentValuePath2BindSetting, kept beside the first Y column.
        ''' </summary>
        Private _DependentValuePath2BindSetting As ColmunBindSettingViewModel(Of String)
        Public ReadOnly Property DependentValuePath2BindSetting As ColmunBindSettingViewModel(Of String)
            Get
                If IsNothing(_DependentValuePath2BindSetting) Then
                    _DependentValuePath2BindSetting = New ColmunBindSettingViewModel(Of String)(My.Resources.Resources.Y2, Me.ViewContents.DependentValuePath2BindSetting, MyBase.PropertyChangeAction)
                End If
                Return _DependentValuePath2BindSetting
            End Get
        End Property

        ''' <summary>
        ''' The property name differs from both this field and the model member it wraps,
        ''' ViewContents.ChartTypeAxis2BindSetting. BindSettings refers to it by the property name.
        ''' Its ChartType value is stored as text by ValueBindSettingViewModel.
        ''' </summary>
        Private _ChartTypeAxis2BindSetting As ValueBindSettingViewModel(Of Models.ViewParts.ChartType)
        Public ReadOnly Property ChartType2TypeAxis2BindSetting As ValueBindSettingViewModel(Of Models.ViewParts.ChartType)
            Get
                If IsNothing(_ChartTypeAxis2BindSetting) Then
                    _ChartTypeAxis2BindSetting = New ValueBindSettingViewModel(Of Models.ViewParts.ChartType)(My.Resources.Resources.ChartType2,
                                                                                    Me.ViewContents.ChartTypeAxis2BindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _ChartTypeAxis2BindSetting
            End Get
        End Property

        ''' <summary>
        ''' Same nullable pattern as the base class's MaximumBindSetting, applied to the second
        ''' axis's model setting.
        ''' </summary>
        Private _Maximum2BindSetting As BindSettingViewModel(Of Double?)
        Public ReadOnly Property Maximum2BindSetting As BindSettingViewModel(Of Double?)
            Get
                If IsNothing(_Maximum2BindSetting) Then
                    _Maximum2BindSetting = New BindSettingViewModel(Of Double?)(My.Resources.Resources.ChartMaximum2,
                                                                                 Me.ViewContents.Maximum2BindSetting,
                                                                                 MyBase.PropertyChangeAction, Nothing)
                End If
                Return _Maximum2BindSetting
            End Get
        End Property

        ''' <summary>
        ''' Second-axis counterpart of MinimumBindSetting, wrapping
        ''' ViewContents.Minimum2BindSetting.
        ''' </summary>
        Private _Minimum2BindSetting As BindSettingViewModel(Of Double?)
        Public ReadOnly Property Minimum2BindSetting As BindSettingViewModel(Of Double?)
            Get
                If IsNothing(_Minimum2BindSetting) Then
                    _Minimum2BindSetting = New BindSettingViewModel(Of Double?)(My.Resources.Resources.ChartMinimum2,
                                                                                 Me.ViewContents.Minimum2BindSetting,
                                                                                 MyBase.PropertyChangeAction, Nothing)
                End If
                Return _Minimum2BindSetting
            End Get
        End Property

        ''' <summary>
        ''' Unlike the series 1 colour, which uses the plain BindSettingViewModel, this one uses
        ''' ValueBindSettingViewModel, so only its default colour can be edited.
        ''' </summary>
        Private _ChartSeries2ColorBindSetting As ValueBindSettingViewModel(Of Media.Color)
        Public ReadOnly Property ChartSeries2ColorBindSetting As ValueBindSettingViewModel(Of Media.Color)
            Get
                If IsNothing(_ChartSeries2ColorBindSetting) Then
                    _ChartSeries2ColorBindSetting = New ValueBindSettingViewModel(Of Media.Color)(My.Resources.Resources.Series2Color,
                                                                                    Me.ViewContents.ChartSeries2ColorBindSetting,
                                                                                    MyBase.PropertyChangeAction)
                End If
                Return _ChartSeries2ColorBindSetting
            End Get
        End Property

        ''' <summary>
        ''' Builds a new brush on every read from the current DefaultValue of the series 1 colour;
        ''' nothing is cached, so a read after a colour change returns the new colour.
        ''' </summary>
        Public ReadOnly Property Series1ColorBrush As Media.Brush
            Get
                Return New Media.SolidColorBrush(Me.ChartSeriesColorBindSetting.DefaultValue)
            End Get
        End Property

        ''' <summary>
        ''' FrameworkElement作成
        ''' </summary>
        ''' <returns></returns>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim charting As New Chart
            SetBaseValue(charting, True)
            ' Every Binding below uses a relative path such as MaximumBindSetting.DefaultValue,
            ' which WPF resolves against this DataContext, so it must be this view model.
            charting.SetValue(FrameworkElement.DataContextProperty, Me)

            ' The series reads each item's Name property for X and its Value property for Y. These
            ' fixed paths are set here and do not come from the designer-chosen column settings.
            Dim lineSeries As New LineSeries
            Dim axis As LinearAxis = New LinearAxis
            axis.Orientation = AxisOrientation.Y
            axis.Location = AxisLocation.Left
            lineSeries.Title = String.Empty
            lineSeries.IndependentValuePath = "Name"
            lineSeries.DependentValuePath = "Value"
            ' SetResourceReference resolves the style key dynamically once the axis is in a tree
            ' that defines it; a missing key leaves the default style without raising an error.
            axis.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")

            'バインディングで設定
            axis.SetBinding(DataVisualization.Charting.LinearAxis.MaximumProperty, New System.Windows.Data.Binding With {
                 .Path = New PropertyPath("MaximumBindSetting.DefaultValue"),
                 .Mode = System.Windows.Data.BindingMode.OneWay
             })
            ' One-way bindings re-read the limits whenever the wrapper raises PropertyChanged for
            ' DefaultValue, so the preview axis can follow edits without the chart being rebuilt.
            axis.SetBinding(DataVisualization.Charting.LinearAxis.MinimumProperty, New System.Windows.Data.Binding With {
                .Path = New PropertyPath("MinimumBindSetting.DefaultValue"),
                .Mode = System.Windows.Data.BindingMode.OneWay
            })

            ' Assigning the axis as DependentRangeAxis makes the series plot its Y values on this
            ' left-hand linear axis instead of an axis the chart would create itself.
            lineSeries.DependentRangeAxis = axis

            ' The colours are copied from ChartSeriesColorBindSetting.DefaultValue now rather than
            ' bound, so a later series colour edit shows only when CreateFrameworkElement runs
            ' again. Background and border use the same colour.
            Dim pointStyle = New Windows.Style(GetType(DataVisualization.Charting.DataPoint))
            pointStyle.Setters.Add(New Setter(Control.BackgroundProperty, New Media.SolidColorBrush(Me.ChartSeriesColorBindSetting.DefaultValue)))
            pointStyle.Setters.Add(New Setter(Control.BorderBrushProperty, New Media.SolidColorBrush(Me.ChartSeriesColorBindSetting.DefaultValue)))
            pointStyle.Setters.Add(New Setter(Control.BorderThicknessProperty, New Thickness(200)))
            lineSeries.DataPointStyle = pointStyle

            charting.Series.Add(lineSeries)

            'コントロール初期化時にはまだバインド設定のデフォルト値にアクセスできない
            charting.SetBinding(Control.FontSizeProperty, New System.Windows.Data.Binding With {
                .Path = New PropertyPath("FontSizeBindSetting.DefaultValue"),
                .Mode = System.Windows.Data.BindingMode.OneWay
            })
            ' Foreground needs a Brush, but the setting holds a Media.Color, so the converter
            ' turns one into the other on every update.
            charting.SetBinding(Control.ForegroundProperty, New System.Windows.Data.Binding With {
                .Path = New PropertyPath("ForegroundBindSetting.DefaultValue"),
                .Mode = System.Windows.Data.BindingMode.OneWay,
                .Converter = New Data.ColorToBrushConverter
            })

            ' The legend, title and chart styles are all dynamic resource references, resolved
            ' from whatever resources the chart's tree provides.
            charting.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
            charting.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
            charting.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")
            ' A locally set value outranks style setters, so this transparent background wins over
            ' any Background that BaseChartStyle sets.
            charting.Background = Media.Brushes.Transparent

            ' The data is assigned only after the dispatcher finishes higher-priority work such as
            ' layout, so the caller receives an empty chart that fills in later. Livet's
            ' UIDispatcher must already be set for this call.
            Livet.DispatcherHelper.UIDispatcher.InvokeAsync(Sub()
                                                                lineSeries.ItemsSource = SampleData.GetChartSampleData()
                                                            End Sub, System.Windows.Threading.DispatcherPriority.ApplicationIdle)

            Return charting

        End Function

    End Class

End Namespace
