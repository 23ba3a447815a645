' Drives a WPF ProgressBar whose foreground color, range and current value are all computed from
' the bound data row. CreateFrameworkElement builds the bar once and binds it one way to the four
' read-only properties of this view model. SetBindData raises change notifications for those
' properties, so the bar reads them again after each new row.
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
    ''' ProgressBar表示内容のViewModel
    ''' </summary>
    Public Class ProgressBarDisplayContentsViewModel
        Inherits DisplayContentsViewModelBase

        ''' <summary>
        ''' コンストラクタ
        ''' </summary>
        ''' <param name="viewContents">表示内容Model</param>
        Sub New(ByVal viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub

        '''<summary>前景色プロパティ</summary>
        Public ReadOnly Property ForegroundValue As Color
            Get
                Return Me.ViewContents.GetForeground(Me.BindData)
            End Get
        End Property

        '''<summary>最大値プロパティ</summary>
        Public ReadOnly Property MaximumValue As Double?
            Get
                ' Range and value are nullable Doubles. Each getter recomputes from the current
                ' row on every read rather than caching.
                Return Me.ViewContents.GetMaximum(Me.BindData)
            End Get
        End Property

        '''<summary>最小値プロパティ</summary>
        Public ReadOnly Property MinimumValue As Double?
            Get
                Return Me.ViewContents.GetMinimum(Me.BindData)
            End Get
        End Property

        '''<summary>現在値プロパティ</summary>
        Public ReadOnly Property ValueValue As Double?
            Get
                Return Me.ViewContents.GetValue(Me.BindData)
            End Get
        End Property

        ''' <summary>
        ''' データからバインド値を設定します.
        ''' </summary>
        ''' <param name="data">データ</param>
        Public Overrides Sub SetBindData(ByVal data As Dictionary(Of String, String))
            ' The base class takes the row first, and the notifications follow so that bound
            ' targets read the getters again afterwards. A property added to this class must also
            ' be raised here, or its binding keeps the old value.
            MyBase.SetBindData(data)
            Me.RaisePropertyChanged(NameOf(Me.ForegroundValue))
            Me.RaisePropertyChanged(NameOf(Me.MaximumValue))
            Me.RaisePropertyChanged(NameOf(Me.MinimumValue))
            Me.RaisePropertyChanged(NameOf(Me.ValueValue))
        End Sub

        ''' <summary>
        ''' 表示要素を生成します.
        ''' </summary>
        ''' <returns>表示要素</returns>
        Public Overrides Function CreateFrameworkElement() As System.Windows.FrameworkElement
            ' Created once and reused. DataContext is this view model so the binding paths resolve
            ' against its properties, and the color goes through ColorToBrushConverter because
            ' Foreground takes a brush.
            If IsNothing(Me.ProgressBar) Then
                Me.ProgressBar = New System.Windows.Controls.ProgressBar
                Me.SetBaseValue(Me.ProgressBar, True)
                Me.ProgressBar.SetValue(System.Windows.FrameworkElement.DataContextProperty, Me)
                Me.ProgressBar.SetBinding(System.Windows.Controls.ProgressBar.ForegroundProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.ForegroundValue)), .Mode = System.Windows.Data.BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter})
                Me.ProgressBar.SetBinding(System.Windows.Controls.ProgressBar.MaximumProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.MaximumValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                Me.ProgressBar.SetBinding(System.Windows.Controls.ProgressBar.MinimumProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.MinimumValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
                Me.ProgressBar.SetBinding(System.Windows.Controls.ProgressBar.ValueProperty, New System.Windows.Data.Binding With {.Path = New System.Windows.PropertyPath(NameOf(Me.ValueValue)), .Mode = System.Windows.Data.BindingMode.OneWay})
            End If

            Return Me.ProgressBar
        End Function

        '''<summary>ProgressBarプロパティ</summary>
        Private Property ProgressBar As System.Windows.Controls.ProgressBar

    End Class

End Namespace
