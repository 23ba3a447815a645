' Contract for view models that expose a Livet delete command.
Imports Livet.Commands

Public Interface IHasDeleteCommand
    ReadOnly Property DeleteCommand As ViewModelCommand
End Interface
