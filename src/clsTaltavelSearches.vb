Imports FenbeNix.Net

''' <summary>
''' Holds only shared functions. Each one shows a pick list and returns the chosen code, or an empty
''' string when the search form gives back no result.
''' </summary>
Public Class clsTaltavelSearches
    ''' <summary>
    ''' Searches for a real account in MasterView using the FenbeNix search/select form. Returns the code of the account selected.
    ''' </summary>
    ''' <param name="dl">A clsDatabaseLogon object containing details for the database logon.</param>
    ''' <param name="strLedger">The ledger code for which to limit searches entries.</param>
    ''' <param name="strNickname">Optional: a nickname for the type of account records selected.</param>
    ''' <param name="strFilter">An additional where clause for the account search- if required.</param>
    ''' <param name="blnSearchCode">If true (and a filter code has been applied) search for a code in the filter and return that account from the list.</param>
    ''' <returns>A string containing the account code selected.</returns>
    Public Shared Function ShowAccountSearch(ByVal dl As clsDatabaseLogon, _
                                                ByVal strLedger As String, _
                                                Optional ByVal strNickname As String = "", _
                                                Optional ByVal strFilter As String = "", _
                                                Optional ByVal blnSearchCode As Boolean = False) As String

        Dim strAccount As String = ""
        Dim strSQL As String = ""

        Dim sr As clsSearchResult

        ' Two headings, one per selected column in query order: the code first, then TITLE.
        Dim strHeadings(1) As String
        Dim strMessage As String = "an account"

        If strNickname <> "" Then
            strHeadings(0) = ssStrings.ssSentenceCase(strNickname)
            ' The article follows the nickname's first letter, so "item" gives "an item". The
            ' heading is sentence-cased but the message keeps the nickname as passed.
            If ssStrings.ssStartsWithVowel(strNickname) Then
                strMessage = "an " & strNickname
            Else
                strMessage = "a " & strNickname
            End If
        Else
            strHeadings(0) = "Account"
        End If
        strHeadings(1) = "Title"

        strSQL = "SELECT ACCOUNT,"
        strSQL &= " TITLE"
        strSQL &= " FROM SQSDBA.M_ACCOUNT"
        ' Single quotes are doubled so a ledger value cannot end the SQL literal early; a ledger
        ' of O'B becomes 'O''B'.
        strSQL &= " WHERE LEDGER = '" & Replace(strLedger, "'", "''") & "'"
        ' Only accounts open for input are offered, so a code that cannot take postings is never
        ' returned.
        strSQL &= " AND INPUTALLOWED = 'Y'"

        ' blnSearchCode and strFilter go straight to the form. The nominal search always passes
        ' False and an empty filter.
        sr = clsCommonForms.ShowSearchListDoubleForm(dl, _
                                "Select " & strHeadings(0), _
                                "Select " & strMessage & " from the list below and press 'OK'.", _
                                strHeadings, _
                                strSQL, _
                                blnSearchCode, _
                                strFilter, _
                                True, _
                                Nothing)

        ' With no result the empty initial value is returned, so callers must read "" as no
        ' selection.
        If Not sr Is Nothing Then
            strAccount = sr.strCode
        End If

        ShowAccountSearch = strAccount

    End Function

    ''' <summary>
    ''' Searches for a real nominal in MasterView using the FenbeNix search/select form. Returns the code of the nominal selected.
    ''' </summary>
    ''' <param name="dl">A clsDatabaseLogon object containing details for the database logon.</param>
    ''' <param name="strLedger">The ledger code for which to limit searches entries.</param>
    ''' <param name="strNickname">Optional: a nickname for the type of nominal records selected.</param>
    ''' <returns>A string containing the nominal code selected.</returns>
    Public Shared Function ShowNominalSearch(ByVal dl As clsDatabaseLogon, _
                                            Optional ByVal strLedger As String = "", _
                                            Optional ByVal strNickname As String = "") As String

        Dim strNominal As String = ""
        Dim strSQL As String = ""

        Dim sr As clsSearchResult

        Dim strHeadings(1) As String
        Dim strMessage As String = "a nominal"

        If strNickname <> "" Then
            strHeadings(0) = ssStrings.ssSentenceCase(strNickname)

            If ssStrings.ssStartsWithVowel(strNickname) Then
                strMessage = "an " & strNickname
            Else
                strMessage = "a " & strNickname
            End If
        Else
            strHeadings(0) = "Nominal"
        End If
        strHeadings(1) = "Title"

        strSQL = "SELECT NOMINAL,"
        strSQL &= " TITLE"
        strSQL &= " FROM SQSDBA.M_NOMINAL"
        strSQL &= " WHERE INPUTALLOWED = 'Y'"
        ' An empty ledger adds no ledger condition, so input-allowed nominals from every ledger
        ' are listed.
        If strLedger <> "" Then
            strSQL &= " AND LEDGER = '" & Replace(strLedger, "'", "''") & "'"
        End If

        sr = clsCommonForms.ShowSearchListDoubleForm(dl, _
                                  "Select " & strHeadings(0), _
                                  "Select " & strMessage & " from the list below and press 'OK'.", _
                                   strHeadings, _
                                   strSQL, _
                                   False, _
                                   "", _
                                   True, _
                                   Nothing)

        If Not sr Is Nothing Then
            strNominal = sr.strCode
        End If

        ShowNominalSearch = strNominal

    End Function

    ''' <summary>
    ''' Lets the user pick one of several duplicated MasterView elements ('duplicate' meaning two or more MasterView elements of the same type, like nominals or items, with the same code.)
    ''' The elements in question are passed in, so a search for them is not needed again; they are shown in the FenbeNix search/select list.
    ''' </summary>
    ''' <param name="strDuplicates">The duplicate elements to choose from.</param>
    ''' <param name="strNickname">The nickname of the MasterView element in question: for nominals, for stock items and so on.</param>
    ''' <returns>A (presumably) unique code for the element selected (such as an ItemID.)</returns>
    Public Shared Function ShowDuplicateDKItemSelector(ByVal strDuplicates() As String, _
                                                    Optional ByVal strNickname As String = "") As String

        Dim strItemID As String = ""

        ' One heading only, because the duplicate list is a single column.
        Dim strHeadings(0) As String
        Dim strMessage As String = "a nominal"

        If strNickname <> "" Then
            strHeadings(0) = ssStrings.ssSentenceCase(strNickname)

            If ssStrings.ssStartsWithVowel(strNickname) Then
                strMessage = "an " & strNickname
            Else
                strMessage = "a " & strNickname
            End If
        Else
            strHeadings(0) = "ItemID"
        End If
        ' The passed duplicates are shown as they are, without a database query, so no logon is
        ' needed here.
        strItemID = clsCommonForms.ShowSearchListSingleForm("Select " & strHeadings(0), _
                                  "Select " & strMessage & " from the list below and press 'OK'.", _
                                   strHeadings, _
                                   strDuplicates)

        ShowDuplicateDKItemSelector = strItemID

    End Function

End Class
