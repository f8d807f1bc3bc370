Imports Xunit

Public Class TimeHelpersTests

    <Theory>
    <InlineData(1200, "20:00")>
    <InlineData(1000, "16:40")>
    <InlineData(59, "0:59")>
    <InlineData(0, "0:00")>
    Public Sub CountdownShowsMinutesAndSeconds(ByVal seconds As Integer, ByVal expected As String)
        ' For 1000, 1000 \ 60 gives 16 minutes and 1000 Mod 60 gives 40 seconds; seconds always
        ' get two digits.
        Assert.Equal(expected, TimeHelpers.ConvertSecondstoCountdownTime(seconds))
    End Sub

End Class
