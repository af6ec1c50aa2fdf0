''' <summary>
''' Wraps DrmExt.dll for V3.6 of Dream (DreamVersion 306). As V3.5, except that ssSetOptions takes
''' the posting run's clsPostingOptions: its date, period, tax-date, currency, discount, warning,
''' list and cross-reference choices go to the input options.
''' </summary>
Public Class clsDream36
    Inherits clsDream35

    ' This is the DRMEXTDLL.DLL interface to V3.6 of Dream
    '//////////////////////////////////////////////////////

    ''' <summary>
    ''' Without options (Nothing) the fixed set of V3.4 applies, cross-references suppressed.
    ''' </summary>
    Public Overloads Function ssSetOptions(ByVal cPO As clsPostingOptions, ByVal strCurrency As String) As Boolean
        If cPO Is Nothing Then Return ssSetOptions(True, strCurrency, False)
        Return SetInputOptions(cPO.SuppressXrefs, strCurrency, cPO.IgnoreTaxDates,
                               cPO.AllowBeforePeriodStart Or cPO.AllowAnyDate, cPO.AllowAfterPeriodEnd Or cPO.AllowAnyDate,
                               cPO.AllowAfterToday Or cPO.AllowAnyDate, cPO.AllowBeforeOldDays Or cPO.AllowAnyDate,
                               cPO.AllowClosedPeriods, cPO.CurrenciesEntered, cPO.SuppressDiscounts,
                               cPO.SuppressWarnings, cPO.SuppressLists)
    End Function

End Class
