' Code-behind for the automatic-views list page, with all behaviour inherited from
' NavigateUserControl.
Public Class AutoViews
    Inherits NavigateUserControl

End Class
