' Reads currency, VAT, country and posting configuration from the ledger database and hands it
' back as strings, numbers, DataTables or a posting-information object. Each Shared function opens
' its own SqlConnection from dl.ConnectString, builds its SQL text, fills a fresh DataSet through
' one SqlDataAdapter, reads the first table and closes the connection. No state is shared between
' calls, so they can be made in any order. dl.DreamVersion picks between the SQSDBA and DSDBA
' tables, and dl.CompanyCode scopes most queries, with Nothing sent as an empty string. Most
' functions return a neutral default (empty string, 0, Nothing or a blank object) when no row
' matches, and several also swallow exceptions to return that default.
Partial Public Class clsTaltavelLookups


#Region "Get Currency Information Lookup"

    ''' <summary>
    ''' Returns SYMBOL when strWhich is "S" and TITLE when it is "T". Any other strWhich leaves the
    ''' input currency code as the result.
    ''' </summary>
    Public Shared Function GetCurrencyInfo(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strCurrency As String, ByVal strWhich As String) As String

        '' Get selected information on the given current.
        'if it fails for any reason the current code will be returned.

        Dim strReturn As String = strCurrency

        Dim strSQL As String = ""

        Dim cnn As New SqlClient.SqlConnection

        strSQL = "SELECT SYMBOL, TITLE" & vbCrLf
        ' A non-zero DreamVersion reads the SQSDBA table and zero reads the DSDBA one. The shared
        ' column list means both tables must expose SYMBOL and TITLE.
        If dl.DreamVersion <> 0 Then
            strSQL += " FROM SQSDBA.M_CURRENCY" & vbCrLf
        Else
            strSQL += " FROM DSDBA.CURRENCY" & vbCrLf
        End If
        strSQL += " WHERE CURRENCY = @Currency"


        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
        ' A Nothing code is sent as an empty string rather than a null parameter. If nothing
        ' matches, the function returns Nothing unchanged, because strReturn started as the input.
        cmnd.Parameters.AddWithValue("@Currency", If(strCurrency, ""))
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        Dim dr As DataRow

        da.SelectCommand = cmnd
        ' Fill creates the Lookup table, and since the DataSet starts empty it becomes Tables(0).
        da.Fill(ds, "Lookup")

        ' Exactly one row is required; zero or several matches keep the default. Item(0) is SYMBOL
        ' and Item(1) is TITLE, following the SELECT order.
        If ds.Tables(0).Rows.Count = 1 Then
            dr = ds.Tables(0).Rows(0)
            Select Case strWhich
                Case "S"
                    strReturn = dr.Item(0)
                Case "T"
                    strReturn = dr.Item(1)
            End Select
        End If

        ' This only drops the local references; the connection is still closed separately below.
        da = Nothing
        ds = Nothing

        cnn.Close()

        Return strReturn

    End Function

#End Region
#Region "Get CurrencyRate"

    ''' <summary>
    ''' Returns the rate as a string. It also reports whether the rate is fixed and the currency
    ''' symbol through the ByRef parameters, but those two are only written when a row is found, so
    ''' otherwise callers keep their own values. The default #12:00:00 AM# stands for no date and
    ''' gives the latest rate regardless of start date.
    ''' </summary>
    Public Shared Function GetCurrencyRate(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strCurrency As String, ByRef blnFixedRate As Boolean, ByRef strSymbol As String, ByVal blnSetDPs As Boolean, Optional ByVal dtDate As Date = #12:00:00 AM#) As String


        '' Get returns the current exchange rate for the given current.
        'if it fails for any reason blank will be returned.

        Dim strReturn As String = ""

        Dim strSQL As String = ""

        Dim cnn As New SqlClient.SqlConnection
        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        ' Rates are only read from the SQSDBA tables. When DreamVersion is zero the function
        ' returns an empty string without running a query.
        If dl.DreamVersion <> 0 Then

            strSQL = "SELECT TOP 1 CD.CURRRATE," & vbCrLf
            strSQL += " C.NODP," & vbCrLf
            strSQL += " CD.FIXEDRATE," & vbCrLf
            strSQL += " C.SYMBOL" & vbCrLf
            strSQL += " FROM SQSDBA.M_CURRENCY C" & vbCrLf
            strSQL += " INNER JOIN SQSDBA.D_CURRENCY CD" & vbCrLf
            strSQL += " ON C.CURRENCY = CD.CURRENCY" & vbCrLf
            strSQL += " WHERE C.CURRENCY = @Currency" & vbCrLf
            ' With a date, rows starting after it are excluded, so TOP 1 over STARTDATE DESC gives
            ' the rate in force on that date. For example, with rates starting on the 1st and the
            ' 15th, a request for the 10th returns the one from the 1st.
            If dtDate <> #12:00:00 AM# Then
                strSQL += " AND STARTDATE <= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtDate) & "'" & vbCrLf
            End If
            strSQL += " ORDER BY CD.STARTDATE DESC"

        Else
            Return strReturn
        End If



        Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
        cmnd.Parameters.AddWithValue("@Currency", If(strCurrency, ""))
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        Dim dr As DataRow

        da.SelectCommand = cmnd
        da.Fill(ds, "Lookup")

        ' Because of TOP 1 there is at most one row. None means the currency has no rate, or none
        ' starting by the date, and the result stays empty.
        If ds.Tables(0).Rows.Count = 1 Then
            dr = ds.Tables(0).Rows(0)
            If blnSetDPs Then
                ' NODP supplies the number of decimal places, so a rate of 1.23456 with NODP 2
                ' becomes "1.23".
                strReturn = FormatNumber(dr.Item(0), dr.Item(1))
            Else
                strReturn = dr.Item(0)
            End If
            ' FIXEDRATE is compared with "Y", and any other value reports the rate as not fixed.
            blnFixedRate = (dr.Item(2) = "Y")
            strSymbol = dr.Item(3)
        End If

        da = Nothing
        ds = Nothing

        cnn.Close()

        Return strReturn

    End Function

#End Region

#Region "Get Document VAT Analysis"

    ''' <summary>
    ''' Builds one SELECT for each VAT slot 1 to 3 on the document and joins them with UNION. Each
    ''' row gives the tax code, the net value of the document's items carrying that code, the rate
    ''' in force on the document date and the document's stored VAT total for that slot. Returns
    ''' Nothing when no slot produces a row.
    ''' </summary>
    Public Shared Function GetDocumentVATAnalysis(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strDocumentNo As String) As DataTable

        'Returns a data table containing VAT analysis information for a document.
        Dim dtReturn As DataTable = Nothing

        Dim strSQL As String = ""
        Dim cnn As New SqlClient.SqlConnection

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        'Loop through VAT Codes
        For iVatRate As Int16 = 1 To 3

            ' The first pass starts the statement and later passes prepend UNION, so after the
            ' loop strSQL holds three SELECTs. UNION also drops identical rows, so two slots with
            ' the same code and the same VAT total collapse into one.
            If iVatRate = 1 Then
                strSQL = "SELECT V.TAX_CODE," & vbCrLf
            Else
                strSQL += " UNION" & vbCrLf
                strSQL += " SELECT V.TAX_CODE," & vbCrLf
            End If
            strSQL += " SUM(DI.HOME_NET_VALUE) AS GOODS_VALUE," & vbCrLf
            ' This correlated subquery takes the latest VAT_RATES row for the code that is
            ' effective on or before the document date, and that row supplies TAX_RATE.
            strSQL += " (SELECT TOP 1 TAX_RATE " & vbCrLf
            strSQL += " FROM DSDBA.vat_rates" & vbCrLf
            strSQL += " WHERE TAX_CODE = V.TAX_CODE" & vbCrLf
            strSQL += " AND EFFECTIVE_FROM <= D.DOCUMENT_DATE" & vbCrLf
            strSQL += " ORDER BY EFFECTIVE_FROM DESC) AS TAX_RATE," & vbCrLf
            Select Case iVatRate
                Case 1
                    strSQL += " VAT_TOTAL_RATE1 AS VAT_VALUE" & vbCrLf
                Case 2
                    strSQL += " VAT_TOTAL_RATE2 AS VAT_VALUE" & vbCrLf
                Case Else
                    strSQL += " VAT_TOTAL_RATE3 AS VAT_VALUE" & vbCrLf
            End Select
            strSQL += " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strSQL += " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL += " ON DI.COMPANY = D.COMPANY " & vbCrLf
            strSQL += " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbCrLf
            strSQL += " INNER JOIN DSDBA.VAT V" & vbCrLf

            ' The join column must belong to the same slot as the VAT total chosen above.
            ' Otherwise one slot's goods would be paired with another slot's VAT.
            Select Case iVatRate
                Case 1
                    strSQL += " ON V.TAX_CODE = D.VAT_CODE_RATE1" & vbCrLf
                Case 2
                    strSQL += " ON V.TAX_CODE = D.VAT_CODE_RATE2" & vbCrLf
                Case Else
                    strSQL += " ON V.TAX_CODE = D.VAT_CODE_RATE3" & vbCrLf
            End Select
            strSQL += " WHERE D.COMPANY = @Company" & vbCrLf
            strSQL += " AND D.DOCUMENT_NO = @DocumentNo" & vbCrLf
            ' Restricting items to the slot's tax code is what splits the goods by rate. A slot
            ' whose code no item uses, or that matches no VAT record, yields no row.
            strSQL += " AND DI.TAX_CODE = V.TAX_CODE" & vbCrLf
            ' DOCUMENT_DATE and the VAT total are grouped on so they can sit beside the SUM. Each
            ' has one value per document, so grouping on them does not split the sum.
            strSQL += " GROUP BY D.DOCUMENT_DATE," & vbCrLf
            strSQL += " V.TAX_CODE," & vbCrLf
            Select Case iVatRate
                Case 1
                    strSQL += " VAT_TOTAL_RATE1" & vbCrLf
                Case 2
                    strSQL += " VAT_TOTAL_RATE2" & vbCrLf
                Case Else
                    strSQL += " VAT_TOTAL_RATE3" & vbCrLf
            End Select

        Next

        Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
        ' Both parameters are shared by all three SELECTs in the union.
        cmnd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmnd.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")

        da.SelectCommand = cmnd
        ' Filled without a table name, so the result lands in the DataSet's first table. The
        ' returned DataTable stays usable after ds is cleared.
        da.Fill(ds)

        If ds.Tables(0).Rows.Count > 0 Then
            dtReturn = ds.Tables(0)
        End If

        da = Nothing
        ds = Nothing

        cnn.Close()

        Return dtReturn
    End Function

#End Region

    ''' <summary>
    ''' Sums HOME_NET_VALUE of the document's items for one tax code within the logon's company. SUM
    ''' over no matching items still returns one row, holding NULL, which the IsDBNull check turns
    ''' into 0.
    ''' </summary>
    Public Shared Function GetGoodsValueAtRate(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strDocumentNo As String, ByVal strVATCode As String) As Double

        'Does what it says on the tin - i.e. goes to the database and works out the value of all goods for a document at a given rate.
        Dim dblReturn As Double = 0

        Dim strSQL As String = ""
        Dim cnn As New SqlClient.SqlConnection

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        'Get the value
        strSQL = "SELECT SUM(HOME_NET_VALUE)" & vbCrLf
        strSQL += " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
        strSQL += " WHERE COMPANY = @Company" & vbCrLf
        strSQL += " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
        strSQL += " AND TAX_CODE = @VATCode"

        Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
        cmnd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmnd.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
        cmnd.Parameters.AddWithValue("@VATCode", If(strVATCode, ""))
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        Dim dr As DataRow

        da.SelectCommand = cmnd
        da.Fill(ds, "Lookup")

        If ds.Tables(0).Rows.Count = 1 Then
            dr = ds.Tables(0).Rows(0)
            If Not IsDBNull(dr.Item(0)) Then
                dblReturn = dr.Item(0)
            End If
        End If

        da = Nothing
        ds = Nothing

        cnn.Close()

        Return dblReturn
    End Function

    ''' <summary>
    ''' The result lists the VAT codes with a placeholder row on top that has an empty code. The
    ''' constant first column is 1 for the placeholder and 2 for real codes and is sorted first, so
    ''' the placeholder stays on top and the codes follow in DESCRIPTION order.
    ''' </summary>
    Public Shared Function GetVatCodesDT(ByVal dl As FenbeNix.Common.clsDatabaseLogon) As DataTable

        'Function just returns a DataTable contining the VAT Codes
        Dim dtReturn As DataTable = Nothing

        Dim strSQL As String = ""
        Dim cnn As New SqlClient.SqlConnection

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        strSQL = "SELECT 1," & vbCrLf
        strSQL += " '' AS CODE," & vbCrLf
        strSQL += " '<Select Code>' AS DESCRIPTION" & vbCrLf
        ' UNION removes duplicate rows. The placeholder cannot merge with a real code because its
        ' sort value differs.
        strSQL += " UNION" & vbCrLf
        strSQL += " SELECT 2," & vbCrLf
        strSQL += " tax_code AS CODE," & vbCrLf
        strSQL += " DESCRIPTION" & vbCrLf
        strSQL += " FROM DSDBA.VAT" & vbCrLf
        strSQL += " ORDER BY 1, 3"

        Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")

        da.SelectCommand = cmnd
        da.Fill(ds)

        ' Because of the placeholder, a successful query always returns at least one row.
        If ds.Tables(0).Rows.Count > 0 Then
            dtReturn = ds.Tables(0)
        End If

        da = Nothing
        ds = Nothing

        cnn.Close()

        Return dtReturn
    End Function

    ''' <summary>
    ''' Finds an account from a type X ledger that has a tax-account record with TAXSTATUS O,
    ''' AUTOMATIC Y and an end date on or after dtWhen. dtWhen is passed ByRef but is only read. Any
    ''' exception is swallowed and gives an empty string.
    ''' </summary>
    Public Shared Function GetVATAccountForDate(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByRef dtWhen As DateTime, Optional ByVal blnDreamIsMELRETIX As Boolean = False) As String

        Dim strReturn As String = ""

        Dim strSQL As String

        Dim cnn As New SqlClient.SqlConnection
        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        Try

            'Get the VAT ledger VAT Code record - go from account with the earliest end date onwards
            If (dl.DreamVersion <> 0) Then

                ' With MIN and no GROUP BY, the query always returns one row: the lowest
                ' qualifying account code, or '' through ISNULL when none qualifies. The two date
                ' minima cover all qualifying rows rather than the returned account alone, and
                ' ORDER BY has only that single row to sort.
                strSQL = "SELECT ISNULL(MIN(A.ACCOUNT),'')," & vbCrLf
                strSQL += " MIN(T.STARTDATE)," & vbCrLf
                strSQL += " MIN(T.ENDDATE)" & vbCrLf
                ' With MELRETIXDatabase set, the tables are named without the SQSDBA prefix, so
                ' they resolve against the connection's default schema.
                If dl.MELRETIXDatabase Then
                    strSQL += " FROM M_ACCOUNT A" & vbCrLf
                    strSQL += " INNER JOIN M_TAXACCOUNT T" & vbCrLf
                Else
                    strSQL += " FROM SQSDBA.M_ACCOUNT A" & vbCrLf
                    strSQL += " INNER JOIN SQSDBA.M_TAXACCOUNT T" & vbCrLf
                End If
                strSQL += " ON A.LEDGER = T.LEDGER" & vbCrLf
                strSQL += " AND A.ACCOUNT = T.ACCOUNT" & vbCrLf
                strSQL += " WHERE A.LEDGER IN" & vbCrLf
                strSQL += " (SELECT LEDGER" & vbCrLf
                If dl.MELRETIXDatabase Then
                    strSQL += " FROM M_LEDGER" & vbCrLf
                Else
                    strSQL += " FROM SQSDBA.M_LEDGER" & vbCrLf
                End If
                strSQL += " WHERE TYPE = 'X'" & vbCrLf
                If dl.MELRETIXDatabase Then
                    ' Here a zero-length COMPANYCODE is replaced by @Company, so ledgers with a
                    ' blank company match any company. The other branch does the same for a NULL
                    ' COMPANYCODE through ISNULL.
                    strSQL += " AND CASE LEN(COMPANYCODE) WHEN 0 THEN @Company ELSE COMPANYCODE END = @Company" & vbCrLf
                Else
                    strSQL += " AND ISNULL(COMPANYCODE,@Company) = @Company" & vbCrLf
                End If
                ' This OR sits inside the subquery's parentheses, so it only widens the ledger
                ' list to type X ledgers with an empty company code. The tax status, automatic
                ' flag and date filters still apply to them.
                If blnDreamIsMELRETIX Then
                    strSQL += " OR (TYPE = 'X' AND COMPANYCODE = '')" & vbCrLf
                End If
                strSQL += ")" & vbCrLf
                strSQL += " AND T.TAXSTATUS = 'O'" & vbCrLf
                strSQL += " AND T.AUTOMATIC = 'Y'" & vbCrLf
                ' Tax-account records ending before dtWhen are excluded. For example, a record
                ' ending on the 31st is skipped when dtWhen is the following day.
                strSQL += " AND T.ENDDATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtWhen) & "'" & vbCrLf
                strSQL += " ORDER BY MIN(T.STARTDATE)"
            Else
                ' When DreamVersion is zero, the first type X ledger code is returned instead of
                ' an account, and dtWhen plays no part.
                strSQL = "SELECT LEDGER FROM DSDBA.LEDGERS WHERE LEDGER_TYPE = 'X'"
            End If

            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            ' The parameter is added in both branches. The DSDBA query has no @Company
            ' placeholder, so it is simply not referenced there.
            cmnd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")


            da.SelectCommand = cmnd
            da.Fill(ds, "YearAndPeriod")

            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow = ds.Tables(0).Rows(0)
                strReturn = dr.Item(0)
            End If

            da = Nothing
            ds = Nothing


        Catch ex As Exception

        End Try

        cnn.Close()

        Return strReturn
    End Function

    ''' <summary>
    ''' Takes the latest VAT_RATES row for the code that is effective on or before the given date.
    ''' The default #12:00:00 AM# means no date and is replaced by Today, so a call without a date
    ''' after a rate change gets the new rate. No matching row, or any error, returns 0.
    ''' </summary>
    Public Shared Function GetVATRateForDate(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strRateCode As String, Optional ByVal dtDocDateOrTodayIfBlank As Date = #12:00:00 AM#) As Double

        'This just pulls back a percentage rate for the chosen VAT code

        Dim dblReturn As Double = 0

        Dim cnn As New SqlClient.SqlConnection
        Dim strSQL As String
        Try
            If dtDocDateOrTodayIfBlank = #12:00:00 AM# Then
                dtDocDateOrTodayIfBlank = Today
            End If
            cnn.ConnectionString = dl.ConnectString
            cnn.Open()

            'Get the value
            strSQL = "SELECT TOP 1 TAX_RATE" & vbCrLf
            strSQL += " FROM DSDBA.VAT_RATES" & vbCrLf
            strSQL += " WHERE TAX_CODE = @RateCode" & vbCrLf
            ' A code whose first rate starts after the date produces no row, so the function
            ' returns 0.
            strSQL += " AND EFFECTIVE_FROM <= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtDocDateOrTodayIfBlank) & "'" & vbCrLf
            strSQL += " ORDER BY EFFECTIVE_FROM DESC"

            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            cmnd.Parameters.AddWithValue("@RateCode", If(strRateCode, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")

            da.SelectCommand = cmnd
            da.Fill(ds, "Lookup")

            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow = ds.Tables(0).Rows(0)
                dblReturn = dr.Item(0)
            End If

            da = Nothing
            ds = Nothing

            ' Close sits inside the Try, so it is only reached when every step above succeeded.
            cnn.Close()

        Catch ex As Exception

        End Try

        Return dblReturn

    End Function

    ''' <summary>
    ''' Returns the NOMINAL for the logon's company, the tax code and the INPUTS flag. If several
    ''' rows match, the first one wins, and no row or an error gives an empty string.
    ''' </summary>
    Public Shared Function GetVATNominalForRate(dl As FenbeNix.Common.clsDatabaseLogon, ByVal strLedger As String, ByVal strVATCode As String, ByVal strInputsYN As String) As String
        '' Get the VAT control account for the tax rate/ledger.

        Dim strReturn As String = ""
        Dim cnn As New SqlClient.SqlConnection
        Dim strSQL As String

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        Try

            strSQL = "SELECT VN.NOMINAL" & vbCrLf
            strSQL += " FROM DSDBA.VAT_NOMINALS VN" & vbCrLf
            strSQL += " WHERE VN.COMPANY = @Company" & vbCrLf
            strSQL += " AND VN.TAX_CODE = @VATCode" & vbCrLf
            strSQL += " AND VN.INPUTS = @InputsYN" & vbCrLf

            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            cmnd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmnd.Parameters.AddWithValue("@VATCode", If(strVATCode, ""))
            cmnd.Parameters.AddWithValue("@InputsYN", If(strInputsYN, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")


            da.SelectCommand = cmnd
            da.Fill(ds, "Lookup")

            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow = ds.Tables(0).Rows(0)
                strReturn = dr.Item(0)
            End If

            da = Nothing
            ds = Nothing


        Catch ex As Exception

        End Try

        cnn.Close()

        Return strReturn
    End Function

    ''' <summary>
    ''' Reports whether a VAT code is referenced: by nominal mappings, items, generic items and
    ''' document items of the logon's company, and by rate rows of any company. The result starts as
    ''' True and only becomes False when the combined count is exactly 0, so an error reports the
    ''' code as in use.
    ''' </summary>
    Public Shared Function VATCodeInUse(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal strVATCode As String) As Boolean

        Dim blnReturn As Boolean = True

        Dim cnn As New SqlClient.SqlConnection
        Dim strSQL As String

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        Try

            '' Check any line items in DREAM that use the code.
            strSQL = "SELECT" & vbCrLf
            strSQL += " (SELECT COUNT('x')" & vbCrLf
            strSQL += " FROM DSDBA.VAT_NOMINALS" & vbCrLf
            strSQL += " WHERE COMPANY = @Company" & vbCrLf
            strSQL += " AND TAX_CODE = @VATCode)" & vbCrLf
            strSQL += " + (SELECT COUNT('x')" & vbCrLf
            strSQL += " FROM DSDBA.VAT_RATES" & vbCrLf
            strSQL += " WHERE TAX_CODE = @VATCode)" & vbCrLf
            strSQL += " + (SELECT COUNT('x')" & vbCrLf
            strSQL += " FROM DSDBA.ITEMS" & vbCrLf
            strSQL += " WHERE COMPANY = @Company" & vbCrLf
            strSQL += " AND TAX_CODE = @VATCode)"
            strSQL += " + (SELECT COUNT('x')" & vbCrLf
            strSQL += " FROM DSDBA.GENERIC_ITEMS" & vbCrLf
            strSQL += " WHERE COMPANY = @Company" & vbCrLf
            strSQL += " AND TAX_CODE = @VATCode)"
            strSQL += " + (SELECT COUNT('x')" & vbCrLf
            strSQL += " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
            strSQL += " WHERE COMPANY = @Company" & vbCrLf
            strSQL += " AND TAX_CODE = @VATCode)"

            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            cmnd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmnd.Parameters.AddWithValue("@VATCode", If(strVATCode, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            Dim dr As DataRow

            da.SelectCommand = cmnd
            da.Fill(ds, "Lookup")

            ' The query always returns one row, holding the total.
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)
                If dr.Item(0) = 0 Then
                    blnReturn = False
                End If
            End If

            da = Nothing
            ds = Nothing


        Catch ex As Exception

        End Try

        cnn.Close()

        Return blnReturn
    End Function

    ''' <summary>
    ''' Converts a country code into its COUNTRY_ID, optionally only among rows of type EU. Returns
    ''' 0 when nothing matches or the query fails.
    ''' </summary>
    Public Shared Function GetCountryCodeFromCode(ByVal dl As FenbeNix.Common.clsDatabaseLogon,
                                                    ByVal strCountryCode As String,
                                                    ByVal blnEU As Boolean
                                                ) As Integer
        '' Get the country id from the country code
        Dim iReturn As Integer = 0

        Dim cnn As New SqlClient.SqlConnection
        Dim strSQL As String

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        Try
            '' Voids without country type of EU are from USA - don't want the countryid of that one
            strSQL = " SELECT COUNTRY_ID" & vbCrLf
            strSQL += " FROM DSDBA.COUNTRIES" & vbCrLf
            strSQL += " WHERE COUNTRY = @CountryCode" & vbCrLf
            ' Without the EU filter, several rows may share the code; the first row returned is
            ' used, and no ORDER BY fixes which one that is.
            If blnEU Then
                strSQL += " AND COUNTRY_TYPE = 'EU'"
            End If
            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            cmnd.Parameters.AddWithValue("@CountryCode", If(strCountryCode, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            Dim dr As DataRow

            da.SelectCommand = cmnd
            da.Fill(ds)

            If ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                iReturn = dr.Item(0)
            End If

            da = Nothing
            ds = Nothing

        Catch ex As Exception

        End Try

        cnn.Close()

        Return iReturn

    End Function

    ''' <summary>
    ''' The result object is filled with empty strings and False before any query runs. Callers
    ''' therefore always receive a usable object, even when no row matches or an exception is
    ''' swallowed.
    ''' </summary>
    Public Shared Function GetPostingInfo(ByVal dl As FenbeNix.Common.clsDatabaseLogon, Optional ByVal strDocNumber As String = "", Optional ByVal strTaltavelDocType As String = "") As FenbeNix.Common.clsTaltavelDocumentPostingInformation

        '' Returns a clsTaltavelDocumentPostingInformation object populated with information relevant to the
        '' posting of the given document.

        Dim strSQL As String
        Dim cnn As New SqlClient.SqlConnection
        Dim objPostInfo As New FenbeNix.Common.clsTaltavelDocumentPostingInformation With {
            .PostingDocType = "",
            .RangeType = "",
            .ForceMatch = False,
            .Department = "",
            .Division = ""
        }

        Try
            ' With no document number, the posting type is found from strTaltavelDocType as a
            ' document label instead.
            If strDocNumber <> "" Then

                ' Links the document to its prototype and takes the default posting type
                ' (DEFAULT_TYPE Y) configured for that prototype (REF_TYPE P). It also returns the
                ' document's department and division, blanked when NULL.
                strSQL = "SELECT DDT.POSTING_DOC_TYPE," & vbCrLf
                strSQL += " DT.RANGETYPE," & vbCrLf
                strSQL += " DDT.FORCE_NUMBER," & vbCrLf
                strSQL += " ISNULL(D.DEPARTMENT,'')," & vbCrLf
                strSQL += " ISNULL(D.DIVISION,'')" & vbCrLf
                strSQL += " FROM DSDBA.POSTING_DOC_TYPES DDT" & vbCrLf
                strSQL += " INNER JOIN SQSDBA.M_DOCTYPE DT" & vbCrLf
                strSQL += " ON DT.DOCTYPE = DDT.POSTING_DOC_TYPE " & vbCrLf
                strSQL += " INNER JOIN DSDBA.PROTOTYPES P" & vbCrLf
                strSQL += " ON P.PROTOTYPE_NO = DDT.REF_NO" & vbCrLf
                strSQL += " INNER JOIN DSDBA.DOCUMENTS D" & vbCrLf
                strSQL += " ON D.PROTOTYPE_NO = P.PROTOTYPE_NO" & vbCrLf
                strSQL += " WHERE P.DOCUMENT_LABEL = @DocLabel" & vbCrLf
                strSQL += " AND DDT.REF_TYPE = 'P'" & vbCrLf
                strSQL += " AND D.DOCUMENT_NO = @DocumentNo" & vbCrLf
                strSQL += " AND DDT.DEFAULT_TYPE = 'Y'"

            Else

                ' Matches the posting type directly on the document label. Only three columns come
                ' back, so Department and Division keep their empty defaults.
                strSQL = "SELECT DDT.POSTING_DOC_TYPE," & vbCrLf
                strSQL += " DT.RANGETYPE," & vbCrLf
                strSQL += " DDT.FORCE_NUMBER" & vbCrLf
                strSQL += " FROM DSDBA.POSTING_DOC_TYPES DDT" & vbCrLf
                strSQL += " INNER JOIN SQSDBA.M_DOCTYPE DT" & vbCrLf
                strSQL += " ON DT.DOCTYPE = DDT.POSTING_DOC_TYPE " & vbCrLf
                strSQL += " WHERE DDT.DOCUMENT_LABEL = @DocType"

            End If

            ' The connection is opened inside the Try, so a failed open also ends with the default
            ' object.
            cnn.ConnectionString = dl.ConnectString
            cnn.Open()


            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            If strDocNumber <> "" Then
                ' The label is the first four characters of the document number, so a number
                ' beginning ABCD gives ABCD. The full number then selects the DOCUMENTS row.
                cmnd.Parameters.AddWithValue("@DocLabel", Left$(strDocNumber, 4))
                cmnd.Parameters.AddWithValue("@DocumentNo", strDocNumber)
            Else
                cmnd.Parameters.AddWithValue("@DocType", If(strTaltavelDocType, ""))
            End If
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            Dim dr As DataRow

            da.SelectCommand = cmnd
            da.Fill(ds, "Lookup")

            ' When more than one posting type matches, only the first row is used.
            If ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                objPostInfo.PostingDocType = dr.Item(0).ToString()
                objPostInfo.RangeType = dr.Item(1)
                ' ForceMatch is True only when FORCE_NUMBER is "Y". Items 3 and 4 exist only in
                ' the document-number query, which is why that case is checked again.
                objPostInfo.ForceMatch = dr.Item(2) = "Y"
                If strDocNumber <> "" Then
                    objPostInfo.Department = dr.Item(3)
                    objPostInfo.Division = dr.Item(4)
                End If
            End If

            da = Nothing
            ds = Nothing

            cnn.Close()

        Catch ex As Exception

        End Try

        Return objPostInfo

    End Function
    '-------------------------------------------------------------
    ' A function to Get the total Home net value at tax rate for 
    ' line items
    '-------------------------------------------------------------
    Public Shared Function GetTurnoverAtVATRate(dl As FenbeNix.Common.clsDatabaseLogon,
                                                strDoc As String,
                                                strRateCode As String) As Double
        ' A Nothing or empty rate code returns 0 straight away, without opening a connection.
        Dim strSQL As String
        Dim cnn As New SqlClient.SqlConnection
        Dim dblAccumAmount As Double = 0
        '---------------------------------------------------------
        ' Need a default for the 0% tax rate
        '---------------------------------------------------------
        If strRateCode Is Nothing Then
            Return dblAccumAmount
        ElseIf strRateCode = "" Then
            Return dblAccumAmount
        Else
            Try
                strSQL = "SELECT SUM(HOME_NET_VALUE)"
                strSQL += " FROM DSDBA.DOCUMENT_ITEMS"
                strSQL += " WHERE DOCUMENT_NO = @DocumentNo"
                strSQL += " AND TAX_CODE = @RateCode"

                ' The connection is opened inside the Try, so a failed open returns 0 and Finally
                ' still runs Close.
                cnn.ConnectionString = dl.ConnectString
                cnn.Open()

                ' Set up the command, adapter & data set
                Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
                cmnd.Parameters.AddWithValue("@DocumentNo", If(strDoc, ""))
                cmnd.Parameters.AddWithValue("@RateCode", strRateCode)
                Dim da As New SqlClient.SqlDataAdapter
                Dim ds As New DataSet("dsLookup")
                Dim dr As DataRow

                da.SelectCommand = cmnd
                da.Fill(ds, "Lookup")

                If ds.Tables(0).Rows.Count > 0 Then
                    dr = ds.Tables(0).Rows(0)
                    ' The sum is turned into text and converted back to Double. When no items
                    ' match, SUM is NULL and its text is empty, so the conversion throws and the
                    ' Catch leaves the result at 0.
                    dblAccumAmount = dr.Item(0).ToString()
                End If

                da = Nothing
                ds = Nothing
            Catch ex As Exception
                '------------------------------------------------------
                ' Don't really need to give feedback here as we are
                ' in the middle of a populate
                '------------------------------------------------------
            Finally
                ' Finally closes the connection whether or not the query threw.
                cnn.Close()
            End Try

            Return dblAccumAmount
        End If
    End Function
    '-------------------------------------------------------------
    ' Get the Nominal for the posting ledger based on module
    '-------------------------------------------------------------
    Public Shared Function GetPostingNominalForLedger(dl As FenbeNix.Common.clsDatabaseLogon, strLedger As String, strModule As String) As String
        '' eg. Module = AR - Ledger 8 - AR Nominal

        Dim strReturn As String = ""
        ' Looks up the nominal for the logon's company, the ledger and the module. The first row
        ' is used, and no row or an error leaves an empty string.
        Dim cnn As New SqlClient.SqlConnection
        Dim strSQL As String

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        Try

            strSQL = "SELECT PN.NOMINAL" & vbCrLf
            strSQL += " FROM DSDBA.POSTING_NOMINALS PN" & vbCrLf
            strSQL += " WHERE PN.COMPANY = @Company" & vbCrLf
            strSQL += " AND PN.LEDGER = @Ledger" & vbCrLf
            strSQL += " AND PN.MODULE = @Module" & vbCrLf

            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            cmnd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmnd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            cmnd.Parameters.AddWithValue("@Module", If(strModule, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            Dim dr As DataRow

            da.SelectCommand = cmnd
            da.Fill(ds, "Lookup")

            If ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                strReturn = dr.Item(0)
            End If

            da = Nothing
            ds = Nothing


        Catch ex As Exception

        End Try

        cnn.Close()

        Return strReturn

    End Function
    ''----------------------------------------------
    '' Simple function to grab the invoices and credits
    '' that we could post to PR. 
    ''----------------------------------------------
    Public Shared Function GetUnpostedInvoicesAndCredits(ByVal dl As Common.clsDatabaseLogon,
                                                          ByRef strError As String,
                                                          ByVal dtPostInvoicesDated As DateTime,
                                                          ByVal blnStock As Boolean,
                                                          ByVal blnSeafood As Boolean,
                                                          Optional ByVal strJustPostDoc As String = ""
                                                         ) As DataTable

        '' Get all the valid unposted documents from the document table.
        '' Returns a DataTable containing the document number, document date, document type

        Dim strSQL As String
        ' The table starts empty, so callers get an empty DataTable rather than Nothing when no
        ' documents qualify or the query fails. Failures are reported only through strError, which
        ' is cleared before the query.
        Dim dt As New DataTable
        Dim cnn As New SqlClient.SqlConnection

        cnn.ConnectionString = dl.ConnectString
        cnn.Open()

        strError = ""
        Try

            strSQL = "SELECT D.DOCUMENT_NO," & vbCrLf
            strSQL += " D.DOCUMENT_DATE," & vbCrLf
            strSQL += " D.DOCUMENT_TYPE" & vbCrLf
            strSQL += " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strSQL += " INNER JOIN DSDBA.POSTING_DOC_TYPES PDT" & vbCrLf
            ' Only documents whose first four characters match a configured posting label are
            ' listed. A label set up on several POSTING_DOC_TYPES rows lists the document once for
            ' each row.
            strSQL += " ON PDT.DOCUMENT_LABEL = LEFT(D.DOCUMENT_NO,4)" & vbCrLf
            strSQL += " WHERE D.STATUS = 'A'" & vbCrLf
            strSQL += " AND D.DOCUMENT_DATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtPostInvoicesDated) & "'" & vbCrLf
            ' blnStock flips the type filter: True lists every document type except SI, SC, PI, PC
            ' and DB, and False lists only those five.
            If blnStock Then
                strSQL += " AND D.DOCUMENT_TYPE NOT IN ('SI','SC','PI','PC','DB')" & vbCrLf
            Else
                strSQL += " AND D.DOCUMENT_TYPE IN ('SI','SC','PI','PC','DB')" & vbCrLf
            End If
            '' Still need to post all reversals
            If blnSeafood Then
                strSQL += " AND D.INVOICE_STATUS = 'IV'" & vbCrLf
            End If
            ' A non-empty strJustPostDoc narrows the list to that one document. Every filter above
            ' still applies, so the result can come back empty.
            If strJustPostDoc <> "" Then
                strSQL += " AND D.DOCUMENT_NO = @JustPostDoc"
            End If

            Dim cmnd As New SqlClient.SqlCommand(strSQL, cnn)
            If strJustPostDoc <> "" Then
                cmnd.Parameters.AddWithValue("@JustPostDoc", strJustPostDoc)
            End If
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")

            da.SelectCommand = cmnd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                dt = ds.Tables(0)
            End If
        Catch ex As Exception
            ' Only the message is set here. The table returned is still the empty one created at
            ' the start.
            strError = "  **** Error getting unposted document list: " & ex.Message
        End Try


        cnn.Close()

        Return dt

    End Function
End Class
