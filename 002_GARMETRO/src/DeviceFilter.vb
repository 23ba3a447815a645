' Enumerates the video input devices once through AForge's DirectShow filter list and keeps them
' in a shared cache, so every caller gets the same DeviceFilter objects. StartScreen hooks an
' Image control to a device's frame stream: each frame is converted to a WPF bitmap on the capture
' thread and assigned on the UI thread through Livet's DispatcherHelper.UIDispatcher, which must
' already be set. The device is started on the first hookup only, and every handler is remembered
' so Dispose can detach it. ReleaseDevices disposes each cached entry and clears the cache, so the
' next GetDeviceFilters call enumerates the hardware again.
Imports AForge.Video
Imports AForge.Video.DirectShow
Imports Livet
Public Class DeviceFilter
    Implements IDisposable

    ''' <summary>
    ''' Shared cache of enumerated devices; Nothing means not yet enumerated or already released.
    ''' </summary>
    Private Shared _DeviceFilters As List(Of DeviceFilter)
#Region "Property Name"
    Private _Name As String
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Private Set(psValue As String)
            Me._Name = psValue
        End Set
    End Property
#End Region

#Region "Property MonikerString"
    Private _MonikerString As String
    Public Property MonikerString() As String
        Get
            Return Me._MonikerString
        End Get
        Private Set(psValue As String)
            Me._MonikerString = psValue
        End Set
    End Property
#End Region

#Region "Property Device"

    Private _Device As VideoCaptureDevice

    Public Property Device() As VideoCaptureDevice
        Get
            Return Me._Device
        End Get
        Private Set(psValue As VideoCaptureDevice)
            Me._Device = psValue
        End Set
    End Property
#End Region

#Region "Property IsStarted"

    Private _IsStarted As Boolean
    Public Property IsStarted() As Boolean
        Get
            Return Me._IsStarted
        End Get
        Set(psValue As Boolean)
            Me._IsStarted = psValue
        End Set
    End Property
#End Region

#Region "Property NewFrameHandles"
    ''' <summary>
    ''' Handlers added by StartScreen, kept so Dispose can remove exactly those from
    ''' Device.NewFrame.
    ''' </summary>
    Private _NewFrameHandles As List(Of NewFrameEventHandler)
    Private Property NewFrameHandles() As List(Of NewFrameEventHandler)
        Get
            Return Me._NewFrameHandles
        End Get
        Set(psValue As List(Of NewFrameEventHandler))
            Me._NewFrameHandles = psValue
        End Set
    End Property
#End Region

    Public Sub New()
        NewFrameHandles = New List(Of NewFrameEventHandler)
    End Sub

    ''' <summary>
    ''' Enumerates only while the cache is Nothing; each entry gets a VideoCaptureDevice built from
    ''' its moniker but not started, and no cameras yields an empty list.
    ''' </summary>
    Public Shared Function GetDeviceFilters() As List(Of DeviceFilter)

        If IsNothing(_DeviceFilters) Then
            _DeviceFilters =
                (From c As FilterInfo In New FilterInfoCollection(FilterCategory.VideoInputDevice)
                 Select New DeviceFilter With
                 {
                     .Name = c.Name,
                     .MonikerString = c.MonikerString,
                     .Device = New VideoCaptureDevice(c.MonikerString)
                 }).ToList()
        End If

        Return _DeviceFilters
    End Function

    ''' <summary>
    ''' Goes through GetDeviceFilters, so an empty cache is enumerated first and then disposed at
    ''' once.
    ''' </summary>
    Public Shared Sub ReleaseDevices()
        For Each filter As DeviceFilter In GetDeviceFilters()
            filter.Dispose()
        Next
        _DeviceFilters = Nothing
    End Sub

    ''' <summary>
    ''' Each call adds one more handler, so several Image controls can show the same device.
    ''' </summary>
    Public Sub StartScreen(image As System.Windows.Controls.Image)
        Dim c As New NewFrameEventHandler(
            Sub(sender, e)
                ' Conversion runs on the capture thread; only the Source assignment is marshalled,
                ' because the Image belongs to the UI thread. Invoke is synchronous, so the
                ' capture thread waits for it.
                Dim frame = BitmapToBitmapFrame.Convert(e.Frame)
                DispatcherHelper.UIDispatcher.Invoke(Sub() image.Source = frame)
            End Sub)
        AddHandler Device.NewFrame, c
        NewFrameHandles.Add(c)

        If Not IsStarted Then
            Device.Start()
            IsStarted = True
        End If
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                ' Only a started device is signalled and unhooked; SignalToStop asks the capture
                ' to end without waiting for it.
                If Me.IsStarted Then
                    Me.Device.SignalToStop()
                    For Each c As NewFrameEventHandler In Me.NewFrameHandles
                        RemoveHandler Me.Device.NewFrame, c
                    Next
                    Me.NewFrameHandles.Clear()
                    Me.Device = Nothing
                End If

            End If
        End If
        ' Set even when disposing is False, so later calls do nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region
End Class
