Imports MAP
Imports Xunit

''' <summary>The trial and licence check, from behind it: no test passes it.</summary>
Public Class DefenceTests
    <Fact>
    Public Sub TheTrialRunsOutAndStaysExpiredAndAnUnknownKeyIsRefused()
        Dim settings = MySettings.Default
        settings.AnswerKey = ""
        settings.PeriodExpired = False
        settings.DateEndPeriod = New Date(1980, 1, 1)

        ' With no key and the expiry flag clear, the check reports the trial as running and resets
        ' the stored end to thirty days from today, even when the old end had passed.
        Assert.True(Defence.data_demo())
        Assert.Equal(Date.Today.AddDays(30), settings.DateEndPeriod)

        settings.DateEndPeriod = Date.Today.AddDays(-1)
        ' An end before today fails the check and sets the expiry flag.
        Assert.False(Defence.data_demo())
        Assert.True(settings.PeriodExpired)

        settings.DateEndPeriod = Date.Today.AddDays(30)
        ' The flag stays set, so moving the end forward again still fails the check.
        Assert.False(Defence.data_demo())

        settings.AnswerKey = "2345670123"
        Assert.False(Defence.text_out())
        Assert.False(Defence.data_demo())
    End Sub
End Class
