' The search and selection dialogs, the document correctors and the library's user controls,
' opened as a calling program opens them: created with New, properties set, shown under
' Xvfb, controls set as a user would, then what is saved or returned is checked.

Public Class SearchAndCorrectorFormTests

    ''' <summary>A logon of its own company (P9C), so the lists these dialogs load hold only this file's rows.</summary>
    Private Shared Function P9CLogon() As clsDatabaseLogon
        ' Changes the shared logon in place and returns it. Every test that needs another setting
        ' (DreamVersion, LicenceDetails) applies it to the returned object after this call.
        Dim dl As clsDatabaseLogon = Logon()
        dl.CompanyCode = "P9C"
        dl.AppAndVersion = {"", "", "P9 Tests", "", ""}
        dl.UserName = "P9USER"
        Return dl
    End Function

    Private Shared Sub SelectRow(lvw As ListView, text As String)
        ' Only the item's own Text (its first column) is compared, never subitems. First throws
        ' when no row has that text, so a missing row fails the test here rather than at a later
        ' assert.
        lvw.Items.Cast(Of ListViewItem).First(Function(i) i.Text = text).Selected = True
    End Sub

    <Fact>
    Public Sub SearchAccounts_ReturnsCodeOrCodeAndDescription_EmptyOnCancel()
        ' Two literal rows give the dialog a fixed list without touching any table: code
        ' "100"/"Cash" and "200"/"Bank".
        Dim sql As String = "SELECT '100' AS CODE, 'Cash' AS DESCR UNION ALL SELECT '200', 'Bank'"
        ' The same pick is made twice. With IncDescription off, ReturnString is the code alone
        ' ("200"). With it on, it is code and description joined by "|" ("200|Bank").
        For Each incDesc As Boolean In {False, True}
            Using frm As New frmSearchAccounts
                frm.DatabaseLogon = P9CLogon()
                frm.QueryString = sql
                frm.ColumnHeadings = {"Account", "Name"}
                frm.IncDescription = incDesc
                ShowDialogWith(frm,
                    Sub(f)
                        Dim lvw As ListView = Ctl(Of ListView)(f, "lvwSearch")
                        ' The second entry of ColumnHeadings appears on column 1, so headings are
                        ' applied to columns by position.
                        Assert.Equal("Name", lvw.Columns(1).Text)
                        SelectRow(lvw, "200")
                        Ctl(Of Button)(f, "btnOK").PerformClick()
                    End Sub)
                ' ReturnString is read after the dialog has closed but before Using disposes the
                ' form.
                Assert.Equal(If(incDesc, "200|Bank", "200"), frm.ReturnString)
            End Using
        Next
        ' A row is selected before Cancel, so the empty ReturnString shows that Cancel discards a
        ' selection, not merely that nothing was chosen.
        Using frm As New frmSearchAccounts
            frm.DatabaseLogon = P9CLogon()
            frm.QueryString = sql
            frm.ColumnHeadings = {"Account", "Name"}
            ShowDialogWith(frm,
                Sub(f)
                    SelectRow(Ctl(Of ListView)(f, "lvwSearch"), "100")
                    Ctl(Of Button)(f, "btnCancel").PerformClick()
                End Sub)
            Assert.Equal("", frm.ReturnString)
        End Using
    End Sub

    <Fact>
    Public Sub SearchAndNext_SelectsFirstThenNextMatchingRow()
        ' The grid sits on a host form that is shown first, so it is on screen while the search
        ' dialog, opened inside the host's lambda, moves its selection.
        Using host As New Form, grid As New DataGridView
            ' With no blank new-row line and single full-row selection, row indices match the six
            ' added names and only one row can be selected at a time.
            grid.AllowUserToAddRows = False
            grid.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            grid.MultiSelect = False
            grid.Columns.Add("c0", "Code")
            grid.Columns.Add("c1", "Name")
            For Each n As String In {"Apple", "Banana", "Apricot", "Cherry", "Crate 12", "Crate #2"}
                ' The Code column holds the first three letters upper-cased ("Apple" gives "APP",
                ' "Apricot" gives "APR"). GridCol = 1 makes the search look at the Name column
                ' only.
                grid.Rows.Add(n.Substring(0, 3).ToUpper, n)
            Next
            host.Controls.Add(grid)
            ShowDialogWith(host,
                Sub(h)
                    Using frm As New frmSearchAndNext
                        frm.GridToSearch = grid
                        frm.GridCol = 1
                        frm.FormCaption = "Find fruit"
                        ShowDialogWith(frm,
                            Sub(f)
                                Assert.Equal("Find fruit", f.Text)
                                ' "Ap" matches Apple (row 0) and Apricot (row 2). Find selects the
                                ' first match, and Find Next skips Banana (row 1) to reach row 2.
                                Ctl(Of TextBox)(f, "txtFind").Text = "Ap"
                                Ctl(Of Button)(f, "btnFind").PerformClick()
                                Assert.True(grid.Rows(0).Selected)
                                Ctl(Of Button)(f, "btnFindNext").PerformClick()
                                Assert.True(grid.Rows(2).Selected)
                                ' "#" is text to find, not a digit wildcard.
                                Ctl(Of TextBox)(f, "txtFind").Text = "Crate #"
                                ' Rows 4 and 5 are "Crate 12" and "Crate #2". Read as a digit
                                ' pattern, "Crate #" would match row 4 first, so selecting row 5
                                ' shows that the text is compared literally.
                                Ctl(Of Button)(f, "btnFind").PerformClick()
                                Assert.True(grid.Rows(5).Selected)
                            End Sub)
                    End Using
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SearchItems_ReturnsChosenItem_InactiveOnlyWhenTicked()
        ' Removes this company's item rows left by earlier runs, module rows before the items they
        ' name, so the lists below hold exactly the three rows inserted next.
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = 'P9C'")
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = 'P9C'")
        ' Each triple is item ID, STATUS and module description. P9BOLTX, with status "I", is the
        ' row expected only once inactive items are included.
        For Each it In {({"P9BOLT", "A", "Steel bolt"}), ({"P9BOLTX", "I", "Old bolt"}), ({"P9NUT", "A", "Nut"})}
            Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS) VALUES ('P9C', @p0, @p1)", it(0), it(1))
            Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION) VALUES ('P9C', @p0, 'SA', @p1)", it(0), it(2))
        Next
        Using frm As New frmSearchItems
            frm.DatabaseLogon = P9CLogon()
            frm.ProgramModule = "SA"
            ShowDialogWith(frm,
                Sub(f)
                    Dim lvw As ListView = Ctl(Of ListView)(f, "lvwSearch")
                    ' The criterion is typed in lower case yet finds P9BOLT, so the match ignores
                    ' case. P9BOLTX also contains the text but is left out while inactive items
                    ' are excluded.
                    Ctl(Of TextBox)(f, "txtCriterion").Text = "p9bolt"
                    Ctl(Of Button)(f, "btnSearch").PerformClick()
                    Assert.Equal({"P9BOLT"}, lvw.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                    Ctl(Of CheckBox)(f, "chkIncInactive").Checked = True
                    Ctl(Of Button)(f, "btnSearch").PerformClick()
                    ' Ticking the box and searching again lists both bolts. P9NUT never matches
                    ' "p9bolt".
                    Assert.Equal(2, lvw.Items.Count)
                    SelectRow(lvw, "P9BOLTX")
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' The result carries the item code and the description from MODULE_ITEMS for module
            ' "SA", here "Old bolt".
            Assert.Equal("P9BOLTX", frm.SearchResult.strCode)
            Assert.Equal("Old bolt", frm.SearchResult.strDescription)
        End Using
    End Sub

    <Fact>
    Public Sub SearchListDouble_FiltersAndReturnsChosenRow()
        Using frm As New frmSearchListDouble
            frm.DatabaseLogon = P9CLogon()
            frm.QueryString = "SELECT 'C1' AS CODE, 'Red paint' AS DESCR UNION ALL SELECT 'C2', 'Blue paint' UNION ALL SELECT 'C3', 'Red brick'"
            frm.ColumnHeadings = {"Code", "Description"}
            ShowDialogWith(frm,
                Sub(f)
                    Dim lvw As ListView = Ctl(Of ListView)(f, "lvwSearch")
                    ' All three rows of the query are listed on load, before any filter or search.
                    Assert.Equal(3, lvw.Items.Count)
                    Ctl(Of TextBox)(f, "txtSearch").Text = "Red"
                    ' Filtering on "Red" keeps C1 and C3 and lists C3 first: "Red brick" sorts
                    ' before "Red paint", so the filtered list is in description order.
                    Ctl(Of Button)(f, "btnFilter").PerformClick()
                    Assert.Equal({"C3", "C1"}, lvw.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                    Ctl(Of TextBox)(f, "txtSearch").Text = "paint"
                    ' Within the filtered list, "paint" matches only C1. OK then returns C1
                    ' without an explicit row click, so Search leaves its match selected.
                    Ctl(Of Button)(f, "btnSearch").PerformClick()
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.Equal("C1", frm.SearchResult.strCode)
            Assert.Equal("Red paint", frm.SearchResult.strDescription)
        End Using
        ' The searched text is matched as text: "#5" is not "any digit, then 5".
        Using frm As New frmSearchListDouble
            frm.DatabaseLogon = P9CLogon()
            frm.QueryString = "SELECT 'B15' AS CODE, 'Box 15' AS DESCR UNION ALL SELECT 'C5', 'Crate #5'"
            frm.ColumnHeadings = {"Code", "Description"}
            ShowDialogWith(frm,
                Sub(f)
                    ' "Box 15" holds a digit followed by 5, so a pattern reading of "#5" would
                    ' find B15. Getting C5 shows the text "#5" is matched literally.
                    Ctl(Of TextBox)(f, "txtSearch").Text = "#5"
                    Ctl(Of Button)(f, "btnSearch").PerformClick()
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.Equal("C5", frm.SearchResult.strCode)
        End Using
    End Sub

    <Fact>
    Public Sub SearchListTriple_ReturnsIdCodeAndDescription_DatesDayFirst()
        Using frm As New frmSearchListTriple
            frm.DatabaseLogon = P9CLogon()
            ' DUE is a real datetime (15 March and 1 April 2024), so the day-first display below
            ' comes from the form's own formatting.
            frm.QueryString = "SELECT 7 AS ID, 'Q7' AS CODE, CAST('2024-03-15' AS datetime) AS DUE UNION ALL SELECT 8, 'Q8', CAST('2024-04-01' AS datetime)"
            frm.ColumnHeadings = {"ID", "Code", "Due"}
            ' SearchCode makes the typed text match the code column. "q8" finds "Q8" despite the
            ' case difference.
            frm.SearchCode = True
            ShowDialogWith(frm,
                Sub(f)
                    Dim lvw As ListView = Ctl(Of ListView)(f, "lvwSearch")
                    ' 15 March 2024 is shown as "15/03/2024", day first.
                    Assert.Equal("15/03/2024", lvw.Items(0).SubItems(2).Text)
                    Ctl(Of TextBox)(f, "txtSearch").Text = "q8"
                    Ctl(Of Button)(f, "btnSearch").PerformClick()
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' intID comes from the first column, strCode from the second, and strDescription from
            ' the third as displayed: the date string "01/04/2024", not the raw datetime.
            Assert.Equal(8, frm.SearchResult.intID)
            Assert.Equal("Q8", frm.SearchResult.strCode)
            Assert.Equal("01/04/2024", frm.SearchResult.strDescription)
        End Using
        ' Searching by description lists the rows in description order.
        Using frm As New frmSearchListTriple
            frm.DatabaseLogon = P9CLogon()
            ' Rows are given Zinc first and Brass second. Without SearchCode, the assert below
            ' expects them listed Brass, Zinc.
            frm.QueryString = "SELECT 1 AS ID, 'A1' AS CODE, 'Zinc' AS DESCR UNION ALL SELECT 2, 'B2', 'Brass'"
            frm.ColumnHeadings = {"ID", "Code", "Description"}
            ShowDialogWith(frm,
                Sub(f)
                    Dim lvw As ListView = Ctl(Of ListView)(f, "lvwSearch")
                    Assert.Equal({"Brass", "Zinc"}, lvw.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text).ToArray())
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub SelectDocTypeSelections_ListsTicked_ReturnsLabelAndTitle()
        ' Only this company's prototypes are cleared. DOC_TYPES has no company column, so it is
        ' touched only when SO and SI are not both present.
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = 'P9C'")
        If CInt(Scalar("SELECT COUNT(*) FROM DSDBA.DOC_TYPES WHERE DOCUMENT_TYPE IN ('SO', 'SI')")) < 2 Then
            ' If one of the two types is missing, both are deleted and re-inserted, so the
            ' multi-row insert cannot hit an existing row.
            Exec("DELETE FROM DSDBA.DOC_TYPES WHERE DOCUMENT_TYPE IN ('SO', 'SI')")
            Exec("INSERT INTO DSDBA.DOC_TYPES (MODULE, DOCUMENT_TYPE, DESCRIPTION) VALUES ('SA', 'SO', 'Sales Order'), ('SA', 'SI', 'Sales Invoice')")
        End If
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE) VALUES ('P9C', 'SO', 'P9 Order', 'P9SO', 'T')")
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE) VALUES ('P9C', 'SI', 'P9 Invoice', 'P9SI', 'T')")
        ' This third prototype has TEMPLATE_PROTOTYPE 'N'. The list below holds two rows, so it is
        ' left out and only the two 'T' prototypes appear.
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE) VALUES ('P9C', 'SI', 'P9 Not template', 'P9NT', 'N')")
        Using frm As New frmSelectDocTypeSelections
            frm.DatabaseLogon = P9CLogon()
            frm.ProgramModule = "SA"
            ShowDialogWith(frm,
                Sub(f)
                    Dim lvw As ListView = Ctl(Of ListView)(f, "lvwSearch")
                    Assert.Equal(2, lvw.Items.Count)
                    ' With module SA and these prototypes, the Debits box is expected disabled.
                    Assert.False(Ctl(Of CheckBox)(f, "chkDebits").Enabled)
                    ' Unticking Orders drops the SO prototype P9SO and leaves P9SI. The list
                    ' refreshes on the tick change, without pressing a button.
                    Ctl(Of CheckBox)(f, "chkOrders").Checked = False
                    Assert.Equal({"P9SI"}, lvw.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).ToArray())
                    lvw.Items(0).Selected = True
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' strCode holds DOCUMENT_LABEL and strDescription holds DOCUMENT_TITLE.
            Assert.Equal("P9SI", frm.SearchResult.strCode)
            Assert.Equal("P9 Invoice", frm.SearchResult.strDescription)
        End Using
    End Sub

    <Fact>
    Public Sub SelectDocument_ListsTypeAndStatus_ShowsLines_ReturnsDoubleClickedOrOKedDocument()
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE COMPANY = 'P9C'")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = 'P9C'")
        ' DOC_STATUS has no company column, so the two test statuses are removed by value before
        ' being re-inserted.
        Exec("DELETE FROM DSDBA.DOC_STATUS WHERE STATUS IN ('P9O', 'P9X')")
        Exec("INSERT INTO DSDBA.DOC_STATUS (STATUS, DESCRIPTION) VALUES ('P9O', 'P9 open'), ('P9X', 'P9 closed')")
        ' Units of measure are shared by all companies, so P9EA is added only when absent.
        If CInt(Scalar("SELECT COUNT(*) FROM DSDBA.UNITS_OF_MEASURE WHERE UOM_CODE = 'P9EA'")) = 0 Then
            Exec("INSERT INTO DSDBA.UNITS_OF_MEASURE (UOM_CODE, SYMBOL, DESCRIPTION) VALUES ('P9EA', 'ea', 'Each')")
        End If
        ' Each array is document number, type, status and account title. Only P9SO1 and P9SO2 are
        ' type SO with status P9O. P9SO3 (closed) and P9PO1 (a PO) should be filtered out.
        For Each d In {({"P9SO1", "SO", "P9O", "Alpha Ltd"}), ({"P9SO2", "SO", "P9O", "Beta Ltd"}), ({"P9SO3", "SO", "P9X", "Gamma Ltd"}), ({"P9PO1", "PO", "P9O", "Delta Ltd"})}
            ' REFERENCE_1 is "R-" followed by the document number, for example "R-P9SO2", which
            ' the ExtraField1 column should show.
            Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, ACCOUNT_TITLE, DOCUMENT_DATE, REFERENCE_1) VALUES ('P9C', @p0, @p1, @p2, @p3, @p4, @p5)", d(0), d(1), d(2), d(3), New Date(2024, 2, 1), "R-" & d(0))
        Next
        ' Only P9SO2 gets a line, with unit P9EA, whose symbol "ea" is what the lines list shows.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, DESCRIPTION, QUANTITY, UOM_CODE) VALUES ('P9C', 'P9SO2', 'P9WIDGET', 1, 'Widget', 4, 'P9EA')")
        Using frm As New frmSelectDocument
            frm.DatabaseLogon = P9CLogon()
            frm.MyRegistryKey = "Software\FenbeNixP9Tests\SelectDocument"
            frm.DocumentType = "SO"
            ' StatusesBracketed is a bracketed, quoted list, written as it would appear after IN
            ' in SQL.
            frm.StatusesBracketed = "('P9O')"
            frm.ExtraField1 = "REFERENCE_1"
            frm.ExtraField1Alias = "Ref 1"
            ShowDialogWith(frm,
                Sub(f)
                    Dim lvw As ListView = Ctl(Of ListView)(f, "lvwDocuments")
                    ' Sorting the texts first makes this check independent of the order the dialog
                    ' lists documents in.
                    Assert.Equal({"P9SO1", "P9SO2"}, lvw.Items.Cast(Of ListViewItem).Select(Function(i) i.Text).OrderBy(Function(t) t).ToArray())
                    Dim so2 As ListViewItem = lvw.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "P9SO2")
                    ' Subitem 3 shows the status description from DOC_STATUS rather than the code,
                    ' and subitem 4 shows REFERENCE_1 under ExtraField1.
                    Assert.Equal("P9 open", so2.SubItems(3).Text)
                    Assert.Equal("R-P9SO2", so2.SubItems(4).Text)
                    ' Selecting a document fills lvwItems with its lines straight away. They are
                    ' checked without any button press.
                    so2.Selected = True
                    Dim items As ListView = Ctl(Of ListView)(f, "lvwItems")
                    Assert.Equal("P9WIDGET", items.Items(0).Text)
                    Assert.Equal("ea", items.Items(0).SubItems(4).Text)
                    ' OnDoubleClick is protected, so it is called by reflection to raise
                    ' DoubleClick as a user would. That alone closes the dialog and sets
                    ' DocumentNo.
                    GetType(ListView).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(lvw, {EventArgs.Empty})
                End Sub)
            Assert.Equal("P9SO2", frm.DocumentNo)
        End Using
        ' Pressing OK with a row selected returns that row's number. With nothing selected it
        ' still returns OK, and DocumentNo is "".
        For Each strPick In {"P9SO1", ""}
            Using frm As New frmSelectDocument With {.DatabaseLogon = P9CLogon(), .MyRegistryKey = "Software\FenbeNixP9Tests\SelectDocument", .DocumentType = "SO", .StatusesBracketed = "('P9O')"}
                Assert.Equal(DialogResult.OK, ShowDialogWith(frm,
                    Sub(f)
                        Dim lvw As ListView = Ctl(Of ListView)(f, "lvwDocuments")
                        ' Clears any selection the dialog made while loading, so the "" case
                        ' really has no row selected.
                        lvw.SelectedItems.Clear()
                        If strPick <> "" Then lvw.Items.Cast(Of ListViewItem).First(Function(i) i.Text = strPick).Selected = True
                        ' The OK role is played by btnAction, which must be visible for a click to
                        ' act.
                        Dim btnOK As Button = Ctl(Of Button)(f, "btnAction")
                        Assert.True(btnOK.Visible)
                        Click(btnOK)
                    End Sub))
                Assert.Equal(strPick, frm.DocumentNo)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub SelectHierarchicalKLK_ReturnsItemKey_EmptyForFolder_CanxOnCancel()
        Exec("DELETE FROM SQSDBA.D_KEYLISTKEY WHERE KEYLIST = 'P9KL'")
        Exec("INSERT INTO SQSDBA.D_KEYLISTKEY (KEYLIST, KEYLISTKEY, TITLE, FOLDER) VALUES ('P9KL', 'FLD1', 'Fruit', 1)")
        ' IDs are generated by the table, so each folder's ID is read back to serve as
        ' PARENT_NODE_ID for its children.
        Dim fld As Integer = CInt(Scalar("SELECT ID FROM SQSDBA.D_KEYLISTKEY WHERE KEYLIST = 'P9KL' AND KEYLISTKEY = 'FLD1'"))
        Exec("INSERT INTO SQSDBA.D_KEYLISTKEY (KEYLIST, KEYLISTKEY, TITLE, FOLDER, PARENT_NODE_ID) VALUES ('P9KL', 'SUB1', 'Citrus', 1, @p0)", fld)
        Dim subFld As Integer = CInt(Scalar("SELECT ID FROM SQSDBA.D_KEYLISTKEY WHERE KEYLIST = 'P9KL' AND KEYLISTKEY = 'SUB1'"))
        Exec("INSERT INTO SQSDBA.D_KEYLISTKEY (KEYLIST, KEYLISTKEY, TITLE, FOLDER, PARENT_NODE_ID) VALUES ('P9KL', 'APPLE', 'Apple', 0, @p0)", fld)
        ' The tree is FLD1 (folder) holding SUB1 (folder) and APPLE (item), with LEMON (item)
        ' under SUB1.
        Exec("INSERT INTO SQSDBA.D_KEYLISTKEY (KEYLIST, KEYLISTKEY, TITLE, FOLDER, PARENT_NODE_ID) VALUES ('P9KL', 'LEMON', 'Lemon', 0, @p0)", subFld)
        Using frm As New frmSelectHierarchicalKLK
            frm.DatabaseLogon = P9CLogon()
            frm.KeyList = "P9KL"
            frm.ExistingSelection = "APPLE"
            ShowDialogWith(frm,
                Sub(f)
                    Dim tv As TreeView = Ctl(Of TreeView)(f, "tvKeyListKeys")
                    ' ExistingSelection preselects the node whose Name is that KEYLISTKEY, even
                    ' though the node sits inside a folder.
                    Assert.Equal("APPLE", tv.SelectedNode.Name)
                    ' A single root node sits above the top-level folders, and child nodes are
                    ' keyed by KEYLISTKEY, so the path is root, FLD1, SUB1, LEMON.
                    tv.SelectedNode = tv.Nodes(0).Nodes("FLD1").Nodes("SUB1").Nodes("LEMON")
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.Equal("LEMON", frm.ReturnKeyListKey)
        End Using
        Using frm As New frmSelectHierarchicalKLK
            frm.DatabaseLogon = P9CLogon()
            frm.KeyList = "P9KL"
            ShowDialogWith(frm,
                Sub(f)
                    Dim tv As TreeView = Ctl(Of TreeView)(f, "tvKeyListKeys")
                    tv.SelectedNode = tv.Nodes(0).Nodes("FLD1").Nodes("SUB1")
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' Choosing a folder returns "" rather than the folder's key.
            Assert.Equal("", frm.ReturnKeyListKey)
        End Using
        Using frm As New frmSelectHierarchicalKLK
            frm.DatabaseLogon = P9CLogon()
            frm.KeyList = "P9KL"
            frm.ExistingSelection = "APPLE"
            ShowDialogWith(frm, Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
            ' Cancel returns "CANX" even when a selection existed, so callers can tell a cancel
            ' apart from a folder pick ("").
            Assert.Equal("CANX", frm.ReturnKeyListKey)
        End Using
    End Sub

    <Fact>
    Public Sub ReopenOrCloseOrder_TickedClosedLineReopens_OpenLineCloses_HeaderFollows()
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO IN ('P9CPO57', 'P9CSO57')")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO IN ('P9CPO57', 'P9CSO57')")
        ' The header starts in status P9B with an empty invoice status. The assertions below check
        ' how both change.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS, INVOICE_STATUS, DOCUMENT_DATE, CREATED_DATE, CREATOR, PROTOTYPE_NO, DOCUMENT_TITLE, DOCUMENT_CURRENCY) VALUES ('P9C', 'P9CPO57', 'PO', 'P9B', '', @p0, @p0, 'P9USER', 0, 'Order', 'GBP')", New Date(2024, 2, 1))
        ' Line P9A is fully delivered and closed (10 of 10, D, Y). P9B is part delivered (3 of 10)
        ' and open. P9C is undelivered and open.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, DESCRIPTION, QUANTITY, DELIVERED_QUANTITY, STATUS, COMPLETE) VALUES " &
             "('P9C', 'P9CPO57', 'P9A', 1, 'A', 10, 10, 'D', 'Y'), ('P9C', 'P9CPO57', 'P9B', 2, 'B', 10, 3, 'P9B', 'N'), ('P9C', 'P9CPO57', 'P9C', 3, 'C', 5, 0, 'P9B', 'N')")
        ' The form class name is spelt frmRepoenOrCloseOrder.
        Using frm As New frmRepoenOrCloseOrder
            frm.DatabaseLogon = P9CLogon()
            frm.DocumentNo = "P9CPO57"
            Dim seen As New List(Of String)
            ' Message boxes raised by the form are answered, and their texts are collected in seen
            ' for the assert after closing.
            AnswerMessageBoxes(frm, seen:=seen)
            ShowDialogWith(frm,
                Sub(f)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvItems")
                    ' All three lines are listed, whatever their status.
                    Assert.Equal(3, grid.Rows.Count)
                    For Each r As DataGridViewRow In grid.Rows
                        ' Column 7 is the tick column. Closed P9A and open P9B are ticked, and P9C
                        ' is left alone.
                        If CStr(r.Cells(0).Value) = "P9A" OrElse CStr(r.Cells(0).Value) = "P9B" Then r.Cells(7).Value = 1
                    Next
                    ' The PI option is the invoice status written to the ticked lines and the
                    ' header.
                    Ctl(Of RadioButton)(f, "rbPI").Checked = True
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.True(frm.ActionTaken)
            Assert.Contains("All selected items were re-opened or closed!", seen)
        End Using
        Dim lines As DataTable = Table("SELECT ITEM_ID, STATUS, COMPLETE, INVOICE_STATUS FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P9CPO57' ORDER BY ITEM_ID")
        ' In ITEM_ID order: closed P9A reopens to PD/N, open P9B closes to D/Y, and both get
        ' invoice status PI. Unticked P9C keeps P9B/N with a null invoice status, shown as ""
        ' through the DBNull test.
        Assert.Equal({"PD|N|PI", "D|Y|PI", "P9B|N|"}, lines.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("STATUS")) & "|" & CStr(r("COMPLETE")) & "|" & If(r("INVOICE_STATUS") Is DBNull.Value, "", CStr(r("INVOICE_STATUS")))).ToArray())
        ' The header follows the lines: status PD, invoice status PI and MATCHED "N".
        Dim head As DataRow = Table("SELECT STATUS, INVOICE_STATUS, MATCHED FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P9CPO57'").Rows(0)
        Assert.Equal("PD", CStr(head("STATUS")))
        Assert.Equal("PI", CStr(head("INVOICE_STATUS")))
        Assert.Equal("N", CStr(head("MATCHED")))
    End Sub

    ''' <summary>A document header as the correctors retrieve it (company P9C).</summary>
    Private Shared Sub MakeP9CDoc(no As String, type As String, extraCols As String, extraVals As String)
        ' Lines, then the header, are deleted by document number alone, whatever company owns
        ' them, so each call starts from one fresh header.
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = @p0", no)
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = @p0", no)
        ' extraCols and extraVals are pasted into the SQL as text. Each must begin with ", " and
        ' name as many values as columns. PROTOTYPE_NO 959 is reused as the MATCH_NO in the refs
        ' test.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, DOCUMENT_DATE, CREATED_DATE, CREATOR, PROTOTYPE_NO, DOCUMENT_TITLE, STATUS, ACCOUNT_TITLE, DOCUMENT_CURRENCY, DOCUMENT_EXCH_RATE, GOODS_OR_SERVICE, COMMITMENTS" & extraCols & ") " &
             "VALUES ('P9C', @p0, @p1, @p2, @p2, 'P9USER', 959, 'P9 doc', 'P9B', 'P9 Customer', 'GBP', 1, 'G', 'N'" & extraVals & ")", no, type, New Date(2024, 3, 1))
    End Sub

    <Fact>
    Public Sub DocCorrector_SavesCheckedFinanceReference_RefusesUnknownOne()
        ' ACCOUNTING_DOC_NUM "INV.100" is split at the dot, giving type "INV" and number "100" on
        ' load.
        MakeP9CDoc("P9CDC58", "SI", ", ACCOUNTING_DOC_NUM", ", 'INV.100'")
        Exec("DELETE FROM SQSDBA.M_DOCUMENT WHERE COMPANYCODE = 'P9C'")
        ' Only SINV 1234 exists as a finance document for P9C, so 999 must be refused and 1234
        ' accepted.
        Exec("INSERT INTO SQSDBA.M_DOCUMENT (DOCTYPE, DOCNUM, COMPANYCODE) VALUES ('SINV', '1234', 'P9C')")
        Using frm As New frmDocCorrector
            frm.DatabaseLogon = P9CLogon()
            frm.MyRegistryKey = "Software\FenbeNixP9Tests\DocCorrector"
            frm.DocumentNo = "P9CDC58"
            Dim seen As New List(Of String)
            AnswerMessageBoxes(frm, seen:=seen)
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("INV", Ctl(Of TextBox)(f, "txtDocType").Text)
                    Assert.Equal("100", Ctl(Of TextBox)(f, "txtDocNum").Text)
                    Ctl(Of TextBox)(f, "txtDocType").Text = "SINV"
                    Ctl(Of TextBox)(f, "txtDocNum").Text = "999"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                    ' After the refused save the form is still visible, so a failed check leaves
                    ' the user on the form to correct it.
                    Assert.True(f.Visible)
                    Assert.Contains("Finance document SINV.999 doesn't exist!", seen)
                    ' "1,234" is refused as non-numeric, even though it reads as 1234 with a group
                    ' separator.
                    Ctl(Of TextBox)(f, "txtDocNum").Text = "1,234"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                    Assert.Contains("You must enter a numeric value as the document number!", seen)
                    Ctl(Of TextBox)(f, "txtDocNum").Text = "1234"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
        End Using
        ' The saved value is type, a dot, then number: "SINV.1234".
        Assert.Equal("SINV.1234", CStr(Scalar("SELECT ACCOUNTING_DOC_NUM FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P9CDC58'")))
    End Sub

    <Fact>
    Public Sub DocCorrectorRefs_SavesHeaderAndRelatedGoodsDocument()
        ' The calling program holds its system settings (department and division captions) in the library's globals.
        If clsFenbeNixCommonGlobals.gcSS Is Nothing Then
            ' Defaults are set only when no settings object exists yet, so settings made elsewhere
            ' in the run are kept.
            clsFenbeNixCommonGlobals.gcSS = New clsSystemSettings
            clsFenbeNixCommonGlobals.gcSS.SetDefaults()
        End If
        MakeP9CDoc("P9CDR59", "SI", ", REFERENCE, DELIVERY_DATE", ", 'old ref', '2024-03-05'")
        ' The DS document starts with the same reference and delivery date as the invoice, so its
        ' change below can only come from the related-document update.
        MakeP9CDoc("P9CDS59", "DS", ", REFERENCE, DELIVERY_DATE", ", 'old ref', '2024-03-05'")
        Exec("DELETE FROM DSDBA.DOCUMENT_XREF WHERE MATCH_NO = 959")
        ' Both documents share MATCH_NO 959, which is what links the DS goods document to invoice
        ' P9CDR59.
        Exec("INSERT INTO DSDBA.DOCUMENT_XREF (MATCH_NO, DOCUMENT_NO, DOCUMENT_TYPE) VALUES (959, 'P9CDR59', 'SI'), (959, 'P9CDS59', 'DS')")
        Using frm As New frmDocCorrectorRefs
            frm.DatabaseLogon = P9CLogon()
            frm.MyRegistryKey = "Software\FenbeNixP9Tests\DocCorrectorRefs"
            frm.DocumentNo = "P9CDR59"
            frm.UDIMethod = "STD"
            Dim seen As New List(Of String)
            AnswerMessageBoxes(frm, seen:=seen)
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("P9 Customer", Ctl(Of TextBox)(f, "txtAccountTitle").Text)
                    Assert.Equal("old ref", Ctl(Of TextBox)(f, "txtReference").Text)
                    Ctl(Of TextBox)(f, "txtReference").Text = "P9 new ref"
                    Ctl(Of CheckBox)(f, "chkHideWarnings").Checked = True
                    ' Ticking Goods extends the save to related goods documents, as the count in
                    ' the message below shows.
                    Ctl(Of CheckBox)(f, "chkGoods").Checked = True
                    Ctl(Of CheckBox)(f, "chkClose").Checked = True
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' The confirmation counts the related goods documents updated: one here.
            Assert.Contains("Document updated OK." & vbCrLf & "And 1 related goods documents updated successfully.", seen)
        End Using
        Assert.Equal("P9 new ref", CStr(Scalar("SELECT REFERENCE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P9CDR59'")))
        ' The DS document received the same new reference as the invoice.
        Assert.Equal("P9 new ref", CStr(Scalar("SELECT REFERENCE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P9CDS59'")))
    End Sub

    <Fact>
    Public Sub DocCorrectorVAT_SavesNewVatAccountAndAmounts()
        Exec("DELETE FROM DSDBA.VAT_RATES WHERE TAX_CODE = 'P9V'")
        ' P9V is 17.5% from 2008-01-01 and 20% from 2011-01-04. The document is dated 2024-03-01,
        ' so the fetched rate is 20%.
        Exec("INSERT INTO DSDBA.VAT_RATES (TAX_CODE, TAX_RATE, EFFECTIVE_FROM) VALUES ('P9V', 17.5, '2008-01-01'), ('P9V', 20, '2011-01-04')")
        Exec("DELETE FROM SQSDBA.M_LEDGER WHERE LEDGER = 'P9X'")
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'P9X'")
        Exec("DELETE FROM SQSDBA.M_TAXACCOUNT WHERE LEDGER = 'P9X'")
        Exec("INSERT INTO SQSDBA.M_LEDGER (LEDGER, TYPE, TITLE, COMPANYCODE) VALUES ('P9X', 'X', 'P9 VAT', 'P9C')")
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, TITLE, COMPANYCODE) VALUES ('P9X', 'P9VAT20', 'Output VAT', 'P9C')")
        ' Tax account P9VAT20 runs from 2011-01-04 to 2099-12-31, so Get rate offers it as the
        ' account for the 20% rate.
        Exec("INSERT INTO SQSDBA.M_TAXACCOUNT (LEDGER, ACCOUNT, STARTDATE, ENDDATE, TAXSTATUS, AUTOMATIC, COMPANYCODE) VALUES ('P9X', 'P9VAT20', '2011-01-04', '2099-12-31', 'O', 'Y', 'P9C')")
        ' The header starts with code P9V, account P9VAT17 and totals of 17.5.
        MakeP9CDoc("P9CDV60", "SI", ", VAT_CODE_RATE1, VAT_ACCOUNT_RATE1, VAT_TOTAL_RATE1, DOCUMENT_VAT_TOTAL_RATE1", ", 'P9V', 'P9VAT17', 17.5, 17.5")
        ' One line with a net value of 100 and VAT of 17.5, which is 17.5% of 100.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, DESCRIPTION, TAX_CODE, TAX_RATE, HOME_NET_VALUE, DOCUMENT_NET_VALUE, VAT_VALUE, DOCUMENT_VAT_VALUE) " &
             "VALUES ('P9C', 'P9CDV60', 'P9GOODS', 1, 'Goods', 'P9V', 17.5, 100, 100, 17.5, 17.5)")
        Dim dl As clsDatabaseLogon = P9CLogon()
        dl.DreamVersion = 1
        Using frm As New frmDocCorrectorVAT
            frm.DatabaseLogon = dl
            frm.MyRegistryKey = "Software\FenbeNixP9Tests\DocCorrectorVAT"
            frm.DocumentNo = "P9CDV60"
            Dim seen As New List(Of String)
            AnswerMessageBoxes(frm, seen:=seen)
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("P9VAT17", Ctl(Of TextBox)(f, "txtVATAccount1").Text)
                    ' Goods value is shown to two decimals, "100.00".
                    Assert.Equal("100.00", Ctl(Of TextBox)(f, "txtGoodsValue1").Text)
                    Ctl(Of Button)(f, "btnGetRate").PerformClick()
                    Assert.Equal("P9VAT20", Ctl(Of TextBox)(f, "txtVATAccount1").Text)
                    Assert.Equal("20.00%", Ctl(Of TextBox)(f, "txtNewVATRate1").Text)
                    Ctl(Of Button)(f, "btnUpdateAC").PerformClick()
                    Ctl(Of Button)(f, "btnUpdateRates").PerformClick()
                    ' The new VAT amount is 100 × 20% = 20, shown as "20.00".
                    Assert.Equal("20.00", Ctl(Of TextBox)(f, "txtVATAmount1").Text)
                End Sub)
            Assert.Contains("VAT values updated for document P9CDV60.", seen)
        End Using
        Dim head As DataRow = Table("SELECT VAT_ACCOUNT_RATE1, VAT_TOTAL_RATE1 FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P9CDV60'").Rows(0)
        ' The header account and rate-1 total, and the line's VAT value, are all written as 20.
        Assert.Equal("P9VAT20", CStr(head("VAT_ACCOUNT_RATE1")))
        Assert.Equal(20.0, CDbl(head("VAT_TOTAL_RATE1")))
        Assert.Equal(20.0, CDbl(Scalar("SELECT VAT_VALUE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P9CDV60'")))
    End Sub

    <Fact>
    Public Sub DocCorrectorVAT_DayFirstDateOnUSMachine_BadSecondRateWritesNothing()
        Exec("DELETE FROM DSDBA.VAT_RATES WHERE TAX_CODE = 'P9V'")
        Exec("INSERT INTO DSDBA.VAT_RATES (TAX_CODE, TAX_RATE, EFFECTIVE_FROM) VALUES ('P9V', 17.5, '2008-01-01'), ('P9V', 20, '2011-01-04')")
        ' The second VAT code, P9W, has no VAT_RATES rows. Rate 2 is typed by hand in the test as
        ' "twenty".
        MakeP9CDoc("P9CDV61", "SI", ", VAT_CODE_RATE1, VAT_ACCOUNT_RATE1, VAT_TOTAL_RATE1, VAT_CODE_RATE2, VAT_ACCOUNT_RATE2", ", 'P9V', 'P9VAT20', 20, 'P9W', 'P9VAT20'")
        ' The date moves to 3 January 2011, a day before 20% begins. If "03/01/2011" were read
        ' month first it would be 1 March 2011 and fetch 20%, so 17.50% proves a day-first
        ' reading.
        Exec("UPDATE DSDBA.DOCUMENTS SET DOCUMENT_DATE = @p0 WHERE DOCUMENT_NO = 'P9CDV61'", New Date(2011, 1, 3))
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, DESCRIPTION, TAX_CODE, TAX_RATE, HOME_NET_VALUE, DOCUMENT_NET_VALUE, VAT_VALUE, DOCUMENT_VAT_VALUE) " &
             "VALUES ('P9C', 'P9CDV61', 'P9GOODS', 1, 'Goods', 'P9V', 20, 100, 100, 20, 20)")
        Dim dl As clsDatabaseLogon = P9CLogon()
        ' A machine set to month/day dates: the form still shows the date day first (03/01/2011).
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-US")
        ' Finally restores British culture even when an assert fails, so later tests are not left
        ' on en-US.
        Try
            Using frm As New frmDocCorrectorVAT
                frm.DatabaseLogon = dl
                frm.MyRegistryKey = "Software\FenbeNixP9Tests\DocCorrectorVAT"
                frm.DocumentNo = "P9CDV61"
                Dim seen As New List(Of String)
                AnswerMessageBoxes(frm, seen:=seen)
                ShowDialogWith(frm,
                    Sub(f)
                        Ctl(Of Button)(f, "btnGetRate").PerformClick()
                        Assert.Equal("17.50%", Ctl(Of TextBox)(f, "txtNewVATRate1").Text)
                        Ctl(Of TextBox)(f, "txtNewVATRate2").Text = "twenty"
                        Ctl(Of Button)(f, "btnUpdateRates").PerformClick()
                        ' The bad second rate is reported by number ("vat rate 2").
                        Assert.Contains("The new rate for vat rate 2 is not a valid number.", seen)
                    End Sub)
            End Using
        Finally
            UseBritishCulture()
        End Try
        ' The line still holds 20, although rate 1 had been fetched as 17.5, so a bad rate 2 stops
        ' the whole update.
        Assert.Equal(20.0, CDbl(Scalar("SELECT VAT_VALUE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P9CDV61'")))
    End Sub

    <Fact>
    Public Sub AttachmentTree_DoubleClickChooses_ClearAndSetSelections()
        Exec("DELETE FROM PCSDBA.M_ATTACHMENTS WHERE DESCRIPTION LIKE 'P9C %'")
        Exec("DELETE FROM PCSDBA.M_ATTACHMENT_GROUPS WHERE DESCRIPTION = 'P9C Terms'")
        Exec("INSERT INTO PCSDBA.M_ATTACHMENT_GROUPS (DESCRIPTION, STATUS, DISPLAY_SEQ) VALUES ('P9C Terms', 'A', 1)")
        Dim grp As Integer = CInt(Scalar("SELECT ATTACHMENT_GROUP_ID FROM PCSDBA.M_ATTACHMENT_GROUPS WHERE DESCRIPTION = 'P9C Terms'"))
        ' "P9C Withdrawn" has status 'I' and is expected missing from the tree, which lists only
        ' the two active attachments.
        Exec("INSERT INTO PCSDBA.M_ATTACHMENTS (ATTACHMENT_GROUP_ID, DESCRIPTION, FILE_PATH, STATUS) VALUES (@p0, 'P9C Returns', '/tmp/P9C Returns.pdf', 'A'), (@p0, 'P9C Warranty', '/tmp/P9C Warranty.pdf', 'A'), (@p0, 'P9C Withdrawn', '/tmp/P9C Withdrawn.pdf', 'I')", grp)
        Dim returnsId As Integer = CInt(Scalar("SELECT ATTACHMENT_ID FROM PCSDBA.M_ATTACHMENTS WHERE DESCRIPTION = 'P9C Returns'"))
        Dim warrantyId As Integer = CInt(Scalar("SELECT ATTACHMENT_ID FROM PCSDBA.M_ATTACHMENTS WHERE DESCRIPTION = 'P9C Warranty'"))
        Using host As New Form, uc As New ucAttachmentTree
            host.Controls.Add(uc)
            Dim selections As Integer = 0
            ' Counts ItemSelected events, so the test can check that one node change raises
            ' exactly one.
            AddHandler uc.ItemSelected, Sub() selections += 1
            ShowDialogWith(host,
                Sub(f)
                    ' The tree is filled only after the host is shown, inside the lambda.
                    uc.PopulateTree(P9CLogon())
                    Dim tv As TreeView = Ctl(Of TreeView)(uc, "tvItems")
                    ' Group nodes are keyed by description under a single root node.
                    Dim group As TreeNode = tv.Nodes(0).Nodes("P9C Terms")
                    Assert.Equal({"P9C Returns", "P9C Warranty"}, group.Nodes.Cast(Of TreeNode).Select(Function(n) n.Text).ToArray())
                    ' With nothing chosen, GetSelectedAttachments returns {0}, not an empty array.
                    Assert.Equal({0}, uc.GetSelectedAttachments())
                    group.Expand()
                    ' Resetting here makes only the selection on the next line count.
                    selections = 0
                    tv.SelectedNode = group.Nodes("P9C Warranty")
                    Assert.Equal(1, selections)
                    ' AttachmentID is the selected attachment's ID as a string, and GroupName is
                    ' its group's description.
                    Assert.Equal(CStr(warrantyId), uc.AttachmentID)
                    Assert.Equal("P9C Terms", uc.GroupName)
                    ' Calling the protected OnDoubleClick by reflection acts as a user
                    ' double-click. It marks the node LightGreen and adds it to the chosen
                    ' attachments.
                    GetType(TreeView).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(tv, {EventArgs.Empty})
                    Assert.Equal(Drawing.Color.LightGreen, group.Nodes("P9C Warranty").BackColor)
                    Assert.Equal({warrantyId}, uc.GetSelectedAttachments())
                    uc.ClearSelections()
                    ' After ClearSelections the result is back to {0}.
                    Assert.Equal({0}, uc.GetSelectedAttachments())
                    Dim ds As New DataSet
                    ds.Tables.Add(Table("SELECT ATTACHMENT_ID FROM PCSDBA.M_ATTACHMENTS WHERE DESCRIPTION = 'P9C Returns'"))
                    ' SetSelections reads ATTACHMENT_ID values from the first table of the DataSet
                    ' and returns True after marking them.
                    Assert.True(uc.SetSelections(ds))
                    Assert.Equal({returnsId}, uc.GetSelectedAttachments())
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub DynamicItemEntry_StandardItemSet_WithdrawnItemReported()
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = 'P9C' AND ITEM_ID LIKE 'P9DYN%'")
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = 'P9C' AND ITEM_ID LIKE 'P9DYN%'")
        ' P9DYN1 is active ('A') and P9DYNW is withdrawn ('W'). Both are in module SA with sales
        ' unit EA.
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS, SALES_UOM) VALUES ('P9C', 'P9DYN1', 'A', 'EA'), ('P9C', 'P9DYNW', 'W', 'EA')")
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION) VALUES ('P9C', 'P9DYN1', 'SA', 'P9 panel'), ('P9C', 'P9DYNW', 'SA', 'P9 old panel')")
        Using host As New Form, uc As New ucDynamicItemEntry
            host.Controls.Add(uc)
            Dim seen As New List(Of String)
            ShowDialogWith(host,
                Sub(f)
                    ' Boxes are answered on the shown host f, inside the lambda, since the control
                    ' raises them while on that form.
                    AnswerMessageBoxes(f, seen:=seen)
                    uc.DatabaseLogon = P9CLogon()
                    uc.InitialiseControl()
                    Ctl(Of CheckBox)(uc, "chkDKI").Checked = False
                    Dim txt As TextBox = Ctl(Of TextBox)(uc, "txtGenericItemType")
                    ' OnLeave is protected, so it is invoked by reflection to run the check that
                    ' leaving the text box would run.
                    Dim leave As Reflection.MethodInfo = GetType(Control).GetMethod("OnLeave", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                    txt.Text = "P9DYNW"
                    leave.Invoke(txt, {EventArgs.Empty})
                    ' A withdrawn item is reported and not taken as the standard item.
                    Assert.Null(uc.StandardItem)
                    txt.Text = "P9DYN1"
                    leave.Invoke(txt, {EventArgs.Empty})
                    ' An active item switches the control to standard mode and loads its ID and
                    ' status.
                    Assert.True(uc.StandardMode)
                    Assert.Equal("P9DYN1", uc.StandardItem.ItemId)
                    Assert.Equal("A", uc.StandardItem.Status)
                    ' With no element in the ID (no element types here), the full ID is the generic type alone.
                    uc.EnterElements("P9DYNW")
                    ' The text box gets the generic type alone: "P9DYNW".
                    Assert.Equal("P9DYNW", txt.Text)
                End Sub)
            ' The withdrawn message appears once the item is entered and the text box is left.
            Assert.Contains("Item 'P9DYNW' is set as withdrawn!", seen)
        End Using
    End Sub

    <Fact>
    Public Sub Intrastat_UdiHidesDisablesAndEnforces_TermsFromPrototype()
        Dim dl As clsDatabaseLogon = P9CLogon()
        ' User options are created only when none exist, so options set elsewhere in the run are
        ' kept.
        If clsFenbeNixCommonGlobals.gcUO Is Nothing Then clsFenbeNixCommonGlobals.gcUO = New clsFenbeNixUserOptions(dl)
        Exec("DELETE FROM DSDBA.DELIVERY_MSGS WHERE MESSAGE = 'P9C Ex Works'")
        Exec("INSERT INTO DSDBA.DELIVERY_MSGS (INTRASTAT_CODE, MESSAGE) VALUES ('EXW', 'P9C Ex Works')")
        ' MESSAGE_CODE is generated, so it is read back and stored as the prototype's
        ' DELIVERY_TERMS.
        Dim terms As Integer = CInt(Scalar("SELECT MESSAGE_CODE FROM DSDBA.DELIVERY_MSGS WHERE MESSAGE = 'P9C Ex Works'"))
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = 'P9C' AND DOCUMENT_LABEL = 'P9IS'")
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, DELIVERY_TERMS) VALUES ('P9C', 'SI', 'P9 Intrastat', 'P9IS', @p0)", terms)
        ' The whole prototype row is kept and passed to SetUpIstatFields below.
        Dim proto As DataRow = Table("SELECT * FROM DSDBA.PROTOTYPES WHERE COMPANY = 'P9C' AND DOCUMENT_LABEL = 'P9IS'").Rows(0)
        Dim pno As Integer = CInt(proto("PROTOTYPE_NO"))
        Exec("DELETE FROM DSDBA.UDI WHERE PROTOTYPE_NO = @p0", pno)
        ' Read from the asserts: TRANSPORT 'N' hides its combo, TRANSACTION_TYPE 'D' disables its
        ' combo, and DELIVERY_TERMS 'M' stays visible and must be filled in.
        Exec("INSERT INTO DSDBA.UDI (PROTOTYPE_NO, INPUT_METHOD, FIELD_NAME, ACCESS_ALLOWED) VALUES (@p0, 'STD', 'DELIVERY_TERMS', 'M'), (@p0, 'STD', 'TRANSPORT', 'N'), (@p0, 'STD', 'TRANSACTION_TYPE', 'D')", pno)
        Using host As New Form, uc As New ucIntrastat
            host.Controls.Add(uc)
            Dim seen As New List(Of String)
            ShowDialogWith(host,
                Sub(f)
                    AnswerMessageBoxes(f, seen:=seen)
                    uc.DatabaseLogon = dl
                    uc.PrototypeID = pno
                    uc.DocumentLabel = "P9IS"
                    ' Calls run in the order Prepare, SetUpIstatFields, SetVisibility, as a
                    ' calling program makes them.
                    uc.Prepare()
                    uc.SetUpIstatFields("STD", False, proto)
                    uc.SetVisibility()
                    Assert.False(Ctl(Of ComboBox)(uc, "cboTransport").Visible)
                    Assert.False(Ctl(Of ComboBox)(uc, "cboTransactionType").Enabled)
                    Assert.True(Ctl(Of ComboBox)(uc, "cboTerms").Visible)
                    ' Terms default to the prototype's DELIVERY_TERMS. Transport has no default
                    ' and reads 0.
                    Assert.Equal(terms, CInt(uc.Terms))
                    Assert.Equal(0, CInt(uc.Transport))
                    ' Index 0 counts as an empty terms field, so validation fails and shows the
                    ' "terms" message.
                    Ctl(Of ComboBox)(uc, "cboTerms").SelectedIndex = 0
                    Assert.False(uc.ValidateFields())
                    Ctl(Of ComboBox)(uc, "cboTerms").SelectedValue = terms
                    ' Choosing the prototype's terms code makes validation pass.
                    Assert.True(uc.ValidateFields())
                End Sub)
            Assert.Contains("You must enter something in the terms field.", seen)
        End Using
    End Sub

    <Fact>
    Public Sub PostingOptions_ShowsSavedOptions_SavesNew_AdvancedOnlyForMelviza()
        Dim dl As clsDatabaseLogon = P9CLogon()
        ' The logon holds the licence details as Connect reads them from the database (none here: not a Melviza licence).
        dl.LicenceDetails = New clsLicenceDetails With {.ConnectString = dl.ConnectString}
        dl.LicenceDetails.Retrieve()
        Using host As New Form, uc As New ucPostingOptions
            host.Controls.Add(uc)
            ShowDialogWith(host,
                Sub(f)
                    ' The first control ticks the four allow boxes and unticks any-date. Both
                    ' AllowAnyDate and CanPostAllToSelectedPeriod then read False.
                    uc.Configure(dl, False)
                    For Each name As String In {"chkAllowBeforePeriodStart", "chkAllowAfterPeriodEnd", "chkAllowAfterToday", "chkAllowClosedPeriods"}
                        Ctl(Of CheckBox)(uc, name).Checked = True
                    Next
                    Ctl(Of CheckBox)(uc, "chkAllowAnyDate").Checked = False
                    Assert.False(uc.PostingOptions.AllowAnyDate)
                    Assert.False(CBool(uc.CanPostAllToSelectedPeriod))
                End Sub)
        End Using
        Using host As New Form, uc As New ucPostingOptions
            host.Controls.Add(uc)
            ShowDialogWith(host,
                Sub(f)
                    ' A new control on the same logon shows the ticks set by the first one, so the
                    ' first control stored its options.
                    uc.Configure(dl, False)
                    Assert.True(Ctl(Of CheckBox)(uc, "chkAllowClosedPeriods").Checked)
                    Assert.False(Ctl(Of CheckBox)(uc, "chkAllowAnyDate").Checked)
                    ' With no licence of the advanced kind found, the advanced options group stays
                    ' disabled.
                    Assert.False(Ctl(Of GroupBox)(uc, "gbOptionsAdvanced").Enabled)
                    Ctl(Of CheckBox)(uc, "chkAllowAnyDate").Checked = True
                    Dim po As clsPostingOptions = uc.PostingOptions
                    Assert.True(po.AllowAnyDate)
                    ' Ticking any-date makes AllowAnyDate and CanPostAllToSelectedPeriod True.
                    ' SLLines reads 1.
                    Assert.Equal(1, CInt(po.SLLines))
                    Assert.True(CBool(uc.CanPostAllToSelectedPeriod))
                End Sub)
        End Using
    End Sub

End Class
