' Adapts two BindSettings to the same bind-setting interface as the other setting view models: one
' holds the auto-scroll update interval and the other the rows skipped per scroll. A property grid
' edits both as nullable integers. Each value is stored as a string in its setting's DefaultValue,
' recorded with UndoRedoService and reported through the stored property-change action. The
' interface's column, condition and resource members carry no data here: they return Nothing or do
' nothing.
Imports Livet
Imports GARMETRO.Models
Imports System.ComponentModel
Imports GARMETRO.Attribute
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels
    Public Class AutoScrollBindSetting
        Inherits ViewModelBase
        Implements IBindSettingViewModel

        Public Sub New(bindName As String, intervalBindSetting As BindSetting, rowCountBindSetting As BindSetting, propertyChangeAction As Action)
            _BindName = bindName
            _AutoScrollIntervalBindSetting = intervalBindSetting
            _AutoScrollRowCountBindSetting = rowCountBindSetting
            ' This action is invoked after every write to either setting, so it is expected to be
            ' non-Nothing.
            _PropertyChangedAction = propertyChangeAction
        End Sub

#Region "Bind Property"
        Public ReadOnly Property BindSetting As BindSetting Implements IBindSettingViewModel.BindSetting
            Get
                ' No single BindSetting backs this view model, so the interface member returns
                ' Nothing, and callers of IBindSettingViewModel.BindSetting get Nothing here.
                Return Nothing
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property BindName As String
            Get
                Return _BindName
            End Get
        End Property

        <LocalizedDisplayName("AutoScrollUpdateInterval")>
        <PropertyOrder(1)>
        Public Property UpdateInterval As Integer?
            Get
                ' The interval is read back from its setting's string through TConverter on every
                ' access; nothing is cached.
                Return TConverter.ChangeType(Of Integer?)(_AutoScrollIntervalBindSetting.DefaultValue)
            End Get
            Set(value As Integer?)
                ' The old string is captured before the assignment below, so the undo step can
                ' restore it. The callback raises UpdateInterval again on undo or redo.
                Services.UndoRedoService.AddOperation(
                    New Operation(Of String)(
                        _AutoScrollIntervalBindSetting,
                        NameOf(UpdateInterval),
                        _AutoScrollIntervalBindSetting.DefaultValue,
                        value.ToString(),
                        Sub() RaisePropertyChanged(NameOf(UpdateInterval))), False)

                _AutoScrollIntervalBindSetting.DefaultValue = value.ToString()
                _PropertyChangedAction.Invoke()
                RaisePropertyChanged(NameOf(UpdateInterval))
            End Set
        End Property
        <LocalizedDisplayName("AutoScrollRowSkipCount")>
        <PropertyOrder(2)>
        Public Property SkipRowCount As Integer?
            Get
                Return TConverter.ChangeType(Of Integer?)(_AutoScrollRowCountBindSetting.DefaultValue)
            End Get
            Set(value As Integer?)
                ' This follows the same pattern as UpdateInterval, applied to the row-count
                ' setting.
                Services.UndoRedoService.AddOperation(
                    New Operation(Of String)(
                        _AutoScrollRowCountBindSetting,
                        NameOf(SkipRowCount),
                        _AutoScrollRowCountBindSetting.DefaultValue,
                        value.ToString(),
                        Sub() RaisePropertyChanged(NameOf(SkipRowCount))), False)

                _AutoScrollRowCountBindSetting.DefaultValue = value.ToString()
                _PropertyChangedAction.Invoke()
                RaisePropertyChanged(NameOf(SkipRowCount))
            End Set
        End Property


        <Browsable(False)>
        Public ReadOnly Property BindColmun As ColumnDefinition
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' The interface's BindColmun is read-write, so it is implemented privately: the getter
        ''' returns Nothing and the setter discards the value. The public read-only BindColmun is
        ''' the one the grid would see, and it is hidden.
        ''' </summary>
        Private Property IBindSettingViewModel_BindColmun As ColumnDefinition Implements IBindSettingViewModel.BindColmun
            Get
                Return Nothing
            End Get
            Set
            End Set
        End Property
        Public ReadOnly Property SettingColumn As List(Of ColumnDefinition) Implements IBindSettingViewModel.SettingColumn
            Get
                Return Nothing
            End Get
        End Property
        <Browsable(False)>
        Public ReadOnly Property Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of String))
            Get
                Return Nothing
            End Get
        End Property
        ''' <summary>
        ''' ResetBindColumn and SetResource are no-ops because this setting has no bound column and
        ''' no column list.
        ''' </summary>
        Public Sub ResetBindColumn() Implements IBindSettingViewModel.ResetBindColumn
        End Sub

        Public Sub SetResource(resource As Resource) Implements IBindSettingViewModel.SetResource
        End Sub

        Private _AutoScrollIntervalBindSetting As BindSetting
        Private _AutoScrollRowCountBindSetting As BindSetting
        Private _PropertyChangedAction As Action
        Private _BindName As String
        Private _Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of String))
#End Region

    End Class
End Namespace
