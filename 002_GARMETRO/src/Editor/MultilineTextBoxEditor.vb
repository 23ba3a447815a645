' Property-grid text editor built on the toolkit's WatermarkTextBox with AcceptsReturn on, so
' Enter inserts a line break and values can span several lines.
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.PropertyGrid.Editors

Namespace Editor
    Public Class MultilineTextBoxEditor
        Inherits TextBoxEditor

        Protected Overrides Function CreateEditor() As WatermarkTextBox
            Dim Editor = MyBase.CreateEditor()
            Editor.AcceptsReturn = True
            Return Editor
        End Function
    End Class
End Namespace
