' Shows formatted text whose content, font, color, alignment, wrapping and display format are
' computed from the bound data row. CreateFrameworkElement builds a Border once and places a
' TextBlock inside it. Each text property of the TextBlock is a one-way binding to one of this
' view model's read-only getters. The shown string comes from a MultiBinding that hands the raw
' text and the display format to DisplayFormatConverter together. SetBindData raises change
' notifications so the bindings read again after each row.
#If Not DEBUG
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Enable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#Disable Warning BC42105 ' 関数はすべてのコード パスに値を返すわけではありません
#End If
Imports Models
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace ViewModels
    ''' <summary>
    ''' テキスト表示内容のViewModel
    ''' </summary>
    Public Class TextDisplayContentsViewModel
        Inherits DisplayContentsViewModelBase

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="viewContents">表示内容Model</param>
        Sub New(ByVal viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub

        '''<summary>文字列プロパティ</summary>
        Public ReadOnly Property TextValue As String
            Get
                ' Raw text before formatting; DisplayFormatConverter combines it with
                ' DisplayFormatValue to produce what the TextBlock shows.
                Return Me.ViewContents.GetText(Me.BindData)
            End Get
        End Property

        '''<summary>フォントサイズプロパティ</summary>
        Public ReadOnly Property FontSizeValue As Double
            Get
                Return Me.ViewContents.GetFontSize(Me.BindData)
            End Get
        End Property

        '''<summary>前景色プロパティ</summary>
        Public ReadOnly Property ForegroundValue As Color
            Get
                Return Me.ViewContents.GetForeground(Me.BindData)
            End Get
        End Property

        '''<summary>フォントファミリープロパティ</summary>
        Public ReadOnly Property FontFamilyValue As FontFamily
            Get
                Return Me.ViewContents.GetFontFamily(Me.BindData)
            End Get
        End Property

        '''<summary>フォントスタイルプロパティ</summary>
        Public ReadOnly Property FontStyleValue As FontStyle
            Get
                Return Me.ViewContents.GetFontStyle(Me.BindData)
            End Get
        End Property

        '''<summary>フォントの太さプロパティ</summary>
        Public ReadOnly Property FontWeightValue As FontWeight
            Get
                Return Me.ViewContents.GetFontWeight(Me.BindData)
            End Get
        End Property

        '''<summary>文字列の横位置プロパティ</summary>
        Public ReadOnly Property TextAlignmentValue As TextAlignment
            Get
                Return Me.ViewContents.GetTextAlignment(Me.BindData)
            End Get
        End Property

        '''<summary>文字列の縦位置プロパティ</summary>
        Public ReadOnly Property TextVerticalAlignmentValue As VerticalAlignment
            Get
                Return Me.ViewContents.GetVerticalAlignment(Me.BindData)
            End Get
        End Property

        '''<summary>表示フォーマットプロパティ</summary>
        Public ReadOnly Property DisplayFormatValue As DisplayFormat
            Get
                Return Me.ViewContents.GetDisplayFormat(Me.BindData)
            End Get
        End Property

        '''<summary>文字列の折り返し有無プロパティ</summary>
        Public ReadOnly Property IsTextWrapValue As Boolean
            Get
                Return Me.ViewContents.IsTextWrap(Me.BindData)
            End Get
        End Property

        ''' <summary>
        ''' データからバインド値を設定します.
        ''' </summary>
        ''' <param name="data">データ</param>
        Public Overrides Sub SetBindData(ByVal data As Dictionary(Of String, String))
            ' Each name raised here makes its binding read the getter again once the base class
            ' has taken the new row.
            MyBase.SetBindData(data)
            Me.RaisePropertyChanged(NameOf(Me.TextValue))
            Me.RaisePropertyChanged(NameOf(Me.FontSizeValue))
            Me.RaisePropertyChanged(NameOf(Me.ForegroundValue))
            Me.RaisePropertyChanged(NameOf(Me.FontFamilyValue))
            Me.RaisePropertyChanged(NameOf(Me.FontStyleValue))
            Me.RaisePropertyChanged(NameOf(Me.FontWeightValue))
            Me.RaisePropertyChanged(NameOf(Me.TextAlignmentValue))
            Me.RaisePropertyChanged(NameOf(Me.TextVerticalAlignmentValue))
            Me.RaisePropertyChanged(NameOf(Me.DisplayFormatValue))
            Me.RaisePropertyChanged(NameOf(Me.IsTextWrapValue))
        End Sub

        ''' <summary>
        ''' 表示要素を生成します.
        ''' </summary>
        ''' <returns>表示要素</returns>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            ' Created once and reused. The Border is the returned element and gets SetBaseValue
            ' with True, while the inner TextBlock gets it with False.
            If IsNothing(Me.Border) Then
                Me.Border = New Border
                Me.SetBaseValue(Me.Border, True)

                Dim text As New TextBlock
                Me.SetBaseValue(text, False)
                ' The MultiBinding delivers text and format together, so the converter sees both
                ' on every update. The converter receives the values in the order the bindings are
                ' added: text first, then format.
                Dim binding As New System.Windows.Data.MultiBinding()
                binding.Converter = New Data.DisplayFormatConverter()
                binding.Bindings.Add(New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.TextValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                binding.Bindings.Add(New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.DisplayFormatValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                binding.NotifyOnSourceUpdated = True
                ' DataContext is set on the TextBlock itself, so every path below resolves against
                ' this view model.
                text.SetValue(FrameworkElement.DataContextProperty, Me)
                text.SetBinding(TextBlock.TextProperty, binding)
                text.SetBinding(TextBlock.TextWrappingProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath("TextWrappingValue"), .Mode = System.Windows.Data.BindingMode.OneWay})
                text.SetBinding(TextBlock.FontSizeProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.FontSizeValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                text.SetBinding(TextBlock.ForegroundProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.ForegroundValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})
                text.SetBinding(TextBlock.FontFamilyProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.FontFamilyValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                text.SetBinding(TextBlock.FontStyleProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.FontStyleValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                text.SetBinding(TextBlock.FontWeightProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.FontWeightValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                text.SetBinding(TextBlock.TextAlignmentProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.TextAlignmentValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                text.SetBinding(TextBlock.VerticalAlignmentProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.TextVerticalAlignmentValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                ' IsTextWrapValue is a Boolean, so TextWrappingConverter turns it into the
                ' TextWrapping value the TextBlock expects.
                text.SetBinding(TextBlock.TextWrappingProperty, New System.Windows.Data.Binding With {.Path = New PropertyPath(NameOf(Me.IsTextWrapValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.TextWrappingConverter})
                Me.Border.Child = text
            End If

            Return Me.Border
        End Function

        '''<summary>Borderプロパティ</summary>
        Private Property Border As Border

    End Class

End Namespace
