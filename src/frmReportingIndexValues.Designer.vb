<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmReportingIndexValues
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmReportingIndexValues))
        Me.btnUpdate = New System.Windows.Forms.Button()
        Me.dgvData = New System.Windows.Forms.DataGridView()
        Me.lblIndex = New System.Windows.Forms.Label()
        Me.cboIndex = New System.Windows.Forms.ComboBox()
        Me.btnDelete = New System.Windows.Forms.Button()
        Me.gbAccounts = New System.Windows.Forms.GroupBox()
        Me.rbMELRETIXOnly = New System.Windows.Forms.RadioButton()
        Me.rbIAoff = New System.Windows.Forms.RadioButton()
        Me.rbSFT = New System.Windows.Forms.RadioButton()
        Me.lstAccounts = New System.Windows.Forms.ListBox()
        Me.gbDetails = New System.Windows.Forms.GroupBox()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.txtSeq = New System.Windows.Forms.TextBox()
        Me.lblSeq = New System.Windows.Forms.Label()
        Me.txtCode = New System.Windows.Forms.TextBox()
        Me.lblCode = New System.Windows.Forms.Label()
        Me.chkActive = New System.Windows.Forms.CheckBox()
        Me.txtTitle = New System.Windows.Forms.TextBox()
        Me.lblTitle = New System.Windows.Forms.Label()
        Me.lblMELRETIXStatus = New System.Windows.Forms.Label()
        Me.txtAccount = New System.Windows.Forms.TextBox()
        Me.lblAccount = New System.Windows.Forms.Label()
        Me.txtLedger = New System.Windows.Forms.TextBox()
        Me.lblLedger = New System.Windows.Forms.Label()
        Me.txtID = New System.Windows.Forms.TextBox()
        Me.lblID = New System.Windows.Forms.Label()
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbAccounts.SuspendLayout()
        Me.gbDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'btnUpdate
        '
        Me.btnUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnUpdate.Location = New System.Drawing.Point(497, 416)
        Me.btnUpdate.Name = "btnUpdate"
        Me.btnUpdate.Size = New System.Drawing.Size(75, 23)
        Me.btnUpdate.TabIndex = 3
        Me.btnUpdate.Text = "Update"
        Me.btnUpdate.UseVisualStyleBackColor = True
        '
        'dgvData
        '
        Me.dgvData.AllowUserToDeleteRows = False
        Me.dgvData.AllowUserToResizeRows = False
        Me.dgvData.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvData.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvData.Location = New System.Drawing.Point(12, 92)
        Me.dgvData.Name = "dgvData"
        Me.dgvData.Size = New System.Drawing.Size(560, 318)
        Me.dgvData.TabIndex = 1
        '
        'lblIndex
        '
        Me.lblIndex.AutoSize = True
        Me.lblIndex.Location = New System.Drawing.Point(12, 63)
        Me.lblIndex.Name = "lblIndex"
        Me.lblIndex.Size = New System.Drawing.Size(109, 13)
        Me.lblIndex.TabIndex = 29
        Me.lblIndex.Text = "Select reporting index"
        '
        'cboIndex
        '
        Me.cboIndex.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboIndex.FormattingEnabled = True
        Me.cboIndex.Location = New System.Drawing.Point(127, 60)
        Me.cboIndex.Name = "cboIndex"
        Me.cboIndex.Size = New System.Drawing.Size(188, 21)
        Me.cboIndex.TabIndex = 0
        '
        'btnDelete
        '
        Me.btnDelete.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnDelete.Location = New System.Drawing.Point(416, 416)
        Me.btnDelete.Name = "btnDelete"
        Me.btnDelete.Size = New System.Drawing.Size(75, 23)
        Me.btnDelete.TabIndex = 2
        Me.btnDelete.Text = "Delete"
        Me.btnDelete.UseVisualStyleBackColor = True
        '
        'gbAccounts
        '
        Me.gbAccounts.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.gbAccounts.Controls.Add(Me.rbMELRETIXOnly)
        Me.gbAccounts.Controls.Add(Me.rbIAoff)
        Me.gbAccounts.Controls.Add(Me.rbSFT)
        Me.gbAccounts.Controls.Add(Me.lstAccounts)
        Me.gbAccounts.Location = New System.Drawing.Point(10, 87)
        Me.gbAccounts.Name = "gbAccounts"
        Me.gbAccounts.Size = New System.Drawing.Size(235, 352)
        Me.gbAccounts.TabIndex = 1
        Me.gbAccounts.TabStop = False
        Me.gbAccounts.Text = "Values"
        '
        'rbMELRETIXOnly
        '
        Me.rbMELRETIXOnly.AutoSize = True
        Me.rbMELRETIXOnly.Location = New System.Drawing.Point(12, 40)
        Me.rbMELRETIXOnly.Name = "rbMELRETIXOnly"
        Me.rbMELRETIXOnly.Size = New System.Drawing.Size(78, 17)
        Me.rbMELRETIXOnly.TabIndex = 1
        Me.rbMELRETIXOnly.TabStop = True
        Me.rbMELRETIXOnly.Text = "in MELRETIX only"
        Me.rbMELRETIXOnly.UseVisualStyleBackColor = True
        '
        'rbIAoff
        '
        Me.rbIAoff.AutoSize = True
        Me.rbIAoff.Location = New System.Drawing.Point(12, 63)
        Me.rbIAoff.Name = "rbIAoff"
        Me.rbIAoff.Size = New System.Drawing.Size(149, 17)
        Me.rbIAoff.TabIndex = 2
        Me.rbIAoff.TabStop = True
        Me.rbIAoff.Text = "in both but inactive in MELRETIX"
        Me.rbIAoff.UseVisualStyleBackColor = True
        '
        'rbSFT
        '
        Me.rbSFT.AutoSize = True
        Me.rbSFT.Location = New System.Drawing.Point(12, 17)
        Me.rbSFT.Name = "rbSFT"
        Me.rbSFT.Size = New System.Drawing.Size(57, 17)
        Me.rbSFT.TabIndex = 0
        Me.rbSFT.TabStop = True
        Me.rbSFT.Text = "in both"
        Me.rbSFT.UseVisualStyleBackColor = True
        '
        'lstAccounts
        '
        Me.lstAccounts.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstAccounts.FormattingEnabled = True
        Me.lstAccounts.Location = New System.Drawing.Point(12, 86)
        Me.lstAccounts.Name = "lstAccounts"
        Me.lstAccounts.Size = New System.Drawing.Size(214, 251)
        Me.lstAccounts.TabIndex = 3
        '
        'gbDetails
        '
        Me.gbDetails.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDetails.Controls.Add(Me.txtID)
        Me.gbDetails.Controls.Add(Me.btnAdd)
        Me.gbDetails.Controls.Add(Me.txtSeq)
        Me.gbDetails.Controls.Add(Me.lblSeq)
        Me.gbDetails.Controls.Add(Me.txtCode)
        Me.gbDetails.Controls.Add(Me.lblID)
        Me.gbDetails.Controls.Add(Me.lblCode)
        Me.gbDetails.Controls.Add(Me.chkActive)
        Me.gbDetails.Controls.Add(Me.txtTitle)
        Me.gbDetails.Controls.Add(Me.lblTitle)
        Me.gbDetails.Controls.Add(Me.lblMELRETIXStatus)
        Me.gbDetails.Controls.Add(Me.txtAccount)
        Me.gbDetails.Controls.Add(Me.lblAccount)
        Me.gbDetails.Controls.Add(Me.txtLedger)
        Me.gbDetails.Controls.Add(Me.lblLedger)
        Me.gbDetails.Location = New System.Drawing.Point(251, 87)
        Me.gbDetails.Name = "gbDetails"
        Me.gbDetails.Size = New System.Drawing.Size(329, 352)
        Me.gbDetails.TabIndex = 2
        Me.gbDetails.TabStop = False
        Me.gbDetails.Text = "Value details"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(17, 314)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(75, 23)
        Me.btnAdd.TabIndex = 6
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'txtSeq
        '
        Me.txtSeq.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtSeq.Location = New System.Drawing.Point(96, 73)
        Me.txtSeq.MaxLength = 6
        Me.txtSeq.Name = "txtSeq"
        Me.txtSeq.Size = New System.Drawing.Size(33, 20)
        Me.txtSeq.TabIndex = 2
        '
        'lblSeq
        '
        Me.lblSeq.AutoSize = True
        Me.lblSeq.Location = New System.Drawing.Point(14, 76)
        Me.lblSeq.Name = "lblSeq"
        Me.lblSeq.Size = New System.Drawing.Size(26, 13)
        Me.lblSeq.TabIndex = 29
        Me.lblSeq.Text = "Seq"
        '
        'txtCode
        '
        Me.txtCode.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtCode.Location = New System.Drawing.Point(96, 21)
        Me.txtCode.MaxLength = 12
        Me.txtCode.Name = "txtCode"
        Me.txtCode.Size = New System.Drawing.Size(66, 20)
        Me.txtCode.TabIndex = 0
        '
        'lblCode
        '
        Me.lblCode.AutoSize = True
        Me.lblCode.Location = New System.Drawing.Point(14, 24)
        Me.lblCode.Name = "lblCode"
        Me.lblCode.Size = New System.Drawing.Size(32, 13)
        Me.lblCode.TabIndex = 29
        Me.lblCode.Text = "Code"
        '
        'chkActive
        '
        Me.chkActive.AutoSize = True
        Me.chkActive.Location = New System.Drawing.Point(96, 101)
        Me.chkActive.Name = "chkActive"
        Me.chkActive.Size = New System.Drawing.Size(56, 17)
        Me.chkActive.TabIndex = 3
        Me.chkActive.Text = "Active"
        Me.chkActive.UseVisualStyleBackColor = True
        '
        'txtTitle
        '
        Me.txtTitle.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtTitle.Location = New System.Drawing.Point(96, 47)
        Me.txtTitle.MaxLength = 50
        Me.txtTitle.Name = "txtTitle"
        Me.txtTitle.Size = New System.Drawing.Size(199, 20)
        Me.txtTitle.TabIndex = 1
        '
        'lblTitle
        '
        Me.lblTitle.AutoSize = True
        Me.lblTitle.Location = New System.Drawing.Point(14, 50)
        Me.lblTitle.Name = "lblTitle"
        Me.lblTitle.Size = New System.Drawing.Size(27, 13)
        Me.lblTitle.TabIndex = 28
        Me.lblTitle.Text = "Title"
        '
        'lblMELRETIXStatus
        '
        Me.lblMELRETIXStatus.AutoSize = True
        Me.lblMELRETIXStatus.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblMELRETIXStatus.Location = New System.Drawing.Point(14, 181)
        Me.lblMELRETIXStatus.Name = "lblMELRETIXStatus"
        Me.lblMELRETIXStatus.Size = New System.Drawing.Size(132, 13)
        Me.lblMELRETIXStatus.TabIndex = 27
        Me.lblMELRETIXStatus.Text = "Value is active in MELRETIX"
        '
        'txtAccount
        '
        Me.txtAccount.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtAccount.Location = New System.Drawing.Point(96, 150)
        Me.txtAccount.MaxLength = 12
        Me.txtAccount.Name = "txtAccount"
        Me.txtAccount.Size = New System.Drawing.Size(72, 20)
        Me.txtAccount.TabIndex = 5
        '
        'lblAccount
        '
        Me.lblAccount.AutoSize = True
        Me.lblAccount.Location = New System.Drawing.Point(14, 153)
        Me.lblAccount.Name = "lblAccount"
        Me.lblAccount.Size = New System.Drawing.Size(47, 13)
        Me.lblAccount.TabIndex = 25
        Me.lblAccount.Text = "Account"
        '
        'txtLedger
        '
        Me.txtLedger.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtLedger.Location = New System.Drawing.Point(96, 124)
        Me.txtLedger.MaxLength = 12
        Me.txtLedger.Name = "txtLedger"
        Me.txtLedger.Size = New System.Drawing.Size(102, 20)
        Me.txtLedger.TabIndex = 4
        '
        'lblLedger
        '
        Me.lblLedger.AutoSize = True
        Me.lblLedger.Location = New System.Drawing.Point(14, 127)
        Me.lblLedger.Name = "lblLedger"
        Me.lblLedger.Size = New System.Drawing.Size(40, 13)
        Me.lblLedger.TabIndex = 26
        Me.lblLedger.Text = "Ledger"
        '
        'txtID
        '
        Me.txtID.Location = New System.Drawing.Point(265, 21)
        Me.txtID.Name = "txtID"
        Me.txtID.ReadOnly = True
        Me.txtID.Size = New System.Drawing.Size(30, 20)
        Me.txtID.TabIndex = 7
        '
        'lblID
        '
        Me.lblID.AutoSize = True
        Me.lblID.Location = New System.Drawing.Point(241, 24)
        Me.lblID.Name = "lblID"
        Me.lblID.Size = New System.Drawing.Size(18, 13)
        Me.lblID.TabIndex = 29
        Me.lblID.Text = "ID"
        '
        'frmReportingIndexValues
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(592, 503)
        Me.Controls.Add(Me.gbDetails)
        Me.Controls.Add(Me.gbAccounts)
        Me.Controls.Add(Me.cboIndex)
        Me.Controls.Add(Me.lblIndex)
        Me.Controls.Add(Me.dgvData)
        Me.Controls.Add(Me.btnDelete)
        Me.Controls.Add(Me.btnUpdate)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmReportingIndexValues"
        Me.Text = ""
        Me.WebHelpURL = ""
        Me.Controls.SetChildIndex(Me.btnUpdate, 0)
        Me.Controls.SetChildIndex(Me.btnDelete, 0)
        Me.Controls.SetChildIndex(Me.dgvData, 0)
        Me.Controls.SetChildIndex(Me.lblIndex, 0)
        Me.Controls.SetChildIndex(Me.cboIndex, 0)
        Me.Controls.SetChildIndex(Me.gbAccounts, 0)
        Me.Controls.SetChildIndex(Me.gbDetails, 0)
        CType(Me.dgvData, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbAccounts.ResumeLayout(False)
        Me.gbAccounts.PerformLayout()
        Me.gbDetails.ResumeLayout(False)
        Me.gbDetails.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnUpdate As System.Windows.Forms.Button
    Friend WithEvents dgvData As System.Windows.Forms.DataGridView
    Friend WithEvents lblIndex As System.Windows.Forms.Label
    Friend WithEvents cboIndex As System.Windows.Forms.ComboBox
    Friend WithEvents btnDelete As System.Windows.Forms.Button
    Friend WithEvents gbAccounts As System.Windows.Forms.GroupBox
    Friend WithEvents rbMELRETIXOnly As System.Windows.Forms.RadioButton
    Friend WithEvents rbIAoff As System.Windows.Forms.RadioButton
    Friend WithEvents rbSFT As System.Windows.Forms.RadioButton
    Friend WithEvents lstAccounts As System.Windows.Forms.ListBox
    Friend WithEvents gbDetails As System.Windows.Forms.GroupBox
    Friend WithEvents txtCode As System.Windows.Forms.TextBox
    Friend WithEvents lblCode As System.Windows.Forms.Label
    Friend WithEvents chkActive As System.Windows.Forms.CheckBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblTitle As System.Windows.Forms.Label
    Friend WithEvents lblMELRETIXStatus As System.Windows.Forms.Label
    Friend WithEvents txtAccount As System.Windows.Forms.TextBox
    Friend WithEvents lblAccount As System.Windows.Forms.Label
    Friend WithEvents txtLedger As System.Windows.Forms.TextBox
    Friend WithEvents lblLedger As System.Windows.Forms.Label
    Friend WithEvents txtSeq As System.Windows.Forms.TextBox
    Friend WithEvents lblSeq As System.Windows.Forms.Label
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents txtID As System.Windows.Forms.TextBox
    Friend WithEvents lblID As System.Windows.Forms.Label
End Class
