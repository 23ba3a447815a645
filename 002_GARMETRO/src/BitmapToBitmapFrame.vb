' Converts a GDI+ bitmap into a frozen WPF BitmapImage by round-tripping it through an in-memory
' BMP stream, returning Nothing if any step fails.
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Windows.Media.Imaging

Public Class BitmapToBitmapFrame
    Friend Shared Function Convert(ByVal src As System.Drawing.Bitmap) As BitmapImage
        Dim bitImg = New BitmapImage()
        Try
            Using ms = New MemoryStream()
                bitImg.BeginInit()
                ' OnLoad reads all pixels during EndInit, which is why the stream can be disposed
                ' right after.
                bitImg.CacheOption = BitmapCacheOption.OnLoad
                bitImg.CreateOptions = BitmapCreateOptions.None
                src.Save(ms, ImageFormat.Bmp)
                ms.Position = 0
                bitImg.StreamSource = ms
                bitImg.EndInit()
            End Using
            ' Freezing lets the image be used from a thread other than the one that created it,
            ' such as the UI thread.
            bitImg.Freeze()
        Catch ex As Exception
            Return Nothing
        End Try
        Return bitImg
    End Function
End Class
