' Declares the parts edit page, whose XAML creates a PartsEditViewModel as its data context.
Imports System.Windows.Controls
Imports FirstFloor.ModernUI.Windows.Controls
Imports Livet.Behaviors.Messaging.Windows
Imports Livet.Messaging
Imports Livet.Messaging.Windows

Public Class PartsEdit
    Inherits NavigateUserControl
End Class
