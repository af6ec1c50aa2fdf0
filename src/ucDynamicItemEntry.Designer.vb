<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucDynamicItemEntry
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.lblRoot = New System.Windows.Forms.Label()
        Me.txtGenericItemType = New System.Windows.Forms.TextBox()
        Me.txtElement1 = New System.Windows.Forms.TextBox()
        Me.lblElement1 = New System.Windows.Forms.Label()
        Me.txtElement2 = New System.Windows.Forms.TextBox()
        Me.lblElement2 = New System.Windows.Forms.Label()
        Me.txtElement3 = New System.Windows.Forms.TextBox()
        Me.lblElement3 = New System.Windows.Forms.Label()
        Me.chkComplete = New System.Windows.Forms.CheckBox()
        Me.chkDKI = New System.Windows.Forms.CheckBox()
        Me.lblComplete = New System.Windows.Forms.Label()
        Me.lblDKI = New System.Windows.Forms.Label()
        Me.cboGenericItemType = New System.Windows.Forms.ComboBox()
        Me.cboElement1 = New System.Windows.Forms.ComboBox()
        Me.cboElement2 = New System.Windows.Forms.ComboBox()
        Me.cboElement3 = New System.Windows.Forms.ComboBox()
        Me.chkUnknownItem = New System.Windows.Forms.CheckBox()
        Me.lblUnknownItem = New System.Windows.Forms.Label()
        Me.txtDescription = New System.Windows.Forms.TextBox()
        Me.lblDescription = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblRoot
        '
        Me.lblRoot.AutoSize = True
        Me.lblRoot.Location = New System.Drawing.Point(38, 0)
        Me.lblRoot.Name = "lblRoot"
        Me.lblRoot.Size = New System.Drawing.Size(94, 13)
        Me.lblRoot.TabIndex = 0
        Me.lblRoot.Text = "Generic Item Type"
        '
        'txtGenericItemType
        '
        Me.txtGenericItemType.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtGenericItemType.Location = New System.Drawing.Point(41, 16)
        Me.txtGenericItemType.MaxLength = 40
        Me.txtGenericItemType.Name = "txtGenericItemType"
        Me.txtGenericItemType.Size = New System.Drawing.Size(125, 20)
        Me.txtGenericItemType.TabIndex = 2
        '
        'txtElement1
        '
        Me.txtElement1.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtElement1.Location = New System.Drawing.Point(171, 16)
        Me.txtElement1.Name = "txtElement1"
        Me.txtElement1.Size = New System.Drawing.Size(81, 20)
        Me.txtElement1.TabIndex = 3
        '
        'lblElement1
        '
        Me.lblElement1.AutoSize = True
        Me.lblElement1.Location = New System.Drawing.Point(168, 0)
        Me.lblElement1.Name = "lblElement1"
        Me.lblElement1.Size = New System.Drawing.Size(51, 13)
        Me.lblElement1.TabIndex = 2
        Me.lblElement1.Text = "Element1"
        '
        'txtElement2
        '
        Me.txtElement2.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtElement2.Location = New System.Drawing.Point(258, 16)
        Me.txtElement2.Name = "txtElement2"
        Me.txtElement2.Size = New System.Drawing.Size(68, 20)
        Me.txtElement2.TabIndex = 4
        '
        'lblElement2
        '
        Me.lblElement2.AutoSize = True
        Me.lblElement2.Location = New System.Drawing.Point(255, 0)
        Me.lblElement2.Name = "lblElement2"
        Me.lblElement2.Size = New System.Drawing.Size(51, 13)
        Me.lblElement2.TabIndex = 4
        Me.lblElement2.Text = "Element2"
        '
        'txtElement3
        '
        Me.txtElement3.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtElement3.Location = New System.Drawing.Point(332, 16)
        Me.txtElement3.Name = "txtElement3"
        Me.txtElement3.Size = New System.Drawing.Size(125, 20)
        Me.txtElement3.TabIndex = 5
        '
        'lblElement3
        '
        Me.lblElement3.AutoSize = True
        Me.lblElement3.Location = New System.Drawing.Point(329, 0)
        Me.lblElement3.Name = "lblElement3"
        Me.lblElement3.Size = New System.Drawing.Size(51, 13)
        Me.lblElement3.TabIndex = 6
        Me.lblElement3.Text = "Element3"
        '
        'chkComplete
        '
        Me.chkComplete.AutoSize = True
        Me.chkComplete.Location = New System.Drawing.Point(463, 19)
        Me.chkComplete.Name = "chkComplete"
        Me.chkComplete.Size = New System.Drawing.Size(15, 14)
        Me.chkComplete.TabIndex = 7
        Me.chkComplete.UseVisualStyleBackColor = True
        '
        'chkDKI
        '
        Me.chkDKI.AutoSize = True
        Me.chkDKI.Location = New System.Drawing.Point(9, 19)
        Me.chkDKI.Name = "chkDKI"
        Me.chkDKI.Size = New System.Drawing.Size(15, 14)
        Me.chkDKI.TabIndex = 0
        Me.chkDKI.UseVisualStyleBackColor = True
        '
        'lblComplete
        '
        Me.lblComplete.AutoSize = True
        Me.lblComplete.Location = New System.Drawing.Point(444, 0)
        Me.lblComplete.Name = "lblComplete"
        Me.lblComplete.Size = New System.Drawing.Size(51, 13)
        Me.lblComplete.TabIndex = 10
        Me.lblComplete.Text = "Complete"
        '
        'lblDKI
        '
        Me.lblDKI.AutoSize = True
        Me.lblDKI.Location = New System.Drawing.Point(6, 0)
        Me.lblDKI.Name = "lblDKI"
        Me.lblDKI.Size = New System.Drawing.Size(31, 13)
        Me.lblDKI.TabIndex = 11
        Me.lblDKI.Text = "DKI?"
        '
        'cboGenericItemType
        '
        Me.cboGenericItemType.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboGenericItemType.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboGenericItemType.DropDownWidth = 300
        Me.cboGenericItemType.FormattingEnabled = True
        Me.cboGenericItemType.Location = New System.Drawing.Point(41, 68)
        Me.cboGenericItemType.Name = "cboGenericItemType"
        Me.cboGenericItemType.Size = New System.Drawing.Size(125, 21)
        Me.cboGenericItemType.TabIndex = 2
        '
        'cboElement1
        '
        Me.cboElement1.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboElement1.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboElement1.DropDownWidth = 150
        Me.cboElement1.FormattingEnabled = True
        Me.cboElement1.Location = New System.Drawing.Point(171, 68)
        Me.cboElement1.Name = "cboElement1"
        Me.cboElement1.Size = New System.Drawing.Size(81, 21)
        Me.cboElement1.TabIndex = 3
        '
        'cboElement2
        '
        Me.cboElement2.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboElement2.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboElement2.DropDownWidth = 150
        Me.cboElement2.FormattingEnabled = True
        Me.cboElement2.Location = New System.Drawing.Point(258, 68)
        Me.cboElement2.Name = "cboElement2"
        Me.cboElement2.Size = New System.Drawing.Size(68, 21)
        Me.cboElement2.TabIndex = 4
        '
        'cboElement3
        '
        Me.cboElement3.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.SuggestAppend
        Me.cboElement3.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
        Me.cboElement3.DropDownWidth = 150
        Me.cboElement3.FormattingEnabled = True
        Me.cboElement3.Location = New System.Drawing.Point(332, 68)
        Me.cboElement3.Name = "cboElement3"
        Me.cboElement3.Size = New System.Drawing.Size(125, 21)
        Me.cboElement3.TabIndex = 5
        '
        'chkUnknownItem
        '
        Me.chkUnknownItem.AutoSize = True
        Me.chkUnknownItem.Location = New System.Drawing.Point(43, 19)
        Me.chkUnknownItem.Name = "chkUnknownItem"
        Me.chkUnknownItem.Size = New System.Drawing.Size(15, 14)
        Me.chkUnknownItem.TabIndex = 1
        Me.chkUnknownItem.UseVisualStyleBackColor = True
        '
        'lblUnknownItem
        '
        Me.lblUnknownItem.AutoSize = True
        Me.lblUnknownItem.Location = New System.Drawing.Point(40, 0)
        Me.lblUnknownItem.Name = "lblUnknownItem"
        Me.lblUnknownItem.Size = New System.Drawing.Size(76, 13)
        Me.lblUnknownItem.TabIndex = 11
        Me.lblUnknownItem.Text = "Unknown Item"
        '
        'txtDescription
        '
        Me.txtDescription.Location = New System.Drawing.Point(171, 38)
        Me.txtDescription.MaxLength = 100
        Me.txtDescription.Name = "txtDescription"
        Me.txtDescription.Size = New System.Drawing.Size(286, 20)
        Me.txtDescription.TabIndex = 6
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(82, 41)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(83, 13)
        Me.lblDescription.TabIndex = 17
        Me.lblDescription.Text = "Enter desciption"
        '
        'ucDynamicItemEntry
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblDescription)
        Me.Controls.Add(Me.txtDescription)
        Me.Controls.Add(Me.cboElement3)
        Me.Controls.Add(Me.cboElement2)
        Me.Controls.Add(Me.cboElement1)
        Me.Controls.Add(Me.cboGenericItemType)
        Me.Controls.Add(Me.lblUnknownItem)
        Me.Controls.Add(Me.lblDKI)
        Me.Controls.Add(Me.lblComplete)
        Me.Controls.Add(Me.chkUnknownItem)
        Me.Controls.Add(Me.chkDKI)
        Me.Controls.Add(Me.chkComplete)
        Me.Controls.Add(Me.txtElement3)
        Me.Controls.Add(Me.lblElement3)
        Me.Controls.Add(Me.txtElement2)
        Me.Controls.Add(Me.lblElement2)
        Me.Controls.Add(Me.txtElement1)
        Me.Controls.Add(Me.lblElement1)
        Me.Controls.Add(Me.txtGenericItemType)
        Me.Controls.Add(Me.lblRoot)
        Me.Name = "ucDynamicItemEntry"
        Me.Size = New System.Drawing.Size(525, 100)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblRoot As System.Windows.Forms.Label
    Friend WithEvents txtGenericItemType As System.Windows.Forms.TextBox
    Friend WithEvents txtElement1 As System.Windows.Forms.TextBox
    Friend WithEvents lblElement1 As System.Windows.Forms.Label
    Friend WithEvents txtElement2 As System.Windows.Forms.TextBox
    Friend WithEvents lblElement2 As System.Windows.Forms.Label
    Friend WithEvents txtElement3 As System.Windows.Forms.TextBox
    Friend WithEvents lblElement3 As System.Windows.Forms.Label
    Friend WithEvents chkComplete As System.Windows.Forms.CheckBox
    Friend WithEvents chkDKI As CheckBox
    Friend WithEvents lblComplete As Label
    Friend WithEvents lblDKI As Label
    Friend WithEvents cboGenericItemType As ComboBox
    Friend WithEvents cboElement1 As ComboBox
    Friend WithEvents cboElement2 As ComboBox
    Friend WithEvents cboElement3 As ComboBox
    Friend WithEvents chkUnknownItem As CheckBox
    Friend WithEvents lblUnknownItem As Label
    Friend WithEvents txtDescription As TextBox
    Friend WithEvents lblDescription As Label
End Class
