' Declares the resources list page, adding no members to NavigateUserControl.
Imports FirstFloor.ModernUI.Windows
Imports System.Windows.Controls

Public Class Resources
    Inherits NavigateUserControl

End Class
