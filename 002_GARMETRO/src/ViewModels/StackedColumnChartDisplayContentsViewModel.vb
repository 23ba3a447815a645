' Draws a stacked column chart in which each data column except the independent one becomes a
' series stacked over the independent column's values. SetBindDatas builds one DataView per column
' from the rows. Then, on the UI thread, it attaches each view to its series definition, creating
' definitions for visible columns that have a column property. CreateFrameworkElement builds the
' chart once, and SetBindDatas calls it first when the chart does not yet exist.
Imports System.ComponentModel
Imports System.Data
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Threading
Imports Livet
Imports GARMETRO.Data

Namespace ViewModels

Public Class StackedColumnChartDisplayContentsViewModel
    Inherits HeavyDisplayContentsViewModelBase

    Sub New(viewContents As Models.ViewContents)
        MyBase.New(viewContents)
    End Sub

    ''' <summary>
    ''' Each of these getters evaluates a view contents setting against BindData, so its result can
    ''' change with the bound row.
    ''' </summary>
    Public ReadOnly Property FontSizeValue As Double
        Get
            Return Me.ViewContents.GetFontSize(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property ForegroundValue As Color
        Get
            Return Me.ViewContents.GetForeground(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property MaximumValue As Double?
        Get
            Return Me.ViewContents.GetMaximum(Of Double?)(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property MinimumValue As Double?
        Get
            Return Me.ViewContents.GetMinimum(Of Double?)(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property IndependentColumnName As String
        Get
            Return If(IsNothing(Me.ViewContents.IndependentValuePathBindSetting.BindColmun), Nothing, Me.ViewContents.IndependentValuePathBindSetting.BindColmun.ColumnName)
        End Get
    End Property

    Public ReadOnly Property ColumnProperties As IEnumerable(Of Models.ViewContentsColumnProperty)
        Get
            Return If(IsNothing(Me.ViewContents.ViewContentsColumnProperties), Nothing, Me.ViewContents.ViewContentsColumnProperties)
        End Get
    End Property

    Public Overrides Sub SetBindDatas(datas As IEnumerable(Of Dictionary(Of String, String)))
        MyBase.SetBindDatas(datas)
        If IsNothing(Me.Chart) Then
            DispatcherHelper.UIDispatcher.Invoke(
            Sub()
                Me.CreateFrameworkElement()
            End Sub)
        End If

        If Not String.IsNullOrEmpty(Me.IndependentColumnName) AndAlso Not IsNothing(datas) AndAlso datas.Any Then
            Dim dict As New Dictionary(Of String, DataView)
            ' Series columns come from the keys of the first row only. With rows holding Month,
            ' Sales and Cost and Month as the independent column, this yields views for Sales and
            ' Cost.
            Dim query = From k In datas.FirstOrDefault.Keys Where Not k = Me.IndependentColumnName
            For Each k In query
                Dim key = k
                Dim dtv As DataView
                Dim val As String
                ' Row order is reversed before each table is built. When the first row has the
                ' sort column, the view is sorted by it, ascending if the order setting's default
                ' is True and descending otherwise.
                If Not IsNothing(Me.ViewContents.SortBindSetting.BindColmun) AndAlso datas.Any Then
                    If datas.First.TryGetValue(Me.ViewContents.SortBindSetting.BindColmun.ColumnName, val) Then
                        dtv = datas.Reverse.ToDataTable({Me.ViewContents.SortBindSetting.BindColmun.ColumnName}, {key}, Me.IndependentColumnName).DefaultView
                        Dim order As String = If(Me.ViewContents.OrderBindSetting.DefaultValue, "ASC", "DESC")
                        dtv.Sort = Me.ViewContents.SortBindSetting.BindColmun.ColumnName & " " & order
                    Else
                        dtv = datas.Reverse.ToDataTable(Nothing, {key}, Me.IndependentColumnName).DefaultView
                    End If
                Else
                    dtv = datas.Reverse.ToDataTable(Nothing, {key}, Me.IndependentColumnName).DefaultView
                End If
                dict.Add(key, dtv)
            Next

            DispatcherHelper.UIDispatcher.Invoke(
            Sub()
                ' Definitions are matched to columns by DependentValuePath, so a refresh only
                ' swaps the ItemsSource of an existing series. A column with no column property,
                ' or one that is not visible, gets no new series.
                For Each set1 In dict
                    Dim def = Me.Series.SeriesDefinitions.FirstOrDefault(
                    Function(d)
                        Return d.DependentValuePath = set1.Key
                    End Function)

                    Dim setting = Me.ColumnProperties.FirstOrDefault(
                            Function(c)
                                Return c.ColumnDefinition.ColumnName = set1.Key
                            End Function)

                    If Not IsNothing(setting) Then

                        If setting.IsVisible Then
                            If Not IsNothing(def) Then
                                def.ItemsSource = set1.Value
                            Else
                                ' A new definition takes its colour from the column property and
                                ' is appended, so series stack in the order they are added.
                                def = New SeriesDefinition
                                def.ItemsSource = set1.Value
                                def.DependentValuePath = set1.Key
                                def.IndependentValuePath = Me.IndependentColumnName
                                Me.SetBackgroundColor(def, setting.BackgroundColor)
                                Me.Series.SeriesDefinitions.Add(def)
                            End If
                        End If
                    End If
                Next
            End Sub)

        Else
            ' Without an independent column or without rows, every series is emptied but kept, so
            ' the chart keeps its series and shows no points.
            DispatcherHelper.UIDispatcher.Invoke(
            Sub()
                For Each def In DirectCast(Me.Series, System.Windows.Controls.DataVisualization.Charting.DefinitionSeries).SeriesDefinitions
                    def.ItemsSource = Nothing
                Next
            End Sub)
        End If


    End Sub


    Private Property Chart As Chart

    Private Property Series As StackedColumnSeries

    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        If IsNothing(Me.Chart) Then
            Me.Chart = New Chart
            Me.SetBaseValue(Me.Chart, True)
            ' With the chart's DataContext set to this view model, the path bindings below,
            ' including the axis limits, resolve against its properties.
            Me.Chart.SetValue(FrameworkElement.DataContextProperty, Me)
            Me.Series = New StackedColumnSeries
            Dim axisY As New LinearAxis
            Me.Chart.Series.Add(Me.Series)
            axisY.Orientation = AxisOrientation.Y
            axisY.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
            axisY.SetBinding(LinearAxis.MaximumProperty,
                             New Binding With {
                                .Path = New PropertyPath("MaximumBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay})

            axisY.SetBinding(LinearAxis.MinimumProperty,
                             New Binding With {
                                .Path = New PropertyPath("MinimumBindSetting.DefaultValue"),
                                .Mode = BindingMode.OneWay})


            Me.Series.DependentAxis = axisY

            ' This FontSize binding is replaced by the later one to FontSizeValue, since a second
            ' SetBinding on the same property overrides the first.
            Me.Chart.SetBinding(Chart.FontSizeProperty, New Binding With {.Path = New PropertyPath("FontSizeBindSetting.DefaultValue"), .Mode = BindingMode.OneWay})

            Me.Chart.SetBinding(Chart.ForegroundProperty, New Binding With
            {
                .Path = New PropertyPath("ForegroundValue"),
                .Mode = BindingMode.OneWay,
                .Converter = New ColorToBrushConverter()
            })
            ' Styles are resource references, so they are looked up by key and follow later
            ' changes to those resources. The transparent background is a local value, so it takes
            ' precedence over any background a style sets.
            Me.Chart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
            Me.Chart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
            Me.Chart.SetResourceReference(Chart.StyleProperty, "BaseChartStyle")
            Me.Chart.SetBinding(Chart.FontSizeProperty, New Binding With {.Path = New PropertyPath("FontSizeValue"), .Mode = BindingMode.OneWay})
            Me.Chart.Background = Brushes.Transparent

            Return Me.Chart
        Else
            Return Me.Chart
        End If
    End Function

    ''' <summary>
    ''' Builds a DataPoint style so that every column of the series is filled and bordered in the
    ''' given colour.
    ''' </summary>
    Private Sub SetBackgroundColor(seriesDefinition As SeriesDefinition, color As Color)
        Dim style As New Style(GetType(DataPoint))
        style.Setters.Add(New Setter(DataPoint.BackgroundProperty, New SolidColorBrush(color)))
        style.Setters.Add(New Setter(DataPoint.BorderBrushProperty, New SolidColorBrush(color)))
        style.Setters.Add(New Setter(DataPoint.BorderThicknessProperty, New Thickness(200)))

        seriesDefinition.DataPointStyle = style
    End Sub


End Class

End Namespace
