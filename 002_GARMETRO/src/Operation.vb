' Represents one undoable edit as a pair of undo and redo delegates, optionally tied to an entity
' and a property name. Later edits merged into it are kept in CombineOperations. On redo they are
' replayed after the entry's own action; on undo they are reverted newest first, before the entry's
' own action. OperateDate is refreshed on each merge, so
' UndoRedoService keeps extending the same entry while edits keep arriving within its 300 ms
' window.
Imports Models

Public Class Operation

    Public Sub New(ByVal targetEntity As EntityBase, ByVal targetPropertyName As String,
                             ByVal undo As Action, ByVal redo As Action)
        Me.TargetEntity = targetEntity
        Me.TargetPropertyName = targetPropertyName
        Me.UndoAction = undo
        Me.RedoAction = redo
        ' This timestamp is what UndoRedoService compares against its 300 ms merge window.
        Me.OperateDate = Now
    End Sub

    ''' <summary>
    ''' This overload leaves the target empty. As a result, TargetEquals and
    ''' TargetPropertyNameEquals are False and it never absorbs later edits. OperateDate also stays
    ''' at its default value.
    ''' </summary>
    Public Sub New(ByVal undo As Action, ByVal redo As Action)
        Me.UndoAction = undo
        Me.RedoAction = redo
    End Sub

#Region "Property"
    Public Property CombineOperations As New List(Of Operation)

    Public Sub CombineOperation(ByVal addOpe As Operation)
        Dim continuityOpe As Operation = If(TargetEquals(addOpe), Me, CombineOperations.LastOrDefault(Function(c) c.TargetEquals(addOpe)))
        If Not IsNothing(continuityOpe) Then
            ' A repeat on the same entity and property, as this entry or a merged one, keeps the
            ' earlier undo action but takes the newer redo action. Undo therefore returns to the
            ' oldest value and redo to the newest.
            continuityOpe.RedoAction = addOpe.RedoAction
        Else
            CombineOperations.Add(addOpe)
        End If
        OperateDate = Now
    End Sub

    Private Property TargetEntity As EntityBase
    Public Overloads Property TargetPropertyName As String

    Private _OperateDate As Date

    Public Property OperateDate As Date
        Get
            Return _OperateDate
        End Get
        Private Set(value As Date)
            _OperateDate = value
        End Set
    End Property

    Private UndoAction As Action
    Private RedoAction As Action

#End Region

    Public Sub Undo()
        ' Merged edits are undone in reverse of the order they were added, before this entry's own
        ' undo action.
        For i As Integer = CombineOperations.Count - 1 To 0 Step -1
            CombineOperations(i).UndoAction.Invoke()
        Next
        UndoAction.Invoke()
    End Sub

    Public Sub Redo()
        RedoAction.Invoke()
        For Each ope In CombineOperations
            ope.RedoAction.Invoke()
        Next
    End Sub

    Public Overloads Function TargetEquals(ByVal ope As Operation) As Boolean
        If IsNothing(TargetEntity) Then
            Return False
        End If
        ' Both the entity, compared with EntityBase's Equals, and the property name must match.
        If TargetEntity.Equals(ope.TargetEntity) AndAlso TargetPropertyName = ope.TargetPropertyName Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overloads Function TargetPropertyNameEquals(ByVal ope As Operation) As Boolean
        If IsNothing(TargetEntity) Then
            Return False
        End If
        If TargetPropertyName = ope.TargetPropertyName Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
