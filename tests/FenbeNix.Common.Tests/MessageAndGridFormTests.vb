' Message boxes, viewers and maintenance grids of the library, opened as
' a calling program opens them: created with New, properties set, shown under Xvfb, controls set as a user
' would, then what is saved or returned is checked.

Public Class MessageAndGridFormTests

    ''' <summary>
    ''' Builds the logon that most tests here pass to their forms: it starts from the shared Logon()
    ''' result, then fills only the third of the five AppAndVersion slots and sets the user name
    ''' that the message-log and comment tests look for.
    ''' </summary>
    Private Shared Function P9Logon() As clsDatabaseLogon
        Dim dl As clsDatabaseLogon = Logon()
        dl.AppAndVersion = {"", "", "P9 Tests", "", ""}
        dl.UserName = "P9USER"
        Return dl
    End Function

    ''' <summary>
    ''' Reaches the DataTable behind a bound grid. It assumes the grid's DataSource is a
    ''' BindingSource over a DataTable, and CType throws if it is any other type. Tests add rows to
    ''' this table directly instead of typing into the grid's new-row line.
    ''' </summary>
    Private Shared Function GridTable(grid As DataGridView) As DataTable
        Return CType(CType(grid.DataSource, BindingSource).DataSource, DataTable)
    End Function

    <Fact>
    Public Sub About_ShowsCreditsSystemAndSqlVersion_FallsBackWhenSupportPageFails()
        ' The About form is shown with a logon and extra text. The checks then read the label
        ' texts and wait for the browser control's navigation failure.
        Using frm As New frmAbout
            frm.DatabaseLogon = P9Logon()
            frm.ExtraInfo = "P9 extra"
            ' The watch records the address of a failed navigation so the test can wait for it.
            ' The browser is reached only as a Control, so its NavigateError event is found by
            ' name through reflection.
            Dim watch As New NavigateErrorWatch
            Dim browser As Control = Ctl(Of Control)(frm, "WebBrowserEx1")
            Dim evt As Reflection.EventInfo = browser.GetType().GetEvent("NavigateError")
            ' CreateDelegate binds the watch's OnError instance method to whatever handler type
            ' the event declares. This works because OnError takes Object and EventArgs, the
            ' broadest parameter types, provided the event's argument type derives from EventArgs.
            ' The handler is attached before the form is shown so an early failure is not missed.
            evt.AddEventHandler(browser, [Delegate].CreateDelegate(evt.EventHandlerType, watch, GetType(NavigateErrorWatch).GetMethod("OnError")))
            ShowDialogWith(frm,
                Sub(f)
                    ' The credit line is matched with Contains, so surrounding text or line breaks
                    ' in the label do not matter.
                    Assert.Contains("Designed by Melviza Ltd.", Ctl(Of Label)(f, "lblCredits").Text)
                    Assert.Equal("P9 extra", Ctl(Of Label)(f, "lblExtraInfo").Text)
                    ' not a ClickOnce install (none can be had here)
                    Assert.Equal("Can't do this in development mode.", Ctl(Of Label)(f, "lblUpdateLocData").Text)
                    ' Only the start of the Windows version label is fixed: the OS full name
                    ' followed by " (". Anything after the bracket is not checked.
                    Assert.StartsWith(New Microsoft.VisualBasic.Devices.ComputerInfo().OSFullName & " (", Ctl(Of Label)(f, "lblWinVerData").Text)
                    ' @@VERSION returns several lines. Splitting on both LF and CR with
                    ' RemoveEmptyEntries keeps the first non-empty line, which is then trimmed.
                    ' For example, "Server X\r\n\tBuild 1" gives "Server X", and the SQL version
                    ' label must equal exactly that.
                    Dim strVersion As String = CStr(Scalar("SELECT @@VERSION")).Split({ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)(0).Trim()
                    Assert.Equal(strVersion, Ctl(Of Label)(f, "lblSQLVerData").Text)
                    ' no network here: the support page can't be had, so the form goes on to its local page
                    WaitFor(Function() watch.Url IsNot Nothing, 15)
                    ' The failed address is compared in full, so any change to the support page's
                    ' address breaks this check.
                    Assert.Equal("http://www2.melviza.example/support/latestSS.htm", watch.Url)
                    ' After the failure the form is still visible, so a failed support page does
                    ' not close the About box.
                    Assert.True(f.Visible)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub Credits_LaysOutOwnershipAndThanksBlocks()
        ' The credits form is given a caption and told to show its logo, then its two credit
        ' labels and their layout are checked.
        Using frm As New frmCredits
            frm.FormCaption = "P9 credits"
            frm.FenbeNixLogoVisible = True
            ShowDialogWith(frm,
                Sub(f)
                    Dim lbl1 As Label = Ctl(Of Label)(f, "lblCredits1")
                    Dim lbl2 As Label = Ctl(Of Label)(f, "lblCredits2")
                    Assert.Equal("P9 credits", f.Text)
                    Assert.StartsWith("P-2 (formerly Taltavel II) is the intellectual property of Melviza Ltd", lbl1.Text)
                    Assert.Contains("Program icons by IconExperience", lbl1.Text)
                    Assert.StartsWith("We would like to thank", lbl2.Text)
                    ' The layout follows lblCredits1's actual height rather than fixed positions:
                    ' the divider sits 5 pixels and the second block 10 pixels below its bottom
                    ' edge. For example, a label at Top 20 with Height 100 puts lblLine2 at 125
                    ' and lblCredits2 at 130.
                    Assert.Equal(lbl1.Top + lbl1.Height + 5, Ctl(Of Label)(f, "lblLine2").Top)
                    Assert.Equal(lbl1.Top + lbl1.Height + 10, lbl2.Top)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ErrorMessage_ShowsNumberAppIntroAndDetailsInModalDialog()
        ' The error-message object carries the code, texts, caption and application name.
        ' FormAppBuild is set but does not appear in the text checked below.
        Dim err As New clsErrorMessage With {.Code = 42, .Intro = "P9 intro", .Details = "P9 details",
                                             .FormCaption = "P9 error", .FormAppName = "Ledger", .FormAppBuild = "9.1"}
        Dim strSeen As String = ""
        ' The callback has to be registered before ShowMessage, because ShowMessage shows the form
        ' modally and does not return until the callback's click on btnOK closes it.
        WhenFormOpens(Of frmError)(
            Sub(f)
                ' The texts are captured into strSeen and compared after the dialog has closed. A
                ' failing comparison then cannot leave a modal form open.
                strSeen = f.Text & "|" & Ctl(Of Label)(f, "lblIntro").Text & "|" & Ctl(Of TextBox)(f, "txtIntro").Text & "|" & Ctl(Of TextBox)(f, "txtDetails").Text
                ' Confirms the form was shown with ShowDialog rather than Show.
                Assert.True(f.Modal)
                Ctl(Of Button)(f, "btnOK").PerformClick()
            End Sub)
        err.ShowMessage()
        ' The intro label is built from Code and FormAppName: Code 42 and "Ledger" give "Error
        ' number 42 has occurred in Ledger". The intro and details texts pass through unchanged.
        Assert.Equal("P9 error|Error number 42 has occurred in Ledger|P9 intro|P9 details", strSeen)
    End Sub

    <Fact>
    Public Sub Warning_SavesDontShowAgainStateOnClose()
        ' An eight-hex-digit suffix from a new GUID gives each run its own registry key.
        ' ssGetSetting therefore returns the "" default until this test writes a value.
        Dim strKey As String = "J129" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' The registry application, section and key tell the form where to store the "don't show
        ' again" choice.
        Using frm As New frmWarning With {.WarningText = "P9 stock is low", .RegApplication = "FenbeNixP9Tests", .RegSection = "Warnings", .RegKey = strKey}
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("P9 stock is low", Ctl(Of Label)(f, "lblWarning").Text)
                    ' Ticking the box and pressing OK stores the string "True" under the key.
                    Ctl(Of CheckBox)(f, "chkDontShowAgain").Checked = True
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
        End Using
        ' The stored value is read back after the form is disposed, so the write must already have
        ' happened while the form closed.
        Assert.Equal("True", FenbeNix.Net.ssRegistryServices.ssGetSetting("FenbeNixP9Tests", "Warnings", strKey, ""))
        ' A second form uses the same key and is left with Cancel, without touching the checkbox.
        ' The stored value then becomes "False", even though the previous run stored "True".
        Using frm As New frmWarning With {.WarningText = "P9 stock is low", .RegApplication = "FenbeNixP9Tests", .RegSection = "Warnings", .RegKey = strKey}
            ShowDialogWith(frm, Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
        End Using
        Assert.Equal("False", FenbeNix.Net.ssRegistryServices.ssGetSetting("FenbeNixP9Tests", "Warnings", strKey, ""))
    End Sub

    <Fact>
    Public Sub RUS_EscalatesQuestion_AnswerYesOnlyAfterOk()
        ' With Repeats = 3 the question repeats "really, " three times before "sure", and
        ' MessagePrefix is followed by one space.
        Using frm As New frmRUS With {.MessagePrefix = "Stock will be lost.", .Action = "delete the batch", .Repeats = 3}
            ShowDialogWith(frm,
                Sub(f)
                    ' The full expected text is "Stock will be lost. Are you really, really,
                    ' really sure you want to delete the batch?".
                    Assert.Equal("Stock will be lost. Are you really, really, really sure you want to delete the batch?", Ctl(Of Label)(f, "lblQuestion").Text)
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' AnswerYes is read after the dialog has closed, so the form keeps it beyond its own
            ' lifetime until disposal.
            Assert.True(frm.AnswerYes)
        End Using
        ' With no prefix and Repeats = 0 the question has no leading space and no "really".
        Using frm As New frmRUS With {.Action = "post", .Repeats = 0}
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("Are you sure you want to post?", Ctl(Of Label)(f, "lblQuestion").Text)
                    Ctl(Of Button)(f, "btnCancel").PerformClick()
                End Sub)
            ' Pressing Cancel leaves AnswerYes False.
            Assert.False(frm.AnswerYes)
        End Using
    End Sub

    <Fact>
    Public Sub DataVisualiser_ShowsRowsCountAndRunningTotal()
        ' Four columns: a code, a note that the warning text is matched against, a one-letter
        ' status, and an integer amount.
        Dim dt As New DataTable
        dt.Columns.Add("CODE", GetType(String))
        dt.Columns.Add("NOTE", GetType(String))
        dt.Columns.Add("STATUS", GetType(String))
        dt.Columns.Add("AMOUNT", GetType(Integer))
        dt.Rows.Add("A1", "On time", "A", 5)
        dt.Rows.Add("A2", "Late", "S", -8)
        dt.Rows.Add("A3", "On time", "W", 2)
        ' WarningText and WarningColumn pick the row whose column 1 ("NOTE") holds "Late".
        ' RedColumn 0 chooses which of that row's cells turns red. HideColumn is -1 here, and all
        ' four data columns stay in their places.
        Using frm As New frmDataVisualiser With {.MainDataTable = dt, .HideColumn = -1, .AddRunningTotal = True,
                                                 .WarningText = "Late", .WarningColumn = 1, .RedColumn = 0}
            ShowDialogWith(frm,
                Sub(f)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvMain")
                    ' The record count label counts the three rows of the table.
                    Assert.Equal("3 Records Found", Ctl(Of Label)(f, "lblRecordsFound").Text)
                    ' The status letters A, S and W in column 2 are shown as the words Active,
                    ' System and Withdrawn.
                    Assert.Equal({"Active", "System", "Withdrawn"}, Enumerable.Range(0, 3).Select(Function(i) CStr(grid.Rows(i).Cells(2).Value)).ToArray())
                    ' The running total is added as a fifth column (index 4) and accumulates
                    ' AMOUNT row by row: 5, then 5 + (-8) = -3, then -3 + 2 = -1. The values are
                    ' read as Double.
                    Assert.Equal({5.0, -3.0, -1.0}, Enumerable.Range(0, 3).Select(Function(i) CDbl(grid.Rows(i).Cells(4).Value)).ToArray())
                    ' Only row 1 holds "Late" in NOTE, so its first cell gets the red back colour.
                    ' Colours are compared through ToArgb, so a named colour and an equal ARGB
                    ' colour match.
                    Assert.Equal(Drawing.Color.Red.ToArgb(), grid.Rows(1).Cells(0).Style.BackColor.ToArgb())
                    Assert.Equal("Running Total", grid.Columns(4).HeaderText)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub AccountComments_NewCommentSaved_EditKeepsItsTime()
        ' Earlier comments for the test account are removed so the later query finds exactly the
        ' rows this test makes.
        Exec("DELETE FROM DSDBA.ACCOUNT_COMMENTS WHERE ACCOUNT = 'P9ACC'")
        ' The saved COMMENT_DATE must fall within two seconds either side of the save. This allows
        ' for clock rounding between the program and the database.
        Dim dtmBefore As Date = Date.Now.AddSeconds(-2)
        ' New mode inserts a comment for ledger SL and account P9ACC under the given user.
        Using frm As New frmAccountComments With {.DatabaseLogon = P9Logon(), .DataMode = "New", .Ledger = "SL", .Account = "P9ACC", .UserID = "P9USER"}
            ShowDialogWith(frm,
                Sub(f)
                    ' Message boxes that appear during the save are answered OK. This is set up
                    ' before the click, because the boxes appear while the click is being handled.
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Ctl(Of ComboBox)(f, "cboDescription").SelectedItem = "PHONE"
                    Ctl(Of TextBox)(f, "txtComments").Text = "Called about invoice"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                    ' a refused save keeps the dialog open: leave it without saving
                    If f.Visible Then f.DialogResult = DialogResult.Cancel
                End Sub)
            ' CommentSaved is read after the dialog closes and reports whether the save went
            ' through.
            Assert.True(frm.CommentSaved)
        End Using
        Dim row As DataRow = Table("SELECT * FROM DSDBA.ACCOUNT_COMMENTS WHERE ACCOUNT = 'P9ACC'").Rows(0)
        ' COMPANY comes out as T1, although the form is not given a company here.
        Assert.Equal("PHONE|Called about invoice|SL|T1|P9USER", String.Join("|", row("DESCRIPTION"), row("COMMENTS"), row("LEDGER"), row("COMPANY"), row("USERID")))
        ' The saved timestamp is kept so the edit below can find the row by it and the test can
        ' check that the edit leaves it unchanged.
        Dim dtmSaved As Date = CDate(row("COMMENT_DATE"))
        Assert.InRange(dtmSaved, dtmBefore, Date.Now.AddSeconds(2))
        ' Edit mode finds the comment by its timestamp, formatted to milliseconds as "yyyy-MM-dd
        ' HH:mm:ss.fff". A coarser format could fail to match the stored value.
        Using frm As New frmAccountComments With {.DatabaseLogon = P9Logon(), .DataMode = "Edit", .Ledger = "SL", .Account = "P9ACC", .UserID = "P9USER",
                                                  .CommentDateTime = Format(dtmSaved, "yyyy-MM-dd HH:mm:ss.fff")}
            ShowDialogWith(frm,
                Sub(f)
                    ' Seeing the saved text on open shows that the timestamp matched the row.
                    Assert.Equal("Called about invoice", Ctl(Of TextBox)(f, "txtComments").Text)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Ctl(Of TextBox)(f, "txtComments").Text = "Called again"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                    If f.Visible Then f.DialogResult = DialogResult.Cancel
                End Sub)
            Assert.True(frm.CommentSaved)
        End Using
        Dim dt As DataTable = Table("SELECT COMMENTS, COMMENT_DATE FROM DSDBA.ACCOUNT_COMMENTS WHERE ACCOUNT = 'P9ACC'")
        ' After the edit there is still one row, with the new text and the original timestamp: the
        ' edit updated the row in place and added no second one.
        Assert.Equal(1, dt.Rows.Count)
        Assert.Equal("Called again", CStr(dt.Rows(0)("COMMENTS")))
        Assert.Equal(dtmSaved, CDate(dt.Rows(0)("COMMENT_DATE")))
    End Sub

    <Fact>
    Public Sub ContactTypes_RenameAndNewSaved_SystemAndUsedTypesKept_UnusedDeleted()
        ' Leftovers from earlier runs are cleared by id range and by the new type's name, because
        ' the added type gets an id this test does not choose.
        Exec("DELETE FROM PCSDBA.M_CONTACT_TYPES WHERE CONTACT_TYPE_ID BETWEEN 9901 AND 9904 OR CONTACT_TYPE_NAME = 'P9 Phone'")
        Exec("DELETE FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'P9BQ1'")
        ' Four types are set up to cover each outcome: 9901 is renamed, 9902 has status S, 9903 is
        ' referenced by a quotation below, and 9904 is unused.
        Exec("INSERT INTO PCSDBA.M_CONTACT_TYPES (CONTACT_TYPE_ID, CONTACT_TYPE_NAME, STATUS) VALUES (9901, 'P9 Email', 'A')")
        Exec("INSERT INTO PCSDBA.M_CONTACT_TYPES (CONTACT_TYPE_ID, CONTACT_TYPE_NAME, STATUS) VALUES (9902, 'P9 System', 'S')")
        Exec("INSERT INTO PCSDBA.M_CONTACT_TYPES (CONTACT_TYPE_ID, CONTACT_TYPE_NAME, STATUS) VALUES (9903, 'P9 Used', 'A')")
        Exec("INSERT INTO PCSDBA.M_CONTACT_TYPES (CONTACT_TYPE_ID, CONTACT_TYPE_NAME, STATUS) VALUES (9904, 'P9 Spare', 'A')")
        ' This quotation's CONTACT_ID points at 9903, which is what makes that type count as used.
        Exec("INSERT INTO PCSDBA.M_QUOTATIONS (COMPANY, QUOTATION_NO, CONTACT_ID) VALUES ('T1', 'P9BQ1', 9903)")
        Dim messages As New List(Of String)
        Using frm As New frmContactTypes With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    ' rowOf finds a grid row by the id in cell 0 and skips the grid's placeholder
                    ' new row.
                    Dim rowOf = Function(id As Integer) grid.Rows.Cast(Of DataGridViewRow).First(Function(r) Not r.IsNewRow AndAlso CInt(r.Cells(0).Value) = id)
                    ' The row with status S is read-only in the grid.
                    Assert.True(rowOf(9902).ReadOnly)
                    ' The rename goes through the current cell of row 9901. Moving the current
                    ' cell to row 9904 afterwards ends that row's edit, so the new name reaches
                    ' the table before Update runs.
                    grid.CurrentCell = rowOf(9901).Cells(1)
                    grid.CurrentCell.Value = "P9 E-mail"
                    grid.CurrentCell = rowOf(9904).Cells(1)
                    ' New-row entry is switched off before a row is added to the table itself. The
                    ' id is left as DBNull for the save to fill.
                    grid.AllowUserToAddRows = False
                    GridTable(grid).Rows.Add(DBNull.Value, "P9 Phone", "A")
                    ' Confirmations are answered Yes, and each message's text is gathered in
                    ' messages for the checks at the end.
                    AnswerMessageBoxes(f, DialogResult.Yes, messages)
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                    Assert.Equal("P9 E-mail", CStr(rowOf(9901).Cells(1).Value))
                    ' Deletion goes through the grid's context-menu item, which acts on the grid's
                    ' current row.
                    Dim menu As ToolStripMenuItem = CType(Ctl(Of DataGridView)(f, "dgvData").ContextMenuStrip.Items("cmsGridDeleteContactType"), ToolStripMenuItem)
                    ' Deletion is tried on the system type, the used type and the unused type in
                    ' turn. The grid is looked up again on each pass so the row search runs
                    ' against the grid the form holds at that moment.
                    For Each id As Integer In {9902, 9903, 9904}
                        grid = Ctl(Of DataGridView)(f, "dgvData")
                        grid.CurrentCell = rowOf(id).Cells(1)
                        menu.PerformClick()
                    Next
                    grid = Ctl(Of DataGridView)(f, "dgvData")
                    ' Only the unused type 9904 has gone from the grid. The refusals for the other
                    ' two are checked through the database and the gathered messages.
                    Assert.DoesNotContain(grid.Rows.Cast(Of DataGridViewRow), Function(r) Not r.IsNewRow AndAlso CInt(r.Cells(0).Value) = 9904)
                End Sub)
        End Using
        Assert.Equal("P9 E-mail", CStr(Scalar("SELECT CONTACT_TYPE_NAME FROM PCSDBA.M_CONTACT_TYPES WHERE CONTACT_TYPE_ID = 9901")))
        ' Both the system type and the used type are still in the table.
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.M_CONTACT_TYPES WHERE CONTACT_TYPE_ID IN (9902, 9903)")))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.M_CONTACT_TYPES WHERE CONTACT_TYPE_ID = 9904")))
        ' The new type was saved with a generated id greater than 9904.
        Assert.True(CInt(Scalar("SELECT CONTACT_TYPE_ID FROM PCSDBA.M_CONTACT_TYPES WHERE CONTACT_TYPE_NAME = 'P9 Phone'")) > 9904)
        ' The refusal texts are matched by fragment, so wording around them can change without
        ' breaking these checks.
        Assert.Contains(messages, Function(m) m.Contains("can't delete system contact types"))
        Assert.Contains(messages, Function(m) m.Contains("it has been used"))
    End Sub

    <Fact>
    Public Sub Employees_SavedEmployeeListedWithItsId()
        ' Both test surnames are cleared so the lookups by surname below find exactly one row
        ' each.
        Exec("DELETE FROM SSDBA.M_EMPLOYEE WHERE SURNAME = 'P9Bsurname'")
        Exec("DELETE FROM SSDBA.M_EMPLOYEE WHERE SURNAME = 'P9Bother'")
        ' A second employee is inserted so the list has another entry to switch to later.
        Exec("INSERT INTO SSDBA.M_EMPLOYEE (FIRST_NAME, SURNAME, STATUS) VALUES ('Otto', 'P9Bother', 'A')")
        ' Besides the logon, the form takes a direct connection string and a registry key under
        ' the test application.
        Using frm As New frmEmployees With {.DatabaseLogon = P9Logon(), .ConnectionSSDB = ConnectString(), .MyRegistryKey = "Software\FenbeNixP9Tests\Employees"}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    ' The new employee is entered through the New and Save buttons as a user
                    ' would, and its id is then read from the database.
                    Ctl(Of Button)(f, "btnNew").PerformClick()
                    Ctl(Of TextBox)(f, "txtFirstName").Text = "Petra"
                    Ctl(Of TextBox)(f, "txtSurname").Text = "P9Bsurname"
                    Ctl(Of TextBox)(f, "txtEmail").Text = "petra@p9.example"
                    Ctl(Of Button)(f, "btnSave").PerformClick()
                    Dim intId As Integer = CInt(Scalar("SELECT EMPLOYEE_ID FROM SSDBA.M_EMPLOYEE WHERE SURNAME = 'P9Bsurname'"))
                    Dim lst As ListBox = Ctl(Of ListBox)(f, "lstEmployees")
                    ' List entries are DataRowViews whose DESCRIPTION is "first-name surname" and
                    ' whose CODE is the employee id.
                    Dim item As DataRowView = lst.Items.Cast(Of DataRowView).First(Function(r) CStr(r("DESCRIPTION")) = "Petra P9Bsurname")
                    Assert.Equal(intId, CInt(item("CODE")))
                    ' Selecting the entry fills the detail fields, including txtID with the id as
                    ' text.
                    lst.SelectedItem = item
                    Assert.Equal(CStr(intId), Ctl(Of TextBox)(f, "txtID").Text)
                    Assert.Equal("petra@p9.example", Ctl(Of TextBox)(f, "txtEmail").Text)
                    ' an edit, then another employee clicked: Yes saves the edit and shows the clicked one
                    Ctl(Of TextBox)(f, "txtEmail").Text = "petra@p9b.example"
                    ' Switching to another employee after editing the e-mail triggers the form's
                    ' message box, answered here with OK. Otto's details are then shown.
                    lst.SelectedItem = lst.Items.Cast(Of DataRowView).First(Function(r) CStr(r("DESCRIPTION")) = "Otto P9Bother")
                    Assert.Equal("Otto", Ctl(Of TextBox)(f, "txtFirstName").Text)
                End Sub)
        End Using
        ' an edit, then close answering No: the form closes and the edit is dropped
        Using frm As New frmEmployees With {.DatabaseLogon = P9Logon(), .ConnectionSSDB = ConnectString(), .MyRegistryKey = "Software\FenbeNixP9Tests\Employees"}
            ShowDialogWith(frm,
                Sub(f)
                    ' Every message box in this session is answered No.
                    AnswerMessageBoxes(f, DialogResult.No, New List(Of String))
                    Dim lst As ListBox = Ctl(Of ListBox)(f, "lstEmployees")
                    lst.SelectedItem = lst.Items.Cast(Of DataRowView).First(Function(r) CStr(r("DESCRIPTION")) = "Petra P9Bsurname")
                    Ctl(Of TextBox)(f, "txtEmail").Text = "petra@p9c.example"
                    ' Close raises the form's closing handling with the unsaved e-mail edit
                    ' pending.
                    f.Close()
                    ' a refused close keeps the form open: leave it by saving
                    If f.Visible Then Ctl(Of Button)(f, "btnSave").PerformClick()
                End Sub)
        End Using
        ' The e-mail holds the value from the first session's switch, and the edit made before the
        ' No-answered close is not stored.
        Assert.Equal("petra@p9b.example", CStr(Scalar("SELECT EMAIL FROM SSDBA.M_EMPLOYEE WHERE SURNAME = 'P9Bsurname'")))
        ' The saved employee has status A, although the test never set a status.
        Assert.Equal("A", CStr(Scalar("SELECT STATUS FROM SSDBA.M_EMPLOYEE WHERE SURNAME = 'P9Bsurname'")))
    End Sub

    <Fact>
    Public Sub MessageLog_HidesOthersPrivateSendsUnlessAdmin()
        ' Log rows use fixed ids, and message masters are removed by name prefix, so each run
        ' starts clean.
        Exec("DELETE FROM PCSDBA.D_MESSAGING_LOG WHERE MESSAGING_ID BETWEEN 99431 AND 99433")
        Exec("DELETE FROM PCSDBA.M_MESSAGE_MASTERS WHERE MESSAGE_NAME LIKE 'P9B%'")
        ' Two private message masters are made: one owned by another user and one owned by the
        ' test user P9USER.
        Exec("INSERT INTO PCSDBA.M_MESSAGE_MASTERS (MESSAGE_NAME, MESSAGE_OWNER, MESSAGE_IS_PRIVATE, MESSAGE_IS_DUNNING, MESSAGE_STATUS) VALUES ('P9B other private', 'P9OTHER', 'Y', 'N', 'A')")
        Exec("INSERT INTO PCSDBA.M_MESSAGE_MASTERS (MESSAGE_NAME, MESSAGE_OWNER, MESSAGE_IS_PRIVATE, MESSAGE_IS_DUNNING, MESSAGE_STATUS) VALUES ('P9B own private', 'P9USER', 'Y', 'N', 'A')")
        Dim intOther As Integer = CInt(Scalar("SELECT MESSAGE_ID FROM PCSDBA.M_MESSAGE_MASTERS WHERE MESSAGE_NAME = 'P9B other private'"))
        Dim intOwn As Integer = CInt(Scalar("SELECT MESSAGE_ID FROM PCSDBA.M_MESSAGE_MASTERS WHERE MESSAGE_NAME = 'P9B own private'"))
        ' One parameterised insert is reused for the three log rows. Positions @p0 to @p3 take the
        ' id, subject, send date and message id.
        Dim strInsert As String = "INSERT INTO PCSDBA.D_MESSAGING_LOG (MESSAGING_ID, SEND_METHOD, MESSAGE_SUBJECT, MESSAGE_BODY, SEND_USER, SEND_DATE, RECIPIENT_TO, MESSAGE_ID) VALUES (@p0, 'O', @p1, 'P9 body', 'P9USER', @p2, 'a@p9.example', @p3)"
        ' The public row passes Nothing as its message id, so it belongs to no message master.
        Exec(strInsert, 99431, "P9B public", Date.Now, Nothing)
        Exec(strInsert, 99432, "P9B other", Date.Now, intOther)
        Exec(strInsert, 99433, "P9B own", Date.Now, intOwn)
        ' The same check runs once in normal mode and once in admin mode, each with its own form
        ' instance.
        For Each blnAdmin As Boolean In {False, True}
            Dim dl As clsDatabaseLogon = P9Logon()
            ' The logon program is set on the object returned by P9Logon before it is handed to
            ' the form.
            dl.LogonProgram = "Taltavel Extra"
            Using frm As New frmMessageLog With {.DatabaseLogon = dl, .AdminMode = blnAdmin}
                ShowDialogWith(frm,
                    Sub(f)
                        ' btnAction loads the log into the grid.
                        Click(Ctl(Of Button)(f, "btnAction"))
                        Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvMessages")
                        ' Only the test's rows are kept: column 2 holds the subject, starting with
                        ' "P9B", and the rows are sorted by subject so the order is fixed.
                        Dim rows As List(Of DataGridViewRow) = grid.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow AndAlso CStr(r.Cells(2).Value).StartsWith("P9B")).OrderBy(Function(r) CStr(r.Cells(2).Value)).ToList()
                        ' Outside admin mode the other user's private send is hidden, leaving "P9B
                        ' own" and "P9B public". Admin mode shows all three.
                        Assert.Equal(If(blnAdmin, {"P9B other", "P9B own", "P9B public"}, {"P9B own", "P9B public"}), rows.Select(Function(r) CStr(r.Cells(2).Value)))
                        ' Column 1 shows the display name for send method 'O', not the raw code.
                        Assert.All(rows, Sub(r) Assert.Equal("Outlook", CStr(r.Cells(1).Value)))
                        If Not blnAdmin Then
                            ' double-click the body: it opens in Notepad (here a script on the PATH noting the file it is given)
                            Dim strBin As String = IO.Path.Combine(IO.Path.GetTempPath(), "p9b-notepad-" & Guid.NewGuid().ToString("N"))
                            IO.Directory.CreateDirectory(strBin)
                            IO.File.WriteAllText(IO.Path.Combine(strBin, "notepad.exe"), "#!/bin/sh" & vbLf & "echo ""$1"" > """ & strBin & "/opened""" & vbLf)
                            ' The script is made executable with chmod. Shell's last argument
                            ' makes the call wait until chmod has finished.
                            Shell("chmod +x """ & IO.Path.Combine(strBin, "notepad.exe") & """", AppWinStyle.Hide, True)
                            Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
                            ' The folder goes to the front of PATH, using the ':' separator, so
                            ' this script is found before any other program with that name.
                            Environment.SetEnvironmentVariable("PATH", strBin & ":" & strPath)
                            Try
                                ' The current cell is placed in column 3 of the public row, the
                                ' body column, before the double-click.
                                grid.CurrentCell = rows.First(Function(r) CStr(r.Cells(2).Value) = "P9B public").Cells(3)
                                ' OnDoubleClick is protected, so it is invoked through reflection
                                ' to raise the grid's DoubleClick as a real double-click would.
                                GetType(Control).GetMethod("OnDoubleClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {EventArgs.Empty})
                                ' The wait ends only when "opened" exists and ends with a newline.
                                ' echo writes the newline last, so the file is complete before it
                                ' is read.
                                WaitFor(Function() IO.File.Exists(IO.Path.Combine(strBin, "opened")) AndAlso IO.File.ReadAllText(IO.Path.Combine(strBin, "opened")).EndsWith(vbLf), 10)
                                Dim strOpened As String = IO.File.ReadAllText(IO.Path.Combine(strBin, "opened")).Trim()
                                ' The path the script received must point to a file holding the
                                ' row's body text.
                                Assert.Equal("P9 body", IO.File.ReadAllText(strOpened))
                            Finally
                                ' PATH is restored and the folder deleted in Finally, so a failed
                                ' assertion does not leave the fake program on the PATH.
                                Environment.SetEnvironmentVariable("PATH", strPath)
                                IO.Directory.Delete(strBin, True)
                            End Try
                        End If
                    End Sub)
            End Using
        Next
    End Sub

    <Fact>
    Public Sub ReportingIndexes_TwoNewIndexesSavedWithStatusA()
        ' Earlier rows with the two titles are removed so exactly two saved rows can be expected.
        Exec("DELETE FROM PCSDBA.M_REPORT_INDEXES WHERE REPORT_INDEX_TITLE IN ('P9B Regions', 'P9B Sectors')")
        Using frm As New frmReportingIndexes With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    ' new rows are added to the grid's table (under Mono, the grid's new-row placeholder
                    ' takes the place of the last row added to an empty table)
                    grid.AllowUserToAddRows = False
                    ' The two new indexes are added as rows of the grid's table, with type
                    ' REGANAL, level 2, ledger SL and security 0. Status is left unset.
                    Dim dt As DataTable = GridTable(grid)
                    For Each strTitle In {"P9B Regions", "P9B Sectors"}
                        Dim nr As DataRow = dt.NewRow()
                        nr("REPORT_INDEX_TYPE") = "REGANAL"
                        nr("REPORT_INDEX_LEVEL") = 2
                        nr("REPORT_INDEX_TITLE") = strTitle
                        nr("REPORT_INDEX_LEDGER") = "SL"
                        nr("REPORT_INDEX_SECURITY") = 0
                        dt.Rows.Add(nr)
                    Next
                    ' rows other parts left without a security level: the user gives them zero, as the form asks
                    For Each r As DataGridViewRow In grid.Rows
                        ' Cell 5 is the security level. Any row still holding DBNull there is
                        ' given 0 before Update.
                        If r.Cells(5).Value Is DBNull.Value Then r.Cells(5).Value = 0
                    Next
                    ' the user is still in the last row, which the grid holds in edit (Mono's grid doesn't begin it)
                    grid.CurrentCell = grid.Rows(grid.Rows.Count - 1).Cells(3)
                    ' The last row's DataRowView is put into edit, so Update must also save a row
                    ' that is still being edited.
                    CType(grid.CurrentRow.DataBoundItem, DataRowView).BeginEdit()
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                    ' After Update the grid's table still contains the new index.
                    Assert.Contains(GridTable(Ctl(Of DataGridView)(f, "dgvData")).Rows.Cast(Of DataRow), Function(r) CStr(r("REPORT_INDEX_TITLE")) = "P9B Regions")
                End Sub)
        End Using
        Dim saved As DataTable = Table("SELECT * FROM PCSDBA.M_REPORT_INDEXES WHERE REPORT_INDEX_TITLE IN ('P9B Regions', 'P9B Sectors')")
        Assert.Equal(2, saved.Rows.Count)
        For Each row As DataRow In saved.Rows
            ' Both saved rows have status A, filled in by the save because the added rows gave
            ' none.
            Assert.Equal("REGANAL|2|SL|0|A", String.Join("|", row("REPORT_INDEX_TYPE"), row("REPORT_INDEX_LEVEL"), row("REPORT_INDEX_LEDGER"), row("REPORT_INDEX_SECURITY"), row("REPORT_INDEX_STATUS")))
        Next
    End Sub

    <Fact>
    Public Sub ReportingIndexes_TitleStillBeingTypedIsSaved()
        ' The new title is removed first, because the check below reads the title by index id.
        Exec("DELETE FROM PCSDBA.M_REPORT_INDEXES WHERE REPORT_INDEX_TITLE = 'P9B Typed Title'")
        ' The index is made directly in the database with a known id so its row can be found in
        ' the grid.
        Dim intIndex As Integer = NewReportIndex("P9B Typed Index", "SANAL", "")
        Using frm As New frmReportingIndexes With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    grid.AllowUserToAddRows = False
                    ' rows other parts left without a security level: the user gives them zero, as the form asks
                    For Each r As DataGridViewRow In grid.Rows
                        If r.Cells(5).Value Is DBNull.Value Then r.Cells(5).Value = 0
                    Next
                    ' the user types a new title and clicks Update with the cell still in edit
                    grid.CurrentCell = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CInt(r.Cells(0).Value) = intIndex).Cells(3)
                    ' BeginEdit(True) opens the cell's editing control. The new title is typed
                    ' into that control, and the cell is not committed before Update is clicked.
                    grid.BeginEdit(True)
                    grid.EditingControl.Text = "P9B Typed Title"
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                End Sub)
        End Using
        ' The saved title is the typed one, so Update takes the value still in the editor.
        Assert.Equal("P9B Typed Title", CStr(Scalar("SELECT REPORT_INDEX_TITLE FROM PCSDBA.M_REPORT_INDEXES WHERE REPORT_INDEX_ID = @p0", intIndex)))
    End Sub

    <Fact>
    Public Sub ReportingIndexItems_CountryAndCustomerRowsSavedForIndex()
        ' One value code, P9BV1, is created for a fresh SANAL index so items can refer to it.
        Dim intIndex As Integer = NewReportIndex("P9B Items Index", "SANAL", "")
        Exec("INSERT INTO PCSDBA.D_REPORT_INDEX_VALUES (REPORT_INDEX_VALUE_CODE, REPORT_INDEX_VALUE_TITLE, REPORT_INDEX_ID, REPORT_INDEX_VALUE_SEQ, REPORT_INDEX_VALUE_STATUS) VALUES ('P9BV1', 'P9B value', @p0, 1, 'A')", intIndex)
        Exec("DELETE FROM DSDBA.COUNTRIES WHERE COUNTRY = 'P9Bland'")
        ' A country and an organisation are created. Their generated ids are read back below and
        ' used as the items' record ids.
        Exec("INSERT INTO DSDBA.COUNTRIES (SHORT_CODE, COUNTRY) VALUES ('P9', 'P9Bland')")
        Exec("DELETE FROM PCSDBA.D_ORGANISATION WHERE BRANCH_NAME = 'P9B Fish Co'")
        Exec("INSERT INTO PCSDBA.D_ORGANISATION (BRANCH_NAME) VALUES ('P9B Fish Co')")
        Dim intCountry As Integer = CInt(Scalar("SELECT COUNTRY_ID FROM DSDBA.COUNTRIES WHERE COUNTRY = 'P9Bland'"))
        Dim intBranch As Integer = CInt(Scalar("SELECT BRANCH_ID FROM PCSDBA.D_ORGANISATION WHERE BRANCH_NAME = 'P9B Fish Co'"))
        ' SeafoodCompanyType is set to 1 for this form.
        Using frm As New frmReportingIndexItems With {.DatabaseLogon = P9Logon(), .SeafoodCompanyType = 1}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    ' Choosing the index by SelectedValue loads its items into the grid.
                    Ctl(Of ComboBox)(f, "cboIndex").SelectedValue = intIndex
                    ' Each pass ticks a radio button to pick the item kind, then adds one item
                    ' holding that kind's record id.
                    For Each pick In {(Ctl(Of RadioButton)(f, "rbCountry"), intCountry), (Ctl(Of RadioButton)(f, "rbCustomer"), intBranch)}
                        pick.Item1.Checked = True
                        ' The grid is looked up after the radio change, and new-row entry is
                        ' turned off before the row is added to its table.
                        Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                        grid.AllowUserToAddRows = False
                        Dim dt As DataTable = GridTable(grid)
                        Dim nr As DataRow = dt.NewRow()
                        nr("REPORT_INDEX_VALUE_CODE") = "P9BV1"
                        nr("REPORT_INDEX_ITEM_RECID") = pick.Item2
                        dt.Rows.Add(nr)
                        Ctl(Of Button)(f, "btnUpdate").PerformClick()
                        ' After Update the grid holds one row: the item just saved for the kind
                        ' now chosen.
                        Assert.Single(GridTable(Ctl(Of DataGridView)(f, "dgvData")).Rows)
                    Next
                End Sub)
        End Using
        ' Sorting by item type puts COUNTRY before CUSTOMER. Type and COMPANY (T1) are filled by
        ' the save, because the added rows set only the code and record id.
        Dim dtSaved As DataTable = Table("SELECT REPORT_INDEX_VALUE_CODE, REPORT_INDEX_ITEM_RECID, REPORT_INDEX_ITEM_TYPE, COMPANY FROM PCSDBA.D_REPORT_INDEX_ITEMS WHERE REPORT_INDEX_ID = @p0 ORDER BY REPORT_INDEX_ITEM_TYPE", intIndex)
        Assert.Equal({"P9BV1|" & intCountry & "|COUNTRY|T1", "P9BV1|" & intBranch & "|CUSTOMER|T1"},
                     dtSaved.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub ReportingIndexItems_ItemChangedWithNewRowPlaceholderShownIsSaved()
        Dim intIndex As Integer = NewReportIndex("P9B Placeholder Index", "SANAL", "")
        ' Two values are set up so the existing item can be moved from P9BV1 to P9BV2.
        Exec("INSERT INTO PCSDBA.D_REPORT_INDEX_VALUES (REPORT_INDEX_VALUE_CODE, REPORT_INDEX_VALUE_TITLE, REPORT_INDEX_ID, REPORT_INDEX_VALUE_SEQ, REPORT_INDEX_VALUE_STATUS) VALUES ('P9BV1', 'P9B value', @p0, 1, 'A'), ('P9BV2', 'P9B value 2', @p0, 2, 'A')", intIndex)
        Exec("INSERT INTO PCSDBA.D_REPORT_INDEX_ITEMS (REPORT_INDEX_ID, REPORT_INDEX_VALUE_CODE, REPORT_INDEX_ITEM_RECID, REPORT_INDEX_ITEM_TYPE, COMPANY) VALUES (@p0, 'P9BV1', 1, 'COUNTRY', 'T1')", intIndex)
        Dim seen As New List(Of String)
        Using frm As New frmReportingIndexItems With {.DatabaseLogon = P9Logon(), .SeafoodCompanyType = 1}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, seen)
                    Ctl(Of ComboBox)(f, "cboIndex").SelectedValue = intIndex
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    ' The placeholder new row is shown while the existing row is changed.
                    Assert.True(grid.AllowUserToAddRows)
                    ' The value code is changed through the grid's table, not through a cell.
                    GridTable(grid).Rows(0)("REPORT_INDEX_VALUE_CODE") = "P9BV2"
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                End Sub)
        End Using
        ' No message box appeared during the save.
        Assert.Empty(seen)
        ' The one item now has code P9BV2 and keeps its record id, type and company.
        Assert.Equal({"P9BV2|1|COUNTRY|T1"}, Table("SELECT REPORT_INDEX_VALUE_CODE, REPORT_INDEX_ITEM_RECID, REPORT_INDEX_ITEM_TYPE, COMPANY FROM PCSDBA.D_REPORT_INDEX_ITEMS WHERE REPORT_INDEX_ID = @p0", intIndex).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).ToArray())
    End Sub

    <Fact>
    Public Sub ReportingIndexItems_IndexOfUncardedTypeShowsEmptyGrid()
        ' The index is given a type of its own, P9BTYPE.
        Dim intIndex As Integer = NewReportIndex("P9B Uncarded Index", "P9BTYPE", "")
        Using frm As New frmReportingIndexItems With {.DatabaseLogon = P9Logon(), .SeafoodCompanyType = 1}
            ShowDialogWith(frm,
                Sub(f)
                    Ctl(Of ComboBox)(f, "cboIndex").SelectedValue = intIndex
                    ' For this index the grid gets no columns at all.
                    Assert.Equal(0, Ctl(Of DataGridView)(f, "dgvData").Columns.Count)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ReportingIndexValues_GridValueSaved_UsedValueKept()
        Dim intIndex As Integer = NewReportIndex("P9B Values Index", "SANAL", "")
        ' Value P9BUSED is referenced by an item, which is what marks it as used.
        Exec("INSERT INTO PCSDBA.D_REPORT_INDEX_VALUES (REPORT_INDEX_VALUE_CODE, REPORT_INDEX_VALUE_TITLE, REPORT_INDEX_ID, REPORT_INDEX_VALUE_SEQ, REPORT_INDEX_VALUE_STATUS) VALUES ('P9BUSED', 'P9B used', @p0, 1, 'A')", intIndex)
        Exec("INSERT INTO PCSDBA.D_REPORT_INDEX_ITEMS (REPORT_INDEX_ID, REPORT_INDEX_VALUE_CODE, REPORT_INDEX_ITEM_RECID, REPORT_INDEX_ITEM_TYPE, COMPANY) VALUES (@p0, 'P9BUSED', 1, 'COUNTRY', 'T1')", intIndex)
        Using frm As New frmReportingIndexValues With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Ctl(Of ComboBox)(f, "cboIndex").SelectedValue = intIndex
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    grid.AllowUserToAddRows = False
                    Dim dt As DataTable = GridTable(grid)
                    ' A new value P9BNEW with sequence 2 is added to the table and saved with
                    ' Update.
                    Dim nr As DataRow = dt.NewRow()
                    nr("REPORT_INDEX_VALUE_CODE") = "P9BNEW"
                    nr("REPORT_INDEX_VALUE_TITLE") = "P9B new"
                    nr("REPORT_INDEX_VALUE_SEQ") = 2
                    dt.Rows.Add(nr)
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                    grid = Ctl(Of DataGridView)(f, "dgvData")
                    Dim btnDelete As Button = Ctl(Of Button)(f, "btnDelete")
                    For Each strCode As String In {"P9BUSED", "P9BNEW"}
                        ' Rows are found by the code in column 2.
                        Dim intRow As Integer = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(2).Value) = strCode).Index
                        grid.CurrentCell = grid.Rows(intRow).Cells(2)
                        ' Setting CurrentCell does not raise CellClick, so the click is raised
                        ' directly to let the form update btnDelete.
                        RaiseCellClick(grid, intRow, 2)
                        ' The delete button is enabled only for the new, unused value, and
                        ' disabled for the value an item refers to.
                        Assert.Equal(strCode = "P9BNEW", btnDelete.Enabled)
                    Next
                End Sub)
        End Using
        Dim row As DataRow = Table("SELECT * FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_VALUE_CODE = 'P9BNEW'").Rows(0)
        ' The saved value belongs to the chosen index, with status A filled in by the save.
        Assert.Equal(intIndex & "|P9B new|2|A", String.Join("|", row("REPORT_INDEX_ID"), row("REPORT_INDEX_VALUE_TITLE"), row("REPORT_INDEX_VALUE_SEQ"), row("REPORT_INDEX_VALUE_STATUS")))
    End Sub

    <Fact>
    Public Sub ReportingIndexValues_LedgerAccountSavedLeavesMelretixOnly()
        ' The index names ledger SALESSECTOR, and a matching account with input allowed is created
        ' in that ledger.
        Dim intIndex As Integer = NewReportIndex("P9B Sector Index", "SANAL", "SALESSECTOR")
        Exec("DELETE FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_VALUE_CODE = 'P9B100'")
        Exec("DELETE FROM SQSDBA.M_ACCOUNT_GBP WHERE ACCOUNT = 'P9B100'")
        Exec("INSERT INTO SQSDBA.M_ACCOUNT_GBP (ACCOUNT, LEDGER, INPUTALLOWED, TITLE) VALUES ('P9B100', 'SALESSECTOR', 'Y', 'P9B Sector')")
        Using frm As New frmReportingIndexValues With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Ctl(Of ComboBox)(f, "cboIndex").SelectedValue = intIndex
                    ' The rbMELRETIXOnly option lists accounts that have no value yet.
                    Ctl(Of RadioButton)(f, "rbMELRETIXOnly").Checked = True
                    Dim lst As ListBox = Ctl(Of ListBox)(f, "lstAccounts")
                    ' Picking the account fills txtAccount and the status label.
                    lst.SelectedItem = lst.Items.Cast(Of DataRowView).First(Function(r) CStr(r("CODE")) = "P9B100")
                    Assert.Equal("P9B100", Ctl(Of TextBox)(f, "txtAccount").Text)
                    Assert.StartsWith("Account is in MELRETIX only", Ctl(Of Label)(f, "lblMELRETIXStatus").Text)
                    Ctl(Of TextBox)(f, "txtCode").Text = "P9B100"
                    Ctl(Of TextBox)(f, "txtTitle").Text = "P9B Sector"
                    Ctl(Of TextBox)(f, "txtSeq").Text = "3"
                    ' btnAction saves the value. The account then leaves the list because it now
                    ' has a value.
                    Click(Ctl(Of Button)(f, "btnAction"))
                    Assert.DoesNotContain(lst.Items.Cast(Of DataRowView), Function(r) CStr(r("CODE")) = "P9B100")
                End Sub)
        End Using
        Dim row As DataRow = Table("SELECT * FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_VALUE_CODE = 'P9B100'").Rows(0)
        ' REPORT_INDEX_VALUE_ACCOUNT holds the chosen account code.
        Assert.Equal(intIndex & "|P9B Sector|3|A|P9B100", String.Join("|", row("REPORT_INDEX_ID"), row("REPORT_INDEX_VALUE_TITLE"), row("REPORT_INDEX_VALUE_SEQ"), row("REPORT_INDEX_VALUE_STATUS"), row("REPORT_INDEX_VALUE_ACCOUNT")))
    End Sub

    <Fact>
    Public Sub ReportingIndexValues_ValueOfOtherIndexEditedKeepsItsIndex()
        ' Two indexes are made, and the value belongs to the second one, not the index chosen in
        ' the form.
        Dim intIndex As Integer = NewReportIndex("P9B Both Index", "SANAL", "SALESSECTOR")
        Dim intOther As Integer = NewReportIndex("P9B Other Index", "SANAL", "")
        Exec("INSERT INTO PCSDBA.D_REPORT_INDEX_VALUES (REPORT_INDEX_VALUE_CODE, REPORT_INDEX_VALUE_TITLE, REPORT_INDEX_ID, REPORT_INDEX_VALUE_SEQ, REPORT_INDEX_VALUE_STATUS) VALUES ('P9BOTH', 'P9B other', @p0, 1, 'A')", intOther)
        Using frm As New frmReportingIndexValues With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Ctl(Of ComboBox)(f, "cboIndex").SelectedValue = intIndex
                    ' The rbSFT option lists the other index's value, although a different index
                    ' is chosen.
                    Ctl(Of RadioButton)(f, "rbSFT").Checked = True
                    Dim lst As ListBox = Ctl(Of ListBox)(f, "lstAccounts")
                    lst.SelectedItem = lst.Items.Cast(Of DataRowView).First(Function(r) CStr(r("CODE")) = "P9BOTH")
                    Ctl(Of TextBox)(f, "txtTitle").Text = "P9B other edited"
                    Click(Ctl(Of Button)(f, "btnAction"))
                End Sub)
        End Using
        ' After editing, the value still has the other index's id, with only its title changed.
        Assert.Equal(intOther & "|P9B other edited", String.Join("|", Table("SELECT REPORT_INDEX_ID, REPORT_INDEX_VALUE_TITLE FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_VALUE_CODE = 'P9BOTH'").Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub ReportingIndexValues_TitleChangedWithNewRowPlaceholderShownIsSaved()
        Dim intIndex As Integer = NewReportIndex("P9B Placeholder Values Index", "SANAL", "")
        ' One value with an old title is set up, so the title change can be seen.
        Exec("INSERT INTO PCSDBA.D_REPORT_INDEX_VALUES (REPORT_INDEX_VALUE_CODE, REPORT_INDEX_VALUE_TITLE, REPORT_INDEX_ID, REPORT_INDEX_VALUE_SEQ, REPORT_INDEX_VALUE_STATUS) VALUES ('P9BPV', 'P9B old title', @p0, 1, 'A')", intIndex)
        Dim seen As New List(Of String)
        Using frm As New frmReportingIndexValues With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, seen)
                    Ctl(Of ComboBox)(f, "cboIndex").SelectedValue = intIndex
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    ' The placeholder new row is shown while the title is changed through the
                    ' table.
                    Assert.True(grid.AllowUserToAddRows)
                    GridTable(grid).Rows(0)("REPORT_INDEX_VALUE_TITLE") = "P9B new title"
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                End Sub)
        End Using
        ' No message box appeared, and the new title was saved.
        Assert.Empty(seen)
        Assert.Equal("P9B new title", CStr(Scalar("SELECT REPORT_INDEX_VALUE_TITLE FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_ID = @p0", intIndex)))
    End Sub

    <Fact>
    Public Sub SurchargeGroupsAndMembers_SavedForOwnCompany()
        ' Group members are deleted before groups, and test surcharges are then cleared, so each
        ' run starts from nothing.
        Exec("DELETE FROM PCSDBA.D_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE LIKE 'P9B%'")
        Exec("DELETE FROM PCSDBA.M_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE LIKE 'P9B%'")
        Exec("DELETE FROM PCSDBA.M_SURCHARGES WHERE SURCHARGE_CODE = 'P9BS'")
        ' A group belonging to company ZZ is made to check that other companies' groups are
        ' hidden.
        Exec("INSERT INTO PCSDBA.M_SURCHARGE_GROUPS (COMPANY, SURCHARGE_GROUP_CODE, SURCHARGE_GROUP_NAME) VALUES ('ZZ', 'P9BZ', 'P9B other company')")
        Exec("INSERT INTO PCSDBA.M_SURCHARGES (SURCHARGE_NAME, COMPANY, SURCHARGE_CODE) VALUES ('P9B fuel', 'T1', 'P9BS')")
        Using frm As New frmSurchargeGroups With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    grid.AllowUserToAddRows = False
                    Dim dt As DataTable = GridTable(grid)
                    ' The ZZ group is absent from the groups grid.
                    Assert.DoesNotContain(dt.Rows.Cast(Of DataRow), Function(r) CStr(r("SURCHARGE_GROUP_CODE")) = "P9BZ")
                    Dim nr As DataRow = dt.NewRow()
                    ' The new group is given only a code and name, and its company comes from the
                    ' save.
                    nr("SURCHARGE_GROUP_CODE") = "P9BG"
                    nr("SURCHARGE_GROUP_NAME") = "P9B group"
                    dt.Rows.Add(nr)
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                End Sub)
        End Using
        ' The group was saved with company T1.
        Assert.Equal("T1", CStr(Scalar("SELECT COMPANY FROM PCSDBA.M_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE = 'P9BG'")))
        Using frm As New frmSurchargeGroupItems With {.DatabaseLogon = P9Logon()}
            ShowDialogWith(frm,
                Sub(f)
                    AnswerMessageBoxes(f, DialogResult.OK, New List(Of String))
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    grid.AllowUserToAddRows = False
                    ' Column 1 of the members grid is a combo box whose list of groups comes from
                    ' a DataTable. It includes the new group and not the ZZ group.
                    Dim groups As DataTable = CType(CType(grid.Columns(1), DataGridViewComboBoxColumn).DataSource, DataTable)
                    Assert.Contains(groups.Rows.Cast(Of DataRow), Function(r) CStr(r("CODE")) = "P9BG")
                    Assert.DoesNotContain(groups.Rows.Cast(Of DataRow), Function(r) CStr(r("CODE")) = "P9BZ")
                    Dim dt As DataTable = GridTable(grid)
                    Dim nr As DataRow = dt.NewRow()
                    nr("SURCHARGE_GROUP_CODE") = "P9BG"
                    nr("SURCHARGE_CODE") = "P9BS"
                    ' A member linking surcharge P9BS to group P9BG is added and saved.
                    dt.Rows.Add(nr)
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                End Sub)
        End Using
        ' The member row was also saved with company T1.
        Assert.Equal("T1", CStr(Scalar("SELECT COMPANY FROM PCSDBA.D_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE = 'P9BG' AND SURCHARGE_CODE = 'P9BS'")))
    End Sub

    <Fact>
    Public Sub SurchargeGroupsAndMembers_ChangedWithNewRowPlaceholderShownAreSaved()
        Exec("DELETE FROM PCSDBA.D_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE = 'P9BPG'")
        Exec("DELETE FROM PCSDBA.M_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE = 'P9BPG'")
        Exec("DELETE FROM PCSDBA.M_SURCHARGES WHERE SURCHARGE_CODE IN ('P9BPS', 'P9BPT')")
        ' A group with an existing member is set up, along with a second surcharge the member can
        ' be changed to.
        Exec("INSERT INTO PCSDBA.M_SURCHARGE_GROUPS (COMPANY, SURCHARGE_GROUP_CODE, SURCHARGE_GROUP_NAME) VALUES ('T1', 'P9BPG', 'P9B old name')")
        Exec("INSERT INTO PCSDBA.M_SURCHARGES (SURCHARGE_NAME, COMPANY, SURCHARGE_CODE) VALUES ('P9B fuel', 'T1', 'P9BPS'), ('P9B toll', 'T1', 'P9BPT')")
        Exec("INSERT INTO PCSDBA.D_SURCHARGE_GROUPS (COMPANY, SURCHARGE_GROUP_CODE, SURCHARGE_CODE) VALUES ('T1', 'P9BPG', 'P9BPS')")
        Dim seen As New List(Of String)
        ' Each tuple gives a form, the column to change and the new value. The cast gives both
        ' tuples the element type Form, so the array literal has a single element type.
        For Each pick In {(New frmSurchargeGroups With {.DatabaseLogon = P9Logon()}, "SURCHARGE_GROUP_NAME", "P9B new name"),
                          (CType(New frmSurchargeGroupItems With {.DatabaseLogon = P9Logon()}, Form), "SURCHARGE_CODE", "P9BPT")}
            ' Using disposes each form after its pass.
            Using frm As Form = pick.Item1
                ShowDialogWith(frm,
                    Sub(f)
                        AnswerMessageBoxes(f, DialogResult.OK, seen)
                        Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                        ' The placeholder new row is shown during the change.
                        Assert.True(grid.AllowUserToAddRows)
                        ' The row for group P9BPG is found in the table, and the column named by
                        ' the tuple is set to the new value.
                        GridTable(grid).Rows.Cast(Of DataRow).First(Function(r) CStr(r("SURCHARGE_GROUP_CODE")) = "P9BPG")(pick.Item2) = pick.Item3
                        Ctl(Of Button)(f, "btnUpdate").PerformClick()
                    End Sub)
            End Using
        Next
        ' Neither form showed a message box, and the database holds the new group name and the new
        ' member surcharge.
        Assert.Empty(seen)
        Assert.Equal("P9B new name", CStr(Scalar("SELECT SURCHARGE_GROUP_NAME FROM PCSDBA.M_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE = 'P9BPG'")))
        Assert.Equal("P9BPT", CStr(Scalar("SELECT SURCHARGE_CODE FROM PCSDBA.D_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE = 'P9BPG'")))
    End Sub

    ''' <summary>Notes the address of a failed navigation (the web browser's NavigateError).</summary>
    Public Class NavigateErrorWatch
        ''' <summary>
        ''' Url stays Nothing until a navigation fails, and WaitFor polls this field.
        ''' </summary>
        Public Url As String
        Public Sub OnError(sender As Object, e As EventArgs)
            ' Copying e to an Object makes args.Url late-bound. Url is then read from whatever
            ' argument type the event raises, which needs late binding to be allowed in this file.
            Dim args As Object = e
            Url = CStr(args.Url)
        End Sub
    End Class

    ''' <summary>A reporting index of its own (its items and values removed first); returns its id.</summary>
    Private Shared Function NewReportIndex(strTitle As String, strType As String, strLedger As String) As Integer
        ' Every index with this title is removed. Its items and values are deleted before the
        ' index row, so no rows are left pointing at a removed index.
        For Each intOld As Integer In Table("SELECT REPORT_INDEX_ID FROM PCSDBA.M_REPORT_INDEXES WHERE REPORT_INDEX_TITLE = @p0", strTitle).Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0)))
            Exec("DELETE FROM PCSDBA.D_REPORT_INDEX_ITEMS WHERE REPORT_INDEX_ID = @p0", intOld)
            Exec("DELETE FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_ID = @p0", intOld)
            Exec("DELETE FROM PCSDBA.M_REPORT_INDEXES WHERE REPORT_INDEX_ID = @p0", intOld)
        Next
        ' The new index has level 1, security 0 and status A, plus the given type and ledger. An
        ' empty ledger string is stored as given.
        Exec("INSERT INTO PCSDBA.M_REPORT_INDEXES (REPORT_INDEX_TITLE, REPORT_INDEX_TYPE, REPORT_INDEX_LEVEL, REPORT_INDEX_LEDGER, REPORT_INDEX_SECURITY, REPORT_INDEX_STATUS) VALUES (@p0, @p1, 1, @p2, 0, 'A')", strTitle, strType, strLedger)
        ' The title is unique at this point because older indexes with it were just deleted, so
        ' the lookup returns the new id.
        Return CInt(Scalar("SELECT REPORT_INDEX_ID FROM PCSDBA.M_REPORT_INDEXES WHERE REPORT_INDEX_TITLE = @p0", strTitle))
    End Function

    ''' <summary>Raises a grid's CellClick as a mouse click on that cell does.</summary>
    Private Shared Sub RaiseCellClick(grid As DataGridView, intRow As Integer, intCol As Integer)
        ' OnCellClick is protected, so it is invoked through reflection. DataGridViewCellEventArgs
        ' takes the column first and the row second, the reverse of this helper's parameters.
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(grid, {New DataGridViewCellEventArgs(intCol, intRow)})
    End Sub

    ''' <summary>Lets the form's message loop run until the condition holds (at most the given seconds).</summary>
    Private Shared Sub WaitFor(cond As Func(Of Boolean), intSeconds As Integer)
        ' The condition is checked before each wait. On timeout the loop ends silently, and the
        ' callers' next assertions report the failure.
        Dim dtmEnd As Date = Date.Now.AddSeconds(intSeconds)
        Do Until cond() OrElse Date.Now > dtmEnd
            ' DoEvents lets the form handle queued messages, and the 50 ms sleep keeps the loop
            ' from spinning. A 15-second limit allows about 300 passes.
            Application.DoEvents()
            Threading.Thread.Sleep(50)
        Loop
    End Sub

End Class
