' Builds a horizontal bar chart that plots one column of many bound records along a numeric X
' axis. The axis limits, font size and foreground are bound to this view model.
' CreateFrameworkElement builds the chart and its single series once. SetBindDatas makes sure they
' exist, turns the records into a DataView (sorted by a configured column when the first record
' has it) and assigns it to the series on the UI dispatcher, or clears the series when there is
' nothing to show.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Controls.DataVisualization.Charting
Imports Livet
Imports GARMETRO.Data

Namespace ViewModels
    Public Class BarChartDisplayContentsViewModel
        Inherits HeavyDisplayContentsViewModelBase

        Public Sub New(viewContents As Models.ViewContents)
            MyBase.New(viewContents)
        End Sub

#Region "ViewContents"
#Region "Value"
        ''' <summary>
        ''' ViewContents FontSizeValue
        ''' </summary>
        Public ReadOnly Property FontSizeValue As Double
            Get
                ' Each value getter asks ViewContents again with the current BindData on every
                ' read.
                Return ViewContents.GetFontSize(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents ForegroundValue
        ''' </summary>
        Public ReadOnly Property ForegroundValue As Color
            Get
                Return ViewContents.GetForeground(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents MaximumValue
        ''' </summary>
        Public ReadOnly Property MaximumValue As Double?
            Get
                Return ViewContents.GetMaximum(Of Double?)(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents MinimumValue
        ''' </summary>
        Public ReadOnly Property MinimumValue As Double?
            Get
                Return ViewContents.GetMinimum(Of Double?)(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents ChartSeriesColor
        ''' </summary>
        Public ReadOnly Property SeriesColor As Color
            Get
                Return ViewContents.GetChartSeriesColor(BindData)
            End Get
        End Property
#End Region
#End Region

#Region "Binding"
        ''' <summary>
        ''' Set data for binding.
        ''' </summary>
        ''' <param name="datas">Binding source data. This is Key Value Store.</param>
        Public Overrides Sub SetBindDatas(datas As IEnumerable(Of Dictionary(Of String, String)))
            MyBase.SetBindDatas(datas)

            ' Series is used right after this, so a chart that has not yet been requested is
            ' created first. Invoke waits until that finishes on the UI thread.
            If IsNothing(Me.Chart) Then
                DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                         CreateFrameworkElement()
                                                     End Sub)
            End If

            ' Data is shown only when a dependent column is configured and there is at least one
            ' record. Otherwise the Else branch empties the series.
            If Not String.IsNullOrEmpty(Me.Series.DependentValuePath) AndAlso
               Not IsNothing(datas) AndAlso
               datas.Any Then

                Dim view As DataView = Nothing
                ' Sorting needs a configured sort column that the first record also contains.
                ' Later records are not checked.
                If Not IsNothing(Me.ViewContents.SortBindSetting.BindColmun) Then
                    If datas.Any Then
                        Dim first = datas.First
                        Dim value As String = Nothing

                        If first.TryGetValue(Me.ViewContents.SortBindSetting.BindColmun.ColumnName, value) Then

                            ' The table carries the sort column, the dependent column and the
                            ' independent column. Its DefaultView becomes the items source.
                            view = datas.
                            ToDataTable(New String() {Me.ViewContents.SortBindSetting.BindColmun.ColumnName},
                                        New String() {Me.Series.DependentValuePath},
                                        Me.Series.IndependentValuePath).
                            DefaultView
                            ' CBool of the order setting picks the direction: True gives ascending
                            ' and False gives descending. For example, a sort column Score with a
                            ' false setting yields "Score DESC".
                            Dim sv = If(CBool(Me.ViewContents.OrderBindSetting.DefaultValue), "ASC", "DESC")
                            view.Sort = Me.ViewContents.SortBindSetting.BindColmun.ColumnName & " " & sv
                        End If
                    End If
                End If

                ' Without a usable sort column, the table is built with no sort columns and the
                ' view gets no Sort expression.
                If IsNothing(view) Then
                    view = datas.
                    ToDataTable(Nothing,
                                New String() {Me.Series.DependentValuePath},
                                Me.Series.IndependentValuePath).
                    DefaultView
                End If

                ' The series belongs to the UI thread, so its items source is changed only through
                ' the dispatcher.
                DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                         CType(Me.Series, DataPointSeries).ItemsSource = view
                                                     End Sub)
            Else
                DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                         CType(Me.Series, DataPointSeries).ItemsSource = Nothing
                                                     End Sub)
            End If
        End Sub
#End Region

#Region "WPF FrameworkElement"
        ''' <summary>
        ''' Both stay null until CreateFrameworkElement runs and are then reused.
        ''' </summary>
        Private Property Chart As Chart
        Private Property Series As BarSeries
#End Region

#Region "CreateFrameworkElement"
        ''' <summary>
        ''' diplay contents implements 
        ''' </summary>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            ' The chart is built once and later calls return the same one, so the series paths,
            ' point colour and axis are fixed at that point.
            If IsNothing(Me.Chart) Then
                Dim newChart = New Chart
                SetBaseValue(newChart, True)
                ' The data context is this view model, so the font, foreground and axis bindings
                ' resolve to its properties.
                newChart.SetValue(FrameworkElement.DataContextProperty, Me)
                newChart.SetBinding(Controls.Control.FontSizeProperty,
                                    New Binding With {.Path = New PropertyPath(NameOf(FontSizeValue)),
                                                      .Mode = BindingMode.OneWay})
                newChart.SetBinding(Controls.Control.ForegroundProperty,
                                    New Binding With {.Path = New PropertyPath(NameOf(ForegroundValue)),
                                                      .Mode = BindingMode.OneWay,
                                                      .Converter = New ColorToBrushConverter})
                ' Resource references look these styles up by key and follow later changes to the
                ' resources.
                newChart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
                newChart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
                newChart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")

                newChart.Background = Brushes.Transparent

                ' In a BarSeries the dependent values run horizontally, so the numeric axis built
                ' next is an X axis.
                Me.Series = New BarSeries

                Dim xs = New LinearAxis
                xs.Orientation = AxisOrientation.X
                Me.Series.Title = String.Empty

                ' Unbound columns leave the paths unset. An empty dependent path later makes
                ' SetBindDatas clear the series.
                If Not IsNothing(Me.ViewContents.IndependentValuePathBindSetting.BindColmun) Then
                    Me.Series.IndependentValuePath = Me.ViewContents.IndependentValuePathBindSetting.BindColmun.ColumnName
                End If
                If Not IsNothing(Me.ViewContents.DependentValuePathBindSetting.BindColmun) Then
                    Me.Series.DependentValuePath = Me.ViewContents.DependentValuePathBindSetting.BindColmun.ColumnName
                End If

                ' The point style targets BarDataPoint and takes SeriesColor once, at creation.
                ' Its brushes are fixed, not bound, so colour changes in later data do not reach
                ' it.
                Dim dps = New Style(GetType(BarDataPoint))
                dps.Setters.Add(New Setter(Controls.Control.BackgroundProperty, New SolidColorBrush(Me.SeriesColor)))
                dps.Setters.Add(New Setter(Controls.Control.BorderBrushProperty, New SolidColorBrush(Me.SeriesColor)))
                dps.Setters.Add(New Setter(Controls.Control.BorderThicknessProperty, New Thickness(200)))

                Me.Series.DataPointStyle = dps

                xs.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")

                ' The X axis limits are bound one-way to MaximumValue and MinimumValue. A null
                ' from either passes through to the nullable axis property.
                xs.SetBinding(NumericAxis.MaximumProperty,
                              New Binding With {.Path = New PropertyPath(NameOf(MaximumValue)),
                                                .Mode = BindingMode.OneWay})
                xs.SetBinding(NumericAxis.MinimumProperty,
                              New Binding With {.Path = New PropertyPath(NameOf(MinimumValue)),
                                                .Mode = BindingMode.OneWay})
                ' The bar lengths are measured on this X axis.
                Me.Series.DependentRangeAxis = xs
                newChart.Series.Add(Me.Series)

                Me.Chart = newChart
            End If

            Return Me.Chart
        End Function
#End Region
    End Class
End Namespace
