' Holds the list of audio bindings edited in the audio setting dialog, and a resource list that is
' loaded from the resource datastore service on first read if the constructor received Nothing.
' The constructor builds an observable synchronized collection from the passed list, and the add
' and remove commands change that collection. New entries receive the same change callback the
' constructor was given. Removal deletes whichever entry SelectedAudio holds when the command
' runs.
Imports Models
Imports Livet
Imports Livet.Commands
Public Class AudioSettingWindowViewModel
    Inherits ViewModelBase
    ''' <summary>
    ''' Change callback from the caller, passed on to every audio binding created by AddAudio.
    ''' </summary>
    Private _PropertyChangeAction As Action
    Public Sub New(resource As List(Of Resource), audios As List(Of AudioBindSettingViewModel), propertyChangeAction As Action)
        Me._Resource = resource
        Me._Audios = New ObservableSynchronizedCollection(Of AudioBindSettingViewModel)(audios)
        _PropertyChangeAction = propertyChangeAction
    End Sub

#Region "Audios プロパティ"
    Private _Audios As ObservableSynchronizedCollection(Of AudioBindSettingViewModel)
    Public Property Audios As ObservableSynchronizedCollection(Of AudioBindSettingViewModel)
        Get
            Return _Audios
        End Get
        Set
            _Audios = Value
        End Set
    End Property

#End Region


#Region "Resource プロパティ"
    Private _Resource As List(Of Resource)
    Public ReadOnly Property Resource As List(Of Resource)
        Get
            ' Loaded lazily, so a list passed to the constructor is used as it is and the
            ' datastore is queried only when the constructor got Nothing.
            If IsNothing(_Resource) Then
                _Resource = New List(Of Resource)
                _Resource.AddRange(Services.ResourceDatastoreService.GetResources())
            End If
            Return _Resource
        End Get
    End Property
#End Region


#Region "SelectedAudio 通知プロパティ"
    Private _SelectedAudio As AudioBindSettingViewModel
    Public Property SelectedAudio As AudioBindSettingViewModel
        Get
            Return _SelectedAudio
        End Get
        Set
            _SelectedAudio = Value
            RaisePropertyChanged()
        End Set
    End Property

#End Region

#Region "AddAudio コマンド"
    Private _AddAudioCommand As ViewModelCommand
    Public ReadOnly Property AddAudioCommand() As ViewModelCommand
        Get
            If _AddAudioCommand Is Nothing Then
                _AddAudioCommand = New ViewModelCommand(AddressOf AddAudio)
            End If
            Return _AddAudioCommand
        End Get
    End Property

    Private Sub AddAudio()
        ' The new binding starts with Nothing as its second argument.
        Audios.Add(New AudioBindSettingViewModel(_PropertyChangeAction, Nothing))
    End Sub
#End Region

#Region "RemoveAudio コマンド"
    Private _RemoveAudioCommand As ViewModelCommand
    Public ReadOnly Property RemoveAudioCommand() As ViewModelCommand
        Get
            If _RemoveAudioCommand Is Nothing Then
                _RemoveAudioCommand = New ViewModelCommand(AddressOf RemoveAudio)
            End If
            Return _RemoveAudioCommand
        End Get
    End Property

    Private Sub RemoveAudio()
        ' Depends on the view keeping SelectedAudio in step with the row the user picked.
        Audios.Remove(SelectedAudio)
    End Sub
#End Region
End Class
