' Display side of a view's audio setting (AudioBindSettingViewModel). Each refresh whose rows match
' the setting's conditions plays the chosen file, SettingValue times (RepeatCount) or for
' SettingValue seconds (PlayTime), as its AudioSource says. It draws nothing.

Namespace ViewModels
    Public Class AudioDisplayContentsViewModel
        Inherits DisplayContentsViewModelBase

        ''' <summary>
        ''' An empty element, so these contents take a place in the layout and draw nothing.
        ''' </summary>
        Private ReadOnly Element As New System.Windows.FrameworkElement()
        Private Player As System.Windows.Media.MediaPlayer
        Private StopTimer As System.Windows.Threading.DispatcherTimer
        ''' <summary>
        ''' Plays still to come in RepeatCount mode; in PlayTime mode it is set so high that the
        ''' media loops until the timer stops it.
        ''' </summary>
        Private RemainingCount As Integer

        Sub New(viewContents As ViewContents)
            MyBase.New(viewContents)
        End Sub

        Public Overrides Sub SetBindDatas(datas As IEnumerable(Of Dictionary(Of String, String)))
            MyBase.SetBindDatas(datas)
            ' The player and its DispatcherTimer are made and driven on the UI dispatcher,
            ' whichever thread delivers the rows.
            If ViewContents.ShouldPlaySound(datas) Then Livet.DispatcherHelper.UIDispatcher.Invoke(Sub() Play(ViewContents.GetAudio()))
        End Sub

        Private Sub Play(audio As AudioSource)
            If String.IsNullOrEmpty(audio.Path) Then Return
            If Player Is Nothing Then
                ' Made on the UI thread, which plays them.
                Player = New System.Windows.Media.MediaPlayer()
                AddHandler Player.MediaEnded, AddressOf OnMediaEnded
                StopTimer = New System.Windows.Threading.DispatcherTimer()
                AddHandler StopTimer.Tick, Sub()
                                               StopTimer.Stop()
                                               Player.Stop()
                                           End Sub
            End If
            ' Cancels a stop still pending from an earlier PlayTime play, so it cannot cut the new
            ' sound short.
            StopTimer.Stop()
            Player.Open(New Uri(audio.Path, UriKind.RelativeOrAbsolute))
            If audio.PlayMode = AudioSource.PlayModes.PlayTime Then
                RemainingCount = Integer.MaxValue
                ' SettingValue counts seconds here: 10 gives one tick after ten seconds, which
                ' stops both the timer and the player.
                StopTimer.Interval = TimeSpan.FromSeconds(audio.SettingValue)
                StopTimer.Start()
            Else
                RemainingCount = audio.SettingValue
            End If
            Player.Play()
        End Sub

        Private Sub OnMediaEnded(sender As Object, e As EventArgs)
            RemainingCount -= 1
            ' With SettingValue 3 the file plays, the count falls to 2 and then 1 with a replay
            ' each time, and at 0 it stops: three plays in all. 0 or 1 gives one play.
            If RemainingCount > 0 Then
                Player.Position = TimeSpan.Zero
                Player.Play()
            End If
        End Sub

        Public Overrides Function CreateFrameworkElement() As System.Windows.FrameworkElement
            Return Element
        End Function
    End Class
End Namespace
