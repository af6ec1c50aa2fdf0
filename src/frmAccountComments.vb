' A dialog for viewing, adding or editing one typed comment on a ledger account, stored through
' clsAccountComment. Before showing it, the caller sets DatabaseLogon, Ledger, Account, UserID and
' DataMode, plus CommentDateTime when editing. On load, "Edit" mode reads the stored comment; any
' other mode shows the logon's user name and today's date. Closing with DialogResult.OK runs
' SaveComment, and a failed save cancels the close so the user can correct the input. CommentSaved
' then tells the caller whether a write succeeded.
Imports System.Windows.Forms

Public Class frmAccountComments
    ''' <summary>
    ''' Supplies the connection, company code, user name and message-box title, so it must be set
    ''' before the form loads or saves.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mstrDataMode As String
    Private mstrComments As String = ""
    Private mstrLedger As String
    Private mstrAccount As String
    Private mstrUserID As String
    ''' <summary>
    ''' In edit mode this identifies the stored comment, and LoadComment parses it with
    ''' Convert.ToDateTime, so it must be a parseable date-time string.
    ''' </summary>
    Private mstrCommentDateTime As String
    ''' <summary>
    ''' Cleared at the start of every save attempt and set only after a successful Save.
    ''' </summary>
    Private mblnCommentSaved As Boolean

#Region " Form Events "
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        cboDescription.Items.Clear()
        cboDescription.Items.Add("EMAIL")
        cboDescription.Items.Add("PHONE")
        cboDescription.Items.Add("FAX")
        cboDescription.Items.Add("LETTER")
        cboDescription.Items.Add("Text")
        cboDescription.Items.Add("Statement")
        cboDescription.Items.Add("Other")

        ' Only "Edit" loads a stored comment; any other value, including Nothing, shows a blank
        ' new comment. SaveComment applies the same test when it picks the timestamp.
        If mstrDataMode = "Edit" Then
            LoadComment()
        Else
            lblUserData.Text = mdl.UserName
            lblDateData.Text = Format(Date.Today, "dd/MM/yyyy")
        End If

    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Only an OK result saves; Cancel or the window's close box discards the input without
        ' validation.
        If Me.DialogResult = DialogResult.OK Then
            If Not SaveComment() Then
                ' Keeping the form open lets the user fix a missing type or text, or retry after a
                ' failed write.
                e.Cancel = True
            End If
        End If

    End Sub

#End Region

    Private Sub LoadComment()

        Dim objComment As New clsAccountComment

        With objComment
            ' The key fields set here (company, ledger, account, timestamp and user) are the ones
            ' SaveComment sets again, and they select the record to read.
            .ConnectString = mdl.ConnectString
            .Company = mdl.CompanyCode
            .Ledger = mstrLedger
            .Account = mstrAccount
            .CommentDateTime = mstrCommentDateTime
            .Userid = mstrUserID
        End With

        ' On a failed read the error is shown but the form still opens, with the fields left as
        ' the designer set them.
        If Not objComment.Retrieve Then
            MessageBox.Show("Error loading comment!" & vbNewLine & objComment.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            cboDescription.Text = objComment.Description
            lblUserData.Text = objComment.Userid
            ' The stored value may include a time of day, but the label shows only day/month/year.
            lblDateData.Text = Format(Convert.ToDateTime(objComment.CommentDateTime), "dd/MM/yyyy")
            txtComments.Text = objComment.Comments
        End If

        objComment = Nothing

    End Sub

    Private Function SaveComment() As Boolean

        ' Failure is the default, so each early exit below returns False and FormClosing cancels
        ' the close.
        SaveComment = False
        mblnCommentSaved = False

        ' This tests the combo's text rather than a selected index, and an empty string is the
        ' only value rejected.
        If cboDescription.Text = "" Then
            MessageBox.Show("You must select a comment type!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        If txtComments.Text = "" Then
            MessageBox.Show("You must enter a comment!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Function
        End If

        Dim objComment As New clsAccountComment

        With objComment
            .ConnectString = mdl.ConnectString
            .Company = mdl.CompanyCode
            .Ledger = mstrLedger
            .Account = mstrAccount
            ' A new comment is stamped with the current time down to milliseconds in a year-first
            ' form, while an edit keeps the loaded timestamp.
            If DataMode <> "Edit" Then
                .CommentDateTime = Format(DateTime.Now, "yyyy-MM-dd HH:mm:ss.fff")
            Else
                .CommentDateTime = mstrCommentDateTime
            End If
            ' The saved user is the UserID property, even though a new comment's label shows the
            ' logon's user name.
            .Userid = mstrUserID

            .Description = cboDescription.Text
            .Comments = txtComments.Text

            ' The outcome of Save becomes this function's result, which decides whether the form
            ' may close.
            SaveComment = .Save

            If Not SaveComment Then
                MessageBox.Show("Error saving comment!" & vbNewLine & .ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Else
                mblnCommentSaved = True
            End If

        End With

        objComment = Nothing

    End Function

#Region " Properties "

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public Property DataMode() As String
        Get
            Return mstrDataMode
        End Get
        Set(ByVal Value As String)
            mstrDataMode = Value
        End Set
    End Property

    Public Property Comments() As String
        Get
            Return mstrComments
        End Get
        Set(ByVal Value As String)
            mstrComments = Value
        End Set
    End Property

    Public Property Ledger() As String
        Get
            Return mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property

    Public Property Account() As String
        Get
            Return mstrAccount
        End Get
        Set(ByVal Value As String)
            mstrAccount = Value
        End Set
    End Property

    Public Property UserID() As String
        Get
            Return mstrUserID
        End Get
        Set(ByVal Value As String)
            mstrUserID = Value
        End Set
    End Property

    Public Property CommentDateTime() As String
        Get
            Return mstrCommentDateTime
        End Get
        Set(ByVal Value As String)
            mstrCommentDateTime = Value
        End Set
    End Property

    Public ReadOnly Property CommentSaved() As Boolean
        Get
            Return mblnCommentSaved
        End Get
    End Property

#End Region

End Class
