' Wraps a column definition in a new ColumnViewModelBase, handing over the caller's
' property-change action.
Imports Models

Public Class ColumnViewModelFactory

    Public Shared Function Create(ByVal ColumnDefinition As ColumnDefinition, propertyChangeAction As Action) As GARMETRO.ViewModels.ColumnViewModelBase

        Return New ViewModels.ColumnViewModelBase(ColumnDefinition, propertyChangeAction)

    End Function


End Class
