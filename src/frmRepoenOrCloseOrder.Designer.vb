<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmRepoenOrCloseOrder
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
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.gbDocument = New System.Windows.Forms.GroupBox()
        Me.txtInvStatus = New System.Windows.Forms.TextBox()
        Me.lblInvStatus = New System.Windows.Forms.Label()
        Me.txtStatus = New System.Windows.Forms.TextBox()
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.gbItems = New System.Windows.Forms.GroupBox()
        Me.dgvItems = New System.Windows.Forms.DataGridView()
        Me.colItem = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colRIS = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDelQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatus = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colStatusName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComplete = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUpdate = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.rbIV = New System.Windows.Forms.RadioButton()
        Me.rbUI = New System.Windows.Forms.RadioButton()
        Me.rbPI = New System.Windows.Forms.RadioButton()
        Me.lblNewInvStatus = New System.Windows.Forms.Label()
        Me.gbDocument.SuspendLayout()
        Me.gbItems.SuspendLayout()
        CType(Me.dgvItems, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'gbDocument
        '
        Me.gbDocument.Controls.Add(Me.txtInvStatus)
        Me.gbDocument.Controls.Add(Me.lblInvStatus)
        Me.gbDocument.Controls.Add(Me.txtStatus)
        Me.gbDocument.Controls.Add(Me.lblStatus)
        Me.gbDocument.Location = New System.Drawing.Point(12, 50)
        Me.gbDocument.Name = "gbDocument"
        Me.gbDocument.Size = New System.Drawing.Size(450, 50)
        Me.gbDocument.TabIndex = 28
        Me.gbDocument.TabStop = False
        Me.gbDocument.Text = "Document details"
        '
        'txtInvStatus
        '
        Me.txtInvStatus.Location = New System.Drawing.Point(261, 17)
        Me.txtInvStatus.Name = "txtInvStatus"
        Me.txtInvStatus.ReadOnly = True
        Me.txtInvStatus.Size = New System.Drawing.Size(102, 20)
        Me.txtInvStatus.TabIndex = 1
        '
        'lblInvStatus
        '
        Me.lblInvStatus.AutoSize = True
        Me.lblInvStatus.Location = New System.Drawing.Point(180, 20)
        Me.lblInvStatus.Name = "lblInvStatus"
        Me.lblInvStatus.Size = New System.Drawing.Size(75, 13)
        Me.lblInvStatus.TabIndex = 0
        Me.lblInvStatus.Text = "Invoice Status"
        '
        'txtStatus
        '
        Me.txtStatus.Location = New System.Drawing.Point(49, 17)
        Me.txtStatus.Name = "txtStatus"
        Me.txtStatus.ReadOnly = True
        Me.txtStatus.Size = New System.Drawing.Size(102, 20)
        Me.txtStatus.TabIndex = 0
        '
        'lblStatus
        '
        Me.lblStatus.AutoSize = True
        Me.lblStatus.Location = New System.Drawing.Point(6, 20)
        Me.lblStatus.Name = "lblStatus"
        Me.lblStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblStatus.TabIndex = 0
        Me.lblStatus.Text = "Status"
        '
        'gbItems
        '
        Me.gbItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.gbItems.Controls.Add(Me.lblNewInvStatus)
        Me.gbItems.Controls.Add(Me.rbPI)
        Me.gbItems.Controls.Add(Me.rbUI)
        Me.gbItems.Controls.Add(Me.rbIV)
        Me.gbItems.Controls.Add(Me.dgvItems)
        Me.gbItems.Location = New System.Drawing.Point(12, 106)
        Me.gbItems.Name = "gbItems"
        Me.gbItems.Size = New System.Drawing.Size(450, 181)
        Me.gbItems.TabIndex = 27
        Me.gbItems.TabStop = False
        Me.gbItems.Text = "VAT details"
        '
        'dgvItems
        '
        Me.dgvItems.AllowUserToAddRows = False
        Me.dgvItems.AllowUserToDeleteRows = False
        Me.dgvItems.AllowUserToResizeRows = False
        Me.dgvItems.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvItems.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colItem, Me.colRIS, Me.colQty, Me.colDelQty, Me.colStatus, Me.colStatusName, Me.colComplete, Me.colUpdate})
        Me.dgvItems.Location = New System.Drawing.Point(6, 16)
        Me.dgvItems.Name = "dgvItems"
        Me.dgvItems.RowHeadersWidth = 12
        Me.dgvItems.Size = New System.Drawing.Size(434, 131)
        Me.dgvItems.TabIndex = 0
        '
        'colItem
        '
        Me.colItem.HeaderText = "Item"
        Me.colItem.Name = "colItem"
        Me.colItem.ReadOnly = True
        Me.colItem.Width = 120
        '
        'colRIS
        '
        Me.colRIS.HeaderText = "Seq"
        Me.colRIS.MaxInputLength = 20
        Me.colRIS.Name = "colRIS"
        Me.colRIS.ReadOnly = True
        Me.colRIS.Width = 30
        '
        'colQty
        '
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        Me.colQty.DefaultCellStyle = DataGridViewCellStyle3
        Me.colQty.HeaderText = "Qty"
        Me.colQty.MaxInputLength = 1
        Me.colQty.Name = "colQty"
        Me.colQty.ReadOnly = True
        Me.colQty.Width = 60
        '
        'colDelQty
        '
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleRight
        DataGridViewCellStyle4.NullValue = Nothing
        Me.colDelQty.DefaultCellStyle = DataGridViewCellStyle4
        Me.colDelQty.HeaderText = "Del Qty"
        Me.colDelQty.Name = "colDelQty"
        Me.colDelQty.ReadOnly = True
        Me.colDelQty.Width = 60
        '
        'colStatus
        '
        Me.colStatus.HeaderText = "Stat"
        Me.colStatus.Name = "colStatus"
        Me.colStatus.ReadOnly = True
        Me.colStatus.Width = 30
        '
        'colStatusName
        '
        DataGridViewCellStyle1.NullValue = Nothing
        Me.colStatusName.DefaultCellStyle = DataGridViewCellStyle1
        Me.colStatusName.HeaderText = "Status"
        Me.colStatusName.Name = "colStatusName"
        Me.colStatusName.ReadOnly = True
        Me.colStatusName.Width = 80
        '
        'colComplete
        '
        DataGridViewCellStyle2.NullValue = Nothing
        Me.colComplete.DefaultCellStyle = DataGridViewCellStyle2
        Me.colComplete.HeaderText = "Comp?"
        Me.colComplete.Name = "colComplete"
        Me.colComplete.ReadOnly = True
        Me.colComplete.Width = 80
        '
        'colUpdate
        '
        Me.colUpdate.FalseValue = "0"
        Me.colUpdate.HeaderText = "Upd?"
        Me.colUpdate.Name = "colUpdate"
        Me.colUpdate.TrueValue = "1"
        '
        'rbIV
        '
        Me.rbIV.AutoSize = True
        Me.rbIV.Location = New System.Drawing.Point(374, 153)
        Me.rbIV.Name = "rbIV"
        Me.rbIV.Size = New System.Drawing.Size(66, 17)
        Me.rbIV.TabIndex = 3
        Me.rbIV.TabStop = True
        Me.rbIV.Text = "Invoiced"
        Me.rbIV.UseVisualStyleBackColor = True
        '
        'rbUI
        '
        Me.rbUI.AutoSize = True
        Me.rbUI.Location = New System.Drawing.Point(183, 153)
        Me.rbUI.Name = "rbUI"
        Me.rbUI.Size = New System.Drawing.Size(79, 17)
        Me.rbUI.TabIndex = 1
        Me.rbUI.TabStop = True
        Me.rbUI.Text = "Uninvoiced"
        Me.rbUI.UseVisualStyleBackColor = True
        '
        'rbPI
        '
        Me.rbPI.AutoSize = True
        Me.rbPI.Location = New System.Drawing.Point(276, 153)
        Me.rbPI.Name = "rbPI"
        Me.rbPI.Size = New System.Drawing.Size(87, 17)
        Me.rbPI.TabIndex = 2
        Me.rbPI.TabStop = True
        Me.rbPI.Text = "Part invoiced"
        Me.rbPI.UseVisualStyleBackColor = True
        '
        'lblNewInvStatus
        '
        Me.lblNewInvStatus.AutoSize = True
        Me.lblNewInvStatus.Location = New System.Drawing.Point(6, 155)
        Me.lblNewInvStatus.Name = "lblNewInvStatus"
        Me.lblNewInvStatus.Size = New System.Drawing.Size(161, 13)
        Me.lblNewInvStatus.TabIndex = 2
        Me.lblNewInvStatus.Text = "Set closed lines to invoice status"
        '
        'frmRepoenOrCloseOrder
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 343)
        Me.Controls.Add(Me.gbDocument)
        Me.Controls.Add(Me.gbItems)
        Me.Name = "frmRepoenOrCloseOrder"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.gbItems, 0)
        Me.Controls.SetChildIndex(Me.gbDocument, 0)
        Me.gbDocument.ResumeLayout(False)
        Me.gbDocument.PerformLayout()
        Me.gbItems.ResumeLayout(False)
        Me.gbItems.PerformLayout()
        CType(Me.dgvItems, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbDocument As System.Windows.Forms.GroupBox
    Friend WithEvents txtStatus As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents gbItems As System.Windows.Forms.GroupBox
    Friend WithEvents dgvItems As System.Windows.Forms.DataGridView
    Friend WithEvents colItem As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colRIS As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDelQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatus As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colStatusName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComplete As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUpdate As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents txtInvStatus As System.Windows.Forms.TextBox
    Friend WithEvents lblInvStatus As System.Windows.Forms.Label
    Friend WithEvents lblNewInvStatus As System.Windows.Forms.Label
    Friend WithEvents rbPI As System.Windows.Forms.RadioButton
    Friend WithEvents rbUI As System.Windows.Forms.RadioButton
    Friend WithEvents rbIV As System.Windows.Forms.RadioButton
End Class
