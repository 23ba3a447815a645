Imports Models
Imports Newtonsoft.Json

''' <summary>
''' The audio setting of a view, made as the view edit page makes it (an Audio view part whose
''' contents hold the edited setting), read as the display reads it on each refresh.
''' </summary>
Public Class AudioDisplayTests
    Private Shared Function Row(level As String) As Dictionary(Of String, String)
        Return New Dictionary(Of String, String) From {{"Level", level}}
    End Function

    <Fact>
    Public Sub TheAudioOfAViewPlaysOnlyWhenARowMeetsItsCondition()
        Dim setting = BindSetting.Create(BindSetting.BindSettingTypes.Audio)
        setting.DefaultValue = JsonConvert.SerializeObject(New AudioSource With {.Path = "alarm.wav", .PlayMode = AudioSource.PlayModes.PlayTime, .SettingValue = 5})
        setting.BindColmun = New ColumnDefinition With {.ColumnName = "Level"}
        Dim condition = setting.AddCondition()
        condition.Comparison = ComparisonPredicate.GreaterThan
        condition.ConditionValue = "3"
        Dim part = ViewParts.Create(ViewParts.ViewPartsTypes.Audio, 0, 0, 0, 0, Nothing, Nothing)
        Dim contents = part.ViewContents.First()
        contents.BindSettings.Clear()
        contents.BindSettings.Add(setting)

        Assert.Equal(ViewContents.ViewContentsTypes.Audio, contents.ViewContentsType)
        Assert.False(contents.ShouldPlaySound({Row("2"), Row("3")}))
        Assert.True(contents.ShouldPlaySound({Row("2"), Row("4")}))
        Assert.False(contents.ShouldPlaySound({New Dictionary(Of String, String)}))
        Dim audio = contents.GetAudio()
        Assert.Equal("alarm.wav", audio.Path)
        Assert.Equal(AudioSource.PlayModes.PlayTime, audio.PlayMode)
        Assert.Equal(5, audio.SettingValue)
    End Sub
End Class
