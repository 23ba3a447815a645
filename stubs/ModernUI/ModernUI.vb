' Stand-in for FirstFloor.ModernUI (Modern UI for WPF, not served by any registry here): only the members GARMETRO uses.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports System.Windows.Media

<Assembly: XmlnsDefinition("http://firstfloorsoftware.com/ModernUI", "FirstFloor.ModernUI.Windows.Controls")>
<Assembly: XmlnsDefinition("http://firstfloorsoftware.com/ModernUI", "FirstFloor.ModernUI.Presentation")>

Namespace FirstFloor.ModernUI.Windows
    Public Interface IContent
        Sub OnFragmentNavigation(e As Navigation.FragmentNavigationEventArgs)
        Sub OnNavigatedFrom(e As Navigation.NavigationEventArgs)
        Sub OnNavigatedTo(e As Navigation.NavigationEventArgs)
        Sub OnNavigatingFrom(e As Navigation.NavigatingCancelEventArgs)
    End Interface
End Namespace

Namespace FirstFloor.ModernUI.Windows.Navigation
    Public Enum NavigationType
        [New]
        Back
        Refresh
    End Enum

    Public Class FragmentNavigationEventArgs
        Inherits EventArgs
        Public Property Fragment As String
    End Class

    Public Class NavigationEventArgs
        Inherits EventArgs
        Public Property Frame As Object
        Public Property Source As Uri
        Public Property Content As Object
        Public Property NavigationType As NavigationType
    End Class

    Public Class NavigatingCancelEventArgs
        Inherits CancelEventArgs
        Public Property Frame As Object
        Public Property Source As Uri
        Public Property NavigationType As NavigationType
    End Class
End Namespace

Namespace FirstFloor.ModernUI.Presentation
    Public Enum FontSize
        Large
        Small
    End Enum

    Public Class Link
        Public Property DisplayName As String
        Public Property Source As Uri
    End Class

    Public Class LinkCollection
        Inherits ObservableCollection(Of Link)
    End Class

    Public Class LinkGroup
        Public Property DisplayName As String
        Public ReadOnly Property Links As New LinkCollection()
    End Class

    Public Class LinkGroupCollection
        Inherits ObservableCollection(Of LinkGroup)
    End Class

    ' Holds the appearance settings (the light theme at first, as the real library's default) and
    ' tells listeners when one changes. Each change takes effect on the open windows in a plain
    ' form: the dark theme gives them a black background and white text, the accent colours their
    ' border and the "Accent" brush resource, and a large font size a larger font.
    Public Class AppearanceManager
        Implements INotifyPropertyChanged
        Public Shared ReadOnly DarkThemeSource As New Uri("/FirstFloor.ModernUI;component/Assets/ModernUI.Dark.xaml", UriKind.Relative)
        Public Shared ReadOnly LightThemeSource As New Uri("/FirstFloor.ModernUI;component/Assets/ModernUI.Light.xaml", UriKind.Relative)
        Public Shared ReadOnly Property Current As New AppearanceManager()
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Private _ThemeSource As Uri = LightThemeSource
        Public Property ThemeSource As Uri
            Get
                Return _ThemeSource
            End Get
            Set(value As Uri)
                _ThemeSource = value
                Changed(NameOf(ThemeSource))
            End Set
        End Property

        Private _AccentColor As Color
        Public Property AccentColor As Color
            Get
                Return _AccentColor
            End Get
            Set(value As Color)
                _AccentColor = value
                Changed(NameOf(AccentColor))
            End Set
        End Property

        Private _FontSize As FontSize
        Public Property FontSize As FontSize
            Get
                Return _FontSize
            End Get
            Set(value As FontSize)
                _FontSize = value
                Changed(NameOf(FontSize))
            End Set
        End Property

        Private Sub Changed(propertyName As String)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
            If Application.Current Is Nothing Then Return
            Application.Current.Resources("Accent") = New SolidColorBrush(AccentColor)
            For Each window As Window In Application.Current.Windows
                Apply(window)
            Next
        End Sub

        Friend Sub Apply(window As Window)
            ' ThemeSource is only compared with DarkThemeSource. The real manager loads the
            ' resource dictionary at that address, but here any other theme Uri gives the light
            ' look.
            Dim dark = DarkThemeSource.Equals(ThemeSource)
            window.Background = If(dark, Brushes.Black, Brushes.White)
            window.Foreground = If(dark, Brushes.White, Brushes.Black)
            window.BorderBrush = New SolidColorBrush(AccentColor)
            window.FontSize = If(FontSize = FontSize.Large, 15, 12)
        End Sub
    End Class
End Namespace

Namespace FirstFloor.ModernUI.Windows.Controls
    ' A plain window. GoToPage loads the page named by its parameter into the window's content,
    ' calling the IContent members of the pages left and entered.
    ' With menu link groups or title links, the window shows one button per link above the page it
    ' navigates to, which it holds in a frame. A navigation is first handed to the page being left,
    ' with that frame, and goes no further when the page cancels it.
    Public Class ModernWindow
        Inherits Window
        Public Sub New()
            CommandBindings.Add(New CommandBinding(System.Windows.Input.NavigationCommands.GoToPage, AddressOf OnGoToPage))
            AddHandler Loaded, AddressOf OnLoaded
        End Sub

        Public ReadOnly Property MenuLinkGroups As New Presentation.LinkGroupCollection()
        Public ReadOnly Property TitleLinks As New Presentation.LinkCollection()
        ''' <summary>
        ''' Here ContentSource is read only once, on Loaded, and only when there are links, so
        ''' setting it later navigates nowhere. In the real window it always drives the frame.
        ''' </summary>
        Public Property ContentSource As Uri
        Private ReadOnly PageHost As New ContentControl()

        Private Sub OnLoaded(sender As Object, e As RoutedEventArgs)
            Presentation.AppearanceManager.Current.Apply(Me)
            If Not HasLinks Then Return
            Dim menu As New WrapPanel()
            For Each link In MenuLinkGroups.SelectMany(Function(g) g.Links).Concat(TitleLinks)
                menu.Children.Add(New Button With {.Content = link.DisplayName, .Command = System.Windows.Input.NavigationCommands.GoToPage, .CommandParameter = link.Source})
            Next
            Dim panel As New DockPanel()
            DockPanel.SetDock(menu, Dock.Top)
            panel.Children.Add(menu)
            panel.Children.Add(PageHost)
            Content = panel
            If ContentSource IsNot Nothing Then System.Windows.Input.NavigationCommands.GoToPage.Execute(ContentSource, Me)
        End Sub

        Private ReadOnly Property HasLinks As Boolean
            Get
                Return MenuLinkGroups.Any() OrElse TitleLinks.Any()
            End Get
        End Property

        Private Sub OnGoToPage(sender As Object, e As ExecutedRoutedEventArgs)
            Dim source = TryCast(e.Parameter, Uri)
            If source Is Nothing AndAlso e.Parameter IsNot Nothing Then source = New Uri(e.Parameter.ToString(), UriKind.RelativeOrAbsolute)
            If source Is Nothing Then Return
            Dim frame As ContentControl = If(HasLinks, PageHost, Me)
            Dim oldPage = TryCast(frame.Content, IContent)
            If oldPage IsNot Nothing Then
                Dim cancelArgs As New Navigation.NavigatingCancelEventArgs With {.Frame = frame, .Source = source}
                oldPage.OnNavigatingFrom(cancelArgs)
                If cancelArgs.Cancel Then Return
            End If
            ' OnFragmentNavigation is never called here. The real frame calls it when a Uri has a
            ' fragment.
            Dim page = Application.LoadComponent(New Uri(source.OriginalString, UriKind.Relative))
            frame.Content = page
            ' NavigationType is left at New on every navigation here, while the real frame also
            ' reports Back and Refresh.
            Dim args As New Navigation.NavigationEventArgs With {.Frame = frame, .Source = source, .Content = page}
            If oldPage IsNot Nothing Then oldPage.OnNavigatedFrom(args)
            Dim newPage = TryCast(page, IContent)
            If newPage IsNot Nothing Then newPage.OnNavigatedTo(args)
        End Sub
    End Class

    ''' <summary>
    ''' In this stub this is a plain Button, without the icon properties of the real ModernButton.
    ''' </summary>
    Public Class ModernButton
        Inherits Button
    End Class

    Public Class ModernDialog
        Public Shared Function ShowMessage(text As String, title As String, button As MessageBoxButton, Optional owner As Window = Nothing) As MessageBoxResult
            ' The platform MessageBox is shown here in place of the library's own styled
            ' ModernDialog.
            If owner Is Nothing Then Return MessageBox.Show(text, title, button)
            Return MessageBox.Show(owner, text, title, button)
        End Function
    End Class
End Namespace

