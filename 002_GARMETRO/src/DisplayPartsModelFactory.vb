' Picks the display view model for a ViewParts record by its ViewPartsType. Fixed parts and list
' parts each get their own class.
Imports Models
Imports GARMETRO.ViewModels

Public Class DisplayPartsModelFactory
    Public Shared Function Create(viewParts As ViewParts) As DisplayPartsViewModel
        Select Case viewParts.ViewPartsType
            Case ViewParts.ViewPartsTypes.Parts
                Return New DisplayPartsViewModel(viewParts)
            Case ViewParts.ViewPartsTypes.PartsList
                Return New DisplayPartsListViewModel(viewParts)
            ' Every remaining type, including unlisted values, falls back to a single-contents
            ' view model, so this factory never throws.
            Case Else
                Return New OneContentsDisplayPartsViewModel(viewParts)
        End Select
    End Function

End Class
