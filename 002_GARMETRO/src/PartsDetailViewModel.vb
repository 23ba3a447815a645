' Backs one entry in the parts list, exposing the part's title, memo and outline image. One
' command opens the parts edit page, first renaming the part when the entry is a placeholder for a
' new one.
Public Class PartsDetailViewModel
    Inherits ViewModelBase

    ''' <summary>
    ''' createFlag marks a placeholder for creating a part; partsNumber is only used in its default
    ''' title.
    ''' </summary>
    Public Sub New(parts As Models.Parts, Optional createFlag As Boolean = False, Optional partsNumber As Integer = 1)
        MyBase.New

        Me.Parts = parts
        Me.CreateFlag = createFlag
        Me.PartsNumber = partsNumber
    End Sub

    Private _Parts As Models.Parts
    Public Property Parts As Models.Parts
        Get
            Return _Parts
        End Get
        Private Set(value As Models.Parts)
            _Parts = value
        End Set
    End Property

    Private _CreateFlag As Boolean
    Public Property CreateFlag As Boolean
        Get
            Return _CreateFlag
        End Get
        Private Set(value As Boolean)
            _CreateFlag = value
        End Set
    End Property

    Public ReadOnly Property Title As String
        Get
            Return Me.Parts.Title
        End Get
    End Property

    Public ReadOnly Property Memo As String
        Get
            Return Me.Parts.Memo
        End Get
    End Property

    Public ReadOnly Property OutlineImage As String
        Get
            ' Unlike the automatic-view entry, the image always comes from the part itself, even
            ' for placeholders.
            Return Me.Parts.OutlineImage
        End Get
    End Property

    Public ReadOnly Property EditButtonContent As String
        Get
            If CreateFlag Then Return My.Resources.Create Else Return My.Resources.Edit
        End Get
    End Property

    Private _PartsNumber As Integer
    Public Property PartsNumber As Integer
        Get
            Return _PartsNumber
        End Get
        Private Set(value As Integer)
            _PartsNumber = value
        End Set
    End Property

    Private _EditOrCreateCommand As Livet.Commands.ListenerCommand(Of Windows.IInputElement)
    Public ReadOnly Property EditOrCreateCommand As Livet.Commands.ListenerCommand(Of Windows.IInputElement)
        Get
            If _EditOrCreateCommand Is Nothing Then
                _EditOrCreateCommand = New Livet.Commands.ListenerCommand(Of Windows.IInputElement)(AddressOf EditOrCreate)
            End If
            Return _EditOrCreateCommand
        End Get
    End Property

    Private Sub EditOrCreate(ByVal parameter As Windows.IInputElement)
        ' For a placeholder, the part is renamed in place, for example partsNumber 2 gives
        ' My.Resources.Parts followed by "2", and its memo is cleared.
        If CreateFlag Then
            Me.Parts.Title = My.Resources.Parts + PartsNumber.ToString
            Me.Parts.Memo = String.Empty
        End If
        ' In both modes the list's own Parts instance is passed to the edit page, so edits there
        ' act on that same object without reloading it.
        Windows.Input.NavigationCommands.GoToPage.Execute(New NavigateUri(Of Models.Parts)("/Pages/PartsEdits/PartsEdit.xaml", Me.Parts), parameter)
    End Sub
End Class
