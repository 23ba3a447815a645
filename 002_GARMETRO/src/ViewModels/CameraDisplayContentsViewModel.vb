' Shows a live camera picture in an Image element that is built once and then reused.
' CreateFrameworkElement binds stretch and opacity to this view model and starts a local capture
' device or a network stream on the element, and SetBindData refreshes those two bindings. The
' video source is chosen only at creation, so later bind data never switches the camera.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Data

Namespace ViewModels
Public Class CameraDisplayContentsViewModel
    Inherits DisplayContentsViewModelBase

    Public Sub New(viewContents As Models.ViewContents)
        MyBase.New(viewContents)
    End Sub

    Public ReadOnly Property ImageStretchValue As Stretch
        Get
            Return Me.ViewContents.GetImageStretch(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property OpacityValue As Double
        Get
            Return Me.ViewContents.GetOpacity(Me.BindData)
        End Get
    End Property

    ''' <summary>
    ''' The notifications make the Image's one-way bindings re-read both values for the new
    ''' BindData.
    ''' </summary>
    Public Overrides Sub SetBindData(data As Dictionary(Of String, String))
        MyBase.SetBindData(data)
        Me.RaisePropertyChanged(NameOf(Me.ImageStretchValue))
        Me.RaisePropertyChanged(NameOf(Me.OpacityValue))
    End Sub

    Private Property Image As Image

    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        ' Only the first call builds the element and starts its video. Later calls return the same
        ' Image.
        If IsNothing(Me.Image) Then
            Dim element As New Image()
            Me.SetBaseValue(element, True)
            element.SetValue(FrameworkElement.DataContextProperty, Me)

            element.SetBinding(Image.StretchProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.ImageStretchValue)),
                                                   .Mode = BindingMode.OneWay})

            element.SetBinding(Image.OpacityProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.OpacityValue)),
                                                   .Mode = BindingMode.OneWay})

            If Not Me.ViewContents.GetIsNetwork(Me.BindData) Then
                ' The device comes from the setting's default value, not from BindData.
                Dim targetMonikerString = Me.ViewContents.MonikerStringBindSetting.DefaultValue

                ' Keeps the text from the last '@' onward, with the '@' included, so 'a@b@c'
                ' becomes '@c'. That tail is then compared with each device's MonikerString.
                If Not String.IsNullOrEmpty(targetMonikerString) Then targetMonikerString = targetMonikerString.Substring(targetMonikerString.LastIndexOf("@"))

                Dim filter = DeviceFilter.GetDeviceFilters.Where(Function(c) c.MonikerString = targetMonikerString).FirstOrDefault
                ' With no match the first device is used, and with no devices at all nothing is
                ' started.
                If IsNothing(filter) Then filter = DeviceFilter.GetDeviceFilters.FirstOrDefault
                If Not IsNothing(filter) Then filter.StartScreen(element)
            Else
                Dim networkFilter = VideoFilter.GetVideoFilter(Me.ViewContents.GetUrl(Me.BindData),
                                                               Me.ViewContents.GetUser(Me.BindData),
                                                               Me.ViewContents.GetPassword(Me.BindData))
                ' A Nothing filter leaves the Image without a picture.
                If Not IsNothing(networkFilter) Then networkFilter.StartScreen(element)
            End If

            Me.Image = element
        End If
        Return Me.Image
    End Function

End Class
End Namespace
