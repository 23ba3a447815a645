' Exposes one chart axis column's colour and visibility to the property grid through the shared
' Models.ViewContentsColumnProperty held by the base class. Each setter writes the model first,
' then runs the change callback, then raises PropertyChanged.
Imports System.Windows.Media
Imports Xceed.Wpf.Toolkit.PropertyGrid.Attributes

Public Class ChartAxisColumnPropertyViewModel
    Inherits ViewContentsColumnPropertyViewModel

    Public Sub New(viewContentsColumnProperty As Models.ViewContentsColumnProperty, propertyChangeAction As Action)
        MyBase.New(viewContentsColumnProperty, propertyChangeAction)

    End Sub

#Region "Background プロパティ"
    <Attribute.LocalizedDisplayName("Color")>
    <PropertyOrderAttribute(1)>
    Public Property Background As Color
        Get
            ' A colour that was never set reads as Transparent, which ConfigureChartAxisColor
            ' treats as unset.
            If IsNothing(_ViewContentsColumnProperty.Background) Then
                Return Colors.Transparent
            Else
                ' The model stores the colour as text; for example "#FF0000FF" parses to opaque
                ' blue, and text that cannot be parsed throws.
                Return CType(ColorConverter.ConvertFromString(_ViewContentsColumnProperty.Background), Color)
            End If
        End Get
        Set
            ' Color.ToString writes the #AARRGGBB form, which the getter can parse back.
            _ViewContentsColumnProperty.Background = Value.ToString()
            PropertyChangeAction.Invoke()
            RaisePropertyChanged()
        End Set
    End Property
#End Region

#Region "Visibility 通知プロパティ"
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
