' Reads and edits view settings through the shared context held by SettingContext, so every method
' works on one tracked object graph and nothing reaches the database until SaveChanges runs. The
' loading methods issue extra queries into that context, and Entity Framework attaches the results
' to entities already in memory instead of the methods returning new objects. The Delete methods
' mark tracked entities for removal, and the ReAdd methods turn entities still marked Deleted back
' into Modified, so a removal can be undone before saving. RejectChanges and ReplaceContext both
' go through SettingContext.ClearDbContext before anything else.
Imports System.Data
Imports System.Data.Entity
Imports Models
Imports System.Data.Entity.Core.Objects
Imports System.IO

Public Class ViewDatastoreService
    Public Function GetViews() As IEnumerable(Of View)
        ' Bind settings are not loaded here. Use GetView for those.
        ' The SQLite provider cannot join both part collections in one query (APPLY), so the
        ' unique keys load into the same context in a second query.
        Dim views = SettingContext.DbContext.Views.Include("ViewParts").Include("ViewParts.ViewContents").ToList
        SettingContext.DbContext.ViewParts.Include("UniqueKey").Load
        Return views
    End Function

    ''' <summary>
    ''' Loads in stages: the view with its parts, then each part's contents, unique key and
    ''' resource, then each content's bind settings and column properties, and optionally the
    ''' conditions of those bind settings. Returns Nothing when no view has targetId.
    ''' </summary>
    Public Function GetView(ByVal targetId As Integer, Optional ByVal withBindSettings As Boolean = True) As View
        Dim view = SettingContext.DbContext.Views.Include("ViewParts").FirstOrDefault(Function(c) c.ID = targetId)
        If IsNothing(view) Then
            Return Nothing
        End If

        ' Part IDs go through Buffer(1000), and each group becomes one Contains query whose
        ' results are attached to the parts already tracked.
        view.ViewParts.Select(Function(c) c.ID).ToList.Buffer(1000).ForEach(Sub(ids As IList(Of Integer))
                                                                                SettingContext.DbContext.ViewParts.Include("ViewContents").Include("UniqueKey.ColumnDefinition").Include("Resource.ColumnDefinitions").Where(Function(c) ids.Contains(c.ID)).Load
                                                                            end sub)

        ' This must run after the previous step, because ViewContents is only filled in once those
        ' parts have been loaded.
        view.ViewParts.SelectMany(Function(c) c.ViewContents).Select(Function(c) c.ID).ToList.Buffer(1000).ForEach(Sub(ids As IList(Of Integer))
                                                                                                                       SettingContext.DbContext.ViewContents.Include("BindSettings").Include("ViewContentsColumnProperties").Where(Function(c) ids.Contains(c.ID)).Load
                                                                                                                   end Sub)

        ' Bind settings themselves were already loaded in the previous step; passing False only
        ' skips their Conditions and BindColmun.
        If withBindSettings Then
            ExModule.Chunk(view.ViewParts.SelectMany(Function(c) c.ViewContents).SelectMany(Function(c) c.BindSettings).Select(Function(c) c.ID).ToList, 1000).ForEach(Sub(ids As IEnumerable(Of Integer))
                                                                                                                                                                          SettingContext.DbContext.BindSettings.Include("Conditions").Include("BindColmun").Where(Function(c) ids.Contains(c.ID)).Load
                                                                                                                                                                      end Sub)
        End If
        Return view
    End Function

    ''' <summary>
    ''' Runs a single query with no batching, so the part's ViewContents and their BindSettings must
    ''' already be in memory for any IDs to be found.
    ''' </summary>
    Public Sub LoadBindSettings(ByVal viewParts As ViewParts)
        Dim bindSettingIds = viewParts.ViewContents.SelectMany(Function(c) c.BindSettings).Select(Function(c) c.ID).ToList
        SettingContext.DbContext.BindSettings.Include("Conditions").Include("BindColmun").Where(Function(c) bindSettingIds.Contains(c.ID)).Load
    End Sub

    Public Sub InsertOrUpdateViews(ByVal views As IEnumerable(Of View))
        For Each view As View In views
            ' ID 0 marks a view not yet in the database; views with any other ID are not touched
            ' here.
            If view.ID = 0 Then
                SettingContext.DbContext.Views.Add(view)
            End If
        Next
    End Sub

    Public Sub DeleteViews(ByVal views As IEnumerable(Of View))
        ' Only entities the context tracks reach RemoveRange. The Where is evaluated lazily,
        ' inside RemoveRange itself.
        views = views.Where(Function(c) Not (SettingContext.DbContext.Entry(c).State = EntityState.Detached))
        SettingContext.DbContext.Views.RemoveRange(views)
    End Sub

    Public Sub DeleteViewParts(ByVal viewParts As IEnumerable(Of ViewParts))
        viewParts = viewParts.Where(Function(c) Not (SettingContext.DbContext.Entry(c).State = EntityState.Detached))
        SettingContext.DbContext.ViewParts.RemoveRange(viewParts)
    End Sub

    Public Sub DeleteViewContentsColumnProperties(ByVal viewContentsColumnProperties As IEnumerable(Of ViewContentsColumnProperty))
        viewContentsColumnProperties = viewContentsColumnProperties.Where(Function(c) Not (SettingContext.DbContext.Entry(c).State = EntityState.Detached))
        SettingContext.DbContext.ViewContentsColumnProperty.RemoveRange(viewContentsColumnProperties)
    End Sub

    Public Function CloneView(ByVal view As View) As View
        ' Reloads the full graph, bind settings included, before cloning. InsertOrUpdateViews adds
        ' the copy to the context only if its ID is 0.
        Dim newView = Me.GetView(view.ID, True).Clone()
        Me.InsertOrUpdateViews({newView})
        Return newView
    End Function

    Public Sub ReAddViewParts(ByVal viewParts As IEnumerable(Of ViewParts))
        ' Setting the state to Modified rather than Unchanged makes SaveChanges write the row back
        ' as an update instead of deleting it.
        viewParts = viewParts.Where(Function(c) SettingContext.DbContext.Entry(c).State = EntityState.Deleted)
        For Each viewPart As ViewParts In viewParts
            SettingContext.DbContext.Entry(viewPart).State = EntityState.Modified
        Next
    End Sub

    Public Sub DeleteUniqueKeys(ByVal uniqueKeys As IEnumerable(Of UniqueKey))
        uniqueKeys = uniqueKeys.Where(Function(c) Not (SettingContext.DbContext.Entry(c).State = EntityState.Detached))
        SettingContext.DbContext.UniqueKeys.RemoveRange(uniqueKeys)
    End Sub

    Public Sub ReAddUniqueKeys(ByVal uniqueKeys As IEnumerable(Of UniqueKey))
        uniqueKeys = uniqueKeys.Where(Function(c) SettingContext.DbContext.Entry(c).State = EntityState.Deleted)
        For Each uniqueKey As UniqueKey In uniqueKeys
            SettingContext.DbContext.Entry(uniqueKey).State = EntityState.Modified
        Next
    End Sub

    Public Sub DeleteConditions(ByVal conditions As IEnumerable(Of Condition))
        conditions = conditions.Where(Function(c) Not (SettingContext.DbContext.Entry(c).State = EntityState.Detached))
        SettingContext.DbContext.Conditions.RemoveRange(conditions)
    End Sub

    Public Sub ReAddConditions(ByVal conditions As IEnumerable(Of Condition))
        conditions = conditions.Where(Function(c) SettingContext.DbContext.Entry(c).State = EntityState.Deleted)
        For Each condition As Condition In conditions
            SettingContext.DbContext.Entry(condition).State = EntityState.Modified
        Next
    End Sub

    ''' <summary>
    ''' Writes every pending add, delete and state change made through this class in one call.
    ''' </summary>
    Public Sub SaveChanges()
        SettingContext.DbContext.SaveChanges()
    End Sub

    Public Sub RejectChanges()
        SettingContext.ClearDbContext()
    End Sub

    Public Sub ReplaceContext(path As String)
        SettingContext.ClearDbContext()
        ' The context is cleared first, then the file at path overwrites the database file; True
        ' allows an existing file to be replaced.
        File.Copy(path, ApplicationPathService.GetDatabasePath, True)
    End Sub

End Class
