<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchItems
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
        Me.colItemID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.gbCriteria = New System.Windows.Forms.GroupBox()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.chkIncInactive = New System.Windows.Forms.CheckBox()
        Me.txtCriterion = New System.Windows.Forms.TextBox()
        Me.rbDesc = New System.Windows.Forms.RadioButton()
        Me.rbItem = New System.Windows.Forms.RadioButton()
        Me.gbCriteria.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwSearch
        '
        Me.lvwSearch.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.lvwSearch.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colItemID, Me.colDescription})
        Me.lvwSearch.FullRowSelect = True
        Me.lvwSearch.Location = New System.Drawing.Point(12, 99)
        Me.lvwSearch.MultiSelect = False
        Me.lvwSearch.Name = "lvwSearch"
        Me.lvwSearch.ShowGroups = False
        Me.lvwSearch.Size = New System.Drawing.Size(450, 293)
        Me.lvwSearch.TabIndex = 1
        Me.lvwSearch.UseCompatibleStateImageBehavior = False
        Me.lvwSearch.View = System.Windows.Forms.View.Details
        '
        'colItemID
        '
        Me.colItemID.Text = "Item ID"
        Me.colItemID.Width = 143
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 279
        '
        'gbCriteria
        '
        Me.gbCriteria.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbCriteria.Controls.Add(Me.btnSearch)
        Me.gbCriteria.Controls.Add(Me.chkIncInactive)
        Me.gbCriteria.Controls.Add(Me.txtCriterion)
        Me.gbCriteria.Controls.Add(Me.rbDesc)
        Me.gbCriteria.Controls.Add(Me.rbItem)
        Me.gbCriteria.Location = New System.Drawing.Point(10, 12)
        Me.gbCriteria.Name = "gbCriteria"
        Me.gbCriteria.Size = New System.Drawing.Size(452, 81)
        Me.gbCriteria.TabIndex = 0
        Me.gbCriteria.TabStop = False
        Me.gbCriteria.Text = "Search for..."
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(367, 52)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 4
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'chkIncInactive
        '
        Me.chkIncInactive.AutoSize = True
        Me.chkIncInactive.Location = New System.Drawing.Point(6, 46)
        Me.chkIncInactive.Name = "chkIncInactive"
        Me.chkIncInactive.Size = New System.Drawing.Size(139, 17)
        Me.chkIncInactive.TabIndex = 3
        Me.chkIncInactive.Text = "Include withdrawn items"
        Me.chkIncInactive.UseVisualStyleBackColor = True
        '
        'txtCriterion
        '
        Me.txtCriterion.Location = New System.Drawing.Point(212, 19)
        Me.txtCriterion.Name = "txtCriterion"
        Me.txtCriterion.Size = New System.Drawing.Size(230, 20)
        Me.txtCriterion.TabIndex = 0
        '
        'rbDesc
        '
        Me.rbDesc.AutoSize = True
        Me.rbDesc.Location = New System.Drawing.Point(85, 20)
        Me.rbDesc.Name = "rbDesc"
        Me.rbDesc.Size = New System.Drawing.Size(121, 17)
        Me.rbDesc.TabIndex = 2
        Me.rbDesc.TabStop = True
        Me.rbDesc.Text = "Description contains"
        Me.rbDesc.UseVisualStyleBackColor = True
        '
        'rbItem
        '
        Me.rbItem.AutoSize = True
        Me.rbItem.Location = New System.Drawing.Point(6, 20)
        Me.rbItem.Name = "rbItem"
        Me.rbItem.Size = New System.Drawing.Size(73, 17)
        Me.rbItem.TabIndex = 1
        Me.rbItem.TabStop = True
        Me.rbItem.Text = "Item starts"
        Me.rbItem.UseVisualStyleBackColor = True
        '
        'frmSearchItems
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 452)
        Me.Controls.Add(Me.gbCriteria)
        Me.Controls.Add(Me.lvwSearch)
        Me.Name = "frmSearchItems"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.lvwSearch, 0)
        Me.Controls.SetChildIndex(Me.gbCriteria, 0)
        Me.gbCriteria.ResumeLayout(False)
        Me.gbCriteria.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwSearch As System.Windows.Forms.ListView
    Friend WithEvents colItemID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbCriteria As System.Windows.Forms.GroupBox
    Friend WithEvents txtCriterion As System.Windows.Forms.TextBox
    Friend WithEvents rbDesc As System.Windows.Forms.RadioButton
    Friend WithEvents rbItem As System.Windows.Forms.RadioButton
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents chkIncInactive As System.Windows.Forms.CheckBox
End Class
