''' <summary>
''' Maps one row of DSDBA.PROTOTYPES, keyed by prototype_no, onto private fields exposed as
''' read/write properties, and moves that row to and from SQL Server through ADO.NET adapters and
''' data sets. A caller sets ConnectString and, for an existing row, PrototypeNo, then calls
''' Retrieve to load the row or Save to insert or update it. RetrieveTemplateFromLabel first finds a
''' template row's number by company and label and then loads it through Retrieve, while
''' GetProgramModule looks up the module for the current DocumentType in DSDBA.DOC_TYPES. Save
''' writes empty strings and zero numbers as NULL, except for a group of required text columns that
''' stop the save, and Retrieve skips NULL columns, leaving those fields as they were. Errors raised
''' inside each method's Try block are not passed on; they are stored in ErrorMessage and shown to
''' the caller as a 0 or False result.
''' </summary>
Public Class clsPrototype
    ''' <summary>
    ''' Connection string from which every data method opens its own new SqlConnection. It must be
    ''' set through ConnectString before Save, Retrieve, GetProgramModule or
    ''' RetrieveTemplateFromLabel is called.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' Receives either a validation message from Save or the Message of a caught exception. No
    ''' method here clears it, so a message from an earlier call stays until the caller overwrites
    ''' it through ErrorMessage.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key value concatenated into the WHERE clause of both Save and Retrieve. When it is 0 and
    ''' Save inserts a new row, Save replaces it with the identity value that the database
    ''' generated.
    ''' </summary>
    Private mintProtoTypeNo As Integer
    ''' <summary>
    ''' Company, DocumentType, TemplatePrototype, DocumentLabel, DocumentTitle, AutoIncrement,
    ''' GoodsOrService, Authorised and Commitments are the required text columns: Save sets an error
    ''' message and returns 0 when any of them is empty or Nothing.
    ''' </summary>
    Private mstrCompany As String
    Private mstrDocumentType As String
    Private mstrTemplatePrototype As String
    Private mstrDocumentLabel As String
    Private mstrDocumentTitle As String
    Private mstrAutoIncrement As String
    Private mstrGoodsOrService As String
    ''' <summary>
    ''' Both range integers are copied to the row exactly as they are, so, unlike the other numeric
    ''' fields, a zero here is stored as 0 and not as NULL.
    ''' </summary>
    Private mintStartRange As Integer
    Private mintEndRange As Integer
    Private mstrAuthorised As String
    Private mstrCommitments As String
    Private mstrCurrency As String
    Private mstrDepartment As String
    Private mstrTaxCode As String
    Private mstrNominal As String
    Private mstrLedger As String
    Private mstrAccount As String
    ''' <summary>
    ''' Transport and DeliveryTerms are 16-bit so that they match Retrieve's CShort reads. Save
    ''' compares them with Nothing, which is 0 for value types, so a value of 0 is saved as NULL.
    ''' </summary>
    Private mshtTransport As Int16
    Private mshtDeliveryTerms As Int16
    Private mstrScheduleId As String
    Private mstrReference1 As String
    Private mstrReference2 As String
    Private mstrReference3 As String
    Private mstrComments As String
    Private mstrStockLocation As String
    Private mstrStockSublocation As String
    Private mstrSubtype As String
    Private mstrCalculateVat As String
    Private mstrTransfFromLoc As String
    Private mstrTransfFromSubloc As String
    Private mstrStockItemsModule As String
    ''' <summary>
    ''' Double field that Save treats as unset when it is 0.0: for example, 2.5 is written as 2.5,
    ''' while 0 becomes NULL in the trade_discount column.
    ''' </summary>
    Private mdblTradeDiscount As Double
    Private mstrTransfFromDept As String
    Private mstrIssueToDept As String
    Private mstrPostValues As String
    Private mstrItemSchedules As String
    Private mstrInputMethod As String
    ''' <summary>
    ''' SeriesId, like InvoiceTemplate, WriteReqnsToRef, EuCountry, CountryOfOrigin,
    ''' DefaultTemplate, DaysToDueDate and DefaultWordType, is an Integer that Save writes as NULL
    ''' when it is zero.
    ''' </summary>
    Private mintSeriesId As Integer
    Private mstrPriceListOnly As String
    Private mstrRequisitionXref As String
    Private mstrPrototypeItems As String
    Private mstrQuantityRequired As String
    Private mstrOpenOrder As String
    Private mstrPostCostOfSales As String
    Private mstrRestrictToDept As String
    Private mstrDefaultUserDept As String
    Private mstrManufDept As String
    Private mstrDynamicKitting As String
    Private mstrAutoMatch As String
    Private mstrAutogenDespatch As String
    Private mstrAutogenInvoice As String
    Private mintInvoiceTemplate As Integer
    Private mintWriteReqnsToRef As Integer
    Private mstrTransactionType As String
    Private mintEuCountry As Integer
    Private mintCountryOfOrigin As Integer
    Private mstrEuCountryType As String
    Private mstrCountryOfOriginType As String
    Private mstrChangeCommodityCodes As String
    Private mstrUseEmployeeDeliveryAddress As String
    Private mstrUseEmployeeInvoiceAddress As String
    Private mintDefaultTemplate As Integer
    Private mstrMustUseTemplate As String
    Private mstrConfirmDelivery As String
    Private mstrInvoiceForAccount As String
    Private mstrWriteInterface As String
    Private mstrInterfaceForAccount As String
    Private mstrPostMatchInvAuth As String
    Private mintDaysToDueDate As Integer
    Private mstrIncludeReturns As String
    Private mstrDocnoLocking As String
    Private mstrReqnsWithValues As String
    Private mstrAuthReqnsNoAcnt As String
    Private mstrReference4 As String
    Private mstrReference5 As String
    Private mstrReference6 As String
    Private mstrExportKey As String
    Private mstrDefaultFromSubloc As String
    Private mstrDefaultToSubloc As String
    Private mintDefaultWordType As Integer
    ''' <summary>
    ''' Filled only by GetProgramModule from DSDBA.DOC_TYPES; neither Save nor Retrieve reads or
    ''' writes this field.
    ''' </summary>
    Private mstrProgramModule As String


    ''' <summary>
    ''' Writes the current field values to the PROTOTYPES row whose prototype_no equals PrototypeNo,
    ''' inserting that row when no such row exists. It returns PrototypeNo once the write step is
    ''' reached, which for a fresh insert is the newly generated key. It returns 0 when a required
    ''' field is empty or when an exception is caught.
    ''' </summary>
    Public Function Save() As Integer
        ' For an Integer, Nothing converts to 0, so every Exit Function in the validation checks
        ' and every path through the Catch returns 0.
        Save = Nothing
        Dim connSQL As New SqlClient.SqlConnection
        Try

            Dim cmdToExecute As SqlClient.SqlCommand
            Dim intResult As Integer

            connSQL.ConnectionString = mstrConnection
            connSQL.Open()
            Dim strSQL As String
            ' The SELECT * does two jobs. It loads the existing row, if there is one, and it gives
            ' the SqlCommandBuilder the column list from which it later derives the INSERT and
            ' UPDATE commands.
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.PROTOTYPES" & vbNewLine
            strSQL = strSQL & " WHERE prototype_no = " & mintProtoTypeNo & vbNewLine
            Dim cmdSelect As New SqlClient.SqlCommand(strSQL, connSQL)
            Dim sdaInsert As New SqlClient.SqlDataAdapter
            Dim dsInsert As New DataSet("dsInsert")
            sdaInsert.SelectCommand = cmdSelect
            ' The table name "Insert" given to Fill is the same name later passed to Update, so
            ' the two names must stay identical.
            sdaInsert.Fill(dsInsert, "Insert")
            Dim drInsert As DataRow
            Dim scbInsert As SqlClient.SqlCommandBuilder
            ' The builder attaches itself to the adapter and generates its commands only when
            ' Update runs. For the UPDATE path it relies on the select returning key information
            ' for the table.
            scbInsert = New SqlClient.SqlCommandBuilder(sdaInsert)
            ' The Using block disposes the connection on every exit from it, including the Exit
            ' Function returns in the required-field checks below.
            Using connSQL

                ' When no row exists, a blank row is added and given the requested prototype_no,
                ' so Update later sends an INSERT. Otherwise the fetched row is edited in place,
                ' and Update sends an UPDATE for it.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    drInsert = dsInsert.Tables(0).NewRow
                    dsInsert.Tables(0).Rows.Add(drInsert)
                    drInsert.Item("prototype_no") = mintProtoTypeNo
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If


                ' In VB string comparison Nothing equals "", so both an unset Company and an empty
                ' Company fail this check. Because Update is never reached, no values already
                ' copied to the local row are written.
                If mstrCompany <> "" Then
                    drInsert.Item("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If

                If mstrDocumentType <> "" Then
                    drInsert.Item("document_type") = mstrDocumentType
                Else
                    mstrErrorMessage = "The property for string field DocumentType cannot be null."
                    Exit Function
                End If

                If mstrTemplatePrototype <> "" Then
                    drInsert.Item("template_prototype") = mstrTemplatePrototype
                Else
                    mstrErrorMessage = "The property for string field TemplatePrototype cannot be null."
                    Exit Function
                End If

                If mstrDocumentLabel <> "" Then
                    drInsert.Item("document_label") = mstrDocumentLabel
                Else
                    mstrErrorMessage = "The property for string field DocumentLabel cannot be null."
                    Exit Function
                End If

                If mstrDocumentTitle <> "" Then
                    drInsert.Item("document_title") = mstrDocumentTitle
                Else
                    mstrErrorMessage = "The property for string field DocumentTitle cannot be null."
                    Exit Function
                End If

                If mstrAutoIncrement <> "" Then
                    drInsert.Item("auto_increment") = mstrAutoIncrement
                Else
                    mstrErrorMessage = "The property for string field AutoIncrement cannot be null."
                    Exit Function
                End If

                If mstrGoodsOrService <> "" Then
                    drInsert.Item("goods_or_service") = mstrGoodsOrService
                Else
                    mstrErrorMessage = "The property for string field GoodsOrService cannot be null."
                    Exit Function
                End If

                ' The range values are written without any NULL substitute, so the columns receive
                ' 0 when StartRange or EndRange was never set.
                drInsert.Item("start_range") = mintStartRange

                drInsert.Item("end_range") = mintEndRange

                If mstrAuthorised <> "" Then
                    drInsert.Item("authorised") = mstrAuthorised
                Else
                    mstrErrorMessage = "The property for string field Authorised cannot be null."
                    Exit Function
                End If

                If mstrCommitments <> "" Then
                    drInsert.Item("commitments") = mstrCommitments
                Else
                    mstrErrorMessage = "The property for string field Commitments cannot be null."
                    Exit Function
                End If

                ' From here on, optional text columns receive DBNull when the field is empty or
                ' Nothing. This means that clearing a property and saving again sets the column to
                ' NULL in the database.
                If mstrCurrency <> "" Then
                    drInsert.Item("currency") = mstrCurrency
                Else
                    drInsert.Item("currency") = DBNull.Value
                End If

                If mstrDepartment <> "" Then
                    drInsert.Item("department") = mstrDepartment
                Else
                    drInsert.Item("department") = DBNull.Value
                End If

                If mstrTaxCode <> "" Then
                    drInsert.Item("tax_code") = mstrTaxCode
                Else
                    drInsert.Item("tax_code") = DBNull.Value
                End If

                If mstrNominal <> "" Then
                    drInsert.Item("nominal") = mstrNominal
                Else
                    drInsert.Item("nominal") = DBNull.Value
                End If

                If mstrLedger <> "" Then
                    drInsert.Item("ledger") = mstrLedger
                Else
                    drInsert.Item("ledger") = DBNull.Value
                End If

                If mstrAccount <> "" Then
                    drInsert.Item("account") = mstrAccount
                Else
                    drInsert.Item("account") = DBNull.Value
                End If

                ' For value types, <> Nothing means the same as <> 0: a Transport of 3 is written
                ' as 3, while a Transport of 0 is written as NULL.
                If mshtTransport <> Nothing Then
                    drInsert.Item("transport") = mshtTransport
                Else
                    drInsert.Item("transport") = DBNull.Value
                End If

                If mshtDeliveryTerms <> Nothing Then
                    drInsert.Item("delivery_terms") = mshtDeliveryTerms
                Else
                    drInsert.Item("delivery_terms") = DBNull.Value
                End If

                If mstrScheduleId <> "" Then
                    drInsert.Item("schedule_id") = mstrScheduleId
                Else
                    drInsert.Item("schedule_id") = DBNull.Value
                End If

                If mstrReference1 <> "" Then
                    drInsert.Item("reference_1") = mstrReference1
                Else
                    drInsert.Item("reference_1") = DBNull.Value
                End If

                If mstrReference2 <> "" Then
                    drInsert.Item("reference_2") = mstrReference2
                Else
                    drInsert.Item("reference_2") = DBNull.Value
                End If

                If mstrReference3 <> "" Then
                    drInsert.Item("reference_3") = mstrReference3
                Else
                    drInsert.Item("reference_3") = DBNull.Value
                End If

                If mstrComments <> "" Then
                    drInsert.Item("comments") = mstrComments
                Else
                    drInsert.Item("comments") = DBNull.Value
                End If

                If mstrStockLocation <> "" Then
                    drInsert.Item("stock_location") = mstrStockLocation
                Else
                    drInsert.Item("stock_location") = DBNull.Value
                End If

                If mstrStockSublocation <> "" Then
                    drInsert.Item("stock_sublocation") = mstrStockSublocation
                Else
                    drInsert.Item("stock_sublocation") = DBNull.Value
                End If

                If mstrSubtype <> "" Then
                    drInsert.Item("subtype") = mstrSubtype
                Else
                    drInsert.Item("subtype") = DBNull.Value
                End If

                If mstrCalculateVat <> "" Then
                    drInsert.Item("calculate_vat") = mstrCalculateVat
                Else
                    drInsert.Item("calculate_vat") = DBNull.Value
                End If

                If mstrTransfFromLoc <> "" Then
                    drInsert.Item("transf_from_loc") = mstrTransfFromLoc
                Else
                    drInsert.Item("transf_from_loc") = DBNull.Value
                End If

                If mstrTransfFromSubloc <> "" Then
                    drInsert.Item("transf_from_subloc") = mstrTransfFromSubloc
                Else
                    drInsert.Item("transf_from_subloc") = DBNull.Value
                End If

                If mstrStockItemsModule <> "" Then
                    drInsert.Item("stock_items_module") = mstrStockItemsModule
                Else
                    drInsert.Item("stock_items_module") = DBNull.Value
                End If

                ' The same zero-to-NULL rule applies to the Double. Retrieve later skips that NULL
                ' and leaves the field at whatever value it held before the load.
                If mdblTradeDiscount <> Nothing Then
                    drInsert.Item("trade_discount") = mdblTradeDiscount
                Else
                    drInsert.Item("trade_discount") = DBNull.Value
                End If

                If mstrTransfFromDept <> "" Then
                    drInsert.Item("transf_from_dept") = mstrTransfFromDept
                Else
                    drInsert.Item("transf_from_dept") = DBNull.Value
                End If

                If mstrIssueToDept <> "" Then
                    drInsert.Item("issue_to_dept") = mstrIssueToDept
                Else
                    drInsert.Item("issue_to_dept") = DBNull.Value
                End If

                If mstrPostValues <> "" Then
                    drInsert.Item("post_values") = mstrPostValues
                Else
                    drInsert.Item("post_values") = DBNull.Value
                End If

                If mstrItemSchedules <> "" Then
                    drInsert.Item("item_schedules") = mstrItemSchedules
                Else
                    drInsert.Item("item_schedules") = DBNull.Value
                End If

                If mstrInputMethod <> "" Then
                    drInsert.Item("input_method") = mstrInputMethod
                Else
                    drInsert.Item("input_method") = DBNull.Value
                End If

                ' The Integer zero-to-NULL handling starts here and repeats for each Integer
                ' column further down.
                If mintSeriesId <> Nothing Then
                    drInsert.Item("series_id") = mintSeriesId
                Else
                    drInsert.Item("series_id") = DBNull.Value
                End If

                If mstrPriceListOnly <> "" Then
                    drInsert.Item("price_list_only") = mstrPriceListOnly
                Else
                    drInsert.Item("price_list_only") = DBNull.Value
                End If

                If mstrRequisitionXref <> "" Then
                    drInsert.Item("requisition_xref") = mstrRequisitionXref
                Else
                    drInsert.Item("requisition_xref") = DBNull.Value
                End If

                If mstrPrototypeItems <> "" Then
                    drInsert.Item("prototype_items") = mstrPrototypeItems
                Else
                    drInsert.Item("prototype_items") = DBNull.Value
                End If

                If mstrQuantityRequired <> "" Then
                    drInsert.Item("quantity_required") = mstrQuantityRequired
                Else
                    drInsert.Item("quantity_required") = DBNull.Value
                End If

                If mstrPostCostOfSales <> "" Then
                    drInsert.Item("post_cost_of_sales") = mstrPostCostOfSales
                Else
                    drInsert.Item("post_cost_of_sales") = DBNull.Value
                End If

                If mstrRestrictToDept <> "" Then
                    drInsert.Item("restrict_to_dept") = mstrRestrictToDept
                Else
                    drInsert.Item("restrict_to_dept") = DBNull.Value
                End If

                If mstrDefaultUserDept <> "" Then
                    drInsert.Item("default_user_dept") = mstrDefaultUserDept
                Else
                    drInsert.Item("default_user_dept") = DBNull.Value
                End If

                If mstrManufDept <> "" Then
                    drInsert.Item("manuf_dept") = mstrManufDept
                Else
                    drInsert.Item("manuf_dept") = DBNull.Value
                End If

                If mstrDynamicKitting <> "" Then
                    drInsert.Item("dynamic_kitting") = mstrDynamicKitting
                Else
                    drInsert.Item("dynamic_kitting") = DBNull.Value
                End If

                If mstrAutoMatch <> "" Then
                    drInsert.Item("auto_match") = mstrAutoMatch
                Else
                    drInsert.Item("auto_match") = DBNull.Value
                End If

                If mstrAutogenDespatch <> "" Then
                    drInsert.Item("autogen_despatch") = mstrAutogenDespatch
                Else
                    drInsert.Item("autogen_despatch") = DBNull.Value
                End If

                If mstrAutogenInvoice <> "" Then
                    drInsert.Item("autogen_invoice") = mstrAutogenInvoice
                Else
                    drInsert.Item("autogen_invoice") = DBNull.Value
                End If

                ' An InvoiceTemplate of 0 is stored as NULL, so in this column 0 and "no template"
                ' cannot be told apart after a save.
                If mintInvoiceTemplate <> Nothing Then
                    drInsert.Item("invoice_template") = mintInvoiceTemplate
                Else
                    drInsert.Item("invoice_template") = DBNull.Value
                End If

                If mintWriteReqnsToRef <> Nothing Then
                    drInsert.Item("write_reqns_to_ref") = mintWriteReqnsToRef
                Else
                    drInsert.Item("write_reqns_to_ref") = DBNull.Value
                End If

                If mstrTransactionType <> "" Then
                    drInsert.Item("transaction_type") = mstrTransactionType
                Else
                    drInsert.Item("transaction_type") = DBNull.Value
                End If

                If mintEuCountry <> Nothing Then
                    drInsert.Item("eu_country") = mintEuCountry
                Else
                    drInsert.Item("eu_country") = DBNull.Value
                End If

                If mintCountryOfOrigin <> Nothing Then
                    drInsert.Item("country_of_origin") = mintCountryOfOrigin
                Else
                    drInsert.Item("country_of_origin") = DBNull.Value
                End If

                If mstrEuCountryType <> "" Then
                    drInsert.Item("eu_country_type") = mstrEuCountryType
                Else
                    drInsert.Item("eu_country_type") = DBNull.Value
                End If

                If mstrCountryOfOriginType <> "" Then
                    drInsert.Item("country_of_origin_type") = mstrCountryOfOriginType
                Else
                    drInsert.Item("country_of_origin_type") = DBNull.Value
                End If

                If mstrChangeCommodityCodes <> "" Then
                    drInsert.Item("change_commodity_codes") = mstrChangeCommodityCodes
                Else
                    drInsert.Item("change_commodity_codes") = DBNull.Value
                End If

                If mstrUseEmployeeDeliveryAddress <> "" Then
                    drInsert.Item("use_employee_delivery_address") = mstrUseEmployeeDeliveryAddress
                Else
                    drInsert.Item("use_employee_delivery_address") = DBNull.Value
                End If

                If mstrUseEmployeeInvoiceAddress <> "" Then
                    drInsert.Item("use_employee_invoice_address") = mstrUseEmployeeInvoiceAddress
                Else
                    drInsert.Item("use_employee_invoice_address") = DBNull.Value
                End If

                If mintDefaultTemplate <> Nothing Then
                    drInsert.Item("default_template") = mintDefaultTemplate
                Else
                    drInsert.Item("default_template") = DBNull.Value
                End If

                If mstrMustUseTemplate <> "" Then
                    drInsert.Item("must_use_template") = mstrMustUseTemplate
                Else
                    drInsert.Item("must_use_template") = DBNull.Value
                End If

                If mstrConfirmDelivery <> "" Then
                    drInsert.Item("confirm_delivery") = mstrConfirmDelivery
                Else
                    drInsert.Item("confirm_delivery") = DBNull.Value
                End If

                If mstrInvoiceForAccount <> "" Then
                    drInsert.Item("invoice_for_account") = mstrInvoiceForAccount
                Else
                    drInsert.Item("invoice_for_account") = DBNull.Value
                End If

                If mstrWriteInterface <> "" Then
                    drInsert.Item("write_interface") = mstrWriteInterface
                Else
                    drInsert.Item("write_interface") = DBNull.Value
                End If

                If mstrInterfaceForAccount <> "" Then
                    drInsert.Item("interface_for_account") = mstrInterfaceForAccount
                Else
                    drInsert.Item("interface_for_account") = DBNull.Value
                End If

                If mstrPostMatchInvAuth <> "" Then
                    drInsert.Item("post_match_inv_auth") = mstrPostMatchInvAuth
                Else
                    drInsert.Item("post_match_inv_auth") = DBNull.Value
                End If

                If mintDaysToDueDate <> Nothing Then
                    drInsert.Item("days_to_due_date") = mintDaysToDueDate
                Else
                    drInsert.Item("days_to_due_date") = DBNull.Value
                End If

                If mstrIncludeReturns <> "" Then
                    drInsert.Item("include_returns") = mstrIncludeReturns
                Else
                    drInsert.Item("include_returns") = DBNull.Value
                End If

                If mstrDocnoLocking <> "" Then
                    drInsert.Item("docno_locking") = mstrDocnoLocking
                Else
                    drInsert.Item("docno_locking") = DBNull.Value
                End If

                If mstrReqnsWithValues <> "" Then
                    drInsert.Item("reqns_with_values") = mstrReqnsWithValues
                Else
                    drInsert.Item("reqns_with_values") = DBNull.Value
                End If

                If mstrAuthReqnsNoAcnt <> "" Then
                    drInsert.Item("auth_reqns_no_acnt") = mstrAuthReqnsNoAcnt
                Else
                    drInsert.Item("auth_reqns_no_acnt") = DBNull.Value
                End If

                ' These three reference columns are named in upper case here and in Retrieve,
                ' while the other columns use lower case.
                If mstrReference4 <> "" Then
                    drInsert.Item("REFERENCE_4") = mstrReference4
                Else
                    drInsert.Item("REFERENCE_4") = DBNull.Value
                End If

                If mstrReference5 <> "" Then
                    drInsert.Item("REFERENCE_5") = mstrReference5
                Else
                    drInsert.Item("REFERENCE_5") = DBNull.Value
                End If

                If mstrReference6 <> "" Then
                    drInsert.Item("REFERENCE_6") = mstrReference6
                Else
                    drInsert.Item("REFERENCE_6") = DBNull.Value
                End If

                If mstrExportKey <> "" Then
                    drInsert.Item("export_key") = mstrExportKey
                Else
                    drInsert.Item("export_key") = DBNull.Value
                End If

                If mstrDefaultFromSubloc <> "" Then
                    drInsert.Item("default_from_subloc") = mstrDefaultFromSubloc
                Else
                    drInsert.Item("default_from_subloc") = DBNull.Value
                End If

                If mstrDefaultToSubloc <> "" Then
                    drInsert.Item("default_to_subloc") = mstrDefaultToSubloc
                Else
                    drInsert.Item("default_to_subloc") = DBNull.Value
                End If

                If mintDefaultWordType <> Nothing Then
                    drInsert.Item("default_word_type") = mintDefaultWordType
                Else
                    drInsert.Item("default_word_type") = DBNull.Value
                End If


                ' Update runs the INSERT or UPDATE generated by the builder for the single added
                ' or modified row and returns the number of rows affected. A result of 1 means the
                ' row was written.
                intResult = sdaInsert.Update(dsInsert, "Insert")
                If intResult = 1 Then
                    ' Only a newly inserted row saved with PrototypeNo 0 needs its key read back;
                    ' a row that already has a number keeps it.
                    If PrototypeNo = Nothing Then
                        cmdToExecute = New SqlClient.SqlCommand
                        cmdToExecute.Connection = connSQL
                        ' @@IDENTITY returns the last identity value generated in the current
                        ' session, so it must run on this same open connection. The value is
                        ' converted and stored through the PrototypeNo property.
                        cmdToExecute.CommandText = "SELECT @@IDENTITY"
                        PrototypeNo = Convert.ToInt32(cmdToExecute.ExecuteScalar())
                    End If

                End If

            End Using
            ' Reached after the Using block ends. It returns the existing key for an update, the
            ' fetched identity for an insert, or PrototypeNo unchanged when Update reported a
            ' count other than 1.
            Save = PrototypeNo
            sdaInsert = Nothing
            dsInsert = Nothing

            connSQL.Close()

        Catch ex As Exception

            ' Any exception from opening, filling, building commands, assigning columns or
            ' updating ends up here. The message is kept in ErrorMessage, the connection is
            ' released, and the 0 assigned at the start becomes the result.
            mstrErrorMessage = ex.Message
            connSQL.Dispose()

        End Try


    End Function

    ''' <summary>
    ''' Loads the row whose prototype_no equals PrototypeNo into the fields. It returns True only
    ''' when exactly one row matches and every column converts; otherwise it returns False, the
    ''' Boolean default.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim strSQL As String

        ' The connection is opened before the Try block, so a bad connection string or an
        ' unreachable server raises an exception to the caller instead of being recorded in
        ' ErrorMessage.
        Dim connSql As New SqlClient.SqlConnection
        connSql.ConnectionString = mstrConnection
        connSql.Open()
        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.PROTOTYPES" & vbNewLine
            strSQL = strSQL & " WHERE prototype_no = " & mintProtoTypeNo & vbNewLine
            Dim cmdLookup As New SqlClient.SqlCommand(strSQL, connSql)
            Dim sdaLookup As New SqlClient.SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            sdaLookup.SelectCommand = cmdLookup

            sdaLookup.Fill(dsLookup, "Lookup")
            ' When no row has this number, the fields all stay as they were and the result is
            ' False.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow
                drLookup = dsLookup.Tables(0).Rows(0)

                ' The required columns are read with CInt and CStr without any NULL check. A NULL
                ' in one of them makes the conversion throw, the Catch records the message, and
                ' the fields assigned before it keep their new values.
                mintProtoTypeNo = CInt(drLookup.Item("prototype_no"))

                mstrCompany = CStr(drLookup.Item("company"))

                mstrDocumentType = CStr(drLookup.Item("document_type"))

                mstrTemplatePrototype = CStr(drLookup.Item("template_prototype"))

                mstrDocumentLabel = CStr(drLookup.Item("document_label"))

                mstrDocumentTitle = CStr(drLookup.Item("document_title"))

                mstrAutoIncrement = CStr(drLookup.Item("auto_increment"))

                mstrGoodsOrService = CStr(drLookup.Item("goods_or_service"))

                mintStartRange = CInt(drLookup.Item("start_range"))

                mintEndRange = CInt(drLookup.Item("end_range"))

                mstrAuthorised = CStr(drLookup.Item("authorised"))

                mstrCommitments = CStr(drLookup.Item("commitments"))

                ' Optional columns are assigned only when they are not NULL. On a freshly created
                ' object a NULL therefore leaves Nothing or 0, but on a reused object it leaves
                ' the value from an earlier load or assignment.
                If drLookup.IsNull("currency") = False Then mstrCurrency = CStr(drLookup.Item("currency"))

                If drLookup.IsNull("department") = False Then mstrDepartment = CStr(drLookup.Item("department"))

                If drLookup.IsNull("tax_code") = False Then mstrTaxCode = CStr(drLookup.Item("tax_code"))

                If drLookup.IsNull("nominal") = False Then mstrNominal = CStr(drLookup.Item("nominal"))

                If drLookup.IsNull("ledger") = False Then mstrLedger = CStr(drLookup.Item("ledger"))

                If drLookup.IsNull("account") = False Then mstrAccount = CStr(drLookup.Item("account"))

                ' CShort throws an OverflowException if the stored value lies outside -32768 to
                ' 32767; the Catch below then records it and the result is False.
                If drLookup.IsNull("transport") = False Then mshtTransport = CShort(drLookup.Item("transport"))

                If drLookup.IsNull("delivery_terms") = False Then mshtDeliveryTerms = CShort(drLookup.Item("delivery_terms"))

                If drLookup.IsNull("schedule_id") = False Then mstrScheduleId = CStr(drLookup.Item("schedule_id"))

                If drLookup.IsNull("reference_1") = False Then mstrReference1 = CStr(drLookup.Item("reference_1"))

                If drLookup.IsNull("reference_2") = False Then mstrReference2 = CStr(drLookup.Item("reference_2"))

                If drLookup.IsNull("reference_3") = False Then mstrReference3 = CStr(drLookup.Item("reference_3"))

                If drLookup.IsNull("comments") = False Then mstrComments = CStr(drLookup.Item("comments"))

                If drLookup.IsNull("stock_location") = False Then mstrStockLocation = CStr(drLookup.Item("stock_location"))

                If drLookup.IsNull("stock_sublocation") = False Then mstrStockSublocation = CStr(drLookup.Item("stock_sublocation"))

                If drLookup.IsNull("subtype") = False Then mstrSubtype = CStr(drLookup.Item("subtype"))

                If drLookup.IsNull("calculate_vat") = False Then mstrCalculateVat = CStr(drLookup.Item("calculate_vat"))

                If drLookup.IsNull("transf_from_loc") = False Then mstrTransfFromLoc = CStr(drLookup.Item("transf_from_loc"))

                If drLookup.IsNull("transf_from_subloc") = False Then mstrTransfFromSubloc = CStr(drLookup.Item("transf_from_subloc"))

                If drLookup.IsNull("stock_items_module") = False Then mstrStockItemsModule = CStr(drLookup.Item("stock_items_module"))

                ' CDbl converts whatever numeric type the column holds into the Double field.
                If drLookup.IsNull("trade_discount") = False Then mdblTradeDiscount = CDbl(drLookup.Item("trade_discount"))

                If drLookup.IsNull("transf_from_dept") = False Then mstrTransfFromDept = CStr(drLookup.Item("transf_from_dept"))

                If drLookup.IsNull("issue_to_dept") = False Then mstrIssueToDept = CStr(drLookup.Item("issue_to_dept"))

                If drLookup.IsNull("post_values") = False Then mstrPostValues = CStr(drLookup.Item("post_values"))

                If drLookup.IsNull("item_schedules") = False Then mstrItemSchedules = CStr(drLookup.Item("item_schedules"))

                If drLookup.IsNull("input_method") = False Then mstrInputMethod = CStr(drLookup.Item("input_method"))

                If drLookup.IsNull("series_id") = False Then mintSeriesId = CInt(drLookup.Item("series_id"))

                If drLookup.IsNull("price_list_only") = False Then mstrPriceListOnly = CStr(drLookup.Item("price_list_only"))

                If drLookup.IsNull("requisition_xref") = False Then mstrRequisitionXref = CStr(drLookup.Item("requisition_xref"))

                If drLookup.IsNull("prototype_items") = False Then mstrPrototypeItems = CStr(drLookup.Item("prototype_items"))

                If drLookup.IsNull("quantity_required") = False Then mstrQuantityRequired = CStr(drLookup.Item("quantity_required"))

                If drLookup.IsNull("post_cost_of_sales") = False Then mstrPostCostOfSales = CStr(drLookup.Item("post_cost_of_sales"))

                If drLookup.IsNull("restrict_to_dept") = False Then mstrRestrictToDept = CStr(drLookup.Item("restrict_to_dept"))

                If drLookup.IsNull("default_user_dept") = False Then mstrDefaultUserDept = CStr(drLookup.Item("default_user_dept"))

                If drLookup.IsNull("manuf_dept") = False Then mstrManufDept = CStr(drLookup.Item("manuf_dept"))

                If drLookup.IsNull("dynamic_kitting") = False Then mstrDynamicKitting = CStr(drLookup.Item("dynamic_kitting"))

                If drLookup.IsNull("auto_match") = False Then mstrAutoMatch = CStr(drLookup.Item("auto_match"))

                If drLookup.IsNull("autogen_despatch") = False Then mstrAutogenDespatch = CStr(drLookup.Item("autogen_despatch"))

                If drLookup.IsNull("autogen_invoice") = False Then mstrAutogenInvoice = CStr(drLookup.Item("autogen_invoice"))

                If drLookup.IsNull("invoice_template") = False Then mintInvoiceTemplate = CInt(drLookup.Item("invoice_template"))

                If drLookup.IsNull("write_reqns_to_ref") = False Then mintWriteReqnsToRef = CInt(drLookup.Item("write_reqns_to_ref"))

                If drLookup.IsNull("transaction_type") = False Then mstrTransactionType = CStr(drLookup.Item("transaction_type"))

                If drLookup.IsNull("eu_country") = False Then mintEuCountry = CInt(drLookup.Item("eu_country"))

                If drLookup.IsNull("country_of_origin") = False Then mintCountryOfOrigin = CInt(drLookup.Item("country_of_origin"))

                If drLookup.IsNull("eu_country_type") = False Then mstrEuCountryType = CStr(drLookup.Item("eu_country_type"))

                If drLookup.IsNull("country_of_origin_type") = False Then mstrCountryOfOriginType = CStr(drLookup.Item("country_of_origin_type"))

                If drLookup.IsNull("change_commodity_codes") = False Then mstrChangeCommodityCodes = CStr(drLookup.Item("change_commodity_codes"))

                If drLookup.IsNull("use_employee_delivery_address") = False Then mstrUseEmployeeDeliveryAddress = CStr(drLookup.Item("use_employee_delivery_address"))

                If drLookup.IsNull("use_employee_invoice_address") = False Then mstrUseEmployeeInvoiceAddress = CStr(drLookup.Item("use_employee_invoice_address"))

                If drLookup.IsNull("default_template") = False Then mintDefaultTemplate = CInt(drLookup.Item("default_template"))

                If drLookup.IsNull("must_use_template") = False Then mstrMustUseTemplate = CStr(drLookup.Item("must_use_template"))

                If drLookup.IsNull("confirm_delivery") = False Then mstrConfirmDelivery = CStr(drLookup.Item("confirm_delivery"))

                If drLookup.IsNull("invoice_for_account") = False Then mstrInvoiceForAccount = CStr(drLookup.Item("invoice_for_account"))

                If drLookup.IsNull("write_interface") = False Then mstrWriteInterface = CStr(drLookup.Item("write_interface"))

                If drLookup.IsNull("interface_for_account") = False Then mstrInterfaceForAccount = CStr(drLookup.Item("interface_for_account"))

                If drLookup.IsNull("post_match_inv_auth") = False Then mstrPostMatchInvAuth = CStr(drLookup.Item("post_match_inv_auth"))

                If drLookup.IsNull("days_to_due_date") = False Then mintDaysToDueDate = CInt(drLookup.Item("days_to_due_date"))

                If drLookup.IsNull("include_returns") = False Then mstrIncludeReturns = CStr(drLookup.Item("include_returns"))

                If drLookup.IsNull("docno_locking") = False Then mstrDocnoLocking = CStr(drLookup.Item("docno_locking"))

                If drLookup.IsNull("reqns_with_values") = False Then mstrReqnsWithValues = CStr(drLookup.Item("reqns_with_values"))

                If drLookup.IsNull("auth_reqns_no_acnt") = False Then mstrAuthReqnsNoAcnt = CStr(drLookup.Item("auth_reqns_no_acnt"))

                If drLookup.IsNull("REFERENCE_4") = False Then mstrReference4 = CStr(drLookup.Item("REFERENCE_4"))

                If drLookup.IsNull("REFERENCE_5") = False Then mstrReference5 = CStr(drLookup.Item("REFERENCE_5"))

                If drLookup.IsNull("REFERENCE_6") = False Then mstrReference6 = CStr(drLookup.Item("REFERENCE_6"))

                If drLookup.IsNull("export_key") = False Then mstrExportKey = CStr(drLookup.Item("export_key"))

                If drLookup.IsNull("default_from_subloc") = False Then mstrDefaultFromSubloc = CStr(drLookup.Item("default_from_subloc"))

                If drLookup.IsNull("default_to_subloc") = False Then mstrDefaultToSubloc = CStr(drLookup.Item("default_to_subloc"))

                If drLookup.IsNull("default_word_type") = False Then mintDefaultWordType = CInt(drLookup.Item("default_word_type"))

                ' Set only after every column has been read, so a conversion failure partway
                ' through the load leaves the result False.
                Retrieve = True

            End If
            sdaLookup = Nothing
            dsLookup = Nothing

        Catch ex As Exception

            ' Only the message is kept; the partly filled fields are not rolled back.
            mstrErrorMessage = ex.Message

        End Try
        ' Placed after the Try block, so it runs whether the load succeeded, found no row or
        ' threw.
        connSql.Close()

    End Function

    ''' <summary>
    ''' Passed unchanged to each SqlConnection that the data methods create; changing it affects the
    ''' next call only.
    ''' </summary>
    Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Written by the methods on failure and never cleared by them; a caller that checks it after a
    ''' call should reset it beforehand.
    ''' </summary>
    Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Key used by Save and Retrieve. Save may overwrite it with a generated identity, and
    ''' RetrieveTemplateFromLabel sets it before loading a template.
    ''' </summary>
    Property PrototypeNo() As Integer
        Get
            PrototypeNo = mintProtoTypeNo
        End Get
        Set(ByVal Value As Integer)
            mintProtoTypeNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save, and also used as the company filter by RetrieveTemplateFromLabel, so it
    ''' must be set before that method is called.
    ''' </summary>
    Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save, and also the lookup key that GetProgramModule sends to DSDBA.DOC_TYPES.
    ''' </summary>
    Property DocumentType() As String
        Get
            DocumentType = mstrDocumentType
        End Get
        Set(ByVal Value As String)
            mstrDocumentType = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save; RetrieveTemplateFromLabel matches only rows where this column holds 'T'.
    ''' </summary>
    Property TemplatePrototype() As String
        Get
            TemplatePrototype = mstrTemplatePrototype
        End Get
        Set(ByVal Value As String)
            mstrTemplatePrototype = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save; RetrieveTemplateFromLabel searches on this column together with the
    ''' company.
    ''' </summary>
    Property DocumentLabel() As String
        Get
            DocumentLabel = mstrDocumentLabel
        End Get
        Set(ByVal Value As String)
            mstrDocumentLabel = Value
        End Set
    End Property

    Property DocumentTitle() As String
        Get
            DocumentTitle = mstrDocumentTitle
        End Get
        Set(ByVal Value As String)
            mstrDocumentTitle = Value
        End Set
    End Property

    Property AutoIncrement() As String
        Get
            AutoIncrement = mstrAutoIncrement
        End Get
        Set(ByVal Value As String)
            mstrAutoIncrement = Value
        End Set
    End Property

    Property GoodsOrService() As String
        Get
            GoodsOrService = mstrGoodsOrService
        End Get
        Set(ByVal Value As String)
            mstrGoodsOrService = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved exactly as it is, so 0 is stored as 0 rather than NULL, unlike most numeric
    ''' properties.
    ''' </summary>
    Property StartRange() As Integer
        Get
            StartRange = mintStartRange
        End Get
        Set(ByVal Value As Integer)
            mintStartRange = Value
        End Set
    End Property

    Property EndRange() As Integer
        Get
            EndRange = mintEndRange
        End Get
        Set(ByVal Value As Integer)
            mintEndRange = Value
        End Set
    End Property

    ''' <summary>
    ''' Required text column; when it is empty, Save stops with an error message and returns 0.
    ''' </summary>
    Property Authorised() As String
        Get
            Authorised = mstrAuthorised
        End Get
        Set(ByVal Value As String)
            mstrAuthorised = Value
        End Set
    End Property

    Property Commitments() As String
        Get
            Commitments = mstrCommitments
        End Get
        Set(ByVal Value As String)
            mstrCommitments = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional; an empty value or Nothing is saved as NULL, and a NULL column leaves this property
    ''' unchanged on Retrieve.
    ''' </summary>
    Property Currency() As String
        Get
            Currency = mstrCurrency
        End Get
        Set(ByVal Value As String)
            mstrCurrency = Value
        End Set
    End Property

    Property Department() As String
        Get
            Department = mstrDepartment
        End Get
        Set(ByVal Value As String)
            mstrDepartment = Value
        End Set
    End Property

    Property TaxCode() As String
        Get
            TaxCode = mstrTaxCode
        End Get
        Set(ByVal Value As String)
            mstrTaxCode = Value
        End Set
    End Property

    Property Nominal() As String
        Get
            Nominal = mstrNominal
        End Get
        Set(ByVal Value As String)
            mstrNominal = Value
        End Set
    End Property

    Property Ledger() As String
        Get
            Ledger = mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property

    Property Account() As String
        Get
            Account = mstrAccount
        End Get
        Set(ByVal Value As String)
            mstrAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' A value of 0 counts as unset when saving and is written to the database as NULL.
    ''' </summary>
    Property Transport() As Int16
        Get
            Transport = mshtTransport
        End Get
        Set(ByVal Value As Int16)
            mshtTransport = Value
        End Set
    End Property

    Property DeliveryTerms() As Int16
        Get
            DeliveryTerms = mshtDeliveryTerms
        End Get
        Set(ByVal Value As Int16)
            mshtDeliveryTerms = Value
        End Set
    End Property

    Property ScheduleId() As String
        Get
            ScheduleId = mstrScheduleId
        End Get
        Set(ByVal Value As String)
            mstrScheduleId = Value
        End Set
    End Property

    ''' <summary>
    ''' Also readable as Reference(1) through the default indexed property below.
    ''' </summary>
    Property Reference1() As String
        Get
            Reference1 = mstrReference1
        End Get
        Set(ByVal Value As String)
            mstrReference1 = Value
        End Set
    End Property

    Property Reference2() As String
        Get
            Reference2 = mstrReference2
        End Get
        Set(ByVal Value As String)
            mstrReference2 = Value
        End Set
    End Property

    Property Reference3() As String
        Get
            Reference3 = mstrReference3
        End Get
        Set(ByVal Value As String)
            mstrReference3 = Value
        End Set
    End Property

    Property Comments() As String
        Get
            Comments = mstrComments
        End Get
        Set(ByVal Value As String)
            mstrComments = Value
        End Set
    End Property

    Property StockLocation() As String
        Get
            StockLocation = mstrStockLocation
        End Get
        Set(ByVal Value As String)
            mstrStockLocation = Value
        End Set
    End Property

    Property StockSublocation() As String
        Get
            StockSublocation = mstrStockSublocation
        End Get
        Set(ByVal Value As String)
            mstrStockSublocation = Value
        End Set
    End Property

    Property Subtype() As String
        Get
            Subtype = mstrSubtype
        End Get
        Set(ByVal Value As String)
            mstrSubtype = Value
        End Set
    End Property

    Property CalculateVat() As String
        Get
            CalculateVat = mstrCalculateVat
        End Get
        Set(ByVal Value As String)
            mstrCalculateVat = Value
        End Set
    End Property

    Property TransfFromLoc() As String
        Get
            TransfFromLoc = mstrTransfFromLoc
        End Get
        Set(ByVal Value As String)
            mstrTransfFromLoc = Value
        End Set
    End Property

    Property TransfFromSubloc() As String
        Get
            TransfFromSubloc = mstrTransfFromSubloc
        End Get
        Set(ByVal Value As String)
            mstrTransfFromSubloc = Value
        End Set
    End Property

    Property StockItemsModule() As String
        Get
            StockItemsModule = mstrStockItemsModule
        End Get
        Set(ByVal Value As String)
            mstrStockItemsModule = Value
        End Set
    End Property

    ''' <summary>
    ''' A discount of 0 is saved as NULL; any other value is written as given.
    ''' </summary>
    Property TradeDiscount() As Double
        Get
            TradeDiscount = mdblTradeDiscount
        End Get
        Set(ByVal Value As Double)
            mdblTradeDiscount = Value
        End Set
    End Property

    Property TransfFromDept() As String
        Get
            TransfFromDept = mstrTransfFromDept
        End Get
        Set(ByVal Value As String)
            mstrTransfFromDept = Value
        End Set
    End Property

    Property IssueToDept() As String
        Get
            IssueToDept = mstrIssueToDept
        End Get
        Set(ByVal Value As String)
            mstrIssueToDept = Value
        End Set
    End Property

    Property PostValues() As String
        Get
            PostValues = mstrPostValues
        End Get
        Set(ByVal Value As String)
            mstrPostValues = Value
        End Set
    End Property

    Property ItemSchedules() As String
        Get
            ItemSchedules = mstrItemSchedules
        End Get
        Set(ByVal Value As String)
            mstrItemSchedules = Value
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

    ''' <summary>
    ''' Zero is saved as NULL; any other number is written as it stands.
    ''' </summary>
    Property SeriesId() As Integer
        Get
            SeriesId = mintSeriesId
        End Get
        Set(ByVal Value As Integer)
            mintSeriesId = Value
        End Set
    End Property

    Property PriceListOnly() As String
        Get
            PriceListOnly = mstrPriceListOnly
        End Get
        Set(ByVal Value As String)
            mstrPriceListOnly = Value
        End Set
    End Property

    Property RequisitionXref() As String
        Get
            RequisitionXref = mstrRequisitionXref
        End Get
        Set(ByVal Value As String)
            mstrRequisitionXref = Value
        End Set
    End Property

    Property PrototypeItems() As String
        Get
            PrototypeItems = mstrPrototypeItems
        End Get
        Set(ByVal Value As String)
            mstrPrototypeItems = Value
        End Set
    End Property

    Property QuantityRequired() As String
        Get
            QuantityRequired = mstrQuantityRequired
        End Get
        Set(ByVal Value As String)
            mstrQuantityRequired = Value
        End Set
    End Property

    Property OpenOrder() As String
        Get
            OpenOrder = mstrOpenOrder
        End Get
        Set(ByVal Value As String)
            mstrOpenOrder = Value
        End Set
    End Property

    Property PostCostOfSales() As String
        Get
            PostCostOfSales = mstrPostCostOfSales
        End Get
        Set(ByVal Value As String)
            mstrPostCostOfSales = Value
        End Set
    End Property

    Property RestrictToDept() As String
        Get
            RestrictToDept = mstrRestrictToDept
        End Get
        Set(ByVal Value As String)
            mstrRestrictToDept = Value
        End Set
    End Property

    Property DefaultUserDept() As String
        Get
            DefaultUserDept = mstrDefaultUserDept
        End Get
        Set(ByVal Value As String)
            mstrDefaultUserDept = Value
        End Set
    End Property

    Property ManufDept() As String
        Get
            ManufDept = mstrManufDept
        End Get
        Set(ByVal Value As String)
            mstrManufDept = Value
        End Set
    End Property

    Property DynamicKitting() As String
        Get
            DynamicKitting = mstrDynamicKitting
        End Get
        Set(ByVal Value As String)
            mstrDynamicKitting = Value
        End Set
    End Property

    Property AutoMatch() As String
        Get
            AutoMatch = mstrAutoMatch
        End Get
        Set(ByVal Value As String)
            mstrAutoMatch = Value
        End Set
    End Property

    Property AutogenDespatch() As String
        Get
            AutogenDespatch = mstrAutogenDespatch
        End Get
        Set(ByVal Value As String)
            mstrAutogenDespatch = Value
        End Set
    End Property

    Property AutogenInvoice() As String
        Get
            AutogenInvoice = mstrAutogenInvoice
        End Get
        Set(ByVal Value As String)
            mstrAutogenInvoice = Value
        End Set
    End Property

    Property InvoiceTemplate() As Integer
        Get
            InvoiceTemplate = mintInvoiceTemplate
        End Get
        Set(ByVal Value As Integer)
            mintInvoiceTemplate = Value
        End Set
    End Property

    Property WriteReqnsToRef() As Integer
        Get
            WriteReqnsToRef = mintWriteReqnsToRef
        End Get
        Set(ByVal Value As Integer)
            mintWriteReqnsToRef = Value
        End Set
    End Property

    Property TransactionType() As String
        Get
            TransactionType = mstrTransactionType
        End Get
        Set(ByVal Value As String)
            mstrTransactionType = Value
        End Set
    End Property

    Property EuCountry() As Integer
        Get
            EuCountry = mintEuCountry
        End Get
        Set(ByVal Value As Integer)
            mintEuCountry = Value
        End Set
    End Property

    Property CountryOfOrigin() As Integer
        Get
            CountryOfOrigin = mintCountryOfOrigin
        End Get
        Set(ByVal Value As Integer)
            mintCountryOfOrigin = Value
        End Set
    End Property

    Property EuCountryType() As String
        Get
            EuCountryType = mstrEuCountryType
        End Get
        Set(ByVal Value As String)
            mstrEuCountryType = Value
        End Set
    End Property

    Property CountryOfOriginType() As String
        Get
            CountryOfOriginType = mstrCountryOfOriginType
        End Get
        Set(ByVal Value As String)
            mstrCountryOfOriginType = Value
        End Set
    End Property

    Property ChangeCommodityCodes() As String
        Get
            ChangeCommodityCodes = mstrChangeCommodityCodes
        End Get
        Set(ByVal Value As String)
            mstrChangeCommodityCodes = Value
        End Set
    End Property

    Property UseEmployeeDeliveryAddress() As String
        Get
            UseEmployeeDeliveryAddress = mstrUseEmployeeDeliveryAddress
        End Get
        Set(ByVal Value As String)
            mstrUseEmployeeDeliveryAddress = Value
        End Set
    End Property

    Property UseEmployeeInvoiceAddress() As String
        Get
            UseEmployeeInvoiceAddress = mstrUseEmployeeInvoiceAddress
        End Get
        Set(ByVal Value As String)
            mstrUseEmployeeInvoiceAddress = Value
        End Set
    End Property

    Property DefaultTemplate() As Integer
        Get
            DefaultTemplate = mintDefaultTemplate
        End Get
        Set(ByVal Value As Integer)
            mintDefaultTemplate = Value
        End Set
    End Property

    Property MustUseTemplate() As String
        Get
            MustUseTemplate = mstrMustUseTemplate
        End Get
        Set(ByVal Value As String)
            mstrMustUseTemplate = Value
        End Set
    End Property

    Property ConfirmDelivery() As String
        Get
            ConfirmDelivery = mstrConfirmDelivery
        End Get
        Set(ByVal Value As String)
            mstrConfirmDelivery = Value
        End Set
    End Property

    Property InvoiceForAccount() As String
        Get
            InvoiceForAccount = mstrInvoiceForAccount
        End Get
        Set(ByVal Value As String)
            mstrInvoiceForAccount = Value
        End Set
    End Property

    Property WriteInterface() As String
        Get
            WriteInterface = mstrWriteInterface
        End Get
        Set(ByVal Value As String)
            mstrWriteInterface = Value
        End Set
    End Property

    Property InterfaceForAccount() As String
        Get
            InterfaceForAccount = mstrInterfaceForAccount
        End Get
        Set(ByVal Value As String)
            mstrInterfaceForAccount = Value
        End Set
    End Property

    Property PostMatchInvAuth() As String
        Get
            PostMatchInvAuth = mstrPostMatchInvAuth
        End Get
        Set(ByVal Value As String)
            mstrPostMatchInvAuth = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved as NULL when it is 0, so a due date on the same day is stored in the same way as no
    ''' value at all.
    ''' </summary>
    Property DaysToDueDate() As Integer
        Get
            DaysToDueDate = mintDaysToDueDate
        End Get
        Set(ByVal Value As Integer)
            mintDaysToDueDate = Value
        End Set
    End Property

    Property IncludeReturns() As String
        Get
            IncludeReturns = mstrIncludeReturns
        End Get
        Set(ByVal Value As String)
            mstrIncludeReturns = Value
        End Set
    End Property

    Property DocnoLocking() As String
        Get
            DocnoLocking = mstrDocnoLocking
        End Get
        Set(ByVal Value As String)
            mstrDocnoLocking = Value
        End Set
    End Property

    Property ReqnsWithValues() As String
        Get
            ReqnsWithValues = mstrReqnsWithValues
        End Get
        Set(ByVal Value As String)
            mstrReqnsWithValues = Value
        End Set
    End Property

    Property AuthReqnsNoAcnt() As String
        Get
            AuthReqnsNoAcnt = mstrAuthReqnsNoAcnt
        End Get
        Set(ByVal Value As String)
            mstrAuthReqnsNoAcnt = Value
        End Set
    End Property


    ''' <summary>
    ''' Also readable as Reference(4); its column is REFERENCE_4 in both Save and Retrieve.
    ''' </summary>
    Property Reference4() As String
        Get
            Reference4 = mstrReference4
        End Get
        Set(ByVal Value As String)
            mstrReference4 = Value
        End Set
    End Property

    Property Reference5() As String
        Get
            Reference5 = mstrReference5
        End Get
        Set(ByVal Value As String)
            mstrReference5 = Value
        End Set
    End Property

    Property Reference6() As String
        Get
            Reference6 = mstrReference6
        End Get
        Set(ByVal Value As String)
            mstrReference6 = Value
        End Set
    End Property

    Property ExportKey() As String
        Get
            ExportKey = mstrExportKey
        End Get
        Set(ByVal Value As String)
            mstrExportKey = Value
        End Set
    End Property

    Property DefaultFromSubloc() As String
        Get
            DefaultFromSubloc = mstrDefaultFromSubloc
        End Get
        Set(ByVal Value As String)
            mstrDefaultFromSubloc = Value
        End Set
    End Property

    Property DefaultToSubloc() As String
        Get
            DefaultToSubloc = mstrDefaultToSubloc
        End Get
        Set(ByVal Value As String)
            mstrDefaultToSubloc = Value
        End Set
    End Property

    ''' <summary>
    ''' A value of 0 is saved as NULL.
    ''' </summary>
    Property DefaultWordType() As Integer
        Get
            DefaultWordType = mintDefaultWordType
        End Get
        Set(ByVal Value As Integer)
            mintDefaultWordType = Value
        End Set
    End Property

    ''' <summary>
    ''' Default property, so obj(3) returns Reference3. Indexes 1 to 6 map to Reference1 to
    ''' Reference6, and any other index, such as 0 or 7, returns "" instead of throwing. It has no
    ''' setter; values are set through the numbered properties.
    ''' </summary>
    Default ReadOnly Property Reference(ByVal index As Int16) As String
        Get
            Select Case index
                Case 1
                    Reference = Reference1
                Case 2
                    Reference = Reference2
                Case 3
                    Reference = Reference3
                Case 4
                    Reference = Reference4
                Case 5
                    Reference = Reference5
                Case 6
                    Reference = Reference6
                Case Else
                    Reference = ""
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Looks up MODULE in DSDBA.DOC_TYPES for the current DocumentType and stores it in
    ''' ProgramModule. DocumentType must be set first, for example by Retrieve or through the
    ''' property.
    ''' </summary>
    Public Sub GetProgramModule()
        'module to retrieve module of dcoument type

        Dim strSQL As String
        Dim connSQL As New SqlClient.SqlConnection
        connSQL.ConnectionString = mstrConnection
        ' As in Retrieve, the connection is opened outside the Try block, so an error while
        ' opening reaches the caller.
        connSQL.Open()
        Try
            strSQL = "SELECT MODULE" & " FROM DSDBA.DOC_TYPES" & " WHERE DOCUMENT_TYPE = @DocumentType" & vbNewLine

            Dim cmdLookup As New SqlClient.SqlCommand(strSQL, connSQL)
            ' The If operator binds "" in place of Nothing, so the parameter never receives a
            ' Nothing value.
            cmdLookup.Parameters.AddWithValue("@DocumentType", If(mstrDocumentType, ""))
            Dim sdaLookup As New SqlClient.SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            sdaLookup.SelectCommand = cmdLookup
            sdaLookup.Fill(dsLookup, "Lookup")
            ' When there is no matching row, or there is more than one, ProgramModule keeps its
            ' previous value and no error message is set.
            If dsLookup.Tables(0).Rows.Count = 1 Then

                ' Load the information
                Dim dr As DataRow
                dr = dsLookup.Tables(0).Rows(0)
                ' A NULL MODULE makes CStr throw, and the Catch then records the message while
                ' ProgramModule stays unchanged.
                mstrProgramModule = CStr(dr.Item("MODULE"))
            End If
            sdaLookup = Nothing
            dsLookup = Nothing

        Catch ex As Exception

            mstrErrorMessage = ex.Message

        End Try
        connSQL.Close()
    End Sub

    ''' <summary>
    ''' Setting this directly replaces the value GetProgramModule would supply; Save does not write
    ''' it to any table.
    ''' </summary>
    Property ProgramModule() As String
        Get
            ProgramModule = mstrProgramModule
        End Get
        Set(ByVal Value As String)
            mstrProgramModule = Value
        End Set
    End Property

    ''' <summary>
    ''' Finds the company's template prototype (TEMPLATE_PROTOTYPE 'T') with this DOCUMENT_LABEL
    ''' and loads it as Retrieve does. True only when exactly one template matches and loads.
    ''' </summary>
    Public Function RetrieveTemplateFromLabel(ByVal strLabel As String) As Boolean

        ' The result is set explicitly so that every path skipping the load, including a failed
        ' query, returns False.
        RetrieveTemplateFromLabel = False

        Dim strSQL As String
        ' The data set is created before the Try block so that the check after it can still run
        ' when Fill failed. In that case it holds no table, which the Tables.Count test guards.
        Dim dsLookup As New DataSet("dsLookup")

        Dim connSql As New SqlClient.SqlConnection
        connSql.ConnectionString = mstrConnection
        connSql.Open()
        Try
            strSQL = "SELECT prototype_no" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.PROTOTYPES" & vbNewLine
            strSQL = strSQL & " WHERE company = @company" & vbNewLine
            strSQL = strSQL & " AND document_label = @document_label" & vbNewLine
            ' The literal 'T' restricts the search to template rows, while company and label are
            ' passed as parameters.
            strSQL = strSQL & " AND template_prototype = 'T'"
            Dim cmdLookup As New SqlClient.SqlCommand(strSQL, connSql)
            ' Both parameters are coalesced so that a Nothing company or label is sent as "".
            ' Company comes from the current field, so it must be set before the call.
            cmdLookup.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            cmdLookup.Parameters.AddWithValue("@document_label", If(strLabel, ""))
            Dim sdaLookup As New SqlClient.SqlDataAdapter
            sdaLookup.SelectCommand = cmdLookup
            sdaLookup.Fill(dsLookup, "Lookup")
        Catch ex As Exception
            mstrErrorMessage = ex.Message
        End Try
        ' The connection is closed before the load because Retrieve opens and closes its own.
        connSql.Close()

        ' When no template matches, or more than one matches, PrototypeNo stays unchanged and the
        ' result remains False.
        If dsLookup.Tables.Count = 1 AndAlso dsLookup.Tables(0).Rows.Count = 1 Then
            ' The found number must replace PrototypeNo before Retrieve is called, because
            ' Retrieve selects by that field. Retrieve's True or False becomes this function's
            ' result.
            mintProtoTypeNo = CInt(dsLookup.Tables(0).Rows(0).Item("prototype_no"))
            RetrieveTemplateFromLabel = Retrieve()
        End If

    End Function

End Class
