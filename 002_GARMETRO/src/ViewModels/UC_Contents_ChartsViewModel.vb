' Supplies four chart parts for the content editor (stacked column, stacked bar, line and column),
' each wrapping a Contents model and exposing its FontSize to the property grid. Setting FontSize
' records an undo operation, writes the model, runs the callback given at construction and raises
' change notification. CreateFrameworkElement builds a new toolkit Chart, styled through resource
' keys and with its font size bound one-way. It fills the chart with sample data on the UI
' dispatcher at idle priority, so the chart is returned before its data arrives.
Imports GARMETRO.Attribute
Imports Models
Imports System.Windows
Imports System.Windows.Controls.DataVisualization.Charting

Namespace ViewModels
''' <summary>
''' 堆积柱形图部品Contents的ViewModel
''' </summary>
Public Class StackedColumnChartContentsViewModel
    Inherits ContentsViewModelBase

    ''' <summary>
    ''' Both arguments go to the base class, which exposes them here as Contents and
    ''' PropertyChangeAction.
    ''' </summary>
    Public Sub New(contents As Contents, propertyChangeAction As Action)
        MyBase.New(contents, propertyChangeAction)
    End Sub

    ''' <summary>
    ''' The attributes give this property its label key and its position in the Xceed property grid.
    ''' </summary>
    <Attribute.LocalizedDisplayName("FontSize")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
    Public Property FontSize As Double
        Get
            Return Me.Contents.FontSize
        End Get
        Set(value As Double)
            ' The operation is recorded before the assignment, while Contents.FontSize still holds
            ' the old value; going from 12 to 16 records old 12 and new 16. It carries a callback
            ' that raises the FontSize notification.
            Services.UndoRedoService.AddOperation(New Operation(Of Double)(Me.Contents, "FontSize", Me.Contents.FontSize, value, Sub() RaisePropertyChanged("FontSize")), False)
            Me.Contents.FontSize = value
            ' This notifies whoever created the part, and it runs only after the model already
            ' holds the new value.
            Me.PropertyChangeAction.Invoke()
            RaisePropertyChanged("FontSize")
        End Set
    End Property

    ''' <summary>
    ''' 创建用于显示的FrameworkElement
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        ' Each call builds a separate Chart, so no element is shared between callers.
        Dim chart As New Chart()

        SetBaseValue(chart)

        Dim series As New System.Windows.Controls.DataVisualization.Charting.StackedColumnSeries()

        Dim dependentAxis = New LinearAxis

        ' The series definitions are queued on the UI dispatcher at ApplicationIdle, so they are
        ' added only after higher-priority work has run. The chart is therefore returned with no
        ' series in it.
        Livet.DispatcherHelper.UIDispatcher.InvokeAsync(Sub()

                                                            Dim sds = SampleData.GetStackedChartSampleData

                                                            ' There is one definition per sample row, with its
                                                            ' dependent path numbered by position; three rows
                                                            ' give Value1, Value2 and Value3, each plotted
                                                            ' against Name. Every definition takes its items
                                                            ' from its own call to GetStackedChartSampleData.
                                                            Dim series_list = sds.Select(Function(s, i) New SeriesDefinition() With {
                                                                                         .DependentValuePath = $"Value{i + 1}",
                                                                                         .IndependentValuePath = "Name",
                                                                                         .ItemsSource = SampleData.GetStackedChartSampleData
                                                                                         })
                                                            For Each series_def In series_list
                                                                series.SeriesDefinitions.Add(series_def)
                                                            Next
                                                            ' The stacked series joins the chart only after all
                                                            ' of its definitions are in place.
                                                            chart.Series.Add(series)

                                                        End Sub, System.Windows.Threading.DispatcherPriority.ApplicationIdle)

        dependentAxis.Orientation = System.Windows.Controls.DataVisualization.Charting.AxisOrientation.Y
        ' When this method runs on the UI thread, this assignment happens before the queued
        ' callback does, so the axis is set before the series reaches the chart.
        series.DependentAxis = dependentAxis

        ' Styles are resource references, looked up by key from the resources around the element
        ' and updated if those resources change.
        chart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
        chart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
        chart.SetResourceReference(Chart.StyleProperty, "BaseChartStyle")

        ' デフォルトでは白くなっているため透過設定
        chart.Background = System.Windows.Media.Brushes.Transparent

        ' The binding names only a path, so FontSize is resolved against the chart's DataContext.
        ' OneWay means the chart never writes a size back.
        chart.SetBinding(Chart.FontSizeProperty, New System.Windows.Data.Binding() With {
                         .Path = New PropertyPath("FontSize"),
                         .Mode = System.Windows.Data.BindingMode.OneWay
                         })

        Return chart
    End Function
End Class

''' <summary>
''' 堆积条图部品Contents的ViewModel
''' </summary>
Public Class StackedBarChartContentsViewModel
    Inherits ContentsViewModelBase

    Public Sub New(contents As Contents, propertyChangeAction As Action)
        MyBase.New(contents, propertyChangeAction)
    End Sub

    <Attribute.LocalizedDisplayName("FontSize")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
    Public Property FontSize As Double
        Get
            Return Me.Contents.FontSize
        End Get
        Set(value As Double)
            Services.UndoRedoService.AddOperation(New Operation(Of Double)(Me.Contents, "FontSize", Me.Contents.FontSize, value, Sub() RaisePropertyChanged("FontSize")), False)
            Me.Contents.FontSize = value
            Me.PropertyChangeAction.Invoke()
            RaisePropertyChanged("FontSize")
        End Set
    End Property

    ''' <summary>
    ''' 创建用于显示的FrameworkElement
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        ' The stacked bar part follows the same steps as the stacked column part, with a different
        ' series type and axis.
        Dim chart As New Chart()

        SetBaseValue(chart)

        Dim series As New System.Windows.Controls.DataVisualization.Charting.StackedBarSeries()

        Dim dependentAxis = New LinearAxis
        ' The dependent axis runs along X because the bars of a stacked bar series are horizontal.
        dependentAxis.Orientation = System.Windows.Controls.DataVisualization.Charting.AxisOrientation.X

        ' As with the stacked column part, the whole series is built and added at ApplicationIdle,
        ' after this method has returned the chart.
        Livet.DispatcherHelper.UIDispatcher.InvokeAsync(Sub()

                                                            Dim sds = SampleData.GetStackedChartSampleData

                                                            ' Row i feeds the path Value(i+1), so the number of
                                                            ' stacked segments equals the number of sample rows.
                                                            Dim series_list = sds.Select(Function(s, i) New SeriesDefinition() With {
                                                                                         .DependentValuePath = $"Value{i + 1}",
                                                                                         .IndependentValuePath = "Name",
                                                                                         .ItemsSource = SampleData.GetStackedChartSampleData
                                                                                         })

                                                            For Each series_def In series_list
                                                                series.SeriesDefinitions.Add(series_def)
                                                            Next
                                                            chart.Series.Add(series)

                                                        End Sub, System.Windows.Threading.DispatcherPriority.ApplicationIdle)

        series.DependentAxis = dependentAxis

        chart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
        chart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
        chart.SetResourceReference(Chart.StyleProperty, "BaseChartStyle")

        ' デフォルトでは白くなっているため透過設定
        chart.Background = System.Windows.Media.Brushes.Transparent

        ' This is the same one-way FontSize binding as in the other parts, so an undo of the size
        ' reaches the chart through the same notification.
        chart.SetBinding(Chart.FontSizeProperty, New System.Windows.Data.Binding() With {
                         .Path = New PropertyPath("FontSize"),
                         .Mode = System.Windows.Data.BindingMode.OneWay
                         })

        Return chart
    End Function
End Class

''' <summary>
''' 折线图部品Contents的ViewModel
''' </summary>
Public Class LineChartContentsViewModel
    Inherits ContentsViewModelBase

    Public Sub New(contents As Contents, propertyChangeAction As Action)
        MyBase.New(contents, propertyChangeAction)
    End Sub

    <Attribute.LocalizedDisplayName("FontSize")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
    Public Property FontSize As Double
        Get
            Return Me.Contents.FontSize
        End Get
        Set(value As Double)
            Services.UndoRedoService.AddOperation(New Operation(Of Double)(Me.Contents, "FontSize", Me.Contents.FontSize, value, Sub() RaisePropertyChanged("FontSize")), False)
            Me.Contents.FontSize = value
            Me.PropertyChangeAction.Invoke()
            RaisePropertyChanged("FontSize")
        End Set
    End Property

    ''' <summary>
    ''' 创建用于显示的FrameworkElement
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Dim chart As New Chart()

        SetBaseValue(chart)

        ' Unlike the stacked parts, a single series with fixed Name and Value paths is added at
        ' once, and only its items arrive later.
        Dim series As New System.Windows.Controls.DataVisualization.Charting.LineSeries()

        Dim dependentAxis = New LinearAxis
        ' The value axis is vertical, and Name runs along the other axis.
        dependentAxis.Orientation = System.Windows.Controls.DataVisualization.Charting.AxisOrientation.Y

        ' The legend shows this fixed title for the single series.
        series.Title = "chart"
        series.IndependentValuePath = "Name"
        series.DependentValuePath = "Value"
        series.DependentRangeAxis = dependentAxis
        chart.Series.Add(series)

        chart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
        chart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
        chart.SetResourceReference(Chart.StyleProperty, "BaseChartStyle")

        ' デフォルトでは白くなっているため透過設定
        chart.Background = System.Windows.Media.Brushes.Transparent

        chart.SetBinding(Chart.FontSizeProperty, New System.Windows.Data.Binding() With {
                         .Path = New PropertyPath("FontSize"),
                         .Mode = System.Windows.Data.BindingMode.OneWay
                         })

        ' Items are set at ApplicationIdle on the UI dispatcher, so the chart first appears empty
        ' and then plots GetChartSampleData.
        Livet.DispatcherHelper.UIDispatcher.InvokeAsync(Sub()
                                                            series.ItemsSource = SampleData.GetChartSampleData
                                                        End Sub, System.Windows.Threading.DispatcherPriority.ApplicationIdle)

        Return chart
    End Function
End Class

''' <summary>
''' 柱形图部品Contents的ViewModel
''' </summary>
Public Class ColumnChartContentsViewModel
    Inherits ContentsViewModelBase

    Public Sub New(contents As Contents, propertyChangeAction As Action)
        MyBase.New(contents, propertyChangeAction)
    End Sub

    <Attribute.LocalizedDisplayName("FontSize")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
    Public Property FontSize As Double
        Get
            Return Me.Contents.FontSize
        End Get
        Set(value As Double)
            Services.UndoRedoService.AddOperation(New Operation(Of Double)(Me.Contents, "FontSize", Me.Contents.FontSize, value, Sub() RaisePropertyChanged("FontSize")), False)
            Me.Contents.FontSize = value
            Me.PropertyChangeAction.Invoke()
            RaisePropertyChanged("FontSize")
        End Set
    End Property

    ''' <summary>
    ''' 创建用于显示的FrameworkElement
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Dim chart As New Chart()

        SetBaseValue(chart)

        ' This part is laid out the same way as the line part, drawing columns instead of a line.
        Dim series As New System.Windows.Controls.DataVisualization.Charting.ColumnSeries()

        Dim dependentAxis = New LinearAxis
        dependentAxis.Orientation = System.Windows.Controls.DataVisualization.Charting.AxisOrientation.Y

        series.Title = "chart"
        series.IndependentValuePath = "Name"
        series.DependentValuePath = "Value"
        ' Because the value axis is vertical, column heights follow Value.
        series.DependentRangeAxis = dependentAxis
        chart.Series.Add(series)

        chart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
        chart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
        chart.SetResourceReference(Chart.StyleProperty, "BaseChartStyle")

        ' デフォルトでは白くなっているため透過設定
        chart.Background = System.Windows.Media.Brushes.Transparent

        chart.SetBinding(Chart.FontSizeProperty, New System.Windows.Data.Binding() With {
                         .Path = New PropertyPath("FontSize"),
                         .Mode = System.Windows.Data.BindingMode.OneWay
                         })

        ' Loading is deferred as in the line part, and the binding and styles above are already in
        ' place when the items arrive.
        Livet.DispatcherHelper.UIDispatcher.InvokeAsync(Sub()
                                                            series.ItemsSource = SampleData.GetChartSampleData
                                                        End Sub, System.Windows.Threading.DispatcherPriority.ApplicationIdle)

        Return chart
    End Function
End Class

End Namespace
