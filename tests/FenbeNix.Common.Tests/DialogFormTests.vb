' The library's dialogs and user controls, opened as a calling program opens them:
' created with New, properties set, shown under Xvfb, controls set as a user would, then what is saved
' or returned is checked.

Public Class DialogFormTests

    ''' <summary>
    ''' Builds the logon every dialog test hands to its form: the shared Logon() result with the
    ''' user name P9USER and the third AppAndVersion entry set. The user name matters later, because
    ''' MessageMasters_AddedMessageSavedAndListed expects it stored as MESSAGE_OWNER.
    ''' </summary>
    Private Shared Function P9Logon() As clsDatabaseLogon
        Dim dl As clsDatabaseLogon = Logon()
        dl.AppAndVersion = {"", "", "P9 Tests", "", ""}
        dl.UserName = "P9USER"
        Return dl
    End Function

    ''' <summary>
    ''' Reaches the DataTable behind a grid bound through a BindingSource, so rows can be edited and
    ''' added as data rather than cell by cell. Either CType throws InvalidCastException if the form
    ''' binds the grid any other way.
    ''' </summary>
    Private Shared Function GridTable(grid As DataGridView) As DataTable
        Return CType(CType(grid.DataSource, BindingSource).DataSource, DataTable)
    End Function

    <Fact>
    Public Sub MessagePreview_ShowsSubjectAndBodyReadOnly()
        Using frm As New frmMessagePreview
            frm.Subject = "P9 subject"
            frm.Body = "P9 body"
            ' The lambda receives the shown form and reads its controls, so the check is made
            ' while the dialog is up rather than after it has closed and been disposed.
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("P9 subject", Ctl(Of TextBox)(f, "txtSubject").Text)
                    Assert.True(Ctl(Of TextBox)(f, "txtBody").ReadOnly)
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub ChooseOption_ReturnsPickedChoiceAfterOk_EmptyOnCancel()
        Using frm As New frmChooseOption
            frm.DatabaseLogon = P9Logon()
            frm.Choices = {"Invoice", "Credit"}
            ' The returned DialogResult is kept because it shows the OK button really closed the
            ' dialog with OK, not just that SelectedChoice was filled.
            Dim res As DialogResult = ShowDialogWith(frm,
                Sub(f)
                    ' rbChoice2 stands for the second entry of Choices, so the expected
                    ' SelectedChoice is "Credit".
                    Ctl(Of RadioButton)(f, "rbChoice2").Checked = True
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.Equal(DialogResult.OK, res)
            Assert.Equal("Credit", frm.SelectedChoice)
        End Using
        Using frm As New frmChooseOption
            frm.DatabaseLogon = P9Logon()
            frm.Choices = {"Invoice", "Credit"}
            ' With a radio button checked but Cancel pressed, SelectedChoice must come back as the
            ' empty string, so callers can tell a cancel from a pick.
            ShowDialogWith(frm,
                Sub(f)
                    Ctl(Of RadioButton)(f, "rbChoice1").Checked = True
                    Ctl(Of Button)(f, "btnCancel").PerformClick()
                End Sub)
            Assert.Equal("", frm.SelectedChoice)
        End Using
    End Sub

    <Fact>
    Public Sub SelectDate_ReturnsPickedDate()
        Using dlg As New dlgSelectDate
            ShowDialogWith(dlg,
                Sub(f)
                    Ctl(Of DateTimePicker)(f, "dtpMain").Value = New Date(2024, 3, 15)
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            ' Only the date part of ReturnDate is compared, so a time of day carried with it does
            ' not fail the test.
            Assert.Equal(New Date(2024, 3, 15), dlg.ReturnDate.Date)
        End Using
    End Sub

    <Fact>
    Public Sub PaymentTerms_ListsOwnCompany_SavesEditedAndNewTermWithCompanyAndStatusA()
        ' Earlier runs are cleared by code prefix, so the insert below cannot meet a P930 row
        ' already there and the P960 row count checked later starts at zero.
        Exec("DELETE FROM DSDBA.PAYMENT_TERMS WHERE PAYMENT_TERM_CODE LIKE 'P9%'")
        Exec("INSERT INTO DSDBA.PAYMENT_TERMS (COMPANY, PAYMENT_TERM_CODE, PAYMENT_TERM, STATUS) VALUES ('T1', 'P930', 'P9 30 days', 'A')")
        ' A row of company ZZ is the control case: the grid must list only terms of the logon's
        ' company, checked just below.
        Exec("INSERT INTO DSDBA.PAYMENT_TERMS (COMPANY, PAYMENT_TERM_CODE, PAYMENT_TERM, STATUS) VALUES ('ZZ', 'P9ZZ', 'P9 other company', 'A')")
        Using frm As New frmPaymentterms
            frm.DatabaseLogon = P9Logon()
            ShowDialogWith(frm,
                Sub(f)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvData")
                    Dim dt As DataTable = GridTable(grid)
                    ' The existing P930 term is edited in place, so the save has to update it
                    ' rather than insert a second row.
                    dt.Rows.Cast(Of DataRow).First(Function(r) CStr(r("PAYMENT_TERM_CODE")) = "P930")("PAYMENT_TERM") = "P9 thirty days"
                    Assert.DoesNotContain(dt.Rows.Cast(Of DataRow), Function(r) CStr(r("PAYMENT_TERM_CODE")) = "P9ZZ")
                    ' The new row is given only its code and text: COMPANY and STATUS are left
                    ' empty, so the asserts after the save prove the form fills them (T1 and A).
                    Dim nr As DataRow = dt.NewRow()
                    nr("PAYMENT_TERM_CODE") = "P960"
                    nr("PAYMENT_TERM") = "P9 60 days"
                    dt.Rows.Add(nr)
                    ' AnswerMessageBoxes is set up before the click, so any box the update raises
                    ' is answered while the dialog is still up.
                    AnswerMessageBoxes(f)
                    Ctl(Of Button)(f, "btnUpdate").PerformClick()
                End Sub)
        End Using
        Dim saved As DataTable = Table("SELECT COMPANY, STATUS FROM DSDBA.PAYMENT_TERMS WHERE PAYMENT_TERM_CODE = 'P960'")
        Assert.Equal(1, saved.Rows.Count)
        Assert.Equal("T1", CStr(saved.Rows(0)("COMPANY")))
        Assert.Equal("A", CStr(saved.Rows(0)("STATUS")))
        ' The row's ItemArray joined with "|" gives "T1|P9 thirty days": company kept, text
        ' changed.
        Assert.Equal("T1|P9 thirty days", String.Join("|", Table("SELECT COMPANY, PAYMENT_TERM FROM DSDBA.PAYMENT_TERMS WHERE PAYMENT_TERM_CODE = 'P930'").Rows(0).ItemArray))
    End Sub

    <Fact>
    Public Sub CurrentUsers_ListsApplicationLogons()
        Exec("DELETE FROM DSDBA.CURRENT_USERS WHERE USERID LIKE 'P9%'")
        ' A fixed logon time of 1 May 2024, 09:30 lets the grid's text form be checked exactly
        ' below.
        Exec("INSERT INTO DSDBA.CURRENT_USERS (USERID, LOGON_APPLICATION, LOGON_TIME, COMPUTER, LOGON_VERSION) VALUES ('P9ANNE', 'Taltavel Extra', @p0, 'PC9', '9.1')", New Date(2024, 5, 1, 9, 30, 0))
        Using frm As New frmCurrentUsers
            frm.DatabaseLogon = P9Logon()
            ShowDialogWith(frm,
                Sub(f)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvUsers")
                    Dim row As DataGridViewRow = grid.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = "P9ANNE")
                    ' Cell 2 shows day before month with a 24-hour time: 1 May 2024 at 09:30
                    ' appears as "01/05/2024 09:30", not "05/01/2024".
                    Assert.Equal("01/05/2024 09:30", CStr(row.Cells(2).Value))
                    Assert.Equal("PC9", CStr(row.Cells(3).Value))
                End Sub)
        End Using
    End Sub

    <Fact>
    Public Sub MessageMasters_AddedMessageSavedAndListed()
        Exec("DELETE FROM PCSDBA.M_MESSAGE_MASTERS WHERE MESSAGE_NAME LIKE 'P9%'")
        ' The 'en' language is added only when missing, so repeated runs do not insert it twice.
        If CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.M_LANGUAGES WHERE LANGUAGE_CODE = 'en'")) = 0 Then
            Exec("INSERT INTO PCSDBA.M_LANGUAGES (LANGUAGE_CODE, LANGUAGAE_NAME, ACTIVE) VALUES ('en', 'English', 1)")
        End If
        Using frm As New frmMaintainMessageMasters
            frm.DatabaseLogon = P9Logon()
            ShowDialogWith(frm,
                Sub(f)
                    Ctl(Of Button)(f, "btnAddMessage").PerformClick()
                    Ctl(Of TextBox)(f, "txtName").Text = "P9 reminder"
                    ' Combo boxes are set by SelectedValue, so the stored codes ("E", "en") are
                    ' what get saved, not the displayed text.
                    Ctl(Of ComboBox)(f, "cboMessageType").SelectedValue = "E"
                    Ctl(Of TextBox)(f, "txtSubject").Text = "P9 subject"
                    Ctl(Of TextBox)(f, "txtBody").Text = "P9 body"
                    Ctl(Of TextBox)(f, "txtFooter").Text = "P9 footer"
                    Ctl(Of CheckBox)(f, "chkDunning").Checked = True
                    Ctl(Of ComboBox)(f, "cboLanguage").SelectedValue = "en"
                    AnswerMessageBoxes(f)
                    Click(Ctl(Of Button)(f, "btnAction"))
                    Dim lst As ListBox = Ctl(Of ListBox)(f, "lstMessages")
                    ' The new message must appear in the list straight after the save, within the
                    ' same showing of the form.
                    Assert.Contains(lst.Items.Cast(Of DataRowView), Function(r) CStr(r("MESSAGE_NAME")) = "P9 reminder")
                End Sub)
        End Using
        ' Besides what was typed, the saved row must carry the logon user as owner, N for private,
        ' A for status and Y for dunning from the ticked box.
        Dim row As DataRow = Table("SELECT * FROM PCSDBA.M_MESSAGE_MASTERS WHERE MESSAGE_NAME = 'P9 reminder'").Rows(0)
        Assert.Equal("E", CStr(row("MESSAGE_TYPE")))
        Assert.Equal("P9USER", CStr(row("MESSAGE_OWNER")))
        Assert.Equal("P9 footer", CStr(row("MESSAGE_FOOTER")))
        Assert.Equal("Y", CStr(row("MESSAGE_IS_DUNNING")))
        Assert.Equal("N", CStr(row("MESSAGE_IS_PRIVATE")))
        Assert.Equal("A", CStr(row("MESSAGE_STATUS")))
        Assert.Equal("en", CStr(row("LANGUAGE_CODE")))
    End Sub

    <Fact>
    Public Sub Periods_ListsYearsAndSavesEditedPeriod()
        ' Years 2091 and 2092 are cleared for company T1 so the tree's first node and the period
        ' grid see only the two periods inserted below.
        Exec("DELETE FROM DSDBA.PERIOD WHERE COMPANY = 'T1' AND YEARCODE IN ('2091', '2092')")
        Exec("INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, MNEMONIC, COMPANY, ACCESS_LEVEL) VALUES ('2091', '01', 'Jan 2091', @p0, 'A01', 'T1', 0)", New Date(2091, 1, 31))
        Exec("INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, MNEMONIC, COMPANY, ACCESS_LEVEL) VALUES ('2091', '02', 'Feb 2091', @p0, 'A02', 'T1', 0)", New Date(2091, 2, 28))
        Using frm As New frmPeriods
            frm.DatabaseLogon = P9Logon()
            ' The form is given a registry key under a test-only path, kept apart from any key
            ' used outside these tests.
            frm.MyRegistryKey = "Software\FenbeNixP9Tests\Periods"
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("2091", Ctl(Of TreeView)(f, "tvYears").Nodes(0).Text)
                    Dim grid As DataGridView = Ctl(Of DataGridView)(f, "dgvPeriods")
                    ' Two rows means the grid holds only the two periods of year 2091.
                    Assert.Equal(2, grid.Rows.Count)
                    ' Cell 1 of the second row is the title of period 02; the query after the save
                    ' reads it back from TITLE.
                    grid.Rows(1).Cells(1).Value = "February 2091"
                    AnswerMessageBoxes(f)
                    Ctl(Of Button)(f, "btnSave").PerformClick()
                End Sub)
        End Using
        Assert.Equal("February 2091", CStr(Scalar("SELECT TITLE FROM DSDBA.PERIOD WHERE COMPANY = 'T1' AND YEARCODE = '2091' AND PERIOD = '02'")))
        ' The count staying at 2 shows the save updated period 02 rather than adding a row.
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.PERIOD WHERE COMPANY = 'T1' AND YEARCODE = '2091'")))
    End Sub

    <Fact>
    Public Sub ItemComments_ReturnsEditsAfterOk_CancelledMarkerOtherwise()
        Using frm As New frmItemComments
            frm.DatabaseLogon = P9Logon()
            frm.Comments = "old"
            frm.InternalComments = "inner"
            frm.Reference = "R1"
            ' Only Comments and Reference are edited, so InternalComments must come back unchanged
            ' as "inner".
            ShowDialogWith(frm,
                Sub(f)
                    Ctl(Of TextBox)(f, "txtComments").Text = "new comment"
                    Ctl(Of TextBox)(f, "txtReference").Text = "R2"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.Equal("new comment", frm.Comments)
            Assert.Equal("inner", frm.InternalComments)
            Assert.Equal("R2", frm.Reference)
        End Using
        Using frm As New frmItemComments
            frm.DatabaseLogon = P9Logon()
            frm.Comments = "old"
            ShowDialogWith(frm, Sub(f) Ctl(Of Button)(f, "btnCancel").PerformClick())
            ' After Cancel, Comments holds the library's user-cancelled marker instead of "old",
            ' so a caller can tell a cancel from an empty comment.
            Assert.Equal(FenbeNix.Net.ssStrings.ssUserCancelledString(), frm.Comments)
        End Using
        ' At header level read from the document the reference box is shown, so its edit comes back.
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'P9IC61'")
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, DOCUMENT_DATE, CREATED_DATE, CREATOR, PROTOTYPE_NO, DOCUMENT_TITLE, STATUS, ACCOUNT_TITLE, DOCUMENT_CURRENCY, DOCUMENT_EXCH_RATE, GOODS_OR_SERVICE, COMMITMENTS, REFERENCE) " &
             "VALUES ('T1', 'P9IC61', 'SI', @p0, @p0, 'P9USER', 959, 'P9 doc', 'P9B', 'P9 Customer', 'GBP', 1, 'G', 'N', 'R1')", New Date(2024, 3, 1))
        Using frm As New frmItemComments
            frm.DatabaseLogon = P9Logon()
            ' HeaderLevel together with PopulateFromDocument makes the form read the document row
            ' by DocumentNo, so txtReference opens with the stored 'R1'.
            frm.HeaderLevel = True
            frm.PopulateFromDocument = True
            frm.DocumentNo = "P9IC61"
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("R1", Ctl(Of TextBox)(f, "txtReference").Text)
                    Ctl(Of TextBox)(f, "txtReference").Text = "R2"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.Equal("R2", frm.Reference)
        End Using
    End Sub

    <Fact>
    Public Sub BasketSummary_VatAndGrossShownAgainAfterGoodsOnly()
        ' A bare host form carries the user control, because ShowDialogWith needs a form to show.
        Using host As New Form, uc As New ucBasketSummaryWithVAT
            host.Controls.Add(uc)
            ShowDialogWith(host,
                Sub(f)
                    uc.GoodsValue = 200
                    uc.VATValue = 40
                    uc.CostValue = 250
                    ' Hiding the values and showing them again is the path under test: after
                    ' ShowValues(False), ShowValues(True) must bring the VAT label back.
                    uc.ShowValues(False)
                    Assert.False(Ctl(Of Label)(uc, "lblVATValue").Visible)
                    uc.ShowValues(True)
                    Assert.True(Ctl(Of Label)(uc, "lblVATValue").Visible)
                    ' Gross is goods plus VAT, 200 + 40 = 240, shown with two decimals as "Gross:
                    ' 240.00".
                    Assert.Equal("Gross: 240.00", Ctl(Of Label)(uc, "lblGrossValue").Text)
                    ' With cost 250 above goods 200, the margin label is expected in Tomato;
                    ' colours are compared by ARGB value so named and unnamed colours of the same
                    ' value match.
                    Assert.Equal(Drawing.Color.Tomato.ToArgb(), Ctl(Of Label)(uc, "lblMargin").ForeColor.ToArgb())
                End Sub)
        End Using
    End Sub

    ''' <summary>ucComments on a form: references, dates and comments of a document row under UDI rules.</summary>
    <Fact>
    Public Sub Comments_LoadsDocumentRow_EnforcesMandatoryReferenceAndDates()
        Dim dl As clsDatabaseLogon = P9Logon()
        Exec("DELETE FROM DSDBA.UDI WHERE PROTOTYPE_NO = 9901")
        ' The two UDI rows set REFERENCE_2 to 'M' and REFERENCE_3 to 'N' for prototype 9901; the
        ' asserts below expect a mandatory field and a hidden one.
        Exec("INSERT INTO DSDBA.UDI (PROTOTYPE_NO, INPUT_METHOD, FIELD_NAME, ACCESS_ALLOWED) VALUES (9901, 'STD', 'REFERENCE_2', 'M')")
        Exec("INSERT INTO DSDBA.UDI (PROTOTYPE_NO, INPUT_METHOD, FIELD_NAME, ACCESS_ALLOWED) VALUES (9901, 'STD', 'REFERENCE_3', 'N')")
        Dim doc As New DataTable
        doc.Columns.Add("PROTOTYPE_NO", GetType(Integer))
        For i As Integer = 1 To 6
            doc.Columns.Add("REFERENCE_" & i, GetType(String))
        Next
        doc.Columns.Add("COMMENTS", GetType(String))
        doc.Columns.Add("START_DATE", GetType(Date))
        ' Nine values fill the nine columns in order: prototype, REFERENCE_1 to REFERENCE_6,
        ' COMMENTS, START_DATE. "secret" sits in REFERENCE_3, which must stay hidden.
        doc.Rows.Add(9901, "Ref one", DBNull.Value, "secret", DBNull.Value, DBNull.Value, DBNull.Value, "Deliver AM", New Date(2024, 6, 1))
        Using host As New Form, uc As New ucComments
            host.Controls.Add(uc)
            ShowDialogWith(host,
                Sub(f)
                    ' Message boxes are answered before any control call, so a validation message
                    ' cannot block the test.
                    AnswerMessageBoxes(f)
                    uc.DatabaseLogon = dl
                    uc.PrototypeID = 9901
                    uc.DocumentLabel = "P9DL"
                    uc.Prepare()
                    uc.SetUpRefFields("STD", True, Nothing, doc.Rows(0), False, False, Nothing, Nothing, False, Nothing, False, False)
                    uc.SetVisibility(False)
                    Assert.Equal("Ref one", uc.Reference_1)
                    Assert.Equal("Deliver AM", uc.Comments)
                    Assert.Equal(New Date(2024, 6, 1), uc.StartDate)
                    Assert.False(Ctl(Of TextBox)(uc, "txtRef3").Visible)
                    ' The first validation fails because the mandatory REFERENCE_2 is still empty.
                    Assert.False(uc.ValidateFields())
                    Ctl(Of TextBox)(uc, "txtRef2").Text = "PO 77"
                    Dim dtpEnd As DateTimePicker = Ctl(Of DateTimePicker)(uc, "dtpEndDate")
                    ' An end date of 1 May, checked, falls before the start date of 1 June, so
                    ' validation fails again even though REFERENCE_2 is now filled.
                    dtpEnd.Value = New Date(2024, 5, 1)
                    dtpEnd.Checked = True
                    Assert.False(uc.ValidateFields())
                    ' Moving the end date to 1 July, after the start, is the only change, so
                    ' validation now passes and both values read back.
                    dtpEnd.Value = New Date(2024, 7, 1)
                    Assert.True(uc.ValidateFields())
                    Assert.Equal("PO 77", uc.Reference_2)
                    Assert.Equal(New Date(2024, 7, 1), uc.EndDate)
                End Sub)
        End Using
    End Sub

End Class
