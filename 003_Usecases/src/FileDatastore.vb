' Stores a list of T entities as a single XML file written with DataContractSerializer. Every
' operation reads the whole file into a list, changes it in memory and then writes the whole file
' again. New items get IDs counting up from the highest stored ID. One lock object per instance
' orders reads and writes, so two instances pointing at the same path do not block each other.
' Matching items to stored ones goes through List.Contains, which relies on T's Equals.
Imports System.IO
Imports System.Runtime.Serialization
Imports System.Text
Imports System.Xml
Imports Models

Public Class FileDatastore(Of T As EntityBase)
    Implements IDatastore(Of T)

    ''' <summary>
    ''' FileInfo caches Exists and other details, which is why each access calls Refresh first.
    ''' </summary>
    Private DataFile As FileInfo
    ''' <summary>
    ''' SyncLock can be entered again by the thread that holds it. This lets InsertOrUpdate and
    ''' Delete hold the lock while GetValues and SaveValues take it again.
    ''' </summary>
    Private FileLockObject As New Object

    Sub New(filePath As String)
        Me.DataFile = New FileInfo(filePath)
    End Sub

    ''' <summary>
    ''' ファイルから取得する
    ''' </summary>
    ''' <returns></returns>
    Private Function GetValues() As IEnumerable(Of T)
        '最新の情報に更新する(複数スレッドのアクセスに対応)
        Me.DataFile.Refresh()

        'ファイルが存在しなければ戻る
        If Me.DataFile.Exists = False Then
            ' When the file is missing, the result is an empty list rather than an error, so the
            ' first GetAll on a new store returns no items.
            Return New List(Of T)
        End If

        'デシリアライザーを作る
        Dim deserializer = New DataContractSerializer(GetType(List(Of T)))

        'ファイルから読み込む(排他制御)
        SyncLock Me.FileLockObject
            Using reader As XmlReader = XmlReader.Create(Me.DataFile.FullName)
                ' The cast matches the List(Of T) type that SaveValues serializes. A file holding
                ' any other root type fails here.
                Return DirectCast(deserializer.ReadObject(reader), List(Of T))
            End Using
        End SyncLock
    End Function

    ''' <summary>
    ''' XMLで保存する
    ''' </summary>
    ''' <param name="values"></param>
    Private Sub SaveValues(values As List(Of T))
        '最新の情報に更新する(複数スレッドのアクセスに対応)
        Me.DataFile.Refresh()

        'フォルダーを作成
        If Me.DataFile.Directory.Exists = False Then
            Me.DataFile.Directory.Create()
        End If

        '新規作成
        If Me.DataFile.Exists = False Then
            ' File.Create returns an open stream, and Dispose releases it so the XmlWriter below
            ' can open the same file.
            Me.DataFile.Create.Dispose()
        End If

        '変換器の作成
        Dim serializer = New DataContractSerializer(GetType(List(Of T)))

        'XML出力設定
        Dim writerSettings As XmlWriterSettings = New XmlWriterSettings
        ' UTF8Encoding(False) writes the file without a byte-order mark.
        writerSettings.Encoding = New UTF8Encoding(False)

        'ファイルに保存(排他制御)
        SyncLock Me.FileLockObject
            ' XmlWriter.Create on a path overwrites the file, so the whole stored list is replaced
            ' by the values passed in.
            Using writer As XmlWriter = XmlWriter.Create(Me.DataFile.FullName, writerSettings)
                serializer.WriteObject(writer, values)
            End Using
        End SyncLock
    End Sub

#Region "Read"
    ''' <summary>
    ''' すべて取得する
    ''' </summary>
    ''' <returns></returns>
    Public Function GetAll() As IEnumerable(Of T) Implements IDatastore(Of T).GetAll
        Return Me.GetValues()
    End Function

#End Region

#Region "Create,Update"
    ''' <summary>
    ''' 対象を取得する
    ''' </summary>
    ''' <param name="targetId"></param>
    ''' <returns></returns>
    Public Function GetTarget(targetId As Integer) As T Implements IDatastore(Of T).GetTarget
        ' Returns Nothing when no stored item has the given ID.
        Return GetValues().FirstOrDefault(Function(c) c.ID = targetId)

    End Function

    ''' <summary>
    ''' 作成または更新し保存する
    ''' </summary>
    ''' <param name="changeValues"></param>
    Public Sub InsertOrUpdate(changeValues As IEnumerable(Of T)) Implements IDatastore(Of T).InsertOrUpdate
        SyncLock Me.FileLockObject
            '取得する
            Dim allValues = GetValues.ToList

            'IDの最大値を探す
            Dim currentMaxValue As Integer
            ' An empty store starts counting from 0, so its first new item gets ID 1.
            If allValues.Any = False Then
                currentMaxValue = 0
            Else
                currentMaxValue = allValues.Max(Function(c) c.ID)
            End If

            '新しく追加するアイテムには連番のidを追加する
            For Each item In changeValues
                ' An item counts as new when Contains finds no equal stored item. For example,
                ' with stored IDs 1, 2 and 5, two new items get IDs 6 and 7.
                If allValues.Contains(item) = False Then
                    currentMaxValue += 1
                    item.ID = currentMaxValue
                End If
            Next

            '更新する
            allValues.RemoveAll(Function(c) changeValues.Contains(c))
            allValues.AddRange(changeValues)

            '保存する
            Me.SaveValues(allValues)
        End SyncLock
    End Sub
#End Region

#Region "Delete"
    ''' <summary>
    ''' 削除する
    ''' </summary>
    ''' <param name="changeValues"></param>
    Public Sub Delete(changeValues As IEnumerable(Of T)) Implements IDatastore(Of T).Delete
        ' Items that are not found in the store are ignored, and the file is rewritten even when
        ' nothing was removed.
        SyncLock Me.FileLockObject
            '取得する
            Dim allValues = GetValues.ToList

            '削除する
            allValues.RemoveAll(Function(c) changeValues.Contains(c))

            '保存する
            Me.SaveValues(allValues)
        End SyncLock
    End Sub
#End Region


End Class
