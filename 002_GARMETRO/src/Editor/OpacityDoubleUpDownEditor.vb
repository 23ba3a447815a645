' Property-grid editor for opacity: the toolkit's DoubleUpDown is limited to 0 through 1 and steps
' by 0.1, so one click up from 0.5 gives 0.6.
Imports Xceed.Wpf.Toolkit

Namespace Editor
    Public Class OpacityDoubleUpDownEditor
        Inherits Xceed.Wpf.Toolkit.PropertyGrid.Editors.DoubleUpDownEditor

        Protected Overrides Function CreateEditor() As DoubleUpDown
            Dim Editor As DoubleUpDown = MyBase.CreateEditor()
            Editor.Increment = 0.1
            Editor.Minimum = 0
            Editor.Maximum = 1
            Return Editor
        End Function
    End Class
End Namespace
