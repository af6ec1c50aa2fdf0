<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccessUsers
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccessUsers))
        Me.lstUsers = New System.Windows.Forms.ListBox()
        Me.lblSelectUser = New System.Windows.Forms.Label()
        Me.picBanner = New System.Windows.Forms.PictureBox()
        Me.picFenbeNix = New System.Windows.Forms.PictureBox()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnNew = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.picMelviza = New System.Windows.Forms.PictureBox()
        Me.lblLine = New System.Windows.Forms.Label()
        Me.lblComment = New System.Windows.Forms.Label()
        Me.txtLoggedOnAt = New System.Windows.Forms.TextBox()
        Me.cboStatus = New System.Windows.Forms.ComboBox()
        Me.cboDepartment = New System.Windows.Forms.ComboBox()
        Me.txtUserEmail = New System.Windows.Forms.TextBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUserFullName = New System.Windows.Forms.TextBox()
        Me.txtUserName = New System.Windows.Forms.TextBox()
        Me.txtUserID = New System.Windows.Forms.TextBox()
        Me.lblLoggedOnAt = New System.Windows.Forms.Label()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.lblDepartment = New System.Windows.Forms.Label()
        Me.lblEmail = New System.Windows.Forms.Label()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblUserFullName = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.lblUserID = New System.Windows.Forms.Label()
        Me.btnReset = New System.Windows.Forms.Button()
        Me.btnClear = New System.Windows.Forms.Button()
        Me.chkOfficeLicenceRequired = New System.Windows.Forms.CheckBox()
        Me.chkCanMaintUsers = New System.Windows.Forms.CheckBox()
        CType(Me.picBanner, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picFenbeNix, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpButtons.SuspendLayout()
        CType(Me.picMelviza, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'lstUsers
        '
        Me.lstUsers.FormattingEnabled = True
        Me.lstUsers.Location = New System.Drawing.Point(12, 55)
        Me.lstUsers.Name = "lstUsers"
        Me.lstUsers.Size = New System.Drawing.Size(121, 277)
        Me.lstUsers.TabIndex = 0
        '
        'lblSelectUser
        '
        Me.lblSelectUser.AutoSize = True
        Me.lblSelectUser.Location = New System.Drawing.Point(9, 39)
        Me.lblSelectUser.Name = "lblSelectUser"
        Me.lblSelectUser.Size = New System.Drawing.Size(62, 13)
        Me.lblSelectUser.TabIndex = 1
        Me.lblSelectUser.Text = "Select User"
        '
        'picBanner
        '
        Me.picBanner.BackColor = System.Drawing.Color.White
        Me.picBanner.Location = New System.Drawing.Point(0, 0)
        Me.picBanner.Name = "picBanner"
        Me.picBanner.Size = New System.Drawing.Size(204, 36)
        Me.picBanner.TabIndex = 19
        Me.picBanner.TabStop = False
        '
        'picFenbeNix
        '
        Me.picFenbeNix.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picFenbeNix.Image = My.Resources.Resources.P_Ex_Logo_and_Icon_32x32
        Me.picFenbeNix.Location = New System.Drawing.Point(12, 349)
        Me.picFenbeNix.Name = "picFenbeNix"
        Me.picFenbeNix.Size = New System.Drawing.Size(32, 32)
        Me.picFenbeNix.TabIndex = 34
        Me.picFenbeNix.TabStop = False
        '
        'tlpButtons
        '
        Me.tlpButtons.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 4
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 25.0!))
        Me.tlpButtons.Controls.Add(Me.btnNew, 0, 0)
        Me.tlpButtons.Controls.Add(Me.btnCancel, 3, 0)
        Me.tlpButtons.Controls.Add(Me.btnDelete, 1, 0)
        Me.tlpButtons.Controls.Add(Me.btnSave, 2, 0)
        Me.tlpButtons.Location = New System.Drawing.Point(216, 353)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.tlpButtons.Size = New System.Drawing.Size(264, 31)
        Me.tlpButtons.TabIndex = 13
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(3, 3)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(60, 25)
        Me.btnNew.TabIndex = 0
        Me.btnNew.Text = "&New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(201, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(60, 25)
        Me.btnCancel.TabIndex = 3
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnDelete
        '
        Me.btnDelete.Location = New System.Drawing.Point(69, 3)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(60, 25)
        Me.btnDelete.TabIndex = 1
        Me.btnDelete.Text = "&Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnSave.Location = New System.Drawing.Point(135, 3)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(60, 25)
        Me.btnSave.TabIndex = 2
        Me.btnSave.Text = "&Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'picMelviza
        '
        Me.picMelviza.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.picMelviza.Image = My.Resources.Resources.MelvizaTiny
        Me.picMelviza.Location = New System.Drawing.Point(12, 344)
        Me.picMelviza.Name = "picMelviza"
        Me.picMelviza.Size = New System.Drawing.Size(121, 44)
        Me.picMelviza.TabIndex = 32
        Me.picMelviza.TabStop = False
        '
        'lblLine
        '
        Me.lblLine.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLine.Location = New System.Drawing.Point(15, 339)
        Me.lblLine.Name = "lblLine"
        Me.lblLine.Size = New System.Drawing.Size(88, 2)
        Me.lblLine.TabIndex = 31
        Me.lblLine.Text = "line"
        '
        'lblComment
        '
        Me.lblComment.BackColor = System.Drawing.Color.White
        Me.lblComment.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblComment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblComment.Location = New System.Drawing.Point(4, 9)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblComment.Size = New System.Drawing.Size(473, 17)
        Me.lblComment.TabIndex = 36
        Me.lblComment.Text = "This screen allows administrators to add or delete users in both the application " & _
    "and the security file."
        '
        'txtLoggedOnAt
        '
        Me.txtLoggedOnAt.AcceptsReturn = True
        Me.txtLoggedOnAt.BackColor = System.Drawing.SystemColors.Window
        Me.txtLoggedOnAt.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtLoggedOnAt.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtLoggedOnAt.Location = New System.Drawing.Point(224, 234)
        Me.txtLoggedOnAt.MaxLength = 0
        Me.txtLoggedOnAt.Name = "txtLoggedOnAt"
        Me.txtLoggedOnAt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtLoggedOnAt.Size = New System.Drawing.Size(185, 20)
        Me.txtLoggedOnAt.TabIndex = 8
        '
        'cboStatus
        '
        Me.cboStatus.BackColor = System.Drawing.SystemColors.Window
        Me.cboStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStatus.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboStatus.Location = New System.Drawing.Point(225, 306)
        Me.cboStatus.Name = "cboStatus"
        Me.cboStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboStatus.Size = New System.Drawing.Size(113, 21)
        Me.cboStatus.TabIndex = 12
        '
        'cboDepartment
        '
        Me.cboDepartment.BackColor = System.Drawing.SystemColors.Window
        Me.cboDepartment.Cursor = System.Windows.Forms.Cursors.Default
        Me.cboDepartment.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDepartment.ForeColor = System.Drawing.SystemColors.WindowText
        Me.cboDepartment.Location = New System.Drawing.Point(222, 203)
        Me.cboDepartment.Name = "cboDepartment"
        Me.cboDepartment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cboDepartment.Size = New System.Drawing.Size(249, 21)
        Me.cboDepartment.TabIndex = 7
        '
        'txtUserEmail
        '
        Me.txtUserEmail.AcceptsReturn = True
        Me.txtUserEmail.BackColor = System.Drawing.SystemColors.Window
        Me.txtUserEmail.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserEmail.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUserEmail.Location = New System.Drawing.Point(222, 142)
        Me.txtUserEmail.MaxLength = 0
        Me.txtUserEmail.Name = "txtUserEmail"
        Me.txtUserEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUserEmail.Size = New System.Drawing.Size(258, 20)
        Me.txtUserEmail.TabIndex = 4
        '
        'txtPassword
        '
        Me.txtPassword.AcceptsReturn = True
        Me.txtPassword.BackColor = System.Drawing.SystemColors.Window
        Me.txtPassword.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtPassword.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtPassword.Location = New System.Drawing.Point(222, 174)
        Me.txtPassword.MaxLength = 0
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtPassword.Size = New System.Drawing.Size(121, 20)
        Me.txtPassword.TabIndex = 5
        '
        'txtUserFullName
        '
        Me.txtUserFullName.AcceptsReturn = True
        Me.txtUserFullName.BackColor = System.Drawing.SystemColors.Window
        Me.txtUserFullName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserFullName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUserFullName.Location = New System.Drawing.Point(222, 110)
        Me.txtUserFullName.MaxLength = 0
        Me.txtUserFullName.Name = "txtUserFullName"
        Me.txtUserFullName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUserFullName.Size = New System.Drawing.Size(258, 20)
        Me.txtUserFullName.TabIndex = 3
        '
        'txtUserName
        '
        Me.txtUserName.AcceptsReturn = True
        Me.txtUserName.BackColor = System.Drawing.SystemColors.Window
        Me.txtUserName.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserName.Enabled = False
        Me.txtUserName.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUserName.Location = New System.Drawing.Point(222, 78)
        Me.txtUserName.MaxLength = 0
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUserName.Size = New System.Drawing.Size(121, 20)
        Me.txtUserName.TabIndex = 2
        '
        'txtUserID
        '
        Me.txtUserID.AcceptsReturn = True
        Me.txtUserID.BackColor = System.Drawing.SystemColors.Window
        Me.txtUserID.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtUserID.Enabled = False
        Me.txtUserID.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtUserID.Location = New System.Drawing.Point(222, 46)
        Me.txtUserID.MaxLength = 0
        Me.txtUserID.Name = "txtUserID"
        Me.txtUserID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtUserID.Size = New System.Drawing.Size(41, 20)
        Me.txtUserID.TabIndex = 1
        '
        'lblLoggedOnAt
        '
        Me.lblLoggedOnAt.BackColor = System.Drawing.SystemColors.Control
        Me.lblLoggedOnAt.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblLoggedOnAt.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblLoggedOnAt.Location = New System.Drawing.Point(142, 236)
        Me.lblLoggedOnAt.Name = "lblLoggedOnAt"
        Me.lblLoggedOnAt.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblLoggedOnAt.Size = New System.Drawing.Size(76, 17)
        Me.lblLoggedOnAt.TabIndex = 52
        Me.lblLoggedOnAt.Text = "Logged on at"
        '
        'lblStatus
        '
        Me.lblStatus.BackColor = System.Drawing.SystemColors.Control
        Me.lblStatus.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblStatus.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblStatus.Location = New System.Drawing.Point(142, 309)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblStatus.Size = New System.Drawing.Size(65, 17)
        Me.lblStatus.TabIndex = 51
        Me.lblStatus.Text = "Status"
        '
        'lblDepartment
        '
        Me.lblDepartment.BackColor = System.Drawing.SystemColors.Control
        Me.lblDepartment.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblDepartment.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblDepartment.Location = New System.Drawing.Point(142, 207)
        Me.lblDepartment.Name = "lblDepartment"
        Me.lblDepartment.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblDepartment.Size = New System.Drawing.Size(65, 17)
        Me.lblDepartment.TabIndex = 50
        Me.lblDepartment.Text = "Department"
        '
        'lblEmail
        '
        Me.lblEmail.BackColor = System.Drawing.SystemColors.Control
        Me.lblEmail.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblEmail.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblEmail.Location = New System.Drawing.Point(142, 142)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblEmail.Size = New System.Drawing.Size(65, 17)
        Me.lblEmail.TabIndex = 49
        Me.lblEmail.Text = "Email"
        '
        'lblPassword
        '
        Me.lblPassword.BackColor = System.Drawing.SystemColors.Control
        Me.lblPassword.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblPassword.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblPassword.Location = New System.Drawing.Point(142, 174)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblPassword.Size = New System.Drawing.Size(65, 17)
        Me.lblPassword.TabIndex = 48
        Me.lblPassword.Text = "Password"
        '
        'lblUserFullName
        '
        Me.lblUserFullName.AutoSize = True
        Me.lblUserFullName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserFullName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserFullName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserFullName.Location = New System.Drawing.Point(142, 110)
        Me.lblUserFullName.Name = "lblUserFullName"
        Me.lblUserFullName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserFullName.Size = New System.Drawing.Size(38, 13)
        Me.lblUserFullName.TabIndex = 47
        Me.lblUserFullName.Text = "Mobile"
        '
        'lblUserName
        '
        Me.lblUserName.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserName.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserName.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserName.Location = New System.Drawing.Point(142, 78)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserName.Size = New System.Drawing.Size(65, 17)
        Me.lblUserName.TabIndex = 46
        Me.lblUserName.Text = "User Name"
        '
        'lblUserID
        '
        Me.lblUserID.BackColor = System.Drawing.SystemColors.Control
        Me.lblUserID.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblUserID.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblUserID.Location = New System.Drawing.Point(142, 46)
        Me.lblUserID.Name = "lblUserID"
        Me.lblUserID.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblUserID.Size = New System.Drawing.Size(65, 17)
        Me.lblUserID.TabIndex = 45
        Me.lblUserID.Text = "User ID"
        '
        'btnReset
        '
        Me.btnReset.Location = New System.Drawing.Point(349, 174)
        Me.btnReset.Name = "btnReset"
        Me.btnReset.Size = New System.Drawing.Size(58, 23)
        Me.btnReset.TabIndex = 6
        Me.btnReset.Text = "&Reset"
        Me.btnReset.UseVisualStyleBackColor = True
        '
        'btnClear
        '
        Me.btnClear.Location = New System.Drawing.Point(415, 231)
        Me.btnClear.Name = "btnClear"
        Me.btnClear.Size = New System.Drawing.Size(58, 23)
        Me.btnClear.TabIndex = 9
        Me.btnClear.Text = "C&lear"
        Me.btnClear.UseVisualStyleBackColor = True
        '
        'chkOfficeLicenceRequired
        '
        Me.chkOfficeLicenceRequired.AutoSize = True
        Me.chkOfficeLicenceRequired.Location = New System.Drawing.Point(225, 283)
        Me.chkOfficeLicenceRequired.Name = "chkOfficeLicenceRequired"
        Me.chkOfficeLicenceRequired.Size = New System.Drawing.Size(141, 17)
        Me.chkOfficeLicenceRequired.TabIndex = 11
        Me.chkOfficeLicenceRequired.Text = "Office Licence Required"
        Me.chkOfficeLicenceRequired.UseVisualStyleBackColor = True
        '
        'chkCanMaintUsers
        '
        Me.chkCanMaintUsers.AutoSize = True
        Me.chkCanMaintUsers.Location = New System.Drawing.Point(224, 260)
        Me.chkCanMaintUsers.Name = "chkCanMaintUsers"
        Me.chkCanMaintUsers.Size = New System.Drawing.Size(142, 17)
        Me.chkCanMaintUsers.TabIndex = 10
        Me.chkCanMaintUsers.Text = "User can Maintain Users"
        Me.chkCanMaintUsers.UseVisualStyleBackColor = True
        '
        'frmAccessUsers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(492, 394)
        Me.Controls.Add(Me.chkCanMaintUsers)
        Me.Controls.Add(Me.chkOfficeLicenceRequired)
        Me.Controls.Add(Me.btnClear)
        Me.Controls.Add(Me.btnReset)
        Me.Controls.Add(Me.txtLoggedOnAt)
        Me.Controls.Add(Me.cboStatus)
        Me.Controls.Add(Me.cboDepartment)
        Me.Controls.Add(Me.txtUserEmail)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserFullName)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.txtUserID)
        Me.Controls.Add(Me.lblLoggedOnAt)
        Me.Controls.Add(Me.lblStatus)
        Me.Controls.Add(Me.lblDepartment)
        Me.Controls.Add(Me.lblEmail)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserFullName)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.lblUserID)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.picFenbeNix)
        Me.Controls.Add(Me.tlpButtons)
        Me.Controls.Add(Me.picMelviza)
        Me.Controls.Add(Me.lblLine)
        Me.Controls.Add(Me.lblSelectUser)
        Me.Controls.Add(Me.lstUsers)
        Me.Controls.Add(Me.picBanner)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAccessUsers"
        Me.Text = "User Maintenance"
        CType(Me.picBanner, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picFenbeNix, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpButtons.ResumeLayout(False)
        CType(Me.picMelviza, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstUsers As System.Windows.Forms.ListBox
    Friend WithEvents lblSelectUser As System.Windows.Forms.Label
    Friend WithEvents picBanner As System.Windows.Forms.PictureBox
    Friend WithEvents picFenbeNix As System.Windows.Forms.PictureBox
    Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents picMelviza As System.Windows.Forms.PictureBox
    Friend WithEvents lblLine As System.Windows.Forms.Label
    Public WithEvents lblComment As System.Windows.Forms.Label
    Public WithEvents txtLoggedOnAt As System.Windows.Forms.TextBox
    Public WithEvents cboStatus As System.Windows.Forms.ComboBox
    Public WithEvents cboDepartment As System.Windows.Forms.ComboBox
    Public WithEvents txtUserEmail As System.Windows.Forms.TextBox
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Public WithEvents txtUserFullName As System.Windows.Forms.TextBox
    Public WithEvents txtUserName As System.Windows.Forms.TextBox
    Public WithEvents txtUserID As System.Windows.Forms.TextBox
    Public WithEvents lblLoggedOnAt As System.Windows.Forms.Label
    Public WithEvents lblStatus As System.Windows.Forms.Label
    Public WithEvents lblDepartment As System.Windows.Forms.Label
    Public WithEvents lblEmail As System.Windows.Forms.Label
    Public WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents lblUserFullName As System.Windows.Forms.Label
    Public WithEvents lblUserName As System.Windows.Forms.Label
    Public WithEvents lblUserID As System.Windows.Forms.Label
    Friend WithEvents btnReset As System.Windows.Forms.Button
    Friend WithEvents btnClear As System.Windows.Forms.Button
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents chkOfficeLicenceRequired As System.Windows.Forms.CheckBox
    Friend WithEvents chkCanMaintUsers As System.Windows.Forms.CheckBox
End Class
