' Cycles a window through the screens of one configured set in display order, showing each for its
' own interval. The constructor reads the set ID and target monitor from the command line. A
' DispatcherTimer then calls Update, which moves to the next config, reuses or creates a
' DisplayViewViewModel for its screen, and re-arms the timer with that config's RefreshCycle.
' Screens already built are cached in Views and refreshed rather than rebuilt. Update waits while
' the current screen is still refreshing. UpdateView jumps to a chosen screen by selecting the
' config just before it and calling Update.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Forms
Imports System.Windows.Threading
Imports Livet
Imports Livet.Commands
Imports Microsoft.VisualBasic.CompilerServices
Imports Models

Namespace ViewModels
    Public Class AutoDisplayViewModel
        Inherits ViewModelBase(Of AutoView)


        Public Sub New()
            ' In the designer nothing is loaded and no timer is created, so UpdateTimer stays
            ' Nothing.
            If DesignerProperties.GetIsInDesignMode(New DependencyObject) Then
                Return
            End If
            ' This DispatcherTimer constructor overload starts the timer at once. The first Update
            ' therefore runs about one second after construction, on the UI dispatcher at
            ' background priority.
            UpdateTimer = New DispatcherTimer(TimeSpan.FromSeconds(1), DispatcherPriority.Background,
                                              New EventHandler(AddressOf UpdateTimerAction), DispatcherHelper.UIDispatcher)


            Dim args As String() = Environment.GetCommandLineArgs()
            For Each item As String In args
                ' Each command-line argument is split on spaces, so only a single argument holding
                ' both parts, such as "-P 12", matches. The last piece is the ID, and CInt throws
                ' if it is not numeric.
                Dim spArg As String() = Split(item, " ")
                If spArg.Count >= 2 Then
                    If spArg(0) = "-P" Then
                        Dim viewId As Integer = CInt(spArg.Last())
                        AutoView = Services.AutoViewDatastoreService.GetAutoView(viewId)

                        ' An unknown ID leaves AutoViewConfigs unset; IsDispError then reports the
                        ' missing set and Update skips the cycling.
                        If IsNothing(AutoView) Then
                            Exit For
                        End If
                        ' Sorted by DisplayOrder. The first config is preselected, and the first
                        ' Update shows it because Views is still empty.
                        AutoViewConfigs = (From c In AutoView.AutoViewConfigs
                                           Order By c.DisplayOrder).ToList()
                        AutoViewConfig = AutoViewConfigs.FirstOrDefault()
                        Exit For
                    End If
                End If
            Next

            Dim deviceName = String.Empty
            For Each item As String In args
                Dim spArg As String() = Split(item, " ")
                If spArg.Count >= 2 Then
                    ' -DN carries the monitor's device name and is read the same way as -P.
                    If spArg(0) = "-DN" Then
                        deviceName = spArg.Last()
                        Exit For
                    End If
                End If
            Next

            Dim screens As Screen() = Screen.AllScreens
            ' プライマリスクリーンを取得
            Dim targetScreen As Screen = Screen.PrimaryScreen
            ' A name that matches no monitor, or no -DN argument at all, keeps the primary screen.
            For i As Integer = 0 To screens.Count() - 1
                If screens(i).DeviceName = deviceName Then
                    targetScreen = screens(i)
                    Exit For
                End If
            Next
            Me.Screen = targetScreen
        End Sub

        Public Property AutoView As AutoView
            Get
                Return _AutoView
            End Get
            Private Set(value As AutoView)
                ' IsDispError and ErrorMessage are derived from AutoView, so their change notices
                ' are raised with it.
                _AutoView = value
                RaisePropertyChanged("IsDispError")
                RaisePropertyChanged("ErrorMessage")
                RaisePropertyChanged("AutoView")
            End Set
        End Property
        Private _AutoView As AutoView

        Public Property Screen As Screen
            Get
                Return _Screen
            End Get
            Private Set(value As Screen)
                _Screen = value
                RaisePropertyChanged("Screen")
            End Set
        End Property
        Private _Screen As Screen

        ''' <summary>
        ''' 自動表示一覧
        ''' </summary>
        ''' <returns></returns>
        Public Property AutoViewConfigs As List(Of AutoViewConfig)
            Get
                Return _AutoViewConfigs
            End Get
            Set(value As List(Of AutoViewConfig))
                _AutoViewConfigs = value
                RaisePropertyChanged("AutoViewConfigs")
            End Set
        End Property
        Private _AutoViewConfigs As List(Of AutoViewConfig)

        Public Property AutoViewConfig As AutoViewConfig
            Get
                Return _AutoViewConfig
            End Get
            Set(value As AutoViewConfig)
                _AutoViewConfig = value
                RaisePropertyChanged("AutoViewConfig")
            End Set
        End Property
        Private _AutoViewConfig As AutoViewConfig

        ''' <summary>
        ''' AutoModeをtrue/falseにする(画面遷移対策)
        ''' </summary>
        ''' <returns></returns>
        Public Property AutoMode As Boolean
            Get
                Return _AutoMode
            End Get
            Set(value As Boolean)
                _AutoMode = value
                RaisePropertyChanged("AutoMode")
            End Set
        End Property
        Private _AutoMode As Boolean = True

        ''' <summary>
        ''' 表示済みビュー保持用の変数
        ''' </summary>
        Private _Views As List(Of DisplayViewViewModel) = New List(Of DisplayViewViewModel)

        ''' <summary>
        ''' Cache of screens already shown, one per view ID. Update looks screens up here before
        ''' creating new ones, and while it is empty Update starts from the first config.
        ''' </summary>
        Public ReadOnly Property Views As List(Of DisplayViewViewModel)
            Get
                If IsNothing(_Views) Then
                    Return Nothing
                End If

                Return _Views
            End Get
        End Property

        ''' <summary>
        ''' 表示中のビュー
        ''' </summary>
        ''' <returns></returns>
        Public Property View As DisplayViewViewModel
            Get
                If IsNothing(_View) Then
                    Return Nothing
                End If


                Return _View
            End Get
            Set(value As DisplayViewViewModel)
                _View = value
                RaisePropertyChanged("View")
            End Set
        End Property
        Private _View As DisplayViewViewModel

        ''' <summary>
        ''' 表示の状態がエラーの如何
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsDispError As Boolean
            Get
                ' A missing set is checked before an empty one, so its message wins.
                If IsNotAutoView Then
                    Return True
                ElseIf IsNotView Then
                    Return True
                Else
                    Return False
                End If
            End Get
        End Property

        Public Property ErrorMessage As String
            Get
                ' While the error state holds, the resource messages override any stored message,
                ' so clearing _ErrorMessage in Update does not hide them.
                If IsNotAutoView Then
                    Return My.Resources.NotAutoViewError
                ElseIf IsNotView Then
                    Return My.Resources.NotViewError
                Else
                    Return _ErrorMessage
                End If


            End Get
            Set(value As String)
                _ErrorMessage = value
                RaisePropertyChanged("ErrorMessage")
            End Set
        End Property
        Private _ErrorMessage As String

        ''' <summary>
        ''' AutoViewが登録されていない場合true
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsNotAutoView As Boolean
            Get
                If IsNothing(_AutoView) Then
                    Return True

                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' ビュー設定が登録されていない場合true
        ''' </summary>
        ''' <returns></returns>
        Public ReadOnly Property IsNotView As Boolean
            Get
                ' Returns False without a set so that only IsNotAutoView reports that case. Checks
                ' the set's own config list, not the sorted copy.
                If IsNothing(_AutoView) Then
                    Return False


                ElseIf Not _AutoView.AutoViewConfigs.Any Then

                    Return True
                End If

                Return False
            End Get
        End Property

        ''' <summary>
        ''' Nothing in design mode. Otherwise the constructor creates and starts it, and each Update
        ''' that passes the trial check stops and restarts it.
        ''' </summary>
        Private UpdateTimer As DispatcherTimer = Nothing

        Private Sub UpdateTimerAction(sender As Object, args As EventArgs)
            ' Timer ticks pass True so that a False AutoMode can hold the current screen.
            Update(True)
        End Sub

        Public ReadOnly Property UpdateCommand As ViewModelCommand
            Get
                If Me._UpdateCommand Is Nothing Then
                    Me._UpdateCommand = New ViewModelCommand(Sub()
                                                                 ' Manual update passes isTimer False, so it advances
                                                                 ' to the next config whatever AutoMode is.
                                                                 Update()
                                                             End Sub)
                End If
                Return Me._UpdateCommand
            End Get
        End Property
        Private _UpdateCommand As ViewModelCommand

        Private Sub Update(Optional isTimer As Boolean = False)

            ' Trial returns before the timer is touched, so the timer keeps ticking at its current
            ' interval and each tick does nothing.
            If Services.ActivateService.IsTrial Then
                Return

            End If

            ' 更新中、タイマーを停止
            UpdateTimer.Stop()
            ' 表示中の更新が完了すれば、次へ移る
            If Not IsNothing(View) AndAlso Not View.RefreshDataCommand.CanExecute Then

                ' CanExecute is False while that screen's IsRefreshData is set, so the check is
                ' retried in 3 seconds without advancing.
                UpdateTimer.Interval = TimeSpan.FromSeconds(3)
                UpdateTimer.Start()
                Return

            End If

            Try
                If Not IsDispError Then

                    ' Manual calls always advance, and ticks advance only while AutoMode is True.
                    ' Otherwise the current config's screen is just refreshed again.
                    If AutoMode OrElse Not isTimer Then
                        Dim lastConfig As Integer = AutoViewConfigs.Count - 1
                        ' IndexOf returns -1 when the current config is not in the list, and -1 +
                        ' 1 gives index 0. With three configs, index 0 moves to 1, and index 2 is
                        ' the last, so it wraps to 0.
                        Dim currentConfig As Integer = AutoViewConfigs.IndexOf(AutoViewConfig)

                        If currentConfig = lastConfig OrElse Not Views.Any Then
                            ' 次に移る設定が最後の設定だったら、最初へ戻る
                            AutoViewConfig = AutoViewConfigs.Item(0)

                        Else
                            AutoViewConfig = AutoViewConfigs.Item(currentConfig + 1)

                        End If


                    End If

                    ' Screens are matched by view ID, so two configs naming the same view share
                    ' one cached view model.
                    Dim nextView = (From c In Views
                                    Where c.View.ID = AutoViewConfig.View.ID).FirstOrDefault()

                    If IsNothing(nextView) Then
                        ' The new view model loads its parts synchronously in its constructor
                        ' before it is cached.
                        nextView = New DisplayViewViewModel(AutoViewConfig.View)
                        Views.Add(nextView)

                    Else
                        ' A cached screen is refreshed only if it is idle; a refresh already
                        ' running is left to finish.
                        If nextView.RefreshDataCommand.CanExecute Then
                            nextView.RefreshDataCommand.Execute()

                        End If

                    End If

                    Me.View = nextView
                End If
                ' Also reached in the error state, where ErrorMessage's getter still returns the
                ' resource message.
                ErrorMessage = String.Empty
                RaisePropertyChanged("IsDispError")


            Catch ex As Exception
                ' Any failure while advancing or loading becomes the shown message, and Finally
                ' still restarts the timer.
                ErrorMessage = ex.Message
            Finally
                ' Next interval is the config's RefreshCycle in seconds, so 30 shows the screen
                ' for 30 s. With no config selected it is 10 s.
                If IsNothing(AutoViewConfig) Then
                    UpdateTimer.Interval = TimeSpan.FromSeconds(10)

                Else
                    UpdateTimer.Interval = TimeSpan.FromSeconds(AutoViewConfig.RefreshCycle)
                End If
                UpdateTimer.Start()
            End Try

        End Sub

        Public ReadOnly Property UpdateViewCommand As ListenerCommand(Of Integer)
            Get
                If _UpdateViewCommand Is Nothing Then
                    _UpdateViewCommand = New ListenerCommand(Of Integer)(AddressOf UpdateView)
                End If
                Return _UpdateViewCommand
            End Get
        End Property

        Private _UpdateViewCommand As ListenerCommand(Of Integer)

        Private Sub UpdateView(viewId As Integer)
            ' An ID that no config uses is ignored. Otherwise the config before the target is
            ' selected so that Update advances onto the target.
            If AutoViewConfigs.Any(Function(autoConfig) autoConfig.View.ID = viewId) Then
                Dim autoConfig As AutoViewConfig = (From c In AutoViewConfigs
                                                    Where c.View.ID = viewId).FirstOrDefault()

                Dim lastConfig As Integer = AutoViewConfigs.Count - 1
                ' Example with configs A, B, C: target B at index 1 selects A, and Update moves to
                ' B. Target A at index 0 gives -1, which selects C, and Update wraps to A.
                Dim currentConfig As Integer = AutoViewConfigs.IndexOf(autoConfig) - 1

                If currentConfig < 0 OrElse Not Views.Any Then
                    AutoViewConfig = AutoViewConfigs.Item(lastConfig)

                Else
                    AutoViewConfig = AutoViewConfigs.Item(currentConfig)

                End If
                Update()

            End If

        End Sub
        Public ReadOnly Property ShutdownCommand As ViewModelCommand
            Get
                If _ShutdownCommand Is Nothing Then
                    _ShutdownCommand = New ViewModelCommand(AddressOf Shutdown)
                End If
                Return _ShutdownCommand
            End Get
        End Property

        Private _ShutdownCommand As ViewModelCommand

        Private Sub Shutdown()
            ' Ends the process at once with exit code 1, bypassing the WPF application shutdown.
            System.Environment.Exit(1)
        End Sub

        Public ReadOnly Property TrialCheckCommand As ViewModelCommand
            Get
                If _TrialCheckCommand Is Nothing Then
                    _TrialCheckCommand = New ViewModelCommand(AddressOf TrialCheck)
                End If
                Return _TrialCheckCommand
            End Get
        End Property

        Private _TrialCheckCommand As ViewModelCommand

        Private Sub TrialCheck()
            ' A trial licence shows a notice and then shuts down the WPF application.
            If Services.ActivateService.IsTrial Then
                FirstFloor.ModernUI.Windows.Controls.ModernDialog.ShowMessage(My.Resources.TrialAutoDisplayMessage, My.Resources.Notice, MessageBoxButton.OK, Nothing)
                System.Windows.Application.Current.Shutdown()

            End If

        End Sub

    End Class
End Namespace
