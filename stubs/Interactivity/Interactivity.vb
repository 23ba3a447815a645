' Stand-in for System.Windows.Interactivity and Microsoft.Expression.Interactions (Blend behaviors; not served by any registry here): only the members GARMETRO uses.
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/interactivity", "System.Windows.Interactivity")>
<Assembly: XmlnsDefinition("http://schemas.microsoft.com/expression/2010/interactions", "Microsoft.Expression.Interactivity.Core")>

Namespace System.Windows.Interactivity
    ' Something that attaches to one DependencyObject.
    Public MustInherit Class AttachableBase
        Inherits Media.Animation.Animatable
        Private _AssociatedObject As DependencyObject
        Protected ReadOnly Property AssociatedObjectBase As DependencyObject
            Get
                Return _AssociatedObject
            End Get
        End Property
        Public Sub Attach(dependencyObject As DependencyObject)
            ' Attaching to a second object re-points the behavior silently, unlike the Blend SDK,
            ' which throws InvalidOperationException when already attached elsewhere.
            If dependencyObject Is _AssociatedObject Then Return
            _AssociatedObject = dependencyObject
            OnAttached()
        End Sub
        Public Sub Detach()
            OnDetaching()
            _AssociatedObject = Nothing
        End Sub
        Protected Overridable Sub OnAttached()
        End Sub
        Protected Overridable Sub OnDetaching()
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return CType(Activator.CreateInstance(Me.GetType()), Freezable)
        End Function
    End Class

    Public MustInherit Class Behavior
        Inherits AttachableBase
    End Class

    Public MustInherit Class Behavior(Of T As DependencyObject)
        Inherits Behavior
        Protected ReadOnly Property AssociatedObject As T
            Get
                ' A wrong associated type shows up here as an InvalidCastException on access, not
                ' at Attach as in the Blend SDK, which rejects a type that is not T with
                ' InvalidOperationException.
                Return CType(AssociatedObjectBase, T)
            End Get
        End Property
    End Class

    ' A collection that attaches each item to the owner it is set on.
    Public Class AttachableCollection(Of T As AttachableBase)
        Inherits FreezableCollection(Of T)
        Private _Owner As DependencyObject
        Public Sub New()
            AddHandler CType(Me, Collections.Specialized.INotifyCollectionChanged).CollectionChanged, AddressOf OnChanged
        End Sub
        Friend Sub AttachTo(owner As DependencyObject)
            _Owner = owner
            For Each child As T In Me
                child.Attach(owner)
            Next
        End Sub
        Private Sub OnChanged(sender As Object, e As Collections.Specialized.NotifyCollectionChangedEventArgs)
            If _Owner Is Nothing Then Return
            ' A Reset, as from Clear, gives no OldItems, so the cleared items stay attached here,
            ' unlike the Blend SDK collection, which detaches every item it held.
            If e.OldItems IsNot Nothing Then
                For Each child As T In e.OldItems
                    child.Detach()
                Next
            End If
            If e.NewItems IsNot Nothing Then
                For Each child As T In e.NewItems
                    child.Attach(_Owner)
                Next
            End If
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New AttachableCollection(Of T)()
        End Function
    End Class

    Public Class BehaviorCollection
        Inherits AttachableCollection(Of Behavior)
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New BehaviorCollection()
        End Function
    End Class

    Public MustInherit Class TriggerAction
        Inherits AttachableBase
        Public Sub CallInvoke(parameter As Object)
            Invoke(parameter)
        End Sub
        Protected MustOverride Sub Invoke(parameter As Object)
    End Class

    Public Class TriggerActionCollection
        Inherits AttachableCollection(Of TriggerAction)
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New TriggerActionCollection()
        End Function
    End Class

    <ContentProperty("Actions")>
    Public MustInherit Class TriggerBase
        Inherits AttachableBase
        ' The collection is held in a dependency property, so that the actions inherit the
        ' element's DataContext and names for their bindings.
        Private Shared ReadOnly ActionsProperty As DependencyProperty = DependencyProperty.Register("ShadowActions", GetType(TriggerActionCollection), GetType(TriggerBase))
        Public ReadOnly Property Actions As TriggerActionCollection
            Get
                Dim value = CType(GetValue(ActionsProperty), TriggerActionCollection)
                If value Is Nothing Then
                    value = New TriggerActionCollection()
                    SetValue(ActionsProperty, value)
                End If
                Return value
            End Get
        End Property
        Protected Overrides Sub OnAttached()
            Actions.AttachTo(AssociatedObjectBase)
        End Sub
        Protected Sub InvokeActions(parameter As Object)
            For Each action In Actions
                action.CallInvoke(parameter)
            Next
        End Sub
    End Class

    Public Class TriggerCollection
        Inherits AttachableCollection(Of TriggerBase)
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New TriggerCollection()
        End Function
    End Class

    ' Runs its actions when the associated object raises the named event.
    Public Class EventTrigger
        Inherits TriggerBase
        Public Property EventName As String
        Protected Overrides Sub OnAttached()
            MyBase.OnAttached()
            ' An empty EventName attaches nothing here, whereas the Blend EventTrigger defaults to
            ' Loaded; an unknown name also returns silently instead of throwing ArgumentException.
            Dim info = If(String.IsNullOrEmpty(EventName), Nothing, AssociatedObjectBase.GetType().GetEvent(EventName))
            If info Is Nothing Then Return
            info.AddEventHandler(AssociatedObjectBase, [Delegate].CreateDelegate(info.EventHandlerType, Me, GetType(EventTrigger).GetMethod(NameOf(OnEvent), Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)))
        End Sub
        Private Sub OnEvent(sender As Object, e As EventArgs)
            InvokeActions(e)
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New EventTrigger()
        End Function
    End Class

    ' Runs Command with CommandParameter.
    Public Class InvokeCommandAction
        Inherits TriggerAction
        Public Shared ReadOnly CommandProperty As DependencyProperty = DependencyProperty.Register("Command", GetType(Input.ICommand), GetType(InvokeCommandAction))
        Public Shared ReadOnly CommandParameterProperty As DependencyProperty = DependencyProperty.Register("CommandParameter", GetType(Object), GetType(InvokeCommandAction))
        Public Property Command As Input.ICommand
            Get
                Return CType(GetValue(CommandProperty), Input.ICommand)
            End Get
            Set(value As Input.ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property
        Public Property CommandParameter As Object
            Get
                Return GetValue(CommandParameterProperty)
            End Get
            Set(value As Object)
                SetValue(CommandParameterProperty, value)
            End Set
        End Property
        Protected Overrides Sub Invoke(parameter As Object)
            If Command IsNot Nothing AndAlso Command.CanExecute(CommandParameter) Then Command.Execute(CommandParameter)
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New InvokeCommandAction()
        End Function
    End Class

    Public NotInheritable Class Interaction
        Public Shared ReadOnly BehaviorsProperty As DependencyProperty = DependencyProperty.RegisterAttached("ShadowBehaviors", GetType(BehaviorCollection), GetType(Interaction))
        Public Shared ReadOnly TriggersProperty As DependencyProperty = DependencyProperty.RegisterAttached("ShadowTriggers", GetType(TriggerCollection), GetType(Interaction))

        Public Shared Function GetBehaviors(obj As DependencyObject) As BehaviorCollection
            Dim behaviors = CType(obj.GetValue(BehaviorsProperty), BehaviorCollection)
            If behaviors Is Nothing Then
                behaviors = New BehaviorCollection()
                obj.SetValue(BehaviorsProperty, behaviors)
                behaviors.AttachTo(obj)
            End If
            Return behaviors
        End Function

        Public Shared Function GetTriggers(obj As DependencyObject) As TriggerCollection
            Dim triggers = CType(obj.GetValue(TriggersProperty), TriggerCollection)
            If triggers Is Nothing Then
                triggers = New TriggerCollection()
                obj.SetValue(TriggersProperty, triggers)
                triggers.AttachTo(obj)
            End If
            Return triggers
        End Function
    End Class
End Namespace

Namespace Microsoft.Expression.Interactivity.Core
    ' Runs its actions when Binding comes to equal Value.
    Public Class DataTrigger
        Inherits System.Windows.Interactivity.TriggerBase
        Public Shared ReadOnly BindingProperty As DependencyProperty = DependencyProperty.Register("Binding", GetType(Object), GetType(DataTrigger),
            New PropertyMetadata(Nothing, Sub(d, e) CType(d, DataTrigger).Evaluate()))
        Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(DataTrigger),
            New PropertyMetadata(Nothing, Sub(d, e) CType(d, DataTrigger).Evaluate()))
        Public Property Binding As Object
            Get
                Return GetValue(BindingProperty)
            End Get
            Set(value As Object)
                SetValue(BindingProperty, value)
            End Set
        End Property
        Public Property Value As Object
            Get
                Return GetValue(ValueProperty)
            End Get
            Set(value As Object)
                SetValue(ValueProperty, value)
            End Set
        End Property
        Private Sub Evaluate()
            If AssociatedObjectBase Is Nothing Then Return
            ' Only equality or equal ToString text is tested; there is no Comparison property as
            ' on the Blend DataTrigger, and the bound value is passed to the actions.
            If Object.Equals(Binding, Value) OrElse (Binding IsNot Nothing AndAlso Value IsNot Nothing AndAlso Binding.ToString() = Value.ToString()) Then InvokeActions(Binding)
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New DataTrigger()
        End Function
    End Class
End Namespace
