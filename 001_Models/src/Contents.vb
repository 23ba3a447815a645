' Describes one placed element (text, shape, image, chart, progress bar or link button) by its
' position, size, styling and animation settings. `Create` builds an instance with fixed defaults,
' and `Clone` starts from `Create` and then overwrites every property declared here.
' `GetViewContents` projects the element into a `ViewContents`, putting each property as text into
' the `DefaultValue` of a matching bind setting. `GetRect` and `SetRect` convert between the
' integer `Left`/`Top`/`Width`/`Height` fields and a WPF `Rect`.
Imports System.ComponentModel.DataAnnotations
Imports System.Windows

Public Class Contents
    Inherits EntityBase
    Implements ICloneable

    Public Enum ContentsTypes
        Text
        Rectangle
        Circle
        Image
        DataGrid
        ColumnChart
        PieChart
        BarChart
        ProgressBar
        LineChart
        LinkButton
        StackedBarChart
        StackedColumnChart
    End Enum

    Public Enum BlinkAnimationTypes
        None
        Fast
        Slow
    End Enum

    Public Enum MoveAnimationTypes
        None
        RightToLeft
        LeftTotRight
    End Enum

    Public Enum RotateAnimationTypes
        None
        Right
        Left
    End Enum

    ''' <summary>
    ''' Only the properties set here get non-default values, so `VerticalAlignment`,
    ''' `StrokeThickness`, `MoveAnimation`, `Angle`, position and size keep the type defaults (first
    ''' enum member or zero). Colors are stored as the `ToString()` text of WPF `Colors`.
    ''' </summary>
    Shared Function Create(contentsType As ContentsTypes) As Contents
        Dim c = New Contents
        c.ContentsType = contentsType
        c.FontSize = 12
        c.FontFamily = "Meiryo"
        c.DisplayFormat = DisplayFormat.None
        c.FontStyle = System.Windows.FontStyles.Normal.ToString()
        c.FontWeight = System.Windows.FontWeights.Normal.ToString()
        c.Text = "Text"
        c.TextAlignment = TextAlignment.Left
        c.ImageStretch = Media.Stretch.Fill
        c.Foreground = Media.Colors.Black.ToString()
        c.Fill = Media.Colors.Lime.ToString()
        c.Opacity = 1
        c.Radius = 0
        c.Stroke = Media.Colors.Black.ToString()
        c.RotateAnimation = RotateAnimationTypes.None
        c.BlinkAnimation = BlinkAnimationTypes.None
        ' Progress bars are the one type whose defaults differ, with a lime foreground to match
        ' the fill.
        Select Case c.ContentsType
            Case ContentsTypes.ProgressBar
                c.Foreground = Media.Colors.Lime.ToString()
        End Select
        Return c
    End Function

    Public Property ContentsType As ContentsTypes
    Public Property Name As String
    Public Property Top As Integer
    Public Property Left As Integer
    Public Property Width As Integer
    Public Property Height As Integer
    Public Property ZIndex As Integer
    Public Property FontSize As Double
    Public Property FontFamily As String
    Public Property FontStyle As String
    Public Property FontWeight As String
    Public Property Text As String
    Public Property TextAlignment As TextAlignment
    Public Property VerticalAlignment As VerticalAlignment
    ''' <summary>
    ''' With no length argument, this marks `ImageSource` as having no fixed length limit, so the
    ''' stored value may be long.
    ''' </summary>
    <MaxLength>
    Public Property ImageSource As String
    Public Property ImageStretch As Media.Stretch
    Public Property Foreground As String
    Public Property Fill As String
    Public Property Opacity As Double
    Public Property IndependentValuePath As String
    Public Property DependentValuePath As String
    Public Property Radius As Double
    Public Property DisplayFormat As DisplayFormat
    Public Property Stroke As String
    Public Property StrokeThickness As Double
    Public Property RotateAnimation As RotateAnimationTypes
    Public Property BlinkAnimation As BlinkAnimationTypes
    Public Property MoveAnimation As MoveAnimationTypes
    Public Property Angle As Double

    ''' <summary>
    ''' `Enum.Parse` maps by member name, so it throws `ArgumentException` if
    ''' `ViewContents.ViewContentsTypes` has no member spelled like the current `ContentsType`.
    ''' Numbers become strings with the current culture's `ToString()`, so 12.5 may read "12,5"
    ''' under some cultures.
    ''' </summary>
    Public Function GetViewContents() As ViewContents
        Dim c = ViewContents.Create()
        c.ViewContentsType = [Enum].Parse(GetType(ViewContents.ViewContentsTypes), Me.ContentsType.ToString())
        c.Top = Me.Top
        c.Name = Me.Name
        c.Left = Me.Left
        c.Width = Me.Width
        c.Height = Me.Height
        c.ZIndex = Me.ZIndex
        c.Angle = Me.Angle
        c.TextBindSetting.DefaultValue = Me.Text
        c.FontSizeBindSetting.DefaultValue = Me.FontSize.ToString()
        c.ImageSourceBindSetting.DefaultValue = Me.ImageSource
        c.ImageStretchBindSetting.DefaultValue = Me.ImageStretch.ToString()
        c.ForegroundBindSetting.DefaultValue = Me.Foreground.ToString()
        c.FillBindSetting.DefaultValue = Me.Fill.ToString()
        c.FontStyleBindSetting.DefaultValue = Me.FontStyle
        c.FontWeightBindSetting.DefaultValue = Me.FontWeight
        c.TextAlignmentBindSetting.DefaultValue = Me.TextAlignment.ToString()
        c.VerticalAlignmentBindSetting.DefaultValue = Me.VerticalAlignment.ToString()
        c.FontFamilyBindSetting.DefaultValue = Me.FontFamily
        c.OpacityBindSetting.DefaultValue = Me.Opacity.ToString()
        c.IndependentValuePathBindSetting.DefaultValue = Me.IndependentValuePath
        c.DependentValuePathBindSetting.DefaultValue = Me.DependentValuePath
        c.RadiusBindSetting.DefaultValue = Me.Radius.ToString()
        c.DisplayFormatBindSetting.DefaultValue = Me.DisplayFormat.ToString()
        c.StrokeBindSetting.DefaultValue = Me.Stroke.ToString()
        c.StrokeThicknessBindSetting.DefaultValue = Me.StrokeThickness.ToString()
        c.RotateAnimationBindSetting.DefaultValue = Me.RotateAnimation.ToString()
        c.BlinkAnimationBindSetting.DefaultValue = Me.BlinkAnimation.ToString()
        Return c
    End Function

    ''' <summary>
    ''' `Create` runs first only to get the type, and its defaults are then replaced one by one.
    ''' Members inherited from `EntityBase` are not assigned here.
    ''' </summary>
    Public Function Clone() As Contents
        Dim c = Contents.Create(Me.ContentsType)
        c.Name = Me.Name
        c.Top = Me.Top
        c.Left = Me.Left
        c.Width = Me.Width
        c.Height = Me.Height
        c.ZIndex = Me.ZIndex
        c.FontSize = Me.FontSize
        c.FontFamily = Me.FontFamily
        c.FontStyle = Me.FontStyle
        c.FontWeight = Me.FontWeight
        c.Text = Me.Text
        c.DisplayFormat = Me.DisplayFormat
        c.TextAlignment = Me.TextAlignment
        c.VerticalAlignment = Me.VerticalAlignment
        c.ImageSource = Me.ImageSource
        c.ImageStretch = Me.ImageStretch
        c.Foreground = Me.Foreground
        c.Fill = Me.Fill
        c.Opacity = Me.Opacity
        c.IndependentValuePath = Me.IndependentValuePath
        c.DependentValuePath = Me.DependentValuePath
        c.Radius = Me.Radius
        c.Stroke = Me.Stroke
        c.StrokeThickness = Me.StrokeThickness
        c.RotateAnimation = Me.RotateAnimation
        c.BlinkAnimation = Me.BlinkAnimation
        c.MoveAnimation = Me.MoveAnimation
        c.Angle = Me.Angle
        Return c
    End Function

    ''' <summary>
    ''' The explicit interface member hands back the typed `Clone`, so both routes give the same
    ''' copy.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Me.Clone()
    End Function

    ''' <summary>
    ''' `Left` becomes X and `Top` becomes Y. A negative `Width` or `Height` makes the `Rect`
    ''' setters throw `ArgumentException`.
    ''' </summary>
    Public Function GetRect() As Rect
        Return New Rect() With {.Location = New Point() With {.X = Me.Left, .Y = Me.Top}, .Width = Me.Width, .Height = Me.Height}
    End Function

    ''' <summary>
    ''' The double values go into Integer properties through implicit conversion, which rounds half
    ''' to even: a `Left` of 10.5 stores 10 and 11.5 stores 12. `Rect.Empty` holds infinities, so
    ''' passing it overflows.
    ''' </summary>
    Public Sub SetRect(r As Rect)
        Me.Top = r.Top
        Me.Left = r.Left
        Me.Width = r.Width
        Me.Height = r.Height
    End Sub

End Class
