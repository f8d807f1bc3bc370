''' <summary>
''' Formats times for display.
''' </summary>
Public Class TimeHelpers

    ''' <summary>
    ''' Minutes and seconds, as a countdown shows them: 1000 gives 16:40.
    ''' </summary>
    Public Shared Function ConvertSecondstoCountdownTime(ByVal seconds As Integer) As String
        Return String.Format("{0}:{1:00}", seconds \ 60, seconds Mod 60)
    End Function

End Class
