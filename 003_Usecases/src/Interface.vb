Imports System.Collections.Generic
Imports Models

''' <summary>
''' データストア インターフェイスクラス
''' </summary>
''' <typeparam name="T"></typeparam>
Public Interface IDatastore(Of T)

	''' <summary>
	''' 全てのアイテムを取得
	''' </summary>
	''' <returns></returns>
	Function GetAll() As IEnumerable(Of T)

	''' <summary>
	''' 指定されたIDのアイテムを取得
	''' </summary>
	''' <param name="targetId">ID</param>
	''' <returns></returns>
	Function GetTarget(targetId As Integer) As T

	''' <summary>
	''' アイテムを登録/更新
	''' </summary>
	''' <param name="changeValues"></param>
	Sub InsertOrUpdate(changeValues As IEnumerable(Of T))

	''' <summary>
	''' アイテムを削除
	''' </summary>
	''' <param name="changeValues"></param>
	Sub Delete(changeValues As IEnumerable(Of T))

End Interface

''' <summary>
''' リソースの操作を行う
''' </summary>
Public Interface IResourceDatastore(Of IEnumerable)

	''' <summary>
	''' 取得
	''' </summary>
	''' <param name="resource"></param>
	''' <returns></returns>
	Function GetAll(resource As Resource) As IEnumerable(Of Dictionary(Of String, String))

	''' <summary>
	''' サンプルの取得(定義情報にサンプルが定義されていればそれを、なければ現在のデータ)
	''' </summary>
	''' <param name="resource"></param>
	''' <returns></returns>
	Function GetSample(resource As Resource) As IEnumerable(Of Dictionary(Of String, String))

	''' <summary>
	''' データを取得
	''' </summary>
	''' <param name="resource"></param>
	''' <param name="targetKeys">主キーの値</param>
	''' <returns></returns>
	Function GetTarget(resource As Resource, targetKeys As Dictionary(Of String, String)) As Dictionary(Of String, String)

	''' <summary>
	''' データの最新の状態に更新
	''' </summary>
	''' <param name="resource"></param>
	Sub Reflesh(resource As Resource, isComplement As Boolean)

End Interface
