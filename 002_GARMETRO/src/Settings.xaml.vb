' Page code-behind that gains view-model navigation forwarding by inheriting NavigateUserControl.
Imports FirstFloor.ModernUI.Windows.Navigation

Public Class Settings
    Inherits NavigateUserControl

End Class
