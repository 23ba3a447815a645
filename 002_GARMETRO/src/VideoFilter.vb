' Shares one MJPEG stream per URL and credential pair across all views that show it.
' GetVideoFilter returns the cached instance on an exact match, or else creates and caches a new
' one. StartScreen attaches an Image control and starts the stream on first use. Each new frame is
' converted to a BitmapImage and assigned to every attached image on the UI dispatcher.
' ReleaseVideos disposes all cached instances and drops the cache, so later lookups build fresh
' streams.
Imports AForge.Video
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Linq
Imports System.Text
Imports System.Windows.Media.Imaging
Imports AForge.Video.DirectShow
Imports Livet

Public Class VideoFilter
    Implements IDisposable

#Region "static"
    Private Shared _VideoFilters As List(Of VideoFilter)

    Private Shared Function GetVideoFilters() As List(Of VideoFilter)
        If IsNothing(_VideoFilters) Then
            _VideoFilters = New List(Of VideoFilter)
        End If
        Return _VideoFilters
    End Function

    Public Shared Function GetVideoFilter(ByVal url As String, ByVal user As String, ByVal password As String) As VideoFilter

        ' All three values must match; the same URL with a different user gets its own stream.
        Dim videoFilter As VideoFilter = GetVideoFilters.FirstOrDefault(Function(c) c.Url = url _
                                                                                AndAlso c.User = user _
                                                                                AndAlso c.Password = password)
        If Not IsNothing(videoFilter) Then
            Return videoFilter
        Else
            Dim newFilter As New VideoFilter()
            newFilter.Url = url
            newFilter.User = user
            newFilter.Password = password
            newFilter.VideoSource.Source = url
            newFilter.VideoSource.Login = user
            newFilter.VideoSource.Password = password
            ' The field is non-null here because GetVideoFilters ran just above.
            _VideoFilters.Add(newFilter)
            Return newFilter
        End If

    End Function

    Public Shared Sub ReleaseVideos()
        For Each filter As VideoFilter In GetVideoFilters()
            filter.Dispose()
        Next
        ' The next GetVideoFilters call starts a new empty list.
        _VideoFilters = Nothing
    End Sub

#End Region

    Public Property Url As String
    Public Property User As String
    Public Property Password As String

    Private Property VideoSource As New MJPEGStream
    Private Property IsStarted As Boolean
    Private Property NewFrameHandles As New List(Of NewFrameEventHandler)

    Public Sub StartScreen(ByVal image As System.Windows.Controls.Image)

        ' Conversion runs on the stream's frame thread and only the assignment is marshalled,
        ' which works because the converted image is frozen. If conversion fails, Source is set to
        ' Nothing for that frame.
        Dim newFrameHandle As NewFrameEventHandler = _
            Sub(sender As Object, e As NewFrameEventArgs)
                Dim imgSrc As BitmapImage = BitmapToBitmapFrame.Convert(e.Frame)
                ' Invoke blocks the frame thread until the UI thread has applied the image.
                DispatcherHelper.UIDispatcher.Invoke(Sub() image.Source = imgSrc)
            End Sub

        AddHandler VideoSource.NewFrame, newFrameHandle
        ' Handlers are kept so that Dispose can detach each one.
        NewFrameHandles.Add(newFrameHandle)

        ' A second StartScreen does not restart the stream; extra images only add handlers.
        If Not IsStarted Then
            VideoSource.Start()
            IsStarted = True
        End If

    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' 重複する呼び出しを検出するには

    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If IsStarted Then
                    ' SignalToStop asks the stream to stop without waiting for its thread to end.
                    VideoSource.SignalToStop()
                    For Each handler In NewFrameHandles
                        RemoveHandler VideoSource.NewFrame, handler
                    Next
                    NewFrameHandles.Clear()
                    ' With every handler detached and the source dropped, no further frames reach
                    ' the images. If the stream was never started, this block is skipped.
                    VideoSource = Nothing
                End If
            End If

        End If
        ' Set even when disposing is False, so any later call does nothing.
        Me.disposedValue = True
    End Sub

    ' Visual Basic のコードは、正しい実装を提供するために追加されました。
    ''' <summary>
    ''' このコードは、破棄可能なパターンを正しく実装できるように Visual Basic によって追加されました。
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' このコードを変更しないでください。クリーンアップ コードを上の Dispose(disposing As Boolean) に記述します。
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
