' Describes a stacked column chart element for the designer: which settings it exposes and how to
' build the WPF chart for its preview. BindSettings and ColumnPropertiesSetting are created lazily
' on first access and then reused. CreateFrameworkElement builds a Chart whose data context is
' this view model and fills one stacked series from the sample data. It binds axis limits, font
' size and foreground one way to the DefaultValue of the matching setting view models, so edits to
' those settings flow into the chart.
Imports Models
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

Imports System.Windows.Controls

Namespace ViewModels
Public Class StackedColumnChartViewContentsViewModel
    Inherits ChartViewContentsBaseViewModelBase


    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub


    ''' <summary>
    ''' Built on first read and cached; the order of the Add calls is the order of the returned
    ''' list.
    ''' </summary>
    Private _BindSettings As List(Of IBindSettingViewModel)
    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            If IsNothing(_BindSettings) Then
                _BindSettings = New List(Of IBindSettingViewModel)
                _BindSettings.Add(Me.FontSizeBindSetting)
                _BindSettings.Add(Me.ForegroundBindSetting)
                _BindSettings.Add(Me.IndependentValuePathBindSetting)
                _BindSettings.Add(Me.ColumnPropertiesSetting)
                _BindSettings.Add(Me.MaximumBindSetting)
                _BindSettings.Add(Me.MinimumBindSetting)
                _BindSettings.Add(Me.LegendFontSizeBindSetting)
                _BindSettings.Add(Me.TooltipFontSizeBindSetting)
                _BindSettings.Add(Me.GridLineColorBindSettingModel)
                _BindSettings.Add(Me.IsTickLabelAutoSkipBindSetting)
                _BindSettings.Add(Me.IsVisibleValueAxisLabelTicksBindSetting)
                _BindSettings.Add(Me.IsVisibleValueLabelBindSetting)
                _BindSettings.Add(Me.IsDisplayChartLegendBindSetting)
                _BindSettings.Add(SortBindSetting)
                _BindSettings.Add(OrderBindSetting)
                _BindSettings.Add(VisibilityBindSetting)

            End If


            Return _BindSettings
        End Get
    End Property

    Private _ColumnProperties As ColumnPropertySettingViewModel
    Public ReadOnly Property ColumnPropertiesSetting As ColumnPropertySettingViewModel
        Get
            ' Created once and reused, labelled with the AxisSetting resource and tied to the same
            ' ViewContents and change callback as this view model.
            If IsNothing(_ColumnProperties) Then
                _ColumnProperties = New ColumnPropertySettingViewModel(My.Resources.AxisSetting, Me.ViewContents, Me.PropertyChangeAction, Nothing)
            End If
            Return _ColumnProperties
        End Get
    End Property


    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Dim _mychart As New System.Windows.Controls.DataVisualization.Charting.Chart
        Me.SetBaseValue(_mychart, True)
        ' The chart bindings below use relative paths such as FontSizeBindSetting.DefaultValue,
        ' resolved against this view model.
        _mychart.SetValue(Control.DataContextProperty, Me)


        Dim series As New System.Windows.Controls.DataVisualization.Charting.StackedColumnSeries
        Dim axis As New System.Windows.Controls.DataVisualization.Charting.LinearAxis

        Dim d = SampleData.GetStackedChartSampleData
        ' One SeriesDefinition per sample item, with index i choosing the property: with three
        ' items the stacks read Value1, Value2 and Value3 of every item, so the item type needs a
        ' ValueN property for each item. Select is deferred, so the definitions are only built as
        ' the loop below enumerates them.
        Dim sDef = d.Select(
                Function(s As SampleData.StackedDataItem, i As Integer) As System.Windows.Controls.DataVisualization.Charting.SeriesDefinition
                    Dim sDefinition As System.Windows.Controls.DataVisualization.Charting.SeriesDefinition =
                    New System.Windows.Controls.DataVisualization.Charting.SeriesDefinition With {
                        .DependentValuePath = $"Value{i + 1}",
                        .IndependentValuePath = "Name",
                        .ItemsSource = SampleData.GetStackedChartSampleData
                    }
                    ' The palette is sized to the item count so index i gets its own shade, used
                    ' for both fill and border of that definition's points.
                    Dim myBrushs() = Models.ColorPalettes.GetColors("cb-Blues", SampleData.GetStackedChartSampleData.Count)

                    Dim tItem = New Style(GetType(System.Windows.Controls.DataVisualization.Charting.DataPoint))
                    tItem.Setters.Add(New Setter(Control.BackgroundProperty, New SolidColorBrush(myBrushs(i))))
                    tItem.Setters.Add(New Setter(Control.BorderBrushProperty, New SolidColorBrush(myBrushs(i))))
                    tItem.Setters.Add(New Setter(Control.BorderThicknessProperty, New Thickness(200)))
                    sDefinition.DataPointStyle = tItem

                    Return sDefinition
                End Function)

        For Each v In sDef
            series.SeriesDefinitions.Add(v)
        Next

        _mychart.Series.Add(series)


        ' Y orientation puts the numeric values on the vertical axis, so segments stack upward
        ' into columns.
        axis.Orientation = Charting.AxisOrientation.Y
        axis.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
        ' OneWay: the axis limits follow the Maximum and Minimum settings, but changes on the axis
        ' never write back into them.
        axis.SetBinding(Charting.NumericAxis.MaximumProperty, New Binding("MaximumBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay})
        axis.SetBinding(Charting.NumericAxis.MinimumProperty, New Binding("MinimumBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay})


        series.DependentAxis = axis


        _mychart.SetBinding(Control.FontSizeProperty, New Binding("FontSizeBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay})
        ' Foreground needs a Brush, hence the converter on the setting value.
        _mychart.SetBinding(Control.ForegroundProperty, New Binding("ForegroundBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})

        ' Resource references are looked up by key at run time, so the styles follow the
        ' application's resource dictionaries.
        _mychart.SetResourceReference(Charting.Chart.LegendStyleProperty, "LegendStyle2")
        _mychart.SetResourceReference(Charting.Chart.TitleStyleProperty, "TitleStyle2")
        _mychart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")
        ' A local value outranks any setter in BaseChartStyle, so the chart stays transparent
        ' whatever that style sets.
        _mychart.Background = Brushes.Transparent

        Return _mychart
    End Function
End Class
End Namespace
