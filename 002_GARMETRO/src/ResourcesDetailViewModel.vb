' Backs one resource entry by holding a Resource and exposing its fields as read-only properties
' for binding. The EditOrCreate command navigates to the resource edit page, passing the same
' Resource object wrapped with the page path in a NavigateUri. When the entry stands for a new
' resource, the command first gives it a numbered default title and an empty memo. The create flag
' and the number are fixed at construction, because their setters are private and only the
' constructor calls them.
Imports Models
Imports System.Windows.Input
Imports Newtonsoft.Json

Public Class ResourcesDetailViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' Replacing the resource notifies CreateFlag and DataStoreType only, and Title, Memo and
    ''' the other pass-through properties raise no change.
    ''' </summary>
    Public Property Resource As Resource
        Get
            Return _Resource
        End Get
        Private Set(value As Resource)
            _Resource = value
            Me.RaisePropertyChanged(NameOf(Me.CreateFlag))
            Me.RaisePropertyChanged(NameOf(Me.DataStoreType))
        End Set
    End Property

    Private _Resource As Resource

    Public Property CreateFlag As Boolean
        Get
            Return _CreateFlag
        End Get
        Private Set(value As Boolean)
            _CreateFlag = value
        End Set
    End Property

    Private _CreateFlag As Boolean

    ''' <summary>
    ''' Every pass-through getter reads Resource directly, so Resource must not be Nothing or
    ''' these getters throw.
    ''' </summary>
    Public ReadOnly Property Title As String
        Get
            Return Resource.Title
        End Get
    End Property

    Public ReadOnly Property Memo As String
        Get
            Return Resource.Memo
        End Get
    End Property

    Public ReadOnly Property FilePath As String
        Get
            Return Resource.FilePath
        End Get
    End Property

    Public ReadOnly Property Connection As String
        Get
            Return Resource.Connection
        End Get
    End Property

    Public ReadOnly Property SQL As String
        Get
            Return Resource.SQL
        End Get
    End Property

    Public ReadOnly Property ColumnDefinitions As List(Of ColumnDefinition)
        Get
            Return Resource.ColumnDefinitions
        End Get
    End Property

    Public ReadOnly Property DataStoreType As Resource.DataStoreTypes
        Get
            Return Resource.DataStoreType
        End Get
    End Property

    ''' <summary>
    ''' Chooses the Create or the Edit label from the resources, depending on CreateFlag.
    ''' </summary>
    Public ReadOnly Property EditButtonContent As String
        Get
            If Me.CreateFlag Then
                Return My.Resources.Resources.Create
            Else
                Return My.Resources.Resources.Edit
            End If
        End Get
    End Property

    Public Property ResourceNumber As Integer
        Get
            Return _ResourceNumber
        End Get
        Private Set(value As Integer)
            _ResourceNumber = value
        End Set
    End Property

    Private _ResourceNumber As Integer

    ''' <summary>
    ''' The command is built on first read and cached, so every binding gets the same instance.
    ''' </summary>
    Public ReadOnly Property EditOrCreateCommand As Livet.Commands.ListenerCommand(Of System.Windows.IInputElement)
        Get
            If _EditOrCreateCommand Is Nothing Then
                _EditOrCreateCommand = New Livet.Commands.ListenerCommand(Of System.Windows.IInputElement)(AddressOf EditOrCreate)
            End If
            Return _EditOrCreateCommand
        End Get
    End Property
    Private _EditOrCreateCommand As Livet.Commands.ListenerCommand(Of System.Windows.IInputElement)


    Private Sub EditOrCreate(ByVal parameter As System.Windows.IInputElement)

        ' This runs only for new resources. The title becomes the localized Resource text
        ' followed by the number, so ResourceNumber 3 appends "3", and the memo is cleared.
        If Me.CreateFlag = True Then
            Me.Resource.Title = My.Resources.Resources.Resource & Me.ResourceNumber.ToString()
            Me.Resource.Memo = String.Empty
        End If

        ' GoToPage is executed with the passed element as its target, so that element decides
        ' where the routing starts.
        NavigationCommands.GoToPage.Execute(New NavigateUri(Of Resource)("/Pages/ResourceEdits/ResourceEdit.xaml", Me.Resource), parameter)

    End Sub

    ''' <summary>
    ''' ResourceNumber defaults to 1 and matters only for the title assigned when createFlag is
    ''' True.
    ''' </summary>
    Public Sub New(ByVal resource As Resource, Optional createFlag As Boolean = False, Optional resourceNumber As Integer = 1)

        Me.Resource = resource
        Me.CreateFlag = createFlag
        Me.ResourceNumber = resourceNumber

    End Sub

End Class
