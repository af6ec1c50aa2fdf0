' More lookup and populate jobs, each from its own entry, on rows the test makes.
Public Class StockAndPostingLookupTests

    ''' <summary>
    ''' Puts a new control on a form that is never shown and gives it a BindingContext. Without a
    ''' binding context, a ComboBox bound through DataSource does not expose its SelectedValue in a
    ''' test.
    ''' </summary>
    Private Shared Function OnForm(Of T As {Control, New})() As T
        Dim c As New T
        Dim f As New Form
        f.Controls.Add(c)
        c.BindingContext = New BindingContext()
        Return c
    End Function

    ' 15 in stock from receipts 10 @ 2.00 (newest) and 10 @ 1.50 is worth 27.50 by FIFO.
    <Fact> Public Sub FifoValueOfStockOnHand()
        ' Earlier rows for this item and these two receipts are removed first, so each run starts
        ' from the same two receipts.
        Exec("DELETE FROM DSDBA.STOCK_TRANSACTIONS WHERE ITEM_ID = 'P6FIFO'")
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE ITEM_ID = 'P6FIFO'")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO IN ('P6GR1', 'P6GR2')")
        ' Each entry is document number, date and unit price separated by '|'. Both receipts are
        ' for 10 units, and the later one costs 2.00.
        For Each g In {"P6GR1|2026-01-10|1.50", "P6GR2|2026-02-10|2.00"}
            Dim a = g.Split("|"c)
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS) VALUES (@p0, @p1, 'GR', 'A')", Company, a(0))
            Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY) VALUES (@p0, @p1, 'P6FIFO', 1, 10)", Company, a(0))
            Exec("INSERT INTO DSDBA.STOCK_TRANSACTIONS (COMPANY, DOCUMENT_NO, ITEM_ID, SEQUENCE_NO, TRANSACTION_TYPE, REVERSE_TRANSACTION, QUANTITY, PRICE, TRANSACTION_DATE) VALUES (@p0, @p1, 'P6FIFO', 1, 'RE', 'N', 10, @p2, @p3)",
                 Company, a(0), CDbl(a(2)), Date.Parse(a(1)))
        Next
        ' FIFO prices the 15 on hand from the newest receipt back. 10 at 2.00 is 20.00, the
        ' remaining 5 come from the older receipt at 1.50 for 7.50, and the total is 27.50. The
        ' last argument compares to six decimal places.
        Assert.Equal(27.5, clsTaltavelLookups.GetItemFIFOValue(Logon(), "P6FIFO", 15), 6)
    End Sub

    ' The VAT rate for a date is the latest one in force on that date.
    <Fact> Public Sub VatRateForADate()
        Exec("DELETE FROM DSDBA.VAT_RATES WHERE TAX_CODE = 'P6R'")
        Exec("INSERT INTO DSDBA.VAT_RATES (TAX_CODE, TAX_RATE, EFFECTIVE_FROM) VALUES ('P6R', 17.5, '2008-01-01'), ('P6R', 20, '2011-01-04')")
        ' A date between the two effective-from dates gets the earlier rate, and a date equal to
        ' the later effective-from already gets the new rate, so the start date is inclusive. A
        ' date before any rate gives 0.
        Assert.Equal(17.5, clsTaltavelLookups.GetVATRateForDate(Logon(), "P6R", New Date(2010, 6, 1)))
        Assert.Equal(20.0, clsTaltavelLookups.GetVATRateForDate(Logon(), "P6R", New Date(2011, 1, 4)))
        Assert.Equal(0.0, clsTaltavelLookups.GetVATRateForDate(Logon(), "P6R", New Date(2000, 1, 1)))
    End Sub

    ' Document-type picker lists the company's templates; a lone template is preselected.
    <Fact> Public Sub DocTypeComboListsTemplates()
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL LIKE 'P6%'", Company)
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE) VALUES (@p0, 'P6', 'P6 Orders', 'P6OR', 'T')", Company)
        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateTaltavelDocTypeCombo(Logon(), cbo, "P6")
        Assert.Equal(1, cbo.Items.Count)
        ' With only one template listed, the combo preselects it, and its value is the
        ' DOCUMENT_LABEL rather than the title.
        Assert.Equal("P6OR", CStr(cbo.SelectedValue))
    End Sub

    ' The reports table row count, and the report picker with '<Select Report>' first (disabled when empty);
    ' the PCSDBA print types in use for a document type, a print file's path and the count by extension.
    <Fact> Public Sub ReportsPicker()
        ' Clearing the section first means the first populate sees no reports and must leave the
        ' combo disabled.
        Exec("DELETE FROM PCSDBA.EXCEL_REPORTS WHERE REPORT_SECTION = 'P6'")
        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateReportsCombo(Logon(), cbo, "P6")
        Assert.False(cbo.Enabled)
        Exec("INSERT INTO PCSDBA.EXCEL_REPORTS (REPORT_CODE, REPORT_NAME, REPORT_SECTION, STATUS) VALUES ('P6R1', 'Sales by week', 'P6', 'A')")
        clsTaltavelPopulate.PopulateReportsCombo(Logon(), cbo, "P6")
        Assert.True(cbo.Enabled)
        ' The '<Select Report>' entry comes first with the value 'XXX' and is selected. The two
        ' items are that entry and the one report.
        Assert.Equal("XXX", CStr(cbo.SelectedValue))
        Assert.Equal(2, cbo.Items.Count)
        Assert.True(clsTaltavelLookups.ReportsTablePresentAndPopulated(Logon()) >= 1)
        Exec("DELETE FROM PCSDBA.PRINT_TYPES WHERE DOCUMENT_TYPE = 'P6PT'")
        ' One print type with an XLS file and one with an RDLC file, differing in the CURRENCY
        ' flag, let each output kind and each filter be seen separately.
        Exec("INSERT INTO PCSDBA.PRINT_TYPES (SEQNO, COMPANY, DOCUMENT_TYPE, CURRENCY, UDO_FILENAME) VALUES (1, @p0, 'P6PT', 'N', 'INV.XLS'), (2, @p0, 'P6PT', 'Y', 'INV.RDLC')", Company)
        Dim xls, ssrs, txt, word, other As Boolean
        clsTaltavelLookups.GetPrintOptionsInUse(Logon(), "P6PT", xls, ssrs, txt, word, other)
        ' The XLS file sets the xls flag and the RDLC file sets the ssrs flag. No text-type file
        ' is present, so txt stays False.
        Assert.Equal({True, True, False}, {xls, ssrs, txt})
        ' Sequence 2 selects the RDLC row, and its file name comes back as stored.
        Assert.Equal("INV.RDLC", clsTaltavelLookups.GetPrintFilePath(Logon(), "P6PT", 2, True))
        ' Only one row has CURRENCY 'N' and an XLS file, so the count, returned as a Short, is 1.
        Assert.Equal(1S, clsTaltavelLookups.CountPrintTypesForDocType(Logon(), "P6PT", "N", "XLS", True))
    End Sub

    ' The item combo lists the module's active items after '<Select Item>' and returns the count (a plain slip: it returned 0).
    <Fact> Public Sub ItemComboListsModuleItemsAndCounts()
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND MODULE = 'P6'", Company)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID IN ('P6I1', 'P6I2')", Company)
        ' One active item ('A') and one inactive item ('I') are both linked to the module, to show
        ' which of them the combo lists.
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS) VALUES (@p0, 'P6I1', 'A'), (@p0, 'P6I2', 'I')", Company)
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION) VALUES (@p0, 'P6I1', 'P6', 'Bolt'), (@p0, 'P6I2', 'P6', 'Old nut')", Company)
        Dim cbo = OnForm(Of ComboBox)()
        ' The count includes the '<Select Item>' entry. That entry plus the active item makes 2,
        ' so the inactive item is left out.
        Assert.Equal(2, clsTaltavelPopulate.PopulateItemCombo(Logon(), cbo, "P6", False))
        Assert.Equal("<Select Item>", cbo.GetItemText(cbo.Items(0)))
        Assert.Equal("Bolt", cbo.GetItemText(cbo.Items(1)))
        ' With the further arguments the result is 3, one more than before, so the inactive item
        ' is listed as well.
        Assert.Equal(3, clsTaltavelPopulate.PopulateItemCombo(Logon(), cbo, "P6", False, "", False, True))
    End Sub

    ' A goods note passes its delivered quantity up to the parent order line and status.
    <Fact> Public Sub GoodsNoteUpdatesParentOrder()
        ' Each entry gives document number, type and status. Both documents are cleared and
        ' recreated so that every run begins the same way.
        For Each d In {"P6PO9|PO|AO", "P6GR9|GR|A"}
            Dim a = d.Split("|"c)
            Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @p0", a(0))
            Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @p0", a(0))
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS) VALUES (@p0, @p1, @p2, @p3)", Company, a(0), a(1), a(2))
        Next
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, STATUS) VALUES (@p0, 'P6PO9', 'P6W', 1, 10, 'B')", Company)
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, PARENT_ITEM_SEQ, STATUS) VALUES (@p0, 'P6GR9', 'P6W', 1, 6, 1, 'T')", Company)
        Assert.True(clsTaltavelSPs.UpdateParentOrderFromGoodsNote(Logon(), "P6GR9", "P6PO9", "PO"))
        ' The order line's delivered quantity takes the 6, and since 6 is short of 10 the order's
        ' status becomes 'PD'. Trim allows for a padded status value.
        Assert.Equal(6.0, CDbl(Scalar("SELECT DELIVERED_QUANTITY FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P6PO9'")))
        Assert.Equal("PD", CStr(Scalar("SELECT STATUS FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P6PO9'")).Trim)
    End Sub

    ''' <summary>
    ''' Recreates a document header by number. It first removes that number's stock transactions,
    ''' lines and header in every company, because the deletes filter on DOCUMENT_NO alone. Every
    ''' header gets the same document date, which the cut-off checks in UnpostedDocumentsByKind rely
    ''' on. Ledger and account may be left out.
    ''' </summary>
    Private Shared Sub NewDoc(docNo As String, docType As String, status As String, Optional ledger As String = Nothing, Optional account As String = Nothing)
        Exec("DELETE FROM DSDBA.STOCK_TRANSACTIONS WHERE DOCUMENT_NO = @p0", docNo)
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @p0", docNo)
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @p0", docNo)
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, LEDGER, ACCOUNT, DOCUMENT_DATE) VALUES (@p0, @p1, @p2, @p3, @p4, @p5, '2026-03-10')",
             Company, docNo, docType, status, ledger, account)
    End Sub

    ''' <summary>
    ''' Removes the item's transactions, location balances, batch balances and item rows in every
    ''' company, because each delete filters on ITEM_ID only. It then adds the item for the test
    ''' company as active with zero total stock.
    ''' </summary>
    Private Shared Sub NewItem(item As String)
        Exec("DELETE FROM DSDBA.STOCK_TRANSACTIONS WHERE ITEM_ID = @p0", item)
        Exec("DELETE FROM DSDBA.STOCK_BALANCE WHERE ITEM_ID = @p0", item)
        Exec("DELETE FROM DSDBA.BATCH_STOCK_BAL WHERE ITEM_ID = @p0", item)
        Exec("DELETE FROM DSDBA.ITEMS WHERE ITEM_ID = @p0", item)
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS, TOTAL_STOCK) VALUES (@p0, @p1, 'A', 0)", Company, item)
    End Sub

    ''' <summary>
    ''' Adds one stock transaction of type 'RE', not reversed, on the fixed test date. Negative
    ''' quantities take stock out, as the despatch tests use them, and the sequence number keeps one
    ''' document's transactions apart. The batch may be left out.
    ''' </summary>
    Private Shared Sub Move(docNo As String, item As String, seq As Integer, location As String, qty As Double, Optional batch As String = Nothing)
        Exec("INSERT INTO DSDBA.STOCK_TRANSACTIONS (COMPANY, DOCUMENT_NO, ITEM_ID, SEQUENCE_NO, STOCK_LOCATION, TRANSACTION_TYPE, REVERSE_TRANSACTION, QUANTITY, BATCH_NO, TRANSACTION_DATE) VALUES (@p0, @p1, @p2, @p3, @p4, 'RE', 'N', @p5, @p6, '2026-03-10')",
             Company, docNo, item, seq, location, qty, batch)
    End Sub

    ' A despatch whose transactions sum to minus the delivered quantity checks out; a cancelled one must net to nothing.
    <Fact> Public Sub DespatchTransactionsCheckAgainstDelivered()
        NewItem("P6T35")
        NewDoc("P6DS35", "DS", "A")
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, DELIVERED_QUANTITY) VALUES (@p0, 'P6DS35', 'P6T35', 1, 10, 10)", Company)
        Move("P6DS35", "P6T35", 1, "P6L35", -10)
        Dim dl = Logon(), rows As Integer = 0
        ' The despatch's single transaction of -10 is minus its delivered 10, so the check passes
        ' and reports one transaction row through rows.
        Assert.True(clsTaltavelLookups.CheckDocumentTransactions(dl, "P6DS35", "DS", False, rows))
        Assert.Equal(1, rows)
        ' Checked as cancelled, the -10 would have to net to zero, so the same document now fails.
        Assert.False(clsTaltavelLookups.CheckDocumentTransactions(dl, "P6DS35", "DS", True, rows))
        ' Changing the transaction to -6 breaks the match with the delivered 10.
        Exec("UPDATE DSDBA.STOCK_TRANSACTIONS SET QUANTITY = -6 WHERE DOCUMENT_NO = 'P6DS35'")
        Assert.False(clsTaltavelLookups.CheckDocumentTransactions(dl, "P6DS35", "DS", False, rows))
        ' Two lines of one item (10 and 5 delivered) moved by three transactions still balance.
        NewDoc("P6DS35B", "DS", "A")
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, DELIVERED_QUANTITY) VALUES (@p0, 'P6DS35B', 'P6T35', 1, 10, 10), (@p0, 'P6DS35B', 'P6T35', 2, 5, 5)", Company)
        ' -4, -6 and -5 sum to -15, which is minus the 10 + 5 delivered. Since no single
        ' transaction matches its line, the check compares the item's totals rather than line by
        ' line.
        Move("P6DS35B", "P6T35", 1, "P6L35", -4) : Move("P6DS35B", "P6T35", 2, "P6L35", -6) : Move("P6DS35B", "P6T35", 3, "P6L35", -5)
        Assert.True(clsTaltavelLookups.CheckDocumentTransactions(dl, "P6DS35B", "DS", False, rows))
    End Sub

    ' Balances that differ from their transactions are reported; the balance procedure recalculates
    ' them (location, batch and item total) so that nothing is unbalanced any more.
    <Fact> Public Sub StockBalanceProcedureMakesBalancesMatchTransactions()
        NewItem("P6SB56")
        NewDoc("P6GR56", "GR", "A")
        ' At P6LA, batch B1 gets 10 in and 3 out, 7 in all. P6LB gets 4 with no batch, so the
        ' item's total from transactions is 11.
        Move("P6GR56", "P6SB56", 1, "P6LA", 10, "B1")
        Move("P6GR56", "P6SB56", 2, "P6LA", -3, "B1")
        Move("P6GR56", "P6SB56", 3, "P6LB", 4)
        ' The stored P6LA balance of 99 differs from the 7 its transactions give. ITEMS still
        ' shows the 0 set by NewItem, so both that location and the total are out of line.
        Exec("INSERT INTO DSDBA.STOCK_BALANCE (COMPANY, ITEM_ID, STOCK_LOCATION, QUANTITY, LOCKED) VALUES (@p0, 'P6SB56', 'P6LA', 99, 'N')", Company)
        Dim dl = Logon()
        Dim before = clsTaltavelLookups.GetUnbalancedStockTotals(dl, "P6SB56")
        ' Only P6LA and the TOTAL row are reported. P6LB has transactions but no balance row yet,
        ' and it is not in the result.
        Assert.Equal({"P6LA", "TOTAL"}, before.Tables(0).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("STOCK_LOCATION"))).OrderBy(Function(x) x).ToArray())
        Assert.True(clsTaltavelSPs.UpdateStockBalance(dl, "P6GR56", -1, "Y", "Y", "GR", "N"))
        ' Once everything balances, the lookup returns Nothing rather than an empty set.
        Assert.Null(clsTaltavelLookups.GetUnbalancedStockTotals(dl, "P6SB56"))
        ' The batch balance becomes 7 (10 - 3) and the item total becomes 11 (7 + 4).
        Assert.Equal(7.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.BATCH_STOCK_BAL WHERE ITEM_ID = 'P6SB56' AND BATCH_NO = 'B1'")))
        Assert.Equal(11.0, CDbl(Scalar("SELECT TOTAL_STOCK FROM DSDBA.ITEMS WHERE ITEM_ID = 'P6SB56'")))
    End Sub

    ' The batch recalculation makes the missing balance rows and sums each location and batch; the
    ' total counts free-stock locations only. Company P6CO's stock of the same item and location is
    ' neither counted nor changed.
    <Fact> Public Sub StockBalancesRecalculatedForAnItem()
        NewItem("P6SBS")
        NewDoc("P6GR57", "GR", "A")
        ' P6LC gets 7 in batch B2, and the next move gives P6LD 5 with no batch.
        Move("P6GR57", "P6SBS", 1, "P6LC", 7, "B2")
        Move("P6GR57", "P6SBS", 2, "P6LD", 5)
        Exec("DELETE FROM DSDBA.STOCK_LOCATIONS WHERE COMPANY IN (@p0, 'P6CO') AND STOCK_LOCATION IN ('P6LC', 'P6LD')", Company)
        ' P6LC is free stock and P6LD is not, so only P6LC's 7 should reach the total. Company
        ' P6CO also has a P6LC location.
        Exec("INSERT INTO DSDBA.STOCK_LOCATIONS (COMPANY, STOCK_LOCATION, DESCRIPTION, FREE_STOCK, STATUS) VALUES (@p0, 'P6LC', 'Free', 'Y', 'A'), (@p0, 'P6LD', 'Quarantine', 'N', 'A'), ('P6CO', 'P6LC', 'Free', 'Y', 'A')", Company)
        ' Company P6CO gets rows with the same document, item, location and batch, each holding
        ' 100. They can be inserted again on every run because NewItem and NewDoc delete by item
        ' and document number across all companies.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS) VALUES ('P6CO', 'P6GR57', 'GR', 'A')")
        Exec("INSERT INTO DSDBA.STOCK_TRANSACTIONS (COMPANY, DOCUMENT_NO, ITEM_ID, SEQUENCE_NO, STOCK_LOCATION, TRANSACTION_TYPE, REVERSE_TRANSACTION, QUANTITY, BATCH_NO, TRANSACTION_DATE) VALUES ('P6CO', 'P6GR57', 'P6SBS', 1, 'P6LC', 'RE', 'N', 100, 'B2', '2026-03-10')")
        Exec("INSERT INTO DSDBA.STOCK_BALANCE (COMPANY, ITEM_ID, STOCK_LOCATION, QUANTITY, LOCKED) VALUES ('P6CO', 'P6SBS', 'P6LC', 100, 'N')")
        Exec("INSERT INTO DSDBA.BATCH_STOCK_BAL (COMPANY, ITEM_ID, BATCH_NO, STOCK_LOCATION, QUANTITY, LOCKED) VALUES ('P6CO', 'P6SBS', 'B2', 'P6LC', 100, 'N')")
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS, TOTAL_STOCK) VALUES ('P6CO', 'P6SBS', 'A', 100)")
        Dim dl = Logon(), result As Integer = 0
        ' The result is captured inside the lambda passed to CloseMessageBoxes, and the test
        ' expects 1 from it.
        CloseMessageBoxes(Sub() result = clsTaltavelSPs.UpdateStockBalances(dl, "P6", "P6SBS"))
        Assert.Equal(1, result)
        ' The missing balance rows are created: 7 at the free location, 5 at the quarantine
        ' location, and 7 for batch B2. The queries filter to the test company so that P6CO's 100
        ' is not read.
        Assert.Equal(7.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_BALANCE WHERE COMPANY = @p0 AND ITEM_ID = 'P6SBS' AND STOCK_LOCATION = 'P6LC'", Company)))
        Assert.Equal(5.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_BALANCE WHERE ITEM_ID = 'P6SBS' AND STOCK_LOCATION = 'P6LD'")))
        Assert.Equal(7.0, CDbl(Scalar("SELECT QUANTITY FROM DSDBA.BATCH_STOCK_BAL WHERE COMPANY = @p0 AND ITEM_ID = 'P6SBS' AND BATCH_NO = 'B2'", Company)))
        ' P6CO's location and batch balances still hold 100, so the recalculation stays within the
        ' logon's company.
        Assert.Equal({100.0, 100.0}, {CDbl(Scalar("SELECT QUANTITY FROM DSDBA.STOCK_BALANCE WHERE COMPANY = 'P6CO'")), CDbl(Scalar("SELECT QUANTITY FROM DSDBA.BATCH_STOCK_BAL WHERE COMPANY = 'P6CO'"))})
        CloseMessageBoxes(Sub() clsTaltavelSPs.UpdateTotalStockFigure(dl, "P6", "P6SBS"))
        ' The total is 7, the free P6LC stock only. The 5 at P6LD is left out, and P6CO's total
        ' stays 100.
        Assert.Equal(7.0, CDbl(Scalar("SELECT TOTAL_STOCK FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P6SBS'", Company)))
        Assert.Equal(100.0, CDbl(Scalar("SELECT TOTAL_STOCK FROM DSDBA.ITEMS WHERE COMPANY = 'P6CO'")))
    End Sub

    ' On-order figures from open sales, purchase and works orders; an unknown item or kind gives False.
    <Fact> Public Sub OnOrderFiguresFromOpenOrders()
        Dim item = "P6OO56"
        NewItem(item)
        ' Works-order allocations for the item are cleared here because NewItem does not touch
        ' that table.
        Exec("DELETE FROM DSDBA.WORKS_ORDER_ALLOCS WHERE ITEM_ID = @p0", item)
        ' The documents are open sales, purchase and works orders, plus a sales order with status
        ' 'ZZ' that the figures below do not count.
        For Each d In {"P6SO56|SO|AO", "P6PO56|PO|AO", "P6WO56|WO|A", "P6SX56|SO|ZZ"}
            Dim a = d.Split("|"c)
            NewDoc(a(0), a(1), a(2))
        Next
        ' For this item: the sales order has 10 ordered with 3 delivered, the 'ZZ' sales order has
        ' 50, the purchase order has 5 with none delivered, and the works order has 4 outstanding.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, DELIVERED_QUANTITY, OUTSTANDING_QTY, STATUS) VALUES " &
             "(@p0, 'P6SO56', @p1, 1, 10, 3, 0, 'B'), (@p0, 'P6SX56', @p1, 1, 50, 0, 0, 'B'), (@p0, 'P6PO56', @p1, 1, 5, 0, 0, 'B'), (@p0, 'P6WO56', @p1, 1, 6, 0, 4, 'B')", Company, item)
        Exec("INSERT INTO DSDBA.WORKS_ORDER_ALLOCS (COMPANY, DOCUMENT_NO, ITEM_ID, QUANTITY) VALUES (@p0, 'P6WO56', @p1, 2)", Company, item)
        Dim dl = Logon()
        For Each k In {"SO", "PO", "WO"}
            ' Each kind updates its own figure on the item row, so all three are run before the
            ' row is read.
            Assert.True(clsTaltavelSPs.UpdateOnOrderFigs(dl, item, k))
        Next
        Dim r = Table("SELECT ON_ORDER_FROM_CUSTOMER, ON_ORDER_TO_SUPPLIER, ON_ORDER_WORKS, ALLOC_TO_WORKS FROM DSDBA.ITEMS WHERE ITEM_ID = @p0", item).Rows(0)
        ' Sales give 10 - 3 = 7, with the 'ZZ' order's 50 left out. Purchases give 5 - 0 = 5,
        ' works give 4 from OUTSTANDING_QTY, and 2 is allocated to works from WORKS_ORDER_ALLOCS.
        Assert.Equal({7.0, 5.0, 4.0, 2.0}, r.ItemArray.Select(Function(v) CDbl(v)).ToArray())
        ' An item that does not exist, or the unknown kind 'XX', makes the call return False.
        Assert.False(clsTaltavelSPs.UpdateOnOrderFigs(dl, "P6NOITEM", "SO"))
        Assert.False(clsTaltavelSPs.UpdateOnOrderFigs(dl, item, "XX"))
    End Sub

    ' Credit limit, open debt and the value of open sales orders (less the order being checked).
    <Fact> Public Sub CreditBalanceOfAnAccount()
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'P6CL'")
        Exec("DELETE FROM SQSDBA.D_DETAILS WHERE LEDGER = 'P6CL'")
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, TITLE, CREDITLIMIT) VALUES ('P6CL', 'P6CR', 'Credit Ltd', 500)")
        ' Two open-debt rows of 120 and 30 give a debt of 150 against a limit of 500.
        Exec("INSERT INTO SQSDBA.D_DETAILS (LEDGER, ACCOUNT, COMPANYCODE, UNALLOCATED) VALUES ('P6CL', 'P6CR', @p0, 120), ('P6CL', 'P6CR', @p0, 30)", Company)
        NewDoc("P6SO58", "SO", "AO", "P6CL", "P6CR")
        ' The open order's line has 10 ordered and 4 delivered, with a net value of 100 plus VAT
        ' of 20.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, DELIVERED_QUANTITY, HOME_NET_VALUE, VAT_VALUE, STATUS) VALUES (@p0, 'P6SO58', 'P6CI', 1, 10, 4, 100, 20, 'B')", Company)
        Dim limit, debt, orders As Double
        Assert.True(clsTaltavelSPs.GetCreditBalance(Logon(), "P6CL", "P6CR", "SO", "", 0, limit, debt, orders))
        ' Open orders count only the undelivered share: (10 - 4) / 10 × (100 + 20) = 72. Rounding
        ' to six places absorbs floating-point error from that division.
        Assert.Equal({500.0, 150.0, 72.0}, {limit, debt, Math.Round(orders, 6)})
        ' Naming P6SO58 as the order being checked leaves it out. As it is the only open order,
        ' the order value becomes 0.
        Assert.True(clsTaltavelSPs.GetCreditBalance(Logon(), "P6CL", "P6CR", "SO", "P6SO58", 0, limit, debt, orders))
        Assert.Equal(0.0, orders)
    End Sub

    ' The period value of each stock item is its stock in SKU units times the average price; a rerun replaces it.
    ' A stock take on a document sets its items' stock-take date.
    <Fact> Public Sub StockPeriodValueFromBalances()
        Dim dl = Logon()
        ' Changing CompanyCode on this logon makes the calls below work on company P6SV, whose
        ' rows this test clears and builds on its own.
        dl.CompanyCode = "P6SV"
        Exec("DELETE FROM DSDBA.STOCK_PERIOD_VALUE WHERE COMPANY = 'P6SV'")
        Exec("DELETE FROM DSDBA.STOCK_BALANCE WHERE COMPANY = 'P6SV'")
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = 'P6SV'")
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = 'P6SV'")
        Exec("DELETE FROM DSDBA.UNITS_OF_MEASURE WHERE UOM_CODE IN ('P6U12', 'P6U4')")
        ' Units with conversion factors 12 and 4 serve as the first item's SKU unit and purchase
        ' unit.
        Exec("INSERT INTO DSDBA.UNITS_OF_MEASURE (UOM_CODE, DESCRIPTION, CONV_FACTOR) VALUES ('P6U12', 'Dozen', 12), ('P6U4', 'Four', 4)")
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, AVERAGE_PRICE, SKU_UNITS, PURCH_UOM) VALUES ('P6SV', 'P6SVI', 1.5, 'P6U12', 'P6U4'), ('P6SV', 'P6SVJ', 2, NULL, NULL)")
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE) VALUES ('P6SV', 'P6SVI', 'ST'), ('P6SV', 'P6SVJ', 'ST')")
        ' P6SVI holds 2 + 2 = 4 across two locations, and P6SVJ holds 5.
        Exec("INSERT INTO DSDBA.STOCK_BALANCE (COMPANY, ITEM_ID, STOCK_LOCATION, QUANTITY) VALUES ('P6SV', 'P6SVI', 'L1', 2), ('P6SV', 'P6SVI', 'L2', 2), ('P6SV', 'P6SVJ', 'L1', 5)")
        ' Both items are valued, so the result is 2. Running again must replace the rows rather
        ' than add to them, which the two-row read below confirms.
        Assert.Equal(2, clsTaltavelUpdates.UpdateStockPeriodValue(dl, "2026:03"))
        Assert.Equal(2, clsTaltavelUpdates.UpdateStockPeriodValue(dl, "2026:03"))
        ' The year and period in the argument, separated by ':', are stored as YEARCODE and
        ' PERIOD, the columns read here.
        Dim t = Table("SELECT ITEM_ID, VALUE FROM DSDBA.STOCK_PERIOD_VALUE WHERE COMPANY = 'P6SV' AND YEARCODE = '2026' AND PERIOD = '03' ORDER BY ITEM_ID")
        ' P6SVI: 4 × (12 / 4) = 12 SKU units, and 12 × 1.5 = 18. P6SVJ has no units, so 5 × 2 =
        ' 10.
        Assert.Equal({18.0, 10.0}, t.Rows.Cast(Of DataRow).Select(Function(r) CDbl(r("VALUE"))).ToArray())
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P6SVST'")
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, STATUS) VALUES ('P6SV', 'P6SVST', 'P6SVI', 1, 'A'), ('P6SV', 'P6SVST', 'P6SVJ', 2, 'A')")
        ' The items on both lines of P6SVST get the stock-take date, so two item rows carry it.
        Assert.True(clsTaltavelUpdates.SetStockTakeDateOnItems(dl, "P6SVST", New Date(2026, 3, 31)))
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.ITEMS WHERE COMPANY = 'P6SV' AND LAST_STOCKTAKE = @p0", New Date(2026, 3, 31))))
    End Sub

    ' A nominal or account is in use only once something refers to it; the ledger's posting nominal wins
    ' over its other nominals; account data reads one column of the account.
    <Fact> Public Sub NominalAndAccountFacts()
        Dim dl = Logon()
        ' Removing every P6N% nominal first means P6N2 is known to be absent and P6N1 starts with
        ' nothing referring to it.
        Exec("DELETE FROM DSDBA.NOMINALS WHERE NOMINAL LIKE 'P6N%'")
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P6NI'", Company)
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P6AU38'")
        Exec("INSERT INTO DSDBA.NOMINALS (COMPANY, NOMINAL, TITLE) VALUES (@p0, 'P6N1', 'Sales')", Company)
        Assert.True(clsTaltavelLookups.TaltavelNominalExists(dl, "P6N1"))
        Assert.False(clsTaltavelLookups.TaltavelNominalExists(dl, "P6N2"))
        ' A nominal that exists but is not referred to is not in use. Naming it as a module item's
        ' NOMINAL_MASK makes it in use.
        Assert.False(clsTaltavelLookups.NominalInUse(dl, "P6N1"))
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, NOMINAL_MASK) VALUES (@p0, 'P6NI', 'P6', 'P6N1')", Company)
        Assert.True(clsTaltavelLookups.NominalInUse(dl, "P6N1"))

        ' With document P6AU38's line removed earlier, P6ACU is unused. A single line naming it as
        ' L3_ACCOUNT is enough for it to count as in use.
        Assert.False(clsTaltavelLookups.AccountInUse(dl, "P6ACU"))
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, L3_ACCOUNT) VALUES (@p0, 'P6AU38', 'P6NI', 1, 'P6ACU')", Company)
        Assert.True(clsTaltavelLookups.AccountInUse(dl, "P6ACU"))

        Exec("DELETE FROM SQSDBA.M_NOMINAL WHERE LEDGER = 'P6NL'")
        Exec("DELETE FROM DSDBA.POSTING_NOMINALS WHERE LEDGER = 'P6NL'")
        Exec("INSERT INTO SQSDBA.M_NOMINAL (NOMINAL, COMPANYCODE, LEDGER, CURRENCY) VALUES ('P6N4000', @p0, 'P6NL', 'GBP'), ('P6N5000', @p0, 'P6NL', 'EUR')", Company)
        ' P6N5000 is the ledger's posting nominal, and only for module SA.
        Exec("INSERT INTO DSDBA.POSTING_NOMINALS (NOMINAL, COMPANY, LEDGER, MODULE) VALUES ('P6N5000', @p0, 'P6NL', 'SA')", Company)
        Dim cur As String = ""
        ' For SA the posting nominal wins, and its currency EUR is returned through cur. For PU,
        ' which has no posting nominal, the ledger's other nominal P6N4000 and its GBP come back.
        Assert.Equal("P6N5000", clsTaltavelLookups.GetNominalForLedger(dl, "P6NL", "SA", cur))
        Assert.Equal("EUR", cur)
        Assert.Equal("P6N4000", clsTaltavelLookups.GetNominalForLedger(dl, "P6NL", "PU", cur))
        Assert.Equal("GBP", cur)
        ' A nominal on a ledger without a type and with no external allocation flag is Normal.
        Exec("DELETE FROM SQSDBA.M_NOMINAL WHERE NOMINAL = 'P6N6000'")
        Exec("INSERT INTO SQSDBA.M_NOMINAL (NOMINAL, COMPANYCODE, LEDGER, EXTERNALALLOC) VALUES ('P6N6000', @p0, 'P6NX', NULL)", Company)
        Assert.Equal("Normal", clsTaltavelLookups.GetNominalCategory(dl, "P6N6000"))

        Exec("DELETE FROM DSDBA.ACCOUNTS WHERE COMPANY = @p0 AND ACCOUNT = 'P6ACD'", Company)
        Exec("INSERT INTO DSDBA.ACCOUNTS (COMPANY, LEDGER, ACCOUNT, TITLE) VALUES (@p0, 'SL', 'P6ACD', 'Data Ltd')", Company)
        ' A column with a value returns that value, and a column with none returns '[blank]'. An
        ' account that does not exist gives an empty string.
        Assert.Equal("Data Ltd", clsTaltavelLookups.GetAccountDataFromAccount(dl, "SL", "P6ACD", "TITLE"))
        Assert.Equal("[blank]", clsTaltavelLookups.GetAccountDataFromAccount(dl, "SL", "P6ACD", "ADDRESS1"))
        Assert.Equal("", clsTaltavelLookups.GetAccountDataFromAccount(dl, "SL", "P6NOACC", "TITLE"))
    End Sub

    ' The posting set-up of a label and of a document, and the posting login from the PX settings.
    <Fact> Public Sub PostingInformationAndPostUser()
        Dim dl = Logon()
        Exec("DELETE FROM DSDBA.POSTING_DOC_TYPES WHERE DOCUMENT_LABEL = 'P6IN' OR POSTING_DOC_TYPE = 'P6PI'")
        Exec("DELETE FROM SQSDBA.M_DOCTYPE WHERE DOCTYPE = 'P6PI'")
        ' The posting type's RANGETYPE comes from SQSDBA.M_DOCTYPE. Its FORCE_NUMBER 'Y' appears
        ' as ForceMatch True.
        Exec("INSERT INTO SQSDBA.M_DOCTYPE (DOCTYPE, RANGETYPE, TITLE) VALUES ('P6PI', 'A', 'P6 invoices')")
        Exec("INSERT INTO DSDBA.POSTING_DOC_TYPES (POSTING_DOC_TYPE, FORCE_NUMBER, DOCUMENT_LABEL) VALUES ('P6PI', 'Y', 'P6IN')")
        ' With no document number the lookup goes by label alone. An unknown label returns an
        ' object whose PostingDocType is empty.
        Dim info = clsTaltavelLookups.GetPostingInfo(dl, "", "P6IN")
        Assert.Equal({"P6PI", "A"}, {info.PostingDocType, info.RangeType})
        Assert.True(info.ForceMatch)
        Assert.Equal("", clsTaltavelLookups.GetPostingInfo(dl, "", "P6XX").PostingDocType)

        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE DOCUMENT_LABEL = 'P6IN'")
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_LABEL) VALUES (@p0, 'SI', 'P6IN')", Company)
        Dim proto = CInt(Scalar("SELECT PROTOTYPE_NO FROM DSDBA.PROTOTYPES WHERE DOCUMENT_LABEL = 'P6IN'"))
        ' This second row ties P6PI to the prototype through REF_NO, which is given the prototype
        ' number as text, with REF_TYPE 'P' and DEFAULT_TYPE 'Y'. Its FORCE_NUMBER is 'N'.
        Exec("INSERT INTO DSDBA.POSTING_DOC_TYPES (POSTING_DOC_TYPE, FORCE_NUMBER, REF_NO, REF_TYPE, DEFAULT_TYPE) VALUES ('P6PI', 'N', @p0, 'P', 'Y')", CStr(proto))
        NewDoc("P6IN1001", "SI", "A")
        Exec("UPDATE DSDBA.DOCUMENTS SET PROTOTYPE_NO = @p0, DEPARTMENT = 'D6', DIVISION = 'V6' WHERE DOCUMENT_NO = 'P6IN1001'", proto)
        ' By document number, the posting type is found through the document's PROTOTYPE_NO. The
        ' range type comes from M_DOCTYPE, department and division come from the document, and
        ' ForceMatch is False from this row's 'N'.
        info = clsTaltavelLookups.GetPostingInfo(dl, "P6IN1001")
        Assert.Equal({"P6PI", "A", "D6", "V6"}, {info.PostingDocType, info.RangeType, info.Department, info.Division})
        Assert.False(info.ForceMatch)

        Dim keyName = FenbeNix.Net.ssStrings.gcEncryptionKeyVariable
        ' The key variable's old value is kept so that the Finally block can restore it, leaving
        ' later tests unaffected.
        Dim oldKey = Environment.GetEnvironmentVariable(keyName)
        Environment.SetEnvironmentVariable(keyName, "p6-test-key")
        Try
            dl.CompanyCode = "P6PX"
            Exec("DELETE FROM PCSDBA.SYSTEM_SETTINGS WHERE COMPANY = 'P6PX'")
            ' The password is stored encrypted with the same key the environment now holds, so
            ' GetPostUser can decrypt it.
            Exec("INSERT INTO PCSDBA.SYSTEM_SETTINGS (COMPANY, OVERWRITE_OUTPUT, POST_USER, POST_PASSWORD, POST_DATABASE, POST_SERVER) VALUES ('P6PX', 'N', 'poster', @p0, 'LEDGERDB', 'SRV1')",
                 FenbeNix.Net.ssStrings.ssNetEncrypt("s3cret", "p6-test-key"))
            ' err starts non-empty so the test shows that the call clears it on success.
            Dim err As String = "x"
            Dim details = clsTaltavelLookups.GetPostUser(dl, err, "PX", False)
            Assert.Equal("", err)
            ' The four values come back as user, decrypted password, database and server.
            Assert.Equal({"poster", "s3cret", "LEDGERDB", "SRV1"}, details)
            ' With 'LO' instead of 'PX', the same company gives four empty strings.
            Assert.Equal({"", "", "", ""}, clsTaltavelLookups.GetPostUser(dl, err, "LO", False))
        Finally
            Environment.SetEnvironmentVariable(keyName, oldKey)
        End Try
    End Sub

    ' UDI access falls back to the GRN entry; headings come from TEXT_FIELDS, unset ones read "Reference n".
    <Fact> Public Sub FieldHeadingsAndUdiBehaviour()
        Dim dl = Logon()
        ' Rows for prototype 96044 are replaced. Field P6F gets a 'GRN' entry allowing 'R' and a
        ' 'SIMPLE' entry allowing 'W'.
        Exec("DELETE FROM DSDBA.UDI WHERE PROTOTYPE_NO = 96044")
        Exec("INSERT INTO DSDBA.UDI (PROTOTYPE_NO, INPUT_METHOD, FIELD_NAME, ACCESS_ALLOWED) VALUES (96044, 'GRN', 'P6F', 'R'), (96044, 'SIMPLE', 'P6F', 'W')")
        ' The flag picks the entry: True gives the SIMPLE entry's 'W' and False gives the GRN
        ' entry's 'R'. A field with no rows gives an empty string.
        Assert.Equal("W", clsTaltavelLookups.GetUDIFieldBehaviour(dl, 96044, "P6F", True))
        Assert.Equal("R", clsTaltavelLookups.GetUDIFieldBehaviour(dl, 96044, "P6F", False))
        Assert.Equal("", clsTaltavelLookups.GetUDIFieldBehaviour(dl, 96044, "P6G", False))

        Exec("DELETE FROM DSDBA.TEXT_FIELDS WHERE TABLE_NAME LIKE 'P6T%'")
        Exec("INSERT INTO DSDBA.TEXT_FIELDS (TABLE_NAME, FIELD_NAME, DOCUMENT_LABEL, HEADING, DISPLAYED) VALUES " &
             "('P6TDOC', 'REFERENCE_1', 'P6L1', 'Order ref', 'Y'), ('P6TDOC', 'REFERENCE_1', 'P6L2', 'Job no', 'Y'), " &
             "('P6TACC', 'REFERENCE_1', '', 'Region', 'Y'), ('P6TACC', 'REFERENCE_2', '', NULL, 'Y')")
        ' The heading is chosen by document label, so P6L2 gets 'Job no' rather than P6L1's 'Order
        ' ref'. With no label, none of the labelled P6TDOC rows matches and the result is empty.
        Assert.Equal("Job no", clsTaltavelLookups.GetTaltavelFieldHeader(dl, "P6TDOC", "REFERENCE_1", "P6L2"))
        Assert.Equal("", clsTaltavelLookups.GetTaltavelFieldHeader(dl, "P6TDOC", "REFERENCE_1"))
        ' REFERENCE_1 has the heading 'Region'. REFERENCE_2 has a NULL heading and is given
        ' 'Reference 2' from its field number.
        Assert.Equal({"Region", "Reference 2"}, clsTaltavelLookups.GetAccountReferenceHeaders(dl, "P6TACC", True))
    End Sub

    ' Packaging types by level and code; quotation currency, clauses with their tags filled (or the
    ' placeholder row) and comments without system ones.
    <Fact> Public Sub PackagingAndQuotationLookups()
        Dim dl = Logon()
        ' Level 96 holds only this test's rows, so the lookups by level see exactly the two types
        ' inserted.
        Exec("DELETE FROM PCSDBA.M_PACKAGING_TYPES WHERE PACKAGING_LEVEL = 96")
        Exec("INSERT INTO PCSDBA.M_PACKAGING_TYPES (DESCRIPTION, PACKAGING_LEVEL, PACKAGING_CODE) VALUES ('P6 Box', 96, 'P6BOX'), ('P6 Crate', 96, 'P6CRT')")
        Dim box = CInt(Scalar("SELECT PACKAGING_TYPE_ID FROM PCSDBA.M_PACKAGING_TYPES WHERE PACKAGING_CODE = 'P6BOX'"))
        ' Both level-96 types come back in this order. A level with no types returns Nothing
        ' rather than an empty table.
        Assert.Equal({"P6 Box", "P6 Crate"}, clsTaltavelLookups.GetPackagingTypes(dl, 96).Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DESCRIPTION"))).ToArray())
        Assert.Null(clsTaltavelLookups.GetPackagingTypes(dl, 97))
        ' The ID is found by code and level together, so the right code at level 97 gives 0.
        Assert.Equal(box, clsTaltavelLookups.GetPackagingIDFromCode(dl, "P6BOX", 96))
        Assert.Equal(0, clsTaltavelLookups.GetPackagingIDFromCode(dl, "P6BOX", 97))

        ' Clause and comment rows are removed before their quotations, because they can only be
        ' found through the quotation's QUOTATION_ID.
        Exec("DELETE FROM PCSDBA.D_QUOTATION_CLAUSES WHERE QUOTATION_ID IN (SELECT QUOTATION_ID FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'P6Q1')")
        Exec("DELETE FROM PCSDBA.D_QUOTATION_COMMENTS WHERE QUOTATION_ID IN (SELECT QUOTATION_ID FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'P6Q1')")
        Exec("DELETE FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'P6Q1'")
        Exec("DELETE FROM PCSDBA.M_QUOTE_CLAUSES WHERE CLAUSE_TITLE = 'P6 clause'")
        ' Revision 1 has a minimum order of 25 and 30 validity days. Revision 2 has zeros and gets
        ' no clauses.
        Exec("INSERT INTO PCSDBA.M_QUOTATIONS (COMPANY, QUOTATION_NO, REVISION_NO, DOCUMENT_CURRENCY, MIN_ORDER_VALUE, VALIDITY_DAYS) VALUES (@p0, 'P6Q1', 1, 'EUR', 25, 30), (@p0, 'P6Q1', 2, 'EUR', 0, 0)", Company)
        Exec("INSERT INTO PCSDBA.M_QUOTE_CLAUSES (CLAUSE_TEXT, CLAUSE_TITLE) VALUES ('Minimum order <<UKMOC>>, valid <<Validity>> days', 'P6 clause')")
        Dim q = CInt(Scalar("SELECT QUOTATION_ID FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'P6Q1' AND REVISION_NO = 1"))
        Exec("INSERT INTO PCSDBA.D_QUOTATION_CLAUSES (QUOTATION_ID, CLAUSE_SEQ, CLAUSE_ID) SELECT @p0, 1, CLAUSE_ID FROM PCSDBA.M_QUOTE_CLAUSES WHERE CLAUSE_TITLE = 'P6 clause'", q)
        Exec("INSERT INTO PCSDBA.D_QUOTATION_COMMENTS (QUOTATION_ID, COMMENT_SEQ, COMMENT) VALUES (@p0, 1, 'SYS COMMENT created'), (@p0, 2, 'Call back Friday')", q)
        Assert.Equal("EUR", clsTaltavelLookups.GetQuotationCurrency(dl, "P6Q1", 1))
        Assert.Equal("", clsTaltavelLookups.GetQuotationCurrency(dl, "P6Q1", 3))
        ' The tags are filled from revision 1: <<UKMOC>> becomes the minimum order value written
        ' as 25.00, and <<Validity>> becomes 30.
        Assert.Equal("Minimum order 25.00, valid 30 days", CStr(clsTaltavelLookups.GetQuotationClauses(dl, "P6Q1", 1).Tables(0).Rows(0)("CLAUSE_TEXT")))
        Dim none = clsTaltavelLookups.GetQuotationClauses(dl, "P6Q1", 2).Tables(0)
        ' A revision without clauses gets a single placeholder row instead of an empty table.
        Assert.Equal(1, none.Rows.Count)
        Assert.Equal("No additional clauses have been added to this quotation.", CStr(none.Rows(0)("CLAUSE_TEXT")))
        ' With True, the comment beginning 'SYS COMMENT' is left out, leaving only the user's
        ' comment.
        Dim comments = clsTaltavelLookups.GetQuotationComments(dl, "P6Q1", 1, True).Tables(0)
        Assert.Equal({"Call back Friday"}, comments.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("COMMENT"))).ToArray())
    End Sub

    ' Authorised documents of posting labels dated from the cut-off: invoices and credits, or the stock documents.
    <Fact> Public Sub UnpostedDocumentsByKind()
        Exec("DELETE FROM DSDBA.POSTING_DOC_TYPES WHERE DOCUMENT_LABEL = 'P6UP'")
        Exec("INSERT INTO DSDBA.POSTING_DOC_TYPES (POSTING_DOC_TYPE, DOCUMENT_LABEL) VALUES ('P6PI', 'P6UP')")
        ' The documents are two authorised ones, an SI and a GR, and an SI with status 'UA'.
        ' NewDoc dates them all after the first cut-off used below.
        For Each d In {"P6UP1|SI|A", "P6UP2|GR|A", "P6UP3|SI|UA"}
            Dim a = d.Split("|"c)
            NewDoc(a(0), a(1), a(2))
        Next
        Dim err As String = "x"
        ' ours keeps only this test's P6UP documents, because other rows in the database can match
        ' the same query.
        Dim ours = Function(t As DataTable) t.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("DOCUMENT_NO"))).Where(Function(n) n.StartsWith("P6UP")).ToArray()
        ' With the fourth argument False, only the authorised invoice P6UP1 is listed, and the
        ' 'UA' one is not.
        Assert.Equal({"P6UP1"}, ours(clsTaltavelLookups.GetUnpostedInvoicesAndCredits(Logon(), err, New Date(2026, 3, 1), False, False)))
        Assert.Equal("", err)
        ' With it True, the stock document P6UP2 is listed instead.
        Assert.Equal({"P6UP2"}, ours(clsTaltavelLookups.GetUnpostedInvoicesAndCredits(Logon(), err, New Date(2026, 3, 1), True, False)))
        ' A cut-off later than the documents' date leaves them all out.
        Assert.Empty(ours(clsTaltavelLookups.GetUnpostedInvoicesAndCredits(Logon(), err, New Date(2026, 3, 11), False, False)))
        ' Even with P6UP3 as the extra argument, none of this test's documents comes back.
        Assert.Empty(ours(clsTaltavelLookups.GetUnpostedInvoicesAndCredits(Logon(), err, New Date(2026, 3, 1), False, False, "P6UP3")))
    End Sub

End Class
