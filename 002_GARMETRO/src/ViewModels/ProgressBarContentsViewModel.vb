' Models a progress bar item whose only editable property is its foreground color, kept in
' Contents as a color string. Setting it records an undo step, updates the model, notifies the
' host and raises PropertyChanged. The preview is a ProgressBar fixed at half full, with its
' Foreground bound through a color-to-brush converter.
Imports Livet
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace ViewModels
    Public Class ProgressBarContentsViewModel
        Inherits ContentsViewModelBase

        Public Sub New(ByVal contents As Models.Contents, ByVal propertyChangeAction As Action)
            MyBase.New(contents, propertyChangeAction)
        End Sub

        <Attribute.LocalizedDisplayName("Foreground")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
        Public Property Foreground As Color
            Get
                ' The stored string is parsed on each read; a result of Nothing falls back to the
                ' default Color value.
                Dim colorValue = Media.ColorConverter.ConvertFromString(Contents.Foreground)

                If colorValue Is Nothing Then
                    Return Nothing
                Else
                    Return CType(colorValue, Color)
                End If
            End Get
            Set(ByVal value As Color)
                ' Old and new values are kept in string form to match Contents.Foreground, and the
                ' old one is taken before the assignment below.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(Contents, "Foreground", Contents.Foreground, value.ToString(), Sub()
                                                                                                                                                     Me.RaisePropertyChanged("Foreground")
                                                                                                                                                 End Sub), False)
                Contents.Foreground = value.ToString()
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("Foreground")
            End Set
        End Property


        'メソッドのオーバーライドを行い、Contents種別に応じたFrameworkElementを生成するコードを記載する
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim pb As ProgressBar = New ProgressBar

            SetBaseValue(pb)

            ' With a range of 0 to 100 and a Value of 50, the bar is drawn half filled, showing
            ' the foreground color next to the empty track.
            pb.Maximum = 100
            pb.Minimum = 0
            pb.Value = 50

            pb.SetBinding(Control.ForegroundProperty, New Binding("Foreground") With {.Mode = BindingMode.OneWay, .Converter = New Data.ColorToBrushConverter()})

            Return pb
        End Function
    End Class
End Namespace
