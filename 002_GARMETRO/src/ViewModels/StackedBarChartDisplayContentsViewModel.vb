' Turns a set of bound rows into a WPF Toolkit stacked bar chart. SetBindDatas splits the rows
' into one DataView per non-category column and hands each visible one to a SeriesDefinition.
' CreateFrameworkElement builds the chart once and binds its axis range, font size and foreground
' to the read-only properties here. The chart and its StackedBarSeries are kept in private
' properties, so the element must exist before any series is filled, and every change to chart
' objects goes through the UI dispatcher.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Data
Imports System.Windows.Media
Imports Livet
Imports Models

Namespace ViewModels
    Public Class StackedBarChartDisplayContentsViewModel
        Inherits HeavyDisplayContentsViewModelBase

        Sub New(viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub

#Region "Binding"

        Public ReadOnly Property FontSizeValue As Double
            Get
                Return ViewContents.GetFontSize(BindData)
            End Get
        End Property

        Public ReadOnly Property ForegroundValue As Color
            Get
                Return ViewContents.GetForeground(BindData)
            End Get
        End Property

        ''' <summary>
        ''' Nullable, so an unset maximum reaches the axis's nullable Maximum as Nothing; GetMaximum
        ''' is told which type to return.
        ''' </summary>
        Public ReadOnly Property MaximumValue As Nullable(Of Double)
            Get
                Return ViewContents.GetMaximum(Of Nullable(Of Double))(BindData)
            End Get
        End Property

        Public ReadOnly Property MinimumValue As Nullable(Of Double)
            Get
                Return ViewContents.GetMinimum(Of Nullable(Of Double))(BindData)
            End Get
        End Property

        ''' <summary>
        ''' Name of the column used as the category axis, or Nothing when no column is bound;
        ''' SetBindDatas treats Nothing or an empty name as no category axis and clears all series.
        ''' </summary>
        Public ReadOnly Property IndependentColumnName As String
            Get
                If IsNothing(ViewContents.IndependentValuePathBindSetting.BindColmun) Then
                    Return Nothing
                Else
                    Return ViewContents.IndependentValuePathBindSetting.BindColmun.ColumnName
                End If
            End Get
        End Property

        Public ReadOnly Property ColumnProperties As IEnumerable(Of ViewContentsColumnProperty)
            Get
                If IsNothing(ViewContents.ViewContentsColumnProperties) Then
                    Return Nothing
                End If
                Return ViewContents.ViewContentsColumnProperties
            End Get
        End Property


#End Region

        Public Overrides Sub SetBindDatas(datas As IEnumerable(Of Dictionary(Of String, String)))
            MyBase.SetBindDatas(datas)
            ' The chart must exist before the series loop below, because Series is only assigned
            ' inside CreateFrameworkElement; Invoke runs that on the UI thread and waits for it to
            ' finish.
            If IsNothing(Chart) Then
                DispatcherHelper.UIDispatcher.Invoke(Sub() CreateFrameworkElement())
            End If

            If Not String.IsNullOrEmpty(IndependentColumnName) AndAlso Not IsNothing(datas) AndAlso datas.Any Then
                '項目軸としてバインドされている列名以外のものを取り出す
                Dim Dict = New Dictionary(Of String, DataView)
                ' Columns are taken only from the first row's keys, so a column that appears only
                ' in later rows gets no series; with first-row keys Month, Sales and Cost and
                ' Month as the category, the loop runs for Sales and Cost.
                Dim query = From k As String In datas.FirstOrDefault.Keys Where k <> IndependentColumnName

                For Each key In query
                    '並び替えのための列がある場合
                    Dim dv As DataView
                    If Not IsNothing(ViewContents.SortBindSetting.BindColmun) AndAlso datas.Any Then
                        '列が存在するか
                        Dim d = datas.First
                        Dim value As String = Nothing
                        ' Sorting applies only when the first row actually contains the sort
                        ' column; otherwise the view keeps the order it is built in.
                        If d.TryGetValue(ViewContents.SortBindSetting.BindColmun.ColumnName, value) Then
                            ' The sort column name is passed to ToDataTable with the value column,
                            ' and the view's Sort expression then names it; with sort column Sales
                            ' and OrderBindSetting.DefaultValue False, Sort becomes "Sales DESC".
                            dv = datas.ToDataTable({ViewContents.SortBindSetting.BindColmun.ColumnName}, {key}, IndependentColumnName).DefaultView()
                            Dim order As String = If(ViewContents.OrderBindSetting.DefaultValue, "ASC", "DESC")
                            dv.Sort = ViewContents.SortBindSetting.BindColmun.ColumnName & " " & order
                        Else
                            dv = datas.ToDataTable(Nothing, {key}, IndependentColumnName).DefaultView()
                        End If
                    Else
                        dv = datas.ToDataTable(Nothing, {key}, IndependentColumnName).DefaultView()
                    End If

                    ' Keys come from a single dictionary, so Add never sees a duplicate.
                    Dict.Add(key, dv)
                Next

                DispatcherHelper.UIDispatcher.Invoke(
                    Sub()
                        For Each pair As KeyValuePair(Of String, DataView) In Dict
                            ' An existing definition is matched by its DependentValuePath, so
                            ' repeated calls swap the data of the same series instead of adding
                            ' another one.
                            Dim sd = Series.SeriesDefinitions.FirstOrDefault(Function(d) d.DependentValuePath = pair.Key)
                            Dim col = ColumnProperties.FirstOrDefault(Function(c) c.ColumnDefinition.ColumnName = pair.Key)
                            ' Columns with no property entry, or marked invisible, get no new
                            ' data; a definition that already exists for them is left as it is.
                            If Not IsNothing(col) AndAlso col.IsVisible Then
                                If Not IsNothing(sd) Then
                                    sd.ItemsSource = pair.Value
                                Else
                                    ' A new definition gets the column's colour once, here; a
                                    ' reused definition keeps the style it was first given.
                                    sd = New SeriesDefinition
                                    sd.ItemsSource = pair.Value
                                    sd.DependentValuePath = pair.Key
                                    sd.IndependentValuePath = IndependentColumnName
                                    SetBackgroundColor(sd, col.BackgroundColor)
                                    Series.SeriesDefinitions.Add(sd)
                                End If
                            End If
                        Next
                    End Sub)
            Else
                '項目軸無しだと　バインドされている項目軸数分　各項目軸を参照するシリーズが必要　でも不明なため　項目軸を配列にして　データに入れる処理が必要
                DispatcherHelper.UIDispatcher.Invoke(
                    Sub()
                        ' Definitions stay on the chart with no data, so a later call with a
                        ' category column can refill them by key.
                        For Each sd In Series.SeriesDefinitions
                            sd.ItemsSource = Nothing
                        Next
                    End Sub)
            End If
        End Sub

#Region "Create FrameworkElement"

        Private Property Chart As Charting.Chart
        Private Property Series As Charting.StackedBarSeries

        ''' <summary>
        ''' Chartを新規作成し返す　WPF, WinFormクラスに依存します 
        ''' ある場合はWPFのFrameworkElementクラスの派生クラス以外は　Converterの重複復や追加をしてください
        ''' </summary>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            ' The chart is built once and kept in Chart; later calls return the same instance, so
            ' its bindings and series survive repeated calls.
            If IsNothing(Chart) Then
                Chart = New Charting.Chart
                Me.SetBaseValue(Chart, True)
                ' DataContext is this view model, so the property paths in the bindings below,
                ' such as MaximumValue, resolve against the properties in the Binding region.
                Chart.SetValue(FrameworkElement.DataContextProperty, Me)

                Series = New Charting.StackedBarSeries
                ' A numeric axis laid out along X serves as the dependent axis, so stacked values
                ' run horizontally and the categories go along the other axis.
                Dim dSeries = New Charting.LinearAxis

                Chart.Series.Add(Series)

                dSeries.Orientation = Charting.AxisOrientation.X
                dSeries.SetResourceReference(FrameworkElement.StyleProperty, "ChartLinearAxisStyle")
                dSeries.SetBinding(Charting.NumericAxis.MaximumProperty, New Binding With {.Path = New PropertyPath("MaximumValue"), .Mode = BindingMode.OneWay})
                dSeries.SetBinding(Charting.NumericAxis.MinimumProperty, New Binding With {.Path = New PropertyPath("MinimumValue"), .Mode = BindingMode.OneWay})
                Series.DependentAxis = (dSeries)

                Chart.SetBinding(Chart.FontSizeProperty, New Binding With {.Path = New PropertyPath("FontSizeValue"), .Mode = BindingMode.OneWay})
                ' Foreground needs a Brush while ForegroundValue is a Color, hence the converter.
                Chart.SetBinding(Chart.ForegroundProperty, New Binding With {.Path = New PropertyPath("ForegroundValue"), .Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})

                ' Styles are resource references, looked up by key once the chart is in the tree
                ' and updated if the resource changes; the local Background set afterwards takes
                ' precedence over any background in BaseChartStyle.
                Chart.SetResourceReference(Charting.Chart.LegendStyleProperty, "LegendStyle2")
                Chart.SetResourceReference(Charting.Chart.TitleStyleProperty, "TitleStyle2")
                Chart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")
                Chart.Background = Brushes.Transparent

                Return Chart
            Else
                Return Chart
            End If

        End Function

        ''' <summary>
        ''' Gives every data point of the series the same colour for fill and border, so each
        ''' stacked segment shows in the column's colour.
        ''' </summary>
        Private Sub SetBackgroundColor(seriesDefinition As SeriesDefinition, color As Color)
            Dim style As New Style(GetType(Charting.DataPoint))
            style.Setters.Add(New Setter(Control.BackgroundProperty, New SolidColorBrush(color)))
            style.Setters.Add(New Setter(Control.BorderBrushProperty, New SolidColorBrush(color)))
            style.Setters.Add(New Setter(Control.BorderThicknessProperty, New Thickness(200)))
            seriesDefinition.DataPointStyle = style
        End Sub


#End Region
    End Class
End Namespace
