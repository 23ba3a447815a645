' Makes a DataGrid page through its rows on a timer and return to the top once the end is reached.
' Interval (in seconds) and RowCount are dependency properties set in XAML or through the
' constructor, and nothing scrolls unless both are set. Attaching only hooks Loaded, because the
' ScrollViewer inside the grid's template can be found only after loading. Initialize then finds
' it and starts the timer, each Tick runs Scroll, and detaching stops the timer.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity
Imports System.Windows.Media
Imports System.Windows.Threading

Public Class AutoScrollableBehavior
    Inherits Behavior(Of DataGrid)

    Private _Timer As DispatcherTimer
    Private _ScrollViewer As ScrollViewer

    Public Shared ReadOnly IntervalProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Interval", GetType(Int32?), GetType(AutoScrollableBehavior))

    Public Shared ReadOnly RowCountProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("RowCount", GetType(Int32?), GetType(AutoScrollableBehavior))

#Region " Constructors "

    Sub New()
    End Sub

    Sub New(interval As Int32?, rowCount As Int32?)

        Me.New()

        Me.Interval = interval
        Me.RowCount = rowCount
    End Sub

#End Region

#Region " Properties "

    Property Interval As Int32?
        Get
            Return CType(GetValue(IntervalProperty), Int32?)
        End Get
        Set(value As Int32?)
            SetValue(IntervalProperty, value)
        End Set
    End Property

    Property RowCount As Int32?
        Get
            Return CType(GetValue(RowCountProperty), Int32?)
        End Get
        Set(value As Int32?)
            SetValue(RowCountProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnAttached()

        MyBase.OnAttached()
        AddHandler AssociatedObject.Loaded, AddressOf OnAssociatedObjectLoaded
    End Sub

#End Region

#Region " Methods "

    Private Sub OnAssociatedObjectLoaded(sender As Object, e As RoutedEventArgs)

        Call Initialize()

    End Sub

    Private Sub Initialize()

        If _Timer IsNot Nothing Then
            _Timer.Stop()
            RemoveHandler _Timer.Tick, AddressOf Scroll
            _Timer = Nothing
        End If

        ' Expects the template's first visual child to be a Decorator whose direct child is the
        ' ScrollViewer; if that child is another element the behavior stays idle.
        Dim Decorator As Decorator = TryCast(VisualTreeHelper.GetChild(AssociatedObject, 0), Decorator)
        _ScrollViewer = TryCast(Decorator.Child, ScrollViewer)

        If (IsNothing(_ScrollViewer)) Then Exit Sub

        ' Both values are nullable, so leaving either unset means no timer is created.
        If (Interval Is Nothing OrElse RowCount Is Nothing) Then Exit Sub

        ' Interval is in whole seconds; for example, 5 gives one tick every five seconds.
        _Timer = New DispatcherTimer(DispatcherPriority.Normal) With {.Interval = TimeSpan.FromSeconds(Interval.Value)}

        _Timer.Start()
        AddHandler _Timer.Tick, AddressOf Scroll

    End Sub

    ''' <summary>
    ''' スクロール処理を実行します。
    ''' </summary>
    Private Sub Scroll(sender As Object, e As EventArgs)

        With _ScrollViewer

            Dim Pos As Double = .VerticalOffset
            Dim Max As Double = .ScrollableHeight
            Dim Cnt As Double = Pos + RowCount.Value

            ' With RowCount 3, offset 10 and ScrollableHeight 12 moves to 13; once the offset is
            ' at or past 12 the next tick goes back to the top, so the grid loops indefinitely.
            If (Pos >= Max) Then

                .ScrollToTop()
                Exit Sub

            Else

                .ScrollToVerticalOffset(Cnt)

            End If

        End With

    End Sub

    ''' <summary>
    ''' プロパティの値が変更された場合の処理を実行します。
    ''' </summary>
    Private Sub PropertyChangedAction()

        Call Initialize()

    End Sub

    Protected Overrides Sub OnDetaching()

        MyBase.OnDetaching()
        RemoveHandler AssociatedObject.Loaded, AddressOf OnAssociatedObjectLoaded
        ' Stopping the timer ends the ticks that would otherwise keep calling Scroll after
        ' detaching.
        If _Timer IsNot Nothing Then _Timer.Stop()
        _Timer = Nothing
    End Sub

#End Region

End Class
