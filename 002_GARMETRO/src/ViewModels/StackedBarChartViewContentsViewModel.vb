' Describes a stacked bar chart element for the designer, built like the stacked column element
' except that values run along a horizontal axis. Its settings list and column property setting
' are built lazily and cached. CreateFrameworkElement makes a Chart whose data context is this
' view model, adds one stacked bar series built from the sample data, and binds the axis limits,
' font size and foreground one way to the setting view models' DefaultValue.
Imports Models
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media

Imports System.Windows.Controls

Namespace ViewModels
Public Class StackedBarChartViewContentsViewModel
    Inherits ChartViewContentsBaseViewModelBase


    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)
    End Sub


    ''' <summary>
    ''' Created on first read and cached; unlike the column chart it carries no value-label
    ''' visibility setting and lists grid line colour before the legend font size.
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
                _BindSettings.Add(Me.GridLineColorBindSettingModel)
                _BindSettings.Add(Me.LegendFontSizeBindSetting)
                _BindSettings.Add(Me.TooltipFontSizeBindSetting)
                _BindSettings.Add(Me.IsTickLabelAutoSkipBindSetting)
                _BindSettings.Add(Me.IsVisibleValueAxisLabelTicksBindSetting)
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
            ' Built once with the AxisSetting resource as its label and shared with BindSettings
            ' through this property.
            If IsNothing(_ColumnProperties) Then
                _ColumnProperties = New ColumnPropertySettingViewModel(My.Resources.AxisSetting, Me.ViewContents, Me.PropertyChangeAction, Nothing)
            End If
            Return _ColumnProperties
        End Get
    End Property

    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        Dim _mychart As New System.Windows.Controls.DataVisualization.Charting.Chart
        Me.SetBaseValue(_mychart, True)
        ' Setting the data context first lets the relative binding paths below resolve against
        ' this view model.
        _mychart.SetValue(Control.DataContextProperty, Me)

        Dim series As New System.Windows.Controls.DataVisualization.Charting.StackedBarSeries
        Dim axis As New System.Windows.Controls.DataVisualization.Charting.LinearAxis

        Dim d = SampleData.GetStackedChartSampleData
        ' Index i maps each sample item to a definition reading Value{i+1}: item 0 reads Value1
        ' and item 1 reads Value2, while every definition uses Name as its category and the whole
        ' sample list as its items. The query is deferred until the loop below.
        Dim sDef = d.Select(
                Function(s As SampleData.StackedDataItem, i As Integer) As System.Windows.Controls.DataVisualization.Charting.SeriesDefinition
                    Dim sDefinition As System.Windows.Controls.DataVisualization.Charting.SeriesDefinition =
                    New System.Windows.Controls.DataVisualization.Charting.SeriesDefinition With {
                        .DependentValuePath = $"Value{i + 1}",
                        .IndependentValuePath = "Name",
                        .ItemsSource = SampleData.GetStackedChartSampleData
                    }
                    ' One shade per sample item, so myBrushs(i) lines up with definition i; fill
                    ' and border share that colour.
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


        ' X orientation makes the numeric axis horizontal, so segments stack sideways into bars.
        axis.Orientation = Charting.AxisOrientation.X
        axis.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")

        ' OneWay keeps the Maximum and Minimum settings as the only source of the limits; nothing
        ' on the axis writes back.
        axis.SetBinding(Charting.NumericAxis.MaximumProperty, New Binding("MaximumBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay})
        axis.SetBinding(Charting.NumericAxis.MinimumProperty, New Binding("MinimumBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay})

        ' Assigning the axis here is what applies the bound limits and axis style to the stacked
        ' values.
        series.DependentAxis = axis

        _mychart.SetBinding(Control.FontSizeProperty, New Binding("FontSizeBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay})
        ' The converter turns the setting value into the Brush that Foreground requires.
        _mychart.SetBinding(Control.ForegroundProperty, New Binding("ForegroundBindSetting.DefaultValue") With {.Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})

        _mychart.SetResourceReference(Charting.Chart.LegendStyleProperty, "LegendStyle2")
        _mychart.SetResourceReference(Charting.Chart.TitleStyleProperty, "TitleStyle2")
        _mychart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")
        ' Set as a local value so it wins over the BaseChartStyle applied just above.
        _mychart.Background = Brushes.Transparent

        Return _mychart
    End Function
End Class
End Namespace
