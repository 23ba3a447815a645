' Stand-in for the Windows Script Host object model (IWshRuntimeLibrary, a COM library of the Windows
' shell that no registry serves): only the members GARMETRO uses. Shortcuts are a Windows shell
' format, so Save writes the shortcut as plain text instead: the target path on the first line and
' the arguments on the second, at the path given to CreateShortcut.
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
            Return New Shortcut With {.PathLink = pathLink}
        End Function

        Private Class Shortcut
            Implements IWshShortcut
            Public Property PathLink As String
            Public Property TargetPath As String Implements IWshShortcut.TargetPath
            Public Property Arguments As String Implements IWshShortcut.Arguments
            Public Property WindowStyle As Integer Implements IWshShortcut.WindowStyle
            Public Property IconLocation As String Implements IWshShortcut.IconLocation
            Public Sub Save() Implements IWshShortcut.Save
                IO.File.WriteAllLines(PathLink, {TargetPath, Arguments})
            End Sub
        End Class
    End Class
End Namespace
