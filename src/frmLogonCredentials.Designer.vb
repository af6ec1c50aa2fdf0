<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogonCredentials
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLogonCredentials))
        Me.lblComment = New System.Windows.Forms.Label()
        Me.picFenbeNix = New System.Windows.Forms.PictureBox()
        Me.picMelviza = New System.Windows.Forms.PictureBox()
        Me.txtPassword = New System.Windows.Forms.TextBox()
        Me.txtUserEmail = New System.Windows.Forms.TextBox()
        Me.lblPassword = New System.Windows.Forms.Label()
        Me.lblUserName = New System.Windows.Forms.Label()
        Me.tlpButtons = New System.Windows.Forms.TableLayoutPanel()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnOK = New System.Windows.Forms.Button()
        CType(Me.picFenbeNix, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picMelviza, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tlpButtons.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblComment
        '
        Me.lblComment.BackColor = System.Drawing.Color.Transparent
        Me.lblComment.Location = New System.Drawing.Point(6, 6)
        Me.lblComment.Name = "lblComment"
        Me.lblComment.Size = New System.Drawing.Size(216, 44)
        Me.lblComment.TabIndex = 40
        Me.lblComment.Text = "lblComment"
        '
        'picFenbeNix
        '
        Me.picFenbeNix.Image = My.Resources.Resources.P_Ex_Logo_and_Icon_32x32
        Me.picFenbeNix.Location = New System.Drawing.Point(363, 6)
        Me.picFenbeNix.Name = "picFenbeNix"
        Me.picFenbeNix.Size = New System.Drawing.Size(32, 32)
        Me.picFenbeNix.TabIndex = 37
        Me.picFenbeNix.TabStop = False
        '
        'picMelviza
        '
        Me.picMelviza.BackColor = System.Drawing.Color.Transparent
        Me.picMelviza.Image = My.Resources.Resources.MelvizaTiny
        Me.picMelviza.Location = New System.Drawing.Point(274, 6)
        Me.picMelviza.Name = "picMelviza"
        Me.picMelviza.Size = New System.Drawing.Size(121, 44)
        Me.picMelviza.TabIndex = 36
        Me.picMelviza.TabStop = False
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(91, 92)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.txtPassword.Size = New System.Drawing.Size(144, 20)
        Me.txtPassword.TabIndex = 1
        Me.txtPassword.Tag = "<Enter Password>"
        '
        'txtUserEmail
        '
        Me.txtUserEmail.Location = New System.Drawing.Point(91, 62)
        Me.txtUserEmail.Name = "txtUserEmail"
        Me.txtUserEmail.Size = New System.Drawing.Size(269, 20)
        Me.txtUserEmail.TabIndex = 0
        Me.txtUserEmail.Tag = "<Enter Email Address>"
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(6, 95)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Size = New System.Drawing.Size(53, 13)
        Me.lblPassword.TabIndex = 35
        Me.lblPassword.Text = "Password"
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Location = New System.Drawing.Point(6, 65)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Size = New System.Drawing.Size(72, 13)
        Me.lblUserName.TabIndex = 34
        Me.lblUserName.Text = "Email address"
        '
        'tlpButtons
        '
        Me.tlpButtons.AutoSize = True
        Me.tlpButtons.ColumnCount = 2
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpButtons.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpButtons.Controls.Add(Me.btnCancel, 1, 0)
        Me.tlpButtons.Controls.Add(Me.btnOK, 0, 0)
        Me.tlpButtons.Location = New System.Drawing.Point(214, 131)
        Me.tlpButtons.Name = "tlpButtons"
        Me.tlpButtons.RowCount = 1
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpButtons.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.tlpButtons.Size = New System.Drawing.Size(178, 34)
        Me.tlpButtons.TabIndex = 2
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(92, 3)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(83, 28)
        Me.btnCancel.TabIndex = 1
        Me.btnCancel.Text = "&Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnOK
        '
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(3, 3)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(83, 28)
        Me.btnOK.TabIndex = 0
        Me.btnOK.Text = "&Logon"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'frmLogonCredentials
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(402, 174)
        Me.Controls.Add(Me.picFenbeNix)
        Me.Controls.Add(Me.tlpButtons)
        Me.Controls.Add(Me.lblComment)
        Me.Controls.Add(Me.picMelviza)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.txtUserEmail)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.lblUserName)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmLogonCredentials"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "frmCredentials"
        CType(Me.picFenbeNix, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picMelviza, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tlpButtons.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblComment As System.Windows.Forms.Label
    Friend WithEvents picFenbeNix As System.Windows.Forms.PictureBox
    Friend WithEvents picMelviza As System.Windows.Forms.PictureBox
    Friend WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents txtUserEmail As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Friend WithEvents tlpButtons As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnOK As System.Windows.Forms.Button
End Class
