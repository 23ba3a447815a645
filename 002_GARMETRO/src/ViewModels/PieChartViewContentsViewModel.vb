' Supplies the editor view model for a pie chart part. It lists the chart's settings for editing
' and builds a Chart preview holding one PieSeries. The font, legend, tooltip, value path, label
' and sort settings are inherited from ChartViewContentsBaseViewModelBase, and only the color
' setting is declared here. The preview binds font size and foreground to those settings and fills
' the series with sample data once the UI dispatcher is idle.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Data
Imports GARMETRO.My.Resources
Imports Livet
Imports Models

Namespace ViewModels
Public Class PieChartViewContentsViewModel
    Inherits ChartViewContentsBaseViewModelBase
    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        MyBase.New(viewContents, propertyChangeAction)

    End Sub

    Private _BindSettings As List(Of IBindSettingViewModel)
    Public Overrides ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
        Get
            ' The list is built on the first read and reused, so it holds the same cached setting
            ' instances the preview binds to.
            If IsNothing(_BindSettings) Then
                _BindSettings = New List(Of IBindSettingViewModel)
                _BindSettings.Add(FontSizeBindSetting)
                _BindSettings.Add(ForegroundBindSetting)
                _BindSettings.Add(ColorBindSetting)
                _BindSettings.Add(IndependentValuePathBindSetting)
                _BindSettings.Add(DependentValuePathBindSetting)
                _BindSettings.Add(LegendFontSizeBindSetting)
                _BindSettings.Add(TooltipFontSizeBindSetting)
                _BindSettings.Add(IsVisibleValueLabelBindSetting)
                _BindSettings.Add(SortBindSetting)
                _BindSettings.Add(OrderBindSetting)
                _BindSettings.Add(VisibilityBindSetting)
            End If
            Return _BindSettings
        End Get
    End Property

    Private _ColorBindSetting As BindSettingViewModel(Of Media.Color)
    Public ReadOnly Property ColorBindSetting As BindSettingViewModel(Of Media.Color)
        Get
            ' The chart color is stored in the model's FillBindSetting.
            If IsNothing(_ColorBindSetting) Then _ColorBindSetting = New BindSettingViewModel(Of Media.Color)(My.Resources.Resources.Color, ViewContents.FillBindSetting, PropertyChangeAction, Nothing)
            Return _ColorBindSetting
        End Get
    End Property

    Public Overrides Function CreateFrameworkElement() As FrameworkElement


        Dim PieChart = New Chart
        SetBaseValue(PieChart, True)
        PieChart.SetValue(FrameworkElement.DataContextProperty, Me)

        ' The value paths are fixed to Name and Value here rather than read from the path
        ' settings. Each sample item must therefore expose those two properties for any slice to
        ' appear.
        Dim pieSeries = New PieSeries() With {.Title = String.Empty, .IndependentValuePath = "Name", .DependentValuePath = "Value"}
        PieChart.Series.Add(pieSeries)

        PieChart.SetBinding(PieChart.FontSizeProperty, New Binding() With {.Path = New PropertyPath("FontSizeBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})
        PieChart.SetBinding(PieChart.ForegroundProperty, New Binding() With {.Path = New PropertyPath("ForegroundBindSetting.DefaultValue"), .Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter()})
        ' Both styles are dynamic resource references, resolved once the chart sits in a tree that
        ' holds those keys.
        PieChart.SetResourceReference(PieChart.TitleStyleProperty, "TitleStyle2")
        PieChart.SetResourceReference(PieChart.StyleProperty, "BaseChartStyle")
        ' A transparent background lets whatever lies behind the part in the designer show
        ' through.
        PieChart.Background = Brushes.Transparent
        ' The chart is returned with an empty series. Data arrives at ApplicationIdle priority,
        ' after pending work on the UI thread has run.
        DispatcherHelper.UIDispatcher.InvokeAsync(
       Sub()
           pieSeries.ItemsSource = SampleData.GetChartSampleData()
       End Sub, Threading.DispatcherPriority.ApplicationIdle)
        Return PieChart


    End Function

End Class
End Namespace
