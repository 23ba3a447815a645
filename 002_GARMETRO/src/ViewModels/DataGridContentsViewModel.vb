' Backs a data grid item on the layout, exposing its font size for editing with undo support and
' producing a read-only grid preview. The setter updates Contents, notifies the host and raises
' PropertyChanged, and the grid's FontSize binding picks up the change. Rows come from the chart
' sample data, attached once the UI thread is idle.
Imports Livet
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls

Namespace ViewModels
    Public Class DataGridContentsViewModel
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
                ' The undo entry captures Contents.FontSize before the next line overwrites it.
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
            Dim gridElement As DataGrid = New DataGrid()

            SetBaseValue(gridElement)

            ' Disabling the grid keeps the preview from taking clicks, selection or edits while it
            ' sits on the design surface.
            gridElement.IsEnabled = False

            gridElement.SetBinding(Control.FontSizeProperty, New Binding("FontSize") With {.Mode = BindingMode.OneWay})

            DispatcherHelper.UIDispatcher.InvokeAsync(
                Sub()
                    ' Columns are generated from the sample items' properties by the grid's
                    ' defaults when this runs at ApplicationIdle priority.
                    gridElement.ItemsSource = SampleData.GetChartSampleData()
                End Sub,
                System.Windows.Threading.DispatcherPriority.ApplicationIdle)

            Return gridElement
        End Function

    End Class
End Namespace
