' Provides the shared base for content view models. It offers read-only pass-throughs of the
' wrapped ViewContents model's type, position, size, angle and name, plus the visibility, rotate
' and blink settings every content type shares. Derived classes call SetBaseValue from
' CreateFrameworkElement to place, rotate, show and animate an element. Each SetBaseValue call
' appends one rotate action and one blink action to two private lists. The same list instances are
' passed into the rotate and blink setting view models when those are first created. Derived
' classes supply BindSettings and CreateFrameworkElement.
Imports Models
Imports Livet.Messaging.Windows
Imports Models.Contents
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports System.Windows.Controls
Imports System.ComponentModel
Imports Livet.Commands
Imports Livet.Messaging.IO

Namespace ViewModels
Public MustInherit Class ViewContentsViewModelBase
    Inherits ViewModelBase
    Implements ICreatableFrameworkElement

    ' Each setting stands in the property grid under its own property, so the list is hidden there.
    <Browsable(False)>
    Public MustOverride ReadOnly Property BindSettings As List(Of IBindSettingViewModel)
    Public MustOverride Function CreateFrameworkElement() As FrameworkElement Implements ICreatableFrameworkElement.CreateFrameworkElement
    ''' <summary>
    ''' Callback from the constructor, handed unchanged to every setting view model that this class
    ''' and the text subclass create.
    ''' </summary>
    Protected Property PropertyChangeAction As Action

    Public Sub New(viewContents As ViewContents, propertyChangeAction As Action)
        _ViewContents = viewContents
        Me.PropertyChangeAction = propertyChangeAction
    End Sub

    Private _ViewContents As ViewContents
    ''' <summary>
    ''' Browsable(False) hides these pass-through properties from property grids and any other tool
    ''' that honours BrowsableAttribute.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property ViewContents As ViewContents
        Get
            Return _ViewContents
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property ViewContentsType As ViewContents.ViewContentsTypes
        Get
            Return ViewContents.ViewContentsType
        End Get
    End Property
    ''' <summary>
    ''' Left, Top, ZIndex and Angle read live from the model but raise no change notification of
    ''' their own.
    ''' </summary>
    <Browsable(False)>
    Public ReadOnly Property Left As Integer
        Get
            Return ViewContents.Left
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property Top As Integer
        Get
            Return ViewContents.Top
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property Width As Integer
        Get
            Return ViewContents.Width
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property Height As Integer
        Get
            Return ViewContents.Height
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property ZIndex As Integer
        Get
            Return ViewContents.ZIndex
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property Angle As Double
        Get
            Return ViewContents.Angle
        End Get
    End Property
    <Browsable(False)>
    Public ReadOnly Property ContentsName As String
        Get
            Return ViewContents.Name
        End Get
    End Property

    ''' <summary>
    ''' Writes the size to the model first, then raises Width and Height. This lets bindings on
    ''' those names, such as the ones in OneContentsViewPartsViewModel, re-read the new values;
    ''' without the notifications they would keep the old size.
    ''' </summary>
    Public Sub SetSize(s As Size)
        ViewContents.SetSize(s)
        RaisePropertyChanged("Width")
        RaisePropertyChanged("Height")
    End Sub

    Private _VisibilityBindSetting As BindSettingViewModel(Of Boolean)
    Public ReadOnly Property VisibilityBindSetting As BindSettingViewModel(Of Boolean)
        Get
            If IsNothing(_VisibilityBindSetting) Then
                ' Visibility is stored as a Boolean. SetBaseValue turns it into a Visibility with
                ' BooleanToVisibilityConverter, where False gives Collapsed.
                _VisibilityBindSetting = New BindSettingViewModel(Of Boolean)(My.Resources.Visibility, ViewContents.VisibilityBindSetting, PropertyChangeAction, Nothing)
            End If
            Return _VisibilityBindSetting
        End Get
    End Property

    Private _RotateAnimationBindSetting As BindSettingViewModel(Of RotateAnimationTypes)
    Public ReadOnly Property RotateAnimationBindSetting As BindSettingViewModel(Of RotateAnimationTypes)
        Get
            If IsNothing(_RotateAnimationBindSetting) Then
                ' Reading StartRotateAnimationActions here passes the very list instance that
                ' SetBaseValue appends to, so actions added later land in the list this setting
                ' was given. Replacing the list through its setter afterwards would leave the
                ' setting holding the old list.
                _RotateAnimationBindSetting = New BindSettingViewModel(Of RotateAnimationTypes)(My.Resources.RotateAnimation, ViewContents.RotateAnimationBindSetting, PropertyChangeAction, StartRotateAnimationActions)
            End If
            Return _RotateAnimationBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Initialised at declaration, so the list exists before the first SetBaseValue call and before
    ''' the first read of the rotate setting.
    ''' </summary>
    Private _StartRotateAnimationActions As New List(Of Action(Of RotateAnimationTypes))
    Private Property StartRotateAnimationActions As List(Of Action(Of RotateAnimationTypes))
        Get
            Return _StartRotateAnimationActions
        End Get
        Set(value As List(Of Action(Of RotateAnimationTypes)))
            _StartRotateAnimationActions = value
        End Set
    End Property
    ''' <summary>
    ''' Applies the shared layout and behaviour to element and returns the same instance. When
    ''' isSetHeightAndWidth is True, Width and Height are copied once as fixed values; pass False
    ''' for an element that should size itself inside a parent. Canvas.Left and Canvas.Top take
    ''' effect only when the parent is a Canvas, and ZIndex only when the parent is a Panel.
    ''' </summary>
    Protected Function SetBaseValue(element As FrameworkElement, Optional isSetHeightAndWidth As Boolean = True) As FrameworkElement
        ' With hit testing off the element never takes mouse input, so clicks fall through to
        ' whatever lies beneath it.
        element.SetValue(UIElement.IsHitTestVisibleProperty, False)
        If isSetHeightAndWidth Then
            element.SetValue(FrameworkElement.WidthProperty, CDbl(Width))
            element.SetValue(FrameworkElement.HeightProperty, CDbl(Height))
        End If
        Canvas.SetLeft(element, Left)
        Canvas.SetTop(element, Top)
        Panel.SetZIndex(element, ZIndex)
        ' An origin of (0.5, 0.5) rotates the element about its centre: for a 100 by 40 element
        ' the pivot is (50, 20) in its own coordinates.
        element.RenderTransformOrigin = New Point(0.5, 0.5)
        element.RenderTransform = New RotateTransform()
        ' The Angle binding has no explicit source, so it resolves against the element's
        ' DataContext. Its value is the base value that a running rotate animation overrides.
        Dim binding As New Binding("Angle")
        BindingOperations.SetBinding(element.RenderTransform, RotateTransform.AngleProperty, binding)
        element.SetBinding(FrameworkElement.VisibilityProperty, New Binding() With {
            .Path = New PropertyPath("VisibilityBindSetting.DefaultValue"),
            .Mode = BindingMode.OneWay,
            .Converter = New BooleanToVisibilityConverter()
        })
        ' Maps a rotate type to an endlessly repeating 2-second spin, 0 to 360 for Clockwise and
        ' 360 to 0 for Counterclockwise. None yields Nothing, and BeginAnimation with Nothing
        ' removes the running animation so the bound Angle shows again. Any other value throws
        ' InvalidEnumArgumentException, including during the first call made inside SetBaseValue.
        Dim startRotateAnimations As Action(Of RotateAnimationTypes) = Sub(type)
                                                                           Dim sb As DoubleAnimation
                                                                           Select Case type
                                                                               Case RotateAnimationTypes.None
                                                                                   sb = Nothing
                                                                               Case RotateAnimationTypes.Right
                                                                                   sb = New DoubleAnimation(0, 360, New Duration(TimeSpan.FromSeconds(2))) With {
                                                                               .RepeatBehavior = RepeatBehavior.Forever
                                                                           }
                                                                               Case RotateAnimationTypes.Left
                                                                                   sb = New DoubleAnimation(360, 0, New Duration(TimeSpan.FromSeconds(2))) With {
                                                                               .RepeatBehavior = RepeatBehavior.Forever
                                                                           }
                                                                               Case Else
                                                                                   Throw New InvalidEnumArgumentException()
                                                                           End Select
                                                                           If Not IsNothing(sb) Then
                                                                               ' Requests 30 frames per second for the timeline.
                                                                               ' This step is skipped for None because there is no
                                                                               ' timeline to set it on.
                                                                               Timeline.SetDesiredFrameRate(sb, 30)
                                                                           End If
                                                                           element.RenderTransform.BeginAnimation(RotateTransform.AngleProperty, sb)
                                                                       End Sub
        ' Applies the current setting at once and then registers the action. The lambda captures
        ' element, so the list keeps the element reachable, and this class never removes entries.
        startRotateAnimations(RotateAnimationBindSetting.DefaultValue)
        StartRotateAnimationActions.Add(startRotateAnimations)

        ' Uses the same scheme for opacity. AutoReverse fades from 0 to 1 and back, so one full
        ' blink lasts 400 ms for Fast (200 ms each way) and 1600 ms for Slow (800 ms each way).
        ' ExponentialEase in EaseInOut mode slows both ends of each fade.
        Dim startBlinkAnimations As Action(Of BlinkAnimationTypes) = Sub(type)
                                                                         Dim sb As DoubleAnimation
                                                                         Select Case type
                                                                             Case BlinkAnimationTypes.None
                                                                                 sb = Nothing
                                                                             Case BlinkAnimationTypes.Fast
                                                                                 sb = New DoubleAnimation(0, 1, New Duration(TimeSpan.FromMilliseconds(200))) With {
                                                                             .RepeatBehavior = RepeatBehavior.Forever,
                                                                             .AutoReverse = True,
                                                                             .EasingFunction = New ExponentialEase() With {
                                                                             .EasingMode = EasingMode.EaseInOut
                                                                         }
                                                                         }
                                                                             Case BlinkAnimationTypes.Slow
                                                                                 sb = New DoubleAnimation(0, 1, New Duration(TimeSpan.FromMilliseconds(800))) With {
                                                                             .RepeatBehavior = RepeatBehavior.Forever,
                                                                             .AutoReverse = True,
                                                                             .EasingFunction = New ExponentialEase() With {
                                                                             .EasingMode = EasingMode.EaseInOut
                                                                         }
                                                                         }
                                                                             Case Else
                                                                                 Throw New InvalidEnumArgumentException()
                                                                         End Select
                                                                         If Not IsNothing(sb) Then
                                                                             Timeline.SetDesiredFrameRate(sb, 30)
                                                                         End If
                                                                         ' Animating Opacity leaves Visibility untouched, so
                                                                         ' an element hidden through the visibility setting
                                                                         ' stays hidden while it blinks.
                                                                         element.BeginAnimation(UIElement.OpacityProperty, sb)
                                                                     End Sub
        startBlinkAnimations(BlinkAnimationBindSetting.DefaultValue)
        StartBlinkAnimationActions.Add(startBlinkAnimations)

        Return element
    End Function

    Private _BlinkAnimationBindSetting As BindSettingViewModel(Of BlinkAnimationTypes)
    Public ReadOnly Property BlinkAnimationBindSetting As BindSettingViewModel(Of BlinkAnimationTypes)
        Get
            If IsNothing(_BlinkAnimationBindSetting) Then
                ' Created with the blink action list for the same reason as the rotate setting.
                _BlinkAnimationBindSetting = New BindSettingViewModel(Of BlinkAnimationTypes)(My.Resources.BlinkAnimation, ViewContents.BlinkAnimationBindSetting, PropertyChangeAction, StartBlinkAnimationActions)
            End If
            Return _BlinkAnimationBindSetting
        End Get
    End Property
    Private _StartBlinkAnimationActions As New List(Of Action(Of BlinkAnimationTypes))
    Private Property StartBlinkAnimationActions As List(Of Action(Of BlinkAnimationTypes))
        Get
            Return _StartBlinkAnimationActions
        End Get
        Set(value As List(Of Action(Of BlinkAnimationTypes)))
            _StartBlinkAnimationActions = value
        End Set
    End Property

    <Browsable(False)>
    Public Overridable ReadOnly Property FileOpenCommand As ListenerCommand(Of OpeningFileSelectionMessage)
        Get
            Return Nothing
        End Get
    End Property
End Class
End Namespace
