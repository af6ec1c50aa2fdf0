<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmPeriods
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmPeriods))
        Me.gbYears = New System.Windows.Forms.GroupBox()
        Me.tvYears = New System.Windows.Forms.TreeView()
        Me.dgvPeriods = New System.Windows.Forms.DataGridView()
        Me.colPeriod = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colTitle = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colPeriodEnd = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colMnemonic = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.gbAddYear = New System.Windows.Forms.GroupBox()
        Me.lblYears = New System.Windows.Forms.Label()
        Me.nudAddYears = New System.Windows.Forms.NumericUpDown()
        Me.txtNewMnemonic = New System.Windows.Forms.TextBox()
        Me.txtNewYear = New System.Windows.Forms.TextBox()
        Me.lblNewMnemonic = New System.Windows.Forms.Label()
        Me.lblNewYear = New System.Windows.Forms.Label()
        Me.lblAddYears = New System.Windows.Forms.Label()
        Me.lblBaseOnYear = New System.Windows.Forms.Label()
        Me.btnAdd = New System.Windows.Forms.Button()
        Me.btnSave = New System.Windows.Forms.Button()
        Me.btnAddPeriod = New System.Windows.Forms.Button()
        Me.gbYears.SuspendLayout()
        CType(Me.dgvPeriods, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbAddYear.SuspendLayout()
        CType(Me.nudAddYears, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbYears
        '
        Me.gbYears.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.gbYears.Controls.Add(Me.tvYears)
        Me.gbYears.Location = New System.Drawing.Point(12, 50)
        Me.gbYears.Name = "gbYears"
        Me.gbYears.Size = New System.Drawing.Size(184, 393)
        Me.gbYears.TabIndex = 0
        Me.gbYears.TabStop = False
        Me.gbYears.Text = "Select year"
        '
        'tvYears
        '
        Me.tvYears.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvYears.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tvYears.ForeColor = System.Drawing.Color.FromArgb(CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer), CType(CType(32, Byte), Integer))
        Me.tvYears.Location = New System.Drawing.Point(6, 19)
        Me.tvYears.Name = "tvYears"
        Me.tvYears.Size = New System.Drawing.Size(168, 361)
        Me.tvYears.TabIndex = 0
        '
        'dgvPeriods
        '
        Me.dgvPeriods.AllowUserToAddRows = False
        Me.dgvPeriods.AllowUserToDeleteRows = False
        Me.dgvPeriods.AllowUserToResizeRows = False
        Me.dgvPeriods.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPeriods.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPeriods.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colPeriod, Me.colTitle, Me.colPeriodEnd, Me.colMnemonic})
        Me.dgvPeriods.Location = New System.Drawing.Point(202, 50)
        Me.dgvPeriods.Name = "dgvPeriods"
        Me.dgvPeriods.RowHeadersWidth = 12
        Me.dgvPeriods.Size = New System.Drawing.Size(400, 305)
        Me.dgvPeriods.TabIndex = 1
        '
        'colPeriod
        '
        Me.colPeriod.HeaderText = "Period"
        Me.colPeriod.Name = "colPeriod"
        '
        'colTitle
        '
        Me.colTitle.HeaderText = "Title"
        Me.colTitle.Name = "colTitle"
        '
        'colPeriodEnd
        '
        Me.colPeriodEnd.HeaderText = "Period End"
        Me.colPeriodEnd.Name = "colPeriodEnd"
        '
        'colMnemonic
        '
        Me.colMnemonic.HeaderText = "Mnemonic"
        Me.colMnemonic.Name = "colMnemonic"
        '
        'gbAddYear
        '
        Me.gbAddYear.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbAddYear.Controls.Add(Me.lblYears)
        Me.gbAddYear.Controls.Add(Me.nudAddYears)
        Me.gbAddYear.Controls.Add(Me.txtNewMnemonic)
        Me.gbAddYear.Controls.Add(Me.txtNewYear)
        Me.gbAddYear.Controls.Add(Me.lblNewMnemonic)
        Me.gbAddYear.Controls.Add(Me.lblNewYear)
        Me.gbAddYear.Controls.Add(Me.lblAddYears)
        Me.gbAddYear.Controls.Add(Me.lblBaseOnYear)
        Me.gbAddYear.Controls.Add(Me.btnAdd)
        Me.gbAddYear.Location = New System.Drawing.Point(202, 361)
        Me.gbAddYear.Name = "gbAddYear"
        Me.gbAddYear.Size = New System.Drawing.Size(335, 82)
        Me.gbAddYear.TabIndex = 2
        Me.gbAddYear.TabStop = False
        Me.gbAddYear.Text = "Add year"
        '
        'lblYears
        '
        Me.lblYears.AutoSize = True
        Me.lblYears.Location = New System.Drawing.Point(52, 58)
        Me.lblYears.Name = "lblYears"
        Me.lblYears.Size = New System.Drawing.Size(38, 13)
        Me.lblYears.TabIndex = 4
        Me.lblYears.Text = "year(s)"
        '
        'nudAddYears
        '
        Me.nudAddYears.Location = New System.Drawing.Point(9, 56)
        Me.nudAddYears.Maximum = New Decimal(New Integer() {9, 0, 0, 0})
        Me.nudAddYears.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudAddYears.Name = "nudAddYears"
        Me.nudAddYears.Size = New System.Drawing.Size(37, 20)
        Me.nudAddYears.TabIndex = 1
        Me.nudAddYears.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtNewMnemonic
        '
        Me.txtNewMnemonic.Location = New System.Drawing.Point(269, 50)
        Me.txtNewMnemonic.MaxLength = 2
        Me.txtNewMnemonic.Name = "txtNewMnemonic"
        Me.txtNewMnemonic.Size = New System.Drawing.Size(53, 20)
        Me.txtNewMnemonic.TabIndex = 2
        '
        'txtNewYear
        '
        Me.txtNewYear.Location = New System.Drawing.Point(213, 17)
        Me.txtNewYear.MaxLength = 9
        Me.txtNewYear.Name = "txtNewYear"
        Me.txtNewYear.Size = New System.Drawing.Size(53, 20)
        Me.txtNewYear.TabIndex = 0
        '
        'lblNewMnemonic
        '
        Me.lblNewMnemonic.AutoSize = True
        Me.lblNewMnemonic.Location = New System.Drawing.Point(135, 53)
        Me.lblNewMnemonic.Name = "lblNewMnemonic"
        Me.lblNewMnemonic.Size = New System.Drawing.Size(128, 13)
        Me.lblNewMnemonic.TabIndex = 1
        Me.lblNewMnemonic.Text = "Use new mnemonic prefix"
        '
        'lblNewYear
        '
        Me.lblNewYear.AutoSize = True
        Me.lblNewYear.Location = New System.Drawing.Point(155, 20)
        Me.lblNewYear.Name = "lblNewYear"
        Me.lblNewYear.Size = New System.Drawing.Size(52, 13)
        Me.lblNewYear.TabIndex = 1
        Me.lblNewYear.Text = "New year"
        '
        'lblAddYears
        '
        Me.lblAddYears.AutoSize = True
        Me.lblAddYears.Location = New System.Drawing.Point(6, 41)
        Me.lblAddYears.Name = "lblAddYears"
        Me.lblAddYears.Size = New System.Drawing.Size(91, 13)
        Me.lblAddYears.TabIndex = 1
        Me.lblAddYears.Text = "Increase dates by"
        '
        'lblBaseOnYear
        '
        Me.lblBaseOnYear.AutoSize = True
        Me.lblBaseOnYear.Location = New System.Drawing.Point(6, 20)
        Me.lblBaseOnYear.Name = "lblBaseOnYear"
        Me.lblBaseOnYear.Size = New System.Drawing.Size(80, 13)
        Me.lblBaseOnYear.TabIndex = 1
        Me.lblBaseOnYear.Text = "Copy from year:"
        '
        'btnAdd
        '
        Me.btnAdd.Location = New System.Drawing.Point(283, 15)
        Me.btnAdd.Name = "btnAdd"
        Me.btnAdd.Size = New System.Drawing.Size(39, 23)
        Me.btnAdd.TabIndex = 3
        Me.btnAdd.Text = "Add"
        Me.btnAdd.UseVisualStyleBackColor = True
        '
        'btnSave
        '
        Me.btnSave.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnSave.Location = New System.Drawing.Point(541, 420)
        Me.btnSave.Name = "btnSave"
        Me.btnSave.Size = New System.Drawing.Size(59, 23)
        Me.btnSave.TabIndex = 4
        Me.btnSave.Text = "Update"
        Me.btnSave.UseVisualStyleBackColor = True
        '
        'btnAddPeriod
        '
        Me.btnAddPeriod.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnAddPeriod.Location = New System.Drawing.Point(540, 361)
        Me.btnAddPeriod.Name = "btnAddPeriod"
        Me.btnAddPeriod.Size = New System.Drawing.Size(59, 39)
        Me.btnAddPeriod.TabIndex = 3
        Me.btnAddPeriod.Text = "Add period"
        Me.btnAddPeriod.UseVisualStyleBackColor = True
        '
        'frmPeriods
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(612, 503)
        Me.Controls.Add(Me.btnAddPeriod)
        Me.Controls.Add(Me.btnSave)
        Me.Controls.Add(Me.gbAddYear)
        Me.Controls.Add(Me.dgvPeriods)
        Me.Controls.Add(Me.gbYears)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmPeriods"
        Me.Text = ""
        Me.WebHelpURL = ""
        Me.Controls.SetChildIndex(Me.gbYears, 0)
        Me.Controls.SetChildIndex(Me.dgvPeriods, 0)
        Me.Controls.SetChildIndex(Me.gbAddYear, 0)
        Me.Controls.SetChildIndex(Me.btnSave, 0)
        Me.Controls.SetChildIndex(Me.btnAddPeriod, 0)
        Me.gbYears.ResumeLayout(False)
        CType(Me.dgvPeriods, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbAddYear.ResumeLayout(False)
        Me.gbAddYear.PerformLayout()
        CType(Me.nudAddYears, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents gbYears As System.Windows.Forms.GroupBox
    Friend WithEvents tvYears As System.Windows.Forms.TreeView
    Friend WithEvents dgvPeriods As System.Windows.Forms.DataGridView
    Friend WithEvents colPeriod As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colTitle As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colPeriodEnd As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colMnemonic As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents gbAddYear As System.Windows.Forms.GroupBox
    Friend WithEvents txtNewMnemonic As System.Windows.Forms.TextBox
    Friend WithEvents txtNewYear As System.Windows.Forms.TextBox
    Friend WithEvents lblNewMnemonic As System.Windows.Forms.Label
    Friend WithEvents lblNewYear As System.Windows.Forms.Label
    Friend WithEvents lblBaseOnYear As System.Windows.Forms.Label
    Friend WithEvents btnAdd As System.Windows.Forms.Button
    Friend WithEvents btnSave As System.Windows.Forms.Button
    Friend WithEvents nudAddYears As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblAddYears As System.Windows.Forms.Label
    Friend WithEvents lblYears As System.Windows.Forms.Label
    Friend WithEvents btnAddPeriod As System.Windows.Forms.Button
End Class
