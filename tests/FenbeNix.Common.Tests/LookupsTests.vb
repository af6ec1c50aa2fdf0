' clsTaltavelLookups, clsTaltavelSPs and clsTaltavelUpdates against the SQL Server stand-in, on rows each test makes.
Public Class LookupsTests

    ''' <summary>
    ''' Clears the document's lines before its header, so a rerun of any test starts from a document
    ''' with no lines left over from an earlier run. Every document gets the same date, 15 March
    ''' 2026; the two VAT code slots are filled only when a caller passes them.
    ''' </summary>
    Private Shared Sub Doc(docNo As String, docType As String, status As String, Optional vat1 As String = Nothing, Optional vat2 As String = Nothing)
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE COMPANY = @p0 AND DOCUMENT_NO = @p1", Company, docNo)
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = @p0 AND DOCUMENT_NO = @p1", Company, docNo)
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, DOCUMENT_DATE, VAT_CODE_RATE1, VAT_CODE_RATE2) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6)",
             Company, docNo, docType, status, New Date(2026, 3, 15), vat1, vat2)
    End Sub

    ''' <summary>
    ''' Adds a line without deleting anything first, so it must follow a call to Doc for the same
    ''' document number. Otherwise a rerun would add a second line with the same sequence number.
    ''' Every line is written with status 'T'.
    ''' </summary>
    Private Shared Sub Line(docNo As String, item As String, seq As Integer, qty As Double, Optional delivered As Double = 0, Optional taxCode As String = Nothing, Optional net As Double = 0)
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, DELIVERED_QUANTITY, STATUS, TAX_CODE, HOME_NET_VALUE) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, 'T', @p6, @p7)",
             Company, docNo, item, seq, qty, delivered, taxCode, net)
    End Sub

    ' A sales-order clause put into a caller's query over D and DI counts only open lines.
    <Fact> Public Sub SalesOrderClauseFindsOnlyOutstandingLines()
        Doc("P6SO1", "SO", "AO")
        Line("P6SO1", "P6ITEM", 1, 10, 4)
        Line("P6SO1", "P6ITEM2", 2, 5, 5)
        Dim sql As String = "SELECT COUNT(*) FROM DSDBA.DOCUMENTS D INNER JOIN DSDBA.DOCUMENT_ITEMS DI ON D.COMPANY = DI.COMPANY AND D.DOCUMENT_NO = DI.DOCUMENT_NO WHERE D.DOCUMENT_NO = 'P6SO1'"
        ' The clause is appended straight after the closing quote of 'P6SO1'. It must therefore
        ' bring its own leading space and connective to stay valid SQL.
        Assert.Equal(1, CInt(Scalar(sql & clsTaltavelLookups.SubClauseOS_SO(False, False))))
        ' Once the header moves from AO to UO, the first flag set to False drops the line, while
        ' the second flag set to True counts it again. So that flag widens the header statuses the
        ' clause accepts.
        Exec("UPDATE DSDBA.DOCUMENTS SET STATUS = 'UO' WHERE DOCUMENT_NO = 'P6SO1'")
        Assert.Equal(0, CInt(Scalar(sql & clsTaltavelLookups.SubClauseOS_SO(False, False))))
        Assert.Equal(1, CInt(Scalar(sql & clsTaltavelLookups.SubClauseOS_SO(False, True))))
    End Sub

    ' The row behind a document and the documents cross-referenced with it, by type; a NULL number reads 0.
    <Fact> Public Sub DocumentRowAndRelatedDocumentsByType()
        ' Four documents are linked through two match numbers. 9001 ties P6SI1, P6DS1 and P6SO2
        ' together; 9002 ties P6SI1 and P6DS2 together.
        Doc("P6SI1", "SI", "A") : Doc("P6DS1", "DS", "A") : Doc("P6DS2", "DS", "A") : Doc("P6SO2", "SO", "AO")
        Exec("DELETE FROM DSDBA.DOCUMENT_XREF WHERE DOCUMENT_NO LIKE 'P6%'")
        ' Each entry is written as document|type|match and split on the bar before insertion.
        For Each d In {"P6SI1|SI|9001", "P6DS1|DS|9001", "P6SO2|SO|9001", "P6SI1|SI|9002", "P6DS2|DS|9002"}
            Dim p = d.Split("|"c)
            Exec("INSERT INTO DSDBA.DOCUMENT_XREF (DOCUMENT_NO, DOCUMENT_TYPE, MATCH_NO) VALUES (@p0, @p1, @p2)", p(0), p(1), CInt(p(2)))
        Next
        Dim dl = Logon()
        Assert.Equal("SI", CStr(clsTaltavelLookups.GetDocumentReferencesAsDatarow(dl, "P6SI1")("DOCUMENT_TYPE")))
        Assert.Null(clsTaltavelLookups.GetDocumentReferencesAsDatarow(dl, "P6NONE"))
        ' The type filter is passed as a parenthesised, quoted SQL list. The two DS documents come
        ' back in document-number order.
        Dim dt = clsTaltavelLookups.GetRelatedDocumentsAsDatatable(dl, "P6SI1", "('DS')")
        Assert.Equal({"P6DS1", "P6DS2"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DOCUMENT_NO"))).ToArray())
        ' An empty filter takes every type. The count is 3 (P6DS1, P6SO2, P6DS2) rather than 4 or
        ' 5, which shows that P6SI1 itself is left out even though it shares both match numbers.
        Assert.Equal(3, clsTaltavelLookups.GetRelatedDocumentsAsDatatable(dl, "P6SI1", "").Rows.Count)
        Assert.Equal(0, clsTaltavelLookups.GetRelatedDocumentsAsDatatable(dl, "P6NONE", "('DS')").Rows.Count)
        ' Doc never sets VAT_TOTAL_RATE1, so the column is NULL, and the lookup turns it into 0.
        Assert.Equal(0.0, clsTaltavelLookups.GetDNumberFromDocnum(dl, "P6SI1", "VAT_TOTAL_RATE1"))
    End Sub

    ' Settings, module, average price, replacement and division list read the rows made here.
    <Fact> Public Sub SettingsItemsAndModulesComeFromTheirRows()
        Dim dl = Logon()
        ' A settings row is inserted only when the company has none, so the UPDATE below always
        ' has a row to change. An existing row keeps its other values.
        If CInt(Scalar("SELECT COUNT(*) FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = @p0", Company)) = 0 Then
            Exec("INSERT INTO DSDBA.SYSTEM_SETTINGS (COMPANY) VALUES (@p0)", Company)
        End If
        Exec("UPDATE DSDBA.SYSTEM_SETTINGS SET BATCH_TRACKING = 'Y' WHERE COMPANY = @p0", Company)
        Assert.Equal("Y", clsTaltavelLookups.GetTaltavelSystemSetting(dl, "BATCH_TRACKING"))
        ' An unknown setting name gives an empty string rather than an error. So does a name that
        ' carries extra SQL text after the column name.
        Assert.Equal("", clsTaltavelLookups.GetTaltavelSystemSetting(dl, "NO_SUCH_SETTING"))
        Assert.Equal("", clsTaltavelLookups.GetTaltavelSystemSetting(dl, "BATCH_TRACKING; DROP TABLE X"))

        Exec("DELETE FROM DSDBA.DOC_TYPES WHERE DOCUMENT_TYPE = 'P6'")
        Exec("INSERT INTO DSDBA.DOC_TYPES (DOCUMENT_TYPE, MODULE, DESCRIPTION) VALUES ('P6', 'ST', 'P6 type')")
        Assert.Equal("ST", clsTaltavelLookups.GetModuleFromDocType(dl, "P6"))
        Assert.Equal("", clsTaltavelLookups.GetModuleFromDocType(dl, "Q6"))

        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P6AVG'", Company)
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, AVERAGE_PRICE) VALUES (@p0, 'P6AVG', 2.75)", Company)
        Assert.Equal(2.75, clsTaltavelLookups.GetItemAveragePrice(dl, "P6AVG"))
        Assert.Equal(0.0, clsTaltavelLookups.GetItemAveragePrice(dl, "P6NONE"))

        ' Only the REPLACE_WHEN value distinguishes the two rows. The 'N' row yields its
        ' replacement, while the 'K' row yields an empty string.
        Exec("DELETE FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID LIKE 'P6%'")
        Exec("INSERT INTO DSDBA.REPLACEMENT_ITEMS (COMPANY, GENERATED_ITEM_ID, REPLACE_ITEM_ID, REPLACE_WHEN) VALUES (@p0, 'P6GEN', 'P6REP', 'N')", Company)
        Exec("INSERT INTO DSDBA.REPLACEMENT_ITEMS (COMPANY, GENERATED_ITEM_ID, REPLACE_ITEM_ID, REPLACE_WHEN) VALUES (@p0, 'P6KIT', 'P6REPK', 'K')", Company)
        Assert.Equal("P6REP", clsTaltavelLookups.GetReplacementNonDK(dl, "P6GEN"))
        Assert.Equal("", clsTaltavelLookups.GetReplacementNonDK(dl, "P6KIT"))

        ' The divisions are inserted as B, A, LONG under a separate company, P6CO. The expected
        ' "AB" therefore shows the codes are sorted and joined with no separator, and that LONG
        ' does not appear.
        Exec("DELETE FROM DSDBA.DIVISIONS WHERE COMPANY = 'P6CO'")
        For Each d In {"B", "A", "LONG"}
            Exec("INSERT INTO DSDBA.DIVISIONS (COMPANY, DIVISION, DESCRIPTION) VALUES ('P6CO', @p0, 'x')", d)
        Next
        ' Switching the logon's company is what scopes the division lookup to the rows just made.
        dl.CompanyCode = "P6CO"
        Assert.Equal("AB", clsTaltavelLookups.GetDivisionListAsString(dl))
    End Sub

    ' The default sub-location set for an item is read back; an inactive one only when allowed; a new one replaces it.
    <Fact> Public Sub DefaultSubLocationIsSetAndReadBack()
        Dim dl = Logon()
        Exec("DELETE FROM DSDBA.STOCKLOCATION_ITEM WHERE ITEM_ID = 'P6SUBITEM'")
        Exec("DELETE FROM DSDBA.STOCK_LOCATIONS WHERE STOCK_LOCATION = 'P6SUB'")
        ' The sub-location has status 'I' and the parent P6MAIN. The reads below show that the
        ' last argument decides whether such a row may be returned.
        Exec("INSERT INTO DSDBA.STOCK_LOCATIONS (COMPANY, STOCK_LOCATION, DESCRIPTION, PARENT_LOCATION, STATUS) VALUES (@p0, 'P6SUB', 'Shelf', 'P6MAIN', 'I')", Company)
        Assert.True(clsTaltavelUpdates.SetDefaultSubLocation(dl, "P6SUBITEM", "P6MAIN", "P6SUB"))
        Assert.Equal("P6SUB", clsTaltavelLookups.GetDefaultSubLocation(dl, "P6SUBITEM", "P6MAIN", False))
        ' Passing True gives an empty string for the inactive P6SUB, while passing False returns
        ' it.
        Assert.Equal("", clsTaltavelLookups.GetDefaultSubLocation(dl, "P6SUBITEM", "P6MAIN", True))
        Assert.Equal("", clsTaltavelLookups.GetDefaultSubLocation(dl, "P6SUBITEM", "P6OTHER", False))
        ' Setting a second default for the same item and parent leaves one row, not two, so the
        ' new value replaces the old one. P6SUB2 has no STOCK_LOCATIONS row, yet with False it is
        ' still read back.
        Assert.True(clsTaltavelUpdates.SetDefaultSubLocation(dl, "P6SUBITEM", "P6MAIN", "P6SUB2"))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.STOCKLOCATION_ITEM WHERE ITEM_ID = 'P6SUBITEM'")))
        Assert.Equal("P6SUB2", clsTaltavelLookups.GetDefaultSubLocation(dl, "P6SUBITEM", "P6MAIN", False))
    End Sub

    ' The period of a date is the first ordinary period ending on or after it.
    <Fact> Public Sub YearAndPeriodOfADate()
        Dim dl = Logon()
        ' The periods are made under their own company, P6CP, so the lookup below only sees these
        ' four rows.
        dl.CompanyCode = "P6CP"
        Exec("DELETE FROM DSDBA.PERIOD WHERE COMPANY = 'P6CP'")
        ' Period 13 ends on 5 March, between periods 02 and 03.
        For Each p In {"01|2026-01-31", "02|2026-02-28", "13|2026-03-05", "03|2026-03-31"}
            Dim a = p.Split("|"c)
            Exec("INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, MNEMONIC, COMPANY) VALUES ('P6Y', @p0, 'x', @p1, 'x', 'P6CP')", a(0), Date.Parse(a(1)))
        Next
        ' 28 February equals the end of period 02, so a period that ends on the date itself
        ' counts. The result is the year code and the period joined by a colon.
        Assert.Equal("P6Y:02", clsTaltavelLookups.GetYearAndPeriod(dl, New Date(2026, 2, 28)))
        ' Period 13 ends on 5 March, the first end on or after 1 March, yet 03 is expected. Period
        ' 13 is therefore passed over.
        Assert.Equal("P6Y:03", clsTaltavelLookups.GetYearAndPeriod(dl, New Date(2026, 3, 1)))
        ' A date after every period end gives an empty string.
        Assert.Equal("", clsTaltavelLookups.GetYearAndPeriod(dl, New Date(2030, 1, 1)))
    End Sub

    ' Each VAT slot of the analysis sums only the lines at its own code (a plain slip).
    <Fact> Public Sub VatAnalysisSumsEachCodeSeparately()
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE IN ('P6S','P6Z')")
        Exec("INSERT INTO DSDBA.VAT (TAX_CODE, DESCRIPTION, RECOVERABLE) VALUES ('P6S', 'Standard', 'Y'), ('P6Z', 'Zero', 'Y')")
        ' Lines of 100 at P6S and 50 at P6Z let each code's goods value be checked on its own. If
        ' the codes were mixed, each slot would read 150.
        Doc("P6SI2", "SI", "A", "P6S", "P6Z")
        Line("P6SI2", "P6A", 1, 1, 0, "P6S", 100)
        Line("P6SI2", "P6B", 2, 1, 0, "P6Z", 50)
        Dim dt = clsTaltavelLookups.GetDocumentVATAnalysis(Logon(), "P6SI2")
        Assert.Equal(100.0, CDbl(dt.Select("TAX_CODE = 'P6S'")(0)("GOODS_VALUE")))
        Assert.Equal(50.0, CDbl(dt.Select("TAX_CODE = 'P6Z'")(0)("GOODS_VALUE")))
        Assert.Equal("", clsTaltavelLookups.GetTaltavelStatusDescription(Logon(), "P6SI2", "P6X"))
        ' The turnover at a code with no lines is 0 and hands its connection back, so a one-connection pool serves the next call.
        Dim dl = Logon()
        ' With a pool of one connection and a 2-second connect timeout, a first call that kept its
        ' connection would make the second call time out instead of returning 100.
        dl.ConnectString = ConnectString() & "Max Pool Size=1;Connect Timeout=2;"
        Assert.Equal(0.0, clsTaltavelLookups.GetTurnoverAtVATRate(dl, "P6SI2", "P6X"))
        Assert.Equal(100.0, clsTaltavelLookups.GetTurnoverAtVATRate(dl, "P6SI2", "P6S"))
    End Sub

    ' The account list price comes from the account's own price-list series only; an account item price in force comes first.
    <Fact> Public Sub AccountListPriceUsesTheAccountsSeries()
        Exec("DELETE FROM DSDBA.PRICE_LIST_ITEMS WHERE ITEM_ID = 'P6PRICED'")
        Exec("DELETE FROM DSDBA.PRICE_LIST_HEADERS WHERE PRICE_LIST_ID IN (96001, 96002)")
        Exec("DELETE FROM DSDBA.PRICE_LIST_SERIES WHERE SERIES_ID IN (961, 962)")
        Exec("DELETE FROM DSDBA.ACCOUNTS WHERE COMPANY = @p0 AND LEDGER = 'SL' AND ACCOUNT = 'P6ACC'", Company)
        ' The two series differ only in their price list. Series 961 is Trade at 8 from 2020;
        ' series 962 is Retail at 10 from 2021.
        Exec("INSERT INTO DSDBA.PRICE_LIST_SERIES (SERIES_ID, COMPANY, CURRENCY) VALUES (961, @p0, 'GBP'), (962, @p0, 'GBP')", Company)
        Exec("INSERT INTO DSDBA.PRICE_LIST_HEADERS (PRICE_LIST_ID, SERIES_ID, DESCRIPTION, EFFECTIVE_FROM) VALUES (96001, 961, 'Trade', '2020-01-01'), (96002, 962, 'Retail', '2021-01-01')")
        Exec("INSERT INTO DSDBA.PRICE_LIST_ITEMS (PRICE_LIST_ID, COMPANY, ITEM_ID, PRICE) VALUES (96001, @p0, 'P6PRICED', 8), (96002, @p0, 'P6PRICED', 10)", Company)
        Exec("INSERT INTO DSDBA.ACCOUNTS (COMPANY, LEDGER, ACCOUNT, TITLE, SERIES_ID) VALUES (@p0, 'SL', 'P6ACC', 'Acc', 961)", Company)
        Dim strDesc As String = ""
        ' The account is on series 961, so 8 and "Trade" are expected even though the Retail list
        ' is newer and dearer. The description comes back through the ByRef first argument.
        Assert.Equal(8.0, clsTaltavelLookups.GetAccountListPrice(strDesc, Logon(), "P6PRICED", "GBP", "SL", "P6ACC"))
        Assert.Equal("Trade", strDesc)
        ' An account that has no row gives 0.
        Assert.Equal(0.0, clsTaltavelLookups.GetAccountListPrice(strDesc, Logon(), "P6PRICED", "GBP", "SL", "P6NOACC"))
        Exec("DELETE FROM DSDBA.ACCOUNT_ITEMS WHERE ACCOUNT = 'P6ACC'")
        ' P6PRICED gets an open-ended account price of 7 (EFFECTIVE_TO is NULL). P6AI2 gets 5 for
        ' 2020 to 2099 and 9 for 2021 to 2022.
        Exec("INSERT INTO DSDBA.ACCOUNT_ITEMS (LEDGER, ACCOUNT, ITEM_ID, ITEM_PRICE, EFFECTIVE_FROM, EFFECTIVE_TO) VALUES ('SL', 'P6ACC', 'P6PRICED', 7, '2020-01-01', NULL), " &
             "('SL', 'P6ACC', 'P6AI2', 5, '2020-01-01', '2099-12-31'), ('SL', 'P6ACC', 'P6AI2', 9, '2021-01-01', '2022-12-31')")
        ' The account price of 7 wins over the list price of 8 for the same item, and the
        ' description is set to "AI".
        Assert.Equal(7.0, clsTaltavelLookups.GetItemPrice(strDesc, Logon(), "P6PRICED", "SA", 0, "GBP", "SL", "P6ACC"))
        Assert.Equal("AI", strDesc)
        ' Only the 5 row's range reaches past 2022, and 5 is the value expected.
        Assert.Equal(5.0, clsTaltavelLookups.GetItemPrice(strDesc, Logon(), "P6AI2", "SA", 0, "GBP", "SL", "P6ACC"))
    End Sub

    ' A stock line is checked against its sub-location's stock (a plain slip: it was read as a batch).
    <Fact> Public Sub ResultingBalanceUsesTheSubLocationStock()
        Exec("DELETE FROM DSDBA.STOCK_BALANCE WHERE ITEM_ID = 'P6STK'")
        ' Stock is held only at the sub-location P6SHELF, not at P6MAIN.
        Exec("INSERT INTO DSDBA.STOCK_BALANCE (COMPANY, ITEM_ID, STOCK_LOCATION, QUANTITY) VALUES (@p0, 'P6STK', 'P6SHELF', 5)", Company)
        Dim dt As New DataTable
        ' Columns added without a type are String columns, so the quantity 4 is stored as the text
        ' "4".
        For Each c In {"ITEM", "QTY", "LOC", "SUBLOC"} : dt.Columns.Add(c) : Next
        dt.Rows.Add("P6STK", 4, "P6MAIN", "P6SHELF")
        ' Issuing 4 against the 5 held at P6SHELF is allowed, which shows the check reads the
        ' SUBLOC column. P6MAIN alone has no balance row.
        Assert.True(clsTaltavelLookups.AreResultingBalancesAllowed(Logon(), "IS", "N", dt))
        Assert.True(clsTaltavelLookups.AreResultingBalancesAllowed(Logon(), "GR", "N", dt))
    End Sub

    ' Fixed code mappings.
    <Fact> Public Sub CodeAndNameMappings()
        ' The same name maps to AO with True and to A with False, matching the order and non-order
        ' header statuses used in the tests above.
        Assert.Equal("AO", clsTaltavelLookups.GetStatusCodeFromName("Authorised", True))
        Assert.Equal("A", clsTaltavelLookups.GetStatusCodeFromName("Authorised", False))
        Assert.Equal(-2, clsTaltavelLookups.GetSuppStatusCode("Listed"))
        Assert.True(clsTaltavelLookups.UsergroupIsSuperUser("MAN"))
        Assert.False(clsTaltavelLookups.UsergroupIsSuperUser("SALES"))
    End Sub

    ' Logon: versions, user and the group's single company; a super-user group sees every company.
    <Fact> Public Sub TaltavelDataForALogon()
        ' DB_VERSION is emptied so that the single row inserted here is the one read back.
        Exec("DELETE FROM DSDBA.DB_VERSION")
        Exec("INSERT INTO DSDBA.DB_VERSION (VERSION, PX_VERSION, ACC_SYSTEM) VALUES (2100, 471, 'Standalone')")
        Exec("DELETE FROM DSDBA.USERS WHERE USERID IN ('P6USER', 'P6BOSS')")
        Exec("INSERT INTO DSDBA.USERS (USERID, TITLE, USER_GROUP, EMAIL_ADDRESS) VALUES ('P6USER', 'Pat Six', 'P6GRP', 'pat@example.test'), ('P6BOSS', 'Boss', 'MAN', '')")
        Exec("DELETE FROM DSDBA.USERGROUP_COMPANIES WHERE USER_GROUP = 'P6GRP'")
        Exec("INSERT INTO DSDBA.USERGROUP_COMPANIES (USER_GROUP, COMPANY) VALUES ('P6GRP', @p0)", Company)
        Exec("DELETE FROM DSDBA.COMPANIES WHERE COMPANY IN (@p0, 'P6C2')", Company)
        Exec("INSERT INTO DSDBA.COMPANIES (COMPANY, NAME, HOME_CURRENCY) VALUES (@p0, 'Test Company', 'GBP'), ('P6C2', 'Other', 'EUR')", Company)
        Using cn As New SqlConnection(ConnectString())
            ' The connection is opened here and passed in already open. The Using block disposes
            ' of it after all three lookups.
            cn.Open()
            Dim d = clsTaltavelLookups.GetTaltavelData(cn, "P6USER", False, "", False, False)
            Assert.Equal(CShort(2100), d.Version)
            Assert.Equal(CShort(471), d.PXversion)
            Assert.Equal("Standalone", d.AccSystem)
            Assert.True(d.UserInTable)
            Assert.Equal("P6GRP", d.UserGroupName)
            ' P6GRP is linked to one company, so the count is 1 and that company's code and home
            ' currency are taken.
            Assert.Equal(1, d.UserGroupCompanyCount)
            Assert.Equal(Company, d.CompanyCode)
            Assert.Equal("GBP", d.HomeCurrency)
            ' MAN is the super-user group. With Company and P6C2 both present in COMPANIES, it
            ' must see at least two companies, without any USERGROUP_COMPANIES rows.
            Assert.True(clsTaltavelLookups.GetTaltavelData(cn, "P6BOSS", False, "", False, False).UserGroupCompanyCount >= 2)
            Assert.False(clsTaltavelLookups.GetTaltavelData(cn, "P6NOBODY", True, ConnectString(), False, False).UserInTable)
        End Using
        Assert.True(clsTaltavelLookups.TestTaltavelConnection(ConnectString(), ""))
        ' Port 1 on the local host has nothing listening. Together with the 2-second timeout, the
        ' failure comes back quickly as False rather than as an exception.
        Assert.False(clsTaltavelLookups.TestTaltavelConnection("Data Source=127.0.0.1,1;Initial Catalog=x;User Id=sa;Password=x;Connect Timeout=2", ""))
    End Sub

    ' The average-price procedure's results come back through the ByRef arguments.
    <Fact> Public Sub AveragePriceIsReadBack()
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P6AP'", Company)
        ' The item starts with 10 units at an average of 2.
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, AVERAGE_PRICE, TOTAL_STOCK) VALUES (@p0, 'P6AP', 2, 10)", Company)
        Dim avp As Double = 0, cos As Double = 0
        ' Adding 10 units at 4 gives (10×2 + 10×4) / 20 = 3. Reading the arguments the other way
        ' round, 4 units at 10, would give about 4.29.
        Assert.True(CBool(clsTaltavelSPs.UpdateAveragePrice(Logon(), False, "P6AP", 10, 4, avp, cos)))
        ' The value is rounded to four places so floating-point noise from the division does not
        ' fail the comparison.
        Assert.Equal(3.0, Math.Round(avp, 4))
    End Sub

    ' Closing an order marks header and lines despatched; a new document date is stored, on a German client too.
    <Fact> Public Sub CloseOrderAndChangeItsDate()
        Doc("P6PO1", "PO", "AO")
        Line("P6PO1", "P6ITEM", 1, 3)
        Dim dl = Logon()
        ' The order starts as AO with one line. Closing it must set both the header and the line
        ' to D.
        Assert.True(clsTaltavelUpdates.CloseOrder(dl, "P6PO1"))
        Assert.Equal("D", CStr(Scalar("SELECT STATUS FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P6PO1'")).Trim)
        Assert.Equal("D", CStr(Scalar("SELECT STATUS FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P6PO1'")).Trim)
        Assert.True(clsTaltavelUpdates.UpdateDocumentDate(dl, "P6PO1", New Date(2026, 4, 2)))
        Assert.Equal(New Date(2026, 4, 2), CDate(Scalar("SELECT DOCUMENT_DATE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P6PO1'")).Date)
        ' Under the German culture, a date turned into text the local way would not read back as
        ' 20 March. The assertion after the Finally block checks the stored value.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.True(clsTaltavelUpdates.UpdateDocumentDate(dl, "P6PO1", New Date(2026, 3, 20)))
        Finally
            ' Restoring the culture in a Finally block keeps later tests from running German even
            ' when the assertion fails.
            UseBritishCulture()
        End Try
        Assert.Equal(New Date(2026, 3, 20), CDate(Scalar("SELECT DOCUMENT_DATE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P6PO1'")).Date)
        ' An unknown document gives False rather than throwing.
        Assert.False(clsTaltavelUpdates.CloseOrder(dl, "P6NONE"))
    End Sub

    ' Six reference headings for a label; only the chosen address stays default.
    <Fact> Public Sub DefaultReferencesAndDefaultAddress()
        Dim dl = Logon()
        ' The label's rows are removed first, so the count of 6 reflects this call alone.
        Exec("DELETE FROM DSDBA.TEXT_FIELDS WHERE DOCUMENT_LABEL = 'P6L'")
        clsTaltavelUpdates.AddDefaultReferences(dl, "P6L")
        Assert.Equal(6, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.TEXT_FIELDS WHERE DOCUMENT_LABEL = 'P6L' AND FIELD_NAME LIKE 'REFERENCE_%'")))
        Exec("DELETE FROM DSDBA.ADDRESSES WHERE ACCOUNT = 'P6ADR'")
        For i As Integer = 1 To 2
            ' Both addresses start as default, with sequence numbers 1 and 2.
            Exec("INSERT INTO DSDBA.ADDRESSES (COMPANY, LEDGER, ACCOUNT, ADDRESS_TYPE, SUB_TYPE, DEFAULT_ADDRESS, SEQNO) VALUES (@p0, 'SL', 'P6ADR', 'A', 'D', 'Y', @p1)", Company, i)
        Next
        ' Every other address of the same ledger, account, type and sub-type is cleared. The one
        ' whose sequence number is passed, here 2, keeps Y.
        clsTaltavelUpdates.SetOtherAddressesAsNonDefault(dl, "SL", "P6ADR", "A", "D", 2)
        Assert.Equal("N", CStr(Scalar("SELECT DEFAULT_ADDRESS FROM DSDBA.ADDRESSES WHERE ACCOUNT = 'P6ADR' AND SEQNO = 1")))
        Assert.Equal("Y", CStr(Scalar("SELECT DEFAULT_ADDRESS FROM DSDBA.ADDRESSES WHERE ACCOUNT = 'P6ADR' AND SEQNO = 2")))
    End Sub

End Class
