' Resets the ScrollViewer holding a RichTextFile to its top-left corner when the text changes
' because a different file is shown. The last file name is remembered, so text changes within the
' same file keep the current position.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity
Imports Livet
Imports Usecases

Namespace Interactivity
    Friend Class RichTextFileScrollBehavior
        Inherits Behavior(Of RichTextFile)

        Private ScrollViewer As ScrollViewer
        Private DispFileName As String

        Public Sub New()
            DispFileName = String.Empty
        End Sub

        Protected Overrides Sub OnAttached()
            MyBase.OnAttached()

            ' The RichTextFile must be the direct child of a ScrollViewer; CType throws if its
            ' parent is any other element.
            ScrollViewer = CType(AssociatedObject.Parent, ScrollViewer)
            AddHandler AssociatedObject.TextChanged, AddressOf RefleshElement
        End Sub

        Protected Overrides Sub OnDetaching()
            MyBase.OnDetaching()

            ScrollViewer = Nothing
            RemoveHandler AssociatedObject.TextChanged, AddressOf RefleshElement
        End Sub

        Private Sub RefleshElement(sender As Object, e As TextChangedEventArgs)
            ' DispFileName starts empty, and in VB a Nothing string equals an empty one, so only a
            ' first non-empty File counts as a new file.
            If Not AssociatedObject.File = DispFileName Then
                DispFileName = AssociatedObject.File

                DispatcherHelper.UIDispatcher.Invoke(
                    Sub()
                        ScrollViewer.ScrollToHorizontalOffset(0)
                        ScrollViewer.ScrollToVerticalOffset(0)
                    End Sub
                )
            End If
        End Sub
    End Class
End Namespace
