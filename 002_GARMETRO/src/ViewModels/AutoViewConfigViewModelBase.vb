' Adapts an auto-view configuration model for an Xceed property grid: the model itself is hidden,
' and its view, display order, cycle flag and refresh cycle appear in that order under localized
' names. Each editable setter writes straight to the model, calls the callback given at
' construction, then raises change notification, so the owner hears of every edit.
Imports Models
Imports System.ComponentModel
Imports Livet.Messaging
Imports Livet.Commands
Imports System.Windows.Controls

Namespace ViewModels
Public Class AutoViewConfigViewModelBase
    Inherits ViewModelBase

    ''' <summary>
    ''' Runs on every set of an editable property, even when the value is unchanged.
    ''' </summary>
    Protected Property PropertyChangeAction As Action
    Public Sub New(AutoViewConfig As AutoViewConfig, propertyChangeAction As Action)
        Me.AutoViewConfig = AutoViewConfig
        Me.PropertyChangeAction = propertyChangeAction
    End Sub

    Private _AutoViewConfig As Models.AutoViewConfig
    <Browsable(False)>
    Public Property AutoViewConfig As Models.AutoViewConfig
        Set(value As Models.AutoViewConfig)
            _AutoViewConfig = value
            Me.RaisePropertyChanged(NameOf(Me.AutoViewConfig))
        End Set
        Get
            Return _AutoViewConfig
        End Get
    End Property


    ''' <summary>
    ''' Read-only, so the grid shows the view but offers no way to change it here.
    ''' </summary>
    <Attribute.LocalizedDisplayName("View")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(1)>
    Public ReadOnly Property View As View
        Get
            Return AutoViewConfig.View
        End Get
    End Property

    <Attribute.LocalizedDisplayName("DisplayOrder")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(2)>
    Public Property DisplayOrder As Integer
        Get
            Return AutoViewConfig.DisplayOrder
        End Get
        Set(value As Integer)
            ' No range check: any integer, zero or negative included, is stored as given, and the
            ' callback sees the new value because it runs after the write.
            AutoViewConfig.DisplayOrder = value
            PropertyChangeAction.Invoke()
            Me.RaisePropertyChanged(NameOf(Me.DisplayOrder))
        End Set
    End Property


    <Attribute.LocalizedDisplayName("IsCycleDisplay")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(3)>
    Public Property IsCycleDisplay As Boolean
        Get
            Return AutoViewConfig.IsCycleDisplay
        End Get
        Set(value As Boolean)
            AutoViewConfig.IsCycleDisplay = value
            PropertyChangeAction.Invoke()
            Me.RaisePropertyChanged(NameOf(Me.IsCycleDisplay))
        End Set
    End Property


    <Attribute.LocalizedDisplayName("RefreshCycle")>
    <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(4)>
    Public Property RefreshCycle As Integer
        Get
            Return AutoViewConfig.RefreshCycle
        End Get
        Set(value As Integer)
            AutoViewConfig.RefreshCycle = value
            PropertyChangeAction.Invoke()
            Me.RaisePropertyChanged(NameOf(Me.RefreshCycle))
        End Set
    End Property


End Class
End Namespace
