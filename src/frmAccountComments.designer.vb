<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAccountComments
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAccountComments))
        Me.txtComments = New System.Windows.Forms.TextBox
        Me.lblUser = New System.Windows.Forms.Label
        Me.lblUserData = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblDateData = New System.Windows.Forms.Label
        Me.gbComment = New System.Windows.Forms.GroupBox
        Me.cboDescription = New System.Windows.Forms.ComboBox
        Me.lblDescription = New System.Windows.Forms.Label
        Me.gbComment.SuspendLayout()
        Me.SuspendLayout()
        '
        'txtComments
        '
        Me.txtComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.txtComments.Location = New System.Drawing.Point(12, 135)
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(450, 129)
        Me.txtComments.TabIndex = 1
        '
        'lblUser
        '
        Me.lblUser.AutoSize = True
        Me.lblUser.Location = New System.Drawing.Point(20, 24)
        Me.lblUser.Name = "lblUser"
        Me.lblUser.Size = New System.Drawing.Size(99, 13)
        Me.lblUser.TabIndex = 26
        Me.lblUser.Text = "Comments for User:"
        '
        'lblUserData
        '
        Me.lblUserData.AutoSize = True
        Me.lblUserData.Location = New System.Drawing.Point(125, 24)
        Me.lblUserData.Name = "lblUserData"
        Me.lblUserData.Size = New System.Drawing.Size(37, 13)
        Me.lblUserData.TabIndex = 26
        Me.lblUserData.Text = "[none]"
        '
        'lblDate
        '
        Me.lblDate.AutoSize = True
        Me.lblDate.Location = New System.Drawing.Point(316, 24)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(33, 13)
        Me.lblDate.TabIndex = 26
        Me.lblDate.Text = "Date:"
        '
        'lblDateData
        '
        Me.lblDateData.AutoSize = True
        Me.lblDateData.Location = New System.Drawing.Point(355, 24)
        Me.lblDateData.Name = "lblDateData"
        Me.lblDateData.Size = New System.Drawing.Size(67, 13)
        Me.lblDateData.TabIndex = 26
        Me.lblDateData.Text = "dd/MM/yyyy"
        '
        'gbComment
        '
        Me.gbComment.Controls.Add(Me.cboDescription)
        Me.gbComment.Controls.Add(Me.lblDescription)
        Me.gbComment.Controls.Add(Me.lblUser)
        Me.gbComment.Controls.Add(Me.lblUserData)
        Me.gbComment.Controls.Add(Me.lblDate)
        Me.gbComment.Controls.Add(Me.lblDateData)
        Me.gbComment.Location = New System.Drawing.Point(12, 50)
        Me.gbComment.Name = "gbComment"
        Me.gbComment.Size = New System.Drawing.Size(450, 79)
        Me.gbComment.TabIndex = 0
        Me.gbComment.TabStop = False
        Me.gbComment.Text = "Comment properties"
        '
        'cboDescription
        '
        Me.cboDescription.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboDescription.FormattingEnabled = True
        Me.cboDescription.Location = New System.Drawing.Point(103, 50)
        Me.cboDescription.Name = "cboDescription"
        Me.cboDescription.Size = New System.Drawing.Size(153, 21)
        Me.cboDescription.TabIndex = 0
        '
        'lblDescription
        '
        Me.lblDescription.AutoSize = True
        Me.lblDescription.Location = New System.Drawing.Point(20, 53)
        Me.lblDescription.Name = "lblDescription"
        Me.lblDescription.Size = New System.Drawing.Size(77, 13)
        Me.lblDescription.TabIndex = 27
        Me.lblDescription.Text = "Comment type:"
        '
        'frmAccountComments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 328)
        Me.Controls.Add(Me.gbComment)
        Me.Controls.Add(Me.txtComments)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAccountComments"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.txtComments, 0)
        Me.Controls.SetChildIndex(Me.gbComment, 0)
        Me.gbComment.ResumeLayout(False)
        Me.gbComment.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents lblUser As System.Windows.Forms.Label
    Friend WithEvents lblUserData As System.Windows.Forms.Label
    Friend WithEvents lblDate As System.Windows.Forms.Label
    Friend WithEvents lblDateData As System.Windows.Forms.Label
    Friend WithEvents gbComment As System.Windows.Forms.GroupBox
    Friend WithEvents cboDescription As System.Windows.Forms.ComboBox
    Friend WithEvents lblDescription As System.Windows.Forms.Label
End Class
