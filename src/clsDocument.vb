' Builds the header of a client document from database rows and checks whether one already exists.
' CreateNew loads a prototype, either by number or by template label, into the header fields. When
' a document number is already set, it first removes the stored document of that number.
' SetDataFromParentDocument then copies the account, addresses, references, dates and comments
' from a parent document found in the same company. The duplicate checks look in DOCUMENTS for a
' matching number, or for a matching ledger, account, type and client reference. Each method opens
' and closes its own SqlConnection from mdl.ConnectString, and the header methods report their
' result through mstrImportStatus, mintReturnCode and mstrErrorMessage rather than by throwing.
Imports System.Data
Imports System.Data.Odbc
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsDocument

    Private mclsItems As clsDocItems
    Private mcAddress As clsAddress
    Private mblnForceUpdateNotNew As Boolean        'set by finance module to control whether it is ok to overwrite a document with a new one - always in a new order in finance
    Private mstrCompany As String
    ''' <summary>
    ''' A non-empty value makes CreateNew remove or replace the stored document of that number. An
    ''' empty value lets CreateNew build a number from the prototype label instead.
    ''' </summary>
    Private mstrDocumentNo As String
    Private mstrDocType As String
    Private mstrDocTitle As String
    ''' <summary>
    ''' Taken from intPrototypeNo when no template label is given, otherwise from the PROTOTYPE_NO
    ''' of the matched template row. After a successful CreateNew it names the prototype actually
    ''' used.
    ''' </summary>
    Private mintPrototype As Short
    Private mdtDocDate As Date
    Private mdtDeliveryDate As Date
    Private mdtDueDate As Date
    Private mdtCreateDate As Date
    Private mstrCreateUser As String
    Private mdtAuthDate As Date
    Private mstrAuthUser As String
    Private mdtCancelDate As Date
    Private mstrCancelUser As String
    Private mstrCancelReason As String
    Private mstrDocStatus As String
    Private mstrInvStatus As String
    Private mstrAccountingDocNum As String
    Private mdtPostedDate As Date
    Private mstrMatched As String
    Private mcParentDoc As clsDocument
    Private mstrParentDoc As String
    Private mstrDepartment As String
    Private mstrDiv As String
    Private mstrComments As String
    Private mstrInternalComments As String
    Private mstrDynamicKitting As String
    Private mblnUsingStandardBatch As Boolean
    Private mstrStandardBatch As String
    Private mstrPostCOS As String
    Private mstrLocation As String
    Private mstrSublocation As String
    Private mstrFromLocation As String
    Private mstrFromSublocation As String
    Private mstrIssueToDepartment As String
    Private mstrManufDepartment As String
    Private mstrFromDept As String
    Private mstrDelyRef As String
    Private mdtStartDate As Date
    Private mdtEndDate As Date
    Private mstrLedger As String
    Private mstrAccount As String
    Private mintAccAddressID As Integer
    Private mintDelAddressID As Integer
    Private mintInvAddressID As Integer
    Private mstrVATCodeRate() As String
    Private mstrOverrideVatCode As String
    Private mdblVATValueRate() As Double
    Private mdblDocumentVATValueRate() As Double
    ''' <summary>
    ''' Index 0 is the client reference used by both duplicate checks. SetDataFromParentDocument
    ''' writes indexes 0 to 6, so the array must already have at least seven elements before it
    ''' runs.
    ''' </summary>
    Private mstrReference() As String
    Private mpaDocAddress As clsAddress
    Private mpaDelyAddress As clsAddress
    Private mpaInvAddress As clsAddress
    Private mintTerms As Integer
    Private mintTransport As Integer
    Private mstrTransactionType As String
    ''' <summary>
    ''' Stays 0 unless the prototype's matching type column is "L" and its country value is
    ''' positive; the same rule applies to the destination below.
    ''' </summary>
    Private mintCountryOfOrigin As Integer
    Private mintCountryOfDestination As Integer
    Private mstrStocktakeItemID As String
    Private mshtCopiesPrinted As Short
    Private mdblTradeDiscount As Double
    Private mstrContractNo As String
    Private mstrHomeCurrencyCode As String
    Private mstrDocCurrencyCode As String
    Private mdblDocExchangeRate As Double
    Private mstrAccCurrencyCode As String
    Private mdblAccExchangeRate As Double
    Private mstrNomCurrencyCode As String
    Private mdblNomExchangeRate As Double
    Private mstrHomeCurrencySymbol As String
    Private mstrDocCurrencySymbol As String
    Private mstrAccCurrencySymbol As String
    Private mstrNomCurrencySymbol As String
    Private mdblNetRetailValue As Double
    Private mstrConsignmentNoteNo As String
    Private mdtInsertedDatetime As Date
    Private mblnUseStandardBatches As Boolean
    Private mstrPaymentTermCode As String
    Private mstrPaymentTermName As String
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
    Private mintContactID As Integer         '0.6.5.5 06/08/08
    Private mstrOriginatingProgram As String        '0.6.4.0 02/01/08
    Private mstrOriginatingScreen As String         '0.6.4.0 02/01/08
    Private mstrCopiedFromDocumentNo As String      '0.6.1.3 01/06/07
    Private mstrManualLineNumbering As String       'N'=System 'Y'=Input       4.0.1.3  24/07/09
    Private mdtReadydate As Date                        '0.6.6.4 02/06/09
    Private mintExtRecID As Integer                 '0.6.6.5 25/06/09
    Private mdtExistingCreateDate As Date           '0.6.6.5 25/06/09
    Private mstrExistingCreator As String           '0.6.6.5 25/06/09
    Private mstrRequisitions As String              '0.6.9.4 '0.6.9.4
    Private mintRequisitioner As Integer            '0.6.9.4
    Private mblnSeafoodDKDocument As Boolean        '4.0.0.0 28/05/10
    Private mblnSkipReturnToStock As Boolean        '4.0.2.0 20/01/11
    Private mdtReturnToStockDataTable As System.Data.DataTable '4.2.6.1 08/06/15 
    Private mstrManuallyRaised As String            '4.2.15.2 21/03/17 [IC20170223-01] - add manually_raised column.
    Private mstrInvoiceFromOrder As String          'Y'=Invoice From Order, 'N'/Null=Sales/Purchase Invoice
    ''' <summary>
    ''' Supplies the connection string for every query here, and TestMode, which decides whether
    ''' caught errors are also shown in a message box.
    ''' </summary>
    Private mdl As clsDatabaseLogon

    '4.3.1.1 10/01/18    MH
    Private mstrImportVersion As String
    ''' <summary>
    ''' Outcome of the last CreateNew or SetDataFromParentDocument. CreateNew writes "OK" and 1000
    ''' first, and each failure path overwrites them with "Failed" and one of 1010, 1050, 1060,
    ''' 1070, 1071, 1075, 1080 or 1090 before leaving, so callers must read these instead of waiting
    ''' for an exception.
    ''' </summary>
    Private mstrImportStatus As String
    Private mintReturnCode As Short
    ''' <summary>
    ''' Holds the method name plus the exception text when a query throws; the methods that report
    ''' errors clear it at their start.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' DOCUMENT_LABEL of the loaded prototype, also used as the prefix of the number built into
    ''' mstrUseSeafoodDocumentNo.
    ''' </summary>
    Private mstrDocLabel As String

    '0.6.7.4 01/09/09 (A)
    Private mstrAccountTitle As String      'fetched as required       
    Private mblnQuicksave As Boolean        '0.6.7.4 30/09/09
    '0.6.7.5
    Private mblnInsertAsAuthorised As Boolean       '0.6.7.5 02/11/09
    Private mblnUnpricedRQ As Boolean               '0.6.8.0 12/01/10
    Private mblnImportingFromFile As Boolean        '0.6.9.9 18/08/10
    Private mblnUseClientAccountAddress As Boolean  '4.0.0.4 21/06/10
    Private mblnUseClientDeliveryAddress As Boolean '4.0.0.4 21/06/10           

    Private mblnUsingDK As Boolean                                  '4.0.1.7 04/09/10
    ''' <summary>
    ''' Copied from CreateNew's first argument before any validation, so it is set even when
    ''' CreateNew then fails.
    ''' </summary>
    Private mblnUseReplacementItems As Boolean      '4.0.2.9 24/05/11

    '4.1.1.6 27/04/12
    'Used to cache the returned values from GetBatchDetails() instead of hitting the database each time
    'It's the caller's responsibility to clear the cache via ClearPrototypeData()                
    Private mcPrototype As clsPrototype
    Private mstrModule As String
    ''' <summary>
    ''' Only set after every parent column has been copied; an early exit or an exception part way
    ''' leaves it as it was.
    ''' </summary>
    Private mblnUpdatedFromParent As Boolean        '4.2.0.0 28/01/14   MH    Set to true if the parent document details have been set
    Private mblnManualDocument As Boolean           '4.2.2.0 29/08/14   MH    'Manual' document from sales invoices module           
    ''' <summary>
    ''' True only when SetDataFromParentDocument, outside standalone mode, finds an SO or PO parent
    ''' for an SI or PI document.
    ''' </summary>
    Private mblnInvoiceFromOrder As Boolean         '4.2.6.7 05/08/15   MH 
    Private mstrNominal As String
    Private mstrVATAccount As String
    Private mblnPostingDoc As Boolean               '4.0.0.3 10/06/10

    ''' <summary>
    ''' Holds -1 when the prototype has no DAYS_TO_DUE_DATE, because the query maps NULL to -1.
    ''' </summary>
    Private mintDueDateDays As Short                 '4.2.12.0 22/01/17
    ''' <summary>
    ''' Defaults to "N" in CreateNew, and again through ISNULL when the prototype column is null.
    ''' </summary>
    Private mstrPostValues As String                 '4.2.12.0 22/01/17
    Private mdblHomeNetValue As Double              '4.2.12.2 18/04/17 [IC20170417-03] 
    Private mdblDocNetValue As Double               '4.2.12.2 18/04/17 [IC20170417-03]
    Private mdblNomNetValue As Double               '4.2.12.2 18/04/17 [IC20170417-03]
    Private mdblAccNetValue As Double               '4.2.12.2 18/04/17 [IC20170417-03]

    Private mstrDocStatusName As String             '4.4.0.6 26/10/18
    Private mstrInvStatusName As String             '4.4.0.6 26/10/18
    Private mstrDivisionName As String              '4.4.1.3 06/02/19
    Private mstrDepartmentName As String            '4.4.1.3 06/02/19
    Private mstrManufDeptName As String             '4.4.1.3 06/02/19
    Private mstrDocCurrencyName As String           '4.4.1.4 20/05/19
    Private mstrAccCurrencyName As String           '4.4.1.4 20/05/19
    Private mstrNomCurrencyName As String           '4.4.1.4 20/05/19    


    Private mdblCostOfSales As Double
    Private mstrSeafoodInvoiceStatus As String       '4.4.0.11 07/03/19
    Private mblnCurrencyOnGoods As Boolean           '4.4.1.7 11/06/19
    ''' <summary>
    ''' Built by CreateNew only when mstrDocumentNo is empty and a positive intUseDocumentNo is
    ''' passed; otherwise it keeps its previous value.
    ''' </summary>
    Private mstrUseSeafoodDocumentNo As String       '4.4.3.0 14/01/20


    ''' <summary>Creates a new client document from this prototype.</summary>
    ''' <param name="blnUseReplacementItems">If true then when adding the items to the document use the replacement prototype item details rather than the 
    ''' original item details.</param>
    ''' <param name="intPrototypeNo"><strong>If calling this function externally then this parameter must(!) be set to -1 or omitted from the call!</strong></param>
    Public Sub CreateNew(ByVal blnUseReplacementItems As Boolean, Optional ByRef intPrototypeNo As Short = -1, Optional ByRef strTemplateLabel As String = "", Optional ByVal intUseDocumentNo As Integer = 0, Optional ByVal blnLeaveDocumentHeader As Boolean = False)
        'Code for create a new client document from this prototype
        '(Seafood does NOT require a 'template label' because it is only for purchase invoices --
        'when a PI is created from a PO, the order's document template label is always used by default -- MH20090508)

        'NOTE: It is now possible to pass in the PROTOTYPE_NO AND use that instead of the default 'DOCUMENT_LABEL' as down below (the call originates 
        'from another common procedure (IMPORT) and is not used by the FENBENIX applications - SC 20160229

        Dim strSQL As String            '4.0.2.9 10/03/11      
        Dim sqlConnect As SqlConnection
        Dim sqlCommand As SqlCommand
        Dim sqlDataAdapter As SqlDataAdapter
        Dim sqlDataSet As DataSet
        Dim sqlRow As DataRow

        'Reference not stored here but is in reference(human link) and reference_2 (link back here)
        mstrErrorMessage = ""
        ' The connection is opened before the Try, so a failure to open raises to the caller
        ' rather than setting return code 1070.
        sqlConnect = New SqlConnection
        sqlConnect.ConnectionString = mdl.ConnectString
        sqlConnect.Open()
        Try

            'Created as OK
            mstrImportStatus = "OK"
            ' Success values are written first. Every failure path below overwrites them before
            ' leaving, so reaching the end with them unchanged means success.
            mintReturnCode = 1000

            'ADS
            mblnUseReplacementItems = blnUseReplacementItems

            '20070704 JPD Either pass in 0 or -1 (intPrototypeNo) and 'real prototype label'  or use DEFAULT value of 0 for intPrototypeNo
            'and set strTemplateLabel to a label (which is unique - converted to date when created in STK0052)
            If intPrototypeNo = -1 And strTemplateLabel = "" Then
                'Must pass in either a prototype_no OR template label
                mstrImportStatus = "Failed"
                ' 1090 means neither a prototype number nor a label was given. The Exit Sub still
                ' passes through the Finally, which closes the connection.
                mintReturnCode = 1090
                Exit Sub
            End If

            'If template_label has been passed in and is NOT ZZ string
            'Then set mintPrototype = intPrototypeNo (which by definition - if passing in TemplateLabel - must = 0
            'ELSE set mintPrototype = intPrototypeNo(0 OR REAL Prototype)
            If strTemplateLabel = "" Then
                ' With a label, mintPrototype is left alone here and set later from the matched
                ' row.
                mintPrototype = intPrototypeNo
            End If

            'Get info
            strSQL = "SELECT PT.COMPANY," & vbCrLf
            ' The ISNULL defaults give the copying code below non-null values: zero for the
            ' numeric codes, 'N' for the posting flags, -1 for the due-date days and an empty
            ' string for the type columns.
            strSQL = strSQL & " PROTOTYPE_NO," & vbCrLf
            strSQL = strSQL & " PT.DOCUMENT_TYPE," & vbCrLf
            strSQL = strSQL & " PT.DOCUMENT_TITLE," & vbCrLf
            strSQL = strSQL & " PT.DOCUMENT_LABEL," & vbCrLf
            strSQL = strSQL & " DT.MODULE," & vbCrLf
            strSQL = strSQL & " ISNULL(PT.TAX_CODE,'') AS TAX_CODE," & vbCrLf
            strSQL = strSQL & " ISNULL(PT.POST_VALUES,'N') AS POST_VALUES," & vbCrLf
            strSQL = strSQL & " ISNULL(PT.POST_COST_OF_SALES,'N') AS POST_COST_OF_SALES," & vbCrLf
            strSQL = strSQL & " ISNULL(PT.DAYS_TO_DUE_DATE,-1) AS DAYS_TO_DUE_DATE," & vbCrLf                    '4.2.12.0 22/01/17

            strSQL = strSQL & " ISNULL(pt.delivery_terms,0) as terms," & vbCrLf
            strSQL = strSQL & " ISNULL(pt.transport,0) as transport," & vbCrLf
            ' A null transaction type comes back as 'xx', not empty. The non-empty test further
            ' down therefore copies 'xx' into mstrTransactionType.
            strSQL = strSQL & " ISNULL(pt.transaction_type,'xx') as transaction_type," & vbCrLf
            strSQL = strSQL & " ISNULL(pt.country_of_origin,0) as country_of_origin," & vbCrLf
            strSQL = strSQL & " ISNULL(pt.eu_country,0) as country_of_destination," & vbCrLf
            strSQL = strSQL & " ISNULL(pt.eu_country_type,'') as country_of_destination_type," & vbCrLf
            strSQL = strSQL & " ISNULL(pt.country_of_origin_type,'') as country_of_origin_type" & vbCrLf
            ' The comma join with the equality in the WHERE acts as an inner join. A prototype
            ' whose DOCUMENT_TYPE has no DOC_TYPES row is therefore not found and gives 1010.
            strSQL = strSQL & " FROM DSDBA.PROTOTYPES PT," & vbCrLf
            strSQL = strSQL & " DSDBA.DOC_TYPES DT" & vbCrLf
            strSQL = strSQL & " WHERE PT.DOCUMENT_TYPE = DT.DOCUMENT_TYPE" & vbCrLf
            ' With no label, the query filters by prototype number only. With a label, it
            ' filters by label and by TEMPLATE_PROTOTYPE = 'T'. The 1090 check above
            ' guarantees one of the two is given.
            If strTemplateLabel = "" Then       'If using prototype_no  then add the 'AND PT.PROTOTYPE_NO'
                ' mintPrototype is numeric, so it is concatenated directly. The label is a string
                ' and is passed as a parameter instead.
                strSQL = strSQL & " AND PT.PROTOTYPE_NO = " & mintPrototype
            Else                                'If using in IMPORT then add in additional info
                strSQL = strSQL & " AND PT.DOCUMENT_LABEL = @document_label" & vbCrLf
                strSQL = strSQL & " AND PT.TEMPLATE_PROTOTYPE = 'T'"
            End If

            sqlCommand = New SqlCommand(strSQL, sqlConnect)
            If strTemplateLabel <> "" Then
                sqlCommand.Parameters.AddWithValue("@document_label", strTemplateLabel)
            End If
            sqlDataAdapter = New SqlDataAdapter(sqlCommand)
            sqlDataSet = New DataSet("dsLookup")
            sqlDataAdapter.SelectCommand = sqlCommand
            ' The DataSet is new, so the "Prototype" table filled here is the Tables(0) read
            ' below.
            sqlDataAdapter.Fill(sqlDataSet, "Prototype")

            ' These defaults are reset before the row-count check. A 1010 failure therefore still
            ' clears the terms, transport, countries and VAT override left by any earlier call.
            mstrPostValues = "N"                                'SC20050930 fault 123 - set default
            mstrOverrideVatCode = ""                            'MH20060717
            mintTerms = 0
            mintTransport = 0
            mstrTransactionType = ""
            mintCountryOfOrigin = 0
            mintCountryOfDestination = 0

            ' 1010 means no prototype matched. When a label matches more than one row, only the
            ' first row is used below.
            If sqlDataSet.Tables(0).Rows.Count = 0 Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1010
                Exit Sub
            End If

            'We delete any existing document with the same number as this order
            If mstrDocumentNo <> "" Then
                'JPD20040629 Fault 9380 - If in transaction screens application variable is set and leave header
                If mblnForceUpdateNotNew Then
                    ' Any delete here runs only after the template checks above have passed. In
                    ' forced-update mode, the existing document is deleted only when the
                    ' caller asks to leave the header; otherwise nothing is deleted here.
                    If blnLeaveDocumentHeader Then
                        DeleteDocument(False, True)
                    End If
                Else
                    ' Outside forced-update mode the stored document is always removed when a
                    ' number is set. DeleteDocument is used when no explicit number was supplied,
                    ' and DeleteSeafoodDocument when intUseDocumentNo is non-zero.
                    If intUseDocumentNo = 0 Then
                        DeleteDocument(False, False)
                    Else
                        Call DeleteSeafoodDocument(True, False)
                    End If
                End If
            End If

            ' Only the first row is read. Company, module, type, label and title are not wrapped
            ' in ISNULL, so a null in any of them makes the String assignment throw, which ends in
            ' 1070.
            sqlRow = sqlDataSet.Tables(0).Rows(0)
            mstrCompany = sqlRow.Item("company")
            mstrModule = sqlRow.Item("module")      '4.1.1.6 27/04/12
            mstrDocType = sqlRow.Item("document_type")
            mstrDocLabel = sqlRow.Item("document_label")
            mstrDocTitle = sqlRow.Item("document_title")
            'JPD20050502 Fault 10126 & 11232
            mstrPostValues = sqlRow.Item("post_values")
            mstrPostCOS = sqlRow.Item("post_cost_of_sales")
            mintDueDateDays = sqlRow.Item("days_to_due_date")   '4.2.12.0 22/01/17
            ' tax_code is wrapped in ISNULL, so this test always passes. An absent code sets
            ' mstrOverrideVatCode to an empty string, the same as its default.
            If sqlRow.IsNull("tax_code") = False Then               'MH20060717
                mstrOverrideVatCode = sqlRow.Item("tax_code")
            End If
            ' A zero from ISNULL leaves the default of 0; only positive codes are copied, and the
            ' same holds for transport.
            If sqlRow.Item("terms") > 0 Then
                mintTerms = sqlRow.Item("terms")
            End If
            If sqlRow.Item("transport") > 0 Then
                mintTransport = sqlRow.Item("transport")
            End If
            If sqlRow.Item("transaction_type") <> "" Then
                mstrTransactionType = sqlRow.Item("transaction_type")
            End If
            ' A country is taken only when its type column is 'L'. Any other type, including the
            ' '' from ISNULL, keeps 0: type 'L' with country 12 sets 12, while type '' with
            ' country 12 keeps 0.
            If sqlRow.Item("country_of_origin_type") = "L" Then
                If sqlRow.Item("country_of_origin") > 0 Then
                    mintCountryOfOrigin = sqlRow.Item("country_of_origin")
                End If
            End If
            If sqlRow.Item("country_of_destination_type") = "L" Then
                If sqlRow.Item("country_of_destination") > 0 Then
                    mintCountryOfDestination = sqlRow.Item("country_of_destination")
                End If
            End If
            If strTemplateLabel <> "" Then
                ' With a label, the real prototype number comes from the row, so later code sees
                ' the number of the template actually used.
                mintPrototype = sqlRow.Item("prototype_no")
            End If
            sqlDataAdapter = Nothing
            sqlDataSet = Nothing
            ' Closed before GetUsingDK and GetPostingDoc run. The Finally closes it again,
            ' which SqlConnection allows.
            sqlConnect.Close()

            'Create a legitimate Seafood document no but only if one hasn't already been created 
            'in Import and passed into this procedure
            '(IF USING IN IMPORT THE NEW DOCUMENT NO HAS ALREADY BEEN SET - ONLY WANT TO CALC HERE IF COMING FROM A ORDER ENTRY 
            'SCREEN)
            If mstrDocumentNo = "" Then
                ' A label of "INV" with intUseDocumentNo 57 gives "INV57". A caller that has
                ' already set mstrDocumentNo gets no generated number.
                If intUseDocumentNo > 0 Then
                    mstrUseSeafoodDocumentNo = mstrDocLabel & intUseDocumentNo.ToString
                End If
            End If

            ' Both calls run after the prototype fields are filled and after this method's
            ' connection has been closed.
            mblnUsingDK = GetUsingDK()              '4.0.1.7 04/09/10
            mblnPostingDoc = GetPostingDoc()        '4.0.0.7 14/06/10

            sqlDataAdapter = Nothing
            sqlDataSet = Nothing

        Catch ex As Exception
            mstrImportStatus = "Failed"
            ' 1070 covers any exception after the connection opened, including a DBNull cast from
            ' the prototype row.
            mintReturnCode = 1070
            mstrErrorMessage = "(clsDocument.CreateNew) " & ex.Message
            ' In test mode the error is also shown in a message box, which blocks until the user
            ' dismisses it.
            If mdl.TestMode Then
                System.Windows.Forms.MessageBox.Show(mstrErrorMessage)
            End If
        Finally
            sqlConnect.Close()
        End Try
    End Sub

    ''' <summary>Returns true if this document already exists on the database.</summary>
    Public Function AlreadyExists() As Boolean
        MessageBox.Show("A QUANORIA IMPORT function has called the clsDOCUMENT.ALREADYEXISTS function." & vbNewLine & vbNewLine & "A developer needs to implement this function properly - They should take a look at the function from FinanceV5 i.e. Finance_DB_FN.vb", "NOT IMPLEMENTED VERSION BEING USED - DEVELOPER WARNING", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Return False        '4.4.2.2 06/08/19
    End Function

    'SC20070727
    ''' <summary>Returns true if this document already exists on the database.</summary>
    Public Function AlreadyExists(ByVal strDocumentNo As String) As Boolean
        Dim strSQL As String
        Dim blnReturn As Boolean = False
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = mdl.ConnectString            'SC20050121

        ' The connection is opened outside the Try, so a failure to open reaches the caller. The
        ' Close after the Try runs on every other path, because the Catch takes every exception.
        sqlConnect.Open()
        Try
            mstrErrorMessage = ""
            strSQL = "SELECT 'x'" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
            ' Matches on document number alone, across all companies, unlike
            ' SetDataFromParentDocument, which also filters by company.
            strSQL = strSQL & " WHERE DOCUMENT_NO = @document_no"

            Dim sqlCommand As New SqlCommand(strSQL, sqlConnect)
            ' A Nothing argument is sent as an empty string, so the lookup is for a document
            ' numbered ''.
            sqlCommand.Parameters.AddWithValue("@document_no", If(strDocumentNo, ""))
            Dim sqlDataAdapter As New SqlDataAdapter
            Dim sqlDataSet As New DataSet("dsLookup")
            sqlDataAdapter.SelectCommand = sqlCommand
            sqlDataAdapter.Fill(sqlDataSet)
            ' Any matching row means the number is taken. On an exception the result stays False
            ' and mstrErrorMessage holds the reason, so False together with a message means the
            ' check did not run.
            If sqlDataSet.Tables(0).Rows.Count > 0 Then
                blnReturn = True
            Else
                blnReturn = False
            End If

            sqlDataAdapter = Nothing
            sqlDataSet = Nothing

        Catch ex As Exception
            mstrErrorMessage = "(clsDocument.AlreadyExists) " & ex.Message
            If mdl.TestMode Then
                System.Windows.Forms.MessageBox.Show(mstrErrorMessage)
            End If
        End Try
        sqlConnect.Close()
        Return blnReturn
    End Function

    '175 - SC20070727
    ''' <summary>Determine 'don't save document' when it is being saved at F123.</summary>
    Public Function WouldBeDuplicateAtF123() As Boolean
        Dim strSQL As String
        Dim blnReturn As Boolean = False
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = mdl.ConnectString            'SC20050121

        sqlConnect.Open()
        Try
            ' Runs the same test as WouldBeDuplicate: a document with this ledger, account, type
            ' and first client reference whose status is not 'ZZ'.
            strSQL = "SELECT 'x'"
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS"
            strSQL = strSQL & " WHERE LEDGER = @ledger"
            strSQL = strSQL & " AND ACCOUNT = @account"
            strSQL = strSQL & " AND DOCUMENT_TYPE = @document_type"
            strSQL = strSQL & " AND REFERENCE = @reference"
            strSQL = strSQL & " AND STATUS <> 'ZZ'"

            Dim sqlCommand As New SqlCommand(strSQL, sqlConnect)
            sqlCommand.Parameters.AddWithValue("@ledger", If(mstrLedger, ""))
            sqlCommand.Parameters.AddWithValue("@account", If(mstrAccount, ""))
            sqlCommand.Parameters.AddWithValue("@document_type", If(mstrDocType, ""))
            ' mstrReference must already be allocated. If the array is Nothing, the index throws
            ' and control goes to the Catch.
            sqlCommand.Parameters.AddWithValue("@reference", If(mstrReference(0), ""))
            Dim sqlDataAdapter As New SqlDataAdapter
            Dim sqlDataSet As New DataSet("dsLookup")
            sqlDataAdapter.SelectCommand = sqlCommand
            sqlDataAdapter.Fill(sqlDataSet, "DupeCheck")
            If sqlDataSet.Tables(0).Rows.Count > 0 Then
                blnReturn = True
            End If

            sqlDataAdapter = Nothing
            sqlDataSet = Nothing

        Catch ex As Exception
        End Try
        ' The empty Catch means a failed query returns False and leaves mstrErrorMessage
        ' unchanged. A caller cannot tell a failed check from a check that found no duplicate.
        sqlConnect.Close()
        Return blnReturn
    End Function

    ''' <summary>Returns true if a document with the same ledger, account, type and client reference as this order already exists.</summary>
    Public Function WouldBeDuplicate() As Boolean
        Dim strSQL As String
        Dim blnReturn As Boolean = False
        Dim sqlConnect As New SqlConnection
        mstrErrorMessage = ""
        sqlConnect.ConnectionString = mdl.ConnectString
        sqlConnect.Open()
        Try
            strSQL = "SELECT 'x'"
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS"
            strSQL = strSQL & " WHERE LEDGER = @ledger"
            strSQL = strSQL & " AND ACCOUNT = @account"
            strSQL = strSQL & " AND DOCUMENT_TYPE = @document_type"
            strSQL = strSQL & " AND REFERENCE = @reference"
            ' Rows with status 'ZZ' are not counted, so a match that only exists in such rows
            ' returns False.
            strSQL = strSQL & " AND STATUS <> 'ZZ'"

            Dim sqlCommand As New SqlCommand(strSQL, sqlConnect)
            sqlCommand.Parameters.AddWithValue("@ledger", If(mstrLedger, ""))
            sqlCommand.Parameters.AddWithValue("@account", If(mstrAccount, ""))
            sqlCommand.Parameters.AddWithValue("@document_type", If(mstrDocType, ""))
            ' Ledger 'S', account 'A1', type 'SO' and reference 'R9' count as a duplicate if any
            ' row other than a 'ZZ' row has all four values.
            sqlCommand.Parameters.AddWithValue("@reference", If(mstrReference(0), ""))
            Dim sqlDataAdapter As New SqlDataAdapter
            Dim sqlDataSet As New DataSet("dsLookup")
            sqlDataAdapter.SelectCommand = sqlCommand
            sqlDataAdapter.Fill(sqlDataSet, "DupeCheck")
            If sqlDataSet.Tables(0).Rows.Count > 0 Then
                blnReturn = True
            End If

            sqlDataAdapter = Nothing
            sqlDataSet = Nothing

        Catch ex As Exception
            ' Unlike the F123 variant, a failure here is reported through mstrErrorMessage and, in
            ' test mode, a message box.
            mstrErrorMessage = "(clsDocument.WouldBeDuplicate) " & ex.Message
            If mdl.TestMode Then
                System.Windows.Forms.MessageBox.Show(mstrErrorMessage)
            End If
        End Try
        sqlConnect.Close()
        Return blnReturn
    End Function

    ''' <summary>Set This Document Data From The Parent Document Assuming That The Parent Document Exists</summary>
    Public Sub SetDataFromParentDocument(ByVal blnStandalone As Boolean)
        Dim sqlConnect As SqlConnection
        Dim sqlCommand As SqlCommand
        Dim sqlDataAdapter As SqlDataAdapter
        Dim sqlDataSet As DataSet
        Dim sqlRow As DataRow
        Dim strSQL As String
        Dim intCounter As Short
        Dim pc As clsAddress
        Dim strDocumentType As String

        mstrErrorMessage = ""
        sqlConnect = New SqlConnection
        sqlConnect.ConnectionString = mdl.ConnectString
        sqlConnect.Open()
        Try
            ' 1050 is returned when no parent number is set. A Nothing value also counts as empty,
            ' because VB compares Nothing equal to "". The Finally still closes the connection.
            If mstrParentDoc = "" Then                  'SC20070723 - fault 175
                mstrImportStatus = "Failed"
                mintReturnCode = 1050
                Exit Sub
            End If

            'Get info
            strSQL = "SELECT ACCOUNT,"          '0
            strSQL = strSQL & " ACCOUNT_TITLE,"     '1
            strSQL = strSQL & " LEDGER,"            '2
            strSQL = strSQL & " NOMINAL,"           '3
            strSQL = strSQL & " ADDRESS_NAME,"      '4
            strSQL = strSQL & " ADDRESS1,"          '5
            strSQL = strSQL & " ADDRESS2,"          '6
            strSQL = strSQL & " ADDRESS3,"          '7
            strSQL = strSQL & " POST_TOWN,"         '8
            strSQL = strSQL & " POST_CODE,"         '9
            strSQL = strSQL & " COUNTY,"            '10
            strSQL = strSQL & " COUNTRY,"           '11
            strSQL = strSQL & " DELY_ADDRESS_NAME," '12 
            strSQL = strSQL & " DELY_ADDRESS1,"     '13
            strSQL = strSQL & " DELY_ADDRESS2,"     '14
            strSQL = strSQL & " DELY_ADDRESS3,"     '15
            strSQL = strSQL & " DELY_POST_TOWN,"    '16
            strSQL = strSQL & " DELY_POST_CODE,"    '17
            strSQL = strSQL & " DELY_COUNTY,"       '18
            strSQL = strSQL & " DELY_COUNTRY,"      '19
            strSQL = strSQL & " INV_ADDRESS_NAME," '20
            strSQL = strSQL & " INV_ADDRESS1,"     '21
            strSQL = strSQL & " INV_ADDRESS2,"     '22
            strSQL = strSQL & " INV_ADDRESS3,"     '23
            strSQL = strSQL & " INV_POST_TOWN,"    '24
            strSQL = strSQL & " INV_POST_CODE,"    '25
            strSQL = strSQL & " INV_COUNTY,"       '26
            strSQL = strSQL & " INV_COUNTRY,"      '27
            strSQL = strSQL & " REFERENCE," '28
            ' REFERENCE_1 to REFERENCE_6 fill ordinals 29 to 34, so REFERENCE_n sits at ordinal 28
            ' + n.
            For intCounter = 1 To 6
                strSQL = strSQL & " REFERENCE_" & intCounter & ","  '29 - 34
            Next
            strSQL = strSQL & " DELIVERY_REFERENCE,"    '35
            strSQL = strSQL & " START_DATE,"            '36
            strSQL = strSQL & " END_DATE,"              '37
            strSQL = strSQL & " COMMENTS,"              '38
            strSQL = strSQL & " INTERNAL_COMMENTS,"     '39
            strSQL = strSQL & " DOCUMENT_TYPE,"           '40
            strSQL = strSQL & " STATUS,"    '41
            strSQL = strSQL & " INVOICE_STATUS"                  '42
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS"
            strSQL = strSQL & " WHERE DOCUMENT_NO = @document_no"
            strSQL = strSQL & " AND COMPANY = @company"

            sqlCommand = New SqlCommand(strSQL, sqlConnect)
            sqlCommand.Parameters.AddWithValue("@document_no", mstrParentDoc)
            ' A parent is only found within the company already held in mstrCompany, which
            ' CreateNew fills from the prototype. When mstrCompany is unset, the filter uses an
            ' empty string.
            sqlCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            sqlDataAdapter = New SqlDataAdapter(sqlCommand)
            sqlDataSet = New DataSet("dsLookup")
            sqlDataAdapter.SelectCommand = sqlCommand
            sqlDataAdapter.Fill(sqlDataSet, "ParentData")
            ' 1060 means no parent with this number exists in this company.
            If sqlDataSet.Tables(0).Rows.Count = 0 Then
                'JPD20040622 Fault 9989 - return code = 1060 if can't find parent doc
                mstrImportStatus = "Failed"
                mintReturnCode = 1060
                Exit Sub
            End If
            sqlRow = sqlDataSet.Tables(0).Rows(0)

            'SC20050331 
            If blnStandalone = False Then
                ' Outside standalone mode, a parent with status 'ZZ' is refused with 1071.
                ' Standalone callers may still copy from it.
                If sqlRow.Item(41) = "ZZ" Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1071
                    Exit Sub
                End If
            End If

            ' mstrDocType is this document's own type, loaded from the prototype. The parent's
            ' type is column 40 and is used further down.
            strDocumentType = mstrDocType
            Select Case strDocumentType                                             '20040824 JPD8
                Case "PI", "SI"
                    'If a PI or SI then check to see if the order is  already invoiced and can't be invoiced twice
                    'SC20070723 - fault 175
                    If blnStandalone = False Then               'MH20080708 
                        ' Only a PI or SI outside standalone mode is refused with 1075, and only
                        ' when the parent's invoice status is 'IV'. A null status passes.
                        If sqlRow.IsNull(42) = False Then
                            If sqlRow.Item(42) = "IV" Then
                                mstrImportStatus = "Failed"
                                mintReturnCode = 1075
                                Exit Sub
                            End If
                        End If
                    End If
                    '175 - Tidy up if loop
                Case Else
            End Select

            'SC20070723 - fault 175
            If sqlRow.IsNull(0) = False Then
                ' Each scalar field is copied only when the parent column is not null, so a null
                ' keeps whatever the document already held.
                mstrAccount = sqlRow.Item(0)
            End If
            If sqlRow.IsNull(1) = False Then
                mstrAccountTitle = sqlRow.Item(1)
            End If
            If sqlRow.IsNull(2) = False Then
                mstrLedger = sqlRow.Item(2)
            End If
            If sqlRow.IsNull(3) = False Then
                mstrNominal = sqlRow.Item(3)
            End If

            ' New address objects replace the document, delivery and invoice addresses. A null
            ' column leaves that property at the new object's default, not at the earlier
            ' address's value.
            pc = New clsAddress
            If sqlRow.IsNull(4) = False Then
                pc.AddressName = sqlRow.Item(4)
            End If
            If sqlRow.IsNull(5) = False Then
                pc.Address1 = sqlRow.Item(5)
            End If
            If sqlRow.IsNull(6) = False Then
                pc.Address2 = sqlRow.Item(6)
            End If
            If sqlRow.IsNull(7) = False Then
                pc.Address3 = sqlRow.Item(7)
            End If
            If sqlRow.IsNull(8) = False Then
                pc.PostTown = sqlRow.Item(8)
            End If
            If sqlRow.IsNull(9) = False Then
                pc.Postcode = sqlRow.Item(9)
            End If
            If sqlRow.IsNull(10) = False Then
                pc.County = sqlRow.Item(10)
            End If
            If sqlRow.IsNull(11) = False Then
                pc.Country = sqlRow.Item(11)
            End If
            mpaDocAddress = pc

            ' Ordinals 12 to 19 hold the delivery address, in the same order as 4 to 11.
            pc = New clsAddress
            If sqlRow.IsNull(12) = False Then
                pc.AddressName = sqlRow.Item(12)
            End If
            If sqlRow.IsNull(13) = False Then
                pc.Address1 = sqlRow.Item(13)
            End If
            If sqlRow.IsNull(14) = False Then
                pc.Address2 = sqlRow.Item(14)
            End If
            If sqlRow.IsNull(15) = False Then
                pc.Address3 = sqlRow.Item(15)
            End If
            If sqlRow.IsNull(16) = False Then
                pc.PostTown = sqlRow.Item(16)
            End If
            If sqlRow.IsNull(17) = False Then
                pc.Postcode = sqlRow.Item(17)
            End If
            If sqlRow.IsNull(18) = False Then
                pc.County = sqlRow.Item(18)
            End If
            If sqlRow.IsNull(19) = False Then
                pc.Country = sqlRow.Item(19)
            End If
            mpaDelyAddress = pc

            ' Ordinals 20 to 27 hold the invoice address, again in the same order.
            pc = New clsAddress
            If sqlRow.IsNull(20) = False Then
                pc.AddressName = sqlRow.Item(20)
            End If
            If sqlRow.IsNull(21) = False Then
                pc.Address1 = sqlRow.Item(21)
            End If
            If sqlRow.IsNull(22) = False Then
                pc.Address2 = sqlRow.Item(22)
            End If
            If sqlRow.IsNull(23) = False Then
                pc.Address3 = sqlRow.Item(23)
            End If
            If sqlRow.IsNull(24) = False Then
                pc.PostTown = sqlRow.Item(24)
            End If
            If sqlRow.IsNull(25) = False Then
                pc.Postcode = sqlRow.Item(25)
            End If
            If sqlRow.IsNull(26) = False Then
                pc.County = sqlRow.Item(26)
            End If
            If sqlRow.IsNull(27) = False Then
                pc.Country = sqlRow.Item(27)
            End If
            mpaInvAddress = pc

            'JPD20030829 Fault 5226 - Only update document no from parent if no data already entered
            'JPD20040713 Fault 9989 - use reference(0) rather than mstrClientReference - they're the same 
            'afaik
            If mstrReference(0) = "" Then
                ' The main reference is only taken from the parent when none was entered. A
                ' Nothing element also counts as empty here.
                If sqlRow.IsNull(28) = False Then
                    mstrReference(0) = sqlRow.Item(28)
                End If
            End If
            For intCounter = 1 To 6
                ' References 1 to 6 are overwritten whenever the parent has them, even if they
                ' were already set. For example, intCounter 3 reads ordinal 31, which is
                ' REFERENCE_3.
                If sqlRow.IsNull(28 + intCounter) = False Then
                    mstrReference(intCounter) = sqlRow.Item(28 + intCounter)
                End If
            Next

            'SC20070723 - fault 175
            If sqlRow.IsNull(35) = False Then
                mstrDelyRef = sqlRow.Item(35)
            End If
            If sqlRow.IsNull(36) = False Then
                ' A date is only replaced when the parent has one. A null keeps the current value,
                ' which is Date's default if it was never set.
                mdtStartDate = sqlRow.Item(36)
            End If
            If sqlRow.IsNull(37) = False Then
                mdtEndDate = sqlRow.Item(37)
            End If
            If sqlRow.IsNull(38) = False Then
                mstrComments = sqlRow.Item(38)
            End If
            If sqlRow.IsNull(39) = False Then
                mstrInternalComments = sqlRow.Item(39)
            End If


            'mstrPostValues already set from prototype
            'mstrPostCOS = already set from prototype


            'JPD20040629 Fault 9380
            Select Case sqlRow.Item(40)
                ' A parent of 'SO' with this document as 'SI', outside standalone mode, gives
                ' True. The same pair in standalone mode, or a parent of any other type, gives
                ' False.
                Case "SO", "PO"
                    Select Case strDocumentType
                        Case "SI", "PI"
                            If blnStandalone = True Then
                                mblnInvoiceFromOrder = False
                            Else
                                mblnInvoiceFromOrder = True
                            End If
                        Case Else
                            mblnInvoiceFromOrder = False
                    End Select
                Case Else
                    mblnInvoiceFromOrder = False
            End Select

            sqlDataAdapter = Nothing
            sqlDataSet = Nothing
            ' No success status is written here, so after a successful copy mstrImportStatus and
            ' mintReturnCode keep the values they had before the call.
            mblnUpdatedFromParent = True
        Catch ex As Exception
            mstrImportStatus = "Failed"
            ' 1080 covers any exception while reading or copying, such as a failed cast. Fields
            ' copied before the error keep their new values.
            mintReturnCode = 1080
            mstrErrorMessage = "(clsDocument.SetDataFromParentDocument) " & ex.Message
            If mdl.TestMode Then
                System.Windows.Forms.MessageBox.Show(mstrErrorMessage)
            End If
        Finally
            sqlConnect.Close()
        End Try
    End Sub

End Class
