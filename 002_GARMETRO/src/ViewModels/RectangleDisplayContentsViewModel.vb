' Draws a rectangle whose fill, outline color, outline thickness and corner rounding come from the
' bound data row. CreateFrameworkElement creates the shape once with one-way bindings to this view
' model's read-only properties. SetBindData signals those four properties after each row so the
' shape refreshes.
#If Not DEBUG
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Enable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#End If
Imports Models
Imports System.Windows.Media

Namespace ViewModels
    ''' <summary>
    ''' 長方形表示内容のViewModel
    ''' </summary>
    Public Class RectangleDisplayContentsViewModel
        Inherits DisplayContentsViewModelBase

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="viewContents">表示内容Model</param>
        Sub New(ByVal viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub

        '''<summary>背景色プロパティ</summary>
        Public ReadOnly Property FillValue As Color
            Get
                Return Me.ViewContents.GetFill(Me.BindData)
            End Get
        End Property

        '''<summary>枠線プロパティ</summary>
        Public ReadOnly Property StrokeValue As Color
            Get
                Return Me.ViewContents.GetStroke(Me.BindData)
            End Get
        End Property

        '''<summary>枠線太さプロパティ</summary>
        Public ReadOnly Property StrokeThicknessValue As Double
            Get
                Return Me.ViewContents.GetStrokeThickness(Me.BindData)
            End Get
        End Property

        '''<summary>角丸プロパティ</summary>
        Public ReadOnly Property RadiusValue As Double
            Get
                ' One radius serves both axes, so every corner is rounded evenly: a value of 8
                ' gives an 8 by 8 corner.
                Return Me.ViewContents.GetRadius(Me.BindData)
            End Get
        End Property

        ''' <summary>
        ''' データからバインド値を設定します.
        ''' </summary>
        ''' <param name="data">データ</param>
        Public Overrides Sub SetBindData(ByVal data As Dictionary(Of String, String))
            ' Raises all four bound values after the base class has taken the row; any new bound
            ' property needs its own notification here.
            MyBase.SetBindData(data)
            Me.RaisePropertyChanged(NameOf(Me.FillValue))
            Me.RaisePropertyChanged(NameOf(Me.StrokeValue))
            Me.RaisePropertyChanged(NameOf(Me.StrokeThicknessValue))
            Me.RaisePropertyChanged(NameOf(Me.RadiusValue))
        End Sub

        ''' <summary>
        ''' 表示要素を生成します.
        ''' </summary>
        ''' <returns>表示要素</returns>
        Public Overrides Function CreateFrameworkElement() As System.Windows.FrameworkElement
            ' Created once and reused. DataContext points at this view model, and both colors go
            ' through ColorToBrushConverter because Fill and Stroke take brushes rather than Color
            ' values.
            If IsNothing(Me.Rectangle) Then
                Me.Rectangle = New System.Windows.Shapes.Rectangle
                Me.SetBaseValue(Me.Rectangle, True)
                Me.Rectangle.SetValue(System.Windows.FrameworkElement.DataContextProperty, Me)
                Me.Rectangle.SetBinding(System.Windows.Shapes.Rectangle.FillProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.FillValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})
                Me.Rectangle.SetBinding(System.Windows.Shapes.Rectangle.StrokeProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.StrokeValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})
                Me.Rectangle.SetBinding(System.Windows.Shapes.Rectangle.StrokeThicknessProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.StrokeThicknessValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                Me.Rectangle.SetBinding(System.Windows.Shapes.Rectangle.RadiusXProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.RadiusValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                Me.Rectangle.SetBinding(System.Windows.Shapes.Rectangle.RadiusYProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.RadiusValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
            End If

            Return Me.Rectangle
        End Function

        '''<summary>Rectangleプロパティ</summary>
        Private Property Rectangle As System.Windows.Shapes.Rectangle

    End Class

End Namespace
