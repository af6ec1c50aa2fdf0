Imports FenbeNix.Net

''' <summary>
''' Logon dialog that clsDatabaseLogon.Connect shows when no password is set: database type, server,
''' database, user name and password, the Access workgroup file, and the Windows / Azure / named
''' pipes / requisitioner / test / debug switches that the caller allows. Set the properties before
''' ShowDialog; on OK the caller reads the text boxes, the check boxes and SystemDBMS, UseReqUser,
''' IntegratedLogon, AzureDatabase and UseNamedPipes. Server, database, user name, database type and
''' workgroup file are remembered per LogonProgram (registry section "Connection"); the password is
''' not. The logo, password-saving, MELRETIX and skip-database settings are kept but change nothing here.
''' </summary>
Public Class frmLogon

    ''' <summary>
    ''' Names the registry application under which settings are kept. When it is empty, ReadSetting
    ''' returns its defaults and SaveSetting does nothing.
    ''' </summary>
    Private mstrLogonProgram As String = ""
    Private mstrLogonProgramVersion As String = ""
    ''' <summary>
    ''' The workgroup box is shown and demanded only when Access is chosen and this is set.
    ''' </summary>
    Private mblnWorkGroupFileRequired As Boolean = False
    ''' <summary>
    ''' Load weighs these flags in order: either Access flag lists only Access; otherwise MSSQLOnly,
    ''' or this being False, lists only MSSQL; otherwise both are listed.
    ''' </summary>
    Private mblnMultipleDBMS As Boolean = False
    Private mblnMSSQLOnly As Boolean = False
    Private mblnAccessOnly As Boolean = False
    Private mblnAccess2010Only As Boolean = False
    Private mblnMelvizaLogoVisible As Boolean = False
    Private mblnMELRETIXLogoVisible As Boolean = False
    Private mblnFenbenixLogoVisible As Boolean = False
    ''' <summary>
    ''' When True, Load fills the user name from ForceUsername or ChangeUserName and fills the
    ''' password from ExistingPassword, instead of using the remembered user name.
    ''' </summary>
    Private mblnChangingDatabase As Boolean = False
    Private mstrExistingPassword As String = ""
    Private mstrChangeUserName As String = ""
    ''' <summary>
    ''' A forced value fills its box and disables it. Because only enabled boxes are saved at OK, a
    ''' forced value never overwrites the remembered one.
    ''' </summary>
    Private mstrForceUsername As String = ""
    Private mstrForceDatabase As String = ""
    Private mstrForceServer As String = ""
    ''' <summary>
    ''' Default values are used only when there is neither a forced value nor a remembered setting.
    ''' </summary>
    Private mstrDefServer As String = ""
    Private mstrDefDatabase As String = ""
    Private mstrDefWorkGroupFile As String = ""
    ''' <summary>
    ''' When not empty, this replaces the program-and-version caption.
    ''' </summary>
    Private mstrAppAndVersion As String = ""
    Private mblnReqUserAllowed As Boolean = False
    Private mblnSavePasswordAllowed As Boolean = False
    Private mblnIntegratedLogonAllowed As Boolean = False
    ''' <summary>
    ''' Shows the test and debug check boxes; nothing else depends on it.
    ''' </summary>
    Private mblnDebuggingAllowed As Boolean = False
    Private mblnMELRETIXLogonAllowed As Boolean = False
    Private mblnSkipDatabaseAllowed As Boolean = False

    ''' <summary>
    ''' Also the type SystemDBMS reports when nothing is selected.
    ''' </summary>
    Private Const mcstrMSSQL As String = "MSSQL"
    Private Const mcstrAccess As String = "Access"
    ''' <summary>
    ''' The registry section that every ReadSetting and SaveSetting call uses.
    ''' </summary>
    Private Const mcstrSection As String = "Connection"

    Private Sub frmLogon_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If mstrAppAndVersion <> "" Then
            Me.FormCaption = mstrAppAndVersion
        Else
            Me.FormCaption = mstrLogonProgram & " " & mstrLogonProgramVersion
        End If

        'database types on offer
        cboDBMS.Items.Clear()
        ' With AccessOnly and MSSQLOnly both True, only Access is listed, because the Access flags
        ' are tested first.
        If mblnAccessOnly Or mblnAccess2010Only Then
            cboDBMS.Items.Add(mcstrAccess)
        ElseIf mblnMSSQLOnly Or Not mblnMultipleDBMS Then
            cboDBMS.Items.Add(mcstrMSSQL)
        Else
            cboDBMS.Items.Add(mcstrMSSQL)
            cboDBMS.Items.Add(mcstrAccess)
        End If
        ' IndexOf gives -1 when the remembered type is not offered or nothing was saved, and
        ' Math.Max turns that into the first item. For example, a saved "Access" with an
        ' MSSQL-only list gives -1, then 0. Leaving index -1 after Clear raises
        ' SelectedIndexChanged.
        cboDBMS.SelectedIndex = Math.Max(0, cboDBMS.Items.IndexOf(ReadSetting("DBMS", "")))
        ' With only one type on offer, the label and combo are hidden.
        lblDBMS.Visible = (cboDBMS.Items.Count > 1)
        cboDBMS.Visible = lblDBMS.Visible

        'server, database and user: forced, remembered or default
        txtServer.Text = FirstOf(mstrForceServer, ReadSetting("Server", ""), mstrDefServer)
        ' Locking the box also keeps its value out of the saved settings at OK.
        txtServer.Enabled = (mstrForceServer = "")
        ' Forced "", remembered "Sales" and default "Main" give "Sales".
        txtDatabase.Text = FirstOf(mstrForceDatabase, ReadSetting("Database", ""), mstrDefDatabase)
        txtDatabase.Enabled = (mstrForceDatabase = "")
        If mblnChangingDatabase Then
            ' The remembered user name is not used when changing database.
            txtUserName.Text = FirstOf(mstrForceUsername, mstrChangeUserName)
            txtPassword.Text = mstrExistingPassword
        Else
            txtUserName.Text = FirstOf(mstrForceUsername, ReadSetting("User Name", ""))
        End If
        ' The Windows logon handler can disable this box again later.
        txtUserName.Enabled = (mstrForceUsername = "")
        ' There is no forced workgroup file; a remembered one wins over the default.
        txtAccessMDW.Text = FirstOf(ReadSetting("Workgroup File", ""), mstrDefWorkGroupFile)

        'switches the caller allows
        chkTestMode.Visible = mblnDebuggingAllowed
        chkDebugMode.Visible = mblnDebuggingAllowed

        ' Called once every box is filled. It repeats the call the SelectedIndexChanged handler
        ' may already have made, which only sets visibility and so does no harm.
        ShowForDBMS()

    End Sub

    Private Sub cboDBMS_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cboDBMS.SelectedIndexChanged
        ' Switching type shows or hides the server, workgroup and connection switches.
        ShowForDBMS()
    End Sub

    Private Sub chkIntegratedLogon_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkIntegratedLogon.CheckedChanged
        'a Windows logon takes the user from Windows and needs no password
        txtUserName.Enabled = Not chkIntegratedLogon.Checked And mstrForceUsername = ""
        ' The user name stays disabled after unchecking if it is forced; the password has no
        ' forced value.
        txtPassword.Enabled = Not chkIntegratedLogon.Checked
    End Sub

    Private Sub ShowForDBMS()
        Dim blnAccess As Boolean = (Me.SystemDBMS = mcstrAccess)
        lblServer.Visible = Not blnAccess
        txtServer.Visible = Not blnAccess
        ' The workgroup box is shown only for Access when the caller requires it.
        lblAccessMDW.Visible = blnAccess And mblnWorkGroupFileRequired
        txtAccessMDW.Visible = lblAccessMDW.Visible
        chkAzureDatabase.Visible = Not blnAccess
        chkNamedPipes.Visible = Not blnAccess
        ' The logon properties AND visibility with the check state, so hiding a box here also
        ' makes its property False. For example, checking Windows logon and then switching to
        ' Access gives IntegratedLogon False.
        chkIntegratedLogon.Visible = mblnIntegratedLogonAllowed And Not blnAccess
        chkReqUser.Visible = mblnReqUserAllowed And Not blnAccess
    End Sub

    Private Sub frmLogon_TakeActionNow() Handles Me.TakeActionNow

        Dim blnAccess As Boolean = (Me.SystemDBMS = mcstrAccess)

        ' A server is needed only for MSSQL; Access uses just the database entry.
        If Not blnAccess AndAlso txtServer.Text.Trim = "" Then
            MessageBox.Show("You must enter a server!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtServer.Focus()
            Exit Sub
        End If
        If txtDatabase.Text.Trim = "" Then
            MessageBox.Show("You must enter a database!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtDatabase.Focus()
            Exit Sub
        End If
        ' A blank user name is allowed when Windows logon or the requisitioner user is in effect,
        ' meaning the box is both visible and checked.
        If txtUserName.Text.Trim = "" AndAlso Not (Me.IntegratedLogon Or Me.UseReqUser) Then
            MessageBox.Show("You must enter a user name!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtUserName.Focus()
            Exit Sub
        End If
        ' The workgroup file is checked only for Access when required, matching when ShowForDBMS
        ' shows it.
        If blnAccess AndAlso mblnWorkGroupFileRequired AndAlso txtAccessMDW.Text.Trim = "" Then
            MessageBox.Show("You must enter a workgroup file!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            txtAccessMDW.Focus()
            Exit Sub
        End If

        ' The trimmed values are written back because the caller reads the text boxes after OK.
        ' The password is left as typed.
        txtServer.Text = txtServer.Text.Trim
        txtDatabase.Text = txtDatabase.Text.Trim
        txtUserName.Text = txtUserName.Text.Trim

        'remember the entries (not the password) for the next logon
        SaveSetting("DBMS", Me.SystemDBMS)
        ' Only enabled boxes are saved, so a forced value, or a user name disabled by Windows
        ' logon, leaves the remembered value as it was.
        If txtServer.Enabled Then SaveSetting("Server", txtServer.Text)
        If txtDatabase.Enabled Then SaveSetting("Database", txtDatabase.Text)
        If txtUserName.Enabled Then SaveSetting("User Name", txtUserName.Text)
        ' Saved even when the box is hidden, so it keeps whatever the box holds under MSSQL.
        SaveSetting("Workgroup File", txtAccessMDW.Text.Trim)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        If Not Me.Modal Then Me.Close()

    End Sub

    ''' <summary>
    ''' A failed registry read falls back to the default instead of stopping the logon.
    ''' </summary>
    Private Function ReadSetting(ByVal strKey As String, ByVal strDefault As String) As String
        If mstrLogonProgram = "" Then Return strDefault
        Try
            Return ssRegistryServices.ssGetSetting(mstrLogonProgram, mcstrSection, strKey, strDefault)
        Catch ex As Exception
            Return strDefault
        End Try
    End Function

    ''' <summary>
    ''' A failed save is ignored, so OK still completes.
    ''' </summary>
    Private Sub SaveSetting(ByVal strKey As String, ByVal strValue As String)
        If mstrLogonProgram = "" Then Exit Sub
        Try
            ssRegistryServices.ssSaveSetting(mstrLogonProgram, mcstrSection, strKey, strValue)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first non-empty argument, or "" if there is none. VB string comparison treats
    ''' Nothing as equal to "", so Nothing is skipped too. For example, FirstOf("", "SRV1", "SRV2")
    ''' gives "SRV1".
    ''' </summary>
    Private Shared Function FirstOf(ByVal ParamArray strValues() As String) As String
        For Each strValue As String In strValues
            If strValue <> "" Then Return strValue
        Next
        Return ""
    End Function

    ''' <summary>"MSSQL" or "Access": the database type chosen.</summary>
    Public ReadOnly Property SystemDBMS() As String
        Get
            ' Falls back to MSSQL when nothing is selected, for example before Load has filled the
            ' combo.
            Return If(cboDBMS.SelectedItem Is Nothing, mcstrMSSQL, CStr(cboDBMS.SelectedItem))
        End Get
    End Property

    Public ReadOnly Property UseReqUser() As Boolean
        Get
            ' Requires the box to be visible, so a hidden but checked box reports False.
            Return chkReqUser.Visible And chkReqUser.Checked
        End Get
    End Property

    Public ReadOnly Property IntegratedLogon() As Boolean
        Get
            Return chkIntegratedLogon.Visible And chkIntegratedLogon.Checked
        End Get
    End Property

    Public ReadOnly Property AzureDatabase() As Boolean
        Get
            Return chkAzureDatabase.Visible And chkAzureDatabase.Checked
        End Get
    End Property

    Public ReadOnly Property UseNamedPipes() As Boolean
        Get
            Return chkNamedPipes.Visible And chkNamedPipes.Checked
        End Get
    End Property

    Public Property LogonProgram() As String
        Get
            Return mstrLogonProgram
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as "", so ReadSetting and SaveSetting treat it as no program and
            ' skip the registry.
            mstrLogonProgram = If(value, "")
        End Set
    End Property

    Public Property LogonProgramVersion() As String
        Get
            Return mstrLogonProgramVersion
        End Get
        Set(ByVal value As String)
            mstrLogonProgramVersion = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Read in ShowForDBMS and in the OK checks; it matters only when Access is the chosen type.
    ''' </summary>
    Public Property WorkGroupFileRequired() As Boolean
        Get
            Return mblnWorkGroupFileRequired
        End Get
        Set(ByVal value As Boolean)
            mblnWorkGroupFileRequired = value
        End Set
    End Property

    ''' <summary>
    ''' Takes effect only when neither Access flag nor MSSQLOnly is set.
    ''' </summary>
    Public Property MultipleDBMS() As Boolean
        Get
            Return mblnMultipleDBMS
        End Get
        Set(ByVal value As Boolean)
            mblnMultipleDBMS = value
        End Set
    End Property

    Public Property MSSQLOnly() As Boolean
        Get
            Return mblnMSSQLOnly
        End Get
        Set(ByVal value As Boolean)
            mblnMSSQLOnly = value
        End Set
    End Property

    Public Property AccessOnly() As Boolean
        Get
            Return mblnAccessOnly
        End Get
        Set(ByVal value As Boolean)
            mblnAccessOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Has the same effect here as AccessOnly.
    ''' </summary>
    Public Property Access2010Only() As Boolean
        Get
            Return mblnAccess2010Only
        End Get
        Set(ByVal value As Boolean)
            mblnAccess2010Only = value
        End Set
    End Property

    Public Property MelvizaLogoVisible() As Boolean
        Get
            Return mblnMelvizaLogoVisible
        End Get
        Set(ByVal value As Boolean)
            mblnMelvizaLogoVisible = value
        End Set
    End Property

    Public Property MELRETIXLogoVisible() As Boolean
        Get
            Return mblnMELRETIXLogoVisible
        End Get
        Set(ByVal value As Boolean)
            mblnMELRETIXLogoVisible = value
        End Set
    End Property

    Public Property FenbenixLogoVisible() As Boolean
        Get
            Return mblnFenbenixLogoVisible
        End Get
        Set(ByVal value As Boolean)
            mblnFenbenixLogoVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in Load, so it must be set before the form is shown.
    ''' </summary>
    Public Property ChangingDatabase() As Boolean
        Get
            Return mblnChangingDatabase
        End Get
        Set(ByVal value As Boolean)
            mblnChangingDatabase = value
        End Set
    End Property

    ''' <summary>
    ''' Used to fill the password only when ChangingDatabase is True.
    ''' </summary>
    Public Property ExistingPassword() As String
        Get
            Return mstrExistingPassword
        End Get
        Set(ByVal value As String)
            mstrExistingPassword = If(value, "")
        End Set
    End Property

    Public Property ChangeUserName() As String
        Get
            Return mstrChangeUserName
        End Get
        Set(ByVal value As String)
            mstrChangeUserName = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Also keeps the user name box disabled when Windows logon is unchecked.
    ''' </summary>
    Public Property ForceUsername() As String
        Get
            Return mstrForceUsername
        End Get
        Set(ByVal value As String)
            mstrForceUsername = If(value, "")
        End Set
    End Property

    Public Property ForceDatabase() As String
        Get
            Return mstrForceDatabase
        End Get
        Set(ByVal value As String)
            mstrForceDatabase = If(value, "")
        End Set
    End Property

    Public Property ForceServer() As String
        Get
            Return mstrForceServer
        End Get
        Set(ByVal value As String)
            mstrForceServer = If(value, "")
        End Set
    End Property

    Public Property DefServer() As String
        Get
            Return mstrDefServer
        End Get
        Set(ByVal value As String)
            mstrDefServer = If(value, "")
        End Set
    End Property

    Public Property DefDatabase() As String
        Get
            Return mstrDefDatabase
        End Get
        Set(ByVal value As String)
            mstrDefDatabase = If(value, "")
        End Set
    End Property

    Public Property DefWorkGroupFile() As String
        Get
            Return mstrDefWorkGroupFile
        End Get
        Set(ByVal value As String)
            mstrDefWorkGroupFile = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Empty keeps the caption built from LogonProgram and LogonProgramVersion.
    ''' </summary>
    Public Property AppAndVersion() As String
        Get
            Return mstrAppAndVersion
        End Get
        Set(ByVal value As String)
            mstrAppAndVersion = If(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The requisitioner box is also hidden for Access, whatever this holds.
    ''' </summary>
    Public Property ReqUserAllowed() As Boolean
        Get
            Return mblnReqUserAllowed
        End Get
        Set(ByVal value As Boolean)
            mblnReqUserAllowed = value
        End Set
    End Property

    Public Property SavePasswordAllowed() As Boolean
        Get
            Return mblnSavePasswordAllowed
        End Get
        Set(ByVal value As Boolean)
            mblnSavePasswordAllowed = value
        End Set
    End Property

    ''' <summary>
    ''' The Windows logon box is also hidden for Access, whatever this holds.
    ''' </summary>
    Public Property IntegratedLogonAllowed() As Boolean
        Get
            Return mblnIntegratedLogonAllowed
        End Get
        Set(ByVal value As Boolean)
            mblnIntegratedLogonAllowed = value
        End Set
    End Property

    ''' <summary>
    ''' Read only in Load, so changing it after the form is shown has no effect.
    ''' </summary>
    Public Property DebuggingAllowed() As Boolean
        Get
            Return mblnDebuggingAllowed
        End Get
        Set(ByVal value As Boolean)
            mblnDebuggingAllowed = value
        End Set
    End Property

    Public Property MELRETIXLogonAllowed() As Boolean
        Get
            Return mblnMELRETIXLogonAllowed
        End Get
        Set(ByVal value As Boolean)
            mblnMELRETIXLogonAllowed = value
        End Set
    End Property

    Public Property SkipDatabaseAllowed() As Boolean
        Get
            Return mblnSkipDatabaseAllowed
        End Get
        Set(ByVal value As Boolean)
            mblnSkipDatabaseAllowed = value
        End Set
    End Property

End Class
