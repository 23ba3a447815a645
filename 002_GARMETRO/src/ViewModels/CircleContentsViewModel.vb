' Turns a circle item into editable fill, stroke and stroke-thickness properties and an Ellipse
' preview. Colors live in Contents as strings: getters parse them with ColorConverter, and setters
' store Color.ToString(), so opaque red is saved as #FFFF0000. Each setter pushes an undo
' operation holding the old and new stored values, runs PropertyChangeAction and raises
' PropertyChanged. The preview's bindings turn the colors into brushes.
Imports Livet
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Shapes

Namespace ViewModels
    Public Class CircleContentsViewModel
        Inherits ContentsViewModelBase

        Public Sub New(ByVal contents As Models.Contents, ByVal propertyChangeAction As Action)
            MyBase.New(contents, propertyChangeAction)
        End Sub

        <Attribute.LocalizedDisplayName("Fill")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
        Public Property Fill As Color
            Get
                ' ConvertFromString accepts named colors such as Red as well as hex forms, and
                ' returns an Object that has to be unboxed to Color.
                Dim colorValue = Media.ColorConverter.ConvertFromString(Contents.Fill)

                ' A Color structure cannot be Nothing, so this branch returns the default Color
                ' value rather than a null.
                If colorValue Is Nothing Then
                    Return Nothing
                Else
                    Return CType(colorValue, Color)
                End If
            End Get
            Set(ByVal value As Color)
                ' Both values are strings in the stored format, so undo can write Contents.Fill
                ' back directly; the old value has to be read before the assignment below changes
                ' it.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(Contents, "Fill", Contents.Fill, value.ToString(), Sub()
                                                                                                                                        Me.RaisePropertyChanged("Fill")
                                                                                                                                    End Sub), False)
                Contents.Fill = value.ToString()
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("Fill")
            End Set
        End Property

        <Attribute.LocalizedDisplayName("Stroke")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(11)>
        Public Property Stroke As Color
            Get
                Dim colorValue = Media.ColorConverter.ConvertFromString(Contents.Stroke)

                If colorValue Is Nothing Then
                    Return Nothing
                Else
                    Return CType(colorValue, Color)
                End If
            End Get
            Set(ByVal value As Color)
                ' Same scheme as Fill, recorded under the Stroke key with the string form of each
                ' color.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(Contents, "Stroke", Contents.Stroke, value.ToString(), Sub()
                                                                                                                                          Me.RaisePropertyChanged("Stroke")
                                                                                                                                      End Sub), False)
                Contents.Stroke = value.ToString()
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("Stroke")
            End Set
        End Property

        <Attribute.LocalizedDisplayName("StrokeThickness")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(12)>
        Public Property StrokeThickness As Double
            Get
                Return Contents.StrokeThickness
            End Get
            Set(ByVal value As Double)
                ' The thickness is stored as a plain Double, so this undo entry holds numbers
                ' rather than strings.
                Services.UndoRedoService.AddOperation(New Operation(Of Double)(Contents, "StrokeThickness", Contents.StrokeThickness, value, Sub()
                                                                                                                                                Me.RaisePropertyChanged("StrokeThickness")
                                                                                                                                            End Sub), False)
                Contents.StrokeThickness = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("StrokeThickness")
            End Set
        End Property

        'メソッドのオーバーライドを行い、Contents種別に応じたFrameworkElementを生成するコードを記載する
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim ellipseElement As Ellipse = New Ellipse()

            SetBaseValue(ellipseElement)

            ' The converter is needed because Shape.Fill expects a Brush, while this view model
            ' exposes a Color.
            ellipseElement.SetBinding(Shape.FillProperty, New Binding("Fill") With {.Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter()})
            ellipseElement.SetBinding(Shape.StrokeProperty, New Binding("Stroke") With {.Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter()})
            ' Bound directly because both sides are Double; a thickness of 0 draws no outline.
            ellipseElement.SetBinding(Shape.StrokeThicknessProperty, New Binding("StrokeThickness") With {.Mode = BindingMode.OneWay})

            Return ellipseElement
        End Function
    End Class
End Namespace
