Imports FenbeNix
Imports FenbeNix.Net
''' <summary>
''' Panel for a document's six references, delivery and collection references, start and end
''' dates, payment terms and comments. Set DatabaseLogon, PrototypeID, DocumentLabel and the modes
''' first, then call Prepare, SetUpRefFields and SetVisibility, and call ValidateFields before
''' reading the values. References are free text, or a pick list when DSDBA.TEXT_FIELDS says so;
''' each field is hidden, disabled or made mandatory by the DSDBA.UDI rules of the prototype.
''' </summary>
Public Class ucComments


#Region " Variable Declarations "

    ''' <summary>
    ''' The logon supplies the connection string for the rule queries, the payment terms list and
    ''' the message box title (AppAndVersion(2)). Set it before Prepare and SetUpRefFields; the
    ''' Catch in SetUpRefFields also reads it.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' Used in the access rule lookups unless the prototype number is taken from the document row.
    ''' </summary>
    Private mshtPrototypeID As Short
    Private mstrDocumentLabel As String
    Private mblnRefsAndCommentsOnly As Boolean
    Private mblnNarrowMode As Boolean
    Private mblnDespatchMode As Boolean
    Private mblnQuotationMode As Boolean
    Private mblnSODKMode As Boolean
    Private mblnSavePaymentTerms As Boolean
    Private mblnTruncateRight As Boolean

    ' Captions set by the host; Nothing or "" keeps the UDI heading or the default text.
    Private mstrRefCaption(6) As String
    ''' <summary>
    ''' Host flags for references 1 to 6, with index 0 unused. ValidateFields ORs each one with the
    ''' matching rule flag, so the host can make a reference mandatory but cannot make a
    ''' rule-mandatory one optional.
    ''' </summary>
    Private mblnRefMandatory(6) As Boolean
    Private mstrDeliveryReferenceCaption As String
    Private mblnDeliveryReferenceMandatory As Boolean
    Private mstrStartDateCaption As String
    Private mblnStartDateMandatory As Boolean
    Private mstrEndDateCaption As String
    Private mblnEndDateMandatory As Boolean
    Private mstrCommentsCaption As String
    Private mblnCommentsMandatory As Boolean
    Private mstrInternalCommentsCaption As String
    Private mblnInternalCommentsMandatory As Boolean

    ' What the access rules of the last SetUpRefFields call decided (index 0 unused).
    Private mblnRefVisible(6) As Boolean
    ''' <summary>
    ''' True when the UDI setup left items in the combo. It decides whether SetRefValue, RefValue
    ''' and SetVisibility work with cboRefN or with txtRefN.
    ''' </summary>
    Private mblnRefIsCombo(6) As Boolean
    Private mblnRefRuleMandatory(6) As Boolean
    ''' <summary>
    ''' These start True, so a field counts as visible and optional until SetUpRefFields has read
    ''' its rule.
    ''' </summary>
    Private mblnDeliveryReferenceVisible As Boolean = True
    Private mblnDeliveryReferenceRuleMandatory As Boolean
    Private mblnCollectionReferenceVisible As Boolean = True
    Private mblnStartDateVisible As Boolean = True
    Private mblnStartDateRuleMandatory As Boolean
    Private mblnEndDateVisible As Boolean = True
    Private mblnEndDateRuleMandatory As Boolean
    Private mblnCommentsVisible As Boolean = True
    Private mblnCommentsRuleMandatory As Boolean
    Private mblnInternalCommentsVisible As Boolean = True
    Private mblnInternalCommentsRuleMandatory As Boolean

    ''' <summary>
    ''' The payment term set by SetPaymentTerms; returned unchanged when SavePaymentTerms is off.
    ''' </summary>
    Private mstrPaymentTermCode As String = ""

#End Region

    Private ReadOnly Property RefText(ByVal intIndex As Integer) As TextBox
        Get
            ' Finds txtRef1 to txtRef6 by name among the panel's direct child controls. A missing
            ' name gives Nothing, and the caller then fails on first use; RefCombo and RefLabel
            ' below work the same way.
            Return CType(Me.Controls("txtRef" & intIndex), TextBox)
        End Get
    End Property

    Private ReadOnly Property RefCombo(ByVal intIndex As Integer) As ComboBox
        Get
            Return CType(Me.Controls("cboRef" & intIndex), ComboBox)
        End Get
    End Property

    Private ReadOnly Property RefLabel(ByVal intIndex As Integer) As Label
        Get
            Return CType(Me.Controls("lblRef" & intIndex), Label)
        End Get
    End Property

    ''' <summary>
    ''' Clears the fields, lays the panel out for the modes and fills the payment terms combo. In
    ''' NarrowMode the comments sit under the references; with RefsAndCommentsOnly the dates,
    ''' delivery and collection references and payment terms are left out.
    ''' </summary>
    Public Sub Prepare()

        ' Every reference is reset to a visible text box with no pick list, so a panel reused for
        ' another document starts clean before SetUpRefFields decides again.
        For i As Integer = 1 To 6
            RefText(i).Text = ""
            RefText(i).Visible = True
            RefCombo(i).Visible = False
            mblnRefVisible(i) = True
            mblnRefIsCombo(i) = False
        Next
        txtDeliveryReference.Text = ""
        txtCollectionReference.Text = ""
        ' Unticking the pickers means no date. StartDate and EndDate then return Nothing, and a
        ' mandatory date check fails.
        dtpStartDate.Checked = False
        dtpEndDate.Checked = False
        txtComments.Text = ""
        txtInternalComments.Text = ""
        ' The code is cleared so that a previous document's payment term does not carry over.
        mstrPaymentTermCode = ""

        ' Fixed coordinates place both comment boxes side by side under the references, the left
        ' one at x 3 and the right one at x 278, both from y 168. The panel shrinks to 540 by 264.
        ' Turning NarrowMode off later does not restore the layout.
        If mblnNarrowMode Then
            lblComments.Location = New Point(3, 168)
            txtComments.Location = New Point(3, 184)
            lblInternalComments.Location = New Point(278, 168)
            txtInternalComments.Location = New Point(278, 184)
            txtComments.Width = 265
            txtInternalComments.Width = 253
            Me.Width = 540
            Me.Height = 264
        End If

        ' With RefsAndCommentsOnly the combo is left unfilled, so SetPaymentTerms then finds
        ' nothing to select.
        If Not mblnRefsAndCommentsOnly Then
            clsTaltavelPopulate.PopulatePaymentTermsCombo(mdl, cboPaymentTerms)
        End If

    End Sub

    ''' <summary>
    ''' Reads the access rules and text-field settings of every field, then loads the values from
    ''' the first source given: prototype row, prototype object, then (existing documents) the
    ''' quotation object, document object or document row. blnReadOnly disables every field and
    ''' blnUseYellow tints mandatory references.
    ''' </summary>
    Public Sub SetUpRefFields(ByVal strInputMethod As String, _
                              ByVal blnExistingDoc As Boolean, _
                              Optional ByVal drPrototype As DataRow = Nothing, _
                              Optional ByVal drDocument As DataRow = Nothing, _
                              Optional ByVal blnPrototypeFromDocDatarow As Boolean = False, _
                              Optional ByVal blnUseDocObject As Boolean = False, _
                              Optional ByVal clsDoc As clsDocument = Nothing, _
                              Optional ByVal clsPT As clsPrototype = Nothing, _
                              Optional ByVal blnUseQuoteObject As Boolean = False, _
                              Optional ByVal clsQuote As clsQuotation = Nothing, _
                              Optional ByVal blnReadOnly As Boolean = False, _
                              Optional ByVal blnUseYellow As Boolean = False)

        Dim intPrototypeNo As Integer
        Dim sdcDB As New SqlClient.SqlConnection

        Try
            If blnPrototypeFromDocDatarow Then
                ' Taking the number from the document row needs drDocument with a PROTOTYPE_NO
                ' column. Otherwise the exception lands in the Catch below and the rest of the
                ' setup is skipped.
                intPrototypeNo = CInt(drDocument("PROTOTYPE_NO"))
            Else
                intPrototypeNo = mshtPrototypeID
            End If

            '-- references: headings and pick lists from TEXT_FIELDS, access from UDI
            For i As Integer = 1 To 6
                Dim myUDISetting As New clsTaltavelUDISetting With {
                    .DatabaseLogon = mdl,
                    .TextControl = RefText(i),
                    .ComboControl = RefCombo(i),
                    .LabelControl = RefLabel(i),
                    .PrototypeID = intPrototypeNo,
                    .DocumentLabel = mstrDocumentLabel,
                    .FieldName = "REFERENCE_" & i,
                    .ControlType = "TextBox",
                    .InputMethod = strInputMethod
                }
                ' The combo is emptied before SetUpField, so its item count afterwards shows only
                ' what this field's settings added. A single item is enough for the reference to
                ' be treated as a pick list.
                RefCombo(i).DataSource = Nothing
                RefCombo(i).Items.Clear()
                myUDISetting.SetUpField(mdl.AppAndVersion(2), False, drDocument, blnUseYellow)

                ' A pick list (LB) or yes/no (CB) field fills the combo, which then takes the
                ' text box's place.
                mblnRefIsCombo(i) = (RefCombo(i).Items.Count > 0)
                ' The hidden state is read back from the alias text: an alias ending in "
                ' (hidden)" marks a reference that the rules hide.
                mblnRefVisible(i) = Not myUDISetting.FieldAlias.EndsWith(" (hidden)")
                mblnRefRuleMandatory(i) = myUDISetting.FieldMandatory
                ' The combo copies the enabled state SetUpField gave the text box, so a disabled
                ' reference stays disabled whichever control is shown.
                RefCombo(i).Enabled = RefText(i).Enabled
                ' A host caption replaces the heading but keeps the " (hidden)" marker for a
                ' hidden reference. An empty or Nothing caption leaves the label as SetUpField set
                ' it.
                If mstrRefCaption(i) <> "" Then
                    RefLabel(i).Text = mstrRefCaption(i) & If(mblnRefVisible(i), "", " (hidden)")
                End If
                myUDISetting = Nothing
            Next

            '-- the other fields: access from UDI only
            sdcDB.ConnectionString = mdl.ConnectString
            ' One open connection serves the six ApplyAccessRule queries below. It is closed in
            ' Finally even when a step throws.
            sdcDB.Open()

            ' If with two arguments replaces only Nothing. A caption set to "" therefore reaches
            ' ApplyAccessRule, which builds a caption from the field name instead.
            ApplyAccessRule(sdcDB, strInputMethod, intPrototypeNo, "DELIVERY_REFERENCE", txtDeliveryReference, lblDeliveryReference, _
                            If(mstrDeliveryReferenceCaption, "Delivery Ref"), mblnDeliveryReferenceVisible, mblnDeliveryReferenceRuleMandatory)
            ' The collection reference has no host mandatory flag and ValidateFields never checks
            ' it, so the mandatory result of its rule is discarded.
            Dim blnDummy As Boolean
            ApplyAccessRule(sdcDB, strInputMethod, intPrototypeNo, "COLLECTION_REFERENCE", txtCollectionReference, lblCollectionReference, _
                            "Collection Ref", mblnCollectionReferenceVisible, blnDummy)
            ApplyAccessRule(sdcDB, strInputMethod, intPrototypeNo, "START_DATE", dtpStartDate, lblStartDate, _
                            If(mstrStartDateCaption, "Start Date"), mblnStartDateVisible, mblnStartDateRuleMandatory)
            ApplyAccessRule(sdcDB, strInputMethod, intPrototypeNo, "END_DATE", dtpEndDate, lblEndDate, _
                            If(mstrEndDateCaption, "End Date"), mblnEndDateVisible, mblnEndDateRuleMandatory)
            ApplyAccessRule(sdcDB, strInputMethod, intPrototypeNo, "COMMENTS", txtComments, lblComments, _
                            If(mstrCommentsCaption, "Comments"), mblnCommentsVisible, mblnCommentsRuleMandatory)
            ApplyAccessRule(sdcDB, strInputMethod, intPrototypeNo, "INTERNAL_COMMENTS", txtInternalComments, lblInternalComments, _
                            If(mstrInternalCommentsCaption, "Internal Comments"), mblnInternalCommentsVisible, mblnInternalCommentsRuleMandatory)

            '-- values
            If Not drPrototype Is Nothing Then
                ' From a prototype only the references and comments are loaded. The delivery
                ' reference, dates, internal comments and payment term keep what Prepare cleared.
                For i As Integer = 1 To 6
                    SetRefValue(i, RowText(drPrototype, "REFERENCE_" & i))
                Next
                txtComments.Text = RowText(drPrototype, "COMMENTS")
            ElseIf Not clsPT Is Nothing Then
                For i As Integer = 1 To 6
                    SetRefValue(i, clsPT.Reference(CShort(i)))
                Next
                ' Concatenating "" turns a Nothing value into an empty string, and each object
                ' property below is handled the same way.
                txtComments.Text = clsPT.Comments & ""
            ElseIf blnExistingDoc Then
                If blnUseQuoteObject Then
                    ' blnUseQuoteObject needs clsQuote, and blnUseDocObject needs clsDoc; a
                    ' Nothing object throws into the Catch. The quotation supplies no collection
                    ' reference, so that box stays empty.
                    SetRefValue(1, clsQuote.Reference1) : SetRefValue(2, clsQuote.Reference2)
                    SetRefValue(3, clsQuote.Reference3) : SetRefValue(4, clsQuote.Reference4)
                    SetRefValue(5, clsQuote.Reference5) : SetRefValue(6, clsQuote.Reference6)
                    txtDeliveryReference.Text = clsQuote.DeliveryReference & ""
                    SetDate(dtpStartDate, clsQuote.StartDate)
                    SetDate(dtpEndDate, clsQuote.EndDate)
                    txtComments.Text = clsQuote.Comments & ""
                    txtInternalComments.Text = clsQuote.InternalComments & ""
                    mstrPaymentTermCode = clsQuote.PaymentTermCode & ""
                ElseIf blnUseDocObject Then
                    SetRefValue(1, clsDoc.Reference1) : SetRefValue(2, clsDoc.Reference2)
                    SetRefValue(3, clsDoc.Reference3) : SetRefValue(4, clsDoc.Reference4)
                    SetRefValue(5, clsDoc.Reference5) : SetRefValue(6, clsDoc.Reference6)
                    txtDeliveryReference.Text = clsDoc.DeliveryReference & ""
                    txtCollectionReference.Text = clsDoc.CollectionReference & ""
                    SetDate(dtpStartDate, clsDoc.StartDate)
                    SetDate(dtpEndDate, clsDoc.EndDate)
                    ' The document's external comments fill the Comments box, and its internal
                    ' comments fill the Internal Comments box.
                    txtComments.Text = clsDoc.ExtComments & ""
                    txtInternalComments.Text = clsDoc.IntComments & ""
                    mstrPaymentTermCode = clsDoc.PaymentTermCode & ""
                ElseIf Not drDocument Is Nothing Then
                    For i As Integer = 1 To 6
                        SetRefValue(i, RowText(drDocument, "REFERENCE_" & i))
                    Next
                    txtDeliveryReference.Text = RowText(drDocument, "DELIVERY_REFERENCE")
                    txtCollectionReference.Text = RowText(drDocument, "COLLECTION_REFERENCE")
                    ' A date is loaded only when its column exists and is not null. A row without
                    ' it, or with an empty date, leaves the picker unticked.
                    If drDocument.Table.Columns.Contains("START_DATE") AndAlso Not drDocument.IsNull("START_DATE") Then SetDate(dtpStartDate, CDate(drDocument("START_DATE")))
                    If drDocument.Table.Columns.Contains("END_DATE") AndAlso Not drDocument.IsNull("END_DATE") Then SetDate(dtpEndDate, CDate(drDocument("END_DATE")))
                    txtComments.Text = RowText(drDocument, "COMMENTS")
                    txtInternalComments.Text = RowText(drDocument, "INTERNAL_COMMENTS")
                    mstrPaymentTermCode = RowText(drDocument, "PAYMENT_TERM_CODE")
                End If
                ' A payment term is selected here only for existing documents, and only when a
                ' code was found. An empty code leaves the combo as Prepare filled it.
                If mstrPaymentTermCode <> "" Then SetPaymentTerms(mstrPaymentTermCode)
            End If

            ' Read-only is applied last so it overrides the access rules.
            If blnReadOnly Then
                For i As Integer = 1 To 6
                    RefText(i).Enabled = False
                    RefCombo(i).Enabled = False
                Next
                txtDeliveryReference.Enabled = False
                txtCollectionReference.Enabled = False
                dtpStartDate.Enabled = False
                dtpEndDate.Enabled = False
                txtComments.Enabled = False
                txtInternalComments.Enabled = False
                ' Read-only also disables the payment terms combo, whatever the modes.
                cboPaymentTerms.Enabled = False
            End If
        Catch ex As Exception
            ' The message is the only report of a failure. Fields not yet reached keep their
            ' earlier state, and read-only is not applied when the error came first.
            MessageBox.Show("Error setting up references and comments: " & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' Close does nothing on a connection that never opened, so this also runs after an
            ' early failure.
            sdcDB.Close()
            sdcDB = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' ACCESS_ALLOWED of the field's UDI rule: N hides the field, D shows it disabled, M makes it
    ''' mandatory; no rule leaves it enabled, visible and optional. The label shows strCaption.
    ''' </summary>
    Private Sub ApplyAccessRule(ByVal sdcDB As SqlClient.SqlConnection, ByVal strInputMethod As String, ByVal intPrototypeNo As Integer, _
                                ByVal strFieldName As String, ByVal ctlField As Control, ByVal lblField As Label, ByVal strCaption As String, _
                                ByRef blnVisible As Boolean, ByRef blnMandatory As Boolean)

        Dim strSQL As String
        Dim dstLookup As New DataSet("dsLookup")

        ' Defaults are set before the query. A field with no rule row, or with a value other than
        ' N, D or M, therefore ends enabled, visible and optional, whatever an earlier call
        ' decided.
        ctlField.Enabled = True
        blnVisible = True
        blnMandatory = False
        ' An empty caption is built from the field name, with underscores turned into spaces, by
        ' ssStrings.ssSentenceCase.
        If strCaption = "" Then strCaption = ssStrings.ssSentenceCase(Replace(strFieldName, "_", " "), True, False, False, False)
        lblField.Text = strCaption

        ' Parameters keep the field name, prototype number and input method out of the SQL text.
        ' When several rows match, only the first one is read.
        strSQL = "SELECT ACCESS_ALLOWED FROM DSDBA.UDI"
        strSQL &= " WHERE FIELD_NAME = @FieldName"
        strSQL &= " AND PROTOTYPE_NO = @PrototypeNo"
        strSQL &= " AND INPUT_METHOD = @InputMethod"

        Dim sdcCommand As New SqlClient.SqlCommand(strSQL, sdcDB)
        sdcCommand.Parameters.AddWithValue("@FieldName", strFieldName)
        sdcCommand.Parameters.AddWithValue("@PrototypeNo", intPrototypeNo)
        ' A Nothing input method is sent as "", which matches only rules stored with an empty
        ' INPUT_METHOD.
        sdcCommand.Parameters.AddWithValue("@InputMethod", If(strInputMethod, ""))
        Dim sdaLookup As New SqlClient.SqlDataAdapter
        sdaLookup.SelectCommand = sdcCommand
        sdaLookup.Fill(dstLookup, "Lookup")

        ' The data set is new, so Tables(0) is the "Lookup" table just filled.
        If dstLookup.Tables(0).Rows.Count > 0 Then
            Select Case dstLookup.Tables(0).Rows(0)("ACCESS_ALLOWED").ToString
                Case "N"
                    ctlField.Enabled = False
                    ' With this setting at "Y" the label keeps the caption plus " (hidden)";
                    ' otherwise the label is blanked. The field is disabled either way.
                    If gcUO.UDIShowHiddenAsHidden = "Y" Then
                        lblField.Text = strCaption & " (hidden)"
                    Else
                        lblField.Text = ""
                    End If
                    ' A False value hides the field in SetVisibility unless show-hidden is asked
                    ' for, and it removes the field from the mandatory checks in ValidateFields.
                    blnVisible = False
                Case "D"
                    ctlField.Enabled = False
                Case "M"
                    ' M sets only the mandatory flag. The field stays enabled and visible.
                    blnMandatory = True
            End Select
        End If

    End Sub

    Private Shared Function RowText(ByVal dr As DataRow, ByVal strColumn As String) As String
        ' A missing column and DBNull both read as "", so rows of different shapes can be passed
        ' in. Other values go through CStr.
        If Not dr.Table.Columns.Contains(strColumn) Then Return ""
        If dr.IsNull(strColumn) Then Return ""
        Return CStr(dr(strColumn))
    End Function

    Private Sub SetRefValue(ByVal intIndex As Integer, ByVal strValue As String)
        If strValue Is Nothing Then strValue = ""
        If mblnRefIsCombo(intIndex) Then
            ' A stored value replaces the placeholder; a yes/no field with no value reads "No".
            If strValue = "" Then
                ' A list of exactly three items whose second item is "No" is taken as the yes/no
                ' list and shows "No". For any other list an empty value leaves the combo as
                ' SetUpField left it.
                If RefCombo(intIndex).Items.Count = 3 AndAlso RefCombo(intIndex).Items(1).ToString = "No" Then RefCombo(intIndex).Text = "No"
            Else
                RefCombo(intIndex).Text = strValue
            End If
        Else
            RefText(intIndex).Text = strValue
        End If
    End Sub

    Private Shared Sub SetDate(ByVal dtp As DateTimePicker, ByVal dtmValue As Date)
        ' Nothing (Date.MinValue) and any date before the picker's MinDate untick the picker
        ' instead of being assigned to Value, which throws for dates outside MinDate to MaxDate.
        ' For example, a blank object date leaves the picker unticked.
        If dtmValue = Nothing OrElse dtmValue < dtp.MinDate Then
            dtp.Checked = False
        Else
            dtp.Value = dtmValue
            dtp.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Selects the payment term by its code and keeps the code for PaymentTermCode.
    ''' </summary>
    Public Sub SetPaymentTerms(ByVal strPaymentTermCode As String)

        ' The code is kept even when the combo has no matching entry, so PaymentTermCode without
        ' SavePaymentTerms still returns it.
        mstrPaymentTermCode = If(strPaymentTermCode, "")
        ' Matching the code against column 1 of the combo's data is left to
        ' ssControls.SetComboValueFromColumn.
        ssControls.SetComboValueFromColumn(cboPaymentTerms, 1, mstrPaymentTermCode, False)

    End Sub

    ''' <summary>
    ''' Call after SetUpRefFields. Shows each field as its access rule allows (blnShowHidden shows
    ''' the hidden ones too, disabled), the collection reference only in DespatchMode and the
    ''' payment terms only with SavePaymentTerms; with RefsAndCommentsOnly only the references
    ''' and comments are shown.
    ''' </summary>
    Public Sub SetVisibility(ByVal blnShowHidden As Boolean)

        For i As Integer = 1 To 6
            ' For each reference exactly one of the text box and the combo is shown. The reference
            ' labels are not changed here and keep the caption or marker set earlier.
            Dim blnShow As Boolean = mblnRefVisible(i) Or blnShowHidden
            RefText(i).Visible = blnShow And Not mblnRefIsCombo(i)
            RefCombo(i).Visible = blnShow And mblnRefIsCombo(i)
        Next

        Dim blnOthers As Boolean = Not mblnRefsAndCommentsOnly
        txtDeliveryReference.Visible = blnOthers And (mblnDeliveryReferenceVisible Or blnShowHidden)
        ' The labels of these fields follow only the mode flags, not the access rules.
        ' ApplyAccessRule has already blanked or marked the label of a hidden field.
        lblDeliveryReference.Visible = blnOthers
        ' The collection reference also needs DespatchMode to be shown, although SetUpRefFields
        ' loads its value in any mode.
        txtCollectionReference.Visible = blnOthers And mblnDespatchMode And (mblnCollectionReferenceVisible Or blnShowHidden)
        lblCollectionReference.Visible = blnOthers And mblnDespatchMode
        dtpStartDate.Visible = blnOthers And (mblnStartDateVisible Or blnShowHidden)
        lblStartDate.Visible = blnOthers
        dtpEndDate.Visible = blnOthers And (mblnEndDateVisible Or blnShowHidden)
        lblEndDate.Visible = blnOthers
        ' The access rules play no part for payment terms; only the two mode flags decide.
        cboPaymentTerms.Visible = blnOthers And mblnSavePaymentTerms
        lblPaymentTerms.Visible = blnOthers And mblnSavePaymentTerms
        ' The comment boxes can be shown in every mode, and their labels are left as they are.
        txtComments.Visible = mblnCommentsVisible Or blnShowHidden
        txtInternalComments.Visible = mblnInternalCommentsVisible Or blnShowHidden

    End Sub

    ''' <summary>
    ''' Checks the mandatory fields (by the host's flags or the access rules) that are shown, and
    ''' that the end date is not before the start date. Stops at the first failure with a message.
    ''' </summary>
    Public Function ValidateFields() As Boolean

        For i As Integer = 1 To 6
            ' A field hidden by its rule is never required, even when blnShowHidden displayed it.
            ' The checks run in this order: references 1 to 6, delivery reference, start date, end
            ' date, comments, internal comments.
            If (mblnRefMandatory(i) Or mblnRefRuleMandatory(i)) And mblnRefVisible(i) Then
                ' RefValue turns the placeholders into "", so an untouched pick list fails. A
                ' reference is not trimmed here, so a value of blanks passes unless TruncateRight
                ' is on.
                If RefValue(i) = "" Then
                    MessageBox.Show("You must enter something in the " & RefLabel(i).Text & " field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    If mblnRefIsCombo(i) Then RefCombo(i).Focus() Else RefText(i).Focus()
                    Return False
                End If
            End If
        Next

        ' With RefsAndCommentsOnly the delivery reference and the dates are not checked at all.
        ' The collection reference is checked in no mode.
        If Not mblnRefsAndCommentsOnly Then
            If (mblnDeliveryReferenceMandatory Or mblnDeliveryReferenceRuleMandatory) And mblnDeliveryReferenceVisible And Trim(txtDeliveryReference.Text) = "" Then
                MessageBox.Show("You must enter something in the " & lblDeliveryReference.Text & " field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtDeliveryReference.Focus()
                Return False
            End If
            ' For a date, mandatory means the picker is ticked; the date itself is not tested.
            If (mblnStartDateMandatory Or mblnStartDateRuleMandatory) And mblnStartDateVisible And Not dtpStartDate.Checked Then
                MessageBox.Show("You must enter a date in the " & lblStartDate.Text & " field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dtpStartDate.Focus()
                Return False
            End If
            If (mblnEndDateMandatory Or mblnEndDateRuleMandatory) And mblnEndDateVisible And Not dtpEndDate.Checked Then
                MessageBox.Show("You must enter a date in the " & lblEndDate.Text & " field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                dtpEndDate.Focus()
                Return False
            End If
            ' The order check runs whenever both pickers are ticked, even when a date is hidden or
            ' optional. It compares days only, so on the same day an end time earlier than the
            ' start time passes.
            If dtpStartDate.Checked And dtpEndDate.Checked Then
                If dtpEndDate.Value.Date < dtpStartDate.Value.Date Then
                    MessageBox.Show("The end date cannot be before the start date.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    dtpEndDate.Focus()
                    Return False
                End If
            End If
        End If

        ' The comment boxes are checked in every mode, after all the other fields.
        If (mblnCommentsMandatory Or mblnCommentsRuleMandatory) And mblnCommentsVisible And Trim(txtComments.Text) = "" Then
            MessageBox.Show("You must enter something in the " & lblComments.Text & " field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtComments.Focus()
            Return False
        End If
        If (mblnInternalCommentsMandatory Or mblnInternalCommentsRuleMandatory) And mblnInternalCommentsVisible And Trim(txtInternalComments.Text) = "" Then
            MessageBox.Show("You must enter something in the " & lblInternalComments.Text & " field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            txtInternalComments.Focus()
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' The reference as entered: the combo's text for a pick list (its placeholder reads ""), the
    ''' text box otherwise; trailing blanks cut with TruncateRight.
    ''' </summary>
    Private Function RefValue(ByVal intIndex As Integer) As String
        Dim strValue As String
        If mblnRefIsCombo(intIndex) Then
            strValue = RefCombo(intIndex).Text
            ' These literals must match the placeholder texts the UDI setup puts in the combo. Any
            ' other text counts as the value.
            If strValue = "<Select an Entry>" Or strValue = "<Select Yes or No>" Then strValue = ""
        Else
            strValue = RefText(intIndex).Text
        End If
        ' The value goes through Finish, so TruncateRight applies to references as it does to the
        ' other text fields.
        Return Finish(strValue)
    End Function

    Private Function Finish(ByVal strValue As String) As String
        If strValue Is Nothing Then Return ""
        ' Only trailing blanks are cut, so "  AB  " returns "  AB".
        If mblnTruncateRight Then Return strValue.TrimEnd()
        Return strValue
    End Function

#Region " Properties "

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    Public Property PrototypeID() As Short
        Get
            Return mshtPrototypeID
        End Get
        Set(ByVal value As Short)
            mshtPrototypeID = value
        End Set
    End Property

    ''' <summary>
    ''' The document label whose TEXT_FIELDS give the reference headings and pick lists.
    ''' </summary>
    Public Property DocumentLabel() As String
        Get
            Return mstrDocumentLabel
        End Get
        Set(ByVal value As String)
            mstrDocumentLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Read by Prepare, SetVisibility and ValidateFields. Set it before Prepare and keep it until
    ''' the values have been read.
    ''' </summary>
    Public Property RefsAndCommentsOnly() As Boolean
        Get
            Return mblnRefsAndCommentsOnly
        End Get
        Set(ByVal value As Boolean)
            mblnRefsAndCommentsOnly = value
        End Set
    End Property

    ''' <summary>
    ''' NarrowMode is read only in Prepare, so set it before that call.
    ''' </summary>
    Public Property NarrowMode() As Boolean
        Get
            Return mblnNarrowMode
        End Get
        Set(ByVal value As Boolean)
            mblnNarrowMode = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the collection reference (despatch documents).
    ''' </summary>
    Public Property DespatchMode() As Boolean
        Get
            Return mblnDespatchMode
        End Get
        Set(ByVal value As Boolean)
            mblnDespatchMode = value
        End Set
    End Property

    ''' <summary>
    ''' Kept for the host programs (quotation screens); the panel lays out the same.
    ''' </summary>
    Public Property QuotationMode() As Boolean
        Get
            Return mblnQuotationMode
        End Get
        Set(ByVal value As Boolean)
            mblnQuotationMode = value
        End Set
    End Property

    ''' <summary>
    ''' Kept for the host programs (sales orders of dynamic kits); the panel lays out the same.
    ''' </summary>
    Public Property SODKMode() As Boolean
        Get
            Return mblnSODKMode
        End Get
        Set(ByVal value As Boolean)
            mblnSODKMode = value
        End Set
    End Property

    ''' <summary>
    ''' Shows the payment terms combo so the user can change them; without it PaymentTermCode
    ''' returns the code set by SetPaymentTerms unchanged.
    ''' </summary>
    Public Property SavePaymentTerms() As Boolean
        Get
            ' SavePaymentTerms is read by SetVisibility and by PaymentTermCode when each runs.
            Return mblnSavePaymentTerms
        End Get
        Set(ByVal value As Boolean)
            mblnSavePaymentTerms = value
        End Set
    End Property

    ''' <summary>
    ''' Cuts trailing blanks from the texts returned.
    ''' </summary>
    Public Property TruncateRight() As Boolean
        Get
            ' TruncateRight is applied when a value is read, so it can still change after the
            ' fields are filled.
            Return mblnTruncateRight
        End Get
        Set(ByVal value As Boolean)
            mblnTruncateRight = value
        End Set
    End Property

    ''' <summary>
    ''' Captions are applied in SetUpRefFields, so a caption set after that call shows only on the
    ''' next call. The same holds for the other caption properties.
    ''' </summary>
    Public Property Ref1Caption() As String
        Get
            Return mstrRefCaption(1)
        End Get
        Set(ByVal value As String)
            mstrRefCaption(1) = value
        End Set
    End Property
    Public Property Ref2Caption() As String
        Get
            Return mstrRefCaption(2)
        End Get
        Set(ByVal value As String)
            mstrRefCaption(2) = value
        End Set
    End Property
    Public Property Ref3Caption() As String
        Get
            Return mstrRefCaption(3)
        End Get
        Set(ByVal value As String)
            mstrRefCaption(3) = value
        End Set
    End Property
    Public Property Ref4Caption() As String
        Get
            Return mstrRefCaption(4)
        End Get
        Set(ByVal value As String)
            mstrRefCaption(4) = value
        End Set
    End Property
    Public Property Ref5Caption() As String
        Get
            Return mstrRefCaption(5)
        End Get
        Set(ByVal value As String)
            mstrRefCaption(5) = value
        End Set
    End Property
    Public Property Ref6Caption() As String
        Get
            Return mstrRefCaption(6)
        End Get
        Set(ByVal value As String)
            mstrRefCaption(6) = value
        End Set
    End Property

    ''' <summary>
    ''' Mandatory flags are read only by ValidateFields, so they can be set at any time before it
    ''' runs.
    ''' </summary>
    Public Property Ref1Mandatory() As Boolean
        Get
            Return mblnRefMandatory(1)
        End Get
        Set(ByVal value As Boolean)
            mblnRefMandatory(1) = value
        End Set
    End Property
    Public Property Ref2Mandatory() As Boolean
        Get
            Return mblnRefMandatory(2)
        End Get
        Set(ByVal value As Boolean)
            mblnRefMandatory(2) = value
        End Set
    End Property
    Public Property Ref3Mandatory() As Boolean
        Get
            Return mblnRefMandatory(3)
        End Get
        Set(ByVal value As Boolean)
            mblnRefMandatory(3) = value
        End Set
    End Property
    Public Property Ref4Mandatory() As Boolean
        Get
            Return mblnRefMandatory(4)
        End Get
        Set(ByVal value As Boolean)
            mblnRefMandatory(4) = value
        End Set
    End Property
    Public Property Ref5Mandatory() As Boolean
        Get
            Return mblnRefMandatory(5)
        End Get
        Set(ByVal value As Boolean)
            mblnRefMandatory(5) = value
        End Set
    End Property
    Public Property Ref6Mandatory() As Boolean
        Get
            Return mblnRefMandatory(6)
        End Get
        Set(ByVal value As Boolean)
            mblnRefMandatory(6) = value
        End Set
    End Property

    Public Property DeliveryReferenceCaption() As String
        Get
            Return mstrDeliveryReferenceCaption
        End Get
        Set(ByVal value As String)
            mstrDeliveryReferenceCaption = value
        End Set
    End Property
    Public Property DeliveryReferenceMandatory() As Boolean
        Get
            Return mblnDeliveryReferenceMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnDeliveryReferenceMandatory = value
        End Set
    End Property
    Public Property StartDateCaption() As String
        Get
            Return mstrStartDateCaption
        End Get
        Set(ByVal value As String)
            mstrStartDateCaption = value
        End Set
    End Property
    Public Property StartDateMandatory() As Boolean
        Get
            Return mblnStartDateMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnStartDateMandatory = value
        End Set
    End Property
    Public Property EndDateCaption() As String
        Get
            Return mstrEndDateCaption
        End Get
        Set(ByVal value As String)
            mstrEndDateCaption = value
        End Set
    End Property
    Public Property EndDateMandatory() As Boolean
        Get
            Return mblnEndDateMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnEndDateMandatory = value
        End Set
    End Property
    Public Property CommentsCaption() As String
        Get
            Return mstrCommentsCaption
        End Get
        Set(ByVal value As String)
            mstrCommentsCaption = value
        End Set
    End Property
    Public Property CommentsMandatory() As Boolean
        Get
            Return mblnCommentsMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnCommentsMandatory = value
        End Set
    End Property
    Public Property InternalCommentsCaption() As String
        Get
            Return mstrInternalCommentsCaption
        End Get
        Set(ByVal value As String)
            mstrInternalCommentsCaption = value
        End Set
    End Property
    Public Property InternalCommentsMandatory() As Boolean
        Get
            Return mblnInternalCommentsMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnInternalCommentsMandatory = value
        End Set
    End Property

    Public ReadOnly Property Reference_1() As String
        Get
            ' Each reference getter goes through RefValue, so a pick-list placeholder reads as "".
            Return RefValue(1)
        End Get
    End Property
    Public ReadOnly Property Reference_2() As String
        Get
            Return RefValue(2)
        End Get
    End Property
    Public ReadOnly Property Reference_3() As String
        Get
            Return RefValue(3)
        End Get
    End Property
    Public ReadOnly Property Reference_4() As String
        Get
            Return RefValue(4)
        End Get
    End Property
    Public ReadOnly Property Reference_5() As String
        Get
            Return RefValue(5)
        End Get
    End Property
    Public ReadOnly Property Reference_6() As String
        Get
            Return RefValue(6)
        End Get
    End Property

    Public ReadOnly Property DeliveryReference() As String
        Get
            ' The box's text is returned even when the field is hidden or disabled.
            Return Finish(txtDeliveryReference.Text)
        End Get
    End Property

    Public ReadOnly Property CollectionReference() As String
        Get
            Return Finish(txtCollectionReference.Text)
        End Get
    End Property

    ''' <summary>
    ''' Nothing (Date.MinValue) when no start date is ticked.
    ''' </summary>
    Public ReadOnly Property StartDate() As Date
        Get
            If dtpStartDate.Checked Then Return dtpStartDate.Value.Date
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property EndDate() As Date
        Get
            ' Like StartDate, this gives Nothing when the picker is unticked. .Date drops any time
            ' of day the picker holds.
            If dtpEndDate.Checked Then Return dtpEndDate.Value.Date
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property Comments() As String
        Get
            Return Finish(txtComments.Text)
        End Get
    End Property

    Public ReadOnly Property InternalComments() As String
        Get
            Return Finish(txtInternalComments.Text)
        End Get
    End Property

    ''' <summary>
    ''' With SavePaymentTerms, the code of the term picked ("" for the placeholder or none);
    ''' otherwise the code set by SetPaymentTerms.
    ''' </summary>
    Public ReadOnly Property PaymentTermCode() As String
        Get
            If Not mblnSavePaymentTerms Then Return mstrPaymentTermCode
            ' No selection, or a combo without a selected value, returns "" rather than failing on
            ' SelectedValue.
            If cboPaymentTerms.SelectedIndex < 0 OrElse cboPaymentTerms.SelectedValue Is Nothing Then Return ""
            Dim strCode As String = cboPaymentTerms.SelectedValue.ToString
            ' A selected code of "XX" is also returned as "".
            If strCode = "XX" Then Return ""
            Return strCode
        End Get
    End Property

#End Region

End Class
