' Documents: each job run as a calling program runs it against the SQL Server stand-in, and the
' rules they rest on (validation codes 1710/1720, a duplicate reference, a missing template).

Public Class DocumentTests

    ''' <summary>
    ''' xUnit creates a new class instance for each test, so changes a test makes to dl, such as
    ''' UserName, do not carry into the next test.
    ''' </summary>
    Private ReadOnly dl As clsDatabaseLogon = Logon()

    Private Sub DocType(type As String, moduleCode As String)
        ' The type row is added only when missing, with its description set to the type code, so
        ' several tests can share one document type.
        If CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOC_TYPES WHERE DOCUMENT_TYPE = @p0", type)) = 0 Then
            Exec("INSERT INTO DSDBA.DOC_TYPES (DOCUMENT_TYPE, MODULE, DESCRIPTION) VALUES (@p0, @p1, @p0)", type, moduleCode)
        End If
    End Sub

    ' A template "P4T" for purchase orders with its number range 100-999, the period, the VAT ledger and
    ' the supplier account P4SUP on ledger P4L that Insert and PopulateAccountAddress read.
    Private Function MakeTemplate(Optional seq As Integer = 0) As Integer
        ' Purchase orders are tied to module PU here; AuthoriseAndUnauthorise relies on the same
        ' pairing to find the nominal mask.
        DocType("PO", "PU")
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P4T'", Company)
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE, GOODS_OR_SERVICE, COMMITMENTS, POST_VALUES, DEPARTMENT) VALUES (@p0, 'PO', 'Purchase Order', 'P4T', 'T', 'G', 'N', 'N', 'D1')", Company)
        Exec("DELETE FROM DSDBA.DOCUMENT_RANGES WHERE DOCUMENT_LABEL = 'P4T'")
        ' seq is the last number used in the 100-999 range. 0 makes the first document P4T100, 199
        ' makes the next one P4T200, and 999 leaves no number free.
        Exec("INSERT INTO DSDBA.DOCUMENT_RANGES (DOCUMENT_LABEL, DOCUMENT_NO_SEQ, START_RANGE, END_RANGE) VALUES ('P4T', @p0, 100, 999)", seq)
        Exec("DELETE FROM DSDBA.PERIOD WHERE YEARCODE = 'P4'")
        ' The period ends a year from today, so today's document date falls inside it.
        Exec("INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANY) VALUES ('P4', '01', @p0, @p1)", Date.Today.AddYears(1), Company)
        ' A VAT ledger (type X) is added only if none exists, so one already set up is not
        ' duplicated.
        If CInt(Scalar("SELECT COUNT(*) FROM DSDBA.LEDGERS WHERE LEDGER_TYPE = 'X'")) = 0 Then
            Exec("INSERT INTO DSDBA.LEDGERS (LEDGER, LEDGER_TYPE, TITLE, COMPANY) VALUES ('P4VX', 'X', 'VAT', @p0)", Company)
        End If
        Exec("DELETE FROM DSDBA.LEDGERS WHERE LEDGER = 'P4L'")
        ' Ledger P4L carries nominal '4000', which CreateFromTemplate_InsertsNumberedHeader
        ' expects to see copied onto the new header.
        Exec("INSERT INTO DSDBA.LEDGERS (LEDGER, LEDGER_TYPE, TITLE, NOMINAL, COMPANY) VALUES ('P4L', 'P', 'Purchases', '4000', @p0)", Company)
        Exec("DELETE FROM DSDBA.ACCOUNTS WHERE LEDGER = 'P4L' AND ACCOUNT = 'P4SUP'")
        Exec("INSERT INTO DSDBA.ACCOUNTS (COMPANY, LEDGER, ACCOUNT, ADDRESSNAME, ADDRESS1, POSTTOWN, POSTCODE1, POSTCODE2, TITLE) VALUES (@p0, 'P4L', 'P4SUP', 'Supplier Ltd', '1 Mill Lane', 'Leeds', 'LS1', '1AA', 'Supplier Ltd')", Company)
        ' Lines are deleted before headers, and every P4T document goes, so tests that count P4T%
        ' documents start from none.
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO LIKE 'P4T%'")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO LIKE 'P4T%'")
        ' The prototype number is read back after the insert rather than chosen here, so tests
        ' compare against whatever key the table assigns.
        Return CInt(Scalar("SELECT PROTOTYPE_NO FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P4T'", Company))
    End Function

    ' A stored document header and its lines, written as the tables hold them.
    Private Sub MakeDoc(no As String, type As String, Optional status As String = "UA", Optional parent As String = Nothing,
                        Optional reference As String = Nothing)
        ' Lines go first, then the header, so the document is rebuilt from nothing each time.
        ' MakeLine itself deletes nothing, so lines should follow a fresh MakeDoc.
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @p0", no)
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @p0", no)
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, DOCUMENT_DATE, PROTOTYPE_NO, DOCUMENT_TITLE, STATUS, CREATED_DATE, CREATOR, LEDGER, ACCOUNT, ACCOUNT_TITLE, ADDRESS_NAME, ADDRESS1, POST_TOWN, PARENT_DOCUMENT_NO, REFERENCE, REFERENCE_1, STOCK_LOCATION, STOCK_SUBLOCATION, TRANSF_FROM_LOC, TRANSF_FROM_SUBLOC, DOCUMENT_CURRENCY, GOODS_OR_SERVICE, COMMITMENTS) " &
             "VALUES (@p0, @p1, @p2, @p3, 1, 'Test', @p4, @p3, 'tester', 'P4L', 'P4SUP', 'Supplier Ltd', 'Supplier Ltd', '1 Mill Lane', 'Leeds', @p5, @p6, @p7, 'L1', 'L1A', 'L1', 'L1B', 'GBP', 'G', 'N')",
             Company, no, type, Date.Today, status, parent, reference, "R1-" & no)
    End Sub

    Private Sub MakeLine(no As String, item As String, seq As Integer, qty As Double, price As Double,
                         Optional tax As String = "S", Optional rate As Double = 20, Optional status As String = "B",
                         Optional lineNo As Integer = 1, Optional parent As String = Nothing)
        ' Net value is qty × price and VAT is that times rate / 100, rounded to 2 places: 2 × 10
        ' at 20 gives net 20 and VAT 4.00. DELIVERED_QUANTITY is set equal to the quantity, and
        ' the item id doubles as the description.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, DESCRIPTION, STATUS, QUANTITY, PRICE, ORIGINAL_NET_PRICE, HOME_NET_VALUE, DOCUMENT_NET_VALUE, VAT_VALUE, DOCUMENT_VAT_VALUE, TAX_CODE, TAX_RATE, UOM_CODE, LINE_NO, STOCK_SUBLOCATION, TRANSF_FROM_SUBLOC, DELIVERED_QUANTITY, PARENT_DOCUMENT_NO) " &
             "VALUES (@p0, @p1, @p2, @p3, @p2, @p4, @p5, @p6, @p6, @p7, @p7, @p8, @p8, @p9, @p10, 'EA', @p11, 'L1A', 'L1B', @p5, @p12)",
             Company, no, item, seq, status, qty, price, qty * price, Math.Round(qty * price * rate / 100, 2), tax, rate, lineNo, parent)
    End Sub

    ' Stock item P4STK at average price 2, with no transactions for the document and no period balances.
    Private Sub FreshStockItem(no As String)
        ' The item is rebuilt at average price 2 and its old transactions and balances removed, so
        ' the quantities and prices checked after each posting come from that posting alone.
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P4STK'", Company)
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STOCK_ITEM, BATCH_TRACKING, AVERAGE_PRICE, COST_OF_SALES) VALUES (@p0, 'P4STK', 'Y', 'N', 2, 2)", Company)
        Exec("DELETE FROM DSDBA.STOCK_TRANSACTIONS WHERE DOCUMENT_NO = @p0", no)
        Exec("DELETE FROM DSDBA.STOCK_PERIOD_BAL WHERE COMPANY = @p0 AND ITEM_ID = 'P4STK'", Company)
    End Sub

    Private Function Loaded(no As String) As clsDocument
        ' Loads a stored document the way a caller would, and fails the test with the class's own
        ' ErrorMessage if the load returns False.
        Dim d As New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        d.Company = Company
        d.DocumentNumber = no
        Assert.True(d.LoadFromDatabase(False, ""), d.ErrorMessage)
        Return d
    End Function

    <Fact>
    Public Sub CreateFromTemplate_InsertsNumberedHeader()
        Dim proto = MakeTemplate(0)
        Dim d As New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        d.CreateUser = "tester"
        ' -1 and the label "P4T" make CreateNew work from the template with that label; ReturnCode
        ' 1000 is the value this test accepts both after CreateNew and after a successful Insert.
        d.CreateNew(False, -1, "P4T")
        Assert.Equal(1000, CInt(d.ReturnCode))
        d.DocumentDate = Date.Today
        d.Ledger = "P4L"
        d.Account = "P4SUP"
        ' PopulateAccountAddress is called after Ledger and Account are set, since it fills the
        ' address from that account row (ADDRESS1 is checked below).
        d.PopulateAccountAddress()
        d.DocumentReference = "REF-J1"
        d.Insert()

        Assert.True(d.ImportStatus = "OK", d.ReturnCode & " " & d.ErrorMessage)
        Assert.Equal(1000, CInt(d.ReturnCode))
        ' With the range at seq 0 the number taken is 100, joined to the label as "P4T100"; the
        ' range row then stores 100 as its last used number.
        Assert.Equal("P4T100", d.DocumentNumber)
        Dim row = Table("SELECT * FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4T100'").Rows(0)
        Assert.Equal(proto, CInt(row("PROTOTYPE_NO")))
        Assert.Equal("P4SUP", row("ACCOUNT"))
        Assert.Equal("1 Mill Lane", row("ADDRESS1"))
        Assert.Equal("4000", row("NOMINAL"))
        ' A new purchase order is saved with status 'UO'.
        Assert.Equal("UO", row("STATUS"))
        Assert.Equal(100, CInt(Scalar("SELECT DOCUMENT_NO_SEQ FROM DSDBA.DOCUMENT_RANGES WHERE DOCUMENT_LABEL = 'P4T'")))
    End Sub

    <Fact>
    Public Sub MissingTemplate_Fails1010_AndFullRange_SavesNothing()
        ' seq 999 equals the end of the range, which the second half of this test uses.
        MakeTemplate(999)
        MakeDoc("P4D1", "PO", "UO")
        Dim d As New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        d.DocumentNumber = "P4D1"
        ' An unknown template label fails with code 1010 and does not touch the existing document
        ' loaded under the same number.
        d.CreateNew(False, -1, "NOPE")
        Assert.Equal("Failed", d.ImportStatus)
        Assert.Equal(1010, CInt(d.ReturnCode))
        ' The existing document of that number is kept when the call fails.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D1'")))

        ' Range 100-999 already at 999: no number, nothing saved (not "P4T-1").
        d = New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        d.CreateUser = "tester"
        d.CreateNew(False, -1, "P4T")
        d.DocumentDate = Date.Today
        d.Account = "P4SUP"
        d.Insert()
        ' The range being full stops Insert with code 1110, and nothing is saved under a wrong
        ' number such as P4T-1.
        Assert.Equal("Failed", d.ImportStatus)
        Assert.Equal(1110, CInt(d.ReturnCode))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO LIKE 'P4T%'")))
        ' The last-used number stays at 999, so a failed save does not move the range.
        Assert.Equal(999, CInt(Scalar("SELECT DOCUMENT_NO_SEQ FROM DSDBA.DOCUMENT_RANGES WHERE DOCUMENT_LABEL = 'P4T'")))
    End Sub

    <Fact>
    Public Sub InvalidType_Fails1990_AndReleasesConnection()
        ' A pool of one connection: a second save can open only if the first failed save gave its connection back.
        Dim one = Logon()
        ' Connect Timeout=3 bounds the wait for a pooled connection: if the first failed save kept
        ' its only connection open, the second open would time out after about 3 seconds instead
        ' of hanging.
        one.ConnectString &= "Max Pool Size=1;Connect Timeout=3;"
        For i = 1 To 2
            Dim d As New clsDocument(Nothing, "")
            d.DatabaseLogon = one
            ' Type "XX" has no DOC_TYPES row, and each of the two saves must fail with the same
            ' code 1990.
            d.DocumentType = "XX"
            d.Insert()
            Assert.Equal(1990, CInt(d.ReturnCode))
        Next
    End Sub

    <Fact>
    Public Sub ExistsAndDuplicateReference()
        MakeDoc("P4D2", "PO", "UO", reference:="DUP-1")
        Dim d As New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        Assert.True(d.AlreadyExists("P4D2"))
        Assert.False(d.AlreadyExists("P4NONE"))

        d.Ledger = "P4L"
        d.Account = "P4SUP"
        d.DocumentType = "PO"
        ' Same ledger, account, type and reference as P4D2, so both duplicate checks report a
        ' match.
        d.DocumentReference = "DUP-1"
        Assert.True(d.WouldBeDuplicate())
        Assert.True(d.WouldBeDuplicateAtF123())
        ' A document set to status 'ZZ' (the status SetAsCancelled writes in CancelDocument) no
        ' longer counts as a duplicate.
        Exec("UPDATE DSDBA.DOCUMENTS SET STATUS = 'ZZ' WHERE DOCUMENT_NO = 'P4D2'")
        Assert.False(d.WouldBeDuplicate())

        Exec("DELETE FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @p0 AND ITEM_TYPE = 'P4G'", Company)
        ' A GENERIC_ITEMS row for the company is present, so GetUsingDK is expected to return
        ' True.
        Exec("INSERT INTO DSDBA.GENERIC_ITEMS (COMPANY, ITEM_TYPE) VALUES (@p0, 'P4G')", Company)
        Assert.True(d.GetUsingDK())
    End Sub

    <Fact>
    Public Sub LoadDocumentWithLines()
        MakeDoc("P4D3", "PO", "UO")
        MakeLine("P4D3", "ITEMA", 0, 2, 10, lineNo:=1)
        MakeLine("P4D3", "ITEMB", 0, 1, 5, lineNo:=2)
        Exec("DELETE FROM DSDBA.DOC_STATUS WHERE STATUS = 'UO'")
        ' The DOC_STATUS row supplies the name DocStatusName returns for 'UO'.
        Exec("INSERT INTO DSDBA.DOC_STATUS (STATUS, DESCRIPTION) VALUES ('UO', 'Unauthorised Order')")

        Dim d = Loaded("P4D3")
        Assert.Equal("PO", d.DocumentType)
        Assert.Equal("Unauthorised Order", d.DocStatusName)
        Assert.True(d.LoadItemsFromDatabase(False, False, True), d.ErrorMessage)
        ' DocumentItem is 1-based and follows LINE_NO: item 2 is ITEMB.
        Assert.Equal(2, CInt(d.ItemCount()))
        Assert.Equal("ITEMB", d.DocumentItem(2).ItemID)
        Assert.Equal("Ordered", d.DocumentItem(1).StatusName)
        ' The line's VAT comes straight from the stored value: 2 × 10 × 20 / 100 = 4.0.
        Assert.Equal(4.0, d.DocumentItem(1).VatValue)
        Assert.Equal(0, CInt(d.GetItemSequence("ITEMB")))
        ' GetAddress joins address name, first line and town with vbNewLine, leaving out the empty
        ' parts.
        Assert.Equal("Supplier Ltd" & vbNewLine & "1 Mill Lane" & vbNewLine & "Leeds", d.GetAddress())
    End Sub

    <Fact>
    Public Sub HeaderTotalsFromLines_ForcedVATCountsOnce()
        MakeDoc("P4D4", "PO", "UO")
        MakeLine("P4D4", "ITEMA", 0, 2, 10, lineNo:=1)
        MakeLine("P4D4", "ITEMB", 0, 3, 10, lineNo:=2)
        ' Another company's document of the same number does not count.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, HOME_NET_VALUE, VAT_VALUE, TAX_CODE, TAX_RATE) VALUES ('P4X', 'P4D4', 'ITEMA', 0, 1, 100, 20, 'S', 20)")
        Exec("DELETE FROM DSDBA.VAT_NOMINALS WHERE TAX_CODE = 'S' AND INPUTS = 'Y'")
        ' A VAT nominal and a rate of 20 for code 'S' are set up for UpdateHeaderFromItems to
        ' find.
        Exec("INSERT INTO DSDBA.VAT_NOMINALS (TAX_CODE, INPUTS, NOMINAL, COMPANY) VALUES ('S', 'Y', '2200', @p0)", Company)
        Exec("DELETE FROM DSDBA.VAT_RATES WHERE TAX_CODE = 'S'")
        Exec("INSERT INTO DSDBA.VAT_RATES (TAX_CODE, TAX_RATE, EFFECTIVE_FROM) VALUES ('S', 20, '2000-01-01')")

        Dim d = Loaded("P4D4")
        d.UpdateHeaderFromItems()
        Dim row = Table("SELECT * FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D4'").Rows(0)
        Assert.Equal("S", row("VAT_CODE_RATE1"))
        ' The totals come from the two lines only: net 20 + 30 = 50 and VAT 4 + 6 = 10, all on
        ' rate code 'S'.
        Assert.Equal(10.0, CDbl(row("VAT_TOTAL_RATE1")))
        Assert.Equal(50.0, CDbl(row("HOME_NET_VALUE")))

        ' A header's forced VAT total and a forced figure from the caller: the caller's figure wins, not both.
        d.VATForcedTotal = 9.5
        d.UpdateHeaderFromItems(9.99)
        ' The caller's figure 9.99 replaces the header's 9.5 rather than being added to it, so the
        ' stored total is 9.99, not 19.49; the last argument compares to two decimal places.
        Assert.Equal(9.99, CDbl(Scalar("SELECT VAT_TOTAL_RATE1 FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D4'")), 2)
    End Sub

    <Fact>
    Public Sub Validate_Codes1710And1720()
        Dim d As New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        d.DocumentType = "SO"
        ' An SO with nothing else set passes Validate.
        Assert.True(d.Validate())

        d.DocumentType = "GR"
        d.ParentDocumentNumber = "P4PARENT"
        d.Location = "L1"
        d.SubLocation = "L1A"
        ' A GR with a parent document and a location and sublocation fails with code 1710.
        Assert.False(d.Validate())
        Assert.Equal(1710, CInt(d.ReturnCode))

        d.ParentDocumentNumber = ""
        d.SubLocation = ""
        ' With no parent and no sublocation, the same GR fails with code 1720 instead, and
        ' ImportStatus turns to "Failed" too.
        Assert.False(d.Validate())
        Assert.Equal(1720, CInt(d.ReturnCode))
        Assert.Equal("Failed", d.ImportStatus)
    End Sub

    <Fact>
    Public Sub OrphanDeliveryLineFromParentOrder()
        ' The goods note of the second half is removed first, so the first AddOrphanOrderItems
        ' call sees no note already carrying the delivery line.
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4DS6'")
        MakeDoc("P4O6", "SO", "AO")
        MakeLine("P4O6", "CDELIVERY", 0, 1, 7.5, lineNo:=1)
        MakeLine("P4O6", "WIDGET", 0, 4, 2, lineNo:=2)
        Dim d As New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        ' AddItem(1) creates the first line, so an orphan line added after it becomes item 2.
        d.AddItem(1)

        ' Only the CDELIVERY line of the order is added, with its price 7.5 and unit 'EA'; WIDGET
        ' is not, which the count of 2 confirms.
        Assert.True(d.AddOrphanOrderItems(1, "P4O6"))
        Assert.Equal(2, CInt(d.ItemCount()))
        Assert.Equal("CDELIVERY", d.DocumentItem(2).ItemID)
        Assert.Equal(7.5, d.DocumentItem(2).Price)
        Assert.Equal("EA", d.DocumentItem(2).UoMCode)

        ' Once a live goods note of the same order (same REFERENCE_1) carries the delivery line, it is not added again.
        MakeDoc("P4DS6", "DS", "UA", parent:="P4O6")
        ' MakeDoc gives the note REFERENCE_1 'R1-P4DS6'; it is changed to the order's 'R1-P4O6' so
        ' the two match.
        Exec("UPDATE DSDBA.DOCUMENTS SET REFERENCE_1 = 'R1-P4O6' WHERE DOCUMENT_NO = 'P4DS6'")
        MakeLine("P4DS6", "CDELIVERY", 0, 1, 7.5)
        d = New clsDocument(Nothing, "")
        d.DatabaseLogon = dl
        d.AddItem(1)
        Assert.True(d.AddOrphanOrderItems(1, "P4O6"))
        ' The count stays 1 because the live note already carries CDELIVERY for this order.
        Assert.Equal(1, CInt(d.ItemCount()))
    End Sub

    <Fact>
    Public Sub AuthoriseAndUnauthorise()
        DocType("PO", "PU")
        MakeDoc("P4D7", "PO", "UO")
        MakeLine("P4D7", "ITEMA", 0, 1, 10)
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'ITEMA'", Company)
        ' The MODULE_ITEMS nominal mask '5000' for ITEMA in module PU is what authorising writes
        ' onto the line's NOMINAL.
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, NOMINAL_MASK) VALUES (@p0, 'ITEMA', 'PU', '5000')", Company)
        ' The logon user becomes the AUTHORISOR written below. dl is this test's own instance, so
        ' the change does not reach other tests.
        dl.UserName = "sa"

        Dim d = Loaded("P4D7")
        Assert.True(d.AuthoriseDocument(), d.ErrorMessage)
        Dim row = Table("SELECT STATUS, AUTHORISOR, MATCHED FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D7'").Rows(0)
        Assert.Equal("AO", row("STATUS"))
        Assert.Equal("sa", row("AUTHORISOR"))
        Assert.Equal("5000", Scalar("SELECT NOMINAL FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P4D7'"))

        Assert.True(d.UnAuthoriseDocument())
        ' Unauthorising returns the status to 'UO' and clears AUTHORISOR to NULL.
        Assert.Equal("UO", Scalar("SELECT STATUS FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D7'"))
        Assert.True(IsDBNull(Scalar("SELECT AUTHORISOR FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D7'")))
    End Sub

    <Fact>
    Public Sub TransferPostsIssueAndReceipt()
        DocType("TF", "ST")
        MakeTemplate()
        MakeDoc("P4TF8", "TF", "UA")
        ' 5 units on a transfer whose header moves stock from sublocation L1B to L1A.
        MakeLine("P4TF8", "P4STK", 0, 5, 2)
        FreshStockItem("P4TF8")

        Dim d = Loaded("P4TF8")
        Assert.True(d.CreateStockTransactions(), d.ErrorMessage)
        ' Ordering by QUANTITY puts the issue (-5) before the receipt (+5).
        Dim rows = Table("SELECT TRANSACTION_TYPE, STOCK_LOCATION, QUANTITY FROM DSDBA.STOCK_TRANSACTIONS WHERE DOCUMENT_NO = 'P4TF8' ORDER BY QUANTITY").Rows
        Assert.Equal(2, rows.Count)
        Assert.Equal("IS", rows(0)("TRANSACTION_TYPE"))
        Assert.Equal("L1B", rows(0)("STOCK_LOCATION"))
        Assert.Equal(-5.0, CDbl(rows(0)("QUANTITY")))
        Assert.Equal("RE", rows(1)("TRANSACTION_TYPE"))
        Assert.Equal(5.0, CDbl(rows(1)("QUANTITY")))
        ' The period balance of the receiving sublocation goes up by the quantity moved.
        Assert.Equal(5.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_PERIOD_BAL WHERE COMPANY = @p0 AND ITEM_ID = 'P4STK' AND STOCK_LOCATION = 'L1A'", Company)))
        ' And that of the source sublocation goes down by it.
        Assert.Equal(-5.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_PERIOD_BAL WHERE COMPANY = @p0 AND ITEM_ID = 'P4STK' AND STOCK_LOCATION = 'L1B'", Company)))
    End Sub

    <Fact>
    Public Sub StocktakePostsCountedMinusRecorded()
        DocType("ST", "ST")
        MakeTemplate()
        MakeDoc("P4ST8", "ST", "UA")
        MakeLine("P4ST8", "P4STK", 0, 10, 2)
        ' Recorded 10 but counted 8, so one issue of 8 − 10 = −2 is posted at L1A.
        Exec("UPDATE DSDBA.DOCUMENT_ITEMS SET STOCKTAKE_QUANTITY = 8 WHERE DOCUMENT_NO = 'P4ST8'")
        FreshStockItem("P4ST8")

        Assert.True(Loaded("P4ST8").CreateStockTransactions())
        Dim rows = Table("SELECT TRANSACTION_TYPE, STOCK_LOCATION, QUANTITY FROM DSDBA.STOCK_TRANSACTIONS WHERE DOCUMENT_NO = 'P4ST8'").Rows
        Assert.Equal(1, rows.Count)
        Assert.Equal("IS", rows(0)("TRANSACTION_TYPE"))
        Assert.Equal("L1A", rows(0)("STOCK_LOCATION"))
        Assert.Equal(-2.0, CDbl(rows(0)("QUANTITY")))
        ' The period balance moves by the difference too, not by the recorded quantity.
        Assert.Equal(-2.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_PERIOD_BAL WHERE COMPANY = @p0 AND ITEM_ID = 'P4STK' AND STOCK_LOCATION = 'L1A'", Company)))
    End Sub

    <Fact>
    Public Sub CustomerReturnPutsStockBack()
        DocType("CR", "ST")
        MakeTemplate()
        MakeDoc("P4CR8", "CR", "UA")
        MakeLine("P4CR8", "P4STK", 0, 3, 10)
        If CInt(Scalar("SELECT COUNT(*) FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = @p0", Company)) = 0 Then
            Exec("INSERT INTO DSDBA.SYSTEM_SETTINGS (COMPANY) VALUES (@p0)", Company)
        End If
        ' The return-to-stock setting is switched on, adding the settings row first if the company
        ' has none.
        Exec("UPDATE DSDBA.SYSTEM_SETTINGS SET CUSTOMER_RETURN_TO_STOCK = 'Y' WHERE COMPANY = @p0", Company)
        FreshStockItem("P4CR8")

        ' The 3 returned go back into stock; the average price stays, not the sale price 10.
        Assert.True(Loaded("P4CR8").CreateStockTransactions())
        Assert.Equal(3.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_TRANSACTIONS WHERE DOCUMENT_NO = 'P4CR8'")))
        Assert.Equal(3.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_PERIOD_BAL WHERE COMPANY = @p0 AND ITEM_ID = 'P4STK' AND STOCK_LOCATION = 'L1A'", Company)))
        ' Average price stays 2: the 3 units come back at cost, so the sale price of 10 on the
        ' line does not change it.
        Assert.Equal(2.0, CDbl(Scalar("SELECT AVERAGE_PRICE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P4STK'", Company)))
    End Sub

    <Fact>
    Public Sub CancelDocument()
        MakeDoc("P4D9", "PO", "AO")
        MakeLine("P4D9", "ITEMA", 0, 1, 10)
        ' The document starts authorised and posted, so the test can show cancelling clears the
        ' authorisor, accounting number and posted date.
        Exec("UPDATE DSDBA.DOCUMENTS SET AUTHORISOR = 'boss', AUTHORISED_DATE = @p0, ACCOUNTING_DOC_NUM = 'ACC9', POSTED_DATE = @p0 WHERE DOCUMENT_NO = 'P4D9'", Date.Today)
        dl.UserName = "canceller"
        Dim d = Loaded("P4D9")
        ' Cancelling sets 'ZZ' on the header and on its lines, and records the logon user as
        ' CANCELLED_BY.
        Assert.True(d.SetAsCancelled(False))
        Dim row = Table("SELECT STATUS, CANCELLED_BY, AUTHORISOR, ACCOUNTING_DOC_NUM, POSTED_DATE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D9'").Rows(0)
        Assert.Equal("ZZ", row("STATUS"))
        Assert.Equal("canceller", row("CANCELLED_BY"))
        Assert.True(row.IsNull("AUTHORISOR") AndAlso row.IsNull("ACCOUNTING_DOC_NUM") AndAlso row.IsNull("POSTED_DATE"))
        Assert.Equal("ZZ", Scalar("SELECT STATUS FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P4D9'"))
    End Sub

    <Fact>
    Public Sub RemoveZerosThenDelete()
        MakeDoc("P4D10", "PO", "UO")
        ' ITEMA has quantity 0, so RemoveZeros deletes it and leaves only ITEMB.
        MakeLine("P4D10", "ITEMA", 0, 0, 10, lineNo:=1)
        MakeLine("P4D10", "ITEMB", 0, 2, 10, lineNo:=2)
        Dim d = Loaded("P4D10")
        d.RemoveZeros()
        Assert.Equal("ITEMB", Scalar("SELECT ITEM_ID FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P4D10'"))
        ' Lines are deleted first, then the header with its own call; each step is checked on its
        ' own.
        Assert.True(d.DeleteDocumentItems())
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P4D10'")))
        Assert.True(d.DeleteSeafoodDocument(False, False), d.ErrorMessage)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D10'")))
    End Sub

    <Fact>
    Public Sub PurchaseOrderFiledInItemBuyersTray()
        MakeDoc("P4D11", "PO", "UO")
        MakeLine("P4D11", "P4BUY", 0, 1, 10)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P4BUY'", Company)
        ' With every line's item on buyer 42, the document goes to that buyer's tray 1.
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, BUYER) VALUES (@p0, 'P4BUY', 42)", Company)
        Exec("DELETE FROM DSDBA.BUYERS_DOCUMENTS WHERE DOCUMENT_NO = 'P4D11'")

        Dim d = Loaded("P4D11")
        Assert.True(d.AddDocToBuyersDocs())
        Assert.Equal("", d.ErrorMessage)
        Assert.Equal(1, CInt(Scalar("SELECT TRAY FROM DSDBA.BUYERS_DOCUMENTS WHERE DOCUMENT_NO = 'P4D11' AND BUYER = 42")))

        ' Items with different buyers: the document goes to the default buyer instead.
        MakeLine("P4D11", "P4BUY2", 0, 1, 10, lineNo:=2)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P4BUY2'", Company)
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, BUYER) VALUES (@p0, 'P4BUY2', 43)", Company)
        ' (a default buyer of our own only while this runs: other parts expect at most one)
        Exec("DELETE FROM DSDBA.EMPLOYEES WHERE SURNAME = 'P4Buyer'")
        ' A default buyer of our own is added only if none exists; an existing one is used as it
        ' is.
        If CInt(Scalar("SELECT COUNT(*) FROM DSDBA.EMPLOYEES WHERE DEFAULT_BUYER = 'Y'")) = 0 Then
            Exec("INSERT INTO DSDBA.EMPLOYEES (SURNAME, DEFAULT_BUYER) VALUES ('P4Buyer', 'Y')")
        End If
        Try
            Dim defaultBuyer = CInt(Scalar("SELECT EMPLOYEE_ID FROM DSDBA.EMPLOYEES WHERE DEFAULT_BUYER = 'Y'"))
            ' The first call's row is removed so the next Scalar can read only the row the second
            ' call writes.
            Exec("DELETE FROM DSDBA.BUYERS_DOCUMENTS WHERE DOCUMENT_NO = 'P4D11'")
            Assert.True(d.AddDocToBuyersDocs())
            Assert.Equal(defaultBuyer, CInt(Scalar("SELECT BUYER FROM DSDBA.BUYERS_DOCUMENTS WHERE DOCUMENT_NO = 'P4D11'")))
        Finally
            Exec("DELETE FROM DSDBA.EMPLOYEES WHERE SURNAME = 'P4Buyer'")
        End Try
    End Sub

    <Fact>
    Public Sub CopyDocument_NewNumberWithLines()
        Dim proto = MakeTemplate(199)
        MakeDoc("P4SRC12", "PO", "AO")
        Exec("UPDATE DSDBA.DOCUMENTS SET PROTOTYPE_NO = @p0 WHERE DOCUMENT_NO = 'P4SRC12'", proto)
        MakeLine("P4SRC12", "ITEMA", 0, 3, 4, lineNo:=1)
        Exec("DELETE FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES WHERE DOCUMENT_NO = 'P4SRC12'")
        Exec("INSERT INTO PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, ATTRIBUTE_CODE, ENTRY_CODE) VALUES (@p0, 'P4SRC12', 'ITEMA', 0, 'COL', 'RED')", Company)
        ' A fresh settings object is put into the shared global that CopyDocument uses.
        clsFenbeNixCommonGlobals.gcPXSS = New clsPXSystemSettings
        dl.UserName = "tester"

        ' A failing copy reports through message boxes: answer any that come up so the run cannot hang.
        Dim err As Short
        Dim newNo As String = ""
        CloseMessageBoxes(Sub() newNo = clsManageDocument.CopyDocument(dl, err, "P4SRC12", proto))

        ' The template's range is at 199, so the copy is numbered P4T200. err returns 1000 after a
        ' successful copy, the same code as after a successful Insert.
        Assert.Equal("P4T200", newNo)
        Assert.Equal(1000, CInt(err))
        Dim line = Table("SELECT * FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P4T200'").Rows(0)
        Assert.Equal("ITEMA", line("ITEM_ID"))
        ' The copied line keeps its net value, 3 × 4 = 12.
        Assert.Equal(12.0, CDbl(line("HOME_NET_VALUE")))
        Assert.Equal("P4SRC12", Scalar("SELECT COPIED_FROM_DOCUMENT_NO FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4T200'"))
        ' Line attributes are copied with the line, and the copy records its source in
        ' COPIED_FROM_DOCUMENT_NO.
        Assert.Equal("RED", Scalar("SELECT ENTRY_CODE FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES WHERE DOCUMENT_NO = 'P4T200'"))
    End Sub

    <Fact>
    Public Sub CopyDocument_DueDateKeepsItsGapFromTheNewDate()
        Dim proto = MakeTemplate(199)
        Exec("DELETE FROM DSDBA.POSTING_DOC_TYPES WHERE POSTING_DOC_TYPE = 'P4PO'")
        ' The POSTING_DOC_TYPES row points to this template (REF_NO is the prototype number as
        ' text, REF_TYPE 'P') while the copy runs.
        Exec("INSERT INTO DSDBA.POSTING_DOC_TYPES (POSTING_DOC_TYPE, REF_NO, REF_TYPE) VALUES ('P4PO', @p0, 'P')", CStr(proto))
        MakeDoc("P4SRC33", "PO", "AO")
        ' Dated ten days ago and due in twenty: the copy, dated today, is due in thirty.
        Exec("UPDATE DSDBA.DOCUMENTS SET PROTOTYPE_NO = @p0, DOCUMENT_DATE = @p1, DUE_DATE = @p2 WHERE DOCUMENT_NO = 'P4SRC33'",
             proto, Date.Today.AddDays(-10), Date.Today.AddDays(20))
        MakeLine("P4SRC33", "ITEMA", 0, 1, 4)
        clsFenbeNixCommonGlobals.gcPXSS = New clsPXSystemSettings
        dl.UserName = "tester"

        Dim err As Short
        Dim newNo As String = ""
        CloseMessageBoxes(Sub() newNo = clsManageDocument.CopyDocument(dl, err, "P4SRC33", proto))
        ' The row is removed right after the copy, before the asserts, so a failing assert does
        ' not leave it behind.
        Exec("DELETE FROM DSDBA.POSTING_DOC_TYPES WHERE POSTING_DOC_TYPE = 'P4PO'")

        Assert.Equal("P4T200", newNo)
        ' The source gap is 20 − (−10) = 30 days, so the copy dated today is due today + 30.
        Assert.Equal(Date.Today.AddDays(30), CDate(Scalar("SELECT DUE_DATE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4T200'")))
    End Sub

    <Fact>
    Public Sub CopyDocument_NoLines_StopsWithMessage()
        Dim proto = MakeTemplate(199)
        MakeDoc("P4SRC19", "PO", "AO")
        Exec("UPDATE DSDBA.DOCUMENTS SET PROTOTYPE_NO = @p0 WHERE DOCUMENT_NO = 'P4SRC19'", proto)
        clsFenbeNixCommonGlobals.gcPXSS = New clsPXSystemSettings
        dl.UserName = "tester"

        ' Each answered message box is written to the console, whichever test's answerer closes it.
        Dim err As Short
        ' newNo starts as "?" so the empty string asserted below shows CopyDocument really
        ' returned "".
        Dim newNo As String = "?"
        Dim console As New IO.StringWriter
        Dim was = System.Console.Out
        ' Console output is captured while the copy runs, and the Finally puts the old writer back
        ' even if the copy throws.
        System.Console.SetOut(console)
        Try
            CloseMessageBoxes(Sub() newNo = clsManageDocument.CopyDocument(dl, err, "P4SRC19", proto))
        Finally
            System.Console.SetOut(was)
        End Try

        Assert.Equal("", newNo)
        Assert.Contains("The system tried to create a document with no items!", console.ToString())
        ' No P4T document is saved when the source has no lines.
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO LIKE 'P4T%'")))
    End Sub

    <Fact>
    Public Sub LineAttributes()
        Exec("DELETE FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES WHERE DOCUMENT_NO IN ('P4A13', 'P4B13')")
        Exec("DELETE FROM DSDBA.ATTRIBUTE_ENTRIES WHERE ATTRIBUTE_CODE = 'P4COL'")
        Exec("INSERT INTO DSDBA.ATTRIBUTE_ENTRIES (ATTRIBUTE_CODE, ENTRY_CODE, DESCRIPTION) VALUES ('P4COL', 'RED', 'Red')")
        Dim a As New clsDocumentItemAttribute With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4A13",
            .ItemId = "ITEMA", .ReplicaItemSeq = 0, .AttributeCode = "P4COL", .EntryCode = "RED"}
        ' Save is keyed by company, document, item, replica sequence and attribute code; Retrieve
        ' below reads back by the same key.
        Assert.True(a.Save(), a.ErrorMessage)

        Dim r As New clsDocumentItemAttribute With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4A13",
            .ItemId = "ITEMA", .ReplicaItemSeq = 0, .AttributeCode = "P4COL"}
        Assert.True(r.Retrieve())
        ' The description comes from ATTRIBUTE_ENTRIES: 'RED' becomes "Red".
        Assert.Equal("Red", r.EntryCodeDescription)

        ' The copy writes one row under P4B13 for the one attribute of P4A13.
        Assert.True(clsDocumentItemAttribute.CopyAttributes(dl, "P4A13", "P4B13"))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES WHERE DOCUMENT_NO = 'P4B13'")))
        ' A second copy meets the row already there, and says it failed.
        Assert.False(clsDocumentItemAttribute.CopyAttributes(dl, "P4A13", "P4B13"))

        ' An entry code with no ATTRIBUTE_ENTRIES row still loads, with an empty description.
        Exec("UPDATE PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES SET ENTRY_CODE = 'GONE' WHERE DOCUMENT_NO = 'P4B13'")
        Dim g As New clsDocumentItemAttribute With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4B13",
            .ItemId = "ITEMA", .ReplicaItemSeq = 0, .AttributeCode = "P4COL"}
        Assert.True(g.Retrieve(), g.ErrorMessage)
        Assert.Equal("GONE", g.EntryCode)
        Assert.Equal("", g.EntryCodeDescription)
    End Sub

    <Fact>
    Public Sub EmbeddedObjects()
        Exec("DELETE FROM DSDBA.DOCUMENT_OBJECTS WHERE DOCUMENT_NO = 'P4D14'")
        Exec("DELETE FROM DSDBA.DOC_ITEM_OBJECTS WHERE DOCUMENT_NO = 'P4D14'")
        ' Includes a byte above 127, so the object must come back byte for byte; xUnit compares
        ' the arrays element by element.
        Dim bytes As Byte() = {1, 2, 3, 250}
        Dim o As New clsDocumentObject With {.ConnectString = dl.ConnectString, .DocumentNo = "P4D14", .Description = "Drawing",
            .ClassName = "Package", .EditAfterAuth = "N", .AutoPrint = "Y", .LinkFileName = "c:\d.pdf", .OleObject = bytes}
        ' This class's Save is expected to return -1, whereas the line-level object below returns
        ' True.
        Assert.Equal(-1, o.Save())
        ' Only document number and description are set, the key Retrieve reads by.
        Dim r As New clsDocumentObject With {.ConnectString = dl.ConnectString, .DocumentNo = "P4D14", .Description = "Drawing"}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal(bytes, r.OleObject)
        Assert.Equal("Y", r.AutoPrint)
        Assert.Equal("c:\d.pdf", r.LinkFileName)

        Dim io As New clsDocItemObject With {.ConnectString = dl.ConnectString, .DocumentNo = "P4D14", .ItemId = "ITEMA", .ReplicaItemSeq = 0,
            .Description = "Photo", .ClassName = "Package", .EditAfterAuth = "N", .LinkFileName = "p.jpg", .OleObject = bytes}
        Assert.True(io.Save(), io.ErrorMessage)
        Dim ir As New clsDocItemObject With {.ConnectString = dl.ConnectString, .DocumentNo = "P4D14", .ItemId = "ITEMA", .ReplicaItemSeq = 0, .Description = "Photo"}
        Assert.True(ir.Retrieve())
        Assert.Equal("p.jpg", ir.LinkFileName)
    End Sub

    <Fact>
    Public Sub ConsignmentDetails()
        Exec("DELETE FROM PCSDBA.DOCUMENT_CONSIGNMENT_DETAILS WHERE DOCUMENT_NO = 'P4D15'")
        ' #1/2/2024# is a VB date literal read month first, so it means 2 January 2024.
        Dim c As New clsConsignmentDetails With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4D15",
            .ConsignorLedger = "P4L", .ConsignorAccount = "P4SUP", .ConsignmentNoteNo = "CN1", .ConfirmationDate = #1/2/2024#, .NumberOfPackages = 3}
        Assert.True(c.Save(), c.ErrorMessage)
        Dim r As New clsConsignmentDetails With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4D15"}
        Assert.True(r.Retrieve())
        Assert.Equal("CN1", r.ConsignmentNoteNo)
        Assert.Equal(3, r.NumberOfPackages)
        Assert.Equal(#1/2/2024#, r.ConfirmationDate)
    End Sub

    <Fact>
    Public Sub DocumentHeaderRow()
        MakeDoc("P4D16", "PO", "UO")
        MakeLine("P4D16", "ITEMA", 0, 1, 1, lineNo:=1)
        ' Two lines of the same item are told apart by REPLICA_ITEM_SEQ (0 and 1), and the second
        ' keeps 1 after loading.
        MakeLine("P4D16", "ITEMA", 1, 1, 1, lineNo:=2)
        Exec("UPDATE DSDBA.DOCUMENTS SET REPEATING_DOCUMENT = 'Y' WHERE DOCUMENT_NO = 'P4D16'")
        Dim t As New clsTaltavelDocument With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4D16"}
        Assert.True(t.Retrieve(), t.ErrorMessage)
        Assert.True(t.LoadItemsFromDatabase())
        Assert.Equal(2, CInt(t.ItemCount()))
        Assert.Equal(1, t.DocumentItem(2).ReplicaItemSeq)
        t.Status = "AO"
        ' Saving with the status changed leaves REPEATING_DOCUMENT as it was ('Y').
        Assert.True(t.Save(), t.ErrorMessage)
        Assert.Equal("AO", Scalar("SELECT STATUS FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D16'"))
        Assert.Equal("Y", Scalar("SELECT REPEATING_DOCUMENT FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P4D16'"))
    End Sub

    <Fact>
    Public Sub DocumentLineRowWithComponents()
        MakeDoc("P4D17", "SO", "UO")
        MakeLine("P4D17", "KIT", 0, 2, 10)
        Exec("DELETE FROM DSDBA.DOC_ITEM_COMPS WHERE DOCUMENT_NO = 'P4D17'")
        Dim li As New clsTaltavelDocumentItem With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4D17", .ItemId = "KIT", .ReplicaItemSeq = 0}
        Assert.True(li.Retrieve())
        Assert.Equal(2.0, li.Quantity)
        li.Quantity = 3
        Assert.True(li.Save(), li.ErrorMessage)
        Assert.Equal(3.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P4D17'")))

        Dim comps As New DataTable
        comps.Columns.Add("COMPONENT_ID") : comps.Columns.Add("SEQNO", GetType(Integer))
        comps.Columns.Add("ITEM_ID") : comps.Columns.Add("ITEM_QTY", GetType(Double))
        comps.Rows.Add("C1", 1, "PART1", 2.0)
        ' Each component quantity is multiplied by the line quantity: 2 per kit × 3 = 6.
        Assert.True(li.AddDocumentItemComponents(comps, 3), li.ErrorMessage)
        Assert.Equal(6.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.DOC_ITEM_COMPS WHERE DOCUMENT_NO = 'P4D17'")))
        Assert.True(li.DeleteDocumentItemComponents())
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOC_ITEM_COMPS WHERE DOCUMENT_NO = 'P4D17'")))

        Exec("DELETE FROM PCSDBA.D_DOCUMENT_SUBITEMS WHERE DOCUMENT_NO = 'P4D17'")
        ' A sub-item row is added first so DeleteDocumentSubitems has a row to remove.
        Exec("INSERT INTO PCSDBA.D_DOCUMENT_SUBITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ) VALUES (@p0, 'P4D17', 'KIT', 0)", Company)
        Assert.True(li.DeleteDocumentSubitems(), li.ErrorMessage)
    End Sub

    <Fact>
    Public Sub SplitAndBatchRows()
        Exec("DELETE FROM DSDBA.SPLIT_DOC_ITEMS WHERE DOCUMENT_NO = 'P4D18'")
        Exec("DELETE FROM DSDBA.DOC_ITEM_BATCHES WHERE DOCUMENT_NO = 'P4D18'")
        Dim s As New clsXDocumentItemSplit With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4D18", .ItemId = "ITEMA",
            .ReplicaItemSeq = 0, .SplitSeqOrder = 1, .StockSublocation = "L1A", .Quantity = 4}
        Assert.True(s.Save(), s.ErrorMessage)
        ' Retrieve is keyed without Company: document, item, replica sequence and split order.
        Dim sr As New clsXDocumentItemSplit With {.ConnectString = dl.ConnectString, .DocumentNo = "P4D18", .ItemId = "ITEMA", .ReplicaItemSeq = 0, .SplitSeqOrder = 1}
        Assert.True(sr.Retrieve())
        Assert.Equal("L1A", sr.StockSublocation)

        Dim b As New clsXDocumentItemBatch With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "P4D18", .ItemId = "ITEMA",
            .ReplicaItemSeq = 0, .SplitSeqOrder = 1, .BatchNo = "B7", .Quantity = 4}
        Assert.True(b.Save(), b.ErrorMessage)
        ' The batch is read back by the same key as its split, with no batch number given.
        Dim br As New clsXDocumentItemBatch With {.ConnectString = dl.ConnectString, .DocumentNo = "P4D18", .ItemId = "ITEMA", .ReplicaItemSeq = 0, .SplitSeqOrder = 1}
        Assert.True(br.Retrieve())
        Assert.Equal("B7", br.BatchNo)
        Assert.Equal(4.0, br.Quantity)
    End Sub

    <Fact>
    Public Sub GoodsNoteJoinsOrderGroup_InvoiceFindsIt()
        MakeDoc("P4SO", "SO", "AO")
        MakeDoc("P4DS", "DS", "UA", parent:="P4SO")
        Exec("DELETE FROM DSDBA.DOCUMENT_XREF WHERE DOCUMENT_NO IN ('P4SO', 'P4DS', 'P4SI')")
        Dim order = Loaded("P4SO")
        ' The order, loaded with its details, is linked to goods note P4DS of type DS.
        Assert.True(clsDocumentXref.SetDocumentXref(dl, True, order, "DS", "P4DS", Date.Today, ""))
        ' The type list is passed as SQL IN text; the row's first column is the document number
        ' and parent_document_no is the order.
        Dim ds = clsDocumentXref.GetRelatedDocuments(dl, "P4SO", "('DS','CR')", False, False, False, False)
        Assert.Equal("P4DS", ds.Tables(0).Rows(0)(0))
        Assert.Equal("P4SO", ds.Tables(0).Rows(0)("parent_document_no"))
        ' An order with no SI in its group gives Nothing rather than an empty set.
        Assert.Null(clsDocumentXref.GetRelatedDocuments(dl, "P4SO", "('SI')", False, False, False, False))
    End Sub

    ' An invoice adds its quantity to the matching line of the delivery in its group; a delivery
    ' with no parent document has no order to update.
    <Fact>
    Public Sub InvoiceUpdatesDeliveryWithoutParent()
        MakeDoc("P4DS2", "DS", "D")
        MakeDoc("P4SI2", "SI")
        MakeLine("P4DS2", "ITEMA", 1, 10, 2)
        MakeLine("P4SI2", "ITEMA", 1, 4, 2)
        ' PARENT_ITEM_SEQ 1 points the invoice line at the delivery line with REPLICA_ITEM_SEQ 1.
        Exec("UPDATE DSDBA.DOCUMENT_ITEMS SET PARENT_ITEM_SEQ = 1 WHERE DOCUMENT_NO = 'P4SI2'")
        Exec("DELETE FROM DSDBA.DOCUMENT_XREF WHERE DOCUMENT_NO IN ('P4DS2', 'P4SI2')")
        ' Match number 437 puts invoice and delivery in one group.
        Exec("INSERT INTO DSDBA.DOCUMENT_XREF (MATCH_NO, DOCUMENT_NO, DOCUMENT_TYPE) VALUES (437, 'P4SI2', 'SI'), (437, 'P4DS2', 'DS')")
        Assert.True(clsTaltavelSPs.UpdateParentSaleFromInvoice(dl, "P4SI2"))
        ' The invoice's quantity of 4 is added to the delivery line's INVOICED_QUANTITY, even
        ' though the delivery has no parent order.
        Assert.Equal(4.0, CDbl(Scalar("SELECT INVOICED_QUANTITY FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P4DS2'")))
    End Sub

End Class
