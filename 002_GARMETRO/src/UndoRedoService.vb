' Keeps two stacks of Operation objects and exposes them as Livet commands for undo and redo. New
' edits enter through AddOperation. It can merge a rapid repeat of an edit into the newest undo
' entry with the same property name, and it always clears the redo stack. Undo reverts the newest
' undo entry and moves it to the redo stack. Redo reapplies the newest redo entry and moves it
' back.
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.IO

Public Class UndoRedoService

    Public Sub New()

    End Sub

    Public Sub Clear()
        UndoOperations.Clear()
        RedoOperations.Clear()
    End Sub

    Private Property UndoOperations As New List(Of Operation)
    Private Property RedoOperations As New List(Of Operation)
    Private Property IsRedo As Boolean = False

    Public Sub AddOperation(ByVal ope As Operation, Optional ByVal isContinuityCheck As Boolean = False)

        Dim continuityOpe As Operation = Nothing

        If isContinuityCheck Then
            ' An entry qualifies if it was recorded or last merged under 300 ms ago and has the
            ' same property name. For example, slider steps at 0 ms and 200 ms become one undo
            ' step. Only the name is compared here; Operation decides how same-entity repeats are
            ' folded.
            continuityOpe = UndoOperations.Where(Function(c As Operation) _
                                                     c.OperateDate > (Now.AddMilliseconds(-300)) _
                                                     AndAlso c.TargetPropertyNameEquals(ope)).LastOrDefault
            If Not IsNothing(continuityOpe) Then
                continuityOpe.CombineOperation(ope)
            End If
        End If

        If IsNothing(continuityOpe) Then
            UndoOperations.Add(ope)
        End If

        ' Any new edit discards the redo history, keeping undo linear.
        RedoOperations.Clear()
        IsRedo = False

    End Sub

#Region "UndoCommand"
    Private _UndoCommand As ViewModelCommand

    Public ReadOnly Property UndoCommand() As ViewModelCommand
        Get
            If _UndoCommand Is Nothing Then
                ' Created lazily on first access; CanUndo serves as the command's can-execute
                ' check.
                _UndoCommand = New ViewModelCommand(AddressOf Undo, AddressOf CanUndo)
            End If
            Return _UndoCommand
        End Get
    End Property

    Private Function CanUndo() As Boolean
        Return UndoOperations.Any
    End Function

    Private Sub Undo()
        ' Last throws on an empty list, so this relies on CanUndo having been true.
        Dim ope As Operation = UndoOperations.Last()
        ope.Undo()
        UndoOperations.Remove(ope)
        RedoOperations.Add(ope)
        IsRedo = False
    End Sub
#End Region

#Region "RedoCommand"
    Private _RedoCommand As ViewModelCommand

    Public ReadOnly Property RedoCommand() As ViewModelCommand
        Get
            If _RedoCommand Is Nothing Then
                _RedoCommand = New ViewModelCommand(AddressOf Redo, AddressOf CanRedo)
            End If
            Return _RedoCommand
        End Get
    End Property

    Private Function CanRedo() As Boolean
        Return RedoOperations.Any
    End Function

    Private Sub Redo()
        ' Last throws on an empty list, so this relies on CanRedo having been true.
        Dim ope As Operation = RedoOperations.Last()
        ope.Redo()
        RedoOperations.Remove(ope)
        UndoOperations.Add(ope)
        IsRedo = True
    End Sub
#End Region

End Class
