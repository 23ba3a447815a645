' Stand-in for the WPF Toolkit charting library (not served by any registry here): only the members GARMETRO uses; it draws nothing.
Imports System.Collections
Imports System.Collections.ObjectModel
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace System.Windows.Controls.DataVisualization
    Public Class ResourceDictionaryCollection
        Inherits Collection(Of ResourceDictionary)
    End Class
End Namespace

Namespace System.Windows.Controls.DataVisualization.Charting
    Public Class Chart
        Inherits Control
        Public Shared ReadOnly LegendStyleProperty As DependencyProperty = DependencyProperty.Register("LegendStyle", GetType(Style), GetType(Chart))
        Public Shared ReadOnly TitleStyleProperty As DependencyProperty = DependencyProperty.Register("TitleStyle", GetType(Style), GetType(Chart))
        Public ReadOnly Property Series As New Collection(Of ISeries)
        ' One entry per slice colour, each holding a "DataPointStyle"; callers index into the default.
        Public Property Palette As Collection(Of ResourceDictionary) = DefaultPalette()

        Private Shared Function DefaultPalette() As Collection(Of ResourceDictionary)
            Dim result As New ResourceDictionaryCollection()
            For Each c In {Colors.SteelBlue, Colors.IndianRed, Colors.OliveDrab, Colors.MediumPurple, Colors.Teal,
                           Colors.DarkOrange, Colors.CornflowerBlue, Colors.Firebrick, Colors.YellowGreen, Colors.Orchid,
                           Colors.CadetBlue, Colors.Goldenrod, Colors.SlateBlue, Colors.SeaGreen, Colors.Sienna}
                Dim style As New Style(GetType(DataPoint))
                style.Setters.Add(New Setter(Control.BackgroundProperty, New SolidColorBrush(c)))
                Dim entry As New ResourceDictionary()
                entry.Add("DataPointStyle", style)
                result.Add(entry)
            Next
            Return result
        End Function
    End Class

    Public Interface ISeries
    End Interface

    Public Enum AxisOrientation
        None
        X
        Y
    End Enum

    Public Enum AxisLocation
        Auto
        Left
        Top
        Right
        Bottom
    End Enum

    Public MustInherit Class Axis
        Inherits Control
        Public Property Orientation As AxisOrientation
        Public Property Location As AxisLocation
    End Class

    Public MustInherit Class NumericAxis
        Inherits Axis
        ''' <summary>
        ''' Only the registrations are declared, without the toolkit's Maximum and Minimum wrapper
        ''' properties, so values go in through SetValue, and nothing reads them to range an axis.
        ''' </summary>
        Public Shared ReadOnly MaximumProperty As DependencyProperty = DependencyProperty.Register("Maximum", GetType(Double?), GetType(NumericAxis))
        Public Shared ReadOnly MinimumProperty As DependencyProperty = DependencyProperty.Register("Minimum", GetType(Double?), GetType(NumericAxis))
    End Class

    Public Class LinearAxis
        Inherits NumericAxis
    End Class

    Public Class DataPoint
        Inherits Control
    End Class

    Public Class BarDataPoint
        Inherits DataPoint
    End Class

    Public Class ColumnDataPoint
        Inherits DataPoint
    End Class

    Public Class PieDataPoint
        Inherits DataPoint
    End Class

    Public MustInherit Class Series
        Inherits Control
        Implements ISeries
        Public Property Title As Object
    End Class

    Public MustInherit Class DataPointSeries
        Inherits Series
        ''' <summary>
        ''' A plain CLR property here, not a dependency property as ItemsSource is in the WPF
        ''' Toolkit, so a XAML Binding set on it fails instead of feeding data, and nothing is drawn
        ''' from it.
        ''' </summary>
        Public Property ItemsSource As IEnumerable
        Public Property IndependentValuePath As String
        Public Property DependentValuePath As String
        Public Property DataPointStyle As Style
    End Class

    Public Class PieSeries
        Inherits DataPointSeries
    End Class

    Public Class LineSeries
        Inherits DataPointSeries
        Public Property DependentRangeAxis As Axis
    End Class

    Public Class ColumnSeries
        Inherits DataPointSeries
        Public Property DependentRangeAxis As Axis
    End Class

    Public Class BarSeries
        Inherits DataPointSeries
        Public Property DependentRangeAxis As Axis
    End Class

    ' One stacked layer: its own items and paths, drawn with its own point style.
    Public Class SeriesDefinition
        Public Property ItemsSource As IEnumerable
        Public Property IndependentValuePath As String
        Public Property DependentValuePath As String
        Public Property DataPointStyle As Style
    End Class

    Public MustInherit Class DefinitionSeries
        Inherits Control
        Implements ISeries
        Public ReadOnly Property SeriesDefinitions As New Collection(Of SeriesDefinition)
        Public Property DependentAxis As Axis
    End Class

    Public Class StackedColumnSeries
        Inherits DefinitionSeries
    End Class

    Public Class StackedBarSeries
        Inherits DefinitionSeries
    End Class
End Namespace
