' Gives the program short paths to the running WPF application, the computer, the current user,
' the log and a cached instance of each of its windows. Computer, User, Log and the window holder
' each come from a ThreadSafeObjectProvider. The provider builds its object on the first
' GetInstance call and returns that same object on later calls from the same thread. Each window
' property in MyWindows passes its backing field through Create__Instance__, which builds a
' missing window with its parameterless constructor, and stores the result back. Its setter
' accepts only Nothing and clears the field through Dispose__Instance__.

Namespace My
    ''' <summary>
    ''' HideModuleName lets callers write My.Computer, My.Windows and so on without naming
    ''' MyWpfExtension in between.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension
        ''' <summary>
        ''' The Computer object is built on the first GetInstance call, and later calls on the same
        ''' thread get the same object back.
        ''' </summary>
        Private s_Computer As ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer) = New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User) = New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        ''' <summary>
        ''' Holds the MyWindows container. Because the provider keeps one object per thread, the
        ''' windows cached in it are shared only by code running on the same thread.
        ''' </summary>
        Private s_Windows As ThreadSafeObjectProvider(Of MyWindows) = New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log) = New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)
        ''' <summary>
        ''' 現在の WPF アプリケーションを表します。
        ''' </summary>
        Friend ReadOnly Property Application() As Global.GARMETRO.App
            Get
                ' Casts the current WPF application to the project's own Application type. If
                ' Application.Current is Nothing the result is Nothing, and if a different
                ' Application subclass is current the cast throws InvalidCastException.
                Return CType(Global.System.Windows.Application.Current, Global.GARMETRO.App)
            End Get
        End Property
        ''' <summary>
        ''' コンピュータ関連情報を返します。
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                ' Lazy, one per thread: the first read on a thread constructs the Computer object,
                ' and later reads reuse it.
                Return s_Computer.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' 現在のユーザーに関する情報を返します。
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                ' Goes through the same provider pattern as Computer, so the User object seen here
                ' is also per thread.
                Return s_User.GetInstance()
            End Get
        End Property
        ''' <summary>
        ''' アプリケーション ログ オブジェクトを返します。
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                ' Returns the thread's Log object, creating it on first access; callers on other
                ' threads get their own Log.
                Return s_Log.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' WPF アプリケーションのウィンドウを返します。
        ''' </summary>
        <System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        Friend ReadOnly Property Windows() As MyWindows
            <System.Diagnostics.DebuggerHidden()> _
            Get
                ' Every read on one thread returns the same MyWindows, so a window created through
                ' one read is still cached on the next.
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' My WPF アプリケーションのウィンドウ用のクラス。
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")> _
        <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
        Friend NotInheritable Class MyWindows
            ''' <summary>
            ''' ThreadStatic gives each thread its own table, created on first need. Keys are window
            ''' types and every stored value is Nothing, so only the presence of a key matters. A
            ''' key that is present makes Create__Instance__ throw for that type.
            ''' </summary>
            <ThreadStatic()> Private Shared s_WindowBeingCreated As Global.System.Collections.Hashtable

            ''' <summary>
            ''' Returns Instance unchanged when it already exists. Otherwise it records T in the
            ''' table and constructs a new T, which the calling property then stores in its field.
            ''' Example: the first read of ActionWindow passes Nothing and gets a new ActionWindow.
            ''' The second read passes that object and gets it straight back with no construction.
            ''' </summary>
            <System.Diagnostics.DebuggerHidden()> _
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        ' This is reached only when the instance is still Nothing and T already
                        ' has an entry. That happens, for example, when T's constructor reads its
                        ' own My.Windows property before the getter's assignment has stored the
                        ' result. Without the exception, that read would start another New T() and
                        ' recurse.
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        s_WindowBeingCreated = New Global.System.Collections.Hashtable()
                    End If
                    ' The entry is added before New T() so that any access from inside the
                    ' constructor finds it. Hashtable.Add would itself throw ArgumentException on
                    ' a duplicate key, but the ContainsKey check above raises
                    ' InvalidOperationException first.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            ''' <summary>
            ''' Only sets the caller's field to Nothing through ByRef. It calls neither Close nor
            ''' any other window method, so a window that is shown stays open after its property is
            ''' cleared.
            ''' </summary>
            <System.Diagnostics.DebuggerHidden()> _
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            ''' <summary>
            ''' The parameterless constructor that ThreadSafeObjectProvider needs, since its type
            ''' argument requires New.
            ''' </summary>
            <System.Diagnostics.DebuggerHidden()> _
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Sub New()
                MyBase.New()
            End Sub

            ''' <summary>
            ''' Equals, GetHashCode and ToString only pass through to Object. EditorBrowsable Never
            ''' keeps them out of IntelliSense, so the My.Windows member list offers just the
            ''' windows.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function
            ''' <summary>
            ''' Shadows Object.GetType with a Friend overload that returns the MyWindows type
            ''' directly. Because the class is NotInheritable, this is the same type an instance
            ''' would report at run time.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' Public, so it can be read without triggering creation. It is Nothing until the
            ''' ActionWindow property has been read on this container, and it is the field that both
            ''' the getter and Dispose__Instance__ write.
            ''' </summary>
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_ActionWindow As ActionWindow
            ''' <summary>
            ''' Reading builds the window on first use and then returns the cached one. Setting
            ''' accepts only Nothing, which clears the cached reference. Assigning the current value
            ''' again, including Nothing when the field is already Nothing, returns quietly at the
            ''' identity check.
            ''' </summary>
            Public Property ActionWindow() As ActionWindow
                Get
                    m_ActionWindow = Create__Instance__(m_ActionWindow)
                    Return m_ActionWindow
                End Get
                Set
                    ' The identity check runs first, so assigning the cached object back to itself
                    ' does nothing instead of raising the ArgumentException below.
                    If Value Is m_ActionWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    ' The field is passed ByRef, so the helper's assignment clears m_ActionWindow
                    ' itself, not a copy of the reference.
                    Dispose__Instance__(m_ActionWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_AudioSettingWindow As AudioSettingWindow
            Public Property AudioSettingWindow() As AudioSettingWindow
                Get
                    ' The getter writes the field back on every read. Once the window exists,
                    ' Create__Instance__ returns the same reference, so this assignment changes
                    ' nothing.
                    m_AudioSettingWindow = Create__Instance__(m_AudioSettingWindow)
                    Return m_AudioSettingWindow
                End Get
                Set
                    If Value Is m_AudioSettingWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_AudioSettingWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_AutoDisplay As AutoDisplay
            Public Property AutoDisplay() As AutoDisplay
                Get
                    ' AutoDisplay goes through the helper constrained to New and Window, so the
                    ' type must derive from System.Windows.Window and have a public parameterless
                    ' constructor for this call to compile.
                    m_AutoDisplay = Create__Instance__(m_AutoDisplay)
                    Return m_AutoDisplay
                End Get
                Set
                    If Value Is m_AutoDisplay Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_AutoDisplay)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_AutoViewSelectWindow As AutoViewSelectWindow
            Public Property AutoViewSelectWindow() As AutoViewSelectWindow
                Get
                    ' Reading m_AutoViewSelectWindow directly, instead of this property, shows
                    ' whether the window has been built yet without building it.
                    m_AutoViewSelectWindow = Create__Instance__(m_AutoViewSelectWindow)
                    Return m_AutoViewSelectWindow
                End Get
                Set
                    If Value Is m_AutoViewSelectWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_AutoViewSelectWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_BindSettingWindow As BindSettingWindow
            Public Property BindSettingWindow() As BindSettingWindow
                Get
                    ' Same lazy pattern: the first read constructs BindSettingWindow, and any
                    ' exception from its constructor reaches the caller of this property.
                    m_BindSettingWindow = Create__Instance__(m_BindSettingWindow)
                    Return m_BindSettingWindow
                End Get
                Set
                    If Value Is m_BindSettingWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_BindSettingWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_ColumnMappingWindow As ColumnMappingWindow
            Public Property ColumnMappingWindow() As ColumnMappingWindow
                Get
                    ' Each window type has its own field and its own table key, so creating
                    ' ColumnMappingWindow does not affect the cached state of the other windows.
                    m_ColumnMappingWindow = Create__Instance__(m_ColumnMappingWindow)
                    Return m_ColumnMappingWindow
                End Get
                Set
                    If Value Is m_ColumnMappingWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ColumnMappingWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_ColumnPropertySettingWindow As ColumnPropertySettingWindow
            Public Property ColumnPropertySettingWindow() As ColumnPropertySettingWindow
                Get
                    m_ColumnPropertySettingWindow = Create__Instance__(m_ColumnPropertySettingWindow)
                    Return m_ColumnPropertySettingWindow
                End Get
                Set
                    If Value Is m_ColumnPropertySettingWindow Then Exit Property
                    If Value IsNot Nothing Then
                        ' A non-Nothing value different from the cached one is rejected here, so a
                        ' caller cannot swap in a window object of its own.
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ColumnPropertySettingWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_DisplaySelectWindow As DisplaySelectWindow
            Public Property DisplaySelectWindow() As DisplaySelectWindow
                Get
                    ' The result comes from this container's field alone, so two threads reading
                    ' DisplaySelectWindow each get a window from their own MyWindows.
                    m_DisplaySelectWindow = Create__Instance__(m_DisplaySelectWindow)
                    Return m_DisplaySelectWindow
                End Get
                Set
                    If Value Is m_DisplaySelectWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_DisplaySelectWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_HelpWindow As HelpWindow
            Public Property HelpWindow() As HelpWindow
                Get
                    ' HelpWindow is built on first access like the others. After that, the same
                    ' instance is returned whether or not it has been shown or hidden.
                    m_HelpWindow = Create__Instance__(m_HelpWindow)
                    Return m_HelpWindow
                End Get
                Set
                    If Value Is m_HelpWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_HelpWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_ImportItemSelectWindow As ImportItemSelectWindow
            Public Property ImportItemSelectWindow() As ImportItemSelectWindow
                Get
                    ' The helper returns the stored reference as is and does not check the
                    ' window's state, so the cached object is returned even if that window has
                    ' been closed.
                    m_ImportItemSelectWindow = Create__Instance__(m_ImportItemSelectWindow)
                    Return m_ImportItemSelectWindow
                End Get
                Set
                    If Value Is m_ImportItemSelectWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_ImportItemSelectWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_MainWindow As MainWindow
            Public Property MainWindow() As MainWindow
                Get
                    ' This getter consults only m_MainWindow, not Application.MainWindow, so the
                    ' window it returns is whatever this container created or holds.
                    m_MainWindow = Create__Instance__(m_MainWindow)
                    Return m_MainWindow
                End Get
                Set
                    If Value Is m_MainWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_MainWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_PartsSelectWindow As PartsSelectWindow
            Public Property PartsSelectWindow() As PartsSelectWindow
                Get
                    m_PartsSelectWindow = Create__Instance__(m_PartsSelectWindow)
                    Return m_PartsSelectWindow
                End Get
                Set
                    If Value Is m_PartsSelectWindow Then Exit Property
                    If Value IsNot Nothing Then
                        ' The setter allows only clearing, so the only way to give the property a
                        ' different window is to set it to Nothing and let a later read construct
                        ' one.
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_PartsSelectWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_PositionSettingWindow As PositionSettingWindow
            Public Property PositionSettingWindow() As PositionSettingWindow
                Get
                    ' The window is built the first time the property is read, not when the
                    ' container is created.
                    m_PositionSettingWindow = Create__Instance__(m_PositionSettingWindow)
                    Return m_PositionSettingWindow
                End Get
                Set
                    If Value Is m_PositionSettingWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_PositionSettingWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_SettingParametersWindow As SettingParametersWindow
            Public Property SettingParametersWindow() As SettingParametersWindow
                Get
                    ' If SettingParametersWindow's constructor throws, the assignment never
                    ' happens and m_SettingParametersWindow stays Nothing.
                    m_SettingParametersWindow = Create__Instance__(m_SettingParametersWindow)
                    Return m_SettingParametersWindow
                End Get
                Set
                    If Value Is m_SettingParametersWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    Dispose__Instance__(m_SettingParametersWindow)
                End Set
            End Property
            <Global.System.ComponentModel.EditorBrowsable(Global.System.ComponentModel.EditorBrowsableState.Never)> _
            Public m_ViewSelectWindow As ViewSelectWindow
            Public Property ViewSelectWindow() As ViewSelectWindow
                Get
                    m_ViewSelectWindow = Create__Instance__(m_ViewSelectWindow)
                    Return m_ViewSelectWindow
                End Get
                Set
                    If Value Is m_ViewSelectWindow Then Exit Property
                    If Value IsNot Nothing Then
                        Throw New ArgumentException("Property can only be set to Nothing")
                    End If
                    ' Clears only this container's field. Any other variable that already holds
                    ' the same window keeps a usable reference to it.
                    Dispose__Instance__(m_ViewSelectWindow)
                End Set
            End Property
        End Class
    End Module
End Namespace
