' Holds the editable parameter list for the parameter settings window, with commands to append a
' blank parameter or remove the selected one. Parameters is created on first read, so bindings and
' commands never see Nothing, and assigning a new collection notifies the view. The
' IBindSettingViewModel members do nothing here: the two methods are empty and every property
' returns Nothing.
Imports System.Windows.Documents
Imports Models
Imports GARMETRO.ViewModels
Imports System.Collections.ObjectModel

Public Class SettingParametersWindowViewModel
    Inherits ViewModelBase
    Implements GARMETRO.ViewModels.IBindSettingViewModel
#Region "メンバ"

    Private _Parameters As ObservableCollection(Of Parameter)
    Public Property Parameters As ObservableCollection(Of Parameter)
        Get
            ' The first read allocates an empty collection without raising a change notification.
            If IsNothing(Me._Parameters) Then
                Me._Parameters = New ObservableCollection(Of Parameter)
            End If
            Return Me._Parameters
        End Get
        Set(value As ObservableCollection(Of Parameter))
            Me._Parameters = value
            Me.RaisePropertyChanged(NameOf(Me.Parameters))
        End Set
    End Property

    Private _SelectedParameter As Parameter

    Public Property SelectedParameter As Parameter
        Get
            Return _SelectedParameter
        End Get
        Set(value As Parameter)
            _SelectedParameter = value
            Me.RaisePropertyChanged(NameOf(Me.SelectedParameter))
        End Set
    End Property

    ''' <summary>
    ''' Appends a Parameter with default values at the end of the list.
    ''' </summary>
    Private Sub AddParameter()
        Me.Parameters.Add(New Parameter())
    End Sub

    Private _AddParameterCommand As Livet.Commands.ViewModelCommand
    Public ReadOnly Property AddParameterCommand As Livet.Commands.ViewModelCommand
        Get
            ' Both commands are created on first read and cached, so bindings share one instance.
            If Me._AddParameterCommand Is Nothing Then
                Me._AddParameterCommand = New Livet.Commands.ViewModelCommand(AddressOf AddParameter)

            End If
            Return Me._AddParameterCommand

        End Get
    End Property

    Private _RemoveParameterCommand As Livet.Commands.ViewModelCommand
    Public ReadOnly Property RemoveParameterCommand As Livet.Commands.ViewModelCommand
        Get
            If Me._RemoveParameterCommand Is Nothing Then
                Me._RemoveParameterCommand = New Livet.Commands.ViewModelCommand(AddressOf RemoveParameter)
            End If
            Return Me._RemoveParameterCommand

        End Get
    End Property

    ''' <summary>
    ''' Removing Nothing or an item not in the list leaves the list unchanged, and SelectedParameter
    ''' keeps pointing at the removed item.
    ''' </summary>
    Private Sub RemoveParameter()
        Me.Parameters.Remove(Me.SelectedParameter)
    End Sub

    Public Sub ResetBindColumn() Implements IBindSettingViewModel.ResetBindColumn

    End Sub

    Public Sub SetResource(resource As Resource) Implements IBindSettingViewModel.SetResource

    End Sub

    Public ReadOnly Property BindSetting As BindSetting Implements IBindSettingViewModel.BindSetting
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The setter discards the value, so reading this property gives Nothing.
    ''' </summary>
    Public Property BindColmun As ColumnDefinition Implements IBindSettingViewModel.BindColmun
        Get
            Return Nothing
        End Get
        Set(value As ColumnDefinition)

        End Set
    End Property

    Public ReadOnly Property SettingColumn As List(Of ColumnDefinition) Implements IBindSettingViewModel.SettingColumn
        Get
            Return Nothing

        End Get
    End Property
#End Region

End Class
