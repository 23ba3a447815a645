' Builds the editing view model for a Contents record by its ContentsType. It hands the same
' propertyChangeAction callback to each of its twelve concrete types: text, rectangle, circle,
' image, data grid, progress bar and six chart kinds. Any other type throws.
Imports Models
Imports GARMETRO.ViewModels

Public Class ContentsViewModelFactory
    ''' <summary>
    ''' propertyChangeAction is not called here; it is only passed to the constructor of whichever
    ''' view model is chosen.
    ''' </summary>
    Public Shared Function Create(contents As Contents, propertyChangeAction As Action) As ContentsViewModelBase
        Select Case contents.ContentsType
            Case Contents.ContentsTypes.Text
                Return New TextContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.Rectangle
                Return New RectangleContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.Circle
                Return New CircleContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.Image
                Return New ImageContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.DataGrid
                Return New DataGridContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.BarChart
                Return New BarChartContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.StackedBarChart
                Return New StackedBarChartContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.StackedColumnChart
                Return New StackedColumnChartContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.ColumnChart
                Return New ColumnChartContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.PieChart
                Return New PieChartContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.ProgressBar
                Return New ProgressBarContentsViewModel(contents, propertyChangeAction)
            Case Contents.ContentsTypes.LineChart
                Return New LineChartContentsViewModel(contents, propertyChangeAction)
            Case Else
                ' Camera, link button and timeline chart contents have no editing view model here,
                ' so they land in this throw along with any unknown value.
                Throw New InvalidOperationException
        End Select
    End Function
End Class
