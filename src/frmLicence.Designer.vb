<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> Partial Class frmLicence
    Inherits FenbeNix.Net.frmMasterDialog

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
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicence))
        Me.dbLicence = New System.Windows.Forms.GroupBox()
        Me.lblEnvironment = New System.Windows.Forms.Label()
        Me.txtEnvironment = New System.Windows.Forms.TextBox()
        Me.lblExpiryComment = New System.Windows.Forms.Label()
        Me.lblNumberOfUsers = New System.Windows.Forms.Label()
        Me.txtNumberOfUsers = New System.Windows.Forms.TextBox()
        Me.btnGenerate = New System.Windows.Forms.Button()
        Me.lblLicenceExpiryDate = New System.Windows.Forms.Label()
        Me.lblLicenceKey = New System.Windows.Forms.Label()
        Me.lblLicenceName = New System.Windows.Forms.Label()
        Me.txtLicenceName = New System.Windows.Forms.TextBox()
        Me.txtLicenceExpiryDate = New System.Windows.Forms.TextBox()
        Me.txtLicenceKey = New System.Windows.Forms.TextBox()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.dbLicence.SuspendLayout()
        Me.SuspendLayout()
        '
        'dbLicence
        '
        Me.dbLicence.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dbLicence.Controls.Add(Me.lblEnvironment)
        Me.dbLicence.Controls.Add(Me.txtEnvironment)
        Me.dbLicence.Controls.Add(Me.lblExpiryComment)
        Me.dbLicence.Controls.Add(Me.lblNumberOfUsers)
        Me.dbLicence.Controls.Add(Me.txtNumberOfUsers)
        Me.dbLicence.Controls.Add(Me.btnGenerate)
        Me.dbLicence.Controls.Add(Me.lblLicenceExpiryDate)
        Me.dbLicence.Controls.Add(Me.lblLicenceKey)
        Me.dbLicence.Controls.Add(Me.lblLicenceName)
        Me.dbLicence.Controls.Add(Me.txtLicenceName)
        Me.dbLicence.Controls.Add(Me.txtLicenceExpiryDate)
        Me.dbLicence.Controls.Add(Me.txtLicenceKey)
        Me.dbLicence.Controls.Add(Me.btnApply)
        Me.dbLicence.Location = New System.Drawing.Point(12, 50)
        Me.dbLicence.Name = "dbLicence"
        Me.dbLicence.Size = New System.Drawing.Size(450, 211)
        Me.dbLicence.TabIndex = 0
        Me.dbLicence.TabStop = False
        Me.dbLicence.Text = "LIcence Details"
        '
        'lblEnvironment
        '
        Me.lblEnvironment.AutoSize = True
        Me.lblEnvironment.Location = New System.Drawing.Point(17, 152)
        Me.lblEnvironment.Name = "lblEnvironment"
        Me.lblEnvironment.Size = New System.Drawing.Size(67, 13)
        Me.lblEnvironment.TabIndex = 12
        Me.lblEnvironment.Text = "PC or Server"
        '
        'txtEnvironment
        '
        Me.txtEnvironment.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtEnvironment.Location = New System.Drawing.Point(117, 149)
        Me.txtEnvironment.Name = "txtEnvironment"
        Me.txtEnvironment.Size = New System.Drawing.Size(184, 20)
        Me.txtEnvironment.TabIndex = 4
        '
        'lblExpiryComment
        '
        Me.lblExpiryComment.AutoSize = True
        Me.lblExpiryComment.Location = New System.Drawing.Point(223, 120)
        Me.lblExpiryComment.Name = "lblExpiryComment"
        Me.lblExpiryComment.Size = New System.Drawing.Size(56, 13)
        Me.lblExpiryComment.TabIndex = 10
        Me.lblExpiryComment.Text = "Comments"
        '
        'lblNumberOfUsers
        '
        Me.lblNumberOfUsers.AutoSize = True
        Me.lblNumberOfUsers.Location = New System.Drawing.Point(17, 89)
        Me.lblNumberOfUsers.Name = "lblNumberOfUsers"
        Me.lblNumberOfUsers.Size = New System.Drawing.Size(88, 13)
        Me.lblNumberOfUsers.TabIndex = 9
        Me.lblNumberOfUsers.Text = "Number Of Users"
        '
        'txtNumberOfUsers
        '
        Me.txtNumberOfUsers.Location = New System.Drawing.Point(117, 86)
        Me.txtNumberOfUsers.Name = "txtNumberOfUsers"
        Me.txtNumberOfUsers.Size = New System.Drawing.Size(58, 20)
        Me.txtNumberOfUsers.TabIndex = 2
        '
        'btnGenerate
        '
        Me.btnGenerate.Location = New System.Drawing.Point(288, 182)
        Me.btnGenerate.Name = "btnGenerate"
        Me.btnGenerate.Size = New System.Drawing.Size(75, 23)
        Me.btnGenerate.TabIndex = 5
        Me.btnGenerate.Text = "Generate"
        Me.btnGenerate.UseVisualStyleBackColor = True
        '
        'lblLicenceExpiryDate
        '
        Me.lblLicenceExpiryDate.AutoSize = True
        Me.lblLicenceExpiryDate.Location = New System.Drawing.Point(17, 120)
        Me.lblLicenceExpiryDate.Name = "lblLicenceExpiryDate"
        Me.lblLicenceExpiryDate.Size = New System.Drawing.Size(61, 13)
        Me.lblLicenceExpiryDate.TabIndex = 6
        Me.lblLicenceExpiryDate.Text = "Expiry Date"
        '
        'lblLicenceKey
        '
        Me.lblLicenceKey.AutoSize = True
        Me.lblLicenceKey.Location = New System.Drawing.Point(17, 58)
        Me.lblLicenceKey.Name = "lblLicenceKey"
        Me.lblLicenceKey.Size = New System.Drawing.Size(66, 13)
        Me.lblLicenceKey.TabIndex = 5
        Me.lblLicenceKey.Text = "Licence Key"
        '
        'lblLicenceName
        '
        Me.lblLicenceName.AutoSize = True
        Me.lblLicenceName.Location = New System.Drawing.Point(17, 27)
        Me.lblLicenceName.Name = "lblLicenceName"
        Me.lblLicenceName.Size = New System.Drawing.Size(76, 13)
        Me.lblLicenceName.TabIndex = 4
        Me.lblLicenceName.Text = "Licence Name"
        '
        'txtLicenceName
        '
        Me.txtLicenceName.Location = New System.Drawing.Point(117, 24)
        Me.txtLicenceName.Name = "txtLicenceName"
        Me.txtLicenceName.Size = New System.Drawing.Size(184, 20)
        Me.txtLicenceName.TabIndex = 0
        '
        'txtLicenceExpiryDate
        '
        Me.txtLicenceExpiryDate.Location = New System.Drawing.Point(117, 117)
        Me.txtLicenceExpiryDate.Name = "txtLicenceExpiryDate"
        Me.txtLicenceExpiryDate.Size = New System.Drawing.Size(100, 20)
        Me.txtLicenceExpiryDate.TabIndex = 3
        '
        'txtLicenceKey
        '
        Me.txtLicenceKey.Location = New System.Drawing.Point(117, 55)
        Me.txtLicenceKey.Name = "txtLicenceKey"
        Me.txtLicenceKey.Size = New System.Drawing.Size(327, 20)
        Me.txtLicenceKey.TabIndex = 1
        '
        'btnApply
        '
        Me.btnApply.Location = New System.Drawing.Point(369, 182)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(75, 23)
        Me.btnApply.TabIndex = 6
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'frmLicence
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 328)
        Me.Controls.Add(Me.dbLicence)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLicence"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.dbLicence, 0)
        Me.dbLicence.ResumeLayout(False)
        Me.dbLicence.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dbLicence As System.Windows.Forms.GroupBox
    Friend WithEvents lblLicenceExpiryDate As System.Windows.Forms.Label
    Friend WithEvents lblLicenceKey As System.Windows.Forms.Label
    Friend WithEvents lblLicenceName As System.Windows.Forms.Label
    Friend WithEvents txtLicenceName As System.Windows.Forms.TextBox
    Friend WithEvents txtLicenceExpiryDate As System.Windows.Forms.TextBox
    Friend WithEvents txtLicenceKey As System.Windows.Forms.TextBox
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents btnGenerate As System.Windows.Forms.Button
    Friend WithEvents lblNumberOfUsers As System.Windows.Forms.Label
    Friend WithEvents txtNumberOfUsers As System.Windows.Forms.TextBox
    Friend WithEvents lblExpiryComment As System.Windows.Forms.Label
    Friend WithEvents lblEnvironment As Label
    Friend WithEvents txtEnvironment As TextBox
End Class
