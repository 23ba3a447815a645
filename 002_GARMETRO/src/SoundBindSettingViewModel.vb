' Edits a sound part's playback settings, stored as JSON in BindSetting.DefaultValue, with the
' same scheme as AudioBindSettingViewModel. Path, PlayMode and SettingValue each take the
' AudioSource parsed by Audio, change one field and store the serialized copy before notifying the
' owner. Unlike that class, PlayMode has no custom editor or derived label, and the Resource
' setter also calls PropertyChangeAction. Choosing a Resource deletes and replaces the unique keys
' of the lazily created part and clears the cached key wrappers.
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.Windows
Imports Models
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Media.Animation
Imports GARMETRO.Attribute
Imports GARMETRO.ViewModels
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports Services
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports Xceed.Wpf.Toolkit.PropertyGrid.Editors

Public Class SoundBindSettingViewModel
    Inherits BindSettingViewModel(Of String)
    Implements IBindSettingViewModel

    Public Sub New(bindName As String, bindSetting As BindSetting, propertyChangeAction As Action, Optional defaultValueChangeActions As List(Of Action(Of String)) = Nothing)
        MyBase.New(bindName, bindSetting, propertyChangeAction, defaultValueChangeActions)
    End Sub

    ''' <summary>
    ''' Creates a fresh audio-type setting named by the AudioSetting resource string when no stored
    ''' setting exists.
    ''' </summary>
    Public Sub New(propertyChangeAction As Action, Optional defaultValueChangeActions As List(Of Action(Of String)) = Nothing)
        MyBase.New(My.Resources.AudioSetting, BindSetting.Create(BindSetting.BindSettingTypes.Audio), propertyChangeAction, defaultValueChangeActions)
    End Sub

    <Browsable(False)>
    Public Overrides Property DefaultValue As String
        Get
            ' Serializes whatever Audio parses, so an empty or "{}" setting reads back as the JSON
            ' of a default AudioSource.
            Return JsonConvert.SerializeObject(Audio)
        End Get
        Set(value As String)
            Audio = JsonConvert.DeserializeObject(Of AudioSource)(value)
        End Set
    End Property

    Private _ViewParts As ViewParts

    <Browsable(False)>
    Public Property ViewParts() As ViewParts
        Get
            ' A DefaultCell part is made on first read so the key handling below always has a part
            ' to use.
            If IsNothing(_ViewParts) Then
                _ViewParts = Models.ViewParts.Create(ViewParts.ViewPartsTypes.Audio, 0, 0, 0, 0, Nothing, Nothing)
            End If
            Return _ViewParts
        End Get
        Set(value As ViewParts)
            _ViewParts = value
        End Set
    End Property

#Region "Audioのラップ"
    <LocalizedDisplayName("Path")>
    <PropertyOrder(1)>
    <Editor(GetType(PropertyGridFilePicker), GetType(PropertyGridFilePicker))>
    Public Property Path As String
        Get
            Return Audio.Path
        End Get
        Set(value As String)
            ' Without storing this serialized copy the edit would be lost, because Audio hands out
            ' a new object on every read.
            Dim audioModel = Audio
            audioModel.Path = value
            BindSetting.DefaultValue = JsonConvert.SerializeObject(audioModel)
            PropertyChangeAction.Invoke()
            RaisePropertyChanged("Path")
        End Set
    End Property

    <LocalizedDisplayName("PlayMode")>
    <PropertyOrder(2)>
    Public Property PlayMode As AudioSource.PlayModes
        Get
            Return Audio.PlayMode
        End Get
        Set(value As AudioSource.PlayModes)
            Dim audioModel = Audio
            audioModel.PlayMode = value
            BindSetting.DefaultValue = JsonConvert.SerializeObject(audioModel)
            PropertyChangeAction.Invoke()
            ' Only PlayMode is raised, since no other property here depends on the mode.
            RaisePropertyChanged("PlayMode")
        End Set
    End Property

    <LocalizedDisplayName("SettingValue")>
    <PropertyOrder(3)>
    Public Property SettingValue As Integer
        Get
            Return Audio.SettingValue
        End Get
        Set(value As Integer)
            Dim audioModel = Audio
            audioModel.SettingValue = value
            ' Any integer is stored as given; no range is checked on this path.
            BindSetting.DefaultValue = JsonConvert.SerializeObject(audioModel)
            PropertyChangeAction.Invoke()
            RaisePropertyChanged("SettingValue")
        End Set
    End Property
#End Region

    <LocalizedDisplayName("Resource")>
    <PropertyOrder(4)>
    <Editor(GetType(ComboBoxEditor), GetType(ComboBoxEditor))>
    Public Property Resource As Resource
        Get
            Return _Resource
        End Get
        Set(value As Resource)
            'uniqueKey変更
            Services.ViewDatastoreService.DeleteUniqueKeys(ViewParts.UniqueKey)
            ViewParts.SetUniqueKey(value)
            ' Dropping the cache raises UniqueKey and makes its getter rebuild the wrappers from
            ' the new keys.
            UniqueKey = Nothing
            SetResource(value)

            ' Tested before _Resource is updated, so the bind column is reset only when a previous
            ' resource existed.
            If Not IsNothing(_Resource) Then
                ResetBindColumn()
            End If
            _Resource = value
            ' The owner is also told about the resource change, not only the grid.
            PropertyChangeAction.Invoke()
            RaisePropertyChanged("Resource")
        End Set
    End Property
    Dim _Resource As Resource

    <LocalizedDisplayName("ResourceColumnKey")>
    <PropertyOrder(5)>
    Public Property UniqueKey As List(Of UniqueKeyViewModel)
        Get
            ' Each key wrapper shares PropertyChangeAction, so edits to a key reach the owner as
            ' well.
            If IsNothing(_UniqueKey) Then
                _UniqueKey = ViewParts.UniqueKey.Select(
                    Function(c) New UniqueKeyViewModel(c, PropertyChangeAction)
                ).ToList()
            End If
            Return _UniqueKey
        End Get
        Set(value As List(Of UniqueKeyViewModel))
            _UniqueKey = value
            RaisePropertyChanged("UniqueKey")
        End Set
    End Property
    Private _UniqueKey As List(Of UniqueKeyViewModel)

    Public Overloads Property BindColmun As ColumnDefinition
        Get
            Return MyBase.BindColmun
        End Get
        Set(value As ColumnDefinition)
            MyBase.BindColmun = value
        End Set
    End Property


    <LocalizedDisplayName("Conditions")>
    <PropertyOrder(7)>
    Public Overloads Property Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of String))
        Get
            Return MyBase.Conditions
        End Get
        Set(value As ObservableSynchronizedCollection(Of ConditionViewModel(Of String)))
            MyBase.Conditions = value
        End Set
    End Property
    Private _Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of String))

    <Browsable(False)>
    Public Property Audio As AudioSource
        Get
            ' Writes a default AudioSource into the setting when it is empty or "{}", then parses
            ' the stored string, returning a new object on each call.
            If String.IsNullOrEmpty(BindSetting.DefaultValue) OrElse BindSetting.DefaultValue = "{}" Then
                BindSetting.DefaultValue = JsonConvert.SerializeObject(New Models.AudioSource())
            End If
            Return JsonConvert.DeserializeObject(Of Models.AudioSource)(BindSetting.DefaultValue)
        End Get
        Set(value As AudioSource)
            BindSetting.DefaultValue = JsonConvert.SerializeObject(value)
        End Set
    End Property
End Class
