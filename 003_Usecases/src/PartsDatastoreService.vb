' Reads Parts through the shared Entity Framework context in SettingContext and stages additions
' and removals of Parts and Contents on it. The staging methods only change tracked entity state,
' so nothing reaches the database until SaveChanges is called. RejectChanges hands the reset to
' SettingContext.ClearDbContext. CloneParts chains GetParts and InsertOrUpdateParts, so the copy
' is staged like any other new part.
Imports Models
Imports System.Data.Entity
Imports System.Collections.Concurrent

Public Class PartsDatastoreService


    ''' <summary>
    ''' Partsオブジェクトを取得する
    ''' </summary>
    ''' <returns>取得したPartsオブジェクト</returns>
    Public Function GetParts() As IEnumerable(Of Parts)
        ' Include loads each part's Contents eagerly, and ToList runs the query at once instead of
        ' returning a deferred query.
        Return SettingContext.DbContext.Parts.Include("Contents").ToList()
    End Function

    Public Function GetParts(ByVal targetId As Integer) As Parts
        ' Returns Nothing when no part has this ID.
        Return SettingContext.DbContext.Parts.Where(Function(c) c.ID = targetId).FirstOrDefault()
    End Function
    ''' <summary>
    ''' Partsオブジェクトの修正および新規作成
    ''' </summary>
    ''' <param name="parts">Partsオブジェクト</param>
    Public Sub InsertOrUpdateParts(ByVal parts As IEnumerable(Of Parts))

        For Each part In parts
            ' An ID of 0 marks a part that is not yet stored; parts with any other ID are left as
            ' they are.
            If part.ID = 0 Then
                SettingContext.DbContext.Parts.Add(part)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Partsオブジェクトの削除
    ''' </summary>
    ''' <param name="parts">削除するPartsオブジェクトの一覧</param>
    Public Sub DeleteParts(ByVal parts As IEnumerable(Of Parts))
        ' Detached entities are dropped first, since RemoveRange throws for an entity the context
        ' does not track.
        parts = parts.Where(Function(c) SettingContext.DbContext.Entry(c).State <> EntityState.Detached)
        SettingContext.DbContext.Parts.RemoveRange(parts)
    End Sub


    ''' <summary>
    ''' Partsオブジェクトのクローン
    ''' </summary>
    ''' <param name="parts">クローン元のPartsオブジェクト</param>
    ''' <returns>Partsオブジェクトのクローン</returns>
    Public Function CloneParts(ByVal parts As Parts) As Parts

        Dim clonedParts = GetParts(parts.ID).Clone()
        ' The clone is added to the context only if its ID is 0.
        InsertOrUpdateParts(New Parts() {clonedParts})

        Return clonedParts

    End Function

    'Contentsオブジェクトの削除
    Public Sub DeleteContents(ByVal contents As IEnumerable(Of Contents))
        contents = contents.Where(Function(c) SettingContext.DbContext.Entry(c).State <> EntityState.Detached)
        SettingContext.DbContext.Contents.RemoveRange(contents)

    End Sub
    'Contentsオブジェクトを登録状態とする。
    Public Sub ReAddContents(ByVal contents As IEnumerable(Of Contents))
        ' Only entries currently marked Deleted, as DeleteContents leaves them, are touched;
        ' setting Modified makes SaveChanges write them as updates rather than deletes.
        contents = contents.Where(Function(c) SettingContext.DbContext.Entry(c).State = EntityState.Deleted)

        For Each c In contents
            SettingContext.DbContext.Entry(c).State = EntityState.Modified
        Next

    End Sub
    ''' <summary>
    ''' Partsデータストアへの変更をコミットします。
    ''' </summary>
    Public Sub SaveChanges()
        SettingContext.DbContext.SaveChanges()
    End Sub

    ''' <summary>
    ''' Partsデータストアへの変更破棄
    ''' </summary>
    Public Sub RejectChanges()
        SettingContext.ClearDbContext()
    End Sub

End Class
