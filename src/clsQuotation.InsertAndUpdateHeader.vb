' Saves a quotation header row to PCSDBA.M_QUOTATIONS and later refreshes that header's VAT and
' total columns from its item rows. Insert builds a new header, or rewrites the existing one when
' mblnForceUpdateNotNew is set. It fills the row from the class's fields and a prototype record,
' then saves it through a SqlDataAdapter whose commands SqlCommandBuilder derives.
' UpdateHeaderFromItems reads the header for mstrQuotationNo, mintRevisionNo and mstrCompany with
' Rows(0), so that header must already be saved. Neither method throws on ordinary failure; both
' report their outcome through mstrImportStatus and the numeric mintReturnCode.
Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.Windows.Forms
Imports PDFTechLib
Imports FenbeNix
Imports FenbeNix.ccTaxCountryCode

Partial Public Class clsQuotation



    ''' <summary>
    ''' Reports success as status "OK" with return code 1000; each failure sets "Failed" plus its
    ''' own code. When blnJustTakeNumber is set, the row gets only its identifying columns and
    ''' status QN. The optional second flag only lifts the requirement for an account code.
    ''' </summary>
    Public Sub Insert(ByVal blnJustTakeNumber As Boolean, Optional ByVal blnJaniceQuote As Boolean = False)

        Dim strSQL As String
        Dim cmdToExecute As SqlCommand
        Dim sdpToExecute As SqlDataAdapter
        Dim dstToExecute As DataSet
        Dim drToAddTo As DataRow
        Dim cmbToExecute As SqlCommandBuilder
        Dim intNextNumber As Integer
        Dim intRowsAffected As Short
        Dim blnUsingManualNumber As Boolean = False
        Dim strYearAndPeriod As String
        Dim objPrototype As clsPrototype
        Dim cnTemp As SqlConnection



        ' The status is reset at the start so that a failure from an earlier call on the same
        ' object does not carry over into this one.
        mstrImportStatus = "OK"
        mintReturnCode = 1000

        ' Only the "QT" document type is accepted, and this check runs before any connection is
        ' opened.
        If mstrDocumentType <> "QT" Then
            mstrImportStatus = "Failed"
            mintReturnCode = 1990 'Not a QT document
            Exit Sub
        End If

        'Set up the SQL Connection object
        cnTemp = New SqlConnection
        ' The connection is opened before the Try, so a failure to connect reaches the caller as
        ' an exception instead of a return code.
        cnTemp.ConnectionString = ConnectString
        cnTemp.Open()

        Try

            'Retrieve the Prototype data so that we can obtain the 'service' 
            'goods' code, department, transaction type , and division
            objPrototype = New clsPrototype
            ' The prototype supplies GOODS_OR_SERVICE and the fallback DEPARTMENT written further
            ' down, so it must load before the row is built.
            objPrototype.ConnectString = ConnectString
            objPrototype.Company = CompanyCode
            objPrototype.PrototypeNo = mintPrototypeNo
            If objPrototype.Retrieve() = False Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1010 'Invalid Prototype Number
                ' Exit Try jumps to the cleanup after End Try, so nothing is written on any of
                ' these early failures.
                Exit Try
            End If


            'Get the current document number
            If mstrQuotationNo <> "" Then
                'Using this quotation number as it has been passed in explicitly
                blnUsingManualNumber = True
            Else
                ' The sequence is consulted only when no quotation number was supplied. The
                ' sequence itself is advanced further down, and only after a successful save.
                intNextNumber = GetNextDocumentNumber(mstrDocLabel)
                If intNextNumber = -1 Then
                    ' Code 1120 is set only while the return code is still 1000; either way the
                    ' quotation is not saved. The number is reserved only after the row is saved.
                    If mintReturnCode = 1000 Then
                        mstrImportStatus = "Failed"
                        mintReturnCode = 1120 ' No Doc Sequence record set up
                    End If
                    Exit Try
                End If
                ' The number is appended to the label without padding, so label "Q" and number 42
                ' give "Q42".
                mstrQuotationNo = mstrDocLabel & intNextNumber
            End If

            'Get the Year-Period from the Document Date
            strYearAndPeriod = GetYearAndPeriod(mdtQuotationDate)
            ' The quotation date must fall inside an accounting year and period that
            ' GetYearAndPeriod recognises.
            If strYearAndPeriod = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1210 'No Valid Accounting Year/Period for the document date
                Exit Try
            End If

            'Get VAT Account Code
            mstrVATAccount = GetVATAccount(mdtQuotationDate)
            If mstrVATAccount = "" Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1220 'no vat account code specified for this company
                Exit Try
            End If

            'Check the Document data is valid
            If blnJustTakeNumber = False And blnJaniceQuote = False Then
                ' An account code is demanded only for a full quotation, meaning neither flag is
                ' set.
                If mstrAccount = "" Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1230 'No Account code specified
                    Exit Try
                End If
            End If

            ' In update mode the existing header is selected by number and revision. Otherwise the
            ' 'x' filter serves to load the table's column layout for NewRow, and only the row
            ' added below gets inserted by Update.
            strSQL = "SELECT * FROM PCSDBA.M_QUOTATIONS" & vbCrLf
            If mblnForceUpdateNotNew = True Then
                strSQL &= " WHERE QUOTATION_NO = @QUOTATION_NO" & vbCrLf
                strSQL &= " AND REVISION_NO = " & mintRevisionNo
            Else
                strSQL &= " WHERE QUOTATION_NO = 'x'"
            End If

            cmdToExecute = New SqlCommand(strSQL, cnTemp)
            If mblnForceUpdateNotNew = True Then
                ' If() substitutes an empty string for a Nothing field, so the parameter always
                ' carries a value.
                cmdToExecute.Parameters.AddWithValue("@QUOTATION_NO", If(mstrQuotationNo, ""))
            End If
            sdpToExecute = New SqlDataAdapter
            dstToExecute = New DataSet("dsInsert")

            sdpToExecute.SelectCommand = cmdToExecute
            sdpToExecute.Fill(dstToExecute, "Documents")

            If mblnForceUpdateNotNew = True Then
                ' Update mode takes the first matching row. If no header exists for this number
                ' and revision, Rows(0) throws and the Catch sets code 1290.
                drToAddTo = dstToExecute.Tables(0).Rows(0)
            Else
                drToAddTo = dstToExecute.Tables(0).NewRow
                dstToExecute.Tables(0).Rows.Add(drToAddTo)
            End If

            ' The builder derives the INSERT and UPDATE commands from the SELECT text. Update
            ' relies on those commands, so this must happen before the save.
            cmbToExecute = New SqlCommandBuilder(sdpToExecute)

            ' Leaving this block, including through Exit Try, disposes cnTemp.
            Using cnTemp

                drToAddTo.Item("COMPANY") = mstrCompany

                drToAddTo.Item("QUOTATION_NO") = mstrQuotationNo
                drToAddTo.Item("REVISION_NO") = mintRevisionNo

                ' When an earlier creator or creation date is held in the fields, it is carried
                ' onto the row; otherwise today's date and mstrCreatedBy are used.
                If mstrQuotationNo <> "" Then

                    'we know that since the revision number is unique when we get
                    'the next revision no we can start off at 1 thus it must be manual. (liquidity)
                    If mdtExistingCreatedDate <> Nothing Then
                        drToAddTo.Item("CREATED_DATE") = mdtExistingCreatedDate
                    Else
                        drToAddTo.Item("CREATED_DATE") = Date.Today
                    End If

                    If mstrExistingCreatedBy <> "" Then
                        drToAddTo.Item("CREATED_BY") = mstrExistingCreatedBy
                    Else
                        drToAddTo.Item("CREATED_BY") = mstrCreatedBy
                    End If

                Else

                    drToAddTo.Item("CREATED_DATE") = Date.Today
                    drToAddTo.Item("CREATED_BY") = mstrCreatedBy

                End If


                drToAddTo.Item("DOCUMENT_TYPE") = mstrDocumentType
                drToAddTo.Item("QUOTATION_DATE") = mdtQuotationDate
                drToAddTo.Item("PROTOTYPE_NO") = mintPrototypeNo


                ' An unset Date equals Nothing (Date.MinValue). These columns are written only
                ' when a value is present; otherwise an insert leaves them at the database's value
                ' and an update leaves them unchanged.
                If mdtDeliveryDate <> Nothing Then
                    drToAddTo.Item("DELIVERY_DATE") = mdtDeliveryDate
                End If


                If mdtLastModifiedDate <> Nothing Then
                    drToAddTo.Item("LAST_MODIFIED_DATE") = mdtLastModifiedDate
                End If

                If mstrLastModifiedBy <> "" Then
                    drToAddTo.Item("LAST_MODIFIED_BY") = mstrLastModifiedBy
                End If

                drToAddTo.Item("DOCUMENT_TITLE") = mstrDocumentTitle
                drToAddTo.Item("GOODS_OR_SERVICE") = objPrototype.GoodsOrService
                If mblnUsingDK = True Then
                End If
                drToAddTo.Item("SALES_PERSON") = mstrSalesPerson
                drToAddTo.Item("VALIDITY_DAYS") = mintValidityDays

                ' -1 means no project, so any value from 0 upwards is written.
                If mintProjectId > -1 Then
                    drToAddTo.Item("PROJECT_ID") = mintProjectId
                End If

                ' This mode reserves a number with a minimal row. Department, addresses, values
                ' and the rest of the Else branch are skipped entirely.
                If blnJustTakeNumber = True Then
                    drToAddTo.Item("STATUS") = "QN"
                Else
                    'DEPARTMENT
                    If mstrDepartment <> "" And mstrDepartment <> "XXXX" Then
                        drToAddTo.Item("DEPARTMENT") = mstrDepartment
                    Else
                        drToAddTo.Item("DEPARTMENT") = objPrototype.Department
                    End If

                    'DIVISION
                    If mstrDivision <> "" And mstrDivision <> "XX" Then
                        drToAddTo.Item("DIVISION") = mstrDivision

                    End If
                    ' Optional text fields store DBNull when empty. In update mode this clears the
                    ' old value rather than keeping it.
                    If mstrComments <> "" Then
                        drToAddTo.Item("COMMENTS") = mstrComments
                    Else
                        drToAddTo.Item("COMMENTS") = DBNull.Value
                    End If

                    If mstrInternalComments <> "" Then
                        drToAddTo.Item("INTERNAL_COMMENTS") = mstrInternalComments
                    Else
                        drToAddTo.Item("INTERNAL_COMMENTS") = DBNull.Value
                    End If

                    If mstrReference <> "" Then
                        drToAddTo.Item("REFERENCE") = mstrReference
                    Else
                        drToAddTo.Item("REFERENCE") = DBNull.Value
                    End If

                    If mstrReference1 <> "" Then
                        drToAddTo.Item("REFERENCE_1") = mstrReference1
                    Else
                        drToAddTo.Item("REFERENCE_1") = DBNull.Value
                    End If

                    If mstrReference2 <> "" Then
                        drToAddTo.Item("REFERENCE_2") = mstrReference2
                    Else
                        drToAddTo.Item("REFERENCE_2") = DBNull.Value
                    End If

                    If mstrReference3 <> "" Then
                        drToAddTo.Item("REFERENCE_3") = mstrReference3
                    Else
                        drToAddTo.Item("REFERENCE_3") = DBNull.Value
                    End If

                    If mstrReference4 <> "" Then
                        drToAddTo.Item("REFERENCE_4") = mstrReference4
                    Else
                        drToAddTo.Item("REFERENCE_4") = DBNull.Value
                    End If

                    If mstrReference5 <> "" Then
                        drToAddTo.Item("REFERENCE_5") = mstrReference5
                    Else
                        drToAddTo.Item("REFERENCE_5") = DBNull.Value
                    End If

                    If mstrReference6 <> "" Then
                        drToAddTo.Item("REFERENCE_6") = mstrReference6
                    Else
                        drToAddTo.Item("REFERENCE_6") = DBNull.Value
                    End If

                    If mstrDeliveryReference <> "" Then
                        drToAddTo.Item("DELIVERY_REFERENCE") = mstrDeliveryReference
                    Else
                        drToAddTo.Item("DELIVERY_REFERENCE") = DBNull.Value
                    End If

                    ' An unset start or end date is stored as DBNull.
                    If mdtStartDate <> Nothing Then
                        drToAddTo.Item("START_DATE") = mdtStartDate
                    Else
                        drToAddTo.Item("START_DATE") = DBNull.Value
                    End If

                    If mdtEndDate <> Nothing Then
                        drToAddTo.Item("END_DATE") = mdtEndDate
                    Else
                        drToAddTo.Item("END_DATE") = DBNull.Value
                    End If



                    ' The net values start at zero. UpdateHeaderFromItems later replaces them with
                    ' sums from the item rows, so in update mode the header shows zero until that
                    ' method runs again.
                    drToAddTo.Item("HOME_NET_VALUE") = 0
                    drToAddTo.Item("DOCUMENT_NET_VALUE") = 0

                    ' A zero minimum order or carriage value is stored as NULL, not as 0.
                    If mdblMinOrderValue <> 0 Then
                        drToAddTo.Item("MIN_ORDER_VALUE") = mdblMinOrderValue
                    Else
                        drToAddTo.Item("MIN_ORDER_VALUE") = DBNull.Value
                    End If

                    If mdblCarriageValue <> 0 Then
                        drToAddTo.Item("CARRIAGE_VALUE") = mdblCarriageValue
                    Else
                        drToAddTo.Item("CARRIAGE_VALUE") = DBNull.Value
                    End If
                    If mstrLeadTimeText <> "" Then
                        drToAddTo.Item("LEAD_TIME_TEXT") = mstrLeadTimeText
                    Else
                        drToAddTo.Item("LEAD_TIME_TEXT") = DBNull.Value
                    End If

                    ' In update mode the stored STATUS is kept. A new row takes mstrStatus, or
                    ' "QD" when that field is empty.
                    If mblnForceUpdateNotNew = True Then
                    Else
                        If mstrStatus <> "" Then
                            drToAddTo.Item("STATUS") = mstrStatus
                        Else
                            drToAddTo.Item("STATUS") = "QD"
                        End If
                    End If

                    ' The home currency is looked up only once and then cached in the field for
                    ' later calls.
                    If mstrHomeCurrency = "" Then
                        mstrHomeCurrency = GetHomeCurrencyLocal()
                    End If

                    If mstrDocumentType = "ST" Then
                        drToAddTo.Item("HOME_CURRENCY") = mstrHomeCurrency
                    Else
                        drToAddTo.Item("HOME_CURRENCY") = mstrHomeCurrency
                    End If


                    drToAddTo.Item("DOCUMENT_CURRENCY") = mstrDocumentCurrency

                    drToAddTo.Item("LEDGER") = mstrLedger
                    drToAddTo.Item("ACCOUNT") = mstrAccount
                    drToAddTo.Item("ACCOUNT_TITLE") = mstrAccountTitle

                    ' The override VAT code and the trade discount are written only when set.
                    ' Unlike the DBNull fields, an empty value in update mode keeps whatever is
                    ' already stored.
                    If mstrOverrideVatCode <> "" Then
                        drToAddTo.Item("OVERRIDE_VAT_CODE") = mstrOverrideVatCode
                    End If

                    If mdblTradeDiscount <> 0 Then
                        drToAddTo.Item("TRADE_DISCOUNT") = mdblTradeDiscount
                    End If

                    drToAddTo.Item("DOCUMENT_EXCH_RATE") = mdblDocumentExchRate


                    ' Address ids are written only when positive, so 0 or a negative value leaves
                    ' the column unchanged.
                    If mintAddressId > 0 Then

                        drToAddTo.Item("ADDRESS_ID") = mintAddressId

                    End If

                    If mintDelyAddressId > 0 Then

                        drToAddTo.Item("DELY_ADDRESS_ID") = mintDelyAddressId

                    End If

                    If mintInvAddressId > 0 Then

                        drToAddTo.Item("INV_ADDRESS_ID") = mintInvAddressId

                    End If

                    ' Each address part is copied only when non-empty. Len returns 0 for Nothing,
                    ' so missing parts are skipped too and never clear a stored value.
                    If Not mpaDocAddress Is Nothing Then
                        If Len(mpaDocAddress.AddressName) > 0 Then
                            drToAddTo.Item("ADDRESS_NAME") = mpaDocAddress.AddressName
                        End If
                        If Len(mpaDocAddress.Address1) > 0 Then
                            drToAddTo.Item("ADDRESS1") = mpaDocAddress.Address1
                        End If
                        If Len(mpaDocAddress.Address2) > 0 Then
                            drToAddTo.Item("ADDRESS2") = mpaDocAddress.Address2
                        End If
                        If Len(mpaDocAddress.Address3) > 0 Then
                            drToAddTo.Item("ADDRESS3") = mpaDocAddress.Address3
                        End If
                        If Len(mpaDocAddress.PostTown) > 0 Then
                            drToAddTo.Item("POST_TOWN") = mpaDocAddress.PostTown
                        End If
                        If Len(mpaDocAddress.Postcode) > 0 Then
                            drToAddTo.Item("POST_CODE") = mpaDocAddress.Postcode
                        End If
                        If Len(mpaDocAddress.County) > 0 Then
                            drToAddTo.Item("COUNTY") = mpaDocAddress.County
                        End If
                        If Len(mpaDocAddress.Country) > 0 Then
                            drToAddTo.Item("COUNTRY") = mpaDocAddress.Country
                        End If
                    End If

                    ' The delivery address follows the same rule as the document address, using
                    ' the DELY_ columns.
                    If Not mpaDelyAddress Is Nothing Then
                        If Len(mpaDelyAddress.AddressName) > 0 Then
                            drToAddTo.Item("DELY_ADDRESS_NAME") = mpaDelyAddress.AddressName
                        End If
                        If Len(mpaDelyAddress.Address1) > 0 Then
                            drToAddTo.Item("DELY_ADDRESS1") = mpaDelyAddress.Address1
                        End If
                        If Len(mpaDelyAddress.Address2) > 0 Then
                            drToAddTo.Item("DELY_ADDRESS2") = mpaDelyAddress.Address2
                        End If
                        If Len(mpaDelyAddress.Address3) > 0 Then
                            drToAddTo.Item("DELY_ADDRESS3") = mpaDelyAddress.Address3
                        End If
                        If Len(mpaDelyAddress.PostTown) > 0 Then
                            drToAddTo.Item("DELY_POST_TOWN") = mpaDelyAddress.PostTown
                        End If
                        If Len(mpaDelyAddress.Postcode) > 0 Then
                            drToAddTo.Item("DELY_POST_CODE") = mpaDelyAddress.Postcode
                        End If
                        If Len(mpaDelyAddress.County) > 0 Then
                            drToAddTo.Item("DELY_COUNTY") = mpaDelyAddress.County
                        End If
                        If Len(mpaDelyAddress.Country) > 0 Then
                            drToAddTo.Item("DELY_COUNTRY") = mpaDelyAddress.Country
                        End If
                    End If

                    ' The invoice address follows the same rule again, using the INV_ columns.
                    If Not mpaInvAddress Is Nothing Then
                        If Len(mpaInvAddress.AddressName) > 0 Then
                            drToAddTo.Item("INV_ADDRESS_NAME") = mpaInvAddress.AddressName
                        End If
                        If Len(mpaInvAddress.Address1) > 0 Then
                            drToAddTo.Item("INV_ADDRESS1") = mpaInvAddress.Address1
                        End If
                        If Len(mpaInvAddress.Address2) > 0 Then
                            drToAddTo.Item("INV_ADDRESS2") = mpaInvAddress.Address2
                        End If
                        If Len(mpaInvAddress.Address3) > 0 Then
                            drToAddTo.Item("INV_ADDRESS3") = mpaInvAddress.Address3
                        End If
                        If Len(mpaInvAddress.PostTown) > 0 Then
                            drToAddTo.Item("INV_POST_TOWN") = mpaInvAddress.PostTown
                        End If
                        If Len(mpaInvAddress.Postcode) > 0 Then
                            drToAddTo.Item("INV_POST_CODE") = mpaInvAddress.Postcode
                        End If
                        If Len(mpaInvAddress.County) > 0 Then
                            drToAddTo.Item("INV_COUNTY") = mpaInvAddress.County
                        End If
                        If Len(mpaInvAddress.Country) > 0 Then
                            drToAddTo.Item("INV_COUNTRY") = mpaInvAddress.Country
                        End If
                    End If

                    ' Lookup codes of 0 or below are stored as NULL.
                    If mintDeliveryTerms > 0 Then

                        drToAddTo.Item("DELIVERY_TERMS") = mintDeliveryTerms

                    Else

                        drToAddTo.Item("DELIVERY_TERMS") = DBNull.Value

                    End If

                    If mintTransport > 0 Then

                        drToAddTo.Item("TRANSPORT") = mintTransport

                    Else

                        drToAddTo.Item("TRANSPORT") = DBNull.Value

                    End If

                    ' "XX" is treated as no transaction type, the same as an empty string.
                    If mstrTransactionType <> "" AndAlso mstrTransactionType <> "XX" Then

                        drToAddTo.Item("TRANSACTION_TYPE") = mstrTransactionType

                    Else

                        drToAddTo.Item("TRANSACTION_TYPE") = DBNull.Value

                    End If

                    If mintCountryOfOrigin > 0 Then

                        drToAddTo.Item("COUNTRY_OF_ORIGIN") = mintCountryOfOrigin

                    Else

                        drToAddTo.Item("COUNTRY_OF_ORIGIN") = DBNull.Value

                    End If

                    If mintEuCountry > 0 Then

                        drToAddTo.Item("EU_COUNTRY") = mintEuCountry

                    Else

                        drToAddTo.Item("EU_COUNTRY") = DBNull.Value

                    End If

                    ' A zero mass is stored as NULL. UpdateHeaderFromItems can overwrite MASS with
                    ' the items' total when it is asked to.
                    If mdblMass <> 0 Then

                        drToAddTo.Item("MASS") = mdblMass

                    Else

                        drToAddTo.Item("MASS") = DBNull.Value

                    End If

                    If mstrPaymentTermCode <> "" Then

                        drToAddTo.Item("PAYMENT_TERM_CODE") = mstrPaymentTermCode

                    Else

                        drToAddTo.Item("PAYMENT_TERM_CODE") = DBNull.Value

                    End If


                    If mintContactID > 0 Then

                        drToAddTo.Item("CONTACT_ID") = mintContactID

                    Else

                        drToAddTo.Item("CONTACT_ID") = DBNull.Value

                    End If
                End If

                ' A supplied number is saved without touching the document sequence.
                If blnUsingManualNumber = True Then
                    intRowsAffected = sdpToExecute.Update(dstToExecute, "Documents")
                Else
                    ' A sequence number of 0 is treated as a missing sequence, but only while the
                    ' code is still 1000. If the code was already changed, the save goes ahead.
                    If intNextNumber = 0 Then
                        If mintReturnCode = 1000 Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 1120 ' No Doc Sequence record set up
                            Exit Try
                        End If
                    End If

                    intRowsAffected = sdpToExecute.Update(dstToExecute, "Documents")

                    If intRowsAffected = 1 Then
                        ' The sequence advances only after exactly one row was saved. If advancing
                        ' fails, the saved row stays in place and only the status reports 1490.
                        If SetNextDocumentNumber(mstrDocLabel, intNextNumber) = False Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 1490 'Document Number No Sequence Set
                        End If
                    End If
                End If

                ' A result other than one row leaves the status as it was and reads no id.
                If intRowsAffected = 1 Then

                    ' The identity is read for every new row. In update mode mintQuotationId is
                    ' kept as it is.
                    If mblnForceUpdateNotNew = False Then
                        'Insert successful, so retrieve the auto generated ID
                        Dim cmdGetIdentity As New SqlCommand
                        cmdGetIdentity.Connection = cnTemp
                        ' @@IDENTITY is scoped to the connection, so it must run on cnTemp, which
                        ' performed the insert, before that connection is disposed.
                        cmdGetIdentity.CommandText = "SELECT @@IDENTITY"
                        mintQuotationId = Convert.ToInt32(cmdGetIdentity.ExecuteScalar())

                    End If

                Else

                End If

                sdpToExecute = Nothing
                dstToExecute = Nothing


            End Using

            cnTemp.Close()

        Catch exInsert As Exception

            ' Any exception, whether from SQL, a missing column or Rows(0), becomes code 1290. The
            ' message box appears only in TestMode, and nothing is rethrown.
            mstrImportStatus = "Failed"
            mintReturnCode = 1290
            If TestMode = True Then
                MessageBox.Show(exInsert.Message, "clsQuotation.Insert", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try

        ' These lines run on every path out of the Try, including each Exit Try.
        cnTemp.Close()
        cnTemp = Nothing
        objPrototype = Nothing

    End Sub


    ''' <summary>
    ''' Groups the quotation's item rows by tax code, tax rate and VAT nominal. It writes up to
    ''' three VAT slots into the header in a first update, then the net, cost of sales and optional
    ''' mass totals in a second update. The status is not reset at the start, and any failure sets
    ''' code 1610.
    ''' </summary>
    Public Sub UpdateHeaderFromItems(Optional ByVal blnIncMass As Boolean = False)

        Dim cmdToExecute As SqlCommand
        Dim sdpToExecute As SqlDataAdapter
        Dim dstToExecute As DataSet
        Dim drToAdd As DataRow

        Dim cmbToExecute As SqlCommandBuilder

        Dim htVAT As Hashtable
        Dim htVATValue As Hashtable
        Dim htData As Hashtable
        Dim drVAT As DataRow
        Dim drVATValue As DataRow
        Dim drData As DataRow
        Dim intRowsAffected As Short
        Dim strSQL As String
        Dim cnTemp As New SqlConnection
        Dim dstVAT As DataSet
        Dim drUpdate As DataRow
        Dim intReturnCode As Short
        Dim intICount As Short
        Dim dblHomeNetTotal As Double
        Dim dblDocNetTotal As Double
        Dim dblTotalCoS As Double
        Dim dblTotalMass As Double
        Dim dtTaxDate As Date

        If IsNothing(mdtQuotationDate) = True Then
            dtTaxDate = #1/1/1900#
        Else
            ' An unset quotation date (Date.MinValue) is replaced by 1 Jan 1900 as the tax date,
            ' so only VAT rates effective on or before that day are matched.
            If mdtQuotationDate = Nothing Then
                dtTaxDate = #1/1/1900#
            Else
                dtTaxDate = mdtQuotationDate
            End If
        End If

        'Set up the connection object
        cnTemp.ConnectionString = ConnectString
        ' Opened outside the Try, so a failure to connect propagates to the caller.
        cnTemp.Open()

        Try
            ' The subselect picks the VAT_RATES code with the same code and rate whose
            ' EFFECTIVE_FROM is latest but not after the tax date; it yields NULL when there is
            ' none. Only items whose tax code joins a VAT_NOMINALS row with INPUTS = 'N' are
            ' counted.
            strSQL = "SELECT (SELECT TOP 1 TAX_CODE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.VAT_RATES" & vbCrLf
            strSQL = strSQL & " WHERE TAX_CODE = DI.TAX_CODE" & vbCrLf
            strSQL = strSQL & " AND TAX_RATE = DI.TAX_RATE" & vbCrLf
            strSQL = strSQL & " AND EFFECTIVE_FROM <= @TAX_DATE" & vbCrLf
            strSQL = strSQL & " ORDER BY EFFECTIVE_FROM DESC) AS TAX_CODE," & vbCrLf
            strSQL = strSQL & " SUM(ISNULL(DI.VAT_VALUE,0)) AS TAX_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(DI.QUANTITY) AS ITEM_QUANTITY," & vbCrLf
            strSQL = strSQL & " VN.NOMINAL," & vbCrLf
            strSQL = strSQL & " SUM(ISNULL(DI.HOME_NET_VALUE,0)) AS HOME_NET_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(ISNULL(DI.DOCUMENT_NET_VALUE,0)) AS DOCUMENT_NET_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(ISNULL(DI.DOCUMENT_VAT_VALUE,0)) AS DOCUMENT_VAT_VALUE," & vbCrLf
            ' Per item, a non-zero manual cost wins over the automatic cost, and the result is
            ' multiplied by quantity. Manual 0, auto 2.50, quantity 4 gives 10.00; manual 3, auto
            ' 2.50, quantity 4 gives 12.00.
            strSQL = strSQL & " SUM(CASE ISNULL(DI.MANUAL_COST_OF_SALES,0) WHEN 0 THEN ISNULL(DI.AUTO_COST_OF_SALES,0) ELSE DI.MANUAL_COST_OF_SALES END * DI.QUANTITY) AS COST_OF_SALES," & vbCrLf
            strSQL = strSQL & " SUM(ISNULL(DI.MASS_PER_BASE_UNIT,0) * DI.QUANTITY) AS TOTAL_MASS" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_ITEMS DI," & vbCrLf
            strSQL = strSQL & " DSDBA.VAT_NOMINALS VN" & vbCrLf
            strSQL = strSQL & " WHERE DI.QUOTATION_NO = @QUOTATION_NO" & vbCrLf
            strSQL = strSQL & " AND DI.REVISION_NO = " & mintRevisionNo & vbCrLf
            strSQL = strSQL & " AND DI.TAX_CODE = VN.TAX_CODE" & vbCrLf
            strSQL = strSQL & " AND VN.INPUTS = 'N'" & vbCrLf
            strSQL = strSQL & " GROUP BY DI.TAX_CODE," & vbCrLf
            strSQL = strSQL & " DI.TAX_RATE," & vbCrLf
            strSQL = strSQL & " VN.NOMINAL" & vbCrLf


            cmdToExecute = New SqlCommand(strSQL, cnTemp)
            ' .Date drops the time of day, so EFFECTIVE_FROM is compared by whole day.
            cmdToExecute.Parameters.AddWithValue("@TAX_DATE", dtTaxDate.Date)
            cmdToExecute.Parameters.AddWithValue("@QUOTATION_NO", If(mstrQuotationNo, ""))
            sdpToExecute = New SqlDataAdapter
            dstVAT = New DataSet("dsLookup")

            sdpToExecute.SelectCommand = cmdToExecute
            sdpToExecute.Fill(dstVAT, "ItemVATdata")


            'Now get the quotation header to update the VAT rates
            Using cnTemp
                ' The first read fetches only the VAT slot columns, the key and the two total
                ' columns, which is all the first update touches.
                strSQL = "SELECT QUOTATION_ID," & vbCrLf
                strSQL = strSQL & " QUOTATION_NO," & vbCrLf
                strSQL = strSQL & " REVISION_NO," & vbCrLf
                strSQL = strSQL & " VAT_CODE_RATE1," & vbCrLf
                strSQL = strSQL & " VAT_CODE_RATE2," & vbCrLf
                strSQL = strSQL & " VAT_CODE_RATE3," & vbCrLf
                strSQL = strSQL & " VAT_TOTAL_RATE1," & vbCrLf
                strSQL = strSQL & " VAT_TOTAL_RATE2," & vbCrLf
                strSQL = strSQL & " VAT_TOTAL_RATE3," & vbCrLf
                strSQL = strSQL & " DOCUMENT_VAT_TOTAL_RATE1," & vbCrLf
                strSQL = strSQL & " DOCUMENT_VAT_TOTAL_RATE2," & vbCrLf
                strSQL = strSQL & " DOCUMENT_VAT_TOTAL_RATE3," & vbCrLf
                strSQL = strSQL & " COST_OF_SALES," & vbCrLf
                strSQL = strSQL & " MASS" & vbCrLf
                strSQL = strSQL & " FROM PCSDBA.M_QUOTATIONS" & vbCrLf
                strSQL = strSQL & " WHERE QUOTATION_NO = @QUOTATION_NO" & vbCrLf
                strSQL = strSQL & " AND REVISION_NO = " & mintRevisionNo & vbCrLf
                strSQL = strSQL & " AND COMPANY = @COMPANY"

                cmdToExecute = New SqlCommand(strSQL, cnTemp)
                cmdToExecute.Parameters.AddWithValue("@QUOTATION_NO", If(mstrQuotationNo, ""))
                cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                sdpToExecute = New SqlDataAdapter
                dstToExecute = New DataSet("dsUpdate1")

                sdpToExecute.SelectCommand = cmdToExecute
                sdpToExecute.Fill(dstToExecute, "VATrates")

                ' The header must already exist; if it does not, Rows(0) throws and the Catch sets
                ' code 1610.
                drUpdate = dstToExecute.Tables(0).Rows(0)

                cmbToExecute = New SqlCommandBuilder(sdpToExecute)

                intReturnCode = 1

                dblHomeNetTotal = 0
                dblDocNetTotal = 0
                dblTotalCoS = 0
                dblTotalMass = 0

                ' The header has three VAT slots, so at most three groups are used, in the order
                ' the server returns them, since the query has no ORDER BY. The net, cost and mass
                ' sums also cover only those groups. Slots beyond the number of groups keep their
                ' previous values.
                For intICount = 1 To 3

                    If intICount > dstVAT.Tables(0).Rows.Count Then
                        Exit For
                    End If
                    drData = dstVAT.Tables(0).Rows(intICount - 1)

                    drUpdate.Item("VAT_CODE_RATE" & intICount) = drData.Item("TAX_CODE")
                    ' AwayFromZero rounds a tie upwards in magnitude: 2.125 becomes 2.13, where
                    ' the default banker's rounding would give 2.12.
                    drUpdate.Item("VAT_TOTAL_RATE" & intICount) = Math.Round(drData.Item("TAX_VALUE"), 2, MidpointRounding.AwayFromZero)
                    drUpdate.Item("DOCUMENT_VAT_TOTAL_RATE" & intICount) = Math.Round(drData.Item("DOCUMENT_VAT_VALUE"), 2, MidpointRounding.AwayFromZero)
                    ' The totals are summed unrounded and rounded once further down, so the stored
                    ' figure is the rounded sum rather than a sum of rounded values.
                    dblHomeNetTotal += drData.Item("HOME_NET_VALUE")
                    dblDocNetTotal += drData.Item("DOCUMENT_NET_VALUE")
                    dblTotalCoS += drData.Item("COST_OF_SALES")
                    dblTotalMass += drData.Item("TOTAL_MASS")
                Next intICount

                ' The first update writes the VAT slots. The totals go through a second adapter
                ' working on a freshly read row.
                intRowsAffected = sdpToExecute.Update(dstToExecute, "VATrates")
                sdpToExecute = Nothing
                dstToExecute = Nothing

                strSQL = "SELECT QUOTATION_ID," & vbCrLf
                strSQL = strSQL & " QUOTATION_NO," & vbCrLf
                strSQL = strSQL & " REVISION_NO," & vbCrLf
                strSQL = strSQL & " HOME_NET_VALUE," & vbCrLf
                strSQL = strSQL & " DOCUMENT_NET_VALUE," & vbCrLf
                strSQL = strSQL & " COST_OF_SALES," & vbCrLf
                strSQL = strSQL & " TRADE_DISCOUNT," & vbCrLf
                strSQL = strSQL & " MASS" & vbCrLf
                strSQL = strSQL & " FROM PCSDBA.M_QUOTATIONS" & vbCrLf
                strSQL = strSQL & " WHERE QUOTATION_NO = @QUOTATION_NO" & vbCrLf
                strSQL = strSQL & " AND REVISION_NO = " & mintRevisionNo & vbCrLf
                strSQL = strSQL & " AND COMPANY = @COMPANY"

                cmdToExecute = New SqlCommand(strSQL, cnTemp)
                cmdToExecute.Parameters.AddWithValue("@QUOTATION_NO", If(mstrQuotationNo, ""))
                cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                sdpToExecute = New SqlDataAdapter
                dstToExecute = New DataSet("dsUpdate2")

                sdpToExecute.SelectCommand = cmdToExecute
                sdpToExecute.Fill(dstToExecute, "VATtotals")

                ' The header is read again, so the second update works from the row as stored
                ' after the first save.
                drUpdate = dstToExecute.Tables(0).Rows(0)

                cmbToExecute = New SqlCommandBuilder(sdpToExecute)

                ' Each total is rounded to two places with the same away-from-zero rule used for
                ' the VAT slots.
                dblHomeNetTotal = Math.Round(dblHomeNetTotal, 2, MidpointRounding.AwayFromZero)

                dblDocNetTotal = Math.Round(dblDocNetTotal, 2, MidpointRounding.AwayFromZero)

                dblTotalCoS = Math.Round(dblTotalCoS, 2, MidpointRounding.AwayFromZero)

                dblTotalMass = Math.Round(dblTotalMass, 2, MidpointRounding.AwayFromZero)

                drUpdate.Item("HOME_NET_VALUE") = dblHomeNetTotal
                drUpdate.Item("DOCUMENT_NET_VALUE") = dblDocNetTotal
                drUpdate.Item("COST_OF_SALES") = dblTotalCoS
                ' MASS is replaced only on request; otherwise the header keeps its existing mass,
                ' which is NULL when Insert saw zero.
                If blnIncMass = True Then
                    drUpdate.Item("MASS") = dblTotalMass
                End If
                ' If this second update fails, the VAT slots written by the first update stay
                ' saved, and the totals keep their old values.
                intRowsAffected = sdpToExecute.Update(dstToExecute, "VATtotals")
                sdpToExecute = Nothing
                dstToExecute = Nothing
            End Using


        Catch exInsert As Exception

            ' A failure in either step, including a missing header row, is reported as 1610 with
            ' no message shown.
            mstrImportStatus = "Failed"
            mintReturnCode = 1610 ' Problem with Insert into Database

        End Try

        cnTemp.Close()

    End Sub

End Class
