' Wraps one Resource for display, exposing its title and its data as a table view.
Imports Livet
Imports GARMETRO.Models
Imports GARMETRO.Services

Namespace ViewModels
    Public Class ResourceDataViewModel
        Inherits ViewModelBase

        Public Sub New(resource As Resource)
            Me.Resource = resource
        End Sub

#Region "Models.Resource property"

        Private _Resource As Resource
        Public Property Resource As Resource
            Get
                Return _Resource
            End Get
            Private Set(value As Resource)
                _Resource = value
            End Set
        End Property
#End Region

#Region "ResourceName property"

        Public ReadOnly Property ResourceName As String
            Get
                Return Resource.Title
            End Get
        End Property
#End Region

#Region "ResourceData property"
        Private _ResourceData As DataView
        Public ReadOnly Property ResourceData As DataView
            Get
                ' Data is loaded once through ResourceDataDatastoreService, turned into a
                ' DataTable and exposed as its DefaultView; if the service returns Nothing, the
                ' property stays Nothing and the next read tries again.
                If IsNothing(_ResourceData) Then
                    Dim data = Services.ResourceDataDatastoreService.GetResources(Resource, False)
                    If Not IsNothing(data) Then
                        _ResourceData = data.ToDataTable(Nothing, Nothing, "").DefaultView
                    End If
                End If
                Return _ResourceData
            End Get
        End Property
#End Region

    End Class
End Namespace
