' Turns a ViewContents record into the display-time view model for its ViewContentsType. There is
' one class for each of sixteen types, covering text, image, shapes, data grid, six chart kinds
' plus the timeline chart, progress bar, camera, link button and audio. Camera, link button and
' timeline chart appear only here and not in the editing-side contents factory.
Imports Models
Imports GARMETRO.ViewModels

Public Class DisplayContentsViewModelFactory
    ''' <summary>
    ''' Each new ViewContentsType needs its own Case here, because an unmatched type reaches the
    ''' throw below.
    ''' </summary>
    Public Shared Function Create(viewContents As ViewContents) As DisplayContentsViewModelBase
        Select Case viewContents.ViewContentsType
            Case ViewContents.ViewContentsTypes.Text
                Return New TextDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.Image
                Return New ImageDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.Rectangle
                Return New RectangleDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.Circle
                Return New CircleDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.DataGrid
                Return New DataGridDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.PieChart
                Return New PieChartDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.ColumnChart
                Return New ColumnChartDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.BarChart
                Return New BarChartDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.StackedBarChart
                Return New StackedBarChartDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.StackedColumnChart
                Return New StackedColumnChartDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.ProgressBar
                Return New ProgressBarDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.CameraView
                Return New CameraDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.LineChart
                Return New LineChartDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.LinkButton
                Return New LinkButtonDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.TimelineChart
                Return New TimelineChartDisplayContentsViewModel(viewContents)
            Case ViewContents.ViewContentsTypes.Audio
                Return New AudioDisplayContentsViewModel(viewContents)
            Case Else
                ' Unlike the display-parts factory, an unmapped type is rejected rather than given
                ' a default view model.
                Throw New InvalidOperationException
        End Select
    End Function
End Class
