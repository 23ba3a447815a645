' Caches one row container per Resource ID and returns the rows a Resource points at as
' string-to-string dictionaries. CreateContainer picks the container class from DataStoreType and
' registers it in the cache. GetResources reuses a cached container and reloads it only when it
' was just created or when isReflesh is True. GetSampleResources always replaces the cached
' container before taking a sample.
Imports Models
Public Class ResourceDataDatastoreService

    Private ResourceDataDataStores As New Dictionary(Of Integer, IResourceDatastore(Of Dictionary(Of String, String)))

    Public Function GetResources(ByVal resource As Resource, ByVal isReflesh As Boolean) As IEnumerable(Of Dictionary(Of String, String))
        Dim result As IEnumerable(Of Dictionary(Of String, String))

        ' A Nothing resource yields an empty list instead of an error.
        If IsNothing(resource) Then
            result = New List(Of Dictionary(Of String, String))
        Else
            Dim container As IResourceDatastore(Of Dictionary(Of String, String)) = Nothing

            ' Example: two calls for the same resource with isReflesh False refresh only once, on
            ' the first call.
            If Not ResourceDataDataStores.TryGetValue(resource.ID, container) Then
                container = CreateContainer(resource)
                container.Reflesh(resource, True)
            ElseIf isReflesh Then
                container.Reflesh(resource, True)
            End If

            result = container.GetAll(resource)
        End If

        Return result
    End Function

    Public Function GetSampleResources(ByVal resource As Resource) As IEnumerable(Of Dictionary(Of String, String))
        Dim container As IResourceDatastore(Of Dictionary(Of String, String)) = Nothing

        ' The old entry is removed because CreateContainer uses Dictionary.Add, which throws on an
        ' existing key.
        If ResourceDataDataStores.TryGetValue(resource.ID, container) Then
            ResourceDataDataStores.Remove(resource.ID)
        End If


        container = CreateContainer(resource)
        ' The new container stays cached, so later GetResources calls reuse it without a True
        ' refresh unless isReflesh is set.
        container.Reflesh(resource, False)

        Return container.GetSample(resource)
    End Function

    Private Function CreateContainer(ByVal resource As Resource) As IResourceDatastore(Of Dictionary(Of String, String))

        Dim container As IResourceDatastore(Of Dictionary(Of String, String)) = Nothing

        ' Any other DataStoreType leaves container as Nothing, and Nothing is still registered and
        ' returned.
        Select Case resource.DataStoreType
            Case Resource.DataStoreTypes.FileDataStore
                container = New FileResourceDatastore(Of Dictionary(Of String, String))()

            Case Resource.DataStoreTypes.OdbcDataStore
                container = New ODBCResourceDatastore(Of Dictionary(Of String, String))()

            Case Resource.DataStoreTypes.IB_PUMPDataStore
                container = New IB_PUMPResourceDatastore(Of Dictionary(Of String, String))()

        End Select

        ResourceDataDataStores.Add(resource.ID, container)

        Return container

    End Function

End Class
