' Wraps one ColumnDefinition so a property grid can edit its column name, key flag and sample
' data, with localized captions in a fixed order. Each setter writes straight through to the
' wrapped definition, then calls the action supplied by the owner and raises its own change
' notice, so the owner hears of every edit.
Imports System.ComponentModel
Imports GARMETRO.Attribute
Imports GARMETRO.Models
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Namespace ViewModels
	Public Class ColumnViewModelBase
		Inherits ViewModelBase

		'''<summary>呼び出し元のプロパティ変更アクション</summary>
		Protected Property PropertyChangeAction As Action

		''' <summary>
		''' The action is invoked on every setter call, even when the value does not change, so it
		''' must not be Nothing.
		''' </summary>
		Sub New(columnDefinition As ColumnDefinition, propertyChangeAction As Action)
			Me.ColumnDefinition = columnDefinition
			Me.PropertyChangeAction = propertyChangeAction
		End Sub

		''' <summary>
		''' Hidden from the property grid, so only the three forwarding properties below appear as
		''' rows.
		''' </summary>
		<Browsable(False)>
		Public Property ColumnDefinition As ColumnDefinition
			Get
				Return Me._ColumnDefinition
			End Get
			Set(value As ColumnDefinition)
				Me._ColumnDefinition = value
				RaisePropertyChanged()
			End Set
		End Property

		<LocalizedDisplayName(NameOf(My.Resources.ColumnName))>
		<PropertyOrder(1)>
		Public Property ColumnName As String
			Get
				Return Me.ColumnDefinition.ColumnName
			End Get
			Set(value As String)
				Me.ColumnDefinition.ColumnName = value
				Me.PropertyChangeAction.Invoke()
				RaisePropertyChanged()
			End Set
		End Property

		<LocalizedDisplayName(NameOf(My.Resources.Key))>
		<PropertyOrder(2)>
		Public Property Key As Boolean
			Get
				Return Me.ColumnDefinition.Key
			End Get
			Set(value As Boolean)
				Me.ColumnDefinition.Key = value
				Me.PropertyChangeAction.Invoke()
				RaisePropertyChanged()
			End Set
		End Property

		<LocalizedDisplayName(NameOf(My.Resources.SampleData))>
		<PropertyOrder(3)>
		Public Property SampleData As String
			Get
				Return Me.ColumnDefinition.SampleData
			End Get
			Set(value As String)
				Me.ColumnDefinition.SampleData = value
				Me.PropertyChangeAction.Invoke()
				RaisePropertyChanged()
			End Set
		End Property

#Region "Field"
		Private _ColumnDefinition As ColumnDefinition
#End Region
	End Class
End Namespace
