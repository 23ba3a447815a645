' Supplies the property grid's view choices: the id of each saved view, shown by its title.
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Public Class ViewItemsSource
    Implements IItemsSource

    Public Function GetValues() As ItemCollection Implements IItemsSource.GetValues
        Dim collection = New ItemCollection()
        For Each view In Services.ViewDatastoreService.GetViews()
            collection.Add(view.ID, view.Title)
        Next
        Return collection
    End Function

End Class
