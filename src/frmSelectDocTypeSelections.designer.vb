<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectDocTypeSelections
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
        Me.lvwSearch = New System.Windows.Forms.ListView()
        Me.colID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colCode = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbSearch = New System.Windows.Forms.GroupBox()
        Me.chkDebits = New System.Windows.Forms.CheckBox()
        Me.chkCredits = New System.Windows.Forms.CheckBox()
        Me.chkInvoices = New System.Windows.Forms.CheckBox()
        Me.chkOrders = New System.Windows.Forms.CheckBox()
        Me.chkReturns = New System.Windows.Forms.CheckBox()
        Me.chkGoods = New System.Windows.Forms.CheckBox()
        Me.gbSearch.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwSearch
        '
        Me.lvwSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvwSearch.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.lvwSearch.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colID, Me.colCode, Me.colDescription})
        Me.lvwSearch.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lvwSearch.FullRowSelect = True
        Me.lvwSearch.HideSelection = False
        Me.lvwSearch.Location = New System.Drawing.Point(12, 134)
        Me.lvwSearch.MultiSelect = False
        Me.lvwSearch.Name = "lvwSearch"
        Me.lvwSearch.ShowGroups = False
        Me.lvwSearch.Size = New System.Drawing.Size(593, 315)
        Me.lvwSearch.TabIndex = 1
        Me.lvwSearch.UseCompatibleStateImageBehavior = False
        Me.lvwSearch.View = System.Windows.Forms.View.Details
        '
        'colID
        '
        Me.colID.Text = "ID"
        Me.colID.Width = 85
        '
        'colCode
        '
        Me.colCode.Text = "Code"
        Me.colCode.Width = 205
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 280
        '
        'gbSearch
        '
        Me.gbSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSearch.Controls.Add(Me.chkDebits)
        Me.gbSearch.Controls.Add(Me.chkCredits)
        Me.gbSearch.Controls.Add(Me.chkInvoices)
        Me.gbSearch.Controls.Add(Me.chkOrders)
        Me.gbSearch.Controls.Add(Me.chkReturns)
        Me.gbSearch.Controls.Add(Me.chkGoods)
        Me.gbSearch.Location = New System.Drawing.Point(12, 50)
        Me.gbSearch.Name = "gbSearch"
        Me.gbSearch.Size = New System.Drawing.Size(595, 78)
        Me.gbSearch.TabIndex = 0
        Me.gbSearch.TabStop = False
        Me.gbSearch.Text = "Search"
        '
        'chkDebits
        '
        Me.chkDebits.AutoSize = True
        Me.chkDebits.Location = New System.Drawing.Point(306, 43)
        Me.chkDebits.Name = "chkDebits"
        Me.chkDebits.Size = New System.Drawing.Size(56, 17)
        Me.chkDebits.TabIndex = 5
        Me.chkDebits.Text = "Debits"
        Me.chkDebits.UseVisualStyleBackColor = True
        '
        'chkCredits
        '
        Me.chkCredits.AutoSize = True
        Me.chkCredits.Location = New System.Drawing.Point(306, 20)
        Me.chkCredits.Name = "chkCredits"
        Me.chkCredits.Size = New System.Drawing.Size(58, 17)
        Me.chkCredits.TabIndex = 4
        Me.chkCredits.Text = "Credits"
        Me.chkCredits.UseVisualStyleBackColor = True
        '
        'chkInvoices
        '
        Me.chkInvoices.AutoSize = True
        Me.chkInvoices.Location = New System.Drawing.Point(154, 43)
        Me.chkInvoices.Name = "chkInvoices"
        Me.chkInvoices.Size = New System.Drawing.Size(66, 17)
        Me.chkInvoices.TabIndex = 3
        Me.chkInvoices.Text = "Invoices"
        Me.chkInvoices.UseVisualStyleBackColor = True
        '
        'chkOrders
        '
        Me.chkOrders.AutoSize = True
        Me.chkOrders.Location = New System.Drawing.Point(154, 20)
        Me.chkOrders.Name = "chkOrders"
        Me.chkOrders.Size = New System.Drawing.Size(57, 17)
        Me.chkOrders.TabIndex = 2
        Me.chkOrders.Text = "Orders"
        Me.chkOrders.UseVisualStyleBackColor = True
        '
        'chkReturns
        '
        Me.chkReturns.AutoSize = True
        Me.chkReturns.Location = New System.Drawing.Point(12, 43)
        Me.chkReturns.Name = "chkReturns"
        Me.chkReturns.Size = New System.Drawing.Size(63, 17)
        Me.chkReturns.TabIndex = 1
        Me.chkReturns.Text = "Returns"
        Me.chkReturns.UseVisualStyleBackColor = True
        '
        'chkGoods
        '
        Me.chkGoods.AutoSize = True
        Me.chkGoods.Location = New System.Drawing.Point(12, 20)
        Me.chkGoods.Name = "chkGoods"
        Me.chkGoods.Size = New System.Drawing.Size(57, 17)
        Me.chkGoods.TabIndex = 0
        Me.chkGoods.Text = "Goods"
        Me.chkGoods.UseVisualStyleBackColor = True
        '
        'frmSelectDocTypeSelections
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(617, 508)
        Me.Controls.Add(Me.gbSearch)
        Me.Controls.Add(Me.lvwSearch)
        Me.Name = "frmSelectDocTypeSelections"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.lvwSearch, 0)
        Me.Controls.SetChildIndex(Me.gbSearch, 0)
        Me.gbSearch.ResumeLayout(False)
        Me.gbSearch.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwSearch As System.Windows.Forms.ListView
    Friend WithEvents colCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colID As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbSearch As System.Windows.Forms.GroupBox
    Friend WithEvents chkDebits As System.Windows.Forms.CheckBox
    Friend WithEvents chkCredits As System.Windows.Forms.CheckBox
    Friend WithEvents chkInvoices As System.Windows.Forms.CheckBox
    Friend WithEvents chkOrders As System.Windows.Forms.CheckBox
    Friend WithEvents chkReturns As System.Windows.Forms.CheckBox
    Friend WithEvents chkGoods As System.Windows.Forms.CheckBox
End Class
