''' <summary>
''' Holds one company's settings row from DSDBA.system_settings, one field per column. Save
''' writes every field back, and Retrieve reads them in. Both return False rather than throwing
''' and report the reason through ErrorMessage.
''' </summary>
Public Class clsSystemSettings

#Region "  Instance properties"
    ''' <summary>
    ''' String settings treat Nothing and "" alike: both are saved as NULL, and a NULL column is
    ''' never read back over a field. Company and Broadcasts are the only string fields Save
    ''' insists on.
    ''' </summary>
    Dim mstrConnection As String
    ''' <summary>
    ''' Assigned in only five places in this class: the two mandatory-field checks in Save, the
    ''' Catch blocks of Save and Retrieve, and the public setter. Its text is either a fixed message
    ''' naming the missing field or the Message of the exception that was caught.
    ''' </summary>
    Dim mstrErrorMessage As String
    Dim mstrCompany As String
    ''' <summary>
    ''' SetDefaults gives this "N". Save checks it only after the Company check has passed, so when
    ''' both are blank the Company message is the one reported.
    ''' </summary>
    Dim mstrBroadcasts As String
    ''' <summary>
    ''' From here on, each string field maps to one column of the same row. Save writes them in a
    ''' fixed order that does not always follow this declaration order. For example, VatNumber,
    ''' BranchId and CommodityCodeMandatory are written right after IncludeUnauthWorks, and
    ''' IntrastatUrl right after IncludeUnauthTransf.
    ''' </summary>
    Dim mstrPostStockPrice As String
    ''' <summary>
    ''' Backed by the column unsetitemnominals, which has no underscores, unlike most of its
    ''' neighbours. The name passed to the row indexer must match a column of the SELECT * result,
    ''' or the lookup throws and the calling method returns False.
    ''' </summary>
    Dim mstrUnsetitemnominals As String
    Dim mstrInvoiceFromOrder As String
    Dim mstrStopDupInvoices As String
    Dim mstrDfltSummPosting As String
    Dim mstrBatchTracking As String
    Dim mstrMailEnabled As String
    Dim mstrCosSource As String
    Dim mstrUpdateCosOnline As String
    Dim mstrComDocnoOnSave As String
    Dim mstrDisplayDocno As String
    Dim mstrAllowUdo As String
    Dim mstrCombVatNominals As String
    Dim mstrPurchAccDisp As String
    Dim mstrPurchUgroupOnly As String
    Dim mstrPurchaseContracts As String
    Dim mstrSalesContracts As String
    Dim mstrSalesAccDisp As String
    Dim mstrSalesUgroupOnly As String
    Dim mstrProdGrpSecurity As String
    Dim mstrRetrieveAllItems As String
    ''' <summary>
    ''' SetDefaults sets this to "Word8". Apart from Broadcasts, AllocateOnPrint and the label
    ''' fields, it is the only setting that SetDefaults touches.
    ''' </summary>
    Dim mstrUdoApplication As String
    Dim mstrSuppItemsAuto As String
    Dim mstrBackToBack As String
    ''' <summary>
    ''' For this and the other integer settings, 0 is saved as NULL, so 0 is the unset value.
    ''' </summary>
    Dim mintBatchDefault As Integer
    ''' <summary>
    ''' These batch flags, like most string settings, are passed through as they are. No code here
    ''' restricts them to a set of values, so whatever is assigned is written, except that ""
    ''' becomes NULL.
    ''' </summary>
    Dim mstrBatchChangeQty As String
    Dim mstrBatchUniqueness As String
    Dim mstrBatchReuse As String
    Dim mstrDeptOnNominal As String
    Dim mstrFastOpen As String
    Dim mstrDisableNew As String
    Dim mstrPostCostOfSales As String
    Dim mstrCosPostNominal As String
    Dim mstrCosPostAccount As String
    Dim mstrFaxEnabled As String
    Dim mstrBomPrice As String
    Dim mstrUseLowerWoPrice As String
    ''' <summary>
    ''' The separators are strings of any length. A single space is not blank, because only Nothing
    ''' and "" pass Save's empty test, so " " is stored as a space rather than as NULL.
    ''' </summary>
    Dim mstrDynamicItemSep As String
    Dim mstrDynamicDescSep As String
    Dim mstrDynCosPrice As String
    Dim mstrChgLocationAddr As String
    Dim mstrAutocalcDelydate As String
    Dim mstrLinkedCustomers As String
    Dim mstrWoSpecifications As String
    Dim mstrAllowMatrixItems As String
    Dim mstrVatFromEpDisc As String
    Dim mstrPopmenuSecurity As String
    ''' <summary>
    ''' The four batch labels form a singular and plural pair for a short and a long form.
    ''' SetDefaults fills all four, and Save writes them to batch_desc_short, batch_desc_sh_pl,
    ''' batch_desc_long and batch_desc_l_pl.
    ''' </summary>
    Dim mstrBatchDescShort As String
    Dim mstrBatchDescShPl As String
    Dim mstrBatchDescLong As String
    Dim mstrBatchDescLPl As String
    Dim mstrIncludeUnauthSupp As String
    Dim mstrIncludeUnauthCust As String
    Dim mstrIncludeUnauthWorks As String
    Dim mstrSuppItemsPrices As String
    ''' <summary>
    ''' An Integer filled from an Object column value through implicit conversion. In Retrieve, a
    ''' stored value outside the Integer range, or one that does not convert, throws, and Retrieve
    ''' then returns False with ErrorMessage set.
    ''' </summary>
    Dim mintSuppItemsEnddate As Integer
    Dim mstrCustItemsAuto As String
    Dim mstrCustItemsPrices As String
    Dim mintCustItemsEnddate As Integer
    Dim mstrGrLimitWarning As String
    Dim mstrDsLimitWarning As String
    Dim mstrNominalDropdown As String
    Dim mstrAllowNegativeStockBal As String
    Dim mstrDocumentDiscounts As String
    ''' <summary>
    ''' The short and long label fields are the ones SetDefaults fills. DisplayDepartment sits among
    ''' the same upper-case columns but gets no default, so after SetDefaults alone it saves as
    ''' NULL.
    ''' </summary>
    Dim mstrItemCosts As String
    Dim mstrShortDepartment As String
    Dim mstrLongDepartment As String
    Dim mstrDisplayDepartment As String
    Dim mstrShortNominal As String
    Dim mstrLongNominal As String
    Dim mstrShortStockLocation As String
    Dim mstrLongStockLocation As String
    Dim mstrShortSubLocation As String
    Dim mstrLongSubLocation As String
    Dim mstrShortDivision As String
    Dim mstrLongDivision As String
    Dim mstrRecalcAvpriceForIssues As String
    Dim mstrAllowCombineDivisions As String
    Dim mstrSecondLedger As String
    Dim mstrAvPriceFromItemCost As String
    Dim mstrIncludeUnauthTransf As String
    Dim mstrSuppItemsGeneric As String
    Dim mstrCustItemsGeneric As String
    Dim mstrValueCheck As String
    Dim mstrHeaderVat As String
    ''' <summary>
    ''' The column is spelt DiscountsDP in mixed case, and Save and Retrieve both use that spelling.
    ''' Like the other integers, 0 here means unset.
    ''' </summary>
    Dim mintDiscountsDP As Integer
    Dim mstrPostautovatdefault As String
    Dim mstrPostautovatvisible As String
    Dim mstrPostrefs123 As String
    Dim mstrPostduedate As String
    Dim mstrPreventCopyPo As String
    Dim mstrPreventCopySo As String
    ''' <summary>
    ''' The two trantype settings are independent strings. Nothing in this class checks one against
    ''' the other or against any list of allowed values.
    ''' </summary>
    Dim mstrDefaultTrantype As String
    Dim mstrDefaultBudgetTrantype As String
    Dim mstrSuppressXrefs As String
    Dim mstrCheckMandatoryPrints As String
    Dim mstrAllowAccessOtherTrays As String
    Dim mstrItemToUserfield As String
    Dim mstrCosFromStMod As String
    Dim mstrCustomerReturnToStock As String
    Dim mstrAddItemsToReturns As String
    Dim mstrUseOutlookMail As String
    Dim mstrAllowUnauthSo As String
    Dim mstrResetPrintedOnAmend As String
    Dim mstrOrderAmendOnRef As String
    Dim mstrPreventDupeSi As String
    Dim mstrPreventDupePi As String
    ''' <summary>
    ''' Its column is alloc_on_print. SetDefaults gives it "N", and that value survives a Retrieve
    ''' from a table that has no such column.
    ''' </summary>
    Dim mstrAllocateOnPrint As String
    ''' <summary>
    ''' VatNumber, BranchId and CommodityCodeMandatory are declared near the end but are written and
    ''' read in the middle of the sequence, after the include_unauth columns.
    ''' </summary>
    Dim mstrVatNumber As String
    Dim mstrBranchId As String
    Dim mstrCommodityCodeMandatory As String
    ''' <summary>
    ''' Read and written between include_unauth_transf and supp_items_generic, and the column read
    ''' is intrastat_url.
    ''' </summary>
    Dim mstrIntrastatUrl As String
    ''' <summary>
    ''' These three are Booleans in memory and are reset to False by Retrieve when their columns
    ''' are NULL or unreadable. DreamIsMELRETIX is stored as "Y" or "N", and the other two are stored
    ''' as Booleans.
    ''' </summary>
    Dim mblnDreamIsMELRETIX As Boolean
    ''' <summary>
    ''' Booleans start as False on a new object, so a Save that never sets these still writes False
    ''' into their columns, when the columns exist, rather than NULL.
    ''' </summary>
    Dim mblnAddReturnsToSalesOrders As Boolean
    Dim mblnAddReturnsToPurchaseOrders As Boolean

#End Region

#Region "  Instance methods"
    ''' <summary>
    ''' Writes the settings row for Company, inserting it when none exists and updating it
    ''' otherwise. Returns True only when exactly one row was written. On failure it returns
    ''' False and sets ErrorMessage, except when Update simply reports a count other than one.
    ''' </summary>
    Public Function Save() As Boolean
        ' Stays False on every early exit. Only the count check after Update sets it, so the
        ' mandatory-field Returns and the Catch all report False.
        Dim blnOK As Boolean = False
        ' Created inside the Try so that a failure in the constructor or in Open lands in the
        ' Catch. That Catch disposes the connection only if it was created.
        Dim sqlConn As SqlClient.SqlConnection
        Dim strSQL As String
        Dim sqlCmd As SqlClient.SqlCommand
        ' One adapter serves both Fill and Update. The command builder attaches to it, so the same
        ' adapter must be used for both steps.
        Dim sqlDataAdapter As SqlClient.SqlDataAdapter
        ' Holds the single table named Insert. It lives only for this call, so changes to its row
        ' reach the database only through the Update below.
        Dim dsInsert As DataSet
        Dim rowInsert As DataRow
        ' No member of the builder is called directly. The adapter asks it for INSERT and UPDATE
        ' commands when Update runs. With the builder's default settings, the UPDATE compares the
        ' row's original values, so a row changed by someone else between Fill and Update makes
        ' Update throw, and the Catch reports it.
        Dim cmdbInsert As SqlClient.SqlCommandBuilder
        ' Receives the count returned by Update and is read only after the Using block has ended.
        Dim intRecsAffctd As Integer

        Try
            sqlConn = New SqlClient.SqlConnection
            ' An unset ConnectString makes Open throw, and the Catch turns that into an
            ' ErrorMessage and a False result before any SQL runs.
            sqlConn.ConnectionString = mstrConnection
            ' Opened explicitly so that the same open connection serves both Fill and Update. A
            ' closed connection would be opened and closed again by each of those calls on its
            ' own.
            sqlConn.Open()

            '*** Get the settings record for the company
            strSQL = "SELECT *" & vbCrLf
            ' SELECT * makes the DataTable carry whatever columns the table has at run time.
            ' This is what the optional-column Try blocks rely on, and it is also the column
            ' list the command builder inserts and updates.
            strSQL = strSQL & " FROM DSDBA.system_settings" & vbCrLf
            ' The company value goes in as a parameter and is never joined into the SQL text, so
            ' any character in Company is compared literally.
            strSQL = strSQL & " WHERE company = @company" & vbCrLf

            ' The command is bound to the open connection, and the commands that the builder
            ' derives from it run on that same connection during Update.
            sqlCmd = New SqlClient.SqlCommand(strSQL, sqlConn)
            ' AddWithValue with a Nothing value does not send the parameter at all, and the
            ' query then fails for a missing @company. Coalescing to "" keeps the query valid.
            ' A blank company matches no row here, and Save rejects it further down.
            sqlCmd.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            ' The adapter is created without a command, and its SelectCommand is set just before
            ' Fill. The builder reads that SelectCommand when it makes the write commands.
            sqlDataAdapter = New SqlClient.SqlDataAdapter
            dsInsert = New DataSet("dsInsert")
            sqlDataAdapter.SelectCommand = sqlCmd
            ' The DataSet is new, so Tables(0) below is always the table filled here under the
            ' name Insert.
            sqlDataAdapter.Fill(dsInsert, "Insert")
            ' The builder derives INSERT and UPDATE statements from the adapter's
            ' SelectCommand, so it must be created after that command is set. It stays
            ' attached to the adapter until Update runs. Generating the UPDATE needs a primary
            ' key or unique column in the SELECT * result. Without one, Update throws and the
            ' outer Catch reports the message.
            cmdbInsert = New SqlClient.SqlCommandBuilder(sqlDataAdapter)

            ' Disposing the connection when the block ends also covers the early Returns for
            ' the mandatory fields.
            Using sqlConn
                ' A new row starts with every column DBNull. It is added to the table at once
                ' so that Update sees it as an insert. Columns not assigned below are inserted
                ' as NULL.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    '*** There is no current record, create a new one
                    rowInsert = dsInsert.Tables(0).NewRow()
                    dsInsert.Tables(0).Rows.Add(rowInsert)
                Else
                    '*** Retrieve the existing record
                    rowInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' In Visual Basic, Nothing compares equal to "", so an unset Company and an
                ' empty Company both take the Else branch. The same holds for every string
                ' test below: Nothing and "" are both saved as NULL.
                If mstrCompany <> "" Then
                    ' Assigned even on an existing row, where it already holds the matching key.
                    ' On a new row, this is what gives the inserted row its company.
                    rowInsert("company") = mstrCompany
                Else
                    '*** Mandatory string property not set
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    ' The check runs after the SELECT, so the database is still read even when
                    ' Company is blank. Returning here leaves the Using block, which disposes
                    ' the connection. The row added above goes away with the DataSet, so
                    ' nothing is written and the method returns False.
                    Return blnOK
                End If
                ' Broadcasts is mandatory like Company. SetDefaults supplies "N", so callers
                ' that start from SetDefaults pass this check.
                If mstrBroadcasts <> "" Then
                    ' Written only once both mandatory values are known to be present. Every
                    ' optional column is assigned after this point.
                    rowInsert("broadcasts") = mstrBroadcasts
                Else
                    '*** Mandatory string property not set
                    mstrErrorMessage = "The property for string field Broadcasts cannot be null."
                    ' Same early exit as for Company: the Using block closes the connection, and
                    ' ErrorMessage names the field.
                    Return blnOK
                End If
                ' Every optional column is rewritten on every save. An empty or Nothing
                ' property turns into NULL and replaces whatever the row held before.
                ' Properties never loaded by Retrieve will therefore blank stored values, so
                ' Retrieve first when only some settings should change.
                If mstrPostStockPrice <> "" Then
                    ' For example, PostStockPrice = "Y" stores Y, while PostStockPrice = "" or
                    ' Nothing stores NULL.
                    rowInsert("post_stock_price") = mstrPostStockPrice
                Else
                    ' NULL is written instead of "" so that Retrieve's IsNull test leaves the
                    ' field alone when it is read back.
                    rowInsert("post_stock_price") = System.DBNull.Value
                End If
                ' Values go into the row without trimming or length checks. Any length or type
                ' limit is enforced only when Update sends the row, and an error raised there ends
                ' in the outer Catch.
                If mstrUnsetitemnominals <> "" Then
                    rowInsert("unsetitemnominals") = mstrUnsetitemnominals
                Else
                    rowInsert("unsetitemnominals") = System.DBNull.Value
                End If
                ' Because every column is assigned, an existing row is always marked as modified.
                ' Update therefore sends an UPDATE even when no value changed, and it reports one
                ' row.
                If mstrInvoiceFromOrder <> "" Then
                    rowInsert("invoice_from_order") = mstrInvoiceFromOrder
                Else
                    rowInsert("invoice_from_order") = System.DBNull.Value
                End If
                ' Assigning a string to a column whose type is not String makes the DataRow
                ' convert it. A value that cannot convert throws here, before any SQL is sent, and
                ' the Catch reports the message.
                If mstrStopDupInvoices <> "" Then
                    rowInsert("stop_dup_invoices") = mstrStopDupInvoices
                Else
                    rowInsert("stop_dup_invoices") = System.DBNull.Value
                End If
                If mstrDfltSummPosting <> "" Then
                    rowInsert("dflt_summ_posting") = mstrDfltSummPosting
                Else
                    rowInsert("dflt_summ_posting") = System.DBNull.Value
                End If
                ' The batch settings are written in the same pattern as the others. batch_default,
                ' an Integer, follows back_to_back further down rather than sitting next to the
                ' other batch columns.
                If mstrBatchTracking <> "" Then
                    rowInsert("batch_tracking") = mstrBatchTracking
                Else
                    rowInsert("batch_tracking") = System.DBNull.Value
                End If
                If mstrMailEnabled <> "" Then
                    rowInsert("mail_enabled") = mstrMailEnabled
                Else
                    rowInsert("mail_enabled") = System.DBNull.Value
                End If
                ' Column names are given as literals in each block, so renaming a column means
                ' changing both this block and the matching read in Retrieve.
                If mstrCosSource <> "" Then
                    rowInsert("cos_source") = mstrCosSource
                Else
                    rowInsert("cos_source") = System.DBNull.Value
                End If
                If mstrUpdateCosOnline <> "" Then
                    rowInsert("update_cos_online") = mstrUpdateCosOnline
                Else
                    rowInsert("update_cos_online") = System.DBNull.Value
                End If
                If mstrComDocnoOnSave <> "" Then
                    rowInsert("com_docno_on_save") = mstrComDocnoOnSave
                Else
                    rowInsert("com_docno_on_save") = System.DBNull.Value
                End If
                If mstrDisplayDocno <> "" Then
                    rowInsert("display_docno") = mstrDisplayDocno
                Else
                    rowInsert("display_docno") = System.DBNull.Value
                End If
                If mstrAllowUdo <> "" Then
                    rowInsert("allow_udo") = mstrAllowUdo
                Else
                    rowInsert("allow_udo") = System.DBNull.Value
                End If
                If mstrCombVatNominals <> "" Then
                    rowInsert("comb_vat_nominals") = mstrCombVatNominals
                Else
                    rowInsert("comb_vat_nominals") = System.DBNull.Value
                End If
                ' The purchase and sales display and group settings are written as separate
                ' columns and are not checked against each other.
                If mstrPurchAccDisp <> "" Then
                    rowInsert("purch_acc_disp") = mstrPurchAccDisp
                Else
                    rowInsert("purch_acc_disp") = System.DBNull.Value
                End If
                If mstrPurchUgroupOnly <> "" Then
                    rowInsert("purch_ugroup_only") = mstrPurchUgroupOnly
                Else
                    rowInsert("purch_ugroup_only") = System.DBNull.Value
                End If
                If mstrPurchaseContracts <> "" Then
                    rowInsert("purchase_contracts") = mstrPurchaseContracts
                Else
                    rowInsert("purchase_contracts") = System.DBNull.Value
                End If
                If mstrSalesContracts <> "" Then
                    rowInsert("sales_contracts") = mstrSalesContracts
                Else
                    rowInsert("sales_contracts") = System.DBNull.Value
                End If
                If mstrSalesAccDisp <> "" Then
                    rowInsert("sales_acc_disp") = mstrSalesAccDisp
                Else
                    rowInsert("sales_acc_disp") = System.DBNull.Value
                End If
                If mstrSalesUgroupOnly <> "" Then
                    rowInsert("sales_ugroup_only") = mstrSalesUgroupOnly
                Else
                    rowInsert("sales_ugroup_only") = System.DBNull.Value
                End If
                If mstrProdGrpSecurity <> "" Then
                    rowInsert("prod_grp_security") = mstrProdGrpSecurity
                Else
                    rowInsert("prod_grp_security") = System.DBNull.Value
                End If
                If mstrRetrieveAllItems <> "" Then
                    rowInsert("retrieve_all_items") = mstrRetrieveAllItems
                Else
                    rowInsert("retrieve_all_items") = System.DBNull.Value
                End If
                ' UdoApplication carries "Word8" after SetDefaults, so a save after SetDefaults
                ' stores that value unless it is changed first.
                If mstrUdoApplication <> "" Then
                    rowInsert("udo_application") = mstrUdoApplication
                Else
                    rowInsert("udo_application") = System.DBNull.Value
                End If
                If mstrSuppItemsAuto <> "" Then
                    rowInsert("supp_items_auto") = mstrSuppItemsAuto
                Else
                    rowInsert("supp_items_auto") = System.DBNull.Value
                End If
                ' back_to_back is the last string before the first integer column, batch_default.
                If mstrBackToBack <> "" Then
                    rowInsert("back_to_back") = mstrBackToBack
                Else
                    rowInsert("back_to_back") = System.DBNull.Value
                End If
                ' Zero cannot be told apart from unset here, so 0 is saved as NULL. For
                ' example, BatchDefault = 5 stores 5, but BatchDefault = 0 stores NULL. A
                ' later Retrieve into a fresh object gives 0 again, while one into an object
                ' already holding 5 keeps 5.
                If mintBatchDefault <> 0 Then
                    ' The Integer is boxed into the row, and the DataRow converts it to the
                    ' column's type. A value that does not fit that type throws and ends in the
                    ' outer Catch.
                    rowInsert("batch_default") = mintBatchDefault
                Else
                    '*** non string field
                    rowInsert("batch_default") = System.DBNull.Value
                End If
                ' From here to popmenu_security the batch and other flag columns follow the usual
                ' rule: a non-blank value is stored as it is, and a blank one becomes NULL.
                If mstrBatchChangeQty <> "" Then
                    rowInsert("batch_change_qty") = mstrBatchChangeQty
                Else
                    rowInsert("batch_change_qty") = System.DBNull.Value
                End If
                If mstrBatchUniqueness <> "" Then
                    rowInsert("batch_uniqueness") = mstrBatchUniqueness
                Else
                    rowInsert("batch_uniqueness") = System.DBNull.Value
                End If
                If mstrBatchReuse <> "" Then
                    rowInsert("batch_reuse") = mstrBatchReuse
                Else
                    rowInsert("batch_reuse") = System.DBNull.Value
                End If
                If mstrDeptOnNominal <> "" Then
                    rowInsert("dept_on_nominal") = mstrDeptOnNominal
                Else
                    rowInsert("dept_on_nominal") = System.DBNull.Value
                End If
                If mstrFastOpen <> "" Then
                    rowInsert("fast_open") = mstrFastOpen
                Else
                    rowInsert("fast_open") = System.DBNull.Value
                End If
                If mstrDisableNew <> "" Then
                    rowInsert("disable_new") = mstrDisableNew
                Else
                    rowInsert("disable_new") = System.DBNull.Value
                End If
                If mstrPostCostOfSales <> "" Then
                    rowInsert("post_cost_of_sales") = mstrPostCostOfSales
                Else
                    rowInsert("post_cost_of_sales") = System.DBNull.Value
                End If
                ' cos_post_nominal and cos_post_account are independent strings. Nothing here
                ' checks that they form a valid pair.
                If mstrCosPostNominal <> "" Then
                    rowInsert("cos_post_nominal") = mstrCosPostNominal
                Else
                    rowInsert("cos_post_nominal") = System.DBNull.Value
                End If
                If mstrCosPostAccount <> "" Then
                    rowInsert("cos_post_account") = mstrCosPostAccount
                Else
                    rowInsert("cos_post_account") = System.DBNull.Value
                End If
                If mstrFaxEnabled <> "" Then
                    rowInsert("fax_enabled") = mstrFaxEnabled
                Else
                    rowInsert("fax_enabled") = System.DBNull.Value
                End If
                If mstrBomPrice <> "" Then
                    rowInsert("bom_price") = mstrBomPrice
                Else
                    rowInsert("bom_price") = System.DBNull.Value
                End If
                If mstrUseLowerWoPrice <> "" Then
                    rowInsert("use_lower_wo_price") = mstrUseLowerWoPrice
                Else
                    rowInsert("use_lower_wo_price") = System.DBNull.Value
                End If
                ' dynamic_item_sep and dynamic_desc_sep keep whitespace as it is, because the
                ' empty test compares only with "".
                If mstrDynamicItemSep <> "" Then
                    rowInsert("dynamic_item_sep") = mstrDynamicItemSep
                Else
                    rowInsert("dynamic_item_sep") = System.DBNull.Value
                End If
                If mstrDynamicDescSep <> "" Then
                    rowInsert("dynamic_desc_sep") = mstrDynamicDescSep
                Else
                    rowInsert("dynamic_desc_sep") = System.DBNull.Value
                End If
                If mstrDynCosPrice <> "" Then
                    rowInsert("dyn_cos_price") = mstrDynCosPrice
                Else
                    rowInsert("dyn_cos_price") = System.DBNull.Value
                End If
                If mstrChgLocationAddr <> "" Then
                    rowInsert("chg_location_addr") = mstrChgLocationAddr
                Else
                    rowInsert("chg_location_addr") = System.DBNull.Value
                End If
                If mstrAutocalcDelydate <> "" Then
                    rowInsert("autocalc_delydate") = mstrAutocalcDelydate
                Else
                    rowInsert("autocalc_delydate") = System.DBNull.Value
                End If
                If mstrLinkedCustomers <> "" Then
                    rowInsert("linked_customers") = mstrLinkedCustomers
                Else
                    rowInsert("linked_customers") = System.DBNull.Value
                End If
                If mstrWoSpecifications <> "" Then
                    rowInsert("wo_specifications") = mstrWoSpecifications
                Else
                    rowInsert("wo_specifications") = System.DBNull.Value
                End If
                If mstrAllowMatrixItems <> "" Then
                    rowInsert("allow_matrix_items") = mstrAllowMatrixItems
                Else
                    rowInsert("allow_matrix_items") = System.DBNull.Value
                End If
                If mstrVatFromEpDisc <> "" Then
                    rowInsert("vat_from_ep_disc") = mstrVatFromEpDisc
                Else
                    rowInsert("vat_from_ep_disc") = System.DBNull.Value
                End If
                If mstrPopmenuSecurity <> "" Then
                    rowInsert("popmenu_security") = mstrPopmenuSecurity
                Else
                    rowInsert("popmenu_security") = System.DBNull.Value
                End If
                ' After SetDefaults these four receive Batch, Batches, Batch Number and Batch
                ' Numbers. Clearing one of them to "" before Save stores NULL instead.
                If mstrBatchDescShort <> "" Then
                    rowInsert("batch_desc_short") = mstrBatchDescShort
                Else
                    rowInsert("batch_desc_short") = System.DBNull.Value
                End If
                If mstrBatchDescShPl <> "" Then
                    rowInsert("batch_desc_sh_pl") = mstrBatchDescShPl
                Else
                    rowInsert("batch_desc_sh_pl") = System.DBNull.Value
                End If
                If mstrBatchDescLong <> "" Then
                    rowInsert("batch_desc_long") = mstrBatchDescLong
                Else
                    rowInsert("batch_desc_long") = System.DBNull.Value
                End If
                If mstrBatchDescLPl <> "" Then
                    rowInsert("batch_desc_l_pl") = mstrBatchDescLPl
                Else
                    rowInsert("batch_desc_l_pl") = System.DBNull.Value
                End If
                If mstrIncludeUnauthSupp <> "" Then
                    rowInsert("include_unauth_supp") = mstrIncludeUnauthSupp
                Else
                    rowInsert("include_unauth_supp") = System.DBNull.Value
                End If
                If mstrIncludeUnauthCust <> "" Then
                    rowInsert("include_unauth_cust") = mstrIncludeUnauthCust
                Else
                    rowInsert("include_unauth_cust") = System.DBNull.Value
                End If
                If mstrIncludeUnauthWorks <> "" Then
                    rowInsert("include_unauth_works") = mstrIncludeUnauthWorks
                Else
                    rowInsert("include_unauth_works") = System.DBNull.Value
                End If
                ' vat_number, branch_id and commodity_code_mandatory are written here, between
                ' include_unauth_works and supp_items_prices, and Retrieve reads them in the same
                ' order.
                If mstrVatNumber <> "" Then
                    rowInsert("vat_number") = mstrVatNumber
                Else
                    rowInsert("vat_number") = System.DBNull.Value
                End If
                If mstrBranchId <> "" Then
                    rowInsert("branch_id") = mstrBranchId
                Else
                    rowInsert("branch_id") = System.DBNull.Value
                End If
                If mstrCommodityCodeMandatory <> "" Then
                    rowInsert("commodity_code_mandatory") = mstrCommodityCodeMandatory
                Else
                    rowInsert("commodity_code_mandatory") = System.DBNull.Value
                End If
                If mstrSuppItemsPrices <> "" Then
                    rowInsert("supp_items_prices") = mstrSuppItemsPrices
                Else
                    rowInsert("supp_items_prices") = System.DBNull.Value
                End If
                ' Like batch_default, 0 here is stored as NULL, so an end-date setting of 0
                ' cannot be stored.
                If mintSuppItemsEnddate <> 0 Then
                    ' For example, SuppItemsEnddate = 30 stores 30. A negative value is not zero,
                    ' so it is stored as it is.
                    rowInsert("supp_items_enddate") = mintSuppItemsEnddate
                Else
                    '*** non string field
                    rowInsert("supp_items_enddate") = System.DBNull.Value
                End If
                If mstrCustItemsAuto <> "" Then
                    rowInsert("cust_items_auto") = mstrCustItemsAuto
                Else
                    rowInsert("cust_items_auto") = System.DBNull.Value
                End If
                If mstrCustItemsPrices <> "" Then
                    rowInsert("cust_items_prices") = mstrCustItemsPrices
                Else
                    rowInsert("cust_items_prices") = System.DBNull.Value
                End If
                If mintCustItemsEnddate <> 0 Then
                    ' Same rule as supp_items_enddate: any non-zero Integer, including a negative
                    ' one, is written, and 0 becomes NULL.
                    rowInsert("cust_items_enddate") = mintCustItemsEnddate
                Else
                    '*** non string field
                    rowInsert("cust_items_enddate") = System.DBNull.Value
                End If
                If mstrGrLimitWarning <> "" Then
                    rowInsert("gr_limit_warning") = mstrGrLimitWarning
                Else
                    rowInsert("gr_limit_warning") = System.DBNull.Value
                End If
                If mstrDsLimitWarning <> "" Then
                    rowInsert("ds_limit_warning") = mstrDsLimitWarning
                Else
                    rowInsert("ds_limit_warning") = System.DBNull.Value
                End If
                If mstrNominalDropdown <> "" Then
                    rowInsert("nominal_dropdown") = mstrNominalDropdown
                Else
                    rowInsert("nominal_dropdown") = System.DBNull.Value
                End If
                If mstrAllowNegativeStockBal <> "" Then
                    rowInsert("allow_negative_stock_bal") = mstrAllowNegativeStockBal
                Else
                    rowInsert("allow_negative_stock_bal") = System.DBNull.Value
                End If
                If mstrDocumentDiscounts <> "" Then
                    ' Document_Discounts and Item_Costs use mixed case, and the label columns
                    ' below use upper case. Save and Retrieve spell each one the same way, and the
                    ' row's column lookup falls back to a case-insensitive match when no exact
                    ' match exists.
                    rowInsert("Document_Discounts") = mstrDocumentDiscounts
                Else
                    rowInsert("Document_Discounts") = System.DBNull.Value
                End If
                If mstrItemCosts <> "" Then
                    rowInsert("Item_Costs") = mstrItemCosts
                Else
                    rowInsert("Item_Costs") = System.DBNull.Value
                End If
                If mstrShortDepartment <> "" Then
                    ' SHORT_DEPARTMENT to LONG_DIVISION hold the paired labels that SetDefaults
                    ' fills, so after SetDefaults and Save these columns all get text.
                    rowInsert("SHORT_DEPARTMENT") = mstrShortDepartment
                Else
                    rowInsert("SHORT_DEPARTMENT") = System.DBNull.Value
                End If
                If mstrLongDepartment <> "" Then
                    rowInsert("LONG_DEPARTMENT") = mstrLongDepartment
                Else
                    rowInsert("LONG_DEPARTMENT") = System.DBNull.Value
                End If
                If mstrDisplayDepartment <> "" Then
                    ' DISPLAY_DEPARTMENT has no SetDefaults value, so an object prepared only by
                    ' SetDefaults saves NULL here while the label columns around it get text.
                    rowInsert("DISPLAY_DEPARTMENT") = mstrDisplayDepartment
                Else
                    rowInsert("DISPLAY_DEPARTMENT") = System.DBNull.Value
                End If
                If mstrShortNominal <> "" Then
                    rowInsert("SHORT_NOMINAL") = mstrShortNominal
                Else
                    rowInsert("SHORT_NOMINAL") = System.DBNull.Value
                End If
                If mstrLongNominal <> "" Then
                    rowInsert("LONG_NOMINAL") = mstrLongNominal
                Else
                    rowInsert("LONG_NOMINAL") = System.DBNull.Value
                End If
                If mstrShortStockLocation <> "" Then
                    rowInsert("SHORT_STOCK_LOCATION") = mstrShortStockLocation
                Else
                    rowInsert("SHORT_STOCK_LOCATION") = System.DBNull.Value
                End If
                If mstrLongStockLocation <> "" Then
                    rowInsert("LONG_STOCK_LOCATION") = mstrLongStockLocation
                Else
                    rowInsert("LONG_STOCK_LOCATION") = System.DBNull.Value
                End If
                If mstrShortSubLocation <> "" Then
                    rowInsert("SHORT_SUB_LOCATION") = mstrShortSubLocation
                Else
                    rowInsert("SHORT_SUB_LOCATION") = System.DBNull.Value
                End If
                If mstrLongSubLocation <> "" Then
                    rowInsert("LONG_SUB_LOCATION") = mstrLongSubLocation
                Else
                    rowInsert("LONG_SUB_LOCATION") = System.DBNull.Value
                End If
                If mstrShortDivision <> "" Then
                    rowInsert("SHORT_DIVISION") = mstrShortDivision
                Else
                    rowInsert("SHORT_DIVISION") = System.DBNull.Value
                End If
                If mstrLongDivision <> "" Then
                    rowInsert("LONG_DIVISION") = mstrLongDivision
                Else
                    rowInsert("LONG_DIVISION") = System.DBNull.Value
                End If
                ' From here the remaining plain string columns, up to prevent_dupe_pi, are
                ' assigned without a Try. A missing column among them throws, and the whole save
                ' fails.
                If mstrRecalcAvpriceForIssues <> "" Then
                    rowInsert("recalc_avprice_for_issues") = mstrRecalcAvpriceForIssues
                Else
                    rowInsert("recalc_avprice_for_issues") = System.DBNull.Value
                End If
                If mstrAllowCombineDivisions <> "" Then
                    rowInsert("allow_combine_divisions") = mstrAllowCombineDivisions
                Else
                    rowInsert("allow_combine_divisions") = System.DBNull.Value
                End If
                If mstrSecondLedger <> "" Then
                    rowInsert("second_ledger") = mstrSecondLedger
                Else
                    rowInsert("second_ledger") = System.DBNull.Value
                End If
                If mstrAvPriceFromItemCost <> "" Then
                    rowInsert("av_price_from_item_cost") = mstrAvPriceFromItemCost
                Else
                    rowInsert("av_price_from_item_cost") = System.DBNull.Value
                End If
                If mstrIncludeUnauthTransf <> "" Then
                    rowInsert("include_unauth_transf") = mstrIncludeUnauthTransf
                Else
                    rowInsert("include_unauth_transf") = System.DBNull.Value
                End If
                ' intrastat_url is written between include_unauth_transf and supp_items_generic.
                ' Because the statement is not guarded, the column must exist for Save to succeed.
                If mstrIntrastatUrl <> "" Then
                    rowInsert("intrastat_url") = mstrIntrastatUrl
                Else
                    rowInsert("intrastat_url") = System.DBNull.Value
                End If
                If mstrSuppItemsGeneric <> "" Then
                    rowInsert("supp_items_generic") = mstrSuppItemsGeneric
                Else
                    rowInsert("supp_items_generic") = System.DBNull.Value
                End If
                If mstrCustItemsGeneric <> "" Then
                    rowInsert("cust_items_generic") = mstrCustItemsGeneric
                Else
                    rowInsert("cust_items_generic") = System.DBNull.Value
                End If
                If mstrValueCheck <> "" Then
                    rowInsert("value_check") = mstrValueCheck
                Else
                    rowInsert("value_check") = System.DBNull.Value
                End If
                If mstrHeaderVat <> "" Then
                    rowInsert("header_vat") = mstrHeaderVat
                Else
                    rowInsert("header_vat") = System.DBNull.Value
                End If
                ' DiscountsDP follows the same rule as the other integers: 2 is stored as 2,
                ' and 0 is stored as NULL. A stored NULL is never read back as 0 over an
                ' existing value.
                If mintDiscountsDP <> 0 Then
                    ' For example, DiscountsDP = 2 writes 2. After a save of 0, a later Retrieve
                    ' into a fresh object reads NULL and leaves the field at 0.
                    rowInsert("DiscountsDP") = mintDiscountsDP
                Else
                    '*** non string field
                    rowInsert("DiscountsDP") = System.DBNull.Value
                End If
                ' postautovatdefault, postautovatvisible, postrefs123 and postduedate have no
                ' underscores, and the same spellings are used in Retrieve.
                If mstrPostautovatdefault <> "" Then
                    rowInsert("postautovatdefault") = mstrPostautovatdefault
                Else
                    rowInsert("postautovatdefault") = System.DBNull.Value
                End If
                If mstrPostautovatvisible <> "" Then
                    rowInsert("postautovatvisible") = mstrPostautovatvisible
                Else
                    rowInsert("postautovatvisible") = System.DBNull.Value
                End If
                If mstrPostrefs123 <> "" Then
                    rowInsert("postrefs123") = mstrPostrefs123
                Else
                    rowInsert("postrefs123") = System.DBNull.Value
                End If
                If mstrPostduedate <> "" Then
                    rowInsert("postduedate") = mstrPostduedate
                Else
                    rowInsert("postduedate") = System.DBNull.Value
                End If
                If mstrPreventCopyPo <> "" Then
                    rowInsert("prevent_copy_po") = mstrPreventCopyPo
                Else
                    rowInsert("prevent_copy_po") = System.DBNull.Value
                End If
                If mstrPreventCopySo <> "" Then
                    rowInsert("prevent_copy_so") = mstrPreventCopySo
                Else
                    rowInsert("prevent_copy_so") = System.DBNull.Value
                End If
                ' default_trantype and default_budget_trantype are plain strings, stored as NULL
                ' when blank.
                If mstrDefaultTrantype <> "" Then
                    rowInsert("default_trantype") = mstrDefaultTrantype
                Else
                    rowInsert("default_trantype") = System.DBNull.Value
                End If
                If mstrDefaultBudgetTrantype <> "" Then
                    rowInsert("default_budget_trantype") = mstrDefaultBudgetTrantype
                Else
                    rowInsert("default_budget_trantype") = System.DBNull.Value
                End If
                If mstrSuppressXrefs <> "" Then
                    rowInsert("suppress_xrefs") = mstrSuppressXrefs
                Else
                    rowInsert("suppress_xrefs") = System.DBNull.Value
                End If
                If mstrCheckMandatoryPrints <> "" Then
                    rowInsert("check_mandatory_prints") = mstrCheckMandatoryPrints
                Else
                    rowInsert("check_mandatory_prints") = System.DBNull.Value
                End If
                If mstrAllowAccessOtherTrays <> "" Then
                    rowInsert("allow_access_other_trays") = mstrAllowAccessOtherTrays
                Else
                    rowInsert("allow_access_other_trays") = System.DBNull.Value
                End If
                ' item_to_userfield and the return and mail settings that follow are plain string
                ' columns that every save must be able to write.
                If mstrItemToUserfield <> "" Then
                    rowInsert("item_to_userfield") = mstrItemToUserfield
                Else
                    rowInsert("item_to_userfield") = System.DBNull.Value
                End If
                If mstrCosFromStMod <> "" Then
                    rowInsert("cos_from_st_mod") = mstrCosFromStMod
                Else
                    rowInsert("cos_from_st_mod") = System.DBNull.Value
                End If
                If mstrCustomerReturnToStock <> "" Then
                    rowInsert("customer_return_to_stock") = mstrCustomerReturnToStock
                Else
                    rowInsert("customer_return_to_stock") = System.DBNull.Value
                End If
                If mstrAddItemsToReturns <> "" Then
                    rowInsert("add_items_to_returns") = mstrAddItemsToReturns
                Else
                    rowInsert("add_items_to_returns") = System.DBNull.Value
                End If
                If mstrUseOutlookMail <> "" Then
                    rowInsert("use_outlook_mail") = mstrUseOutlookMail
                Else
                    rowInsert("use_outlook_mail") = System.DBNull.Value
                End If
                If mstrAllowUnauthSo <> "" Then
                    rowInsert("allow_unauth_so") = mstrAllowUnauthSo
                Else
                    rowInsert("allow_unauth_so") = System.DBNull.Value
                End If
                If mstrResetPrintedOnAmend <> "" Then
                    rowInsert("reset_printed_on_amend") = mstrResetPrintedOnAmend
                Else
                    rowInsert("reset_printed_on_amend") = System.DBNull.Value
                End If
                If mstrOrderAmendOnRef <> "" Then
                    rowInsert("order_amend_on_ref") = mstrOrderAmendOnRef
                Else
                    rowInsert("order_amend_on_ref") = System.DBNull.Value
                End If
                If mstrPreventDupeSi <> "" Then
                    rowInsert("prevent_dupe_si") = mstrPreventDupeSi
                Else
                    rowInsert("prevent_dupe_si") = System.DBNull.Value
                End If
                If mstrPreventDupePi <> "" Then
                    rowInsert("prevent_dupe_pi") = mstrPreventDupePi
                Else
                    rowInsert("prevent_dupe_pi") = System.DBNull.Value
                End If
                ' The column name alloc_on_print differs from the property name
                ' AllocateOnPrint. If the table has no such column, the name lookup throws and
                ' the empty Catch skips it, so the save still goes ahead without it.
                Try
                    ' Inside its own Try, so a missing alloc_on_print column affects only this
                    ' assignment and not the columns before or after it.
                    If mstrAllocateOnPrint <> "" Then
                        rowInsert("alloc_on_print") = mstrAllocateOnPrint
                    Else
                        rowInsert("alloc_on_print") = System.DBNull.Value
                    End If
                Catch ex As Exception

                End Try

                ' This flag is stored as "Y" or "N" rather than NULL, so a save that includes
                ' the column always leaves it filled. If the column is missing, the assignment
                ' is skipped silently.
                Try
                    If mblnDreamIsMELRETIX Then
                        ' For example, DreamIsMELRETIX = True stores Y and False stores N. A fresh
                        ' object therefore writes N on its first save.
                        rowInsert("dream_is_melretix") = "Y"
                    Else
                        rowInsert("dream_is_melretix") = "N"
                    End If
                Catch ex As Exception

                End Try

                ' Both Booleans are written as they are, so the columns must accept Boolean
                ' values. They share one Try, so a failure on the sales column also skips the
                ' purchase column, and the row keeps its previous values for whatever was
                ' skipped.
                Try
                    ' If only the purchase column is missing, the sales value has already been
                    ' assigned before the exception, and it is still saved.
                    rowInsert("add_returns_to_sales_orders") = mblnAddReturnsToSalesOrders
                    rowInsert("add_returns_to_purchase_orders") = mblnAddReturnsToPurchaseOrders
                Catch ex As Exception

                End Try

                ' Update sends the generated INSERT when the row was added above, or an UPDATE
                ' when the existing row was changed. The table name must match the one used in
                ' Fill, or Update finds no table to save.
                intRecsAffctd = sqlDataAdapter.Update(dsInsert, "Insert")
            End Using

            ' Update returns the number of rows it changed in the database. One means the
            ' single settings row was written; any other count leaves the result False without
            ' an error message.
            If intRecsAffctd = 1 Then
                ' When several rows share the company, only the first row filled is edited. Update
                ' then still reports 1, and this returns True.
                blnOK = True
            End If

            '*** Tidy up
            sqlDataAdapter = Nothing
            dsInsert = Nothing

            sqlConn.Close()

        Catch ex As Exception
            ' Exceptions are not rethrown. The caller has to check the returned Boolean and
            ' read ErrorMessage. Nothing is written unless Update itself ran.
            mstrErrorMessage = ex.Message
            ' Covers failures that happen before the Using block starts, such as in Fill, where
            ' the connection is already open but not yet under Using.
            If sqlConn IsNot Nothing Then sqlConn.Dispose()
        End Try

        ' The single exit for every path except the two mandatory-field Returns. It gives True
        ' only after the count check passed.
        Return blnOK
    End Function

    ''' <summary>
    ''' Loads the settings row for Company into the fields. Returns True only when exactly one
    ''' row exists and every mandatory column could be read. NULL columns leave the matching
    ''' fields as they were.
    ''' </summary>
    Public Function Retrieve() As Boolean
        ' Stays False when no row or several rows match, and when any exception is caught.
        Dim blnOK As Boolean = False
        Dim sqlConn As SqlClient.SqlConnection
        Dim strSQL As String
        Dim sqlCmd As SqlClient.SqlCommand
        Dim sqlDataAdapter As SqlClient.SqlDataAdapter
        ' Holds the single table named Lookup. It is read only and never written back.
        Dim dsLookup As DataSet
        Dim rowValue As DataRow

        Try
            sqlConn = New SqlClient.SqlConnection
            ' The same ConnectString as Save uses. If it is unset, Open throws, and the Catch
            ' reports the message.
            sqlConn.ConnectionString = mstrConnection
            ' Opened explicitly so that Fill uses this connection as it is. It stays open until
            ' the Close below or the Dispose in the Catch.
            sqlConn.Open()

            '*** Get the settings record for the company
            strSQL = "SELECT *" & vbCrLf
            ' SELECT * is used here too, so a column absent from the table makes any unguarded
            ' lookup below throw. Only the last few reads are guarded against that.
            strSQL = strSQL & " FROM DSDBA.system_settings" & vbCrLf
            strSQL = strSQL & " WHERE company = @company" & vbCrLf

            ' Bound to the open connection. No command builder is attached here, because nothing
            ' is written.
            sqlCmd = New SqlClient.SqlCommand(strSQL, sqlConn)
            ' A blank or Nothing company is sent as "", which normally matches no row.
            ' Retrieve then returns False with the fields unchanged.
            sqlCmd.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            sqlDataAdapter = New SqlClient.SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            sqlDataAdapter.SelectCommand = sqlCmd
            ' The DataSet is new, so Tables(0) below is the table filled here under the name
            ' Lookup.
            sqlDataAdapter.Fill(dsLookup, "Lookup")
            ' Exactly one row is required. No row, or more than one row for the company,
            ' returns False without setting ErrorMessage and without touching any field.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                ' The only row of the result. Every field below is taken from it.
                rowValue = dsLookup.Tables(0).Rows(0)
                ' Company and Broadcasts are read without a NULL check, and converting DBNull
                ' to String throws. The outer Catch then stores the message and Retrieve
                ' returns False. Save refuses to write a row with either of them blank, which
                ' keeps rows it writes readable here.
                mstrCompany = rowValue("company")
                ' Read without a NULL check, like company. A NULL broadcasts column therefore ends
                ' Retrieve with False after Company has already been replaced.
                mstrBroadcasts = rowValue("broadcasts")
                If Not rowValue.IsNull("post_stock_price") Then
                    ' The value is converted to String on assignment. A column of another type,
                    ' such as a number, arrives as its text form.
                    mstrPostStockPrice = rowValue("post_stock_price")
                End If
                If Not rowValue.IsNull("unsetitemnominals") Then
                    ' Each guarded read follows one pattern: IsNull first, then assignment. A
                    ' column missing from the result throws at IsNull, and every field after it
                    ' keeps its old value.
                    mstrUnsetitemnominals = rowValue("unsetitemnominals")
                End If
                If Not rowValue.IsNull("invoice_from_order") Then
                    mstrInvoiceFromOrder = rowValue("invoice_from_order")
                End If
                If Not rowValue.IsNull("stop_dup_invoices") Then
                    mstrStopDupInvoices = rowValue("stop_dup_invoices")
                End If
                If Not rowValue.IsNull("dflt_summ_posting") Then
                    mstrDfltSummPosting = rowValue("dflt_summ_posting")
                End If
                If Not rowValue.IsNull("batch_tracking") Then
                    mstrBatchTracking = rowValue("batch_tracking")
                End If
                If Not rowValue.IsNull("mail_enabled") Then
                    mstrMailEnabled = rowValue("mail_enabled")
                End If
                If Not rowValue.IsNull("cos_source") Then
                    ' The string reads for the purchase and sales settings follow below in the
                    ' same order as in Save. A missing column stops the sequence at that point.
                    mstrCosSource = rowValue("cos_source")
                End If
                If Not rowValue.IsNull("update_cos_online") Then
                    mstrUpdateCosOnline = rowValue("update_cos_online")
                End If
                If Not rowValue.IsNull("com_docno_on_save") Then
                    mstrComDocnoOnSave = rowValue("com_docno_on_save")
                End If
                If Not rowValue.IsNull("display_docno") Then
                    mstrDisplayDocno = rowValue("display_docno")
                End If
                If Not rowValue.IsNull("allow_udo") Then
                    mstrAllowUdo = rowValue("allow_udo")
                End If
                If Not rowValue.IsNull("comb_vat_nominals") Then
                    mstrCombVatNominals = rowValue("comb_vat_nominals")
                End If
                If Not rowValue.IsNull("purch_acc_disp") Then
                    mstrPurchAccDisp = rowValue("purch_acc_disp")
                End If
                If Not rowValue.IsNull("purch_ugroup_only") Then
                    mstrPurchUgroupOnly = rowValue("purch_ugroup_only")
                End If
                If Not rowValue.IsNull("purchase_contracts") Then
                    mstrPurchaseContracts = rowValue("purchase_contracts")
                End If
                If Not rowValue.IsNull("sales_contracts") Then
                    mstrSalesContracts = rowValue("sales_contracts")
                End If
                If Not rowValue.IsNull("sales_acc_disp") Then
                    mstrSalesAccDisp = rowValue("sales_acc_disp")
                End If
                If Not rowValue.IsNull("sales_ugroup_only") Then
                    mstrSalesUgroupOnly = rowValue("sales_ugroup_only")
                End If
                If Not rowValue.IsNull("prod_grp_security") Then
                    mstrProdGrpSecurity = rowValue("prod_grp_security")
                End If
                If Not rowValue.IsNull("retrieve_all_items") Then
                    mstrRetrieveAllItems = rowValue("retrieve_all_items")
                End If
                If Not rowValue.IsNull("udo_application") Then
                    mstrUdoApplication = rowValue("udo_application")
                End If
                If Not rowValue.IsNull("supp_items_auto") Then
                    mstrSuppItemsAuto = rowValue("supp_items_auto")
                End If
                If Not rowValue.IsNull("back_to_back") Then
                    mstrBackToBack = rowValue("back_to_back")
                End If
                ' Fields are only overwritten when the column is not NULL. A NULL column
                ' leaves the field with whatever it held before: Nothing or 0 on a fresh
                ' object, or the value from SetDefaults or an earlier Retrieve. If a later
                ' column throws, the fields assigned before it keep their new values even
                ' though Retrieve returns False.
                If Not rowValue.IsNull("batch_default") Then
                    ' The value is converted to Integer on assignment. A fractional number is
                    ' rounded and an out-of-range one throws, which ends Retrieve with False.
                    mintBatchDefault = rowValue("batch_default")
                End If
                If Not rowValue.IsNull("batch_change_qty") Then
                    mstrBatchChangeQty = rowValue("batch_change_qty")
                End If
                If Not rowValue.IsNull("batch_uniqueness") Then
                    mstrBatchUniqueness = rowValue("batch_uniqueness")
                End If
                If Not rowValue.IsNull("batch_reuse") Then
                    mstrBatchReuse = rowValue("batch_reuse")
                End If
                If Not rowValue.IsNull("dept_on_nominal") Then
                    mstrDeptOnNominal = rowValue("dept_on_nominal")
                End If
                If Not rowValue.IsNull("fast_open") Then
                    mstrFastOpen = rowValue("fast_open")
                End If
                If Not rowValue.IsNull("disable_new") Then
                    mstrDisableNew = rowValue("disable_new")
                End If
                If Not rowValue.IsNull("post_cost_of_sales") Then
                    mstrPostCostOfSales = rowValue("post_cost_of_sales")
                End If
                If Not rowValue.IsNull("cos_post_nominal") Then
                    ' cos_post_nominal and cos_post_account are read independently, so either can
                    ' be set while the other keeps its previous value.
                    mstrCosPostNominal = rowValue("cos_post_nominal")
                End If
                If Not rowValue.IsNull("cos_post_account") Then
                    mstrCosPostAccount = rowValue("cos_post_account")
                End If
                If Not rowValue.IsNull("fax_enabled") Then
                    mstrFaxEnabled = rowValue("fax_enabled")
                End If
                If Not rowValue.IsNull("bom_price") Then
                    mstrBomPrice = rowValue("bom_price")
                End If
                If Not rowValue.IsNull("use_lower_wo_price") Then
                    mstrUseLowerWoPrice = rowValue("use_lower_wo_price")
                End If
                If Not rowValue.IsNull("dynamic_item_sep") Then
                    ' Whitespace is kept as stored, so a separator saved as " " comes back as " ".
                    mstrDynamicItemSep = rowValue("dynamic_item_sep")
                End If
                If Not rowValue.IsNull("dynamic_desc_sep") Then
                    mstrDynamicDescSep = rowValue("dynamic_desc_sep")
                End If
                If Not rowValue.IsNull("dyn_cos_price") Then
                    mstrDynCosPrice = rowValue("dyn_cos_price")
                End If
                If Not rowValue.IsNull("chg_location_addr") Then
                    mstrChgLocationAddr = rowValue("chg_location_addr")
                End If
                If Not rowValue.IsNull("autocalc_delydate") Then
                    mstrAutocalcDelydate = rowValue("autocalc_delydate")
                End If
                If Not rowValue.IsNull("linked_customers") Then
                    mstrLinkedCustomers = rowValue("linked_customers")
                End If
                If Not rowValue.IsNull("wo_specifications") Then
                    mstrWoSpecifications = rowValue("wo_specifications")
                End If
                If Not rowValue.IsNull("allow_matrix_items") Then
                    mstrAllowMatrixItems = rowValue("allow_matrix_items")
                End If
                If Not rowValue.IsNull("vat_from_ep_disc") Then
                    mstrVatFromEpDisc = rowValue("vat_from_ep_disc")
                End If
                If Not rowValue.IsNull("popmenu_security") Then
                    mstrPopmenuSecurity = rowValue("popmenu_security")
                End If
                If Not rowValue.IsNull("batch_desc_short") Then
                    ' A stored label overrides the SetDefaults value, and a NULL keeps it. For
                    ' example, after SetDefaults then Retrieve, a NULL batch_desc_short leaves
                    ' "Batch".
                    mstrBatchDescShort = rowValue("batch_desc_short")
                End If
                If Not rowValue.IsNull("batch_desc_sh_pl") Then
                    mstrBatchDescShPl = rowValue("batch_desc_sh_pl")
                End If
                If Not rowValue.IsNull("batch_desc_long") Then
                    mstrBatchDescLong = rowValue("batch_desc_long")
                End If
                If Not rowValue.IsNull("batch_desc_l_pl") Then
                    mstrBatchDescLPl = rowValue("batch_desc_l_pl")
                End If
                If Not rowValue.IsNull("include_unauth_supp") Then
                    mstrIncludeUnauthSupp = rowValue("include_unauth_supp")
                End If
                If Not rowValue.IsNull("include_unauth_cust") Then
                    mstrIncludeUnauthCust = rowValue("include_unauth_cust")
                End If
                If Not rowValue.IsNull("include_unauth_works") Then
                    mstrIncludeUnauthWorks = rowValue("include_unauth_works")
                End If
                If Not rowValue.IsNull("vat_number") Then
                    ' vat_number, branch_id and commodity_code_mandatory are read here, matching
                    ' their position in Save.
                    mstrVatNumber = rowValue("vat_number")
                End If
                If Not rowValue.IsNull("branch_id") Then
                    mstrBranchId = rowValue("branch_id")
                End If
                If Not rowValue.IsNull("commodity_code_mandatory") Then
                    mstrCommodityCodeMandatory = rowValue("commodity_code_mandatory")
                End If
                If Not rowValue.IsNull("supp_items_prices") Then
                    mstrSuppItemsPrices = rowValue("supp_items_prices")
                End If
                If Not rowValue.IsNull("supp_items_enddate") Then
                    ' A NULL end date leaves the field as it was. For example, a field already set
                    ' to 30 stays 30.
                    mintSuppItemsEnddate = rowValue("supp_items_enddate")
                End If
                If Not rowValue.IsNull("cust_items_auto") Then
                    mstrCustItemsAuto = rowValue("cust_items_auto")
                End If
                If Not rowValue.IsNull("cust_items_prices") Then
                    mstrCustItemsPrices = rowValue("cust_items_prices")
                End If
                If Not rowValue.IsNull("cust_items_enddate") Then
                    ' Converted to Integer on assignment, as with supp_items_enddate.
                    mintCustItemsEnddate = rowValue("cust_items_enddate")
                End If
                If Not rowValue.IsNull("gr_limit_warning") Then
                    mstrGrLimitWarning = rowValue("gr_limit_warning")
                End If
                If Not rowValue.IsNull("ds_limit_warning") Then
                    mstrDsLimitWarning = rowValue("ds_limit_warning")
                End If
                If Not rowValue.IsNull("nominal_dropdown") Then
                    mstrNominalDropdown = rowValue("nominal_dropdown")
                End If
                If Not rowValue.IsNull("allow_negative_stock_bal") Then
                    mstrAllowNegativeStockBal = rowValue("allow_negative_stock_bal")
                End If
                If Not rowValue.IsNull("Document_Discounts") Then
                    ' Mixed-case column name, spelt as in Save.
                    mstrDocumentDiscounts = rowValue("Document_Discounts")
                End If
                If Not rowValue.IsNull("Item_Costs") Then
                    mstrItemCosts = rowValue("Item_Costs")
                End If
                If Not rowValue.IsNull("SHORT_DEPARTMENT") Then
                    ' For example, with SetDefaults called first, a NULL SHORT_DEPARTMENT leaves
                    ' "Dept", while a stored "Dpt" replaces it.
                    mstrShortDepartment = rowValue("SHORT_DEPARTMENT")
                End If
                If Not rowValue.IsNull("LONG_DEPARTMENT") Then
                    mstrLongDepartment = rowValue("LONG_DEPARTMENT")
                End If
                If Not rowValue.IsNull("DISPLAY_DEPARTMENT") Then
                    ' DISPLAY_DEPARTMENT has no default, so a NULL here leaves Nothing on a fresh
                    ' object.
                    mstrDisplayDepartment = rowValue("DISPLAY_DEPARTMENT")
                End If
                If Not rowValue.IsNull("SHORT_NOMINAL") Then
                    mstrShortNominal = rowValue("SHORT_NOMINAL")
                End If
                If Not rowValue.IsNull("LONG_NOMINAL") Then
                    mstrLongNominal = rowValue("LONG_NOMINAL")
                End If
                If Not rowValue.IsNull("SHORT_STOCK_LOCATION") Then
                    mstrShortStockLocation = rowValue("SHORT_STOCK_LOCATION")
                End If
                If Not rowValue.IsNull("LONG_STOCK_LOCATION") Then
                    mstrLongStockLocation = rowValue("LONG_STOCK_LOCATION")
                End If
                If Not rowValue.IsNull("SHORT_SUB_LOCATION") Then
                    mstrShortSubLocation = rowValue("SHORT_SUB_LOCATION")
                End If
                If Not rowValue.IsNull("LONG_SUB_LOCATION") Then
                    mstrLongSubLocation = rowValue("LONG_SUB_LOCATION")
                End If
                If Not rowValue.IsNull("SHORT_DIVISION") Then
                    mstrShortDivision = rowValue("SHORT_DIVISION")
                End If
                If Not rowValue.IsNull("LONG_DIVISION") Then
                    mstrLongDivision = rowValue("LONG_DIVISION")
                End If
                If Not rowValue.IsNull("recalc_avprice_for_issues") Then
                    mstrRecalcAvpriceForIssues = rowValue("recalc_avprice_for_issues")
                End If
                If Not rowValue.IsNull("allow_combine_divisions") Then
                    mstrAllowCombineDivisions = rowValue("allow_combine_divisions")
                End If
                If Not rowValue.IsNull("second_ledger") Then
                    mstrSecondLedger = rowValue("second_ledger")
                End If
                If Not rowValue.IsNull("av_price_from_item_cost") Then
                    mstrAvPriceFromItemCost = rowValue("av_price_from_item_cost")
                End If
                If Not rowValue.IsNull("include_unauth_transf") Then
                    mstrIncludeUnauthTransf = rowValue("include_unauth_transf")
                End If
                If Not rowValue.IsNull("intrastat_url") Then
                    ' Read without a Try, so the intrastat_url column must be present for Retrieve
                    ' to return True.
                    mstrIntrastatUrl = rowValue("intrastat_url")
                End If
                If Not rowValue.IsNull("supp_items_generic") Then
                    mstrSuppItemsGeneric = rowValue("supp_items_generic")
                End If
                If Not rowValue.IsNull("cust_items_generic") Then
                    mstrCustItemsGeneric = rowValue("cust_items_generic")
                End If
                If Not rowValue.IsNull("value_check") Then
                    mstrValueCheck = rowValue("value_check")
                End If
                If Not rowValue.IsNull("header_vat") Then
                    mstrHeaderVat = rowValue("header_vat")
                End If
                If Not rowValue.IsNull("DiscountsDP") Then
                    ' Converted to Integer on assignment. A NULL keeps the previous value, so the
                    ' field is 0 only on a fresh object or after an explicit set.
                    mintDiscountsDP = rowValue("DiscountsDP")
                End If
                If Not rowValue.IsNull("postautovatdefault") Then
                    mstrPostautovatdefault = rowValue("postautovatdefault")
                End If
                If Not rowValue.IsNull("postautovatvisible") Then
                    mstrPostautovatvisible = rowValue("postautovatvisible")
                End If
                If Not rowValue.IsNull("postrefs123") Then
                    mstrPostrefs123 = rowValue("postrefs123")
                End If
                If Not rowValue.IsNull("postduedate") Then
                    mstrPostduedate = rowValue("postduedate")
                End If
                If Not rowValue.IsNull("prevent_copy_po") Then
                    ' prevent_copy_po and prevent_copy_so are read separately, and either may stay
                    ' at its previous value when its column is NULL.
                    mstrPreventCopyPo = rowValue("prevent_copy_po")
                End If
                If Not rowValue.IsNull("prevent_copy_so") Then
                    mstrPreventCopySo = rowValue("prevent_copy_so")
                End If
                If Not rowValue.IsNull("default_trantype") Then
                    mstrDefaultTrantype = rowValue("default_trantype")
                End If
                If Not rowValue.IsNull("default_budget_trantype") Then
                    mstrDefaultBudgetTrantype = rowValue("default_budget_trantype")
                End If
                If Not rowValue.IsNull("suppress_xrefs") Then
                    mstrSuppressXrefs = rowValue("suppress_xrefs")
                End If
                If Not rowValue.IsNull("check_mandatory_prints") Then
                    mstrCheckMandatoryPrints = rowValue("check_mandatory_prints")
                End If
                If Not rowValue.IsNull("allow_access_other_trays") Then
                    mstrAllowAccessOtherTrays = rowValue("allow_access_other_trays")
                End If
                If Not rowValue.IsNull("item_to_userfield") Then
                    mstrItemToUserfield = rowValue("item_to_userfield")
                End If
                If Not rowValue.IsNull("cos_from_st_mod") Then
                    mstrCosFromStMod = rowValue("cos_from_st_mod")
                End If
                If Not rowValue.IsNull("customer_return_to_stock") Then
                    mstrCustomerReturnToStock = rowValue("customer_return_to_stock")
                End If
                If Not rowValue.IsNull("add_items_to_returns") Then
                    mstrAddItemsToReturns = rowValue("add_items_to_returns")
                End If
                If Not rowValue.IsNull("use_outlook_mail") Then
                    ' The remaining plain strings up to prevent_dupe_pi are unguarded reads. A
                    ' missing column among them ends Retrieve with False.
                    mstrUseOutlookMail = rowValue("use_outlook_mail")
                End If
                If Not rowValue.IsNull("allow_unauth_so") Then
                    mstrAllowUnauthSo = rowValue("allow_unauth_so")
                End If
                If Not rowValue.IsNull("reset_printed_on_amend") Then
                    mstrResetPrintedOnAmend = rowValue("reset_printed_on_amend")
                End If
                If Not rowValue.IsNull("order_amend_on_ref") Then
                    mstrOrderAmendOnRef = rowValue("order_amend_on_ref")
                End If
                If Not rowValue.IsNull("prevent_dupe_si") Then
                    mstrPreventDupeSi = rowValue("prevent_dupe_si")
                End If
                If Not rowValue.IsNull("prevent_dupe_pi") Then
                    mstrPreventDupePi = rowValue("prevent_dupe_pi")
                End If
                ' IsNull throws when the column is not in the result set. The error is
                ' swallowed, so AllocateOnPrint keeps its earlier value, for example "N" from
                ' SetDefaults.
                Try
                    If Not rowValue.IsNull("alloc_on_print") Then
                        ' Converted to String on assignment, like the other optional strings.
                        mstrAllocateOnPrint = rowValue("alloc_on_print")
                    End If
                Catch ex As Exception

                End Try

                ' Unlike the other fields, this one is reset before reading, so a True from an
                ' earlier call does not survive. A NULL, any value other than "Y", or a
                ' missing column all end with False.
                mblnDreamIsMELRETIX = False
                Try
                    ' The comparison runs late-bound on the column value, and a DBNull or
                    ' missing column ends in the empty Catch. Either way the field stays
                    ' False.
                    If rowValue("dream_is_melretix") = "Y" Then
                        ' The comparison is an exact string equality. With the default binary
                        ' Option Compare, "y" or "Yes" give False.
                        mblnDreamIsMELRETIX = True
                    End If
                Catch ex As Exception

                End Try

                ' A NULL column means False. If either read throws, for a missing column or a
                ' value that does not convert to Boolean, both flags are set to False, even if
                ' the first read had succeeded.
                Try
                    If rowValue.IsNull("add_returns_to_sales_orders") Then
                        ' An explicit False, so a True left from an earlier call does not survive
                        ' a NULL column.
                        mblnAddReturnsToSalesOrders = False
                    Else
                        ' The column value is converted to Boolean on assignment, so the
                        ' column must hold something that converts.
                        mblnAddReturnsToSalesOrders = rowValue("add_returns_to_sales_orders")
                    End If
                    ' Read only if the sales read did not throw. An exception in the sales read
                    ' skips straight to the Catch.
                    If rowValue.IsNull("add_returns_to_purchase_orders") Then
                        mblnAddReturnsToPurchaseOrders = False
                    Else
                        mblnAddReturnsToPurchaseOrders = rowValue("add_returns_to_purchase_orders")
                    End If
                Catch ex As Exception
                    ' Both flags are cleared together here, even when the first read had already
                    ' succeeded.
                    mblnAddReturnsToSalesOrders = False
                    mblnAddReturnsToPurchaseOrders = False
                End Try

                ' True only after every mandatory and optional column has been read without an
                ' unhandled exception.
                blnOK = True
            End If

            '*** Tidy up
            sqlDataAdapter = Nothing
            ' Dropping the references has no effect on the fields, which are already assigned.
            dsLookup = Nothing

            sqlConn.Close()

        Catch ex As Exception
            ' The message is kept for the caller and False is returned. Fields already
            ' assigned before the failing column keep their new values.
            mstrErrorMessage = ex.Message
            ' Disposes a connection that Fill or a column read left open when the exception
            ' happened.
            If sqlConn IsNot Nothing Then sqlConn.Dispose()
        End Try

        ' Single exit: True only when exactly one row was found and every unguarded column was
        ' read.
        Return blnOK
    End Function

    ''' <summary>
    ''' Only the fields listed here are set; all others keep their current values. Calling this
    ''' before Retrieve makes these values act as fallbacks for columns stored as NULL. Calling
    ''' it before Save lets the mandatory Broadcasts check pass, but Company still has to be
    ''' set.
    ''' </summary>
    Public Sub SetDefaults()

        ' Gives the mandatory Broadcasts a value, so a Save after SetDefaults fails only if
        ' Company is blank.
        mstrBroadcasts = "N"
        ' The short and long labels come in pairs, and the batch labels also in singular and
        ' plural. Save stores each one under its own column.
        mstrShortDepartment = "Dept"
        ' Each label pair is set with its short form first. Save and Retrieve treat each one as an
        ' independent column.
        mstrLongDepartment = "Department"
        mstrShortNominal = "Nom"
        mstrLongNominal = "Nominal"
        mstrShortStockLocation = "Loc"
        mstrLongStockLocation = "Location"
        mstrShortSubLocation = "Subloc"
        mstrLongSubLocation = "Sublocation"
        mstrShortDivision = "Div"
        mstrLongDivision = "Division"
        ' The batch labels come as short singular, short plural, long singular and long plural.
        mstrBatchDescShort = "Batch"
        mstrBatchDescShPl = "Batches"
        mstrBatchDescLong = "Batch Number"
        mstrBatchDescLPl = "Batch Numbers"
        ' Keeps a value for AllocateOnPrint even when the alloc_on_print column is missing and the
        ' read is skipped.
        mstrAllocateOnPrint = "N"

        ' The only non-label, non-flag default. Save stores it in udo_application.
        mstrUdoApplication = "Word8"
    End Sub
#End Region

#Region "  Instance properties"
    ''' <summary>
    ''' Read each time Save or Retrieve opens a connection, so it must be set before either is
    ''' called.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ' Returned as stored. It is checked only when a connection is opened with it.
            Return (mstrConnection)
        End Get

        Set(ByVal Value As String)
            ' Takes effect on the next Save or Retrieve, since each call builds a new connection
            ' from it.
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by Save and Retrieve on failure and never cleared by them. A successful call can
    ''' leave a message from an earlier one, so check the returned Boolean first.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ' May hold a message from any earlier failed call.
            Return (mstrErrorMessage)
        End Get

        Set(ByVal Value As String)
            ' Callers can clear it before a call, because Save and Retrieve only ever overwrite
            ' it.
            mstrErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' The key used to find the settings row in both Save and Retrieve. Save refuses to run
    ''' with it blank, and Retrieve overwrites it with the stored value.
    ''' </summary>
    Public Property Company() As String
        Get
            ' After a successful Retrieve this is the stored value of the company column.
            Return (mstrCompany)
        End Get

        Set(ByVal Value As String)
            ' Changing it after Retrieve and then calling Save targets the row for the new key,
            ' inserting one if none exists.
            mstrCompany = Value
        End Set
    End Property

    ''' <summary>
    ''' Mandatory for Save: blank or Nothing stops the save with an error message.
    ''' </summary>
    Public Property Broadcasts() As String
        Get
            ' After Retrieve, this holds the stored broadcasts value, which must not be NULL.
            Return (mstrBroadcasts)
        End Get

        Set(ByVal Value As String)
            mstrBroadcasts = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by post_stock_price. Setting "" clears the column to NULL on the next Save.
    ''' </summary>
    Public Property PostStockPrice() As String
        Get
            Return (mstrPostStockPrice)
        End Get

        Set(ByVal Value As String)
            mstrPostStockPrice = Value
        End Set
    End Property

    Public Property Unsetitemnominals() As String
        Get
            Return (mstrUnsetitemnominals)
        End Get

        Set(ByVal Value As String)
            mstrUnsetitemnominals = Value
        End Set
    End Property

    Public Property InvoiceFromOrder() As String
        Get
            Return (mstrInvoiceFromOrder)
        End Get

        Set(ByVal Value As String)
            mstrInvoiceFromOrder = Value
        End Set
    End Property

    Public Property StopDupInvoices() As String
        Get
            Return (mstrStopDupInvoices)
        End Get

        Set(ByVal Value As String)
            mstrStopDupInvoices = Value
        End Set
    End Property

    Public Property DfltSummPosting() As String
        Get
            Return (mstrDfltSummPosting)
        End Get

        Set(ByVal Value As String)
            mstrDfltSummPosting = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by batch_tracking. A NULL column leaves this as it was on Retrieve.
    ''' </summary>
    Public Property BatchTracking() As String
        Get
            Return (mstrBatchTracking)
        End Get

        Set(ByVal Value As String)
            mstrBatchTracking = Value
        End Set
    End Property

    Public Property MailEnabled() As String
        Get
            Return (mstrMailEnabled)
        End Get

        Set(ByVal Value As String)
            mstrMailEnabled = Value
        End Set
    End Property

    Public Property CosSource() As String
        Get
            Return (mstrCosSource)
        End Get

        Set(ByVal Value As String)
            mstrCosSource = Value
        End Set
    End Property

    Public Property UpdateCosOnline() As String
        Get
            Return (mstrUpdateCosOnline)
        End Get

        Set(ByVal Value As String)
            mstrUpdateCosOnline = Value
        End Set
    End Property

    Public Property ComDocnoOnSave() As String
        Get
            Return (mstrComDocnoOnSave)
        End Get

        Set(ByVal Value As String)
            mstrComDocnoOnSave = Value
        End Set
    End Property

    Public Property DisplayDocno() As String
        Get
            Return (mstrDisplayDocno)
        End Get

        Set(ByVal Value As String)
            mstrDisplayDocno = Value
        End Set
    End Property

    Public Property AllowUdo() As String
        Get
            Return (mstrAllowUdo)
        End Get

        Set(ByVal Value As String)
            mstrAllowUdo = Value
        End Set
    End Property

    Public Property CombVatNominals() As String
        Get
            Return (mstrCombVatNominals)
        End Get

        Set(ByVal Value As String)
            mstrCombVatNominals = Value
        End Set
    End Property

    Public Property PurchAccDisp() As String
        Get
            Return (mstrPurchAccDisp)
        End Get

        Set(ByVal Value As String)
            mstrPurchAccDisp = Value
        End Set
    End Property

    Public Property PurchUgroupOnly() As String
        Get
            Return (mstrPurchUgroupOnly)
        End Get

        Set(ByVal Value As String)
            mstrPurchUgroupOnly = Value
        End Set
    End Property

    Public Property PurchaseContracts() As String
        Get
            Return (mstrPurchaseContracts)
        End Get

        Set(ByVal Value As String)
            mstrPurchaseContracts = Value
        End Set
    End Property

    Public Property SalesContracts() As String
        Get
            Return (mstrSalesContracts)
        End Get

        Set(ByVal Value As String)
            mstrSalesContracts = Value
        End Set
    End Property

    Public Property SalesAccDisp() As String
        Get
            Return (mstrSalesAccDisp)
        End Get

        Set(ByVal Value As String)
            mstrSalesAccDisp = Value
        End Set
    End Property

    Public Property SalesUgroupOnly() As String
        Get
            Return (mstrSalesUgroupOnly)
        End Get

        Set(ByVal Value As String)
            mstrSalesUgroupOnly = Value
        End Set
    End Property

    Public Property ProdGrpSecurity() As String
        Get
            Return (mstrProdGrpSecurity)
        End Get

        Set(ByVal Value As String)
            mstrProdGrpSecurity = Value
        End Set
    End Property

    Public Property RetrieveAllItems() As String
        Get
            Return (mstrRetrieveAllItems)
        End Get

        Set(ByVal Value As String)
            mstrRetrieveAllItems = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by udo_application. SetDefaults gives it "Word8".
    ''' </summary>
    Public Property UdoApplication() As String
        Get
            Return (mstrUdoApplication)
        End Get

        Set(ByVal Value As String)
            mstrUdoApplication = Value
        End Set
    End Property

    Public Property SuppItemsAuto() As String
        Get
            Return (mstrSuppItemsAuto)
        End Get

        Set(ByVal Value As String)
            mstrSuppItemsAuto = Value
        End Set
    End Property

    Public Property BackToBack() As String
        Get
            Return (mstrBackToBack)
        End Get

        Set(ByVal Value As String)
            mstrBackToBack = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is saved as NULL and cannot be stored as a value.
    ''' </summary>
    Public Property BatchDefault() As Integer
        Get
            ' 0 is returned both for a stored NULL on a fresh object and for an explicit 0.
            Return (mintBatchDefault)
        End Get

        Set(ByVal Value As Integer)
            ' Any non-zero value is written by Save, and 0 becomes NULL.
            mintBatchDefault = Value
        End Set
    End Property

    Public Property BatchChangeQty() As String
        Get
            Return (mstrBatchChangeQty)
        End Get

        Set(ByVal Value As String)
            mstrBatchChangeQty = Value
        End Set
    End Property

    Public Property BatchUniqueness() As String
        Get
            Return (mstrBatchUniqueness)
        End Get

        Set(ByVal Value As String)
            mstrBatchUniqueness = Value
        End Set
    End Property

    Public Property BatchReuse() As String
        Get
            Return (mstrBatchReuse)
        End Get

        Set(ByVal Value As String)
            mstrBatchReuse = Value
        End Set
    End Property

    Public Property DeptOnNominal() As String
        Get
            Return (mstrDeptOnNominal)
        End Get

        Set(ByVal Value As String)
            mstrDeptOnNominal = Value
        End Set
    End Property

    Public Property FastOpen() As String
        Get
            Return (mstrFastOpen)
        End Get

        Set(ByVal Value As String)
            mstrFastOpen = Value
        End Set
    End Property

    Public Property DisableNew() As String
        Get
            Return (mstrDisableNew)
        End Get

        Set(ByVal Value As String)
            mstrDisableNew = Value
        End Set
    End Property

    Public Property PostCostOfSales() As String
        Get
            Return (mstrPostCostOfSales)
        End Get

        Set(ByVal Value As String)
            mstrPostCostOfSales = Value
        End Set
    End Property

    Public Property CosPostNominal() As String
        Get
            Return (mstrCosPostNominal)
        End Get

        Set(ByVal Value As String)
            mstrCosPostNominal = Value
        End Set
    End Property

    Public Property CosPostAccount() As String
        Get
            Return (mstrCosPostAccount)
        End Get

        Set(ByVal Value As String)
            mstrCosPostAccount = Value
        End Set
    End Property

    Public Property FaxEnabled() As String
        Get
            Return (mstrFaxEnabled)
        End Get

        Set(ByVal Value As String)
            mstrFaxEnabled = Value
        End Set
    End Property

    Public Property BomPrice() As String
        Get
            Return (mstrBomPrice)
        End Get

        Set(ByVal Value As String)
            mstrBomPrice = Value
        End Set
    End Property

    Public Property UseLowerWoPrice() As String
        Get
            Return (mstrUseLowerWoPrice)
        End Get

        Set(ByVal Value As String)
            mstrUseLowerWoPrice = Value
        End Set
    End Property

    Public Property DynamicItemSep() As String
        Get
            Return (mstrDynamicItemSep)
        End Get

        Set(ByVal Value As String)
            mstrDynamicItemSep = Value
        End Set
    End Property

    Public Property DynamicDescSep() As String
        Get
            Return (mstrDynamicDescSep)
        End Get

        Set(ByVal Value As String)
            mstrDynamicDescSep = Value
        End Set
    End Property

    Public Property DynCosPrice() As String
        Get
            Return (mstrDynCosPrice)
        End Get

        Set(ByVal Value As String)
            mstrDynCosPrice = Value
        End Set
    End Property

    Public Property ChgLocationAddr() As String
        Get
            Return (mstrChgLocationAddr)
        End Get

        Set(ByVal Value As String)
            mstrChgLocationAddr = Value
        End Set
    End Property

    Public Property AutocalcDelydate() As String
        Get
            Return (mstrAutocalcDelydate)
        End Get

        Set(ByVal Value As String)
            mstrAutocalcDelydate = Value
        End Set
    End Property

    Public Property LinkedCustomers() As String
        Get
            Return (mstrLinkedCustomers)
        End Get

        Set(ByVal Value As String)
            mstrLinkedCustomers = Value
        End Set
    End Property

    Public Property WoSpecifications() As String
        Get
            Return (mstrWoSpecifications)
        End Get

        Set(ByVal Value As String)
            mstrWoSpecifications = Value
        End Set
    End Property

    Public Property AllowMatrixItems() As String
        Get
            Return (mstrAllowMatrixItems)
        End Get

        Set(ByVal Value As String)
            mstrAllowMatrixItems = Value
        End Set
    End Property

    Public Property VatFromEpDisc() As String
        Get
            Return (mstrVatFromEpDisc)
        End Get

        Set(ByVal Value As String)
            mstrVatFromEpDisc = Value
        End Set
    End Property

    Public Property PopmenuSecurity() As String
        Get
            Return (mstrPopmenuSecurity)
        End Get

        Set(ByVal Value As String)
            mstrPopmenuSecurity = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by batch_desc_short. SetDefaults gives it "Batch".
    ''' </summary>
    Public Property BatchDescShort() As String
        Get
            Return (mstrBatchDescShort)
        End Get

        Set(ByVal Value As String)
            mstrBatchDescShort = Value
        End Set
    End Property

    Public Property BatchDescShPl() As String
        Get
            Return (mstrBatchDescShPl)
        End Get

        Set(ByVal Value As String)
            mstrBatchDescShPl = Value
        End Set
    End Property

    Public Property BatchDescLong() As String
        Get
            Return (mstrBatchDescLong)
        End Get

        Set(ByVal Value As String)
            mstrBatchDescLong = Value
        End Set
    End Property

    Public Property BatchDescLPl() As String
        Get
            Return (mstrBatchDescLPl)
        End Get

        Set(ByVal Value As String)
            mstrBatchDescLPl = Value
        End Set
    End Property

    Public Property IncludeUnauthSupp() As String
        Get
            Return (mstrIncludeUnauthSupp)
        End Get

        Set(ByVal Value As String)
            mstrIncludeUnauthSupp = Value
        End Set
    End Property

    Public Property IncludeUnauthCust() As String
        Get
            Return (mstrIncludeUnauthCust)
        End Get

        Set(ByVal Value As String)
            mstrIncludeUnauthCust = Value
        End Set
    End Property

    Public Property IncludeUnauthWorks() As String
        Get
            Return (mstrIncludeUnauthWorks)
        End Get

        Set(ByVal Value As String)
            mstrIncludeUnauthWorks = Value
        End Set
    End Property

    Public Property SuppItemsPrices() As String
        Get
            Return (mstrSuppItemsPrices)
        End Get

        Set(ByVal Value As String)
            mstrSuppItemsPrices = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is saved as NULL. A NULL read back leaves the current value in place.
    ''' </summary>
    Public Property SuppItemsEnddate() As Integer
        Get
            ' Returns the last value set or read. A NULL column does not reset it.
            Return (mintSuppItemsEnddate)
        End Get

        Set(ByVal Value As Integer)
            ' A non-zero value set here is written by the next Save.
            mintSuppItemsEnddate = Value
        End Set
    End Property

    Public Property CustItemsAuto() As String
        Get
            Return (mstrCustItemsAuto)
        End Get

        Set(ByVal Value As String)
            mstrCustItemsAuto = Value
        End Set
    End Property

    Public Property CustItemsPrices() As String
        Get
            Return (mstrCustItemsPrices)
        End Get

        Set(ByVal Value As String)
            mstrCustItemsPrices = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is saved as NULL, as with the other integer settings.
    ''' </summary>
    Public Property CustItemsEnddate() As Integer
        Get
            ' Returns the last value set or read. A NULL column does not reset it.
            Return (mintCustItemsEnddate)
        End Get

        Set(ByVal Value As Integer)
            ' A non-zero value set here is written by the next Save.
            mintCustItemsEnddate = Value
        End Set
    End Property

    Public Property GrLimitWarning() As String
        Get
            Return (mstrGrLimitWarning)
        End Get

        Set(ByVal Value As String)
            mstrGrLimitWarning = Value
        End Set
    End Property

    Public Property DsLimitWarning() As String
        Get
            Return (mstrDsLimitWarning)
        End Get

        Set(ByVal Value As String)
            mstrDsLimitWarning = Value
        End Set
    End Property

    Public Property NominalDropdown() As String
        Get
            Return (mstrNominalDropdown)
        End Get

        Set(ByVal Value As String)
            mstrNominalDropdown = Value
        End Set
    End Property

    Public Property AllowNegativeStockBal() As String
        Get
            Return (mstrAllowNegativeStockBal)
        End Get

        Set(ByVal Value As String)
            mstrAllowNegativeStockBal = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the mixed-case column Document_Discounts.
    ''' </summary>
    Public Property DocumentDiscounts() As String
        Get
            Return (mstrDocumentDiscounts)
        End Get

        Set(ByVal Value As String)
            mstrDocumentDiscounts = Value
        End Set
    End Property

    Public Property ItemCosts() As String
        Get
            Return (mstrItemCosts)
        End Get

        Set(ByVal Value As String)
            mstrItemCosts = Value
        End Set
    End Property

    Public Property ShortDepartment() As String
        Get
            Return (mstrShortDepartment)
        End Get

        Set(ByVal Value As String)
            mstrShortDepartment = Value
        End Set
    End Property

    Public Property LongDepartment() As String
        Get
            Return (mstrLongDepartment)
        End Get

        Set(ByVal Value As String)
            mstrLongDepartment = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by DISPLAY_DEPARTMENT. It has no SetDefaults value.
    ''' </summary>
    Public Property DisplayDepartment() As String
        Get
            Return (mstrDisplayDepartment)
        End Get

        Set(ByVal Value As String)
            mstrDisplayDepartment = Value
        End Set
    End Property

    Public Property ShortNominal() As String
        Get
            Return (mstrShortNominal)
        End Get

        Set(ByVal Value As String)
            mstrShortNominal = Value
        End Set
    End Property

    Public Property LongNominal() As String
        Get
            Return (mstrLongNominal)
        End Get

        Set(ByVal Value As String)
            mstrLongNominal = Value
        End Set
    End Property

    Public Property ShortStockLocation() As String
        Get
            Return (mstrShortStockLocation)
        End Get

        Set(ByVal Value As String)
            mstrShortStockLocation = Value
        End Set
    End Property

    Public Property LongStockLocation() As String
        Get
            Return (mstrLongStockLocation)
        End Get

        Set(ByVal Value As String)
            mstrLongStockLocation = Value
        End Set
    End Property

    Public Property ShortSubLocation() As String
        Get
            Return (mstrShortSubLocation)
        End Get

        Set(ByVal Value As String)
            mstrShortSubLocation = Value
        End Set
    End Property

    Public Property LongSubLocation() As String
        Get
            Return (mstrLongSubLocation)
        End Get

        Set(ByVal Value As String)
            mstrLongSubLocation = Value
        End Set
    End Property

    Public Property ShortDivision() As String
        Get
            Return (mstrShortDivision)
        End Get

        Set(ByVal Value As String)
            mstrShortDivision = Value
        End Set
    End Property

    Public Property LongDivision() As String
        Get
            Return (mstrLongDivision)
        End Get

        Set(ByVal Value As String)
            mstrLongDivision = Value
        End Set
    End Property

    Public Property RecalcAvpriceForIssues() As String
        Get
            Return (mstrRecalcAvpriceForIssues)
        End Get

        Set(ByVal Value As String)
            mstrRecalcAvpriceForIssues = Value
        End Set
    End Property

    Public Property AllowCombineDivisions() As String
        Get
            Return (mstrAllowCombineDivisions)
        End Get

        Set(ByVal Value As String)
            mstrAllowCombineDivisions = Value
        End Set
    End Property

    Public Property SecondLedger() As String
        Get
            Return (mstrSecondLedger)
        End Get

        Set(ByVal Value As String)
            mstrSecondLedger = Value
        End Set
    End Property

    Public Property AvPriceFromItemCost() As String
        Get
            Return (mstrAvPriceFromItemCost)
        End Get

        Set(ByVal Value As String)
            mstrAvPriceFromItemCost = Value
        End Set
    End Property

    Public Property IncludeUnauthTransf() As String
        Get
            Return (mstrIncludeUnauthTransf)
        End Get

        Set(ByVal Value As String)
            mstrIncludeUnauthTransf = Value
        End Set
    End Property

    Public Property SuppItemsGeneric() As String
        Get
            Return (mstrSuppItemsGeneric)
        End Get

        Set(ByVal Value As String)
            mstrSuppItemsGeneric = Value
        End Set
    End Property

    Public Property CustItemsGeneric() As String
        Get
            Return (mstrCustItemsGeneric)
        End Get

        Set(ByVal Value As String)
            mstrCustItemsGeneric = Value
        End Set
    End Property

    Public Property ValueCheck() As String
        Get
            Return (mstrValueCheck)
        End Get

        Set(ByVal Value As String)
            mstrValueCheck = Value
        End Set
    End Property

    Public Property HeaderVat() As String
        Get
            Return (mstrHeaderVat)
        End Get

        Set(ByVal Value As String)
            mstrHeaderVat = Value
        End Set
    End Property

    ''' <summary>
    ''' Zero is saved as NULL. For example, 3 round-trips as 3, but 0 becomes NULL.
    ''' </summary>
    Public Property DiscountsDP() As Integer
        Get
            ' Returns the last non-NULL value read or the value last set.
            Return (mintDiscountsDP)
        End Get

        Set(ByVal Value As Integer)
            ' A value of 0 set here is saved as NULL.
            mintDiscountsDP = Value
        End Set
    End Property

    Public Property Postautovatdefault() As String
        Get
            Return (mstrPostautovatdefault)
        End Get

        Set(ByVal Value As String)
            mstrPostautovatdefault = Value
        End Set
    End Property

    Public Property Postautovatvisible() As String
        Get
            Return (mstrPostautovatvisible)
        End Get

        Set(ByVal Value As String)
            mstrPostautovatvisible = Value
        End Set
    End Property

    Public Property Postrefs123() As String
        Get
            Return (mstrPostrefs123)
        End Get

        Set(ByVal Value As String)
            mstrPostrefs123 = Value
        End Set
    End Property

    Public Property Postduedate() As String
        Get
            Return (mstrPostduedate)
        End Get

        Set(ByVal Value As String)
            mstrPostduedate = Value
        End Set
    End Property

    Public Property PreventCopyPo() As String
        Get
            Return (mstrPreventCopyPo)
        End Get

        Set(ByVal Value As String)
            mstrPreventCopyPo = Value
        End Set
    End Property

    Public Property PreventCopySo() As String
        Get
            Return (mstrPreventCopySo)
        End Get

        Set(ByVal Value As String)
            mstrPreventCopySo = Value
        End Set
    End Property

    Public Property DefaultTrantype() As String
        Get
            Return (mstrDefaultTrantype)
        End Get

        Set(ByVal Value As String)
            mstrDefaultTrantype = Value
        End Set
    End Property

    Public Property DefaultBudgetTrantype() As String
        Get
            Return (mstrDefaultBudgetTrantype)
        End Get

        Set(ByVal Value As String)
            mstrDefaultBudgetTrantype = Value
        End Set
    End Property

    Public Property SuppressXrefs() As String
        Get
            Return (mstrSuppressXrefs)
        End Get

        Set(ByVal Value As String)
            mstrSuppressXrefs = Value
        End Set
    End Property

    Public Property CheckMandatoryPrints() As String
        Get
            Return (mstrCheckMandatoryPrints)
        End Get

        Set(ByVal Value As String)
            mstrCheckMandatoryPrints = Value
        End Set
    End Property

    Public Property AllowAccessOtherTrays() As String
        Get
            Return (mstrAllowAccessOtherTrays)
        End Get

        Set(ByVal Value As String)
            mstrAllowAccessOtherTrays = Value
        End Set
    End Property

    Public Property ItemToUserfield() As String
        Get
            Return (mstrItemToUserfield)
        End Get

        Set(ByVal Value As String)
            mstrItemToUserfield = Value
        End Set
    End Property

    Public Property CosFromStMod() As String
        Get
            Return (mstrCosFromStMod)
        End Get

        Set(ByVal Value As String)
            mstrCosFromStMod = Value
        End Set
    End Property

    Public Property CustomerReturnToStock() As String
        Get
            Return (mstrCustomerReturnToStock)
        End Get

        Set(ByVal Value As String)
            mstrCustomerReturnToStock = Value
        End Set
    End Property

    Public Property AddItemsToReturns() As String
        Get
            Return (mstrAddItemsToReturns)
        End Get

        Set(ByVal Value As String)
            mstrAddItemsToReturns = Value
        End Set
    End Property

    Public Property UseOutlookMail() As String
        Get
            Return (mstrUseOutlookMail)
        End Get

        Set(ByVal Value As String)
            mstrUseOutlookMail = Value
        End Set
    End Property

    Public Property AllowUnauthSo() As String
        Get
            Return (mstrAllowUnauthSo)
        End Get

        Set(ByVal Value As String)
            mstrAllowUnauthSo = Value
        End Set
    End Property

    Public Property ResetPrintedOnAmend() As String
        Get
            Return (mstrResetPrintedOnAmend)
        End Get

        Set(ByVal Value As String)
            mstrResetPrintedOnAmend = Value
        End Set
    End Property

    Public Property OrderAmendOnRef() As String
        Get
            Return (mstrOrderAmendOnRef)
        End Get

        Set(ByVal Value As String)
            mstrOrderAmendOnRef = Value
        End Set
    End Property

    Public Property PreventDupeSi() As String
        Get
            Return (mstrPreventDupeSi)
        End Get

        Set(ByVal Value As String)
            mstrPreventDupeSi = Value
        End Set
    End Property

    Public Property PreventDupePi() As String
        Get
            Return (mstrPreventDupePi)
        End Get

        Set(ByVal Value As String)
            mstrPreventDupePi = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored in the alloc_on_print column. Save and Retrieve skip it silently when that column
    ''' is missing.
    ''' </summary>
    Public Property AllocateOnPrint() As String
        Get
            ' Returns "N" after SetDefaults unless a Retrieve read a non-NULL alloc_on_print.
            Return (mstrAllocateOnPrint)
        End Get

        Set(ByVal Value As String)
            ' Written to alloc_on_print only if that column exists, and otherwise dropped without
            ' an error.
            mstrAllocateOnPrint = Value
        End Set
    End Property

    Public Property VatNumber() As String
        Get
            Return (mstrVatNumber)
        End Get

        Set(ByVal Value As String)
            mstrVatNumber = Value
        End Set
    End Property

    Public Property BranchId() As String
        Get
            Return (mstrBranchId)
        End Get

        Set(ByVal Value As String)
            mstrBranchId = Value
        End Set
    End Property

    Public Property CommodityCodeMandatory() As String
        Get
            Return (mstrCommodityCodeMandatory)
        End Get

        Set(ByVal Value As String)
            mstrCommodityCodeMandatory = Value
        End Set
    End Property

    ''' <summary>
    ''' Backed by intrastat_url. The value is stored as text without validation.
    ''' </summary>
    Public Property IntrastatUrl() As String
        Get
            Return (mstrIntrastatUrl)
        End Get

        Set(ByVal Value As String)
            mstrIntrastatUrl = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as "Y" for True and "N" for False. Retrieve treats anything other than "Y" as
    ''' False.
    ''' </summary>
    Public Property DreamIsMELRETIX() As Boolean
        Get
            ' Reflects the last value set or read. Retrieve always resets it to False before
            ' reading.
            Return (mblnDreamIsMELRETIX)
        End Get

        Set(ByVal Value As Boolean)
            ' Save turns True into "Y" and False into "N".
            mblnDreamIsMELRETIX = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored directly as a Boolean. A NULL, missing or unreadable column reads back as False.
    ''' </summary>
    Public Property AddReturnsToSalesOrders() As Boolean
        Get
            ' False after a Retrieve that found the column NULL, missing or unreadable.
            Return (mblnAddReturnsToSalesOrders)
        End Get

        Set(ByVal Value As Boolean)
            ' Written as it is to add_returns_to_sales_orders by the next Save.
            mblnAddReturnsToSalesOrders = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored directly as a Boolean. It is set to False together with AddReturnsToSalesOrders
    ''' when either column cannot be read.
    ''' </summary>
    Public Property AddReturnsToPurchaseOrders() As Boolean
        Get
            ' Cleared along with the sales flag when either column fails to read.
            Return (mblnAddReturnsToPurchaseOrders)
        End Get

        Set(ByVal Value As Boolean)
            ' Written as it is to add_returns_to_purchase_orders by the next Save, unless the
            ' sales assignment threw first.
            mblnAddReturnsToPurchaseOrders = Value
        End Set
    End Property

#End Region

End Class
