' Contract for view models that expose Livet undo and redo commands.
Imports Livet.Commands

Public Interface IHasUndoRedoCommand
    ReadOnly Property UndoCommand As ViewModelCommand
    ReadOnly Property RedoCommand As ViewModelCommand
End Interface
