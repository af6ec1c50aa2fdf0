Option Explicit On
''' <summary>
''' Holds one header row of DSDBA.DOCUMENTS, keyed by Company plus DocumentNo. Save writes every
''' field back through a command builder, Retrieve reads them, and LoadItemsFromDatabase fills the
''' child items from DSDBA.DOCUMENT_ITEMS. Unset values follow one rule throughout: an empty or
''' Nothing string, a zero number and a date left at its default are all written as NULL, and a NULL
''' column read back leaves the field as it was. The nine required header fields and CONTACT_ID are
''' the exceptions.
''' </summary>
Public Class clsTaltavelDocument
    ' Documents
    Private mstrConnection As String
    ''' <summary>
    ''' Written only on failure and never cleared by a successful call. Check the Boolean result
    ''' first, or clear this before a call.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Together with mstrCompany this is the key of the header row and of its item rows. Save, the
    ''' key path of Retrieve, and LoadItemsFromDatabase all filter on both.
    ''' </summary>
    Private mstrDocumentNo As String
    ''' <summary>
    ''' Second part of the key. Save rejects it when empty and filters its SELECT on it.
    ''' LoadItemsFromDatabase copies the value held here into every item it builds, so the items
    ''' carry the header's company exactly as this object holds it. Changing it on a loaded object
    ''' and then saving writes the row under the new company. The row under the old company is left
    ''' alone, because Save only writes the one row its SELECT finds or creates.
    ''' </summary>
    Private mstrCompany As String
    ''' <summary>
    ''' Required, like every field down to mdtCreatedDate. Save refuses to run while any of them is
    ''' empty or unset, and Retrieve reads them without a null check.
    ''' </summary>
    Private mstrDocumentType As String
    ''' <summary>
    ''' Required. The check is a plain comparison with an empty string, so a title of one space
    ''' passes and is stored as that space. Only Nothing and "" are refused, and the refusal names
    ''' DocumentTitle in ErrorMessage.
    ''' </summary>
    Private mstrDocumentTitle As String
    Private mstrGoodsOrService As String
    Private mstrCommitments As String
    ''' <summary>
    ''' Required, and also used by the Reference1 lookup in Retrieve, which leaves out rows whose
    ''' STATUS is 'ZZ'. Save copies the value as held and never sets it itself. A change of status
    ''' therefore reaches the database only when the caller assigns it before calling Save.
    ''' </summary>
    Private mstrStatus As String
    ''' <summary>
    ''' Dates use the DateTime default, 01/01/0001, to mean unset. Save writes it as NULL in
    ''' optional columns and rejects it in the two required ones.
    ''' </summary>
    Private mdtDocumentDate As DateTime
    ''' <summary>
    ''' Required like DocumentDate. Save copies it as held and does not stamp the current time, so
    ''' the caller must set it for a new document. For an existing document, Retrieve first brings
    ''' back the stored value, and saving again then writes the same date back.
    ''' </summary>
    Private mdtCreatedDate As DateTime
    Private mstrInvoiceStatus As String
    Private mstrDepartment As String
    Private mstrNominal As String
    Private mstrParentDocumentNo As String
    Private mstrAccountTitle As String
    Private mstrHomeCurrency As String
    Private mstrAccountCurrency As String
    Private mstrNominalCurrency As String
    Private mstrDocumentCurrency As String
    Private mstrLedger As String
    Private mstrAccount As String
    ''' <summary>
    ''' Numeric fields treat zero as unset: Save writes zero as NULL.
    ''' </summary>
    Private mdblAccountExchRate As Double
    Private mdblNominalExchRate As Double
    Private mdblDocumentExchRate As Double
    ''' <summary>
    ''' The net values are held as the caller sets them. Nothing in this class totals item values
    ''' into them, and LoadItemsFromDatabase does not change them. After items are added or
    ''' reloaded, these fields still hold whatever they held before.
    ''' </summary>
    Private mdblHomeNetValue As Double
    Private mdblAccountNetValue As Double
    Private mdblNominalNetValue As Double
    Private mdblDocumentNetValue As Double
    Private mstrOverrideVatCode As String
    Private mstrVatCodeRate1 As String
    Private mstrVatCodeRate2 As String
    Private mstrVatCodeRate3 As String
    Private mdblVatTotalRate1 As Double
    Private mdblVatTotalRate2 As Double
    Private mdblVatTotalRate3 As Double
    Private mintQuantityVatRate1 As Integer
    Private mintQuantityVatRate2 As Integer
    Private mintQuantityVatRate3 As Integer
    Private mstrVatNominalRate1 As String
    Private mstrVatAccountRate1 As String
    Private mstrVatNominalRate2 As String
    Private mstrVatAccountRate2 As String
    Private mstrVatNominalRate3 As String
    Private mstrVatAccountRate3 As String
    Private mdtAuthorisedDate As DateTime
    Private mstrAuthorisor As String
    Private mdtDeliveryDate As DateTime
    Private mintTransport As Integer
    Private mintDeliveryTerms As Integer
    Private mstrReference1 As String
    Private mstrReference2 As String
    Private mstrReference3 As String
    Private mstrAddressName As String
    Private mstrAddress1 As String
    Private mstrAddress2 As String
    Private mstrAddress3 As String
    Private mstrCounty As String
    Private mstrPostTown As String
    Private mstrPostCode As String
    Private mstrCountry As String
    Private mstrInvAddressName As String
    Private mstrInvAddress1 As String
    Private mstrInvAddress2 As String
    Private mstrInvAddress3 As String
    Private mstrInvCounty As String
    Private mstrInvPostTown As String
    Private mstrInvPostCode As String
    Private mstrInvCountry As String
    Private mstrDelyAddressName As String
    Private mstrDelyAddress1 As String
    Private mstrDelyAddress2 As String
    Private mstrDelyAddress3 As String
    Private mstrDelyPostTown As String
    Private mstrDelyCounty As String
    Private mstrDelyPostCode As String
    Private mstrDelyCountry As String
    Private mstrComments As String
    Private mstrAccountingDocNum As String
    Private mstrStockLocation As String
    Private mstrStockSublocation As String
    Private mdtPostedDate As DateTime
    Private mstrTransfFromLoc As String
    Private mstrTransfFromSubloc As String
    Private mdtExclusionDate As DateTime
    Private mstrStockItemsModule As String
    Private mstrCancelledBy As String
    Private mdtCancellationDate As DateTime
    Private mdblEarlyPaymentDisc As Double
    Private mdtDueDate As DateTime
    Private mdblTradeDiscount As Double
    Private mstrObjects As String
    Private mdtContractStart As DateTime
    Private mdtContractEnd As DateTime
    Private mintCalloffs As Integer
    Private mstrContractNo As String
    Private mstrInternalComments As String
    Private mstrItemSchedules As String
    Private mstrTransfFromDept As String
    Private mstrIssueToDept As String
    Private mstrPostValues As String
    Private mintPrototypeNo As Integer
    Private mstrInvoiceFromOrder As String
    Private mstrMatched As String
    Private mstrReference As String
    Private mstrManuallyRaised As String
    Private mstrPostingNominal As String
    Private mstrPostingAccount As String
    Private mstrReplacesDocNo As String
    Private mstrReplacedByDocNo As String
    Private mintProject1 As Integer
    Private mintProject2 As Integer
    Private mintProject3 As Integer
    Private mstrProjectDoc As String
    Private mstrCreator As String
    Private mstrRequisitions As String
    Private mstrStrictXref As String
    Private mintTransfFromProj1 As Integer
    Private mintTransfFromProj2 As Integer
    Private mintTransfFromProj3 As Integer
    Private mintCopiesPrinted As Integer
    Private mstrPostCostOfSales As String
    Private mstrManufDept As String
    Private mstrDynamicKitting As String
    Private mstrCancelReason As String
    Private mstrTransactionType As String
    Private mintCountryOfOrigin As Integer
    Private mintEuCountry As Integer
    Private mstrPackedWithDoc As String
    Private mdtLastModified As DateTime
    Private mstrLastModifiedBy As String
    Private mstrStocktakeItemId As String
    Private mstrDeliveryConfirmed As String
    Private mdtConfirmedDate As DateTime
    Private mstrConfirmedBy As String
    Private mstrAccountStatus As String
    Private mstrRemoteOrder As String
    Private mstrReceivingLedger As String
    Private mstrReceivingAccount As String
    Private mstrReceivingTitle As String
    Private mstrEnclosure As String
    Private mdblDocumentVatTotalRate1 As Double
    Private mdblDocumentVatTotalRate2 As Double
    Private mdblDocumentVatTotalRate3 As Double
    Private mstrReference4 As String
    Private mstrReference5 As String
    Private mstrReference6 As String
    Private mintSettlementSeqno As Integer
    Private mstrDivision As String
    Private mstrNominalMask As String
    Private mintRequisitioner As Integer
    Private mintAccountId As Integer
    ''' <summary>
    ''' Stored and read like the other amounts, with zero written as NULL. Nothing in this class
    ''' compares it with the net values or the VAT totals, so it is stored exactly as the caller
    ''' gives it.
    ''' </summary>
    Private mdblCheckValue As Double
    Private mstrHeaderVat As String
    Private mstrVatElement3Rate1 As String
    Private mstrVatElement3Rate2 As String
    Private mstrVatElement3Rate3 As String
    Private mintAddressId As Integer
    Private mintDelyAddressId As Integer
    Private mintInvAddressId As Integer
    Private mstrPostingL3Account As String
    Private mstrFIFOPricesCalculated As String
    Private mstrDeliveryReference As String
    Private mdblNetRetailValue As Double
    ''' <summary>
    ''' Date and DateTime are the same type in VB, so the default-means-unset rule applies here as
    ''' well.
    ''' </summary>
    Private mdtStartDate As Date
    Private mdtEndDate As Date
    Private mstrConsignmentNoteNo As String
    Private mdtInsertedDatetime As DateTime
    Private mblnUseStandardBatches As Boolean
    Private mstrPaymentTermCode As String
    Private mstrRepeatingDocument As String
    Private mstrMeterDocument As String
    Private mstrCollectionOrder As String
    Private mstrElectronicDocument As String
    Private mstrElectronicDocTag As String
    Private mstrCollectionReference As String
    Private mstreStatusImport As String
    Private mstreStatusReview As String
    Private mstrParentOrderNo As String
    Private mstrImportedFromFilename As String
    Private mstrContactDetails As String
    Private mstrEventAccount As String
    Private mstrCpAcknowledged As String
    Private mstrCpAcknowledgedBy As String
    Private mdtCpAcknowledgedDate As Date
    Private mstrCpReviewed As String
    Private mstrCpReviewedBy As String
    Private mdtCpReviewedDate As Date
    Private mstrCpReleased As String
    Private mstrCpReleasedBy As String
    Private mdtCpReleasedDate As Date
    Private mstrCpProcessed As String
    Private mstrCpProcessedBy As String
    Private mdtCpProcessedDate As Date
    Private mstrCpTraveller As String
    Private mstrCpTravellerBy As String
    Private mdtCpTravellerDate As Date
    Private mstrRCVat As String
    Private mstrVATFromTotals As String
    Private mdblVATForcedTotal As Double
    ''' <summary>
    ''' Saved even when zero. Every other integer field writes zero as NULL.
    ''' </summary>
    Private mintContactID As Integer
    Private mstrOriginatingProgram As String
    Private mstrOriginatingScreen As String
    Private mstrCopiedFromDocumentNo As String
    Private mstrManualLineNumbering As String
    Private mdtReadydate As Date
    Private mintExtRecID As Integer
    '
    ' Create child object
    Private mclsItems As New clsTaltavelDocumentItems
    '
    Public Function Save() As Boolean
        Dim strSql As String
        Dim cnTemp As SqlClient.SqlConnection
        Dim cmdTemp As SqlClient.SqlCommand
        Dim adpTemp As SqlClient.SqlDataAdapter
        ' Holds the single table named "Insert" that Fill creates. The one row of that table,
        ' found or newly added, is the row Update later writes.
        Dim dstTemp As DataSet
        ' Refers to a row inside dstTemp's table. Every assignment through it changes that row,
        ' and that row is what Update sends to the database.
        Dim drwSelected As DataRow
        Dim intRecordsAffected As Integer
        Dim cmb As SqlClient.SqlCommandBuilder

        '
        Save = False

        ' The Catch turns any exception into ErrorMessage with a False result. The Finally closes
        ' the connection on every path, including an Exit Function and a failure that happens
        ' before the Using block is entered, such as a Fill that throws.
        Try
            ' Create the connection
            cnTemp = New SqlClient.SqlConnection
            ' The connection is opened here so that it stays open across both the fill and the
            ' later update, instead of the adapter opening and closing it for each.
            cnTemp.ConnectionString = mstrConnection
            ' Open runs before any required field is checked. If ConnectString was never set, the
            ' message in ErrorMessage comes from Open, not from the field checks. For example,
            ' with no connection string and DocumentNo empty, ErrorMessage describes the
            ' connection, and DocumentNo is never mentioned.
            cnTemp.Open()
            '
            strSql = "SELECT *" & vbNewLine
            strSql = strSql & " FROM DSDBA.DOCUMENTS" & vbNewLine
            strSql = strSql & " WHERE COMPANY = @Company" & vbNewLine
            strSql = strSql & " AND DOCUMENT_NO = @DocumentNo"
            '
            cmdTemp = New SqlClient.SqlCommand(strSql, cnTemp)
            ' If(x, "") turns Nothing into an empty string. A parameter whose value is Nothing is
            ' not sent at all, and the server reports it as not supplied. The validation below
            ' rejects an empty key before anything is written.
            cmdTemp.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdTemp.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            adpTemp = New SqlClient.SqlDataAdapter
            ' The dataset name is only a label. The table name passed to Fill, "Insert", is what
            ' matters, because Update must name the same table to find the row.
            dstTemp = New DataSet("dsInsert")
            '
            ' Associate the adapter with the SELECT and fill the dataset
            adpTemp.SelectCommand = cmdTemp
            ' Fill creates the "Insert" table with the full column schema even when no row
            ' matches, so NewRow below has every column to assign.
            adpTemp.Fill(dstTemp, "Insert")
            '
            ' Create a command builder to generate the INSERT statement      
            cmb = New SqlClient.SqlCommandBuilder(adpTemp)
            ' The Using disposes the connection on every exit from this block, including the Exit
            ' Function calls in the required-field checks.
            Using cnTemp
                '
                ' Create a new row in the documents table or use the existing one and populate its values
                If dstTemp.Tables(0).Rows.Count = 0 Then
                    ' NewRow gives a row whose columns are all DBNull. Any column the code below
                    ' does not assign, such as a guarded column the table lacks, is inserted as
                    ' NULL.
                    drwSelected = dstTemp.Tables(0).NewRow
                    ' The row must be added to the table before Update runs. Adding it marks it as
                    ' Added, which sends it through the builder's INSERT. A row built but never
                    ' added would not be sent at all.
                    dstTemp.Tables(0).Rows.Add(drwSelected)
                Else
                    ' The key filter normally returns a single row, and only the first is used.
                    ' Changing its values marks it as Modified, so Update sends it through the
                    ' builder's UPDATE. Any further rows are never assigned, so they stay
                    ' unchanged and nothing is written for them.
                    drwSelected = dstTemp.Tables(0).Rows.Item(0)
                End If
                ' Required fields. In VB, comparing a Nothing string with "" gives True, so
                ' Nothing and empty are both rejected. Each check stops Save at the first gap, so
                ' the message names only that one field. Nothing has been sent to the database at
                ' that point, and the Using still disposes the connection.
                If Not mstrDocumentNo = "" Then
                    ' The key columns are assigned like any other column. On an existing row they
                    ' are written back with the same values that found the row in the SELECT.
                    drwSelected.Item("document_no") = mstrDocumentNo
                Else
                    mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                    Exit Function
                End If
                ' Checked after DocumentNo. With both empty, the message names only DocumentNo.
                ' After DocumentNo is set and Save is called again, the message then names
                ' Company.
                If Not mstrCompany = "" Then
                    drwSelected.Item("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If
                If Not mstrDocumentType = "" Then
                    drwSelected.Item("document_type") = mstrDocumentType
                Else
                    mstrErrorMessage = "The property for string field DocumentType cannot be null."
                    Exit Function
                End If
                If Not mstrDocumentTitle = "" Then
                    drwSelected.Item("document_title") = mstrDocumentTitle
                Else
                    mstrErrorMessage = "The property for string field DocumentTitle cannot be null."
                    Exit Function
                End If
                If Not mstrGoodsOrService = "" Then
                    drwSelected.Item("goods_or_service") = mstrGoodsOrService
                Else
                    mstrErrorMessage = "The property for string field GoodsOrService cannot be null."
                    Exit Function
                End If
                If Not mstrCommitments = "" Then
                    drwSelected.Item("commitments") = mstrCommitments
                Else
                    mstrErrorMessage = "The property for string field Commitments cannot be null."
                    Exit Function
                End If
                If Not mstrStatus = "" Then
                    drwSelected.Item("status") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Exit Function
                End If
                ' Comparing a DateTime with Nothing compares it with its default, 01/01/0001
                ' 00:00, so a date that was never assigned counts as missing.
                If Not mdtDocumentDate = Nothing Then
                    ' Any date other than the default passes, including one that carries a time of
                    ' day. The whole value, date and time, is written to document_date.
                    drwSelected.Item("document_date") = mdtDocumentDate
                Else
                    mstrErrorMessage = "The property for date field DocumentDate cannot be null."
                    Exit Function
                End If
                If Not mdtCreatedDate = Nothing Then
                    drwSelected.Item("created_date") = mdtCreatedDate
                Else
                    mstrErrorMessage = "The property for date field CreatedDate cannot be null."
                    Exit Function
                End If
                ' From here on the columns are optional, and unset values are written as DBNull.
                ' On an existing row this also overwrites whatever the column held. A field never
                ' set on this object therefore clears the stored value when Save updates the row,
                ' so load the document with Retrieve before changing and saving it.
                If Not mstrInvoiceStatus = "" Then
                    ' The empty test compares with "" only. A value of one or more spaces is
                    ' therefore not empty and is stored as those spaces. Only an empty string or
                    ' Nothing becomes NULL.
                    drwSelected.Item("invoice_status") = mstrInvoiceStatus
                Else
                    drwSelected.Item("invoice_status") = System.DBNull.Value
                End If
                If Not mstrDepartment = "" Then
                    drwSelected.Item("department") = mstrDepartment
                Else
                    drwSelected.Item("department") = System.DBNull.Value
                End If
                If Not mstrNominal = "" Then
                    drwSelected.Item("nominal") = mstrNominal
                Else
                    drwSelected.Item("nominal") = System.DBNull.Value
                End If
                ' Stored as given. Save does not check that a document with this number exists,
                ' and it changes no other row.
                If Not mstrParentDocumentNo = "" Then
                    drwSelected.Item("parent_document_no") = mstrParentDocumentNo
                Else
                    drwSelected.Item("parent_document_no") = System.DBNull.Value
                End If
                If Not mstrAccountTitle = "" Then
                    drwSelected.Item("account_title") = mstrAccountTitle
                Else
                    drwSelected.Item("account_title") = System.DBNull.Value
                End If
                ' The four currency codes are stored independently of one another and of the
                ' exchange rates below. No check here ties a code to a rate.
                If Not mstrHomeCurrency = "" Then
                    drwSelected.Item("home_currency") = mstrHomeCurrency
                Else
                    drwSelected.Item("home_currency") = System.DBNull.Value
                End If
                If Not mstrAccountCurrency = "" Then
                    drwSelected.Item("account_currency") = mstrAccountCurrency
                Else
                    drwSelected.Item("account_currency") = System.DBNull.Value
                End If
                If Not mstrNominalCurrency = "" Then
                    drwSelected.Item("nominal_currency") = mstrNominalCurrency
                Else
                    drwSelected.Item("nominal_currency") = System.DBNull.Value
                End If
                If Not mstrDocumentCurrency = "" Then
                    drwSelected.Item("document_currency") = mstrDocumentCurrency
                Else
                    drwSelected.Item("document_currency") = System.DBNull.Value
                End If
                If Not mstrLedger = "" Then
                    drwSelected.Item("ledger") = mstrLedger
                Else
                    drwSelected.Item("ledger") = System.DBNull.Value
                End If
                If Not mstrAccount = "" Then
                    drwSelected.Item("account") = mstrAccount
                Else
                    drwSelected.Item("account") = System.DBNull.Value
                End If
                ' Zero rates and amounts are stored as NULL, not 0. Retrieve maps NULL back to
                ' "leave unchanged", which is 0 on a fresh object. The round trip is therefore
                ' stable, but a real zero cannot be told apart from an absent value in the table.
                If Not mdblAccountExchRate = 0 Then
                    drwSelected.Item("account_exch_rate") = mdblAccountExchRate
                Else
                    drwSelected.Item("account_exch_rate") = System.DBNull.Value
                End If
                If Not mdblNominalExchRate = 0 Then
                    drwSelected.Item("nominal_exch_rate") = mdblNominalExchRate
                Else
                    drwSelected.Item("nominal_exch_rate") = System.DBNull.Value
                End If
                ' Only an exact zero maps to NULL. A rate of 0.0000001 is stored as given, and so
                ' is a negative rate.
                If Not mdblDocumentExchRate = 0 Then
                    drwSelected.Item("document_exch_rate") = mdblDocumentExchRate
                Else
                    drwSelected.Item("document_exch_rate") = System.DBNull.Value
                End If
                ' A negative zero, such as one produced by a calculation, compares equal to 0. It
                ' is therefore stored as NULL, the same as an ordinary zero.
                If Not mdblHomeNetValue = 0 Then
                    drwSelected.Item("home_net_value") = mdblHomeNetValue
                Else
                    drwSelected.Item("home_net_value") = System.DBNull.Value
                End If
                If Not mdblAccountNetValue = 0 Then
                    drwSelected.Item("account_net_value") = mdblAccountNetValue
                Else
                    drwSelected.Item("account_net_value") = System.DBNull.Value
                End If
                If Not mdblNominalNetValue = 0 Then
                    drwSelected.Item("nominal_net_value") = mdblNominalNetValue
                Else
                    drwSelected.Item("nominal_net_value") = System.DBNull.Value
                End If
                If Not mdblDocumentNetValue = 0 Then
                    drwSelected.Item("document_net_value") = mdblDocumentNetValue
                Else
                    drwSelected.Item("document_net_value") = System.DBNull.Value
                End If
                If Not mstrOverrideVatCode = "" Then
                    drwSelected.Item("override_vat_code") = mstrOverrideVatCode
                Else
                    drwSelected.Item("override_vat_code") = System.DBNull.Value
                End If
                ' The VAT members come in three parallel sets, numbered 1 to 3. Each field goes to
                ' the column with the same number. No code here links a code to its total,
                ' quantity, nominal or account, so each one is written on its own.
                If Not mstrVatCodeRate1 = "" Then
                    drwSelected.Item("vat_code_rate1") = mstrVatCodeRate1
                Else
                    drwSelected.Item("vat_code_rate1") = System.DBNull.Value
                End If
                If Not mstrVatCodeRate2 = "" Then
                    drwSelected.Item("vat_code_rate2") = mstrVatCodeRate2
                Else
                    drwSelected.Item("vat_code_rate2") = System.DBNull.Value
                End If
                If Not mstrVatCodeRate3 = "" Then
                    drwSelected.Item("vat_code_rate3") = mstrVatCodeRate3
                Else
                    drwSelected.Item("vat_code_rate3") = System.DBNull.Value
                End If
                If Not mdblVatTotalRate1 = 0 Then
                    drwSelected.Item("vat_total_rate1") = mdblVatTotalRate1
                Else
                    drwSelected.Item("vat_total_rate1") = System.DBNull.Value
                End If
                If Not mdblVatTotalRate2 = 0 Then
                    drwSelected.Item("vat_total_rate2") = mdblVatTotalRate2
                Else
                    drwSelected.Item("vat_total_rate2") = System.DBNull.Value
                End If
                If Not mdblVatTotalRate3 = 0 Then
                    drwSelected.Item("vat_total_rate3") = mdblVatTotalRate3
                Else
                    drwSelected.Item("vat_total_rate3") = System.DBNull.Value
                End If
                ' Integer counts and ids follow the same rule: 0 is stored as NULL.
                If Not mintQuantityVatRate1 = 0 Then
                    drwSelected.Item("quantity_vat_rate1") = mintQuantityVatRate1
                Else
                    drwSelected.Item("quantity_vat_rate1") = System.DBNull.Value
                End If
                If Not mintQuantityVatRate2 = 0 Then
                    drwSelected.Item("quantity_vat_rate2") = mintQuantityVatRate2
                Else
                    drwSelected.Item("quantity_vat_rate2") = System.DBNull.Value
                End If
                If Not mintQuantityVatRate3 = 0 Then
                    drwSelected.Item("quantity_vat_rate3") = mintQuantityVatRate3
                Else
                    drwSelected.Item("quantity_vat_rate3") = System.DBNull.Value
                End If
                If Not mstrVatNominalRate1 = "" Then
                    drwSelected.Item("vat_nominal_rate1") = mstrVatNominalRate1
                Else
                    drwSelected.Item("vat_nominal_rate1") = System.DBNull.Value
                End If
                If Not mstrVatAccountRate1 = "" Then
                    drwSelected.Item("vat_account_rate1") = mstrVatAccountRate1
                Else
                    drwSelected.Item("vat_account_rate1") = System.DBNull.Value
                End If
                If Not mstrVatNominalRate2 = "" Then
                    drwSelected.Item("vat_nominal_rate2") = mstrVatNominalRate2
                Else
                    drwSelected.Item("vat_nominal_rate2") = System.DBNull.Value
                End If
                If Not mstrVatAccountRate2 = "" Then
                    drwSelected.Item("vat_account_rate2") = mstrVatAccountRate2
                Else
                    drwSelected.Item("vat_account_rate2") = System.DBNull.Value
                End If
                If Not mstrVatNominalRate3 = "" Then
                    drwSelected.Item("vat_nominal_rate3") = mstrVatNominalRate3
                Else
                    drwSelected.Item("vat_nominal_rate3") = System.DBNull.Value
                End If
                If Not mstrVatAccountRate3 = "" Then
                    drwSelected.Item("vat_account_rate3") = mstrVatAccountRate3
                Else
                    drwSelected.Item("vat_account_rate3") = System.DBNull.Value
                End If
                ' An authorised date left at the default is stored as NULL, not as 01/01/0001.
                If Not mdtAuthorisedDate = Nothing Then
                    drwSelected.Item("authorised_date") = mdtAuthorisedDate
                Else
                    drwSelected.Item("authorised_date") = System.DBNull.Value
                End If
                ' Written independently of authorised_date. A name without a date, or a date
                ' without a name, is stored as it stands.
                If Not mstrAuthorisor = "" Then
                    drwSelected.Item("authorisor") = mstrAuthorisor
                Else
                    drwSelected.Item("authorisor") = System.DBNull.Value
                End If
                ' Any date except 01/01/0001 00:00 is written, so a value such as 01/01/0001 08:00
                ' passes this test. If delivery_date is a SQL Server datetime column, whose range
                ' starts in 1753, such a value makes Update fail, and the message goes to
                ' ErrorMessage. The same holds for every date column.
                If Not mdtDeliveryDate = Nothing Then
                    drwSelected.Item("delivery_date") = mdtDeliveryDate
                Else
                    drwSelected.Item("delivery_date") = System.DBNull.Value
                End If
                If Not mintTransport = 0 Then
                    drwSelected.Item("transport") = mintTransport
                Else
                    drwSelected.Item("transport") = System.DBNull.Value
                End If
                If Not mintDeliveryTerms = 0 Then
                    drwSelected.Item("delivery_terms") = mintDeliveryTerms
                Else
                    drwSelected.Item("delivery_terms") = System.DBNull.Value
                End If
                ' The value written here is what Retrieve compares against when called with
                ' blnUseRef1 True. That makes this optional column act as a second lookup key for
                ' the header.
                If Not mstrReference1 = "" Then
                    drwSelected.Item("reference_1") = mstrReference1
                Else
                    drwSelected.Item("reference_1") = System.DBNull.Value
                End If
                If Not mstrReference2 = "" Then
                    drwSelected.Item("reference_2") = mstrReference2
                Else
                    drwSelected.Item("reference_2") = System.DBNull.Value
                End If
                If Not mstrReference3 = "" Then
                    drwSelected.Item("reference_3") = mstrReference3
                Else
                    drwSelected.Item("reference_3") = System.DBNull.Value
                End If
                ' The address block, the Inv block and the Dely block are copied field by field,
                ' with no fallback between them. An empty Dely block is stored as NULLs, not as a
                ' copy of either of the other blocks.
                If Not mstrAddressName = "" Then
                    drwSelected.Item("address_name") = mstrAddressName
                Else
                    drwSelected.Item("address_name") = System.DBNull.Value
                End If
                If Not mstrAddress1 = "" Then
                    drwSelected.Item("address1") = mstrAddress1
                Else
                    drwSelected.Item("address1") = System.DBNull.Value
                End If
                If Not mstrAddress2 = "" Then
                    drwSelected.Item("address2") = mstrAddress2
                Else
                    drwSelected.Item("address2") = System.DBNull.Value
                End If
                If Not mstrAddress3 = "" Then
                    drwSelected.Item("address3") = mstrAddress3
                Else
                    drwSelected.Item("address3") = System.DBNull.Value
                End If
                If Not mstrCounty = "" Then
                    drwSelected.Item("county") = mstrCounty
                Else
                    drwSelected.Item("county") = System.DBNull.Value
                End If
                If Not mstrPostTown = "" Then
                    drwSelected.Item("post_town") = mstrPostTown
                Else
                    drwSelected.Item("post_town") = System.DBNull.Value
                End If
                If Not mstrPostCode = "" Then
                    drwSelected.Item("post_code") = mstrPostCode
                Else
                    drwSelected.Item("post_code") = System.DBNull.Value
                End If
                If Not mstrCountry = "" Then
                    drwSelected.Item("country") = mstrCountry
                Else
                    drwSelected.Item("country") = System.DBNull.Value
                End If
                If Not mstrInvAddressName = "" Then
                    drwSelected.Item("inv_address_name") = mstrInvAddressName
                Else
                    drwSelected.Item("inv_address_name") = System.DBNull.Value
                End If
                If Not mstrInvAddress1 = "" Then
                    drwSelected.Item("inv_address1") = mstrInvAddress1
                Else
                    drwSelected.Item("inv_address1") = System.DBNull.Value
                End If
                If Not mstrInvAddress2 = "" Then
                    drwSelected.Item("inv_address2") = mstrInvAddress2
                Else
                    drwSelected.Item("inv_address2") = System.DBNull.Value
                End If
                If Not mstrInvAddress3 = "" Then
                    drwSelected.Item("inv_address3") = mstrInvAddress3
                Else
                    drwSelected.Item("inv_address3") = System.DBNull.Value
                End If
                If Not mstrInvCounty = "" Then
                    drwSelected.Item("inv_county") = mstrInvCounty
                Else
                    drwSelected.Item("inv_county") = System.DBNull.Value
                End If
                If Not mstrInvPostTown = "" Then
                    drwSelected.Item("inv_post_town") = mstrInvPostTown
                Else
                    drwSelected.Item("inv_post_town") = System.DBNull.Value
                End If
                If Not mstrInvPostCode = "" Then
                    drwSelected.Item("inv_post_code") = mstrInvPostCode
                Else
                    drwSelected.Item("inv_post_code") = System.DBNull.Value
                End If
                If Not mstrInvCountry = "" Then
                    drwSelected.Item("inv_country") = mstrInvCountry
                Else
                    drwSelected.Item("inv_country") = System.DBNull.Value
                End If
                If Not mstrDelyAddressName = "" Then
                    drwSelected.Item("dely_address_name") = mstrDelyAddressName
                Else
                    drwSelected.Item("dely_address_name") = System.DBNull.Value
                End If
                If Not mstrDelyAddress1 = "" Then
                    drwSelected.Item("dely_address1") = mstrDelyAddress1
                Else
                    drwSelected.Item("dely_address1") = System.DBNull.Value
                End If
                If Not mstrDelyAddress2 = "" Then
                    drwSelected.Item("dely_address2") = mstrDelyAddress2
                Else
                    drwSelected.Item("dely_address2") = System.DBNull.Value
                End If
                If Not mstrDelyAddress3 = "" Then
                    drwSelected.Item("dely_address3") = mstrDelyAddress3
                Else
                    drwSelected.Item("dely_address3") = System.DBNull.Value
                End If
                If Not mstrDelyPostTown = "" Then
                    drwSelected.Item("dely_post_town") = mstrDelyPostTown
                Else
                    drwSelected.Item("dely_post_town") = System.DBNull.Value
                End If
                If Not mstrDelyCounty = "" Then
                    drwSelected.Item("dely_county") = mstrDelyCounty
                Else
                    drwSelected.Item("dely_county") = System.DBNull.Value
                End If
                If Not mstrDelyPostCode = "" Then
                    drwSelected.Item("dely_post_code") = mstrDelyPostCode
                Else
                    drwSelected.Item("dely_post_code") = System.DBNull.Value
                End If
                If Not mstrDelyCountry = "" Then
                    drwSelected.Item("dely_country") = mstrDelyCountry
                Else
                    drwSelected.Item("dely_country") = System.DBNull.Value
                End If
                ' Free text is written unchanged. A value longer than the column allows makes the
                ' server reject the statement during Update, and that message ends up in
                ' ErrorMessage.
                If Not mstrComments = "" Then
                    drwSelected.Item("comments") = mstrComments
                Else
                    drwSelected.Item("comments") = System.DBNull.Value
                End If
                If Not mstrAccountingDocNum = "" Then
                    drwSelected.Item("accounting_doc_num") = mstrAccountingDocNum
                Else
                    drwSelected.Item("accounting_doc_num") = System.DBNull.Value
                End If
                If Not mstrStockLocation = "" Then
                    drwSelected.Item("stock_location") = mstrStockLocation
                Else
                    drwSelected.Item("stock_location") = System.DBNull.Value
                End If
                If Not mstrStockSublocation = "" Then
                    drwSelected.Item("stock_sublocation") = mstrStockSublocation
                Else
                    drwSelected.Item("stock_sublocation") = System.DBNull.Value
                End If
                If Not mdtPostedDate = Nothing Then
                    drwSelected.Item("posted_date") = mdtPostedDate
                Else
                    drwSelected.Item("posted_date") = System.DBNull.Value
                End If
                If Not mstrTransfFromLoc = "" Then
                    drwSelected.Item("transf_from_loc") = mstrTransfFromLoc
                Else
                    drwSelected.Item("transf_from_loc") = System.DBNull.Value
                End If
                If Not mstrTransfFromSubloc = "" Then
                    drwSelected.Item("transf_from_subloc") = mstrTransfFromSubloc
                Else
                    drwSelected.Item("transf_from_subloc") = System.DBNull.Value
                End If
                If Not mdtExclusionDate = Nothing Then
                    drwSelected.Item("exclusion_date") = mdtExclusionDate
                Else
                    drwSelected.Item("exclusion_date") = System.DBNull.Value
                End If
                If Not mstrStockItemsModule = "" Then
                    drwSelected.Item("stock_items_module") = mstrStockItemsModule
                Else
                    drwSelected.Item("stock_items_module") = System.DBNull.Value
                End If
                ' cancelled_by, cancellation_date and cancel_reason further down are written
                ' independently. Save does not require them to be set together, and setting them
                ' does not change status.
                If Not mstrCancelledBy = "" Then
                    drwSelected.Item("cancelled_by") = mstrCancelledBy
                Else
                    drwSelected.Item("cancelled_by") = System.DBNull.Value
                End If
                If Not mdtCancellationDate = Nothing Then
                    drwSelected.Item("cancellation_date") = mdtCancellationDate
                Else
                    drwSelected.Item("cancellation_date") = System.DBNull.Value
                End If
                ' Discounts are stored with no range check, so a value of 150 or of -5 reaches the
                ' column unchanged. Only 0 is turned into NULL.
                If Not mdblEarlyPaymentDisc = 0 Then
                    drwSelected.Item("early_payment_disc") = mdblEarlyPaymentDisc
                Else
                    drwSelected.Item("early_payment_disc") = System.DBNull.Value
                End If
                If Not mdtDueDate = Nothing Then
                    drwSelected.Item("due_date") = mdtDueDate
                Else
                    drwSelected.Item("due_date") = System.DBNull.Value
                End If
                If Not mdblTradeDiscount = 0 Then
                    drwSelected.Item("trade_discount") = mdblTradeDiscount
                Else
                    drwSelected.Item("trade_discount") = System.DBNull.Value
                End If
                If Not mstrObjects = "" Then
                    drwSelected.Item("objects") = mstrObjects
                Else
                    drwSelected.Item("objects") = System.DBNull.Value
                End If
                ' ContractStart and ContractEnd are written independently. An end date earlier
                ' than the start date is stored without complaint.
                If Not mdtContractStart = Nothing Then
                    drwSelected.Item("contract_start") = mdtContractStart
                Else
                    drwSelected.Item("contract_start") = System.DBNull.Value
                End If
                If Not mdtContractEnd = Nothing Then
                    drwSelected.Item("contract_end") = mdtContractEnd
                Else
                    drwSelected.Item("contract_end") = System.DBNull.Value
                End If
                If Not mintCalloffs = 0 Then
                    drwSelected.Item("calloffs") = mintCalloffs
                Else
                    drwSelected.Item("calloffs") = System.DBNull.Value
                End If
                If Not mstrContractNo = "" Then
                    drwSelected.Item("contract_no") = mstrContractNo
                Else
                    drwSelected.Item("contract_no") = System.DBNull.Value
                End If
                If Not mstrInternalComments = "" Then
                    drwSelected.Item("internal_comments") = mstrInternalComments
                Else
                    drwSelected.Item("internal_comments") = System.DBNull.Value
                End If
                If Not mstrItemSchedules = "" Then
                    drwSelected.Item("item_schedules") = mstrItemSchedules
                Else
                    drwSelected.Item("item_schedules") = System.DBNull.Value
                End If
                If Not mstrTransfFromDept = "" Then
                    drwSelected.Item("transf_from_dept") = mstrTransfFromDept
                Else
                    drwSelected.Item("transf_from_dept") = System.DBNull.Value
                End If
                If Not mstrIssueToDept = "" Then
                    drwSelected.Item("issue_to_dept") = mstrIssueToDept
                Else
                    drwSelected.Item("issue_to_dept") = System.DBNull.Value
                End If
                If Not mstrPostValues = "" Then
                    drwSelected.Item("post_values") = mstrPostValues
                Else
                    drwSelected.Item("post_values") = System.DBNull.Value
                End If
                If Not mintPrototypeNo = 0 Then
                    drwSelected.Item("prototype_no") = mintPrototypeNo
                Else
                    drwSelected.Item("prototype_no") = System.DBNull.Value
                End If
                If Not mstrInvoiceFromOrder = "" Then
                    drwSelected.Item("invoice_from_order") = mstrInvoiceFromOrder
                Else
                    drwSelected.Item("invoice_from_order") = System.DBNull.Value
                End If
                If Not mstrMatched = "" Then
                    drwSelected.Item("matched") = mstrMatched
                Else
                    drwSelected.Item("matched") = System.DBNull.Value
                End If
                If Not mstrReference = "" Then
                    drwSelected.Item("reference") = mstrReference
                Else
                    drwSelected.Item("reference") = System.DBNull.Value
                End If
                If Not mstrManuallyRaised = "" Then
                    drwSelected.Item("manually_raised") = mstrManuallyRaised
                Else
                    drwSelected.Item("manually_raised") = System.DBNull.Value
                End If
                If Not mstrPostingNominal = "" Then
                    drwSelected.Item("posting_nominal") = mstrPostingNominal
                Else
                    drwSelected.Item("posting_nominal") = System.DBNull.Value
                End If
                If Not mstrPostingAccount = "" Then
                    drwSelected.Item("posting_account") = mstrPostingAccount
                Else
                    drwSelected.Item("posting_account") = System.DBNull.Value
                End If
                ' Both cross-reference numbers are stored on this row only. Save does not update
                ' the other document to point back to this one.
                If Not mstrReplacesDocNo = "" Then
                    drwSelected.Item("replaces_doc_no") = mstrReplacesDocNo
                Else
                    drwSelected.Item("replaces_doc_no") = System.DBNull.Value
                End If
                If Not mstrReplacedByDocNo = "" Then
                    drwSelected.Item("replaced_by_doc_no") = mstrReplacedByDocNo
                Else
                    drwSelected.Item("replaced_by_doc_no") = System.DBNull.Value
                End If
                ' Project numbers follow the integer rule, so a project numbered 0 cannot be
                ' stored. It is written as NULL, and on a fresh object it reads back as 0.
                If Not mintProject1 = 0 Then
                    drwSelected.Item("project1") = mintProject1
                Else
                    drwSelected.Item("project1") = System.DBNull.Value
                End If
                If Not mintProject2 = 0 Then
                    drwSelected.Item("project2") = mintProject2
                Else
                    drwSelected.Item("project2") = System.DBNull.Value
                End If
                If Not mintProject3 = 0 Then
                    drwSelected.Item("project3") = mintProject3
                Else
                    drwSelected.Item("project3") = System.DBNull.Value
                End If
                If Not mstrProjectDoc = "" Then
                    drwSelected.Item("project_doc") = mstrProjectDoc
                Else
                    drwSelected.Item("project_doc") = System.DBNull.Value
                End If
                ' Written as held, like every other field. Saving a retrieved document again keeps
                ' its stored creator unless the caller changes this value.
                If Not mstrCreator = "" Then
                    drwSelected.Item("creator") = mstrCreator
                Else
                    drwSelected.Item("creator") = System.DBNull.Value
                End If
                If Not mstrRequisitions = "" Then
                    drwSelected.Item("requisitions") = mstrRequisitions
                Else
                    drwSelected.Item("requisitions") = System.DBNull.Value
                End If
                If Not mstrStrictXref = "" Then
                    drwSelected.Item("strict_xref") = mstrStrictXref
                Else
                    drwSelected.Item("strict_xref") = System.DBNull.Value
                End If
                If Not mintTransfFromProj1 = 0 Then
                    drwSelected.Item("transf_from_proj1") = mintTransfFromProj1
                Else
                    drwSelected.Item("transf_from_proj1") = System.DBNull.Value
                End If
                If Not mintTransfFromProj2 = 0 Then
                    drwSelected.Item("transf_from_proj2") = mintTransfFromProj2
                Else
                    drwSelected.Item("transf_from_proj2") = System.DBNull.Value
                End If
                If Not mintTransfFromProj3 = 0 Then
                    drwSelected.Item("transf_from_proj3") = mintTransfFromProj3
                Else
                    drwSelected.Item("transf_from_proj3") = System.DBNull.Value
                End If
                If Not mintCopiesPrinted = 0 Then
                    drwSelected.Item("copies_printed") = mintCopiesPrinted
                Else
                    drwSelected.Item("copies_printed") = System.DBNull.Value
                End If
                If Not mstrPostCostOfSales = "" Then
                    drwSelected.Item("post_cost_of_sales") = mstrPostCostOfSales
                Else
                    drwSelected.Item("post_cost_of_sales") = System.DBNull.Value
                End If
                If Not mstrManufDept = "" Then
                    drwSelected.Item("manuf_dept") = mstrManufDept
                Else
                    drwSelected.Item("manuf_dept") = System.DBNull.Value
                End If
                If Not mstrDynamicKitting = "" Then
                    drwSelected.Item("dynamic_kitting") = mstrDynamicKitting
                Else
                    drwSelected.Item("dynamic_kitting") = System.DBNull.Value
                End If
                If Not mstrCancelReason = "" Then
                    drwSelected.Item("cancel_reason") = mstrCancelReason
                Else
                    drwSelected.Item("cancel_reason") = System.DBNull.Value
                End If
                If Not mstrTransactionType = "" Then
                    drwSelected.Item("transaction_type") = mstrTransactionType
                Else
                    drwSelected.Item("transaction_type") = System.DBNull.Value
                End If
                If Not mintCountryOfOrigin = 0 Then
                    drwSelected.Item("country_of_origin") = mintCountryOfOrigin
                Else
                    drwSelected.Item("country_of_origin") = System.DBNull.Value
                End If
                If Not mintEuCountry = 0 Then
                    drwSelected.Item("eu_country") = mintEuCountry
                Else
                    drwSelected.Item("eu_country") = System.DBNull.Value
                End If
                If Not mstrPackedWithDoc = "" Then
                    drwSelected.Item("packed_with_doc") = mstrPackedWithDoc
                Else
                    drwSelected.Item("packed_with_doc") = System.DBNull.Value
                End If
                If Not mdtLastModified = Nothing Then
                    drwSelected.Item("last_modified") = mdtLastModified
                Else
                    drwSelected.Item("last_modified") = System.DBNull.Value
                End If
                If Not mstrLastModifiedBy = "" Then
                    drwSelected.Item("last_modified_by") = mstrLastModifiedBy
                Else
                    drwSelected.Item("last_modified_by") = System.DBNull.Value
                End If
                If Not mstrStocktakeItemId = "" Then
                    drwSelected.Item("stocktake_item_id") = mstrStocktakeItemId
                Else
                    drwSelected.Item("stocktake_item_id") = System.DBNull.Value
                End If
                If Not mstrDeliveryConfirmed = "" Then
                    drwSelected.Item("delivery_confirmed") = mstrDeliveryConfirmed
                Else
                    drwSelected.Item("delivery_confirmed") = System.DBNull.Value
                End If
                If Not mdtConfirmedDate = Nothing Then
                    drwSelected.Item("confirmed_date") = mdtConfirmedDate
                Else
                    drwSelected.Item("confirmed_date") = System.DBNull.Value
                End If
                If Not mstrConfirmedBy = "" Then
                    drwSelected.Item("confirmed_by") = mstrConfirmedBy
                Else
                    drwSelected.Item("confirmed_by") = System.DBNull.Value
                End If
                If Not mstrAccountStatus = "" Then
                    drwSelected.Item("account_status") = mstrAccountStatus
                Else
                    drwSelected.Item("account_status") = System.DBNull.Value
                End If
                If Not mstrRemoteOrder = "" Then
                    drwSelected.Item("remote_order") = mstrRemoteOrder
                Else
                    drwSelected.Item("remote_order") = System.DBNull.Value
                End If
                If Not mstrReceivingLedger = "" Then
                    drwSelected.Item("receiving_ledger") = mstrReceivingLedger
                Else
                    drwSelected.Item("receiving_ledger") = System.DBNull.Value
                End If
                If Not mstrReceivingAccount = "" Then
                    drwSelected.Item("receiving_account") = mstrReceivingAccount
                Else
                    drwSelected.Item("receiving_account") = System.DBNull.Value
                End If
                If Not mstrReceivingTitle = "" Then
                    drwSelected.Item("receiving_title") = mstrReceivingTitle
                Else
                    drwSelected.Item("receiving_title") = System.DBNull.Value
                End If
                If Not mstrEnclosure = "" Then
                    drwSelected.Item("enclosure") = mstrEnclosure
                Else
                    drwSelected.Item("enclosure") = System.DBNull.Value
                End If
                If Not mdblDocumentVatTotalRate1 = 0 Then
                    drwSelected.Item("document_vat_total_rate1") = mdblDocumentVatTotalRate1
                Else
                    drwSelected.Item("document_vat_total_rate1") = System.DBNull.Value
                End If
                If Not mdblDocumentVatTotalRate2 = 0 Then
                    drwSelected.Item("document_vat_total_rate2") = mdblDocumentVatTotalRate2
                Else
                    drwSelected.Item("document_vat_total_rate2") = System.DBNull.Value
                End If
                If Not mdblDocumentVatTotalRate3 = 0 Then
                    drwSelected.Item("document_vat_total_rate3") = mdblDocumentVatTotalRate3
                Else
                    drwSelected.Item("document_vat_total_rate3") = System.DBNull.Value
                End If
                If Not mstrReference4 = "" Then
                    drwSelected.Item("reference_4") = mstrReference4
                Else
                    drwSelected.Item("reference_4") = System.DBNull.Value
                End If
                If Not mstrReference5 = "" Then
                    drwSelected.Item("reference_5") = mstrReference5
                Else
                    drwSelected.Item("reference_5") = System.DBNull.Value
                End If
                If Not mstrReference6 = "" Then
                    drwSelected.Item("reference_6") = mstrReference6
                Else
                    drwSelected.Item("reference_6") = System.DBNull.Value
                End If
                If Not mintSettlementSeqno = 0 Then
                    drwSelected.Item("settlement_seqno") = mintSettlementSeqno
                Else
                    drwSelected.Item("settlement_seqno") = System.DBNull.Value
                End If
                If Not mstrDivision = "" Then
                    drwSelected.Item("division") = mstrDivision
                Else
                    drwSelected.Item("division") = System.DBNull.Value
                End If
                If Not mstrNominalMask = "" Then
                    drwSelected.Item("nominal_mask") = mstrNominalMask
                Else
                    drwSelected.Item("nominal_mask") = System.DBNull.Value
                End If
                If Not mintRequisitioner = 0 Then
                    drwSelected.Item("requisitioner") = mintRequisitioner
                Else
                    drwSelected.Item("requisitioner") = System.DBNull.Value
                End If
                If Not mintAccountId = 0 Then
                    drwSelected.Item("account_id") = mintAccountId
                Else
                    drwSelected.Item("account_id") = System.DBNull.Value
                End If
                If Not mdblCheckValue = 0 Then
                    drwSelected.Item("check_value") = mdblCheckValue
                Else
                    drwSelected.Item("check_value") = System.DBNull.Value
                End If
                If Not mstrHeaderVat = "" Then
                    drwSelected.Item("header_vat") = mstrHeaderVat
                Else
                    drwSelected.Item("header_vat") = System.DBNull.Value
                End If
                If Not mstrVatElement3Rate1 = "" Then
                    drwSelected.Item("vat_element3_rate1") = mstrVatElement3Rate1
                Else
                    drwSelected.Item("vat_element3_rate1") = System.DBNull.Value
                End If
                If Not mstrVatElement3Rate2 = "" Then
                    drwSelected.Item("vat_element3_rate2") = mstrVatElement3Rate2
                Else
                    drwSelected.Item("vat_element3_rate2") = System.DBNull.Value
                End If
                If Not mstrVatElement3Rate3 = "" Then
                    drwSelected.Item("vat_element3_rate3") = mstrVatElement3Rate3
                Else
                    drwSelected.Item("vat_element3_rate3") = System.DBNull.Value
                End If
                ' The address id columns and the text address columns above are written
                ' independently. Setting an id neither fills nor clears the text fields, so the
                ' two can disagree in the stored row.
                If Not mintAddressId = 0 Then
                    drwSelected.Item("address_id") = mintAddressId
                Else
                    drwSelected.Item("address_id") = System.DBNull.Value
                End If
                If Not mintDelyAddressId = 0 Then
                    drwSelected.Item("dely_address_id") = mintDelyAddressId
                Else
                    drwSelected.Item("dely_address_id") = System.DBNull.Value
                End If
                If Not mintInvAddressId = 0 Then
                    drwSelected.Item("inv_address_id") = mintInvAddressId
                Else
                    drwSelected.Item("inv_address_id") = System.DBNull.Value
                End If
                If Not mstrPostingL3Account = "" Then
                    drwSelected.Item("posting_l3_account") = mstrPostingL3Account
                Else
                    drwSelected.Item("posting_l3_account") = System.DBNull.Value
                End If
                If Not mstrFIFOPricesCalculated = "" Then
                    ' The column name is used exactly as it stands, in mixed case. DataTable looks
                    ' columns up by name without regard to case, as long as no two columns differ
                    ' only in case. That is why the mix of upper-case, lower-case and mixed-case
                    ' names in this method all find their columns.
                    drwSelected.Item("FIFOPricesCalculated") = mstrFIFOPricesCalculated
                Else
                    drwSelected.Item("FIFOPricesCalculated") = System.DBNull.Value
                End If
                If Not mstrDeliveryReference = "" Then
                    drwSelected.Item("delivery_reference") = mstrDeliveryReference
                Else
                    drwSelected.Item("delivery_reference") = System.DBNull.Value
                End If
                If Not mdblNetRetailValue = 0 Then
                    drwSelected.Item("net_retail_value") = mdblNetRetailValue
                Else
                    drwSelected.Item("net_retail_value") = System.DBNull.Value
                End If
                ' start_date and end_date are the last columns set without a guard. Every column
                ' from document_no to here must exist in the table. A missing one makes Item
                ' throw, the outer Catch records the message, and nothing is written.
                If Not mdtStartDate = Nothing Then
                    drwSelected.Item("start_date") = mdtStartDate
                Else
                    drwSelected.Item("start_date") = System.DBNull.Value
                End If
                If Not mdtEndDate = Nothing Then
                    drwSelected.Item("end_date") = mdtEndDate
                Else
                    drwSelected.Item("end_date") = System.DBNull.Value
                End If
                ' Each column from here on is set inside a Try with an empty Catch. DataRow.Item
                ' throws when the table has no column of that name, so on a DOCUMENTS table
                ' without these columns the values are silently not stored and the save still goes
                ' ahead. Any other exception in these blocks is dropped the same way, such as a
                ' value the column's type rejects.
                Try
                    If Not mstrConsignmentNoteNo = "" Then
                        drwSelected.Item("consignment_note_no") = mstrConsignmentNoteNo
                    Else
                        drwSelected.Item("consignment_note_no") = System.DBNull.Value
                    End If
                Catch excCnsgn As Exception
                End Try
                Try
                    If Not mstrPaymentTermCode = "" Then
                        drwSelected.Item("payment_term_code") = mstrPaymentTermCode
                    Else
                        drwSelected.Item("payment_term_code") = System.DBNull.Value
                    End If
                Catch excPaymentTermCode As Exception
                End Try
                ' One Try covers this whole group, through ORIGINATING_SCREEN. The first
                ' assignment that throws skips every later one in the group. If CP_ACKNOWLEDGED is
                ' absent from the table, none of the CP, RC_VAT, VAT_FROM_TOTALS, CONTACT_ID or
                ' ORIGINATING columns are set. On an existing row the skipped columns keep their
                ' stored values, and on a new row they stay DBNull. Moving a column into or out of
                ' a block changes which other columns it can take down with it.
                Try
                    If Not mstrCpAcknowledged = "" Then
                        drwSelected.Item("CP_ACKNOWLEDGED") = mstrCpAcknowledged
                    Else
                        drwSelected.Item("CP_ACKNOWLEDGED") = System.DBNull.Value
                    End If
                    If Not mstrCpAcknowledgedBy = "" Then
                        drwSelected.Item("CP_ACKNOWLEDGED_BY") = mstrCpAcknowledgedBy
                    Else
                        drwSelected.Item("CP_ACKNOWLEDGED_BY") = System.DBNull.Value
                    End If
                    ' Inside the grouped Try, a default date still maps to NULL. The group only
                    ' changes what happens when a column is missing from the table, not how values
                    ' are mapped.
                    If Not mdtCpAcknowledgedDate = Nothing Then
                        drwSelected.Item("CP_ACKNOWLEDGED_DATE") = mdtCpAcknowledgedDate
                    Else
                        drwSelected.Item("CP_ACKNOWLEDGED_DATE") = System.DBNull.Value
                    End If
                    If Not mstrCpReviewed = "" Then
                        drwSelected.Item("CP_REVIEWED") = mstrCpReviewed
                    Else
                        drwSelected.Item("CP_REVIEWED") = System.DBNull.Value
                    End If
                    If Not mstrCpReviewedBy = "" Then
                        drwSelected.Item("CP_REVIEWED_BY") = mstrCpReviewedBy
                    Else
                        drwSelected.Item("CP_REVIEWED_BY") = System.DBNull.Value
                    End If
                    If Not mdtCpReviewedDate = Nothing Then
                        drwSelected.Item("CP_REVIEWED_DATE") = mdtCpReviewedDate
                    Else
                        drwSelected.Item("CP_REVIEWED_DATE") = System.DBNull.Value
                    End If
                    If Not mstrCpReleased = "" Then
                        drwSelected.Item("CP_RELEASED") = mstrCpReleased
                    Else
                        drwSelected.Item("CP_RELEASED") = System.DBNull.Value
                    End If
                    If Not mstrCpReleasedBy = "" Then
                        drwSelected.Item("CP_RELEASED_BY") = mstrCpReleasedBy
                    Else
                        drwSelected.Item("CP_RELEASED_BY") = System.DBNull.Value
                    End If
                    If Not mdtCpReleasedDate = Nothing Then
                        drwSelected.Item("CP_RELEASED_DATE") = mdtCpReleasedDate
                    Else
                        drwSelected.Item("CP_RELEASED_DATE") = System.DBNull.Value
                    End If
                    If Not mstrCpProcessed = "" Then
                        drwSelected.Item("CP_PROCESSED") = mstrCpProcessed
                    Else
                        drwSelected.Item("CP_PROCESSED") = System.DBNull.Value
                    End If
                    If Not mstrCpProcessedBy = "" Then
                        drwSelected.Item("CP_PROCESSED_BY") = mstrCpProcessedBy
                    Else
                        drwSelected.Item("CP_PROCESSED_BY") = System.DBNull.Value
                    End If
                    If Not mdtCpProcessedDate = Nothing Then
                        drwSelected.Item("CP_PROCESSED_DATE") = mdtCpProcessedDate
                    Else
                        drwSelected.Item("CP_PROCESSED_DATE") = System.DBNull.Value
                    End If
                    If Not mstrCpTraveller = "" Then
                        drwSelected.Item("CP_TRAVELLER") = mstrCpTraveller
                    Else
                        drwSelected.Item("CP_TRAVELLER") = System.DBNull.Value
                    End If
                    If Not mstrCpTravellerBy = "" Then
                        drwSelected.Item("CP_TRAVELLER_BY") = mstrCpTravellerBy
                    Else
                        drwSelected.Item("CP_TRAVELLER_BY") = System.DBNull.Value
                    End If
                    If Not mdtCpTravellerDate = Nothing Then
                        drwSelected.Item("CP_TRAVELLER_DATE") = mdtCpTravellerDate
                    Else
                        drwSelected.Item("CP_TRAVELLER_DATE") = System.DBNull.Value
                    End If
                    If Not mstrRCVat = "" Then
                        drwSelected.Item("RC_VAT") = mstrRCVat
                    Else
                        drwSelected.Item("RC_VAT") = System.DBNull.Value
                    End If
                    If Not mstrVATFromTotals = "" Then
                        drwSelected.Item("VAT_FROM_TOTALS") = mstrVATFromTotals
                    Else
                        drwSelected.Item("VAT_FROM_TOTALS") = System.DBNull.Value
                    End If
                    ' Written with no zero check, so 0 is stored as 0 rather than NULL. This is
                    ' the only integer column here that behaves that way.
                    drwSelected.Item("CONTACT_ID") = mintContactID
                    If Not mstrOriginatingProgram = "" Then
                        drwSelected.Item("ORIGINATING_PROGRAM") = mstrOriginatingProgram
                    Else
                        drwSelected.Item("ORIGINATING_PROGRAM") = System.DBNull.Value
                    End If
                    If Not mstrOriginatingScreen = "" Then
                        drwSelected.Item("ORIGINATING_SCREEN") = mstrOriginatingScreen
                    Else
                        drwSelected.Item("ORIGINATING_SCREEN") = System.DBNull.Value
                    End If
                Catch excZeros As Exception

                End Try
                ' Three columns share this Try, so a table without COPIED_FROM_DOCUMENT_NO also
                ' skips the line numbering and ready date.
                Try
                    If Not mstrCopiedFromDocumentNo = "" Then
                        drwSelected.Item("COPIED_FROM_DOCUMENT_NO") = mstrCopiedFromDocumentNo
                    Else
                        drwSelected.Item("COPIED_FROM_DOCUMENT_NO") = System.DBNull.Value
                    End If
                    If Not mstrManualLineNumbering = "" Then
                        drwSelected.Item("MANUAL_LINE_NUMBERING") = mstrManualLineNumbering
                    Else
                        drwSelected.Item("MANUAL_LINE_NUMBERING") = System.DBNull.Value
                    End If
                    If Not mdtReadydate = Nothing Then
                        drwSelected.Item("READY_DATE") = mdtReadydate
                    Else
                        drwSelected.Item("READY_DATE") = System.DBNull.Value
                    End If
                Catch excNothing As Exception

                End Try
                ' Own Try: a table without VAT_FORCED_TOTAL does not block the other columns. Zero
                ' is stored as NULL.
                Try
                    If Not mdblVATForcedTotal = 0 Then
                        drwSelected.Item("VAT_FORCED_TOTAL") = mdblVATForcedTotal
                    Else
                        drwSelected.Item("VAT_FORCED_TOTAL") = System.DBNull.Value
                    End If
                Catch excOther As Exception

                End Try
                ' Stored exactly as held. Save never stamps the insert time itself, so a new
                ' document gets NULL unless the caller sets a value.
                Try
                    If Not mdtInsertedDatetime = Nothing Then
                        drwSelected.Item("INSERTED_DATETIME") = mdtInsertedDatetime
                    Else
                        drwSelected.Item("INSERTED_DATETIME") = System.DBNull.Value
                    End If
                Catch excUnknown As Exception

                End Try
                Try
                    If Not mstrRepeatingDocument = "" Then
                        drwSelected.Item("repeating_document") = mstrRepeatingDocument
                    Else
                        drwSelected.Item("repeating_document") = System.DBNull.Value
                    End If
                Catch excRepeat As Exception

                End Try
                Try
                    ' In its own Try, separate from repeating_document. Either column can be
                    ' missing from the table without affecting the other.
                    If Not mstrMeterDocument = "" Then
                        drwSelected.Item("meter_document") = mstrMeterDocument
                    Else
                        drwSelected.Item("meter_document") = System.DBNull.Value
                    End If
                Catch excMeter As Exception

                End Try
                ' Three columns share this Try. If collection_order is absent, neither
                ' electronic_document nor electronic_doc_tag is written either.
                Try
                    If Not mstrCollectionOrder = "" Then
                        drwSelected.Item("collection_order") = mstrCollectionOrder
                    Else
                        drwSelected.Item("collection_order") = System.DBNull.Value
                    End If
                    If Not mstrElectronicDocument = "" Then
                        drwSelected.Item("electronic_document") = mstrElectronicDocument
                    Else
                        drwSelected.Item("electronic_document") = System.DBNull.Value
                    End If
                    If Not mstrElectronicDocTag = "" Then
                        drwSelected.Item("electronic_doc_tag") = mstrElectronicDocTag
                    Else
                        drwSelected.Item("electronic_doc_tag") = System.DBNull.Value
                    End If
                Catch excUnknown2 As Exception

                End Try
                ' Five columns share this Try. The first that fails, in the order shown, skips
                ' those after it.
                Try
                    If Not mstrCollectionReference = "" Then
                        drwSelected.Item("collection_reference") = mstrCollectionReference
                    Else
                        drwSelected.Item("collection_reference") = System.DBNull.Value
                    End If
                    If Not mstreStatusImport = "" Then
                        drwSelected.Item("eStatus_Import") = mstreStatusImport
                    Else
                        drwSelected.Item("eStatus_Import") = System.DBNull.Value
                    End If
                    If Not mstreStatusReview = "" Then
                        drwSelected.Item("eStatus_Review") = mstreStatusReview
                    Else
                        drwSelected.Item("eStatus_Review") = System.DBNull.Value
                    End If
                    If Not mstrParentOrderNo = "" Then
                        drwSelected.Item("parent_order_no") = mstrParentOrderNo
                    Else
                        drwSelected.Item("parent_order_no") = System.DBNull.Value
                    End If
                    If Not mstrImportedFromFilename = "" Then
                        drwSelected.Item("imported_from_filename") = mstrImportedFromFilename
                    Else
                        drwSelected.Item("imported_from_filename") = System.DBNull.Value
                    End If
                Catch excUnknown2 As Exception
                End Try
                Try
                    ' CONTACT_DETAILS and EVENT_ACCOUNT each have their own Try, in Save and in
                    ' Retrieve alike. A table lacking one of them still stores and loads the
                    ' other.
                    If Not mstrContactDetails = "" Then
                        drwSelected.Item("CONTACT_DETAILS") = mstrContactDetails
                    Else
                        drwSelected.Item("CONTACT_DETAILS") = System.DBNull.Value
                    End If
                Catch excUnknown3 As Exception
                End Try
                Try
                    If Not mstrEventAccount = "" Then
                        drwSelected.Item("EVENT_ACCOUNT") = mstrEventAccount
                    Else
                        drwSelected.Item("EVENT_ACCOUNT") = System.DBNull.Value
                    End If
                Catch excUnknown4 As Exception
                End Try
                Try
                    ' ExtRecID is the last column set before the write. Any new column must also
                    ' be assigned before the Update that follows, or its value is not sent.
                    If Not mintExtRecID = 0 Then
                        drwSelected.Item("ExtRecID") = mintExtRecID
                    Else
                        drwSelected.Item("ExtRecID") = System.DBNull.Value
                    End If
                Catch excUnknown5 As Exception
                End Try

                '
                ' Perform the update
                intRecordsAffected = adpTemp.Update(dstTemp, "Insert")
            End Using
            ' Update returns the number of rows written, and one row means the insert or update
            ' succeeded. Any other count leaves Save False with no message. The builder's UPDATE
            ' matches the row on its original values, so a row changed in the database since the
            ' fill makes Update raise a concurrency exception, which ends up in ErrorMessage.
            If intRecordsAffected = 1 Then
                ' Reached only after the Using block ended normally and Update reported one row.
                ' By this point the connection has already been disposed.
                Save = True
            End If

            '
            ' Clean up
            adpTemp = Nothing
            ' These lines only drop the references to the adapter and the dataset. The command and
            ' the builder become unreachable along with them once the method returns.
            dstTemp = Nothing
        Catch exc As Exception
            ' Exceptions from the open, fill, builder or update land here. Save does not change
            ' any field of this object, so the same values can be saved again once the cause is
            ' dealt with.
            mstrErrorMessage = exc.Message
        Finally
            ' On the normal path the Using block has already disposed the connection, and calling
            ' Close again has no further effect. This line matters when an exception left the
            ' method before the Using started, for example from Open or Fill.
            If cnTemp IsNot Nothing Then cnTemp.Close()
        End Try

    End Function

    ''' <summary>
    ''' Loads one header into this object. With blnUseRef1 False it finds the row by Company and
    ''' DocumentNo. With True it finds it by Reference1 and strDocumentType, skipping rows whose
    ''' STATUS is 'ZZ'. It returns True only when exactly one row matches. No match or several
    ''' matches return False, leave every field unchanged and set no ErrorMessage.
    ''' </summary>
    Public Function Retrieve(Optional blnUseRef1 As Boolean = False,
                             Optional strDocumentType As String = "") As Boolean
        Dim strSql As String
        Dim cnTemp As SqlClient.SqlConnection
        Dim cmdTemp As SqlClient.SqlCommand
        Dim adpTemp As SqlClient.SqlDataAdapter
        Dim dstTemp As DataSet
        Dim drwSelected As DataRow
        '
        Retrieve = False
        ' Same shape as Save: any exception from Open, Fill or a column read lands in the Catch.
        ' No Using wraps this connection, so the Close in the Finally is the only place it is
        ' released, whether the load succeeds or not.
        Try
            ' Create the connection
            cnTemp = New SqlClient.SqlConnection
            cnTemp.ConnectionString = mstrConnection
            cnTemp.Open()

            ' Both paths select the whole row, and every column read below relies on that.
            strSql = "SELECT *" & vbNewLine
            ' Every fragment starts with a space, so the WHERE clause joins correctly whether or
            ' not a vbNewLine comes before it.
            strSql = strSql & " FROM DSDBA.DOCUMENTS" & vbNewLine
            ' Company is not part of this filter. A Reference1 shared by documents of the same
            ' type in different companies therefore returns several rows, and the lookup fails. An
            ' omitted strDocumentType is sent as an empty string and compared as one; it is not
            ' treated as any type.
            If blnUseRef1 Then
                ' When Reference1 is Nothing or empty, the parameter is "". That matches only rows
                ' whose REFERENCE_1 is an empty string, never rows where it is NULL. Save writes
                ' an empty Reference1 as NULL, so a document saved that way cannot be found by
                ' this path.
                strSql = strSql & " WHERE REFERENCE_1 = @Reference1"
                strSql = strSql & " AND DOCUMENT_TYPE = @DocumentType"
                ' A row whose STATUS is NULL is also left out, because a <> comparison with NULL
                ' is not true in SQL. Rows written by Save always have a status, since Save
                ' refuses an empty one.
                strSql = strSql & " AND STATUS <> 'ZZ'"
            Else
                strSql = strSql & " WHERE COMPANY = @Company" & vbNewLine
                strSql = strSql & " AND DOCUMENT_NO = @DocumentNo"
            End If

            cmdTemp = New SqlClient.SqlCommand(strSql, cnTemp)
            ' The parameters added here must match the WHERE clause built above. Both places test
            ' blnUseRef1 in the same way, so a new filter has to be added in both.
            If blnUseRef1 Then
                ' Nothing becomes "" for the same reason as in Save: a Nothing parameter value
                ' would not be sent.
                cmdTemp.Parameters.AddWithValue("@Reference1", If(mstrReference1, ""))
                ' With strDocumentType omitted, DOCUMENT_TYPE = '' matches no row written by Save,
                ' because Save refuses an empty type. The lookup then finds nothing and returns
                ' False.
                cmdTemp.Parameters.AddWithValue("@DocumentType", If(strDocumentType, ""))
            Else
                cmdTemp.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                cmdTemp.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            End If
            adpTemp = New SqlClient.SqlDataAdapter
            dstTemp = New DataSet("dsLookup")
            '
            ' Associate the adapter with the SELECT, fill the dataset
            '
            adpTemp.SelectCommand = cmdTemp
            ' Fill reads every matching row into memory before the count is checked. A Reference1
            ' shared by many documents still fetches them all, and then the method returns False.
            adpTemp.Fill(dstTemp, "Lookup")
            '
            If dstTemp.Tables(0).Rows.Count = 1 Then
                drwSelected = dstTemp.Tables(0).Rows.Item(0)
                ' The Reference1 lookup overwrites DocumentNo and Company here with the found
                ' row's key, so a later Save or LoadItemsFromDatabase targets that document. These
                ' nine required columns are read without a null check, matching the fields Save
                ' insists on. A NULL in any of them makes the assignment throw. The load then
                ' stops part way with ErrorMessage set, and the object holds a mix of old and new
                ' values.
                mstrDocumentNo = drwSelected.Item("document_no")
                mstrCompany = drwSelected.Item("company")
                mstrDocumentType = drwSelected.Item("document_type")
                mstrDocumentTitle = drwSelected.Item("document_title")
                mstrGoodsOrService = drwSelected.Item("goods_or_service")
                mstrCommitments = drwSelected.Item("commitments")
                mstrStatus = drwSelected.Item("status")
                ' Read straight into a DateTime. A column holding only a date comes back with the
                ' time set to midnight.
                mdtDocumentDate = drwSelected.Item("document_date")
                mdtCreatedDate = drwSelected.Item("created_date")
                ' Optional columns: a NULL leaves the field unchanged rather than resetting it. If
                ' the same object is used for a second Retrieve, every column that is NULL in the
                ' second document keeps the value from the first.
                If Not drwSelected.IsNull("invoice_status") Then
                    ' Each assignment relies on implicit conversion from Object. A non-NULL value
                    ' must convert to the field's type. If it does not, the exception goes to the
                    ' outer Catch, and the load stops at that column with ErrorMessage set.
                    mstrInvoiceStatus = drwSelected.Item("invoice_status")
                End If
                If Not drwSelected.IsNull("department") Then
                    mstrDepartment = drwSelected.Item("department")
                End If
                If Not drwSelected.IsNull("nominal") Then
                    mstrNominal = drwSelected.Item("nominal")
                End If
                If Not drwSelected.IsNull("parent_document_no") Then
                    mstrParentDocumentNo = drwSelected.Item("parent_document_no")
                End If
                If Not drwSelected.IsNull("account_title") Then
                    mstrAccountTitle = drwSelected.Item("account_title")
                End If
                If Not drwSelected.IsNull("home_currency") Then
                    mstrHomeCurrency = drwSelected.Item("home_currency")
                End If
                If Not drwSelected.IsNull("account_currency") Then
                    mstrAccountCurrency = drwSelected.Item("account_currency")
                End If
                If Not drwSelected.IsNull("nominal_currency") Then
                    mstrNominalCurrency = drwSelected.Item("nominal_currency")
                End If
                If Not drwSelected.IsNull("document_currency") Then
                    mstrDocumentCurrency = drwSelected.Item("document_currency")
                End If
                If Not drwSelected.IsNull("ledger") Then
                    mstrLedger = drwSelected.Item("ledger")
                End If
                If Not drwSelected.IsNull("account") Then
                    mstrAccount = drwSelected.Item("account")
                End If
                If Not drwSelected.IsNull("account_exch_rate") Then
                    ' A decimal or numeric column is converted to Double here. A value with more
                    ' significant digits than a Double can hold, about 15 to 17, comes back
                    ' rounded.
                    mdblAccountExchRate = drwSelected.Item("account_exch_rate")
                End If
                If Not drwSelected.IsNull("nominal_exch_rate") Then
                    mdblNominalExchRate = drwSelected.Item("nominal_exch_rate")
                End If
                If Not drwSelected.IsNull("document_exch_rate") Then
                    mdblDocumentExchRate = drwSelected.Item("document_exch_rate")
                End If
                If Not drwSelected.IsNull("home_net_value") Then
                    mdblHomeNetValue = drwSelected.Item("home_net_value")
                End If
                If Not drwSelected.IsNull("account_net_value") Then
                    mdblAccountNetValue = drwSelected.Item("account_net_value")
                End If
                If Not drwSelected.IsNull("nominal_net_value") Then
                    mdblNominalNetValue = drwSelected.Item("nominal_net_value")
                End If
                If Not drwSelected.IsNull("document_net_value") Then
                    mdblDocumentNetValue = drwSelected.Item("document_net_value")
                End If
                If Not drwSelected.IsNull("override_vat_code") Then
                    mstrOverrideVatCode = drwSelected.Item("override_vat_code")
                End If
                If Not drwSelected.IsNull("vat_code_rate1") Then
                    mstrVatCodeRate1 = drwSelected.Item("vat_code_rate1")
                End If
                If Not drwSelected.IsNull("vat_code_rate2") Then
                    mstrVatCodeRate2 = drwSelected.Item("vat_code_rate2")
                End If
                If Not drwSelected.IsNull("vat_code_rate3") Then
                    mstrVatCodeRate3 = drwSelected.Item("vat_code_rate3")
                End If
                If Not drwSelected.IsNull("vat_total_rate1") Then
                    mdblVatTotalRate1 = drwSelected.Item("vat_total_rate1")
                End If
                If Not drwSelected.IsNull("vat_total_rate2") Then
                    mdblVatTotalRate2 = drwSelected.Item("vat_total_rate2")
                End If
                If Not drwSelected.IsNull("vat_total_rate3") Then
                    mdblVatTotalRate3 = drwSelected.Item("vat_total_rate3")
                End If
                If Not drwSelected.IsNull("quantity_vat_rate1") Then
                    ' If the column is a decimal type, converting it to Integer rounds to the
                    ' nearest whole number, with halves going to the even neighbour. So 2.5
                    ' becomes 2 and 3.5 becomes 4. Every integer field read in this method follows
                    ' the same rule.
                    mintQuantityVatRate1 = drwSelected.Item("quantity_vat_rate1")
                End If
                If Not drwSelected.IsNull("quantity_vat_rate2") Then
                    mintQuantityVatRate2 = drwSelected.Item("quantity_vat_rate2")
                End If
                If Not drwSelected.IsNull("quantity_vat_rate3") Then
                    mintQuantityVatRate3 = drwSelected.Item("quantity_vat_rate3")
                End If
                If Not drwSelected.IsNull("vat_nominal_rate1") Then
                    mstrVatNominalRate1 = drwSelected.Item("vat_nominal_rate1")
                End If
                If Not drwSelected.IsNull("vat_account_rate1") Then
                    mstrVatAccountRate1 = drwSelected.Item("vat_account_rate1")
                End If
                If Not drwSelected.IsNull("vat_nominal_rate2") Then
                    mstrVatNominalRate2 = drwSelected.Item("vat_nominal_rate2")
                End If
                If Not drwSelected.IsNull("vat_account_rate2") Then
                    mstrVatAccountRate2 = drwSelected.Item("vat_account_rate2")
                End If
                If Not drwSelected.IsNull("vat_nominal_rate3") Then
                    mstrVatNominalRate3 = drwSelected.Item("vat_nominal_rate3")
                End If
                If Not drwSelected.IsNull("vat_account_rate3") Then
                    mstrVatAccountRate3 = drwSelected.Item("vat_account_rate3")
                End If
                If Not drwSelected.IsNull("authorised_date") Then
                    mdtAuthorisedDate = drwSelected.Item("authorised_date")
                End If
                If Not drwSelected.IsNull("authorisor") Then
                    mstrAuthorisor = drwSelected.Item("authorisor")
                End If
                If Not drwSelected.IsNull("delivery_date") Then
                    mdtDeliveryDate = drwSelected.Item("delivery_date")
                End If
                If Not drwSelected.IsNull("transport") Then
                    mintTransport = drwSelected.Item("transport")
                End If
                If Not drwSelected.IsNull("delivery_terms") Then
                    mintDeliveryTerms = drwSelected.Item("delivery_terms")
                End If
                If Not drwSelected.IsNull("reference_1") Then
                    mstrReference1 = drwSelected.Item("reference_1")
                End If
                If Not drwSelected.IsNull("reference_2") Then
                    mstrReference2 = drwSelected.Item("reference_2")
                End If
                If Not drwSelected.IsNull("reference_3") Then
                    mstrReference3 = drwSelected.Item("reference_3")
                End If
                If Not drwSelected.IsNull("address_name") Then
                    ' Strings are taken exactly as stored. If a column is fixed-length char, the
                    ' value carries trailing spaces, and a later Save writes those spaces back as
                    ' part of the value.
                    mstrAddressName = drwSelected.Item("address_name")
                End If
                If Not drwSelected.IsNull("address1") Then
                    mstrAddress1 = drwSelected.Item("address1")
                End If
                If Not drwSelected.IsNull("address2") Then
                    mstrAddress2 = drwSelected.Item("address2")
                End If
                If Not drwSelected.IsNull("address3") Then
                    mstrAddress3 = drwSelected.Item("address3")
                End If
                If Not drwSelected.IsNull("county") Then
                    mstrCounty = drwSelected.Item("county")
                End If
                If Not drwSelected.IsNull("post_town") Then
                    mstrPostTown = drwSelected.Item("post_town")
                End If
                If Not drwSelected.IsNull("post_code") Then
                    mstrPostCode = drwSelected.Item("post_code")
                End If
                If Not drwSelected.IsNull("country") Then
                    mstrCountry = drwSelected.Item("country")
                End If
                If Not drwSelected.IsNull("inv_address_name") Then
                    mstrInvAddressName = drwSelected.Item("inv_address_name")
                End If
                If Not drwSelected.IsNull("inv_address1") Then
                    mstrInvAddress1 = drwSelected.Item("inv_address1")
                End If
                If Not drwSelected.IsNull("inv_address2") Then
                    mstrInvAddress2 = drwSelected.Item("inv_address2")
                End If
                If Not drwSelected.IsNull("inv_address3") Then
                    mstrInvAddress3 = drwSelected.Item("inv_address3")
                End If
                If Not drwSelected.IsNull("inv_county") Then
                    mstrInvCounty = drwSelected.Item("inv_county")
                End If
                If Not drwSelected.IsNull("inv_post_town") Then
                    mstrInvPostTown = drwSelected.Item("inv_post_town")
                End If
                If Not drwSelected.IsNull("inv_post_code") Then
                    mstrInvPostCode = drwSelected.Item("inv_post_code")
                End If
                If Not drwSelected.IsNull("inv_country") Then
                    mstrInvCountry = drwSelected.Item("inv_country")
                End If
                If Not drwSelected.IsNull("dely_address_name") Then
                    mstrDelyAddressName = drwSelected.Item("dely_address_name")
                End If
                If Not drwSelected.IsNull("dely_address1") Then
                    mstrDelyAddress1 = drwSelected.Item("dely_address1")
                End If
                If Not drwSelected.IsNull("dely_address2") Then
                    mstrDelyAddress2 = drwSelected.Item("dely_address2")
                End If
                If Not drwSelected.IsNull("dely_address3") Then
                    mstrDelyAddress3 = drwSelected.Item("dely_address3")
                End If
                If Not drwSelected.IsNull("dely_post_town") Then
                    mstrDelyPostTown = drwSelected.Item("dely_post_town")
                End If
                If Not drwSelected.IsNull("dely_county") Then
                    mstrDelyCounty = drwSelected.Item("dely_county")
                End If
                If Not drwSelected.IsNull("dely_post_code") Then
                    mstrDelyPostCode = drwSelected.Item("dely_post_code")
                End If
                If Not drwSelected.IsNull("dely_country") Then
                    mstrDelyCountry = drwSelected.Item("dely_country")
                End If
                If Not drwSelected.IsNull("comments") Then
                    mstrComments = drwSelected.Item("comments")
                End If
                If Not drwSelected.IsNull("accounting_doc_num") Then
                    mstrAccountingDocNum = drwSelected.Item("accounting_doc_num")
                End If
                If Not drwSelected.IsNull("stock_location") Then
                    mstrStockLocation = drwSelected.Item("stock_location")
                End If
                If Not drwSelected.IsNull("stock_sublocation") Then
                    mstrStockSublocation = drwSelected.Item("stock_sublocation")
                End If
                If Not drwSelected.IsNull("posted_date") Then
                    mdtPostedDate = drwSelected.Item("posted_date")
                End If
                If Not drwSelected.IsNull("transf_from_loc") Then
                    mstrTransfFromLoc = drwSelected.Item("transf_from_loc")
                End If
                If Not drwSelected.IsNull("transf_from_subloc") Then
                    mstrTransfFromSubloc = drwSelected.Item("transf_from_subloc")
                End If
                If Not drwSelected.IsNull("exclusion_date") Then
                    mdtExclusionDate = drwSelected.Item("exclusion_date")
                End If
                If Not drwSelected.IsNull("stock_items_module") Then
                    mstrStockItemsModule = drwSelected.Item("stock_items_module")
                End If
                If Not drwSelected.IsNull("cancelled_by") Then
                    mstrCancelledBy = drwSelected.Item("cancelled_by")
                End If
                If Not drwSelected.IsNull("cancellation_date") Then
                    mdtCancellationDate = drwSelected.Item("cancellation_date")
                End If
                If Not drwSelected.IsNull("early_payment_disc") Then
                    mdblEarlyPaymentDisc = drwSelected.Item("early_payment_disc")
                End If
                If Not drwSelected.IsNull("due_date") Then
                    mdtDueDate = drwSelected.Item("due_date")
                End If
                If Not drwSelected.IsNull("trade_discount") Then
                    mdblTradeDiscount = drwSelected.Item("trade_discount")
                End If
                If Not drwSelected.IsNull("objects") Then
                    mstrObjects = drwSelected.Item("objects")
                End If
                If Not drwSelected.IsNull("contract_start") Then
                    mdtContractStart = drwSelected.Item("contract_start")
                End If
                If Not drwSelected.IsNull("contract_end") Then
                    mdtContractEnd = drwSelected.Item("contract_end")
                End If
                If Not drwSelected.IsNull("calloffs") Then
                    mintCalloffs = drwSelected.Item("calloffs")
                End If
                If Not drwSelected.IsNull("contract_no") Then
                    mstrContractNo = drwSelected.Item("contract_no")
                End If
                If Not drwSelected.IsNull("internal_comments") Then
                    mstrInternalComments = drwSelected.Item("internal_comments")
                End If
                If Not drwSelected.IsNull("item_schedules") Then
                    mstrItemSchedules = drwSelected.Item("item_schedules")
                End If
                If Not drwSelected.IsNull("transf_from_dept") Then
                    mstrTransfFromDept = drwSelected.Item("transf_from_dept")
                End If
                If Not drwSelected.IsNull("issue_to_dept") Then
                    mstrIssueToDept = drwSelected.Item("issue_to_dept")
                End If
                If Not drwSelected.IsNull("post_values") Then
                    mstrPostValues = drwSelected.Item("post_values")
                End If
                If Not drwSelected.IsNull("prototype_no") Then
                    mintPrototypeNo = drwSelected.Item("prototype_no")
                End If
                If Not drwSelected.IsNull("invoice_from_order") Then
                    mstrInvoiceFromOrder = drwSelected.Item("invoice_from_order")
                End If
                If Not drwSelected.IsNull("matched") Then
                    mstrMatched = drwSelected.Item("matched")
                End If
                If Not drwSelected.IsNull("reference") Then
                    mstrReference = drwSelected.Item("reference")
                End If
                If Not drwSelected.IsNull("manually_raised") Then
                    mstrManuallyRaised = drwSelected.Item("manually_raised")
                End If
                If Not drwSelected.IsNull("posting_nominal") Then
                    mstrPostingNominal = drwSelected.Item("posting_nominal")
                End If
                If Not drwSelected.IsNull("posting_account") Then
                    mstrPostingAccount = drwSelected.Item("posting_account")
                End If
                If Not drwSelected.IsNull("replaces_doc_no") Then
                    mstrReplacesDocNo = drwSelected.Item("replaces_doc_no")
                End If
                If Not drwSelected.IsNull("replaced_by_doc_no") Then
                    mstrReplacedByDocNo = drwSelected.Item("replaced_by_doc_no")
                End If
                If Not drwSelected.IsNull("project1") Then
                    mintProject1 = drwSelected.Item("project1")
                End If
                If Not drwSelected.IsNull("project2") Then
                    mintProject2 = drwSelected.Item("project2")
                End If
                If Not drwSelected.IsNull("project3") Then
                    mintProject3 = drwSelected.Item("project3")
                End If
                If Not drwSelected.IsNull("project_doc") Then
                    mstrProjectDoc = drwSelected.Item("project_doc")
                End If
                If Not drwSelected.IsNull("creator") Then
                    mstrCreator = drwSelected.Item("creator")
                End If
                If Not drwSelected.IsNull("requisitions") Then
                    mstrRequisitions = drwSelected.Item("requisitions")
                End If
                If Not drwSelected.IsNull("strict_xref") Then
                    mstrStrictXref = drwSelected.Item("strict_xref")
                End If
                If Not drwSelected.IsNull("transf_from_proj1") Then
                    mintTransfFromProj1 = drwSelected.Item("transf_from_proj1")
                End If
                If Not drwSelected.IsNull("transf_from_proj2") Then
                    mintTransfFromProj2 = drwSelected.Item("transf_from_proj2")
                End If
                If Not drwSelected.IsNull("transf_from_proj3") Then
                    mintTransfFromProj3 = drwSelected.Item("transf_from_proj3")
                End If
                If Not drwSelected.IsNull("copies_printed") Then
                    mintCopiesPrinted = drwSelected.Item("copies_printed")
                End If
                If Not drwSelected.IsNull("post_cost_of_sales") Then
                    mstrPostCostOfSales = drwSelected.Item("post_cost_of_sales")
                End If
                If Not drwSelected.IsNull("manuf_dept") Then
                    mstrManufDept = drwSelected.Item("manuf_dept")
                End If
                If Not drwSelected.IsNull("dynamic_kitting") Then
                    mstrDynamicKitting = drwSelected.Item("dynamic_kitting")
                End If
                If Not drwSelected.IsNull("cancel_reason") Then
                    mstrCancelReason = drwSelected.Item("cancel_reason")
                End If
                If Not drwSelected.IsNull("transaction_type") Then
                    mstrTransactionType = drwSelected.Item("transaction_type")
                End If
                If Not drwSelected.IsNull("country_of_origin") Then
                    mintCountryOfOrigin = drwSelected.Item("country_of_origin")
                End If
                If Not drwSelected.IsNull("eu_country") Then
                    mintEuCountry = drwSelected.Item("eu_country")
                End If
                If Not drwSelected.IsNull("packed_with_doc") Then
                    mstrPackedWithDoc = drwSelected.Item("packed_with_doc")
                End If
                If Not drwSelected.IsNull("last_modified") Then
                    mdtLastModified = drwSelected.Item("last_modified")
                End If
                If Not drwSelected.IsNull("last_modified_by") Then
                    mstrLastModifiedBy = drwSelected.Item("last_modified_by")
                End If
                If Not drwSelected.IsNull("stocktake_item_id") Then
                    mstrStocktakeItemId = drwSelected.Item("stocktake_item_id")
                End If
                If Not drwSelected.IsNull("delivery_confirmed") Then
                    mstrDeliveryConfirmed = drwSelected.Item("delivery_confirmed")
                End If
                If Not drwSelected.IsNull("confirmed_date") Then
                    mdtConfirmedDate = drwSelected.Item("confirmed_date")
                End If
                If Not drwSelected.IsNull("confirmed_by") Then
                    mstrConfirmedBy = drwSelected.Item("confirmed_by")
                End If
                If Not drwSelected.IsNull("account_status") Then
                    mstrAccountStatus = drwSelected.Item("account_status")
                End If
                If Not drwSelected.IsNull("remote_order") Then
                    mstrRemoteOrder = drwSelected.Item("remote_order")
                End If
                If Not drwSelected.IsNull("receiving_ledger") Then
                    mstrReceivingLedger = drwSelected.Item("receiving_ledger")
                End If
                If Not drwSelected.IsNull("receiving_account") Then
                    mstrReceivingAccount = drwSelected.Item("receiving_account")
                End If
                If Not drwSelected.IsNull("receiving_title") Then
                    mstrReceivingTitle = drwSelected.Item("receiving_title")
                End If
                If Not drwSelected.IsNull("enclosure") Then
                    mstrEnclosure = drwSelected.Item("enclosure")
                End If
                If Not drwSelected.IsNull("document_vat_total_rate1") Then
                    mdblDocumentVatTotalRate1 = drwSelected.Item("document_vat_total_rate1")
                End If
                If Not drwSelected.IsNull("document_vat_total_rate2") Then
                    mdblDocumentVatTotalRate2 = drwSelected.Item("document_vat_total_rate2")
                End If
                If Not drwSelected.IsNull("document_vat_total_rate3") Then
                    mdblDocumentVatTotalRate3 = drwSelected.Item("document_vat_total_rate3")
                End If
                If Not drwSelected.IsNull("reference_4") Then
                    mstrReference4 = drwSelected.Item("reference_4")
                End If
                If Not drwSelected.IsNull("reference_5") Then
                    mstrReference5 = drwSelected.Item("reference_5")
                End If
                If Not drwSelected.IsNull("reference_6") Then
                    mstrReference6 = drwSelected.Item("reference_6")
                End If
                If Not drwSelected.IsNull("settlement_seqno") Then
                    mintSettlementSeqno = drwSelected.Item("settlement_seqno")
                End If
                If Not drwSelected.IsNull("division") Then
                    mstrDivision = drwSelected.Item("division")
                End If
                If Not drwSelected.IsNull("nominal_mask") Then
                    mstrNominalMask = drwSelected.Item("nominal_mask")
                End If
                If Not drwSelected.IsNull("requisitioner") Then
                    mintRequisitioner = drwSelected.Item("requisitioner")
                End If
                If Not drwSelected.IsNull("account_id") Then
                    mintAccountId = drwSelected.Item("account_id")
                End If
                If Not drwSelected.IsNull("check_value") Then
                    mdblCheckValue = drwSelected.Item("check_value")
                End If
                If Not drwSelected.IsNull("header_vat") Then
                    mstrHeaderVat = drwSelected.Item("header_vat")
                End If
                If Not drwSelected.IsNull("vat_element3_rate1") Then
                    mstrVatElement3Rate1 = drwSelected.Item("vat_element3_rate1")
                End If
                If Not drwSelected.IsNull("vat_element3_rate2") Then
                    mstrVatElement3Rate2 = drwSelected.Item("vat_element3_rate2")
                End If
                If Not drwSelected.IsNull("vat_element3_rate3") Then
                    mstrVatElement3Rate3 = drwSelected.Item("vat_element3_rate3")
                End If
                If Not drwSelected.IsNull("address_id") Then
                    mintAddressId = drwSelected.Item("address_id")
                End If
                If Not drwSelected.IsNull("dely_address_id") Then
                    mintDelyAddressId = drwSelected.Item("dely_address_id")
                End If
                If Not drwSelected.IsNull("inv_address_id") Then
                    mintInvAddressId = drwSelected.Item("inv_address_id")
                End If
                If Not drwSelected.IsNull("posting_l3_account") Then
                    mstrPostingL3Account = drwSelected.Item("posting_l3_account")
                End If
                If Not drwSelected.IsNull("FIFOPricesCalculated") Then
                    mstrFIFOPricesCalculated = drwSelected.Item("FIFOPricesCalculated")
                End If
                If Not drwSelected.IsNull("delivery_reference") Then
                    mstrDeliveryReference = drwSelected.Item("delivery_reference")
                End If
                If Not drwSelected.IsNull("net_retail_value") Then
                    mdblNetRetailValue = drwSelected.Item("net_retail_value")
                End If
                If Not drwSelected.IsNull("start_date") Then
                    mdtStartDate = drwSelected.Item("start_date")
                End If
                ' end_date is the last column read without a guard. If the table lacks any column
                ' read so far, IsNull throws, Retrieve returns False with ErrorMessage set, and
                ' the fields read before that column keep their new values.
                If Not drwSelected.IsNull("end_date") Then
                    mdtEndDate = drwSelected.Item("end_date")
                End If
                ' As in Save, columns that a table may lack are read inside Try blocks with empty
                ' catches. DataRow.IsNull throws for an unknown column name, so that column is
                ' skipped. A present value that fails conversion to the field's type is skipped
                ' the same way.
                Try
                    If Not drwSelected.IsNull("consignment_note_no") Then
                        mstrConsignmentNoteNo = drwSelected.Item("consignment_note_no")
                    End If
                Catch excCnsgn As Exception
                End Try
                Try
                    ' Read second among the guarded columns, while Save writes this column much
                    ' later. The position makes no difference, because this column sits in its own
                    ' Try in both methods.
                    If Not drwSelected.IsNull("INSERTED_DATETIME") Then
                        mdtInsertedDatetime = drwSelected.Item("INSERTED_DATETIME")
                    End If
                Catch excInserted As Exception
                End Try
                Try
                    If Not drwSelected.IsNull("payment_term_code") Then
                        mstrPaymentTermCode = drwSelected.Item("payment_term_code")
                    End If
                Catch excPaymentTermCode As Exception
                End Try
                Try
                    If Not drwSelected.IsNull("repeating_document") Then
                        mstrRepeatingDocument = drwSelected.Item("repeating_document")
                    End If
                Catch excRepeat As Exception
                End Try
                Try
                    If Not drwSelected.IsNull("meter_document") Then
                        mstrMeterDocument = drwSelected.Item("meter_document")
                    End If
                Catch excMeter As Exception
                End Try
                ' Unlike Save, this method reads collection_order in its own Try. A table lacking
                ' electronic_document therefore still loads collection_order, although Save, where
                ' the three share one Try, does not write electronic_document or
                ' electronic_doc_tag when collection_order fails.
                Try
                    If Not drwSelected.IsNull("collection_order") Then
                        mstrCollectionOrder = drwSelected.Item("collection_order")
                    End If
                Catch excUnknown2 As Exception
                End Try
                Try
                    If Not drwSelected.IsNull("electronic_document") Then
                        mstrElectronicDocument = drwSelected.Item("electronic_document")
                    End If
                    If Not drwSelected.IsNull("electronic_doc_tag") Then
                        mstrElectronicDocTag = drwSelected.Item("electronic_doc_tag")
                    End If
                Catch excUnknown3 As Exception
                End Try
                Try
                    ' Same five columns, in the same order, as the group in Save. A table lacking
                    ' eStatus_Import, for example, loses eStatus_Review, parent_order_no and
                    ' imported_from_filename on both load and save, while collection_reference
                    ' still goes through.
                    If Not drwSelected.IsNull("collection_reference") Then
                        mstrCollectionReference = drwSelected.Item("collection_reference")
                    End If
                    If Not drwSelected.IsNull("eStatus_Import") Then
                        mstreStatusImport = drwSelected.Item("eStatus_Import")
                    End If
                    If Not drwSelected.IsNull("eStatus_Review") Then
                        mstreStatusReview = drwSelected.Item("eStatus_Review")
                    End If
                    If Not drwSelected.IsNull("parent_order_no") Then
                        mstrParentOrderNo = drwSelected.Item("parent_order_no")
                    End If
                    If Not drwSelected.IsNull("imported_from_filename") Then
                        mstrImportedFromFilename = drwSelected.Item("imported_from_filename")
                    End If
                Catch excUnknown4 As Exception
                End Try
                Try
                    If Not drwSelected.IsNull("CONTACT_DETAILS") Then
                        mstrContactDetails = drwSelected.Item("CONTACT_DETAILS")
                    End If
                Catch excUnknown5 As Exception
                End Try
                Try
                    If Not drwSelected.IsNull("EVENT_ACCOUNT") Then
                        mstrEventAccount = drwSelected.Item("EVENT_ACCOUNT")
                    End If
                Catch excUnknow6 As Exception
                End Try
                ' One Try covers all of these, through ORIGINATING_SCREEN, matching the group Save
                ' writes together. The first failure skips the rest of the group, which then keep
                ' their previous values.
                Try
                    If Not drwSelected.IsNull("CP_ACKNOWLEDGED") Then
                        mstrCpAcknowledged = drwSelected.Item("CP_ACKNOWLEDGED")
                    End If
                    If Not drwSelected.IsNull("CP_ACKNOWLEDGED_BY") Then
                        mstrCpAcknowledgedBy = drwSelected.Item("CP_ACKNOWLEDGED_BY")
                    End If
                    If Not drwSelected.IsNull("CP_ACKNOWLEDGED_DATE") Then
                        mdtCpAcknowledgedDate = drwSelected.Item("CP_ACKNOWLEDGED_DATE")
                    End If
                    If Not drwSelected.IsNull("CP_REVIEWED") Then
                        mstrCpReviewed = drwSelected.Item("CP_REVIEWED")
                    End If
                    If Not drwSelected.IsNull("CP_REVIEWED_BY") Then
                        mstrCpReviewedBy = drwSelected.Item("CP_REVIEWED_BY")
                    End If
                    If Not drwSelected.IsNull("CP_REVIEWED_DATE") Then
                        mdtCpReviewedDate = drwSelected.Item("CP_REVIEWED_DATE")
                    End If
                    If Not drwSelected.IsNull("CP_RELEASED") Then
                        mstrCpReleased = drwSelected.Item("CP_RELEASED")
                    End If
                    If Not drwSelected.IsNull("CP_RELEASED_BY") Then
                        mstrCpReleasedBy = drwSelected.Item("CP_RELEASED_BY")
                    End If
                    If Not drwSelected.IsNull("CP_RELEASED_DATE") Then
                        mdtCpReleasedDate = drwSelected.Item("CP_RELEASED_DATE")
                    End If
                    If Not drwSelected.IsNull("CP_PROCESSED") Then
                        mstrCpProcessed = drwSelected.Item("CP_PROCESSED")
                    End If
                    If Not drwSelected.IsNull("CP_PROCESSED_BY") Then
                        mstrCpProcessedBy = drwSelected.Item("CP_PROCESSED_BY")
                    End If
                    If Not drwSelected.IsNull("CP_PROCESSED_DATE") Then
                        mdtCpProcessedDate = drwSelected.Item("CP_PROCESSED_DATE")
                    End If
                    If Not drwSelected.IsNull("CP_TRAVELLER") Then
                        mstrCpTraveller = drwSelected.Item("CP_TRAVELLER")
                    End If
                    If Not drwSelected.IsNull("CP_TRAVELLER_BY") Then
                        mstrCpTravellerBy = drwSelected.Item("CP_TRAVELLER_BY")
                    End If
                    If Not drwSelected.IsNull("CP_TRAVELLER_DATE") Then
                        mdtCpTravellerDate = drwSelected.Item("CP_TRAVELLER_DATE")
                    End If
                    If Not drwSelected.IsNull("RC_VAT") Then
                        mstrRCVat = drwSelected.Item("RC_VAT")
                    End If
                    If Not drwSelected.IsNull("VAT_FROM_TOTALS") Then
                        mstrVATFromTotals = drwSelected.Item("VAT_FROM_TOTALS")
                    End If
                    ' A NULL here leaves the field unchanged, although Save itself always writes a
                    ' value to this column.
                    If Not drwSelected.IsNull("CONTACT_ID") Then
                        mintContactID = drwSelected.Item("CONTACT_ID")
                    End If
                    If Not drwSelected.IsNull("ORIGINATING_PROGRAM") Then
                        mstrOriginatingProgram = drwSelected.Item("ORIGINATING_PROGRAM")
                    End If
                    If Not drwSelected.IsNull("ORIGINATING_SCREEN") Then
                        mstrOriginatingScreen = drwSelected.Item("ORIGINATING_SCREEN")
                    End If
                Catch excUnknown6 As Exception
                End Try

                Try
                    ' Same three-column group as in Save. A table without COPIED_FROM_DOCUMENT_NO
                    ' also leaves MANUAL_LINE_NUMBERING and READY_DATE unread, and those fields
                    ' keep their previous values.
                    If Not drwSelected.IsNull("COPIED_FROM_DOCUMENT_NO") Then
                        mstrCopiedFromDocumentNo = drwSelected.Item("COPIED_FROM_DOCUMENT_NO")
                    End If
                    If Not drwSelected.IsNull("MANUAL_LINE_NUMBERING") Then
                        mstrManualLineNumbering = drwSelected.Item("MANUAL_LINE_NUMBERING")
                    End If
                    If Not drwSelected.IsNull("READY_DATE") Then
                        mdtReadydate = drwSelected.Item("READY_DATE")
                    End If
                Catch excNothing As Exception

                End Try

                Try
                    ' VAT_FORCED_TOTAL has its own Try in both methods. Its value converts to
                    ' Double like the other amounts. A NULL, which Save writes for 0, leaves the
                    ' field as it was.
                    If Not drwSelected.IsNull("VAT_FORCED_TOTAL") Then
                        mdblVATForcedTotal = drwSelected.Item("VAT_FORCED_TOTAL")
                    End If
                Catch excOther As Exception

                End Try
                Try
                    ' Read last and in its own Try, so a table without ExtRecID still loads every
                    ' other column. Save writes 0 as NULL, so a document saved with ExtRecID 0
                    ' reads back as no change. That is 0 on a fresh object, but the earlier value
                    ' on an object reused after another Retrieve.
                    If Not drwSelected.IsNull("ExtRecID") Then
                        mintExtRecID = drwSelected.Item("ExtRecID")
                    End If
                Catch excExtRecID As Exception

                End Try

                ' Reached only if every unguarded read succeeded. The guarded blocks above can
                ' skip columns but never stop the load.
                Retrieve = True
            End If
            '
            ' Clean up
            adpTemp = Nothing
            dstTemp = Nothing
        Catch exc As Exception
            ' Catches failures in the open, the fill or an unguarded column read. Retrieve stays
            ' False, and fields already assigned keep their new values.
            mstrErrorMessage = exc.Message
        Finally
            ' This Close is what releases the connection on every path through Retrieve, including
            ' a successful load, since no Using block is involved.
            If cnTemp IsNot Nothing Then cnTemp.Close()
        End Try
    End Function

    ''' <summary>
    ''' Adds an empty item to the child collection and stamps it with the given row number. Row is
    ''' set through late binding on Object, so the member is resolved at run time on the value Add
    ''' returns. introw is never assigned, so passing it ByRef leaves the caller's value unchanged.
    ''' </summary>
    Public Sub AddItem(ByRef introw As Short)
        ' Declared as Object so that the Row assignment below is late bound. Late binding like
        ' this compiles only with Option Strict Off.
        Dim obj As Object
        ' A new item object is made on every call, so each AddItem appends its own item and never
        ' a shared one.
        Dim lclsItem As New clsTaltavelDocumentItem
        obj = mclsItems.Add(lclsItem)
        ' Row is held as text, so row 1 is stored as "1".
        obj.Row = Convert.ToString(introw)
        obj = Nothing
    End Sub
    '
    Public Function ItemCount() As Short
        ItemCount = 0
        Try
            ' Count is narrowed to Short on return. A count beyond Short range throws, and the
            ' Catch leaves the result at 0.
            ItemCount = mclsItems.Count
        Catch exc As Exception
        End Try
    End Function

    ''' <summary>
    ''' Replaces the child items with the DOCUMENT_ITEMS rows for Company and DocumentNo. Items are
    ''' numbered 1, 2, 3 in LINE_NO, ITEM_ID, REPLICA_ITEM_SEQ order. Each item then reads its own
    ''' row through its Retrieve. Returns True only when there was at least one row and every item
    ''' loaded, so a document with no items returns False. Exceptions are swallowed without setting
    ''' ErrorMessage.
    ''' </summary>
    Public Function LoadItemsFromDatabase() As Boolean
        Dim strSql As String
        Dim cnTemp As New SqlClient.SqlConnection
        Dim cmdTemp As SqlClient.SqlCommand
        Dim adpTemp As SqlClient.SqlDataAdapter
        Dim dstTemp As DataSet
        Dim drwSelected As DataRow
        Dim intRowCount As Integer
        ' intRows ends as the number of items added, and intItemsLoaded as the number whose own
        ' Retrieve succeeded. Comparing the two at the end decides the result.
        Dim intRows As Integer = 0
        Dim intItemsLoaded As Integer = 0

        LoadItemsFromDatabase = False

        Try
            cnTemp.ConnectionString = mstrConnection
            ' Open comes before the Fill and before the Reset. If the connection cannot be opened,
            ' the items already in the collection stay in place.
            cnTemp.Open()

            strSql = "SELECT * FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSql = strSql & " WHERE COMPANY = @Company" & vbNewLine
            strSql = strSql & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
            ' Rows that share a LINE_NO are ordered by ITEM_ID and then by REPLICA_ITEM_SEQ. The
            ' numbering 1, 2, 3 is therefore the same on every load of unchanged data, as long as
            ' no two rows share all three values.
            strSql = strSql & " ORDER BY LINE_NO," & vbNewLine
            strSql = strSql & " ITEM_ID," & vbNewLine
            strSql = strSql & " REPLICA_ITEM_SEQ"
            '
            cmdTemp = New SqlClient.SqlCommand(strSql, cnTemp)
            cmdTemp.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdTemp.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            adpTemp = New SqlClient.SqlDataAdapter
            dstTemp = New DataSet("dsLookup")
            '
            adpTemp.SelectCommand = cmdTemp
            ' The Fill comes before the Reset that follows, so a failing query leaves the
            ' previously loaded items in place.
            adpTemp.Fill(dstTemp, "Documents")
            '
            mclsItems.Reset()
            ' If records were found then load each item
            If dstTemp.Tables(0).Rows.Count > 0 Then
                For intRowCount = 0 To dstTemp.Tables(0).Rows.Count - 1
                    Dim lobjDocumentItem As clsTaltavelDocumentItem
                    drwSelected = dstTemp.Tables(0).Rows.Item(intRowCount)
                    ' Items are numbered from 1. The same number is the position used to fetch the
                    ' new item back through DocumentItem.
                    intRows = intRowCount + 1
                    ' intRows is an Integer passed to a ByRef Short parameter. VB copies it into a
                    ' temporary Short and narrows it on the way in, so a document with more than
                    ' 32,767 lines fails here. The exception is swallowed by the Catch below.
                    AddItem(intRows)
                    lobjDocumentItem = New clsTaltavelDocumentItem
                    ' Fetches the item just added by its 1-based position and sets the keys its
                    ' own Retrieve uses.
                    lobjDocumentItem = DocumentItem(intRows)
                    ' The item gets the header's connection string, company and document number,
                    ' so it reads from the same database and the same document. ItemId and
                    ' ReplicaItemSeq then pick out its own row.
                    lobjDocumentItem.ConnectString = mstrConnection
                    lobjDocumentItem.Company = mstrCompany
                    lobjDocumentItem.DocumentNo = DocumentNo
                    ' Only the two key values are taken from this query's row. Every other item
                    ' column is left to the item's own Retrieve, so each item row is read from the
                    ' database a second time.
                    lobjDocumentItem.ItemId = drwSelected.Item("ITEM_ID")
                    lobjDocumentItem.ReplicaItemSeq = drwSelected.Item("REPLICA_ITEM_SEQ")
                    ' A False result does not stop the loop. The collection can therefore hold
                    ' items whose own Retrieve failed, and only the count below records it.
                    If lobjDocumentItem.Retrieve(False, 0, "", 0, False) Then
                        intItemsLoaded = intItemsLoaded + 1
                    End If
                Next
                ' intRows ends equal to the row count. For example, with three rows intRows is 3,
                ' and two successful item loads give 2, so the result stays False.
                If intItemsLoaded = intRows Then LoadItemsFromDatabase = True
            End If

        Catch exc As Exception

        End Try

        ' These run after the Try, so the connection is closed whether or not loading failed.
        ' cnTemp is created at its declaration and is never Nothing here, and closing a connection
        ' that never opened does nothing.
        adpTemp = Nothing
        dstTemp = Nothing
        cnTemp.Close()

    End Function

    ''' <summary>
    ''' Must be set before Save, Retrieve or LoadItemsFromDatabase. Without it Open throws, and
    ''' those methods return False.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            ' Stored as given, with no check. A bad value only shows up when a method opens a
            ' connection with it.
            mstrConnection = Value
        End Set
    End Property


    ''' <summary>
    ''' Settable, so a caller can clear it before a call and tell a fresh failure from an old one.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Key with Company, and required by Save. A Retrieve by Reference1 overwrites it with the
    ''' found document's number.
    ''' </summary>
    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            ' Changing the number after a load does not touch the loaded items. A later Save
            ' writes the header under the new number as a new row, and the old row and its items
            ' stay in the database.
            mstrDocumentNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Key with DocumentNo, and required by Save. It is not used in the Reference1 lookup but is
    ''' overwritten by it.
    ''' </summary>
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            ' Setting a new company on an object whose items are already loaded does not change
            ' the company stored in those items. Each item keeps the value LoadItemsFromDatabase
            ' copied into it.
            mstrCompany = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save. The Reference1 lookup does not filter on this value; it takes its own
    ''' strDocumentType argument.
    ''' </summary>
    Public Property DocumentType() As String
        Get
            DocumentType = mstrDocumentType
        End Get
        Set(ByVal Value As String)
            mstrDocumentType = Value
        End Set
    End Property


    ''' <summary>
    ''' Required by Save; an empty or Nothing title fails the save with a message naming this field.
    ''' </summary>
    Public Property DocumentTitle() As String
        Get
            DocumentTitle = mstrDocumentTitle
        End Get
        Set(ByVal Value As String)
            mstrDocumentTitle = Value
        End Set
    End Property


    ''' <summary>
    ''' Required by Save.
    ''' </summary>
    Public Property GoodsOrService() As String
        Get
            GoodsOrService = mstrGoodsOrService
        End Get
        Set(ByVal Value As String)
            mstrGoodsOrService = Value
        End Set
    End Property


    ''' <summary>
    ''' Required by Save.
    ''' </summary>
    Public Property Commitments() As String
        Get
            Commitments = mstrCommitments
        End Get
        Set(ByVal Value As String)
            mstrCommitments = Value
        End Set
    End Property


    ''' <summary>
    ''' Required by Save. Retrieve by Reference1 skips rows whose STATUS is 'ZZ'.
    ''' </summary>
    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property


    ''' <summary>
    ''' Required by Save: the default DateTime value is rejected as missing.
    ''' </summary>
    Public Property DocumentDate() As DateTime
        Get
            DocumentDate = mdtDocumentDate
        End Get
        Set(ByVal Value As DateTime)
            mdtDocumentDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Required by Save, with the same default-date check as DocumentDate.
    ''' </summary>
    Public Property CreatedDate() As DateTime
        Get
            CreatedDate = mdtCreatedDate
        End Get
        Set(ByVal Value As DateTime)
            mdtCreatedDate = Value
        End Set
    End Property


    ''' <summary>
    ''' First of the optional strings. Empty or Nothing is saved as NULL, and a NULL read back
    ''' leaves the value unchanged.
    ''' </summary>
    Public Property InvoiceStatus() As String
        Get
            InvoiceStatus = mstrInvoiceStatus
        End Get
        Set(ByVal Value As String)
            mstrInvoiceStatus = Value
        End Set
    End Property


    Public Property Department() As String
        Get
            Department = mstrDepartment
        End Get
        Set(ByVal Value As String)
            mstrDepartment = Value
        End Set
    End Property


    Public Property Nominal() As String
        Get
            Nominal = mstrNominal
        End Get
        Set(ByVal Value As String)
            mstrNominal = Value
        End Set
    End Property


    Public Property ParentDocumentNo() As String
        Get
            ParentDocumentNo = mstrParentDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrParentDocumentNo = Value
        End Set
    End Property


    Public Property AccountTitle() As String
        Get
            AccountTitle = mstrAccountTitle
        End Get
        Set(ByVal Value As String)
            mstrAccountTitle = Value
        End Set
    End Property


    Public Property HomeCurrency() As String
        Get
            HomeCurrency = mstrHomeCurrency
        End Get
        Set(ByVal Value As String)
            mstrHomeCurrency = Value
        End Set
    End Property


    Public Property AccountCurrency() As String
        Get
            AccountCurrency = mstrAccountCurrency
        End Get
        Set(ByVal Value As String)
            mstrAccountCurrency = Value
        End Set
    End Property


    Public Property NominalCurrency() As String
        Get
            NominalCurrency = mstrNominalCurrency
        End Get
        Set(ByVal Value As String)
            mstrNominalCurrency = Value
        End Set
    End Property


    Public Property DocumentCurrency() As String
        Get
            DocumentCurrency = mstrDocumentCurrency
        End Get
        Set(ByVal Value As String)
            mstrDocumentCurrency = Value
        End Set
    End Property


    Public Property Ledger() As String
        Get
            Ledger = mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property


    Public Property Account() As String
        Get
            Account = mstrAccount
        End Get
        Set(ByVal Value As String)
            mstrAccount = Value
        End Set
    End Property


    ''' <summary>
    ''' Zero is saved as NULL. A NULL rate reads back as no change, which is 0 on a fresh object.
    ''' </summary>
    Public Property AccountExchRate() As Double
        Get
            AccountExchRate = mdblAccountExchRate
        End Get
        Set(ByVal Value As Double)
            mdblAccountExchRate = Value
        End Set
    End Property


    Public Property NominalExchRate() As Double
        Get
            NominalExchRate = mdblNominalExchRate
        End Get
        Set(ByVal Value As Double)
            mdblNominalExchRate = Value
        End Set
    End Property


    Public Property DocumentExchRate() As Double
        Get
            DocumentExchRate = mdblDocumentExchRate
        End Get
        Set(ByVal Value As Double)
            mdblDocumentExchRate = Value
        End Set
    End Property


    Public Property HomeNetValue() As Double
        Get
            HomeNetValue = mdblHomeNetValue
        End Get
        Set(ByVal Value As Double)
            mdblHomeNetValue = Value
        End Set
    End Property


    Public Property AccountNetValue() As Double
        Get
            AccountNetValue = mdblAccountNetValue
        End Get
        Set(ByVal Value As Double)
            mdblAccountNetValue = Value
        End Set
    End Property


    Public Property NominalNetValue() As Double
        Get
            NominalNetValue = mdblNominalNetValue
        End Get
        Set(ByVal Value As Double)
            mdblNominalNetValue = Value
        End Set
    End Property


    Public Property DocumentNetValue() As Double
        Get
            DocumentNetValue = mdblDocumentNetValue
        End Get
        Set(ByVal Value As Double)
            mdblDocumentNetValue = Value
        End Set
    End Property


    Public Property OverrideVatCode() As String
        Get
            OverrideVatCode = mstrOverrideVatCode
        End Get
        Set(ByVal Value As String)
            mstrOverrideVatCode = Value
        End Set
    End Property


    Public Property VatCodeRate1() As String
        Get
            VatCodeRate1 = mstrVatCodeRate1
        End Get
        Set(ByVal Value As String)
            mstrVatCodeRate1 = Value
        End Set
    End Property


    Public Property VatCodeRate2() As String
        Get
            VatCodeRate2 = mstrVatCodeRate2
        End Get
        Set(ByVal Value As String)
            mstrVatCodeRate2 = Value
        End Set
    End Property


    Public Property VatCodeRate3() As String
        Get
            VatCodeRate3 = mstrVatCodeRate3
        End Get
        Set(ByVal Value As String)
            mstrVatCodeRate3 = Value
        End Set
    End Property


    Public Property VatTotalRate1() As Double
        Get
            VatTotalRate1 = mdblVatTotalRate1
        End Get
        Set(ByVal Value As Double)
            mdblVatTotalRate1 = Value
        End Set
    End Property


    Public Property VatTotalRate2() As Double
        Get
            VatTotalRate2 = mdblVatTotalRate2
        End Get
        Set(ByVal Value As Double)
            mdblVatTotalRate2 = Value
        End Set
    End Property


    Public Property VatTotalRate3() As Double
        Get
            VatTotalRate3 = mdblVatTotalRate3
        End Get
        Set(ByVal Value As Double)
            mdblVatTotalRate3 = Value
        End Set
    End Property


    ''' <summary>
    ''' Zero is saved as NULL, like the other integer fields.
    ''' </summary>
    Public Property QuantityVatRate1() As Integer
        Get
            QuantityVatRate1 = mintQuantityVatRate1
        End Get
        Set(ByVal Value As Integer)
            mintQuantityVatRate1 = Value
        End Set
    End Property


    Public Property QuantityVatRate2() As Integer
        Get
            QuantityVatRate2 = mintQuantityVatRate2
        End Get
        Set(ByVal Value As Integer)
            mintQuantityVatRate2 = Value
        End Set
    End Property


    Public Property QuantityVatRate3() As Integer
        Get
            QuantityVatRate3 = mintQuantityVatRate3
        End Get
        Set(ByVal Value As Integer)
            mintQuantityVatRate3 = Value
        End Set
    End Property


    Public Property VatNominalRate1() As String
        Get
            VatNominalRate1 = mstrVatNominalRate1
        End Get
        Set(ByVal Value As String)
            mstrVatNominalRate1 = Value
        End Set
    End Property


    Public Property VatAccountRate1() As String
        Get
            VatAccountRate1 = mstrVatAccountRate1
        End Get
        Set(ByVal Value As String)
            mstrVatAccountRate1 = Value
        End Set
    End Property


    Public Property VatNominalRate2() As String
        Get
            VatNominalRate2 = mstrVatNominalRate2
        End Get
        Set(ByVal Value As String)
            mstrVatNominalRate2 = Value
        End Set
    End Property


    Public Property VatAccountRate2() As String
        Get
            VatAccountRate2 = mstrVatAccountRate2
        End Get
        Set(ByVal Value As String)
            mstrVatAccountRate2 = Value
        End Set
    End Property


    Public Property VatNominalRate3() As String
        Get
            VatNominalRate3 = mstrVatNominalRate3
        End Get
        Set(ByVal Value As String)
            mstrVatNominalRate3 = Value
        End Set
    End Property


    Public Property VatAccountRate3() As String
        Get
            VatAccountRate3 = mstrVatAccountRate3
        End Get
        Set(ByVal Value As String)
            mstrVatAccountRate3 = Value
        End Set
    End Property


    ''' <summary>
    ''' A default date is saved as NULL.
    ''' </summary>
    Public Property AuthorisedDate() As DateTime
        Get
            AuthorisedDate = mdtAuthorisedDate
        End Get
        Set(ByVal Value As DateTime)
            mdtAuthorisedDate = Value
        End Set
    End Property


    Public Property Authorisor() As String
        Get
            Authorisor = mstrAuthorisor
        End Get
        Set(ByVal Value As String)
            mstrAuthorisor = Value
        End Set
    End Property


    Public Property DeliveryDate() As DateTime
        Get
            DeliveryDate = mdtDeliveryDate
        End Get
        Set(ByVal Value As DateTime)
            mdtDeliveryDate = Value
        End Set
    End Property


    Public Property Transport() As Integer
        Get
            Transport = mintTransport
        End Get
        Set(ByVal Value As Integer)
            mintTransport = Value
        End Set
    End Property


    Public Property DeliveryTerms() As Integer
        Get
            DeliveryTerms = mintDeliveryTerms
        End Get
        Set(ByVal Value As Integer)
            mintDeliveryTerms = Value
        End Set
    End Property


    ''' <summary>
    ''' Also the lookup value for Retrieve with blnUseRef1 True, so set it before that call.
    ''' </summary>
    Public Property Reference1() As String
        Get
            Reference1 = mstrReference1
        End Get
        Set(ByVal Value As String)
            mstrReference1 = Value
        End Set
    End Property


    Public Property Reference2() As String
        Get
            Reference2 = mstrReference2
        End Get
        Set(ByVal Value As String)
            mstrReference2 = Value
        End Set
    End Property


    Public Property Reference3() As String
        Get
            Reference3 = mstrReference3
        End Get
        Set(ByVal Value As String)
            mstrReference3 = Value
        End Set
    End Property


    Public Property AddressName() As String
        Get
            AddressName = mstrAddressName
        End Get
        Set(ByVal Value As String)
            mstrAddressName = Value
        End Set
    End Property


    Public Property Address1() As String
        Get
            Address1 = mstrAddress1
        End Get
        Set(ByVal Value As String)
            mstrAddress1 = Value
        End Set
    End Property


    Public Property Address2() As String
        Get
            Address2 = mstrAddress2
        End Get
        Set(ByVal Value As String)
            mstrAddress2 = Value
        End Set
    End Property


    Public Property Address3() As String
        Get
            Address3 = mstrAddress3
        End Get
        Set(ByVal Value As String)
            mstrAddress3 = Value
        End Set
    End Property


    Public Property County() As String
        Get
            County = mstrCounty
        End Get
        Set(ByVal Value As String)
            mstrCounty = Value
        End Set
    End Property


    Public Property PostTown() As String
        Get
            PostTown = mstrPostTown
        End Get
        Set(ByVal Value As String)
            mstrPostTown = Value
        End Set
    End Property


    Public Property PostCode() As String
        Get
            PostCode = mstrPostCode
        End Get
        Set(ByVal Value As String)
            mstrPostCode = Value
        End Set
    End Property


    Public Property Country() As String
        Get
            Country = mstrCountry
        End Get
        Set(ByVal Value As String)
            mstrCountry = Value
        End Set
    End Property


    Public Property InvAddressName() As String
        Get
            InvAddressName = mstrInvAddressName
        End Get
        Set(ByVal Value As String)
            mstrInvAddressName = Value
        End Set
    End Property


    Public Property InvAddress1() As String
        Get
            InvAddress1 = mstrInvAddress1
        End Get
        Set(ByVal Value As String)
            mstrInvAddress1 = Value
        End Set
    End Property


    Public Property InvAddress2() As String
        Get
            InvAddress2 = mstrInvAddress2
        End Get
        Set(ByVal Value As String)
            mstrInvAddress2 = Value
        End Set
    End Property


    Public Property InvAddress3() As String
        Get
            InvAddress3 = mstrInvAddress3
        End Get
        Set(ByVal Value As String)
            mstrInvAddress3 = Value
        End Set
    End Property


    Public Property InvCounty() As String
        Get
            InvCounty = mstrInvCounty
        End Get
        Set(ByVal Value As String)
            mstrInvCounty = Value
        End Set
    End Property


    Public Property InvPostTown() As String
        Get
            InvPostTown = mstrInvPostTown
        End Get
        Set(ByVal Value As String)
            mstrInvPostTown = Value
        End Set
    End Property


    Public Property InvPostCode() As String
        Get
            InvPostCode = mstrInvPostCode
        End Get
        Set(ByVal Value As String)
            mstrInvPostCode = Value
        End Set
    End Property


    Public Property InvCountry() As String
        Get
            InvCountry = mstrInvCountry
        End Get
        Set(ByVal Value As String)
            mstrInvCountry = Value
        End Set
    End Property


    Public Property DelyAddressName() As String
        Get
            DelyAddressName = mstrDelyAddressName
        End Get
        Set(ByVal Value As String)
            mstrDelyAddressName = Value
        End Set
    End Property


    Public Property DelyAddress1() As String
        Get
            DelyAddress1 = mstrDelyAddress1
        End Get
        Set(ByVal Value As String)
            mstrDelyAddress1 = Value
        End Set
    End Property


    Public Property DelyAddress2() As String
        Get
            DelyAddress2 = mstrDelyAddress2
        End Get
        Set(ByVal Value As String)
            mstrDelyAddress2 = Value
        End Set
    End Property


    Public Property DelyAddress3() As String
        Get
            DelyAddress3 = mstrDelyAddress3
        End Get
        Set(ByVal Value As String)
            mstrDelyAddress3 = Value
        End Set
    End Property


    Public Property DelyPostTown() As String
        Get
            DelyPostTown = mstrDelyPostTown
        End Get
        Set(ByVal Value As String)
            mstrDelyPostTown = Value
        End Set
    End Property


    Public Property DelyCounty() As String
        Get
            DelyCounty = mstrDelyCounty
        End Get
        Set(ByVal Value As String)
            mstrDelyCounty = Value
        End Set
    End Property


    Public Property DelyPostCode() As String
        Get
            DelyPostCode = mstrDelyPostCode
        End Get
        Set(ByVal Value As String)
            mstrDelyPostCode = Value
        End Set
    End Property


    Public Property DelyCountry() As String
        Get
            DelyCountry = mstrDelyCountry
        End Get
        Set(ByVal Value As String)
            mstrDelyCountry = Value
        End Set
    End Property


    Public Property Comments() As String
        Get
            Comments = mstrComments
        End Get
        Set(ByVal Value As String)
            mstrComments = Value
        End Set
    End Property


    Public Property AccountingDocNum() As String
        Get
            AccountingDocNum = mstrAccountingDocNum
        End Get
        Set(ByVal Value As String)
            mstrAccountingDocNum = Value
        End Set
    End Property


    Public Property StockLocation() As String
        Get
            StockLocation = mstrStockLocation
        End Get
        Set(ByVal Value As String)
            mstrStockLocation = Value
        End Set
    End Property


    Public Property StockSublocation() As String
        Get
            StockSublocation = mstrStockSublocation
        End Get
        Set(ByVal Value As String)
            mstrStockSublocation = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored in posted_date. Because a default date is written as NULL, resetting the value to the
    ''' default and saving clears the stored posted date.
    ''' </summary>
    Public Property PostedDate() As DateTime
        Get
            PostedDate = mdtPostedDate
        End Get
        Set(ByVal Value As DateTime)
            mdtPostedDate = Value
        End Set
    End Property


    Public Property TransfFromLoc() As String
        Get
            TransfFromLoc = mstrTransfFromLoc
        End Get
        Set(ByVal Value As String)
            mstrTransfFromLoc = Value
        End Set
    End Property


    Public Property TransfFromSubloc() As String
        Get
            TransfFromSubloc = mstrTransfFromSubloc
        End Get
        Set(ByVal Value As String)
            mstrTransfFromSubloc = Value
        End Set
    End Property


    Public Property ExclusionDate() As DateTime
        Get
            ExclusionDate = mdtExclusionDate
        End Get
        Set(ByVal Value As DateTime)
            mdtExclusionDate = Value
        End Set
    End Property


    Public Property StockItemsModule() As String
        Get
            StockItemsModule = mstrStockItemsModule
        End Get
        Set(ByVal Value As String)
            mstrStockItemsModule = Value
        End Set
    End Property


    Public Property CancelledBy() As String
        Get
            CancelledBy = mstrCancelledBy
        End Get
        Set(ByVal Value As String)
            mstrCancelledBy = Value
        End Set
    End Property


    Public Property CancellationDate() As DateTime
        Get
            CancellationDate = mdtCancellationDate
        End Get
        Set(ByVal Value As DateTime)
            mdtCancellationDate = Value
        End Set
    End Property


    Public Property EarlyPaymentDisc() As Double
        Get
            EarlyPaymentDisc = mdblEarlyPaymentDisc
        End Get
        Set(ByVal Value As Double)
            mdblEarlyPaymentDisc = Value
        End Set
    End Property


    Public Property DueDate() As DateTime
        Get
            DueDate = mdtDueDate
        End Get
        Set(ByVal Value As DateTime)
            mdtDueDate = Value
        End Set
    End Property


    Public Property TradeDiscount() As Double
        Get
            TradeDiscount = mdblTradeDiscount
        End Get
        Set(ByVal Value As Double)
            mdblTradeDiscount = Value
        End Set
    End Property


    Public Property Objects() As String
        Get
            Objects = mstrObjects
        End Get
        Set(ByVal Value As String)
            mstrObjects = Value
        End Set
    End Property


    Public Property ContractStart() As DateTime
        Get
            ContractStart = mdtContractStart
        End Get
        Set(ByVal Value As DateTime)
            mdtContractStart = Value
        End Set
    End Property


    Public Property ContractEnd() As DateTime
        Get
            ContractEnd = mdtContractEnd
        End Get
        Set(ByVal Value As DateTime)
            mdtContractEnd = Value
        End Set
    End Property


    Public Property Calloffs() As Integer
        Get
            Calloffs = mintCalloffs
        End Get
        Set(ByVal Value As Integer)
            mintCalloffs = Value
        End Set
    End Property


    Public Property ContractNo() As String
        Get
            ContractNo = mstrContractNo
        End Get
        Set(ByVal Value As String)
            mstrContractNo = Value
        End Set
    End Property


    Public Property InternalComments() As String
        Get
            InternalComments = mstrInternalComments
        End Get
        Set(ByVal Value As String)
            mstrInternalComments = Value
        End Set
    End Property


    Public Property ItemSchedules() As String
        Get
            ItemSchedules = mstrItemSchedules
        End Get
        Set(ByVal Value As String)
            mstrItemSchedules = Value
        End Set
    End Property


    Public Property TransfFromDept() As String
        Get
            TransfFromDept = mstrTransfFromDept
        End Get
        Set(ByVal Value As String)
            mstrTransfFromDept = Value
        End Set
    End Property


    Public Property IssueToDept() As String
        Get
            IssueToDept = mstrIssueToDept
        End Get
        Set(ByVal Value As String)
            mstrIssueToDept = Value
        End Set
    End Property


    Public Property PostValues() As String
        Get
            PostValues = mstrPostValues
        End Get
        Set(ByVal Value As String)
            mstrPostValues = Value
        End Set
    End Property


    Public Property PrototypeNo() As Integer
        Get
            PrototypeNo = mintPrototypeNo
        End Get
        Set(ByVal Value As Integer)
            mintPrototypeNo = Value
        End Set
    End Property


    Public Property InvoiceFromOrder() As String
        Get
            InvoiceFromOrder = mstrInvoiceFromOrder
        End Get
        Set(ByVal Value As String)
            mstrInvoiceFromOrder = Value
        End Set
    End Property


    Public Property Matched() As String
        Get
            Matched = mstrMatched
        End Get
        Set(ByVal Value As String)
            mstrMatched = Value
        End Set
    End Property


    ''' <summary>
    ''' Maps to the column reference. That column is separate from reference_1 to reference_6, which
    ''' back Reference1 to Reference6.
    ''' </summary>
    Public Property Reference() As String
        Get
            Reference = mstrReference
        End Get
        Set(ByVal Value As String)
            mstrReference = Value
        End Set
    End Property


    Public Property ManuallyRaised() As String
        Get
            ManuallyRaised = mstrManuallyRaised
        End Get
        Set(ByVal Value As String)
            mstrManuallyRaised = Value
        End Set
    End Property


    Public Property PostingNominal() As String
        Get
            PostingNominal = mstrPostingNominal
        End Get
        Set(ByVal Value As String)
            mstrPostingNominal = Value
        End Set
    End Property


    Public Property PostingAccount() As String
        Get
            PostingAccount = mstrPostingAccount
        End Get
        Set(ByVal Value As String)
            mstrPostingAccount = Value
        End Set
    End Property


    Public Property ReplacesDocNo() As String
        Get
            ReplacesDocNo = mstrReplacesDocNo
        End Get
        Set(ByVal Value As String)
            mstrReplacesDocNo = Value
        End Set
    End Property


    Public Property ReplacedByDocNo() As String
        Get
            ReplacedByDocNo = mstrReplacedByDocNo
        End Get
        Set(ByVal Value As String)
            mstrReplacedByDocNo = Value
        End Set
    End Property


    Public Property Project1() As Integer
        Get
            Project1 = mintProject1
        End Get
        Set(ByVal Value As Integer)
            mintProject1 = Value
        End Set
    End Property


    Public Property Project2() As Integer
        Get
            Project2 = mintProject2
        End Get
        Set(ByVal Value As Integer)
            mintProject2 = Value
        End Set
    End Property


    Public Property Project3() As Integer
        Get
            Project3 = mintProject3
        End Get
        Set(ByVal Value As Integer)
            mintProject3 = Value
        End Set
    End Property


    Public Property ProjectDoc() As String
        Get
            ProjectDoc = mstrProjectDoc
        End Get
        Set(ByVal Value As String)
            mstrProjectDoc = Value
        End Set
    End Property


    Public Property Creator() As String
        Get
            Creator = mstrCreator
        End Get
        Set(ByVal Value As String)
            mstrCreator = Value
        End Set
    End Property


    Public Property Requisitions() As String
        Get
            Requisitions = mstrRequisitions
        End Get
        Set(ByVal Value As String)
            mstrRequisitions = Value
        End Set
    End Property


    Public Property StrictXref() As String
        Get
            StrictXref = mstrStrictXref
        End Get
        Set(ByVal Value As String)
            mstrStrictXref = Value
        End Set
    End Property


    Public Property TransfFromProj1() As Integer
        Get
            TransfFromProj1 = mintTransfFromProj1
        End Get
        Set(ByVal Value As Integer)
            mintTransfFromProj1 = Value
        End Set
    End Property


    Public Property TransfFromProj2() As Integer
        Get
            TransfFromProj2 = mintTransfFromProj2
        End Get
        Set(ByVal Value As Integer)
            mintTransfFromProj2 = Value
        End Set
    End Property


    Public Property TransfFromProj3() As Integer
        Get
            TransfFromProj3 = mintTransfFromProj3
        End Get
        Set(ByVal Value As Integer)
            mintTransfFromProj3 = Value
        End Set
    End Property


    ''' <summary>
    ''' Held and stored exactly as given. Nothing in this class increases it, so the count changes
    ''' only when the caller sets it before calling Save.
    ''' </summary>
    Public Property CopiesPrinted() As Integer
        Get
            CopiesPrinted = mintCopiesPrinted
        End Get
        Set(ByVal Value As Integer)
            mintCopiesPrinted = Value
        End Set
    End Property


    Public Property PostCostOfSales() As String
        Get
            PostCostOfSales = mstrPostCostOfSales
        End Get
        Set(ByVal Value As String)
            mstrPostCostOfSales = Value
        End Set
    End Property


    Public Property ManufDept() As String
        Get
            ManufDept = mstrManufDept
        End Get
        Set(ByVal Value As String)
            mstrManufDept = Value
        End Set
    End Property


    Public Property DynamicKitting() As String
        Get
            DynamicKitting = mstrDynamicKitting
        End Get
        Set(ByVal Value As String)
            mstrDynamicKitting = Value
        End Set
    End Property


    Public Property CancelReason() As String
        Get
            CancelReason = mstrCancelReason
        End Get
        Set(ByVal Value As String)
            mstrCancelReason = Value
        End Set
    End Property


    Public Property TransactionType() As String
        Get
            TransactionType = mstrTransactionType
        End Get
        Set(ByVal Value As String)
            mstrTransactionType = Value
        End Set
    End Property


    Public Property CountryOfOrigin() As Integer
        Get
            CountryOfOrigin = mintCountryOfOrigin
        End Get
        Set(ByVal Value As Integer)
            mintCountryOfOrigin = Value
        End Set
    End Property


    Public Property EuCountry() As Integer
        Get
            EuCountry = mintEuCountry
        End Get
        Set(ByVal Value As Integer)
            mintEuCountry = Value
        End Set
    End Property


    Public Property PackedWithDoc() As String
        Get
            PackedWithDoc = mstrPackedWithDoc
        End Get
        Set(ByVal Value As String)
            mstrPackedWithDoc = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved exactly as held. Save does not stamp it, so set it before saving if it should change.
    ''' </summary>
    Public Property LastModified() As DateTime
        Get
            LastModified = mdtLastModified
        End Get
        Set(ByVal Value As DateTime)
            mdtLastModified = Value
        End Set
    End Property


    ''' <summary>
    ''' Written exactly as held, like LastModified. Save does not fill in a user name, so the value
    ''' stays whatever the caller last assigned or Retrieve last read.
    ''' </summary>
    Public Property LastModifiedBy() As String
        Get
            LastModifiedBy = mstrLastModifiedBy
        End Get
        Set(ByVal Value As String)
            mstrLastModifiedBy = Value
        End Set
    End Property


    Public Property StocktakeItemId() As String
        Get
            StocktakeItemId = mstrStocktakeItemId
        End Get
        Set(ByVal Value As String)
            mstrStocktakeItemId = Value
        End Set
    End Property


    Public Property DeliveryConfirmed() As String
        Get
            DeliveryConfirmed = mstrDeliveryConfirmed
        End Get
        Set(ByVal Value As String)
            mstrDeliveryConfirmed = Value
        End Set
    End Property


    Public Property ConfirmedDate() As DateTime
        Get
            ConfirmedDate = mdtConfirmedDate
        End Get
        Set(ByVal Value As DateTime)
            mdtConfirmedDate = Value
        End Set
    End Property


    Public Property ConfirmedBy() As String
        Get
            ConfirmedBy = mstrConfirmedBy
        End Get
        Set(ByVal Value As String)
            mstrConfirmedBy = Value
        End Set
    End Property


    Public Property AccountStatus() As String
        Get
            AccountStatus = mstrAccountStatus
        End Get
        Set(ByVal Value As String)
            mstrAccountStatus = Value
        End Set
    End Property


    Public Property RemoteOrder() As String
        Get
            RemoteOrder = mstrRemoteOrder
        End Get
        Set(ByVal Value As String)
            mstrRemoteOrder = Value
        End Set
    End Property


    Public Property ReceivingLedger() As String
        Get
            ReceivingLedger = mstrReceivingLedger
        End Get
        Set(ByVal Value As String)
            mstrReceivingLedger = Value
        End Set
    End Property


    Public Property ReceivingAccount() As String
        Get
            ReceivingAccount = mstrReceivingAccount
        End Get
        Set(ByVal Value As String)
            mstrReceivingAccount = Value
        End Set
    End Property


    Public Property ReceivingTitle() As String
        Get
            ReceivingTitle = mstrReceivingTitle
        End Get
        Set(ByVal Value As String)
            mstrReceivingTitle = Value
        End Set
    End Property


    Public Property Enclosure() As String
        Get
            Enclosure = mstrEnclosure
        End Get
        Set(ByVal Value As String)
            mstrEnclosure = Value
        End Set
    End Property


    Public Property DocumentVatTotalRate1() As Double
        Get
            DocumentVatTotalRate1 = mdblDocumentVatTotalRate1
        End Get
        Set(ByVal Value As Double)
            mdblDocumentVatTotalRate1 = Value
        End Set
    End Property


    Public Property DocumentVatTotalRate2() As Double
        Get
            DocumentVatTotalRate2 = mdblDocumentVatTotalRate2
        End Get
        Set(ByVal Value As Double)
            mdblDocumentVatTotalRate2 = Value
        End Set
    End Property


    Public Property DocumentVatTotalRate3() As Double
        Get
            DocumentVatTotalRate3 = mdblDocumentVatTotalRate3
        End Get
        Set(ByVal Value As Double)
            mdblDocumentVatTotalRate3 = Value
        End Set
    End Property


    Public Property Reference4() As String
        Get
            Reference4 = mstrReference4
        End Get
        Set(ByVal Value As String)
            mstrReference4 = Value
        End Set
    End Property


    Public Property Reference5() As String
        Get
            Reference5 = mstrReference5
        End Get
        Set(ByVal Value As String)
            mstrReference5 = Value
        End Set
    End Property


    Public Property Reference6() As String
        Get
            Reference6 = mstrReference6
        End Get
        Set(ByVal Value As String)
            mstrReference6 = Value
        End Set
    End Property


    Public Property SettlementSeqno() As Integer
        Get
            SettlementSeqno = mintSettlementSeqno
        End Get
        Set(ByVal Value As Integer)
            mintSettlementSeqno = Value
        End Set
    End Property


    Public Property Division() As String
        Get
            Division = mstrDivision
        End Get
        Set(ByVal Value As String)
            mstrDivision = Value
        End Set
    End Property

    Public Property NominalMask() As String
        Get
            NominalMask = mstrNominalMask
        End Get
        Set(ByVal Value As String)
            mstrNominalMask = Value
        End Set
    End Property


    Public Property Requisitioner() As Integer
        Get
            Requisitioner = mintRequisitioner
        End Get
        Set(ByVal Value As Integer)
            mintRequisitioner = Value
        End Set
    End Property


    Public Property AccountId() As Integer
        Get
            AccountId = mintAccountId
        End Get
        Set(ByVal Value As Integer)
            mintAccountId = Value
        End Set
    End Property


    Public Property CheckValue() As Double
        Get
            CheckValue = mdblCheckValue
        End Get
        Set(ByVal Value As Double)
            mdblCheckValue = Value
        End Set
    End Property


    Public Property HeaderVat() As String
        Get
            HeaderVat = mstrHeaderVat
        End Get
        Set(ByVal Value As String)
            mstrHeaderVat = Value
        End Set
    End Property


    Public Property VatElement3Rate1() As String
        Get
            VatElement3Rate1 = mstrVatElement3Rate1
        End Get
        Set(ByVal Value As String)
            mstrVatElement3Rate1 = Value
        End Set
    End Property


    Public Property VatElement3Rate2() As String
        Get
            VatElement3Rate2 = mstrVatElement3Rate2
        End Get
        Set(ByVal Value As String)
            mstrVatElement3Rate2 = Value
        End Set
    End Property


    Public Property VatElement3Rate3() As String
        Get
            VatElement3Rate3 = mstrVatElement3Rate3
        End Get
        Set(ByVal Value As String)
            mstrVatElement3Rate3 = Value
        End Set
    End Property


    Public Property AddressId() As Integer
        Get
            AddressId = mintAddressId
        End Get
        Set(ByVal Value As Integer)
            mintAddressId = Value
        End Set
    End Property


    Public Property DelyAddressId() As Integer
        Get
            DelyAddressId = mintDelyAddressId
        End Get
        Set(ByVal Value As Integer)
            mintDelyAddressId = Value
        End Set
    End Property


    Public Property InvAddressId() As Integer
        Get
            InvAddressId = mintInvAddressId
        End Get
        Set(ByVal Value As Integer)
            mintInvAddressId = Value
        End Set
    End Property


    Public Property PostingL3Account() As String
        Get
            PostingL3Account = mstrPostingL3Account
        End Get
        Set(ByVal Value As String)
            mstrPostingL3Account = Value
        End Set
    End Property


    Public Property FIFOPricesCalculated() As String
        Get
            FIFOPricesCalculated = mstrFIFOPricesCalculated
        End Get
        Set(ByVal Value As String)
            mstrFIFOPricesCalculated = Value
        End Set
    End Property


    Public Property DeliveryReference() As String
        Get
            DeliveryReference = mstrDeliveryReference
        End Get
        Set(ByVal Value As String)
            mstrDeliveryReference = Value
        End Set
    End Property


    Public Property NetRetailValue() As Double
        Get
            NetRetailValue = mdblNetRetailValue
        End Get
        Set(ByVal Value As Double)
            mdblNetRetailValue = Value
        End Set
    End Property


    ''' <summary>
    ''' StartDate and EndDate are the last values Save writes without a guard. A DOCUMENTS table
    ''' lacking start_date or end_date makes both Save and Retrieve fail, not just these two values.
    ''' </summary>
    Public Property StartDate() As Date
        Get
            StartDate = mdtStartDate
        End Get
        Set(ByVal Value As Date)
            mdtStartDate = Value
        End Set
    End Property


    Public Property EndDate() As Date
        Get
            EndDate = mdtEndDate
        End Get
        Set(ByVal Value As Date)
            mdtEndDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved and loaded in its own Try. On a table without consignment_note_no the value is held
    ''' here but never stored.
    ''' </summary>
    Public Property ConsignmentNoteNo() As String
        Get
            ConsignmentNoteNo = mstrConsignmentNoteNo
        End Get
        Set(Value As String)
            mstrConsignmentNoteNo = Value
        End Set
    End Property


    ''' <summary>
    ''' Date is the same type as DateTime. Saved and loaded in its own Try, and stored exactly as
    ''' held.
    ''' </summary>
    Public Property InsertedDatetime() As Date
        Get
            InsertedDatetime = mdtInsertedDatetime
        End Get
        Set(Value As Date)
            mdtInsertedDatetime = Value
        End Set
    End Property


    Public Property UseStandardBatches() As Boolean
        Get
            UseStandardBatches = mblnUseStandardBatches
        End Get
        Set(Value As Boolean)
            mblnUseStandardBatches = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved and loaded in its own Try, so an absent payment_term_code column affects only this
    ''' value.
    ''' </summary>
    Public Property PaymentTermCode() As String
        Get
            PaymentTermCode = mstrPaymentTermCode
        End Get
        Set(Value As String)
            mstrPaymentTermCode = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved in its own Try block.
    ''' </summary>
    Public Property RepeatingDocument() As String
        Get
            RepeatingDocument = mstrRepeatingDocument
        End Get
        Set(ByVal value As String)
            mstrRepeatingDocument = value
        End Set
    End Property


    Public Property MeterDocument() As String
        Get
            MeterDocument = mstrMeterDocument
        End Get
        Set(ByVal value As String)
            mstrMeterDocument = value
        End Set
    End Property


    ''' <summary>
    ''' Saved in the same Try as ElectronicDocument and ElectronicDocTag, so an absent
    ''' collection_order column also drops those two on Save.
    ''' </summary>
    Public Property CollectionOrder() As String
        Get
            CollectionOrder = mstrCollectionOrder
        End Get
        Set(ByVal value As String)
            mstrCollectionOrder = value
        End Set
    End Property


    ''' <summary>
    ''' Read in one Try together with ElectronicDocTag, but saved in a Try that starts with
    ''' collection_order. If the table lacks collection_order, this value still loads but is not
    ''' saved.
    ''' </summary>
    Public Property ElectronicDocument() As String
        Get
            ElectronicDocument = mstrElectronicDocument
        End Get
        Set(ByVal value As String)
            mstrElectronicDocument = value
        End Set
    End Property
    Public Property ElectronicDocTag() As String
        Get
            ElectronicDocTag = mstrElectronicDocTag
        End Get
        Set(ByVal value As String)
            mstrElectronicDocTag = value
        End Set
    End Property


    ''' <summary>
    ''' First of the five columns saved and loaded as one group, ending with ImportedFromFilename.
    ''' If its column is missing, none of the five are saved or loaded.
    ''' </summary>
    Public Property CollectionReference() As String
        Get
            CollectionReference = mstrCollectionReference
        End Get
        Set(ByVal value As String)
            mstrCollectionReference = value
        End Set
    End Property


    Public Property eStatusImport() As String
        Get
            eStatusImport = mstreStatusImport
        End Get
        Set(ByVal value As String)
            mstreStatusImport = value
        End Set
    End Property


    Public Property eStatusReview() As String
        Get
            eStatusReview = mstreStatusReview
        End Get
        Set(ByVal value As String)
            mstreStatusReview = value
        End Set
    End Property


    Public Property ParentOrderNo() As String
        Get
            ParentOrderNo = mstrParentOrderNo
        End Get
        Set(ByVal value As String)
            mstrParentOrderNo = value
        End Set
    End Property


    Public Property ImportedFromFilename() As String
        Get
            ImportedFromFilename = mstrImportedFromFilename
        End Get
        Set(ByVal value As String)
            mstrImportedFromFilename = value
        End Set
    End Property


    Public Property ContactDetails() As String
        Get
            ContactDetails = mstrContactDetails
        End Get
        Set(ByVal value As String)
            mstrContactDetails = value
        End Set
    End Property


    Public Property EventAccount() As String
        Get
            EventAccount = mstrEventAccount
        End Get
        Set(ByVal value As String)
            mstrEventAccount = value
        End Set
    End Property


    ''' <summary>
    ''' The CP fields, RCVat, VATFromTotals, ContactID, OriginatingProgram and OriginatingScreen are
    ''' saved and loaded as one group. See the comment in Save.
    ''' </summary>
    Public Property CpAcknowledged() As String
        Get
            CpAcknowledged = mstrCpAcknowledged
        End Get
        Set(ByVal Value As String)
            mstrCpAcknowledged = Value
        End Set
    End Property


    Public Property CpAcknowledgedBy() As String
        Get
            CpAcknowledgedBy = mstrCpAcknowledgedBy
        End Get
        Set(ByVal Value As String)
            mstrCpAcknowledgedBy = Value
        End Set
    End Property


    Public Property CpAcknowledgedDate() As Date
        Get
            CpAcknowledgedDate = mdtCpAcknowledgedDate
        End Get
        Set(ByVal Value As Date)
            mdtCpAcknowledgedDate = Value
        End Set
    End Property


    Public Property CpReviewed() As String
        Get
            CpReviewed = mstrCpReviewed
        End Get
        Set(ByVal Value As String)
            mstrCpReviewed = Value
        End Set
    End Property


    Public Property CpReviewedBy() As String
        Get
            CpReviewedBy = mstrCpReviewedBy
        End Get
        Set(ByVal Value As String)
            mstrCpReviewedBy = Value
        End Set
    End Property


    Public Property CpReviewedDate() As Date
        Get
            CpReviewedDate = mdtCpReviewedDate
        End Get
        Set(ByVal Value As Date)
            mdtCpReviewedDate = Value
        End Set
    End Property


    Public Property CpReleased() As String
        Get
            CpReleased = mstrCpReleased
        End Get
        Set(ByVal Value As String)
            mstrCpReleased = Value
        End Set
    End Property


    Public Property CpReleasedBy() As String
        Get
            CpReleasedBy = mstrCpReleasedBy
        End Get
        Set(ByVal Value As String)
            mstrCpReleasedBy = Value
        End Set
    End Property


    Public Property CpReleasedDate() As Date
        Get
            CpReleasedDate = mdtCpReleasedDate
        End Get
        Set(ByVal Value As Date)
            mdtCpReleasedDate = Value
        End Set
    End Property


    Public Property CpProcessed() As String
        Get
            CpProcessed = mstrCpProcessed
        End Get
        Set(ByVal Value As String)
            mstrCpProcessed = Value
        End Set
    End Property


    Public Property CpProcessedBy() As String
        Get
            CpProcessedBy = mstrCpProcessedBy
        End Get
        Set(ByVal Value As String)
            mstrCpProcessedBy = Value
        End Set
    End Property


    Public Property CpProcessedDate() As Date
        Get
            CpProcessedDate = mdtCpProcessedDate
        End Get
        Set(ByVal Value As Date)
            mdtCpProcessedDate = Value
        End Set
    End Property


    Public Property CpTraveller() As String
        Get
            CpTraveller = mstrCpTraveller
        End Get
        Set(ByVal Value As String)
            mstrCpTraveller = Value
        End Set
    End Property


    Public Property CpTravellerBy() As String
        Get
            CpTravellerBy = mstrCpTravellerBy
        End Get
        Set(ByVal Value As String)
            mstrCpTravellerBy = Value
        End Set
    End Property


    Public Property CpTravellerDate() As Date
        Get
            CpTravellerDate = mdtCpTravellerDate
        End Get
        Set(ByVal Value As Date)
            mdtCpTravellerDate = Value
        End Set
    End Property


    Public Property RCVat() As String
        Get
            RCVat = mstrRCVat
        End Get
        Set(ByVal Value As String)
            mstrRCVat = Value
        End Set
    End Property


    Public Property VATFromTotals() As String
        Get
            VATFromTotals = mstrVATFromTotals
        End Get
        Set(ByVal Value As String)
            mstrVATFromTotals = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved and loaded in its own Try. Zero is saved as NULL.
    ''' </summary>
    Public Property VATForcedTotal() As Double
        Get
            VATForcedTotal = mdblVATForcedTotal
        End Get
        Set(ByVal Value As Double)
            mdblVATForcedTotal = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved even when zero, as 0. On Retrieve a NULL CONTACT_ID leaves this value unchanged.
    ''' </summary>
    Public Property ContactID() As Integer
        Get
            ContactID = mintContactID
        End Get
        Set(ByVal Value As Integer)
            mintContactID = Value
        End Set
    End Property


    Public Property OriginatingProgram() As String
        Get
            OriginatingProgram = mstrOriginatingProgram
        End Get
        Set(ByVal Value As String)
            mstrOriginatingProgram = Value
        End Set
    End Property


    Public Property OriginatingScreen() As String
        Get
            OriginatingScreen = mstrOriginatingScreen
        End Get
        Set(ByVal Value As String)
            mstrOriginatingScreen = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved and loaded in one group with ManualLineNumbering and ReadyDate.
    ''' </summary>
    Public Property CopiedFromDocumentNo() As String
        Get
            CopiedFromDocumentNo = mstrCopiedFromDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrCopiedFromDocumentNo = Value
        End Set
    End Property


    Public Property ManualLineNumbering() As String
        Get
            ManualLineNumbering = mstrManualLineNumbering
        End Get
        Set(ByVal Value As String)
            mstrManualLineNumbering = Value
        End Set
    End Property


    ''' <summary>
    ''' A default date is saved as NULL.
    ''' </summary>
    Public Property ReadyDate() As Date
        Get
            ReadyDate = mdtReadydate
        End Get
        Set(ByVal Value As Date)
            mdtReadydate = Value
        End Set
    End Property


    ''' <summary>
    ''' Saved and loaded in its own Try. Zero is saved as NULL.
    ''' </summary>
    Public Property ExtRecID() As Integer
        Get
            ExtRecID = mintExtRecID
        End Get
        Set(ByVal Value As Integer)
            mintExtRecID = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads through to mclsItems, so it reflects the items added by AddItem and
    ''' LoadItemsFromDatabase on this object.
    ''' </summary>
    Public ReadOnly Property DocumentItems() As Collection
        Get
            DocumentItems = mclsItems.mcolDocumentItems
        End Get
    End Property


    ''' <summary>
    ''' Default property, so doc(i) is the same as doc.DocumentItem(i). LoadItemsFromDatabase
    ''' fetches items through it by 1-based position.
    ''' </summary>
    Default Public ReadOnly Property DocumentItem(ByVal Index As Object) As clsTaltavelDocumentItem
        Get
            ' Index is an Object and is passed straight to mclsItems. LoadItemsFromDatabase passes
            ' an Integer that holds the 1-based position of the item it just added.
            DocumentItem = mclsItems(Index)
        End Get
    End Property

    '
End Class
