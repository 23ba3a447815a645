' Picks the view model for a ViewContents model by its ViewContentsType, passing the model and the
' owner's change callback unchanged to the chosen constructor. Each type with a case below has its
' own class; a type with no case throws InvalidOperationException, so every contents type that
' must be opened needs a case here.
Imports Models
Imports GARMETRO.ViewModels

Public Class ViewContentsViewModelFactory
    Public Shared Function Create(viewContents As ViewContents, propertyChangeAction As Action) As ViewContentsViewModelBase
        ' Example: contents whose type is PieChart yield a PieChartViewContentsViewModel built on
        ' that same model and callback.
        Select Case viewContents.ViewContentsType
            Case ViewContents.ViewContentsTypes.Text
                Return New TextViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.Image
                Return New ImageViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.Rectangle
                Return New RectangleViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.Circle
                Return New CircleViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.DataGrid
                Return New DataGridViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.PieChart
                Return New PieChartViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.ColumnChart
                Return New ColumnChartViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.BarChart
                Return New BarChartViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.StackedBarChart
                Return New StackedBarChartViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.StackedColumnChart
                Return New StackedColumnChartViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.ProgressBar
                Return New ProgressBarViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.CameraView
                Return New CameraViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.LineChart
                Return New LineChartViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.LinkButton
                Return New LinkButtonVewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.Audio
                ' This case names its class through the full GARMETRO namespace, not through the
                ' imported one.
                Return New GARMETRO.AudioViewContentsViewModel(viewContents, propertyChangeAction)
            Case ViewContents.ViewContentsTypes.TimelineChart
                Return New TimelineChartContentsViewModel(viewContents, propertyChangeAction)
            Case Else
                ' Throwing instead of returning Nothing means callers never get a null view model;
                ' an unmatched type fails here, at creation.
                Throw New InvalidOperationException()
        End Select
    End Function
End Class
