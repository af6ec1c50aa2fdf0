' Finds ledger accounts with outstanding detail rows, lists unpaid items for a ledger and accounts
' on a paylist, and loads those results into ListView or ListBox controls. Each Get function opens
' a connection, builds SQL by appending clauses only for the optional arguments that are set,
' binds values by name, fills a table named "Lookup" and returns Nothing when no rows came back.
' The connection is closed in Finally, so failures still release it but the exception reaches the
' caller. Each Populate function clears its control, calls the matching Get function and copies
' columns by position, returning the number of rows shown. Multi-value filters go through
' SplitSqlValueList and BuildParameterList, which create numbered parameter names that must match
' the names bound just before the query runs.
Imports System.Collections.Generic
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Text
Imports System.Windows.Forms

Partial Public Class clsTaltavelPopulate
	''' <summary>
	''' Parses a SQL-style literal list into plain values: one outer parenthesis is stripped from
	''' each end, quoted items have doubled quotes unescaped, and unquoted items run to the next
	''' comma and are trimmed. Example: "('AB','C''D',12)" gives AB, C'D and 12. Empty input or "()"
	''' gives an empty list.
	''' </summary>
	Private Shared Function SplitSqlValueList(ByVal strList As String) As List(Of String)
		Dim lstValues As New List(Of String)
		Dim strBody As String = strList.Trim()
		' Only a single parenthesis is removed from each end, so input without parentheses is
		' parsed the same way.
		If strBody.StartsWith("(") Then strBody = strBody.Substring(1)
		If strBody.EndsWith(")") Then strBody = strBody.Substring(0, strBody.Length - 1)
		Dim p As Integer = 0
		Do While p < strBody.Length
			Do While p < strBody.Length AndAlso Char.IsWhiteSpace(strBody(p))
				p += 1
			Loop
			If p >= strBody.Length Then Exit Do
			' An N prefix before a quote marks a Unicode literal; it is stepped over so the value
			' is read as quoted text instead of being taken up to the comma as an unquoted item.
			If (strBody(p) = "N"c OrElse strBody(p) = "n"c) AndAlso p + 1 < strBody.Length AndAlso strBody(p + 1) = "'"c Then p += 1
			If strBody(p) = "'"c Then
				Dim sbValue As New StringBuilder
				p += 1
				Do While p < strBody.Length
					If strBody(p) = "'"c Then
						' Two quotes in a row inside a quoted value stand for one literal quote,
						' so the scan continues rather than ending the value.
						If p + 1 < strBody.Length AndAlso strBody(p + 1) = "'"c Then
							sbValue.Append("'"c)
							p += 2
						Else
							p += 1
							Exit Do
						End If
					Else
						sbValue.Append(strBody(p))
						p += 1
					End If
				Loop
				lstValues.Add(sbValue.ToString())
				' Anything between a closing quote and the next comma is ignored.
				Do While p < strBody.Length AndAlso strBody(p) <> ","c
					p += 1
				Loop
			Else
				Dim intEnd As Integer = strBody.IndexOf(","c, p)
				If intEnd < 0 Then intEnd = strBody.Length
				lstValues.Add(strBody.Substring(p, intEnd - p).Trim())
				p = intEnd
			End If
			' Steps past the comma, or past the end, so the outer loop starts on the next item.
			p += 1
		Loop
		Return lstValues
	End Function
	Private Shared Function BuildParameterList(ByVal strPrefix As String, ByVal intCount As Integer) As String
		If intCount = 0 Then Return "(NULL)"
		Dim lstNames As New List(Of String)
		For n As Integer = 0 To intCount - 1
			lstNames.Add(strPrefix & n.ToString())
		Next
		Return "(" & String.Join(",", lstNames) & ")"
	End Function
	''' <summary>
	''' Returns the distinct ledger, account and title of accounts that have detail rows matching
	''' the filters, ordered by account, or Nothing when none match. Empty strings, zero and the
	''' default date each switch their filter off.
	''' </summary>
	Public Shared Function GetDebtorsList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strLedger As String, ByVal strAccount As String, ByVal strTranType As String, ByVal blnEntireHistory As Boolean, Optional ByVal strCreators As String = "", Optional ByVal blnHomeOnly As Boolean = False, Optional ByVal blnCurrencyOnly As Boolean = False, Optional ByVal strHomeCurrency As String = "", Optional ByVal dtAsAtDate As Date = Nothing, Optional ByVal intAccRef As Integer = 0, Optional ByVal strNominal As String = "") As DataSet

		Dim objSQLConnection As New SqlConnection
		Dim strSQL As String
		Dim objSQLCommand As SqlCommand
		Dim objDataAdapter As SqlDataAdapter
		Dim dsLookup As DataSet
		Dim lstLedgers As New List(Of String)
		Dim lstCreators As New List(Of String)
		dsLookup = Nothing

		objSQLConnection.ConnectionString = dl.ConnectString
		Try
		objSQLConnection.Open()

		strSQL = "SELECT DISTINCT A.LEDGER AS LEDGER," & vbNewLine
		strSQL = strSQL & " A.ACCOUNT AS ACCOUNT," & vbNewLine
		strSQL = strSQL & " A.TITLE AS ACCOUNT_TITLE" & vbNewLine

		strSQL = strSQL & " FROM SQSDBA.D_DETAILS D" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.M_ACCOUNT A" & vbNewLine
		strSQL = strSQL & " ON A.LEDGER = D.LEDGER" & vbNewLine
		strSQL = strSQL & " AND A.ACCOUNT = D.ACCOUNT" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.M_NAMEACCOUNT N" & vbNewLine
		strSQL = strSQL & " ON A.LEDGER = N.LEDGER" & vbNewLine
		strSQL = strSQL & " AND A.ACCOUNT = N.ACCOUNT" & vbNewLine

		' A Date argument left as Nothing holds Date.MinValue, so this test is true only when a
		' real as-at date was passed. The inner join then keeps only details that have a matching
		' period row.
		If dtAsAtDate <> Nothing Then
			strSQL = strSQL & " INNER JOIN SQSDBA.M_PERIOD P" & vbNewLine
			strSQL = strSQL & " ON D.YEARCODE = P.YEARCODE" & vbNewLine
			strSQL = strSQL & " AND D.PERIOD = P.PERIOD" & vbNewLine
			strSQL = strSQL & " AND D.COMPANYCODE = P.COMPANYCODE" & vbNewLine
		End If

		' "ALL" does not name a ledger; it selects every ledger whose M_LEDGER type is 'S' through
		' the join and the condition below.
		If strLedger = "ALL" Then
			strSQL = strSQL & " INNER JOIN SQSDBA.M_LEDGER L" & vbNewLine
			strSQL = strSQL & " ON L.LEDGER = A.LEDGER" & vbNewLine
		End If

		strSQL = strSQL & " WHERE D.COMPANYCODE = @CompanyCode" & vbNewLine

		If strTranType <> "" Then
			strSQL = strSQL & " AND D.TRANTYPE = @TranType" & vbNewLine
		End If

		If strLedger = "ALL" Then
			strSQL = strSQL & " AND L.TYPE = 'S'" & vbNewLine
		Else
			If strLedger <> "" Then
				' Pipe-separated codes become an IN list, e.g. "SL|SX" gives D.LEDGER in
				' (@Ledger0,@Ledger1) bound to SL and SX. Split keeps empty pieces, so a trailing
				' pipe adds an empty-string ledger.
				If InStr(strLedger, "|") > 0 Then
					lstLedgers.AddRange(strLedger.Split("|"c))
					strSQL = strSQL & " AND D.LEDGER in " & BuildParameterList("@Ledger", lstLedgers.Count) & vbNewLine
				Else
					strSQL = strSQL & " AND D.LEDGER = @Ledger" & vbNewLine
				End If
			End If
		End If

		If strAccount <> "" Then
			strSQL = strSQL & " AND D.ACCOUNT = @Account" & vbNewLine
		End If

		' Outside entire-history mode, status 'P' rows are excluded. With an as-at date, rows
		' dated up to the end of that day are kept, and 'P' or 'Z' rows count again when their
		' HIGHDATE falls after the as-at date. The dates are written into the SQL text by the date
		' helper instead of being bound.
		If blnEntireHistory = False Then
			If dtAsAtDate <> Nothing Then
				strSQL = strSQL & " AND D.DOCDATE <= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString2359(dtAsAtDate) & "'" & vbNewLine
				strSQL = strSQL & " AND (D.DETAILSTATUS <> 'P'" & vbNewLine
				strSQL = strSQL & " OR (D.DETAILSTATUS IN ('P','Z')" & vbNewLine
				strSQL = strSQL & " AND D.HIGHDATE > '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtAsAtDate) & "'))" & vbNewLine
			Else
				strSQL = strSQL & " AND D.DETAILSTATUS <> 'P'" & vbNewLine
			End If
		End If

		' The creator is looked up per detail row by a correlated subquery on the key DOCTYPE +
		' '.' + DOCNUM. A value starting with "(" is treated as a literal list and split into
		' numbered parameters; any other value is compared as one name.
		If strCreators <> "" Then

			strSQL = strSQL & " AND (SELECT CREATOR FROM DSDBA.DOCUMENTS" & vbNewLine
			strSQL = strSQL & " WHERE ACCOUNTING_DOC_NUM = D.DOCTYPE + '.' + CAST(D.DOCNUM AS VARCHAR))" & vbNewLine

			If Left(strCreators, 1) = "(" Then
				lstCreators = SplitSqlValueList(strCreators)
				strSQL = strSQL & " IN " & BuildParameterList("@Creators", lstCreators.Count) & vbNewLine
			Else
				strSQL = strSQL & " = @Creators" & vbNewLine
			End If

		End If

		' A null or empty account currency counts as the home currency. Home-only keeps those
		' accounts and currency-only keeps the rest, so setting both flags returns no rows.
		If blnHomeOnly Then
			strSQL = strSQL & " AND CASE ISNULL(A.CURRENCY,@HomeCurrency) WHEN '' THEN @HomeCurrency ELSE ISNULL(A.CURRENCY,@HomeCurrency) END = @HomeCurrency" & vbNewLine
		End If

		If blnCurrencyOnly Then
			strSQL = strSQL & " AND CASE ISNULL(A.CURRENCY,@HomeCurrency) WHEN '' THEN @HomeCurrency ELSE ISNULL(A.CURRENCY,@HomeCurrency) END <> @HomeCurrency" & vbNewLine
		End If

		If strNominal <> "" Then
			strSQL = strSQL & " AND D.NOMINAL = @Nominal" & vbNewLine
		End If

		' The reference number picks the column REFERENCE_n by number in the SQL text. An account
		' with no row in ACCOUNTS counts as 'N' and is excluded.
		If intAccRef > 0 Then
			strSQL = strSQL & " AND (SELECT ISNULL((SELECT REFERENCE_" & intAccRef.ToString & " FROM DSDBA.ACCOUNTS WHERE COMPANY = @CompanyCode AND LEDGER = A.LEDGER AND ACCOUNT = A.ACCOUNT),'N')) = 'Y'" & vbNewLine
		End If

		strSQL = strSQL & " ORDER BY A.ACCOUNT"

		objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
		' Every scalar parameter is bound whether or not its clause was added. Appending "" turns
		' a Nothing argument into an empty string, so no parameter is given a null value.
		objSQLCommand.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode & "")
		objSQLCommand.Parameters.AddWithValue("@TranType", strTranType & "")
		objSQLCommand.Parameters.AddWithValue("@Ledger", strLedger & "")
		objSQLCommand.Parameters.AddWithValue("@Account", strAccount & "")
		objSQLCommand.Parameters.AddWithValue("@Creators", strCreators & "")
		objSQLCommand.Parameters.AddWithValue("@HomeCurrency", strHomeCurrency & "")
		objSQLCommand.Parameters.AddWithValue("@Nominal", strNominal & "")
		' These loops bind the names produced by BuildParameterList; the lists stay empty when no
		' multi-value filter was built.
		For n As Integer = 0 To lstLedgers.Count - 1
			objSQLCommand.Parameters.AddWithValue("@Ledger" & n.ToString(), lstLedgers(n))
		Next
		For n As Integer = 0 To lstCreators.Count - 1
			objSQLCommand.Parameters.AddWithValue("@Creators" & n.ToString(), lstCreators(n))
		Next
		objDataAdapter = New SqlDataAdapter
		dsLookup = New DataSet("dsLookup")

		objDataAdapter.SelectCommand = objSQLCommand
		objDataAdapter.Fill(dsLookup, "Lookup")

		' An empty result is returned as Nothing rather than an empty DataSet, so every caller
		' must test for Nothing before reading Tables(0).
		If dsLookup.Tables(0).Rows.Count > 0 Then
			GetDebtorsList = dsLookup
		Else
			GetDebtorsList = Nothing
		End If

		' Clearing the locals does not affect the result, which already holds its own reference to
		' the DataSet.
		objDataAdapter = Nothing
		dsLookup = Nothing

		Finally
			objSQLConnection.Close()
		End Try

	End Function
	''' <summary>
	''' Fills a ListBox when one is supplied, otherwise the ListView, and returns the number of
	''' accounts added. If neither control is passed, the ListView branch runs on Nothing and
	''' throws. strUsers is passed on as the creators filter.
	''' </summary>
	Public Shared Function PopulateDebtorsList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strLedger As String, ByVal strAccount As String, ByVal strTranType As String, ByVal blnEntireHistory As Boolean, Optional ByVal ctlLV As ListView = Nothing, Optional ByVal ctlLB As ListBox = Nothing, Optional ByVal strUsers As String = "", Optional ByVal blnHomeOnly As Boolean = False, Optional ByVal blnCurrencyOnly As Boolean = False, Optional ByVal strHomeCurrency As String = "", Optional ByVal dtAsAtDate As Date = Nothing, Optional ByVal intAccRef As Integer = 0, Optional ByVal strNominal As String = "") As Integer

		PopulateDebtorsList = 0

		Dim blnUseList As Boolean
		If ctlLB Is Nothing Then
			blnUseList = True
		Else
			blnUseList = False
		End If

		Dim c As Integer
		Dim i As Integer
		Dim strTemp As String
		Dim dsLookup As New DataSet("dsLookup")

		If blnUseList Then
			ctlLV.Items.Clear()
		Else
			ctlLB.Items.Clear()
		End If

		dsLookup = GetDebtorsList(dl, strLedger, strAccount, strTranType, blnEntireHistory, strUsers, blnHomeOnly, blnCurrencyOnly, strHomeCurrency, dtAsAtDate, intAccRef, strNominal)

		' i starts at -1 and rises once per row, so it is the index of the item just added to the
		' ListView. Adding 1 at the end gives the row count, which is 0 when the lookup returned
		' Nothing.
		i = -1
		If Not dsLookup Is Nothing Then

			Dim dRow As DataRow
			For c = 0 To dsLookup.Tables(0).Rows.Count - 1

				dRow = dsLookup.Tables(0).Rows(c)
				i = i + 1
				If blnUseList Then
					' Columns are read by position: 0 ledger, 1 account, 2 title, matching the
					' SELECT order in GetDebtorsList.
					ctlLV.Items.Add(dRow(0))
					ctlLV.Items(i).SubItems.Add(dRow(1))
					ctlLV.Items(i).SubItems.Add(dRow(2))
				Else
					' Each ListBox entry joins the three columns with " : ", e.g. "SL : A001 :
					' Smith".
					strTemp = dRow(0) & " : " & dRow(1) & " : " & dRow(2)
					ctlLB.Items.Add(strTemp)
				End If

			Next

		End If

		i = i + 1
		PopulateDebtorsList = i

	End Function
	''' <summary>
	''' Returns the outstanding detail rows for one ledger, optionally for one account, with columns
	''' in a fixed order that PopulateUnpaidsListView reads by index. Returns Nothing when nothing
	''' matches.
	''' </summary>
	Public Shared Function GetUnpaidItems(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strLedger As String, ByVal strAccount As String, ByVal strTranType As String, ByVal strHomeCurrency As String, ByVal strOrderBy As String, Optional ByVal dtAsAtDate As Date = Nothing, Optional ByVal blnIncPerfdate As Boolean = False, Optional ByVal blnSortDesc As Boolean = False, Optional ByVal strNominal As String = "", Optional ByVal dtSearchCutoff As Date = Nothing) As DataSet

		Dim objSQLConnection As New SqlConnection
		Dim strSQL As String
		Dim objSQLCommand As SqlCommand
		Dim objDataAdapter As SqlDataAdapter
		Dim dsLookup As DataSet
		dsLookup = Nothing

		objSQLConnection.ConnectionString = dl.ConnectString
		Try
		objSQLConnection.Open()

		strSQL = "SELECT D.ACCOUNT," & vbNewLine
		' DOCUMENT is the document type followed directly by the number with no separator. This
		' differs from the dotted key used for creators in GetDebtorsList.
		strSQL = strSQL & " D.DOCTYPE + CAST(D.DOCNUM AS VARCHAR) AS DOCUMENT," & vbNewLine
		strSQL = strSQL & " D.DOCDATE," & vbNewLine
		strSQL = strSQL & " D.DUEDATE," & vbNewLine
		strSQL = strSQL & " D.VALUE," & vbNewLine
		strSQL = strSQL & " D.DOCCURRENCY," & vbNewLine
		' The left join keeps accounts with no currency row, so the currency code falls back to
		' the home currency when the account currency is null or unknown.
		strSQL = strSQL & " ISNULL(C.CURRENCY,@HomeCurrency) AS CURRENCYCODE," & vbNewLine
		strSQL = strSQL & " D.DETAILSTATUS" & vbNewLine

		' The optional PERF_DATE column is the earliest performance date for the document. It is
		' added after DETAILSTATUS, so columns 0 to 7 keep their positions whether or not it is
		' present.
		If blnIncPerfdate Then
			strSQL = strSQL & ","
			strSQL = strSQL & " (SELECT TOP 1 PERFORMANCE_DATE" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_PACKAGE_DETAILS" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @CompanyCode" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = D.DOCTYPE + CAST(D.DOCNUM AS VARCHAR)" & vbNewLine
			strSQL = strSQL & " ORDER BY PERFORMANCE_DATE) AS PERF_DATE" & vbNewLine
		End If

		strSQL = strSQL & " FROM SQSDBA.D_DETAILS D" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.M_ACCOUNT A" & vbNewLine
		strSQL = strSQL & " ON A.LEDGER = D.LEDGER" & vbNewLine
		strSQL = strSQL & " AND A.ACCOUNT = D.ACCOUNT" & vbNewLine

		If dtAsAtDate <> Nothing Then
			strSQL = strSQL & " INNER JOIN SQSDBA.M_PERIOD P" & vbNewLine
			strSQL = strSQL & " ON D.YEARCODE = P.YEARCODE" & vbNewLine
			strSQL = strSQL & " AND D.PERIOD = P.PERIOD" & vbNewLine
			strSQL = strSQL & " AND D.COMPANYCODE = P.COMPANYCODE" & vbNewLine
		End If

		' When no account is given, the inner join to DOCUMENTS drops details whose document key
		' has no row there.
		If strAccount = "" Then
			strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENTS PD" & vbNewLine
			strSQL = strSQL & " ON PD.DOCUMENT_NO = D.DOCTYPE + CAST(D.DOCNUM AS VARCHAR)" & vbNewLine
		End If

		strSQL = strSQL & " LEFT OUTER JOIN SQSDBA.M_CURRENCY C" & vbNewLine
		strSQL = strSQL & " ON A.CURRENCY = C.CURRENCY" & vbNewLine

		strSQL = strSQL & " WHERE D.COMPANYCODE = @CompanyCode" & vbNewLine

		If strTranType <> "" Then
			strSQL = strSQL & " AND D.TRANTYPE = @TranType" & vbNewLine
		End If

		' The ledger filter is always applied and takes a single code; "ALL" and pipe lists are
		' handled only by GetDebtorsList.
		strSQL = strSQL & " AND D.LEDGER = @Ledger" & vbNewLine

		If strAccount <> "" Then
			strSQL = strSQL & " AND D.ACCOUNT = @Account" & vbNewLine
		End If

		' Unlike GetDebtorsList, the status filter is always applied here; there is no
		' entire-history option.
		If dtAsAtDate <> Nothing Then
			strSQL = strSQL & " AND D.DOCDATE <= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString2359(dtAsAtDate) & "'" & vbNewLine
			strSQL = strSQL & " AND (D.DETAILSTATUS <> 'P'" & vbNewLine
			strSQL = strSQL & " OR (D.DETAILSTATUS IN ('P','Z')" & vbNewLine
			strSQL = strSQL & " AND D.HIGHDATE > '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtAsAtDate) & "'))" & vbNewLine
		Else
			strSQL = strSQL & " AND D.DETAILSTATUS <> 'P'" & vbNewLine
		End If

		If strNominal <> "" Then
			strSQL = strSQL & " AND D.NOMINAL = @Nominal" & vbNewLine
		End If

		' A cutoff is applied only when it is later than Date.MinValue.
		If dtSearchCutoff > Nothing Then
			strSQL = strSQL & " AND D.DOCDATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtSearchCutoff) & "'" & vbNewLine
		End If

		' Any unrecognised sort key falls through to ordering by document key. "Perf" sorts by the
		' same subquery used for PERF_DATE, even when that column is not selected.
		Select Case strOrderBy
			Case "Doc"
				strSQL = strSQL & " ORDER BY D.DOCDATE"
			Case "Due"
				strSQL = strSQL & " ORDER BY D.DUEDATE"
			Case "Perf"
				strSQL = strSQL & " ORDER BY (SELECT TOP 1 PERFORMANCE_DATE" & vbNewLine
				strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_PACKAGE_DETAILS" & vbNewLine
				strSQL = strSQL & " WHERE COMPANY = @CompanyCode" & vbNewLine
				strSQL = strSQL & " AND DOCUMENT_NO = D.DOCTYPE + CAST(D.DOCNUM AS VARCHAR)" & vbNewLine
				strSQL = strSQL & " ORDER BY PERFORMANCE_DATE)" & vbNewLine
			Case "Acc"
				If blnSortDesc Then
					strSQL = strSQL & " ORDER BY D.ACCOUNT DESC, D.DOCDATE"
				Else
					strSQL = strSQL & " ORDER BY D.ACCOUNT, D.DOCDATE"
				End If
			Case Else
				strSQL = strSQL & " ORDER BY D.DOCTYPE + CAST(D.DOCNUM AS VARCHAR)"
		End Select
		' DESC attaches to the last sort term, so "Acc" with blnSortDesc gives ORDER BY D.ACCOUNT
		' DESC, D.DOCDATE DESC, with both keys descending.
		If blnSortDesc Then strSQL = strSQL & " DESC"

		objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
		objSQLCommand.Parameters.AddWithValue("@HomeCurrency", strHomeCurrency & "")
		objSQLCommand.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode & "")
		objSQLCommand.Parameters.AddWithValue("@TranType", strTranType & "")
		objSQLCommand.Parameters.AddWithValue("@Ledger", strLedger & "")
		objSQLCommand.Parameters.AddWithValue("@Account", strAccount & "")
		objSQLCommand.Parameters.AddWithValue("@Nominal", strNominal & "")
		objDataAdapter = New SqlDataAdapter
		dsLookup = New DataSet("dsLookup")

		objDataAdapter.SelectCommand = objSQLCommand
		objDataAdapter.Fill(dsLookup, "Lookup")

		If dsLookup.Tables(0).Rows.Count > 0 Then
			GetUnpaidItems = dsLookup
		Else
			GetUnpaidItems = Nothing
		End If

		objDataAdapter = Nothing
		dsLookup = Nothing

		Finally
			objSQLConnection.Close()
		End Try

	End Function
	''' <summary>
	''' Loads unpaid items into the ListView, which must not be Nothing, and returns the number of
	''' rows added. It uses the same counting scheme as PopulateDebtorsList.
	''' </summary>
	Public Shared Function PopulateUnpaidsListView(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlLV As ListView, ByVal strLedger As String, ByVal strAccount As String, ByVal strTranType As String, ByVal strHomeCurrency As String, ByVal strOrderBy As String, Optional ByVal dtAsAtDate As Date = Nothing, Optional ByVal blnIncPerfdate As Boolean = False, Optional ByVal intDaysToChase As Integer = 0, Optional ByVal blnSortDesc As Boolean = False, Optional ByVal strNominal As String = "", Optional ByVal dtSearchCutoff As Date = Nothing) As Integer

		PopulateUnpaidsListView = 0

		Dim c As Integer
		Dim i As Integer
		Dim dsLookup As New DataSet("dsLookup")
		ctlLV.Items.Clear()
		dsLookup = GetUnpaidItems(dl, strLedger, strAccount, strTranType, strHomeCurrency, strOrderBy, dtAsAtDate, blnIncPerfdate, blnSortDesc, strNominal, dtSearchCutoff)

		i = -1
		If Not dsLookup Is Nothing Then

			Dim dRow As DataRow
			For c = 0 To dsLookup.Tables(0).Rows.Count - 1

				dRow = dsLookup.Tables(0).Rows(c)
				i = i + 1
				ctlLV.Items.Add(dRow(0))
				ctlLV.Items(i).SubItems.Add(dRow(1))
				' DOCDATE is formatted without a null check, while DUEDATE may be null and then
				' shows as a blank column so later columns stay aligned.
				ctlLV.Items(i).SubItems.Add(Format(dRow(2), "dd/MM/yyyy"))
				If dRow.IsNull("DUEDATE") = False Then
					ctlLV.Items(i).SubItems.Add(Format(dRow(3), "dd/MM/yyyy"))
				Else
					ctlLV.Items(i).SubItems.Add("")
				End If
				' VALUE and DOCCURRENCY are shown to two decimal places; columns 6 and 7 are the
				' currency code and status as returned.
				ctlLV.Items(i).SubItems.Add(Format(dRow(4), "0.00"))
				ctlLV.Items(i).SubItems.Add(Format(dRow(5), "0.00"))
				ctlLV.Items(i).SubItems.Add(dRow(6))
				ctlLV.Items(i).SubItems.Add(dRow(7))
				If blnIncPerfdate = True Then
					' PERF_DATE is read only when it was requested, because the column exists only
					' then. A missing date still adds a blank subitem to keep the column count
					' even.
					If dRow.IsNull("PERF_DATE") = False Then
						ctlLV.Items(i).SubItems.Add(Format(dRow("PERF_DATE"), "dd/MM/yyyy"))
						' The threshold is today minus intDaysToChase days, e.g. 30 gives the date
						' thirty days ago. The default of 0 compares against today itself. The row
						' turns salmon when ssDate1IsBeforeDate2 returns true for the performance
						' date against that threshold.
						If FenbeNix.Net.ssDatesAndTimes.ssDate1IsBeforeDate2(Convert.ToDateTime(dRow("PERF_DATE")), DateAdd(DateInterval.Day, 0 - intDaysToChase, Date.Today)) Then
							ctlLV.Items(i).BackColor = Color.Salmon
						End If
					Else
						ctlLV.Items(i).SubItems.Add("")
					End If
				End If

			Next

		End If

		i = i + 1
		PopulateUnpaidsListView = i

	End Function
	''' <summary>
	''' Returns the distinct ledger, account and title of accounts with detail rows on the given
	''' paylist in ledgers of type 'P' or 'S', ordered by account, or Nothing when none match. Every
	''' join is inner, so a detail row needs matching paylist-detail, document, account,
	''' name-account and ledger rows to count.
	''' </summary>
	Public Shared Function GetAccountsOnPaylist(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strPaylist As String) As DataSet

		Dim objSQLConnection As New SqlConnection
		Dim strSQL As String
		Dim objSQLCommand As SqlCommand
		Dim objDataAdapter As SqlDataAdapter
		Dim dsLookup As DataSet
		dsLookup = Nothing

		objSQLConnection.ConnectionString = dl.ConnectString
		Try
		objSQLConnection.Open()

		strSQL = "SELECT DISTINCT A.LEDGER AS LEDGER," & vbNewLine
		strSQL = strSQL & " A.ACCOUNT AS ACCOUNT," & vbNewLine
		strSQL = strSQL & " A.TITLE AS ACCOUNT_TITLE" & vbNewLine

		strSQL = strSQL & " FROM SQSDBA.M_PAYLIST PL" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.D_PAYLISTDET PLD" & vbNewLine
		strSQL = strSQL & " ON PLD.PAYLIST = PL.PAYLIST" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.D_DETAILS D" & vbNewLine
		strSQL = strSQL & " ON D.PAYLIST = PLD.PAYLIST" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.M_DOCUMENT M" & vbNewLine
		strSQL = strSQL & " ON M.DOCTYPE = D.DOCTYPE" & vbNewLine
		strSQL = strSQL & " AND M.DOCNUM = D.DOCNUM" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.M_ACCOUNT A" & vbNewLine
		strSQL = strSQL & " ON A.LEDGER = D.LEDGER" & vbNewLine
		strSQL = strSQL & " AND A.ACCOUNT = D.ACCOUNT" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.M_NAMEACCOUNT N" & vbNewLine
		strSQL = strSQL & " ON A.LEDGER = N.LEDGER" & vbNewLine
		strSQL = strSQL & " AND A.ACCOUNT = N.ACCOUNT" & vbNewLine

		strSQL = strSQL & " INNER JOIN SQSDBA.M_LEDGER L" & vbNewLine
		strSQL = strSQL & " ON L.LEDGER = A.LEDGER" & vbNewLine

		strSQL = strSQL & " WHERE D.COMPANYCODE = @CompanyCode" & vbNewLine
		strSQL = strSQL & " AND D.PAYLIST = @Paylist" & vbNewLine
		strSQL = strSQL & " AND L.TYPE IN ('P','S')" & vbNewLine

		strSQL = strSQL & " ORDER BY A.ACCOUNT"

		objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
		objSQLCommand.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode & "")
		objSQLCommand.Parameters.AddWithValue("@Paylist", strPaylist & "")
		objDataAdapter = New SqlDataAdapter
		dsLookup = New DataSet("dsLookup")

		objDataAdapter.SelectCommand = objSQLCommand
		objDataAdapter.Fill(dsLookup, "Lookup")

		If dsLookup.Tables(0).Rows.Count > 0 Then
			GetAccountsOnPaylist = dsLookup
		Else
			GetAccountsOnPaylist = Nothing
		End If

		objDataAdapter = Nothing
		dsLookup = Nothing

		Finally
			objSQLConnection.Close()
		End Try

	End Function
	''' <summary>
	''' Same flow as PopulateDebtorsList, but it fills the control from GetAccountsOnPaylist. A
	''' supplied ListBox takes precedence, otherwise the ListView is required. It returns the number
	''' of accounts added.
	''' </summary>
	Public Shared Function PopulatePaylistCreditorsList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strPaylist As String, Optional ByVal ctlLV As ListView = Nothing, Optional ByVal ctlLB As ListBox = Nothing, Optional ByVal strHomeCurrency As String = "") As Integer

		PopulatePaylistCreditorsList = 0

		Dim blnUseList As Boolean
		If ctlLB Is Nothing Then
			blnUseList = True
		Else
			blnUseList = False
		End If

		Dim c As Integer
		Dim i As Integer
		Dim strTemp As String
		Dim dsLookup As New DataSet("dsLookup")

		If blnUseList Then
			ctlLV.Items.Clear()
		Else
			ctlLB.Items.Clear()
		End If

		dsLookup = GetAccountsOnPaylist(dl, strPaylist)

		i = -1
		If Not dsLookup Is Nothing Then

			Dim dRow As DataRow
			For c = 0 To dsLookup.Tables(0).Rows.Count - 1

				dRow = dsLookup.Tables(0).Rows(c)
				i = i + 1
				If blnUseList Then
					ctlLV.Items.Add(dRow(0))
					ctlLV.Items(i).SubItems.Add(dRow(1))
					ctlLV.Items(i).SubItems.Add(dRow(2))
				Else
					' ListBox entries use the same "ledger : account : title" layout as the
					' debtors list.
					strTemp = dRow(0) & " : " & dRow(1) & " : " & dRow(2)
					ctlLB.Items.Add(strTemp)
				End If

			Next

		End If

		i = i + 1
		PopulatePaylistCreditorsList = i

	End Function
End Class
