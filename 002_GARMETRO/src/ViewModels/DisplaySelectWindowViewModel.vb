' Lets the user choose one of the monitors attached to the machine. Screens returns
' Screen.AllScreens on each read, and SelectItemCommand stores the clicked screen in
' SelectedScreen and sends a Close message. The code that opened the window can then read
' SelectedScreen once it has closed; it stays Nothing if the window closes any other way.
Imports System.Windows.Forms
Imports Livet
Imports Livet.Commands

Namespace ViewModels
    Public Class DisplaySelectWindowViewModel
        Inherits ViewModelBase

#Region "Screens"

        Private _Screens As Screen()
        Public ReadOnly Property Screens As Screen()
            Get
                Return Screen.AllScreens
            End Get
        End Property
#End Region

#Region "SelectedScreen property"

        Private _SelectedScreen As Screen
        Public Property SelectedScreen As Screen
            Get
                Return _SelectedScreen
            End Get
            Set(ByVal value As Screen)
                _SelectedScreen = value
                RaisePropertyChanged("SelectedScreen")
            End Set
        End Property
#End Region

#Region "SelectItemCommand"
        Private _SelectItemCommand As ListenerCommand(Of Screen)

        Public ReadOnly Property SelectItemCommand As ListenerCommand(Of System.Windows.Forms.Screen)
            Get
                If _SelectItemCommand Is Nothing Then _SelectItemCommand = New ListenerCommand(Of Screen)(AddressOf SelectItem)
                Return _SelectItemCommand
            End Get
        End Property

        Private Sub SelectItem(parameter As Screen)
            SelectedScreen = parameter
            Messenger.Raise(New Messaging.InteractionMessage("Close"))
        End Sub

#End Region

    End Class
End Namespace
