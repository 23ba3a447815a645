' Contract for view models that edit a binding setting: the bound column, the columns to choose
' from, resetting that choice, and setting a resource.
Imports Models

Namespace ViewModels
    Public Interface IBindSettingViewModel
        ReadOnly Property BindSetting() As BindSetting
        Property BindColmun As ColumnDefinition
        ReadOnly Property SettingColumn As List(Of ColumnDefinition)

        Sub ResetBindColumn()
        Sub SetResource(resource As Resource)
    End Interface
End Namespace
