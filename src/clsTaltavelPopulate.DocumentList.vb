' Runs a filtered query over the documents table and fills a ListView or a ListBox with one entry
' per matching document, returning how many entries were added. Each caller flag adds a select
' column, a join or a WHERE condition. The select list, joins and filling loop must stay in step,
' because the loop reads columns by alias and the filters refer to join aliases. The steps run
' once in order: split the ledger and account argument, open the connection, build the SQL text,
' bind the parameters, fill a DataSet, clear the target control, then add the rows.
Imports FenbeNix.Net.ssStrings
Imports System.Text.RegularExpressions

Partial Public Class clsTaltavelPopulate

  ''' <summary>
  ''' The return value counts rows actually added, which is fewer than the rows fetched when
  ''' blnDiffPostingTypeOnly skips some. ctlLV must be supplied whenever ctlLB is Nothing, since it
  ''' is then cleared and filled without a check. Empty strings and the zero Date mean "no filter"
  ''' for their parameters.
  ''' </summary>
  Shared Function PopulateDocumentList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal blnAllDocsForDerivedMode As Boolean, ByVal strDoctype As String, ByVal strLabel As String, ByVal strDocStatus As String, ByVal blnUnDelOnly As Boolean, ByVal blnUnInvOnly As Boolean, ByVal dtFromDate As Date, ByVal dtToDate As Date, ByVal strDreamYYYYcolonPP As String, ByVal blnUpToPeriod As Boolean, ByVal blnUserOpenPeriods As Boolean, ByVal blnUserClosedPeriods As Boolean, Optional ByVal ctlLV As System.Windows.Forms.ListView = Nothing, Optional ByVal ctlLB As System.Windows.Forms.ListBox = Nothing, Optional ByVal strDocNum As String = "", Optional ByVal strDocRefNo As String = "", Optional ByVal strDocRefLike As String = "", Optional ByVal strLedgerAndAccount As String = "", Optional ByVal blnDiffPostingTypeOnly As Boolean = False, Optional ByVal blnShowPostedDoc As Boolean = False, Optional ByVal strItemAcc1or2 As String = "", Optional ByVal blnExcludeCorpEvents As Boolean = False, Optional ByVal blnOnlyCorpEvents As Boolean = False, Optional ByVal blnUnprintedOnly As Boolean = False, Optional ByVal blnHomeCurrencyOnly As Boolean = False, Optional ByVal blnForeignCurrencyOnly As Boolean = False, Optional ByVal blnUnPaidOnly As Boolean = False, Optional ByVal blnOverdueOnly As Boolean = False, Optional ByVal blnElectronicTradingInUse As Boolean = False, Optional ByVal blnElectronicAccountsOnly As Boolean = False, Optional ByVal dtSearchCutoff As Date = Nothing, Optional ByVal blnIncLedger As Boolean = False, Optional ByVal blnExtraCol As Boolean = False, Optional ByVal blnIncParent As Boolean = False) As Integer
    Dim intDocListCount As Integer = 0
    Dim blnListViewNotListBox As Boolean
    Dim sqlcon As New SqlClient.SqlConnection
    Dim sSQL As String
    Dim i, intDocCount As Integer
    Dim strDocDesc As String
    Dim strAccount, strLedger As String
    ' strLedgerAndAccount is split at its colon into the values bound to @Ledger and @Account, for
    ' example "SL:ACME01"; each part is filtered on its own, and an empty part adds no condition.
    If strLedgerAndAccount <> "" Then
      strLedger = ssLeftOfChar(strLedgerAndAccount, ":")
      strAccount = ssRightOfChar(strLedgerAndAccount, ":")
    Else
      strLedger = ""
      strAccount = ""
    End If
    ' The target control is chosen only by whether ctlLB is Nothing; ctlLV is never tested.
    If ctlLB Is Nothing Then blnListViewNotListBox = True Else blnListViewNotListBox = False
    sqlcon.ConnectionString = dl.ConnectString
    sqlcon.Open()

    ' The extra leading column holds the parent document number, 'None' when it is null, or an
    ' empty string. It shifts every later column's position by one, which matters for the ordinal
    ' ORDER BY 2 used in derived mode.
    If blnExtraCol Then
      If blnIncParent Then
        sSQL = "SELECT DISTINCT ISNULL(D.PARENT_DOCUMENT_NO, 'None') AS PARENT_DOCUMENT_NO," & vbCrLf
        sSQL = sSQL & " D.DOCUMENT_NO," & vbCrLf
      Else
        sSQL = "SELECT DISTINCT ''," & vbCrLf
        sSQL = sSQL & " D.DOCUMENT_NO," & vbCrLf
      End If
    Else
      sSQL = "SELECT DISTINCT D.DOCUMENT_NO," & vbCrLf
    End If

    ' Status "W" describes a document by its manufacturing department, and every other status by
    ' its account title. The join chosen further down must match this branch so that the DP or DA
    ' alias exists.
    If strDocStatus = "W" Then
      sSQL = sSQL & " DP.DESCRIPTION," & vbCrLf
    Else
    If blnIncLedger Then
      sSQL = sSQL & " D.LEDGER + ' : ' + D.ACCOUNT + ' : ' + DA.TITLE AS DESCRIPTION," & vbCrLf
    Else
      sSQL = sSQL & " D.ACCOUNT + ' : ' + DA.TITLE AS DESCRIPTION," & vbCrLf
    End If
    End If

    sSQL = sSQL & " ISNULL(D.REFERENCE,'<none>') AS REFERENCE," & vbCrLf
    sSQL = sSQL & " DSD.DESCRIPTION AS STATUS_DESC," & vbCrLf
    sSQL = sSQL & " ISNULL(DSI.DESCRIPTION,'Uninvoiced') AS INV_STATUS_DESC," & vbCrLf
    sSQL = sSQL & " D.ACCOUNTING_DOC_NUM," & vbCrLf
    ' The prefix and numeric tail are selected because SQL Server requires ORDER BY expressions to
    ' appear in a SELECT DISTINCT list. For example, "SINV0123" yields "SINV" and 123, so SINV10
    ' sorts after SINV9.
    sSQL = sSQL & " LEFT(D.DOCUMENT_NO,4)," & vbCrLf
    sSQL = sSQL & " CAST(RIGHT(D.DOCUMENT_NO,LEN(D.DOCUMENT_NO)-4) AS NUMERIC)," & vbCrLf
    sSQL = sSQL & " D.DOCUMENT_DATE" & vbCrLf
    If blnElectronicTradingInUse Then
      sSQL = sSQL & ", ISNULL(ET.ACCOUNT,'None') AS ET_ACCOUNT" & vbCrLf
    End If
    sSQL = sSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
    ' The item join gives one row per item, which DISTINCT folds back into one row per document.
    ' The join is needed by the item-account and corporate-event filters.
    sSQL = sSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
    sSQL = sSQL & " ON DI.COMPANY = D.COMPANY" & vbCrLf
    sSQL = sSQL & " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbCrLf
    If strDocStatus = "W" Then
      sSQL = sSQL & " INNER JOIN DSDBA.DEPARTMENTS DP" & vbCrLf
      sSQL = sSQL & " ON DP.DEPARTMENT = D.MANUF_DEPT" & vbCrLf
    Else
      sSQL = sSQL & " INNER JOIN SQSDBA.M_ACCOUNT DA" & vbCrLf
      sSQL = sSQL & " ON DA.LEDGER = D.LEDGER" & vbCrLf
      sSQL = sSQL & " AND DA.ACCOUNT = D.ACCOUNT" & vbCrLf
    End If
    sSQL = sSQL & " INNER JOIN DSDBA.DOC_STATUS DSD" & vbCrLf
    sSQL = sSQL & " ON DSD.STATUS = D.STATUS" & vbCrLf
    ' A LEFT join keeps documents whose invoice status has no match in DOC_STATUS.
    sSQL = sSQL & " LEFT JOIN DSDBA.DOC_STATUS DSI" & vbCrLf
    sSQL = sSQL & " ON DSI.STATUS = D.INVOICE_STATUS" & vbCrLf
    If blnElectronicTradingInUse Then
      ' A LEFT join keeps accounts that have no electronic trading row; for those, ET.ACCOUNT is
      ' null, and the electronic-account filter below treats it as 'None'.
      sSQL = sSQL & " LEFT JOIN PCSDBA.D_ELECTRONIC_TRADING ET" & vbCrLf
      sSQL = sSQL & " ON ET.COMPANY = D.COMPANY" & vbCrLf
      sSQL = sSQL & " AND ET.LEDGER = D.LEDGER" & vbCrLf
      sSQL = sSQL & " AND ET.ACCOUNT = D.ACCOUNT" & vbCrLf
    End If
    sSQL = sSQL & " WHERE D.COMPANY = @CompanyCode" & vbCrLf
    ' Only numbers whose fifth character passes ISNUMERIC are kept. That character is the first
    ' one of the tail cast to NUMERIC in the select list and ORDER BY.
    sSQL = sSQL & " AND ISNUMERIC(SUBSTRING(D.DOCUMENT_NO,5,1)) = 1" & vbCrLf
    ' "SP" and "PP" are group codes that each cover two document types; any other code must match
    ' DOCUMENT_TYPE exactly through @DocType.
    Select Case strDoctype
      Case "SP"
        sSQL = sSQL & " AND D.DOCUMENT_TYPE IN ('SI','SC')" & vbCrLf
      Case "PP"
        sSQL = sSQL & " AND D.DOCUMENT_TYPE IN ('PI','PC')" & vbCrLf
      Case Else
        sSQL = sSQL & " AND D.DOCUMENT_TYPE = @DocType" & vbCrLf
    End Select
    ' Only posted documents are kept here; the loop then also drops those whose posting prefix
    ' equals the document prefix.
    If blnDiffPostingTypeOnly Then
      sSQL = sSQL & " AND ISNULL(D.ACCOUNTING_DOC_NUM,'') <> ''" & vbCrLf
    End If
    ' An exact document number makes the label prefix filter irrelevant, so the label is ignored.
    If strDocNum <> "" Then
      sSQL = sSQL & " AND D.DOCUMENT_NO = @DocNum" & vbCrLf
    Else
      If strLabel <> "" Then
        sSQL = sSQL & " AND LEFT(D.DOCUMENT_NO,4) = @Label" & vbCrLf
      End If
    End If
    If strLedger <> "" Then
      sSQL = sSQL & " AND D.LEDGER = @Ledger" & vbCrLf
    End If
    If strAccount <> "" Then
      sSQL = sSQL & " AND D.ACCOUNT = @Account" & vbCrLf
    End If
    If strDocRefNo <> "" Then
      ' The column suffix is strDocRefNo with every character except letters, digits and
      ' underscore removed, so "2" compares REFERENCE_2. The compared value comes from
      ' strDocRefLike.
      sSQL = sSQL & " AND D.REFERENCE_" & Regex.Replace(strDocRefNo, "[^A-Za-z0-9_]", "") & " = @DocRefLike" & vbCrLf
    End If
    ' Unpaid mode replaces all other status filtering. A posted ('P') document qualifies when its
    ' D_DETAILS status, found by rebuilding "DOCTYPE.DOCNUM" to match ACCOUNTING_DOC_NUM, is not
    ' 'P'. Any other document qualifies unless its status is 'ZZ'. Overdue mode also requires a
    ' due date before the server's current time.
    If blnUnPaidOnly Then
      sSQL &= " AND ((D.STATUS = 'P'" & vbCrLf
      sSQL &= " AND (SELECT DETAILSTATUS" & vbCrLf
      sSQL &= " FROM SQSDBA.D_DETAILS DD" & vbCrLf
      sSQL &= " WHERE DD.DOCTYPE + '.' + CAST(DD.DOCNUM AS VARCHAR) = D.ACCOUNTING_DOC_NUM" & vbCrLf
      sSQL &= " AND DD.LEDGER = D.LEDGER" & vbCrLf
      sSQL &= " AND DD.ACCOUNT = D.ACCOUNT) <> 'P')" & vbCrLf
      sSQL &= " OR D.STATUS NOT IN ('P','ZZ'))" & vbCrLf
      If blnOverdueOnly Then
        sSQL &= " AND D.DUE_DATE < Getdate()" & vbCrLf
      End If
    Else
      ' --- Document Status Handling (plus corresponding Document Invoice Status handling) ---
      If blnAllDocsForDerivedMode Then
        ' Derived mode drops statuses UO, UA, ZZ and D and needs invoice status UI or PI.
        ' Delivery-type documents must also be delivery-confirmed and unmatched, with null
        ' counting as confirmed and as unmatched. Order types and all others get nothing extra.
        sSQL = sSQL & " AND D.STATUS NOT IN ('UO','UA','ZZ','D')" & vbCrLf
        sSQL = sSQL & " AND D.INVOICE_STATUS IN ('UI','PI')" & vbCrLf
        Select Case strDoctype
          Case "PO", "SO"
          Case "GR", "DS", "SR", "CR"
            sSQL = sSQL & " AND ISNULL(D.DELIVERY_CONFIRMED,'Y') = 'Y'" & vbCrLf
            sSQL = sSQL & " AND ISNULL(D.MATCHED, 'N') = 'N'" & vbCrLf
          Case Else
      End Select
      Else
        ' Codes "A", "U" and "B" map to AO and UO for order types and to A and UA for the rest.
        ' Any unlisted code is compared literally through @DocStatus.
        Select Case strDocStatus
          Case "UD"
            sSQL = sSQL & " AND D.STATUS NOT IN ('ZZ','D')" & vbCrLf
          Case "UI"
            ' A null invoice status counts as 'UI', so the document is kept unless its status is
            ' IV or CR.
            sSQL &= " AND ISNULL(D.INVOICE_STATUS,'UI') not in ('IV','CR')" & vbCrLf
          Case "A"
            Select Case strDoctype
              Case "PO", "SO"
                ' Order types use the AO and UO status codes, while the other types use A and UA.
                sSQL = sSQL & " AND D.STATUS = 'AO'" & vbCrLf
              Case Else
                sSQL = sSQL & " AND D.STATUS = 'A'" & vbCrLf
            End Select
          Case "U"
            Select Case strDoctype
              Case "PO", "SO"
                sSQL = sSQL & " AND D.STATUS = 'UO'" & vbCrLf
              Case Else
                sSQL = sSQL & " AND D.STATUS = 'UA'" & vbCrLf
            End Select
          Case "B"
            Select Case strDoctype
              Case "PO", "SO"
                sSQL = sSQL & " AND D.STATUS in ('AO','UO')" & vbCrLf
              Case Else
                sSQL = sSQL & " AND D.STATUS in ('A','UA')" & vbCrLf
            End Select
          Case "W"
            sSQL = sSQL & " AND D.STATUS in ('A','IP')" & vbCrLf
          Case "*"
            sSQL = sSQL & " AND D.STATUS <> 'ZZ'" & vbCrLf
          Case Else
            sSQL = sSQL & " AND D.STATUS = @DocStatus" & vbCrLf
        End Select
      End If
    End If

    If blnUnDelOnly Then
    End If

    If blnUnInvOnly Then
    End If

    ' Only one period filter applies, checked in this order: open periods, closed periods, a
    ' single period, then the date range. Each looks up the posted document's "YEARCODE:PERIOD" in
    ' M_DOCUMENT by splitting ACCOUNTING_DOC_NUM; "SINV.57" gives DOCTYPE "SINV" and DOCNUM 57.
    If blnUserOpenPeriods Then
      sSQL = sSQL & " AND (SELECT YEARCODE + ':' + PERIOD" & vbCrLf
      sSQL = sSQL & " FROM SQSDBA.M_DOCUMENT" & vbCrLf
      sSQL = sSQL & " WHERE DOCTYPE = LEFT(D.ACCOUNTING_DOC_NUM,4)" & vbCrLf
      sSQL = sSQL & " AND DOCNUM = CAST(SUBSTRING(D.ACCOUNTING_DOC_NUM,CHARINDEX('.',D.ACCOUNTING_DOC_NUM)+1,LEN(D.ACCOUNTING_DOC_NUM)) AS NUMERIC))" & vbCrLf
      ' Open periods are the company's periods whose SQSACCESS is at most the user's write level
      ' and whose PERIOD is neither 'R' nor null.
      sSQL = sSQL & " IN (SELECT YEARCODE + ':' + PERIOD" & vbCrLf
      sSQL = sSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
      sSQL = sSQL & " WHERE COMPANYCODE = @CompanyCode" & vbCrLf
      sSQL = sSQL & " AND SQSACCESS <= " & dl.UserWriteLevel & vbCrLf
      sSQL = sSQL & " AND ISNULL(PERIOD,'R') <> 'R')" & vbCrLf
    Else
      ' Closed mode keeps documents whose period is NOT IN that same open-period set.
      If blnUserClosedPeriods Then
        sSQL = sSQL & " AND (SELECT YEARCODE + ':' + PERIOD" & vbCrLf
        sSQL = sSQL & " FROM SQSDBA.M_DOCUMENT" & vbCrLf
        sSQL = sSQL & " WHERE DOCTYPE = LEFT(D.ACCOUNTING_DOC_NUM,4)" & vbCrLf
        sSQL = sSQL & " AND DOCNUM = CAST(SUBSTRING(D.ACCOUNTING_DOC_NUM,CHARINDEX('.',D.ACCOUNTING_DOC_NUM)+1,LEN(D.ACCOUNTING_DOC_NUM)) AS NUMERIC))" & vbCrLf
        sSQL = sSQL & " NOT IN (SELECT YEARCODE + ':' + PERIOD" & vbCrLf
        sSQL = sSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
        sSQL = sSQL & " WHERE COMPANYCODE = @CompanyCode" & vbCrLf
        sSQL = sSQL & " AND SQSACCESS <= " & dl.UserWriteLevel & vbCrLf
        sSQL = sSQL & " AND ISNULL(PERIOD,'R') <> 'R')" & vbCrLf
      Else
        If strDreamYYYYcolonPP <> "" Then
          sSQL = sSQL & " AND (SELECT YEARCODE + ':' + PERIOD" & vbCrLf
          sSQL = sSQL & " FROM SQSDBA.M_DOCUMENT" & vbCrLf
          sSQL = sSQL & " WHERE DOCTYPE = LEFT(D.ACCOUNTING_DOC_NUM,4)" & vbCrLf
          sSQL = sSQL & " AND DOCNUM = CAST(SUBSTRING(D.ACCOUNTING_DOC_NUM,CHARINDEX('.',D.ACCOUNTING_DOC_NUM)+1,LEN(D.ACCOUNTING_DOC_NUM)) AS NUMERIC))" & vbCrLf
          ' The comparison is textual, so "up to" follows period order only for fixed-width
          ' values; '0001:03' sorts before '0001:10', but '0001:3' would sort after it.
          If blnUpToPeriod Then
            sSQL = sSQL & " <= @DreamPeriod" & vbCrLf
          Else
            sSQL = sSQL & " = @DreamPeriod" & vbCrLf
          End If
        Else
          ' The zero Date means no bound. The from bound starts at midnight and the to bound is
          ' 11:59 PM of its day, so both end days are included.
          If dtFromDate <> #12:00:00 AM# Then
            sSQL = sSQL & " AND D.DOCUMENT_DATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtFromDate) & " 00:00AM'" & vbCrLf
          End If
          If dtToDate <> #12:00:00 AM# Then
            sSQL = sSQL & " AND D.DOCUMENT_DATE <= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtToDate) & " 11:59PM'" & vbCrLf
          End If
        End If
      End If
    End If

    ' A document matches when any of its items has the account in either ACCOUNT or L3_ACCOUNT.
    If strItemAcc1or2 <> "" Then
      sSQL = sSQL & " AND (DI.ACCOUNT = @ItemAcc" & vbCrLf
      sSQL = sSQL & " OR DI.L3_ACCOUNT = @ItemAcc)" & vbCrLf
    End If

    ' The test is made per item, so a document with both corporate-event and other items still
    ' appears, kept by its non-event items.
    If blnExcludeCorpEvents Then
      sSQL = sSQL & " AND DI.ITEM_ID IN" & vbCrLf
      sSQL = sSQL & " (SELECT DISTINCT ITEM_ID" & vbCrLf
      sSQL = sSQL & " FROM DSDBA.MODULE_ITEMS" & vbCrLf
      sSQL = sSQL & " WHERE GROUP_ID NOT IN" & vbCrLf
      sSQL = sSQL & " (SELECT ITEM_GROUP_ID" & vbCrLf
      sSQL = sSQL & " FROM PCSDBA.D_CORPORATE_EVENT_ITEM_GROUPS))" & vbCrLf
    End If

    ' Likewise, one corporate-event item is enough to keep a document that also has other items.
    If blnOnlyCorpEvents Then
      sSQL = sSQL & " AND DI.ITEM_ID IN" & vbCrLf
      sSQL = sSQL & " (SELECT DISTINCT ITEM_ID" & vbCrLf
      sSQL = sSQL & " FROM DSDBA.MODULE_ITEMS" & vbCrLf
      sSQL = sSQL & " WHERE GROUP_ID IN" & vbCrLf
      sSQL = sSQL & " (SELECT ITEM_GROUP_ID" & vbCrLf
      sSQL = sSQL & " FROM PCSDBA.D_CORPORATE_EVENT_ITEM_GROUPS))" & vbCrLf
    End If

    If blnUnprintedOnly Then
      ' A null print count counts as zero copies, so such documents show as unprinted.
      sSQL = sSQL & " AND ISNULL(D.COPIES_PRINTED,0) = 0" & vbCrLf
    End If

    ' Home currency takes precedence over foreign. When DreamVersion is above zero, the company's
    ' currency comes from M_COMPANY and a null document currency counts as home; otherwise the
    ' currency flagged 'Y' in DSDBA.CURRENCY is used.
    If blnHomeCurrencyOnly Then
      If dl.DreamVersion > 0 Then
        sSQL = sSQL & " AND (D.DOCUMENT_CURRENCY = (SELECT CO.CURRENCY" & vbCrLf
        sSQL = sSQL & " FROM SQSDBA.M_COMPANY CO" & vbCrLf
        sSQL = sSQL & " INNER JOIN SQSDBA.M_CURRENCY CU" & vbCrLf
        sSQL = sSQL & " ON CO.CURRENCY = CU.CURRENCY" & vbCrLf
        sSQL = sSQL & " WHERE CO.COMPANYCODE = @CompanyCode)" & vbCrLf
        sSQL = sSQL & " OR D.DOCUMENT_CURRENCY IS NULL)" & vbCrLf
      Else
        sSQL = sSQL & " AND D.DOCUMENT_CURRENCY = (SELECT CURRENCY" & vbCrLf
        sSQL = sSQL & " FROM DSDBA.CURRENCY" & vbCrLf
        sSQL = sSQL & " WHERE HOMECURRENCY = 'Y')" & vbCrLf
      End If
    Else
      If blnForeignCurrencyOnly Then
      If dl.DreamVersion > 0 Then
        ' Under <>, a null DOCUMENT_CURRENCY makes the comparison unknown, so such documents are
        ' left out, unlike in the home-currency branch.
        sSQL = sSQL & " AND D.DOCUMENT_CURRENCY <> (SELECT CO.CURRENCY" & vbCrLf
        sSQL = sSQL & " FROM SQSDBA.M_COMPANY CO" & vbCrLf
        sSQL = sSQL & " INNER JOIN SQSDBA.M_CURRENCY CU" & vbCrLf
        sSQL = sSQL & " ON CO.CURRENCY = CU.CURRENCY" & vbCrLf
        sSQL = sSQL & " WHERE CO.COMPANYCODE = @CompanyCode)" & vbCrLf
      Else
        sSQL = sSQL & " AND D.DOCUMENT_CURRENCY <> (SELECT CURRENCY" & vbCrLf
        sSQL = sSQL & " FROM DSDBA.CURRENCY" & vbCrLf
        sSQL = sSQL & " WHERE HOMECURRENCY = 'Y')" & vbCrLf
      End If
      End If
    End If

    ' When electronic trading is in use, exactly one subset is returned: only electronic accounts
    ' or only non-electronic ones.
    If blnElectronicTradingInUse Then
      If blnElectronicAccountsOnly Then
        sSQL = sSQL & " AND ISNULL(ET.ACCOUNT,'None') <> 'None'" & vbCrLf
      Else
        sSQL = sSQL & " AND ISNULL(ET.ACCOUNT,'None') = 'None'" & vbCrLf
      End If
    End If

    ' The cutoff applies on top of whichever period or date filter was chosen above.
    If dtSearchCutoff > #12:00:00 AM# Then
      sSQL = sSQL & " AND D.DOCUMENT_DATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtSearchCutoff) & " 00:00AM'" & vbCrLf
    End If

    If blnAllDocsForDerivedMode Then
      ' Ordinal 2 is DOCUMENT_NO when the extra column is selected and DESCRIPTION otherwise.
      sSQL = sSQL & " ORDER BY 2"
    Else
      sSQL = sSQL & " ORDER BY LEFT(D.DOCUMENT_NO,4)," & vbCrLf
      sSQL = sSQL & " CAST(RIGHT(D.DOCUMENT_NO,LEN(D.DOCUMENT_NO)-4) AS NUMERIC)"
    End If

    ' Every parameter is added even when the SQL text does not use it. Nothing becomes "" so that
    ' each parameter carries a value.
    Dim cmd As New SqlClient.SqlCommand(sSQL, sqlcon)
    cmd.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
    cmd.Parameters.AddWithValue("@DocType", If(strDoctype, ""))
    cmd.Parameters.AddWithValue("@DocNum", If(strDocNum, ""))
    cmd.Parameters.AddWithValue("@Label", If(strLabel, ""))
    cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
    cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
    cmd.Parameters.AddWithValue("@DocRefLike", If(strDocRefLike, ""))
    cmd.Parameters.AddWithValue("@DocStatus", If(strDocStatus, ""))
    cmd.Parameters.AddWithValue("@DreamPeriod", If(strDreamYYYYcolonPP, ""))
    cmd.Parameters.AddWithValue("@ItemAcc", If(strItemAcc1or2, ""))
    Dim Adapter As New SqlClient.SqlDataAdapter
    Dim locDS As New DataSet("dsLookup")
    Adapter.SelectCommand = cmd
    ' All matching rows are loaded into memory before the target control is touched.
    Adapter.Fill(locDS, "Lookup")

    If blnListViewNotListBox Then
      ctlLV.Items.Clear()
    Else
      ctlLB.Items.Clear()
    End If

    ' intDocCount starts at -1 so that after each increment it equals the index of the ListView
    ' item just appended to the cleared list.
    intDocCount = (-1)
    For i = 0 To (locDS.Tables(0).Rows.Count - 1)

      With locDS.Tables(0).Rows(i)
        If blnDiffPostingTypeOnly Then
          ' A row is skipped when the document and its posted number share a four-character
          ' prefix; "SINV0123" posted as "SINV.57" is skipped. A skipped row never advances
          ' intDocCount, which keeps the indexes aligned.
          If UCase$(Left$(.Item("DOCUMENT_NO"), 4)) = UCase$(Left$(.Item("ACCOUNTING_DOC_NUM"), 4)) Then
            GoTo Skip
          End If
        End If
        intDocCount = (intDocCount + 1)
        If blnListViewNotListBox Then

          If blnExtraCol Then
            If blnIncParent Then
              ctlLV.Items.Add(.Item("PARENT_DOCUMENT_NO"))
              ctlLV.Items(intDocCount).SubItems.Add(.Item("DOCUMENT_NO"))
            Else
              ctlLV.Items.Add("")
              ctlLV.Items(intDocCount).SubItems.Add(.Item("DOCUMENT_NO"))
            End If
          Else
            ctlLV.Items.Add(.Item("DOCUMENT_NO"))
          End If

          ctlLV.Items(intDocCount).SubItems.Add(.Item("DESCRIPTION"))

          ctlLV.Items(intDocCount).SubItems.Add(.Item("REFERENCE"))
          ctlLV.Items(intDocCount).SubItems.Add(.Item("STATUS_DESC"))
          ' Column layout: blnShowPostedDoc adds the posted number, or '-' when it is null, and no
          ' date. Otherwise derived mode adds the invoice status then the date, and other modes
          ' add the date only. The caller's column headers must match the chosen layout.
          If blnShowPostedDoc Then
            If .IsNull("ACCOUNTING_DOC_NUM") Then
              ctlLV.Items(intDocCount).SubItems.Add("-")
            Else
              ctlLV.Items(intDocCount).SubItems.Add(.Item("ACCOUNTING_DOC_NUM"))
            End If
          Else
            If blnAllDocsForDerivedMode Then
              ctlLV.Items(intDocCount).SubItems.Add(.Item("INV_STATUS_DESC"))
              ctlLV.Items(intDocCount).SubItems.Add(Format(.Item("DOCUMENT_DATE"), "dd/MM/yyyy"))
            Else
              ' If formatting the date throws, the row is kept without its date column.
              Try
                ctlLV.Items(intDocCount).SubItems.Add(Format(.Item("DOCUMENT_DATE"), "dd/MM/yyyy"))
              Catch ex As Exception
              End Try
            End If
          End If
        Else
          ' ListBox entries are " : "-joined text with the same optional fifth field as the
          ' ListView layout.
          If blnShowPostedDoc Then
            strDocDesc = .Item("DOCUMENT_NO") & " : " & .Item("DESCRIPTION") & " : " & .Item("REFERENCE") & " : " & .Item("STATUS_DESC") & " : " & .Item("ACCOUNTING_DOC_NUM")
          Else
            If blnAllDocsForDerivedMode Then
              strDocDesc = .Item("DOCUMENT_NO") & " : " & .Item("DESCRIPTION") & " : " & .Item("REFERENCE") & " : " & .Item("STATUS_DESC") & " : " & .Item("INV_STATUS_DESC")
            Else
              strDocDesc = .Item("DOCUMENT_NO") & " : " & .Item("DESCRIPTION") & " : " & .Item("REFERENCE") & " : " & .Item("STATUS_DESC")
            End If
          End If
          ctlLB.Items.Add(strDocDesc)
        End If
Skip:
      End With
    Next

    ' Adding one turns the last item index into a count; for example, three rows added leave
    ' intDocCount at 2, which becomes 3.
    intDocCount = (intDocCount + 1)
    intDocListCount = intDocCount
    Adapter = Nothing
    locDS = Nothing
    sqlcon.Close()
    Return intDocListCount
  End Function
End Class
