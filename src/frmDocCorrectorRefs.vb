' Lets a user correct the header details of one existing document: its reference, department,
' division, delivery date, the reference and comment fields, and the Intrastat fields. The caller
' sets DatabaseLogon, MyRegistryKey, DocumentNo and UDIMethod before the form loads, because the
' Load handler reads all of them. Load restores the window layout from HKCU, fills the combos,
' retrieves the document into mcDoc and shows it, then restores the checkbox settings. The
' TakeActionNow event runs SanityCheck and then SaveChanges, which can also copy the same values
' onto the related goods documents. Closing the form writes the layout and checkbox settings back
' to the registry.
Imports FenbeNix.Net

Public Class frmDocCorrectorRefs

#Region "private Member Variables"

    ''' <summary>
    ''' Database logon that supplies the connection string, company code and caption text; every
    ''' lookup and document object on this form uses it.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' HKCU key that holds this form's layout and checkbox settings; Load creates it before any
    ''' read, so it must be set before the form is shown.
    ''' </summary>
    Private mstrMyRegistryKey As String
    Private mstrDocumentNo As String
    Private mstrUDIMethod As String
    ''' <summary>
    ''' Header document being edited; Load creates it, PopulateDocument retrieves it, and
    ''' SaveChanges writes the control values back into it.
    ''' </summary>
    Private mcDoc As clsTaltavelDocument
    ''' <summary>
    ''' Set once per load; when False, SaveChanges leaves PaymentTermCode untouched on the header
    ''' and on the goods documents.
    ''' </summary>
    Private mblnPaymentTerms As Boolean

#End Region

#Region "Form events"

    ''' <summary>
    ''' The order matters: the combos must be filled before PopulateDocument can select values in
    ''' them, and chkGoods must be enabled or disabled before ApplySettings decides whether to
    ''' restore it.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '********************************
        'Form Loader
        '********************************

        'ensure form is captured in registry
        ssRegistryServices.ssCreateKeyInHKCU(mstrMyRegistryKey)

        'initialise form
        If ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Max", CStr(False), False) = "True" Then
            Me.WindowState = FormWindowState.Maximized
        Else
            ' The defaults are 0 for Top and Left and the current size for Height and Width, so
            ' the first opening keeps the designer size at the screen origin.
            Me.Top = CSng(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Top", "0", False))
            Me.Left = CSng(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Left", "0", False))
            Me.Height = CSng(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Height", CStr(Me.Size.Height), False))
            Me.Width = CSng(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Width", CStr(Me.Size.Width), False))
            Me.WindowState = FormWindowState.Normal
        End If

        'Does the documents table have a Payment terms column?
        mblnPaymentTerms = ssDatabaseServices.ssFieldExists(mdl, "dsdba.documents", "payment_term_code")

        Me.lblDepartment.Text = clsFenbeNixCommonGlobals.gcSS.LongDepartment

        'get documement details in to class and populate controls
        mcDoc = New clsTaltavelDocument
        mcDoc.ConnectString = mdl.ConnectString
        mcDoc.Company = mdl.CompanyCode
        mcDoc.DocumentNo = mstrDocumentNo
        PopulateCombos()
        If PopulateDocument() Then
            'adjust available options based on document type
            Select Case mcDoc.DocumentType
                ' Orders have no goods documents to update, so the option is disabled;
                ' ApplySettings and SaveSettings then skip the "Update Goods" value, which keeps
                ' the stored choice for invoice and credit documents unchanged.
                Case "SO", "PO"
                    Me.chkGoods.Enabled = False
                Case Else   'leave enabled for both Purchase and Sales Invoice and Credit documents
            End Select
            'Apply settings after determining chkGoods.Enabled
            ApplySettings()
        End If

    End Sub

    ''' <summary>
    ''' The "Max" flag is always written, but the bounds are only written in the Normal state, so a
    ''' maximised or minimised window never overwrites the last normal size and position.
    ''' </summary>
    Private Sub Me_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Max", CStr(Me.WindowState = FormWindowState.Maximized))
        If Me.WindowState = FormWindowState.Normal Then
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Top", CStr(Me.Top))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Left", CStr(Me.Left))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Height", CStr(Me.Height))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Width", CStr(Me.Width))
        End If
        SaveSettings()
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
        End If
    End Sub

    ''' <summary>
    ''' If the user declines the prompt, validation fails, or the save fails, the form stays open
    ''' with its edits intact; after a successful save it either closes or reloads the document to
    ''' show what was stored.
    ''' </summary>
    Private Sub Me_TakeActionNow() Handles Me.TakeActionNow

        If SanityCheck() = False Then Exit Sub
        If SaveChanges() = False Then Exit Sub
        If chkClose.Checked = True Then
            Me.Close()
        Else
            PopulateDocument()
        End If

    End Sub

#End Region

#Region "Form subs and functions"

    Private Sub ApplySettings()
        '********************************
        'apply saved settings
        '********************************
        Me.chkHideWarnings.Checked = CBool(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Hide Warnings", CStr(False), False))
        ' Only restored while chkGoods is enabled, so order documents keep it disabled and
        ' unchecked.
        If Me.chkGoods.Enabled = True Then Me.chkGoods.Checked = CBool(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Update Goods", CStr(False), False))
        Me.chkClose.Checked = CBool(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Close on Update", CStr(False), False))
    End Sub

    Private Sub PopulateCombos()
        '***********************************
        'Populate combos
        '***********************************
        clsTaltavelPopulate.PopulateDepartmentCombo(mdl, Me.cboDepartment, True, clsFenbeNixCommonGlobals.gcSS.LongDepartment, False, False, Nothing, "", False)
        clsTaltavelPopulate.PopulateDivisionCombo(mdl, Me.cboDivision, True, clsFenbeNixCommonGlobals.gcSS.LongDivision)
    End Sub

    ''' <summary>
    ''' Returns False without touching the controls when Retrieve fails. It runs on every load and
    ''' again after each save when the form stays open, so it must be able to run more than once on
    ''' the same controls.
    ''' </summary>
    Private Function PopulateDocument() As Boolean
        '************************************************************************************************
        'Populate controls with values from document header, returns if doc retrieved
        'Call SetUpField to hide or show field/label on screen accordingly
        '************************************************************************************************
        Dim blnOk As Boolean = False
        Dim dReader As DataRow
        Dim strPrefix As String
        Dim myUDISetting As clsTaltavelUDISetting

        ' Returns False when the document cannot be read; the message then shows the document's
        ' ErrorMessage.
        If mcDoc.Retrieve(False, "") = True Then

            Me.txtDocumentNo.Text = mstrDocumentNo
            Me.txtAccountTitle.Text = mcDoc.AccountTitle
            ' Shown as fixed text, for example a net value of 1234.5 becomes "1234.50"; these
            ' boxes are only displayed, and SaveChanges never reads them back.
            Me.txtDocDate.Text = Format(mcDoc.DocumentDate, "dd/MM/yyyy")
            Me.txtValue.Text = Format(mcDoc.DocumentNetValue, "0.00")
            Me.txtReference.Text = mcDoc.Reference

            ' The department is matched on combo column 1 but the division on column 0, to match
            ' how each combo was filled in PopulateCombos.
            ssControls.SetComboValueFromColumn(Me.cboDepartment, 1, mcDoc.Department, False)
            ssControls.SetComboValueFromColumn(Me.cboDivision, 0, mcDoc.Division, False)
            Me.dtpDelyDate.Value = mcDoc.DeliveryDate

            'get prototype of this document
            strPrefix = Microsoft.VisualBasic.Left(mcDoc.DocumentNo, 4)

            'setup to handle UDIs.
            dReader = clsTaltavelLookups.GetDocumentReferencesAsDatarow(mdl, mstrDocumentNo)

            'setup to handle UDIs for Comments control.
            Me.ucComments.DatabaseLogon = mdl
            ' The control properties are assigned before Prepare, and SetUpRefFields runs after it
            ' with mstrUDIMethod and the shared row.
            Me.ucComments.PrototypeID = mcDoc.PrototypeNo
            Me.ucComments.DocumentLabel = strPrefix
            Me.ucComments.RefsAndCommentsOnly = False
            Me.ucComments.Prepare()
            Me.ucComments.SetUpRefFields(mstrUDIMethod, True, Nothing, dReader, False, False, Nothing, Nothing, False, Nothing, False, False)

            ' Passes the document's current payment term to the comments control, which hands it
            ' back through PaymentTermCode when SaveChanges reads it.
            Me.ucComments.SetPaymentTerms(mcDoc.PaymentTermCode)

            'Hide the optional fields
            Me.ucComments.SetVisibility(False)
            '--
            'Setup to handle UDI's for Intrastat control
            Me.ucIntrastat.DatabaseLogon = mdl
            ' The Intrastat control is set up the same way as the comments control, from the same
            ' prototype, label and row.
            Me.ucIntrastat.PrototypeID = mcDoc.PrototypeNo
            Me.ucIntrastat.DocumentLabel = strPrefix
            Me.ucIntrastat.Prepare()
            Me.ucIntrastat.SetUpIstatFields(mstrUDIMethod, True, Nothing, dReader, False, False, Nothing, Nothing, False, Nothing, False)

            'Hide the optional fields
            Me.ucIntrastat.SetVisibility()

            'setup references
            '-- reference 
            myUDISetting =
              New clsTaltavelUDISetting With {
                .DatabaseLogon = mdl,
                .TextControl = Me.txtReference,
                .LabelControl = Me.lblReference,
                .PrototypeID = mcDoc.PrototypeNo,
                .FieldName = "REFERENCE",
                .ControlType = "TextBox",
                .InputMethod = clsFenbeNixCommonGlobals.gstrUDIMethodStandard
             }
            ' AppAndVersion(2) is the same value used as the caption of every message box on this
            ' form.
            myUDISetting.SetUpField(mdl.AppAndVersion(2), False, Nothing, False)
            myUDISetting = Nothing

            '--
            'department
            myUDISetting = New clsTaltavelUDISetting With
        {.DatabaseLogon = mdl,
         .ComboControl = Me.cboDepartment,
         .LabelControl = Me.lblDepartment,
         .PrototypeID = mcDoc.PrototypeNo,
         .FieldName = "DEPARTMENT",
         .FieldAlias = clsFenbeNixCommonGlobals.gcSS.LongDepartment,
         .ControlType = "Combo",
         .InputMethod = clsFenbeNixCommonGlobals.gstrUDIMethodStandard
        }
            myUDISetting.SetUpField(mdl.AppAndVersion(2), False, Nothing, False)
            myUDISetting = Nothing

            '-- division
            myUDISetting = New clsTaltavelUDISetting With
        {.DatabaseLogon = mdl,
         .ComboControl = Me.cboDivision,
         .LabelControl = Me.lblDivision,
         .PrototypeID = mcDoc.PrototypeNo,
         .FieldName = "DIVISION",
         .FieldAlias = clsFenbeNixCommonGlobals.gcSS.LongDivision,
         .ControlType = "Combo",
         .InputMethod = clsFenbeNixCommonGlobals.gstrUDIMethodStandard
        }
            myUDISetting.SetUpField(mdl.AppAndVersion(2), False, Nothing, False)
            myUDISetting = Nothing


            blnOk = True

        Else
            ' Names the document number and adds the document object's own error text on the next
            ' line.
            MessageBox.Show("Could Not retrieve details for document " & mstrDocumentNo & ": " & ControlChars.CrLf & mcDoc.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End If
        Return blnOk
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order: user confirmation, then the two sub-controls, then the
    ''' mandatory header fields. It returns False at the first failure, focusing the offending
    ''' control, and no later check runs.
    ''' </summary>
    Private Function SanityCheck() As Boolean
        '********************************************************************************************************************
        'Check the user's confirmation, the sub-controls and the mandatory header fields
        '********************************************************************************************************************
        Dim strFieldValue As String


        ' Ticking chkHideWarnings skips the Yes/No confirmation; answering No stops the save.
        If Me.chkHideWarnings.Checked = False Then
            If MessageBox.Show("This will update data in Taltavel." & vbLf & "Are you sure?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Return False
            End If
        End If

        'check all sub-control values are good
        If Me.ucComments.ValidateFields() = False Then
            Return False
        End If
        If Me.ucIntrastat.ValidateFields() = False Then
            Return False
        End If

        '******************************************************************************************************************************************
        'Trap if mandatory fields are empty
        '******************************************************************************************************************************************
        strFieldValue = clsTaltavelLookups.GetUDIFieldBehaviour(mdl, mcDoc.PrototypeNo, "Reference", False)
        If strFieldValue = "M" Then
            strFieldValue = txtReference.Text
            If strFieldValue = "" Then
                MessageBox.Show("You must enter a document reference!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtReference.Focus()
                Return False
            End If
        End If

        strFieldValue = clsTaltavelLookups.GetUDIFieldBehaviour(mdl, mcDoc.PrototypeNo, "Department", False)
        If strFieldValue = "M" Then
            ' A combo with no selection gives a Nothing SelectedValue and is treated as empty; the
            ' value "XXXX" also counts as no selection.
            If cboDepartment.SelectedValue Is Nothing Then
                strFieldValue = ""
            Else
                strFieldValue = cboDepartment.SelectedValue.ToString
            End If
            If strFieldValue = "" Or strFieldValue = "XXXX" Then
                MessageBox.Show("You must select a " & clsFenbeNixCommonGlobals.gcSS.LongDepartment & "!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cboDepartment.Focus()
                Return False
            End If
        End If

        strFieldValue = clsTaltavelLookups.GetUDIFieldBehaviour(mdl, mcDoc.PrototypeNo, "DIVISION", False)
        If strFieldValue = "M" Then
            If cboDivision.SelectedValue Is Nothing Then
                strFieldValue = ""
            Else
                strFieldValue = cboDivision.SelectedValue.ToString
            End If
            If strFieldValue = "" Or strFieldValue = "XXXX" Then
                MessageBox.Show("You must select a " & clsFenbeNixCommonGlobals.gcSS.LongDivision & "!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cboDivision.Focus()
                Return False
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Copies the control values into mcDoc, then, if chkGoods is ticked, copies the same values
    ''' onto each related goods document and saves each one, and finally saves mcDoc. The return
    ''' value is the result of mcDoc.Save, or False if an exception occurs.
    ''' </summary>
    Private Function SaveChanges() As Boolean
        '********************************************************************************************************************
        'Save the document header and, if selected, the related goods documents
        '********************************************************************************************************************
        Dim blnOk As Boolean = False
        Dim strValue As String
        Dim strMessage As String

        Try
            With mcDoc
                .Reference = Me.txtReference.Text
                ' SelectedValue is Nothing when nothing is selected, so ToString throws; the catch
                ' turns that case into an empty value.
                Try
                    strValue = Me.cboDepartment.SelectedValue.ToString
                Catch Ex As Exception
                    strValue = ""
                End Try
                ' The "XXXX" entry is stored as an empty department, which matches how SanityCheck
                ' treats it as no selection.
                If strValue = "XXXX" Then
                    strValue = ""
                End If
                .Department = strValue
                Try
                    strValue = Me.cboDivision.SelectedValue.ToString
                Catch Ex As Exception
                    strValue = ""
                End Try
                If strValue = "XXXX" Then
                    strValue = ""
                End If
                .Division = strValue
                .DeliveryDate = Me.dtpDelyDate.Value
                '
                'Reference fields
                '
                .Reference1 = Me.ucComments.Reference_1
                .Reference2 = Me.ucComments.Reference_2
                .Reference3 = Me.ucComments.Reference_3
                .Reference4 = Me.ucComments.Reference_4
                .Reference5 = Me.ucComments.Reference_5
                .Reference6 = Me.ucComments.Reference_6
                .DeliveryReference = Me.ucComments.DeliveryReference
                .CollectionReference = Me.ucComments.CollectionReference
                ' An unset date equals Nothing, which is DateTime's default value, so the document
                ' keeps its existing start and end dates unless the control holds one.
                If Me.ucComments.StartDate <> Nothing Then .StartDate = Me.ucComments.StartDate
                If Me.ucComments.EndDate <> Nothing Then .EndDate = Me.ucComments.EndDate
                .Comments = Me.ucComments.Comments()
                .InternalComments = Me.ucComments.InternalComments()
                If mblnPaymentTerms Then
                    .PaymentTermCode = Me.ucComments.PaymentTermCode()
                End If
                'Intrastat
                .DeliveryTerms = Me.ucIntrastat.Terms
                .Transport = Me.ucIntrastat.Transport
                .TransactionType = Me.ucIntrastat.TransactionType
                .CountryOfOrigin = Me.ucIntrastat.CountryOfOrigin
                .EuCountry = Me.ucIntrastat.CountryOfDestination
            End With
            ' Reset here so the success message gets no extra line when the goods option is not
            ' ticked.
            strValue = ""
            'set references on goods documents if option selected
            If Me.chkGoods.Checked = True Then
                Dim dtDocs As DataTable
                Dim srtCount1 As Short
                Dim srtCount2 As Short
                Dim i As Short
                ' The header type chooses which related goods type to fetch; a type not listed
                ' leaves the filter empty.
                Select Case mcDoc.DocumentType
                    Case "SI"
                        ' The filter is passed as a parenthesised, quoted list, for example
                        ' "('DS')".
                        strValue = "('DS')"     'All types of delivery goods documents
                    Case "SC"
                        strValue = "('CR')"     'Credit goods, returns credit notes
                    Case "PI"
                        strValue = "('GR')"     'Goods Receipt notes
                    Case "PC"
                        strValue = "('SR')"     'Supplier Returns notes
                End Select
                'get related documents
                dtDocs = clsTaltavelLookups.GetRelatedDocumentsAsDatatable(mdl, mcDoc.DocumentNo, strValue)
                srtCount1 = 0 : srtCount2 = 0
                ' srtCount1 counts goods documents that were saved; srtCount2 counts those that
                ' could not be retrieved or failed to save, so one bad document does not stop the
                ' rest.
                For i = 0 To dtDocs.Rows.Count - 1
                    'set references for each related goods doc
                    Dim mcGDoc As New clsTaltavelDocument
                    With mcGDoc
                        .ConnectString = mdl.ConnectString
                        .Company = mdl.CompanyCode
                        .DocumentNo = CStr(dtDocs.Rows(i).Item("DOCUMENT_NO"))
                    End With
                    If mcGDoc.Retrieve(False, "") Then
                        With mcGDoc
                            ' Each goods document receives exactly the same values as the header,
                            ' read again from the form controls.
                            .Reference = Me.txtReference.Text
                            Try
                                strValue = Me.cboDepartment.SelectedValue.ToString
                            Catch Ex As Exception
                                strValue = ""
                            End Try
                            If strValue = "XXXX" Then
                                strValue = ""
                            End If
                            .Department = strValue
                            Try
                                strValue = Me.cboDivision.SelectedValue.ToString
                            Catch Ex As Exception
                                strValue = ""
                            End Try
                            If strValue = "XXXX" Then
                                strValue = ""
                            End If
                            .Division = strValue
                            .DeliveryDate = Me.dtpDelyDate.Value
                            '
                            'Reference fields
                            .Reference1 = Me.ucComments.Reference_1
                            .Reference2 = Me.ucComments.Reference_2
                            .Reference3 = Me.ucComments.Reference_3
                            .Reference4 = Me.ucComments.Reference_4
                            .Reference5 = Me.ucComments.Reference_5
                            .Reference6 = Me.ucComments.Reference_6
                            .DeliveryReference = Me.ucComments.DeliveryReference
                            .CollectionReference = Me.ucComments.CollectionReference
                            If Me.ucComments.StartDate <> Nothing Then .StartDate = Me.ucComments.StartDate
                            If Me.ucComments.EndDate <> Nothing Then .EndDate = Me.ucComments.EndDate
                            .Comments = Me.ucComments.Comments()
                            .InternalComments = Me.ucComments.InternalComments()
                            If mblnPaymentTerms Then
                                .PaymentTermCode = Me.ucComments.PaymentTermCode()
                            End If
                            'Intrastat
                            .DeliveryTerms = Me.ucIntrastat.Terms
                            .Transport = Me.ucIntrastat.Transport
                            .TransactionType = Me.ucIntrastat.TransactionType
                            .CountryOfOrigin = Me.ucIntrastat.CountryOfOrigin
                            .EuCountry = Me.ucIntrastat.CountryOfDestination
                            'save this goods doc
                            If mcGDoc.Save Then
                                srtCount1 = srtCount1 + 1S
                            Else
                                srtCount2 = srtCount2 + 1S
                            End If
                        End With
                    Else
                        srtCount2 = srtCount2 + 1S
                    End If
                Next i
                ' For example, with three related documents where two save and one fails: "And 2
                ' related goods documents updated successfully and 1 failed to update."
                strValue = "And " & srtCount1 & " related goods documents updated successfully"
                If srtCount2 > 0 Then strValue = strValue & " and " & srtCount2 & " failed to update"
                strValue = strValue & "."
            End If

            ' The header is saved only after all goods documents have been processed, and its Save
            ' result becomes the method's return value.
            blnOk = mcDoc.Save
            strMessage = "Document updated OK."
            If strValue <> "" Then
                strMessage = strMessage & ControlChars.CrLf & strValue
            End If
            MessageBox.Show(strMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
        Catch Ex As Exception
            ' Outside test mode an exception shows no message and the method returns False; goods
            ' documents saved before the exception keep their changes.
            If mdl.TestMode = True Then
                MessageBox.Show("Error updating document(s):" & ControlChars.CrLf & Ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        End Try
        Return blnOk
    End Function

    ''' <summary>
    ''' Called from FormClosing; "Update Goods" is written only while chkGoods is enabled, matching
    ''' ApplySettings, so viewing an order never replaces the stored choice.
    ''' </summary>
    Private Sub SaveSettings()
        ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Hide Warnings", CStr(Me.chkHideWarnings.Checked))
        If Me.chkGoods.Enabled = True Then ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Update Goods", CStr(Me.chkGoods.Checked))
        ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Close on Update", CStr(Me.chkClose.Checked))
    End Sub

#End Region

#Region "Form property procedures"

    ''' <summary>
    ''' Must be set before the form loads, because Load uses it for the column check, the combos and
    ''' the document's connection.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public WriteOnly Property MyRegistryKey() As String
        Set(ByVal Value As String)
            mstrMyRegistryKey = Value
        End Set
    End Property

    ''' <summary>
    ''' Names the document that Load retrieves; it must be set before the form is shown.
    ''' </summary>
    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Input method passed to both user controls when their reference and Intrastat fields are set
    ''' up.
    ''' </summary>
    Public WriteOnly Property UDIMethod() As String
        Set(ByVal Value As String)
            mstrUDIMethod = Value
        End Set
    End Property

#End Region

End Class
