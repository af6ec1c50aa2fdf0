' clsTaltavelPopulate fills real controls (under Xvfb) from rows the test makes; clsTaltavelSearches returns
' what is picked in its dialog.
Public Class PopulateTests

    ''' <summary>A control on a (hidden) form, so data binding works as it does in a calling program.</summary>
    Private Shared Function OnForm(Of T As {Control, New})() As T
        ' The New constraint lets the helper create any control type. The form holding it is never
        ' shown.
        Dim c As New T
        Dim f As New Form
        f.Controls.Add(c)
        ' An explicit BindingContext lets a control filled through DataSource resolve
        ' SelectedValue and SelectedIndex even though its form is never shown. Without it, bound
        ' values may not be available to the assertions.
        c.BindingContext = New BindingContext()
        Return c
    End Function

    ''' <summary>
    ''' Plays the user's part in a search dialog: selects the list items whose text matches, then
    ''' accepts the dialog. The selection is made first, so it is already in place when the dialog's
    ''' result is set.
    ''' </summary>
    Private Shared Sub PickRow(f As Form, text As String)
        Dim lv = Ctl(Of ListView)(f, "lvwSearch")
        For Each it As ListViewItem In lv.Items
            ' Every item whose Text equals the given text is selected, so duplicates would all be
            ' selected. Items that do not match keep whatever selection state they had.
            If it.Text = text Then it.Selected = True
        Next
        ' Setting DialogResult on a modally shown form ends its ShowDialog call, returning OK to
        ' the code under test.
        f.DialogResult = DialogResult.OK
    End Sub

    ' A fixed status list bound to CODE/DESCRIPTION with the placeholder first.
    <Fact> Public Sub StatusComboHasPlaceholderThenStatuses()
        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateStatusControl("*", False, Nothing, cbo)
        ' After filling, the placeholder row is the selected one, with value XX and the text
        ' below. The count check only proves that at least one status follows it.
        Assert.Equal("XX", CStr(cbo.SelectedValue))
        Assert.Equal("<Select Status>", cbo.Text)
        Assert.True(cbo.Items.Count > 1)
    End Sub

    ' A location combo lists the company's locations after '<Select Location>'; forced 'All' is selected by value.
    ' Asked for standard batches, the batch combo lists the company's active ones after '<Select Batch>'.
    <Fact> Public Sub LocationComboSelectsAllLocationsWhenForced()
        ' Clearing the company's locations first makes every run start from exactly one location
        ' row.
        Exec("DELETE FROM DSDBA.STOCK_LOCATIONS WHERE COMPANY = 'P6CO'")
        Exec("INSERT INTO DSDBA.STOCK_LOCATIONS (COMPANY, STOCK_LOCATION, DESCRIPTION, GROUP_ITEM, PARENT_LOCATION, STATUS) VALUES ('P6CO', 'P6WH', 'Warehouse', 'Y', 'ROOT', 'A')")
        Dim cbo = OnForm(Of ComboBox)()
        Dim dl = Logon()
        dl.CompanyCode = "P6CO"
        ' With a single location, four items means three entries besides P6WH. One of them has the
        ' value ALL, and the forced flag makes it the selected item.
        clsTaltavelPopulate.PopulateLocationCombo(dl, cbo, True, False, Nothing, True, True)
        Assert.Equal(4, cbo.Items.Count)
        Assert.Equal("ALL", CStr(cbo.SelectedValue))
        ' Called with only the three leading arguments, the lone location itself ends up selected
        ' instead of ALL.
        clsTaltavelPopulate.PopulateLocationCombo(dl, cbo, False)
        Assert.Equal("P6WH", CStr(cbo.SelectedValue))
        Exec("DELETE FROM PCSDBA.M_STANDARD_BATCHES WHERE COMPANY = 'P6CO'")
        Exec("INSERT INTO PCSDBA.M_STANDARD_BATCHES (COMPANY, BATCH_NO, ITEM_ID, STATUS) VALUES ('P6CO', 'SB2', 'P6X', 'A'), ('P6CO', 'SB1', 'P6Y', 'A'), ('P6CO', 'SB0', 'P6Y', 'I')")
        clsTaltavelPopulate.PopulateBatchCombo(dl, "", True, "Batch", False, False, cbo, Nothing, "", False, "QC")
        ' GetItemText goes through the combo's display member, so this compares the text the user
        ' would see, not the bound row objects.
        Assert.Equal({"<Select Batch>", "SB1", "SB2"}, Enumerable.Range(0, cbo.Items.Count).Select(Function(i) cbo.GetItemText(cbo.Items(i))).ToArray())
    End Sub

    ' An item's batches at a location; only with stock asked for are empty batches left out.
    <Fact> Public Sub BatchNumbersKeepEmptyBatchesUnlessWithStock()
        Exec("DELETE FROM DSDBA.BATCH_STOCK_BAL WHERE COMPANY = @p0 AND ITEM_ID = 'P6BI'", Company)
        ' B1 holds 5 units and B2 holds 0, so the with-stock flag is the only thing separating the
        ' two expected counts.
        Exec("INSERT INTO DSDBA.BATCH_STOCK_BAL (ITEM_ID, COMPANY, BATCH_NO, STOCK_LOCATION, QUANTITY) VALUES ('P6BI', @p0, 'B1', 'P6WH', 5), ('P6BI', @p0, 'B2', 'P6WH', 0)", Company)
        ' True drops the zero-quantity B2, leaving 1 row. False keeps both, giving 2 rows.
        Assert.Equal(1, clsTaltavelPopulate.GetBatchNumbers(Logon(), "P6BI", "P6WH", True).Rows.Count)
        Assert.Equal(2, clsTaltavelPopulate.GetBatchNumbers(Logon(), "P6BI", "P6WH", False).Rows.Count)
    End Sub

    ' Message masters: value MESSAGE_ID, text MESSAGE_NAME, sorted, filtered by type when asked.
    <Fact> Public Sub MessageListShowsNamesWithIds()
        Exec("DELETE FROM PCSDBA.M_MESSAGE_MASTERS WHERE MESSAGE_NAME LIKE 'P6%'")
        ' The names and the IDs are both inserted in reverse order, so Alpha coming first can only
        ' come from sorting by name.
        Exec("INSERT INTO PCSDBA.M_MESSAGE_MASTERS (MESSAGE_ID, MESSAGE_NAME, MESSAGE_TYPE) VALUES (96002, 'P6 Zulu', 'I'), (96001, 'P6 Alpha', 'S')")
        Dim lst = OnForm(Of ListBox)()
        ' An empty type means no filter. Zulu (type I) and Alpha (type S) should both appear.
        clsTaltavelPopulate.PopulateMessageList(Logon(), lst, "")
        ' Filling leaves nothing selected, so the user must make a choice.
        Assert.Equal(-1, lst.SelectedIndex)
        ' The table may hold other messages, so only the P6 names are compared.
        Dim names = Enumerable.Range(0, lst.Items.Count).Select(Function(i) lst.GetItemText(lst.Items(i))).Where(Function(n) n.StartsWith("P6")).ToArray()
        Assert.Equal({"P6 Alpha", "P6 Zulu"}, names)
        lst.SelectedIndex = Array.IndexOf(Enumerable.Range(0, lst.Items.Count).Select(Function(i) lst.GetItemText(lst.Items(i))).ToArray(), "P6 Zulu")
        ' Selecting by displayed text and reading SelectedValue shows the value member is
        ' MESSAGE_ID: Zulu maps to 96002.
        Assert.Equal(96002, CInt(lst.SelectedValue))
        clsTaltavelPopulate.PopulateMessageList(Logon(), lst, "S")
        ' Filtering by type S leaves out Zulu, whose type is I.
        Assert.DoesNotContain("P6 Zulu", Enumerable.Range(0, lst.Items.Count).Select(Function(i) lst.GetItemText(lst.Items(i))))
    End Sub

    ' Languages as CODE/DESCRIPTION, with the select row first when asked.
    <Fact> Public Sub LanguagesTable()
        Exec("DELETE FROM PCSDBA.M_LANGUAGES WHERE LANGUAGE_CODE IN ('en', 'cy')")
        ' The name column is spelled LANGUAGAE_NAME in the table and is used as it stands.
        Exec("INSERT INTO PCSDBA.M_LANGUAGES (LANGUAGE_CODE, LANGUAGAE_NAME) VALUES ('en', 'English'), ('cy', 'Welsh')")
        Dim dt = clsTaltavelPopulate.GetLanguages(Logon(), True)
        ' Whatever the source column names, the returned table always has exactly CODE and
        ' DESCRIPTION, in that order.
        Assert.Equal({"CODE", "DESCRIPTION"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal("<Select Language>", CStr(dt.Rows(0)("DESCRIPTION")))
        Assert.Equal(1, dt.Select("CODE = 'en' AND DESCRIPTION = 'English'").Length)
        ' Without the select row, no row may have an empty CODE.
        Assert.Equal(0, clsTaltavelPopulate.GetLanguages(Logon(), False).Select("CODE = ''").Length)
    End Sub

    ' One tree node per year, newest first; plain Active/Inactive status items.
    <Fact> Public Sub YearTreeAndSimpleStatus()
        Exec("DELETE FROM DSDBA.PERIOD WHERE COMPANY = 'P6CO'")
        ' Y25 has two period ends. Three distinct years must therefore give exactly three nodes,
        ' not four.
        For Each p In {"Y24|2024-12-31", "Y25|2025-06-30", "Y25|2025-12-31", "Y26|2026-12-31"}
            Dim a = p.Split("|"c)
            Exec("INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, MNEMONIC, COMPANY) VALUES (@p0, '01', 'x', @p1, 'x', 'P6CO')", a(0), Date.Parse(a(1)))
        Next
        Dim dl = Logon()
        dl.CompanyCode = "P6CO"
        Dim tv = OnForm(Of TreeView)()
        clsTaltavelPopulate.PopulateTaltavelYearTreeview(dl, tv, True)
        ' True orders the years newest first: Y26, Y25, Y24.
        Assert.Equal({"Y26", "Y25", "Y24"}, tv.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
        clsTaltavelPopulate.PopulateTaltavelYearTreeview(dl, tv, False)
        ' False reverses the order, so the oldest year, Y24, comes first.
        Assert.Equal("Y24", tv.Nodes(0).Text)

        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateSimpleStatusCombo(cbo)
        ' The items are plain strings, not bound rows, so CStr of each item is its text.
        Assert.Equal({"Active", "Inactive"}, cbo.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToArray())
    End Sub

    ' The account search lists input-allowed accounts of the ledger and returns the one picked; "" when cancelled.
    <Fact> Public Sub AccountSearchReturnsPickedCode()
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'P6L'")
        ' SHUT has INPUTALLOWED set to N, so only ACME and BETA may be listed.
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, TITLE, INPUTALLOWED) VALUES ('P6L', 'ACME', 'Acme Ltd', 'Y'), ('P6L', 'SHUT', 'Closed Ltd', 'N'), ('P6L', 'BETA', 'Beta plc', 'Y')")
        Dim shown As String() = Nothing
        WhenFormOpens(Of frmSearchListDouble)(Sub(f)
                                                  ' The handler receives the opened dialog. It records
                                                  ' the listed codes before PickRow chooses BETA, so
                                                  ' both the list and the returned value can be
                                                  ' checked.
                                                  shown = Ctl(Of ListView)(f, "lvwSearch").Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray()
                                                  PickRow(f, "BETA")
                                              End Sub)
        Assert.Equal("BETA", clsTaltavelSearches.ShowAccountSearch(Logon(), "P6L", "customer"))
        ' Listing order is not part of the contract here, so the captured codes are sorted before
        ' comparing.
        Assert.Equal({"ACME", "BETA"}, shown.OrderBy(Function(s) s).ToArray())

        ' A cancelled dialog must make the search return an empty string rather than a code.
        WhenFormOpens(Of frmSearchListDouble)(Sub(f) f.DialogResult = DialogResult.Cancel)
        Assert.Equal("", clsTaltavelSearches.ShowAccountSearch(Logon(), "P6L"))
    End Sub

    ' The duplicate-item selector shows the given codes in one column and returns the one picked.
    <Fact> Public Sub DuplicateItemSelectorReturnsPickedItem()
        WhenFormOpens(Of frmSearchListSingle)(Sub(f) PickRow(f, "WIDGET-2"))
        ' The codes passed in are the rows shown, and the one picked comes back as the result.
        Assert.Equal("WIDGET-2", clsTaltavelSearches.ShowDuplicateDKItemSelector({"WIDGET-1", "WIDGET-2"}, "item"))
        WhenFormOpens(Of frmSearchListSingle)(Sub(f) f.DialogResult = DialogResult.Cancel)
        Assert.Equal("", clsTaltavelSearches.ShowDuplicateDKItemSelector({"WIDGET-1"}))
    End Sub

    ' Departments of the company after '<Select Department>'; a lone department is preselected.
    <Fact> Public Sub DepartmentComboPreselectsALoneDepartment()
        Dim dl = Logon()
        dl.CompanyCode = "P6DP"
        Exec("DELETE FROM DSDBA.DEPARTMENTS WHERE COMPANY = 'P6DP'")
        Exec("INSERT INTO DSDBA.DEPARTMENTS (COMPANY, DEPARTMENT, DESCRIPTION, STATUS) VALUES ('P6DP', 'D1', 'Sales', 'A')")
        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateDepartmentCombo(dl, cbo, True, "Department", False)
        ' A lone department gives two items, the placeholder and D1. D1 is preselected rather than
        ' the placeholder.
        Assert.Equal(2, cbo.Items.Count)
        Assert.Equal("D1", CStr(cbo.SelectedValue))
        Exec("INSERT INTO DSDBA.DEPARTMENTS (COMPANY, DEPARTMENT, DESCRIPTION, STATUS) VALUES ('P6DP', 'D2', 'Accounts', 'A')")
        clsTaltavelPopulate.PopulateDepartmentCombo(dl, cbo, True, "Department", False)
        ' Accounts (D2) before Sales (D1) shows the list is sorted by description, not by
        ' department code.
        Assert.Equal({"<Select Department>", "Accounts", "Sales"}, Enumerable.Range(0, cbo.Items.Count).Select(Function(i) cbo.GetItemText(cbo.Items(i))).ToArray())
        ' Once there are two departments, the placeholder (value XXXX) stays selected.
        Assert.Equal("XXXX", CStr(cbo.SelectedValue))
    End Sub

    ' Filled as items, a lone ledger after '<Select Ledger>' is the one selected and locked.
    <Fact> Public Sub LedgerItemsComboPreselectsALoneLedger()
        Dim dl = Logon()
        dl.CompanyCode = "P6LC"
        Exec("DELETE FROM DSDBA.LEDGERS WHERE COMPANY = 'P6LC'")
        Exec("INSERT INTO DSDBA.LEDGERS (LEDGER, LEDGER_TYPE, TITLE, COMPANY) VALUES ('P6LG', 'P6T', 'P6 Ledger', 'P6LC')")
        Dim cbo = OnForm(Of ComboBox)()
        ' CodeItems fills the combo with plain items rather than binding it. That is why the test
        ' reads the selected item's text instead of SelectedValue.
        clsTaltavelPopulate.PopulateLedgerCombo(dl, cbo, sseLedgerComboFillMethod.CodeItems, True, False, "", "P6LG", False, blnLockIfOnlyOneFound:=True)
        Assert.Equal(2, cbo.Items.Count)
        Assert.Equal("P6LG", cbo.GetItemText(cbo.SelectedItem))
        ' blnLockIfOnlyOneFound disables the combo when only one ledger exists, so the user cannot
        ' change the choice.
        Assert.False(cbo.Enabled)
    End Sub

    ' Units of a group after '<Select Units>', by description.
    <Fact> Public Sub UnitsComboListsTheGroupsUnits()
        Exec("DELETE FROM DSDBA.UNITS_OF_MEASURE WHERE GROUP_CODE = 'P6G'")
        Exec("INSERT INTO DSDBA.UNITS_OF_MEASURE (UOM_CODE, DESCRIPTION, GROUP_CODE) VALUES ('P6EA', 'Each', 'P6G'), ('P6BX', 'Box', 'P6G')")
        Dim cbo = OnForm(Of ComboBox)()
        clsTaltavelPopulate.PopulateUoMCombo(Logon(), cbo, True, "P6G")
        ' Box before Each shows the units are sorted by description.
        Assert.Equal({"<Select Units>", "Box", "Each"}, Enumerable.Range(0, cbo.Items.Count).Select(Function(i) cbo.GetItemText(cbo.Items(i))).ToArray())
        Assert.Equal("XXXX", CStr(cbo.SelectedValue))
    End Sub

    ' The document list is cleared and filled with the label's documents in the status; the count is returned.
    ' The comments grid shows a document's (or a requirement's) comments by type, date, user and text.
    <Fact> Public Sub DocumentListShowsMatchingDocuments()
        Exec("DELETE FROM DSDBA.DOC_STATUS WHERE STATUS = 'P6S'")
        Exec("INSERT INTO DSDBA.DOC_STATUS (STATUS, DESCRIPTION) VALUES ('P6S', 'P6 open')")
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'P6DL'")
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, TITLE) VALUES ('P6DL', 'P6DA', 'Doc Ltd')")
        ' Two documents have status P6S and one has ZZ. Only the first two should be listed.
        For Each d In {"P6DL901|P6S", "P6DL902|P6S", "P6DL903|ZZ"}
            Dim a = d.Split("|"c)
            ' Items are deleted before their documents, so no item is left pointing at a removed
            ' document.
            Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @p0", a(0))
            Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @p0", a(0))
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, LEDGER, ACCOUNT, DOCUMENT_DATE) VALUES (@p0, @p1, 'SO', @p2, 'P6DL', 'P6DA', '2026-03-10')", Company, a(0), a(1))
            Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY) VALUES (@p0, @p1, 'P6X', 1, 1)", Company, a(0))
        Next
        Dim lv = OnForm(Of ListView)()
        ' This stale entry must disappear, proving the list is cleared before it is filled.
        lv.Items.Add("stale")
        Assert.Equal(2, clsTaltavelPopulate.PopulateDocumentList(Logon(), False, "SO", "P6DL", "P6S", False, False, Nothing, Nothing, "", False, False, False, lv))
        Assert.Equal({"P6DL901", "P6DL902"}, lv.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
        ' The second column shows the account and its title joined as "account : title".
        Assert.Equal("P6DA : Doc Ltd", lv.Items(0).SubItems(1).Text)
        Dim lb = OnForm(Of ListBox)()
        ' With a ListBox and a document number given instead of a ListView, only P6DL902 matches,
        ' even though the ledger is empty here.
        Assert.Equal(1, clsTaltavelPopulate.PopulateDocumentList(Logon(), False, "SO", "", "P6S", False, False, Nothing, Nothing, "", False, False, False, Nothing, lb, "P6DL902"))
        ' In a ListBox, each document becomes one string, with fields joined by " : ".
        Assert.Equal("P6DL902 : P6DA : Doc Ltd : <none> : P6 open", CStr(lb.Items(0)))
        Exec("DELETE FROM DSDBA.DOCUMENT_COMMENTS WHERE DOCUMENT_NO = 'P6DL901'")
        Exec("INSERT INTO DSDBA.DOCUMENT_COMMENTS (COMPANY, DOCUMENT_NO, COMMENT_TYPE, COMMENTS, COMMENT_DATE, COMMENT_USER) VALUES " &
             "(@p0, 'P6DL901', 'D', 'Call first', '2026-03-11 09:30', 'P6U'), (@p0, 'P6DL901', 'R', 'Chased', '2026-03-12 10:00', 'P6U')", Company)
        Exec("DELETE FROM PCSDBA.D_REQUIREMENT_COMMENTS WHERE REQUIREMENT_ID = 96052")
        Exec("INSERT INTO PCSDBA.D_REQUIREMENT_COMMENTS (COMPANY, REQUIREMENT_ID, COMMENT_TYPE, COMMENTS) VALUES (@p0, 96052, 'F', 'Fit rear')", Company)
        Dim dgv = OnForm(Of DataGridView)()
        ' Turning off the new-row line keeps it out of the row count.
        dgv.AllowUserToAddRows = False
        ' The grid's four columns exist before the fill. The fill writes type, date, user and text
        ' into these existing cells.
        For c As Integer = 0 To 3 : dgv.Columns.Add("c" & c, "c" & c) : Next
        ' Each row is joined into one string and the rows are sorted, so the check does not depend
        ' on the grid's row order.
        Dim rows = Function() dgv.Rows.Cast(Of DataGridViewRow).Select(Function(r) String.Join("|", r.Cells.Cast(Of DataGridViewCell).Select(Function(x) CStr(x.Value)))).OrderBy(Function(x) x).ToArray()
        clsTaltavelPopulate.PopulateCommentsGrid(Logon(), dgv, False, False, "", "", 0, 0, "P6DL901")
        ' Comment types are shown as names: D as General Comment and R as Debt Recovery. Dates are
        ' formatted dd/MM/yyyy HH:mm under the British culture.
        Assert.Equal({"Debt Recovery|12/03/2026 10:00|P6U|Chased", "General Comment|11/03/2026 09:30|P6U|Call first"}, rows())
        ' The second flag switches to requirement comments, and 96052 selects the requirement.
        ' That row has no date or user, so those cells are empty.
        clsTaltavelPopulate.PopulateCommentsGrid(Logon(), dgv, False, True, "", "", 0, 96052, "")
        Assert.Equal({"Fitter's comments|||Fit rear"}, rows())
    End Sub

    ' Parents of a carriage PO are the other orders linked by header Ref2 (Ref2) or line Ref2 (Dx.Ref2).
    <Fact> Public Sub ParentItemListKeepsToLinkedOrders()
        Dim dl = Logon()
        dl.CompanyCode = "P6PI"
        Exec("DELETE FROM DSDBA.DOC_STATUS WHERE STATUS = 'P6PS'")
        Exec("INSERT INTO DSDBA.DOC_STATUS (STATUS, DESCRIPTION) VALUES ('P6PS', 'P6 open')")
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE COMPANY = 'P6PI'")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = 'P6PI'")
        ' Fields are document, header Ref2 and line Ref2. P6PO0001 links by header only, P6PO0002
        ' by line only, and P6PO0003, the current order, by both.
        For Each d In {"P6PO0001|LNK|", "P6PO0002|OTHER|LNK", "P6PO0003|LNK|LNK"}
            Dim a = d.Split("|"c)
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, REFERENCE_2) VALUES ('P6PI', @p0, 'PO', 'P6PS', @p1)", a(0), a(1))
            Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, DESCRIPTION, REFERENCE_2) VALUES ('P6PI', @p0, 'P6PIX', 1, 'Goods', @p1)", a(0), a(2))
        Next
        Dim lv = OnForm(Of ListView)()
        ' Matching on the header leaves P6PO0001; P6PO0003 is left out as the order being viewed.
        ' The return value is the number of rows listed.
        Assert.Equal(1, clsTaltavelPopulate.PopulateParentItemList(dl, "Ref2", "LNK", "P6PO0003", True, False, lv))
        Assert.Equal("P6PO0001", lv.Items(0).SubItems(2).Text)
        ' Matching on the line reference finds P6PO0002 instead, again leaving out P6PO0003.
        Assert.Equal(1, clsTaltavelPopulate.PopulateParentItemList(dl, "Dx.Ref2", "LNK", "P6PO0003", True, False, lv))
        Assert.Equal("P6PO0002", lv.Items(0).SubItems(2).Text)
    End Sub

    ' The account's turnover per year is invoices less credit notes (SI 100 + SC 30 gives 70); unauthorised ones are left out.
    ' Its unpaid items show their performance date; one past the chase days is coloured salmon.
    <Fact> Public Sub TurnoverListNetsCreditsAgainstInvoices()
        Dim dl = Logon()
        dl.CompanyCode = "P6TO"
        Exec("DELETE FROM DSDBA.PERIOD WHERE COMPANY = 'P6TO'")
        ' The row with a NULL period carries the year's title, 2026, which appears in the node
        ' text "Y26 (2026)".
        Exec("INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, COMPANY) VALUES ('Y26', NULL, '2026', '2026-12-31', 'P6TO'), ('Y26', '03', 'Mar', '2026-03-31', 'P6TO')")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = 'P6TO'")
        ' The fields are number, type, status and value. The UA invoice of 500 is unauthorised and
        ' must not count.
        For Each d In {"P6TSI1|SI|A|100", "P6TSC1|SC|A|30", "P6TSI2|SI|UA|500"}
            Dim a = d.Split("|"c)
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, LEDGER, ACCOUNT, DOCUMENT_DATE, HOME_NET_VALUE, DOCUMENT_NET_VALUE) VALUES ('P6TO', @p0, @p1, @p2, 'SL', 'P6TA', '2026-03-10', @p3, @p3)",
                 a(0), a(1), a(2), CDbl(a(3)))
        Next
        Dim lv = OnForm(Of ListView)()
        Assert.Equal(1, clsTaltavelPopulate.PopulateTurnoverList(dl, lv, "SL", "P6TA", "SA"))
        Assert.Equal("Y26 (2026)", lv.Items(0).Text)
        ' 100 of invoices minus 30 of credit notes gives 70, shown with two decimals.
        Assert.Equal("70.00", lv.Items(0).SubItems(1).Text)
        ' With the other code, nothing matches. The count is 0 and the earlier row is gone, so the
        ' list is cleared first.
        Assert.Equal(0, clsTaltavelPopulate.PopulateTurnoverList(dl, lv, "SL", "P6TA", "PU"))
        Assert.Equal(0, lv.Items.Count)
        ' A cutoff date on a German machine (month names in German) still finds the year.
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
        Try
            Assert.Equal(1, clsTaltavelPopulate.PopulateTurnoverList(dl, lv, "SL", "P6TA", "SA", #2026-03-01#))
        Finally
            ' Restoring the culture in Finally keeps later assertions that expect dd/MM/yyyy from
            ' running under German settings.
            UseBritishCulture()
        End Try
        Exec("DELETE FROM SQSDBA.D_DETAILS WHERE COMPANYCODE = 'P6TO'")
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'SL' AND ACCOUNT = 'P6TA'")
        Exec("DELETE FROM PCSDBA.D_DOCUMENT_ITEM_PACKAGE_DETAILS WHERE COMPANY = 'P6TO'")
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, TITLE) VALUES ('SL', 'P6TA', 'Turnover Ltd')")
        ' Both D_DETAILS rows are open (O) SI lines numbered 1 and 2. They pair with the package
        ' rows keyed SI1 and SI2, as the listed numbers below show.
        Exec("INSERT INTO SQSDBA.D_DETAILS (COMPANYCODE, LEDGER, ACCOUNT, DOCTYPE, DOCNUM, DOCDATE, VALUE, DOCCURRENCY, DETAILSTATUS) VALUES " &
             "('P6TO', 'SL', 'P6TA', 'SI', '1', '2026-03-10', 100, 'GBP', 'O'), ('P6TO', 'SL', 'P6TA', 'SI', '2', '2026-03-11', 50, 'GBP', 'O')")
        ' SI1 was performed 30 days ago and SI2 today, so only SI1 is past the 14 chase days
        ' passed below.
        Exec("INSERT INTO PCSDBA.D_DOCUMENT_ITEM_PACKAGE_DETAILS (COMPANY, DOCUMENT_NO, PERFORMANCE_DATE) VALUES ('P6TO', 'SI1', @p0), ('P6TO', 'SI2', @p1)", Date.Today.AddDays(-30), Date.Today)
        Assert.Equal(2, clsTaltavelPopulate.PopulateUnpaidsListView(dl, lv, "SL", "P6TA", "", "GBP", "Doc", Nothing, True, 14))
        Assert.Equal({"SI1", "SI2"}, lv.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(1).Text).ToArray())
        Assert.Equal(Date.Today.ToString("dd/MM/yyyy"), lv.Items(1).SubItems(8).Text)
        ' Thirty days is more than 14, so SI1 is salmon. SI2 keeps the list's own back colour.
        Assert.Equal({Drawing.Color.Salmon, lv.BackColor}, {lv.Items(0).BackColor, lv.Items(1).BackColor})
    End Sub

    ' Weekly cells become running balances of stock, demand and supply; the first week below zero is orange.
    <Fact> Public Sub AvailabilityGridRunsWeeklyBalances()
        Dim dl = Logon()
        dl.CompanyCode = "P6AV"
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE COMPANY = 'P6AV'")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = 'P6AV'")
        ' The sales order takes 8 on 11 March and the purchase order brings 10 on 17 March. Both
        ' items are still fully undelivered.
        For Each d In {"P6AVSO|SO|AO|8|2026-03-11", "P6AVPO|PO|AO|10|2026-03-17"}
            Dim a = d.Split("|"c)
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, DOCUMENT_DATE) VALUES ('P6AV', @p0, @p1, @p2, '2026-03-01')", a(0), a(1), a(2))
            Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, QUANTITY, DELIVERED_QUANTITY, STATUS, DELIVERY_DATE) VALUES ('P6AV', @p0, 'P6AVI', 1, @p1, 0, 'B', @p2)",
                 a(0), CDbl(a(3)), Date.Parse(a(4)))
        Next
        Dim dgv = OnForm(Of DataGridView)()
        For c As Integer = 0 To 7 : dgv.Columns.Add("c" & c, "c" & c) : Next
        dgv.AllowUserToAddRows = False
        ' Column 4 holds the starting stock of 5. Columns 5 to 7 are the weekly cells the fill
        ' overwrites.
        dgv.Rows.Add("", "P6AVI", "", "", 5, 0, 0, 0)
        ' From 2 March to 16 March in steps of 7 days gives three weeks: 2, 9 and 16 March,
        ' written into columns 5, 6 and 7.
        CloseMessageBoxes(Sub() clsTaltavelPopulate.PopulateExistingAvailabilityGrid(dl, "P6", False, False, False, dgv, "", New Date(2026, 3, 2), New Date(2026, 3, 16), 7, "P6AV"))
        ' Week of 2 March: 5. Week of 9 March: 5 − 8 = −3. Week of 16 March: −3 + 10 = 7.
        Assert.Equal({5.0, -3.0, 7.0}, {5, 6, 7}.Select(Function(c) CDbl(dgv.Rows(0).Cells(c).Value)).ToArray())
        ' The week of 9 March is the first to go below zero, so it is orange. The recovered week
        ' after it is light green.
        Assert.Equal(Drawing.Color.Orange, dgv.Rows(0).Cells(6).Style.BackColor)
        Assert.Equal(Drawing.Color.LightGreen, dgv.Rows(0).Cells(7).Style.BackColor)
    End Sub

End Class
