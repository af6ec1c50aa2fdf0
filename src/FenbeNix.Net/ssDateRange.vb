Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' A period or year range: start and end date.
    ''' </summary>
    Public Class ssDateRange

        Public dtStartDate As Date
        Public dtEndDate As Date

        Public Sub New()
        End Sub

    End Class

End Namespace
