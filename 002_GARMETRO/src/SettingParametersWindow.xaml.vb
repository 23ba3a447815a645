' Declares the parameter settings window, with no members of its own.
Public Class SettingParametersWindow

End Class
