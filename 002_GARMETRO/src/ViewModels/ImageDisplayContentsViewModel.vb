' Shows a bound picture in an Image element that is built once and reused. Its stretch, source,
' opacity and visibility are one-way bindings to this view model's properties, each read from the
' view contents for the current BindData. SetBindData raises change notification for all four, so
' the element refreshes on new data.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Data

Namespace ViewModels
Public Class ImageDisplayContentsViewModel
    Inherits DisplayContentsViewModelBase

    Public Sub New(viewContents As Models.ViewContents)
        MyBase.New(viewContents)
    End Sub

    Public ReadOnly Property ImageStretchValue As Stretch
        Get
            Return Me.ViewContents.GetImageStretch(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property ImageSourceValue As String
        Get
            Return Me.ViewContents.GetImageSource(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property OpacityValue As Double
        Get
            Return Me.ViewContents.GetOpacity(Me.BindData)
        End Get
    End Property

    Public ReadOnly Property VisibilityValue As Boolean
        Get
            Return Me.ViewContents.GetVisibility(Me.BindData)
        End Get
    End Property

    ''' <summary>
    ''' Each notification makes the matching binding re-read its property, so one call updates
    ''' stretch, picture, opacity and visibility together.
    ''' </summary>
    Public Overrides Sub SetBindData(data As Dictionary(Of String, String))
        MyBase.SetBindData(data)
        Me.RaisePropertyChanged(NameOf(Me.ImageStretchValue))
        Me.RaisePropertyChanged(NameOf(Me.ImageSourceValue))
        Me.RaisePropertyChanged(NameOf(Me.OpacityValue))
        Me.RaisePropertyChanged(NameOf(Me.VisibilityValue))
    End Sub

    Private Property Image As Image

    ''' <summary>
    ''' Creates the element on the first call and returns the cached one afterwards, so its bindings
    ''' are set up only once.
    ''' </summary>
    Public Overrides Function CreateFrameworkElement() As FrameworkElement
        If IsNothing(Me.Image) Then
            Dim element As New Image()
            Me.SetBaseValue(element, True)
            element.SetValue(FrameworkElement.DataContextProperty, Me)

            element.SetBinding(Image.StretchProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.ImageStretchValue)),
                                                   .Mode = BindingMode.OneWay})

            ' ImageSourceValue is a string, so ImageConverter turns it into a value the Source
            ' property accepts.
            element.SetBinding(Image.SourceProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.ImageSourceValue)),
                                                   .Mode = BindingMode.OneWay,
                                                   .Converter = New Data.ImageConverter()})

            element.SetBinding(Image.OpacityProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.OpacityValue)),
                                                   .Mode = BindingMode.OneWay})

            ' BooleanToVisibilityConverter maps False to Collapsed, so a hidden image also takes
            ' no layout space.
            element.SetBinding(Image.VisibilityProperty,
                               New Binding() With {.Path = New PropertyPath(NameOf(Me.VisibilityValue)),
                                                   .Mode = BindingMode.OneWay,
                                                   .Converter = New BooleanToVisibilityConverter()})

            Me.Image = element
        End If
        Return Me.Image
    End Function

End Class
End Namespace
