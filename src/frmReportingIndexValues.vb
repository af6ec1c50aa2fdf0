' Maintains the values of a reporting index chosen in cboIndex, using one of two layouts depending
' on whether that index has a ledger. Without a ledger, the values load into an editable grid
' bound through a SqlDataAdapter and SqlCommandBuilder, and the Update and Delete buttons write
' grid changes back to D_REPORT_INDEX_VALUES. With a ledger, the grid is hidden. A list filtered
' by three radio buttons then feeds a details panel, where a record is displayed, validated and
' saved through clsReportIndexValue by the inherited TakeActionNow event or by Add. The handlers
' share three flags: mblnLoading stops reactions while code fills controls, mblnRecordChanged
' tracks unsaved edits, and mblnAddMode switches on extra checks for new records. DatabaseLogon
' must be set before the form loads, because every query and message box uses it.
Imports System.Data.SqlClient
Imports FenbeNix.Net.ssDatabaseServices
Imports FenbeNix.Net.ssFileServices
Imports FenbeNix.Net.ssControls
Imports FenbeNix.Net.ssUtilities

Public Class frmReportingIndexValues
    Inherits FenbeNix.Net.frmMasterWorkForm
    ''' <summary>
    ''' Supplies the connection string, the application title shown in message boxes, the version
    ''' and the error log path.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' True while code fills controls, so change handlers ignore the events that filling raises.
    ''' </summary>
    Private mblnLoading As Boolean
    ''' <summary>
    ''' Id of the index picked in cboIndex, or 0 when none is picked. It filters both the grid query
    ''' and the grid delete.
    ''' </summary>
    Private mintIndexID As Integer
    Private mblnIndexHasLedger As Boolean
    ''' <summary>
    ''' Kept as fields because btnUpdate_Click later calls daData.Update(dsData) on the same objects
    ''' that PopulateDataGrid filled.
    ''' </summary>
    Private dbsData As BindingSource
    Private cbData As SqlCommandBuilder
    Private dsData As DataSet
    Private daData As SqlDataAdapter
    ''' <summary>
    ''' Code of the value to show in the details panel, read by DisplayRecord and set again by
    ''' SaveRecord.
    ''' </summary>
    Private mstrReportIndexValueCode As String
    Private mblnAddingRecord As Boolean
    ''' <summary>
    ''' Set by any edit in the detail text boxes. Add saves pending edits first when it is set.
    ''' </summary>
    Private mblnRecordChanged As Boolean
    ''' <summary>
    ''' True from Add until the next save, and turns on the extra new-record checks in
    ''' ValidateRecord.
    ''' </summary>
    Private mblnAddMode As Boolean
    ''' <summary>
    ''' Ledger of the selected index. An empty ledger means grid mode, and a new record gets it
    ''' prefilled.
    ''' </summary>
    Private mstrLedger As String
    ''' <summary>
    ''' Grid column positions that follow the SELECT order in PopulateDataGrid: 0 is the value id, 1
    ''' the index id, then code, title, seq and status.
    ''' </summary>
    Private mgcIndexID As Integer = 1
    Private mgcIndexValueCode As Integer = 2
    Private mgcIndexValueTitle As Integer = 3
    Private mgcIndexValueSeq As Integer = 4
    Private mgcIndexValueStatus As Integer = 5
    '
    Private Sub frmData_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Filling the combo raises SelectedIndexChanged, and the flag makes that handler stop
        ' before loading an index.
        mblnLoading = True
        clsTaltavelPopulate.PopulateReportingIndexesCombo(mdl, cboIndex)
        mblnLoading = False

        ' The form starts in grid layout with Delete disabled until a row with no dependent items
        ' is clicked.
        dgvData.Visible = True
        btnUpdate.Visible = True
        btnDelete.Visible = True
        gbAccounts.Visible = False
        gbDetails.Visible = False
        txtLedger.ReadOnly = True
        btnDelete.Enabled = False

    End Sub

    Private Sub cboIndex_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboIndex.SelectedIndexChanged

        ' The layout is reset to grid mode before the early exits, so a load-time event or the
        ' placeholder item leaves the grid showing and the id at 0.
        mintIndexID = 0
        dgvData.Visible = True
        btnUpdate.Visible = True
        btnDelete.Visible = True
        gbAccounts.Visible = False
        gbDetails.Visible = False
        ActionButtonVisible = False

        If mblnLoading Then
            Exit Sub
        End If

        ' Item 0 is treated as "no index": the grid is emptied and nothing is queried.
        If cboIndex.SelectedIndex = 0 Then
            dgvData.DataSource = Nothing
            Exit Sub
        End If

        mintIndexID = cboIndex.SelectedValue
        Dim objReportIndex As New clsReportIndex : With objReportIndex
            .ConnectString = mdl.ConnectString
            .ReportIndexId = mintIndexID
            ' A failed retrieve only warns. The code then goes on to read the ledger from the
            ' object anyway.
            If Not .Retrieve Then
                MessageBox.Show("Failed to retrieve report index: " & cboIndex.Text & vbNewLine & .ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            mstrLedger = .ReportIndexLedger
        End With
        ' A non-empty ledger selects the account/details layout with the action button; otherwise
        ' the grid is built for this index.
        mblnIndexHasLedger = (mstrLedger <> "")
        objReportIndex = Nothing

        If mblnIndexHasLedger Then
            dgvData.Visible = False
            btnUpdate.Visible = False
            btnDelete.Visible = False
            gbAccounts.Visible = True
            gbDetails.Visible = True
            ActionButtonVisible = True
        Else
            SetUpGrid()
        End If

    End Sub

    Private Sub dgvData_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles dgvData.CellClick
        Dim pstrIndexValueCode As String

        If mblnLoading Then
            Exit Sub
        End If

        If dgvData.CurrentCell.RowIndex < 0 Then
            Exit Sub
        End If

        pstrIndexValueCode = ""
        ' Delete is enabled only when no row of D_REPORT_INDEX_ITEMS uses the clicked value's
        ' code. For example, a count of 3 disables it and a count of 0 enables it.
        pstrIndexValueCode = GetValueFromCellAsString(dgvData.Rows(dgvData.CurrentCell.RowIndex).Cells(mgcIndexValueCode))
        If pstrIndexValueCode <> "" Then
            Dim strSQL As String = "SELECT COUNT('x') FROM PCSDBA.D_REPORT_INDEX_ITEMS WHERE REPORT_INDEX_VALUE_CODE = '" & Replace(pstrIndexValueCode, "'", "''") & "'"
            Dim err As String = ""
            ' Starting at -1 means an exception, which the empty Catch swallows, leaves the count
            ' at -1 and so keeps Delete disabled.
            Dim intCno As Integer = -1
            Try
                intCno = ssLookupInteger(mdl, err, strSQL, "")
            Catch ex As Exception

            End Try
            btnDelete.Enabled = (intCno = 0)
        Else
            btnDelete.Enabled = False
        End If

    End Sub

    Private Sub rbSFT_CheckedChanged(sender As Object, e As EventArgs) Handles rbSFT.CheckedChanged

        ' CheckedChanged also fires for the button being unchecked, so each radio handler acts
        ' only on the one becoming checked. It clears the chosen code and the panel, then reloads
        ' the list in the new mode.
        If rbSFT.Checked Then
            mstrReportIndexValueCode = ""
            ClearScreen()
            PopulateAcountList()
        End If

    End Sub

    Private Sub rbMELRETIXOnly_CheckedChanged(sender As Object, e As EventArgs) Handles rbMELRETIXOnly.CheckedChanged

        If rbMELRETIXOnly.Checked Then
            mstrReportIndexValueCode = ""
            ClearScreen()
            PopulateAcountList()
        End If

    End Sub

    Private Sub rbIAoff_CheckedChanged(sender As Object, e As EventArgs) Handles rbIAoff.CheckedChanged
        If rbIAoff.Checked Then
            mstrReportIndexValueCode = ""
            ClearScreen()
            PopulateAcountList()
        End If
    End Sub

    Private Sub lstAccounts_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstAccounts.SelectedIndexChanged
        mstrReportIndexValueCode = 0
        If mblnLoading Then
            Exit Sub
        End If
        ' Only a single selection loads a record. With none or several selected, the panel is left
        ' as it is.
        If lstAccounts.SelectedIndices.Count <> 1 Then
            Exit Sub
        End If
        ' In MELRETIX-only mode the list holds account numbers, not value codes, so no code is taken
        ' here and DisplayRecord fills the account from the list instead.
        If rbMELRETIXOnly.Checked Then
        Else
            mstrReportIndexValueCode = GetListBoxSelectedValueAsString(lstAccounts, "CODE")
        End If

        ClearScreen()
        DisplayRecord()

    End Sub

    Private Sub TextBox_TextChanged(sender As Object, e As EventArgs) Handles txtCode.TextChanged, txtTitle.TextChanged, txtSeq.TextChanged, txtLedger.TextChanged, txtAccount.TextChanged
        If mblnLoading Then
            Exit Sub
        End If
        ' txtLedger is also filled by code, so ClearScreen and DisplayRecord reset this flag after
        ' their own text changes.
        mblnRecordChanged = True
    End Sub

    Private Sub SetUpGrid()
        ' The order matters. Columns are created by binding, the status column is replaced at its
        ' index before headers are set by index, and the id columns are hidden by name last.
        ' Update and Delete call this again so the grid shows the database state.
        PopulateDataGrid(dgvData)
        SetGridStyle(dgvData, 12, 21, 0, False, False, 0, 0)
        ChangeUserGridColumnTypes()
        CustomiseDataGrid()
        HideGridColumn(dgvData, "REPORT_INDEX_VALUE_ID")
        HideGridColumn(dgvData, "REPORT_INDEX_ID")
    End Sub

    Private Sub PopulateDataGrid(ByVal dgvToPop As DataGridView)

        Dim cnData As SqlConnection = New SqlConnection
        Dim strSQL As String

        dgvToPop.DataSource = Nothing
        dgvToPop.Columns.Clear()

        cnData.ConnectionString = mdl.ConnectString
        cnData.Open()

        strSQL = "SELECT REPORT_INDEX_VALUE_ID," & vbNewLine
        strSQL = strSQL & " REPORT_INDEX_ID," & vbNewLine
        strSQL = strSQL & " REPORT_INDEX_VALUE_CODE," & vbNewLine
        strSQL = strSQL & " REPORT_INDEX_VALUE_TITLE," & vbNewLine
        strSQL = strSQL & " REPORT_INDEX_VALUE_SEQ," & vbNewLine
        strSQL = strSQL & " REPORT_INDEX_VALUE_STATUS" & vbNewLine
        strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_VALUES" & vbNewLine
        strSQL = strSQL & " WHERE REPORT_INDEX_ID = " & mintIndexID & vbNewLine
        strSQL = strSQL & " ORDER BY REPORT_INDEX_VALUE_CODE"

        dbsData = New BindingSource()

        Dim cmData As New SqlCommand(strSQL, cnData)
        daData = New SqlDataAdapter()
        dsData = New DataSet("dsData")
        ' SqlCommandBuilder derives the insert, update and delete commands from the adapter's
        ' SelectCommand when Update runs, so setting the select afterwards still works.
        cbData = New SqlCommandBuilder(daData)
        daData.SelectCommand = cmData
        daData.Fill(dsData)
        dbsData.DataSource = dsData.Tables(0)
        dgvToPop.DataSource = dbsData

        ' The connection is closed after the fill. A SqlDataAdapter opens and closes a closed
        ' connection itself when Update is called later.
        cnData.Close()

    End Sub

    Private Sub ChangeUserGridColumnTypes()

        With dgvData
            Dim dt3 As DataTable = GetActiveInactiveDatatable("Withdrawn", False, False)
            ' The bound text column is swapped for a combo column at the same position 5, whose
            ' list comes from GetActiveInactiveDatatable, so status is picked rather than typed.
            .Columns.Remove("REPORT_INDEX_VALUE_STATUS")
            AddGridColumn(dgvData, mgcIndexValueStatus, "Combobox", "REPORT_INDEX_VALUE_STATUS", "Status", dt3, "", "", 0, "", False, True, False, False, False, False, False)
            dt3 = Nothing
        End With

    End Sub

    Private Sub CustomiseDataGrid()

        With dgvData

            ' Headers are set by position, which relies on the mgc constants matching the SELECT
            ' order. Columns 0 and 1 are hidden later by name.
            .Columns(mgcIndexValueCode).HeaderText = "Code"
            .Columns(mgcIndexValueTitle).HeaderText = "Title"
            .Columns(mgcIndexValueSeq).HeaderText = "Seq"
            .Columns(mgcIndexValueStatus).HeaderText = "Status"

            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        End With

    End Sub

    ''' <summary>
    ''' Handling DataError, even with an empty body, stops DataGridView from showing its default
    ''' dialog for a cell value it can't convert or display.
    ''' </summary>
    Private Sub dgvData_DataError(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles dgvData.DataError
    End Sub

    Private Sub Me_TakeActionNow() Handles Me.TakeActionNow
        ' The title is read before saving so the saved record can be reselected by it once
        ' PopulateAcountList has rebuilt the list.
        Dim strTitle As String = txtTitle.Text
        If ValidateRecord() Then
            SaveRecord()
            PopulateAcountList()
            SelectParticularItemInListBox(lstAccounts, strTitle)
            mblnRecordChanged = False
        Else

        End If

    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnUpdate.Click

        Dim k As Int16
        Dim l As Int16
        Dim strCode As String

        Try

            With dgvData
                ' Every row is stamped with the current index id, so rows typed into the grid
                ' belong to the selected index when inserted.
                For k = 0 To .Rows.Count - 1
                    ' The blank new-row placeholder at the bottom holds no data and is skipped.
                    If .Rows(k).IsNewRow Then Continue For
                    .Rows(k).Cells(mgcIndexID).Value = mintIndexID
                    ' The first missing code, title or seq stops the whole update with a warning,
                    ' and nothing is written.
                    If .Rows(k).Cells(mgcIndexValueCode).Value Is DBNull.Value Then
                        MessageBox.Show("You must enter a code!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If .Rows(k).Cells(mgcIndexValueTitle).Value Is DBNull.Value Then
                        MessageBox.Show("You must enter a title!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    If .Rows(k).Cells(mgcIndexValueSeq).Value Is DBNull.Value Then
                        MessageBox.Show("You must enter a sequence (zero is OK)!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                    strCode = .Rows(k).Cells(mgcIndexValueCode).Value
                    ' Each row's code is compared with every other row's. For example, two rows
                    ' both coded "X1" stop the update before anything is saved.
                    For l = 0 To .Rows.Count - 1
                        If l <> k Then
                            If .Rows(l).Cells(mgcIndexValueCode).Value = strCode Then
                                MessageBox.Show("Duplicate code (" & strCode & ") found!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Exit Sub
                            End If
                        End If
                    Next
                    ' A row left without a status is saved as "A".
                    If .Rows(k).Cells(mgcIndexValueStatus).Value Is DBNull.Value Then
                        .Rows(k).Cells(mgcIndexValueStatus).Value = "A"
                    End If
                Next
            End With

            ' One call writes every insert, edit and deletion made in the grid since the fill.
            daData.Update(dsData)

            SetUpGrid()

        Catch ex As Exception
            MessageBox.Show("Error updating indexes: " & vbNewLine & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub

    Private Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        Dim pstrIndexValueCode As String

        pstrIndexValueCode = ""
        ' The code of the current grid row is read again. Delete can only be reached when the
        ' click check found no dependent items for it.
        pstrIndexValueCode = GetValueFromCellAsString(dgvData.Rows(dgvData.CurrentCell.RowIndex).Cells(mgcIndexValueCode))
        If pstrIndexValueCode <> "" Then
            ' The delete is limited to the selected index and the quoted code, with single quotes
            ' doubled.
            Dim strSQL As String = "DELETE FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_ID = " & CStr(mintIndexID) & " AND REPORT_INDEX_VALUE_CODE = '" & Replace(pstrIndexValueCode, "'", "''") & "'"
            Dim err As String = ""
            Dim intCno As Integer = -1
            Try
                ' An error returned by the script or raised as an exception is shown; otherwise
                ' success is reported. The grid is rebuilt in both cases.
                intCno = ssExecuteScript(mdl, err, strSQL, 30)
            Catch ex As Exception
                err = ex.Message
            End Try
            If err <> "" Then
                MessageBox.Show("Error deleting index code " & pstrIndexValueCode & ": " & vbNewLine & err, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                MessageBox.Show("Index code " & pstrIndexValueCode & " deleted!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            SetUpGrid()
        End If

    End Sub

    Private Sub btnAdd_Click(sender As Object, e As EventArgs) Handles btnAdd.Click

        ' Pending edits are saved before the panel is cleared. If they fail validation, Add is
        ' cancelled so the edits are not lost.
        If mblnRecordChanged Then
            If ValidateRecord() Then
                SaveRecord()
                mblnRecordChanged = False
            Else
                Exit Sub
            End If
        End If

        ' Add mode clears the panel and prefills the ledger and the active flag. The account
        ' becomes editable, and SaveRecord makes it read-only again.
        mblnAddMode = True

        ClearScreen()
        txtLedger.Text = mstrLedger
        chkActive.Checked = True
        txtAccount.ReadOnly = False
        txtAccount.Focus()

    End Sub

    Private Sub PopulateAcountList()

        Dim cnData As SqlConnection = New SqlConnection
        Dim strSQL As String
        Dim blnFound As Boolean = False

        cnData.ConnectionString = mdl.ConnectString
        cnData.Open()

        ' There are three list modes. "MELRETIX only" lists SALESSECTOR accounts not yet linked to any
        ' value. "Inactive" lists linked values whose account has INPUTALLOWED = 'N'. "Both" lists
        ' every value of every index, not only the selected one.
        If rbMELRETIXOnly.Checked Then

            strSQL = "SELECT ACCOUNT AS CODE," & vbNewLine
            strSQL = strSQL & " TITLE AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT_GBP" & vbNewLine
            strSQL = strSQL & " WHERE LEDGER = 'SALESSECTOR'" & vbNewLine
            strSQL = strSQL & " AND ACCOUNT NOT IN " & vbNewLine
            strSQL = strSQL & " (SELECT REPORT_INDEX_VALUE_ACCOUNT " & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_VALUES" & vbNewLine
            strSQL = strSQL & " WHERE REPORT_INDEX_VALUE_ACCOUNT IS NOT NULL)" & vbNewLine
            strSQL = strSQL & " ORDER BY TITLE"

        ElseIf rbIAoff.Checked Then

            ' The inner join on account means only values linked to a SALESSECTOR account with
            ' input disallowed appear.
            strSQL = "SELECT C.REPORT_INDEX_VALUE_CODE AS CODE," & vbNewLine
            strSQL = strSQL & " C.REPORT_INDEX_VALUE_TITLE AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT_GBP A" & vbNewLine
            strSQL = strSQL & " INNER JOIN PCSDBA.D_REPORT_INDEX_VALUES C" & vbNewLine
            strSQL = strSQL & " ON C.REPORT_INDEX_VALUE_ACCOUNT = A.ACCOUNT" & vbNewLine
            strSQL = strSQL & " WHERE A.LEDGER = 'SALESSECTOR'" & vbNewLine
            strSQL = strSQL & " AND A.INPUTALLOWED = 'N'" & vbNewLine
            strSQL = strSQL & " ORDER BY TITLE"

        Else

            ' This is the mode used by rbSFT, and it ignores the selected index.
            strSQL = "SELECT REPORT_INDEX_VALUE_CODE AS CODE," & vbNewLine
            strSQL = strSQL & " REPORT_INDEX_VALUE_TITLE as DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_VALUES" & vbNewLine
            strSQL = strSQL & " ORDER BY Description"

        End If

        Dim cmData As New SqlCommand(strSQL, cnData)
        Dim daData As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")
        daData.SelectCommand = cmData
        daData.Fill(ds, "Lookup")

        If ds.Tables(0).Rows.Count = 2 Then
            blnFound = True
        End If

        ' The data source is reset before rebinding. ValueMember "CODE" is what
        ' GetListBoxSelectedValueAsString reads for the selection.
        lstAccounts.DataSource = Nothing
        lstAccounts.DataSource = ds.Tables(0)
        lstAccounts.ValueMember = "CODE"
        lstAccounts.DisplayMember = "DESCRIPTION"

        daData = Nothing : ds = Nothing

        cnData.Close()

        ' An empty list clears the status label left by an earlier MELRETIX-only record.
        If lstAccounts.Items.Count = 0 Then
            lblMELRETIXStatus.Text = ""
        End If

        ' A list with exactly one row has that row shown straight away.
        If lstAccounts.Items.Count = 1 Then
            DisplayRecord()
        End If

    End Sub

    Private Sub DisplayRecord()

        Dim objDR As New clsReportIndexValue
        Dim pstrAccount As String = ""

        ' The panel is cleared first, so a failed lookup leaves it blank rather than showing the
        ' previous record.
        ClearScreen()

        objDR = New clsReportIndexValue
        With objDR

            .ConnectString = mdl.ConnectString
            .ReportIndexValueCode = mstrReportIndexValueCode

            ' A MELRETIX-only account has no stored value yet, so only the ledger, the account and the
            ' active flag are prefilled for saving.
            If rbMELRETIXOnly.Checked Then
                lblMELRETIXStatus.Text = "Account is in MELRETIX only - save to add to SFT"
                txtLedger.Text = mstrLedger
                pstrAccount = GetListBoxSelectedValueAsString(lstAccounts, "CODE")
                txtAccount.Text = pstrAccount
                chkActive.Checked = True
            Else
                ' RetrieveFromCode looks the value up by mstrReportIndexValueCode. When it finds
                ' nothing, the panel stays cleared.
                If .RetrieveFromCode Then
                    txtCode.Text = .ReportIndexValueCode
                    txtID.Text = .ReportIndexValueId
                    txtTitle.Text = .ReportIndexValueTitle
                    txtSeq.Text = .ReportIndexValueSeq
                    chkActive.Checked = (.ReportIndexValueStatus = "A")
                    txtLedger.Text = mstrLedger
                    pstrAccount = .ReportIndexValueAccount
                    txtAccount.Text = pstrAccount
                    mblnLoading = False
                End If
            End If

        End With

        ' Filling the text boxes raised TextChanged, so the flag is reset to show a freshly
        ' loaded, unedited record.
        mblnRecordChanged = False

    End Sub

    Private Function ValidateRecord() As Boolean

        Dim cntrl As Control

        ' Code and title are always required. The message strips "txt" from the control name, so
        ' txtTitle is reported as 'Title'.
        For Each cntrl In gbDetails.Controls
            If TypeOf cntrl Is TextBox Then
                Select Case cntrl.Name
                    Case "txtCode", "txtTitle"
                        If cntrl.Text = "" Then
                            MessageBox.Show("You can't leave the '" & Replace(cntrl.Name, "txt", "") & "' field blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            cntrl.Focus()
                            Return False
                        End If
                    Case Else


                End Select
            End If
        Next

        ' A new record must also have an account, a code and a numeric seq.
        If mblnAddMode Then
            If txtAccount.Text = "" Then
                MessageBox.Show("You can't leave the account field blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtAccount.Focus()
                Return False
            End If
            If txtCode.Text = "" Then
                MessageBox.Show("You can't leave the code field blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtCode.Focus()
                Return False
            End If
            If txtSeq.Text = "" Then
                MessageBox.Show("You can't leave the seq field blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtSeq.Focus()
                Return False
            End If
            If Not IsNumeric(txtSeq.Text) Then
                MessageBox.Show("The seq field must be a number!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtSeq.Focus()
                Return False
            End If
            ' The code must equal the trimmed account. For example, account " AB12 " with code
            ' "AB12" passes, but code "AB12 " fails because the code is not trimmed.
            If txtCode.Text <> Trim$(txtAccount.Text) Then
                MessageBox.Show("The code and account fields must match!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                txtAccount.Focus()
                Return False
            End If
            ' The account is looked up in the ledger, and any result other than -2 rejects it.
            If clsDreamLookups.DreamAccountExists(mdl, mstrLedger, Trim$(txtAccount.Text), True, "") <> -2 Then
                MessageBox.Show("The account code entered ('" & Trim$(txtAccount.Text) & "') already exists in MELRETIX. Please try another code!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Return False
            End If
        End If

        Return True

    End Function

    Private Sub SaveRecord()

        Dim objRI As New clsReportIndexValue
        Dim strCode As String = ""
        Dim strAccount As String

        ' Nothing is saved while controls are being filled by code.
        If mblnLoading Then
            Exit Sub
        End If

        'Validate record before calling this
        txtAccount.ReadOnly = True
        mstrReportIndexValueCode = txtCode.Text

        With objRI
            .ConnectString = mdl.ConnectString
            .ReportIndexId = mintIndexID
            ' A blank id creates a new record with id 0; otherwise the existing record is loaded
            ' first and then overwritten with the panel values.
            If txtID.Text = "" Then
                .ReportIndexValueId = 0
            Else
                .ReportIndexValueId = txtID.Text
                ' An existing value keeps its own index, which in the "in both" list need not be the
                ' selected one.
                .Retrieve()
            End If
            .ReportIndexValueCode = mstrReportIndexValueCode
            .ReportIndexValueTitle = txtTitle.Text
            .ReportIndexValueSeq = txtSeq.Text
            ' The check box maps to status "A" when checked and "I" when not, the same codes
            ' DisplayRecord reads back.
            If chkActive.Checked Then
                .ReportIndexValueStatus = "A"
            Else
                .ReportIndexValueStatus = "I"
            End If
            strAccount = Trim$(txtAccount.Text)
            .ReportIndexValueAccount = strAccount
            ' Save returns the saved row's id, and 0 is treated as failure. In that case the error
            ' is shown and appended to the error log.
            If .Save() = 0 Then
                Dim strMessage As String
                strMessage = "Error Code " & .ErrorMessage
                MessageBox.Show("An Error occurred saving this record:" & vbNewLine & strMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Stop)
                ' The log line records the date as dd/MM/yy, the application version and this
                ' method, followed by the error text.
                strMessage = Format(Date.Today, "dd/MM/yy") & " (version " & mdl.AppAndVersion(4) & ") Error in frmReportingIndexValues|SaveRecord: " & strMessage
                FenbeNix.Net.ssLogFiles.AddToFile(mdl.ErrorLogFile, strMessage)
            End If

            ' Add mode ends whether or not the save succeeded.
            mblnAddMode = False


        End With
        objRI = Nothing

    End Sub

    Private Sub ClearScreen()
        Dim cnt As Control
        ' Only controls placed directly in gbDetails are reset: text boxes are emptied and check
        ' boxes unchecked.
        For Each cnt In gbDetails.Controls
            If TypeOf cnt Is TextBox Then
                CType(cnt, TextBox).Text = String.Empty
            End If
            If TypeOf cnt Is CheckBox Then
                CType(cnt, CheckBox).Checked = False
            End If
        Next
        ' Emptying the text boxes raised TextChanged, so the flag is reset after the loop.
        mblnRecordChanged = False
    End Sub

    ''' <summary>
    ''' Must be set before the form is shown, because Load already queries through it.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

End Class
