' Code-behind for the parts list page, with all behaviour inherited from NavigateUserControl.
Public Class Parts
    Inherits NavigateUserControl

End Class
