' Help browser window, styled from the BlankWindow resource after its components load; it shows
' the selected page's rich text.
Public Class HelpWindow

    Public Sub New()
        InitializeComponent()
        SetResourceReference(StyleProperty, "BlankWindow")
    End Sub

    ' Shows the rich text of the selected help page's file.
    Private Sub HelpList_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
        Dim path = TryCast(HelpList.SelectedItem, HelpWindowDetailViewModel)?.Path
        HelpText.Document.Blocks.Clear()
        If path Is Nothing Then Return
        Using stream = IO.File.OpenRead(path)
            Dim text As New System.Windows.Documents.TextRange(HelpText.Document.ContentStart, HelpText.Document.ContentEnd)
            text.Load(stream, System.Windows.DataFormats.Rtf)
        End Using
    End Sub

End Class
