' Lets a property grid edit one text element held in a Models.Contents object, with every edit
' undoable. Each setter follows the same steps: it records an undo operation holding the old and
' new values plus a callback that raises change notification, writes the new value into Contents,
' invokes the PropertyChangeAction passed to the constructor, and raises PropertyChanged. Colour,
' font style, font weight and font family are stored in Contents as strings and converted in both
' directions here. CreateFrameworkElement builds a Border around a TextBlock whose DataContext is
' this view model, so each setter's notification refreshes the on-screen text.
Imports FirstFloor.ModernUI.Presentation
Imports GARMETRO.Attribute
Imports GARMETRO.Data
Imports GARMETRO.Services
Imports System.Windows
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports System.Windows.Media
Imports Livet
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Data


Namespace ViewModels
    Public Class TextContentsViewModel
        Inherits ContentsViewModelBase

#Region "BindingProperty"

        ''' <summary>
        ''' LocalizedDisplayName gives the grid label and PropertyOrder sets the grid position;
        ''' FontFamily is declared near the end but has order 13, so it appears between FontColor
        ''' (12) and FontStyle (14).
        ''' </summary>
        <LocalizedDisplayName("Text")>
        <PropertyOrder(10)>
        Public Property Text As String
            Get
                Return Contents.Text
            End Get
            Set(value As String)
                ' The operation is built before Contents is assigned, so Contents.Text still holds
                ' the old value here; writing to Contents first would record the new value as both
                ' old and new, and undo would change nothing.
                Services.UndoRedoService.AddOperation(
                    New Operation(Of String)(Contents, "Text", Contents.Text, value,
                                     Sub() RaisePropertyChanged("Text")), False)
                Contents.Text = value
                ' Runs after the model is updated and before this view model's own notification.
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        ''' <summary>
        ''' The Editor attribute makes the property grid show a localized combo box of the
        ''' DisplayFormat enum values.
        ''' </summary>
        <LocalizedDisplayName("DisplayFormat")>
        <PropertyOrder(10)>
        <Editor(GetType(Editor.LocalizedEnumComboBoxEditor(Of Models.DisplayFormat)),
                GetType(Editor.LocalizedEnumComboBoxEditor(Of Models.DisplayFormat)))>
        Public Property DisplayFormat As Models.DisplayFormat
            Get
                Return Contents.DisplayFormat
            End Get
            Set(value As Models.DisplayFormat)
                Services.UndoRedoService.AddOperation(
                    New Operation(Of Models.DisplayFormat)(Contents, "DisplayFormat", Contents.DisplayFormat,
                                                           value,
                                                           Sub() RaisePropertyChanged("DisplayFormat")), False)
                Contents.DisplayFormat = value
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("FontSize")>
        <PropertyOrder(11)>
        Public Property FontSize As Double
            Get
                Return Contents.FontSize
            End Get
            Set(value As Double)
                Services.UndoRedoService.AddOperation(
                    New Operation(Of Double)(Contents, "FontSize", Contents.FontSize, value,
                                             Sub() RaisePropertyChanged("FontSize")), False)
                Contents.FontSize = value
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("FontColor")>
        <PropertyOrder(12)>
        Public Property Foreground As Color
            Get
                ' Contents keeps the colour as the string produced by Color.ToString, for example
                ' opaque red as "#FFFF0000". ColorConverter parses that string back and returns an
                ' Object, which is then converted to Color on return.
                Return ColorConverter.ConvertFromString(Contents.Foreground)
            End Get
            Set(value As Color)
                ' Old and new values are both recorded as strings, matching the form that Contents
                ' stores.
                Services.UndoRedoService.AddOperation(
                    New Operation(Of String)(Contents, "Foreground", Contents.Foreground, value.ToString(),
                                             Sub() RaisePropertyChanged("Foreground")), False)
                Contents.Foreground = value.ToString()
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("FontStyle")>
        <PropertyOrder(14)>
        Public Property FontStyle As FontStyle
            Get
                ' Contents stores the style by name, and FontConverter maps that name back to a
                ' FontStyle value for the grid and the binding.
                Return FontConverter.NameToFontStyleConvert(Contents.FontStyle)
            End Get
            Set(value As FontStyle)
                ' The name is converted once and reused, so the undo record and the model hold the
                ' same string.
                Dim fontStyleString = FontConverter.FontStyleToNameConvert(value)
                Services.UndoRedoService.AddOperation(
                    New Operation(Of String)(Contents, "FontStyle", Contents.FontStyle, fontStyleString,
                                             Sub() RaisePropertyChanged("FontStyle")), False)
                Contents.FontStyle = fontStyleString
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("FontWeight")>
        <PropertyOrder(15)>
        Public Property FontWeight As FontWeight
            Get
                ' Stored by name like FontStyle; FontConverter turns the name back into a
                ' FontWeight.
                Return FontConverter.NameToFontWeightConvert(Contents.FontWeight)
            End Get
            Set(value As FontWeight)
                Dim fontWeightString = FontConverter.FontWeightToNameConvert(value)
                Services.UndoRedoService.AddOperation(
                    New Operation(Of String)(Contents, "FontWeight", Contents.FontWeight, fontWeightString,
                                             Sub() RaisePropertyChanged("FontWeight")), False)
                Contents.FontWeight = fontWeightString
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("TextAlignment")>
        <PropertyOrder(16)>
        Public Property TextAlignment As TextAlignment
            Get
                ' TextAlignment is stored in Contents as the enum itself, so it needs no
                ' conversion in either direction.
                Return Contents.TextAlignment
            End Get
            Set(value As TextAlignment)
                Services.UndoRedoService.AddOperation(New Operation(Of TextAlignment)(Contents, "TextAlignment",
                                                                             Contents.TextAlignment, value,
                                                                             Sub() RaisePropertyChanged(
                                                                                 "TextAlignment")), False)
                Contents.TextAlignment = value
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("VerticalAlignment")>
        <PropertyOrder(17)>
        Public Property VerticalAlignment As VerticalAlignment
            Get
                Return Contents.VerticalAlignment
            End Get
            Set(value As VerticalAlignment)
                Services.UndoRedoService.AddOperation(New Operation(Of VerticalAlignment)(Contents, "VerticalAlignment",
                                                                                 Contents.VerticalAlignment, value,
                                                                                 Sub() RaisePropertyChanged(
                                                                                     "VerticalAlignment")), False)
                Contents.VerticalAlignment = value
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("FontFamily")>
        <PropertyOrder(13)>
        Public Property FontFamily As FontFamily
            Get
                ' Stored by name; FontConverter builds the FontFamily from it on every read.
                Return FontConverter.NameToFontFamilyConvert(Contents.FontFamily)
            End Get
            Set(value As FontFamily)
                Dim fontFamilyString = FontConverter.FontFamilyToNameConvert(value)
                Services.UndoRedoService.AddOperation(
                    New Operation(Of String)(Contents, "FontFamily", Contents.FontFamily, fontFamilyString,
                                             Sub() RaisePropertyChanged("FontFamily")), False)
                Contents.FontFamily = fontFamilyString
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

        <LocalizedDisplayName("MoveAnimation")>
        <PropertyOrder(52)>
        Public Property MoveAnimation As Models.Contents.MoveAnimationTypes
            Get
                Return Contents.MoveAnimation
            End Get
            Set(value As Models.Contents.MoveAnimationTypes)
                ' Unlike the other setters, this one writes the model first and reads the value
                ' back. The stored value is then captured in locals, so the undo and redo lambdas
                ' restore fixed values instead of reading Contents later.
                Dim beforeMoveAnimation = Contents.MoveAnimation
                Contents.MoveAnimation = value
                Dim afterMoveAnimation = Contents.MoveAnimation
                ' This Operation overload takes explicit undo and redo actions, each of which sets
                ' the captured value and re-raises notification so the grid and the bound visual
                ' refresh.
                Services.UndoRedoService.AddOperation(New Operation(Contents, "MoveAnimation",
                                                           Sub()
                                                               Contents.MoveAnimation = beforeMoveAnimation
                                                               RaisePropertyChanged("MoveAnimation")
                                                           End Sub,
                                                           Sub()
                                                               Contents.MoveAnimation = afterMoveAnimation
                                                               RaisePropertyChanged("MoveAnimation")
                                                           End Sub), False)
                PropertyChangeAction.Invoke()
                RaisePropertyChanged()
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Hands the model and the change callback to the base class. Every setter reads and writes
        ''' that model and invokes that callback.
        ''' </summary>
        Public Sub New(contents As Models.Contents, propertyChangeAction As Action)
            MyBase.New(contents, propertyChangeAction)
        End Sub


        ''' <summary>
        ''' Returns a Border containing a TextBlock. Every visual property of the TextBlock is a
        ''' one-way binding to this view model, so edits made through the grid or through undo and
        ''' redo show up without rebuilding the element.
        ''' </summary>
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim border As New Border
            ' The same base setup is applied to the Border and to the TextBlock.
            SetBaseValue(border)
            Dim textbox As New TextBlock()
            SetBaseValue(textbox)
            ' A MultiBinding feeds both Text and DisplayFormat into DisplayFormatConverter, so a
            ' change to either one re-evaluates the displayed string.
            Dim textBinding = New MultiBinding With {
                    .Converter = New DisplayFormatConverter()
                }
            textBinding.Bindings.Add(New Binding("Text") With {.Mode = BindingMode.OneWay})
            textBinding.Bindings.Add(New Binding("DisplayFormat") With {.Mode = BindingMode.OneWay})
            textBinding.NotifyOnSourceUpdated = True
            ' TextBlockにContentsViewModelを割り当て
            textbox.SetValue(FrameworkElement.DataContextProperty, Me)
            ' The bindings set here have no explicit source, so they resolve against the
            ' DataContext assigned just above. Paths such as "Text" therefore refer to this view
            ' model's properties.
            textbox.SetBinding(TextBlock.TextProperty, textBinding)
            textbox.SetBinding(TextBlock.FontSizeProperty, New Binding("FontSize") With {.Mode = BindingMode.OneWay})
            ' The Foreground property yields a Color, but TextBlock.Foreground needs a Brush,
            ' hence the converter.
            textbox.SetBinding(TextBlock.ForegroundProperty,
                               New Binding("Foreground") With {.Mode = BindingMode.OneWay, .Converter = New ColorToBrushConverter()})
            textbox.SetBinding(TextBlock.FontStyleProperty,
                               New Binding("FontStyle") With {.Mode = BindingMode.OneWay})
            textbox.SetBinding(TextBlock.FontWeightProperty,
                               New Binding("FontWeight") With {.Mode = BindingMode.OneWay})
            textbox.SetBinding(TextBlock.TextAlignmentProperty,
                               New Binding("TextAlignment") With {.Mode = BindingMode.OneWay})
            ' This binding targets the TextBlock's own VerticalAlignment, which positions it
            ' inside the Border rather than aligning lines within the text.
            textbox.SetBinding(FrameworkElement.VerticalAlignmentProperty,
                               New Binding("VerticalAlignment") With {.Mode = BindingMode.OneWay})
            textbox.SetBinding(TextBlock.FontFamilyProperty,
                               New Binding("FontFamily") With {.Mode = BindingMode.OneWay})
            ' The Border is what callers receive. The TextBlock is reachable only as its child.
            border.Child = textbox
            Return border
        End Function
    End Class
End Namespace
