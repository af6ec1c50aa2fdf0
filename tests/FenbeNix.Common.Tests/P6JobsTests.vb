' P6: more lookup and populate jobs, each from its own entry, on rows the test makes.
Public Class P6JobsTests

    Private Shared Function OnForm(Of T As {Control, New})() As T
        Dim c As New T
        Dim f As New Form
        f.Controls.Add(c)
        c.BindingContext = New BindingContext()
        Return c
    End Function

    ' J37: 15 in stock from receipts 10 @ 2.00 (newest) and 10 @ 1.50 is worth 27.50 by FIFO.
    <Fact> Public Sub FifoValueOfStockOnHand()
        Exec("DELETE FROM DSDBA.STOCK_TRANSACTIONS WHERE ITEM_ID = 'P6FIFO'")
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE ITEM_ID = 'P6FIFO'")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO IN ('P6GR1', 'P6GR2')")
        For Each g In {"P6GR1|2026-01-10|1.50", "P6GR2|2026-02-10|2.00"}
            Dim a = g.Split("|"c)
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS) VALUES (@p0, @p1, 'GR', 'A')", Company, a(0))
            Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY) VALUES (@p0, @p1, 'P6FIFO', 1, 10)", Company, a(0))
            Exec("INSERT INTO DSDBA.STOCK_TRANSACTIONS (COMPANY, DOCUMENT_NO, ITEM_ID, SEQUENCE_NO, TRANSACTION_TYPE, REVERSE_TRANSACTION, QUANTITY, PRICE, TRANSACTION_DATE) VALUES (@p0, @p1, 'P6FIFO', 1, 'RE', 'N', 10, @p2, @p3)",
                 Company, a(0), CDbl(a(2)), Date.Parse(a(1)))
        Next
        Assert.Equal(27.5, clsTaltavelLookups.GetItemFIFOValue(Logon(), "P6FIFO", 15), 6)
    End Sub

    ' J39: the VAT rate for a date is the latest one in force on that date.
    <Fact> Public Sub VatRateForADate()
        Exec("DELETE FROM DSDBA.VAT_RATES WHERE TAX_CODE = 'P6R'")
        Exec("INSERT INTO DSDBA.VAT_RATES (TAX_CODE, TAX_RATE, EFFECTIVE_FROM) VALUES ('P6R', 17.5, '2008-01-01'), ('P6R', 20, '2011-01-04')")
        Assert.Equal(17.5, clsTaltavelLookups.GetVATRateForDate(Logon(), "P6R", New Date(2010, 6, 1)))
        Assert.Equal(20.0, clsTaltavelLookups.GetVATRateForDate(Logon(), "P6R", New Date(2011, 1, 4)))
        Assert.Equal(0.0, clsTaltavelLookups.GetVATRateForDate(Logon(), "P6R", New Date(2000, 1, 1)))
    End Sub

    ' J47: document-type picker lists the company's templates; a lone template is preselected.
    <Fact> Public Sub DocTypeComboListsTemplates()
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL LIKE 'P6%'", Company)
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE) VALUES (@p0, 'P6', 'P6 Orders', 'P6OR', 'T')", Company)
        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateTaltavelDocTypeCombo(Logon(), cbo, "P6")
        Assert.Equal(1, cbo.Items.Count)
        Assert.Equal("P6OR", CStr(cbo.SelectedValue))
    End Sub

    ' J41/J55: the reports table row count, and the report picker with '<Select Report>' first (disabled when empty).
    <Fact> Public Sub ReportsPicker()
        Exec("DELETE FROM PCSDBA.EXCEL_REPORTS WHERE REPORT_SECTION = 'P6'")
        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateReportsCombo(Logon(), cbo, "P6")
        Assert.False(cbo.Enabled)
        Exec("INSERT INTO PCSDBA.EXCEL_REPORTS (REPORT_CODE, REPORT_NAME, REPORT_SECTION, STATUS) VALUES ('P6R1', 'Sales by week', 'P6', 'A')")
        clsTaltavelPopulate.PopulateReportsCombo(Logon(), cbo, "P6")
        Assert.True(cbo.Enabled)
        Assert.Equal("XXX", CStr(cbo.SelectedValue))
        Assert.Equal(2, cbo.Items.Count)
        Assert.True(clsTaltavelLookups.ReportsTablePresentAndPopulated(Logon()) >= 1)
    End Sub

    ' J51: the item combo lists the module's active items after '<Select Item>' and returns the count (a plain slip: it returned 0).
    <Fact> Public Sub ItemComboListsModuleItemsAndCounts()
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND MODULE = 'P6'", Company)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID IN ('P6I1', 'P6I2')", Company)
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS) VALUES (@p0, 'P6I1', 'A'), (@p0, 'P6I2', 'I')", Company)
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION) VALUES (@p0, 'P6I1', 'P6', 'Bolt'), (@p0, 'P6I2', 'P6', 'Old nut')", Company)
        Dim cbo = OnForm(Of ComboBox)()
        Assert.Equal(2, clsTaltavelPopulate.PopulateItemCombo(Logon(), cbo, "P6", False))
        Assert.Equal("<Select Item>", cbo.GetItemText(cbo.Items(0)))
        Assert.Equal("Bolt", cbo.GetItemText(cbo.Items(1)))
        Assert.Equal(3, clsTaltavelPopulate.PopulateItemCombo(Logon(), cbo, "P6", False, "", False, True))
    End Sub

    ' J57: a goods note passes its delivered quantity up to the parent order line and status.
    <Fact> Public Sub GoodsNoteUpdatesParentOrder()
        For Each d In {"P6PO9|PO|AO", "P6GR9|GR|A"}
            Dim a = d.Split("|"c)
            Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @p0", a(0))
            Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @p0", a(0))
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS) VALUES (@p0, @p1, @p2, @p3)", Company, a(0), a(1), a(2))
        Next
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, STATUS) VALUES (@p0, 'P6PO9', 'P6W', 1, 10, 'B')", Company)
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, PARENT_ITEM_SEQ, STATUS) VALUES (@p0, 'P6GR9', 'P6W', 1, 6, 1, 'T')", Company)
        Assert.True(clsTaltavelSPs.UpdateParentOrderFromGoodsNote(Logon(), "P6GR9", "P6PO9", "PO"))
        Assert.Equal(6.0, CDbl(Scalar("SELECT DELIVERED_QUANTITY FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P6PO9'")))
        Assert.Equal("PD", CStr(Scalar("SELECT STATUS FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P6PO9'")).Trim)
    End Sub

End Class
