' Wraps a Contents model as the view model that every content kind derives from, for editing in a
' property grid. A subclass builds the WPF element and passes it through SetBaseValue. Each
' editable setter records an operation with UndoRedoService, writes the model, calls the
' PropertyChangeAction given at construction, and raises PropertyChanged. Position and size
' setters snapshot the whole rectangle before and after the change. Name, ZIndex and Angle record
' an old and new single value. The two animation setters also restart the animation through
' delegates that only SetBaseValue creates, so SetBaseValue must run before either is set.
Imports System.Windows.Media.Animation
Imports Livet.Messaging.IO
Imports Livet.Commands
Imports GARMETRO.Models
Imports GARMETRO.Services
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels
    ''' <summary>
    ''' Implements IDragableObject through Left, Top, Width, Height and Angle, so drag code reads
    ''' and writes the model's integer rectangle and angle through the same undoable setters.
    ''' </summary>
    Public MustInherit Class ContentsViewModelBase
        Inherits ViewModelBase
        Implements ICreatableFrameworkElement

        Implements IDragableObject

        Public MustOverride Function CreateFrameworkElement() As System.Windows.FrameworkElement Implements ICreatableFrameworkElement.CreateFrameworkElement


        ''' <summary>
        ''' Callback run after each undoable setter below has changed the model, but not after
        ''' IsSelected; it must not be Nothing, since every one of those setters calls Invoke on it
        ''' directly.
        ''' </summary>
        Protected Property PropertyChangeAction As System.Action

        ''' <summary>
        ''' Keeps a reference to the model rather than its values; every getter reads from it and
        ''' every setter writes straight into it.
        ''' </summary>
        Public Sub New(contents As Contents, propertyChangeAction As System.Action)
            _Contents = contents
            Me.PropertyChangeAction = propertyChangeAction
        End Sub

        Private _Contents As Contents
        <BrowsableAttribute(False)>
        Public ReadOnly Property Contents As Contents
            Get
                Return _Contents
            End Get
        End Property

        <BrowsableAttribute(False)>
        Public ReadOnly Property ContentsType As Contents.ContentsTypes
            Get
                Return Contents.ContentsType
            End Get
        End Property

        ''' <summary>
        ''' Selection lives only in the view model: it is not stored in Contents, not recorded for
        ''' undo and not reported through PropertyChangeAction.
        ''' </summary>
        Private _IsSelected As Boolean
        <BrowsableAttribute(False)>
        Public Property IsSelected As Boolean
            Get
                Return _IsSelected
            End Get
            Set(value As Boolean)
                _IsSelected = value
                MyBase.RaisePropertyChanged("IsSelected")
            End Set
        End Property

        <Attribute.LocalizedDisplayName("Name"),
       PropertyOrder(0)>
        Public Property Name As String
            Get
                Return Contents.Name
            End Get
            Set(value As String)
                ' The operation is built before the assignment below, so Contents.Name still holds
                ' the old value and the recorded pair is old then new; its callback raises
                ' PropertyChanged for Name so bound views refresh when the operation runs it.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(Contents, "Name", Contents.Name, value, Sub()
                                                                                                                   MyBase.RaisePropertyChanged("Name")
                                                                                                               End Sub), False)
                Contents.Name = value
                PropertyChangeAction.Invoke()
                ' Called with no argument, Livet fills in the calling property's name.
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        <PropertyOrder(1)>
        Public Property Left As Integer Implements IDragableObject.Left
            Get
                Return Contents.Left
            End Get
            Set(value As Integer)
                ' Snapshots the whole rectangle around the single change, so undo and redo restore
                ' all four values at once; e.g. with Top 5 and size 100 by 50, moving Left from 10
                ' to 30 records a rectangle at Left 10 for undo and one at Left 30 for redo, both
                ' keeping Top 5 and 100 by 50.
                Dim current = Contents.GetRect
                Contents.Left = value
                Dim [next] = Contents.GetRect()
                Services.UndoRedoService.AddOperation(New Operation(Contents, "Move",
                                        Sub()
                                            Contents.SetRect(current)
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub,
                                        Sub()
                                            Contents.SetRect([next])
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub), True)
                ' Runs after the operation is recorded and the model updated, so the callback
                ' already sees the new rectangle.
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        <PropertyOrder(2)>
        Public Property Top As Integer Implements IDragableObject.Top
            Get
                Return Contents.Top
            End Get
            Set(value As Integer)
                ' Same before and after rectangle snapshot as Left; only the edited member
                ' differs.
                Dim current = Contents.GetRect
                Contents.Top = value
                Dim [next] = Contents.GetRect()
                Services.UndoRedoService.AddOperation(New Operation(Contents, "Move",
                                        Sub()
                                            Contents.SetRect(current)
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub,
                                        Sub()
                                            Contents.SetRect([next])
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub), True)
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        <PropertyOrder(3)>
        Public Property Width As Integer Implements IDragableObject.Width
            Get
                Return Contents.Width
            End Get
            Set(value As Integer)
                ' Same snapshot pattern; the model is not checked here, so a zero or negative
                ' width is stored and recorded as given.
                Dim current = Contents.GetRect
                Contents.Width = value
                Dim [next] = Contents.GetRect()
                Services.UndoRedoService.AddOperation(New Operation(Contents, "Move",
                                        Sub()
                                            Contents.SetRect(current)
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub,
                                        Sub()
                                            Contents.SetRect([next])
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub), True)
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        <PropertyOrder(4)>
        Public Property Height As Integer Implements IDragableObject.Height
            Get
                Return Contents.Height
            End Get
            Set(value As Integer)
                ' Same snapshot pattern as Width, applied to the height.
                Dim current = Contents.GetRect
                Contents.Height = value
                Dim [next] = Contents.GetRect()
                Services.UndoRedoService.AddOperation(New Operation(Contents, "Move",
                                        Sub()
                                            Contents.SetRect(current)
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub,
                                        Sub()
                                            Contents.SetRect([next])
                                            MyBase.RaisePropertyChanged("Left")
                                            MyBase.RaisePropertyChanged("Top")
                                            MyBase.RaisePropertyChanged("Width")
                                            MyBase.RaisePropertyChanged("Height")
                                        End Sub), True)
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        <Attribute.LocalizedDisplayName("ZIndex"),
        PropertyOrder(5)>
        Public Property ZIndex As Integer
            Get
                Return Contents.ZIndex
            End Get
            Set(value As Integer)
                ' Recorded as a named old and new integer pair like Name; there is no range check
                ' here, so negative or duplicate layer values are stored as given.
                Services.UndoRedoService.AddOperation(New Operation(Of Integer)(Contents, "ZIndex", Contents.ZIndex, value,
                    Sub()
                        MyBase.RaisePropertyChanged("ZIndex")
                    End Sub), False)
                Contents.ZIndex = value
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        <PropertyOrder(10)>
        Public Property Angle As Double Implements IDragableObject.Angle
            Get
                Return Contents.Angle
            End Get
            Set(value As Double)
                ' The old angle is read before the assignment. SetBaseValue binds the element's
                ' RotateTransform to Angle, so a change here turns the element once
                ' PropertyChanged fires, unless a rotate animation is running and overrides the
                ' bound value.
                Services.UndoRedoService.AddOperation(New Operation(Of Double)(Contents, "Angle", Contents.Angle, value, Sub()
                                                                                                                     MyBase.RaisePropertyChanged("Angle")
                                                                                                                 End Sub), False)
                Contents.Angle = value
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        <Attribute.LocalizedDisplayName("RotateAnimation"),
            PropertyOrder(50)>
        Public Property RotateAnimation As Contents.RotateAnimationTypes
            Get
                Return Contents.RotateAnimation
            End Get
            Set(value As Contents.RotateAnimationTypes)
                ' current and next bracket the assignment so undo and redo can replay either
                ' value; next is read back from the model after the write rather than taken from
                ' value.
                Dim current = Contents.RotateAnimation
                Contents.RotateAnimation = value
                Dim [next] = Contents.RotateAnimation
                ' Restarts the animation at once for the new choice. StartRotateAnimationAction is
                ' assigned only in SetBaseValue, so this throws NullReferenceException if
                ' SetBaseValue has not run.
                StartRotateAnimationAction.Invoke(value)
                Services.UndoRedoService.AddOperation(New Operation(Contents, "RotateAnimation",
                Sub()
                    Contents.RotateAnimation = current
                    StartRotateAnimationAction.Invoke(current)
                    MyBase.RaisePropertyChanged("RotateAnimation")
                End Sub,
                Sub()
                    Contents.RotateAnimation = [next]
                    StartRotateAnimationAction.Invoke([next])
                    MyBase.RaisePropertyChanged("RotateAnimation")
                End Sub), False)
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        ''' <summary>
        ''' Holds a closure over the element passed to the latest SetBaseValue call; each call
        ''' replaces it, so later setter calls animate only that element.
        ''' </summary>
        Private Property StartRotateAnimationAction As System.Action(Of Contents.RotateAnimationTypes)

        <Attribute.LocalizedDisplayName("BlinkAnimation"),
            PropertyOrder(51)>
        Public Property BlinkAnimation As Contents.BlinkAnimationTypes
            Get
                Return Contents.BlinkAnimation
            End Get
            Set(value As Contents.BlinkAnimationTypes)
                ' Same capture, restart and replay pattern as RotateAnimation, driving the
                ' element's opacity instead of the rotate transform.
                Dim current = Contents.BlinkAnimation
                Contents.BlinkAnimation = value
                Dim [next] = Contents.BlinkAnimation
                StartBlinkAnimationAction.Invoke(value)
                Services.UndoRedoService.AddOperation(New Operation(Contents, "BlinkAnimation",
                Sub()
                    Contents.BlinkAnimation = current
                    StartBlinkAnimationAction.Invoke(current)
                    MyBase.RaisePropertyChanged("BlinkAnimation")
                End Sub,
                Sub()
                    Contents.BlinkAnimation = [next]
                    StartBlinkAnimationAction.Invoke([next])
                    MyBase.RaisePropertyChanged("BlinkAnimation")
                End Sub), False)
                PropertyChangeAction.Invoke()
                MyBase.RaisePropertyChanged()
            End Set
        End Property
        ''' <summary>
        ''' Like StartRotateAnimationAction, this is replaced by each SetBaseValue call and is
        ''' Nothing before the first one.
        ''' </summary>
        Private Property StartBlinkAnimationAction As System.Action(Of Contents.BlinkAnimationTypes)

        ''' <summary>
        ''' Applies the behaviour shared by content elements and returns the same element so it can
        ''' be chained: hit testing is turned off, a RotateTransform centred on the element is
        ''' installed with its angle bound to the Angle path, and both animation delegates are
        ''' created and run once with the model's current settings.
        ''' </summary>
        Protected Function SetBaseValue(element As System.Windows.FrameworkElement) As System.Windows.FrameworkElement
            ' With hit testing off on the element, mouse input passes through the rendered content
            ' to whatever lies beneath it.
            element.SetValue(System.Windows.UIElement.IsHitTestVisibleProperty, False)
            element.RenderTransform = New System.Windows.Media.RotateTransform()
            ' Relative origin 0.5, 0.5 is the element's centre, so rotation spins it in place
            ' rather than about its top-left corner.
            element.RenderTransformOrigin = New System.Windows.Point(0.5, 0.5)
            System.Windows.Data.BindingOperations.SetBinding(element.RenderTransform, System.Windows.Media.RotateTransform.AngleProperty, New System.Windows.Data.Binding("Angle"))

            ' Closes over element. While a rotation runs it drives the transform's AngleProperty
            ' and overrides the bound Angle until it is removed.
            StartRotateAnimationAction = Sub(type As Contents.RotateAnimationTypes)
                                             Dim da As DoubleAnimation
                                             Select Case type
                                                 Case Contents.RotateAnimationTypes.None
                                                     da = Nothing
                                                 Case Contents.RotateAnimationTypes.Right
                                                     ' Clockwise turns from 0 to 360 degrees every 2
                                                     ' seconds and repeats without end; in WPF a rising
                                                     ' angle rotates clockwise, so CounterClockwise runs
                                                     ' the same range backwards.
                                                     da = New DoubleAnimation(0, 360.0, New System.Windows.Duration(TimeSpan.FromSeconds(2.0))) With {.RepeatBehavior = RepeatBehavior.Forever}
                                                 Case Contents.RotateAnimationTypes.Left
                                                     da = New DoubleAnimation(360.0, 0, New System.Windows.Duration(TimeSpan.FromSeconds(2.0))) With {.RepeatBehavior = RepeatBehavior.Forever}
                                                 Case Else
                                                     ' An undefined enum value throws before
                                                     ' BeginAnimation is reached, so the animation
                                                     ' already running is left in place.
                                                     Throw New InvalidEnumArgumentException
                                             End Select
                                             If Not IsNothing(da) Then
                                                 ' Caps the animation at 30 frames per second; None
                                                 ' leaves da as Nothing, so there is nothing to cap.
                                                 Timeline.SetDesiredFrameRate(da, 30)
                                             End If
                                             ' BeginAnimation with Nothing removes the running
                                             ' animation, so None hands the transform back to the
                                             ' bound Angle.
                                             element.RenderTransform.BeginAnimation(System.Windows.Media.RotateTransform.AngleProperty, da)
                                         End Sub
            ' Applies the stored setting immediately, so content saved with an animation starts
            ' moving as soon as its element is built, with no setter call.
            StartRotateAnimationAction.Invoke(Me.RotateAnimation)


            StartBlinkAnimationAction = Sub(type As Contents.BlinkAnimationTypes)
                                            Dim da As DoubleAnimation
                                            Select Case type
                                                Case Contents.BlinkAnimationTypes.None
                                                    da = Nothing
                                                Case Contents.BlinkAnimationTypes.Fast
                                                    ' Fast fades opacity from 0 to 1 in 200 ms and back
                                                    ' again through AutoReverse, a full blink every 400
                                                    ' ms; Slow uses 800 ms each way, 1600 ms per blink.
                                                    ' The exponential in-out ease lingers near fully
                                                    ' hidden and fully shown.
                                                    da = New DoubleAnimation(0.0, 1.0, New System.Windows.Duration(TimeSpan.FromMilliseconds(200.0))) With {.RepeatBehavior = RepeatBehavior.Forever, .AutoReverse = True, .EasingFunction = New ExponentialEase() With {.EasingMode = EasingMode.EaseInOut}}
                                                Case Contents.BlinkAnimationTypes.Slow
                                                    da = New DoubleAnimation(0.0, 1.0, New System.Windows.Duration(TimeSpan.FromMilliseconds(800.0))) With {.RepeatBehavior = RepeatBehavior.Forever, .AutoReverse = True, .EasingFunction = New ExponentialEase() With {.EasingMode = EasingMode.EaseInOut}}
                                                Case Else
                                                    Throw New InvalidEnumArgumentException
                                            End Select
                                            If Not IsNothing(da) Then
                                                Timeline.SetDesiredFrameRate(da, 30)
                                            End If
                                            ' Animates opacity on the element itself, not on the
                                            ' transform; Nothing removes the blink and restores
                                            ' the element's own opacity.
                                            element.BeginAnimation(System.Windows.UIElement.OpacityProperty, da)
                                        End Sub
            StartBlinkAnimationAction.Invoke(Me.BlinkAnimation)

            Return element
        End Function

        ''' <summary>
        ''' Maps each content type to its localized display name from the resources; any type not
        ''' listed here yields an empty string rather than throwing.
        ''' </summary>
        Public Shared Function GetName(type As Contents.ContentsTypes) As String
            Select Case type
                Case Contents.ContentsTypes.Text
                    Return My.Resources.Resources.Text
                Case Contents.ContentsTypes.Rectangle
                    Return My.Resources.Resources.Rectangle
                Case Contents.ContentsTypes.Circle
                    Return My.Resources.Resources.Circle
                Case Contents.ContentsTypes.Image
                    Return My.Resources.Resources.Image
                Case Contents.ContentsTypes.DataGrid
                    Return My.Resources.Resources.Datagrid
                Case Contents.ContentsTypes.ColumnChart
                    Return My.Resources.Resources.ColumnChart
                Case Contents.ContentsTypes.PieChart
                    Return My.Resources.Resources.PieChart
                Case Contents.ContentsTypes.BarChart
                    Return My.Resources.Resources.BarChart
                Case Contents.ContentsTypes.ProgressBar
                    Return My.Resources.Resources.ProgressBar
                Case Contents.ContentsTypes.LineChart
                    Return My.Resources.Resources.LineChart
                Case Else
                    Return String.Empty
            End Select
        End Function

        ''' <summary>
        ''' The base class offers no file-open command and returns Nothing, so a binding to it gets
        ''' no command; derived view models can override it to supply one.
        ''' </summary>
        <BrowsableAttribute(False)>
        Public Overridable ReadOnly Property FileOpenCommand As Livet.Commands.ListenerCommand(Of OpeningFileSelectionMessage)
            Get
                Return Nothing
            End Get
        End Property
    End Class
End Namespace
