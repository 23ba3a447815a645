' Stand-in for Xceed WPF Toolkit (Extended.Wpf.Toolkit, PropertyGrid and edit boxes; not served by any registry here): only the members GARMETRO uses.
' The PropertyGrid lists and edits the properties of its object in a plain grid of labels and editors.
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>
<Assembly: XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit.PropertyGrid")>

Namespace Xceed.Wpf.Toolkit
    ' A text box that keeps a watermark to show while it is empty.
    Public Class WatermarkTextBox
        Inherits TextBox
        ''' <summary>
        ''' Nothing here draws the watermark. The real control shows it over the box while the text
        ''' is empty.
        ''' </summary>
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
        ''' <summary>
        ''' No code here reads Increment, Minimum or Maximum, so typed text is not held to them. The
        ''' real control has a numeric Value that it keeps in range and steps by Increment.
        ''' </summary>
        Public Property Increment As Double? = 1
        Public Property Minimum As Double? = Double.MinValue
        Public Property Maximum As Double? = Double.MaxValue
    End Class
End Namespace

Namespace Xceed.Wpf.Toolkit.PropertyGrid
    ' Names the properties (by name, or by type) that a definition is for.
    Public Class PropertyDefinition
        Inherits DependencyObject
        Public Shared ReadOnly TargetPropertiesProperty As DependencyProperty = DependencyProperty.Register("TargetProperties", GetType(IList), GetType(PropertyDefinition))
        <ComponentModel.TypeConverter(GetType(TargetPropertiesConverter))>
        Public Property TargetProperties As IList
            Get
                Return CType(GetValue(TargetPropertiesProperty), IList)
            End Get
            Set(value As IList)
                SetValue(TargetPropertiesProperty, value)
            End Set
        End Property
        Public Sub New()
            TargetProperties = New List(Of Object)()
        End Sub
        Friend Function IsFor(descriptor As ComponentModel.PropertyDescriptor) As Boolean
            Return TargetProperties IsNot Nothing AndAlso TargetProperties.Cast(Of Object).Any(
                Function(target) descriptor.Name.Equals(target) OrElse (TypeOf target Is Type AndAlso CType(target, Type).IsAssignableFrom(descriptor.PropertyType)))
        End Function
    End Class

    ' Reads "Width, Height" in XAML as a list of property names.
    Public Class TargetPropertiesConverter
        Inherits ComponentModel.TypeConverter
        Public Overrides Function CanConvertFrom(context As ComponentModel.ITypeDescriptorContext, sourceType As Type) As Boolean
            Return sourceType Is GetType(String)
        End Function
        Public Overrides Function ConvertFrom(context As ComponentModel.ITypeDescriptorContext, culture As Globalization.CultureInfo, value As Object) As Object
            Return value.ToString().Split(","c).Select(Function(name) name.Trim()).ToList()
        End Function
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

    ' One property of the selected object; editors bind to its Value, which reads and writes the
    ' property (text is converted to the property's type) and follows the object's change notices.
    Public Class PropertyItem
        Implements ComponentModel.INotifyPropertyChanged
        Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged
        Public Sub New(instance As Object, descriptor As ComponentModel.PropertyDescriptor)
            Me.Instance = instance
            PropertyDescriptor = descriptor
            Dim notifier = TryCast(instance, ComponentModel.INotifyPropertyChanged)
            If notifier IsNot Nothing Then AddHandler notifier.PropertyChanged, Sub(sender, e)
                                                                                  If String.IsNullOrEmpty(e.PropertyName) OrElse e.PropertyName = descriptor.Name Then RaiseEvent PropertyChanged(Me, New ComponentModel.PropertyChangedEventArgs(NameOf(Value)))
                                                                              End Sub
        End Sub
        Public ReadOnly Property Instance As Object
        Public ReadOnly Property PropertyDescriptor As ComponentModel.PropertyDescriptor
        Public Property Value As Object
            Get
                Return PropertyDescriptor.GetValue(Instance)
            End Get
            Set(value As Object)
                If TypeOf value Is String AndAlso PropertyDescriptor.PropertyType IsNot GetType(String) Then value = PropertyDescriptor.Converter.ConvertFrom(value)
                PropertyDescriptor.SetValue(Instance, value)
            End Set
        End Property
    End Class

    ' Lists the browsable properties of SelectedObject (only those of PropertyDefinitions when
    ' AutoGenerateProperties is False) by PropertyOrder, each with its display name and an editor:
    ' a matching EditorTemplateDefinition, else the type of its Editor attribute, else one by type
    ' (check box, enum choice, a list of the items of a collection, or a text box).
    Public Class PropertyGrid
        Inherits ContentControl
        Public Shared ReadOnly SelectedObjectProperty As DependencyProperty = DependencyProperty.Register("SelectedObject", GetType(Object), GetType(PropertyGrid),
            New PropertyMetadata(Nothing, Sub(d, e) CType(d, PropertyGrid).Refresh()))
        Public Property SelectedObject As Object
            Get
                Return GetValue(SelectedObjectProperty)
            End Get
            Set(value As Object)
                SetValue(SelectedObjectProperty, value)
            End Set
        End Property
        ''' <summary>
        ''' ShowSearchBox, ShowSortOptions, ShowAdvancedOptions, ShowPreview, ShowSummary and
        ''' ShowTitle are stored but never read here, so this grid never shows a search box, sort
        ''' buttons, a title or a summary.
        ''' </summary>
        Public Property ShowSearchBox As Boolean = True
        Public Property AutoGenerateProperties As Boolean = True
        Public Property ShowSortOptions As Boolean = True
        Public Property ShowAdvancedOptions As Boolean
        Public Property ShowPreview As Boolean
        Public Property ShowSummary As Boolean = True
        Public Property ShowTitle As Boolean = True
        Public ReadOnly Property PropertyDefinitions As New PropertyDefinitionCollection()
        Public ReadOnly Property EditorDefinitions As New EditorDefinitionCollection()

        Public Sub New()
            AddHandler Loaded, Sub() Refresh()
        End Sub

        Private Sub Refresh()
            Dim grid As New Grid()
            Content = grid
            If SelectedObject Is Nothing Then Return
            grid.ColumnDefinitions.Add(New ColumnDefinition With {.Width = GridLength.Auto})
            grid.ColumnDefinitions.Add(New ColumnDefinition())
            Dim descriptors = ComponentModel.TypeDescriptor.GetProperties(SelectedObject).Cast(Of ComponentModel.PropertyDescriptor).Where(
                Function(p) p.IsBrowsable AndAlso (AutoGenerateProperties OrElse PropertyDefinitions.Any(Function(d) d.IsFor(p))))
            ' Properties are laid out here in one flat list, while the real grid groups them by
            ' category by default.
            For Each descriptor In descriptors.OrderBy(Function(p) If(CType(p.Attributes(GetType(Attributes.PropertyOrderAttribute)), Attributes.PropertyOrderAttribute)?.Order, 0))
                Dim item As New PropertyItem(SelectedObject, descriptor)
                Dim label As New TextBlock With {.Text = descriptor.DisplayName, .Margin = New Thickness(2)}
                Dim editor = CreateEditor(item)
                Grid.SetRow(label, grid.RowDefinitions.Count)
                Grid.SetRow(editor, grid.RowDefinitions.Count)
                Grid.SetColumn(editor, 1)
                grid.RowDefinitions.Add(New RowDefinition With {.Height = GridLength.Auto})
                grid.Children.Add(label)
                grid.Children.Add(editor)
            Next
        End Sub

        Private Function CreateEditor(item As PropertyItem) As FrameworkElement
            Dim descriptor = item.PropertyDescriptor
            Dim definition = EditorDefinitions.FirstOrDefault(Function(d) d.IsFor(descriptor))
            If definition IsNot Nothing Then Return New ContentControl With {.Content = item, .ContentTemplate = definition.EditingTemplate}
            Dim editorAttribute = CType(descriptor.Attributes(GetType(ComponentModel.EditorAttribute)), ComponentModel.EditorAttribute)
            If editorAttribute IsNot Nothing Then Return CType(Activator.CreateInstance(System.Type.GetType(editorAttribute.EditorTypeName)), Editors.ITypeEditor).ResolveEditor(item)
            Dim type = descriptor.PropertyType
            Dim editor As FrameworkElement
            If type Is GetType(Boolean) Then
                editor = New CheckBox()
            ElseIf type.IsEnum Then
                editor = New ComboBox()
            ElseIf GetType(IEnumerable).IsAssignableFrom(type) AndAlso type IsNot GetType(String) Then
                ' Each item of a collection gets a grid of its own.
                Dim factory As New FrameworkElementFactory(GetType(PropertyGrid))
                ' The real grid edits a collection through a collection editor dialog, not through
                ' nested grids.
                factory.SetBinding(SelectedObjectProperty, New Data.Binding())
                Dim list As New ItemsControl With {.ItemTemplate = New DataTemplate With {.VisualTree = factory}, .DataContext = item}
                list.SetBinding(ItemsControl.ItemsSourceProperty, NameOf(PropertyItem.Value))
                Return list
            Else
                ' Numbers get a plain text box here, while the real grid gives numeric types an
                ' up-down control. A property with an ItemsSource attribute also gets a text box
                ' here unless its Editor attribute makes a combo box, while the real grid shows a
                ' combo box of those items.
                editor = New TextBox With {.IsReadOnly = descriptor.IsReadOnly}
            End If
            Return Editors.TypeEditorBase.Bind(editor, item)
        End Function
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
    ' Makes the control that edits one property, bound to its item's Value.
    Public Interface ITypeEditor
        Function ResolveEditor(propertyItem As PropertyItem) As FrameworkElement
    End Interface

    Public MustInherit Class TypeEditorBase
        ' Binds the editor's value to the item: a check box's IsChecked, a combo box's choice (the
        ' items of the property's ItemsSource attribute, else the values of its enum), a text box's Text.
        Friend Shared Function Bind(editor As FrameworkElement, item As PropertyItem) As FrameworkElement
            editor.DataContext = item
            Dim value As New Data.Binding(NameOf(PropertyItem.Value)) With {.Mode = Data.BindingMode.TwoWay}
            Dim combo = TryCast(editor, ComboBox)
            If TypeOf editor Is CheckBox Then
                editor.SetBinding(CheckBox.IsCheckedProperty, value)
            ElseIf combo IsNot Nothing Then
                Dim source = CType(item.PropertyDescriptor.Attributes(GetType(Attributes.ItemsSourceAttribute)), Attributes.ItemsSourceAttribute)
                If source IsNot Nothing Then
                    combo.ItemsSource = CType(Activator.CreateInstance(source.Type), Attributes.IItemsSource).GetValues()
                    combo.DisplayMemberPath = NameOf(Attributes.Item.DisplayName)
                    combo.SelectedValuePath = NameOf(Attributes.Item.Value)
                    combo.SetBinding(Primitives.Selector.SelectedValueProperty, value)
                Else
                    If item.PropertyDescriptor.PropertyType.IsEnum Then combo.ItemsSource = [Enum].GetValues(item.PropertyDescriptor.PropertyType)
                    combo.SetBinding(Primitives.Selector.SelectedItemProperty, value)
                End If
            Else
                editor.SetBinding(TextBox.TextProperty, value)
            End If
            Return editor
        End Function
    End Class

    Public MustInherit Class TypeEditor(Of T As {FrameworkElement, New})
        Inherits TypeEditorBase
        Implements ITypeEditor
        Protected Overridable Function CreateEditor() As T
            Return New T()
        End Function
        Public Function ResolveEditor(propertyItem As PropertyItem) As FrameworkElement Implements ITypeEditor.ResolveEditor
            Return Bind(CreateEditor(), propertyItem)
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
