' Supplies the editable font size and the preview element for a pie chart item. Edits go to the
' Contents model, are pushed to the undo service with the prior value and reported to the host
' through PropertyChangeAction. They are then raised as PropertyChanged so the preview's FontSize
' binding updates. The preview is a Chart holding one PieSeries whose sample data is attached
' later on the UI dispatcher.
Imports Livet
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.DataVisualization.Charting
Imports System.Windows.Data
Imports System.Windows.Media

Namespace ViewModels
    Public Class PieChartContentsViewModel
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
                ' Recording has to come before the assignment, since Contents.FontSize still holds
                ' the previous value here; the callback raises the change again when undo or redo
                ' restores it.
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

            ' A pie series needs no axis: each item's Name labels a slice and its Value sets the
            ' slice's share, so a Value of 30 out of a total of 120 fills a quarter of the circle.
            Dim pieSeries As New PieSeries

            pieSeries.Title = "chart"
            pieSeries.IndependentValuePath = "Name"
            pieSeries.DependentValuePath = "Value"

            chartElement.Series.Add(pieSeries)

            chartElement.SetResourceReference(Chart.TitleStyleProperty, "TitleStyle2")

            chartElement.SetResourceReference(FrameworkElement.StyleProperty, "BaseChartStyle")

            chartElement.Background = Brushes.Transparent
            chartElement.SetBinding(Control.FontSizeProperty, New Binding("FontSize") With {.Mode = BindingMode.OneWay})

            DispatcherHelper.UIDispatcher.InvokeAsync(
                Sub()
                    ' Assigned at ApplicationIdle priority, so the slices appear only after
                    ' higher-priority UI work has run.
                    pieSeries.ItemsSource = SampleData.GetChartSampleData()
                End Sub,
                Windows.Threading.DispatcherPriority.ApplicationIdle)

            Return chartElement
        End Function

    End Class
End Namespace
