' Fills Windows Forms lookups (account lists, an account grid with name and address details, a
' status combo and per-year turnover) from SQL Server, and returns account and turnover data as
' tables. The querying methods open their own connection from the logon's connect string and build
' SELECT text whose tables and filters depend on DreamVersion. They pass ledger, company and
' search values as parameters, fill a DataSet through a SqlDataAdapter, then copy rows into a
' control or return the table. All members are Shared and keep no state between calls. GetTurnover
' is the data source for PopulateTurnoverList, which reads its columns by position.
Imports System.Data.SqlClient

Partial Public Class clsTaltavelPopulate

    ''' <summary>
    ''' Lists accounts of one ledger, with optional account-prefix, title and cross-table filters,
    ''' into a ListView or ListBox. Returns how many rows it added. When blnAsDatatable is True, the
    ''' ListBox is bound directly to the result table instead, so ctlLB must be supplied and the
    ''' return value stays 0 because the counting loop is skipped.
    ''' </summary>
    Public Shared Function PopulateAccountList(dl As clsDatabaseLogon, strLedger As String,
                                               Optional strAccStarts As String = "",
                                               Optional strTitleContains As String = "",
                                               Optional ctlLV As ListView = Nothing,
                                               Optional ctlLB As ListBox = Nothing,
                                               Optional blnIncLedger As Boolean = False,
                                               Optional blnNotInFenbeNix As Boolean = False,
                                               Optional blnAsDatatable As Boolean = False,
                                               Optional blnForceTaltavel As Boolean = False,
                                               Optional blnInBoth As Boolean = False,
                                               Optional blnNoDefaults As Boolean = False) As Integer

        PopulateAccountList = 0

        Dim blnIsLV As Boolean
        Dim currConn As New SqlConnection
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet

        Dim i As Integer
        Dim strDispString As String
        Dim drDetail As DataRow

        ' The ListBox takes precedence: the ListView is used only when ctlLB is Nothing, so a
        ' ListView caller must leave ctlLB unset.
        If ctlLB Is Nothing Then
            blnIsLV = True
        Else
            blnIsLV = False
        End If

        currConn.ConnectionString = dl.ConnectString
        currConn.Open()

        dsLookup = New DataSet("dsLookup")

        'get account list...#
        Dim strSQL As String = "SELECT A.ACCOUNT AS CODE,"
        strSQL &= vbNewLine & " A.TITLE AS DESCRIPTION,"
        strSQL &= vbNewLine & " A.LEDGER"
        ' With DreamVersion above zero, accounts are read from SQSDBA.M_ACCOUNT unless
        ' blnForceTaltavel is set, which reads DSDBA.ACCOUNTS as the zero-version layout does.
        If dl.DreamVersion > 0 Then
            If blnForceTaltavel Then
                strSQL &= vbNewLine & " FROM DSDBA.ACCOUNTS A"
            Else
                strSQL &= vbNewLine & " FROM SQSDBA.M_ACCOUNT A"
            End If
        Else
            strSQL &= vbNewLine & " FROM DSDBA.ACCOUNTS A"
        End If

        strSQL &= vbNewLine & " WHERE A.LEDGER = @Ledger"
        ' The company condition is added in exactly the cases where the FROM above chose
        ' DSDBA.ACCOUNTS, so the SQSDBA.M_ACCOUNT source is not restricted by company here.
        If dl.DreamVersion > 0 Then
            If blnForceTaltavel Then
                strSQL &= vbNewLine & " AND A.COMPANY = @Company"
            Else
                'do nothing..#
            End If
        Else
            strSQL &= vbNewLine & " AND A.COMPANY = @Company"
        End If

        ' Prefix match, so "AB" matches "AB100" but not "XAB1". The value goes into LIKE, so any %
        ' or _ it contains still acts as a wildcard.
        If strAccStarts <> "" Then
            strSQL &= vbNewLine & " AND A.ACCOUNT LIKE @AccStarts + '%'"
        End If

        If strTitleContains <> "" Then
            strSQL &= vbNewLine & " AND A.TITLE LIKE '%' + @TitleContains + '%'"
        End If

        ' blnNotInFenbeNix keeps only accounts missing from DSDBA.ACCOUNTS for this company and takes
        ' priority. blnInBoth, the opposite test, is applied only when blnNotInFenbeNix is False.
        If blnNotInFenbeNix = True Then
            strSQL &= vbNewLine & " AND NOT EXISTS (SELECT 'x'"
            strSQL &= vbNewLine & " FROM DSDBA.ACCOUNTS"
            strSQL &= vbNewLine & " WHERE COMPANY = @Company"
            strSQL &= vbNewLine & " AND LEDGER = A.LEDGER"
            strSQL &= vbNewLine & " AND ACCOUNT = A.ACCOUNT)"
        Else
            If blnInBoth = True Then
                strSQL &= vbNewLine & " AND EXISTS (SELECT 'x'"
                strSQL &= vbNewLine & " FROM DSDBA.ACCOUNTS"
                strSQL &= vbNewLine & " WHERE COMPANY = @Company"
                strSQL &= vbNewLine & " AND LEDGER = A.LEDGER"
                strSQL &= vbNewLine & " AND ACCOUNT = A.ACCOUNT)"
            End If
        End If

        ' Keeps an account if it lacks at least one of two default sets in DSDBA.ADDRESSES. The
        ' first set is an 'A' row defaulted 'D' or 'Y', or a 'D' row defaulted 'D'. The second is
        ' an 'A' row defaulted 'I' or 'Y', or an 'I' row defaulted 'I'. For example, a single 'A'
        ' row with 'Y' satisfies both sets and the account is dropped. A single 'D'/'D' row leaves
        ' the second set empty, so the account is kept.
        If blnNoDefaults Then
            strSQL &= vbNewLine & " AND ((NOT EXISTS (SELECT 'x'"
            strSQL &= vbNewLine & " FROM DSDBA.ADDRESSES"
            strSQL &= vbNewLine & " WHERE LEDGER = A.LEDGER"
            strSQL &= vbNewLine & " AND ACCOUNT = A.ACCOUNT"
            strSQL &= vbNewLine & " AND ("
            strSQL &= vbNewLine & " (SUB_TYPE = 'A' AND DEFAULT_ADDRESS IN ('D','Y'))"
            strSQL &= vbNewLine & " OR "
            strSQL &= vbNewLine & " (SUB_TYPE = 'D' AND DEFAULT_ADDRESS = 'D'))))"
            strSQL &= vbNewLine & " OR (NOT EXISTS (SELECT 'x'"
            strSQL &= vbNewLine & " FROM DSDBA.ADDRESSES"
            strSQL &= vbNewLine & " WHERE LEDGER = A.LEDGER"
            strSQL &= vbNewLine & " AND ACCOUNT = A.ACCOUNT"
            strSQL &= vbNewLine & " AND ("
            strSQL &= vbNewLine & " (SUB_TYPE = 'A' AND DEFAULT_ADDRESS IN ('I','Y'))"
            strSQL &= vbNewLine & " OR "
            strSQL &= vbNewLine & " (SUB_TYPE = 'I' AND DEFAULT_ADDRESS = 'I')))))"
        End If

        strSQL &= vbNewLine & " ORDER BY A.ACCOUNT"

        ' All four parameters are always added, even when the text does not reference @AccStarts
        ' or @TitleContains. A Nothing argument becomes an empty string rather than a null.
        Dim cmdLookup As New SqlCommand(strSQL, currConn)
        cmdLookup.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
        cmdLookup.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdLookup.Parameters.AddWithValue("@AccStarts", If(strAccStarts, ""))
        cmdLookup.Parameters.AddWithValue("@TitleContains", If(strTitleContains, ""))

        daLookup = New SqlDataAdapter
        daLookup.SelectCommand = cmdLookup

        daLookup.Fill(dsLookup, "Lookup")

        ' Binding path: CODE is the value and DESCRIPTION the text, and the ListView argument is
        ' ignored.
        If blnAsDatatable Then
            ctlLB.DataSource = dsLookup.Tables(0)
            ctlLB.ValueMember = "CODE"
            ctlLB.DisplayMember = "DESCRIPTION"
        Else
            If blnIsLV Then
                ctlLV.Items.Clear()
            Else
                ctlLB.Items.Clear()
            End If

            ' Columns by position are 0 CODE, 1 DESCRIPTION and 2 LEDGER. Because the control was
            ' cleared first, the item added in pass i sits at index i, which the SubItems calls
            ' rely on.
            For i = 0 To dsLookup.Tables(0).Rows.Count - 1

                drDetail = dsLookup.Tables(0).Rows(i)
                If blnIsLV Then
                    If blnIncLedger Then
                        ctlLV.Items.Add(drDetail.Item(2))
                        ctlLV.Items(i).SubItems.Add(drDetail.Item(0))
                        ctlLV.Items(i).SubItems.Add(drDetail.Item(1))
                    Else
                        ctlLV.Items.Add(drDetail.Item(0))
                        ctlLV.Items(i).SubItems.Add(drDetail.Item(1))
                    End If
                Else
                    ' With the ledger included, a row with ledger S, code AB100 and title X shows
                    ' as "S : AB100 : X". Without it, the row shows "AB100 : X".
                    If blnIncLedger Then
                        strDispString = drDetail.Item(2) & " : " & drDetail.Item(0) & " : " & drDetail.Item(1)
                    Else
                        strDispString = drDetail.Item(0) & " : " & drDetail.Item(1)
                    End If
                    ctlLB.Items.Add(strDispString)
                End If
                PopulateAccountList = PopulateAccountList + 1

            Next i

        End If

        daLookup = Nothing
        dsLookup = Nothing

        currConn.Close()

    End Function

    ''' <summary>
    ''' Fills a DataGridView with one row per account, holding ledger, account, title, name and
    ''' address fields, and returns the row count. The grid must already have at least 19 columns,
    ''' written by index in the order below.
    ''' </summary>
    Public Shared Function PopulateAccountGrid(dl As clsDatabaseLogon,
                                               dgvToPop As DataGridView,
                                               strLedger As String,
                                               blnDreamIsMELRETIX As Boolean,
                                               Optional strAccStarts As String = "",
                                               Optional strTitleContains As String = "") As Integer

        PopulateAccountGrid = 0

        Dim currConn As New SqlConnection
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet

        Dim i As Integer
        Dim drDetail As DataRow

        currConn.ConnectionString = dl.ConnectString
        currConn.Open()

        dsLookup = New DataSet("dsLookup")

        'get account list...#
        Dim strSQL As String = "SELECT A.ACCOUNT AS ACCOUNT,"
        strSQL &= vbNewLine & " A.TITLE AS TITLE,"
        strSQL &= vbNewLine & " A.LEDGER AS LEDGER,"
        ' In this layout the address comes from an inner join, so an account with no
        ' SQSDBA.M_NAMEACCOUNT row is not listed. ISNULL turns missing values into empty strings,
        ' which the postcode comparisons in the fill loop depend on.
        If dl.DreamVersion > 0 Then
            strSQL &= vbNewLine & " ISNULL(NA.PRENAME,'') AS PRENAME,"
            strSQL &= vbNewLine & " ISNULL(NA.ADDRESSNAME,'') AS ADDRESSNAME,"
            strSQL &= vbNewLine & " ISNULL(NA.ADDRESS1,'') AS ADDRESS1,"
            strSQL &= vbNewLine & " ISNULL(NA.ADDRESS2,'') AS ADDRESS2,"
            strSQL &= vbNewLine & " ISNULL(NA.ADDRESS3,'') AS ADDRESS3,"
            strSQL &= vbNewLine & " ISNULL(NA.POSTTOWN,'') AS POSTTOWN,"
            strSQL &= vbNewLine & " ISNULL(NA.POSTCODE1,'') as POSTCODE1,"
            strSQL &= vbNewLine & " ISNULL(NA.POSTCODE2,'') as POSTCODE2,"
            strSQL &= vbNewLine & " ISNULL(NA.COUNTY,'') AS COUNTY,"
            strSQL &= vbNewLine & " ISNULL(NA.COUNTRY,'') AS COUNTRY,"
            strSQL &= vbNewLine & " ISNULL(NA.TELEPHONE,'') AS TELEPHONE,"
            ' TELEPHONE2 is selected only when blnDreamIsMELRETIX is False, and the fill loop reads it
            ' under the same condition, so the two must change together.
            If Not blnDreamIsMELRETIX Then
                strSQL &= vbNewLine & " ISNULL(NA.TELEPHONE2,'') AS TELEPHONE2,"
            End If
            strSQL &= vbNewLine & " ISNULL(NA.FAXNO,'') AS FAXNO,"
            strSQL &= vbNewLine & " ISNULL(NA.EMAILADDRESS,'') AS EMAILADDRESS,"
            strSQL &= vbNewLine & " ISNULL(NA.CONTACT,'') AS CONTACT,"
            strSQL &= vbNewLine & " ISNULL(NA.SALUTATION,'') AS SALUTATION"
            strSQL &= vbNewLine & " FROM SQSDBA.M_ACCOUNT A"
            strSQL &= vbNewLine & " INNER JOIN SQSDBA.M_NAMEACCOUNT NA"
            strSQL &= vbNewLine & " ON NA.LEDGER = A.LEDGER"
            strSQL &= vbNewLine & " AND NA.ACCOUNT = A.ACCOUNT"
        Else
            ' The zero-version layout reads the name and address held on the account itself.
            strSQL &= vbNewLine & " ISNULL(A.PRENAME,'') AS PRENAME, ISNULL(A.ADDRESSNAME,'') AS ADDRESSNAME, ISNULL(A.ADDRESS1,'') AS ADDRESS1,"
            strSQL &= vbNewLine & " ISNULL(A.ADDRESS2,'') AS ADDRESS2, ISNULL(A.ADDRESS3,'') AS ADDRESS3, ISNULL(A.POSTTOWN,'') AS POSTTOWN,"
            strSQL &= vbNewLine & " ISNULL(A.POSTCODE1,'') AS POSTCODE1, ISNULL(A.POSTCODE2,'') AS POSTCODE2, ISNULL(A.COUNTY,'') AS COUNTY, ISNULL(A.COUNTRY,'') AS COUNTRY,"
            strSQL &= vbNewLine & " ISNULL(A.TELEPHONE,'') AS TELEPHONE, '' AS TELEPHONE2, ISNULL(A.FAXNO,'') AS FAXNO, ISNULL(A.EMAIL,'') AS EMAILADDRESS, ISNULL(A.CONTACT,'') AS CONTACT, ISNULL(A.SALUTATION,'') AS SALUTATION"
            strSQL &= vbNewLine & " FROM DSDBA.ACCOUNTS A"
        End If

        ' The company filter applies only to DSDBA.ACCOUNTS; the M_ACCOUNT query is filtered by
        ' ledger alone.
        strSQL &= vbNewLine & " WHERE A.LEDGER = @Ledger"
        If dl.DreamVersion = 0 Then
            strSQL &= vbNewLine & " AND A.COMPANY = @Company"
        End If

        If strAccStarts <> "" Then
            strSQL &= vbNewLine & " AND A.ACCOUNT LIKE @AccStarts + '%'"
        End If

        ' The title search also matches the address name from whichever table supplies it. The
        ' parentheses keep the OR from bypassing the ledger and company conditions.
        If strTitleContains <> "" Then
            strSQL &= vbNewLine & " AND (A.TITLE LIKE '%' + @TitleContains + '%'"
            strSQL &= vbNewLine & If(dl.DreamVersion > 0, " OR NA.ADDRESSNAME", " OR A.ADDRESSNAME") & " LIKE '%' + @TitleContains + '%')"
        End If
        ' Limits the joined rows to default addresses coded ADD1 or DEFAULT. With MELRETIX, every
        ' address row joins, so an account can appear more than once.
        If dl.DreamVersion > 0 And Not blnDreamIsMELRETIX Then
            strSQL &= vbNewLine & " AND NA.ADDRESSCODE IN ('ADD1','DEFAULT')"
            strSQL &= vbNewLine & " AND NA.DEFAULTADDRESS = 'Y'"
        End If

        strSQL &= vbNewLine & " ORDER BY A.ACCOUNT"

        ' The grid is emptied before the query runs, so a failing query leaves it blank rather
        ' than showing stale rows.
        dgvToPop.Rows.Clear()

        Dim cmdLookup As New SqlCommand(strSQL, currConn)
        cmdLookup.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
        cmdLookup.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdLookup.Parameters.AddWithValue("@AccStarts", If(strAccStarts, ""))
        cmdLookup.Parameters.AddWithValue("@TitleContains", If(strTitleContains, ""))

        daLookup = New SqlDataAdapter
        daLookup.SelectCommand = cmdLookup

        daLookup.Fill(dsLookup, "Lookup")

        With dgvToPop
            Dim strPostCode As String
            For i = 0 To dsLookup.Tables(0).Rows.Count - 1
                drDetail = dsLookup.Tables(0).Rows(i)

                .Rows.Add()
                .Rows(i).Cells(0).Value = drDetail.Item("LEDGER")
                .Rows(i).Cells(1).Value = drDetail.Item("ACCOUNT")
                .Rows(i).Cells(2).Value = drDetail.Item("TITLE")
                .Rows(i).Cells(3).Value = drDetail.Item("PRENAME")
                .Rows(i).Cells(4).Value = drDetail.Item("ADDRESSNAME")
                .Rows(i).Cells(5).Value = drDetail.Item("ADDRESS1")
                .Rows(i).Cells(6).Value = drDetail.Item("ADDRESS2")
                .Rows(i).Cells(7).Value = drDetail.Item("ADDRESS3")
                .Rows(i).Cells(8).Value = drDetail.Item("POSTTOWN")
                strPostCode = ""
                ' Postcode parts are joined with a space: "AB1" and "2CD" give "AB1 2CD". The
                ' second part is dropped whenever the first part is empty.
                If drDetail.Item("POSTCODE1") <> "" Then
                    strPostCode = drDetail.Item("POSTCODE1")
                    If drDetail.Item("POSTCODE2") <> "" Then
                        strPostCode += " " & drDetail.Item("POSTCODE2")
                    End If
                End If
                .Rows(i).Cells(9).Value = strPostCode
                .Rows(i).Cells(10).Value = drDetail.Item("COUNTY")
                .Rows(i).Cells(11).Value = drDetail.Item("COUNTRY")
                .Rows(i).Cells(12).Value = drDetail.Item("TELEPHONE")
                .Rows(i).Cells(13).Value = drDetail.Item("FAXNO")
                .Rows(i).Cells(14).Value = drDetail.Item("EMAILADDRESS")
                .Rows(i).Cells(15).Value = drDetail.Item("CONTACT")
                .Rows(i).Cells(16).Value = drDetail.Item("SALUTATION")
                If Not blnDreamIsMELRETIX Then
                    .Rows(i).Cells(17).Value = drDetail.Item("TELEPHONE2")
                Else
                    .Rows(i).Cells(17).Value = ""
                End If
                ' Column 18 is set to 0 for every row.
                .Rows(i).Cells(18).Value = 0
                PopulateAccountGrid = PopulateAccountGrid + 1
            Next
            ' The MELRETIX layout has no second telephone, so its column is hidden.
            If blnDreamIsMELRETIX Then
                .Columns(17).Visible = False
            End If
        End With

        daLookup = Nothing
        dsLookup = Nothing

        currConn.Close()

    End Function

    ''' <summary>
    ''' Binds a combo box to the account statuses, with a placeholder row first. The literal 1 or 2
    ''' in the first column is a sort key, so ORDER BY 1, 2 puts the 'XX' placeholder ahead of the
    ''' statuses, which follow in code order. UNION also removes duplicate rows.
    ''' </summary>
    Public Shared Sub PopulateAccountStatusCombo(dl As clsDatabaseLogon,
                                                 ctlToPop As ComboBox)

        Dim currConn As New SqlConnection
        Dim strSQL As String
        Dim sintDef As Int16 = 0

        currConn.ConnectionString = dl.ConnectString
        currConn.Open()

        strSQL = "SELECT 2,"
        strSQL &= vbNewLine & " STATUS AS CODE,"
        strSQL &= vbNewLine & " DESCRIPTION"
        strSQL &= vbNewLine & " FROM DSDBA.ACCOUNT_STATUSES"
        strSQL &= vbNewLine & " UNION"
        strSQL &= vbNewLine & " SELECT 1,"
        strSQL &= vbNewLine & " 'XX',"
        strSQL &= vbNewLine & " '<Select Status>'"
        strSQL &= vbNewLine & " ORDER BY 1, 2" & vbNewLine

        Dim cmdLookup As New SqlCommand(strSQL, currConn)
        Dim daLookup As New SqlDataAdapter
        Dim dsLookup As New DataSet("dsLookup")

        daLookup.SelectCommand = cmdLookup
        daLookup.Fill(dsLookup, "Lookup")

        ' The old binding is cleared before the new table is assigned, so repeated calls rebind
        ' from scratch.
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dsLookup.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        daLookup = Nothing
        dsLookup = Nothing

        currConn.Close()

        ' Index 0 is the placeholder, which the UNION always supplies. If selecting it throws, the
        ' combo is left with no selection.
        Try
            ctlToPop.SelectedIndex = sintDef
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Reads DSDBA.ACCOUNTS for the logon's company and the given ledger whatever DreamVersion is.
    ''' blnIAOnly keeps only rows with INPUTALLOWED = 'Y'. The table is returned only when it has
    ''' rows; otherwise the function returns Nothing. There is no ORDER BY, so row order is whatever
    ''' the server returns.
    ''' </summary>
    Public Shared Function PopulateTaltavelAccountsDatatable(dl As clsDatabaseLogon,
                                                             strLedger As String,
                                                             blnIAOnly As Boolean) As DataTable

        Dim currConn As New SqlConnection

        currConn.ConnectionString = dl.ConnectString
        currConn.Open()

        Dim strSQL As String = "SELECT DA.ACCOUNT AS CODE,"
        strSQL &= " DA.TITLE AS DESCRIPTION" & vbNewLine
        strSQL &= " FROM DSDBA.ACCOUNTS DA" & vbNewLine
        strSQL &= " WHERE DA.COMPANY = @Company" & vbNewLine
        strSQL &= " AND DA.LEDGER = @Ledger" & vbNewLine

        If blnIAOnly Then
            strSQL &= " AND DA.INPUTALLOWED = 'Y'" & vbNewLine
        End If

        Dim cmdLookup As New SqlCommand(strSQL, currConn)
        cmdLookup.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdLookup.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
        Dim daLookup As New SqlDataAdapter
        Dim dsLookup As New DataSet("dsLookup")

        daLookup.SelectCommand = cmdLookup
        daLookup.Fill(dsLookup, "Lookup")

        If dsLookup.Tables(0).Rows.Count > 0 Then
            PopulateTaltavelAccountsDatatable = dsLookup.Tables(0)
        End If

        daLookup = Nothing
        dsLookup = Nothing

        currConn.Close()

    End Function

    ''' <summary>
    ''' Totals one account's document net values per accounting year. The result columns are
    ''' YEARCODE, TITLE, HOME_VALUE and DOCUMENT_VALUE, in that order. Module "SA" covers SI and SC
    ''' documents and "PU" covers PI and PC. Any other module returns Nothing without querying, as
    ''' does a query with no rows.
    ''' </summary>
    Public Shared Function GetTurnover(dl As clsDatabaseLogon,
                                       strLedger As String,
                                       strAccount As String,
                                       strModule As String,
                                       Optional dtSearchCutoff As Date = Nothing) As DataSet

        GetTurnover = Nothing

        Dim currConn As New SqlConnection
        currConn.ConnectionString = dl.ConnectString
        currConn.Open()

        Dim strSQL As String = " SELECT P.YEARCODE,"
        strSQL &= vbNewLine & " P.TITLE," & vbNewLine
        Select Case strModule
            Case "SA"
                ' Invoices add and credits subtract, and nulls count as zero. For example, an SI
                ' of 100 and an SC of 30 in the same year total 70.
                strSQL &= " SUM(ISNULL(D.HOME_NET_VALUE,0) * CASE D.DOCUMENT_TYPE WHEN 'SI' THEN 1 ELSE -1 END) AS HOME_VALUE," & vbNewLine
                strSQL &= " SUM(ISNULL(D.DOCUMENT_NET_VALUE,0) * CASE D.DOCUMENT_TYPE WHEN 'SI' THEN 1 ELSE -1 END) AS DOCUMENT_VALUE" & vbNewLine
            Case "PU"
                strSQL &= " SUM(ISNULL(D.HOME_NET_VALUE,0) * CASE D.DOCUMENT_TYPE WHEN 'PI' THEN 1 ELSE -1 END) AS HOME_VALUE," & vbNewLine
                strSQL &= " SUM(ISNULL(D.DOCUMENT_NET_VALUE,0) * CASE D.DOCUMENT_TYPE WHEN 'PI' THEN 1 ELSE -1 END) AS DOCUMENT_VALUE" & vbNewLine
            Case Else
                ' The connection is closed here because leaving early skips the Close after the Fill.
                currConn.Close()
                Exit Function
        End Select
        strSQL &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
        If dl.DreamVersion > 0 Then
            strSQL &= " INNER JOIN SQSDBA.M_PERIOD P" & vbNewLine
            strSQL &= " ON P.COMPANYCODE = D.COMPANY" & vbNewLine
        Else
            strSQL &= " INNER JOIN DSDBA.PERIOD P" & vbNewLine
            strSQL &= " ON P.COMPANY = D.COMPANY" & vbNewLine
        End If
        strSQL &= " WHERE D.COMPANY = @Company" & vbNewLine
        strSQL &= " AND D.LEDGER = @Ledger" & vbNewLine
        strSQL &= " AND D.ACCOUNT = @Account" & vbNewLine

        ' Only "PU" can reach Case Else here, because other modules have already left the
        ' function.
        Select Case strModule
            Case "SA"
                strSQL &= " AND D.DOCUMENT_TYPE IN ('SI','SC')" & vbNewLine
            Case Else
                strSQL &= " AND D.DOCUMENT_TYPE IN ('PI','PC')" & vbNewLine
        End Select

        ' Documents with status UA or ZZ are left out of the totals.
        strSQL &= " AND D.STATUS NOT IN ('UA','ZZ')" & vbNewLine
        ' A document is assigned to the period row whose PERIODEND lies after its date but less
        ' than a year later. With one such row per year, a document three months before a year end
        ' lands in that year. Both bounds are strict.
        strSQL &= " AND P.PERIODEND > D.DOCUMENT_DATE" & vbNewLine
        strSQL &= " AND P.PERIODEND < DATEADD(YEAR,1,D.DOCUMENT_DATE)" & vbNewLine
        ' Only period rows with a null PERIOD take part in the join, and these supply the YEARCODE
        ' and TITLE groups.
        strSQL &= " AND P.PERIOD IS NULL" & vbNewLine
        ' An omitted Date argument is Date's default value, so the cutoff is applied only when the
        ' caller passes a real date. It is written into the SQL as a literal, formatted by
        ' ssSQLDateString.
        If dtSearchCutoff > Nothing Then
            strSQL &= " AND D.DOCUMENT_DATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtSearchCutoff) & "'" & vbNewLine
        End If
        strSQL &= " GROUP BY P.YEARCODE," & vbNewLine
        strSQL &= " P.TITLE" & vbNewLine
        strSQL &= " ORDER BY P.YEARCODE DESC"

        Dim cmdLookup As New SqlCommand(strSQL, currConn)
        cmdLookup.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdLookup.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
        cmdLookup.Parameters.AddWithValue("@Account", If(strAccount, ""))
        Dim daLookup As New SqlDataAdapter
        Dim dsLookup As New DataSet("dsLookup")

        daLookup.SelectCommand = cmdLookup
        ' Finally closes the connection even when Fill throws; the exception still reaches the
        ' caller.
        Try
            daLookup.Fill(dsLookup, "Lookup")
        Finally
            currConn.Close()
        End Try

        If dsLookup.Tables(0).Rows.Count > 0 Then
            GetTurnover = dsLookup
        End If

        daLookup = Nothing
        dsLookup = Nothing

    End Function

    ''' <summary>
    ''' Clears the ListView and adds one item per turnover year, labelled "YEARCODE (TITLE)", with
    ''' home and document values as subitems. intCount holds the index of the last item added,
    ''' starting at -1, and the final increment turns it into a count. Three rows leave it at 2, so
    ''' 3 is returned, while no data or an unknown module returns 0.
    ''' </summary>
    Public Shared Function PopulateTurnoverList(dl As clsDatabaseLogon,
                                                ctlLV As ListView,
                                                strLedger As String,
                                                strAccount As String,
                                                strModule As String,
                                                Optional dtSearchCutoff As Date = Nothing) As Integer

        Dim i As Integer
        Dim drDetail As DataRow
        Dim intCount As Integer = -1
        Dim dsTurnover As New DataSet("dsLookup")

        ctlLV.Items.Clear()

        dsTurnover = GetTurnover(dl, strLedger, strAccount, strModule, dtSearchCutoff)
        If Not dsTurnover Is Nothing Then
            For i = 0 To dsTurnover.Tables(0).Rows.Count - 1
                drDetail = dsTurnover.Tables(0).Rows(i)
                intCount += 1
                ctlLV.Items.Add(drDetail.Item(0) & " (" & drDetail.Item(1) & ")")
                ' Values are shown to two decimals, so 70 becomes "70.00" and -12.5 becomes
                ' "-12.50".
                ctlLV.Items(intCount).SubItems.Add(Format(drDetail.Item(2), "0.00"))
                ctlLV.Items(intCount).SubItems.Add(Format(drDetail.Item(3), "0.00"))
            Next i
        End If

        intCount += 1

        Return intCount

    End Function

End Class
