' These tests cover undo and redo of title edits through UndoRedoService. TitleEdit records the
' old and new title, then applies the new one, and the test adds the operation to the service
' afterwards.
Imports GARMETRO

''' <summary>
''' Undo and redo of part edits, through the program's UndoRedoService and Operation as the edit
''' view models record them.
''' </summary>
Public Class UndoRedoTests
    ''' <summary>
    ''' The operation holds the title before and after the edit; its callback does nothing.
    ''' </summary>
    Private Shared Function TitleEdit(parts As Models.Parts, value As String) As Operation
        Dim edit = New Operation(Of String)(parts, "Title", parts.Title, value, Sub()
                                                                                 End Sub)
        parts.Title = value
        Return edit
    End Function

    <Fact>
    Public Sub AnEditIsUndoneAndRedone()
        Dim parts = Models.Parts.Create()
        parts.Title = "A"
        Dim service = New UndoRedoService()
        service.AddOperation(TitleEdit(parts, "B"))
        service.AddOperation(TitleEdit(parts, "C"))

        service.UndoCommand.Execute()
        Assert.Equal("B", parts.Title)
        service.UndoCommand.Execute()
        Assert.Equal("A", parts.Title)
        Assert.False(service.UndoCommand.CanExecute)
        service.RedoCommand.Execute()
        Assert.Equal("B", parts.Title)
    End Sub

    <Fact>
    Public Sub QuickEditsOfOnePropertyAreUndoneAsOne()
        Dim parts = Models.Parts.Create()
        parts.Title = "A"
        Dim service = New UndoRedoService()
        ' With the flag set, two successive edits of the same property make one undo step: one
        ' undo returns A to the title, and one redo brings back C.
        service.AddOperation(TitleEdit(parts, "B"), True)
        service.AddOperation(TitleEdit(parts, "C"), True)

        service.UndoCommand.Execute()
        Assert.Equal("A", parts.Title)
        Assert.False(service.UndoCommand.CanExecute)
        service.RedoCommand.Execute()
        Assert.Equal("C", parts.Title)
    End Sub
End Class
