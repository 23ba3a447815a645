' Builds the config view model for an auto-view config; every config gets the same base type.
Public Class AutoViewConfigViewModelFactory
    Public Shared Function Create(AutoViewConfig As Models.AutoViewConfig, propertyChangeAction As Action) As ViewModels.AutoViewConfigViewModelBase
        Return New ViewModels.AutoViewConfigViewModelBase(AutoViewConfig, propertyChangeAction)
    End Function
End Class
