' Page code-behind that gains view-model navigation forwarding by inheriting NavigateUserControl.
Public Class Views
    Inherits NavigateUserControl
End Class
