''' Stand-in for the Westwind time utilities: only the short date string that the serial number store
''' puts into its queries.

Namespace Westwind.Utilities

    Public Class TimeUtils

        ''' <summary>
        ''' The date as a short date string, followed by the short time when showTime is set.
        ''' </summary>
        Public Shared Function ShortDateString(ByVal [date] As Date, ByVal showTime As Boolean) As String
            If showTime Then Return [date].ToShortDateString() & " " & [date].ToShortTimeString()
            Return [date].ToShortDateString()
        End Function

    End Class

End Namespace
