' Serves a rectangle item: the property grid edits its fill, stroke, stroke thickness and corner
' radius, and CreateFrameworkElement returns a Rectangle bound to those values. Every setter
' follows one order: add an undo operation carrying the value still in Contents, write the new
' value to Contents, invoke PropertyChangeAction, then raise PropertyChanged. Colors are kept in
' the model as strings produced by Color.ToString() and parsed back with ColorConverter on read.
' Thickness and radius stay Doubles.
Imports Livet
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Shapes

Namespace ViewModels
    Public Class RectangleContentsViewModel
        Inherits ContentsViewModelBase

        Public Sub New(ByVal contents As Models.Contents, ByVal propertyChangeAction As Action)
            MyBase.New(contents, propertyChangeAction)
        End Sub

        <Attribute.LocalizedDisplayName("Fill")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
        Public Property Fill As Color
            Get
                ' The getter parses Contents.Fill again on each read and unboxes the Object that
                ' ConvertFromString returns into a Color.
                Dim colorValue = Media.ColorConverter.ConvertFromString(Contents.Fill)

                ' Color is a structure, so Nothing here yields its default value instead of a null
                ' reference.
                If colorValue Is Nothing Then
                    Return Nothing
                Else
                    Return CType(colorValue, Color)
                End If
            End Get
            Set(ByVal value As Color)
                ' Reading Contents.Fill before the assignment gives undo the prior string; the
                ' callback raises Fill again so the grid and the bound preview follow an undo or
                ' redo.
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
                ' Parsed the same way as Fill, from the Stroke string in Contents.
                Dim colorValue = Media.ColorConverter.ConvertFromString(Contents.Stroke)

                If colorValue Is Nothing Then
                    Return Nothing
                Else
                    Return CType(colorValue, Color)
                End If
            End Get
            Set(ByVal value As Color)
                ' Stored as a string; for example, an opaque blue stroke is recorded as #FF0000FF.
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
                ' Numeric properties skip the string conversion and record the Double values as
                ' they are.
                Services.UndoRedoService.AddOperation(New Operation(Of Double)(Contents, "StrokeThickness", Contents.StrokeThickness, value, Sub()
                                                                                                                                                Me.RaisePropertyChanged("StrokeThickness")
                                                                                                                                            End Sub), False)
                Contents.StrokeThickness = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("StrokeThickness")
            End Set
        End Property

        <Attribute.LocalizedDisplayName("Radius")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(13)>
        Public Property Radius As Double
            Get
                Return Contents.Radius
            End Get
            Set(ByVal value As Double)
                ' A radius of 0 gives square corners; one value serves both axes of the rounding.
                Services.UndoRedoService.AddOperation(New Operation(Of Double)(Contents, "Radius", Contents.Radius, value, Sub()
                                                                                                                              Me.RaisePropertyChanged("Radius")
                                                                                                                          End Sub), False)
                Contents.Radius = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("Radius")
            End Set
        End Property

        'メソッドのオーバーライドを行い、Contents種別に応じたFrameworkElementを生成するコードを記載する
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim rectangleElement As Rectangle = New Rectangle()

            SetBaseValue(rectangleElement)

            ' Fill and Stroke go through ColorToBrushConverter because the shape needs Brush
            ' values, not Color.
            rectangleElement.SetBinding(Shape.FillProperty, New Binding("Fill") With {.Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter()})
            rectangleElement.SetBinding(Shape.StrokeProperty, New Binding("Stroke") With {.Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter()})
            rectangleElement.SetBinding(Shape.StrokeThicknessProperty, New Binding("StrokeThickness") With {.Mode = BindingMode.OneWay})
            ' The same Radius feeds both RadiusX and RadiusY, so the corners are circular arcs: a
            ' Radius of 8 rounds each corner with a quarter of an 8 by 8 ellipse.
            rectangleElement.SetBinding(Rectangle.RadiusXProperty, New Binding("Radius") With {.Mode = BindingMode.OneWay})
            rectangleElement.SetBinding(Rectangle.RadiusYProperty, New Binding("Radius") With {.Mode = BindingMode.OneWay})

            Return rectangleElement
        End Function
    End Class
End Namespace
