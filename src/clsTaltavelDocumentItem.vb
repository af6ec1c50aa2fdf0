' Holds one line of the DSDBA.DOCUMENT_ITEMS table in private fields, exposes them as properties,
' and moves that line to and from SQL Server. Callers set ConnectString and the key fields
' (company, document number, item ID, replica sequence) first. Retrieve then fills the fields from
' the stored row, and Save writes them back, inserting when no row matches the key and updating
' the match otherwise. Save calls GetDocumentType to decide how a zero BOM sequence is stored, and
' RecalculateAveragePrice sets CostOfSales from the line and its DSDBA.DOC_ITEM_COMPS rows, which
' DeleteDocumentItemComponents clears and AddDocumentItemComponents fills. The methods that query
' the database open and close their own connections, and errors caught in their Try blocks come
' back as a False or empty result with the exception text in ErrorMessage.
Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' Each instance carries one document line's values and nothing that ties it to a document object,
''' so the key fields must be set, by the caller or by Retrieve, before Save,
''' RecalculateAveragePrice or either delete will find the intended rows.
''' </summary>
Public Class clsTaltavelDocumentItem
    ' Declare private variables
    Private mstrConnection As String
    ''' <summary>
    ''' Filled with a validation message from Save or with an exception's message by any method's
    ''' Catch; no method clears it when a later call succeeds, so a value here may come from an
    ''' earlier call or from an inner GetDocumentType lookup during a Save that still returned True.
    ''' </summary>
    Private mstrErrorMessage As String
    '
    Private mstrRow As String
    Private mstrKey As String
    Private mstrTempString As String

    ''' <summary>
    ''' Document number, item ID, replica sequence and company together form the four-part key used
    ''' by Save, by Retrieve's default mode, by RecalculateAveragePrice and by both delete methods;
    ''' two lines with the same item ID but different replica sequences are separate rows.
    ''' </summary>
    Private mstrDocumentNo As String
    Private mstrItemId As String
    Private mintReplicaItemSeq As Integer
    ''' <summary>
    ''' Description, company and status are the non-key columns Save treats as required; if any is
    ''' empty or Nothing, Save stops before writing anything.
    ''' </summary>
    Private mstrDescription As String
    Private mstrCompany As String
    Private mstrStatus As String
    ''' <summary>
    ''' Quantity, delivered quantity, price, home and document net values and VAT value are stored
    ''' as 0 when zero, while most other numeric fields below are stored as NULL when zero.
    ''' </summary>
    Private mdblQuantity As Double
    Private mstrNominal As String
    Private mstrBatchNo As String
    Private mdblDeliveredQuantity As Double
    Private mdblPrice As Double
    Private mdblHomeNetValue As Double
    Private mdblDocumentNetValue As Double
    Private mdblAccountNetValue As Double
    Private mdblNominalNetValue As Double
    Private mstrNominalCurrency As String
    Private mdblNominalExchRate As Double
    Private mdblVatValue As Double
    Private mstrTaxCode As String
    Private mdblTaxRate As Double
    Private mstrAccount As String
    Private mstrComplete As String
    Private mstrComments As String
    Private mstrStockSublocation As String
    Private mdblStocktakeQuantity As Double
    Private mstrContractNo As String
    Private mdblTradeDiscount As Double
    Private mstrObjects As String
    Private mintSpecId As Integer
    Private mstrInternalComments As String
    Private mdblCarriageValue As Double
    Private mstrUomCode As String
    Private mstrTransfFromNom As String
    Private mstrTransfFromAcc As String
    Private mstrDepartment As String
    Private mstrSchedDocumentNo As String
    Private mintSchedRepItemSeq As Integer
    ''' <summary>
    ''' DateTime fields start at the type's default value, which Save treats as "not set" and stores
    ''' as NULL.
    ''' </summary>
    Private mdtSchedDelyDate As DateTime
    Private mintSchedSeqNo As Integer
    Private mstrParentDocumentNo As String
    Private mintParentItemSeq As Integer
    Private mdblInvoicedQuantity As Double
    Private mdblReturnedQuantity As Double
    Private mdtDeliveryDate As DateTime
    Private mintProject1 As Integer
    Private mstrInvoicedViaGrn As String
    Private mstrInvoiceStatus As String
    ''' <summary>
    ''' Set by RecalculateAveragePrice from average prices; Save stores it as a number whatever its
    ''' value, so a zero cost is written as 0, not NULL.
    ''' </summary>
    Private mdblCostOfSales As Double
    Private mstrCosPostNominal As String
    Private mstrCosPostAccount As String
    Private mintLeadTime As Integer
    ''' <summary>
    ''' Written by Save without any test, so this column receives 0 rather than NULL when the field
    ''' is zero.
    ''' </summary>
    Private mdblOutstandingQty As Double
    ''' <summary>
    ''' When zero, Save stores 0 for a WO document and NULL for any other document type, which costs
    ''' an extra DOCUMENTS lookup on each such save.
    ''' </summary>
    Private mintBomSeq As Integer
    Private mstrDynKitItem As String
    Private mstrGenericItemType As String
    Private mstrReference As String
    Private mintLineNo As Integer
    Private mstrPrintDescription As String
    Private mdblEarlyPaymentDisc As Double
    Private mdblMass As Double
    Private mdblMassPerBaseUnit As Double
    Private mintCountryOfOrigin As Integer
    Private mstrCommodityCode As String
    Private mstrAllocateToProject As String
    Private mstrUpdateStock As String
    Private mdblAccountDelivered As Double
    Private mstrAccountComplete As String
    Private mstrAccountStatus As String
    Private mdblCancelledQuantity As Double
    Private mdblAccountQuantity As Double
    Private mstrAccountUom As String
    Private mstrSplitItem As String
    Private mstrTransfFromSubloc As String
    Private mdblDocumentPrice As Double
    Private mdblDocumentVatValue As Double
    Private mstrSupplyingLedger As String
    Private mstrSupplyingAccount As String
    Private mstrL3Account As String
    Private mdblOriginalNetPrice As Double
    Private mdblItemCost As Double
    Private mstrDiscountSource As String
    ''' <summary>
    ''' Filled only by Retrieve from document_item_id; Save never writes this column, so setting the
    ''' property has no effect on the stored row.
    ''' </summary>
    Private mintDocumentItemId As Integer
    Private mintRequisitioner As Integer
    Private mdtRequiredBy As DateTime
    Private mintDocumentParentItemId As Integer
    Private mdblDocNominalNetValue As Double
    Private mstrNominalMask As String
    Private mstrAccountMask As String
    Private mstrFromNominalMask As String
    Private mstrFromAccountMask As String
    Private mdblMarkup As Double
    Private mstrTransfFromL3Acc As String
    Private mstrL3AccountMask As String
    Private mstrFromL3AccountMask As String
    Private mdblNetRetailPrice As Double
    Private mstrSupplyingAccTitle As String
    Private mstrAutoDespatchRaised As String
    Private mstrPricePerUomCode As String
    Private mstrProcessItem As String
    Private mstrProcessCode As String
    Private mstrUserField1 As String
    Private mstrUserField2 As String
    Private mstrUserField3 As String
    Private mstrFullItemID As String    '130211  
    Private mdblOuterQty As Double      '11-04-13
    Private mstrlOuterUoM As String     '11-04-13
    Private mdblInnerQty As Double      '11-04-13
    Private mdblInnerConvFactor As Double '08-05-13
    Private mintContractItemID As Integer '24-06-13
    Private mstrCustomerItemID As String    '09-12-13
    Private mstrItemReference1 As String    '09-12-13
    Private mstrItemReference2 As String    '09-12-13
    Private mstrItemReference3 As String    '09-12-13
    Private mstrItemReference4 As String    '09-12-13
    Private mstrItemReference5 As String    '09-12-13
    Private mstrItemReference6 As String    '09-12-13
    ''' <summary>
    ''' Save writes this only when it is non-empty, so clearing the property does not clear the
    ''' stored code; Retrieve sets it to an empty string when the column is NULL.
    ''' </summary>
    Private mstrOverrideVatCode As String   '20-11-14
    ''' <summary>
    ''' Like the override code, Save skips this when empty; Retrieve loads N when the column is
    ''' NULL, so after a load it is seldom empty.
    ''' </summary>
    Private mstrManualItemVAT As String   '21-11-14
    '
    Public Function Save(Optional strOldItemID As String = "") As Boolean
        ' Writes every field to DOCUMENT_ITEMS through a DataSet and a SqlCommandBuilder: it
        ' selects the row by key, adds a new row when none comes back or edits the first one
        ' otherwise, assigns each column, and sends a single Update. Returns True only when
        ' exactly one row is affected. Passing strOldItemID locates the existing row under that ID
        ' and renames it to ItemId; with the default empty string, the row is located by ItemId
        ' itself. A failed required-field check or any exception leaves False and a message in
        ' ErrorMessage.
        Dim strSQL As String
        Dim cmdInsert As SqlCommand
        Dim dadInsert As SqlDataAdapter
        Dim dsInsert As DataSet
        'Get a row to insert into
        Dim drInsert As DataRow
        '
        Dim intRecordsAffected As Integer
        '
        Dim cnSave As New SqlConnection
        'Assume failure.
        Save = False
        '
        Try
            'Create a connection
            cnSave.ConnectionString = mstrConnection
            ' The connection is opened here, so Fill and the later Update both use this
            ' already-open connection, and the command builder's schema query runs on it too.
            cnSave.Open()
            'Build the SQL string
            strSQL = "SELECT *" & vbCrLf
            ' SELECT * gives the adapter every column of the table, which the DataRow assignments
            ' below need: a column name that the loaded table lacks throws, and the optional
            ' columns are therefore wrapped in their own Try blocks.
            strSQL &= " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
            If strOldItemID <> "" Then
                strSQL &= " AND ITEM_ID = @ItemId" & vbCrLf
            Else
                strSQL &= " AND ITEM_ID = @ItemId" & vbCrLf
            End If
            ' The key match is exact on all four parts, so a line whose replica sequence differs
            ' from the stored one is treated as new and inserted, not updated.
            strSQL &= " AND REPLICA_ITEM_SEQ = @ReplicaItemSeq"
            'Build the final components
            cmdInsert = New SqlCommand(strSQL, cnSave)
            ' If(..., "") sends an empty string when the field is Nothing, so the parameter always
            ' carries a value; an empty company or document number matches no row and the
            ' required-field checks further down then stop the insert.
            cmdInsert.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdInsert.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            ' When renaming, the old item ID drives the lookup; the new ID held in ItemId is only
            ' written into the found row further down.
            If strOldItemID <> "" Then
                cmdInsert.Parameters.AddWithValue("@ItemId", strOldItemID)
            Else
                cmdInsert.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            End If
            ' Zero is a valid replica sequence here and matches stored rows whose REPLICA_ITEM_SEQ
            ' is 0.
            cmdInsert.Parameters.AddWithValue("@ReplicaItemSeq", mintReplicaItemSeq)
            dadInsert = New SqlDataAdapter
            dsInsert = New DataSet("dsInsert")
            ' This SELECT loads the current row and is also the template from which the
            ' SqlCommandBuilder derives the INSERT and UPDATE that Update runs; generating the
            ' UPDATE depends on the selected table exposing a primary key or unique column.
            dadInsert.SelectCommand = cmdInsert
            'Fill the data set
            dadInsert.Fill(dsInsert, "Insert")
            'Create a new record in the data set
            Dim cmdInsBuilder As New SqlCommandBuilder(dadInsert)
            '
            Using cnSave
                'Get a row to insert into
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    ' NewRow uses the column layout that Fill loaded. The row is added to the
                    ' table at once, but the key checks that follow can still leave the method, in
                    ' which case Update is never reached and nothing is sent to the database.
                    drInsert = dsInsert.Tables(0).NewRow()
                    'New record - get data from the form
                    dsInsert.Tables(0).Rows.Add(drInsert)
                    '
                    'Required fields
                    'Primary Key
                    If mstrDocumentNo <> "" Then
                        ' Key columns are written only for a new row; an existing row keeps the
                        ' key it was read with, apart from the item ID rename handled in the
                        ' update branch.
                        drInsert("document_no") = mstrDocumentNo
                    Else
                        ' Exit Function leaves through the Using and the outer Finally, so the
                        ' connection is still disposed, the return value stays False and only this
                        ' message explains why.
                        mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                        Exit Function
                    End If
                    If mstrItemId <> "" Then
                        drInsert("item_id") = mstrItemId
                    Else
                        mstrErrorMessage = "The property for string field ItemId cannot be null."
                        Exit Function
                    End If
                    ' Written even when zero, since the replica sequence is part of the key and 0
                    ' is a legitimate value.
                    drInsert("replica_item_seq") = mintReplicaItemSeq
                    '
                Else
                    'Get a row to update
                    drInsert = dsInsert.Tables(0).Rows(0)
                    ' Example: strOldItemID = "A" and ItemId = "B" finds the row stored under A
                    ' and sets its ITEM_ID to B, so the generated UPDATE moves the line to the new
                    ' ID. If no row exists under A, the insert branch runs instead and creates a
                    ' row under B, leaving nothing renamed.
                    If strOldItemID <> "" Then
                        drInsert("ITEM_ID") = mstrItemId
                    End If
                End If
                '
                'Required fields
                If mstrDescription <> "" Then
                    ' These checks run on both the insert and update paths; VB compares a Nothing
                    ' string as equal to "", so an unset property fails the check the same way an
                    ' empty one does.
                    drInsert("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Exit Function
                End If
                If mstrCompany <> "" Then
                    ' On an update this writes back the same company the lookup used, so Save
                    ' cannot move a line to another company.
                    drInsert("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If
                If mstrStatus <> "" Then
                    drInsert("status") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Exit Function
                End If
                ' For a Double, Nothing is 0, so this is a non-zero test; both branches end in a
                ' number, so quantity is stored as 0 rather than NULL when zero.
                If mdblQuantity <> Nothing Then
                    drInsert("quantity") = mdblQuantity
                Else
                    drInsert("quantity") = 0
                End If

                'Optional fields
                'Nominal
                If mstrNominal <> "" Then
                    ' Pattern for the optional string columns: a non-empty value is written, and
                    ' an empty or Nothing string becomes DBNull, so these columns do not receive
                    ' empty strings from Save.
                    drInsert("nominal") = mstrNominal
                Else
                    drInsert("nominal") = DBNull.Value
                End If
                'Batchno
                If mstrBatchNo <> "" Then
                    drInsert("batch_no") = mstrBatchNo
                Else
                    drInsert("batch_no") = DBNull.Value
                End If
                'Deliveredquantity
                If mdblDeliveredQuantity <> Nothing Then
                    ' Delivered quantity, price, home and document net values and VAT value follow
                    ' Quantity and store 0, never NULL, when zero.
                    drInsert("delivered_quantity") = mdblDeliveredQuantity
                Else
                    drInsert("delivered_quantity") = 0
                End If
                'Price
                If mdblPrice <> Nothing Then
                    drInsert("price") = mdblPrice
                Else
                    drInsert("price") = 0
                End If
                'Homenetvalue
                If mdblHomeNetValue <> Nothing Then
                    drInsert("home_net_value") = mdblHomeNetValue
                Else
                    drInsert("home_net_value") = 0
                End If
                'Documentnetvalue
                If mdblDocumentNetValue <> Nothing Then
                    drInsert("document_net_value") = mdblDocumentNetValue
                Else
                    drInsert("document_net_value") = 0
                End If
                'Accountnetvalue
                If mdblAccountNetValue <> Nothing Then
                    ' From here on most numeric columns store NULL for zero: an AccountNetValue of
                    ' 0 writes DBNull while 12.5 writes 12.5. Once saved, a real zero and "not
                    ' set" look the same, and Retrieve then leaves the field at whatever value it
                    ' already held.
                    drInsert("account_net_value") = mdblAccountNetValue
                Else
                    drInsert("account_net_value") = DBNull.Value
                End If
                'Nominalnetvalue
                If mdblNominalNetValue <> Nothing Then
                    drInsert("nominal_net_value") = mdblNominalNetValue
                Else
                    drInsert("nominal_net_value") = DBNull.Value
                End If
                'Nominalcurrency
                If mstrNominalCurrency <> "" Then
                    drInsert("nominal_currency") = mstrNominalCurrency
                Else
                    drInsert("nominal_currency") = DBNull.Value
                End If
                'Nominalexchrate
                If mdblNominalExchRate <> Nothing Then
                    ' A zero exchange rate is stored as NULL rather than 0, so callers that divide
                    ' by the stored rate see NULL, not a zero divisor.
                    drInsert("nominal_exch_rate") = mdblNominalExchRate
                Else
                    drInsert("nominal_exch_rate") = DBNull.Value
                End If
                'Vatvalue
                If mdblVatValue <> Nothing Then
                    drInsert("vat_value") = mdblVatValue
                Else
                    drInsert("vat_value") = 0
                End If
                'Taxcode
                If mstrTaxCode <> "" Then
                    ' With a tax code present, the rate is written unconditionally, so a code with
                    ' rate 0 stores 0.
                    drInsert("tax_code") = mstrTaxCode
                    drInsert("tax_rate") = mdblTaxRate
                Else
                    'If no tax sub type is present on the line don't add the vat code.
                    'This is because the values do not get updated from the purchase router by design
                    'and will flag an error in system admin. This is on the orders and enquiries line
                    'If we are going to clear out the data en-route they should not be placed on the
                    'taltavel line either.
                    drInsert("tax_code") = System.DBNull.Value
                    If mdblTaxRate <> Nothing Then
                        ' Without a tax code, the rate is kept only when non-zero: TaxCode "" with
                        ' TaxRate 20 stores NULL and 20, while TaxCode "" with TaxRate 0 stores
                        ' NULL and NULL.
                        drInsert("tax_rate") = mdblTaxRate
                    Else
                        drInsert("tax_rate") = DBNull.Value
                    End If
                End If
                'Account
                If mstrAccount <> "" Then
                    drInsert("account") = mstrAccount
                Else
                    drInsert("account") = DBNull.Value
                End If
                'Complete
                If mstrComplete <> "" Then
                    drInsert("complete") = mstrComplete
                Else
                    drInsert("complete") = DBNull.Value
                End If
                'Comments
                If mstrComments <> "" Then
                    drInsert("comments") = mstrComments
                Else
                    drInsert("comments") = DBNull.Value
                End If
                'Stocksublocation
                If mstrStockSublocation <> "" Then
                    drInsert("stock_sublocation") = mstrStockSublocation
                Else
                    drInsert("stock_sublocation") = DBNull.Value
                End If
                'Stocktakequantity
                If mdblStocktakeQuantity <> Nothing Then
                    ' Stocktake quantity, unlike the delivered quantity above, becomes NULL when
                    ' zero.
                    drInsert("stocktake_quantity") = mdblStocktakeQuantity
                Else
                    drInsert("stocktake_quantity") = DBNull.Value
                End If
                'Contractno
                If mstrContractNo <> "" Then
                    drInsert("contract_no") = mstrContractNo
                Else
                    drInsert("contract_no") = DBNull.Value
                End If
                'Tradediscount
                If mdblTradeDiscount <> Nothing Then
                    drInsert("trade_discount") = mdblTradeDiscount
                Else
                    drInsert("trade_discount") = DBNull.Value
                End If
                'Objects
                If mstrObjects <> "" Then
                    drInsert("objects") = mstrObjects
                Else
                    drInsert("objects") = DBNull.Value
                End If
                'Specid
                If mintSpecId <> Nothing Then
                    ' Integer fields use the same test, since Nothing is 0 for an Integer: a spec
                    ' ID of 0 is stored as NULL.
                    drInsert("spec_id") = mintSpecId
                Else
                    drInsert("spec_id") = DBNull.Value
                End If
                'Internalcomments
                If mstrInternalComments <> "" Then
                    drInsert("internal_comments") = mstrInternalComments
                Else
                    drInsert("internal_comments") = DBNull.Value
                End If
                'Carriagevalue
                If mdblCarriageValue <> Nothing Then
                    drInsert("carriage_value") = mdblCarriageValue
                Else
                    drInsert("carriage_value") = DBNull.Value
                End If
                'Uomcode
                If mstrUomCode <> "" Then
                    drInsert("uom_code") = mstrUomCode
                Else
                    drInsert("uom_code") = DBNull.Value
                End If
                'Transffromnom
                If mstrTransfFromNom <> "" Then
                    drInsert("transf_from_nom") = mstrTransfFromNom
                Else
                    drInsert("transf_from_nom") = DBNull.Value
                End If
                'Transffromacc
                If mstrTransfFromAcc <> "" Then
                    drInsert("transf_from_acc") = mstrTransfFromAcc
                Else
                    drInsert("transf_from_acc") = DBNull.Value
                End If
                'Department
                If mstrDepartment <> "" Then
                    drInsert("department") = mstrDepartment
                Else
                    drInsert("department") = DBNull.Value
                End If
                'Scheddocumentno
                If mstrSchedDocumentNo <> "" Then
                    drInsert("sched_document_no") = mstrSchedDocumentNo
                Else
                    drInsert("sched_document_no") = DBNull.Value
                End If
                'Schedrepitemseq
                If mintSchedRepItemSeq <> Nothing Then
                    ' A scheduled replica sequence of 0 is stored as NULL, even though 0 is a
                    ' valid value for the line's own replica sequence.
                    drInsert("sched_rep_item_seq") = mintSchedRepItemSeq
                Else
                    drInsert("sched_rep_item_seq") = DBNull.Value
                End If
                'Scheddelydate
                If mdtSchedDelyDate <> Nothing Then
                    ' For a DateTime, Nothing is the type's default value, so an unset date, such
                    ' as one on a fresh object or one whose column was NULL on Retrieve, is stored
                    ' as NULL.
                    drInsert("sched_dely_date") = mdtSchedDelyDate
                Else
                    drInsert("sched_dely_date") = DBNull.Value
                End If
                'Schedseqno
                If mintSchedSeqNo <> Nothing Then
                    drInsert("sched_seq_no") = mintSchedSeqNo
                Else
                    drInsert("sched_seq_no") = DBNull.Value
                End If
                'Parentdocumentno
                If mstrParentDocumentNo <> "" Then
                    drInsert("parent_document_no") = mstrParentDocumentNo
                Else
                    drInsert("parent_document_no") = DBNull.Value
                End If
                'Parentitemseq
                If mintParentItemSeq <> Nothing Then
                    ' A parent item sequence of 0 is stored as NULL, in the same way as the
                    ' scheduled sequence.
                    drInsert("parent_item_seq") = mintParentItemSeq
                Else
                    drInsert("parent_item_seq") = DBNull.Value
                End If
                'Invoicedquantity
                If mdblInvoicedQuantity <> Nothing Then
                    drInsert("invoiced_quantity") = mdblInvoicedQuantity
                Else
                    drInsert("invoiced_quantity") = DBNull.Value
                End If
                'Returnedquantity
                If mdblReturnedQuantity <> Nothing Then
                    drInsert("returned_quantity") = mdblReturnedQuantity
                Else
                    drInsert("returned_quantity") = DBNull.Value
                End If
                'Deliverydate
                If mdtDeliveryDate <> Nothing Then
                    ' The delivery date follows the same rule: it is stored only when it differs
                    ' from the default DateTime.
                    drInsert("delivery_date") = mdtDeliveryDate
                Else
                    drInsert("delivery_date") = DBNull.Value
                End If
                'Project1
                If mintProject1 <> Nothing Then
                    drInsert("project1") = mintProject1
                Else
                    drInsert("project1") = DBNull.Value
                End If
                'Invoicedviagrn
                If mstrInvoicedViaGrn <> "" Then
                    drInsert("invoiced_via_grn") = mstrInvoicedViaGrn
                Else
                    drInsert("invoiced_via_grn") = DBNull.Value
                End If
                'Invoicestatus
                If mstrInvoiceStatus <> "" Then
                    drInsert("invoice_status") = mstrInvoiceStatus
                Else
                    drInsert("invoice_status") = DBNull.Value
                End If
                'Costofsales
                If mdblCostOfSales <> Nothing Then
                    ' Both branches write the field, so cost of sales is stored as a number even
                    ' when zero, matching what RecalculateAveragePrice produces.
                    drInsert("cost_of_sales") = mdblCostOfSales
                Else
                    drInsert("cost_of_sales") = mdblCostOfSales
                End If
                'Cospostnominal
                If mstrCosPostNominal <> "" Then
                    drInsert("cos_post_nominal") = mstrCosPostNominal
                Else
                    drInsert("cos_post_nominal") = DBNull.Value
                End If
                'Cospostaccount
                If mstrCosPostAccount <> "" Then
                    drInsert("cos_post_account") = mstrCosPostAccount
                Else
                    drInsert("cos_post_account") = DBNull.Value
                End If
                'Leadtime
                If mintLeadTime <> Nothing Then
                    drInsert("lead_time") = mintLeadTime
                Else
                    drInsert("lead_time") = DBNull.Value
                End If
                ' No test here: a zero outstanding quantity is stored as 0.
                drInsert("outstanding_qty") = mdblOutstandingQty
                'Bomseq
                If mintBomSeq <> Nothing Then
                    ' A non-zero BOM sequence is stored as it stands whatever the document type.
                    drInsert("bom_seq") = mintBomSeq
                Else
                    'Bom Seq can now be populated on the DIs created for KIT WOs
                    If GetDocumentType() = "WO" Then
                        ' Reached only when BomSeq is 0. GetDocumentType queries DOCUMENTS for
                        ' this company and document number on its own connection. A WO document
                        ' stores 0 here; any other type, a missing document or a failed lookup
                        ' (which returns "" and sets ErrorMessage) stores NULL.
                        drInsert("bom_seq") = mintBomSeq
                    Else
                        drInsert("bom_seq") = DBNull.Value
                    End If
                End If
                'Dynkititem
                If mstrDynKitItem <> "" Then
                    drInsert("dyn_kit_item") = mstrDynKitItem
                Else
                    drInsert("dyn_kit_item") = DBNull.Value
                End If
                'Genericitemtype
                If mstrGenericItemType <> "" Then
                    drInsert("generic_item_type") = mstrGenericItemType
                Else
                    drInsert("generic_item_type") = DBNull.Value
                End If
                'Reference
                If mstrReference <> "" Then
                    drInsert("reference") = mstrReference
                Else
                    drInsert("reference") = DBNull.Value
                End If
                'Lineno
                If mintLineNo <> Nothing Then
                    ' A line number of 0 is stored as NULL, and a NULL LINE_NO is not matched by
                    ' Retrieve's line-number query.
                    drInsert("line_no") = mintLineNo
                Else
                    drInsert("line_no") = DBNull.Value
                End If
                'Printdescription
                If mstrPrintDescription <> "" Then
                    drInsert("print_description") = mstrPrintDescription
                Else
                    drInsert("print_description") = DBNull.Value
                End If
                'Earlypaymentdisc
                If mdblEarlyPaymentDisc <> Nothing Then
                    drInsert("early_payment_disc") = mdblEarlyPaymentDisc
                Else
                    drInsert("early_payment_disc") = DBNull.Value
                End If
                'Mass
                If mdblMass <> Nothing Then
                    drInsert("mass") = mdblMass
                Else
                    drInsert("mass") = DBNull.Value
                End If
                'MassPerBaseUnit
                If mdblMassPerBaseUnit <> Nothing Then
                    drInsert("mass_per_base_unit") = mdblMassPerBaseUnit
                Else
                    drInsert("mass_per_base_unit") = DBNull.Value
                End If
                'CountryOfOrigin
                If mintCountryOfOrigin <> Nothing Then
                    ' A country of origin of 0 is stored as NULL.
                    drInsert("country_of_origin") = mintCountryOfOrigin
                Else
                    drInsert("country_of_origin") = DBNull.Value
                End If
                'CommodityCode
                If mstrCommodityCode <> "" Then
                    drInsert("commodity_code") = mstrCommodityCode
                Else
                    drInsert("commodity_code") = DBNull.Value
                End If
                'Allocatetoproject
                If mstrAllocateToProject <> "" Then
                    drInsert("allocate_to_project") = mstrAllocateToProject
                Else
                    drInsert("allocate_to_project") = DBNull.Value
                End If
                'Updatestock
                If mstrUpdateStock <> "" Then
                    drInsert("update_stock") = mstrUpdateStock
                Else
                    drInsert("update_stock") = DBNull.Value
                End If
                'Accountdelivered
                If mdblAccountDelivered <> Nothing Then
                    ' Account quantities follow the NULL-for-zero rule, unlike the document
                    ' quantity columns near the top.
                    drInsert("account_delivered") = mdblAccountDelivered
                Else
                    drInsert("account_delivered") = DBNull.Value
                End If
                'Accountcomplete
                If mstrAccountComplete <> "" Then
                    drInsert("account_complete") = mstrAccountComplete
                Else
                    drInsert("account_complete") = DBNull.Value
                End If
                'Accountstatus
                If mstrAccountStatus <> "" Then
                    drInsert("account_status") = mstrAccountStatus
                Else
                    drInsert("account_status") = DBNull.Value
                End If
                'Cancelledquantity
                If mdblCancelledQuantity <> Nothing Then
                    drInsert("cancelled_quantity") = mdblCancelledQuantity
                Else
                    drInsert("cancelled_quantity") = DBNull.Value
                End If
                'Accountquantity
                If mdblAccountQuantity <> Nothing Then
                    drInsert("account_quantity") = mdblAccountQuantity
                Else
                    drInsert("account_quantity") = DBNull.Value
                End If
                'Accountuom
                If mstrAccountUom <> "" Then
                    drInsert("account_uom") = mstrAccountUom
                Else
                    drInsert("account_uom") = DBNull.Value
                End If
                'Splititem
                If mstrSplitItem <> "" Then
                    drInsert("split_item") = mstrSplitItem
                Else
                    drInsert("split_item") = DBNull.Value
                End If
                'Transffromsubloc
                If mstrTransfFromSubloc <> "" Then
                    drInsert("transf_from_subloc") = mstrTransfFromSubloc
                Else
                    drInsert("transf_from_subloc") = DBNull.Value
                End If
                'Documentprice
                If mdblDocumentPrice <> Nothing Then
                    ' Document price is stored as NULL when zero, whereas price is stored as 0, so
                    ' the two columns can differ for a zero-priced line.
                    drInsert("document_price") = mdblDocumentPrice
                Else
                    drInsert("document_price") = DBNull.Value
                End If
                'documentvatvalue
                If mdblDocumentVatValue <> Nothing Then
                    drInsert("document_vat_value") = mdblDocumentVatValue
                Else
                    drInsert("document_vat_value") = DBNull.Value
                End If
                'Supplyingledger
                If mstrSupplyingLedger <> "" Then
                    drInsert("supplying_ledger") = mstrSupplyingLedger
                Else
                    drInsert("supplying_ledger") = DBNull.Value
                End If
                'Supplyingaccount
                If mstrSupplyingAccount <> "" Then
                    drInsert("supplying_account") = mstrSupplyingAccount
                Else
                    drInsert("supplying_account") = DBNull.Value
                End If
                'l3_account
                If mstrL3Account <> "" Then
                    drInsert("l3_account") = mstrL3Account
                Else
                    drInsert("l3_account") = DBNull.Value
                End If
                'originalnetprice
                If mdblOriginalNetPrice <> Nothing Then
                    ' Original net price and item cost store NULL when zero, so a free item and an
                    ' unpriced item are stored alike.
                    drInsert("original_net_price") = mdblOriginalNetPrice
                Else
                    drInsert("original_net_price") = DBNull.Value
                End If
                'Itemcost
                If mdblItemCost <> Nothing Then
                    drInsert("item_cost") = mdblItemCost
                Else
                    drInsert("item_cost") = DBNull.Value
                End If
                'Discountsource
                If mstrDiscountSource <> "" Then
                    drInsert("Discount_Source") = mstrDiscountSource
                Else
                    drInsert("Discount_Source") = DBNull.Value
                End If
                'Requisitioner
                If mintRequisitioner <> Nothing Then
                    ' A requisitioner of 0 is stored as NULL.
                    drInsert("requisitioner") = mintRequisitioner
                Else
                    drInsert("requisitioner") = DBNull.Value
                End If
                'Requiredby
                If mdtRequiredBy <> Nothing Then
                    ' The required-by date follows the default-DateTime rule and becomes NULL when
                    ' unset.
                    drInsert("required_by") = mdtRequiredBy
                Else
                    drInsert("required_by") = DBNull.Value
                End If
                'Documentparentitemid
                If mintDocumentParentItemId <> Nothing Then
                    ' A parent item ID of 0 is stored as NULL.
                    drInsert("document_parent_item_id") = mintDocumentParentItemId
                Else
                    drInsert("document_parent_item_id") = DBNull.Value
                End If
                'Docnominalnetvalue
                If mdblDocNominalNetValue <> Nothing Then
                    drInsert("doc_nominal_net_value") = mdblDocNominalNetValue
                Else
                    drInsert("doc_nominal_net_value") = DBNull.Value
                End If
                'Nominalmask
                If mstrNominalMask <> "" Then
                    drInsert("nominal_mask") = mstrNominalMask
                Else
                    drInsert("nominal_mask") = DBNull.Value
                End If
                'Accountmask
                If mstrAccountMask <> "" Then
                    drInsert("account_mask") = mstrAccountMask
                Else
                    drInsert("account_mask") = DBNull.Value
                End If
                'Fromnominalmask
                If mstrFromNominalMask <> "" Then
                    drInsert("from_nominal_mask") = mstrFromNominalMask
                Else
                    drInsert("from_nominal_mask") = DBNull.Value
                End If
                'Fromaccountmask
                If mstrFromAccountMask <> "" Then
                    drInsert("from_account_mask") = mstrFromAccountMask
                Else
                    drInsert("from_account_mask") = DBNull.Value
                End If
                'Markup
                If mdblMarkup <> Nothing Then
                    ' A zero markup is stored as NULL.
                    drInsert("markup") = mdblMarkup
                Else
                    drInsert("markup") = DBNull.Value
                End If
                'TransfFromL3Acc
                If mstrTransfFromL3Acc <> "" Then
                    drInsert("transf_from_l3_acc") = mstrTransfFromL3Acc
                Else
                    drInsert("transf_from_l3_acc") = DBNull.Value
                End If
                'L3AccountMask
                If mstrL3AccountMask <> "" Then
                    drInsert("l3_account_mask") = mstrL3AccountMask
                Else
                    drInsert("l3_account_mask") = DBNull.Value
                End If
                'FromL3AccountMask
                If mstrFromL3AccountMask <> "" Then
                    drInsert("from_l3_account_mask") = mstrFromL3AccountMask
                Else
                    drInsert("from_l3_account_mask") = DBNull.Value
                End If
                'Netretailprice
                If mdblNetRetailPrice <> Nothing Then
                    ' A zero net retail price is stored as NULL, the same as the other prices
                    ' apart from price.
                    drInsert("net_retail_price") = mdblNetRetailPrice
                Else
                    drInsert("net_retail_price") = DBNull.Value
                End If
                'Supplyingacctitle
                If mstrSupplyingAccTitle <> "" Then
                    drInsert("supplying_acc_title") = mstrSupplyingAccTitle
                Else
                    drInsert("supplying_acc_title") = DBNull.Value
                End If
                'Autodespatchraised
                If mstrAutoDespatchRaised <> "" Then
                    drInsert("auto_despatch_raised") = mstrAutoDespatchRaised
                Else
                    drInsert("auto_despatch_raised") = DBNull.Value
                End If
                'Priceperuomcode
                If mstrPricePerUomCode <> "" Then
                    drInsert("price_per_uom_code") = mstrPricePerUomCode
                Else
                    drInsert("price_per_uom_code") = DBNull.Value
                End If
                'Only introduced for one customer so in a try catch
                Try
                    'Processitem
                    If mstrProcessItem <> "" Then
                        ' Assigning to a column name the loaded table lacks throws; the Catch
                        ' swallows it. Because these five columns share one Try, a missing
                        ' PROCESS_ITEM column also means the four columns after it are not
                        ' written.
                        drInsert("PROCESS_ITEM") = mstrProcessItem
                    Else
                        drInsert("PROCESS_ITEM") = DBNull.Value
                    End If
                    'Processcode
                    If mstrProcessCode <> "" Then
                        drInsert("PROCESS_CODE") = mstrProcessCode
                    Else
                        drInsert("PROCESS_CODE") = DBNull.Value
                    End If
                    'Userfield1
                    If mstrUserField1 <> "" Then
                        drInsert("USERFIELD1") = mstrUserField1
                    Else
                        drInsert("USERFIELD1") = DBNull.Value
                    End If
                    'Userfield2
                    If mstrUserField2 <> "" Then
                        drInsert("USERFIELD2") = mstrUserField2
                    Else
                        drInsert("USERFIELD2") = DBNull.Value
                    End If
                    'Userfield3
                    If mstrUserField3 <> "" Then
                        drInsert("USERFIELD3") = mstrUserField3
                    Else
                        drInsert("USERFIELD3") = DBNull.Value
                    End If
                Catch ex As Exception
                    ' Don't do anything the process item column would NOT exist in the normal system
                End Try
                'fullitemid
                Try
                    'Fullitemid - 130211
                    If mstrFullItemID <> "" Then
                        ' In its own Try, so a missing FULL_ITEM_ID column does not stop the later
                        ' optional groups.
                        drInsert("FULL_ITEM_ID") = mstrFullItemID
                    Else
                        drInsert("FULL_ITEM_ID") = DBNull.Value
                    End If
                Catch ex As Exception
                    ' Don't do anything the full item id column would NOT exist in the normal system
                End Try
                'Outer QTY, Outer UOM, Inner QTY
                Try
                    If mdblOuterQty <> Nothing Then
                        ' Outer and inner quantities, outer unit, conversion factor and contract
                        ' item ID share one Try, so the first missing column in this order skips
                        ' every column after it in the group.
                        drInsert("outer_qty") = mdblOuterQty
                    Else
                        drInsert("outer_qty") = DBNull.Value
                    End If
                    If mstrlOuterUoM <> "" Then
                        drInsert("outer_uom") = mstrlOuterUoM
                    Else
                        drInsert("outer_uom") = DBNull.Value
                    End If
                    If mdblInnerQty <> Nothing Then
                        drInsert("inner_qty") = mdblInnerQty
                    Else
                        drInsert("inner_qty") = DBNull.Value
                    End If
                    ' 08-05-13 Inner Conversion Factor
                    If mdblInnerConvFactor <> Nothing Then
                        drInsert("inner_conv_factor") = mdblInnerConvFactor
                    Else
                        drInsert("inner_conv_factor") = DBNull.Value
                    End If

                    'ContractItemID
                    If mintContractItemID <> Nothing Then
                        ' Retrieve searches on this column in its contract mode; a contract item
                        ' ID of 0 is stored as NULL and so cannot be found that way.
                        drInsert("contract_itemID") = mintContractItemID
                    Else
                        drInsert("contract_itemID") = DBNull.Value
                    End If
                Catch ex As Exception
                    ' Don't do anything the columns would NOT exist in the normal system
                End Try
                'CustomerItemID
                Try
                    'CustomerItemID - 091213
                    If mstrCustomerItemID <> "" Then
                        ' In its own Try, so a missing CUSTOMER_ITEM_ID column does not affect the
                        ' item references.
                        drInsert("CUSTOMER_ITEM_ID") = mstrCustomerItemID
                    Else
                        drInsert("CUSTOMER_ITEM_ID") = DBNull.Value
                    End If
                Catch ex As Exception
                    ' Don't do anything the customer item id column would NOT exist in the normal system
                End Try

                'Item references - 091113
                Try
                    If mstrItemReference1 <> "" Then
                        ' The six item references are written in order inside one Try, so a
                        ' missing item_reference_N column also leaves the higher-numbered
                        ' references unwritten.
                        drInsert("item_reference_1") = mstrItemReference1
                    Else
                        drInsert("item_reference_1") = DBNull.Value
                    End If
                    If mstrItemReference2 <> "" Then
                        drInsert("item_reference_2") = mstrItemReference2
                    Else
                        drInsert("item_reference_2") = DBNull.Value
                    End If
                    If mstrItemReference3 <> "" Then
                        drInsert("item_reference_3") = mstrItemReference3
                    Else
                        drInsert("item_reference_3") = DBNull.Value
                    End If

                    If mstrItemReference4 <> "" Then
                        drInsert("item_reference_4") = mstrItemReference4
                    Else
                        drInsert("item_reference_4") = DBNull.Value
                    End If
                    If mstrItemReference5 <> "" Then
                        drInsert("item_reference_5") = mstrItemReference5
                    Else
                        drInsert("item_reference_5") = DBNull.Value
                    End If
                    If mstrItemReference6 <> "" Then
                        drInsert("item_reference_6") = mstrItemReference6
                    Else
                        drInsert("item_reference_6") = DBNull.Value
                    End If

                Catch ex As Exception
                    ' Don't do anything the item references columns would NOT exist in the normal system
                End Try
                'Override VAT Code - 20-11-14
                Try
                    'Dont update if null
                    If mstrOverrideVatCode <> "" Then
                        ' There is no Else branch: an empty override code leaves the column as it
                        ' was loaded, so on an update the stored code survives, and on an insert
                        ' the new row keeps its initial value.
                        drInsert("override_vat_code") = mstrOverrideVatCode
                    End If
                Catch ex As Exception
                    ' Don't do anything the override vat code column would NOT exist in the normal system
                End Try
                'Manual Item VAT Code - 21-11-14
                Try
                    'Manual Item VAT - 211114
                    If mstrManualItemVAT <> "" Then
                        ' The same skip-when-empty rule applies, and since Retrieve loads N for a
                        ' NULL flag, a line that was loaded and then saved carries N.
                        drInsert("manual_item_VAT") = mstrManualItemVAT
                    End If
                Catch ex As Exception
                    ' Don't do anything the manual item vat column would NOT exist in the normal system
                End Try

                ' Update runs the generated INSERT or UPDATE for the changed row and returns the
                ' count of rows affected. A failure in that statement, such as a constraint
                ' violation or the optimistic concurrency check on original values finding no row,
                ' throws into the Catch below, so Save stays False.
                intRecordsAffected = dadInsert.Update(dsInsert, "Insert")
                'Set success
                If intRecordsAffected = 1 Then
                    ' Any count other than one, including zero, leaves Save False with no message
                    ' set.
                    Save = True
                End If
            End Using
            'Clear up
            dadInsert = Nothing
            dsInsert = Nothing

        Catch e As Exception
            'An error has been found
            mstrErrorMessage = e.Message
        Finally
            'Tidy up
            cnSave.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Loads one DOCUMENT_ITEMS row into the fields, chosen in one of three ways. With
    ''' blnFromLineNo, it matches company, document number and LINE_NO. Otherwise, with
    ''' blnLoadFromContractItemID, it matches CONTRACT_ITEMID and the parent document's
    ''' DOCUMENT_TYPE. Otherwise it uses the four-part key. It succeeds only when exactly one row
    ''' matches; none or several return False without any message. intSeafoodProductID matters only
    ''' in contract mode.
    ''' </summary>
    Public Function Retrieve(Optional ByVal blnLoadFromContractItemID As Boolean = False, Optional ByVal intContractItemID As Integer = 0, Optional ByVal strDocumentType As String = "", Optional ByVal intSeafoodProductID As Integer = 0, Optional blnFromLineNo As Boolean = False) As Boolean
        Dim strSQL As String                'Stores the SQL string
        Dim cmdLookup As SqlCommand         'SQL command object
        Dim dadLookup As SqlDataAdapter     'SQL data adapter
        Dim dsLookup As DataSet             'SQL output data set
        Dim drLookup As DataRow             'SQL data row

        'Assume failure.
        Retrieve = False
        ' Created before the Try so the Finally can dispose it even if Open throws.
        Dim cnLookup As New SqlConnection
        Try
            'Create a connection
            cnLookup.ConnectionString = mstrConnection
            cnLookup.Open()
            'Build the SQL string
            strSQL = "SELECT DI.*" & vbCrLf
            strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            ' WOs can be regenerated from existing WOs that have already been invoiced.
            ' In order to differntiate the DIs that are sourced from the earlier WOs a lookup based on the children
            ' ITEM_ID can be used but difficult it is available on the renerated INVOICEs.
            ' Therefore the CONTRACT ITEM ID from the DI can be used instead, but need to look on invoices
            ' becuase it is not present in the generated Works order from SAP - 260913
            ' Also bring in by other document types when supplier update comes in for orders, despatch notes etc.
            ' Estimate lines are excluded for seafood products
            If blnFromLineNo Then
                ' Line-number mode uses LineNo, Company and DocumentNo, which must be set first;
                ' it takes precedence, so the contract flag is ignored when both flags are True.
                strSQL &= " WHERE DI.COMPANY = @Company" & vbCrLf
                strSQL &= " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
                strSQL &= " AND DI.LINE_NO = @LineNo"
            Else
                If blnLoadFromContractItemID Then
                    ' The join to DOCUMENTS exists so the document type can be filtered. In this
                    ' mode the object's company and document number are not used, so the search
                    ' covers every company and document. Example: Retrieve(True, 57, "WO") loads
                    ' the single WO line carrying contract item 57; if two WO lines carry it,
                    ' Retrieve returns False.
                    strSQL &= " INNER JOIN DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL &= " ON D.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL &= " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL &= " WHERE DI.CONTRACT_ITEMID = @ContractItemID" & vbCrLf
                    strSQL &= " AND D.DOCUMENT_TYPE = @DocumentType"
                    If intSeafoodProductID > 0 Then
                        ' With a positive intSeafoodProductID, lines whose item ID is the literal
                        ' Estimate are left out, which can reduce two matches to the one the
                        ' caller wants.
                        strSQL &= " AND DI.ITEM_ID <> 'Estimate'"
                    End If
                Else
                    strSQL &= " WHERE DI.COMPANY = @Company" & vbCrLf
                    strSQL &= " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
                    strSQL &= " AND DI.ITEM_ID = @ItemId" & vbCrLf
                    ' Default mode needs all four key fields set beforehand.
                    strSQL &= " AND DI.REPLICA_ITEM_SEQ = @ReplicaItemSeq"
                End If
            End If
            'Build the final components
            cmdLookup = New SqlCommand(strSQL, cnLookup)
            ' All seven parameters are added whichever query text was built; SQL Server accepts
            ' declared parameters that the statement does not reference.
            cmdLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdLookup.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmdLookup.Parameters.AddWithValue("@LineNo", mintLineNo)
            cmdLookup.Parameters.AddWithValue("@ContractItemID", intContractItemID)
            cmdLookup.Parameters.AddWithValue("@DocumentType", If(strDocumentType, ""))
            cmdLookup.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            cmdLookup.Parameters.AddWithValue("@ReplicaItemSeq", mintReplicaItemSeq)
            dadLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            dadLookup.SelectCommand = cmdLookup
            dadLookup.Fill(dsLookup, "Lookup")
            'Check for data and process
            If dsLookup.Tables(0).Rows.Count = 1 Then
                ' The key fields are overwritten from the row found. In line-number and contract
                ' modes, this is how the caller learns the item ID and replica sequence, and in
                ' contract mode also the company and document number.
                drLookup = dsLookup.Tables(0).Rows(0)
                '
                mstrDocumentNo = drLookup("document_no")
                ' Document number, item ID, replica sequence, description, company, status and
                ' document_item_id are read without a NULL check. A NULL in any of them cannot
                ' convert, so the assignment throws, the Catch records the message, and Retrieve
                ' returns False with the fields read so far already changed.
                mstrItemId = drLookup("item_id")
                mintReplicaItemSeq = drLookup("replica_item_seq")
                mstrDescription = drLookup("description")
                mstrCompany = drLookup("company")
                mstrStatus = drLookup("status")
                ' The other columns are copied only when not NULL. A NULL leaves the field as it
                ' was, so an object reused for another line keeps the earlier line's value there,
                ' and Save would write that value back.
                If Not drLookup.IsNull("quantity") Then mdblQuantity = drLookup("quantity")
                If Not drLookup.IsNull("nominal") Then mstrNominal = drLookup("nominal")
                If Not drLookup.IsNull("batch_no") Then mstrBatchNo = drLookup("batch_no")
                If Not drLookup.IsNull("delivered_quantity") Then mdblDeliveredQuantity = drLookup("delivered_quantity")
                If Not drLookup.IsNull("price") Then mdblPrice = drLookup("price")
                If Not drLookup.IsNull("home_net_value") Then mdblHomeNetValue = drLookup("home_net_value")
                If Not drLookup.IsNull("document_net_value") Then mdblDocumentNetValue = drLookup("document_net_value")
                If Not drLookup.IsNull("account_net_value") Then mdblAccountNetValue = drLookup("account_net_value")
                If Not drLookup.IsNull("nominal_net_value") Then mdblNominalNetValue = drLookup("nominal_net_value")
                If Not drLookup.IsNull("nominal_currency") Then mstrNominalCurrency = drLookup("nominal_currency")
                If Not drLookup.IsNull("nominal_exch_rate") Then mdblNominalExchRate = drLookup("nominal_exch_rate")
                If Not drLookup.IsNull("vat_value") Then mdblVatValue = drLookup("vat_value")
                ' A NULL tax code leaves the previous code in place, and Save then decides the
                ' tax_rate handling from whatever code remains.
                If Not drLookup.IsNull("tax_code") Then mstrTaxCode = drLookup("tax_code")
                If Not drLookup.IsNull("tax_rate") Then mdblTaxRate = drLookup("tax_rate")
                If Not drLookup.IsNull("account") Then mstrAccount = drLookup("account")
                If Not drLookup.IsNull("complete") Then mstrComplete = drLookup("complete")
                If Not drLookup.IsNull("comments") Then mstrComments = drLookup("comments")
                If Not drLookup.IsNull("stock_sublocation") Then mstrStockSublocation = drLookup("stock_sublocation")
                If Not drLookup.IsNull("stocktake_quantity") Then mdblStocktakeQuantity = drLookup("stocktake_quantity")
                If Not drLookup.IsNull("contract_no") Then mstrContractNo = drLookup("contract_no")
                If Not drLookup.IsNull("trade_discount") Then mdblTradeDiscount = drLookup("trade_discount")
                If Not drLookup.IsNull("objects") Then mstrObjects = drLookup("objects")
                If Not drLookup.IsNull("spec_id") Then mintSpecId = drLookup("spec_id")
                If Not drLookup.IsNull("internal_comments") Then mstrInternalComments = drLookup("internal_comments")
                If Not drLookup.IsNull("carriage_value") Then mdblCarriageValue = drLookup("carriage_value")
                If Not drLookup.IsNull("uom_code") Then mstrUomCode = drLookup("uom_code")
                If Not drLookup.IsNull("transf_from_nom") Then mstrTransfFromNom = drLookup("transf_from_nom")
                If Not drLookup.IsNull("transf_from_acc") Then mstrTransfFromAcc = drLookup("transf_from_acc")
                If Not drLookup.IsNull("department") Then mstrDepartment = drLookup("department")
                If Not drLookup.IsNull("sched_document_no") Then mstrSchedDocumentNo = drLookup("sched_document_no")
                If Not drLookup.IsNull("sched_rep_item_seq") Then mintSchedRepItemSeq = drLookup("sched_rep_item_seq")
                If Not drLookup.IsNull("sched_dely_date") Then mdtSchedDelyDate = drLookup("sched_dely_date")
                If Not drLookup.IsNull("sched_seq_no") Then mintSchedSeqNo = drLookup("sched_seq_no")
                If Not drLookup.IsNull("parent_document_no") Then mstrParentDocumentNo = drLookup("parent_document_no")
                If Not drLookup.IsNull("parent_item_seq") Then mintParentItemSeq = drLookup("parent_item_seq")
                If Not drLookup.IsNull("invoiced_quantity") Then mdblInvoicedQuantity = drLookup("invoiced_quantity")
                If Not drLookup.IsNull("returned_quantity") Then mdblReturnedQuantity = drLookup("returned_quantity")
                If Not drLookup.IsNull("delivery_date") Then mdtDeliveryDate = drLookup("delivery_date")
                If Not drLookup.IsNull("project1") Then mintProject1 = drLookup("project1")
                If Not drLookup.IsNull("invoiced_via_grn") Then mstrInvoicedViaGrn = drLookup("invoiced_via_grn")
                If Not drLookup.IsNull("invoice_status") Then mstrInvoiceStatus = drLookup("invoice_status")
                ' A NULL cost of sales keeps the current field value; Save afterwards stores that
                ' value as a number, not NULL.
                If Not drLookup.IsNull("cost_of_sales") Then mdblCostOfSales = drLookup("cost_of_sales")
                If Not drLookup.IsNull("cos_post_nominal") Then mstrCosPostNominal = drLookup("cos_post_nominal")
                If Not drLookup.IsNull("cos_post_account") Then mstrCosPostAccount = drLookup("cos_post_account")
                If Not drLookup.IsNull("lead_time") Then mintLeadTime = drLookup("lead_time")
                If Not drLookup.IsNull("outstanding_qty") Then mdblOutstandingQty = drLookup("outstanding_qty")
                If Not drLookup.IsNull("bom_seq") Then mintBomSeq = drLookup("bom_seq")
                If Not drLookup.IsNull("dyn_kit_item") Then mstrDynKitItem = drLookup("dyn_kit_item")
                If Not drLookup.IsNull("generic_item_type") Then mstrGenericItemType = drLookup("generic_item_type")
                If Not drLookup.IsNull("reference") Then mstrReference = drLookup("reference")
                ' LineNo is refreshed here, so after a contract or key lookup it reflects the
                ' stored line number when one exists.
                If Not drLookup.IsNull("line_no") Then mintLineNo = drLookup("line_no")
                If Not drLookup.IsNull("print_description") Then mstrPrintDescription = drLookup("print_description")
                If Not drLookup.IsNull("early_payment_disc") Then mdblEarlyPaymentDisc = drLookup("early_payment_disc")
                If Not drLookup.IsNull("mass") Then mdblMass = drLookup("mass")
                If Not drLookup.IsNull("mass_per_base_unit") Then mdblMassPerBaseUnit = drLookup("mass_per_base_unit")
                If Not drLookup.IsNull("country_of_origin") Then mintCountryOfOrigin = drLookup("country_of_origin")
                If Not drLookup.IsNull("commodity_code") Then mstrCommodityCode = drLookup("commodity_code")
                If Not drLookup.IsNull("allocate_to_project") Then mstrAllocateToProject = drLookup("allocate_to_project")
                If Not drLookup.IsNull("update_stock") Then mstrUpdateStock = drLookup("update_stock")
                If Not drLookup.IsNull("account_delivered") Then mdblAccountDelivered = drLookup("account_delivered")
                If Not drLookup.IsNull("account_complete") Then mstrAccountComplete = drLookup("account_complete")
                If Not drLookup.IsNull("account_status") Then mstrAccountStatus = drLookup("account_status")
                If Not drLookup.IsNull("cancelled_quantity") Then mdblCancelledQuantity = drLookup("cancelled_quantity")
                If Not drLookup.IsNull("account_quantity") Then mdblAccountQuantity = drLookup("account_quantity")
                If Not drLookup.IsNull("account_uom") Then mstrAccountUom = drLookup("account_uom")
                If Not drLookup.IsNull("split_item") Then mstrSplitItem = drLookup("split_item")
                If Not drLookup.IsNull("transf_from_subloc") Then mstrTransfFromSubloc = drLookup("transf_from_subloc")
                If Not drLookup.IsNull("document_price") Then mdblDocumentPrice = drLookup("document_price")
                If Not drLookup.IsNull("document_vat_value") Then mdblDocumentVatValue = drLookup("document_vat_value")
                If Not drLookup.IsNull("supplying_ledger") Then mstrSupplyingLedger = drLookup("supplying_ledger")
                If Not drLookup.IsNull("supplying_account") Then mstrSupplyingAccount = drLookup("supplying_account")
                If Not drLookup.IsNull("l3_account") Then mstrL3Account = drLookup("l3_account")
                If Not drLookup.IsNull("original_net_price") Then mdblOriginalNetPrice = drLookup("original_net_price")
                If Not drLookup.IsNull("item_cost") Then mdblItemCost = drLookup("item_cost")
                If Not drLookup.IsNull("Discount_Source") Then mstrDiscountSource = drLookup("Discount_Source")
                ' This is the only place the field is set; Save does not write it back.
                mintDocumentItemId = drLookup("document_item_id")
                If Not drLookup.IsNull("requisitioner") Then mintRequisitioner = drLookup("requisitioner")
                If Not drLookup.IsNull("required_by") Then mdtRequiredBy = drLookup("required_by")
                If Not drLookup.IsNull("document_parent_item_id") Then mintDocumentParentItemId = drLookup("document_parent_item_id")
                If Not drLookup.IsNull("doc_nominal_net_value") Then mdblDocNominalNetValue = drLookup("doc_nominal_net_value")
                If Not drLookup.IsNull("nominal_mask") Then mstrNominalMask = drLookup("nominal_mask")
                If Not drLookup.IsNull("account_mask") Then mstrAccountMask = drLookup("account_mask")
                If Not drLookup.IsNull("from_nominal_mask") Then mstrFromNominalMask = drLookup("from_nominal_mask")
                If Not drLookup.IsNull("from_account_mask") Then mstrFromAccountMask = drLookup("from_account_mask")
                If Not drLookup.IsNull("markup") Then mdblMarkup = drLookup("markup")
                If Not drLookup.IsNull("transf_from_l3_acc") Then mstrTransfFromL3Acc = drLookup("transf_from_l3_acc")
                If Not drLookup.IsNull("l3_account_mask") Then mstrL3AccountMask = drLookup("l3_account_mask")
                If Not drLookup.IsNull("from_l3_account_mask") Then mstrFromL3AccountMask = drLookup("from_l3_account_mask")
                If Not drLookup.IsNull("net_retail_price") Then mdblNetRetailPrice = drLookup("net_retail_price")
                If Not drLookup.IsNull("supplying_acc_title") Then mstrSupplyingAccTitle = drLookup("supplying_acc_title")
                If Not drLookup.IsNull("auto_despatch_raised") Then mstrAutoDespatchRaised = drLookup("auto_despatch_raised")
                If Not drLookup.IsNull("price_per_uom_code") Then mstrPricePerUomCode = drLookup("price_per_uom_code")
                ' DataRow.IsNull with a column name the table lacks throws, so on a database
                ' without these columns the Catch skips all five; a missing PROCESS_ITEM also
                ' skips the four after it.
                Try
                    'Only introduced for one customer so in a try catch
                    'Could be a null value
                    If Not drLookup.IsNull("PROCESS_ITEM") Then mstrProcessItem = drLookup("PROCESS_ITEM")
                    If Not drLookup.IsNull("PROCESS_CODE") Then mstrProcessCode = drLookup("PROCESS_CODE")
                    If Not drLookup.IsNull("USERFIELD1") Then mstrUserField1 = drLookup("USERFIELD1")
                    If Not drLookup.IsNull("USERFIELD2") Then mstrUserField2 = drLookup("USERFIELD2")
                    If Not drLookup.IsNull("USERFIELD3") Then mstrUserField3 = drLookup("USERFIELD3")
                Catch ex As Exception
                    ' Don't do anything the field would NOT exist in the normal system
                End Try
                Try
                    ' Kept in its own Try so its absence does not affect the later groups.
                    If Not drLookup.IsNull("FULL_ITEM_ID") Then mstrFullItemID = drLookup("FULL_ITEM_ID") ' 130211
                Catch ex As Exception
                    ' Don't do anything the field would NOT exist in the normal system
                End Try
                '11-04-13
                Try
                    ' These five share one Try, so the first missing column in this order leaves
                    ' the later fields in the group untouched.
                    If Not drLookup.IsNull("outer_qty") Then mdblOuterQty = drLookup("outer_qty")
                    If Not drLookup.IsNull("outer_uom") Then mstrlOuterUoM = drLookup("outer_uom")
                    If Not drLookup.IsNull("inner_qty") Then mdblInnerQty = drLookup("inner_qty")
                    ' 08-05-13 Inner Conversion Factor
                    If Not drLookup.IsNull("inner_conv_factor") Then mdblInnerConvFactor = drLookup("inner_conv_factor")

                    If Not drLookup.IsNull("contract_itemID") Then mintContractItemID = drLookup("contract_itemID") ' 24-06-13
                Catch ex As Exception
                    ' Don't do anything the field would NOT exist in the normal system
                End Try
                'Customer Item ID - 091213
                Try
                    ' Unlike the columns above, a NULL customer item ID or item reference resets
                    ' the field to an empty string, so stale values from an earlier load do not
                    ' survive for these.
                    If Not drLookup.IsNull("CUSTOMER_ITEM_ID") Then
                        mstrCustomerItemID = drLookup("CUSTOMER_ITEM_ID")
                    Else
                        mstrCustomerItemID = ""
                    End If
                Catch ex As Exception
                    ' Don't do anything the field would NOT exist in the normal system
                End Try
                '091113 Item References
                Try
                    ' The six references are reset or loaded in order in one Try; a missing column
                    ' leaves it and the higher-numbered references as they were.
                    If Not drLookup.IsNull("item_reference_1") Then
                        mstrItemReference1 = drLookup("item_reference_1")
                    Else
                        mstrItemReference1 = ""
                    End If
                    If Not drLookup.IsNull("item_reference_2") Then
                        mstrItemReference2 = drLookup("item_reference_2")
                    Else
                        mstrItemReference2 = ""
                    End If
                    If Not drLookup.IsNull("item_reference_3") Then
                        mstrItemReference3 = drLookup("item_reference_3")
                    Else
                        mstrItemReference3 = ""
                    End If
                    If Not drLookup.IsNull("item_reference_4") Then
                        mstrItemReference4 = drLookup("item_reference_4")
                    Else
                        mstrItemReference4 = ""
                    End If
                    If Not drLookup.IsNull("item_reference_5") Then
                        mstrItemReference5 = drLookup("item_reference_5")
                    Else
                        mstrItemReference5 = ""
                    End If
                    If Not drLookup.IsNull("item_reference_6") Then
                        mstrItemReference6 = drLookup("item_reference_6")
                    Else
                        mstrItemReference6 = ""
                    End If
                Catch ex As Exception
                    ' Don't do anything the field would NOT exist in the normal system
                End Try
                'Override VAT Code - 21-11-14
                Try
                    ' A NULL override code resets the field to empty, which Save then skips,
                    ' leaving the stored NULL unchanged.
                    If Not drLookup.IsNull("override_vat_code") Then
                        mstrOverrideVatCode = drLookup("override_vat_code")
                    Else
                        mstrOverrideVatCode = ""
                    End If
                Catch ex As Exception
                    ' Don't do anything the field would NOT exist in the normal system
                End Try
                'Manual Item VAT Code - 21-11-14
                Try
                    If Not drLookup.IsNull("manual_item_VAT") Then
                        mstrManualItemVAT = drLookup("manual_item_VAT")
                    Else
                        ' A NULL flag loads as N, and Save then writes N back, so a saved line
                        ' gets a non-NULL value here; a missing column leaves the field unchanged.
                        mstrManualItemVAT = "N"
                    End If
                Catch ex As Exception
                    ' Don't do anything the field would NOT exist in the normal system
                End Try

                'Set success
                Retrieve = True
            End If
            'Clear up
            dadLookup = Nothing
            ' No success message is set; a False result with an unchanged ErrorMessage means the
            ' match count was not one.
            dsLookup = Nothing
        Catch e As Exception
            'An error has been found
            mstrErrorMessage = e.Message
        Finally
            'Tidy up
            cnLookup.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Looks up DOCUMENT_TYPE in DSDBA.DOCUMENTS for this object's company and document number. It
    ''' returns the type only when exactly one document row exists and its type is not NULL.
    ''' Otherwise it returns an empty string, and when an exception caused that, the message goes to
    ''' ErrorMessage. Save calls it only when BomSeq is 0.
    ''' </summary>
    Public Function GetDocumentType() As String
        Dim strSQL As String                'Stores the SQL string
        Dim cmdLookup As SqlCommand         'SQL command object
        Dim dadLookup As SqlDataAdapter     'SQL data adapter
        Dim dsLookup As DataSet             'SQL output data set
        Dim drLookup As DataRow             'SQL data row
        'Default
        GetDocumentType = ""
        ' Created before the Try so the Finally can dispose it whatever happens.
        Dim cnLookup As New SqlConnection
        Try
            'Create a connection
            cnLookup.ConnectionString = mstrConnection
            cnLookup.Open()
            'Build the SQL string
            strSQL = "SELECT DOCUMENT_TYPE" & vbCrLf
            strSQL &= " FROM DSDBA.DOCUMENTS" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            ' Company and document number are read from the fields at call time, so they must be
            ' set (or loaded by Retrieve) before Save relies on this lookup.
            strSQL &= " AND DOCUMENT_NO = @DocumentNo"
            'Build the final components
            cmdLookup = New SqlCommand(strSQL, cnLookup)
            cmdLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdLookup.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            dadLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            dadLookup.SelectCommand = cmdLookup
            dadLookup.Fill(dsLookup, "Lookup")
            'Check for data and process
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                'Could be a null value
                If Not drLookup.IsNull("DOCUMENT_TYPE") Then
                    ' The Object value converts to String by late binding; a non-NULL type is
                    ' returned exactly as stored, with no trimming.
                    GetDocumentType = drLookup("DOCUMENT_TYPE")
                End If
            End If
            'Clear up
            dadLookup = Nothing
            dsLookup = Nothing
        Catch e As Exception
            'An error has been found
            mstrErrorMessage = e.Message
        Finally
            'Tidy up
            cnLookup.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Deletes every DOC_ITEM_COMPS row under the four-part key and returns True when at least one
    ''' row was removed. A line with no components returns False without setting ErrorMessage, so a
    ''' False result alone does not say whether anything failed. AddDocumentItemComponents does not
    ''' delete first, so a caller rebuilding a line's components runs this before it.
    ''' </summary>
    Public Function DeleteDocumentItemComponents() As Boolean
        Dim strSQL As String
        Dim cmdDelete As SqlCommand
        '
        Dim intRecordsAffected As Integer
        '
        Dim cnDelete As New SqlConnection
        'Assume failure.
        DeleteDocumentItemComponents = False
        '
        Try
            'Create a connection
            cnDelete.ConnectionString = mstrConnection
            cnDelete.Open()
            'Build the SQL string
            strSQL = "DELETE" & vbCrLf
            strSQL &= " FROM DSDBA.DOC_ITEM_COMPS" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL &= " AND ITEM_ID = @ItemId" & vbCrLf
            ' All four key parts must match, so components of another replica of the same item are
            ' left alone.
            strSQL &= " AND REPLICA_ITEM_SEQ = @ReplicaItemSeq"
            'Build the final component in the command object
            cmdDelete = New SqlCommand(strSQL, cnDelete)
            ' Empty strings stand in for Nothing so each parameter carries a value; an empty key
            ' simply deletes nothing.
            cmdDelete.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdDelete.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmdDelete.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            cmdDelete.Parameters.AddWithValue("@ReplicaItemSeq", mintReplicaItemSeq)
            'Delete the record
            intRecordsAffected = cmdDelete.ExecuteNonQuery()
            'Set success
            If intRecordsAffected > 0 Then
                ' Any positive count counts as success; ExecuteNonQuery reports how many component
                ' rows went.
                DeleteDocumentItemComponents = True
            End If
        Catch e As Exception
            'An error has been found
            mstrErrorMessage = e.Message
        Finally
            ' Dispose closes the connection whether the delete ran or threw.
            cnDelete.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Same shape as the component delete but against PCSDBA.D_DOCUMENT_SUBITEMS, a table in a
    ''' different schema, using the same four-part key and the same rule of True only when rows were
    ''' removed.
    ''' </summary>
    Public Function DeleteDocumentSubitems() As Boolean
        Dim strSQL As String
        Dim cmdDelete As SqlCommand
        '
        Dim intRecordsAffected As Integer
        '
        Dim cnDelete As New SqlConnection
        'Assume failure.
        DeleteDocumentSubitems = False
        '
        Try
            'Create a connection
            cnDelete.ConnectionString = mstrConnection
            cnDelete.Open()
            'Build the SQL string
            strSQL = "DELETE" & vbCrLf
            ' The PCSDBA schema must be reachable with the same connection string as the DSDBA
            ' tables.
            strSQL &= " FROM PCSDBA.D_DOCUMENT_SUBITEMS" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL &= " AND ITEM_ID = @ItemId" & vbCrLf
            strSQL &= " AND REPLICA_ITEM_SEQ = @ReplicaItemSeq"
            'Build the final component in the command object
            cmdDelete = New SqlCommand(strSQL, cnDelete)
            cmdDelete.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdDelete.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmdDelete.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            cmdDelete.Parameters.AddWithValue("@ReplicaItemSeq", mintReplicaItemSeq)
            'Delete the record
            intRecordsAffected = cmdDelete.ExecuteNonQuery()
            'Set success
            If intRecordsAffected > 0 Then
                ' Zero rows removed leaves the result False with ErrorMessage untouched.
                DeleteDocumentSubitems = True
            End If
        Catch e As Exception
            'An error has been found
            mstrErrorMessage = e.Message
        Finally
            ' The connection is released here on both success and failure.
            cnDelete.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Builds one clsDocItemComponent per row of dtDICs under this line's key and saves each one;
    ''' the table must supply COMPONENT_ID, SEQNO, ITEM_ID and ITEM_QTY. Quantity is ITEM_QTY scaled
    ''' by dblItemQty, while UnitQuantity keeps the per-unit ITEM_QTY that RecalculateAveragePrice
    ''' later multiplies by average price. A component that fails to save shows its error and the
    ''' loop carries on; the result is True only when all rows saved.
    ''' </summary>
    Public Function AddDocumentItemComponents(ByVal dtDICs As DataTable, ByVal dblItemQty As Double) As Boolean
        Dim j As Integer
        Dim intTotal As Integer = 0
        ' The row count is read before the Try, so a Nothing table throws here straight to the
        ' caller instead of into ErrorMessage.
        Dim intTopElement As Integer = dtDICs.Rows.Count()

        'Assume failure
        AddDocumentItemComponents = False
        Try
            'Loop through and convert the components to DIC
            intTotal = 0
            For j = 0 To intTopElement - 1
                Dim drRow As DataRow = dtDICs.Rows(j)
                Dim objDic As clsDocItemComponent

                'alter quantity for the necessary forecast period
                If dblItemQty = 0 Then dblItemQty = 1

                ' A zero item quantity has just been replaced by 1, so each component gets at
                ' least its unit quantity: ITEM_QTY 2 with dblItemQty 0 gives Quantity 2, and with
                ' dblItemQty 3 it gives 6.
                objDic = New clsDocItemComponent
                With objDic
                    ' Each component shares this line's connection string and four-part key, which
                    ' ties it to the line that DeleteDocumentItemComponents and
                    ' RecalculateAveragePrice address.
                    .ConnectString = mstrConnection
                    .Company = mstrCompany
                    .DocumentNo = mstrDocumentNo
                    .ItemId = mstrItemId
                    .ReplicaItemSeq = mintReplicaItemSeq
                    ' Row values go straight into the component's properties. A missing column or
                    ' a NULL that cannot convert throws, ending the loop at that row with
                    ' ErrorMessage set and False returned, while components already saved stay
                    ' saved.
                    .ComponentId = drRow("COMPONENT_ID")
                    .Seqno = drRow("SEQNO")
                    .SourceItemId = drRow("ITEM_ID")
                    .Quantity = drRow("ITEM_QTY") * dblItemQty 'need to consider forecast period
                    .UnitQuantity = drRow("ITEM_QTY")
                    ' Components are created without a sublocation.
                    .Sublocation = ""
                End With
                ' Only the component's Boolean result decides whether this row counts as saved.
                If objDic.Save(False) Then
                    intTotal += 1
                Else
                    ' Each failed component opens a modal message box, so the loop waits for the
                    ' user at every failure, and this line's ErrorMessage is not set for these
                    ' failures.
                    MessageBox.Show(objDic.ErrorMessage)
                End If
            Next
            ' After the For loop, j equals the row count, or 0 when the table is empty, so this
            ' compares saves with rows: three rows and three saves give True, three rows and two
            ' saves give False, and an empty table gives True.
            If intTotal = j Then
                AddDocumentItemComponents = True
            End If

        Catch ex As Exception
            'An error occured so exit the function
            mstrErrorMessage = ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reads this line and its components together with each item's average price. The line itself
    ''' contributes a unit quantity of 1. UNION, not UNION ALL, merges identical rows, so two
    ''' components with the same item, quantities and price come back as one. CostOfSales becomes the
    ''' sum of unit quantity × average price over those rows. Returns True once the query has run.
    ''' </summary>
    Public Function RecalculateAveragePrice()
        ' Builds a UNION over the line and its components, then sums unit quantity times average
        ' price into mdblCostOfSales; details of the query are in the summary above.
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim dadLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLookup As DataRow

        Dim intTopElement As Integer
        ' A Short counter limits the loop to 32,767 rows; a larger result overflows it, and the
        ' Catch records that in ErrorMessage.
        Dim intCounter As Short

        RecalculateAveragePrice = False
        ' The connection opens before the Try, so a bad connection string or an unreachable server
        ' throws to the caller rather than setting ErrorMessage; the Close after the Try runs for
        ' every error the Catch handles.
        Dim cnConnection As New SqlConnection
        cnConnection.ConnectionString = mstrConnection
        cnConnection.Open()
        Try

            strSQL = "SELECT DI.ITEM_ID," & vbCrLf
            strSQL &= " DI.QUANTITY," & vbCrLf
            strSQL &= " 1 as UNIT_QUANTITY," & vbCrLf
            ' ISNULL turns a missing ITEMS row or a NULL average price into 0, so such an item
            ' adds nothing to the total instead of making it NULL.
            strSQL &= " (SELECT ISNULL((SELECT AVERAGE_PRICE FROM DSDBA.ITEMS WHERE ITEM_ID = DI.ITEM_ID),0)) AS AVP" & vbCrLf
            strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL &= " WHERE DI.COMPANY = @Company" & vbCrLf
            strSQL &= " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL &= " AND DI.ITEM_ID = @ItemId" & vbCrLf
            strSQL &= " AND DI.REPLICA_ITEM_SEQ = @ReplicaItemSeq" & vbCrLf
            strSQL &= " UNION " & vbCrLf
            strSQL &= " SELECT DIC.SOURCE_ITEM_ID," & vbCrLf
            strSQL &= " DIC.QUANTITY," & vbCrLf
            strSQL &= " DIC.UNIT_QUANTITY," & vbCrLf
            ' Components are priced by their source item ID, not by the parent line's item ID they
            ' are filed under.
            strSQL &= " (SELECT ISNULL((SELECT AVERAGE_PRICE FROM DSDBA.ITEMS WHERE ITEM_ID = DIC.SOURCE_ITEM_ID),0)) AS AVP" & vbCrLf
            strSQL &= " FROM DSDBA.DOC_ITEM_COMPS DIC" & vbCrLf
            strSQL &= " WHERE DIC.COMPANY = @Company" & vbCrLf
            strSQL &= " AND DIC.DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL &= " AND DIC.ITEM_ID = @ItemId" & vbCrLf
            strSQL &= " AND DIC.REPLICA_ITEM_SEQ = @ReplicaItemSeq"


            'Build the final components
            cmdLookup = New SqlCommand(strSQL, cnConnection)
            ' The same four-part key selects both halves of the UNION, so a line that is not yet
            ' saved still picks up any components stored under its key.
            cmdLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdLookup.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmdLookup.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
            cmdLookup.Parameters.AddWithValue("@ReplicaItemSeq", mintReplicaItemSeq)
            dadLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            dadLookup.SelectCommand = cmdLookup
            dadLookup.Fill(dsLookup, "Lookup")

            ' The line's cost of sales is the sum of unit quantity × average price over the line
            ' and its components, e.g. components 2 × 1.50 and 1 × 4.00 with a line item at 0 give 7.00.
            intTopElement = dsLookup.Tables(0).Rows.Count - 1
            Dim dblCost As Double = 0
            For intCounter = 0 To intTopElement
                drLookup = dsLookup.Tables(0).Rows(intCounter)
                ' A NULL unit quantity can come only from a component row, since the line's row
                ' carries the literal 1; such rows are skipped rather than counted as zero.
                If Not drLookup.IsNull("UNIT_QUANTITY") Then dblCost += drLookup("UNIT_QUANTITY") * drLookup("AVP")
            Next
            ' Only the field changes here; Save must run afterwards to store the new cost of sales
            ' in the line.
            mdblCostOfSales = dblCost
            ' With no rows, for example a key that matches nothing, the cost becomes 0 and the
            ' result is still True.
            RecalculateAveragePrice = True
            'Clear up
            dadLookup = Nothing
            dsLookup = Nothing
        Catch e As Exception
            'An error has been found
            mstrErrorMessage = e.Message
        End Try
        ' Close runs after both success and a caught error, releasing the connection opened above.
        cnConnection.Close()

    End Function

#Region "Properties"
    ''' <summary>
    ''' Must be set before any method that touches the database; each method reads it when it opens
    ''' its connection.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Writable so a caller can clear it before a call and tell a fresh message from one left by an
    ''' earlier call.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property Row() As String
        Get
            Row = mstrRow
        End Get
        Set(ByVal Value As String)
            mstrRow = Value
        End Set
    End Property

    Public Property Key() As String
        Get
            Key = mstrKey
        End Get
        Set(ByVal Value As String)
            mstrKey = Value
        End Set
    End Property

    Public Property TempString() As String
        Get
            TempString = mstrTempString
        End Get
        Set(ByVal Value As String)
            mstrTempString = Value
        End Set
    End Property

    ''' <summary>
    ''' Part of the key for Save, Retrieve's default and line-number modes, GetDocumentType,
    ''' RecalculateAveragePrice and both deletes; Retrieve overwrites it from the row it finds.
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
    ''' Changing ItemId on a loaded line and calling Save with no argument inserts a new row under
    ''' the new ID; passing the old ID to Save renames the existing row instead.
    ''' </summary>
    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is a valid key value here and Save writes it as it stands.
    ''' </summary>
    Public Property ReplicaItemSeq() As Integer
        Get
            ReplicaItemSeq = mintReplicaItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintReplicaItemSeq = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save; an empty value stops the save with a message.
    ''' </summary>
    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save and used in every keyed query; Retrieve's contract mode replaces it with
    ''' the company of the line found.
    ''' </summary>
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save on both insert and update.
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
    ''' Stored as 0 when zero, so a saved quantity is never NULL.
    ''' </summary>
    Public Property Quantity() As Double
        Get
            Quantity = mdblQuantity
        End Get
        Set(ByVal Value As Double)
            mdblQuantity = Value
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

    Public Property BatchNo() As String
        Get
            BatchNo = mstrBatchNo
        End Get
        Set(ByVal Value As String)
            mstrBatchNo = Value
        End Set
    End Property

    Public Property DeliveredQuantity() As Double
        Get
            DeliveredQuantity = mdblDeliveredQuantity
        End Get
        Set(ByVal Value As Double)
            mdblDeliveredQuantity = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as 0 when zero, whereas DocumentPrice becomes NULL when zero.
    ''' </summary>
    Public Property Price() As Double
        Get
            Price = mdblPrice
        End Get
        Set(ByVal Value As Double)
            mdblPrice = Value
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

    Public Property DocumentNetValue() As Double
        Get
            DocumentNetValue = mdblDocumentNetValue
        End Get
        Set(ByVal Value As Double)
            mdblDocumentNetValue = Value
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

    Public Property NominalCurrency() As String
        Get
            NominalCurrency = mstrNominalCurrency
        End Get
        Set(ByVal Value As String)
            mstrNominalCurrency = Value
        End Set
    End Property

    ''' <summary>
    ''' A zero rate is stored as NULL by Save.
    ''' </summary>
    Public Property NominalExchRate() As Double
        Get
            NominalExchRate = mdblNominalExchRate
        End Get
        Set(ByVal Value As Double)
            mdblNominalExchRate = Value
        End Set
    End Property

    Public Property VatValue() As Double
        Get
            VatValue = mdblVatValue
        End Get
        Set(ByVal Value As Double)
            mdblVatValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Decides whether Save writes TaxRate unconditionally (code present) or only when non-zero (no
    ''' code).
    ''' </summary>
    Public Property TaxCode() As String
        Get
            TaxCode = mstrTaxCode
        End Get
        Set(ByVal Value As String)
            mstrTaxCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored even when zero if TaxCode is set; without a code, zero becomes NULL.
    ''' </summary>
    Public Property TaxRate() As Double
        Get
            TaxRate = mdblTaxRate
        End Get
        Set(ByVal Value As Double)
            mdblTaxRate = Value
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

    Public Property Complete() As String
        Get
            Complete = mstrComplete
        End Get
        Set(ByVal Value As String)
            mstrComplete = Value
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

    Public Property StockSublocation() As String
        Get
            StockSublocation = mstrStockSublocation
        End Get
        Set(ByVal Value As String)
            mstrStockSublocation = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is stored as NULL, so an actual zero count reads back as "not set".
    ''' </summary>
    Public Property StocktakeQuantity() As Double
        Get
            StocktakeQuantity = mdblStocktakeQuantity
        End Get
        Set(ByVal Value As Double)
            mdblStocktakeQuantity = Value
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

    ''' <summary>
    ''' Zero is stored as NULL.
    ''' </summary>
    Public Property SpecId() As Integer
        Get
            SpecId = mintSpecId
        End Get
        Set(ByVal Value As Integer)
            mintSpecId = Value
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

    Public Property CarriageValue() As Double
        Get
            CarriageValue = mdblCarriageValue
        End Get
        Set(ByVal Value As Double)
            mdblCarriageValue = Value
        End Set
    End Property

    Public Property UomCode() As String
        Get
            UomCode = mstrUomCode
        End Get
        Set(ByVal Value As String)
            mstrUomCode = Value
        End Set
    End Property

    Public Property TransfFromNom() As String
        Get
            TransfFromNom = mstrTransfFromNom
        End Get
        Set(ByVal Value As String)
            mstrTransfFromNom = Value
        End Set
    End Property

    Public Property TransfFromAcc() As String
        Get
            TransfFromAcc = mstrTransfFromAcc
        End Get
        Set(ByVal Value As String)
            mstrTransfFromAcc = Value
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

    Public Property SchedDocumentNo() As String
        Get
            SchedDocumentNo = mstrSchedDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrSchedDocumentNo = Value
        End Set
    End Property

    Public Property SchedRepItemSeq() As Integer
        Get
            SchedRepItemSeq = mintSchedRepItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintSchedRepItemSeq = Value
        End Set
    End Property

    ''' <summary>
    ''' Left at the default DateTime, it is stored as NULL.
    ''' </summary>
    Public Property SchedDelyDate() As DateTime
        Get
            SchedDelyDate = mdtSchedDelyDate
        End Get
        Set(ByVal Value As DateTime)
            mdtSchedDelyDate = Value
        End Set
    End Property

    Public Property SchedSeqNo() As Integer
        Get
            SchedSeqNo = mintSchedSeqNo
        End Get
        Set(ByVal Value As Integer)
            mintSchedSeqNo = Value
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

    Public Property ParentItemSeq() As Integer
        Get
            ParentItemSeq = mintParentItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintParentItemSeq = Value
        End Set
    End Property

    Public Property InvoicedQuantity() As Double
        Get
            InvoicedQuantity = mdblInvoicedQuantity
        End Get
        Set(ByVal Value As Double)
            mdblInvoicedQuantity = Value
        End Set
    End Property

    Public Property ReturnedQuantity() As Double
        Get
            ReturnedQuantity = mdblReturnedQuantity
        End Get
        Set(ByVal Value As Double)
            mdblReturnedQuantity = Value
        End Set
    End Property

    ''' <summary>
    ''' Left at the default DateTime, it is stored as NULL.
    ''' </summary>
    Public Property DeliveryDate() As DateTime
        Get
            DeliveryDate = mdtDeliveryDate
        End Get
        Set(ByVal Value As DateTime)
            mdtDeliveryDate = Value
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

    Public Property InvoicedViaGrn() As String
        Get
            InvoicedViaGrn = mstrInvoicedViaGrn
        End Get
        Set(ByVal Value As String)
            mstrInvoicedViaGrn = Value
        End Set
    End Property

    Public Property InvoiceStatus() As String
        Get
            InvoiceStatus = mstrInvoiceStatus
        End Get
        Set(ByVal Value As String)
            mstrInvoiceStatus = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by RecalculateAveragePrice and stored by Save as a number, 0 included.
    ''' </summary>
    Public Property CostOfSales() As Double
        Get
            CostOfSales = mdblCostOfSales
        End Get
        Set(ByVal Value As Double)
            mdblCostOfSales = Value
        End Set
    End Property

    Public Property CosPostNominal() As String
        Get
            CosPostNominal = mstrCosPostNominal
        End Get
        Set(ByVal Value As String)
            mstrCosPostNominal = Value
        End Set
    End Property

    Public Property CosPostAccount() As String
        Get
            CosPostAccount = mstrCosPostAccount
        End Get
        Set(ByVal Value As String)
            mstrCosPostAccount = Value
        End Set
    End Property

    Public Property LeadTime() As Integer
        Get
            LeadTime = mintLeadTime
        End Get
        Set(ByVal Value As Integer)
            mintLeadTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored by Save without any test, so 0 is written as 0.
    ''' </summary>
    Public Property OutstandingQty() As Double
        Get
            OutstandingQty = mdblOutstandingQty
        End Get
        Set(ByVal Value As Double)
            mdblOutstandingQty = Value
        End Set
    End Property

    ''' <summary>
    ''' When 0, Save looks up the document type and stores 0 for WO documents, NULL otherwise.
    ''' </summary>
    Public Property BomSeq() As Integer
        Get
            BomSeq = mintBomSeq
        End Get
        Set(ByVal Value As Integer)
            mintBomSeq = Value
        End Set
    End Property

    Public Property DynKitItem() As String
        Get
            DynKitItem = mstrDynKitItem
        End Get
        Set(ByVal Value As String)
            mstrDynKitItem = Value
        End Set
    End Property

    Public Property GenericItemType() As String
        Get
            GenericItemType = mstrGenericItemType
        End Get
        Set(ByVal Value As String)
            mstrGenericItemType = Value
        End Set
    End Property

    Public Property Reference() As String
        Get
            Reference = mstrReference
        End Get
        Set(ByVal Value As String)
            mstrReference = Value
        End Set
    End Property

    ''' <summary>
    ''' Used as the match value when Retrieve runs with blnFromLineNo; a line saved with 0 here has
    ''' a NULL LINE_NO and cannot be found that way.
    ''' </summary>
    Public Property LineNo() As Integer
        Get
            LineNo = mintLineNo
        End Get
        Set(ByVal Value As Integer)
            mintLineNo = Value
        End Set
    End Property

    Public Property PrintDescription() As String
        Get
            PrintDescription = mstrPrintDescription
        End Get
        Set(ByVal Value As String)
            mstrPrintDescription = Value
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

    Public Property Mass() As Double
        Get
            Mass = mdblMass
        End Get
        Set(ByVal Value As Double)
            mdblMass = Value
        End Set
    End Property

    Public Property MassPerBaseUnit() As Double
        Get
            MassPerBaseUnit = mdblMassPerBaseUnit
        End Get
        Set(ByVal Value As Double)
            mdblMassPerBaseUnit = Value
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

    Public Property CommodityCode() As String
        Get
            CommodityCode = mstrCommodityCode
        End Get
        Set(ByVal Value As String)
            mstrCommodityCode = Value
        End Set
    End Property

    Public Property AllocateToProject() As String
        Get
            AllocateToProject = mstrAllocateToProject
        End Get
        Set(ByVal Value As String)
            mstrAllocateToProject = Value
        End Set
    End Property

    Public Property UpdateStock() As String
        Get
            UpdateStock = mstrUpdateStock
        End Get
        Set(ByVal Value As String)
            mstrUpdateStock = Value
        End Set
    End Property

    Public Property AccountDelivered() As Double
        Get
            AccountDelivered = mdblAccountDelivered
        End Get
        Set(ByVal Value As Double)
            mdblAccountDelivered = Value
        End Set
    End Property

    Public Property AccountComplete() As String
        Get
            AccountComplete = mstrAccountComplete
        End Get
        Set(ByVal Value As String)
            mstrAccountComplete = Value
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

    Public Property CancelledQuantity() As Double
        Get
            CancelledQuantity = mdblCancelledQuantity
        End Get
        Set(ByVal Value As Double)
            mdblCancelledQuantity = Value
        End Set
    End Property

    Public Property AccountQuantity() As Double
        Get
            AccountQuantity = mdblAccountQuantity
        End Get
        Set(ByVal Value As Double)
            mdblAccountQuantity = Value
        End Set
    End Property

    Public Property AccountUom() As String
        Get
            AccountUom = mstrAccountUom
        End Get
        Set(ByVal Value As String)
            mstrAccountUom = Value
        End Set
    End Property

    Public Property SplitItem() As String
        Get
            SplitItem = mstrSplitItem
        End Get
        Set(ByVal Value As String)
            mstrSplitItem = Value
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

    ''' <summary>
    ''' Zero is stored as NULL, unlike Price.
    ''' </summary>
    Public Property DocumentPrice() As Double
        Get
            DocumentPrice = mdblDocumentPrice
        End Get
        Set(ByVal Value As Double)
            mdblDocumentPrice = Value
        End Set
    End Property

    Public Property DocumentVatValue() As Double
        Get
            DocumentVatValue = mdblDocumentVatValue
        End Get
        Set(ByVal Value As Double)
            mdblDocumentVatValue = Value
        End Set
    End Property

    Public Property SupplyingLedger() As String
        Get
            SupplyingLedger = mstrSupplyingLedger
        End Get
        Set(ByVal Value As String)
            mstrSupplyingLedger = Value
        End Set
    End Property

    Public Property SupplyingAccount() As String
        Get
            SupplyingAccount = mstrSupplyingAccount
        End Get
        Set(ByVal Value As String)
            mstrSupplyingAccount = Value
        End Set
    End Property

    Public Property L3Account() As String
        Get
            L3Account = mstrL3Account
        End Get
        Set(ByVal Value As String)
            mstrL3Account = Value
        End Set
    End Property

    Public Property OriginalNetPrice() As Double
        Get
            OriginalNetPrice = mdblOriginalNetPrice
        End Get
        Set(ByVal Value As Double)
            mdblOriginalNetPrice = Value
        End Set
    End Property

    Public Property ItemCost() As Double
        Get
            ItemCost = mdblItemCost
        End Get
        Set(ByVal Value As Double)
            mdblItemCost = Value
        End Set
    End Property

    Public Property DiscountSource() As String
        Get
            DiscountSource = mstrDiscountSource
        End Get
        Set(ByVal Value As String)
            mstrDiscountSource = Value
        End Set
    End Property

    ''' <summary>
    ''' Loaded by Retrieve only; Save ignores it.
    ''' </summary>
    Public Property DocumentItemId() As Integer
        Get
            DocumentItemId = mintDocumentItemId
        End Get
        Set(ByVal Value As Integer)
            mintDocumentItemId = Value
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

    ''' <summary>
    ''' Left at the default DateTime, it is stored as NULL.
    ''' </summary>
    Public Property RequiredBy() As DateTime
        Get
            RequiredBy = mdtRequiredBy
        End Get
        Set(ByVal Value As DateTime)
            mdtRequiredBy = Value
        End Set
    End Property

    Public Property DocumentParentItemId() As Integer
        Get
            DocumentParentItemId = mintDocumentParentItemId
        End Get
        Set(ByVal Value As Integer)
            mintDocumentParentItemId = Value
        End Set
    End Property

    Public Property DocNominalNetValue() As Double
        Get
            DocNominalNetValue = mdblDocNominalNetValue
        End Get
        Set(ByVal Value As Double)
            mdblDocNominalNetValue = Value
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

    Public Property AccountMask() As String
        Get
            AccountMask = mstrAccountMask
        End Get
        Set(ByVal Value As String)
            mstrAccountMask = Value
        End Set
    End Property

    Public Property FromNominalMask() As String
        Get
            FromNominalMask = mstrFromNominalMask
        End Get
        Set(ByVal Value As String)
            mstrFromNominalMask = Value
        End Set
    End Property

    Public Property FromAccountMask() As String
        Get
            FromAccountMask = mstrFromAccountMask
        End Get
        Set(ByVal Value As String)
            mstrFromAccountMask = Value
        End Set
    End Property

    Public Property Markup() As Double
        Get
            Markup = mdblMarkup
        End Get
        Set(ByVal Value As Double)
            mdblMarkup = Value
        End Set
    End Property

    Public Property TransfFromL3Acc() As String
        Get
            TransfFromL3Acc = mstrTransfFromL3Acc
        End Get
        Set(ByVal Value As String)
            mstrTransfFromL3Acc = Value
        End Set
    End Property

    Public Property L3AccountMask() As String
        Get
            L3AccountMask = mstrL3AccountMask
        End Get
        Set(ByVal Value As String)
            mstrL3AccountMask = Value
        End Set
    End Property

    Public Property FromL3AccountMask() As String
        Get
            FromL3AccountMask = mstrFromL3AccountMask
        End Get
        Set(ByVal Value As String)
            mstrFromL3AccountMask = Value
        End Set
    End Property

    Public Property NetRetailPrice() As Double
        Get
            NetRetailPrice = mdblNetRetailPrice
        End Get
        Set(ByVal Value As Double)
            mdblNetRetailPrice = Value
        End Set
    End Property

    Public Property SupplyingAccTitle() As String
        Get
            SupplyingAccTitle = mstrSupplyingAccTitle
        End Get
        Set(ByVal Value As String)
            mstrSupplyingAccTitle = Value
        End Set
    End Property

    Public Property AutoDespatchRaised() As String
        Get
            AutoDespatchRaised = mstrAutoDespatchRaised
        End Get
        Set(ByVal Value As String)
            mstrAutoDespatchRaised = Value
        End Set
    End Property

    Public Property PricePerUomCode() As String
        Get
            PricePerUomCode = mstrPricePerUomCode
        End Get
        Set(ByVal Value As String)
            mstrPricePerUomCode = Value
        End Set
    End Property
    Public Property ProcessItem() As String
        Get
            ProcessItem = mstrProcessItem
        End Get
        Set(ByVal Value As String)
            mstrProcessItem = Value
        End Set
    End Property

    Public Property ProcessCode() As String
        Get
            ProcessCode = mstrProcessCode
        End Get
        Set(ByVal Value As String)
            mstrProcessCode = Value
        End Set
    End Property

    Public Property UserField1() As String
        Get
            UserField1 = mstrUserField1
        End Get
        Set(ByVal Value As String)
            mstrUserField1 = Value
        End Set
    End Property

    Public Property UserField2() As String
        Get
            UserField2 = mstrUserField2
        End Get
        Set(ByVal Value As String)
            mstrUserField2 = Value
        End Set
    End Property

    Public Property UserField3() As String
        Get
            UserField3 = mstrUserField3
        End Get
        Set(ByVal Value As String)
            mstrUserField3 = Value
        End Set
    End Property
    ''' <summary>
    ''' Saved and loaded only when the FULL_ITEM_ID column exists; otherwise the value stays in
    ''' memory only.
    ''' </summary>
    Public Property FullItemID() As String
        Get
            FullItemID = mstrFullItemID
        End Get
        Set(ByVal Value As String)
            mstrFullItemID = Value
        End Set
    End Property

    ''' <summary>
    ''' Saved together with the other pack-size fields in one group, so a missing column earlier in
    ''' that group stops it being written.
    ''' </summary>
    Public Property OuterQty() As Double
        Get
            OuterQty = mdblOuterQty
        End Get
        Set(ByVal Value As Double)
            mdblOuterQty = Value
        End Set
    End Property

    Public Property OuterUoM() As String
        Get
            OuterUoM = mstrlOuterUoM
        End Get
        Set(ByVal Value As String)
            mstrlOuterUoM = Value
        End Set
    End Property

    Public Property InnerQty() As Double
        Get
            InnerQty = mdblInnerQty
        End Get
        Set(ByVal Value As Double)
            mdblInnerQty = Value
        End Set
    End Property
    ' 08-05-13 Inner Conversion Factor
    Public Property InnerConvFactor() As Double
        Get
            InnerConvFactor = mdblInnerConvFactor
        End Get
        Set(ByVal Value As Double)
            mdblInnerConvFactor = Value
        End Set
    End Property

    ' 24-06-13 Contract Item ID
    Public Property ContractItemID() As Integer
        Get
            ' Matched by Retrieve in contract mode; a value of 0 is stored as NULL and cannot be
            ' found there.
            ContractItemID = mintContractItemID
        End Get
        Set(ByVal Value As Integer)
            mintContractItemID = Value
        End Set
    End Property

    '091213 Customer Item ID
    Public Property CustomerItemID() As String
        Get
            ' Retrieve resets it to empty when the column is NULL, so it does not keep a previous
            ' line's value.
            CustomerItemID = mstrCustomerItemID
        End Get
        Set(ByVal Value As String)
            mstrCustomerItemID = Value
        End Set
    End Property

    ' 091113 Item References
    Public Property ItemReference1() As String
        Get
            ' The six references are reset to empty on a NULL column and written in order by Save.
            ItemReference1 = mstrItemReference1
        End Get
        Set(ByVal Value As String)
            mstrItemReference1 = Value
        End Set
    End Property
    Public Property ItemReference2() As String
        Get
            ItemReference2 = mstrItemReference2
        End Get
        Set(ByVal Value As String)
            mstrItemReference2 = Value
        End Set
    End Property
    Public Property ItemReference3() As String
        Get
            ItemReference3 = mstrItemReference3
        End Get
        Set(ByVal Value As String)
            mstrItemReference3 = Value
        End Set
    End Property
    Public Property ItemReference4() As String
        Get
            ItemReference4 = mstrItemReference4
        End Get
        Set(ByVal Value As String)
            mstrItemReference4 = Value
        End Set
    End Property
    Public Property ItemReference5() As String
        Get
            ItemReference5 = mstrItemReference5
        End Get
        Set(ByVal Value As String)
            mstrItemReference5 = Value
        End Set
    End Property
    Public Property ItemReference6() As String
        Get
            ItemReference6 = mstrItemReference6
        End Get
        Set(ByVal Value As String)
            mstrItemReference6 = Value
        End Set
    End Property
    ''' <summary>
    ''' Save skips it when empty, so setting it to "" does not clear the stored code.
    ''' </summary>
    Public Property OverrideVatCode() As String
        Get
            OverrideVatCode = mstrOverrideVatCode
        End Get
        Set(ByVal Value As String)
            mstrOverrideVatCode = Value
        End Set
    End Property
    ''' <summary>
    ''' Save skips it when empty; Retrieve loads N when the column is NULL.
    ''' </summary>
    Public Property ManualItemVAT() As String
        Get
            ManualItemVAT = mstrManualItemVAT
        End Get
        Set(ByVal Value As String)
            mstrManualItemVAT = Value
        End Set
    End Property
#End Region

End Class
