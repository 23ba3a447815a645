' Keeps a view's parameter list as JSON in the bound setting and lets the user edit it in a
' separate window. Parameters parses that string on each read; each write records an undo
' operation, stores the new JSON and notifies the owner. The open command first adds parameter
' names collected from the unique keys of the view whose id sits in a second setting, then shows
' the window and writes back the list it leaves. DefaultValue and Conditions throw and BindColmun
' ignores writes, so callers must use Parameters.
Imports Livet
Imports Livet.Commands
Imports Livet.Messaging
Imports Livet.Messaging.Windows
Imports Models
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports GARMETRO.Attribute
Imports GARMETRO.ViewModels
Imports Services
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Public Class ParameterBindSettingViewModel
    Inherits BindSettingViewModel(Of List(Of Parameter))


    Public Sub New(bindName As String, bindSetting As BindSetting, viewIdBindSetting As BindSetting, propertyChangeAction As Action, Optional defaultValueChangeActions As List(Of Action(Of List(Of Parameter))) = Nothing)
        MyBase.New(bindName, bindSetting, propertyChangeAction, defaultValueChangeActions)
        _ViewIdBindSetting = viewIdBindSetting
    End Sub

    <Browsable(False)>
    Public Overrides Property DefaultValue As List(Of Parameter)
        Get
            ' Both directions are blocked, leaving Parameters as the only way to the stored list.
            Throw New InvalidOperationException()
        End Get
        Set(value As List(Of Parameter))
            Throw New InvalidOperationException()
        End Set
    End Property

    <Browsable(False)>
    Public Overloads Property BindColmun As ColumnDefinition
        Get
            ' No column binding applies to parameters: reads give Nothing and writes are dropped.
            Return Nothing
        End Get
        Set(value As ColumnDefinition)
        End Set
    End Property

    <Browsable(False)>
    Public Overloads Property Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of String))
        Get
            ' Hidden from the grid and throws on any access, so the inherited condition list
            ' cannot be used on this type.
            Throw New InvalidOperationException()
        End Get
        Set(value As ObservableSynchronizedCollection(Of ConditionViewModel(Of String)))
            Throw New InvalidOperationException()
        End Set
    End Property

    <DisplayName("パラメータ")>
    <PropertyOrder(10)>
    Public Property Parameters As List(Of Parameter)
        Get
            ' An empty setting gives a new empty list rather than Nothing; otherwise each read
            ' parses a new list, so changing the returned list does not alter the stored value
            ' until it is assigned back.
            If String.IsNullOrEmpty(BindSetting.DefaultValue) Then
                Return New List(Of Parameter)()
            Else
                Return JsonConvert.DeserializeObject(Of List(Of Parameter))(BindSetting.DefaultValue)
            End If
        End Get
        Set(value As List(Of Parameter))

            ' The operation is added before DefaultValue is overwritten, so it still sees the
            ' previous string; its callback raises Parameters so the grid refreshes when the
            ' change is undone or redone.
            Services.UndoRedoService.AddOperation(New Operation(Of String)(Me.BindSetting, NameOf(BindSetting.DefaultValue), BindSetting.DefaultValue, value.ToString, Sub()
                                                                                                                                                                      RaisePropertyChanged(NameOf(Parameters))
                                                                                                                                                                  End Sub), False)


            BindSetting.DefaultValue = JsonConvert.SerializeObject(value)
            PropertyChangeAction.Invoke()
            RaisePropertyChanged(NameOf(Parameters))
        End Set
    End Property

    ''' <summary>
    ''' Holds the id of the view whose parameter keys seed the editor; this class only reads it.
    ''' </summary>
    Private ReadOnly _ViewIdBindSetting As BindSetting

    Private _OpenParameterSettingCommand As ListenerCommand(Of InteractionMessenger)

    <Browsable(False)>
    Public ReadOnly Property OpenParameterSettingCommand As ListenerCommand(Of InteractionMessenger)
        Get
            If _OpenParameterSettingCommand Is Nothing Then
                _OpenParameterSettingCommand = New ListenerCommand(Of InteractionMessenger)(AddressOf OpenParameterSetting)
            End If
            Return _OpenParameterSettingCommand
        End Get
    End Property

    Private Sub OpenParameterSetting(parameter As InteractionMessenger)
        ' An empty id skips seeding and the window opens with the stored list only; a non-numeric
        ' id makes Integer.Parse throw.
        Dim hasViewId As Boolean = Not String.IsNullOrEmpty(_ViewIdBindSetting.DefaultValue)
        Dim parameterList = New List(Of Parameter)(Me.Parameters)
        If hasViewId Then
            Dim view = Services.ViewDatastoreService.GetView(Integer.Parse(_ViewIdBindSetting.DefaultValue), True)
            If Not IsNothing(view) Then
                ' Example: stored [A] and parameter keys B, A, B across the parts give sorted
                ' distinct [A, B]; only B is missing, so the window opens with [A, B].
                Dim keys = view.ViewParts.SelectMany(Function(vp) vp.UniqueKey).Where(Function(key) key.IsParameter).Select(
                    Function(key) key.Value).OrderBy(Function(name) name).Distinct.ToList()

                For Each key In keys
                    ' The check reads the stored Parameters, not parameterList, but the keys are
                    ' already distinct, so no name is added twice.
                    If IsNothing(Parameters.FirstOrDefault(Function(p) p.Name = key)) Then
                        parameterList.Add(New Parameter() With {.Name = key})
                    End If
                Next
            End If
        End If
        Dim vm = New SettingParametersWindowViewModel()
        vm.Parameters = New ObservableCollection(Of Parameter)(parameterList)
        ' Preselects the first parameter, or nothing when the list is empty.
        vm.SelectedParameter = vm.Parameters.FirstOrDefault
        Dim m = New TransitionMessage(vm, "ParameterSetting")
        parameter.Raise(m)
        ' Runs after Raise returns and writes the window's list back through the Parameters
        ' setter, so even an unchanged list is stored again and recorded for undo.
        Me.Parameters = vm.Parameters.ToList
    End Sub
End Class
