' Stand-in for Livet (MVVM library, not served by any registry here): only the members GARMETRO uses.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Threading

<Assembly: Markup.XmlnsDefinition("http://schemas.livet-mvvm.net/2011/wpf", "Livet.Behaviors.Messaging")>
<Assembly: Markup.XmlnsDefinition("http://schemas.livet-mvvm.net/2011/wpf", "Livet.Messaging")>
<Assembly: Markup.XmlnsDefinition("http://schemas.livet-mvvm.net/2011/wpf", "Livet.Messaging.IO")>

Namespace Livet
    Public Class NotificationObject
        Implements INotifyPropertyChanged
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
        Protected Overridable Sub RaisePropertyChanged(<System.Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub
    End Class

    Public Class ViewModel
        Inherits NotificationObject
        Implements IDisposable
        Private _Messenger As New Messaging.InteractionMessenger()
        Public Property Messenger As Messaging.InteractionMessenger
            Get
                Return _Messenger
            End Get
            Set(value As Messaging.InteractionMessenger)
                _Messenger = value
            End Set
        End Property
        Public Property CompositeDisposable As New LivetCompositeDisposable()
        Protected Overridable Sub Dispose(disposing As Boolean)
            If disposing Then CompositeDisposable.Dispose()
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
        End Sub
    End Class

    Public Class LivetCompositeDisposable
        Inherits Collection(Of IDisposable)
        Implements IDisposable
        Public Sub Dispose() Implements IDisposable.Dispose
            For Each d In Me.ToList()
                d.Dispose()
            Next
            Clear()
        End Sub
    End Class

    ''' <summary>
    ''' A plain ObservableCollection here, with no locking and no marshalling of changes to the UI
    ''' thread, unlike Livet's collection, which synchronizes access across threads.
    ''' </summary>
    Public Class ObservableSynchronizedCollection(Of T)
        Inherits ObservableCollection(Of T)
        Public Sub New()
        End Sub
        Public Sub New(items As IEnumerable(Of T))
            MyBase.New(items)
        End Sub
    End Class

    Public NotInheritable Class DispatcherHelper
        Public Shared Property UIDispatcher As Dispatcher
    End Class
End Namespace

Namespace Livet.Commands
    Public MustInherit Class Command
        Implements ICommand
        Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        Public Sub RaiseCanExecuteChanged()
            RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        End Sub
        Public MustOverride ReadOnly Property CanExecute As Boolean
        Private Function CanExecuteCommand(parameter As Object) As Boolean Implements ICommand.CanExecute
            Return CanExecute
        End Function
        Public MustOverride Sub ExecuteCommand(parameter As Object) Implements ICommand.Execute
    End Class

    Public Class ViewModelCommand
        Inherits Command
        Private ReadOnly _execute As Action
        Private ReadOnly _canExecute As Func(Of Boolean)
        Public Sub New(execute As Action, Optional canExecute As Func(Of Boolean) = Nothing)
            _execute = execute
            _canExecute = canExecute
        End Sub
        Public Overrides ReadOnly Property CanExecute As Boolean
            Get
                Return _canExecute Is Nothing OrElse _canExecute()
            End Get
        End Property
        Public Overrides Sub ExecuteCommand(parameter As Object)
            Execute()
        End Sub
        Public Sub Execute()
            If CanExecute Then _execute()
        End Sub
    End Class

    Public Class ListenerCommand(Of T)
        Inherits Command
        Private ReadOnly _execute As Action(Of T)
        Private ReadOnly _canExecute As Func(Of Boolean)
        Public Sub New(execute As Action(Of T), Optional canExecute As Func(Of Boolean) = Nothing)
            _execute = execute
            _canExecute = canExecute
        End Sub
        Public Overrides ReadOnly Property CanExecute As Boolean
            Get
                Return _canExecute Is Nothing OrElse _canExecute()
            End Get
        End Property
        Public Overrides Sub ExecuteCommand(parameter As Object)
            Execute(CType(parameter, T))
        End Sub
        Public Sub Execute(parameter As T)
            If CanExecute Then _execute(parameter)
        End Sub
    End Class
End Namespace

Namespace Livet.Messaging
    Public Class InteractionMessage
        Inherits Freezable
        Public Sub New()
        End Sub
        Public Sub New(messageKey As String)
            Me.MessageKey = messageKey
        End Sub
        Public Property MessageKey As String
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New InteractionMessage()
        End Function
    End Class

    Public Class ResponsiveInteractionMessage(Of T)
        Inherits InteractionMessage
        Public Sub New()
        End Sub
        Public Sub New(messageKey As String)
            MyBase.New(messageKey)
        End Sub
        Public Property Response As T
    End Class

    Public Class TransitionMessage
        Inherits ResponsiveInteractionMessage(Of Boolean?)
        Public Sub New(transitionViewModel As Object, messageKey As String)
            MyBase.New(messageKey)
            Me.TransitionViewModel = transitionViewModel
        End Sub
        Public Sub New(windowType As Type, transitionViewModel As Object, mode As TransitionMode, Optional messageKey As String = Nothing)
            MyBase.New(messageKey)
            Me.WindowType = windowType
            Me.TransitionViewModel = transitionViewModel
            Me.Mode = mode
        End Sub
        Public Property TransitionViewModel As Object
        Public Property WindowType As Type
        Public Property Mode As TransitionMode
    End Class

    Public Enum TransitionMode
        UnKnown
        Normal
        Modal
        NewOrActive
    End Enum

    ' Hands each message to the views' InteractionMessageTriggers that listen to this messenger.
    Public Class InteractionMessenger
        Public Event Raised As EventHandler(Of InteractionMessageRaisedEventArgs)
        Public Sub Raise(message As InteractionMessage)
            RaiseEvent Raised(Me, New InteractionMessageRaisedEventArgs With {.Message = message})
        End Sub
        Public Function RaiseAsync(message As InteractionMessage) As Threading.Tasks.Task
            Return DispatcherHelper.UIDispatcher.InvokeAsync(Sub() Raise(message)).Task
        End Function
        Public Function GetResponse(Of T As InteractionMessage)(message As T) As T
            Raise(message)
            Return message
        End Function
    End Class

    Public Class InteractionMessageRaisedEventArgs
        Inherits EventArgs
        Public Property Message As InteractionMessage
    End Class
End Namespace

Namespace Livet.Messaging.IO
    Public Class OpeningFileSelectionMessage
        Inherits Messaging.ResponsiveInteractionMessage(Of String())
        Public Sub New()
        End Sub
        Public Sub New(messageKey As String)
            MyBase.New(messageKey)
        End Sub
        Public Property Title As String
        Public Property Filter As String
        Public Property FileName As String
        Public Property InitialDirectory As String
        Public Property MultiSelect As Boolean
    End Class
    Public Class SavingFileSelectionMessage
        Inherits Messaging.ResponsiveInteractionMessage(Of String())
        Public Sub New()
        End Sub
        Public Sub New(messageKey As String)
            MyBase.New(messageKey)
        End Sub
        Public Property Title As String
        Public Property Filter As String
        Public Property FileName As String
        Public Property InitialDirectory As String
    End Class
End Namespace

Namespace Livet.Messaging.Windows
    Public Enum WindowAction
        Close
        Maximize
        Minimize
        Normal
        Active
    End Enum
    Public Class WindowActionMessage
        Inherits Messaging.InteractionMessage
        Public Sub New(action As WindowAction, Optional messageKey As String = Nothing)
            MyBase.New(messageKey)
            Me.Action = action
        End Sub
        Public Property Action As WindowAction
    End Class
End Namespace

Namespace Livet.EventListeners
    Public Class PropertyChangedEventListener
        Implements IDisposable
        Private ReadOnly _source As INotifyPropertyChanged
        Private ReadOnly _handler As PropertyChangedEventHandler
        Public Sub New(source As INotifyPropertyChanged, handler As PropertyChangedEventHandler)
            _source = source
            _handler = handler
            AddHandler _source.PropertyChanged, _handler
        End Sub
        Public Sub Dispose() Implements IDisposable.Dispose
            RemoveHandler _source.PropertyChanged, _handler
        End Sub
    End Class
End Namespace

Namespace Livet.Behaviors.Messaging
    ' Runs its actions, on the UI thread, with each message of its key that its messenger raises.
    Public Class InteractionMessageTrigger
        Inherits System.Windows.Interactivity.TriggerBase
        Public Shared ReadOnly MessengerProperty As DependencyProperty = DependencyProperty.Register("Messenger", GetType(Global.Livet.Messaging.InteractionMessenger), GetType(InteractionMessageTrigger),
            New PropertyMetadata(Nothing, AddressOf OnMessengerChanged))
        Public Property Messenger As Global.Livet.Messaging.InteractionMessenger
            Get
                Return CType(GetValue(MessengerProperty), Global.Livet.Messaging.InteractionMessenger)
            End Get
            Set(value As Global.Livet.Messaging.InteractionMessenger)
                SetValue(MessengerProperty, value)
            End Set
        End Property
        Public Property MessageKey As String
        Private Shared Sub OnMessengerChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
            Dim trigger = CType(d, InteractionMessageTrigger)
            If e.OldValue IsNot Nothing Then RemoveHandler CType(e.OldValue, Global.Livet.Messaging.InteractionMessenger).Raised, AddressOf trigger.OnRaised
            If e.NewValue IsNot Nothing Then AddHandler CType(e.NewValue, Global.Livet.Messaging.InteractionMessenger).Raised, AddressOf trigger.OnRaised
        End Sub
        Private Sub OnRaised(sender As Object, e As Global.Livet.Messaging.InteractionMessageRaisedEventArgs)
            If e.Message.MessageKey = MessageKey Then Dispatcher.Invoke(Sub() InvokeActions(e.Message))
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New InteractionMessageTrigger()
        End Function
    End Class

    ' Opens a window of WindowType on the message's view model; Modal waits and gives the result.
    Public Class TransitionInteractionMessageAction
        Inherits System.Windows.Interactivity.TriggerAction
        Public Property WindowType As Type
        Public Property Mode As Global.Livet.Messaging.TransitionMode
        Protected Overrides Sub Invoke(parameter As Object)
            Dim message = CType(parameter, Global.Livet.Messaging.TransitionMessage)
            Dim target = CType(Activator.CreateInstance(If(message.WindowType, WindowType)), Window)
            If message.TransitionViewModel IsNot Nothing Then target.DataContext = message.TransitionViewModel
            target.Owner = Window.GetWindow(AssociatedObjectBase)
            ' NewOrActive is treated like Normal here and always opens a new window, whereas Livet
            ' activates an already open window of that type.
            If If(message.Mode = Global.Livet.Messaging.TransitionMode.UnKnown, Mode, message.Mode) = Global.Livet.Messaging.TransitionMode.Modal Then
                message.Response = target.ShowDialog()
            Else
                target.Show()
            End If
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New TransitionInteractionMessageAction()
        End Function
    End Class

    ' Closes the window that holds the element.
    Public Class WindowInteractionMessageAction
        Inherits System.Windows.Interactivity.TriggerAction
        Protected Overrides Sub Invoke(parameter As Object)
            ' The window is always closed, whatever the message's WindowAction; Livet also
            ' maximizes, minimizes, restores or activates the window as the message asks.
            Window.GetWindow(AssociatedObjectBase).Close()
        End Sub
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New WindowInteractionMessageAction()
        End Function
    End Class

    ' A message given in the view itself, with the command that gets it back once answered.
    <Markup.ContentProperty("Message")>
    Public Class DirectInteractionMessage
        Inherits Freezable
        Public Shared ReadOnly CallbackCommandProperty As DependencyProperty = DependencyProperty.Register("CallbackCommand", GetType(ICommand), GetType(DirectInteractionMessage))
        Public Property CallbackCommand As ICommand
            Get
                Return CType(GetValue(CallbackCommandProperty), ICommand)
            End Get
            Set(value As ICommand)
                SetValue(CallbackCommandProperty, value)
            End Set
        End Property
        Public Property Message As Global.Livet.Messaging.InteractionMessage
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New DirectInteractionMessage()
        End Function
    End Class

    ' Shows a file dialog for a file selection message, raised or direct, and sets its Response
    ' to the chosen files, or Nothing when cancelled.
    <Markup.ContentProperty("DirectInteractionMessage")>
    Public MustInherit Class FileDialogInteractionMessageAction
        Inherits System.Windows.Interactivity.TriggerAction
        ' A dependency property, so that the message's CallbackCommand binding reaches the element's DataContext.
        Public Shared ReadOnly DirectInteractionMessageProperty As DependencyProperty = DependencyProperty.Register("DirectInteractionMessage", GetType(DirectInteractionMessage), GetType(FileDialogInteractionMessageAction))
        Public Property DirectInteractionMessage As DirectInteractionMessage
            Get
                Return CType(GetValue(DirectInteractionMessageProperty), DirectInteractionMessage)
            End Get
            Set(value As DirectInteractionMessage)
                SetValue(DirectInteractionMessageProperty, value)
            End Set
        End Property
        Protected MustOverride Function CreateDialog(message As Global.Livet.Messaging.InteractionMessage) As Microsoft.Win32.FileDialog
        Protected Overrides Sub Invoke(parameter As Object)
            Dim message = If(TryCast(parameter, Global.Livet.Messaging.InteractionMessage), DirectInteractionMessage?.Message)
            Dim dialog = CreateDialog(message)
            Dim files = If(dialog.ShowDialog(Window.GetWindow(AssociatedObjectBase)) = True, dialog.FileNames, Nothing)
            CType(message, Global.Livet.Messaging.ResponsiveInteractionMessage(Of String())).Response = files
            If DirectInteractionMessage?.CallbackCommand IsNot Nothing Then DirectInteractionMessage.CallbackCommand.Execute(message)
        End Sub
    End Class

    Public Class OpenFileDialogInteractionMessageAction
        Inherits FileDialogInteractionMessageAction
        Protected Overrides Function CreateDialog(message As Global.Livet.Messaging.InteractionMessage) As Microsoft.Win32.FileDialog
            Dim m = CType(message, Global.Livet.Messaging.IO.OpeningFileSelectionMessage)
            Return New Microsoft.Win32.OpenFileDialog With {.Title = m.Title, .Filter = m.Filter, .FileName = m.FileName, .InitialDirectory = m.InitialDirectory, .Multiselect = m.MultiSelect}
        End Function
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New OpenFileDialogInteractionMessageAction()
        End Function
    End Class

    Public Class SaveFileDialogInteractionMessageAction
        Inherits FileDialogInteractionMessageAction
        Protected Overrides Function CreateDialog(message As Global.Livet.Messaging.InteractionMessage) As Microsoft.Win32.FileDialog
            Dim m = CType(message, Global.Livet.Messaging.IO.SavingFileSelectionMessage)
            Return New Microsoft.Win32.SaveFileDialog With {.Title = m.Title, .Filter = m.Filter, .FileName = m.FileName, .InitialDirectory = m.InitialDirectory}
        End Function
        Protected Overrides Function CreateInstanceCore() As Freezable
            Return New SaveFileDialogInteractionMessageAction()
        End Function
    End Class
End Namespace

Namespace Livet.Behaviors.Messaging.Windows
End Namespace
