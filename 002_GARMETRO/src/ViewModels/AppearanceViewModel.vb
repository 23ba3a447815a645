' Presents and saves the appearance choices: theme, accent color, font size and language. The
' constructor fills the choice lists and loads saved settings straight into the backing fields
' without applying them. It then copies the live theme and accent color from
' AppearanceManager.Current through the property setters. Each setter updates the live appearance
' or culture and saves My.Settings only when the value actually changes. A handler on
' AppearanceManager keeps the theme and color in step when they change elsewhere; the change check
' in the setters stops that handler and the setters from triggering each other endlessly.
Imports FirstFloor.ModernUI.Presentation
Imports Livet
Imports System.ComponentModel
Imports System.Windows.Media

Namespace ViewModels
Public Class AppearanceViewModel
    Inherits ViewModelBase
    ''' <summary>
    ''' Font sizes are held as these localized display strings. The setter maps them back to
    ''' FontSize values by comparing with FontLarge.
    ''' </summary>
    Private ReadOnly FontSmall As String = My.Resources.FontSizeSmall
    Private ReadOnly FontLarge As String = My.Resources.FontSizeLarge

    ' from http://www.metro-color.ru/2012/11/metro-live-tiles-colors.html 
    Private m_accentColors() As Color = {
       Color.FromRgb(&HA4, &HC4, &H0),
       Color.FromRgb(&H60, &HA9, &H17),
       Color.FromRgb(&H0, &H8A, &H0),
       Color.FromRgb(&H0, &HAB, &HA9),
       Color.FromRgb(&H1B, &HA1, &HE2),
       Color.FromRgb(&H0, &H50, &HEF),
       Color.FromRgb(&H6A, &H0, &HFF),
       Color.FromRgb(&HAA, &H0, &HFF),
       Color.FromRgb(&HF4, &H72, &HD0),
       Color.FromRgb(&HD8, &H0, &H73),
       Color.FromRgb(&HA2, &H0, &H25),
       Color.FromRgb(&HE5, &H14, &H0),
       Color.FromRgb(&HFA, &H68, &H0),
       Color.FromRgb(&HF0, &HA3, &HA),
       Color.FromRgb(&HE3, &HC8, &H0),
       Color.FromRgb(&H82, &H5A, &H2C),
       Color.FromRgb(&H6D, &H87, &H64),
       Color.FromRgb(&H64, &H76, &H87),
       Color.FromRgb(&H76, &H60, &H8A),
       Color.FromRgb(&H87, &H79, &H4E)
    }

    Private m_themes As LinkCollection = New LinkCollection()

    Public Sub New()
        m_themes.Add(New Link() With {.DisplayName = My.Resources.ThemeDark, .Source = AppearanceManager.DarkThemeSource})
        m_themes.Add(New Link() With {.DisplayName = My.Resources.ThemeLight, .Source = AppearanceManager.LightThemeSource})

        ' LanguageList is a comma-separated list of culture names, e.g. "en-US,ja-JP" gives two
        ' CultureInfo entries in that order.
        Me.m_Languages = Split(My.Resources.LanguageList, ",").Select(Function(c) System.Globalization.CultureInfo.GetCultureInfo(c)).ToArray

        'Fix Missing Language Cache
        For Each lang In Me.m_Languages
            lang.ClearCachedData()
        Next

        ' Backing fields are set directly, so loading the saved settings neither re-applies nor
        ' re-saves them.
        Me.m_selectedAccentColor = My.Settings.Color
        Me.m_selectedTheme = m_themes.Where(Function(c) c.Source = My.Settings.ThemeSource).FirstOrDefault
        ' Any stored value other than Large is shown as the small option.
        Me.m_selectedFontSize = If(My.Settings.Fontsize = FontSize.Large, FontLarge, FontSmall)

        ' Cultures are matched by Name. If the saved culture is not in the list, the selection
        ' stays Nothing.
        Me.m_selectedLanguage = Me.m_Languages.Where(Function(c) c.Name = My.Settings.Language.Name).FirstOrDefault

        ' The setters apply and save the live theme and color whenever they differ from what was
        ' just loaded.
        SyncThemeAndColor()

        ' synchronize theme and accent colors with system settings
        AddHandler CType(AppearanceManager.Current, System.ComponentModel.INotifyPropertyChanged).PropertyChanged,
            AddressOf OnAppearanceManagerPropertyChanged
    End Sub

    Private Sub SyncThemeAndColor()
        ' FirstOrDefault returns the same Link instance the field already holds. The setter's
        ' Equals check therefore sees no change when the theme is unchanged.
        Me.SelectedTheme = m_themes.FirstOrDefault(Function(l) l.Source.Equals(AppearanceManager.Current.ThemeSource))
        Me.SelectedAccentColor = AppearanceManager.Current.AccentColor
    End Sub

    Private Sub OnAppearanceManagerPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
        ' Other AppearanceManager properties, such as FontSize, do not resync anything here.
        If e.PropertyName = "ThemeSource" OrElse e.PropertyName = "AccentColor" Then
            SyncThemeAndColor()
        End If
    End Sub

    Public ReadOnly Property Themes As LinkCollection
        Get
            Return m_themes
        End Get
    End Property

    Public ReadOnly Property FontSizes As String()
        Get
            Return {FontSmall, FontLarge}
        End Get
    End Property

    Dim m_Languages As Globalization.CultureInfo()

    Public ReadOnly Property Languages As Globalization.CultureInfo()
        Get
            Return m_Languages
        End Get
    End Property

    Public ReadOnly Property AccentColors As Color()
        Get
            Return m_accentColors
        End Get
    End Property

    Public ReadOnly Property IsTrial As Boolean
        Get
            Return Services.ActivateService.IsTrial
        End Get
    End Property

    Dim m_selectedTheme As Link

    Public Property SelectedTheme As Link
        Get
            Return m_selectedTheme
        End Get
        Set(value As Link)
            ' The IsNothing test makes the first assignment always apply and save.
            If IsNothing(m_selectedTheme) OrElse Not m_selectedTheme.Equals(value) Then
                m_selectedTheme = value
                Me.RaisePropertyChanged(NameOf(SelectedTheme))
                ' Setting ThemeSource raises AppearanceManager's PropertyChanged, which re-enters
                ' through SyncThemeAndColor. Because the field is already updated, that nested set
                ' does nothing.
                AppearanceManager.Current.ThemeSource = value.Source
                My.Settings.ThemeSource = value.Source
                My.Settings.Save()
            End If
        End Set
    End Property

    Dim m_selectedFontSize As String

    Public Property SelectedFontSize As String
        Get
            Return m_selectedFontSize
        End Get
        Set(value As String)
            If m_selectedFontSize <> value Then
                m_selectedFontSize = value
                Me.RaisePropertyChanged(NameOf(SelectedFontSize))

                ' Any string other than FontLarge becomes FontSize.Small.
                AppearanceManager.Current.FontSize = If(value = FontLarge, FontSize.Large, FontSize.Small)
                My.Settings.Fontsize = AppearanceManager.Current.FontSize
                My.Settings.Save()
            End If
        End Set
    End Property

    Dim m_selectedAccentColor As Color

    Public Property SelectedAccentColor As Color
        Get
            Return m_selectedAccentColor
        End Get
        Set(value As Color)
            If m_selectedAccentColor <> value Then
                m_selectedAccentColor = value
                Me.RaisePropertyChanged(NameOf(SelectedAccentColor))
                AppearanceManager.Current.AccentColor = value
                ' Saves the value read back from AppearanceManager, so the stored setting matches
                ' what is applied.
                My.Settings.Color = AppearanceManager.Current.AccentColor
                My.Settings.Save()
            End If
        End Set
    End Property

    Dim m_selectedLanguage As Globalization.CultureInfo

    Public Property SelectedLanguage As System.Globalization.CultureInfo
        Get
            Return m_selectedLanguage
        End Get
        Set(value As System.Globalization.CultureInfo)
            ' Cultures are compared by Name, so a different CultureInfo instance for the same
            ' culture counts as no change.
            ' No language is chosen yet while the setting holds none of the listed ones.
            If m_selectedLanguage?.Name <> value.Name Then
                m_selectedLanguage = value
                Me.RaisePropertyChanged(NameOf(SelectedLanguage))

                My.Settings.Language = m_selectedLanguage
                My.Settings.Save()

                ' The setting is saved before the culture switch, so the choice persists across
                ' restarts.
                My.Application.ChangeCulture(My.Settings.Language)
            End If
        End Set
    End Property
End Class
End Namespace
