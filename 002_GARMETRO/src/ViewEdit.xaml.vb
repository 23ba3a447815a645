' Page code-behind that gains view-model navigation forwarding by inheriting NavigateUserControl.
Public Class ViewEdit
    Inherits NavigateUserControl
End Class
