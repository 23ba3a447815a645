' Passes a ViewParts straight to OneContentsDisplayPartsViewModel and adds no behaviour of its
' own.
Imports Livet
Imports GARMETRO.ViewModels
Imports GARMETRO.Services
Imports GARMETRO.Models

Namespace ViewModels
    Public Class ListDataDisplayPartsViewModel
        Inherits OneContentsDisplayPartsViewModel

        Public Sub New(viewParts As ViewParts)
            MyBase.New(viewParts)
        End Sub

    End Class
End Namespace
