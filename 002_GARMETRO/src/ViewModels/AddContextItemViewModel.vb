' Describes one entry of an add-content context menu, generic over the kind of item to add. An
' entry is either a leaf, built with a type and an action that receives that type and a point, or
' a group, built from sub-entries with no type and no action. Running AddCommand on a leaf hands
' the command's point to the action.
Namespace ViewModels
    Public Class AddContextItemViewModel(Of T)
        Inherits ViewModelBase

        Public Sub New(contextName As String, addType As T, addAction As System.Action(Of T, System.Windows.Point))
            Me.ContextName = contextName
            Me.AddType = addType
            Me.AddAction = addAction
        End Sub

        Public Sub New(contextName As String, subMenuItems As IEnumerable(Of AddContextItemViewModel(Of T)))
            Me.ContextName = contextName
            ' For a group, AddType becomes the default of T (for example 0 for an enum) and
            ' AddAction stays Nothing, so AddCommand only works on leaf entries.
            Me.AddType = Nothing
            Me.ContextMenuSubItems = subMenuItems.ToList
            Me.AddAction = Nothing
        End Sub

        Private _ContextName As String
        Public Property ContextName As String
            Get
                Return _ContextName
            End Get
            Set(value As String)
                _ContextName = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

        Private _AddType As T
        Public Property AddType As T
            Get
                Return _AddType
            End Get
            Set(value As T)
                _AddType = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

        Private _AddAction As System.Action(Of T, System.Windows.Point)
        Public Property AddAction As System.Action(Of T, System.Windows.Point)
            Get
                Return _AddAction
            End Get
            Set(value As System.Action(Of T, System.Windows.Point))
                _AddAction = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

        Private _ChildContextItems As List(Of AddContextItemViewModel(Of T))
        Public Property ContextMenuSubItems As List(Of AddContextItemViewModel(Of T))
            Get
                ' A leaf has no list, so each read returns a new empty list; items added to that
                ' returned list are not kept.
                If IsNothing(_ChildContextItems) Then
                    Return New List(Of AddContextItemViewModel(Of T))
                Else
                    Return _ChildContextItems
                End If
            End Get
            Set(value As List(Of AddContextItemViewModel(Of T)))
                _ChildContextItems = value
                MyBase.RaisePropertyChanged()
            End Set
        End Property

        Private _AddCommand As Livet.Commands.ListenerCommand(Of System.Windows.Point)
        Public Overloads ReadOnly Property AddCommand As Livet.Commands.ListenerCommand(Of System.Windows.Point)
            Get
                If _AddCommand Is Nothing Then
                    ' Created on first read and reused afterwards, so every binding shares one
                    ' command instance.
                    _AddCommand = New Livet.Commands.ListenerCommand(Of System.Windows.Point)(AddressOf Add)
                End If
                Return _AddCommand
            End Get
        End Property

        Private Overloads Sub Add(parameter As System.Windows.Point)
            ' Passes the entry's own AddType along with the point the command was given, so one
            ' action can serve many leaf entries.
            Me.AddAction.Invoke(AddType, parameter)
        End Sub

    End Class
End Namespace
