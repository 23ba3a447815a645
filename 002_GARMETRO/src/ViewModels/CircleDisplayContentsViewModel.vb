' Shows one ellipse whose fill colour, outline colour and outline thickness come from the view
' contents settings, evaluated against the current bound record. CreateFrameworkElement builds the
' ellipse once, makes this view model its data context and binds it one-way to the three value
' properties. SetBindData passes the new record to the base class and then raises change
' notifications for those properties, so the bindings read them again.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports GARMETRO.Data

Namespace ViewModels
    Public Class CircleDisplayContentsViewModel
        Inherits DisplayContentsViewModelBase

        Public Sub New(viewContents As Models.ViewContents)
            MyBase.New(viewContents)
        End Sub

#Region "ViewContents"
#Region "Value"
        ''' <summary>
        ''' ViewContents FillValue
        ''' </summary>
        Public ReadOnly Property FillValue As Color
            Get
                ' The value is not stored: each read asks ViewContents again with whatever
                ' BindData holds now, so it follows the latest record.
                Return ViewContents.GetFill(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents StrokeValue
        ''' </summary>
        Public ReadOnly Property StrokeValue As Color
            Get
                Return ViewContents.GetStroke(BindData)
            End Get
        End Property
        ''' <summary>
        ''' ViewContents StrokeThicknessValue
        ''' </summary>
        Public ReadOnly Property StrokeThicknessValue As Double
            Get
                Return ViewContents.GetStrokeThickness(BindData)
            End Get
        End Property
#End Region
#End Region

#Region "Binding"
        ''' <summary>
        ''' Set data for binding.
        ''' </summary>
        ''' <param name="data">Binding source data. This is Key Value Store.</param>
        Public Overrides Sub SetBindData(data As Dictionary(Of String, String))
            MyBase.SetBindData(data)

            ' The base call comes first so the getters see the new record when the ellipse's
            ' bindings re-read them after these notifications.
            Me.RaisePropertyChanged(NameOf(FillValue))
            Me.RaisePropertyChanged(NameOf(StrokeValue))
            Me.RaisePropertyChanged(NameOf(StrokeThicknessValue))
        End Sub
#End Region

#Region "WPF FrameworkElement"
        ''' <summary>
        ''' Holds the single ellipse handed out. It is null until CreateFrameworkElement first runs.
        ''' </summary>
        Private Property Ellipse As Shapes.Ellipse
#End Region

#Region "CreateFrameworkElement"
        ''' <summary>
        ''' diplay contents implements 
        ''' </summary>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement

            ' Repeated calls return the same ellipse, so its bindings are set up only once.
            If IsNothing(Me.Ellipse) Then
                Dim newEllipse = New Shapes.Ellipse
                SetBaseValue(newEllipse, True)
                ' With this view model as data context, the binding paths below resolve to its own
                ' properties.
                newEllipse.SetValue(FrameworkElement.DataContextProperty, Me)

                ' ColorToBrushConverter turns the Color results of the getters into the brushes
                ' that Shape properties accept.
                newEllipse.SetBinding(Shapes.Shape.FillProperty,
                                      New Binding With {.Path = New PropertyPath(NameOf(FillValue)),
                                                        .Mode = BindingMode.OneWay,
                                                        .Converter = New ColorToBrushConverter})
                newEllipse.SetBinding(Shapes.Shape.StrokeProperty,
                                      New Binding With {.Path = New PropertyPath(NameOf(StrokeValue)),
                                                        .Mode = BindingMode.OneWay,
                                                        .Converter = New ColorToBrushConverter})
                newEllipse.SetBinding(Shapes.Shape.StrokeThicknessProperty,
                                      New Binding With {.Path = New PropertyPath(NameOf(StrokeThicknessValue)),
                                                        .Mode = BindingMode.OneWay})

                Me.Ellipse = newEllipse
            End If

            Return Me.Ellipse
        End Function
#End Region
    End Class
End Namespace
