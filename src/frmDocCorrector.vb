' Lets the user correct the accounting document number stored on one document, edited as a type
' box and a number box. The caller must set DatabaseLogon and DocumentNo before the form loads,
' because Me_Load uses them to build and retrieve the document held in mcDoc. When the form closes
' with OK, SanityCheck validates the boxes, the two parts are rejoined with a '.' and saved, and
' any failure cancels the close so the user can retry.
Imports FenbeNix
Imports FenbeNix.Net

Public Class frmDocCorrector

    Private mdl As clsDatabaseLogon
    Private mstrMyRegistryKey As String
    Private mstrDocumentNo As String
    ''' <summary>
    ''' Created and retrieved in Me_Load, then changed and saved in Me_FormClosing, so the save
    ''' writes back the same document object that was loaded.
    ''' </summary>
    Private mcDoc As clsTaltavelDocument

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return Me.mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            Me.mdl = Value
        End Set
    End Property

    Public WriteOnly Property MyRegistryKey() As String
        Set(ByVal Value As String)
            Me.mstrMyRegistryKey = Value
        End Set
    End Property
    Public Property DocumentNo() As String
        Get
            Return mstrDocumentNo
        End Get
        Set(value As String)
            mstrDocumentNo = value
        End Set
    End Property

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        mcDoc = New clsTaltavelDocument
        mcDoc.ConnectString = mdl.ConnectString
        mcDoc.Company = mdl.CompanyCode
        mcDoc.DocumentNo = Me.mstrDocumentNo
        ' On failure the user sees the retrieval error and DisableOKButton is called, leaving
        ' mcDoc unretrieved.
        If mcDoc.Retrieve(False, "") Then
            Me.txtDocType.Text = FenbeNix.Net.ssStrings.ssLeftOfChar(mcDoc.AccountingDocNum, ".")
            Me.txtDocNum.Text = FenbeNix.Net.ssStrings.ssRightOfChar(mcDoc.AccountingDocNum, ".")
        Else
            MessageBox.Show("Could not retrieve details for document " & Me.mstrDocumentNo & ":" & vbCrLf & mcDoc.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Me.DisableOKButton()
        End If

    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Only an OK result is validated and saved; any other result closes without writing
        ' anything.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            If Not Me.SanityCheck() Then
                ' Cancelling the close keeps the dialog open with the user's entries so they can
                ' be corrected.
                e.Cancel = True
                Exit Sub
            End If
            'OK then apply it to the FenbeNix doc
            mcDoc.AccountingDocNum = Me.txtDocType.Text & "." & Me.txtDocNum.Text
            If Not mcDoc.Save() Then
                MessageBox.Show("Could not save new details for document " & Me.mstrDocumentNo & ":" & vbCrLf & mcDoc.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                e.Cancel = True
            End If

        End If
    End Sub

    ''' <summary>
    ''' Checks run in order, and the first failure shows its message and returns False: both boxes
    ''' filled, the number parses as a Long, then the finance document exists. For example, number
    ''' '12a' stops at the parse check, so the lookup never runs.
    ''' </summary>
    Private Function SanityCheck() As Boolean
        If Me.txtDocType.Text = "" Then
            MessageBox.Show("You must enter a document type!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        If Me.txtDocNum.Text = "" Then
            MessageBox.Show("You must enter a document number!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Dim lngDocNum As Long
        If Not Long.TryParse(Me.txtDocNum.Text, lngDocNum) Then
            MessageBox.Show("You must enter a numeric value as the document number!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        ' Runs last, so lngDocNum only holds a successfully parsed whole number.
        If Not clsDreamLookups.FinanceDocumentExists(mdl, Me.txtDocType.Text, lngDocNum) Then
            MessageBox.Show("Finance document " & Me.txtDocType.Text & "." & Me.txtDocNum.Text & " doesn't exist!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End If
        Return True

    End Function

End Class
