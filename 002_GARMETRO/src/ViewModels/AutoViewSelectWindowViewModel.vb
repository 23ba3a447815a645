' Loads all automatic views from the datastore service into detail wrappers sorted by title, and
' closes the window once an item is picked. SelectedAutoViews filters the wrappers by IsSelected
' on each read, and IsChanged, set true only by the select command in this class, tells the opener
' whether the window closed that way.
Imports Models

Namespace ViewModels
    Public Class AutoViewSelectWindowViewModel
        Inherits ViewModelBase

        Sub New()
            GetAutoViews()
        End Sub

        Public IsChanged As Boolean

        Public Sub GetAutoViews()
            ' Clears and refills the same list instance, so a second call replaces the entries
            ' rather than appending to them.
            _AutoViews.Clear()
            Dim autoViews = Services.AutoViewDatastoreService.GetAutoViews()
            For Each autoView In autoViews.OrderBy(Function(a) a.Title)
                _AutoViews.Add(New AutoViewSelectWindowDetailViewModel(autoView))
            Next
        End Sub

        Public ReadOnly Property AutoViews As List(Of AutoViewSelectWindowDetailViewModel)
            Get
                Return _AutoViews
            End Get
        End Property

        Public ReadOnly Property SelectedAutoViews As List(Of AutoViewSelectWindowDetailViewModel)
            Get
                Return Me.AutoViews.Where(Function(v) v.IsSelected).ToList
            End Get
        End Property
        Private _AutoViews As New List(Of AutoViewSelectWindowDetailViewModel)

        Public ReadOnly Property SelectItemCommand As New Livet.Commands.ListenerCommand(Of AutoViewSelectWindowDetailViewModel)(AddressOf SelectItem)

        ''' <summary>
        ''' The parameter is not used; selection state comes from the wrappers' own IsSelected
        ''' flags.
        ''' </summary>
        Private Sub SelectItem(parameter As AutoViewSelectWindowDetailViewModel)
            IsChanged = True
            RaisePropertyChanged(NameOf(SelectedAutoViews))
            Messenger.Raise(New Livet.Messaging.InteractionMessage("Close"))
        End Sub

    End Class
End Namespace
