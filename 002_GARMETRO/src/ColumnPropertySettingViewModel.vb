' Builds and caches the list of per-column settings shown in the column property dialog, choosing
' data grid or chart axis view models by the view contents type. On first read of ColumnProperties
' it brings the model's column properties into line with SettingColumn. Axes that lack a colour
' then get one from a blue palette. ResetBindColumn and SetResource clear the cache so the next
' read rebuilds it. The inherited default value and condition members are hidden from the grid and
' throw, because this setting has neither.
Imports Models
Imports Livet
Imports System.ComponentModel
Imports Livet.Messaging
Imports System.Windows.Media
Imports Livet.Commands
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports GARMETRO.ViewModels
Public Class ColumnPropertySettingViewModel
    Inherits BindSettingViewModel(Of String)

    Private _ViewContents As ViewContents
    Private _ViewContentsColumnProperty As List(Of ViewContentsColumnProperty)
    Public Sub New(bindName As String, viewContents As ViewContents, propertyChangeAction As Action, Optional defaultValueChangeActions As List(Of Action(Of String)) = Nothing)
        MyBase.New(bindName, New BindSetting(), propertyChangeAction, defaultValueChangeActions)
        _ViewContents = viewContents
        ' When the model has no list, it is given a new empty one, so that added columns reach it.
        If IsNothing(viewContents.ViewContentsColumnProperties) Then viewContents.ViewContentsColumnProperties = New List(Of ViewContentsColumnProperty)
        _ViewContentsColumnProperty = viewContents.ViewContentsColumnProperties
    End Sub

#Region "ColumnProperties 通知プロパティ"
    Private _ColumnProperties As ObservableSynchronizedCollection(Of ViewContentsColumnPropertyViewModel)
    <Attribute.LocalizedDisplayName("Settings")>
    <PropertyOrderAttribute(1)>
    Public Property ColumnProperties As ObservableSynchronizedCollection(Of ViewContentsColumnPropertyViewModel)
        Get
            If IsNothing(_ColumnProperties) Then

                ' Drops properties with no column definition, or whose definition ID is not in
                ' SettingColumn. For example, with setting IDs {1,2}, properties with IDs 1 and 3
                ' and one without a definition leave only ID 1.
                _ViewContents.ViewContentsColumnProperties.RemoveAll(Function(p) If(Not IsNothing(p.ColumnDefinition), Not SettingColumn.Any(Function(colDef) colDef.ID = p.ColumnDefinition.ID), True))
                For Each col In SettingColumn
                    ' Matching here is by ColumnName, while the removal above matches by ID.
                    If Not _ViewContentsColumnProperty.Any(Function(p) p.ColumnDefinition.ColumnName = col.ColumnName) Then
                        _ViewContents.AddViewContentsColumnProperty(col)
                    End If
                Next
                ' Select is deferred, so every enumeration below builds fresh view models. Colours
                ' set by ConfigureChartAxisColor still last, because the Background setter writes
                ' to the shared model objects, and the collection built afterwards reads from
                ' them.
                Dim columns = _ViewContentsColumnProperty.Select(Function(col) As ViewContentsColumnPropertyViewModel
                                                                     ' A DataGrid view gets data grid column models;
                                                                     ' every other type gets chart axis models.
                                                                     If _ViewContents.ViewContentsType = Models.ViewContents.ViewContentsTypes.DataGrid Then
                                                                         Return New DataGridColumnPropertyViewModel(col, PropertyChangeAction)
                                                                     Else
                                                                         Return New ChartAxisColumnPropertyViewModel(col, PropertyChangeAction)
                                                                     End If
                                                                 End Function)

                If columns.OfType(Of ChartAxisColumnPropertyViewModel).Any() Then
                    ConfigureChartAxisColor(columns.OfType(Of ChartAxisColumnPropertyViewModel))
                End If
                _ColumnProperties = New ObservableSynchronizedCollection(Of ViewContentsColumnPropertyViewModel)(columns)
                ' Assigned to the field directly, so no PropertyChanged is raised for
                ' SelectedColumn here.
                _SelectedColumn = _ColumnProperties.FirstOrDefault()
            End If
            Return _ColumnProperties
        End Get
        Set
            _ColumnProperties = Value
        End Set
    End Property

#End Region

#Region "SelectedColumn 通知プロパティ"
    Private _SelectedColumn As ViewContentsColumnPropertyViewModel
    <Browsable(False)>
    Public Property SelectedColumn As ViewContentsColumnPropertyViewModel
        Get
            Return _SelectedColumn
        End Get
        Set
            _SelectedColumn = Value
            RaisePropertyChanged()
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Clearing the cache makes the next read of ColumnProperties rebuild it; the BindColmun setter
    ''' discards the value.
    ''' </summary>
    Public Overrides Sub ResetBindColumn()
        BindColmun = Nothing
        ColumnProperties = Nothing
    End Sub
#Region "OpenColumnPropertyCommand 通知プロパティ"
    Private _OpenColumnPropertyCommand As ListenerCommand(Of InteractionMessenger)
    <Browsable(False)>
    Public ReadOnly Property OpenColumnPropertyCommand() As ListenerCommand(Of InteractionMessenger)
        Get
            If _OpenColumnPropertyCommand Is Nothing Then
                _OpenColumnPropertyCommand = New ListenerCommand(Of InteractionMessenger)(AddressOf OpenColumnProperty)
            End If
            Return _OpenColumnPropertyCommand
        End Get
    End Property

    ''' <summary>
    ''' The base class applies the new resource first. The cache is then cleared, and both
    ''' properties are announced, so bound views read again and the list is rebuilt against the new
    ''' columns.
    ''' </summary>
    Public Overrides Sub SetResource(resource As Resource)
        MyBase.SetResource(resource)
        ColumnProperties = Nothing
        RaisePropertyChanged(NameOf(ColumnProperties))
        RaisePropertyChanged(NameOf(SettingColumn))
    End Sub
    Private Sub OpenColumnProperty(parameter As InteractionMessenger)
        ' Sends this view model under the message key "ColumnPropertySetting", which the view uses
        ' to open the dialog.
        Dim ch = New TransitionMessage(Me, "ColumnPropertySetting")
        parameter.Raise(ch)
    End Sub
#End Region


    Private Sub ConfigureChartAxisColor(chartAxisColumnProperties As IEnumerable(Of ChartAxisColumnPropertyViewModel))
        ' If even one axis is Transparent, every axis is recoloured, not only the unset ones. For
        ' example, with 3 axes of which one is unset, all 3 take palette entries 0, 1 and 2. When
        ' all axes are already coloured, nothing changes.
        If Not chartAxisColumnProperties.All(Function(c) Not c.Background = Colors.Transparent) Then
            Dim count As Integer = chartAxisColumnProperties.Count
            ' Asks the palette for exactly as many colours as there are axes, so each position
            ' index has an entry.
            Dim paletteColors = Models.ColorPalettes.GetColors("cb-Blues", count)
            For Each item In chartAxisColumnProperties.Select(Function(ColumnProperty, Index) New With {.ColumnProperty = ColumnProperty, .Index = Index})
                item.ColumnProperty.Background = paletteColors(item.Index)
            Next
        End If
    End Sub

#Region "DefaultValue プロパティ"
    <Browsable(False)>
    Public Overrides Property DefaultValue As String
        Get
            ' Hidden from the grid; this setting has no default value, so any access throws.
            Throw New InvalidOperationException
        End Get
        Set
            Throw New InvalidOperationException
        End Set
    End Property
#End Region

#Region "BindColmun プロパティ"
    <Browsable(False)>
    Public Property BindColmun As Models.ColumnDefinition
        Get
            ' Always reads as Nothing and ignores writes.
            Return Nothing
        End Get
        Set
        End Set
    End Property
#End Region

#Region "Conditions 通知プロパティ"
    <Browsable(False)>
    Public Property Conditions As ObservableSynchronizedCollection(Of ConditionViewModel(Of String))
        Get
            ' Hidden from the grid; this setting has no conditions, so any access throws.
            Throw New InvalidOperationException
        End Get
        Set
            Throw New InvalidOperationException
        End Set
    End Property

#End Region

End Class
