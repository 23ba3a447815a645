' Builds a line chart whose primary series plots one column of many bound records against a left
' numeric axis. An optional second series, either line or column, is plotted against a right axis.
' CreateFrameworkElement builds the chart once and binds its font size, foreground and axis limits
' to this view model. SetBindDatas makes sure the chart exists, turns the records into one
' DataView per series (optionally sorted by a configured column) and assigns those views as items
' sources. Whether the second series exists depends on UseAxis2 at the moment the chart is built.
' SetBindDatas reaches chart objects only through the UI dispatcher.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Controls.DataVisualization.Charting
Imports Livet
Imports GARMETRO.Data

Namespace ViewModels
    Public Class LineChartDisplayContentsViewModel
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
                ' Like the other value getters here, this is evaluated against the current
                ' BindData on every read rather than stored.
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
                ' The value is nullable, so a setting with no value passes null to the axis
                ' Maximum it is bound to.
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
        Public ReadOnly Property Series1Color As Color
            Get
                Return ViewContents.GetChartSeriesColor(BindData)
            End Get
        End Property
        ''' <summary>
        ''' Wheter enabled Chart Type 2 or not.
        ''' <br/>If ChartType2 and DependentValuePath2's BindColumn available then Enabled.
        ''' </summary>
        Public ReadOnly Property UseAxis2 As Boolean
            Get
                ' Both conditions must hold: a chart type other than None, and a configured column
                ' for the second dependent value. ChartType2 is read from the bound data, so the
                ' result can differ between calls.
                Return Me.ChartType2 <> Models.ViewParts.ChartType.なし AndAlso Not IsNothing(Me.ViewContents.DependentValuePath2BindSetting.BindColmun)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents ChartType in Sub Axis.
        ''' </summary>
        Public ReadOnly Property ChartType2 As Models.ViewParts.ChartType
            Get
                Return ViewContents.GetChartType2(Of Models.ViewParts.ChartType)(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents MaximumValue in Sub Axis.
        ''' </summary>
        Public ReadOnly Property Maximum2Value As Double?
            Get
                Return ViewContents.GetMaximum2(Of Double?)(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents MinimumValue in Sub Axis.
        ''' </summary>
        Public ReadOnly Property Minimum2Value As Double?
            Get
                Return ViewContents.GetMinimum2(Of Double?)(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents ChartSeriesColor in Sub Axis.
        ''' </summary>
        Public ReadOnly Property Series2Color As Color
            Get
                Return ViewContents.GetChartSeries2Color(BindData)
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

            ' Data can arrive before anything has asked for the chart, and Series is dereferenced
            ' just below, so the chart is created here first. Invoke blocks until creation on the
            ' UI thread has finished.
            If IsNothing(Me.Chart) Then
                DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                         CreateFrameworkElement()
                                                     End Sub)
            End If

            ' Records are shown only when the primary series has a dependent column and at least
            ' one record exists. Otherwise the Else branch clears the series.
            If Not String.IsNullOrEmpty(Me.Series.DependentValuePath) AndAlso
               Not IsNothing(datas) AndAlso
               datas.Any Then

                Dim view As DataView = Nothing
                Dim view2 As DataView = Nothing

                ' Sorting applies only when a sort column is configured and the first record
                ' contains that key. Only the first record is checked.
                If Not IsNothing(Me.ViewContents.SortBindSetting.BindColmun) Then
                    If datas.Any Then
                        Dim first = datas.First
                        Dim value As String = Nothing
                        If first.TryGetValue(Me.ViewContents.SortBindSetting.BindColmun.ColumnName, value) Then
                            ' The table gets the sort column, the series' dependent column and its
                            ' independent column. Its DefaultView is what the chart will read.
                            view = datas.
                                ToDataTable(New String() {Me.ViewContents.SortBindSetting.BindColmun.ColumnName},
                                            New String() {Me.Series.DependentValuePath},
                                            Me.Series.IndependentValuePath).
                                DefaultView
                            ' The order setting's default value goes through CBool: True sorts
                            ' ascending and False sorts descending. For example, a sort column
                            ' named Sales with a true setting gives the sort expression "Sales
                            ' ASC".
                            Dim sv = If(CBool(Me.ViewContents.OrderBindSetting.DefaultValue), "ASC", "DESC")
                            view.Sort = Me.ViewContents.SortBindSetting.BindColmun.ColumnName & " " & sv

                            ' The second series gets its own table, built from its own dependent
                            ' and independent columns with the same sort column.
                            If UseAxis2 AndAlso Not IsNothing(Me.Series2) Then
                                view2 = datas.
                                    ToDataTable(New String() {Me.ViewContents.SortBindSetting.BindColmun.ColumnName},
                                                New String() {Me.Series2.DependentValuePath},
                                                Me.Series2.IndependentValuePath).
                                    DefaultView
                                view2.Sort = Me.ViewContents.SortBindSetting.BindColmun.ColumnName & " " & sv
                            End If
                        End If
                    End If
                End If

                ' This branch is reached when no sort column is configured or the first record
                ' lacks it. The tables are then built with no sort columns, and no Sort expression
                ' is applied.
                If IsNothing(view) Then
                    view = datas.
                        ToDataTable(Nothing,
                                    New String() {Me.Series.DependentValuePath},
                                    Me.Series.IndependentValuePath).
                        DefaultView
                    If UseAxis2 AndAlso Not IsNothing(Me.Series2) Then
                        view2 = datas.
                            ToDataTable(Nothing,
                                        New String() {Me.Series2.DependentValuePath},
                                        Me.Series2.IndependentValuePath).
                            DefaultView
                    End If
                End If

                ' Items sources are replaced on the UI thread because the series are WPF elements
                ' owned by it.
                DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                         CType(Me.Series, DataPointSeries).ItemsSource = view
                                                         If Not IsNothing(Me.Series2) Then
                                                             ' Series2 exists only if UseAxis2 was true when the
                                                             ' chart was built.
                                                             Me.Series2.ItemsSource = view2
                                                         End If
                                                     End Sub)
            Else
                ' With no dependent column or no records, the series are emptied rather than left
                ' showing earlier data.
                DispatcherHelper.UIDispatcher.Invoke(Sub()
                                                         CType(Me.Series, DataPointSeries).ItemsSource = Nothing
                                                         If Not IsNothing(Me.Series2) Then
                                                             Me.Series2.ItemsSource = Nothing
                                                         End If
                                                     End Sub)
            End If
        End Sub
#End Region

#Region "WPF FrameworkElement"
        ''' <summary>
        ''' Chart, Series and Series2 are created together by CreateFrameworkElement and stay null
        ''' until then.
        ''' </summary>
        Private Property Chart As Chart
        Private Property Series As LineSeries
        Private Property Series2 As DataPointSeries
#End Region

#Region "CreateFrameworkElement"
        ''' <summary>
        ''' diplay contents implements 
        ''' </summary>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            ' The chart is built once and later calls return the same one, so the axis setup and
            ' the choice of second series are fixed at that point.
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
                ' Resource references look the styles up by key and follow later changes to those
                ' resources.
                newChart.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
                newChart.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")

                newChart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")
                newChart.Background = Brushes.Transparent

                Me.Series = New LineSeries
                Dim ys = New LinearAxis
                ys.Orientation = AxisOrientation.Y
                ys.Location = AxisLocation.Left

                Me.Series.Title = String.Empty

                ' The paths stay unset when no column is bound. An empty dependent path later
                ' makes SetBindDatas clear the data instead of building views.
                If Not IsNothing(Me.ViewContents.IndependentValuePathBindSetting.BindColmun) Then
                    Me.Series.IndependentValuePath = Me.ViewContents.IndependentValuePathBindSetting.BindColmun.ColumnName
                End If
                If Not IsNothing(Me.ViewContents.DependentValuePathBindSetting.BindColmun) Then
                    Me.Series.DependentValuePath = Me.ViewContents.DependentValuePathBindSetting.BindColmun.ColumnName
                End If

                ' The point style takes Series1Color once, at creation. Its brushes are fixed
                ' values, not bindings, so a colour change in later data does not reach this
                ' series.
                Dim dps = New Style(GetType(DataPoint))
                dps.Setters.Add(New Setter(Controls.Control.BackgroundProperty, New SolidColorBrush(Me.Series1Color)))
                dps.Setters.Add(New Setter(Controls.Control.BorderBrushProperty, New SolidColorBrush(Me.Series1Color)))
                dps.Setters.Add(New Setter(Controls.Control.BorderThicknessProperty, New Thickness(200)))

                Me.Series.DataPointStyle = dps

                ys.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
                ' The left axis limits follow MaximumValue and MinimumValue through one-way
                ' bindings, which are re-read whenever a change is notified for them.
                ys.SetBinding(NumericAxis.MaximumProperty,
                              New Binding With {.Path = New PropertyPath(NameOf(MaximumValue)),
                                                .Mode = BindingMode.OneWay})
                ys.SetBinding(NumericAxis.MinimumProperty,
                              New Binding With {.Path = New PropertyPath(NameOf(MinimumValue)),
                                                .Mode = BindingMode.OneWay})

                Me.Series.DependentRangeAxis = ys

                newChart.Series.Add(Me.Series)

                ' UseAxis2 is evaluated here against the data bound at this moment. If it is false
                ' now, Series2 stays null for the life of the chart.
                If UseAxis2 Then
                    Dim newSeries2 As DataPointSeries
                    ' Only Line and Column are built. None cannot reach here because UseAxis2
                    ' excludes it, and any other type throws NotSupportedException.
                    Select Case Me.ChartType2
                        Case Models.ViewParts.ChartType.線グラフ
                            newSeries2 = New LineSeries
                        Case Models.ViewParts.ChartType.棒グラフ
                            newSeries2 = New ColumnSeries
                        Case Else
                            Throw New NotSupportedException("Not Supported Chart Type.")
                    End Select

                    ' The second series gets its own fixed point style from Series2Color, taken
                    ' once at creation like the first.
                    Dim dps2 = New Style(GetType(DataPoint))
                    dps2.Setters.Add(New Setter(Controls.Control.BackgroundProperty, New SolidColorBrush(Me.Series2Color)))
                    dps2.Setters.Add(New Setter(Controls.Control.BorderBrushProperty, New SolidColorBrush(Me.Series2Color)))
                    dps2.Setters.Add(New Setter(Controls.Control.BorderThicknessProperty, New Thickness(200)))

                    newSeries2.DataPointStyle = dps2

                    ' The second series uses the same independent column as the first, so both
                    ' share the same category values.
                    If Not IsNothing(Me.ViewContents.IndependentValuePathBindSetting.BindColmun) Then
                        newSeries2.IndependentValuePath = Me.ViewContents.IndependentValuePathBindSetting.BindColmun.ColumnName
                    End If
                    ' Is compares the two strings as object references, so the path is set unless
                    ' both refer to the very same string instance.
                    If Not IsNothing(Me.ViewContents.DependentValuePath2BindSetting.BindColmun) AndAlso
                        Not Me.Series.DependentValuePath Is Me.ViewContents.DependentValuePath2BindSetting.BindColmun.ColumnName Then
                        newSeries2.DependentValuePath = Me.ViewContents.DependentValuePath2BindSetting.BindColmun.ColumnName
                    End If

                    ' The right-side axis gives the second series its own scale, with limits bound
                    ' to Maximum2Value and Minimum2Value.
                    Dim ys2 = New LinearAxis
                    ys2.Orientation = AxisOrientation.Y
                    ys2.Location = AxisLocation.Right
                    ys2.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
                    ys2.SetBinding(NumericAxis.MaximumProperty,
                                  New Binding With {.Path = New PropertyPath(NameOf(Maximum2Value)),
                                                    .Mode = BindingMode.OneWay})
                    ys2.SetBinding(NumericAxis.MinimumProperty,
                                  New Binding With {.Path = New PropertyPath(NameOf(Minimum2Value)),
                                                    .Mode = BindingMode.OneWay})

                    ' DependentRangeAxis is set through the concrete series type because the
                    ' variable is typed as DataPointSeries, which does not declare it.
                    Select Case Me.ChartType2
                        Case Models.ViewParts.ChartType.線グラフ
                            CType(newSeries2, LineSeries).DependentRangeAxis = ys2
                        Case Models.ViewParts.ChartType.棒グラフ
                            CType(newSeries2, ColumnSeries).DependentRangeAxis = ys2
                    End Select

                    Me.Series2 = newSeries2
                    ' Series(0) holds the primary series at this point. Replacing it removes the
                    ' primary, which is then added again after Series2, so the collection ends as
                    ' Series2 then Series and never holds the primary twice.
                    newChart.Series(0) = Me.Series2
                    newChart.Series.Add(Me.Series)
                End If

                Me.Chart = newChart
            End If

            Return Me.Chart
        End Function

#End Region
    End Class
End Namespace
