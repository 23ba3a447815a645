' Defines a transparent button item whose editable setting is the target view, picked in the
' property grid from a combo box filled by ViewItemsSource. The view id is held in a private field
' of this view model. Changes are recorded as undo operations against Contents, with the id in
' string form. Rotation and blinking members of the base class are shadowed and hidden from the
' grid.
Imports Livet
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes
Imports Xceed.Wpf.Toolkit.PropertyGrid.Editors

Namespace ViewModels
    Public Class LinkButtonContentsViewModel
        Inherits ContentsViewModelBase

        Public Sub New(ByVal contents As Models.Contents, ByVal propertyChangeAction As Action)
            MyBase.New(contents, propertyChangeAction)
        End Sub

        ''' <summary>
        ''' Starts at 0 for each new instance and is not loaded from Contents here.
        ''' </summary>
        Private _viewId As Integer

        <Attribute.LocalizedDisplayName("View")>
        <Xceed.Wpf.Toolkit.PropertyGrid.Attributes.PropertyOrder(10)>
        <ComponentModel.Editor(GetType(ComboBoxEditor), GetType(ComboBoxEditor))>
        <ItemsSourceAttribute(GetType(ViewItemsSource))>
        Public Property ViewId As Integer
            Get
                Return _viewId
            End Get
            Set(ByVal value As Integer)
                ' Old and new ids are converted to strings for the operation; changing 2 to 5
                ' records "2" and "5" as text.
                Services.UndoRedoService.AddOperation(New Operation(Of String)(Contents, "ViewId", _viewId.ToString(), value.ToString(), Sub()
                                                                                                                                             Me.RaisePropertyChanged("ViewId")
                                                                                                                                         End Sub), False)
                _viewId = value
                PropertyChangeAction.Invoke()
                Me.RaisePropertyChanged("ViewId")
            End Set
        End Property

        '回転機能は無効
        <ComponentModel.Browsable(False)>
        Public Shadows Property Angle As Double
            Get
                ' Shadows hides the base member only when it is accessed through this type; reads
                ' give 0 and writes throw.
                Return 0
            End Get
            Set(ByVal value As Double)
                Throw New InvalidOperationException
            End Set
        End Property

        '回転アニメーションは無効
        <ComponentModel.Browsable(False)>
        Public Shadows Property RotateAnimation As Models.Contents.RotateAnimationTypes
            Get
                ' Both accessors throw, so any access through this type fails; Browsable(False)
                ' keeps the grid from reading it.
                Throw New InvalidOperationException
            End Get
            Set(ByVal value As Models.Contents.RotateAnimationTypes)
                Throw New InvalidOperationException
            End Set
        End Property

        '点滅機能は無効
        <ComponentModel.Browsable(False)>
        Public Shadows Property BlinkAnimation As Models.Contents.BlinkAnimationTypes
            Get
                Throw New InvalidOperationException
            End Get
            Set(ByVal value As Models.Contents.BlinkAnimationTypes)
                Throw New InvalidOperationException
            End Set
        End Property


        'メソッドのオーバーライドを行い、Contents種別に応じたFrameworkElementを生成するコードを記載する
        Public Overrides Function CreateFrameworkElement() As FrameworkElement
            Dim buttonElement As Button = New Button()

            SetBaseValue(buttonElement)

            ' Transparent brushes keep the button frame from being painted, while the button still
            ' takes clicks.
            buttonElement.BorderBrush = Brushes.Transparent
            buttonElement.Background = Brushes.Transparent

            ' The element's DataContext is set to this view model so that bindings on the button
            ' resolve against it.
            buttonElement.SetValue(FrameworkElement.DataContextProperty, Me)

            Return buttonElement
        End Function

    End Class
End Namespace
