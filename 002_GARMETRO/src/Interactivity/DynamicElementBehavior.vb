' Fills a Border with an element built by its data context. When the Border is initialized, an
' ICreatableFrameworkElement in DataContext is asked to CreateFrameworkElement, and the result
' becomes the Border's Child. IsAsync, true unless set otherwise, chooses between queuing this on
' the UI dispatcher and running it synchronously.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Interactivity
Imports System.Windows.Threading
Imports Livet
Imports Models

Namespace Interactivity
Public Class DynamicElementBehavior
    Inherits Behavior(Of Border)

    Protected Overrides Sub OnAttached()
        MyBase.OnAttached()
        AddHandler AssociatedObject.Initialized, AddressOf RefleshElement
    End Sub

    Protected Overrides Sub OnDetaching()
        MyBase.OnDetaching()
        RemoveHandler AssociatedObject.Initialized, AddressOf RefleshElement
    End Sub

    Public Shared ReadOnly IsAsyncProperty As DependencyProperty = DependencyProperty.Register("IsAsync", GetType(Boolean), GetType(DynamicElementBehavior), New PropertyMetadata(True))
    Public Property IsAsync As Boolean
        Get
            Return CType(Me.GetValue(IsAsyncProperty), Boolean)
        End Get

        Set(value As Boolean)
            Me.SetValue(IsAsyncProperty, value)
        End Set
    End Property

    Private Sub RefleshElement(sender As Object, e As EventArgs)
        Dim UpdateCreatableElement = Sub()
                                         Dim CreatableElement = CType(AssociatedObject.DataContext, ICreatableFrameworkElement)
                                         ' A DataContext of Nothing leaves the Border empty, while
                                         ' one of a type not implementing the interface makes
                                         ' CType throw.
                                         If Not IsNothing(CreatableElement) Then AssociatedObject.Child = CreatableElement.CreateFrameworkElement()
                                     End Sub

        If IsAsync Then
            ' At Background priority, work of higher priority such as layout and input runs before
            ' the child is built, and this call returns at once.
            DispatcherHelper.UIDispatcher.InvokeAsync(UpdateCreatableElement, DispatcherPriority.Background)
            Exit Sub
        End If

        ' Invoke blocks until the child has been set.
        DispatcherHelper.UIDispatcher.Invoke(UpdateCreatableElement)
    End Sub
End Class
End Namespace
