' Lets an administrator list, add, edit, delete and reset passwords for application users, keeping
' two records per user in step: an account in the ADOX catalog (name, password, group) and a row
' in tblSystemUsers. The write-only properties must be set before the form loads, because Load
' opens both connections from the connect string and picks the tblSystemUsers column names from
' the app title. Reads that fill the list and fields go through the OleDb connection into
' DataSets, while writes, ADOX calls and lookups go through the ADO connection. The captions of
' btnSave and btnCancel act as the form's mode flag: New sets them to Save/Cancel, and the Save
' and Cancel handlers test those exact strings to choose between insert and update, or between
' cancel and close.
Imports System.Data.OleDb
Imports FenbeNix.Net.ssControls
Imports FenbeNix.Net.ssStrings


Public Class frmAccessUsers

    'Class level variables and objects
    Private mcnADO As ADODB.Connection
    ''' <summary>
    ''' Used only for DataSet reads: the user list, the max ID and the selected user's row. mcnADO
    ''' handles ADOX, recordset lookups and every INSERT, UPDATE and DELETE.
    ''' </summary>
    Private mcnOledb As OleDbConnection
    ''' <summary>
    ''' Set by PopulateForm to the highest stored ID plus one, then shown by New and inserted by
    ''' Save. Being Short, a stored maximum of 32767 makes the +1 assignment overflow.
    ''' </summary>
    Private mintNextUserID As Short
    ''' <summary>
    ''' Column names for tblSystemUsers, chosen per product in Load. An empty name marks a column
    ''' the product lacks, and the queries only use it when the matching flag below is True.
    ''' </summary>
    Private strFldUserID As String
    Private strFldUserName As String
    Private strFldUserFullName As String
    Private strFldUserEmail As String
    Private strFldUserMobile As String
    Private strFldUserDept As String
    Private strFldUserLoggedOnAt As String
    Private strFldUserNeedsOfficeLicence As String
    Private strFldCanMaintUsers As String
    Private strFldStatus As String
    ''' <summary>
    ''' When True, the department column is added to the SELECT, INSERT and UPDATE, and
    ''' PopulateCombos runs.
    ''' </summary>
    Private blnDepartment As Boolean
    ''' <summary>
    ''' When True, the office-licence column and checkbox value are added to the INSERT and UPDATE.
    ''' </summary>
    Private blnOfficeLicences As Boolean
    Private mstrConnectString As String
    Private mstrAppTitle As String
    Private mstrAppAndVersion As String
    Private mstrUserName As String
    ''' <summary>
    ''' Logo flags set through the properties at the end of the class. Load copies two of them onto
    ''' picture boxes.
    ''' </summary>
    Private mblnMelvizaLogoVisible As Boolean
    Private mblnMELRETIXLogoVisible As Boolean
    Private mblnFenbenixLogoVisible As Boolean

    ''' <summary>
    ''' Order matters here: both connections open first, the column names are set next, and only
    ''' then do PopulateForm and PopulateCombos run, because both query with those names.
    ''' </summary>
    Private Sub frmAccessUsers_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Form load event handler

        'Set connection to database
        mcnOledb = New OleDbConnection
        ' mstrConnectString must already be set through ConnectString. OleDbConnection.Open throws
        ' when no connection string has been given.
        mcnOledb.ConnectionString = mstrConnectString
        mcnOledb.Open()

        'Set ADO connection used for the security file and updates
        mcnADO = New ADODB.Connection
        ' The same connect string is opened a second time as an ADO connection, which the ADOX
        ' catalog and all writes use.
        mcnADO.Open(mstrConnectString)

        'Set variables depending on the product being run on a client machine
        Select Case mstrAppTitle
            Case "Print Planner", "Print Planner Admin"
                strFldUserID = "USER_ID"
                strFldUserName = "USER_NAME"
                strFldUserFullName = "USER_FULL_NAME"
                strFldUserEmail = "USER_EMAIL"
                strFldUserMobile = "USER_MOBILE"
                strFldUserDept = "DEPARTMENT_ID"
                strFldUserLoggedOnAt = "LOGGED_ON_AT"
                strFldCanMaintUsers = "CAN_MAINT_USERS"
                strFldUserNeedsOfficeLicence = ""
                strFldStatus = "STATUS"
                blnDepartment = True
                blnOfficeLicences = False
            Case "Results Processor", "Results Processor Admin"
                strFldUserID = "UserID"
                strFldUserName = "UserName"
                strFldUserFullName = "UserFullName"
                strFldUserEmail = "UserEmail"
                strFldUserMobile = "UserMobile"
                strFldUserDept = ""
                strFldUserLoggedOnAt = "UserLoggedOnAt"
                strFldCanMaintUsers = "Todo"
                strFldUserNeedsOfficeLicence = "UserNeedsOfficeLicence"
                strFldStatus = "Status"
                blnDepartment = False
                blnOfficeLicences = True
            ' This branch leaves the full-name, department and licence column names unassigned.
            ' Both flags are False, so no query here includes department or licence columns.
            Case "Charity Demo"
                strFldUserID = "ID"
                strFldUserName = "UserName"
                strFldUserEmail = "Email"
                strFldUserMobile = "Mobile"
                strFldUserLoggedOnAt = "LoggedOnAt"
                strFldCanMaintUsers = "CanMaintUsers"
                strFldStatus = "Status"
                blnDepartment = False
                blnOfficeLicences = False
            ' Same names as the second branch, but with office licences switched off.
            Case Else
                'Default values
                strFldUserID = "UserID"
                strFldUserName = "UserName"
                strFldUserFullName = "UserFullName"
                strFldUserEmail = "UserEmail"
                strFldUserMobile = "UserMobile"
                strFldUserDept = ""
                strFldUserLoggedOnAt = "UserLoggedOnAt"
                strFldCanMaintUsers = "Todo"
                strFldUserNeedsOfficeLicence = ""
                strFldStatus = "Status"
                blnDepartment = False
                blnOfficeLicences = False
        End Select

        'Populate the screen- base it on the data in tblSystemUsers
        PopulateForm()

        'Populate combos - depends on product
        If blnDepartment = True Then PopulateCombos()

        'Set visibility of controls
        picMelviza.Visible = mblnMelvizaLogoVisible
        picFenbeNix.Visible = mblnFenbenixLogoVisible

        'Set width of banner
        picBanner.Width = Me.Width
        'Set width of text
        lblComment.Width = Me.Width - 24
        'Set width of line
        lblLine.Left = 12
        lblLine.Width = Me.Width - 24

        'Set the text on the close/cancel button
        btnCancel.Text = "&Close"


    End Sub 'Form Load

    ''' <summary>
    ''' Also called directly by the update branch of btnOK_Click to reload the saved row.
    ''' ResetScreen runs first, so every field is cleared and disabled even when nothing is
    ''' selected.
    ''' </summary>
    Private Sub lstUsers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lstUsers.SelectedIndexChanged
        'Selection in the user list has changed

        'Reset screen fields
        ResetScreen()

        'Check whether an item has actually been selected
        If lstUsers.SelectedIndex < 0 Then Exit Sub

        'Populate the screen fields with values from tblSystemUsers
        Dim sqlMaintainUsers As OleDbCommand
        Dim SQLAdapDS As OleDbDataAdapter
        Dim DataSet As DataSet
        Dim DataRow As DataRow
        Dim sql As String
        Dim intRows As Integer
        Dim i As Integer
        Dim strTemp As String

        sql = ""
        ' Column list built from the per-product names. The department column is included only
        ' when blnDepartment is True, which keeps it in step with the field reads below.
        sql = "SELECT"
        sql = sql & " " & strFldUserID & ","
        sql = sql & " " & strFldUserName & ","
        sql = sql & " " & strFldUserEmail & ","
        sql = sql & " " & strFldUserMobile & ","
        If blnDepartment = True Then
            sql = sql & " " & strFldUserDept & ","
        Else
            sql = sql & ""
        End If
        sql = sql & " " & strFldStatus
        sql = sql & " from tblSystemUsers"
        ' Single quotes are doubled for the SQL literal, so O'Neil becomes 'O''Neil'.
        sql = sql & " where " & strFldUserName & " = '" & Replace(lstUsers.Text, "'", "''") & "'"

        sqlMaintainUsers = New OleDbCommand(sql, mcnOledb)
        SQLAdapDS = New OleDbDataAdapter
        DataSet = New DataSet
        sqlMaintainUsers.CommandTimeout = 30
        SQLAdapDS.SelectCommand = sqlMaintainUsers
        SQLAdapDS.Fill(DataSet)

        ' Count - 1 as the upper bound means zero rows gives a loop of 0 To -1 that never runs,
        ' leaving the cleared fields. With duplicate names, each row overwrites the last, so the
        ' final row wins.
        intRows = DataSet.Tables(0).Rows.Count - 1

        For i = 0 To intRows
            DataRow = DataSet.Tables(0).Rows(i)

            If Not DataRow.IsNull(strFldUserID) Then
                txtUserID.Text = DataRow(strFldUserID)
            Else
                txtUserID.Text = ""
            End If

            If Not DataRow.IsNull(strFldUserName) Then
                txtUserName.Text = DataRow(strFldUserName)
            Else
                txtUserName.Text = ""
            End If

            If Not DataRow.IsNull(strFldUserMobile) Then
                ' The full-name box reads the column held in strFldUserMobile. The INSERT and
                ' UPDATE below write that box to the same column, so all three must change
                ' together.
                txtUserFullName.Text = DataRow(strFldUserMobile)
            Else
                txtUserFullName.Text = ""
            End If

            If Not DataRow.IsNull(strFldUserEmail) Then
                txtUserEmail.Text = DataRow(strFldUserEmail)
            Else
                txtUserEmail.Text = ""
            End If

            If blnDepartment = True Then
                If Not DataRow.IsNull(strFldUserDept) Then
                    strTemp = DataRow(strFldUserDept)
                    ' The stored department value goes to SetComboText along with the flags shown,
                    ' for cboDepartment.
                    SetComboText(cboDepartment, strTemp, True, False, False, False, "")
                Else
                    ' A null department selects the first combo entry. Setting SelectedIndex to 0
                    ' on an empty combo throws ArgumentOutOfRangeException.
                    cboDepartment.SelectedIndex = 0
                End If
            Else
                cboDepartment.Enabled = False
            End If

            ' Status holds one letter. "A" shows Active and any other value shows Inactive,
            ' matching Save and Update, which store the first letter of the combo text.
            If DataRow(strFldStatus) = "A" Then
                SetComboText(cboStatus, "Active", False, False, False, False, "")
            Else
                SetComboText(cboStatus, "Inactive", False, False, False, False, "")
            End If

        Next i

        'Release memory
        SQLAdapDS = Nothing
        DataSet = Nothing

        'Account for some specific users
        Select Case lstUsers.Text
            ' These account names get read-only fields and no reset or delete. A disabled
            ' full-name box also makes the update branch of btnOK_Click exit without saving.
            Case "Administrator", "Admin", "SSDBA"
                'Disable controls
                txtUserFullName.Enabled = False
                txtUserEmail.Enabled = False
                txtPassword.Enabled = False
                btnReset.Enabled = False
                btnDelete.Enabled = False
                cboDepartment.Enabled = False
                chkCanMaintUsers.Enabled = False
                cboStatus.Enabled = False
            Case Else
                'Enable controls
                txtUserFullName.Enabled = True
                txtUserEmail.Enabled = True
                txtPassword.Enabled = True
                btnReset.Enabled = True
                btnDelete.Enabled = True
                cboDepartment.Enabled = True
                chkCanMaintUsers.Enabled = True
                cboStatus.Enabled = True
        End Select

        'Account for the logged-on user
        If lstUsers.Text = mstrUserName Then
            cboStatus.Enabled = False
            txtLoggedOnAt.Enabled = False
            btnClear.Enabled = False
        Else
            txtLoggedOnAt.Enabled = True
            btnClear.Enabled = True
        End If

        'Set navigation buttons
        btnSave.Text = "&Update"

    End Sub 'Listbox selection change

    ''' <summary>
    ''' Sets a new password on the ADOX account whose name is in txtUserName. Only the catalog
    ''' changes, not tblSystemUsers.
    ''' </summary>
    Private Sub btnReset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnReset.Click

        Dim strUsername As String
        Dim strPassword As String
        Dim logadmin As ADOX.Catalog
        Dim logUser As ADOX.User

        If lstUsers.SelectedIndex < 0 Then
            Exit Sub
        End If

        If Me.txtUserName.Text = "" Then
            Exit Sub
        End If

        ' Blank entries are refused here, so the password box must hold text before the catalog is
        ' touched.
        If txtPassword.Text = "" Then
            MessageBox.Show("You must enter a new password!" & vbNewLine & _
                            "Blank passwords are not permitted in " & mstrAppTitle & ".", _
                            mstrAppAndVersion, _
                            MessageBoxButtons.OK, _
                            MessageBoxIcon.Information)
            txtPassword.Focus()
            Exit Sub
        End If

        'Change user's password
        strUsername = txtUserName.Text
        strPassword = txtPassword.Text
        logadmin = New ADOX.Catalog
        With logadmin
            .ActiveConnection = mcnADO
            ' Looks up the account by name in the catalog's Users collection, using the shared ADO
            ' connection.
            logUser = CType(.Users(strUsername), ADOX.User)
        End With
        ' The old-password argument is passed empty and the new one comes from the box.
        logUser.ChangePassword("", strPassword)
        logadmin = Nothing
        MessageBox.Show("Password for user " & strUsername & " changed to '" & strPassword & "'.", _
                        mstrAppAndVersion, _
                        MessageBoxButtons.OK, _
                        MessageBoxIcon.Information)

        'Clear password on screen
        txtPassword.Text = ""


    End Sub 'Reset Password

    Private Sub btnClear_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnClear.Click
        ' Only the text box changes here. The NULL reaches the table when Update runs, because the
        ' UPDATE writes NULL for a blank logged-on box.
        txtLoggedOnAt.Text = ""
    End Sub 'Clear Logged on at field

    ''' <summary>
    ''' Switches to add mode. The list is disabled so the selection can't change mid-entry, and the
    ''' Save/Cancel captions set here steer btnOK_Click and btnCancel_Click.
    ''' </summary>
    Private Sub btnNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNew.Click
        'Set screen for entering a new user

        'Set list box control
        lstUsers.SelectedIndex = -1
        lstUsers.Enabled = False

        'Set screen controls
        txtUserID.Text = CStr(mintNextUserID)
        txtUserName.Text = ""
        txtUserName.Enabled = True
        txtUserFullName.Text = ""
        txtUserFullName.Enabled = True
        txtUserEmail.Text = ""
        txtUserEmail.Enabled = True
        txtPassword.Text = ""
        txtPassword.Enabled = True
        If blnDepartment = True Then
            cboDepartment.SelectedIndex = 0
            cboDepartment.Enabled = True
        End If
        txtLoggedOnAt.Text = ""
        txtLoggedOnAt.Enabled = False
        chkCanMaintUsers.Checked = False
        If blnOfficeLicences = True Then chkOfficeLicenceRequired.Checked = False
        ' Index 0 is "Active" when PopulateCombos filled the list, since it adds Active before
        ' Inactive. The box stays locked, so new users start with that status.
        cboStatus.SelectedIndex = 0
        cboStatus.Enabled = False
        btnClear.Enabled = False

        'Set navigation buttons
        btnSave.Text = "&Save"
        btnCancel.Text = "&Cancel"

        'Set focus
        btnSave.Focus()

        'Disable make new user button
        btnNew.Enabled = False

    End Sub 'New User

    ''' <summary>
    ''' Removes the ADOX account first and then the table row. If the catalog delete raises an
    ''' error, the handler stops before the DELETE runs.
    ''' </summary>
    Private Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click

        Dim logadmin As ADOX.Catalog
        Dim strSQL As String
        Dim strDeletedUser As String

        'Don't do anything if no user is selected
        If lstUsers.SelectedIndex < 0 Then Exit Sub
        If Me.txtUserName.Text = "" Then Exit Sub

        strDeletedUser = Me.txtUserName.Text

        'Get a confirmation of the change
        If MessageBox.Show("Are you sure you want to delete user '" & strDeletedUser & "'?", _
                           mstrAppAndVersion, _
                           MessageBoxButtons.YesNo, _
                           MessageBoxIcon.Question) = DialogResult.No Then
            Exit Sub
        End If

        'Delete user from Access System Security file
        logadmin = New ADOX.Catalog
        With logadmin
            .let_ActiveConnection(mcnADO)
            .Users.Delete(strDeletedUser)

        End With

        logadmin = Nothing

        'Delete user from tblSystemUsers
        'Build update string
        strSQL = "DELETE from tblSystemUsers"
        ' Every row with this user name is removed, not just one.
        strSQL = strSQL & " WHERE " & strFldUserName & " = '" & Replace(strDeletedUser, "'", "''") & "'"

        'Execute the query
        mcnADO.Execute(strSQL)

        MessageBox.Show("User " & strDeletedUser & " deleted.", _
                           mstrAppAndVersion, _
                           MessageBoxButtons.OK, _
                           MessageBoxIcon.Information)

        'Repopulate screen
        PopulateForm()

    End Sub 'Delete User

    ''' <summary>
    ''' The caption "&amp;Save", set by New, selects the insert branch. Any other caption selects
    ''' the update branch.
    ''' </summary>
    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        'What this code does depends on whether we are making a new user or updating an existing one
        Dim strSQL As String
        Dim logadmin As ADOX.Catalog
        Dim LogUser As ADOX.User
        Dim strPreviousUserName As String

        If btnSave.Text = "&Save" Then
            'We're adding a new user here
            'Make sure the user has entered a legal username
            'Check: has the username been left blank?
            If Me.txtUserName.Text = "" Then
                MessageBox.Show("You must enter a user name.", _
                                mstrAppAndVersion, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                txtUserName.Focus()
                Exit Sub
            End If

            'If the user has chosen a username already in use, catch it here
            If UsernameAlreadyInUse(Me.txtUserName.Text) Then
                MessageBox.Show("You can't use a username which is already in use.", _
                                mstrAppAndVersion, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                txtUserName.Focus()
                Exit Sub
            End If

            'Check: has the user's full name been left blank?
            If Me.txtUserFullName.Text = "" Then
                MessageBox.Show("You must enter the user's full (real) name.", _
                                mstrAppAndVersion, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                txtUserFullName.Focus()
                Exit Sub
            End If

            'Check: has the user's email address been left blank?
            If Me.txtUserEmail.Text = "" Then
                MessageBox.Show("You must enter an email address.", _
                                mstrAppAndVersion, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                txtUserEmail.Focus()
                Exit Sub
            End If

            'Check: has password been left blank?
            If txtPassword.Text = "" Then
                MessageBox.Show("You must enter a password.", _
                                mstrAppAndVersion, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                txtPassword.Focus()
                Exit Sub
            End If

            'Add a record to the access security system
            logadmin = New ADOX.Catalog
            With logadmin
                .ActiveConnection = mcnADO
                LogUser = New ADOX.User
                LogUser.Name = txtUserName.Text
                .Users.Append(LogUser, "")

                'Add user to the Users group
                LogUser.Groups.Append("Users")

                'Change the new user's password
                LogUser.ChangePassword("", txtPassword.Text)

            End With

            'Release objects
            logadmin = Nothing

            'Build insert string for tblSystemUsers
            strSQL = "INSERT into tblSystemUsers ("
            strSQL = strSQL & " " & strFldUserID & ","
            strSQL = strSQL & " " & strFldUserName & ","
            strSQL = strSQL & " " & strFldUserMobile & ","
            strSQL = strSQL & " " & strFldUserEmail & ","
            If blnDepartment = True Then strSQL = strSQL & " " & strFldUserDept & ","
            strSQL = strSQL & " " & strFldUserLoggedOnAt & ","
            strSQL = strSQL & " " & strFldCanMaintUsers & ","
            If blnOfficeLicences = True Then
                strSQL = strSQL & " " & strFldUserNeedsOfficeLicence & ","
            End If
            strSQL = strSQL & " " & strFldStatus
            strSQL = strSQL & " ) VALUES ("
            strSQL = strSQL & " " & CStr(mintNextUserID) & ","
            strSQL = strSQL & " '" & Replace(txtUserName.Text, "'", "''") & "',"
            ' Fills the column named by strFldUserMobile, the third in the list, with the
            ' full-name box.
            strSQL = strSQL & " '" & Replace(txtUserFullName.Text, "'", "''") & "',"
            strSQL = strSQL & " '" & Replace(txtUserEmail.Text, "'", "''") & "',"
            ' The department combo text is passed through ssLeftOfChar with ":" before quoting.
            If blnDepartment = True Then strSQL = strSQL & " '" & Replace(ssLeftOfChar(cboDepartment.Text, ":"), "'", "''") & "',"
            ' New users always get a NULL logged-on time and a maintenance flag of 0.
            strSQL = strSQL & " NULL,"
            strSQL = strSQL & " 0,"
            If blnOfficeLicences = True Then
                If chkOfficeLicenceRequired.Checked = True Then
                    strSQL = strSQL & " 1,"
                Else
                    strSQL = strSQL & " 0,"
                End If
            End If
            ' Stores only the first character, so "Active" becomes 'A' and "Inactive" becomes 'I'.
            strSQL = strSQL & " '" & Replace(Strings.Left(cboStatus.Text, 1), "'", "''") & "'"
            strSQL = strSQL & " )"

            'Execute the query
            mcnADO.Execute(strSQL)

            ' Refreshes the list and mintNextUserID so the next New shows a fresh ID. Then the
            ' browse-mode captions and controls are restored.
            PopulateForm()

            btnNew.Enabled = True
            lstUsers.Enabled = True

            'Set the defaults of various controls
            ResetScreen()

            'Set navigation buttons
            btnSave.Text = "&OK"
            btnCancel.Text = "&Close"

        Else

            'We're updating an existing user here

            'Make sure we're on a row to be updated!
            If txtUserFullName.Enabled = False Then Exit Sub
            If lstUsers.SelectedIndex < 0 Then Exit Sub
            If Me.txtUserName.Text = "" Then Exit Sub

            ' The name is the WHERE key. Its box stays disabled after a selection, so it holds the
            ' stored name.
            strPreviousUserName = Me.txtUserName.Text

            'Check: has the user's full name been left blank?
            If Me.txtUserFullName.Text = "" Then
                MessageBox.Show("You must enter the user's full (real) name.", _
                                mstrAppAndVersion, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                txtUserFullName.Focus()
                Exit Sub
            End If

            'Check: has the user's email address been left blank?
            If Me.txtUserEmail.Text = "" Then
                MessageBox.Show("You must enter an email address.", _
                                mstrAppAndVersion, _
                                MessageBoxButtons.OK, _
                                MessageBoxIcon.Error)
                txtUserEmail.Focus()
                Exit Sub
            End If

            strSQL = "UPDATE tblSystemUsers"
            ' Same column mapping as the insert: the full-name box is written to the column named
            ' by strFldUserMobile.
            strSQL = strSQL & " set " & strFldUserMobile & " = '" & Replace(txtUserFullName.Text, "'", "''") & "',"
            strSQL = strSQL & " " & strFldUserEmail & " = '" & Replace(txtUserEmail.Text, "'", "''") & "',"
            If blnDepartment = True Then strSQL = strSQL & " " & strFldUserDept & " = '" & Replace(ssLeftOfChar(cboDepartment.Text, ":"), "'", "''") & "',"
            ' A blank box writes NULL, which is how the Clear button's effect is stored.
            If txtLoggedOnAt.Text = "" Then
                strSQL = strSQL & " " & strFldUserLoggedOnAt & " = NULL,"
            Else
                strSQL = strSQL & " " & strFldUserLoggedOnAt & " = '" & Replace(txtLoggedOnAt.Text, "'", "''") & "',"
            End If
            ' Checkboxes are stored as 1 or 0.
            If chkCanMaintUsers.Checked Then
                strSQL = strSQL & " " & strFldCanMaintUsers & " = 1,"
            Else
                strSQL = strSQL & " " & strFldCanMaintUsers & " = 0,"
            End If
            If blnOfficeLicences = True Then
                If chkOfficeLicenceRequired.Checked Then
                    strSQL = strSQL & " " & strFldUserNeedsOfficeLicence & " = 1,"
                Else
                    strSQL = strSQL & " " & strFldUserNeedsOfficeLicence & " = 0,"
                End If
            End If
            strSQL = strSQL & " " & strFldStatus & " = '" & Replace(Strings.Left(cboStatus.Text, 1), "'", "''") & "'"
            strSQL = strSQL & " WHERE " & strFldUserName & " = '" & Replace(strPreviousUserName, "'", "''") & "'"

            'Execute the update
            mcnADO.Execute(strSQL)

            'Repopulate the screen
            lstUsers_SelectedIndexChanged(lstUsers, New System.EventArgs)

        End If 'Add/update user
    End Sub

    ''' <summary>
    ''' "&amp;Cancel" appears only after New, and this branch leaves add mode. Any other caption
    ''' closes the form.
    ''' </summary>
    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click

        'What this code does depends on whether we are making a new user or updating an existing one
        If btnCancel.Text = "&Cancel" Then
            'We're canceling making a new user
            btnNew.Enabled = True
            lstUsers.Enabled = True

            'Set the defaults of various controls
            ResetScreen()

            'Set navigation buttons
            btnSave.Text = "&OK"
            btnCancel.Text = "&Close"

        Else

            ' Only the ADO connection is closed here before the form closes.
            mcnADO.Close()
            mcnADO = Nothing

            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Refills the user list in name order, recomputes mintNextUserID, then clears the fields.
    ''' Load, Delete and Save each call it.
    ''' </summary>
    Private Sub PopulateForm()
        'Populate list box with list of users
        'Get the highest userid (for later use)

        Dim sql As String

        Dim sqlMaintainUsers As OleDbCommand
        Dim SQLAdapDS As OleDbDataAdapter
        Dim ds As DataSet

        sql = "select " & strFldUserName & ""
        sql = sql & " from tblSystemUsers"
        sql = sql & " order by " & strFldUserName

        sqlMaintainUsers = New OleDbCommand(sql, mcnOledb)
        SQLAdapDS = New OleDbDataAdapter
        ds = New DataSet
        sqlMaintainUsers.CommandTimeout = 30
        SQLAdapDS.SelectCommand = sqlMaintainUsers
        SQLAdapDS.Fill(ds)

        'Populate the lstUsers listbox with the list of users
        lstUsers.Items.Clear()
        Dim intRows As Integer
        Dim i As Integer

        intRows = ds.Tables(0).Rows.Count - 1

        For i = 0 To intRows
            ' Item(0) is the only column selected, the user name.
            lstUsers.Items.Add(ds.Tables(0).Rows(i).Item(0))
        Next i

        'Get highest userid to date and store
        'so that if we're making a new user, we can pick up the next key
        sql = "select Max(" & strFldUserID & ")"
        sql = sql & " from tblSystemUsers"

        sqlMaintainUsers = New OleDbCommand(sql, mcnOledb)
        SQLAdapDS = New OleDbDataAdapter
        ds = New DataSet
        sqlMaintainUsers.CommandTimeout = 30
        SQLAdapDS.SelectCommand = sqlMaintainUsers
        SQLAdapDS.Fill(ds)

        ' Highest stored ID plus one. For example, a maximum of 17 gives 18 for the next new user.
        mintNextUserID = ds.Tables(0).Rows(0).Item(0) + 1

        'Release memory            
        SQLAdapDS = Nothing
        ds = Nothing

        'Reset screen fields
        ResetScreen()

    End Sub 'Populate form most of the time

    ''' <summary>
    ''' Department entries are built as "value: name" from active rows of tblMasterDepartments. The
    ''' status list is fixed as Active then Inactive, so index 0 is Active.
    ''' </summary>
    Private Sub PopulateCombos()
        'If blnDepartment = True, populate comboboxes

        'Get a recordset of department
        Dim sql As String
        Dim rst As ADODB.Recordset

        'Department
        sql = "SELECT " & strFldUserDept & ","
        sql = sql & " DEPARTMENT_NAME"
        sql = sql & " FROM tblMasterDepartments"
        ' The status column name chosen for tblSystemUsers is reused here as the column name in
        ' tblMasterDepartments.
        sql = sql & " WHERE " & strFldStatus & " = 'A'"
        rst = New ADODB.Recordset
        With rst
            .Open(sql, mcnADO, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified, -1)
        End With
        cboDepartment.Items.Clear()
        While rst.EOF <> True
            cboDepartment.Items.Add(rst.Fields(0).Value & ": " & rst.Fields(1).Value)
            rst.MoveNext()
        End While
        rst.Close()

        'Status
        cboStatus.Items.Clear()
        cboStatus.Items.Add("Active")
        cboStatus.Items.Add("Inactive")

    End Sub 'Set text for Department and Status combos

    ''' <summary>
    ''' Clears and disables the edit fields and disables Reset and Delete. The logged-on box and
    ''' both checkboxes are left as they are.
    ''' </summary>
    Private Sub ResetScreen()
        txtUserID.Text = ""
        txtUserName.Text = ""
        txtUserName.Enabled = False
        txtUserFullName.Text = ""
        txtUserFullName.Enabled = False
        txtUserEmail.Text = ""
        txtUserEmail.Enabled = False
        txtPassword.Text = ""
        txtPassword.Enabled = False
        cboDepartment.SelectedIndex = -1
        cboDepartment.Enabled = False
        cboStatus.Enabled = False
        btnReset.Enabled = False
        btnDelete.Enabled = False

    End Sub

    ''' <summary>
    ''' Returns True when at least one tblSystemUsers row has this name, with quotes doubled as in
    ''' the other queries.
    ''' </summary>
    Private Function UsernameAlreadyInUse(ByVal strUsername As String) As Boolean
        Dim boolUserInUse As Boolean
        Dim rst As ADODB.Recordset
        Dim strSQL As String

        boolUserInUse = False

        strSQL = "select " & strFldUserID & ""
        strSQL = strSQL & " from tblSystemUsers"
        strSQL = strSQL & " where " & strFldUserName & " = '" & Replace(strUsername, "'", "''") & "'"

        rst = New ADODB.Recordset
        With rst
            .Open(strSQL, mcnADO, ADODB.CursorTypeEnum.adOpenKeyset, ADODB.LockTypeEnum.adLockUnspecified, -1)
        End With

        If Not rst.EOF Then
            boolUserInUse = True
        End If

        rst.Close()

        Return (boolUserInUse)

    End Function

    ''' <summary>
    ''' Write-only settings the caller must supply before the form loads. Load reads the connect
    ''' string and title, and the rest feed message captions, the logged-on user check and the logo
    ''' flags.
    ''' </summary>
    Public WriteOnly Property ConnectString() As String
        Set(ByVal Value As String)
            mstrConnectString = Value
        End Set
    End Property

    Public WriteOnly Property AppTitle() As String
        Set(ByVal Value As String)
            mstrAppTitle = Value
        End Set
    End Property

    Public WriteOnly Property AppAndVersion() As String
        Set(ByVal Value As String)
            mstrAppAndVersion = Value
        End Set
    End Property

    Public WriteOnly Property UserName() As String
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property

    Public WriteOnly Property MelvizaLogoVisible() As Boolean
        Set(ByVal value As Boolean)
            mblnMelvizaLogoVisible = value
        End Set
    End Property

    Public WriteOnly Property MELRETIXLogoVisible() As Boolean
        Set(ByVal value As Boolean)
            mblnMELRETIXLogoVisible = value
        End Set
    End Property

    Public WriteOnly Property FenbenixLogoVisible() As Boolean
        Set(ByVal value As Boolean)
            mblnFenbenixLogoVisible = value
        End Set
    End Property

End Class
