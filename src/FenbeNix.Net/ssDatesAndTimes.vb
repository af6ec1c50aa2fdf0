Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Date helpers. SQL date strings use the unambiguous "yyyyMMdd" form.
    ''' </summary>
    Public Module ssDatesAndTimes

        Public Function ssSQLDateString(ByVal dtDate As Date) As String
            '-----------------------------------------------------------------------------
            ' Start of the day as SQL date text
            '-----------------------------------------------------------------------------
            Return dtDate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture)
        End Function

        Public Function ssSQLDateString2359(ByVal dtDate As Date) As String
            '-----------------------------------------------------------------------------
            ' Last second of the day as SQL date text
            '-----------------------------------------------------------------------------
            Return dtDate.ToString("yyyyMMdd", Globalization.CultureInfo.InvariantCulture) & " 23:59:59"
        End Function

        Public Function ssDate1IsBeforeDate2(ByVal dtDate1 As Date, ByVal dtDate2 As Date) As Boolean
            Return dtDate1 < dtDate2
        End Function

        Public Function ssFirstOfThisMonth(ByVal dtDate As Date) As Date
            Return New Date(dtDate.Year, dtDate.Month, 1)
        End Function

        Public Function ssFirstOfNextMonth(ByVal dtDate As Date) As Date
            Return New Date(dtDate.Year, dtDate.Month, 1).AddMonths(1)
        End Function

        Public Function ssDateIsInTheFuture(ByVal dtDate As Date) As Boolean
            '-----------------------------------------------------------------------------
            ' True for any day after today
            '-----------------------------------------------------------------------------
            Return dtDate.Date > Date.Today
        End Function

    End Module

End Namespace
