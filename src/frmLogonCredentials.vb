' Collects an email address and password in a logon dialog and hands them back to the caller
' through read-only properties. The caller sets the program name, comment and logo flags before
' showing the form, because the Load handler copies them onto the controls. Each text box keeps
' its prompt text in Tag. The Enter and Leave handlers swap that grey prompt in and out, and mask
' the password only while it holds real input. OK checks both boxes against their prompts, saves
' the upper-cased email with SaveSetting and builds a credentials object, while Cancel clears that
' object and sets the cancelled flag.
Imports FenbeNix.Net

Public Class frmLogonCredentials

    Private mstrLogonProgram As String
    Private mstrLogonProgramVersion As String
    Private mstrFormComment As String
    Private mblnMelvizaLogoVisible As Boolean
    Private mblnFenbenixLogoVisible As Boolean

    ''' <summary>
    ''' Stays Nothing unless OK passes validation, so it is also Nothing when the form is closed by
    ''' its title-bar button, in which case UserCancelled stays False.
    ''' </summary>
    Private mcReturnCredentials As clsLogonCredentials
    Private mblnUserCancelled As Boolean

    ''' <summary>
    ''' Seeds both boxes with their grey prompts, and clears the password box's PasswordChar so its
    ''' prompt reads as plain text.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        picMelviza.Visible = Me.MelvizaLogoVisible
        picFenbeNix.Visible = Me.FenbenixLogoVisible
        lblComment.Text = Me.FormComment
        txtUserEmail.Text = Convert.ToString(txtUserEmail.Tag)
        txtUserEmail.ForeColor = Color.DimGray
        txtPassword.PasswordChar = ""
        txtPassword.Text = Convert.ToString(txtPassword.Tag)
        txtPassword.ForeColor = Color.DimGray
        ' In either test mode the boxes are filled and the Leave handlers are called directly, so
        ' colour and masking match typed input, then focus moves to OK.
        If ssTesting.AllowTestMode Or ssTesting.AllowPseudoTestMode Then
            txtUserEmail.Text = "tester@company.example"
            txtPassword.Text = "TEST_PASSWORD"
            TextBoxleave(txtUserEmail, Nothing)
            PWTextBoxleave(txtPassword, Nothing)
            btnOK.Focus()
        End If
    End Sub

    ''' <summary>
    ''' Text equal to Tag means the prompt is showing, so it is cleared and masking switched on
    ''' before the user types.
    ''' </summary>
    Private Sub PWTextBoxEnter(sender As Object, e As EventArgs) Handles txtPassword.Enter
        Dim oTextBox As TextBox = sender
        If oTextBox.Text = Convert.ToString(oTextBox.Tag) Then
            oTextBox.PasswordChar = "*"
            oTextBox.Text = ""
            oTextBox.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
        End If
    End Sub

    ''' <summary>
    ''' An empty box gets its unmasked grey prompt back, and anything else is masked and drawn in
    ''' the normal window text colour.
    ''' </summary>
    Private Sub PWTextBoxleave(sender As Object, e As EventArgs) Handles txtPassword.Leave
        Dim oTextBox As TextBox = sender
        If String.IsNullOrEmpty(oTextBox.Text) Then
            oTextBox.PasswordChar = ""
            oTextBox.Text = Convert.ToString(oTextBox.Tag)
            oTextBox.ForeColor = Color.DimGray
        Else
            oTextBox.PasswordChar = "*"
            oTextBox.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
        End If
    End Sub

    ''' <summary>
    ''' Same prompt swap as the password box, without masking.
    ''' </summary>
    Private Sub TextBoxEnter(sender As Object, e As EventArgs) Handles txtUserEmail.Enter
        Dim oTextBox As TextBox = sender
        If oTextBox.Text = Convert.ToString(oTextBox.Tag) Then
            oTextBox.Text = ""
            oTextBox.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
        End If
    End Sub

    Private Sub TextBoxleave(sender As Object, e As EventArgs) Handles txtUserEmail.Leave
        Dim oTextBox As TextBox = sender
        If String.IsNullOrEmpty(oTextBox.Text) Then
            oTextBox.Text = Convert.ToString(oTextBox.Tag)
            oTextBox.ForeColor = Color.DimGray
        Else
            oTextBox.ForeColor = Color.FromKnownColor(KnownColor.WindowText)
        End If
    End Sub

    Private Sub cmdOK_Click(sender As Object, e As EventArgs) Handles btnOK.Click
        ' A box still holding its prompt counts as empty, so typing exactly the prompt text is
        ' rejected too, and the program name serves as the message caption.
        If txtUserEmail.Text = "" Or txtUserEmail.Text = txtUserEmail.Tag Then MessageBox.Show("You must enter an email address!", mstrLogonProgram, MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        If txtPassword.Text = "" Or txtPassword.Text = txtPassword.Tag Then MessageBox.Show("You must enter a password!", mstrLogonProgram, MessageBoxButtons.OK, MessageBoxIcon.Exclamation) : Exit Sub
        ' Only the email is kept, upper-cased, under a section built from the program name, such
        ' as "Cloud Payroll" for LogonProgram "Payroll". The returned object keeps the email as
        ' typed.
        SaveSetting("Melviza Logons", "Cloud " & mstrLogonProgram, "Email", UCase(Me.txtUserEmail.Text))
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.mcReturnCredentials = New clsLogonCredentials With {.strLogonEmail = Me.txtUserEmail.Text, .strLogonPassword = Me.txtPassword.Text}
        Me.Close()
    End Sub

    ''' <summary>
    ''' Leaves ReturnCredentials as Nothing and sets UserCancelled, which lets the caller tell a
    ''' cancel apart from a plain close.
    ''' </summary>
    Private Sub cmdCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.mcReturnCredentials = Nothing
        Me.mblnUserCancelled = True
        Me.Close()
    End Sub

    Public Property LogonProgram() As String
        Get
            Return mstrLogonProgram
        End Get
        Set(ByVal value As String)
            mstrLogonProgram = value
        End Set
    End Property

    Public Property LogonProgramVersion() As String
        Get
            Return mstrLogonProgramVersion
        End Get
        Set(ByVal value As String)
            mstrLogonProgramVersion = value
        End Set
    End Property

    Public Property FormComment() As String
        Get
            Return mstrFormComment
        End Get
        Set(ByVal value As String)
            mstrFormComment = value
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

    Public Property FenbenixLogoVisible() As Boolean
        Get
            Return mblnFenbenixLogoVisible
        End Get
        Set(ByVal value As Boolean)
            mblnFenbenixLogoVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Read after the dialog returns; it holds a value only when OK succeeded.
    ''' </summary>
    Public ReadOnly Property ReturnCredentials() As clsLogonCredentials
        Get
            Return mcReturnCredentials
        End Get
    End Property

    Public ReadOnly Property UserCancelled() As Boolean
        Get
            Return mblnUserCancelled
        End Get
    End Property

End Class
