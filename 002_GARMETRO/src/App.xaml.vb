' App starts the program: it hands Livet the UI dispatcher and migrates the settings database,
' then StartupUri opens the main window, or the auto display for an auto view's shortcut.
' ServiceProvider answers only requests for IProvideValueTarget, by returning itself, so a caller
' can supply a target object and property through SetData before passing it on as an
' IServiceProvider.
Class App
    Private Sub App_Startup(sender As Object, e As Windows.StartupEventArgs) Handles Me.Startup
        Livet.DispatcherHelper.UIDispatcher = Dispatcher
        Usecases.MigrateService.SetInitializer()
        ' The appearance saved from the settings page.
        With FirstFloor.ModernUI.Presentation.AppearanceManager.Current
            If My.Settings.ThemeSource IsNot Nothing Then .ThemeSource = My.Settings.ThemeSource
            .AccentColor = My.Settings.Color
            .FontSize = My.Settings.Fontsize
        End With
        ' A shortcut of an auto view ("-P <id>" "-DN <device>") starts its auto display instead.
        If e.Args.Any(Function(arg) arg.StartsWith("-P ")) Then StartupUri = New Uri("AutoDisplay.xaml", UriKind.Relative)
    End Sub
End Class


Public Class ServiceProvider
    Implements IServiceProvider, System.Windows.Markup.IProvideValueTarget
    Private m_TargetObject As Object
    Private m_TargetProperty As Object

    Public Function GetService(service As Type) As Object Implements IServiceProvider.GetService
        ' Any other requested service type gets Nothing.
        If service Is GetType(System.Windows.Markup.IProvideValueTarget) Then
            Return Me
        Else
            Return Nothing
        End If
    End Function

    Friend Sub SetData(targetObject As Object, targetProperty As Object)
        m_TargetObject = targetObject
        m_TargetProperty = targetProperty
    End Sub

    Public ReadOnly Property TargetObject As Object Implements System.Windows.Markup.IProvideValueTarget.TargetObject
        Get
            Return m_TargetObject
        End Get
    End Property

    Public ReadOnly Property TargetProperty As Object Implements System.Windows.Markup.IProvideValueTarget.TargetProperty
        Get
            Return m_TargetProperty
        End Get
    End Property
End Class
