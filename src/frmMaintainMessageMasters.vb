' Edits message master records: a list of existing messages on one side, and a details panel that
' is loaded from, and saved back through, a clsMessageMaster object. Selecting a single list entry
' retrieves that message into the controls. Adding starts a blank record with ID 0. Saving
' validates the controls, copies them into the object and calls Save; deleting calls Delete, then
' both reload the list. Three flags coordinate this: mblnLoading and mblnPopping stop the change
' handlers from firing while the code fills controls, and mblnDataChanged drives the save prompts
' on select, add, delete and close.
Option Explicit On

Imports System.Data.SqlClient
Imports FenbeNix.Net.ssControls
Imports FenbeNix.Net.ssDatabaseServices
Imports FenbeNix.Net.ssFileServices

Public Class frmMaintainMessageMasters
    Inherits Net.frmMasterWorkForm

    ''' <summary>
    ''' Every method reads the connection and app title from this logon, so the DatabaseLogon
    ''' property must be set before the form loads.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mblnShowAllOwners As Boolean
    Private mblnUseQuoting As Boolean

    ''' <summary>
    ''' True only while Me_Load fills the list, so the selection and change handlers ignore that
    ''' work.
    ''' </summary>
    Private mblnLoading As Boolean
    ''' <summary>
    ''' True while code fills or clears controls, so the change handlers do not mark data as changed
    ''' and the list handler does not reload details.
    ''' </summary>
    Private mblnPopping As Boolean
    ''' <summary>
    ''' Set once at load from whether the table has a LANGUAGE_CODE column; it gates every use of
    ''' the language combo.
    ''' </summary>
    Private mblnLanguage As Boolean

    Private mblnDataChanged As Boolean

    ''' <summary>
    ''' Zero marks a new, unsaved message; PopulateDetails skips filling controls when it is zero.
    ''' </summary>
    Private mintMessageID As Integer
    Private mstrMessageName As String
    Private mcMessage As clsMessageMaster

    Private mdbsPermissions As BindingSource
    Private mcbPermissions As SqlCommandBuilder
    Private mdsPermissions As DataSet
    Private mdaPermissions As SqlDataAdapter

    ''' <summary>
    ''' Fills the combos and the message list with nothing selected, leaves the details blank and
    ''' read-only for name and owner, and picks the help page by logon program. Other programs leave
    ''' WebHelpURL unset.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load
        mblnLoading = True

        mblnLanguage = ssFieldExists(mdl, "PCSDBA.M_MESSAGE_MASTERS", "LANGUAGE_CODE")

        PopulateCombos()
        clsTaltavelPopulate.PopulateMessageList(mdl, lstMessages, "")
        SelectAllOrNoneInListBox(lstMessages, False)

        mblnLoading = False

        txtName.ReadOnly = True
        txtOwner.ReadOnly = True
        txtOwner.TabStop = False

        ClearDetails()

        Select Case mdl.LogonProgram
            Case "Taltavel", "Taltavel Extra", "FenbeNix"
                WebHelpURL = "http://www2.helpdocs.example/Help/TaltavelExtra/Messaging/MaintMessages.htm"
            Case "Results Processor"
                WebHelpURL = "http://www2.helpdocs.example/Help/ResultsProcessor/MaintMessages.htm"
        End Select
    End Sub

    ''' <summary>
    ''' Choosing No discards edits and lets the form close; choosing Yes closes only if SaveMessage
    ''' succeeds, otherwise the close is cancelled.
    ''' </summary>
    Private Sub Me_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If mblnDataChanged Then
            If MessageBox.Show("Data has changed. Save Changes?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If Not SaveMessage() Then e.Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' A pending edit is offered for save first; if that save fails the handler stops, so the
    ''' edited details stay on screen while the list selection has already moved.
    ''' </summary>
    Private Sub lstMessages_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstMessages.SelectedIndexChanged
        If mblnLoading Then Exit Sub
        If mblnPopping Then Exit Sub

        If mblnDataChanged Then
            If MessageBox.Show("Data has changed. Save changes?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If Not SaveMessage() Then Exit Sub
            End If
        End If

        ClearDetails()

        ' Details are loaded only for exactly one selected item; with none or several selected the
        ' panel stays cleared.
        If lstMessages.SelectedItems.Count = 1 Then
            mintMessageID = CInt(lstMessages.SelectedValue)
            mstrMessageName = lstMessages.Text

            mcMessage = New clsMessageMaster With {.ConnectString = mdl.ConnectString, _
                                                   .AppTitle = clsFenbeNixCommonGlobals.gstrShortTitle, _
                                                   .MessageID = mintMessageID}
            ' If Retrieve fails the panel stays blank, but mcMessage still holds the object for
            ' that ID.
            If mcMessage.Retrieve Then
                PopulateDetails()
            End If

            btnDeleteMessage.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Any user edit in these controls flags unsaved data; the same guard is shared by the combo
    ''' and checkbox handlers below.
    ''' </summary>
    Private Sub txtBox_TextChanged(sender As Object, e As EventArgs) Handles txtName.TextChanged, txtOwner.TextChanged, txtSubject.TextChanged, txtBody.TextChanged, txtFooter.TextChanged, txtAttachment.TextChanged
        If mblnLoading Then Exit Sub
        If mblnPopping Then Exit Sub
        mblnDataChanged = True
    End Sub

    Private Sub cboCombo_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboMessageType.SelectedIndexChanged, cboStatus.SelectedIndexChanged, cboLanguage.SelectedIndexChanged
        If mblnLoading Then Exit Sub
        If mblnPopping Then Exit Sub
        mblnDataChanged = True
    End Sub

    Private Sub chkBox_CheckedChanged(sender As Object, e As EventArgs) Handles chkPrivate.CheckedChanged, chkDunning.CheckedChanged, chkQuoting.CheckedChanged
        If mblnLoading Then Exit Sub
        If mblnPopping Then Exit Sub
        mblnDataChanged = True
    End Sub

    ''' <summary>
    ''' Raised by the base work form; after a successful save it clears the panel and reloads the
    ''' list, so a new or renamed message appears with nothing selected.
    ''' </summary>
    Private Sub Me_TakeActionNow() Handles MyBase.TakeActionNow
        If SaveMessage() Then
            ClearDetails()
            mblnPopping = True
            clsTaltavelPopulate.PopulateMessageList(mdl, lstMessages, "")
            SelectAllOrNoneInListBox(lstMessages, False)
            mblnPopping = False
        End If
    End Sub

    ''' <summary>
    ''' Answering Yes saves the pending edits and, on success, skips starting a new message; if that
    ''' save fails the new blank message is started anyway.
    ''' </summary>
    Private Sub btnAddMessage_Click(sender As Object, e As EventArgs) Handles btnAddMessage.Click
        If mblnDataChanged Then
            If MessageBox.Show("Data has changed. Save changes instead?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If SaveMessage() Then Exit Sub
            End If
        End If

        SelectAllOrNoneInListBox(lstMessages, False)
        ClearDetails()

        ' An ID of 0 and a fresh clsMessageMaster make the next SaveMessage act on a new record;
        ' the name box becomes editable only here.
        mintMessageID = 0
        mcMessage = Nothing
        mstrMessageName = ""

        txtName.ReadOnly = False
        txtName.Focus()

        ' Defaults the status to the "A" code from column 0 of the status table, and the language
        ' to "en" from column 1 of the language table.
        SetComboValueFromColumn(cboStatus, 0, "A", False)
        If mblnLanguage Then SetComboValueFromColumn(cboLanguage, 1, "en", False)

        mcMessage = New clsMessageMaster With {.ConnectString = mdl.ConnectString, _
                                               .AppTitle = clsFenbeNixCommonGlobals.gstrShortTitle, _
                                               .MessageID = mintMessageID}
    End Sub

    Private Sub btnDeleteMessage_Click(sender As Object, e As EventArgs) Handles btnDeleteMessage.Click
        If mblnDataChanged Then
            If MessageBox.Show("Data has changed. Save changes instead?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then
                If SaveMessage() Then Exit Sub
            End If
        End If

        ' The prompt uses the name captured at selection, which is empty after Add or clearing.
        If MessageBox.Show("Delete message " & mstrMessageName & ". Are you sure?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) <> DialogResult.Yes Then Exit Sub
        If mcMessage Is Nothing Then Exit Sub

        ' On failure the details stay on screen and the list is not reloaded.
        If Not mcMessage.Delete Then
            MessageBox.Show("Error deleting message:" & vbNewLine & mcMessage.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ClearDetails()
        mblnPopping = True
        clsTaltavelPopulate.PopulateMessageList(mdl, lstMessages, "")
        SelectAllOrNoneInListBox(lstMessages, False)
        mblnPopping = False
    End Sub

    ''' <summary>
    ''' Opens the file locator in the folder of the current attachment, but only if that file
    ''' exists. An empty result leaves the text unchanged.
    ''' </summary>
    Private Sub btnAttachment_Click(sender As Object, e As EventArgs) Handles btnAttachment.Click
        Dim strCurFile As String = txtAttachment.Text
        Dim strFileCode As String = ""

        Dim strStartPath As String = ""
        If Not strCurFile = "" Then
            If ssFileExists(strCurFile) Then
                strStartPath = ssFilePathFromPathString(strCurFile)
            End If
        End If

        Dim strFile As String = ssLocateFile("Locate attachment file", strFileCode, True, strStartPath, strCurFile, "")

        If Not strFile = "" Then
            txtAttachment.Text = strFile
        End If
    End Sub

    ''' <summary>
    ''' Process.Start opens the attachment with whatever program the PC associates with it; the
    ''' inner handler reports a failure, and the outer one discards any error raised while
    ''' reporting.
    ''' </summary>
    Private Sub btnViewFile_Click(sender As Object, e As EventArgs) Handles btnViewFile.Click
        Dim strFilename As String = ""
        Dim strFileCode As String = ""

        strFilename = txtAttachment.Text

        Try
            Try
                Process.Start(strFilename)
            Catch ex As Exception
                MessageBox.Show("Your PC cannot open " & strFilename, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each combo starts with SelectedIndex -1, so ValidateSelections forces the user to choose a
    ''' type and status. The language combo is bound only when the column exists and is disabled
    ''' otherwise.
    ''' </summary>
    Private Sub PopulateCombos()
        Dim dtb As DataTable

        dtb = GetMessageTypeDatatable()
        cboMessageType.DataSource = dtb
        cboMessageType.ValueMember = "CODE"
        cboMessageType.DisplayMember = "DESCRIPTION"
        cboMessageType.SelectedIndex = -1

        dtb = GetActiveInactiveDatatable("Inactive", False, False)
        cboStatus.DataSource = dtb
        cboStatus.ValueMember = "CODE"
        cboStatus.DisplayMember = "DESCRIPTION"
        cboStatus.SelectedIndex = -1

        If mblnLanguage Then
            dtb = clsTaltavelPopulate.GetLanguages(mdl, False)
            cboLanguage.DataSource = dtb
            cboLanguage.ValueMember = "CODE"
            cboLanguage.DisplayMember = "DESCRIPTION"
            cboLanguage.SelectedIndex = -1
        Else
            cboLanguage.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Resets every control under mblnPopping and then clears the changed flag. Callers that set
    ''' mblnPopping themselves must do so after calling this, because it always resets it to False.
    ''' </summary>
    Private Sub ClearDetails()
        mblnPopping = True

        txtName.Text = ""
        cboMessageType.SelectedIndex = -1
        txtOwner.Text = ""
        txtSubject.Text = ""
        txtBody.Text = ""
        txtFooter.Text = ""
        chkPrivate.Checked = False
        chkDunning.Checked = False
        chkQuoting.Checked = False
        txtAttachment.Text = ""
        cboStatus.SelectedIndex = -1
        ' The language combo goes back to its first row rather than to no selection, so language
        ' never blocks validation after a clear.
        If mblnLanguage Then cboLanguage.SelectedIndex = 0

        mblnPopping = False
        mblnDataChanged = False
    End Sub

    ''' <summary>
    ''' Copies the retrieved object into the controls; the flag fields map "Y" to checked and any
    ''' other value to unchecked.
    ''' </summary>
    Private Sub PopulateDetails()
        If mintMessageID = 0 Then Exit Sub

        mblnPopping = True

        txtName.Text = mcMessage.MessageName
        SetComboValueFromColumn(cboMessageType, 0, mcMessage.MessageType, False)
        txtOwner.Text = mcMessage.MessageOwner
        txtSubject.Text = mcMessage.MessageSubject
        txtBody.Text = mcMessage.MessageBody
        txtFooter.Text = mcMessage.MessageFooter
        chkPrivate.Checked = mcMessage.MessageIsPrivate = "Y"
        chkDunning.Checked = mcMessage.MessageIsDunning = "Y"
        chkQuoting.Checked = mcMessage.MessageIsQuoting = "Y"
        txtAttachment.Text = mcMessage.MessageAttachment
        SetComboValueFromColumn(cboStatus, 0, mcMessage.MessageStatus, False)
        If mblnLanguage Then SetComboValueFromColumn(cboLanguage, 1, mcMessage.LanguageCode, False)

        txtName.ReadOnly = True

        mblnPopping = False
        mblnDataChanged = False
    End Sub

    ''' <summary>
    ''' Checks the fields in screen order and stops at the first failure, showing one message. Text
    ''' boxes get focus; combos do not. The attachment is optional, but a non-empty path must point
    ''' to an existing file.
    ''' </summary>
    Private Function ValidateSelections() As Boolean
        If txtName.Text = "" Then
            MessageBox.Show("You must enter a message name!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtName.Focus()
            Return False
        End If

        If cboMessageType.SelectedIndex < 0 Then
            MessageBox.Show("You must select a file type!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If txtSubject.Text = "" Then
            MessageBox.Show("You must enter a message subject!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtSubject.Focus()
            Return False
        End If

        If txtBody.Text = "" Then
            MessageBox.Show("You must enter a message body!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtBody.Focus()
            Return False
        End If

        If txtFooter.Text = "" Then
            MessageBox.Show("You must enter a message footer!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtFooter.Focus()
            Return False
        End If

        If cboStatus.SelectedIndex < 0 Then
            MessageBox.Show("You must select a status!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If

        If mblnLanguage Then
            If cboLanguage.SelectedIndex < 0 Then
                MessageBox.Show("You must select a language!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End If
        End If

        If txtAttachment.Text <> "" Then
            If Not ssFileExists(txtAttachment.Text) Then
                MessageBox.Show("The attachment file entered does not exist!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtAttachment.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Returns True only when validation passes and Save returns non-zero. Only then is
    ''' mblnDataChanged cleared, so a failed save leaves the prompts active.
    ''' </summary>
    Private Function SaveMessage() As Boolean
        Dim blnSaved As Boolean = False

        If Not ValidateSelections() Then Return blnSaved

        Try
            ' Any exception while copying or saving, including having no message object, is caught
            ' below and reported, and the method returns False.
            mcMessage.MessageName = txtName.Text
            mcMessage.MessageType = CStr(cboMessageType.SelectedValue)
            mcMessage.MessageOwner = txtOwner.Text
            mcMessage.MessageSubject = txtSubject.Text
            mcMessage.MessageBody = txtBody.Text
            mcMessage.MessageFooter = txtFooter.Text
            ' Checkbox states are stored as "Y" or "N", matching how PopulateDetails reads them
            ' back.
            If chkPrivate.Checked Then
                mcMessage.MessageIsPrivate = "Y"
            Else
                mcMessage.MessageIsPrivate = "N"
            End If
            If chkDunning.Checked Then
                mcMessage.MessageIsDunning = "Y"
            Else
                mcMessage.MessageIsDunning = "N"
            End If
            If chkQuoting.Checked Then
                mcMessage.MessageIsQuoting = "Y"
            Else
                mcMessage.MessageIsQuoting = "N"
            End If
            mcMessage.MessageAttachment = txtAttachment.Text
            mcMessage.MessageStatus = CStr(cboStatus.SelectedValue)
            ' The language code is written only when the column exists; otherwise the object's
            ' LanguageCode is left as it was.
            If mblnLanguage Then mcMessage.LanguageCode = CStr(cboLanguage.SelectedValue)

            ' Save takes the logon user name; a zero result is treated as failure and the object's
            ' ErrorMessage is shown.
            If mcMessage.Save(mdl.UserName) = 0 Then
                MessageBox.Show("Failed to save message:" & vbNewLine & mcMessage.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Else
                mblnDataChanged = False
                blnSaved = True
            End If
        Catch ex As Exception
            MessageBox.Show("Error saving message:" & vbNewLine & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        Return blnSaved
    End Function

    Public Property DatabaseLogon As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    ''' <summary>
    ''' Stored for callers; no code on this form reads it.
    ''' </summary>
    Public Property ShowAllOwners As Boolean
        Get
            Return mblnShowAllOwners
        End Get
        Set(value As Boolean)
            mblnShowAllOwners = value
        End Set
    End Property

    ''' <summary>
    ''' Stored for callers; the quoting checkbox is driven by the message record, not by this
    ''' property.
    ''' </summary>
    Public Property UseQuoting As Boolean
        Get
            Return mblnUseQuoting
        End Get
        Set(value As Boolean)
            mblnUseQuoting = value
        End Set
    End Property

End Class
