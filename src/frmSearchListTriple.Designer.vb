<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchListTriple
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
        Me.gbSearchMethod = New System.Windows.Forms.GroupBox()
        Me.rbContains = New System.Windows.Forms.RadioButton()
        Me.rbStarts = New System.Windows.Forms.RadioButton()
        Me.btnSearch = New System.Windows.Forms.Button()
        Me.gbSearch = New System.Windows.Forms.GroupBox()
        Me.lblSearchFor = New System.Windows.Forms.Label()
        Me.rbDescription = New System.Windows.Forms.RadioButton()
        Me.rbCode = New System.Windows.Forms.RadioButton()
        Me.txtSearch = New System.Windows.Forms.TextBox()
        Me.btnFilter = New System.Windows.Forms.Button()
        Me.gbSearchMethod.SuspendLayout()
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
        Me.lvwSearch.Location = New System.Drawing.Point(12, 111)
        Me.lvwSearch.MultiSelect = False
        Me.lvwSearch.Name = "lvwSearch"
        Me.lvwSearch.ShowGroups = False
        Me.lvwSearch.Size = New System.Drawing.Size(450, 309)
        Me.lvwSearch.TabIndex = 2
        Me.lvwSearch.UseCompatibleStateImageBehavior = False
        Me.lvwSearch.View = System.Windows.Forms.View.Details
        '
        'colID
        '
        Me.colID.Text = "ID"
        Me.colID.Width = 40
        '
        'colCode
        '
        Me.colCode.Text = "Code"
        Me.colCode.Width = 120
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 280
        '
        'gbSearchMethod
        '
        Me.gbSearchMethod.Controls.Add(Me.rbContains)
        Me.gbSearchMethod.Controls.Add(Me.rbStarts)
        Me.gbSearchMethod.Controls.Add(Me.btnSearch)
        Me.gbSearchMethod.Location = New System.Drawing.Point(286, 6)
        Me.gbSearchMethod.Name = "gbSearchMethod"
        Me.gbSearchMethod.Size = New System.Drawing.Size(176, 99)
        Me.gbSearchMethod.TabIndex = 1
        Me.gbSearchMethod.TabStop = False
        Me.gbSearchMethod.Text = "Search method"
        '
        'rbContains
        '
        Me.rbContains.AutoSize = True
        Me.rbContains.Location = New System.Drawing.Point(89, 20)
        Me.rbContains.Name = "rbContains"
        Me.rbContains.Size = New System.Drawing.Size(66, 17)
        Me.rbContains.TabIndex = 1
        Me.rbContains.TabStop = True
        Me.rbContains.Text = "Contains"
        Me.rbContains.UseVisualStyleBackColor = True
        '
        'rbStarts
        '
        Me.rbStarts.AutoSize = True
        Me.rbStarts.Location = New System.Drawing.Point(9, 20)
        Me.rbStarts.Name = "rbStarts"
        Me.rbStarts.Size = New System.Drawing.Size(74, 17)
        Me.rbStarts.TabIndex = 0
        Me.rbStarts.TabStop = True
        Me.rbStarts.Text = "Starts with"
        Me.rbStarts.UseVisualStyleBackColor = True
        '
        'btnSearch
        '
        Me.btnSearch.Location = New System.Drawing.Point(80, 66)
        Me.btnSearch.Name = "btnSearch"
        Me.btnSearch.Size = New System.Drawing.Size(75, 23)
        Me.btnSearch.TabIndex = 2
        Me.btnSearch.Text = "Search"
        Me.btnSearch.UseVisualStyleBackColor = True
        '
        'gbSearch
        '
        Me.gbSearch.Controls.Add(Me.btnFilter)
        Me.gbSearch.Controls.Add(Me.lblSearchFor)
        Me.gbSearch.Controls.Add(Me.rbDescription)
        Me.gbSearch.Controls.Add(Me.rbCode)
        Me.gbSearch.Controls.Add(Me.txtSearch)
        Me.gbSearch.Location = New System.Drawing.Point(10, 6)
        Me.gbSearch.Name = "gbSearch"
        Me.gbSearch.Size = New System.Drawing.Size(270, 99)
        Me.gbSearch.TabIndex = 0
        Me.gbSearch.TabStop = False
        Me.gbSearch.Text = "Search"
        '
        'lblSearchFor
        '
        Me.lblSearchFor.AutoSize = True
        Me.lblSearchFor.Location = New System.Drawing.Point(9, 20)
        Me.lblSearchFor.Name = "lblSearchFor"
        Me.lblSearchFor.Size = New System.Drawing.Size(109, 13)
        Me.lblSearchFor.TabIndex = 5
        Me.lblSearchFor.Text = "Search for this text in:"
        '
        'rbDescription
        '
        Me.rbDescription.AutoSize = True
        Me.rbDescription.Location = New System.Drawing.Point(182, 18)
        Me.rbDescription.Name = "rbDescription"
        Me.rbDescription.Size = New System.Drawing.Size(78, 17)
        Me.rbDescription.TabIndex = 1
        Me.rbDescription.TabStop = True
        Me.rbDescription.Text = "Description"
        Me.rbDescription.UseVisualStyleBackColor = True
        '
        'rbCode
        '
        Me.rbCode.AutoSize = True
        Me.rbCode.Location = New System.Drawing.Point(126, 18)
        Me.rbCode.Name = "rbCode"
        Me.rbCode.Size = New System.Drawing.Size(50, 17)
        Me.rbCode.TabIndex = 0
        Me.rbCode.TabStop = True
        Me.rbCode.Text = "Code"
        Me.rbCode.UseVisualStyleBackColor = True
        '
        'txtSearch
        '
        Me.txtSearch.Location = New System.Drawing.Point(9, 40)
        Me.txtSearch.Name = "txtSearch"
        Me.txtSearch.Size = New System.Drawing.Size(254, 20)
        Me.txtSearch.TabIndex = 2
        '
        'btnFilter
        '
        Me.btnFilter.Location = New System.Drawing.Point(188, 66)
        Me.btnFilter.Name = "btnFilter"
        Me.btnFilter.Size = New System.Drawing.Size(75, 23)
        Me.btnFilter.TabIndex = 6
        Me.btnFilter.Text = "Filter"
        Me.btnFilter.UseVisualStyleBackColor = True
        '
        'frmSearchListTriple
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 485)
        Me.Controls.Add(Me.gbSearchMethod)
        Me.Controls.Add(Me.gbSearch)
        Me.Controls.Add(Me.lvwSearch)
        Me.Name = "frmSearchListTriple"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.lvwSearch, 0)
        Me.Controls.SetChildIndex(Me.gbSearch, 0)
        Me.Controls.SetChildIndex(Me.gbSearchMethod, 0)
        Me.gbSearchMethod.ResumeLayout(False)
        Me.gbSearchMethod.PerformLayout()
        Me.gbSearch.ResumeLayout(False)
        Me.gbSearch.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwSearch As System.Windows.Forms.ListView
    Friend WithEvents colCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colID As System.Windows.Forms.ColumnHeader
    Friend WithEvents gbSearchMethod As System.Windows.Forms.GroupBox
    Friend WithEvents rbContains As System.Windows.Forms.RadioButton
    Friend WithEvents rbStarts As System.Windows.Forms.RadioButton
    Friend WithEvents btnSearch As System.Windows.Forms.Button
    Friend WithEvents gbSearch As System.Windows.Forms.GroupBox
    Friend WithEvents lblSearchFor As System.Windows.Forms.Label
    Friend WithEvents rbDescription As System.Windows.Forms.RadioButton
    Friend WithEvents rbCode As System.Windows.Forms.RadioButton
    Friend WithEvents txtSearch As System.Windows.Forms.TextBox
    Friend WithEvents btnFilter As System.Windows.Forms.Button
End Class
