Imports Models
Imports System.Data.Entity
Public Class ResourceDatastoreService

    ''' <summary>
    ''' データストアから、Resourceオブジェクトを取得します。
    ''' </summary>
    ''' <returns>取得したResourceオブジェクトの一覧</returns>
    Public Function GetResources() As IEnumerable(Of Resource)
        ' ColumnDefinitions are loaded eagerly, and ToList materializes the list at once.
        Return SettingContext.DbContext.Resources.Include("ColumnDefinitions").ToList()
    End Function

    ''' <summary>
    ''' データストアから、Resourceオブジェクトを取得します。
    ''' </summary>
    ''' <returns>取得したResourceオブジェクト</returns>
    Public Function GetResource(ByVal targetId As Integer) As Resource
        ' Returns Nothing when no resource has this ID.
        Return SettingContext.DbContext.Resources.Where(Function(c) c.ID = targetId).FirstOrDefault()
    End Function

    ''' <summary>
    ''' データストアへResourceの新規追加および変更を反映します。
    ''' </summary>
    ''' <param name="resource">データストアへの反映対象のResourceオブジェクト</param>
    Public Sub InsertOrUpdateResources(ByVal resource As IEnumerable(Of Resource))
        For Each l In resource
            If l.ID = 0 Then
                SettingContext.DbContext.Resources.Add(l)
            Else
                ' This loop runs exactly once, with nk equal to l.
                For Each nk In {l}
                    ' The query runs when it is enumerated below; Include brings in each UniqueKey
                    ' together with its ColumnDefinition for the comparisons.
                    Dim partsList = SettingContext.DbContext.ViewParts.Include("UniqueKey.ColumnDefinition").Where(Function(c) nk.ID = c.Resource.ID)
                    For Each viewPart In partsList
                        For Each colDef In nk.ColumnDefinitions.Where(Function(c) c.Key)
                            ' Example: key columns with IDs 5 and 0 and UniqueKeys for 5 and 7
                            ' give one new UniqueKey for the ID-0 column, and the entry for 7 is
                            ' marked Deleted in the next loop.
                            If colDef.ID = 0 OrElse Not viewPart.UniqueKey.Any(Function(c) Not IsNothing(c.ColumnDefinition) AndAlso c.ColumnDefinition.ID = colDef.ID) Then
                                viewPart.UniqueKey.Add(UniqueKey.Create(colDef))
                            End If
                        Next
                        ' A copy is iterated because the state changes in this loop may alter the
                        ' collection.
                        For Each u In viewPart.UniqueKey.ToList()
                            If Not IsNothing(u.ColumnDefinition) Then
                                If nk.ColumnDefinitions.Where(Function(c) c.Key).Any(Function(c) c.ID = u.ColumnDefinition.ID) Then
                                    Continue For
                                End If
                            End If
                            ' Reached for entries that have no ColumnDefinition or whose column is
                            ' no longer a key column.
                            SettingContext.DbContext.Entry(u).State = EntityState.Deleted
                        Next
                    Next
                Next

            End If
        Next
    End Sub

    ''' <summary>
    ''' データストアからResourceオブジェクトを削除します。
    ''' </summary>
    ''' <param name="resource">削除対象のResourceオブジェクトの一覧</param>
    Public Sub DeleteResources(ByVal resource As IEnumerable(Of Resource))
        'データストアから削除可能なResourceオブジェクトの一覧を取得します。
        resource = resource.Where(Function(c) SettingContext.DbContext.Entry(c).State <> EntityState.Detached)
        ' The filter is deferred, so it is evaluated here and again by RemoveRange.
        Dim ids = resource.Select(Function(c) c.ID).ToList()

        ' Loading the ViewParts that reference these Resources makes the context track them when
        ' the Resources are removed.
        SettingContext.DbContext.ViewParts.
                            Where(Function(c) ids.Contains(c.Resource.ID)).Load()

        SettingContext.DbContext.Resources.RemoveRange(resource)
    End Sub

    ''' <summary>
    ''' データストアからColumnDefinitionオブジェクトを削除します。
    ''' </summary>
    ''' <param name="columnDefinitions">削除対象のColumnDefinitionオブジェクトの一覧</param>
    Public Sub DeleteColumnDefinitions(ByVal columnDefinitions As IEnumerable(Of ColumnDefinition))
        'データストアから削除可能なColumnDefinitionオブジェクトの一覧を取得します。
        columnDefinitions = columnDefinitions.Where(Function(c) SettingContext.DbContext.Entry(c).State <> EntityState.Detached)
        Dim ids = columnDefinitions.Select(Function(c) c.ID).ToList()

        ' In the same way, the BindSettings that point at these columns are tracked before
        ' removal.
        SettingContext.DbContext.BindSettings.
                            Where(Function(c) ids.Contains(c.BindColmun.ID)).Load()

        SettingContext.DbContext.ColumnDefinitions.RemoveRange(columnDefinitions)
    End Sub

    ''' <summary>
    ''' ColumnDefinitionオブジェクトと置き換えます。
    ''' </summary>
    ''' <param name="oldDefinition">置き換え対象のColumnDefinitionオブジェクト</param>
    ''' <param name="newDefinition">置き換え後のColumnDefinitionオブジェクト</param>
    Public Sub ChangeColumnDefinitions(ByVal oldDefinition As ColumnDefinition, ByVal newDefinition As ColumnDefinition)
        '過去の設定の「ColumnDefinition」を新しいものへリンクさせます。
        Dim settings = SettingContext.DbContext.BindSettings.Where(Function(c) oldDefinition.ID = c.BindColmun.ID).ToList()

        For Each setting In settings
            ' Only the navigation property is reassigned; the change is written when SaveChanges
            ' is called.
            setting.BindColmun = newDefinition
        Next

    End Sub

    ''' <summary>
    ''' Resourceデータストアへの変更をコミットします。
    ''' </summary>
    Public Sub SaveChanges()
        SettingContext.DbContext.SaveChanges()
        ' If SaveChanges throws, this reset is skipped and the pending changes stay in the
        ' context.
        RejectChanges()
    End Sub

    ''' <summary>
    ''' Resourceデータストアへの変更破棄
    ''' </summary>
    Public Sub RejectChanges()
        SettingContext.ClearDbContext()
    End Sub

End Class
