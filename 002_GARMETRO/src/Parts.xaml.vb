' Code-behind for the parts list page, with all behaviour inherited from NavigateUserControl.
Namespace Pages
Public Class Parts
    Inherits NavigateUserControl

End Class
End Namespace
