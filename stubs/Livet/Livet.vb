' Stand-in for Livet (MVVM library, not served by any registry here): only the members GARMETRO uses.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Input
Imports System.Windows.Threading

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

    ' Messages go nowhere here: no view listens to this stand-in.
    Public Class InteractionMessenger
        Public Sub Raise(message As InteractionMessage)
        End Sub
        Public Function RaiseAsync(message As InteractionMessage) As Threading.Tasks.Task
            Return Threading.Tasks.Task.CompletedTask
        End Function
        Public Function GetResponse(Of T As InteractionMessage)(message As T) As T
            Return message
        End Function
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

Namespace Livet.Behaviors.Messaging.Windows
End Namespace
