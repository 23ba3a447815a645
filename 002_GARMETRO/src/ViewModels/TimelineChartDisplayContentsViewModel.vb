' Draws a timeline marker as a rectangle whose fill and outline colors come from the bound data
' row. It follows the same pattern as the other shape view models: one Rectangle built on first
' request, one-way bindings to this view model, and change notifications raised after each row.
' Outline thickness and corner radius are not bound here.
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
    ''' タイムラインチャート表示内容のViewModel
    ''' </summary>
    Public Class TimelineChartDisplayContentsViewModel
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

        ''' <summary>
        ''' データからバインド値を設定します.
        ''' </summary>
        ''' <param name="data">データ</param>
        Public Overrides Sub SetBindData(ByVal data As Dictionary(Of String, String))
            ' Only the two color properties are raised, matching the only two bindings set on the
            ' shape.
            MyBase.SetBindData(data)
            Me.RaisePropertyChanged(NameOf(Me.FillValue))
            Me.RaisePropertyChanged(NameOf(Me.StrokeValue))
        End Sub

        ''' <summary>
        ''' 表示要素を生成します.
        ''' </summary>
        ''' <returns>表示要素</returns>
        Public Overrides Function CreateFrameworkElement() As System.Windows.FrameworkElement
            ' Created once and reused; both colors go through ColorToBrushConverter because Fill
            ' and Stroke take brushes.
            If IsNothing(Me.Rectangle) Then
                Me.Rectangle = New System.Windows.Shapes.Rectangle
                Me.SetBaseValue(Me.Rectangle, True)
                Me.Rectangle.SetValue(System.Windows.FrameworkElement.DataContextProperty, Me)
                Me.Rectangle.SetBinding(System.Windows.Shapes.Rectangle.FillProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.FillValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})
                Me.Rectangle.SetBinding(System.Windows.Shapes.Rectangle.StrokeProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.StrokeValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})
            End If

            Return Me.Rectangle
        End Function

        '''<summary>Rectangleプロパティ</summary>
        Private Property Rectangle As System.Windows.Shapes.Rectangle

    End Class

End Namespace
