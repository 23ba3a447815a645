Imports GARMETRO

''' <summary>
''' The start's licence check, through the program's ActivateService with the licence stand-in.
''' (Activate itself reads My.Application, a WPF application, so it does not run under Mono.)
''' </summary>
Public Class LicenceTests
    <Fact>
    Public Sub WithNoActivatedKeyTheProgramStaysInTrial()
        Dim service = New ActivateService("GARMETRO")
        Assert.Empty(service.ActivatedKeys)
        Assert.Equal(0, service.EnableKeyCount)
        Assert.True(service.IsTrial)
    End Sub
End Class
