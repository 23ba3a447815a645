' Picks a part's view model by its type: Parts and PartsList each get their own class, and every
' other type becomes a OneContentsViewPartsViewModel.
Imports Models
Imports GARMETRO.ViewModels

Public Class ViewPartsModelFactory
    Public Shared Function Create(viewParts As ViewParts, propertyChangeAction As Action) As ViewPartsViewModel
        If viewParts.ViewPartsType() = ViewParts.ViewPartsTypes.Parts Then
            Return New ViewPartsViewModel(viewParts, propertyChangeAction)
        ElseIf viewParts.ViewPartsType() = ViewParts.ViewPartsTypes.PartsList Then
            Return New ViewPartsListViewModel(viewParts, propertyChangeAction)
        Else
            ' Fallback for all remaining types, so this factory never throws for a type it does
            ' not name.
            Return New OneContentsViewPartsViewModel(viewParts, propertyChangeAction)
        End If

    End Function
End Class
