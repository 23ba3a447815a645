' Base class for column property view models. It holds the shared
' Models.ViewContentsColumnProperty and the owner's change callback, and subclasses build their
' grid properties on both. The column name, key flag and sample data pass through the model's
' ColumnDefinition and are hidden from the grid. Each setter writes the model, runs the callback,
' then raises PropertyChanged.
Imports System.ComponentModel
Imports Livet

Public MustInherit Class ViewContentsColumnPropertyViewModel
    Inherits ViewModelBase

    Public Sub New(viewContentsColumnProperty As Models.ViewContentsColumnProperty, propertyChangeAction As Action)
        Me._ViewContentsColumnProperty = viewContentsColumnProperty
        ' The callback is invoked without a check in every setter, so it must be set before any
        ' property is written.
        Me.PropertyChangeAction = propertyChangeAction
    End Sub


#Region "PropertyChangeAction 通知プロパティ"
    Private _PropertyChangeAction As Action
    Protected Property PropertyChangeAction As Action
        Get
            Return _PropertyChangeAction
        End Get
        Set
            _PropertyChangeAction = Value
        End Set
    End Property

#End Region

#Region "ColumnName 通知プロパティ"
    ''' <summary>
    ''' Protected, so subclasses read and write the same model object that is shared with the
    ''' owner's list.
    ''' </summary>
    Protected _ViewContentsColumnProperty As Models.ViewContentsColumnProperty
    <Browsable(False)>
    Public Property ColumnName As String
        Get
            ' The model must have a ColumnDefinition; the getter and setter both read it without a
            ' check.
            Return _ViewContentsColumnProperty.ColumnDefinition.ColumnName
        End Get
        Set
            _ViewContentsColumnProperty.ColumnDefinition.ColumnName = Value
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property
#End Region

#Region "Key 通知プロパティ"
    <Browsable(False)>
    Public Property Key As Boolean
        Get
            Return _ViewContentsColumnProperty.ColumnDefinition.Key
        End Get
        Set
            _ViewContentsColumnProperty.ColumnDefinition.Key = Value
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property
#End Region

#Region "SampleData 通知プロパティ"
    <Browsable(False)>
    Public Property SampleData As String
        Get
            Return _ViewContentsColumnProperty.ColumnDefinition.SampleData
        End Get
        Set
            _ViewContentsColumnProperty.ColumnDefinition.SampleData = Value
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property
#End Region
End Class
