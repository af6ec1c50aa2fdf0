' Sets up one document field's label and input control (text box or combo box) from database
' metadata: its heading, how it is shown, its list of choices and the access rule for the user's
' input method. The caller sets DatabaseLogon, DocumentLabel, FieldName, InputMethod, PrototypeID,
' ControlType and the three controls, then calls SetUpField. SetUpField reads DSDBA.TEXT_FIELDS
' for the heading and display type, fills the control and any existing document value, then
' applies DSDBA.UDI's ACCESS_ALLOWED code. Afterwards the caller can read FieldAlias,
' FieldDisplayed and FieldMandatory.
Option Explicit On 

Imports System.Windows.Forms
Imports FenbeNix.Net

Public Class clsTaltavelUDISetting

    ''' <summary>
    ''' Supplies the connection string for every query, so it must be set before GetFieldHeading or
    ''' SetUpField is called.
    ''' </summary>
    Private mdl As clsDatabaseLogon

    Private mstrDocumentLabel As String
    Private mintPrototypeID As Integer
    Private mstrFieldName As String
    Private mstrInputMethod As String
    Private lblControl As Label
    Private txtControl As TextBox
    Private cboControl As ComboBox

    ''' <summary>
    ''' The value "Combo" selects the combo box; any other value selects the text box.
    ''' </summary>
    Private mstrControlType As String
    Private mblnFieldDisplayed As Boolean
    Private mblnFieldUpdateable As Boolean
    Private mblnFieldMandatory As Boolean
    Private mstrFieldAlias As String

    ''' <summary>
    ''' Returns the field's HEADING from DSDBA.TEXT_FIELDS when exactly one row matches. Otherwise
    ''' it returns the field name with underscores turned into spaces, for example "TEXT_FIELD_3"
    ''' becomes "TEXT FIELD 3".
    ''' </summary>
    Public Function GetFieldHeading() As String
        Dim strValue As String

        strValue = Replace(mstrFieldName, "_", " ")

        Dim cnTaltavelGeneric As New SqlClient.SqlConnection
        Dim strSQL As String

        cnTaltavelGeneric.ConnectionString = mdl.ConnectString
        ' Open is outside the Try, so a connection failure is thrown to the caller. A query error,
        ' including CStr on a NULL heading, is swallowed and the default heading is returned.
        cnTaltavelGeneric.Open()

        Try
            strSQL = "SELECT HEADING" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
            strSQL = strSQL & " WHERE TABLE_NAME = 'DOCUMENTS'" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_LABEL = @DocumentLabel" & vbNewLine
            strSQL = strSQL & " AND FIELD_NAME = @FieldName"

            Dim cmdLookup As SqlClient.SqlCommand
            cmdLookup = New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
            cmdLookup.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
            cmdLookup.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))

            Dim sdaSQL As New SqlClient.SqlDataAdapter
            Dim dsSQL As New DataSet("dsLookup")
            Dim drRow As DataRow

            sdaSQL.SelectCommand = cmdLookup

            Dim intRowsReturned As Integer

            sdaSQL.Fill(dsSQL, "Lookup")

            intRowsReturned = dsSQL.Tables(0).Rows.Count

            If intRowsReturned = 1 Then
                drRow = dsSQL.Tables(0).Rows(0)

                strValue = CStr(drRow.Item(0))
            End If

            sdaSQL = Nothing
            dsSQL = Nothing

        Catch ex As Exception
        End Try

        cnTaltavelGeneric.Close()

        GetFieldHeading = strValue

    End Function

    ''' <summary>
    ''' Sets up the controls in a fixed order: reset to enabled and visible, then apply the
    ''' TEXT_FIELDS display type, then apply the UDI access rule, then set the label. drIn supplies
    ''' the existing document's values when blnExistingDoc is True. It also supplies PROTOTYPE_NO
    ''' when PrototypeID is 0. Errors are shown in a message box captioned with strAppAndVersion
    ''' rather than thrown.
    ''' </summary>
    Public Sub SetUpField(ByVal strAppAndVersion As String,
                          ByVal blnExistingDoc As Boolean,
                          Optional ByVal drIn As DataRow = Nothing,
                          Optional ByVal blnUseYellow As Boolean = False)

        Dim strSQL As String
        Dim cnTaltavelGeneric As New SqlClient.SqlConnection
        Dim cmdLookup As SqlClient.SqlCommand
        Dim sdaSQL As SqlClient.SqlDataAdapter
        Dim dsSQL As DataSet
        Dim drRow As DataRow
        Dim drUDIRow As DataRow

        Try
            ' Reset on each call, so a field that was mandatory on an earlier setup does not stay
            ' mandatory unless the UDI row says "M" again.
            mblnFieldMandatory = False

            If mstrControlType = "Combo" Then
                cboControl.Enabled = True
                cboControl.Visible = True
            Else
                txtControl.Enabled = True
                txtControl.Visible = True
            End If

            Dim blnIsTextFieldDerived As String = False
            ' Only fields named TEXT_FIELD_* or REFERENCE_* get TEXT_FIELDS processing. Other
            ' fields keep their earlier FieldAlias and FieldDisplayed values and go straight to
            ' the access check.
            If Left(mstrFieldName, 11) = "TEXT_FIELD_" Then
                blnIsTextFieldDerived = True
            End If
            If Left(mstrFieldName, 10) = "REFERENCE_" Then
                blnIsTextFieldDerived = True
            End If

            Dim strTextFieldDerived As String

            ' Default heading: the field name with underscores turned into spaces and passed
            ' through ssStrings.ssSentenceCase. It is used when TEXT_FIELDS has no row or no
            ' heading.
            strTextFieldDerived = ssStrings.ssSentenceCase(Replace(mstrFieldName, "_", " "), True, False, False, False)

            cnTaltavelGeneric.ConnectionString = mdl.ConnectString
            cnTaltavelGeneric.Open()

            If blnIsTextFieldDerived Then
                strSQL = "SELECT DISPLAY_TYPE,"
                ' ISNULL puts the derived default in place of a NULL HEADING, so FieldAlias is
                ' never set from NULL here.
                strSQL = strSQL & " ISNULL(HEADING, @Heading) AS HEADING"
                strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS"
                strSQL = strSQL & " WHERE DOCUMENT_LABEL = @DocumentLabel"
                strSQL = strSQL & " AND TABLE_NAME = 'DOCUMENTS'"
                strSQL = strSQL & " AND FIELD_NAME = @FieldName"

                cmdLookup = New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
                cmdLookup.Parameters.AddWithValue("@Heading", If(strTextFieldDerived, ""))
                cmdLookup.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
                cmdLookup.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
                sdaSQL = New SqlClient.SqlDataAdapter
                dsSQL = New DataSet("dsLookup")

                sdaSQL.SelectCommand = cmdLookup
                sdaSQL.Fill(dsSQL, "Lookup")

                ' With no TEXT_FIELDS row the field is marked not displayed, but an existing
                ' document's value is still copied into the text box.
                If dsSQL.Tables(0).Rows.Count = 0 Then
                    drRow = Nothing

                    mblnFieldDisplayed = False
                    mstrFieldAlias = strTextFieldDerived
                    If blnExistingDoc Then
                        txtControl.Text = drIn.Item(mstrFieldName).ToString()
                    End If
                Else
                    drRow = dsSQL.Tables(0).Rows(0)

                    Dim strDisplayType As String

                    strDisplayType = drRow.Item("DISPLAY_TYPE")
                    mstrFieldAlias = drRow.Item("HEADING")

                    If strDisplayType = "LB" Then
                        'lookup or combo
                        mblnFieldDisplayed = True
                        ' The constant 2 on the lookup values and 1 on the placeholder make ORDER
                        ' BY 1, 2 put "<Select an Entry>" first and the values after it
                        ' alphabetically. UNION also removes duplicate values. The column takes
                        ' the name VALUE from the first SELECT.
                        strSQL = "SELECT 2,"
                        strSQL = strSQL & " VALUE FROM DSDBA.TEXT_FIELD_LOOKUPS"
                        strSQL = strSQL & " WHERE DOCUMENT_LABEL = @DocumentLabel"
                        strSQL = strSQL & " AND FIELD_NAME = @FieldName"
                        strSQL = strSQL & " UNION" & vbNewLine
                        strSQL = strSQL & " SELECT 1,"
                        strSQL = strSQL & " '<Select an Entry>'"
                        strSQL = strSQL & " ORDER BY 1, 2"

                        cmdLookup = New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
                        cmdLookup.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
                        cmdLookup.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
                        sdaSQL = New SqlClient.SqlDataAdapter
                        dsSQL = New DataSet("dsLookup")

                        sdaSQL.SelectCommand = cmdLookup
                        sdaSQL.Fill(dsSQL, "Lookup")

                        cboControl.DataSource = dsSQL.Tables(0)
                        cboControl.ValueMember = "VALUE"
                        cboControl.DisplayMember = "VALUE"
                        ' Index 0 is the placeholder. Setting Text afterwards selects a stored
                        ' value when it matches a list entry.
                        cboControl.SelectedIndex = 0

                        If blnExistingDoc AndAlso Not drIn.IsNull(mstrFieldName) Then
                            cboControl.Text = drIn.Item(mstrFieldName)
                        End If

                    ElseIf strDisplayType = "CB" Then
                        'checkbox --> yesno combo
                        mblnFieldDisplayed = True
                        cboControl.Items.Clear()
                        cboControl.Items.Add("<Select Yes or No>")
                        cboControl.Items.Add("No")
                        cboControl.Items.Add("Yes")
                        cboControl.SelectedIndex = 0

                        If blnExistingDoc Then
                            ' An existing document with a NULL or empty value shows "No" instead
                            ' of the placeholder.
                            If drIn.IsNull(mstrFieldName) OrElse drIn.Item(mstrFieldName) = "" Then
                                cboControl.Text = "No"
                            Else
                                cboControl.Text = drIn.Item(mstrFieldName)
                            End If
                        End If
                    Else
                        'free text
                        mblnFieldDisplayed = False

                        If blnExistingDoc Then
                            ' Free-text fields are marked not displayed, yet the text box is still
                            ' filled with the existing value.
                            txtControl.Text = drIn.Item(mstrFieldName).ToString()
                        End If
                    End If
                End If
            End If

            strSQL = "SELECT ACCESS_ALLOWED FROM DSDBA.UDI"
            strSQL = strSQL & " WHERE FIELD_NAME = @FieldName"
            strSQL = strSQL & " AND PROTOTYPE_NO = @PrototypeNo"
            strSQL = strSQL & " AND INPUT_METHOD = @InputMethod"

            cmdLookup = New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
            cmdLookup.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
            ' A PrototypeID of 0 means "take PROTOTYPE_NO from the document row", so drIn is
            ' needed on that path.
            If mintPrototypeID = 0 Then
                cmdLookup.Parameters.AddWithValue("@PrototypeNo", drIn.Item("PROTOTYPE_NO"))
            Else
                cmdLookup.Parameters.AddWithValue("@PrototypeNo", mintPrototypeID)
            End If
            cmdLookup.Parameters.AddWithValue("@InputMethod", If(mstrInputMethod, ""))
            sdaSQL = New SqlClient.SqlDataAdapter
            dsSQL = New DataSet("dsLookup")

            sdaSQL.SelectCommand = cmdLookup
            sdaSQL.Fill(dsSQL, "Lookup")

            If mstrFieldAlias = "" Then
                mstrFieldAlias = strTextFieldDerived
            Else
                ' Removes a " (hidden)" suffix left by an earlier call, so running setup twice
                ' does not produce "X (hidden) (hidden)".
                mstrFieldAlias = Replace(mstrFieldAlias, " (hidden)", "")
            End If

            If dsSQL.Tables(0).Rows.Count > 0 Then
                drUDIRow = dsSQL.Tables(0).Rows(0)

                ' Access codes: "N" hides the control, appends " (hidden)" to the label and marks
                ' the field not displayed; "D" disables the control; "M" marks the field
                ' mandatory. With no UDI row or any other code, the control stays enabled and
                ' visible as set at the top.
                If drUDIRow.Item("ACCESS_ALLOWED") = "N" Then
                    mstrFieldAlias = mstrFieldAlias & " (hidden)"
                    If mstrControlType = "Combo" Then
                        cboControl.Visible = False
                    Else
                        txtControl.Visible = False
                    End If
                    mblnFieldDisplayed = False
                ElseIf drUDIRow.Item("ACCESS_ALLOWED") = "D" Then
                    If mstrControlType = "Combo" Then
                        cboControl.Enabled = False
                    Else
                        txtControl.Enabled = False
                    End If
                ElseIf drUDIRow.Item("ACCESS_ALLOWED") = "M" Then
                    mblnFieldMandatory = True
                    If blnUseYellow Then
                        ' The control matching ControlType is tinted.
                        If mstrControlType = "Combo" Then
                            ' The tint is only applied here and never reset, so a control that
                            ' stops being mandatory keeps the LemonChiffon background.
                            cboControl.BackColor = System.Drawing.Color.LemonChiffon
                        Else
                            txtControl.BackColor = System.Drawing.Color.LemonChiffon
                        End If
                    End If

                End If
            End If

            drRow = Nothing
            drUDIRow = Nothing
            sdaSQL = Nothing
            dsSQL = Nothing

            ' Runs last, so the label shows the alias after the suffix has been removed and added
            ' again, for example "Reference 1 (hidden)".
            lblControl.Text = mstrFieldAlias

        Catch ex As Exception
            ' FieldName here is this class's property, so the message names the field being set
            ' up.
            MessageBox.Show("Error setting up the screen control for field '" & FieldName & "': " & CStr(Err.Number) & ": " & Err.Description, strAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            drRow = Nothing
            drUDIRow = Nothing
            sdaSQL = Nothing
            dsSQL = Nothing

            ' Close runs on success and failure alike, including when the error happened before
            ' the connection was opened.
            cnTaltavelGeneric.Close()
        End Try

    End Sub

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public Property DocumentLabel() As String
        Get
            DocumentLabel = mstrDocumentLabel
        End Get
        Set(ByVal Value As String)
            mstrDocumentLabel = Value
        End Set
    End Property

    Property PrototypeID() As Integer
        Get
            PrototypeID = mintPrototypeID
        End Get
        Set(ByVal Value As Integer)
            mintPrototypeID = Value
        End Set
    End Property

    Property FieldName() As String
        Get
            FieldName = mstrFieldName
        End Get
        Set(ByVal Value As String)
            mstrFieldName = Value
        End Set
    End Property

    Property InputMethod() As String
        Get
            InputMethod = mstrInputMethod
        End Get
        Set(ByVal Value As String)
            mstrInputMethod = Value
        End Set
    End Property

    Property LabelControl() As Label
        Get
            LabelControl = lblControl
        End Get
        Set(ByVal Value As Label)
            lblControl = Value
        End Set
    End Property

    Property TextControl() As TextBox
        Get
            TextControl = txtControl
        End Get
        Set(ByVal Value As TextBox)
            txtControl = Value
        End Set
    End Property

    Property ComboControl() As ComboBox
        Get
            ComboControl = cboControl
        End Get
        Set(ByVal Value As ComboBox)
            cboControl = Value
        End Set
    End Property

    Property ControlType() As String
        Get
            ControlType = mstrControlType
        End Get
        Set(ByVal Value As String)
            mstrControlType = Value
        End Set
    End Property

    Property FieldDisplayed() As Boolean
        Get
            FieldDisplayed = mblnFieldDisplayed
        End Get
        Set(ByVal Value As Boolean)
            mblnFieldDisplayed = Value
        End Set
    End Property

    ''' <summary>
    ''' Read and written only through this property; SetUpField does not change it.
    ''' </summary>
    Property FieldUpdateable() As Boolean
        Get
            FieldUpdateable = mblnFieldUpdateable
        End Get
        Set(ByVal Value As Boolean)
            mblnFieldUpdateable = Value
        End Set
    End Property

    Property FieldMandatory() As Boolean
        Get
            FieldMandatory = mblnFieldMandatory
        End Get
        Set(ByVal Value As Boolean)
            mblnFieldMandatory = Value
        End Set
    End Property

    Property FieldAlias() As String
        Get
            FieldAlias = mstrFieldAlias
        End Get
        Set(ByVal Value As String)
            mstrFieldAlias = Value
        End Set
    End Property
End Class
