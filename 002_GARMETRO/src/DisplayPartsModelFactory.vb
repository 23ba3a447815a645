' Picks the display view model for a ViewParts record by its ViewPartsType. Fixed parts and list
' parts each get their own class. The five date, time, weather, calendar and previous-date types
' share a list-data class.
Imports Models
Imports GARMETRO.ViewModels

Public Class DisplayPartsModelFactory
    Public Shared Function Create(viewParts As ViewParts) As DisplayPartsViewModel
        Select Case viewParts.ViewPartsType
            Case ViewParts.ViewPartsTypes.FixedParts
                Return New DisplayPartsViewModel(viewParts)
            Case ViewParts.ViewPartsTypes.ListParts
                Return New DisplayPartsListViewModel(viewParts)
            Case ViewParts.ViewPartsTypes.DateTime,
                    ViewParts.ViewPartsTypes.StandardTime,
                    ViewParts.ViewPartsTypes.Weather,
                    ViewParts.ViewPartsTypes.Calendar,
                    ViewParts.ViewPartsTypes.PreviousDate
                Return New ListDataDisplayPartsViewModel(viewParts)
            ' Every remaining type, including unlisted values, falls back to a single-contents
            ' view model, so this factory never throws.
            Case Else
                Return New OneContentsDisplayPartsViewModel(viewParts)
        End Select
    End Function

End Class
