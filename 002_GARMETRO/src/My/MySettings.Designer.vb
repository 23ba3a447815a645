Option Strict On
Option Explicit On


Namespace My
    
    <Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute(),  _
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Editors.SettingsDesigner.SettingsSingleFileGenerator", "17.7.0.0"),  _
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Partial Public NotInheritable Class MySettings
        Inherits Global.System.Configuration.ApplicationSettingsBase
        
        Private Shared defaultInstance As MySettings = CType(Global.System.Configuration.ApplicationSettingsBase.Synchronized(New MySettings()),MySettings)
        
        Public Shared ReadOnly Property [Default]() As MySettings
            Get
                Return defaultInstance
            End Get
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute()>  _
        Public Property ThemeSource() As Global.System.Uri
            Get
                Return CType(Me("ThemeSource"),Global.System.Uri)
            End Get
            Set
                Me("ThemeSource") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("(Default)")>  _
        Public Property Language() As Global.System.Globalization.CultureInfo
            Get
                Return CType(Me("Language"),Global.System.Globalization.CultureInfo)
            End Get
            Set
                Me("Language") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Large")>  _
        Public Property Fontsize() As Global.FirstFloor.ModernUI.Presentation.FontSize
            Get
                Return CType(Me("Fontsize"),Global.FirstFloor.ModernUI.Presentation.FontSize)
            End Get
            Set
                Me("Fontsize") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("#FFA4C400")>  _
        Public Property Color() As Global.System.Windows.Media.Color
            Get
                Dim c As Object = Me("Color")
                If (c Is Nothing) Then
                    Return CType(Nothing,Global.System.Windows.Media.Color)
                End If
                Return CType(c,Global.System.Windows.Media.Color)
            End Get
            Set
                Me("Color") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Contents\Helps")>  _
        Public Property HelpDirectoryPath() As String
            Get
                Return CType(Me("HelpDirectoryPath"),String)
            End Get
            Set
                Me("HelpDirectoryPath") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("3.")>  _
        Public Property HelpViewsIndex() As String
            Get
                Return CType(Me("HelpViewsIndex"),String)
            End Get
            Set
                Me("HelpViewsIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("B.")>  _
        Public Property HelpViewEditIndex() As String
            Get
                Return CType(Me("HelpViewEditIndex"),String)
            End Get
            Set
                Me("HelpViewEditIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2.")>  _
        Public Property HelpResourcesIndex() As String
            Get
                Return CType(Me("HelpResourcesIndex"),String)
            End Get
            Set
                Me("HelpResourcesIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("2.")>  _
        Public Property HelpResourceEditIndex() As String
            Get
                Return CType(Me("HelpResourceEditIndex"),String)
            End Get
            Set
                Me("HelpResourceEditIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("1.")>  _
        Public Property HelpPartsIndex() As String
            Get
                Return CType(Me("HelpPartsIndex"),String)
            End Get
            Set
                Me("HelpPartsIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("A.")>  _
        Public Property HelpPartsEditIndex() As String
            Get
                Return CType(Me("HelpPartsEditIndex"),String)
            End Get
            Set
                Me("HelpPartsEditIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4.")>  _
        Public Property HelpAutoViewsIndex() As String
            Get
                Return CType(Me("HelpAutoViewsIndex"),String)
            End Get
            Set
                Me("HelpAutoViewsIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("4.")>  _
        Public Property HelpAutoViewEditIndex() As String
            Get
                Return CType(Me("HelpAutoViewEditIndex"),String)
            End Get
            Set
                Me("HelpAutoViewEditIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("5.")>  _
        Public Property HelpSettingsIndex() As String
            Get
                Return CType(Me("HelpSettingsIndex"),String)
            End Get
            Set
                Me("HelpSettingsIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("*.rtf")>  _
        Public Property HelpFileExtension() As String
            Get
                Return CType(Me("HelpFileExtension"),String)
            End Get
            Set
                Me("HelpFileExtension") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("0.")>  _
        Public Property HelpMainWindowIndex() As String
            Get
                Return CType(Me("HelpMainWindowIndex"),String)
            End Get
            Set
                Me("HelpMainWindowIndex") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Contents\Sample\SampleData")>  _
        Public Property SampleDataPath() As String
            Get
                Return CType(Me("SampleDataPath"),String)
            End Get
            Set
                Me("SampleDataPath") = value
            End Set
        End Property
        
        <Global.System.Configuration.UserScopedSettingAttribute(),  _
         Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
         Global.System.Configuration.DefaultSettingValueAttribute("Contents\Sample\Resource")>  _
        Public Property SampleFilePath() As String
            Get
                Return CType(Me("SampleFilePath"),String)
            End Get
            Set
                Me("SampleFilePath") = value
            End Set
        End Property
    End Class
End Namespace

Namespace My
    
    <Global.Microsoft.VisualBasic.HideModuleNameAttribute(),  _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),  _
     Global.System.Runtime.CompilerServices.CompilerGeneratedAttribute()>  _
    Friend Module MySettingsProperty
        
        <Global.System.ComponentModel.Design.HelpKeywordAttribute("My.Settings")> _
        Friend ReadOnly Property Settings() As Global.GARMETRO.My.MySettings
            Get
                Return Global.GARMETRO.My.MySettings.Default
            End Get
        End Property
    End Module
End Namespace
