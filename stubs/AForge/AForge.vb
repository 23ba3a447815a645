' Stand-in for AForge.NET video (AForge.Video and AForge.Video.DirectShow, not served by any registry here): only the members GARMETRO uses; no devices are found (FilterInfoCollection is empty) and streams raise no frames.
Imports System.Collections.ObjectModel
Imports System.Drawing

Namespace AForge.Video
    Public Class NewFrameEventArgs
        Inherits EventArgs
        Public Sub New(frame As Bitmap)
            Me.Frame = frame
        End Sub
        Public ReadOnly Property Frame As Bitmap
    End Class

    Public Delegate Sub NewFrameEventHandler(sender As Object, eventArgs As NewFrameEventArgs)

    ' An MJPEG stream over HTTP; Start and SignalToStop do nothing, so NewFrame never fires.
    Public Class MJPEGStream
        Public Property Source As String
        Public Property Login As String
        Public Property Password As String
        Public Event NewFrame As NewFrameEventHandler
        Public Sub Start()
        End Sub
        Public Sub SignalToStop()
        End Sub
    End Class
End Namespace

Namespace AForge.Video.DirectShow
    Public Class FilterCategory
        ' The DirectShow category of video capture sources (CLSID_VideoInputDeviceCategory).
        Public Shared ReadOnly VideoInputDevice As New Guid("860BB310-5D01-11D0-BD3B-00A0C911CE86")
    End Class

    Public Class FilterInfo
        Friend Sub New(name As String, monikerString As String)
            Me.Name = name
            Me.MonikerString = monikerString
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property MonikerString As String
    End Class

    ' The filters of one category; always empty here, as if no device were attached.
    Public Class FilterInfoCollection
        Inherits ReadOnlyCollection(Of FilterInfo)
        Public Sub New(category As Guid)
            MyBase.New(New List(Of FilterInfo)())
        End Sub
    End Class

    ' A capture device opened by moniker; Start and SignalToStop do nothing, so NewFrame never fires.
    Public Class VideoCaptureDevice
        Public Sub New(deviceMoniker As String)
        End Sub
        Public Event NewFrame As Video.NewFrameEventHandler
        Public Sub Start()
        End Sub
        Public Sub SignalToStop()
        End Sub
    End Class
End Namespace
