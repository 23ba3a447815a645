' Reads and stages changes to AutoOutput records through the shared SettingContext.DbContext.
' Reads also load each record's related AutoView. Additions and removals are only queued in the
' context. They reach the database when SaveChanges is called and are dropped when RejectChanges
' clears the context.
Imports System.Data.Entity
Public Class AutoOutputDatastoreService

    ''' <summary>
    ''' auto_output を取得
    ''' View 情報も取得する
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAutoOutputs() As IEnumerable(Of Models.AutoOutput)
        ' Include eager-loads AutoView so callers can read the view without more queries, and
        ' ToList runs the query at once.
        Return SettingContext.DbContext.AutoOutputs.Include("AutoView").ToList
    End Function

    ''' <summary>
    ''' auto_output を更新または追加
    ''' </summary>
    ''' <param name="AutoOutput"></param>
    Public Sub InsertOrUpdateAutoViews(AutoOutput As IEnumerable(Of Models.AutoOutput))

        For Each item In AutoOutput
            'ID が 0 ならば、新たに追加
            If item.ID = 0 Then
                SettingContext.DbContext.AutoOutputs.Add(item)
            End If
        Next

    End Sub


    ''' <summary>
    ''' auto_output を削除する
    ''' </summary>
    ''' <param name="autoOutputs"></param>
    Public Sub DeleteAutoOutputs(autoOutputs As IEnumerable(Of Models.AutoOutput))
        ' Detached records are filtered out because Entity Framework throws when asked to remove
        ' an entity it does not track. The lazy Where runs when RemoveRange enumerates it.
        autoOutputs = autoOutputs.Where(Function(c) SettingContext.DbContext.Entry(Of Models.AutoOutput)(c).State <> EntityState.Detached)
        SettingContext.DbContext.AutoOutputs.RemoveRange(autoOutputs)
    End Sub

    Public Sub SaveChanges()
        SettingContext.DbContext.SaveChanges
    End Sub

    Public Sub RejectChanges()
        ' Clearing the context drops every queued addition, removal and edit since the last
        ' SaveChanges.
        SettingContext.ClearDbContext()
    End Sub
End Class
