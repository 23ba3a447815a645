' Shows bound records as a column chart. The first SetBindDatas call builds the chart on the UI
' thread through CreateFrameworkElement, and each later call feeds it new rows. The chart's data
' context is this view model, so font size, foreground and the y-axis range follow the read-only
' properties through one-way bindings. Those properties read the element's settings for the
' current BindData. The series column paths and bar colour are fixed once, when the chart is
' created.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Data
Imports System.Windows.Media
Imports GARMETRO.Data
Imports Livet
Imports Models

Namespace ViewModels
Public Class ColumnChartDisplayContentsViewModel
    Inherits HeavyDisplayContentsViewModelBase

    ''' <summary>
    ''' Only hands the settings to the base; the chart waits for the first SetBindDatas or
    ''' CreateFrameworkElement call.
    ''' </summary>
    Public Sub New(viewContents As ViewContents)
        MyBase.New(viewContents)
    End Sub

    Public ReadOnly Property FontSizeValue As Double
        Get
            Return ViewContents.GetFontSize(BindData)
        End Get
    End Property

    ''' <summary>
    ''' A Color, so the chart binding converts it with ColorToBrushConverter, because Foreground
    ''' takes a brush.
    ''' </summary>
    Public ReadOnly Property ForegroundValue As Color
        Get
            Return ViewContents.GetForeground(BindData)
        End Get
    End Property

    ''' <summary>
    ''' Nullable to match the nullable type of the axis Maximum it is bound to; MinimumValue works
    ''' the same way.
    ''' </summary>
    Public ReadOnly Property MaximumValue As Double?
        Get
            Return ViewContents.GetMaximum(Of Double?)(BindData)
        End Get
    End Property

    Public ReadOnly Property MinimumValue As Double?
        Get
            Return ViewContents.GetMinimum(Of Double?)(BindData)
        End Get
    End Property

    ''' <summary>
    ''' Read only once, while the data point style is built, so a later settings change does not
    ''' recolour existing bars.
    ''' </summary>
    Public ReadOnly Property SeriesColor As Color
        Get
            Return ViewContents.GetChartSeriesColor(BindData)
        End Get
    End Property

    Public Overrides Sub SetBindDatas(datas As IEnumerable(Of Dictionary(Of String, String)))
        ' The base stores the records before the chart is touched.
        MyBase.SetBindDatas(datas)

        If IsNothing(Chart) Then
            ' WPF elements must be made on the UI thread; Invoke blocks until creation ends, so
            ' Series is set before the next check reads it.
            DispatcherHelper.UIDispatcher.Invoke(Sub() CreateFrameworkElement())
        End If

        ' With no dependent column there is nothing to plot, so the chart is cleared, as it is for
        ' null or empty input such as an empty list.
        If String.IsNullOrEmpty(Series.DependentValuePath) OrElse IsNothing(datas) OrElse Not datas.Any() Then
            DispatcherHelper.UIDispatcher.Invoke(Sub() Series.ItemsSource = Nothing)
            Exit Sub
        End If
        Dim dView As DataView
        If Not IsNothing(ViewContents.SortBindSetting.BindColmun) AndAlso datas.Any() Then
            Dim data = datas.First
            Dim columnName = ViewContents.SortBindSetting.BindColmun.ColumnName
            Dim value As String = Nothing
            If data.TryGetValue(columnName, value) Then
                dView = datas.ToDataTable({ViewContents.SortBindSetting.BindColmun.ColumnName}, {Series.DependentValuePath}, Series.IndependentValuePath).DefaultView
                Dim order = If(ViewContents.OrderBindSetting.DefaultValue, "ASC", "DESC")
                dView.Sort = $"{ViewContents.SortBindSetting.BindColmun.ColumnName} {order}"
            Else
                dView = datas.ToDataTable(Nothing, {Series.DependentValuePath}, Series.IndependentValuePath).DefaultView
            End If
        Else
            dView = datas.ToDataTable(Nothing, {Series.DependentValuePath}, Series.IndependentValuePath).DefaultView
        End If
        dView = datas.ToDataTable(Nothing, {Series.DependentValuePath}, Series.IndependentValuePath).DefaultView
        ' ItemsSource belongs to a UI element, so it is assigned through the dispatcher.
        DispatcherHelper.UIDispatcher.Invoke(Sub() Series.ItemsSource = dView)
    End Sub

    ''' <summary>
    ''' Both are set together, once, inside CreateFrameworkElement and never replaced.
    ''' </summary>
    Private Property Chart As Chart
    Private Property Series As ColumnSeries
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        ' The guard makes repeated calls return the same chart instance.
        If IsNothing(Chart) Then
            Dim newChart = New Chart
            SetBaseValue(newChart, True)

            ' The bindings below give only a path, so they resolve against this view model.
            newChart.SetValue(FrameworkElement.DataContextProperty, Me)

            newChart.SetBinding(Control.FontSizeProperty, New Binding() With {.Path = New PropertyPath("FontSizeValue"), .Mode = BindingMode.OneWay})
            newChart.SetBinding(Control.ForegroundProperty, New Binding() With {.Path = New PropertyPath("ForegroundValue"), .Mode = BindingMode.OneWay, .Converter = New ColorToBrushConverter()})

            ' Resource references look styles up by key at run time instead of copying them now.
            newChart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
            newChart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
            newChart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")
            newChart.Background = Media.Brushes.Transparent

            Series = New ColumnSeries()

            Dim yAxis As LinearAxis = New LinearAxis()
            yAxis.Orientation = AxisOrientation.Y
            Series.Title = String.Empty

            ' Paths are read only here; if the dependent column is unset, SetBindDatas keeps
            ' clearing the chart.
            If Not IsNothing(ViewContents.IndependentValuePathBindSetting.BindColmun) Then
                Series.IndependentValuePath = ViewContents.IndependentValuePathBindSetting.BindColmun.ColumnName
            End If
            If Not IsNothing(ViewContents.DependentValuePathBindSetting.BindColmun) Then
                Series.DependentValuePath = ViewContents.DependentValuePathBindSetting.BindColmun.ColumnName
            End If
            Dim dataPointStyle = New Style(GetType(ColumnDataPoint))
            ' Background and border share the same brush, so each bar shows one solid colour.
            dataPointStyle.Setters.Add(New Setter(Control.BackgroundProperty, New SolidColorBrush(SeriesColor)))
            dataPointStyle.Setters.Add(New Setter(Control.BorderBrushProperty, New SolidColorBrush(SeriesColor)))
            dataPointStyle.Setters.Add(New Setter(Control.BorderThicknessProperty, New Thickness(200)))
            Series.DataPointStyle = dataPointStyle
            yAxis.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
            ' Like the chart bindings, these give only a path and read MaximumValue and
            ' MinimumValue one-way.
            yAxis.SetBinding(NumericAxis.MaximumProperty, New Binding() With {.Path = New PropertyPath("MaximumValue"), .Mode = BindingMode.OneWay})
            yAxis.SetBinding(NumericAxis.MinimumProperty, New Binding() With {.Path = New PropertyPath("MinimumValue"), .Mode = BindingMode.OneWay})

            Series.DependentRangeAxis = yAxis
            newChart.Series.Add(Series)
            Chart = newChart
        End If

        Return Chart
    End Function
End Class
End Namespace
