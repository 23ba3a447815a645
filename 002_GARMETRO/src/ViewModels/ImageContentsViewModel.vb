' Handles an image item on the layout: its stretch mode and opacity can be edited with undo, and
' the picture itself is stored in Contents as a Base64 string. FileOpenCommand receives the result
' of a file selection dialog, reads the chosen file's bytes and encodes them. It records the
' change as an undo operation before writing it to Contents. CreateFrameworkElement builds an
' Image whose source, stretch and opacity follow the view model through one-way bindings.
Imports Livet
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.IO
Imports Livet.EventListeners
Imports Livet.Messaging
Imports Livet.Messaging.IO
Imports Livet.Commands

Namespace ViewModels

    Public Class ImageContentsViewModel
        Inherits ContentsViewModelBase

        Public Sub New(ByVal contents As Models.Contents, ByVal propertyChangeAction As Action)
            MyBase.New(contents, propertyChangeAction)
        End Sub

        <Attribute.LocalizedDisplayName("Stretch")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
        Public Property ImageStretch As System.Windows.Media.Stretch
            Get
                Return Contents.ImageStretch
            End Get
            Set(ByVal value As System.Windows.Media.Stretch)
                ' The enum value is recorded as it is, and the old one is read before
                ' Contents.ImageStretch is overwritten.
                Services.UndoRedoService.AddOperation(New Operation(Of System.Windows.Media.Stretch)(Contents, "ImageStretch", Contents.ImageStretch, value, Sub()
                                                                                                                                                          Me.RaisePropertyChanged("ImageStretch")
                                                                                                                                                      End Sub), False)
                Contents.ImageStretch = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("ImageStretch")
            End Set
        End Property

        <Attribute.LocalizedDisplayName("Opacity")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(11)>
        <ComponentModel.Editor(GetType(Editor.OpacityDoubleUpDownEditor), GetType(Editor.OpacityDoubleUpDownEditor))>
        Public Property Opacity As Double
            Get
                Return Contents.Opacity
            End Get
            Set(ByVal value As Double)
                ' The undo entry holds the previous Double from Contents, so undo restores the
                ' earlier transparency.
                Services.UndoRedoService.AddOperation(New Operation(Of Double)(Contents, "Opacity", Contents.Opacity, value, Sub()
                                                                                                                                Me.RaisePropertyChanged("Opacity")
                                                                                                                            End Sub), False)
                Contents.Opacity = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("Opacity")
            End Set
        End Property

        ''' <summary>
        ''' Hidden from the property grid and has no setter, so within this class the image changes
        ''' through FileOpen.
        ''' </summary>
        <ComponentModel.Browsable(False)>
        Public ReadOnly Property ImageSource As String
            Get
                Return Contents.ImageSource
            End Get
        End Property

        'メソッドのオーバーライドを行い、Contents種別に応じたFrameworkElementを生成するコードを記載する
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim imageElement As Image = New Image

            SetBaseValue(imageElement)

            ' The bound value is the Base64 string, which is passed through Data.ImageConverter to
            ' reach Image.Source.
            imageElement.SetBinding(Image.SourceProperty, New Binding("ImageSource") With {.Mode = BindingMode.OneWay, .Converter = New Data.ImageConverter()})
            imageElement.SetBinding(Image.StretchProperty, New Binding("ImageStretch") With {.Mode = BindingMode.OneWay})
            imageElement.SetBinding(Image.OpacityProperty, New Binding("Opacity") With {.Mode = BindingMode.OneWay})

            Return imageElement
        End Function

        ''' <summary>
        ''' Created on first access and reused after that, so every binding to FileOpenCommand gets
        ''' the same command instance.
        ''' </summary>
        Private _FileOpenCommand As ListenerCommand(Of OpeningFileSelectionMessage)

        <ComponentModel.Browsable(False)>
        Public Overrides ReadOnly Property FileOpenCommand As ListenerCommand(Of OpeningFileSelectionMessage)
            Get
                If _FileOpenCommand Is Nothing Then
                    _FileOpenCommand = New ListenerCommand(Of OpeningFileSelectionMessage)(AddressOf FileOpen)
                End If
                Return _FileOpenCommand
            End Get
        End Property

        ''' <summary>
        ''' Runs with the dialog's message; when Response is Nothing, the model is left untouched.
        ''' </summary>
        Private Sub FileOpen(ByVal parameter As OpeningFileSelectionMessage)
            If IsNothing(parameter.Response) = False Then
                ' Only the first selected path is used; the whole file is loaded into memory, and
                ' File.ReadAllBytes throws if the file is missing or cannot be opened.
                Dim imageBytes As Byte() = System.IO.File.ReadAllBytes(parameter.Response(0))

                Dim b64String = imageBytes.ToBase64String()

                ' The Base64 text goes into the undo entry, so undo puts the previous image string
                ' back into Contents; a 3-byte file, for example, becomes 4 Base64 characters.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(Contents, "ImageSource", Contents.ImageSource, b64String, Sub()
                                                                                                                                            Me.RaisePropertyChanged("ImageSource")
                                                                                                                                        End Sub), False)
                Contents.ImageSource = imageBytes.ToBase64String()

                ' The host is notified before PropertyChanged is raised, the same order the
                ' property setters use.
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("ImageSource")
            End If
        End Sub

    End Class
End Namespace
