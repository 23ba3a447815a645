' Turns a batch of data rows into a pie chart whose slices and slice colors follow the rows.
' CreateFrameworkElement builds the Chart and its single PieSeries once, takes the value paths
' from the settings and keeps the chart's starting palette. SetBindDatas converts each batch into
' a DataView for the series. When a sort column is configured and present, the view is sorted by
' it. It then asks CreateColorPalettes for one palette entry per row. Chart and series changes go
' through the UI dispatcher, so SetBindDatas can be called from another thread.
#If Not DEBUG
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Enable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#End If
Imports System.Collections.ObjectModel
Imports System.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Media
Imports Extensions
Imports Livet
Imports Models

Namespace ViewModels
    ''' <summary>
    ''' 円グラフ表示内容のViewModel
    ''' </summary>
    Public Class PieChartDisplayContentsViewModel
        Inherits HeavyDisplayContentsViewModelBase

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="viewContents">表示内容Model</param>
        Sub New(ByVal viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub

        '''<summary>フォントサイズプロパティ</summary>
        Public ReadOnly Property FontSizeValue As Double
            Get
                Return Me.ViewContents.GetFontSize(Me.BindData)
            End Get
        End Property

        '''<summary>前景色プロパティ</summary>
        Public ReadOnly Property ForegroundValue As Color
            Get
                Return Me.ViewContents.GetForeground(Me.BindData)
            End Get
        End Property

        ''' <summary>
        ''' The chart has to exist before the rows are converted, because the series supplies the
        ''' dependent and independent value paths passed to ToDataTable below.
        ''' </summary>
        Public Overrides Sub SetBindDatas(ByVal datas As IEnumerable(Of Dictionary(Of String, String)))
            MyBase.SetBindDatas(datas)

            ' Rows can arrive before the view has asked for the element, so the chart is created
            ' here on the UI thread in that case.
            If IsNothing(Me.Chart) Then
                DispatcherHelper.UIDispatcher.Invoke(Sub() Me.CreateFrameworkElement())
            End If

            ' Nothing or an empty sequence goes to the Else branch, which clears the slices and
            ' leaves the last palette in place.
            If Not IsNothing(datas) AndAlso datas.Any Then

                Dim data As IEnumerable(Of Dictionary(Of String, String)) = datas
                Dim dataTable As DataView
                ' Sorting needs a configured sort column that also appears as a key in the first
                ' row; otherwise the table keeps the incoming row order.
                If Not IsNothing(Me.ViewContents.SortBindSetting.BindColmun) AndAlso datas.Any Then
                    Dim value As String = Nothing
                    If datas.First.TryGetValue(Me.ViewContents.SortBindSetting.BindColmun.ColumnName, value) Then
                        Dim columnNames As String() = {Me.ViewContents.SortBindSetting.BindColmun.ColumnName}
                        Dim propertyNames As String() = {CType(Me.Series, DataPointSeries).DependentValuePath}
                        dataTable = datas.ToDataTable(columnNames, propertyNames, CType(Me.Series, DataPointSeries).IndependentValuePath).DefaultView
                        ' The order setting's default value is read as a Boolean: True sorts
                        ' ascending and False descending. For example, column Sales with True
                        ' gives the sort expression "Sales ASC".
                        Dim sortOrder As String = If(CBool(Me.ViewContents.OrderBindSetting.DefaultValue), "ASC", "DESC")
                        dataTable.Sort = Me.ViewContents.SortBindSetting.BindColmun.ColumnName & " " & sortOrder

                        ' The row list is ordered the same way as the view so that
                        ' CreateColorPalettes builds its colors in slice order. This ordering
                        ' compares the string values, and a row lacking the key sorts as Nothing.
                        If sortOrder = "ASC" Then
                            data = (From d In datas
                                    Order By d.FirstOrDefault(Function(c) c.Key = Me.ViewContents.SortBindSetting.BindColmun.ColumnName).Value
                                    ).ToArray
                        Else
                            data = (From d In datas
                                    Order By d.FirstOrDefault(Function(c) c.Key = Me.ViewContents.SortBindSetting.BindColmun.ColumnName).Value Descending
                                    ).ToArray
                        End If

                    Else
                        ' The sort column is not among the first row's keys, so the table is built
                        ' with no extra column and stays unsorted.
                        Dim columnNames As String() = Nothing
                        Dim propertyNames As String() = {CType(Me.Series, DataPointSeries).DependentValuePath}
                        dataTable = datas.ToDataTable(columnNames, propertyNames, CType(Me.Series, DataPointSeries).IndependentValuePath).DefaultView
                    End If
                Else
                    Dim columnNames As String() = Nothing
                    Dim propertyNames As String() = {CType(Me.Series, DataPointSeries).DependentValuePath}
                    dataTable = datas.ToDataTable(columnNames, propertyNames, CType(Me.Series, DataPointSeries).IndependentValuePath).DefaultView
                End If

                ' Palette and items source are replaced together on the UI thread, and the palette
                ' is assigned before the series gets its new items.
                DispatcherHelper.UIDispatcher.Invoke(
                    Sub()
                        Me.Chart.Palette = Me.CreateColorPalettes(data)
                        CType(Me.Series, DataPointSeries).ItemsSource = dataTable
                    End Sub
                )
            Else
                DispatcherHelper.UIDispatcher.Invoke(Sub() CType(Me.Series, DataPointSeries).ItemsSource = Nothing)
            End If
        End Sub

        ''' <summary>
        ''' 表示要素を生成します.
        ''' </summary>
        ''' <returns>表示要素</returns>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            ' Built only once; later calls return the same Chart, and SetBindDatas relies on that.
            If IsNothing(Me.Chart) Then
                Me.Chart = New Chart
                Me.SetBaseValue(Me.Chart, True)
                Me.Chart.SetValue(FrameworkElement.DataContextProperty, Me)
                Me.Chart.SetBinding(Control.FontSizeProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.FontSizeValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                Me.Chart.SetBinding(Control.ForegroundProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.ForegroundValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})
                Me.Chart.SetResourceReference(System.Windows.Controls.DataVisualization.Charting.Chart.TitleStyleProperty, "TitleStyle2")
                Me.Chart.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")
                Me.Chart.Background = Brushes.Transparent
                ' Keeps the chart's palette from before any custom palette is assigned, so rows
                ' without their own fill color can reuse its entries.
                Me.DefaultColorPalettes = Me.Chart.Palette

                Me.Series = New PieSeries
                Me.Series.Title = String.Empty

                ' Each value path is set only when its bind column is configured; SetBindDatas
                ' passes these same paths to ToDataTable.
                If Not IsNothing(Me.ViewContents.IndependentValuePathBindSetting.BindColmun) Then
                    CType(Me.Series, DataPointSeries).IndependentValuePath = Me.ViewContents.IndependentValuePathBindSetting.BindColmun.ColumnName
                End If

                If Not IsNothing(Me.ViewContents.DependentValuePathBindSetting.BindColmun) Then
                    CType(Me.Series, DataPointSeries).DependentValuePath = Me.ViewContents.DependentValuePathBindSetting.BindColmun.ColumnName
                End If

                Me.Chart.Series.Add(CType(Me.Series, ISeries))

            End If

            Return Me.Chart
        End Function

        '''<summary>Chartプロパティ</summary>
        Private Property Chart As Chart

        '''<summary>Seriesプロパティ</summary>
        Private Property Series As PieSeries

        '''<summary>DefaultColorPalettesプロパティ</summary>
        Private Property DefaultColorPalettes As Collection(Of ResourceDictionary)

        ''' <summary>
        ''' Produces one palette entry per row, in row order. A row whose fill resolves to
        ''' Transparent takes the next entry of the default palette, starting over after the last. Any
        ''' other fill gets a new dictionary whose DataPointStyle paints the slice background with
        ''' that color. For
        ''' fills Transparent, Red, Transparent the result is default entry 0, a red style, then
        ''' default entry 1.
        ''' </summary>
        Private Function CreateColorPalettes(ByVal datas As IEnumerable(Of Dictionary(Of String, String))) As ResourceDictionaryCollection
            Dim result As ResourceDictionaryCollection = New ResourceDictionaryCollection()
            Dim index As Integer = 0
            For Each data As Dictionary(Of String, String) In datas
                Dim r As ResourceDictionary
                Dim fill As Color = Me.ViewContents.GetFill(data)
                If fill = Colors.Transparent Then
                    r = Me.DefaultColorPalettes(index Mod Me.DefaultColorPalettes.Count)
                    result.Add(r)
                    index += 1
                Else
                    r = New ResourceDictionary()
                    Dim dataPointStyle = New Style(GetType(PieDataPoint))
                    dataPointStyle.Setters.Add(New Setter(Control.BackgroundProperty, New SolidColorBrush(fill)))
                    r.Add("DataPointStyle", dataPointStyle)

                    result.Add(r)

                End If
            Next
            Return result
        End Function

    End Class

End Namespace
