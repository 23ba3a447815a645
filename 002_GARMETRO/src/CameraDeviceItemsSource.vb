' Supplies the property grid's camera device choices, one string per device filter, formatted as
' the name in brackets followed by the moniker string, for example [Name]moniker.
Imports System.Linq.Expressions
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Public Class CameraDeviceItemsSource
    Implements IItemsSource

    Public Function GetValues() As ItemCollection Implements IItemsSource.GetValues
        Dim collection = New ItemCollection()
        For Each dev In DeviceFilter.GetDeviceFilters()
            collection.Add(String.Format("[{0}]{1}", dev.Name, dev.MonikerString))
        Next
        Return collection
    End Function

End Class
