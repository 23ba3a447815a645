' Holds one element placed on a view: its kind, name, integer position and size, stacking order
' and rotation angle, plus one list of BindSetting entries that stores every other attribute. Each
' attribute has an accessor that, on first read, caches the earliest entry of its BindSettingType
' in BindSettings, or appends a new entry with a type-specific default. A matching Get or Is
' method then asks that entry's GetMatchData for a typed value, usually for one data row. Reading
' an accessor can therefore grow BindSettings, and BindSettings must be non-null first, which
' Create guarantees. Clone starts from Create and copies fields, entries and column properties.
Imports System.Windows
Imports System.Windows.Media
Imports Newtonsoft.Json

Public Class ViewContents
    Inherits EntityBase
    Implements ICloneable

    ''' <summary>
    ''' Leaves BindSettings and ViewContentsColumnProperties as Nothing. Every bind-setting accessor
    ''' below calls BindSettings.FirstOrDefault and throws on Nothing, so an instance built this way
    ''' needs BindSettings assigned before any accessor, Get method or Clone is used.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Factory that returns an instance whose two lists are empty rather than Nothing. The lazy
    ''' accessors can then append defaults, and AddViewContentsColumnProperty can add items straight
    ''' away. Clone also starts from this method, so its copy gets the same guarantee.
    ''' </summary>
    Public Shared Function Create() As ViewContents
        Dim newContents As New ViewContents
        newContents.BindSettings = New List(Of BindSetting)
        newContents.ViewContentsColumnProperties = New List(Of ViewContentsColumnProperty)
        Return newContents
    End Function

    ''' <summary>
    ''' Kinds of element. Several accessors read the current ViewContentsType when they first build
    ''' a default entry, and ProgressBar is the only member compared by name in this class.
    ''' </summary>
    Public Enum ViewContentsTypes
        Text
        Rectangle
        Circle
        Image
        DataGrid
        ColumnChart
        PieChart
        BarChart
        ProgressBar
        CameraView
        LineChart
        LinkButton
        Audio
        TimelineChart
        StackedColumnChart
        StackedBarChart
    End Enum

    Private _ViewContentsType As ViewContentsTypes
    Public Property ViewContentsType As ViewContentsTypes
        Get
            Return _ViewContentsType
        End Get
        Set(value As ViewContentsTypes)
            _ViewContentsType = value
        End Set
    End Property

    Private _Name As String
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
        End Set
    End Property

    Private _Top As Integer
    Public Property Top As Integer
        Get
            Return _Top
        End Get
        Set(value As Integer)
            _Top = value
        End Set
    End Property

    Private _Left As Integer
    Public Property Left As Integer
        Get
            Return _Left
        End Get
        Set(value As Integer)
            _Left = value
        End Set
    End Property

    Private _Width As Integer
    Public Property Width As Integer
        Get
            Return _Width
        End Get
        Set(value As Integer)
            _Width = value
        End Set
    End Property

    Private _Height As Integer
    Public Property Height As Integer
        Get
            Return _Height
        End Get
        Set(value As Integer)
            _Height = value
        End Set
    End Property

    Private _ZIndex As Integer
    Public Property ZIndex As Integer
        Get
            Return _ZIndex
        End Get
        Set(value As Integer)
            _ZIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as a Double, unlike the integer position and size fields.
    ''' </summary>
    Private _Angle As Double
    Public Property Angle As Double
        Get
            Return _Angle
        End Get
        Set(value As Double)
            _Angle = value
        End Set
    End Property

    ''' <summary>
    ''' Shared store for every attribute below. Each accessor caches a reference to one entry in its
    ''' own private field. Those caches are never cleared, including when this setter assigns a new
    ''' list. If the list is replaced after an accessor has been read, that accessor keeps returning
    ''' the entry from the old list.
    ''' </summary>
    Private _BindSettings As List(Of BindSetting)
    Public Property BindSettings As List(Of BindSetting)
        Get
            Return _BindSettings
        End Get
        Set(value As List(Of BindSetting))
            _BindSettings = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing until TextBindSetting is first read. After that it holds the resolved entry
    ''' for the life of the object. Every other private BindSetting field below follows the same
    ''' rule for its own accessor.
    ''' </summary>
    Private _TextBindSetting As BindSetting
    Public ReadOnly Property TextBindSetting As BindSetting
        Get
            ' Resolution runs at most once per instance. The accessor looks for an existing Text
            ' entry and builds one only when none exists. A later read returns the cached
            ' reference without searching the list again.
            If IsNothing(_TextBindSetting) Then
                ' FirstOrDefault takes the earliest Text entry. If the list holds several entries
                ' of this type, only the first one is reachable through this accessor.
                _TextBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Text)
                If IsNothing(_TextBindSetting) Then
                    ' The missing entry is created and appended, so simply reading this property
                    ' changes BindSettings. The default stored for a new element is the literal
                    ' word Text.
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Text)
                    newBindSetting.DefaultValue = "Text"
                    BindSettings.Add(newBindSetting)
                    _TextBindSetting = newBindSetting
                End If
            End If
            Return _TextBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Forwards the row dictionary to the entry's GetMatchData and requests a String. How the row
    ''' is matched, and when the default is used instead, is decided inside BindSetting, not here.
    ''' </summary>
    Public Function GetText(data As Dictionary(Of String, String)) As String
        Return TextBindSetting.GetMatchData(Of String)(data)
    End Function

    Private _MonikerStringBindSetting As BindSetting
    Public ReadOnly Property MonikerStringBindSetting As BindSetting
        Get
            If IsNothing(_MonikerStringBindSetting) Then
                _MonikerStringBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.MonikerString)
                If IsNothing(_MonikerStringBindSetting) Then
                    ' No DefaultValue is assigned here, so a new entry keeps whatever
                    ' BindSetting.Create gives it. The same holds for every accessor below that
                    ' does not set one.
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.MonikerString)
                    BindSettings.Add(newBindSetting)
                    _MonikerStringBindSetting = newBindSetting
                End If
            End If
            Return _MonikerStringBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Same lookup-then-match path as GetText, reading the MonikerString entry instead.
    ''' </summary>
    Public Function GetMonikerString(data As Dictionary(Of String, String)) As String
        Return MonikerStringBindSetting.GetMatchData(Of String)(data)
    End Function

    Private _FontSizeBindSetting As BindSetting
    Public ReadOnly Property FontSizeBindSetting As BindSetting
        Get
            If IsNothing(_FontSizeBindSetting) Then
                _FontSizeBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.FontSize)
                If IsNothing(_FontSizeBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.FontSize)
                    ' The default is kept as the text 24. GetFontSize requests it as a Double.
                    newBindSetting.DefaultValue = "24"
                    BindSettings.Add(newBindSetting)
                    _FontSizeBindSetting = newBindSetting
                End If
            End If
            Return _FontSizeBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Requests a Double, so the entry's text has to be readable as a number by GetMatchData.
    ''' </summary>
    Public Function GetFontSize(data As Dictionary(Of String, String)) As Double
        Return FontSizeBindSetting.GetMatchData(Of Double)(data)
    End Function

    Private _LegendFontSizeBindSetting As BindSetting
    Public ReadOnly Property LegendFontSizeBindSetting As BindSetting
        Get
            If IsNothing(_LegendFontSizeBindSetting) Then
                _LegendFontSizeBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.LegendFontSize)
                If IsNothing(_LegendFontSizeBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.LegendFontSize)
                    ' New legend entries start at 12. The tooltip entry below uses the same
                    ' starting value but is a separate entry of its own type.
                    newBindSetting.DefaultValue = "12"
                    BindSettings.Add(newBindSetting)
                    _LegendFontSizeBindSetting = newBindSetting
                End If
            End If
            Return _LegendFontSizeBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Passes Nothing as the row instead of a data dictionary, so unlike GetFontSize there is no
    ''' per-row input. What GetMatchData returns for Nothing is decided in BindSetting.
    ''' </summary>
    Public Function GetLegendFontSize() As Double
        Return LegendFontSizeBindSetting.GetMatchData(Of Double)(Nothing)
    End Function

    Private _TooltipFontSizeBindSetting As BindSetting
    Public ReadOnly Property TooltipFontSizeBindSetting As BindSetting
        Get
            If IsNothing(_TooltipFontSizeBindSetting) Then
                _TooltipFontSizeBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TooltipFontSize)
                If IsNothing(_TooltipFontSizeBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TooltipFontSize)
                    newBindSetting.DefaultValue = "12"
                    BindSettings.Add(newBindSetting)
                    _TooltipFontSizeBindSetting = newBindSetting
                End If
            End If
            Return _TooltipFontSizeBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Same as GetLegendFontSize: no row is given, only Nothing.
    ''' </summary>
    Public Function GetTooltipFontSize() As Double
        Return TooltipFontSizeBindSetting.GetMatchData(Of Double)(Nothing)
    End Function

    Private _ImageSourceBindSetting As BindSetting
    Public ReadOnly Property ImageSourceBindSetting As BindSetting
        Get
            If IsNothing(_ImageSourceBindSetting) Then
                _ImageSourceBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.ImageSource)
                If IsNothing(_ImageSourceBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.ImageSource)
                    BindSettings.Add(newBindSetting)
                    _ImageSourceBindSetting = newBindSetting
                End If
            End If
            Return _ImageSourceBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Returns the image source as plain text. This class does not load or check it.
    ''' </summary>
    Public Function GetImageSource(data As Dictionary(Of String, String)) As String
        Return ImageSourceBindSetting.GetMatchData(Of String)(data)
    End Function
    Private _ImageStretchBindSetting As BindSetting
    Public ReadOnly Property ImageStretchBindSetting As BindSetting
        Get
            If IsNothing(_ImageStretchBindSetting) Then
                _ImageStretchBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.ImageStretch)
                If IsNothing(_ImageStretchBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.ImageStretch)
                    ' Stretch.Fill.ToString stores the member name Fill. GetImageStretch then asks
                    ' GetMatchData to turn that name back into the Stretch enum.
                    newBindSetting.DefaultValue = Stretch.Fill.ToString
                    BindSettings.Add(newBindSetting)
                    _ImageStretchBindSetting = newBindSetting
                End If
            End If
            Return _ImageStretchBindSetting
        End Get
    End Property
    ''' <summary>
    ''' The entry's text must name a Stretch member for the requested enum type to come back.
    ''' </summary>
    Public Function GetImageStretch(data As Dictionary(Of String, String)) As Stretch
        Return ImageStretchBindSetting.GetMatchData(Of Stretch)(data)
    End Function

    Private _ForegroundBindSetting As BindSetting
    Public ReadOnly Property ForegroundBindSetting As BindSetting
        Get
            If IsNothing(_ForegroundBindSetting) Then
                _ForegroundBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Foreground)
                If IsNothing(_ForegroundBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Foreground)
                    ' The default depends on ViewContentsType at the moment of first access: Lime
                    ' for a ProgressBar, Black for every other kind. Changing ViewContentsType
                    ' afterwards does not change this default, because the entry is already cached
                    ' and stored in BindSettings. Set the kind before reading this accessor.
                    If ViewContentsType = ViewContentsTypes.ProgressBar Then
                        newBindSetting.DefaultValue = Colors.Lime.ToString()
                    Else
                        newBindSetting.DefaultValue = Colors.Black.ToString()
                    End If
                    BindSettings.Add(newBindSetting)
                    _ForegroundBindSetting = newBindSetting
                End If
            End If
            Return _ForegroundBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Requests a Color. The stored default is the Color's ToString form, so GetMatchData has to
    ''' read that form back.
    ''' </summary>
    Public Function GetForeground(data As Dictionary(Of String, String)) As Color
        Return ForegroundBindSetting.GetMatchData(Of Color)(data)
    End Function

    Private _ParameterBindSetting As BindSetting
    Public ReadOnly Property ParameterBindSetting As BindSetting
        Get
            If IsNothing(_ParameterBindSetting) Then
                _ParameterBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Parameter)
                If IsNothing(_ParameterBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Parameter)
                    ' The default is the JSON for an empty List(Of Parameter), which is an empty
                    ' array. GetParameters therefore yields an empty list for a new entry.
                    newBindSetting.DefaultValue = JsonConvert.SerializeObject(New List(Of Parameter))
                    BindSettings.Add(newBindSetting)
                    _ParameterBindSetting = newBindSetting
                End If
            End If
            Return _ParameterBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Deserializes the entry's DefaultValue directly instead of calling GetMatchData, so the
    ''' parameter list is the same for every data row. DefaultValue must hold a JSON array that
    ''' Newtonsoft can map onto Parameter; malformed JSON throws during deserialization.
    ''' </summary>
    Public Function GetParameters() As List(Of Parameter)
        Return JsonConvert.DeserializeObject(Of List(Of Parameter))(ParameterBindSetting.DefaultValue)
    End Function

    Private _AudioBindSetting As BindSetting
    ''' <summary>
    ''' This entry has two roles. GetAudio reads its DefaultValue as the audio source, and
    ''' ShouldPlaySound uses its IsMatchByPredicate to decide whether any row should trigger
    ''' playback.
    ''' </summary>
    Public ReadOnly Property AudioBindSetting As BindSetting
        Get
            If IsNothing(_AudioBindSetting) Then
                _AudioBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Audio)
                If IsNothing(_AudioBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Audio)
                    ' Serializing a plain Object gives an empty JSON object. For a new entry,
                    ' GetAudio therefore returns an AudioSource whose members all keep their
                    ' declared defaults.
                    newBindSetting.DefaultValue = JsonConvert.SerializeObject(New Object)
                    BindSettings.Add(newBindSetting)
                    _AudioBindSetting = newBindSetting
                End If
            End If
            Return _AudioBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Like GetParameters, this bypasses row matching and deserializes DefaultValue as a whole.
    ''' </summary>
    Public Function GetAudio() As AudioSource
        Return JsonConvert.DeserializeObject(Of AudioSource)(AudioBindSetting.DefaultValue)
    End Function

    Private _FillBindSetting As BindSetting
    Public ReadOnly Property FillBindSetting As BindSetting
        Get
            If IsNothing(_FillBindSetting) Then
                _FillBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Fill)
                If IsNothing(_FillBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Fill)
                    ' Starts transparent. The DataGrid row, DataGrid head and timeline row colour
                    ' accessors below use the same starting value.
                    newBindSetting.DefaultValue = Colors.Transparent.ToString()
                    BindSettings.Add(newBindSetting)
                    _FillBindSetting = newBindSetting
                End If
            End If
            Return _FillBindSetting
        End Get
    End Property
    Public Function GetFill(data As Dictionary(Of String, String)) As Color
        Return FillBindSetting.GetMatchData(Of Color)(data)
    End Function

    Private _FontStyleBindSetting As BindSetting
    Public ReadOnly Property FontStyleBindSetting As BindSetting
        Get
            If IsNothing(_FontStyleBindSetting) Then
                _FontStyleBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.FontStyle)
                If IsNothing(_FontStyleBindSetting) Then
                    ' Neither the FontStyle entry nor the FontWeight entry below gets a
                    ' DefaultValue here. The result of GetFontStyle and GetFontWeight for a new
                    ' element depends on BindSetting.Create and GetMatchData.
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.FontStyle)
                    BindSettings.Add(newBindSetting)
                    _FontStyleBindSetting = newBindSetting
                End If
            End If
            Return _FontStyleBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Requests the WPF FontStyle type, so the entry's text must be something GetMatchData can
    ''' convert to it.
    ''' </summary>
    Public Function GetFontStyle(data As Dictionary(Of String, String)) As FontStyle
        Return FontStyleBindSetting.GetMatchData(Of FontStyle)(data)
    End Function

    Private _FontWeightBindSetting As BindSetting
    Public ReadOnly Property FontWeightBindSetting As BindSetting
        Get
            If IsNothing(_FontWeightBindSetting) Then
                _FontWeightBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.FontWeight)
                If IsNothing(_FontWeightBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.FontWeight)
                    BindSettings.Add(newBindSetting)
                    _FontWeightBindSetting = newBindSetting
                End If
            End If
            Return _FontWeightBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Requests the WPF FontWeight type, a structure rather than an enum, so conversion is left
    ''' entirely to GetMatchData.
    ''' </summary>
    Public Function GetFontWeight(data As Dictionary(Of String, String)) As FontWeight
        Return FontWeightBindSetting.GetMatchData(Of FontWeight)(data)
    End Function

    Private _DataGridRowBackgroundColorBindSetting As BindSetting
    Public ReadOnly Property DataGridRowBackgroundColorBindSetting As BindSetting
        Get
            If IsNothing(_DataGridRowBackgroundColorBindSetting) Then
                _DataGridRowBackgroundColorBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.DataGridRowBackgroundColor)
                If IsNothing(_DataGridRowBackgroundColorBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.DataGridRowBackgroundColor)
                    ' DataGrid rows and the DataGrid head below keep separate entries, so each can
                    ' be bound to data on its own.
                    newBindSetting.DefaultValue = Colors.Transparent.ToString()
                    BindSettings.Add(newBindSetting)
                    _DataGridRowBackgroundColorBindSetting = newBindSetting
                End If
            End If
            Return _DataGridRowBackgroundColorBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Takes one row, so the background can differ from row to row if the entry's matching depends
    ''' on row values.
    ''' </summary>
    Public Function GetDataGridRowBackgroundColor(data As Dictionary(Of String, String)) As Color
        Return DataGridRowBackgroundColorBindSetting.GetMatchData(Of Color)(data)
    End Function

    Private _DataGridHeadBackgroundColorBindSetting As BindSetting
    Public ReadOnly Property DataGridHeadBackgroundColorBindSetting As BindSetting
        Get
            If IsNothing(_DataGridHeadBackgroundColorBindSetting) Then
                _DataGridHeadBackgroundColorBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.DataGridHeadBackgroundColor)
                If IsNothing(_DataGridHeadBackgroundColorBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.DataGridHeadBackgroundColor)
                    newBindSetting.DefaultValue = Colors.Transparent.ToString()
                    BindSettings.Add(newBindSetting)
                    _DataGridHeadBackgroundColorBindSetting = newBindSetting
                End If
            End If
            Return _DataGridHeadBackgroundColorBindSetting
        End Get
    End Property
    Public Function GetDataGridHeadBackgroundColor(data As Dictionary(Of String, String)) As Color
        Return DataGridHeadBackgroundColorBindSetting.GetMatchData(Of Color)(data)
    End Function

    Private _TextAlignmentBindSetting As BindSetting
    Public ReadOnly Property TextAlignmentBindSetting As BindSetting
        Get
            If IsNothing(_TextAlignmentBindSetting) Then
                _TextAlignmentBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TextAlignment)
                If IsNothing(_TextAlignmentBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TextAlignment)
                    ' New elements start left-aligned. The text form of the TextAlignment member
                    ' is stored and requested back as TextAlignment by GetTextAlignment.
                    newBindSetting.DefaultValue = TextAlignment.Left.ToString()
                    BindSettings.Add(newBindSetting)
                    _TextAlignmentBindSetting = newBindSetting
                End If
            End If
            Return _TextAlignmentBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Passes Nothing as the row, so header visibility is a single setting for the whole grid
    ''' rather than a per-row value. A new entry starts as Boolean.TrueString.
    ''' </summary>
    Public Function IsDataGridHeadVisible() As Boolean
        Return DataGridHeadVisibleBindSetting.GetMatchData(Of Boolean)(Nothing)
    End Function
    Private _DataGridHeadVisibleBindSetting As BindSetting
    Public ReadOnly Property DataGridHeadVisibleBindSetting As BindSetting
        Get
            If IsNothing(_DataGridHeadVisibleBindSetting) Then
                _DataGridHeadVisibleBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.DataGridHeadVisible)
                If IsNothing(_DataGridHeadVisibleBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.DataGridHeadVisible)
                    ' Boolean.TrueString is the text True, which GetMatchData is asked to return
                    ' as a Boolean.
                    newBindSetting.DefaultValue = Boolean.TrueString
                    BindSettings.Add(newBindSetting)
                    _DataGridHeadVisibleBindSetting = newBindSetting
                End If
            End If
            Return _DataGridHeadVisibleBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Reads the TextAlignment entry above, not the DataGridHeadVisible entry defined just before
    ''' it.
    ''' </summary>
    Public Function GetTextAlignment(data As Dictionary(Of String, String)) As TextAlignment
        Return TextAlignmentBindSetting.GetMatchData(Of TextAlignment)(data)
    End Function

    Private _VerticalAlignmentBindSetting As BindSetting
    Public ReadOnly Property VerticalAlignmentBindSetting As BindSetting
        Get
            If IsNothing(_VerticalAlignmentBindSetting) Then
                ' The BindSettingTypes member used here is spelled VerticalAlginment. A text
                ' search for the property name will not find the entry type.
                _VerticalAlignmentBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.VerticalAlginment)
                If IsNothing(_VerticalAlignmentBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.VerticalAlginment)
                    ' New elements start aligned to the top, stored as the VerticalAlignment
                    ' member name.
                    newBindSetting.DefaultValue = VerticalAlignment.Top.ToString()
                    BindSettings.Add(newBindSetting)
                    _VerticalAlignmentBindSetting = newBindSetting
                End If
            End If
            Return _VerticalAlignmentBindSetting
        End Get
    End Property
    Public Function GetVerticalAlignment(data As Dictionary(Of String, String)) As VerticalAlignment
        Return VerticalAlignmentBindSetting.GetMatchData(Of VerticalAlignment)(data)
    End Function

    Private _FontFamilyBindSetting As BindSetting
    Public ReadOnly Property FontFamilyBindSetting As BindSetting
        Get
            If IsNothing(_FontFamilyBindSetting) Then
                _FontFamilyBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.FontFamily)
                If IsNothing(_FontFamilyBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.FontFamily)
                    ' The default is a fixed font-family name stored as text. GetFontFamily
                    ' requests it as a FontFamily object.
                    newBindSetting.DefaultValue = "Meiryo"
                    BindSettings.Add(newBindSetting)
                    _FontFamilyBindSetting = newBindSetting
                End If
            End If
            Return _FontFamilyBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Returns a FontFamily rather than a String, so conversion from the stored name happens inside
    ''' GetMatchData.
    ''' </summary>
    Public Function GetFontFamily(data As Dictionary(Of String, String)) As FontFamily
        Return FontFamilyBindSetting.GetMatchData(Of FontFamily)(data)
    End Function

    Private _DisplayFormatBindSetting As BindSetting
    Public ReadOnly Property DisplayFormatBindSetting As BindSetting
        Get
            If IsNothing(_DisplayFormatBindSetting) Then
                _DisplayFormatBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.DisplayFormat)
                If IsNothing(_DisplayFormatBindSetting) Then
                    ' No default. What GetDisplayFormat returns for a new entry depends on
                    ' BindSetting and on the DisplayFormat type.
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.DisplayFormat)
                    BindSettings.Add(newBindSetting)
                    _DisplayFormatBindSetting = newBindSetting
                End If
            End If
            Return _DisplayFormatBindSetting
        End Get
    End Property
    Public Function GetDisplayFormat(data As Dictionary(Of String, String)) As DisplayFormat
        Return DisplayFormatBindSetting.GetMatchData(Of DisplayFormat)(data)
    End Function


    Private _OpacityBindSetting As BindSetting
    Public ReadOnly Property OpacityBindSetting As BindSetting
        Get
            If IsNothing(_OpacityBindSetting) Then
                _OpacityBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Opacity)
                If IsNothing(_OpacityBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Opacity)
                    ' New elements start at opacity 1, stored as text and requested as a Double by
                    ' GetOpacity.
                    newBindSetting.DefaultValue = "1"
                    BindSettings.Add(newBindSetting)
                    _OpacityBindSetting = newBindSetting
                End If
            End If
            Return _OpacityBindSetting
        End Get
    End Property
    Public Function GetOpacity(data As Dictionary(Of String, String)) As Double
        Return OpacityBindSetting.GetMatchData(Of Double)(data)
    End Function


    Private _IndependentValuePathBindSetting As BindSetting
    Public ReadOnly Property IndependentValuePathBindSetting As BindSetting
        Get
            If IsNothing(_IndependentValuePathBindSetting) Then
                _IndependentValuePathBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.IndependentValuePath)
                If IsNothing(_IndependentValuePathBindSetting) Then
                    ' The independent value path entry holds a column path as text. It has no
                    ' default, so a new chart entry starts with whatever Create provides.
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.IndependentValuePath)
                    BindSettings.Add(newBindSetting)
                    _IndependentValuePathBindSetting = newBindSetting
                End If
            End If
            Return _IndependentValuePathBindSetting
        End Get
    End Property
    Public Function GetIndependentValuePath(data As Dictionary(Of String, String)) As String
        Return IndependentValuePathBindSetting.GetMatchData(Of String)(data)
    End Function

    Private _DependentValuePathBindSetting As BindSetting
    Public ReadOnly Property DependentValuePathBindSetting As BindSetting
        Get
            If IsNothing(_DependentValuePathBindSetting) Then
                ' Takes the first DependentValuePath entry. DependentValuePath2BindSetting shares
                ' this entry type and tells the two apart only by their position in BindSettings.
                _DependentValuePathBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.DependentValuePath)
                If IsNothing(_DependentValuePathBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.DependentValuePath)
                    BindSettings.Add(newBindSetting)
                    _DependentValuePathBindSetting = newBindSetting
                End If
            End If
            Return _DependentValuePathBindSetting
        End Get
    End Property

    Private _ChartSeriesColorBindSetting As BindSetting
    Public ReadOnly Property ChartSeriesColorBindSetting As BindSetting
        Get
            If IsNothing(_ChartSeriesColorBindSetting) Then
                _ChartSeriesColorBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.ChartSeriesColor)
                If IsNothing(_ChartSeriesColorBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.ChartSeriesColor)
                    BindSettings.Add(newBindSetting)
                    ' FromRgb builds a fully opaque colour. Setting ScA to 0.8 on the next line
                    ' then lowers only the alpha channel, so the default keeps these three
                    ' components at 80 percent opacity.
                    Dim col = System.Windows.Media.Color.FromRgb(37, 58, 98)
                    col.ScA = 0.8
                    ' ToString writes the colour in WPF's hexadecimal ARGB text form. That text is
                    ' what GetChartSeriesColor later asks GetMatchData to read back as a Color.
                    newBindSetting.DefaultValue = col.ToString
                    _ChartSeriesColorBindSetting = newBindSetting
                End If
            End If
            Return _ChartSeriesColorBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Hands the whole sequence of rows to the entry's GetAllMatchedData and returns the colours it
    ''' yields. GetChartSeriesColor below evaluates only a single row.
    ''' </summary>
    Public Function GetChartSeriesColors(data As IEnumerable(Of Dictionary(Of String, String))) As IEnumerable(Of Color)
        Return ChartSeriesColorBindSetting.GetAllMatchedData(Of Color)(data)
    End Function
    Public Function GetChartSeriesColor(data As Dictionary(Of String, String)) As Color
        Return ChartSeriesColorBindSetting.GetMatchData(Of Color)(data)
    End Function

    Private _ChartSeries2ColorBindSetting As BindSetting
    Public ReadOnly Property ChartSeries2ColorBindSetting As BindSetting
        Get
            If IsNothing(_ChartSeries2ColorBindSetting) Then
                _ChartSeries2ColorBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.ChartSeries2Color)
                If IsNothing(_ChartSeries2ColorBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.ChartSeries2Color)
                    BindSettings.Add(newBindSetting)
                    ' Second series default, built the same way as the first: opaque RGB
                    ' components, then alpha lowered to 0.8.
                    Dim col = System.Windows.Media.Color.FromRgb(200, 59, 24)
                    col.ScA = 0.8
                    newBindSetting.DefaultValue = col.ToString
                    _ChartSeries2ColorBindSetting = newBindSetting
                End If
            End If
            Return _ChartSeries2ColorBindSetting
        End Get
    End Property
    Public Function GetChartSeries2Color(data As Dictionary(Of String, String)) As Color
        Return ChartSeries2ColorBindSetting.GetMatchData(Of Color)(data)
    End Function
    ''' <summary>
    ''' Reads the first DependentValuePath entry. GetDependentValue2Path reads the second.
    ''' </summary>
    Public Function GetDependentValuePath(data As Dictionary(Of String, String)) As String
        Return DependentValuePathBindSetting.GetMatchData(Of String)(data)
    End Function

    Private _DependentValuePath2BindSetting As BindSetting
    Public ReadOnly Property DependentValuePath2BindSetting As BindSetting
        Get
            ' Unlike the other accessors, this one chooses by position. With two or more
            ' DependentValuePath entries it takes the last one; with fewer it appends a new one.
            ' Example: if the list holds one such entry, a second is appended and becomes the
            ' last. If the list holds none and this accessor runs first, the entry it appends is
            ' the only one, and DependentValuePathBindSetting's FirstOrDefault later returns that
            ' same entry. With three entries, the middle one is reached by neither accessor.
            If IsNothing(_DependentValuePath2BindSetting) Then
                If BindSettings.Where(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.DependentValuePath).Count < 2 Then
                    ' Clears the local choice so that the Nothing check below creates and appends
                    ' a fresh entry.
                    _DependentValuePath2BindSetting = Nothing
                Else
                    _DependentValuePath2BindSetting = BindSettings.LastOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.DependentValuePath)
                End If
                If IsNothing(_DependentValuePath2BindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.DependentValuePath)
                    BindSettings.Add(newBindSetting)
                    _DependentValuePath2BindSetting = newBindSetting
                End If
            End If
            Return _DependentValuePath2BindSetting
        End Get
    End Property
    ''' <summary>
    ''' Same matching path as GetDependentValuePath, applied to the positional second entry.
    ''' </summary>
    Public Function GetDependentValue2Path(data As Dictionary(Of String, String)) As String
        Return DependentValuePath2BindSetting.GetMatchData(Of String)(data)
    End Function

    Private _RadiusBindSetting As BindSetting
    Public ReadOnly Property RadiusBindSetting As BindSetting
        Get
            If IsNothing(_RadiusBindSetting) Then
                _RadiusBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Radius)
                If IsNothing(_RadiusBindSetting) Then
                    ' No default radius is set, so GetRadius depends on how GetMatchData handles
                    ' an entry without a usable Double.
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Radius)
                    BindSettings.Add(newBindSetting)
                    _RadiusBindSetting = newBindSetting
                End If
            End If
            Return _RadiusBindSetting
        End Get
    End Property
    Public Function GetRadius(data As Dictionary(Of String, String)) As Double
        Return RadiusBindSetting.GetMatchData(Of Double)(data)
    End Function

    Private _StrokeBindSetting As BindSetting
    Public ReadOnly Property StrokeBindSetting As BindSetting
        Get
            If IsNothing(_StrokeBindSetting) Then
                _StrokeBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Stroke)
                If IsNothing(_StrokeBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Stroke)
                    ' New outlines start black. StrokeThickness below has no default.
                    newBindSetting.DefaultValue = Colors.Black.ToString()
                    BindSettings.Add(newBindSetting)
                    _StrokeBindSetting = newBindSetting
                End If
            End If
            Return _StrokeBindSetting
        End Get
    End Property
    Public Function GetStroke(data As Dictionary(Of String, String)) As Color
        Return StrokeBindSetting.GetMatchData(Of Color)(data)
    End Function

    Private _StrokeThicknessBindSetting As BindSetting
    Public ReadOnly Property StrokeThicknessBindSetting As BindSetting
        Get
            If IsNothing(_StrokeThicknessBindSetting) Then
                _StrokeThicknessBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.StrokeThickness)
                If IsNothing(_StrokeThicknessBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.StrokeThickness)
                    BindSettings.Add(newBindSetting)
                    _StrokeThicknessBindSetting = newBindSetting
                End If
            End If
            Return _StrokeThicknessBindSetting
        End Get
    End Property
    Public Function GetStrokeThickness(data As Dictionary(Of String, String)) As Double
        Return StrokeThicknessBindSetting.GetMatchData(Of Double)(data)
    End Function

    Private _SortBindSetting As BindSetting
    Public ReadOnly Property SortBindSetting As BindSetting
        Get
            If IsNothing(_SortBindSetting) Then
                _SortBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Sort)
                If IsNothing(_SortBindSetting) Then
                    ' No default for the sort entry. GetSort returns it as text.
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Sort)
                    BindSettings.Add(newBindSetting)
                    _SortBindSetting = newBindSetting
                End If
            End If
            Return _SortBindSetting
        End Get
    End Property
    Public Function GetSort(data As Dictionary(Of String, String)) As String
        Return SortBindSetting.GetMatchData(Of String)(data)
    End Function
    Private _OrderBindSetting As BindSetting
    Public ReadOnly Property OrderBindSetting As BindSetting
        Get
            If IsNothing(_OrderBindSetting) Then
                _OrderBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Order)
                If IsNothing(_OrderBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Order)
                    BindSettings.Add(newBindSetting)
                    ' The default is assigned after the entry is added to BindSettings, and the
                    ' new entry is also what gets cached. Order entries start as
                    ' Boolean.TrueString.
                    newBindSetting.DefaultValue = Boolean.TrueString
                    _OrderBindSetting = newBindSetting
                End If
            End If
            Return _OrderBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Returns the Order entry as a Boolean for the given row.
    ''' </summary>
    Public Function GetOrder(data As Dictionary(Of String, String)) As Boolean
        Return OrderBindSetting.GetMatchData(Of Boolean)(data)
    End Function
    Private _MinimumBindSetting As BindSetting
    Public ReadOnly Property MinimumBindSetting As BindSetting
        Get
            If IsNothing(_MinimumBindSetting) Then
                _MinimumBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Minimum)
                If IsNothing(_MinimumBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Minimum)
                    ' Only a ProgressBar gets a default, 0. Other kinds keep Create's default. As
                    ' with Foreground, the choice is fixed when the accessor is first read.
                    If ViewContentsType = ViewContentsTypes.ProgressBar Then
                        newBindSetting.DefaultValue = "0"
                    End If
                    BindSettings.Add(newBindSetting)
                    _MinimumBindSetting = newBindSetting
                End If
            End If
            Return _MinimumBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Double form used for plain numeric ranges. The generic overload below reaches the same
    ''' entry.
    ''' </summary>
    Public Function GetMinimum(data As Dictionary(Of String, String)) As Double
        Return MinimumBindSetting.GetMatchData(Of Double)(data)
    End Function
    ''' <summary>
    ''' Escaped identifier with the same name as GetMinimum. It overloads by type parameter, so a
    ''' caller can ask GetMatchData for a type other than Double from the same Minimum entry.
    ''' </summary>
    Public Function [GetMinimum](Of T)(data As Dictionary(Of String, String)) As T
        Return MinimumBindSetting.GetMatchData(Of T)(data)
    End Function
    Private _ChartTypeAxis2BindSetting As BindSetting
    Public ReadOnly Property ChartTypeAxis2BindSetting As BindSetting
        Get
            If IsNothing(_ChartTypeAxis2BindSetting) Then
                _ChartTypeAxis2BindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.ChartType2)
                If IsNothing(_ChartTypeAxis2BindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.ChartType2)
                    ' The default is the なし member of ViewParts.ChartType, written as its name.
                    ' GetChartType2 leaves the result type to the caller, who must request a type
                    ' that this text can become.
                    newBindSetting.DefaultValue = ViewParts.ChartType.なし.ToString()
                    BindSettings.Add(newBindSetting)
                    _ChartTypeAxis2BindSetting = newBindSetting
                End If
            End If
            Return _ChartTypeAxis2BindSetting
        End Get
    End Property
    Public Function GetChartType2(Of T)(data As Dictionary(Of String, String)) As T
        Return ChartTypeAxis2BindSetting.GetMatchData(Of T)(data)
    End Function

    Private _Minimum2BindSetting As BindSetting
    Public ReadOnly Property Minimum2BindSetting As BindSetting
        Get
            ' Same positional rule as DependentValuePath2BindSetting. The last Minimum entry is
            ' used once there are two or more; otherwise a new one is appended. Reading this
            ' accessor first on a list with no Minimum entry creates the entry that
            ' MinimumBindSetting will then also return.
            If IsNothing(_Minimum2BindSetting) Then
                If BindSettings.Where(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Minimum).Count < 2 Then
                    _Minimum2BindSetting = Nothing
                Else
                    _Minimum2BindSetting = BindSettings.LastOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Minimum)
                End If
                If IsNothing(_Minimum2BindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Minimum)
                    ' The ProgressBar default is repeated for the second axis, so a new second
                    ' minimum also starts at 0.
                    If ViewContentsType = ViewContentsTypes.ProgressBar Then
                        newBindSetting.DefaultValue = "0"
                    End If
                    BindSettings.Add(newBindSetting)
                    _Minimum2BindSetting = newBindSetting
                End If
            End If
            Return _Minimum2BindSetting
        End Get
    End Property
    Public Function GetMinimum2(data As Dictionary(Of String, String)) As Double
        Return Minimum2BindSetting.GetMatchData(Of Double)(data)
    End Function
    ''' <summary>
    ''' Generic twin of GetMinimum2, reading the same positional entry.
    ''' </summary>
    Public Function GetMinimum2(Of T)(data As Dictionary(Of String, String)) As T
        Return Minimum2BindSetting.GetMatchData(Of T)(data)
    End Function

    Private _MaximumBindSetting As BindSetting
    Public ReadOnly Property MaximumBindSetting As BindSetting
        Get
            If IsNothing(_MaximumBindSetting) Then
                _MaximumBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Maximum)
                If IsNothing(_MaximumBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Maximum)
                    ' A ProgressBar's range runs 0 to 100 by default. With Value's default of 50
                    ' below, a new bar starts halfway.
                    If ViewContentsType = ViewContentsTypes.ProgressBar Then
                        newBindSetting.DefaultValue = "100"
                    End If
                    BindSettings.Add(newBindSetting)
                    _MaximumBindSetting = newBindSetting
                End If
            End If
            Return _MaximumBindSetting
        End Get
    End Property
    Public Function GetMaximum(data As Dictionary(Of String, String)) As Double
        Return MaximumBindSetting.GetMatchData(Of Double)(data)
    End Function
    Public Function [GetMaximum](Of T)(data As Dictionary(Of String, String)) As T
        Return MaximumBindSetting.GetMatchData(Of T)(data)
    End Function

    Private _Maximum2BindSetting As BindSetting
    Public ReadOnly Property Maximum2BindSetting As BindSetting
        Get
            ' The positional rule again, for Maximum entries: the last one is used when two or
            ' more exist; otherwise one is appended, with 100 as the default for a ProgressBar.
            If IsNothing(_Maximum2BindSetting) Then
                If BindSettings.Where(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Maximum).Count < 2 Then
                    _Maximum2BindSetting = Nothing
                Else
                    _Maximum2BindSetting = BindSettings.LastOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Maximum)
                End If
                If IsNothing(_Maximum2BindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Maximum)
                    If ViewContentsType = ViewContentsTypes.ProgressBar Then
                        newBindSetting.DefaultValue = "100"
                    End If
                    BindSettings.Add(newBindSetting)
                    _Maximum2BindSetting = newBindSetting
                End If
            End If
            Return _Maximum2BindSetting
        End Get
    End Property
    Public Function GetMaximum2(data As Dictionary(Of String, String)) As Double
        Return Maximum2BindSetting.GetMatchData(Of Double)(data)
    End Function
    ''' <summary>
    ''' Generic twin of GetMaximum2.
    ''' </summary>
    Public Function GetMaximum2(Of T)(data As Dictionary(Of String, String)) As T
        Return Maximum2BindSetting.GetMatchData(Of T)(data)
    End Function

    Private _ValueBindSetting As BindSetting
    Public ReadOnly Property ValueBindSetting As BindSetting
        Get
            If IsNothing(_ValueBindSetting) Then
                _ValueBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Value)
                If IsNothing(_ValueBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Value)
                    ' Default 50 for a ProgressBar only. With Minimum 0 and Maximum 100 that is
                    ' the midpoint of the default range.
                    If ViewContentsType = ViewContentsTypes.ProgressBar Then
                        newBindSetting.DefaultValue = "50"
                    End If
                    BindSettings.Add(newBindSetting)
                    _ValueBindSetting = newBindSetting
                End If
            End If
            Return _ValueBindSetting
        End Get
    End Property
    Public Function GetValue(data As Dictionary(Of String, String)) As Double
        Return ValueBindSetting.GetMatchData(Of Double)(data)
    End Function

    Private _VisibilityBindSetting As BindSetting
    Public ReadOnly Property VisibilityBindSetting As BindSetting
        Get
            If IsNothing(_VisibilityBindSetting) Then
                _VisibilityBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Visibility)
                If IsNothing(_VisibilityBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Visibility)
                    ' Elements are visible by default. GetVisibility can still switch this off per
                    ' row through the entry's matching.
                    newBindSetting.DefaultValue = Boolean.TrueString
                    BindSettings.Add(newBindSetting)
                    _VisibilityBindSetting = newBindSetting
                End If
            End If
            Return _VisibilityBindSetting
        End Get
    End Property
    Public Function GetVisibility(data As Dictionary(Of String, String)) As Boolean
        Return VisibilityBindSetting.GetMatchData(Of Boolean)(data)
    End Function

    Private _RotateAnimationBindSetting As BindSetting
    Public ReadOnly Property RotateAnimationBindSetting As BindSetting
        Get
            If IsNothing(_RotateAnimationBindSetting) Then
                _RotateAnimationBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.RotateAnimation)
                If IsNothing(_RotateAnimationBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.RotateAnimation)
                    ' Each animation entry defaults to the None member of its own Contents enum.
                    ' The Rotate, Blink and Move entries are independent of each other.
                    newBindSetting.DefaultValue = Contents.RotateAnimationTypes.None.ToString
                    BindSettings.Add(newBindSetting)
                    _RotateAnimationBindSetting = newBindSetting
                End If
            End If
            Return _RotateAnimationBindSetting
        End Get
    End Property
    ''' <summary>
    ''' The stored member name must belong to Contents.RotateAnimationTypes for this enum request to
    ''' succeed.
    ''' </summary>
    Public Function GetRotateAnimation(data As Dictionary(Of String, String)) As Contents.RotateAnimationTypes
        Return RotateAnimationBindSetting.GetMatchData(Of Contents.RotateAnimationTypes)(data)
    End Function

    Private _BlinkAnimationBindSetting As BindSetting
    Public ReadOnly Property BlinkAnimationBindSetting As BindSetting
        Get
            If IsNothing(_BlinkAnimationBindSetting) Then
                _BlinkAnimationBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.BlinkAnimation)
                If IsNothing(_BlinkAnimationBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.BlinkAnimation)
                    newBindSetting.DefaultValue = Contents.BlinkAnimationTypes.None.ToString
                    BindSettings.Add(newBindSetting)
                    _BlinkAnimationBindSetting = newBindSetting
                End If
            End If
            Return _BlinkAnimationBindSetting
        End Get
    End Property
    Public Function GetBlinkAnimation(data As Dictionary(Of String, String)) As Contents.BlinkAnimationTypes
        Return BlinkAnimationBindSetting.GetMatchData(Of Contents.BlinkAnimationTypes)(data)
    End Function

    Private _MoveAnimationBindSetting As BindSetting
    Public ReadOnly Property MoveAnimationBindSetting As BindSetting
        Get
            If IsNothing(_MoveAnimationBindSetting) Then
                _MoveAnimationBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.MoveAnimation)
                If IsNothing(_MoveAnimationBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.MoveAnimation)
                    newBindSetting.DefaultValue = Contents.MoveAnimationTypes.None.ToString
                    BindSettings.Add(newBindSetting)
                    _MoveAnimationBindSetting = newBindSetting
                End If
            End If
            Return _MoveAnimationBindSetting
        End Get
    End Property
    Public Function GetMoveAnimation(data As Dictionary(Of String, String)) As Contents.MoveAnimationTypes
        Return MoveAnimationBindSetting.GetMatchData(Of Contents.MoveAnimationTypes)(data)
    End Function

    Private _TextWrapBindSetting As BindSetting
    ''' <summary>
    ''' The property is named IsTextWrapBindSetting, while its backing field is
    ''' _TextWrapBindSetting. Wrapping is off by default.
    ''' </summary>
    Public ReadOnly Property IsTextWrapBindSetting As BindSetting
        Get
            If IsNothing(_TextWrapBindSetting) Then
                _TextWrapBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TextWrap)
                If IsNothing(_TextWrapBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TextWrap)
                    newBindSetting.DefaultValue = Boolean.FalseString
                    BindSettings.Add(newBindSetting)
                    _TextWrapBindSetting = newBindSetting
                End If
            End If
            Return _TextWrapBindSetting
        End Get
    End Property
    Public Function IsTextWrap(data As Dictionary(Of String, String)) As Boolean
        Return IsTextWrapBindSetting.GetMatchData(Of Boolean)(data)
    End Function

    Private _IsTickLabelAutoSkipBindSetting As BindSetting
    Public ReadOnly Property IsTickLabelAutoSkipBindSetting As BindSetting
        Get
            If IsNothing(_IsTickLabelAutoSkipBindSetting) Then
                ' Tick-label auto-skip defaults to True. It is read through IsTickLabelAutoSkip,
                ' declared further down after the grid-line colour.
                _IsTickLabelAutoSkipBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TickLabelAutoSkip)
                If IsNothing(_IsTickLabelAutoSkipBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TickLabelAutoSkip)
                    newBindSetting.DefaultValue = Boolean.TrueString
                    BindSettings.Add(newBindSetting)
                    _IsTickLabelAutoSkipBindSetting = newBindSetting
                End If
            End If
            Return _IsTickLabelAutoSkipBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Reads the IsVisibleValueLabel entry declared below. Value labels are hidden by default.
    ''' </summary>
    Public Function IsVisibleValueLabel(data As Dictionary(Of String, String)) As Boolean
        Return IsVisibleValueLabelBindSetting.GetMatchData(Of Boolean)(data)
    End Function
    Private _IsVisibleValueLabelBindSetting As BindSetting
    Public ReadOnly Property IsVisibleValueLabelBindSetting As BindSetting
        Get
            If IsNothing(_IsVisibleValueLabelBindSetting) Then
                _IsVisibleValueLabelBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.IsVisibleValueLabel)
                If IsNothing(_IsVisibleValueLabelBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.IsVisibleValueLabel)
                    newBindSetting.DefaultValue = Boolean.FalseString
                    BindSettings.Add(newBindSetting)
                    _IsVisibleValueLabelBindSetting = newBindSetting
                End If
            End If
            Return _IsVisibleValueLabelBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Named IsVisibleXAsixLabelTicks, but it reads the IsVisibleValueAxisLabelTicks entry, which
    ''' defaults to True.
    ''' </summary>
    Public Function IsVisibleXAsixLabelTicks(data As Dictionary(Of String, String)) As Boolean
        Return IsVisibleValueAxisLabelTicksBindSetting.GetMatchData(Of Boolean)(data)
    End Function
    Private _IsVisibleValueAxisLabelTicksBindSetting As BindSetting
    Public ReadOnly Property IsVisibleValueAxisLabelTicksBindSetting As BindSetting
        Get
            If IsNothing(_IsVisibleValueAxisLabelTicksBindSetting) Then
                _IsVisibleValueAxisLabelTicksBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.IsVisibleValueAxisLabelTicks)
                If IsNothing(_IsVisibleValueAxisLabelTicksBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.IsVisibleValueAxisLabelTicks)
                    newBindSetting.DefaultValue = Boolean.TrueString
                    BindSettings.Add(newBindSetting)
                    _IsVisibleValueAxisLabelTicksBindSetting = newBindSetting
                End If
            End If
            Return _IsVisibleValueAxisLabelTicksBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Reads the legend entry declared below. Legends are off by default.
    ''' </summary>
    Public Function IsDisplayChartLegend(data As Dictionary(Of String, String)) As Boolean
        Return IsDisplayChartLegendBindSetting.GetMatchData(Of Boolean)(data)
    End Function
    Private _IsDisplayChartLegendBindSetting As BindSetting
    Public ReadOnly Property IsDisplayChartLegendBindSetting As BindSetting
        Get
            If IsNothing(_IsDisplayChartLegendBindSetting) Then
                _IsDisplayChartLegendBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.IsDisplayChartLegend)
                If IsNothing(_IsDisplayChartLegendBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.IsDisplayChartLegend)
                    newBindSetting.DefaultValue = Boolean.FalseString
                    BindSettings.Add(newBindSetting)
                    _IsDisplayChartLegendBindSetting = newBindSetting
                End If
            End If
            Return _IsDisplayChartLegendBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Reads the grid-line colour entry declared just below.
    ''' </summary>
    Public Function GetGridLineColor(data As Dictionary(Of String, String)) As Color
        Return GridLineColorBindSetting.GetMatchData(Of Color)(data)
    End Function
    Private _GridLineColorBindSetting As BindSetting
    Public ReadOnly Property GridLineColorBindSetting As BindSetting
        Get
            If IsNothing(_GridLineColorBindSetting) Then
                _GridLineColorBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.GridLineColor)
                If IsNothing(_GridLineColorBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.GridLineColor)
                    ' Black at ScA 0.1, which gives faint lines at 10 percent opacity. It is
                    ' stored in the same hexadecimal form as the series colours.
                    Dim col = System.Windows.Media.Color.FromRgb(0, 0, 0)
                    col.ScA = 0.1
                    newBindSetting.DefaultValue = col.ToString
                    BindSettings.Add(newBindSetting)
                    _GridLineColorBindSetting = newBindSetting
                End If
            End If
            Return _GridLineColorBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Getter for the auto-skip entry declared earlier, next to the value-label entries.
    ''' </summary>
    Public Function IsTickLabelAutoSkip(data As Dictionary(Of String, String)) As Boolean
        Return IsTickLabelAutoSkipBindSetting.GetMatchData(Of Boolean)(data)
    End Function

    Private _UrlBindSetting As BindSetting
    Public ReadOnly Property UrlBindSetting As BindSetting
        Get
            If IsNothing(_UrlBindSetting) Then
                _UrlBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Url)
                If IsNothing(_UrlBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Url)
                    ' The default is a bare scheme prefix with no host, so a new link element
                    ' carries an incomplete address until it is edited or bound.
                    newBindSetting.DefaultValue = "http://"
                    BindSettings.Add(newBindSetting)
                    _UrlBindSetting = newBindSetting
                End If
            End If
            Return _UrlBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Returns the address as text. Opening it is left to callers, which read GetLinkOpenBehavior.
    ''' </summary>
    Public Function GetUrl(data As Dictionary(Of String, String)) As String
        Return UrlBindSetting.GetMatchData(Of String)(data)
    End Function
    Private _UserBindSetting As BindSetting
    Public ReadOnly Property UserBindSetting As BindSetting
        Get
            If IsNothing(_UserBindSetting) Then
                ' The User and Password entries below have no defaults. Both are returned as plain
                ' text through GetMatchData, like any other string attribute.
                _UserBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.User)
                If IsNothing(_UserBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.User)
                    BindSettings.Add(newBindSetting)
                    _UserBindSetting = newBindSetting
                End If
            End If
            Return _UserBindSetting
        End Get
    End Property
    Public Function GetUser(data As Dictionary(Of String, String)) As String
        Return UserBindSetting.GetMatchData(Of String)(data)
    End Function

    Private _PasswordBindSetting As BindSetting
    Public ReadOnly Property PasswordBindSetting As BindSetting
        Get
            If IsNothing(_PasswordBindSetting) Then
                _PasswordBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.Password)
                If IsNothing(_PasswordBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.Password)
                    BindSettings.Add(newBindSetting)
                    _PasswordBindSetting = newBindSetting
                End If
            End If
            Return _PasswordBindSetting
        End Get
    End Property
    Public Function GetPassword(data As Dictionary(Of String, String)) As String
        Return PasswordBindSetting.GetMatchData(Of String)(data)
    End Function

    Private _IsNetworkBindSetting As BindSetting
    Public ReadOnly Property IsNetworkBindSetting As BindSetting
        Get
            If IsNothing(_IsNetworkBindSetting) Then
                _IsNetworkBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.IsNetwork)
                If IsNothing(_IsNetworkBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.IsNetwork)
                    BindSettings.Add(newBindSetting)
                    ' Defaults to False. As with Order, the value is set after the entry is added
                    ' to the list.
                    newBindSetting.DefaultValue = Boolean.FalseString
                    _IsNetworkBindSetting = newBindSetting
                End If
            End If
            Return _IsNetworkBindSetting
        End Get
    End Property
    Public Function GetIsNetwork(data As Dictionary(Of String, String)) As Boolean
        Return IsNetworkBindSetting.GetMatchData(Of Boolean)(data)
    End Function

    ''' <summary>
    ''' 「True」だった場合、Control Panelを表示します
    ''' </summary>
    Private _IsDisplayCameraControlPanelBindSetting As BindSetting
    ''' <summary>
    ''' Reads the camera control panel entry, whose backing field is declared just above with its
    ''' own summary.
    ''' </summary>
    Public Function IsDisplayControlPanel(data As Dictionary(Of String, String)) As Boolean
        Return IsDisplayControlPanelBindSetting.GetMatchData(Of Boolean)(data)
    End Function
    Public ReadOnly Property IsDisplayControlPanelBindSetting As BindSetting
        Get
            If IsNothing(_IsDisplayCameraControlPanelBindSetting) Then
                _IsDisplayCameraControlPanelBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.IsDisplayCameraControlPanel)
                If IsNothing(_IsDisplayCameraControlPanelBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.IsDisplayCameraControlPanel)
                    BindSettings.Add(newBindSetting)
                    ' Panel display defaults to True.
                    newBindSetting.DefaultValue = Boolean.TrueString
                    _IsDisplayCameraControlPanelBindSetting = newBindSetting
                End If
            End If
            Return _IsDisplayCameraControlPanelBindSetting
        End Get
    End Property


    ''' <summary>
    ''' Requests an Integer from the View entry. The entry has no default here, so a new one relies
    ''' on GetMatchData's handling of its Create value.
    ''' </summary>
    Public Function GetViewId(data As Dictionary(Of String, String)) As Integer
        Return ViewBindSetting.GetMatchData(Of Integer)(data)
    End Function
    Private _ViewBindSetting As BindSetting
    Public ReadOnly Property ViewBindSetting As BindSetting
        Get
            If IsNothing(_ViewBindSetting) Then
                _ViewBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.View)
                If IsNothing(_ViewBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.View)
                    BindSettings.Add(newBindSetting)
                    _ViewBindSetting = newBindSetting
                End If
            End If
            Return _ViewBindSetting
        End Get
    End Property

    ''' <summary>
    ''' Converts the AutoPosition entry's DefaultValue with Convert.ToInt32. A Nothing string yields
    ''' 0, and text that is not an integer throws FormatException.
    ''' </summary>
    Public Function GetAutoPositionOffset(data As Dictionary(Of String, String)) As Integer
        Return Convert.ToInt32(AutoPositionBindSetting.DefaultValue)
    End Function

    ''' <summary>
    ''' Returns the zero-based index of the first row that satisfies the AutoPosition entry's
    ''' predicate. Example: rows a, b, c where only b matches gives 1. If no row matches, or the
    ''' sequence is empty, the result is also 0, so callers cannot tell "first row" from "no match".
    ''' </summary>
    Public Function GetAutoPositionStartIndex(datas As IEnumerable(Of Dictionary(Of String, String))) As Integer
        Dim matchedIndex = 0
        For Each data As Dictionary(Of String, String) In datas
            If AutoPositionBindSetting.IsMatchByPredicate(data) Then
                Return matchedIndex
            End If
            matchedIndex += 1
        Next

        Return 0
    End Function
    Private _AutoScrollIntervalBindSetting As BindSetting
    Public ReadOnly Property AutoScrollIntervalBindSetting As BindSetting
        Get
            If IsNothing(_AutoScrollIntervalBindSetting) Then
                _AutoScrollIntervalBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.AutoScrollInterval)
                If IsNothing(_AutoScrollIntervalBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.AutoScrollInterval)
                    BindSettings.Add(newBindSetting)
                    _AutoScrollIntervalBindSetting = newBindSetting
                End If
            End If
            Return _AutoScrollIntervalBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Requests a nullable Integer, so callers have to handle a result without a value.
    ''' </summary>
    Public Function GetAutoScrollInterval(data As Dictionary(Of String, String)) As Integer?
        Return AutoScrollIntervalBindSetting.GetMatchData(Of Integer?)(data)
    End Function
    ''' <summary>
    ''' Checks only the stored DefaultValue text of both auto-scroll entries, not any row data. It
    ''' returns True only when both are neither Nothing nor empty. Reading it also creates either
    ''' entry if it is missing.
    ''' </summary>
    Public Function UseAutoScroll() As Boolean
        Return Not String.IsNullOrEmpty(AutoScrollIntervalBindSetting.DefaultValue) AndAlso
            Not String.IsNullOrEmpty(AutoScrollRowCountBindSetting.DefaultValue)
    End Function

    Private _AutoScrollRowCountBindSetting As BindSetting
    Public ReadOnly Property AutoScrollRowCountBindSetting As BindSetting
        Get
            If IsNothing(_AutoScrollRowCountBindSetting) Then
                _AutoScrollRowCountBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.AutoScrollRowCount)
                If IsNothing(_AutoScrollRowCountBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.AutoScrollRowCount)
                    BindSettings.Add(newBindSetting)
                    _AutoScrollRowCountBindSetting = newBindSetting
                End If
            End If
            Return _AutoScrollRowCountBindSetting
        End Get
    End Property
    Public Function GetAutoScrollRowCount(data As Dictionary(Of String, String)) As Integer?
        Return AutoScrollRowCountBindSetting.GetMatchData(Of Integer?)(data)
    End Function

    ''' <summary>
    ''' Auto-positioning counts as on when the AutoPosition entry has at least one condition. If
    ''' Conditions is Nothing, the null-conditional call yields no value and If falls back to False.
    ''' </summary>
    Public Function IsAutoPosition() As Boolean
        Return If(AutoPositionBindSetting.Conditions?.Any, False)
    End Function

    Private _AutoPositionBindSetting As BindSetting
    Public ReadOnly Property AutoPositionBindSetting As BindSetting
        Get
            If IsNothing(_AutoPositionBindSetting) Then
                _AutoPositionBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.AutoPosition)
                If IsNothing(_AutoPositionBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.AutoPosition)
                    BindSettings.Add(newBindSetting)
                    _AutoPositionBindSetting = newBindSetting
                End If
            End If
            Return _AutoPositionBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Column settings kept apart from BindSettings. Create initializes the list; the plain
    ''' constructor leaves it Nothing.
    ''' </summary>
    Private _ViewContentsColumnProperties As List(Of ViewContentsColumnProperty)
    Public Property ViewContentsColumnProperties As List(Of ViewContentsColumnProperty)
        Get
            Return _ViewContentsColumnProperties
        End Get
        Set(value As List(Of ViewContentsColumnProperty))
            _ViewContentsColumnProperties = value
        End Set
    End Property

    ''' <summary>
    ''' Wraps the column definition in a new ViewContentsColumnProperty and gives it an ID from
    ''' GetNewId over the current list before adding it. The list must already exist, as it does
    ''' after Create.
    ''' </summary>
    Public Sub AddViewContentsColumnProperty(columnDefinition As ColumnDefinition)
        Dim newItem = ViewContentsColumnProperty.Create(columnDefinition)
        newItem.ID = GetNewId(ViewContentsColumnProperties)
        ViewContentsColumnProperties.Add(newItem)
    End Sub

    ''' <summary>
    ''' Returns True as soon as any row satisfies the Audio entry's predicate, so later rows are not
    ''' examined. An empty sequence returns False.
    ''' </summary>
    Public Function ShouldPlaySound(datas As IEnumerable(Of Dictionary(Of String, String))) As Boolean
        For Each data As Dictionary(Of String, String) In datas
            If AudioBindSetting.IsMatchByPredicate(data) Then
                Return True
            End If
        Next

        Return False
    End Function

    Private _TimelineChartTimeUnitStartTimeColumnBindSetting As BindSetting
    Public ReadOnly Property TimelineChartTimeUnitStartTimeColumnBindSetting As BindSetting
        Get
            If IsNothing(_TimelineChartTimeUnitStartTimeColumnBindSetting) Then
                ' The timeline accessors below follow the usual first-entry rule. Each one uses
                ' its own entry type, so start, end, label and colour columns never share entries.
                _TimelineChartTimeUnitStartTimeColumnBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TimelineChartTimeUnitStartTimeColumn)
                If IsNothing(_TimelineChartTimeUnitStartTimeColumnBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TimelineChartTimeUnitStartTimeColumn)
                    BindSettings.Add(newBindSetting)
                    _TimelineChartTimeUnitStartTimeColumnBindSetting = newBindSetting
                End If
            End If
            Return _TimelineChartTimeUnitStartTimeColumnBindSetting
        End Get
    End Property

    Private _TimelineChartTimeUnitEndTimeColumnBindSetting As BindSetting
    Public ReadOnly Property TimelineChartTimeUnitEndTimeColumnBindSetting As BindSetting
        Get
            If IsNothing(_TimelineChartTimeUnitEndTimeColumnBindSetting) Then
                _TimelineChartTimeUnitEndTimeColumnBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TimelineChartTimeUnitEndTimeColumn)
                If IsNothing(_TimelineChartTimeUnitEndTimeColumnBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TimelineChartTimeUnitEndTimeColumn)
                    BindSettings.Add(newBindSetting)
                    _TimelineChartTimeUnitEndTimeColumnBindSetting = newBindSetting
                End If
            End If
            Return _TimelineChartTimeUnitEndTimeColumnBindSetting
        End Get
    End Property

    Private _TimelineChartStartTimeColumnBindSetting As BindSetting
    Public ReadOnly Property TimelineChartStartTimeColumnBindSetting As BindSetting
        Get
            If IsNothing(_TimelineChartStartTimeColumnBindSetting) Then
                ' Although the property and field names contain Column, the entry type searched
                ' for here is TimelineChartStartTime. The end-time accessor below follows the same
                ' pattern.
                _TimelineChartStartTimeColumnBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TimelineChartStartTime)
                If IsNothing(_TimelineChartStartTimeColumnBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TimelineChartStartTime)
                    BindSettings.Add(newBindSetting)
                    _TimelineChartStartTimeColumnBindSetting = newBindSetting
                End If
            End If
            Return _TimelineChartStartTimeColumnBindSetting
        End Get
    End Property

    Private _TimelineChartEndTimeColumnBindSetting As BindSetting
    Public ReadOnly Property TimelineChartEndTimeColumnBindSetting As BindSetting
        Get
            If IsNothing(_TimelineChartEndTimeColumnBindSetting) Then
                _TimelineChartEndTimeColumnBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TimelineChartEndTime)
                If IsNothing(_TimelineChartEndTimeColumnBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TimelineChartEndTime)
                    BindSettings.Add(newBindSetting)
                    _TimelineChartEndTimeColumnBindSetting = newBindSetting
                End If
            End If
            Return _TimelineChartEndTimeColumnBindSetting
        End Get
    End Property

    Private _TimelineChartTimeUnitLabelColumnBindSetting As BindSetting
    Public ReadOnly Property TimelineChartTimeUnitLabelColumnBindSetting As BindSetting
        Get
            If IsNothing(_TimelineChartTimeUnitLabelColumnBindSetting) Then
                _TimelineChartTimeUnitLabelColumnBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TimelineChartTimeUnitLabelColumn)
                If IsNothing(_TimelineChartTimeUnitLabelColumnBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TimelineChartTimeUnitLabelColumn)
                    BindSettings.Add(newBindSetting)
                    ' The only timeline entry given an explicit default, an empty string, set
                    ' after the entry is added.
                    newBindSetting.DefaultValue = String.Empty
                    _TimelineChartTimeUnitLabelColumnBindSetting = newBindSetting
                End If
            End If
            Return _TimelineChartTimeUnitLabelColumnBindSetting
        End Get
    End Property

    Private _TimelineChartTimeUnitRowColorBindSetting As BindSetting
    Public ReadOnly Property TimelineChartTimeUnitRowColorBindSetting As BindSetting
        Get
            If IsNothing(_TimelineChartTimeUnitRowColorBindSetting) Then
                _TimelineChartTimeUnitRowColorBindSetting = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.TimelineChartTimeUnitColor)
                If IsNothing(_TimelineChartTimeUnitRowColorBindSetting) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.TimelineChartTimeUnitColor)
                    newBindSetting.DefaultValue = Colors.Transparent.ToString()
                    BindSettings.Add(newBindSetting)
                    _TimelineChartTimeUnitRowColorBindSetting = newBindSetting
                End If
            End If
            Return _TimelineChartTimeUnitRowColorBindSetting
        End Get
    End Property
    ''' <summary>
    ''' Returns the row colour for one timeline row. It starts transparent, like the other colour
    ''' defaults.
    ''' </summary>
    Public Function GetTimelineChartTimeUnitRowColor(data As Dictionary(Of String, String)) As Color
        Return TimelineChartTimeUnitRowColorBindSetting.GetMatchData(Of Color)(data)
    End Function

    ''' <summary>
    ''' Backing field for ShouldOpenLinkInNewWindowBindSetting. Unlike the other fields, its name
    ''' lacks the BindSetting suffix.
    ''' </summary>
    Private _ShouldOpenLinkInNewWindow As BindSetting
    Public ReadOnly Property ShouldOpenLinkInNewWindowBindSetting As BindSetting
        Get
            If IsNothing(_ShouldOpenLinkInNewWindow) Then
                _ShouldOpenLinkInNewWindow = BindSettings.FirstOrDefault(Function(c) c.BindSettingType = BindSetting.BindSettingTypes.ShouldOpenLinkInNewWindow)
                If IsNothing(_ShouldOpenLinkInNewWindow) Then
                    Dim newBindSetting = BindSetting.Create(BindSetting.BindSettingTypes.ShouldOpenLinkInNewWindow)
                    newBindSetting.DefaultValue = Boolean.FalseString
                    BindSettings.Add(newBindSetting)
                    _ShouldOpenLinkInNewWindow = newBindSetting
                End If
            End If
            Return _ShouldOpenLinkInNewWindow
        End Get
    End Property

    ''' <summary>
    ''' Turns the Boolean entry into the LinkOpenBehavior enum: True gives NewWindow, and False, the
    ''' default, gives CurrentWindow.
    ''' </summary>
    Public Function GetLinkOpenBehavior(data As Dictionary(Of String, String)) As LinkOpenBehavior
        Dim shouldOpenInNewWindow As Boolean = ShouldOpenLinkInNewWindowBindSetting.GetMatchData(Of Boolean)(data)
        Return If(shouldOpenInNewWindow, LinkOpenBehavior.NewWindow, LinkOpenBehavior.CurrentWindow)
    End Function

    ''' <summary>
    ''' Copies the scalar fields, then each bind-setting entry and column property through their own
    ''' Clone. None of the cached private fields are copied, so the copy's accessors resolve afresh
    ''' against its own list.
    ''' </summary>
    Public Function Clone() As ViewContents
        Dim newItem = ViewContents.Create
        ' Replaces the list Create made. Together with the Clear call below, the copy starts from
        ' an empty list, and the loop fills it in the source order. That order matters because the
        ' positional accessors such as Minimum2BindSetting choose entries by their place in the
        ' list.
        newItem.BindSettings = New List(Of BindSetting)
        newItem.ViewContentsType = ViewContentsType
        newItem.Name = Name
        newItem.Top = Top
        newItem.Left = Left
        newItem.Width = Width
        newItem.Height = Height
        newItem.ZIndex = ZIndex
        newItem.Angle = Angle
        newItem.BindSettings.Clear()
        ' Reads BindSettings.Count, so the source must have a non-null BindSettings list. An
        ' instance built with New and never given one throws here.
        For index = 0 To BindSettings.Count - 1
            newItem.BindSettings.Add(BindSettings(index).Clone)
        Next

        ' The source may hold Nothing here when it was built with New. The copy, made by Create,
        ' always has a list, which then simply stays empty.
        If Not IsNothing(ViewContentsColumnProperties) Then
            For Each item In ViewContentsColumnProperties
                newItem.ViewContentsColumnProperties.Add(item.Clone())
            Next
        End If

        Return newItem
    End Function
    ''' <summary>
    ''' Explicit ICloneable implementation that returns the strongly typed Clone as Object.
    ''' </summary>
    Private Function ICloneable_Clone() As Object Implements ICloneable.Clone
        Return Clone()
    End Function

    ''' <summary>
    ''' Size carries Double values while Width and Height are Integer, so each value passes through
    ''' Visual Basic's implicit narrowing, which rounds halves to even. Example: 10.5 becomes 10 and
    ''' 11.5 becomes 12. A value outside the Integer range throws OverflowException.
    ''' </summary>
    Public Sub SetSize(r As Size)
        Width = r.Width
        Height = r.Height
    End Sub

End Class
