' Stand-in for Xceed WPF Toolkit (Extended.Wpf.Toolkit, PropertyGrid and edit boxes; not served by any registry here): only the members GARMETRO uses.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>
<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit.PropertyGrid")>

Namespace Xceed.Wpf.Toolkit
    ' A text box that keeps a watermark to show while it is empty.
    Public Class WatermarkTextBox
        Inherits TextBox
        Public Shared ReadOnly WatermarkProperty As DependencyProperty = DependencyProperty.Register("Watermark", GetType(Object), GetType(WatermarkTextBox))
        Public Shared ReadOnly WatermarkTemplateProperty As DependencyProperty = DependencyProperty.Register("WatermarkTemplate", GetType(DataTemplate), GetType(WatermarkTextBox))
        Public Property Watermark As Object
            Get
                Return GetValue(WatermarkProperty)
            End Get
            Set(value As Object)
                SetValue(WatermarkProperty, value)
            End Set
        End Property
        Public Property WatermarkTemplate As DataTemplate
            Get
                Return CType(GetValue(WatermarkTemplateProperty), DataTemplate)
            End Get
            Set(value As DataTemplate)
                SetValue(WatermarkTemplateProperty, value)
            End Set
        End Property
    End Class

    ' A text box for a number, kept between Minimum and Maximum.
    Public Class DoubleUpDown
        Inherits TextBox
        Public Property Increment As Double? = 1
        Public Property Minimum As Double? = Double.MinValue
        Public Property Maximum As Double? = Double.MaxValue
    End Class
End Namespace

Namespace Xceed.Wpf.Toolkit.PropertyGrid
    Public Class PropertyDefinition
        Inherits DependencyObject
        Public Shared ReadOnly TargetPropertiesProperty As DependencyProperty = DependencyProperty.Register("TargetProperties", GetType(IList), GetType(PropertyDefinition))
        Public Property TargetProperties As IList
            Get
                Return CType(GetValue(TargetPropertiesProperty), IList)
            End Get
            Set(value As IList)
                SetValue(TargetPropertiesProperty, value)
            End Set
        End Property
    End Class

    Public Class EditorTemplateDefinition
        Inherits PropertyDefinition
        Public Property EditingTemplate As DataTemplate
    End Class

    Public Class PropertyDefinitionCollection
        Inherits ObservableCollection(Of PropertyDefinition)
    End Class

    Public Class EditorDefinitionCollection
        Inherits ObservableCollection(Of EditorTemplateDefinition)
    End Class

    ' Holds the object to edit and the display options; it shows the object as its content.
    Public Class PropertyGrid
        Inherits ContentControl
        Public Shared ReadOnly SelectedObjectProperty As DependencyProperty = DependencyProperty.Register("SelectedObject", GetType(Object), GetType(PropertyGrid),
            New PropertyMetadata(Nothing, Sub(d, e) CType(d, PropertyGrid).Content = e.NewValue))
        Public Property SelectedObject As Object
            Get
                Return GetValue(SelectedObjectProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedObjectProperty, value)
            End Set
        End Property
        Public Property ShowSearchBox As Boolean = True
        Public Property AutoGenerateProperties As Boolean = True
        Public Property ShowSortOptions As Boolean = True
        Public Property ShowAdvancedOptions As Boolean
        Public Property ShowPreview As Boolean
        Public Property ShowSummary As Boolean = True
        Public Property ShowTitle As Boolean = True
        Public ReadOnly Property PropertyDefinitions As New PropertyDefinitionCollection()
        Public ReadOnly Property EditorDefinitions As New EditorDefinitionCollection()
    End Class
End Namespace

Namespace Xceed.Wpf.Toolkit.PropertyGrid.Attributes
    <AttributeUsage(AttributeTargets.Property)>
    Public Class PropertyOrderAttribute
        Inherits Attribute
        Public Sub New(order As Integer)
            Me.Order = order
        End Sub
        Public ReadOnly Property Order As Integer
    End Class

    <AttributeUsage(AttributeTargets.Property)>
    Public Class ItemsSourceAttribute
        Inherits Attribute
        Public Sub New(type As Type)
            Me.Type = type
        End Sub
        Public ReadOnly Property Type As Type
    End Class

    Public Class Item
        Public Property DisplayName As String
        Public Property Value As Object
    End Class

    Public Class ItemCollection
        Inherits List(Of Item)
        Public Overloads Sub Add(value As Object)
            Add(value, If(value Is Nothing, Nothing, value.ToString()))
        End Sub
        Public Overloads Sub Add(value As Object, displayName As String)
            MyBase.Add(New Item With {.Value = value, .DisplayName = displayName})
        End Sub
    End Class

    Public Interface IItemsSource
        Function GetValues() As ItemCollection
    End Interface
End Namespace

Namespace Xceed.Wpf.Toolkit.PropertyGrid.Editors
    ' Makes the control that edits one property.
    Public MustInherit Class TypeEditor(Of T As {FrameworkElement, New})
        Protected Overridable Function CreateEditor() As T
            Return New T()
        End Function
        Public Function ResolveEditor() As FrameworkElement
            Return CreateEditor()
        End Function
    End Class

    Public Class TextBoxEditor
        Inherits TypeEditor(Of WatermarkTextBox)
    End Class

    Public Class DoubleUpDownEditor
        Inherits TypeEditor(Of DoubleUpDown)
    End Class

    Public Class ComboBoxEditor
        Inherits TypeEditor(Of ComboBox)
    End Class

    Public Class EnumComboBoxEditor
        Inherits ComboBoxEditor
    End Class
End Namespace
