<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmEmployees
    Inherits FenbeNix.Net.frmMasterWorkForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmEmployees))
        Me.gbUsers = New System.Windows.Forms.GroupBox
        Me.lstEmployees = New System.Windows.Forms.ListBox
        Me.gbDetails = New System.Windows.Forms.GroupBox
        Me.cboStatus = New System.Windows.Forms.ComboBox
        Me.lblStatus = New System.Windows.Forms.Label
        Me.txtTelephone = New System.Windows.Forms.TextBox
        Me.lblTelephone = New System.Windows.Forms.Label
        Me.txtFirstName = New System.Windows.Forms.TextBox
        Me.lblFirstName = New System.Windows.Forms.Label
        Me.txtTitle = New System.Windows.Forms.TextBox
        Me.lblTitle = New System.Windows.Forms.Label
        Me.txtMobile = New System.Windows.Forms.TextBox
        Me.lblMobile = New System.Windows.Forms.Label
        Me.txtEmail = New System.Windows.Forms.TextBox
        Me.lblEmail = New System.Windows.Forms.Label
        Me.txtTraderEmployeeId = New System.Windows.Forms.TextBox
        Me.lblTraderEmployeeId = New System.Windows.Forms.Label
        Me.txtCountry = New System.Windows.Forms.TextBox
        Me.txtAddress3 = New System.Windows.Forms.TextBox
        Me.lblCountry = New System.Windows.Forms.Label
        Me.lblAddress3 = New System.Windows.Forms.Label
        Me.txtCounty = New System.Windows.Forms.TextBox
        Me.txtAddress2 = New System.Windows.Forms.TextBox
        Me.lblCounty = New System.Windows.Forms.Label
        Me.lblAddress2 = New System.Windows.Forms.Label
        Me.txtPostCode = New System.Windows.Forms.TextBox
        Me.lblPostCode = New System.Windows.Forms.Label
        Me.txtTown = New System.Windows.Forms.TextBox
        Me.lblTown = New System.Windows.Forms.Label
        Me.txtAddress1 = New System.Windows.Forms.TextBox
        Me.lblAddress1 = New System.Windows.Forms.Label
        Me.txtSurname = New System.Windows.Forms.TextBox
        Me.lblSurname = New System.Windows.Forms.Label
        Me.txtSalutation = New System.Windows.Forms.TextBox
        Me.lblSalutation = New System.Windows.Forms.Label
        Me.txtMidInit = New System.Windows.Forms.TextBox
        Me.lblMidInit = New System.Windows.Forms.Label
        Me.txtTraderLogon = New System.Windows.Forms.TextBox
        Me.lblTraderLogon = New System.Windows.Forms.Label
        Me.txtID = New System.Windows.Forms.TextBox
        Me.lblID = New System.Windows.Forms.Label
        Me.btnNew = New System.Windows.Forms.Button
        Me.btnSave = New System.Windows.Forms.Button
        Me.gbUsers.SuspendLayout()
        Me.gbDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbUsers
        '
        Me.gbUsers.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Bottom, System.Windows.Forms.AnchorStyles)
        Me.gbUsers.Controls.Add(Me.lstEmployees)
        Me.gbUsers.Location = New System.Drawing.Point(12, 50)
        Me.gbUsers.Name = "gbUsers"
        Me.gbUsers.Size = New System.Drawing.Size(231, 390)
        Me.gbUsers.TabIndex = 0
        Me.gbUsers.TabStop = False
        Me.gbUsers.Text = "Users"
        '
        'lstEmployees
        '
        Me.lstEmployees.FormattingEnabled = True
        Me.lstEmployees.Location = New System.Drawing.Point(12, 20)
        Me.lstEmployees.Name = "lstEmployees"
        Me.lstEmployees.Size = New System.Drawing.Size(203, 355)
        Me.lstEmployees.TabIndex = 0
        '
        'gbDetails
        '
        Me.gbDetails.Controls.Add(Me.cboStatus)
        Me.gbDetails.Controls.Add(Me.lblStatus)
        Me.gbDetails.Controls.Add(Me.txtTelephone)
        Me.gbDetails.Controls.Add(Me.lblTelephone)
        Me.gbDetails.Controls.Add(Me.txtFirstName)
        Me.gbDetails.Controls.Add(Me.lblFirstName)
        Me.gbDetails.Controls.Add(Me.txtTitle)
        Me.gbDetails.Controls.Add(Me.lblTitle)
        Me.gbDetails.Controls.Add(Me.txtMobile)
        Me.gbDetails.Controls.Add(Me.lblMobile)
        Me.gbDetails.Controls.Add(Me.txtEmail)
        Me.gbDetails.Controls.Add(Me.lblEmail)
        Me.gbDetails.Controls.Add(Me.txtTraderEmployeeId)
        Me.gbDetails.Controls.Add(Me.lblTraderEmployeeId)
        Me.gbDetails.Controls.Add(Me.txtCountry)
        Me.gbDetails.Controls.Add(Me.txtAddress3)
        Me.gbDetails.Controls.Add(Me.lblCountry)
        Me.gbDetails.Controls.Add(Me.lblAddress3)
        Me.gbDetails.Controls.Add(Me.txtCounty)
        Me.gbDetails.Controls.Add(Me.txtAddress2)
        Me.gbDetails.Controls.Add(Me.lblCounty)
        Me.gbDetails.Controls.Add(Me.lblAddress2)
        Me.gbDetails.Controls.Add(Me.txtPostCode)
        Me.gbDetails.Controls.Add(Me.lblPostCode)
        Me.gbDetails.Controls.Add(Me.txtTown)
        Me.gbDetails.Controls.Add(Me.lblTown)
        Me.gbDetails.Controls.Add(Me.txtAddress1)
        Me.gbDetails.Controls.Add(Me.lblAddress1)
        Me.gbDetails.Controls.Add(Me.txtSurname)
        Me.gbDetails.Controls.Add(Me.lblSurname)
        Me.gbDetails.Controls.Add(Me.txtSalutation)
        Me.gbDetails.Controls.Add(Me.lblSalutation)
        Me.gbDetails.Controls.Add(Me.txtMidInit)
        Me.gbDetails.Controls.Add(Me.lblMidInit)
        Me.gbDetails.Controls.Add(Me.txtTraderLogon)
        Me.gbDetails.Controls.Add(Me.lblTraderLogon)
        Me.gbDetails.Controls.Add(Me.txtID)
        Me.gbDetails.Controls.Add(Me.lblID)
        Me.gbDetails.Location = New System.Drawing.Point(250, 50)
        Me.gbDetails.Name = "gbDetails"
        Me.gbDetails.Size = New System.Drawing.Size(427, 309)
        Me.gbDetails.TabIndex = 1
        Me.gbDetails.TabStop = False
        Me.gbDetails.Text = "Details"
        '
        'cboStatus
        '
        Me.cboStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStatus.FormattingEnabled = True
        Me.cboStatus.Location = New System.Drawing.Point(286, 42)
        Me.cboStatus.Name = "cboStatus"
        Me.cboStatus.Size = New System.Drawing.Size(90, 21)
        Me.cboStatus.TabIndex = 3
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(227, 46)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Status"
        '
        'txtTelephone
        '
        Me.txtTelephone.Location = New System.Drawing.Point(286, 173)
        Me.txtTelephone.Name = "txtTelephone"
        Me.txtTelephone.Size = New System.Drawing.Size(135, 20)
        Me.txtTelephone.TabIndex = 14
        '
        'lblTelephone
        '
        Me.lblTelephone.AutoSize = True
        Me.lblTelephone.Location = New System.Drawing.Point(227, 176)
        Me.lblTelephone.Name = "lblTelephone"
        Me.lblTelephone.Size = New System.Drawing.Size(38, 13)
        Me.lblTelephone.TabIndex = 0
        Me.lblTelephone.Text = "Phone"
        '
        'txtFirstName
        '
        Me.txtFirstName.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtFirstName.Location = New System.Drawing.Point(286, 69)
        Me.txtFirstName.Name = "txtFirstName"
        Me.txtFirstName.Size = New System.Drawing.Size(135, 20)
        Me.txtFirstName.TabIndex = 5
        '
        'lblFirstName
        '
        Me.lblFirstName.AutoSize = True
        Me.lblFirstName.Location = New System.Drawing.Point(227, 72)
        Me.lblFirstName.Name = "lblFirstName"
        Me.lblFirstName.Size = New System.Drawing.Size(55, 13)
        Me.lblFirstName.TabIndex = 0
        Me.lblFirstName.Text = "First name"
        '
        'txtTitle
        '
        Me.txtTitle.Location = New System.Drawing.Point(87, 69)
        Me.txtTitle.MaxLength = 30
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(90, 20)
        Me.txtTitle.TabIndex = 4
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(12, 72)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(27, 13)
        Me.lblTitle.TabIndex = 0
        Me.lblTitle.Text = "Title"
        '
        'txtMobile
        '
        Me.txtMobile.Location = New System.Drawing.Point(87, 173)
        Me.txtMobile.MaxLength = 32
        Me.txtMobile.Name = "txtMobile"
        Me.txtMobile.Size = New System.Drawing.Size(135, 20)
        Me.txtMobile.TabIndex = 10
        '
        'lblMobile
        '
        Me.lblMobile.AutoSize = True
        Me.lblMobile.Location = New System.Drawing.Point(12, 176)
        Me.lblMobile.Name = "lblMobile"
        Me.lblMobile.Size = New System.Drawing.Size(38, 13)
        Me.lblMobile.TabIndex = 0
        Me.lblMobile.Text = "Mobile"
        '
        'txtEmail
        '
        Me.txtEmail.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtEmail.Location = New System.Drawing.Point(87, 147)
        Me.txtEmail.MaxLength = 80
        Me.txtEmail.Name = "txtEmail"
        Me.txtEmail.Size = New System.Drawing.Size(334, 20)
        Me.txtEmail.TabIndex = 9
        '
        'lblEmail
        '
        Me.lblEmail.AutoSize = True
        Me.lblEmail.Location = New System.Drawing.Point(12, 150)
        Me.lblEmail.Name = "lblEmail"
        Me.lblEmail.Size = New System.Drawing.Size(32, 13)
        Me.lblEmail.TabIndex = 0
        Me.lblEmail.Text = "Email"
        '
        'txtTraderEmployeeId
        '
        Me.txtTraderEmployeeId.Location = New System.Drawing.Point(230, 17)
        Me.txtTraderEmployeeId.Name = "txtTraderEmployeeId"
        Me.txtTraderEmployeeId.Size = New System.Drawing.Size(46, 20)
        Me.txtTraderEmployeeId.TabIndex = 1
        '
        'lblTraderEmployeeId
        '
        Me.lblTraderEmployeeId.AutoSize = True
        Me.lblTraderEmployeeId.Location = New System.Drawing.Point(153, 20)
        Me.lblTraderEmployeeId.Name = "lblTraderEmployeeId"
        Me.lblTraderEmployeeId.Size = New System.Drawing.Size(69, 13)
        Me.lblTraderEmployeeId.TabIndex = 0
        Me.lblTraderEmployeeId.Text = "Trader EE ID"
        '
        'txtCountry
        '
        Me.txtCountry.Location = New System.Drawing.Point(286, 277)
        Me.txtCountry.Name = "txtCountry"
        Me.txtCountry.Size = New System.Drawing.Size(135, 20)
        Me.txtCountry.TabIndex = 18
        '
        'txtAddress3
        '
        Me.txtAddress3.Location = New System.Drawing.Point(87, 251)
        Me.txtAddress3.Name = "txtAddress3"
        Me.txtAddress3.Size = New System.Drawing.Size(135, 20)
        Me.txtAddress3.TabIndex = 13
        '
        'lblCountry
        '
        Me.lblCountry.AutoSize = True
        Me.lblCountry.Location = New System.Drawing.Point(227, 280)
        Me.lblCountry.Name = "lblCountry"
        Me.lblCountry.Size = New System.Drawing.Size(43, 13)
        Me.lblCountry.TabIndex = 0
        Me.lblCountry.Text = "Country"
        '
        'lblAddress3
        '
        Me.lblAddress3.AutoSize = True
        Me.lblAddress3.Location = New System.Drawing.Point(12, 254)
        Me.lblAddress3.Name = "lblAddress3"
        Me.lblAddress3.Size = New System.Drawing.Size(54, 13)
        Me.lblAddress3.TabIndex = 0
        Me.lblAddress3.Text = "Address 3"
        '
        'txtCounty
        '
        Me.txtCounty.Location = New System.Drawing.Point(286, 251)
        Me.txtCounty.Name = "txtCounty"
        Me.txtCounty.Size = New System.Drawing.Size(135, 20)
        Me.txtCounty.TabIndex = 17
        '
        'txtAddress2
        '
        Me.txtAddress2.Location = New System.Drawing.Point(87, 225)
        Me.txtAddress2.Name = "txtAddress2"
        Me.txtAddress2.Size = New System.Drawing.Size(135, 20)
        Me.txtAddress2.TabIndex = 12
        '
        'lblCounty
        '
        Me.lblCounty.AutoSize = True
        Me.lblCounty.Location = New System.Drawing.Point(227, 254)
        Me.lblCounty.Name = "lblCounty"
        Me.lblCounty.Size = New System.Drawing.Size(40, 13)
        Me.lblCounty.TabIndex = 0
        Me.lblCounty.Text = "County"
        '
        'lblAddress2
        '
        Me.lblAddress2.AutoSize = True
        Me.lblAddress2.Location = New System.Drawing.Point(12, 228)
        Me.lblAddress2.Name = "lblAddress2"
        Me.lblAddress2.Size = New System.Drawing.Size(54, 13)
        Me.lblAddress2.TabIndex = 0
        Me.lblAddress2.Text = "Address 2"
        '
        'txtPostCode
        '
        Me.txtPostCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtPostCode.Location = New System.Drawing.Point(286, 225)
        Me.txtPostCode.Name = "txtPostCode"
        Me.txtPostCode.Size = New System.Drawing.Size(135, 20)
        Me.txtPostCode.TabIndex = 16
        '
        'lblPostCode
        '
        Me.lblPostCode.AutoSize = True
        Me.lblPostCode.Location = New System.Drawing.Point(227, 228)
        Me.lblPostCode.Name = "lblPostCode"
        Me.lblPostCode.Size = New System.Drawing.Size(52, 13)
        Me.lblPostCode.TabIndex = 0
        Me.lblPostCode.Text = "Postcode"
        '
        'txtTown
        '
        Me.txtTown.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTown.Location = New System.Drawing.Point(286, 199)
        Me.txtTown.Name = "txtTown"
        Me.txtTown.Size = New System.Drawing.Size(135, 20)
        Me.txtTown.TabIndex = 15
        '
        'lblTown
        '
        Me.lblTown.AutoSize = True
        Me.lblTown.Location = New System.Drawing.Point(227, 202)
        Me.lblTown.Name = "lblTown"
        Me.lblTown.Size = New System.Drawing.Size(34, 13)
        Me.lblTown.TabIndex = 0
        Me.lblTown.Text = "Town"
        '
        'txtAddress1
        '
        Me.txtAddress1.Location = New System.Drawing.Point(87, 199)
        Me.txtAddress1.Name = "txtAddress1"
        Me.txtAddress1.Size = New System.Drawing.Size(135, 20)
        Me.txtAddress1.TabIndex = 11
        '
        'lblAddress1
        '
        Me.lblAddress1.AutoSize = True
        Me.lblAddress1.Location = New System.Drawing.Point(12, 202)
        Me.lblAddress1.Name = "lblAddress1"
        Me.lblAddress1.Size = New System.Drawing.Size(54, 13)
        Me.lblAddress1.TabIndex = 0
        Me.lblAddress1.Text = "Address 1"
        '
        'txtSurname
        '
        Me.txtSurname.BackColor = System.Drawing.Color.LemonChiffon
        Me.txtSurname.Location = New System.Drawing.Point(286, 95)
        Me.txtSurname.Name = "txtSurname"
        Me.txtSurname.Size = New System.Drawing.Size(135, 20)
        Me.txtSurname.TabIndex = 7
        '
        'lblSurname
        '
        Me.lblSurname.AutoSize = True
        Me.lblSurname.Location = New System.Drawing.Point(227, 98)
        Me.lblSurname.Name = "lblSurname"
        Me.lblSurname.Size = New System.Drawing.Size(49, 13)
        Me.lblSurname.TabIndex = 0
        Me.lblSurname.Text = "Surname"
        '
        'txtSalutation
        '
        Me.txtSalutation.Location = New System.Drawing.Point(87, 121)
        Me.txtSalutation.Name = "txtSalutation"
        Me.txtSalutation.Size = New System.Drawing.Size(90, 20)
        Me.txtSalutation.TabIndex = 8
        '
        'lblSalutation
        '
        Me.lblSalutation.AutoSize = True
        Me.lblSalutation.Location = New System.Drawing.Point(12, 124)
        Me.lblSalutation.Name = "lblSalutation"
        Me.lblSalutation.Size = New System.Drawing.Size(54, 13)
        Me.lblSalutation.TabIndex = 0
        Me.lblSalutation.Text = "Salutation"
        '
        'txtMidInit
        '
        Me.txtMidInit.Location = New System.Drawing.Point(87, 95)
        Me.txtMidInit.Name = "txtMidInit"
        Me.txtMidInit.Size = New System.Drawing.Size(46, 20)
        Me.txtMidInit.TabIndex = 6
        '
        'lblMidInit
        '
        Me.lblMidInit.AutoSize = True
        Me.lblMidInit.Location = New System.Drawing.Point(12, 98)
        Me.lblMidInit.Name = "lblMidInit"
        Me.lblMidInit.Size = New System.Drawing.Size(64, 13)
        Me.lblMidInit.TabIndex = 0
        Me.lblMidInit.Text = "Middle initial"
        '
        'txtTraderLogon
        '
        Me.txtTraderLogon.Location = New System.Drawing.Point(87, 43)
        Me.txtTraderLogon.MaxLength = 64
        Me.txtTraderLogon.Name = "txtTraderLogon"
        Me.txtTraderLogon.Size = New System.Drawing.Size(135, 20)
        Me.txtTraderLogon.TabIndex = 2
        '
        'lblTraderLogon
        '
        Me.lblTraderLogon.AutoSize = True
        Me.lblTraderLogon.Location = New System.Drawing.Point(12, 46)
        Me.lblTraderLogon.Name = "lblTraderLogon"
        Me.lblTraderLogon.Size = New System.Drawing.Size(67, 13)
        Me.lblTraderLogon.TabIndex = 0
        Me.lblTraderLogon.Text = "Trader logon"
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(87, 17)
        Me.txtID.Name = "txtID"
        Me.txtID.Size = New System.Drawing.Size(46, 20)
        Me.txtID.TabIndex = 0
        '
        'lblID
        '
        Me.lblID.AutoSize = True
        Me.lblID.Location = New System.Drawing.Point(12, 20)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(18, 13)
        Me.lblID.TabIndex = 0
        Me.lblID.Text = "ID"
        '
        'btnNew
        '
        Me.btnNew.Location = New System.Drawing.Point(250, 365)
        Me.btnNew.Name = "btnNew"
        Me.btnNew.Size = New System.Drawing.Size(75, 23)
        Me.btnNew.TabIndex = 2
        Me.btnNew.Text = "New"
        Me.btnNew.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Location = New System.Drawing.Point(330, 365)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(75, 23)
        Me.btnSave.TabIndex = 3
        Me.btnSave.Text = "Save"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'frmEmployees
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(702, 503)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.btnNew)
        Me.Controls.Add(Me.gbUsers)
        Me.Controls.Add(Me.gbDetails)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmEmployees"
        Me.Text = ""
        Me.WebHelpURL = ""
        Me.Controls.SetChildIndex(Me.gbDetails, 0)
        Me.Controls.SetChildIndex(Me.gbUsers, 0)
        Me.Controls.SetChildIndex(Me.btnNew, 0)
        Me.Controls.SetChildIndex(Me.btnSave, 0)
        Me.gbUsers.ResumeLayout(False)
        Me.gbDetails.ResumeLayout(False)
        Me.gbDetails.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbUsers As System.Windows.Forms.GroupBox
    Friend WithEvents lstEmployees As System.Windows.Forms.ListBox
    Friend WithEvents gbDetails As System.Windows.Forms.GroupBox
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents lblID As System.Windows.Forms.Label
    Friend WithEvents cboStatus As System.Windows.Forms.ComboBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents txtFirstName As System.Windows.Forms.TextBox
    Friend WithEvents lblFirstName As System.Windows.Forms.Label
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents txtMobile As System.Windows.Forms.TextBox
    Friend WithEvents lblMobile As System.Windows.Forms.Label
    Friend WithEvents txtEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblEmail As System.Windows.Forms.Label
    Friend WithEvents txtTraderEmployeeId As System.Windows.Forms.TextBox
    Friend WithEvents lblTraderEmployeeId As System.Windows.Forms.Label
    Friend WithEvents txtTraderLogon As System.Windows.Forms.TextBox
    Friend WithEvents lblTraderLogon As System.Windows.Forms.Label
    Friend WithEvents btnNew As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents txtAddress2 As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress2 As System.Windows.Forms.Label
    Friend WithEvents txtAddress1 As System.Windows.Forms.TextBox
    Friend WithEvents lblAddress1 As System.Windows.Forms.Label
    Friend WithEvents txtSurname As System.Windows.Forms.TextBox
    Friend WithEvents lblSurname As System.Windows.Forms.Label
    Friend WithEvents txtMidInit As System.Windows.Forms.TextBox
    Friend WithEvents lblMidInit As System.Windows.Forms.Label
    Friend WithEvents txtCountry As System.Windows.Forms.TextBox
    Friend WithEvents txtAddress3 As System.Windows.Forms.TextBox
    Friend WithEvents lblCountry As System.Windows.Forms.Label
    Friend WithEvents lblAddress3 As System.Windows.Forms.Label
    Friend WithEvents txtCounty As System.Windows.Forms.TextBox
    Friend WithEvents lblCounty As System.Windows.Forms.Label
    Friend WithEvents txtPostCode As System.Windows.Forms.TextBox
    Friend WithEvents lblPostCode As System.Windows.Forms.Label
    Friend WithEvents txtTown As System.Windows.Forms.TextBox
    Friend WithEvents lblTown As System.Windows.Forms.Label
    Friend WithEvents txtTelephone As System.Windows.Forms.TextBox
    Friend WithEvents lblTelephone As System.Windows.Forms.Label
    Friend WithEvents txtSalutation As System.Windows.Forms.TextBox
    Friend WithEvents lblSalutation As System.Windows.Forms.Label
End Class
