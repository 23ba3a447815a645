' Edits an audio part's playback settings in a property grid while keeping them as JSON in the
' bound setting's DefaultValue string. Path, PlayMode and SettingValue each read through Audio,
' which parses a fresh AudioSource; their setters change one field, write the serialized whole
' back and then notify the owner through PropertyChangeAction. Choosing a Resource swaps the
' unique keys of the lazily created ViewParts, drops the cached UniqueKey wrappers so they are
' rebuilt from the new keys, and hands the resource to the base class.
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
Imports GARMETRO.Editor
Imports GARMETRO.ViewModels
Imports System.ComponentModel.Design
Imports System.Drawing.Design
Imports Services
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports Xceed.Wpf.Toolkit.PropertyGrid.Editors

Public Class AudioBindSettingViewModel
    Inherits BindSettingViewModel(Of String)
    Implements IBindSettingViewModel

    Public Sub New(bindName As String, bindSetting As BindSetting, propertyChangeAction As Action, Optional defaultValueChangeActions As List(Of Action(Of String)) = Nothing)
        MyBase.New(bindName, bindSetting, propertyChangeAction, defaultValueChangeActions)
    End Sub

    ''' <summary>
    ''' Builds a new audio-type BindSetting named by the AudioSetting resource string, for parts
    ''' that have no stored setting to wrap.
    ''' </summary>
    Public Sub New(propertyChangeAction As Action, Optional defaultValueChangeActions As List(Of Action(Of String)) = Nothing)
        MyBase.New(My.Resources.AudioSetting, BindSetting.Create(BindSetting.BindSettingTypes.Audio), propertyChangeAction, defaultValueChangeActions)
    End Sub

    <Browsable(False)>
    Public Overrides Property DefaultValue As String
        Get
            ' Goes through Audio, so an empty or "{}" setting is first replaced by a default
            ' AudioSource and returned as its JSON; writing a string parses it and serializes it
            ' again, so the stored JSON is normalized.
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
            ' Created on first read with the DefaultCell type, so Resource and UniqueKey always
            ' have a part and a key list to work on even if none was assigned.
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
            ' Audio returns a newly parsed copy on every read, so changing audioModel alone would
            ' be lost; serializing it back into DefaultValue is what stores the edit.
            Dim audioModel = Audio
            audioModel.Path = value
            BindSetting.DefaultValue = JsonConvert.SerializeObject(audioModel)
            PropertyChangeAction.Invoke()
            RaisePropertyChanged("Path")
        End Set
    End Property

    <LocalizedDisplayName("PlayMode")>
    <PropertyOrder(2)>
    <Editor(GetType(LocalizedEnumComboBoxEditor(Of AudioSource.PlayModes)), GetType(LocalizedEnumComboBoxEditor(Of AudioSource.PlayModes)))>
    Public Property PlayMode As AudioSource.PlayModes
        Get
            Return Audio.PlayMode
        End Get
        Set(value As AudioSource.PlayModes)
            Dim audioModel = Audio
            audioModel.PlayMode = value
            BindSetting.DefaultValue = JsonConvert.SerializeObject(audioModel)
            PropertyChangeAction.Invoke()
            RaisePropertyChanged("PlayMode")
            ' PlayModeText is derived from PlayMode, so it must be raised here for its label to
            ' follow the mode.
            RaisePropertyChanged("PlayModeText")
        End Set
    End Property
    <Browsable(False)>
    Public ReadOnly Property PlayModeText As String
        Get
            ' PlayTime mode labels SettingValue as a play time; every other mode labels the same
            ' integer as a repeat count.
            If PlayMode = AudioSource.PlayModes.PlayTime Then
                Return My.Resources.PlayTime
            Else
                Return My.Resources.RepeatCount
            End If
        End Get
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
            ' Assigning Nothing raises UniqueKey and makes its getter rebuild the wrappers from
            ' the part's new keys on the next read.
            UniqueKey = Nothing
            SetResource(value)
            ' _Resource still holds the previous value here, so the bind column is reset only when
            ' an earlier resource is replaced, not on the first assignment.
            If Not IsNothing(_Resource) Then
                ResetBindColumn()
            End If
            _Resource = value
            RaisePropertyChanged("Resource")
        End Set
    End Property
    Dim _Resource As Resource

    <LocalizedDisplayName("ResourceColumnKey")>
    <PropertyOrder(5)>
    Public Property UniqueKey As List(Of UniqueKeyViewModel)
        Get
            ' Each wrapper receives PropertyChangeAction, so edits to a single key also reach the
            ' owner.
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


    ''' <summary>
    ''' Forwards to the base collection; the attributes here give it a caption and put it after the
    ''' resource key list in the grid.
    ''' </summary>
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
            ' Empty or "{}" values are overwritten with a serialized default AudioSource, so this
            ' getter can change the setting and does not return Nothing for such input.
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
