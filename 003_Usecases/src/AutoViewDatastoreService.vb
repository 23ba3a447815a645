' Reads and changes auto views through the one shared SettingContext, so its changes are saved or
' dropped together with those of every other service on that context. Reads load each auto view's
' configs and the view of each config. Inserts and deletes only mark entities; nothing reaches the
' database until SaveChanges. RejectChanges disposes the shared context, so entities read earlier
' are no longer tracked.
Imports System.Data.Entity
Public Class AutoViewDatastoreService

    ''' <summary>
    ''' Auto views with their configs and the view of each config.
    ''' </summary>
    Public Function GetAutoViews() As IEnumerable(Of Models.AutoView)
        Return SettingContext.DbContext.AutoViews.Include("AutoViewConfigs.View").ToList
    End Function

    Public Function GetAutoView(id As Integer) As Models.AutoView
        ' Returns Nothing when no auto view has the id.
        Return SettingContext.DbContext.AutoViews.Include("AutoViewConfigs.View").FirstOrDefault(Function(c) c.ID = id)
    End Function

    Public Sub InsertOrUpdateAutoViews(autoViews As IEnumerable(Of Models.AutoView))
        ' As for auto outputs, ID 0 marks an unsaved item; tracked items are saved as they are.
        For Each item In autoViews
            If item.ID = 0 Then
                SettingContext.DbContext.AutoViews.Add(item)
            End If
        Next
    End Sub

    Public Sub DeleteAutoViews(autoViews As IEnumerable(Of Models.AutoView))
        ' Entity Framework refuses to remove an entity its context does not track, so items never
        ' added, or read before RejectChanges, are passed over.
        autoViews = autoViews.Where(Function(c) SettingContext.DbContext.Entry(c).State <> EntityState.Detached)
        SettingContext.DbContext.AutoViews.RemoveRange(autoViews)
    End Sub

    Public Sub DeleteAutoViewConfigs(autoViewConfigs As IEnumerable(Of Models.AutoViewConfig))
        autoViewConfigs = autoViewConfigs.Where(Function(c) SettingContext.DbContext.Entry(c).State <> EntityState.Detached)
        SettingContext.DbContext.AutoViewConfigs.RemoveRange(autoViewConfigs)
    End Sub

    Public Sub SaveChanges()
        SettingContext.DbContext.SaveChanges()
    End Sub

    Public Sub RejectChanges()
        SettingContext.ClearDbContext()
    End Sub
End Class
