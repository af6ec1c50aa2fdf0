' Shows five combo boxes (delivery terms, transport, transaction type, country of origin, country
' of destination) and a delivery reference text box, and applies a per-field access rule read from
' DSDBA.UDI for the current prototype and input method. SetUpIstatFields reads those rules into
' the visible, mandatory and caption fields, fills the visible combos through clsTaltavelPopulate,
' and preloads values from one source: a prototype row, a prototype object, or an existing quote
' or document. SetVisibility, ValidateFields and the read-only value properties then work from the
' flags that setup left behind. In RALNONIX mode the origin combo is refilled by hand with a fixed
' three-item Yes/No list instead of countries, and the delivery reference row is shown.
Imports FenbeNix
Imports FenbeNix.Net
''' <summary>
''' Panel for delivery terms, transport, transaction type and country fields. Set DatabaseLogon,
''' PrototypeID and RALNONIXMode first, then call Prepare, SetUpIstatFields and SetVisibility, and
''' call ValidateFields before reading the values.
''' </summary>
Public Class ucIntrastat


#Region " Variable Declarations "

    'Flag to control Australian/RALNONIX mode
    Private mblnRALNONIXMode As Boolean
    'Declaration of other variables
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' Prototype number put into every UDI query, unless SetUpIstatFields is told to take
    ''' PROTOTYPE_NO from the document row instead.
    ''' </summary>
    Private mintProtoTypeNoID As Integer
    ''' <summary>
    ''' Only stored and returned by DocumentLabel; nothing else in this class reads it.
    ''' </summary>
    Private mstrDocumentLabel As String
    ''' <summary>
    ''' The mandatory flags are set by SetUpIstatFields from an "M" access rule, or forced on for
    ''' origin in RALNONIX mode, and ValidateFields reads them. Setup first resets each one to
    ''' False, so a value set through a *Mandatory property before setup is lost.
    ''' </summary>
    Private mblnTermsMandatory As Boolean
    Private mblnTransportMandatory As Boolean
    Private mblnTransactionTypeMandatory As Boolean
    Private mblnCountryOfOriginMandatory As Boolean
    Private mblnCountryOfDestinationMandatory As Boolean
    ''' <summary>
    ''' SetUpIstatFields always overwrites the captions with fixed defaults before writing them to
    ''' the labels. A caption set through a property beforehand is therefore discarded.
    ''' </summary>
    Private mstrTermsCaption As String
    Private mstrTransportCaption As String
    Private mstrTransactionTypeCaption As String
    Private mstrCountryOfOriginCaption As String
    Private mstrCountryOfDestinationCaption As String
    ''' <summary>
    ''' Each visible flag is False only after an "N" access rule. It stops the combo from being
    ''' populated, hides it in SetVisibility, exempts it from ValidateFields, and makes the value
    ''' property return empty for a new document.
    ''' </summary>
    Private mblnTermsVisible As Boolean
    Private mblnTransportVisible As Boolean
    Private mblnTransactionTypeVisible As Boolean
    Private mblnCountryOfOriginVisible As Boolean
    Private mblnCountryOfDestinationVisible As Boolean
    ''' <summary>
    ''' These two flags are assigned only in the prototype-object branch of SetUpIstatFields. Other
    ''' load paths leave them at their previous values, which is False on a fresh control.
    ''' </summary>
    Private mblnCountryOfOriginFromAccount As Boolean
    Private mblnEUCountryFromAccount As Boolean
    ''' <summary>
    ''' Captured from the blnExistingDoc argument. While True, the value properties return the combo
    ''' selection even for hidden fields.
    ''' </summary>
    Private mblnExistingDoc As Boolean

#End Region
    ''' <summary>
    ''' In RALNONIX mode the EU sale answer resets to "No". Before the items exist, index 1 is out
    ''' of range and throws, so the combo is cleared instead.
    ''' </summary>
    Public Sub ClearFields()

        ' SelectedIndex -1 clears the selection, and the value properties then see empty text.
        cboTerms.SelectedIndex = -1
        cboTransport.SelectedIndex = -1
        cboTransactionType.SelectedIndex = -1
        ' Index 1 is "No" in the item order that SetUpIstatFields adds: prompt, No, Yes.
        If mblnRALNONIXMode Then
            Try
                cboCountryOfOrigin.SelectedIndex = 1
            Catch ex As Exception
                cboCountryOfOrigin.SelectedIndex = -1
            End Try
        Else
            cboCountryOfOrigin.SelectedIndex = -1
        End If
        cboCountryOfDestination.SelectedIndex = -1
        ' Only the text box is cleared here. Its visibility is left as Prepare set it.
        txtDeliveryReference.Text = ""

    End Sub

    ''' <summary>
    ''' RALNONIX mode needs the larger size to show the delivery reference row; the other mode
    ''' shrinks to fit the five combos.
    ''' </summary>
    Public Sub Prepare()

        ' Only the size and the delivery reference row depend on the mode here. The combos' own
        ' visibility comes later from SetVisibility.
        If mblnRALNONIXMode Then
            Me.Height = 180
            Me.Width = 490
        Else
            Me.Height = 151
            Me.Width = 330
        End If

        ' Outside RALNONIX mode the text box is hidden, but DeliveryReference still returns its
        ' text for existing documents.
        lblDeliveryReference.Visible = mblnRALNONIXMode
        txtDeliveryReference.Visible = mblnRALNONIXMode

    End Sub

    ''' <summary>
    ''' Each field goes through the same steps: reset to visible, optional and enabled; query its
    ''' UDI rule; then apply the first matching row. "N" disables the combo, marks it hidden and
    ''' relabels or blanks it. "D" disables it only. "M" makes it mandatory. No row, or any other
    ''' code, keeps the defaults. After that, the visible combos are populated and values are
    ''' loaded. blnReadOnly finally disables everything. Exceptions are shown in a message box and
    ''' not rethrown.
    ''' </summary>
    Public Sub SetUpIstatFields(ByVal strInputMethod As String, _
                                ByVal blnExistingDoc As Boolean, _
                                Optional ByVal drPrototype As DataRow = Nothing, _
                                Optional ByVal drDocument As DataRow = Nothing, _
                                Optional ByVal blnPrototypeFromDocDatarow As Boolean = False, _
                                Optional ByVal blnUseDocObject As Boolean = False, _
                                Optional ByVal clsDoc As clsDocument = Nothing, _
                                Optional ByVal clsPT As clsPrototype = Nothing, _
                                Optional ByVal blnUseQuoteObject As Boolean = False, _
                                Optional ByVal clsQuote As clsQuotation = Nothing, _
                                Optional ByVal blnReadOnly As Boolean = False)

        ' strSQL, the adapter and the data set are rebuilt for each of the five field lookups and
        ' share the one open connection.
        Dim strSQL As String
        Dim sdcDB As New SqlClient.SqlConnection
        Dim sdaLookup As SqlClient.SqlDataAdapter
        Dim dstLookup As DataSet
        Dim sdcCommand As SqlClient.SqlCommand
        Dim drLookupRow As DataRow

        ' Stored before the Try, so the value properties follow the caller's choice even if setup
        ' later fails.
        mblnExistingDoc = blnExistingDoc

        Try
            ' One connection serves all the UDI queries. The Finally block closes it whether setup
            ' succeeds or not.
            sdcDB.ConnectionString = mdl.ConnectString
            sdcDB.Open()

            ' Every combo is re-enabled at the start, so disabling from an earlier call (an access
            ' rule or blnReadOnly) does not carry into this one.
            cboTerms.Enabled = True
            cboTransport.Enabled = True
            cboTransactionType.Enabled = True
            cboCountryOfOrigin.Enabled = True
            cboCountryOfDestination.Enabled = True

            ' Defaults come before the lookup, so a field with no UDI row ends up visible,
            ' optional and captioned "Terms".
            mblnTermsMandatory = False
            mblnTermsVisible = True
            mstrTermsCaption = "Terms"

            strSQL = "SELECT ACCESS_ALLOWED FROM DSDBA.UDI"
            strSQL &= " WHERE FIELD_NAME = 'DELIVERY_TERMS'"
            ' With blnPrototypeFromDocDatarow set, drDocument must be supplied and must have a
            ' PROTOTYPE_NO column. Otherwise the PrototypeID property value is used.
            If blnPrototypeFromDocDatarow Then
                strSQL = strSQL + " AND PROTOTYPE_NO = " & drDocument("PROTOTYPE_NO")
            Else
                strSQL = strSQL & " AND PROTOTYPE_NO = " & mintProtoTypeNoID
            End If
            strSQL = strSQL & " AND INPUT_METHOD = @InputMethod"

            sdcCommand = New SqlClient.SqlCommand(strSQL, sdcDB)
            ' If() turns a Nothing input method into an empty string, so the parameter always
            ' receives a value.
            sdcCommand.Parameters.AddWithValue("@InputMethod", If(strInputMethod, ""))
            sdaLookup = New SqlClient.SqlDataAdapter
            dstLookup = New DataSet("dsLookup")
            sdaLookup.SelectCommand = sdcCommand
            sdaLookup.Fill(dstLookup, "Lookup")

            ' The caption is written first so an "N" rule below can replace it. Other outcomes
            ' keep it.
            lblTerms.Text = mstrTermsCaption

            ' Only the first returned row is applied. If several rows match, the rest are ignored,
            ' and no rows leaves the defaults untouched.
            If dstLookup.Tables(0).Rows.Count > 0 Then
                drLookupRow = dstLookup.Tables(0).Rows(0)
                If drLookupRow("ACCESS_ALLOWED") = "N" Then
                    cboTerms.Enabled = False
                    If gcUO.UDIShowHiddenAsHidden = "Y" Then
                    Else
                    End If
                    ' With UDIShowHiddenAsHidden set to "Y", the caption gets a " (hidden)"
                    ' suffix. Otherwise the label is blanked so the hidden field leaves an empty
                    ' row.
                    If gcUO.UDIShowHiddenAsHidden = "Y" Then
                        lblTerms.Text = mstrTermsCaption & " (hidden)"
                    Else
                        lblTerms.Text = ""
                    End If
                    ' Marking the field hidden also skips populating its combo further down, so
                    ' the combo stays empty.
                    mblnTermsVisible = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "D" Then
                    ' "D" keeps the field visible and populated, so a preloaded value still shows
                    ' and is still returned. Only user edits are blocked.
                    cboTerms.Enabled = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "M" Then
                    ' "M" only sets the flag. Enforcement happens in ValidateFields.
                    mblnTermsMandatory = True
                End If
            End If

            ' References are dropped so the next field's lookup starts with a new adapter and data
            ' set.
            drLookupRow = Nothing
            sdaLookup = Nothing
            dstLookup = Nothing


            ' Transport uses the same pattern as terms, with field name TRANSPORT and default
            ' caption "Transport".
            mblnTransportMandatory = False
            mblnTransportVisible = True
            mstrTransportCaption = "Transport"

            strSQL = "SELECT ACCESS_ALLOWED FROM DSDBA.UDI"
            strSQL &= " WHERE FIELD_NAME = 'TRANSPORT'"
            If blnPrototypeFromDocDatarow Then
                strSQL = strSQL + " AND PROTOTYPE_NO = " & drDocument("PROTOTYPE_NO")
            Else
                strSQL = strSQL & " AND PROTOTYPE_NO = " & mintProtoTypeNoID
            End If
            strSQL = strSQL & " AND INPUT_METHOD = @InputMethod"

            sdcCommand = New SqlClient.SqlCommand(strSQL, sdcDB)
            sdcCommand.Parameters.AddWithValue("@InputMethod", If(strInputMethod, ""))
            sdaLookup = New SqlClient.SqlDataAdapter
            dstLookup = New DataSet("dsLookup")
            sdaLookup.SelectCommand = sdcCommand
            sdaLookup.Fill(dstLookup, "Lookup")

            lblTransport.Text = mstrTransportCaption

            If dstLookup.Tables(0).Rows.Count > 0 Then
                drLookupRow = dstLookup.Tables(0).Rows(0)
                If drLookupRow("ACCESS_ALLOWED") = "N" Then
                    cboTransport.Enabled = False
                    If gcUO.UDIShowHiddenAsHidden = "Y" Then
                        lblTransport.Text = mstrTransportCaption & " (hidden)"
                    Else
                        lblTransport.Text = ""
                    End If
                    mblnTransportVisible = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "D" Then
                    cboTransport.Enabled = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "M" Then
                    mblnTransportMandatory = True
                End If
            End If

            drLookupRow = Nothing
            sdaLookup = Nothing
            dstLookup = Nothing

            ' Transaction type uses the same pattern, with field name TRANSACTION_TYPE.
            mblnTransactionTypeMandatory = False
            mblnTransactionTypeVisible = True
            mstrTransactionTypeCaption = "Transaction Type"

            strSQL = "SELECT ACCESS_ALLOWED FROM DSDBA.UDI"
            strSQL &= " WHERE FIELD_NAME = 'TRANSACTION_TYPE'"
            If blnPrototypeFromDocDatarow Then
                strSQL = strSQL + " AND PROTOTYPE_NO = " & drDocument("PROTOTYPE_NO")
            Else
                strSQL = strSQL & " AND PROTOTYPE_NO = " & mintProtoTypeNoID
            End If
            strSQL = strSQL & " AND INPUT_METHOD = @InputMethod"

            sdcCommand = New SqlClient.SqlCommand(strSQL, sdcDB)
            sdcCommand.Parameters.AddWithValue("@InputMethod", If(strInputMethod, ""))
            sdaLookup = New SqlClient.SqlDataAdapter
            dstLookup = New DataSet("dsLookup")
            sdaLookup.SelectCommand = sdcCommand
            sdaLookup.Fill(dstLookup, "Lookup")

            lblTransactionType.Text = mstrTransactionTypeCaption

            If dstLookup.Tables(0).Rows.Count > 0 Then
                drLookupRow = dstLookup.Tables(0).Rows(0)
                If drLookupRow("ACCESS_ALLOWED") = "N" Then
                    cboTransactionType.Enabled = False
                    If gcUO.UDIShowHiddenAsHidden = "Y" Then
                        lblTransactionType.Text = mstrTransactionTypeCaption & " (hidden)"
                    Else
                        lblTransactionType.Text = ""
                    End If
                    mblnTransactionTypeVisible = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "D" Then
                    cboTransactionType.Enabled = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "M" Then
                    mblnTransactionTypeMandatory = True
                End If
            End If

            drLookupRow = Nothing
            sdaLookup = Nothing
            dstLookup = Nothing

            ' In RALNONIX mode no UDI rule is read for origin. The field is always visible and
            ' mandatory, and ValidateFields checks it separately in any case.
            If mblnRALNONIXMode Then
                mblnCountryOfOriginMandatory = True
                mblnCountryOfOriginVisible = True
                mstrCountryOfOriginCaption = "EU Sale?"
                ' DataSource is detached first because a data-bound ComboBox does not allow its
                ' Items collection to be changed directly.
                cboCountryOfOrigin.DataSource = Nothing
                cboCountryOfOrigin.Items.Clear()
                cboCountryOfOrigin.Items.Add("<Select Yes or No>")
                cboCountryOfOrigin.Items.Add("No")
                cboCountryOfOrigin.Items.Add("Yes")
                ' Preselects "No", so a new record passes the EU Sale check in ValidateFields
                ' without user input.
                cboCountryOfOrigin.SelectedIndex = 1
                lblCountryOfOrigin.Text = mstrCountryOfOriginCaption
            Else

                ' Outside RALNONIX mode, origin follows the same UDI pattern with field name
                ' COUNTRY_OF_ORIGIN.
                mblnCountryOfOriginMandatory = False
                mblnCountryOfOriginVisible = True
                mstrCountryOfOriginCaption = "Country of Origin"

                strSQL = "SELECT ACCESS_ALLOWED FROM DSDBA.UDI"
                strSQL &= " WHERE FIELD_NAME = 'COUNTRY_OF_ORIGIN'"
                If blnPrototypeFromDocDatarow Then
                    strSQL = strSQL + " AND PROTOTYPE_NO = " & drDocument("PROTOTYPE_NO")
                Else
                    strSQL = strSQL & " AND PROTOTYPE_NO = " & mintProtoTypeNoID
                End If
                strSQL = strSQL & " AND INPUT_METHOD = @InputMethod"

                sdcCommand = New SqlClient.SqlCommand(strSQL, sdcDB)
                sdcCommand.Parameters.AddWithValue("@InputMethod", If(strInputMethod, ""))
                sdaLookup = New SqlClient.SqlDataAdapter
                dstLookup = New DataSet("dsLookup")
                sdaLookup.SelectCommand = sdcCommand
                sdaLookup.Fill(dstLookup, "Lookup")

                lblCountryOfOrigin.Text = mstrCountryOfOriginCaption

                If dstLookup.Tables(0).Rows.Count > 0 Then
                    drLookupRow = dstLookup.Tables(0).Rows(0)
                    If drLookupRow("ACCESS_ALLOWED") = "N" Then
                        cboCountryOfOrigin.Enabled = False
                        If gcUO.UDIShowHiddenAsHidden = "Y" Then
                            lblCountryOfOrigin.Text = mstrCountryOfOriginCaption & " (hidden)"
                        Else
                            lblCountryOfOrigin.Text = ""
                        End If
                        mblnCountryOfOriginVisible = False
                    ElseIf drLookupRow("ACCESS_ALLOWED") = "D" Then
                        cboCountryOfOrigin.Enabled = False
                    ElseIf drLookupRow("ACCESS_ALLOWED") = "M" Then
                        mblnCountryOfOriginMandatory = True
                    End If
                End If

                drLookupRow = Nothing
                sdaLookup = Nothing
                dstLookup = Nothing
            End If


            ' Destination is governed by the rule named EU_COUNTRY, and the value loading further
            ' down also reads the EU_COUNTRY column.
            mblnCountryOfDestinationMandatory = False
            mblnCountryOfDestinationVisible = True
            mstrCountryOfDestinationCaption = "Country of Dest'n"

            strSQL = "SELECT ACCESS_ALLOWED FROM DSDBA.UDI"
            strSQL &= " WHERE FIELD_NAME = 'EU_COUNTRY'"
            If blnPrototypeFromDocDatarow Then
                strSQL = strSQL + " AND PROTOTYPE_NO = " & drDocument("PROTOTYPE_NO")
            Else
                strSQL = strSQL & " AND PROTOTYPE_NO = " & mintProtoTypeNoID
            End If
            strSQL = strSQL & " AND INPUT_METHOD = @InputMethod"

            sdcCommand = New SqlClient.SqlCommand(strSQL, sdcDB)
            sdcCommand.Parameters.AddWithValue("@InputMethod", If(strInputMethod, ""))
            sdaLookup = New SqlClient.SqlDataAdapter
            dstLookup = New DataSet("dsLookup")
            sdaLookup.SelectCommand = sdcCommand
            sdaLookup.Fill(dstLookup, "Lookup")

            lblCountryOfDestination.Text = mstrCountryOfDestinationCaption

            If dstLookup.Tables(0).Rows.Count > 0 Then
                drLookupRow = dstLookup.Tables(0).Rows(0)
                If drLookupRow("ACCESS_ALLOWED") = "N" Then
                    cboCountryOfDestination.Enabled = False
                    If gcUO.UDIShowHiddenAsHidden = "Y" Then
                        lblCountryOfDestination.Text = mstrCountryOfDestinationCaption & " (hidden)"
                    Else
                        lblCountryOfDestination.Text = ""
                    End If
                    mblnCountryOfDestinationVisible = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "D" Then
                    cboCountryOfDestination.Enabled = False
                ElseIf drLookupRow("ACCESS_ALLOWED") = "M" Then
                    mblnCountryOfDestinationMandatory = True
                End If
            End If

            drLookupRow = Nothing
            sdaLookup = Nothing
            dstLookup = Nothing


            ' Population has to come after the access checks, because hidden fields are skipped,
            ' and before value loading, because a value can only be selected once the items exist.
            If mblnTermsVisible Then clsTaltavelPopulate.PopulateTaltavelTermsCombo(mdl, cboTerms)
            If mblnTransportVisible Then clsTaltavelPopulate.PopulateTaltavelTransportCombo(mdl, cboTransport)
            If mblnTransactionTypeVisible Then clsTaltavelPopulate.PopulateTaltavelTransactionTypeCombo(mdl, cboTransactionType)
            ' The RALNONIX origin combo already holds its three fixed items, and repopulating it
            ' would replace them with a country list.
            If mblnRALNONIXMode Then
                'Already set up
            Else
                ' The same country routine fills both country combos. The only difference is the
                ' "A" and "E" argument passed for origin and destination.
                If mblnCountryOfOriginVisible Then clsTaltavelPopulate.PopulateTaltavelCountryCombo(mdl, cboCountryOfOrigin, "A", False)
            End If
            If mblnCountryOfDestinationVisible Then clsTaltavelPopulate.PopulateTaltavelCountryCombo(mdl, cboCountryOfDestination, "E", False)

            ' Only one source is used, in this precedence: the prototype row, then the prototype
            ' object, then the quote, document object or document row, and that last group only
            ' for an existing document. A null or zero value leaves the combo at whatever
            ' population selected.
            If Not drPrototype Is Nothing Then  'will be, except when ucIntrastat is called from Accounts and Products
                'Need to try to figure out what we are calling the prototype data set...
                If Not drPrototype.IsNull("DELIVERY_TERMS") Then
                    ssControls.SetComboValueFromColumn(cboTerms, 1, drPrototype("DELIVERY_TERMS"), False)
                End If
                If Not drPrototype.IsNull("TRANSPORT") Then
                    ssControls.SetComboValueFromColumn(cboTransport, 1, drPrototype("TRANSPORT"), False)
                End If
                If Not drPrototype.IsNull("TRANSACTION_TYPE") Then
                    ssControls.SetComboValueFromColumn(cboTransactionType, 1, drPrototype("TRANSACTION_TYPE"), False)
                End If
                If mblnRALNONIXMode Then
                    ' In RALNONIX mode the reference_4 column holds the Yes/No text. Null or empty
                    ' falls back to index 1 ("No"). Any other value is written into the combo's
                    ' Text.
                    If drPrototype.IsNull("reference_4") OrElse drPrototype("reference_4") = "" Then
                        cboCountryOfOrigin.SelectedIndex = 1
                    Else
                        cboCountryOfOrigin.Text = drPrototype("reference_4")
                    End If
                Else
                    If Not drPrototype.IsNull("COUNTRY_OF_ORIGIN") Then
                        ssControls.SetComboValueFromColumn(cboCountryOfOrigin, 1, drPrototype("COUNTRY_OF_ORIGIN"), False)
                    End If
                End If
                If Not drPrototype.IsNull("EU_COUNTRY") Then
                    ssControls.SetComboValueFromColumn(cboCountryOfDestination, 1, drPrototype("EU_COUNTRY"), False)
                End If
            ElseIf Not clsPT Is Nothing Then
                ' Prototype-object values count only when greater than 0. For example,
                ' DeliveryTerms = 0 leaves cboTerms unchanged.
                If clsPT.DeliveryTerms > 0 Then
                    ssControls.SetComboValueFromColumn(cboTerms, 1, clsPT.DeliveryTerms, False)
                End If
                If clsPT.Transport > 0 Then
                    ssControls.SetComboValueFromColumn(cboTransport, 1, clsPT.Transport, False)
                End If
                If clsPT.TransactionType > 0 Then
                    ssControls.SetComboValueFromColumn(cboTransactionType, 1, clsPT.TransactionType, False)
                End If
                If mblnRALNONIXMode Then
                    If clsPT.Reference(4) = "" Then
                        cboCountryOfOrigin.SelectedIndex = 1
                    Else
                        cboCountryOfOrigin.Text = clsPT.Reference(4)
                    End If
                Else

                    ' Reset before the Select, so a True from an earlier call does not survive a
                    ' prototype whose type is no longer "A".
                    mblnCountryOfOriginFromAccount = False
                    ' Type "A" clears the origin combo and flags that the value comes from the
                    ' account. "L" selects CountryOfOrigin when it is above 0. Anything else falls
                    ' back to index 0. Index 0 is set only when the combo is visible, because a
                    ' hidden combo was never populated and index 0 would be out of range. That
                    ' exception would reach the outer Catch and skip the rest of setup.
                    Select Case clsPT.CountryOfOriginType
                        Case "A"
                            'get the country of origin from the account
                            'so deselect this option
                            If mblnCountryOfOriginVisible Then cboCountryOfOrigin.SelectedIndex = 0
                            mblnCountryOfOriginFromAccount = True
                        Case "L"
                            If clsPT.CountryOfOrigin > 0 Then
                                ssControls.SetComboValueFromColumn(cboCountryOfOrigin, 1, clsPT.CountryOfOrigin, False)
                            End If
                        Case Else
                            'in case it was default before
                            If mblnCountryOfOriginVisible Then cboCountryOfOrigin.SelectedIndex = 0
                    End Select
                End If
                ' Destination follows the same rule as origin, using EuCountryType and EuCountry.
                ' It is applied in both modes, because RALNONIX mode changes only the origin
                ' combo.
                mblnEUCountryFromAccount = False
                Select Case clsPT.EuCountryType
                    Case "A"
                        'get the country of destination from the account
                        'so deselect this option
                        If mblnCountryOfDestinationVisible Then cboCountryOfDestination.SelectedIndex = 0
                        mblnEUCountryFromAccount = True
                    Case "L"
                        If clsPT.EuCountry > 0 Then
                            ssControls.SetComboValueFromColumn(cboCountryOfDestination, 1, clsPT.EuCountry, False)
                        End If

                    Case Else
                        'in case it was default before
                        If mblnCountryOfDestinationVisible Then cboCountryOfDestination.SelectedIndex = 0
                End Select
            Else
                ' When the prototype sources are absent and this is not an existing document,
                ' nothing is preloaded, so new records keep the populated defaults.
                If blnExistingDoc Then
                    ' For each field the quote object wins over the document object, which wins
                    ' over drDocument. The chosen object must be non-Nothing; otherwise the access
                    ' fails and lands in the outer Catch.
                    If blnUseQuoteObject Then
                        If clsQuote.DeliveryTerms <> 0 Then
                            ssControls.SetComboValueFromColumn(cboTerms, 1, clsQuote.DeliveryTerms, False)
                        End If
                    Else
                        If blnUseDocObject Then
                            If clsDoc.Terms <> 0 Then
                                ssControls.SetComboValueFromColumn(cboTerms, 1, clsDoc.Terms, False)
                            End If
                        Else
                            If Not drDocument.IsNull("DELIVERY_TERMS") Then
                                ssControls.SetComboValueFromColumn(cboTerms, 1, drDocument("DELIVERY_TERMS"), False)
                            End If
                        End If
                    End If
                    If blnUseQuoteObject Then
                        If clsQuote.Transport <> 0 Then
                            ssControls.SetComboValueFromColumn(cboTransport, 1, clsQuote.Transport, False)
                        End If
                    Else
                        If blnUseDocObject Then
                            If clsDoc.Transport <> 0 Then
                                ssControls.SetComboValueFromColumn(cboTransport, 1, clsDoc.Transport, False)
                            End If
                        Else
                            If Not drDocument.IsNull("TRANSPORT") Then
                                ssControls.SetComboValueFromColumn(cboTransport, 1, drDocument("TRANSPORT"), False)
                            End If
                        End If
                    End If

                    If blnUseQuoteObject Then
                        ' Transaction type is a string on both objects, so an empty string marks
                        ' "no value" rather than 0.
                        If clsQuote.TransactionType <> "" Then
                            ssControls.SetComboValueFromColumn(cboTransactionType, 1, clsQuote.TransactionType, False)
                        End If
                    Else
                        If blnUseDocObject Then
                            If clsDoc.TransactionType <> "" Then
                                ssControls.SetComboValueFromColumn(cboTransactionType, 1, clsDoc.TransactionType, False)
                            End If
                        Else
                            If Not drDocument.IsNull("TRANSACTION_TYPE") Then
                                ssControls.SetComboValueFromColumn(cboTransactionType, 1, drDocument("TRANSACTION_TYPE"), False)
                            End If
                        End If
                    End If

                    ' In RALNONIX mode the quote supplies the Yes/No text through Reference4 and
                    ' the document through Reference(4). An empty value maps to index 1 ("No"), as
                    ' for the prototype.
                    If blnUseQuoteObject Then
                        If mblnRALNONIXMode Then
                            If clsQuote.Reference4 = "" Then
                                cboCountryOfOrigin.SelectedIndex = 1
                            Else
                                cboCountryOfOrigin.Text = clsQuote.Reference4
                            End If
                        Else
                            If clsQuote.CountryOfOrigin <> 0 Then
                                ssControls.SetComboValueFromColumn(cboCountryOfOrigin, 1, clsQuote.CountryOfOrigin, False)
                            End If
                        End If

                    Else
                        If blnUseDocObject Then
                            If mblnRALNONIXMode Then
                                If clsDoc.Reference(4) = "" Then
                                    cboCountryOfOrigin.SelectedIndex = 1
                                Else
                                    cboCountryOfOrigin.Text = clsDoc.Reference(4)
                                End If
                            Else
                                If clsDoc.CountryOfOrigin <> 0 Then
                                    ssControls.SetComboValueFromColumn(cboCountryOfOrigin, 1, clsDoc.CountryOfOrigin, False)
                                End If
                            End If
                        Else
                            If mblnRALNONIXMode Then
                                If drDocument.IsNull("reference_4") OrElse drDocument("reference_4") = "" Then
                                    cboCountryOfOrigin.SelectedIndex = 1
                                Else
                                    cboCountryOfOrigin.Text = drDocument("reference_4")
                                End If
                            Else
                                If Not drDocument.IsNull("COUNTRY_OF_ORIGIN") Then
                                    ssControls.SetComboValueFromColumn(cboCountryOfOrigin, 1, drDocument("COUNTRY_OF_ORIGIN"), False)
                                End If
                            End If
                        End If
                    End If

                    ' Each source names destination differently: EuCountry on the quote,
                    ' CountryOfDestination on the document object, and the EU_COUNTRY column on
                    ' the row.
                    If blnUseQuoteObject Then
                        If clsQuote.EuCountry <> 0 Then
                            ssControls.SetComboValueFromColumn(cboCountryOfDestination, 1, clsQuote.EuCountry, False)
                        End If
                    Else
                        If blnUseDocObject Then
                            If clsDoc.CountryOfDestination <> 0 Then
                                ssControls.SetComboValueFromColumn(cboCountryOfDestination, 1, clsDoc.CountryOfDestination, False)
                            End If
                        Else
                            If Not drDocument.IsNull("EU_COUNTRY") Then
                                ssControls.SetComboValueFromColumn(cboCountryOfDestination, 1, drDocument("EU_COUNTRY"), False)
                            End If
                        End If
                    End If
                    ' The delivery reference is loaded only in RALNONIX mode, where Prepare shows
                    ' the box. A null row value leaves the existing text.
                    If mblnRALNONIXMode Then
                        If blnUseQuoteObject Then
                            txtDeliveryReference.Text = clsQuote.DeliveryReference
                        Else
                            If blnUseDocObject Then
                                txtDeliveryReference.Text = clsDoc.DeliveryReference
                            Else
                                If Not drDocument.IsNull("Delivery_Reference") Then
                                    txtDeliveryReference.Text = drDocument("Delivery_Reference")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            ' Applied last, so read-only overrides any enabling from the access rules. It also
            ' covers the text box, which the access rules never touch.
            If blnReadOnly Then
                cboTerms.Enabled = False
                cboTransport.Enabled = False
                cboTransactionType.Enabled = False
                cboCountryOfOrigin.Enabled = False
                cboCountryOfDestination.Enabled = False
                txtDeliveryReference.Enabled = False
            End If
        Catch ex As Exception
            ' The exception is reported here and not rethrown. The caller gets no signal, and the
            ' controls keep whatever state they reached before the failure.
            MessageBox.Show("Error setting up terms and intrastat: " & Err.Number & ": " & Err.Description, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            ' sdcDB is created with New before the Try, so closing it here is reached on every
            ' path.
            sdcDB.Close()
            sdcDB = Nothing
        End Try

    End Sub

    ''' <summary>
    ''' Visibility comes only from the flags that SetUpIstatFields left. On a control where setup
    ''' has not run, every flag is still False and all five combos would hide. Labels are not
    ''' touched here, because setup already relabelled or blanked hidden fields.
    ''' </summary>
    Public Sub SetVisibility()

        cboTerms.Visible = mblnTermsVisible
        cboTransport.Visible = mblnTransportVisible
        cboTransactionType.Visible = mblnTransactionTypeVisible
        cboCountryOfOrigin.Visible = mblnCountryOfOriginVisible
        cboCountryOfDestination.Visible = mblnCountryOfDestinationVisible

    End Sub

    Public Function ValidateFields() As Boolean

        If mblnTermsMandatory Then
            If mblnTermsVisible And (cboTerms.Text = "" Or cboTerms.Text = "<none>") Then
                MessageBox.Show("You must enter something in the terms field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cboTerms.Focus()
                Return False
            End If
        End If

        If mblnTransportMandatory Then
            If mblnTransportVisible And (cboTransport.Text = "" Or cboTransport.Text = "<none>") Then
                MessageBox.Show("You must enter something in the transport field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cboTransport.Focus()
                Return False
            End If
        End If

        If mblnTransactionTypeMandatory Then
            If mblnTransactionTypeVisible And (cboTransactionType.Text = "" Or cboTransactionType.Text = "<none>") Then
                MessageBox.Show("You must enter something in the transaction type field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cboTransactionType.Focus()
                Return False
            End If
        End If
        ' In RALNONIX mode the EU Sale answer is required whatever the mandatory flag says. Index
        ' 0 (the prompt) or -1 (cleared by ClearFields when the items were missing) fails, while
        ' "No" (1) and "Yes" (2) pass.
        If mblnRALNONIXMode Then

            If cboCountryOfOrigin.SelectedIndex < 1 Then
                MessageBox.Show("You must select 'Yes' or 'No' under 'EU Sale'.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cboCountryOfOrigin.Focus()
                Return False

            End If
        Else
            If mblnCountryOfOriginMandatory Then
                If mblnCountryOfOriginVisible And (cboCountryOfOrigin.Text = "" Or cboCountryOfOrigin.Text = "<none>") Then
                    MessageBox.Show("You must enter something in the country of origin field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    cboCountryOfOrigin.Focus()
                    Return False
                End If
            End If
        End If

        If mblnCountryOfDestinationMandatory Then
            If mblnCountryOfDestinationVisible And (cboCountryOfDestination.Text = "" Or cboCountryOfDestination.Text = "<none>") Then
                MessageBox.Show("You must enter something in the country of destination field.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                cboCountryOfDestination.Focus()
                Return False
            End If
        End If

        Return True

    End Function

    Public Sub SetCountryOfDestination(ByVal intCountry As Integer)

        ' Destination is set the same way in both modes, since only the origin combo changes
        ' meaning in RALNONIX mode.
        ssControls.SetComboValueFromColumn(cboCountryOfDestination, 1, intCountry, False)

    End Sub

    ''' <summary>
    ''' In RALNONIX mode intCountry is ignored and the answer is reset to "No".
    ''' </summary>
    Public Sub SetCountryOfOrigin(ByVal intCountry As Integer)
        ' Index 1 assumes SetUpIstatFields has already added the three Yes/No items. On an empty
        ' combo this assignment throws.
        If mblnRALNONIXMode Then
            cboCountryOfOrigin.SelectedIndex = 1
        Else
            ssControls.SetComboValueFromColumn(cboCountryOfOrigin, 1, intCountry, False)
        End If
    End Sub

#Region " Properties "

    ''' <summary>
    ''' The logon supplies the connection string for setup and the AppAndVersion(2) title used by
    ''' every message box here, so it must be set before SetUpIstatFields or ValidateFields runs.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property


    ''' <summary>
    ''' Used by every UDI query unless the prototype number is taken from the document row.
    ''' </summary>
    Public Property PrototypeID() As Integer
        Get
            Return mintProtoTypeNoID
        End Get
        Set(ByVal value As Integer)
            mintProtoTypeNoID = value
        End Set
    End Property

    Public Property DocumentLabel() As String
        Get
            Return mstrDocumentLabel
        End Get
        Set(ByVal value As String)
            mstrDocumentLabel = value
        End Set
    End Property

    ''' <summary>
    ''' Read by Prepare, ClearFields, SetUpIstatFields, ValidateFields and DeliveryReference.
    ''' Changing it after setup leaves the origin combo's contents out of step with the mode.
    ''' </summary>
    Public Property RALNONIXMode() As Boolean
        Get
            Return mblnRALNONIXMode
        End Get
        Set(ByVal value As Boolean)
            mblnRALNONIXMode = value
        End Set
    End Property

    Public ReadOnly Property Terms() As Int16
        Get
            If mblnExistingDoc Then

                If cboTerms.Text = "<none>" Then
                    Return 0
                Else
                    Return cboTerms.SelectedValue
                End If
            Else
                If mblnTermsVisible Then
                    If cboTerms.Text = "<none>" Then
                        Return 0
                    Else
                        Return cboTerms.SelectedValue
                    End If
                Else
                    Return 0
                End If
            End If

        End Get
    End Property

    Public ReadOnly Property Transport() As Int16
        Get
            If mblnExistingDoc Then
                If cboTransport.Text = "<none>" Then
                    Return 0
                Else
                    Return cboTransport.SelectedValue
                End If
            Else
                If mblnTransportVisible Then
                    If cboTransport.Text = "<none>" Then
                        Return 0
                    Else
                        Return cboTransport.SelectedValue
                    End If
                Else
                    Return 0
                End If
            End If
        End Get
    End Property

    Public ReadOnly Property TransactionType() As String
        Get
            If mblnExistingDoc Then
                If cboTransactionType.Text = "<none>" Then
                    Return ""
                Else
                    Return cboTransactionType.SelectedValue
                End If
            Else
                If mblnTransactionTypeVisible Then
                    If cboTransactionType.Text = "<none>" Then
                        Return ""
                    Else
                        Return cboTransactionType.SelectedValue
                    End If
                Else
                    Return ""
                End If
            End If

        End Get
    End Property

    ''' <summary>
    ''' Built for the country list. In RALNONIX mode the combo holds Yes/No text instead, so the
    ''' answer should be read through CoutryOfOriginRALNONIX.
    ''' </summary>
    Public ReadOnly Property CountryOfOrigin() As Int16
        Get
            If mblnExistingDoc Then
                If cboCountryOfOrigin.Text = "<none>" Then
                    Return 0
                Else
                    Return cboCountryOfOrigin.SelectedValue
                End If
            Else
                If mblnCountryOfOriginVisible Then
                    If cboCountryOfOrigin.Text = "<none>" Then
                        Return 0
                    Else
                        Return cboCountryOfOrigin.SelectedValue
                    End If
                Else
                    Return 0
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns the raw combo text, whatever the mode or visibility: "&lt;Select Yes or No&gt;",
    ''' "No", "Yes", or an empty string after a clear.
    ''' </summary>
    Public ReadOnly Property CoutryOfOriginRALNONIX() As String
        Get
            Return cboCountryOfOrigin.Text

        End Get
    End Property

    ''' <summary>
    ''' Same rule as CountryOfOrigin, applied to the destination combo.
    ''' </summary>
    Public ReadOnly Property CountryOfDestination() As Int16
        Get
            If mblnExistingDoc Then
                If cboCountryOfDestination.Text = "<none>" Then
                    Return 0
                Else
                    Return cboCountryOfDestination.SelectedValue
                End If
            Else
                If mblnCountryOfDestinationVisible Then
                    If cboCountryOfDestination.Text = "<none>" Then
                        Return 0
                    Else
                        Return cboCountryOfDestination.SelectedValue
                    End If
                Else
                    Return 0
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' SetUpIstatFields overwrites this and the other *Mandatory flags, so only values set after
    ''' setup affect ValidateFields.
    ''' </summary>
    Public Property TermsMandatory() As Boolean
        Get
            Return mblnTermsMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnTermsMandatory = value
        End Set
    End Property

    Public Property TransportMandatory() As Boolean
        Get
            Return mblnTransportMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnTransportMandatory = value
        End Set
    End Property

    Public Property TransactionTypeMandatory() As Boolean
        Get
            Return mblnTransactionTypeMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnTransactionTypeMandatory = value
        End Set
    End Property

    Public Property CountryOfOriginMandatory() As Boolean
        Get
            Return mblnCountryOfOriginMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnCountryOfOriginMandatory = value
        End Set
    End Property

    Public Property CountryOfDestinationMandatory() As Boolean
        Get
            Return mblnCountryOfDestinationMandatory
        End Get
        Set(ByVal value As Boolean)
            mblnCountryOfDestinationMandatory = value
        End Set
    End Property

    ''' <summary>
    ''' After setup the getter returns the default caption that setup assigned. Setting a caption
    ''' changes only the stored string; nothing shown here rewrites the label from it.
    ''' </summary>
    Public Property TermsCaption() As String
        Get
            Return mstrTermsCaption
        End Get
        Set(ByVal value As String)
            mstrTermsCaption = value
        End Set
    End Property

    Public Property TransportCaption() As String
        Get
            Return mstrTransportCaption
        End Get
        Set(ByVal value As String)
            mstrTransportCaption = value
        End Set
    End Property

    Public Property TransactionTypeCaption() As String
        Get
            Return mstrTransactionTypeCaption
        End Get
        Set(ByVal value As String)
            mstrTransactionTypeCaption = value
        End Set
    End Property

    Public Property CountryOfOriginCaption() As String
        Get
            Return mstrCountryOfOriginCaption
        End Get
        Set(ByVal value As String)
            mstrCountryOfOriginCaption = value
        End Set
    End Property

    Public Property CountryOfDestinationCaption() As String
        Get
            Return mstrCountryOfDestinationCaption
        End Get
        Set(ByVal value As String)
            mstrCountryOfDestinationCaption = value
        End Set
    End Property

    ''' <summary>
    ''' True only after the prototype-object path with CountryOfOriginType "A" outside RALNONIX
    ''' mode. The combo is then left cleared, so callers can take the origin from the account.
    ''' </summary>
    Public ReadOnly Property CountryOfOriginFromAccount() As Boolean
        Get
            Return mblnCountryOfOriginFromAccount
        End Get
    End Property

    ''' <summary>
    ''' True only after the prototype-object path with EuCountryType "A", in either mode.
    ''' </summary>
    Public ReadOnly Property EUCountryFromAccount() As Boolean
        Get
            Return mblnEUCountryFromAccount
        End Get
    End Property

    ''' <summary>
    ''' For existing documents the text is returned even outside RALNONIX mode.
    ''' </summary>
    Public ReadOnly Property DeliveryReference() As String
        Get
            ' A new document gets the text only in RALNONIX mode, the only mode in which Prepare
            ' shows the box.
            If mblnExistingDoc Then
                Return txtDeliveryReference.Text
            Else
                If mblnRALNONIXMode Then
                    Return txtDeliveryReference.Text
                Else
                    Return ""
                End If
            End If

        End Get
    End Property

#End Region

End Class
