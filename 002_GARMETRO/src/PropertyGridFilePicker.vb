' Property-grid editor for a file path: the toolkit's text box, where a double click picks the file
' with the open-file dialog and writes its full path into the box.
Imports Xceed.Wpf.Toolkit
Imports Xceed.Wpf.Toolkit.PropertyGrid.Editors

Public Class PropertyGridFilePicker
    Inherits TextBoxEditor

    Protected Overrides Function CreateEditor() As WatermarkTextBox
        Dim editor = MyBase.CreateEditor()
        AddHandler editor.MouseDoubleClick, Sub()
                                                Dim dialog As New Microsoft.Win32.OpenFileDialog With {.FileName = editor.Text}
                                                If dialog.ShowDialog() Then editor.Text = dialog.FileName
                                            End Sub
        Return editor
    End Function
End Class
