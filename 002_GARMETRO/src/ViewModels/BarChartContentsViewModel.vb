' Provides the property-grid view model and preview element for a bar chart item. The FontSize
' setter records an undo operation holding the old value from Contents before overwriting it. It
' then notifies the host through PropertyChangeAction and raises PropertyChanged, which the
' preview's one-way FontSize binding follows. CreateFrameworkElement builds a Chart with one
' horizontal bar series and fills it with sample data only after the UI thread goes idle.
Imports Livet
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Data
Imports System.Windows.Media

Namespace ViewModels
    Public Class BarChartContentsViewModel
        Inherits ContentsViewModelBase

        Public Sub New(ByVal contents As Models.Contents, ByVal propertyChangeAction As Action)
            MyBase.New(contents, propertyChangeAction)
        End Sub

        <Attribute.LocalizedDisplayName("FontSize")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
        Public Property FontSize As Double
            Get
                Return Contents.FontSize
            End Get
            Set(ByVal value As Double)
                ' The old value is read from Contents before the assignment below; doing the
                ' assignment first would record the new value as both old and new, so undo would
                ' change nothing. The callback raises the notification again so undo and redo
                ' refresh the grid and the preview.
                Services.UndoRedoService.AddOperation(New Operation(Of Double)(Contents, "FontSize", Contents.FontSize, value, Sub()
                                                                                                                                   Me.RaisePropertyChanged("FontSize")
                                                                                                                               End Sub), False)
                Contents.FontSize = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("FontSize")
            End Set
        End Property

        'メソッドのオーバーライドを行い、Contents種別に応じたFrameworkElementを生成するコードを記載する
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim chartElement As Chart = New Chart()

            SetBaseValue(chartElement)

            Dim columnSeries As BarSeries = New BarSeries()

            ' BarSeries draws horizontal bars, so the axis for the dependent values has to lie
            ' along X.
            Dim axis As New LinearAxis With {.Orientation = AxisOrientation.X}

            columnSeries.Title = "chart"
            columnSeries.IndependentValuePath = "Name"
            columnSeries.DependentValuePath = "Value"
            columnSeries.DependentRangeAxis = axis

            chartElement.Series.Add(columnSeries)

            'Style
            chartElement.SetResourceReference(Chart.LegendStyleProperty, "LegendStyle2")
            chartElement.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")
            chartElement.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")

            chartElement.Background = Brushes.Transparent
            chartElement.SetBinding(Control.FontSizeProperty, New Binding("FontSize") With {.Mode = BindingMode.OneWay})

            ' The chart is returned empty; the items arrive at ApplicationIdle priority, after
            ' work of higher priority on the UI thread is done.
            DispatcherHelper.UIDispatcher.InvokeAsync(
                Sub()
                    columnSeries.ItemsSource = SampleData.GetChartSampleData()
                End Sub,
                System.Windows.Threading.DispatcherPriority.ApplicationIdle)

            Return chartElement
        End Function

    End Class
End Namespace
