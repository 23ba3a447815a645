' Declares the resource edit page, adding no members to NavigateUserControl.
Imports System.Windows.Controls
Imports Models

Public Class ResourceEdit
    Inherits NavigateUserControl
End Class
