<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCurrentUsers
    Inherits Net.frmMasterWorkForm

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
    Me.components = New System.ComponentModel.Container
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCurrentUsers))
    Me.dgvUsers = New System.Windows.Forms.DataGridView
    Me.colUserID = New System.Windows.Forms.DataGridViewTextBoxColumn
    Me.colApplication = New System.Windows.Forms.DataGridViewTextBoxColumn
    Me.colDateTime = New System.Windows.Forms.DataGridViewTextBoxColumn
    Me.colComputer = New System.Windows.Forms.DataGridViewTextBoxColumn
    Me.colVersion = New System.Windows.Forms.DataGridViewTextBoxColumn
    Me.cmsUsers = New System.Windows.Forms.ContextMenuStrip(Me.components)
    Me.ClearLogonToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem
    Me.gbOptions = New System.Windows.Forms.GroupBox
    Me.rbServer = New System.Windows.Forms.RadioButton
    Me.rbTaltavel = New System.Windows.Forms.RadioButton
    CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.cmsUsers.SuspendLayout()
    Me.gbOptions.SuspendLayout()
    Me.SuspendLayout()
    '
    'dgvUsers
    '
    Me.dgvUsers.AllowUserToAddRows = False
    Me.dgvUsers.AllowUserToDeleteRows = False
    Me.dgvUsers.AllowUserToResizeRows = False
    Me.dgvUsers.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                Or System.Windows.Forms.AnchorStyles.Left) _
                Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
    Me.dgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
    Me.dgvUsers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colUserID, Me.colApplication, Me.colDateTime, Me.colComputer, Me.colVersion})
    Me.dgvUsers.ContextMenuStrip = Me.cmsUsers
    Me.dgvUsers.Location = New System.Drawing.Point(12, 105)
    Me.dgvUsers.Name = "dgvUsers"
    Me.dgvUsers.Size = New System.Drawing.Size(548, 430)
    Me.dgvUsers.TabIndex = 1
    '
    'colUserID
    '
    Me.colUserID.HeaderText = "User"
    Me.colUserID.Name = "colUserID"
    Me.colUserID.ReadOnly = True
    '
    'colApplication
    '
    Me.colApplication.HeaderText = "Application"
    Me.colApplication.Name = "colApplication"
    Me.colApplication.ReadOnly = True
    Me.colApplication.Width = 200
    '
    'colDateTime
    '
    Me.colDateTime.HeaderText = "Date and Time"
    Me.colDateTime.Name = "colDateTime"
    Me.colDateTime.ReadOnly = True
    Me.colDateTime.Width = 200
    '
    'colComputer
    '
    Me.colComputer.HeaderText = "Computer"
    Me.colComputer.Name = "colComputer"
    Me.colComputer.ReadOnly = True
    Me.colComputer.Width = 150
    '
    'colVersion
    '
    Me.colVersion.HeaderText = "Version"
    Me.colVersion.Name = "colVersion"
    Me.colVersion.ReadOnly = True
    Me.colVersion.Width = 150
    '
    'cmsUsers
    '
    Me.cmsUsers.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ClearLogonToolStripMenuItem})
    Me.cmsUsers.Name = "cmsUsers"
    Me.cmsUsers.Size = New System.Drawing.Size(139, 26)
    '
    'ClearLogonToolStripMenuItem
    '
    Me.ClearLogonToolStripMenuItem.Image = Global.FenbeNix.Common.My.Resources.Resources.user_delete16
    Me.ClearLogonToolStripMenuItem.Name = "ClearLogonToolStripMenuItem"
    Me.ClearLogonToolStripMenuItem.Size = New System.Drawing.Size(138, 22)
    Me.ClearLogonToolStripMenuItem.Text = "Clear Logon"
    '
    'gbOptions
    '
    Me.gbOptions.Controls.Add(Me.rbServer)
    Me.gbOptions.Controls.Add(Me.rbTaltavel)
    Me.gbOptions.Location = New System.Drawing.Point(12, 50)
    Me.gbOptions.Name = "gbOptions"
    Me.gbOptions.Size = New System.Drawing.Size(548, 49)
    Me.gbOptions.TabIndex = 0
    Me.gbOptions.TabStop = False
    Me.gbOptions.Text = "Options"
    '
    'rbServer
    '
    Me.rbServer.AutoSize = True
    Me.rbServer.Location = New System.Drawing.Point(170, 20)
    Me.rbServer.Name = "rbServer"
    Me.rbServer.Size = New System.Drawing.Size(189, 17)
    Me.rbServer.TabIndex = 1
    Me.rbServer.TabStop = True
    Me.rbServer.Text = "All server logons (for this database)"
    Me.rbServer.UseVisualStyleBackColor = True
    '
    'rbTaltavel
    '
    Me.rbTaltavel.AutoSize = True
    Me.rbTaltavel.Location = New System.Drawing.Point(19, 20)
    Me.rbTaltavel.Name = "rbTaltavel"
    Me.rbTaltavel.Size = New System.Drawing.Size(145, 17)
    Me.rbTaltavel.TabIndex = 0
    Me.rbTaltavel.TabStop = True
    Me.rbTaltavel.Text = "Logged on Taltavel users"
    Me.rbTaltavel.UseVisualStyleBackColor = True
    '
    'frmCurrentUsers
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.ClientSize = New System.Drawing.Size(572, 595)
    Me.Controls.Add(Me.gbOptions)
    Me.Controls.Add(Me.dgvUsers)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "frmCurrentUsers"
    Me.ShowInTaskbar = False
    Me.Text = ""
    Me.WebHelpURL = ""
    Me.Controls.SetChildIndex(Me.dgvUsers, 0)
    Me.Controls.SetChildIndex(Me.gbOptions, 0)
    CType(Me.dgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
    Me.cmsUsers.ResumeLayout(False)
    Me.gbOptions.ResumeLayout(False)
    Me.gbOptions.PerformLayout()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents dgvUsers As System.Windows.Forms.DataGridView
  Friend WithEvents cmsUsers As System.Windows.Forms.ContextMenuStrip
  Friend WithEvents ClearLogonToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
  Friend WithEvents colUserID As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents colApplication As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents colDateTime As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents colComputer As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents colVersion As System.Windows.Forms.DataGridViewTextBoxColumn
  Friend WithEvents gbOptions As System.Windows.Forms.GroupBox
  Friend WithEvents rbServer As System.Windows.Forms.RadioButton
  Friend WithEvents rbTaltavel As System.Windows.Forms.RadioButton
End Class
