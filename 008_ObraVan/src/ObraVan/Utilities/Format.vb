' Turns minutes past midnight into clock text, with 0 meaning no time.
Namespace ObraVan.Utilities
    Public Class Format

        Public Shared Function FormatTime(ByVal pMinutesPastMidnight As Integer) As String

            If pMinutesPastMidnight = 0 Then
                Return String.Empty
            Else
                Dim vDate As Date = Date.Today
                vDate = vDate.AddMinutes(pMinutesPastMidnight)
                ' Adds the minutes to today's midnight; in an English culture 615 gives "10:15 A",
                ' since t is the first letter of AM/PM, and 1500 wraps to "1:00 A".
                Return vDate.ToString("h:mm t")
            End If
        End Function

    End Class
End Namespace
