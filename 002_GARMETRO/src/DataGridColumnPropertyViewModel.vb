' Exposes one data grid column's header text, text alignment, display format and visibility to the
' property grid. Each property reads and writes the shared Models.ViewContentsColumnProperty held
' by the base class. Each setter updates the model, runs the change callback from the owner, and
' then raises PropertyChanged, so the owner hears about the change before bound views do.
Imports System.ComponentModel
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports System.Windows

Public Class DataGridColumnPropertyViewModel
    Inherits ViewContentsColumnPropertyViewModel
    Public Sub New(dataGridColumnProperty As Models.ViewContentsColumnProperty, propertyChangeAction As Action)
        MyBase.New(dataGridColumnProperty, propertyChangeAction)
    End Sub

#Region "HeaderName 通知プロパティ"
    <Attribute.LocalizedDisplayName("HeaderName")>
    <PropertyOrderAttribute(1)>
    Public Property HeaderName As String
        Get
            ' Writes go straight to the model, so the new header is kept even if the dialog is
            ' closed without confirming.
            Return _ViewContentsColumnProperty.HeaderName
        End Get
        Set
            _ViewContentsColumnProperty.HeaderName = Value
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property

#End Region

#Region "TextAlignment 通知プロパティ"
    ''' <summary>
    ''' The grid label says TextAlignment while the property is HorizontalAlignment; it has order 1,
    ''' the same as HeaderName.
    ''' </summary>
    <Attribute.LocalizedDisplayName("TextAlignment")>
    <PropertyOrderAttribute(1)>
    Public Property HorizontalAlignment As TextAlignment
        Get
            Return _ViewContentsColumnProperty.HorizontalAlignment
        End Get
        Set
            _ViewContentsColumnProperty.HorizontalAlignment = Value
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property

#End Region

#Region "DisplayFormat"
    ''' <summary>
    ''' The editor is a combo box over the Models.DisplayFormat values, with their display text
    ''' looked up through localization.
    ''' </summary>
    <Attribute.LocalizedDisplayName("DisplayFormat")>
    <PropertyOrderAttribute(2)>
    <Editor(GetType(Editor.LocalizedEnumComboBoxEditor(Of Models.DisplayFormat)), GetType(Editor.LocalizedEnumComboBoxEditor(Of Models.DisplayFormat)))>
    Public Property DisplayFormat As Models.DisplayFormat
        Get
            Return _ViewContentsColumnProperty.DisplayFormat
        End Get
        Set
            _ViewContentsColumnProperty.DisplayFormat = Value
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property
#End Region

#Region "Visibility 通知プロパティ"
    ''' <summary>
    ''' Visibility is stored as a Boolean on the model, not as a WPF Visibility value.
    ''' </summary>
    <Attribute.LocalizedDisplayName("Visibility")>
    <PropertyOrderAttribute(3)>
    Public Property IsVisible As Boolean
        Get
            Return _ViewContentsColumnProperty.IsVisible
        End Get
        Set
            _ViewContentsColumnProperty.IsVisible = Value
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property
#End Region

End Class
