' Builds the on-screen form of one layout part and its content items. A part view model wraps a
' ViewParts model and lazily creates one item view model per non-barcode content. RefreshResource
' fetches the part's data rows, picks the row (and the list of rows) that match the part's key
' settings, and pushes them into every item. CreateFrameworkElement collects each item's visual
' onto a canvas at the part's original size, rotates it about its centre and wraps it in a
' uniformly stretching Viewbox. Items position themselves through SetBaseValue, which also
' installs the spin and blink animations that later bind data can restart.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports System.Windows.Media.Animation
Imports GARMETRO.Models
Imports GARMETRO.Services
Imports Livet

Namespace ViewModels
    ''' <summary>
    ''' Screen part view model that owns its item view models and feeds them data rows.
    ''' </summary>
    Public Class DisplayPartsViewModel
        Inherits ViewModelBase
        Implements ICreatableFrameworkElement

        Private _ViewParts As ViewParts
        ''' <summary>
        ''' Cached on first read of ViewContents and never rebuilt, so the same item instances
        ''' receive data and produce visuals for the life of this object.
        ''' </summary>
        Private _ViewContents As List(Of DisplayContentsViewModelBase)

        Public Sub New(viewParts As ViewParts)
            _ViewParts = viewParts
        End Sub

        Public ReadOnly Property ViewParts As ViewParts
            Get
                Return _ViewParts
            End Get
        End Property
        Public ReadOnly Property ViewPartsType As ViewParts.ViewPartsTypes
            Get
                Return ViewParts.ViewPartsType
            End Get
        End Property
        Public ReadOnly Property ViewContents As List(Of DisplayContentsViewModelBase)
            Get
                If IsNothing(_ViewContents) Then
                    ' The list keeps the model's content order.
                    _ViewContents =
                    ViewParts.ViewContents.
                    Select(Function(c) DisplayContentsViewModelFactory.Create(c)).ToList()
                End If
                Return _ViewContents
            End Get
        End Property


        Public ReadOnly Property Left As Integer
            Get
                Return ViewParts.Left
            End Get
        End Property
        Public ReadOnly Property Top As Integer
            Get
                Return ViewParts.Top
            End Get
        End Property
        Public ReadOnly Property Width As Integer
            Get
                Return ViewParts.Width
            End Get
        End Property
        Public ReadOnly Property Height As Integer
            Get
                Return ViewParts.Height
            End Get
        End Property
        Public ReadOnly Property ZIndex As Integer
            Get
                Return ViewParts.ZIndex
            End Get
        End Property

        Public ReadOnly Property SelectedResource As Resource
            Get
                Return ViewParts.Resource
            End Get
        End Property
        ''' <summary>
        ''' The first pass finds a single row for SetBindData, the second collects every matching
        ''' row for SetBindDatas. Nothing happens when the service returns no row set at all, so
        ''' items keep their previous data.
        ''' </summary>
        Public Overridable Sub RefreshResource()
            Dim datas As IEnumerable(Of Dictionary(Of String, String)) =
                Services.ResourceDataDatastoreService.GetResources(ViewParts.Resource, False)
            If Not IsNothing(datas) Then
                Dim bindData As Dictionary(Of String, String) = Nothing
                ' Key matching only applies when the resource declares at least one key column;
                ' otherwise the first row is used, or Nothing when the row set is empty.
                If Not IsNothing(Resource) AndAlso Resource.ColumnDefinitions.Any(Function(c) c.Key) Then
                    ' A row matches when every unique key either has an empty Value or its column
                    ' equals the expected value. The loop never breaks, so the last matching row
                    ' wins, and when none match bindData stays Nothing. With keys A (Value "1")
                    ' and B (Value empty), row {A:"1", B:"x"} matches and row {A:"2"} does not. An
                    ' empty UniqueKey list matches every row, binding the last one.
                    For Each data As Dictionary(Of String, String) In datas
                        ' Copy of the loop variable captured by the lambda below.
                        Dim dataClosure As Dictionary(Of String, String) = data
                        Dim tmpValue As String = String.Empty
                        ' TryGetValue fills tmpValue inside the same projection that reads it, so
                        ' each key sees its own column. A missing column gives Nothing, which a VB
                        ' string comparison treats as equal to an empty string.
                        If ViewParts.UniqueKey.Select(Function(c As UniqueKey) New With {.UniqueKey = c,
                                                       .Value = If(dataClosure.TryGetValue(c.ColumnDefinition.ColumnName,
                                                                                           tmpValue), tmpValue, Nothing)}).All(
                                                                                                Function(c)
                                                                                                    ' Parameter keys compare against DefaultValue
                                                                                                    ' instead of Value, yet an empty Value still skips
                                                                                                    ' the key even for a parameter.
                                                                                                    Return String.IsNullOrEmpty(c.UniqueKey.Value) OrElse
                                                                                                        If(c.UniqueKey.IsParameter,
                                                                                                           c.Value = c.UniqueKey.DefaultValue,
                                                                                                           c.Value = c.UniqueKey.Value)
                                                                                                End Function) Then
                            bindData = dataClosure
                        End If
                    Next
                Else
                    bindData = datas.FirstOrDefault()
                End If

                ' Every item receives the same row, including Nothing when no row matched.
                For Each model As DisplayContentsViewModelBase In ViewContents
                    model.SetBindData(bindData)
                Next

                Dim bindDatas As New List(Of Dictionary(Of String, String))
                ' Same key test as above, keeping all matching rows in their original order
                ' instead of only the last one.
                If Not IsNothing(Resource) AndAlso Resource.ColumnDefinitions.Any(Function(c) c.Key) Then
                    For Each data As Dictionary(Of String, String) In datas
                        Dim dataClosure As Dictionary(Of String, String) = data
                        Dim tmpValue As String = String.Empty
                        If ViewParts.UniqueKey.Select(Function(c As UniqueKey) New With {.UniqueKey = c,
                                                       .Value = If(dataClosure.TryGetValue(c.ColumnDefinition.ColumnName,
                                                                                           tmpValue), tmpValue, Nothing)}).All(
                                                                                                Function(c)
                                                                                                    Return String.IsNullOrEmpty(c.UniqueKey.Value) OrElse
                                                                                                        If(c.UniqueKey.IsParameter,
                                                                                                           c.Value = c.UniqueKey.DefaultValue,
                                                                                                           c.Value = c.UniqueKey.Value)
                                                                                                End Function) Then
                            bindDatas.Add(dataClosure)
                        End If
                    Next
                Else
                    ' Without key columns every returned row is passed on unfiltered.
                    bindDatas = datas.ToList()
                End If

                ' The base class ignores the list; only item types that override SetBindDatas use
                ' it.
                For Each model As DisplayContentsViewModelBase In ViewContents
                    model.SetBindDatas(bindDatas)
                Next
            End If
        End Sub

        Public ReadOnly Property OriginalWidth As Integer
            Get
                Return ViewParts.OriginalWidth
            End Get
        End Property
        Public ReadOnly Property OriginalHeight As Integer
            Get
                Return ViewParts.OriginalHeight
            End Get
        End Property
        Public ReadOnly Property Angle As Double
            Get
                Return ViewParts.Angle
            End Get
        End Property
        Public ReadOnly Property Resource As Resource
            Get
                Return ViewParts.Resource
            End Get
        End Property

        ''' <summary>
        ''' True when at least one item derives from the heavy base class; reading it builds the
        ''' item list if it was not built yet.
        ''' </summary>
        Public ReadOnly Property IsHeavyDisplayParts As Boolean
            Get
                Return ViewContents.Any(Function(c) TypeOf c Is HeavyDisplayContentsViewModelBase)
            End Get
        End Property
        ''' <summary>
        ''' The canvas uses OriginalWidth and OriginalHeight rather than Width and Height, so item
        ''' coordinates stay in the part's design space and the Viewbox scales the result to
        ''' whatever size it is given.
        ''' </summary>
        Public Overridable Function CreateFrameworkElement() As FrameworkElement Implements ICreatableFrameworkElement.CreateFrameworkElement
            Dim canvas = New Canvas With {
                .Width = OriginalWidth,
                .Height = OriginalHeight,
                .HorizontalAlignment = HorizontalAlignment.Left,
                .VerticalAlignment = VerticalAlignment.Top
            }
            ' Items create their visuals here, and SetBaseValue inside them hooks up the
            ' animations.
            For Each content As DisplayContentsViewModelBase In ViewContents
                Dim element As FrameworkElement = content.CreateFrameworkElement()
                ' A WPF element can have only one parent, so a visual still attached to an earlier
                ' canvas must be detached before Add, or Add would throw when the part is built a
                ' second time.
                If Not IsNothing(element.Parent) Then
                    CType(element.Parent, Canvas).Children.Remove(element)
                End If
                canvas.Children.Add(element)
            Next

            ' Rotation is about the canvas centre and is applied before the Viewbox measures, so
            ' the uniform scale fits the rotated bounds.
            Dim rotate As New RotateTransform()
            rotate.Angle = Angle
            canvas.RenderTransformOrigin = New Point(0.5, 0.5)
            canvas.RenderTransform = rotate

            Dim viewBox As New Viewbox With {
                .Stretch = Stretch.Uniform,
                .Child = canvas
            }
            Return viewBox
        End Function

    End Class

    ''' <summary>
    ''' Base view model for one content item: exposes its layout values, holds the bound data row
    ''' and drives its spin and blink animations.
    ''' </summary>
    Public MustInherit Class DisplayContentsViewModelBase
        Inherits ViewModelBase
        Implements ICreatableFrameworkElement

        Private _ViewContents As ViewContents

        Public Sub New(viewContents As ViewContents)
            _ViewContents = viewContents
        End Sub
        Public ReadOnly Property ViewContents As ViewContents
            Get
                Return _ViewContents
            End Get
        End Property
        Public ReadOnly Property ViewContentsType As ViewContents.ViewContentsTypes
            Get
                Return ViewContents.ViewContentsType
            End Get
        End Property

        Public ReadOnly Property Left As Integer
            Get
                Return ViewContents.Left
            End Get
        End Property
        Public ReadOnly Property Top As Integer
            Get
                Return ViewContents.Top
            End Get
        End Property
        Public ReadOnly Property Width As Integer
            Get
                Return ViewContents.Width
            End Get
        End Property
        Public ReadOnly Property Height As Integer
            Get
                Return ViewContents.Height
            End Get
        End Property
        Public ReadOnly Property ZIndex As Integer
            Get
                Return ViewContents.ZIndex
            End Get
        End Property
        Public ReadOnly Property Angle As Double
            Get
                Return ViewContents.Angle
            End Get
        End Property

        ''' <summary>
        ''' Computed from the current bound row each time it is read, so it changes whenever
        ''' SetBindData supplies a new row.
        ''' </summary>
        Public ReadOnly Property RotateAnimationValue As Contents.RotateAnimationTypes
            Get
                Return ViewContents.GetRotateAnimation(BindData)
            End Get
        End Property
        ''' <summary>
        ''' Set by SetBaseValue and captures the element built there; until then it is Nothing and
        ''' data changes start no animation.
        ''' </summary>
        Private Property StartRotateAnimationAction As Action(Of Contents.RotateAnimationTypes)

        Public ReadOnly Property BlinkAnimationValue As Contents.BlinkAnimationTypes
            Get
                Return ViewContents.GetBlinkAnimation(BindData)
            End Get
        End Property
        Private Property StartBlinkAnimationAction As Action(Of Contents.BlinkAnimationTypes)

        Public ReadOnly Property BindData As Dictionary(Of String, String)
            Get
                Return _BindData
            End Get
        End Property
        Private _BindData As Dictionary(Of String, String)
        ''' <summary>
        ''' Stores the row, then re-evaluates both animation types on the UI dispatcher. Invoke
        ''' blocks until the UI thread has run the actions, so the call may come from another
        ''' thread. Only the element from the latest SetBaseValue call is updated.
        ''' </summary>
        Public Overridable Sub SetBindData(data As Dictionary(Of String, String))
            _BindData = data
            DispatcherHelper.UIDispatcher.Invoke(
                Sub()
                    If Not IsNothing(StartRotateAnimationAction) Then
                        StartRotateAnimationAction.Invoke(RotateAnimationValue)
                    End If
                    If Not IsNothing(StartBlinkAnimationAction) Then
                        StartBlinkAnimationAction.Invoke(BlinkAnimationValue)
                    End If
                End Sub)
        End Sub
        ''' <summary>
        ''' Default does nothing; subclasses that show several rows override it.
        ''' </summary>
        Public Overridable Sub SetBindDatas(datas As IEnumerable(Of Dictionary(Of String, String)))
        End Sub
        Public MustOverride Function CreateFrameworkElement() As FrameworkElement Implements ICreatableFrameworkElement.CreateFrameworkElement

        ''' <summary>
        ''' Shared setup for subclasses: size (optional), canvas position, z-order, static rotation,
        ''' and the two animations, which start at once from the current bound row.
        ''' </summary>
        Protected Function SetBaseValue(element As FrameworkElement, Optional isSetWidthAndHeight As Boolean = True) As FrameworkElement
            If isSetWidthAndHeight Then
                element.SetValue(FrameworkElement.WidthProperty, CDbl(Width))
                element.SetValue(FrameworkElement.HeightProperty, CDbl(Height))
            End If
            Canvas.SetLeft(element, Left)
            Canvas.SetTop(element, Top)
            Panel.SetZIndex(element, ZIndex)

            ' A fresh, unfrozen transform per element, so its Angle can be animated below and no
            ' two elements share it.
            Dim rotate As New RotateTransform()
            rotate.Angle = Angle
            element.RenderTransform = rotate
            element.RenderTransformOrigin = New Point(0.5, 0.5)

            ' Spins the element's own RotateTransform one full turn every 2 seconds, overriding
            ' the static Angle while it runs. None passes Nothing to BeginAnimation, which removes
            ' any running spin and restores the static angle.
            StartRotateAnimationAction =
            Sub(type)
                Dim animation As DoubleAnimation
                Select Case type
                    Case Contents.RotateAnimationTypes.None
                        animation = Nothing
                    Case Contents.RotateAnimationTypes.Right
                        animation = New DoubleAnimation(0, 360,
                            New Duration(TimeSpan.FromSeconds(2))) With {
                            .RepeatBehavior = RepeatBehavior.Forever
                        }
                    ' Runs from 360 down to 0, turning the other way at the same speed.
                    Case Contents.RotateAnimationTypes.Left
                        animation = New DoubleAnimation(360, 0,
                            New Duration(TimeSpan.FromSeconds(2))) With {
                            .RepeatBehavior = RepeatBehavior.Forever
                        }
                    ' Any value outside the enum throws, so an unexpected stored value surfaces as
                    ' an exception on the UI thread.
                    Case Else
                        Throw New InvalidEnumArgumentException
                End Select
                If Not IsNothing(animation) Then
                    ' Capping the frame rate at 30 limits rendering work for animations that run
                    ' forever.
                    Timeline.SetDesiredFrameRate(animation, 30)
                End If
                element.RenderTransform.BeginAnimation(RotateTransform.AngleProperty, animation)
            End Sub
            StartRotateAnimationAction.Invoke(RotateAnimationValue)

            ' Animates opacity between 0 and 1; AutoReverse doubles each cycle, so Fast fades out
            ' and in every 400 ms and Slow every 1.6 s. None removes the animation and restores
            ' the element's own opacity.
            StartBlinkAnimationAction =
            Sub(type)
                Dim animation As DoubleAnimation
                Select Case type
                    Case Contents.BlinkAnimationTypes.None
                        animation = Nothing
                    Case Contents.BlinkAnimationTypes.Fast
                        animation = New DoubleAnimation(0, 1,
                            New Duration(TimeSpan.FromMilliseconds(200))) With {
                            .RepeatBehavior = RepeatBehavior.Forever,
                            .AutoReverse = True,
                            .EasingFunction = New ExponentialEase With {
                                .EasingMode = EasingMode.EaseInOut
                            }
                        }
                    Case Contents.BlinkAnimationTypes.Slow
                        animation = New DoubleAnimation(0, 1,
                            New Duration(TimeSpan.FromMilliseconds(800))) With {
                            .RepeatBehavior = RepeatBehavior.Forever,
                            .AutoReverse = True,
                            .EasingFunction = New ExponentialEase With {
                                .EasingMode = EasingMode.EaseInOut
                            }
                        }
                    Case Else
                        Throw New InvalidEnumArgumentException
                End Select
                If Not IsNothing(animation) Then
                    Timeline.SetDesiredFrameRate(animation, 30)
                End If
                element.BeginAnimation(UIElement.OpacityProperty, animation)
            End Sub
            ' Starts the blink that matches the current row, or clears it when there is none.
            StartBlinkAnimationAction.Invoke(BlinkAnimationValue)

            Return element
        End Function

    End Class

    ''' <summary>
    ''' Marker base class; an item derived from it makes its part report IsHeavyDisplayParts as
    ''' True.
    ''' </summary>
    Public MustInherit Class HeavyDisplayContentsViewModelBase
        Inherits DisplayContentsViewModelBase

        Public Sub New(viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub
    End Class

End Namespace
