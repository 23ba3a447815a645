' Stand-in for the Windows Script Host object model (IWshRuntimeLibrary, a COM library of the Windows
' shell that no registry serves): only the members GARMETRO uses. It writes no shortcut file, as
' shortcuts are a Windows shell format.
Namespace IWshRuntimeLibrary
    Public Interface IWshShortcut
        Property TargetPath As String
        Property Arguments As String
        Property WindowStyle As Integer
        Property IconLocation As String
        Sub Save()
    End Interface

    Public Class WshShell
        Public Function CreateShortcut(pathLink As String) As Object
            Return New Shortcut()
        End Function

        Private Class Shortcut
            Implements IWshShortcut
            Public Property TargetPath As String Implements IWshShortcut.TargetPath
            Public Property Arguments As String Implements IWshShortcut.Arguments
            Public Property WindowStyle As Integer Implements IWshShortcut.WindowStyle
            Public Property IconLocation As String Implements IWshShortcut.IconLocation
            Public Sub Save() Implements IWshShortcut.Save
            End Sub
        End Class
    End Class
End Namespace
