<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLogon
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblDBMS = New System.Windows.Forms.Label
        Me.cboDBMS = New System.Windows.Forms.ComboBox
        Me.lblServer = New System.Windows.Forms.Label
        Me.txtServer = New System.Windows.Forms.TextBox
        Me.lblDatabase = New System.Windows.Forms.Label
        Me.txtDatabase = New System.Windows.Forms.TextBox
        Me.lblUserName = New System.Windows.Forms.Label
        Me.txtUserName = New System.Windows.Forms.TextBox
        Me.lblPassword = New System.Windows.Forms.Label
        Me.txtPassword = New System.Windows.Forms.TextBox
        Me.lblAccessMDW = New System.Windows.Forms.Label
        Me.txtAccessMDW = New System.Windows.Forms.TextBox
        Me.chkIntegratedLogon = New System.Windows.Forms.CheckBox
        Me.chkAzureDatabase = New System.Windows.Forms.CheckBox
        Me.chkNamedPipes = New System.Windows.Forms.CheckBox
        Me.chkReqUser = New System.Windows.Forms.CheckBox
        Me.chkTestMode = New System.Windows.Forms.CheckBox
        Me.chkDebugMode = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lblDBMS
        '
        Me.lblDBMS.AutoSize = True
        Me.lblDBMS.Location = New System.Drawing.Point(12, 57)
        Me.lblDBMS.Name = "lblDBMS"
        Me.lblDBMS.Text = "Database type:"
        '
        'cboDBMS
        '
        Me.cboDBMS.Location = New System.Drawing.Point(110, 54)
        Me.cboDBMS.Name = "cboDBMS"
        Me.cboDBMS.Size = New System.Drawing.Size(258, 20)
        Me.cboDBMS.TabIndex = 0
        Me.cboDBMS.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        '
        'lblServer
        '
        Me.lblServer.AutoSize = True
        Me.lblServer.Location = New System.Drawing.Point(12, 83)
        Me.lblServer.Name = "lblServer"
        Me.lblServer.Text = "Server:"
        '
        'txtServer
        '
        Me.txtServer.Location = New System.Drawing.Point(110, 80)
        Me.txtServer.Name = "txtServer"
        Me.txtServer.Size = New System.Drawing.Size(258, 20)
        Me.txtServer.TabIndex = 1
        '
        'lblDatabase
        '
        Me.lblDatabase.AutoSize = True
        Me.lblDatabase.Location = New System.Drawing.Point(12, 109)
        Me.lblDatabase.Name = "lblDatabase"
        Me.lblDatabase.Text = "Database:"
        '
        'txtDatabase
        '
        Me.txtDatabase.Location = New System.Drawing.Point(110, 106)
        Me.txtDatabase.Name = "txtDatabase"
        Me.txtDatabase.Size = New System.Drawing.Size(258, 20)
        Me.txtDatabase.TabIndex = 2
        '
        'lblUserName
        '
        Me.lblUserName.AutoSize = True
        Me.lblUserName.Location = New System.Drawing.Point(12, 135)
        Me.lblUserName.Name = "lblUserName"
        Me.lblUserName.Text = "User name:"
        '
        'txtUserName
        '
        Me.txtUserName.Location = New System.Drawing.Point(110, 132)
        Me.txtUserName.Name = "txtUserName"
        Me.txtUserName.Size = New System.Drawing.Size(258, 20)
        Me.txtUserName.TabIndex = 3
        '
        'lblPassword
        '
        Me.lblPassword.AutoSize = True
        Me.lblPassword.Location = New System.Drawing.Point(12, 161)
        Me.lblPassword.Name = "lblPassword"
        Me.lblPassword.Text = "Password:"
        '
        'txtPassword
        '
        Me.txtPassword.Location = New System.Drawing.Point(110, 158)
        Me.txtPassword.Name = "txtPassword"
        Me.txtPassword.Size = New System.Drawing.Size(258, 20)
        Me.txtPassword.TabIndex = 4
        Me.txtPassword.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        '
        'lblAccessMDW
        '
        Me.lblAccessMDW.AutoSize = True
        Me.lblAccessMDW.Location = New System.Drawing.Point(12, 187)
        Me.lblAccessMDW.Name = "lblAccessMDW"
        Me.lblAccessMDW.Text = "Workgroup file:"
        '
        'txtAccessMDW
        '
        Me.txtAccessMDW.Location = New System.Drawing.Point(110, 184)
        Me.txtAccessMDW.Name = "txtAccessMDW"
        Me.txtAccessMDW.Size = New System.Drawing.Size(258, 20)
        Me.txtAccessMDW.TabIndex = 5
        '
        'chkIntegratedLogon
        '
        Me.chkIntegratedLogon.AutoSize = True
        Me.chkIntegratedLogon.Location = New System.Drawing.Point(12, 214)
        Me.chkIntegratedLogon.Name = "chkIntegratedLogon"
        Me.chkIntegratedLogon.Text = "Windows logon"
        Me.chkIntegratedLogon.TabIndex = 6
        Me.chkIntegratedLogon.UseVisualStyleBackColor = True
        '
        'chkAzureDatabase
        '
        Me.chkAzureDatabase.AutoSize = True
        Me.chkAzureDatabase.Location = New System.Drawing.Point(190, 214)
        Me.chkAzureDatabase.Name = "chkAzureDatabase"
        Me.chkAzureDatabase.Text = "Azure database"
        Me.chkAzureDatabase.TabIndex = 7
        Me.chkAzureDatabase.UseVisualStyleBackColor = True
        '
        'chkNamedPipes
        '
        Me.chkNamedPipes.AutoSize = True
        Me.chkNamedPipes.Location = New System.Drawing.Point(12, 236)
        Me.chkNamedPipes.Name = "chkNamedPipes"
        Me.chkNamedPipes.Text = "Named pipes"
        Me.chkNamedPipes.TabIndex = 8
        Me.chkNamedPipes.UseVisualStyleBackColor = True
        '
        'chkReqUser
        '
        Me.chkReqUser.AutoSize = True
        Me.chkReqUser.Location = New System.Drawing.Point(190, 236)
        Me.chkReqUser.Name = "chkReqUser"
        Me.chkReqUser.Text = "Requisitioner"
        Me.chkReqUser.TabIndex = 9
        Me.chkReqUser.UseVisualStyleBackColor = True
        '
        'chkTestMode
        '
        Me.chkTestMode.AutoSize = True
        Me.chkTestMode.Location = New System.Drawing.Point(12, 258)
        Me.chkTestMode.Name = "chkTestMode"
        Me.chkTestMode.Text = "Test mode"
        Me.chkTestMode.TabIndex = 10
        Me.chkTestMode.UseVisualStyleBackColor = True
        '
        'chkDebugMode
        '
        Me.chkDebugMode.AutoSize = True
        Me.chkDebugMode.Location = New System.Drawing.Point(190, 258)
        Me.chkDebugMode.Name = "chkDebugMode"
        Me.chkDebugMode.Text = "Debug mode"
        Me.chkDebugMode.TabIndex = 11
        Me.chkDebugMode.UseVisualStyleBackColor = True
        '
        'frmLogon
        '
        Me.ClientSize = New System.Drawing.Size(380, 330)
        Me.Controls.Add(Me.lblDBMS)
        Me.Controls.Add(Me.cboDBMS)
        Me.Controls.Add(Me.lblServer)
        Me.Controls.Add(Me.txtServer)
        Me.Controls.Add(Me.lblDatabase)
        Me.Controls.Add(Me.txtDatabase)
        Me.Controls.Add(Me.lblUserName)
        Me.Controls.Add(Me.txtUserName)
        Me.Controls.Add(Me.lblPassword)
        Me.Controls.Add(Me.txtPassword)
        Me.Controls.Add(Me.lblAccessMDW)
        Me.Controls.Add(Me.txtAccessMDW)
        Me.Controls.Add(Me.chkIntegratedLogon)
        Me.Controls.Add(Me.chkAzureDatabase)
        Me.Controls.Add(Me.chkNamedPipes)
        Me.Controls.Add(Me.chkReqUser)
        Me.Controls.Add(Me.chkTestMode)
        Me.Controls.Add(Me.chkDebugMode)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Name = "frmLogon"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Logon"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblDBMS As System.Windows.Forms.Label
    Public WithEvents cboDBMS As System.Windows.Forms.ComboBox
    Friend WithEvents lblServer As System.Windows.Forms.Label
    Public WithEvents txtServer As System.Windows.Forms.TextBox
    Friend WithEvents lblDatabase As System.Windows.Forms.Label
    Public WithEvents txtDatabase As System.Windows.Forms.TextBox
    Friend WithEvents lblUserName As System.Windows.Forms.Label
    Public WithEvents txtUserName As System.Windows.Forms.TextBox
    Friend WithEvents lblPassword As System.Windows.Forms.Label
    Public WithEvents txtPassword As System.Windows.Forms.TextBox
    Friend WithEvents lblAccessMDW As System.Windows.Forms.Label
    Public WithEvents txtAccessMDW As System.Windows.Forms.TextBox
    Public WithEvents chkIntegratedLogon As System.Windows.Forms.CheckBox
    Public WithEvents chkAzureDatabase As System.Windows.Forms.CheckBox
    Public WithEvents chkNamedPipes As System.Windows.Forms.CheckBox
    Public WithEvents chkReqUser As System.Windows.Forms.CheckBox
    Public WithEvents chkTestMode As System.Windows.Forms.CheckBox
    Public WithEvents chkDebugMode As System.Windows.Forms.CheckBox
End Class
