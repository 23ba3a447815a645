' Builds the Extended WPF Toolkit property-grid combo box for enum properties, then replaces its
' item template so each item is shown as text produced by LocalizedEnumConverter(Of TEnum).
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports GARMETRO.Data
Imports Xceed.Wpf.Toolkit.PropertyGrid.Editors

Namespace Editor
    Public Class LocalizedEnumComboBoxEditor(Of TEnum)
        Inherits EnumComboBoxEditor

        Protected Overrides Function CreateEditor() As ComboBox
            Dim Editor As ComboBox = MyBase.CreateEditor()

            ' TextBlockのTextプロパティに
            ' LocalizedEnumConverterで変換するバインディングを設定します。
            Dim Factory As New FrameworkElementFactory(GetType(TextBlock))
            ' Binding path "." binds to the whole item, so the converter receives each enum value
            ' itself.
            Factory.SetValue(TextBlock.TextProperty, New Binding(".") With {.Converter = New LocalizedEnumConverter(Of TEnum)})

            Dim Template As New DataTemplate With {.VisualTree = Factory}

            Editor.ItemTemplate = Template
            Return Editor
        End Function
    End Class
End Namespace
