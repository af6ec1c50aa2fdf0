' Loads one document row from the DOCUMENTS table into the fields of this partial clsDocument,
' together with looked-up display names, currency titles and symbols, and a cost-of-sales total.
' The row is found either by company and document number, or by company, first reference and
' document type. The method returns True only when exactly one row matched and every step
' succeeded. Most nullable columns fall back to a default, but many optional ones leave the
' existing field value unchanged. The result therefore depends on what the object held before the
' call, and on the order in which fields are read.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsDocument

#Region " Public Functions "

    ''' <summary>
    ''' When blnUseRef1 is True, the row is found by mstrReference(1) plus strDocumentType, and
    ''' mstrDocumentNo is then taken from the row. Otherwise mstrDocumentNo must already be set.
    ''' Returns False when zero or several rows match, or when any unguarded step throws; in the
    ''' second case the message is left in mstrErrorMessage.
    ''' </summary>
    Public Function LoadFromDatabase(Optional ByVal blnUseRef1 As Boolean = False, Optional ByVal strDocumentType$ = "") As Boolean
        '     Retrieve the corresponding record for this object
        '     Return True if retrieval successful

        Dim blnOK As Boolean = False

        ' Decides whether the currency, ledger and value block further down is loaded; it is set
        ' just before that block.
        Dim blnShowInHomeCurrency As Boolean

        ' The connection is opened before the Try. A failure to connect therefore reaches the
        ' caller as an exception rather than as a False result with mstrErrorMessage set.
        Dim cnADO As New SqlConnection
        ' Cleared on every call, so a message left from an earlier failed load does not survive a
        ' successful one.
        mstrErrorMessage = ""

        cnADO.ConnectionString = mdl.ConnectString
        cnADO.Open()

        ' From here on, any exception is caught, recorded in mstrErrorMessage and turned into a
        ' False result, and the connection is closed in Finally on every path.
        Try

            Dim strSql As String
            strSql = "SELECT D.*,"
            ' Each looked-up name is a correlated scalar subquery keyed on a code column of D. It
            ' yields NULL when no row matches, which the reading code further down maps to a
            ' default such as "Unknown" or "[none]".
            strSql += " (SELECT DESCRIPTION FROM DSDBA.DOC_STATUS S WHERE S.STATUS = D.STATUS) AS STATUS_NAME," & vbCrLf
            strSql += " (SELECT DESCRIPTION FROM DSDBA.DOC_STATUS S WHERE S.STATUS = D.INVOICE_STATUS) AS INV_STATUS_NAME," & vbCrLf
            strSql += " (SELECT DESCRIPTION FROM DSDBA.DEPARTMENTS S WHERE S.DEPARTMENT = D.DEPARTMENT) AS DEPARTMENT_NAME," & vbCrLf
            strSql += " (SELECT DESCRIPTION FROM DSDBA.DEPARTMENTS S WHERE S.DEPARTMENT = D.MANUF_DEPT) AS MANUF_DEPT_NAME," & vbCrLf
            strSql += " (SELECT DESCRIPTION FROM DSDBA.DIVISIONS S WHERE S.DIVISION = D.DIVISION) AS DIVISION_NAME," & vbCrLf

            ' The inner ISNULL turns both a missing prototype row and a NULL module into 'ST'. For
            ' example, a PROTOTYPE_NO with no PROTOTYPES row still gives PT_STOCK_ITEMS_MODULE =
            ' 'ST'. That value feeds the home-currency decision further down.
            strSql += " (SELECT ISNULL((SELECT STOCK_ITEMS_MODULE FROM DSDBA.PROTOTYPES P WHERE P.PROTOTYPE_NO = D.PROTOTYPE_NO),'ST')) AS PT_STOCK_ITEMS_MODULE," & vbCrLf


            ' Both branches produce the same six column aliases from different currency tables.
            ' Only the source table depends on mdl.DreamVersion, and the reading code does not
            ' change.
            If mdl.DreamVersion > 0 Then
                strSql += " (SELECT TITLE FROM SQSDBA.M_CURRENCY S WHERE S.CURRENCY = D.DOCUMENT_CURRENCY) AS DOCUMENT_CURRENCY_NAME," & vbCrLf
                strSql += " (SELECT TITLE FROM SQSDBA.M_CURRENCY S WHERE S.CURRENCY = D.ACCOUNT_CURRENCY) AS ACCOUNT_CURRENCY_NAME," & vbCrLf
                strSql += " (SELECT TITLE FROM SQSDBA.M_CURRENCY S WHERE S.CURRENCY = D.NOMINAL_CURRENCY) AS NOMINAL_CURRENCY_NAME," & vbCrLf
                strSql += " (SELECT SYMBOL FROM SQSDBA.M_CURRENCY S WHERE S.CURRENCY = D.DOCUMENT_CURRENCY) AS DOCUMENT_CURRENCY_SYMBOL," & vbCrLf
                strSql += " (SELECT SYMBOL FROM SQSDBA.M_CURRENCY S WHERE S.CURRENCY = D.ACCOUNT_CURRENCY) AS ACCOUNT_CURRENCY_SYMBOL," & vbCrLf
                strSql += " (SELECT SYMBOL FROM SQSDBA.M_CURRENCY S WHERE S.CURRENCY = D.NOMINAL_CURRENCY) AS NOMINAL_CURRENCY_SYMBOL," & vbCrLf
            Else
                strSql += " (SELECT TITLE FROM DSDBA.CURRENCY S WHERE S.CURRENCY = D.DOCUMENT_CURRENCY) AS DOCUMENT_CURRENCY_NAME," & vbCrLf
                strSql += " (SELECT TITLE FROM DSDBA.CURRENCY S WHERE S.CURRENCY = D.ACCOUNT_CURRENCY) AS ACCOUNT_CURRENCY_NAME," & vbCrLf
                strSql += " (SELECT TITLE FROM DSDBA.CURRENCY S WHERE S.CURRENCY = D.NOMINAL_CURRENCY) AS NOMINAL_CURRENCY_NAME," & vbCrLf
                strSql += " (SELECT SYMBOL FROM DSDBA.CURRENCY S WHERE S.CURRENCY = D.DOCUMENT_CURRENCY) AS DOCUMENT_CURRENCY_SYMBOL," & vbCrLf
                strSql += " (SELECT SYMBOL FROM DSDBA.CURRENCY S WHERE S.CURRENCY = D.ACCOUNT_CURRENCY) AS ACCOUNT_CURRENCY_SYMBOL," & vbCrLf
                strSql += " (SELECT SYMBOL FROM DSDBA.CURRENCY S WHERE S.CURRENCY = D.NOMINAL_CURRENCY) AS NOMINAL_CURRENCY_SYMBOL," & vbCrLf
            End If
            ' Additional columns as we are now porting payment term code and name into a D record (as well)
            strSql += " (SELECT ISNULL((SELECT PAYMENT_TERM FROM DSDBA.PAYMENT_TERMS WHERE COMPANY = D.COMPANY AND PAYMENT_TERM_CODE = D.PAYMENT_TERM_CODE),'')) AS PAYMENT_TERM_NAME," & vbCrLf
            ' Totals quantity times cost of sales over all item lines of this document, with 0
            ' when there are none. For example, lines of 3 at 2.50 and 1 at 4.00 give 11.5.
            ' Because of the ISNULL this column is never NULL, so it is read further down without
            ' a null check.
            strSql += " (SELECT ISNULL((SELECT SUM(QUANTITY * COST_OF_SALES) FROM DSDBA.DOCUMENT_ITEMS WHERE COMPANY = D.COMPANY AND DOCUMENT_NO = D.DOCUMENT_NO),0)) AS COST_OF_SALES" & vbCrLf
            strSql += " FROM DSDBA.DOCUMENTS D"
            ' The two WHERE forms must stay in step with the parameters added below. Reference
            ' lookup binds @Reference1 and @DocumentType; number lookup binds only @DocumentNo.
            If blnUseRef1 Then
                strSql += " WHERE D.COMPANY = @Company"
                strSql += " AND D.REFERENCE_1 = @Reference1"
                strSql += " AND D.DOCUMENT_TYPE = @DocumentType"
            Else
                strSql += " WHERE D.COMPANY = @Company"
                strSql += " AND D.DOCUMENT_NO = @DocumentNo"
            End If

            Dim sqlCmd As New SqlCommand
            Dim sqlDa As New SqlDataAdapter
            Dim sqlDs As New DataSet("dsLookup")
            Dim sqlDr As DataRow

            sqlCmd.CommandText = strSql
            sqlCmd.Connection = cnADO
            ' Appending "" turns a Nothing value into an empty string, so each parameter is always
            ' bound to a string value.
            sqlCmd.Parameters.AddWithValue("@Company", mdl.CompanyCode & "")
            If blnUseRef1 Then
                ' Uses the current first reference as the search key. The same array slot is
                ' overwritten from the row further down.
                sqlCmd.Parameters.AddWithValue("@Reference1", mstrReference(1) & "")
                sqlCmd.Parameters.AddWithValue("@DocumentType", strDocumentType & "")
            Else
                sqlCmd.Parameters.AddWithValue("@DocumentNo", mstrDocumentNo & "")
            End If
            sqlDa.SelectCommand = sqlCmd

            ' Fill the data set
            sqlDa.Fill(sqlDs, "Documents")

            ' Exactly one row is required. Zero rows, or several documents sharing the same
            ' reference and type, both give False without touching any field.
            If sqlDs.Tables(0).Rows.Count = 1 Then
                sqlDr = sqlDs.Tables(0).Rows(0)
            Else
                sqlDr = Nothing
                ' This early return still runs the Finally block, so the connection is closed.
                Return blnOK
            End If

            ' Columns read here without an IsNull check are treated as required. A NULL in
            ' company, created_date, creator, document_type, document_date, prototype_no,
            ' document_title or status throws, and the outer Catch then returns False. Fields
            ' assigned before that point keep their new values, so a failed load can leave the
            ' object partly updated.
            mstrCompany = CStr(sqlDr.Item("company")) ' char  5 4
            ' Only in reference mode is the document number taken from the row. The
            ' parent-document lookup below depends on mstrDocumentNo already being set.
            If blnUseRef1 Then mstrDocumentNo = CStr(sqlDr.Item("document_no")) ' numeric  * 12
            mdtCreateDate = CDate(sqlDr.Item("created_date")) ' datetime  8 12
            mstrCreateUser = CStr(sqlDr.Item("creator")) ' char  12 6
            ' For these optional dates and users, a NULL column leaves the field as it was before
            ' the call instead of clearing it.
            If Not sqlDr.IsNull("authorised_date") Then mdtAuthDate = CDate(sqlDr.Item("authorised_date")) ' datetime  8 18
            If Not sqlDr.IsNull("authorisor") Then mstrAuthUser = CStr(sqlDr.Item("authorisor")) ' char  12 6
            If Not sqlDr.IsNull("cancellation_date") Then mdtCancelDate = CDate(sqlDr.Item("cancellation_date")) ' datetime  8 18
            If Not sqlDr.IsNull("cancelled_by") Then mstrCancelUser = CStr(sqlDr.Item("cancelled_by")) ' char  12 6
            If Not sqlDr.IsNull("cancel_reason") Then mstrCancelReason = CStr(sqlDr.Item("cancel_reason")) ' char  50 50

            ' copies_printed is considered an invalid underlying term
            ' that regretably needs to be changed in the physical data
            ' model. However the implications of such a change are a
            ' little outweighing the benefit that will be gained at the
            ' current time.

            ' we currently have what appears to be a nullable column
            ' with meaningless contents and little error detection!

            'MJ21251 changed the below to retrieve a cleaner value
            If sqlDr.IsNull("copies_printed") Then
                ' A NULL count is read as zero copies.
                mshtCopiesPrinted = 0
            Else
                mshtCopiesPrinted = CShort(sqlDr.Item("copies_printed"))
            End If


            ' The document type drives the module lookup, the parent-document rules, the
            ' invoice-from-order flag, and the TF, WO and RS branches below.
            mstrDocType = CStr(sqlDr.Item("document_type")) ' char  5  20
            mdtDocDate = CDate(sqlDr.Item("document_date")) ' datetime  8  20
            mintPrototype = CShort((sqlDr.Item("prototype_no"))) ' numeric  * 20
            If Not sqlDr.IsNull("delivery_date") Then mdtDeliveryDate = CDate(sqlDr.Item("delivery_date")) ' datetime  8  21

            Try
                ' Any failure in the lookup is swallowed and gives an empty module. An empty
                ' module never matches "ST", so the currency block is then always loaded.
                mstrModule = clsTaltavelLookups.GetModuleFromDocType(mdl, mstrDocType)
            Catch ex As Exception
                mstrModule = ""
            End Try

            ' A NULL discount leaves the previous value in place.
            If Not sqlDr.IsNull("trade_discount") Then mdblTradeDiscount = CDbl(sqlDr.Item("trade_discount")) ' 0  30

            'Retrieve the corresponding prototype record
            mcPrototype = New clsPrototype With {.ConnectString = mdl.ConnectString, .PrototypeNo = mintPrototype}
            ' When Retrieve returns False the prototype reference is cleared to Nothing, so
            ' callers must test mcPrototype for Nothing. GetProgramModule is called only on a
            ' prototype that was retrieved.
            If Not mcPrototype.Retrieve Then
                mcPrototype = Nothing
            Else
                'clsPrototype has now a "ProgramModule" Property (with different logic). I have replaced this with that...
                mcPrototype.GetProgramModule()
            End If

            ' Parent document handling differs by type. GR, SR, DS and CR take the column when it
            ' is not NULL, otherwise they keep the old value. SI, SC, PI, PC and DB ignore the
            ' column and take the value from the lookup keyed on mstrDocumentNo. PO maps NULL to
            ' an empty string. Every other type leaves mstrParentDoc untouched.
            Select Case mstrDocType
                Case "GR", "SR", "DS", "CR"
                    If Not sqlDr.IsNull("parent_document_no") Then mstrParentDoc = CStr(sqlDr.Item("parent_document_no"))

                ' These types ignore the parent_document_no column. They take the value from
                ' clsTaltavelLookups.GetDiStringFromDocnum, using mstrDocumentNo, which must
                ' already hold this document's number.
                Case "SI", "SC", "PI", "PC", "DB"
                    ' SIs and PWs will no longer have the order numbers available at document level
                    ' Credit Payment
                    ' parent_document_no at document level is depricated ...
                    ' if you're relying on this you should be returning your pointers at detail level

                    ' thus, we will, initially at least, populate the document parent_no
                    ' from the first detail line

                    ' PROTOTYPE_NO, PARENT_DOCUMENT_NO, NOMINAL, ACCOUNT
                    ' retained for backwards compatability with bad code which does not handle 
                    ' multiple parent document from different invoice-against-order-lines (detail lines)
                    ' note that the account field is used to differentiate obligated & unobligated spaces for STBk

                    mstrParentDoc = clsTaltavelLookups.GetDiStringFromDocnum(mdl, mstrDocumentNo, "parent_document_no")

                ' Unlike the GR/SR/DS/CR case, a NULL here resets the field to an empty string, so
                ' no stale parent survives.
                Case "PO"
                    ' Credit Payment
                    ' parent_document_no at document level is depricated ...
                    ' if you're relying on this you should be returning your pointers at detail level

                    ' method for handling updating M to O, R to W, W to A must 
                    ' take account of blanks in the parent order number in case of 
                    ' 'standard' flow between R, W and A documents

                    ' Guard for when parent_document_no is null (which it shouldn't be!)
                    ' MJ22333
                    If Not sqlDr.IsNull("parent_document_no") Then
                        mstrParentDoc = CStr(sqlDr.Item("parent_document_no"))
                    Else
                        ' may be null & may be handled appropriately by caller if ""  
                        ' differentiation of fact vs intention not currently possible by us
                        mstrParentDoc = ""
                    End If


                Case Else

            End Select

            ' Only SI and PI set the invoice-from-order pair. For other types both fields keep
            ' their previous values.
            Select Case mstrDocType
                Case "SI", "PI"
                    ' get invoice_from_order
                    If Not sqlDr.IsNull("invoice_from_order") Then
                        ' The Boolean is True only for the exact text "Y". The raw text is kept
                        ' alongside it, and a NULL maps to False and "N".
                        mblnInvoiceFromOrder = sqlDr.Item("invoice_from_order") = "Y"
                        mstrInvoiceFromOrder = CStr(sqlDr.Item("invoice_from_order"))
                    Else
                        mblnInvoiceFromOrder = False
                        mstrInvoiceFromOrder = "N"
                    End If
                Case Else

            End Select

            ' Applies to every document type. A NULL gives False and "N", matching the
            ' invoice-from-order convention above.
            If Not sqlDr.IsNull("manually_raised") Then
                mblnManualDocument = sqlDr.Item("manually_raised") = "Y" ' MJ19997 - This doesn't depend on mstrModule
                mstrManuallyRaised = CStr(sqlDr.Item("manually_raised"))
            Else
                mblnManualDocument = False
                mstrManuallyRaised = "N"
            End If
            ' Assigned without an IsNull check, so a NULL title fails the conversion and ends the
            ' load through the outer Catch.
            mstrDocTitle = sqlDr.Item("document_title")
            ' post_values and post_cost_of_sales both default to "N" when NULL.
            If Not sqlDr.IsNull("post_values") Then
                mstrPostValues = CStr(sqlDr.Item("post_values"))
            Else
                mstrPostValues = "N"
            End If
            If Not sqlDr.IsNull("post_cost_of_sales") Then
                mstrPostCOS = CStr(sqlDr.Item("post_cost_of_sales"))
            Else
                mstrPostCOS = "N"
            End If

            ' Department, division, comments and the references below default to an empty string,
            ' so they never keep a value from an earlier load.
            If Not sqlDr.IsNull("department") Then mstrDepartment = CStr(sqlDr.Item("department")) Else mstrDepartment = ""
            ' The transfer-from department is read only for TF and the manufacturing department
            ' only for WO. For other types these fields keep their previous values.
            If mstrDocType = "TF" Then
                If Not sqlDr.IsNull("transf_from_dept") Then mstrFromDept = CStr(sqlDr.Item("transf_from_dept")) Else mstrFromDept = ""
            End If
            If mstrDocType = "WO" Then
                If Not sqlDr.IsNull("manuf_dept") Then mstrManufDepartment = CStr(sqlDr.Item("manuf_dept")) Else mstrManufDepartment = ""
            End If
            ' Dynamic kitting defaults to "N" when NULL.
            If Not sqlDr.IsNull("dynamic_kitting") Then mstrDynamicKitting = CStr(sqlDr.Item("dynamic_kitting")) Else mstrDynamicKitting = "N"


            If Not sqlDr.IsNull("division") Then mstrDiv = CStr(sqlDr.Item("division")) Else mstrDiv = ""
            If Not sqlDr.IsNull("comments") Then mstrComments = CStr(sqlDr.Item("comments")) Else mstrComments = ""
            If Not sqlDr.IsNull("internal_comments") Then mstrInternalComments = CStr(sqlDr.Item("internal_comments")) Else mstrInternalComments = ""

            ' The seven reference columns map to mstrReference indices 0 to 6. In reference mode,
            ' slot 1 is overwritten here with the same value that was used as the search key.
            If Not sqlDr.IsNull("reference") Then mstrReference(0) = CStr(sqlDr.Item("reference")) Else mstrReference(0) = ""
            If Not sqlDr.IsNull("reference_1") Then mstrReference(1) = CStr(sqlDr.Item("reference_1")) Else mstrReference(1) = ""
            If Not sqlDr.IsNull("reference_2") Then mstrReference(2) = CStr(sqlDr.Item("reference_2")) Else mstrReference(2) = ""
            If Not sqlDr.IsNull("reference_3") Then mstrReference(3) = CStr(sqlDr.Item("reference_3")) Else mstrReference(3) = ""
            If Not sqlDr.IsNull("reference_4") Then mstrReference(4) = CStr(sqlDr.Item("reference_4")) Else mstrReference(4) = ""
            If Not sqlDr.IsNull("reference_5") Then mstrReference(5) = CStr(sqlDr.Item("reference_5")) Else mstrReference(5) = ""
            If Not sqlDr.IsNull("reference_6") Then mstrReference(6) = CStr(sqlDr.Item("reference_6")) Else mstrReference(6) = ""


            If Not sqlDr.IsNull("delivery_reference") Then mstrDelyRef = CStr(sqlDr.Item("delivery_reference")) Else mstrDelyRef = ""
            ' start_date and end_date keep their previous values when NULL.
            If Not sqlDr.IsNull("start_date") Then mdtStartDate = CDate(sqlDr.Item("start_date"))
            If Not sqlDr.IsNull("end_date") Then mdtEndDate = CDate(sqlDr.Item("end_date"))
            If Not sqlDr.IsNull("contract_no") Then mstrContractNo = CStr(sqlDr.Item("contract_no")) Else mstrContractNo = ""
            ' Each optional column sits in its own Try because reading a column that the row lacks
            ' throws. The exception is swallowed, so a missing or unconvertible column leaves that
            ' field unchanged and the load still succeeds.
            Try
                If Not sqlDr.IsNull("consignment_note_no") Then mstrConsignmentNoteNo = CStr(sqlDr.Item("consignment_note_no")) ' char  20  36
            Catch ex As Exception
            End Try
            Try
                If Not sqlDr.IsNull("INSERTED_DATETIME") Then mdtInsertedDatetime = CDate(sqlDr.Item("INSERTED_DATETIME"))
            Catch ex As Exception
            End Try

            ' The name comes from the PAYMENT_TERM_NAME subquery, which yields an empty string
            ' when no term matches. Both fields are set only when a code is present.
            Try
                If Not sqlDr.IsNull("payment_term_code") Then
                    mstrPaymentTermCode = CStr(sqlDr.Item("payment_term_code"))
                    mstrPaymentTermName = CStr(sqlDr.Item("payment_term_name"))
                End If
            Catch ex As Exception
            End Try

            Try
                If Not sqlDr.IsNull("repeating_document") Then mstrRepeatingDocument = CStr(sqlDr.Item("repeating_document"))
            Catch ex As Exception
            End Try
            Try
                If Not sqlDr.IsNull("meter_document") Then mstrMeterDocument = CStr(sqlDr.Item("meter_document"))
            Catch ex As Exception
            End Try
            Try
                If Not sqlDr.IsNull("collection_order") Then mstrCollectionOrder = CStr(sqlDr.Item("collection_order"))
            Catch ex As Exception
            End Try

            ' Within one grouped Try, the first column that throws skips every later assignment in
            ' the same group.
            Try
                If Not sqlDr.IsNull("electronic_document") Then mstrElectronicDocument = CStr(sqlDr.Item("electronic_document"))
                If Not sqlDr.IsNull("electronic_doc_tag") Then mstrElectronicDocTag = CStr(sqlDr.Item("electronic_doc_tag")) '30.40.42 
            Catch ex As Exception
            End Try

            ' Added collection_reference, eStatus_Import, eStatus_Review, parent_order_no, imported_from_filename
            Try
                If Not sqlDr.IsNull("collection_reference") Then mstrCollectionReference = CStr(sqlDr.Item("collection_reference"))
                If Not sqlDr.IsNull("eStatus_Import") Then mstreStatusImport = CStr(sqlDr.Item("eStatus_Import"))
                If Not sqlDr.IsNull("eStatus_Review") Then mstreStatusReview = CStr(sqlDr.Item("eStatus_Review"))
                If Not sqlDr.IsNull("parent_order_no") Then mstrParentOrderNo = CStr(sqlDr.Item("parent_order_no"))
                If Not sqlDr.IsNull("imported_from_filename") Then mstrImportedFromFilename = CStr(sqlDr.Item("imported_from_filename"))
            Catch ex As Exception
            End Try

            Try
                If Not sqlDr.IsNull("CONTACT_DETAILS") Then mstrContactDetails = CStr(sqlDr.Item("CONTACT_DETAILS"))
            Catch ex As Exception
            End Try
            Try
                If Not sqlDr.IsNull("EVENT_ACCOUNT") Then mstrEventAccount = CStr(sqlDr.Item("EVENT_ACCOUNT"))
            Catch ex As Exception
            End Try

            ' A failure on any CP_ column, or on RC_VAT, VAT_FROM_TOTALS, CONTACT_ID or the
            ' originating columns, skips all of the assignments after it in this block.
            Try
                If Not sqlDr.IsNull("CP_ACKNOWLEDGED") Then mstrCpAcknowledged = CStr(sqlDr.Item("CP_ACKNOWLEDGED"))
                If Not sqlDr.IsNull("CP_ACKNOWLEDGED_BY") Then mstrCpAcknowledgedBy = CStr(sqlDr.Item("CP_ACKNOWLEDGED_BY"))
                If Not sqlDr.IsNull("CP_ACKNOWLEDGED_DATE") Then mdtCpAcknowledgedDate = CDate(sqlDr.Item("CP_ACKNOWLEDGED_DATE"))
                If Not sqlDr.IsNull("CP_REVIEWED") Then mstrCpReviewed = CStr(sqlDr.Item("CP_REVIEWED"))
                If Not sqlDr.IsNull("CP_REVIEWED_BY") Then mstrCpReviewedBy = CStr(sqlDr.Item("CP_REVIEWED_BY"))
                If Not sqlDr.IsNull("CP_REVIEWED_DATE") Then mdtCpReviewedDate = CDate(sqlDr.Item("CP_REVIEWED_DATE"))
                If Not sqlDr.IsNull("CP_RELEASED") Then mstrCpReleased = CStr(sqlDr.Item("CP_RELEASED"))
                If Not sqlDr.IsNull("CP_RELEASED_BY") Then mstrCpReleasedBy = CStr(sqlDr.Item("CP_RELEASED_BY"))
                If Not sqlDr.IsNull("CP_RELEASED_DATE") Then mdtCpReleasedDate = CDate(sqlDr.Item("CP_RELEASED_DATE"))
                If Not sqlDr.IsNull("CP_PROCESSED") Then mstrCpProcessed = CStr(sqlDr.Item("CP_PROCESSED"))
                If Not sqlDr.IsNull("CP_PROCESSED_BY") Then mstrCpProcessedBy = CStr(sqlDr.Item("CP_PROCESSED_BY"))
                If Not sqlDr.IsNull("CP_PROCESSED_DATE") Then mdtCpProcessedDate = CDate(sqlDr.Item("CP_PROCESSED_DATE"))
                If Not sqlDr.IsNull("CP_TRAVELLER") Then mstrCpTraveller = CStr(sqlDr.Item("CP_TRAVELLER"))
                If Not sqlDr.IsNull("CP_TRAVELLER_BY") Then mstrCpTravellerBy = CStr(sqlDr.Item("CP_TRAVELLER_BY"))
                If Not sqlDr.IsNull("CP_TRAVELLER_DATE") Then mdtCpTravellerDate = CDate(sqlDr.Item("CP_TRAVELLER_DATE"))
                If Not sqlDr.IsNull("RC_VAT") Then mstrRCVat = CStr(sqlDr.Item("RC_VAT"))
                If Not sqlDr.IsNull("VAT_FROM_TOTALS") Then mstrVATFromTotals = CStr(sqlDr.Item("VAT_FROM_TOTALS"))

                If Not sqlDr.IsNull("CONTACT_ID") Then mintContactID = CInt(sqlDr.Item("CONTACT_ID"))

                If Not sqlDr.IsNull("ORIGINATING_PROGRAM") Then mstrOriginatingProgram = CStr(sqlDr.Item("ORIGINATING_PROGRAM"))
                If Not sqlDr.IsNull("ORIGINATING_SCREEN") Then mstrOriginatingScreen = CStr(sqlDr.Item("ORIGINATING_SCREEN"))

            Catch ex As Exception
            End Try

            ' In this block too, the first column that throws skips the ones after it.
            Try
                If Not sqlDr.IsNull("COPIED_FROM_DOCUMENT_NO") Then mstrCopiedFromDocumentNo = CStr(sqlDr.Item("COPIED_FROM_DOCUMENT_NO"))
                If Not sqlDr.IsNull("MANUAL_LINE_NUMBERING") Then mstrManualLineNumbering = CStr(sqlDr.Item("MANUAL_LINE_NUMBERING"))
                If Not sqlDr.IsNull("READY_DATE") Then mdtReadydate = CDate(sqlDr.Item("READY_DATE"))
            Catch ex As Exception
            End Try

            ' changed to double
            Try
                ' The forced VAT total is converted to Double. A NULL leaves the previous total in
                ' place.
                If Not sqlDr.IsNull("VAT_FORCED_TOTAL") Then mdblVATForcedTotal = CDbl(sqlDr.Item("VAT_FORCED_TOTAL")) '23702 ' numeric  * 12m3
            Catch ex As Exception
            End Try

            Try
                If Not sqlDr.IsNull("ExtRecID") Then mintExtRecID = CInt(sqlDr.Item("ExtRecID"))
            Catch ex As Exception
            End Try

            ' Status is required and read unguarded. The other columns in this run default to
            ' empty strings, while posted_date, requisitions and requisitioner keep their old
            ' values when NULL.
            mstrDocStatus = CStr(sqlDr.Item("status")) ' char  3  60
            If Not sqlDr.IsNull("invoice_status") Then mstrInvStatus = CStr(sqlDr.Item("invoice_status")) Else mstrInvStatus = "" ' char  3  64
            If Not sqlDr.IsNull("accounting_doc_num") Then mstrAccountingDocNum = CStr(sqlDr.Item("accounting_doc_num")) Else mstrAccountingDocNum = "" ' char  8  65
            If Not sqlDr.IsNull("posted_date") Then mdtPostedDate = CDate(sqlDr.Item("posted_date")) ' char  8  66
            ' A NULL matched flag reads as "N".
            If sqlDr.IsNull("MATCHED") Then mstrMatched = "N" Else mstrMatched = CStr(sqlDr.Item("MATCHED")) ' 64.01.10 matching
            If Not sqlDr.IsNull("requisitions") Then mstrRequisitions = CStr(sqlDr.Item("requisitions")) ' char  100 70
            If Not sqlDr.IsNull("requisitioner") Then mintRequisitioner = CInt(sqlDr.Item("requisitioner")) ' numeric  * 71

            ' Stock location, sublocation, transfer-from location and sublocation, issue
            ' department and stocktake item all default to an empty string.
            If Not sqlDr.IsNull("stock_location") Then mstrLocation = CStr(sqlDr.Item("stock_location")) Else mstrLocation = "" ' char  7 100
            If Not sqlDr.IsNull("stock_sublocation") Then mstrSublocation = CStr(sqlDr.Item("stock_sublocation")) Else mstrSublocation = ""
            If Not sqlDr.IsNull("transf_from_loc") Then mstrFromLocation = CStr(sqlDr.Item("transf_from_loc")) Else mstrFromLocation = "" ' char  7 110
            If Not sqlDr.IsNull("transf_from_subloc") Then mstrFromSublocation = CStr(sqlDr.Item("transf_from_subloc")) Else mstrFromSublocation = ""
            If Not sqlDr.IsNull("issue_to_dept") Then mstrIssueToDepartment = CStr(sqlDr.Item("issue_to_dept")) Else mstrIssueToDepartment = "" ' char  3 120

            If Not sqlDr.IsNull("stocktake_item_id") Then mstrStocktakeItemID = CStr(sqlDr.Item("stocktake_item_id")) Else mstrStocktakeItemID = "" ' char  35 144

            ' Defaults to True. It becomes False only when the module is "ST" and the prototype's
            ' stock items module is also "ST".
            blnShowInHomeCurrency = True

            If mstrModule = "ST" Then
                ' Examples: module "ST" with a PT_STOCK_ITEMS_MODULE of "ST", including the case
                ' of a missing prototype, skips the block below. Module "ST" with any other value,
                ' or any module other than "ST", loads it.
                If sqlDr.Item("PT_STOCK_ITEMS_MODULE") = "ST" Then
                    blnShowInHomeCurrency = False
                Else
                    blnShowInHomeCurrency = True
                End If
            End If

            ' When this block is skipped, every currency, exchange-rate, ledger, account, VAT
            ' code, due date, net value and VAT total field keeps its value from before the call.
            If blnShowInHomeCurrency Then

                ' A NULL document or home currency falls back to mdl.HomeCurrency, while NULL
                ' account and nominal currencies become empty strings.
                If Not sqlDr.IsNull("document_currency") Then mstrDocCurrencyCode = CStr(sqlDr.Item("document_currency")) Else mstrDocCurrencyCode = mdl.HomeCurrency '(offset = 121)
                If Not sqlDr.IsNull("home_currency") Then mstrHomeCurrencyCode = CStr(sqlDr.Item("home_currency")) Else mstrHomeCurrencyCode = mdl.HomeCurrency
                If Not sqlDr.IsNull("account_currency") Then mstrAccCurrencyCode = CStr(sqlDr.Item("account_currency")) Else mstrAccCurrencyCode = "" '(offset = 125)
                If Not sqlDr.IsNull("nominal_currency") Then mstrNomCurrencyCode = CStr(sqlDr.Item("nominal_currency")) Else mstrNomCurrencyCode = "" '(offset = 129)
                ' A missing exchange rate defaults to 1.0, so converting an amount at that rate
                ' leaves it unchanged. For example, 250.00 at rate 1.0 stays 250.00.
                If Not sqlDr.IsNull("document_exch_rate") Then mdblDocExchangeRate = CDbl(sqlDr.Item("document_exch_rate")) Else mdblDocExchangeRate = 1.0 '(offset = 133)
                If Not sqlDr.IsNull("account_exch_rate") Then mdblAccExchangeRate = CDbl(sqlDr.Item("account_exch_rate")) Else mdblAccExchangeRate = 1.0 '(offset = 138)
                If Not sqlDr.IsNull("nominal_exch_rate") Then mdblNomExchangeRate = CDbl(sqlDr.Item("nominal_exch_rate")) Else mdblNomExchangeRate = 1.0 '(offset = 143)
                If Not sqlDr.IsNull("nominal") Then mstrNominal = CStr(sqlDr.Item("nominal")) Else mstrNominal = "" '(offset = 148)
                If Not sqlDr.IsNull("ledger") Then mstrLedger = CStr(sqlDr.Item("ledger")) Else mstrLedger = "" '(offset = 151)
                If Not sqlDr.IsNull("account") Then mstrAccount = CStr(sqlDr.Item("account")) Else mstrAccount = "" '(offset = 154)
                If Not sqlDr.IsNull("account_title") Then mstrAccountTitle = CStr(sqlDr.Item("account_title")) Else mstrAccountTitle = "" '(offset = 154)
                If Not sqlDr.IsNull("override_vat_code") Then mstrOverrideVatCode = CStr(sqlDr.Item("override_vat_code")) Else mstrOverrideVatCode = "" '(offset = 159)
                ' Due date is not reset when NULL.
                If Not sqlDr.IsNull("due_date") Then mdtDueDate = CDate(sqlDr.Item("due_date")) '(offset = 160)

                ' value values in records D231 or D287 are not actually value fields (original values incorrect, 221, 226, 231 or 287)
                mdblHomeNetValue = 0.0 '(offset = 168)
                ' The net values are zeroed first and then overwritten only from columns that are
                ' not NULL. A NULL therefore reads as 0 rather than as the previous value.
                mdblDocNetValue = 0.0 '(offset = 174)
                mdblNomNetValue = 0.0 '(offset = 188)
                mdblAccNetValue = 0.0 '(offset = 195)

                ' Net retail value is always zeroed here but loaded only for RS documents, so
                ' other types show 0.
                mdblNetRetailValue = 0.0

                ' Index 0 of the VAT totals is zeroed but never loaded, and only indices 1 to 3
                ' have columns. The document-level array is reset only for indices 1 to 3.
                mdblVATValueRate(0) = 0.0
                mdblVATValueRate(1) = 0.0  ' align with "document"
                mdblVATValueRate(2) = 0.0  ' align with "document"
                mdblVATValueRate(3) = 0.0  ' align with "document"
                mdblDocumentVATValueRate(1) = 0.0
                mdblDocumentVATValueRate(2) = 0.0
                mdblDocumentVATValueRate(3) = 0.0

                ' Each net value replaces the zero set above only when its column is not NULL.
                If Not sqlDr.IsNull("home_net_value") Then mdblHomeNetValue = CDbl(sqlDr.Item("home_net_value")) '(offset = 168)
                If Not sqlDr.IsNull("document_net_value") Then mdblDocNetValue = CDbl(sqlDr.Item("document_net_value")) '(offset = 174)
                If Not sqlDr.IsNull("nominal_net_value") Then mdblNomNetValue = CDbl(sqlDr.Item("nominal_net_value")) '(offset = 188)
                If Not sqlDr.IsNull("account_net_value") Then mdblAccNetValue = CDbl(sqlDr.Item("account_net_value")) '(offset = 195)

                ' Only RS documents carry a net retail value.
                If mstrDocType = "RS" Then
                    If Not sqlDr.IsNull("net_retail_value") Then mdblNetRetailValue = CDbl(sqlDr.Item("net_retail_value"))
                End If

                ' VAT totals for rates 1 to 3, in home and document terms, each replace the zero
                ' set above when present.
                If Not sqlDr.IsNull("vat_total_rate1") Then mdblVATValueRate(1) = CDbl(sqlDr.Item("vat_total_rate1"))
                If Not sqlDr.IsNull("vat_total_rate2") Then mdblVATValueRate(2) = CDbl(sqlDr.Item("vat_total_rate2"))
                If Not sqlDr.IsNull("vat_total_rate3") Then mdblVATValueRate(3) = CDbl(sqlDr.Item("vat_total_rate3"))
                If Not sqlDr.IsNull("document_vat_total_rate1") Then mdblDocumentVATValueRate(1) = CDbl(sqlDr.Item("document_vat_total_rate1"))
                If Not sqlDr.IsNull("document_vat_total_rate2") Then mdblDocumentVATValueRate(2) = CDbl(sqlDr.Item("document_vat_total_rate2"))
                If Not sqlDr.IsNull("document_vat_total_rate3") Then mdblDocumentVATValueRate(3) = CDbl(sqlDr.Item("document_vat_total_rate3"))

            End If

            ' Address IDs default to 0 when NULL and are copied into the matching address object
            ' below.
            If Not sqlDr.IsNull("address_id") Then mintAccAddressID = CInt(sqlDr.Item("address_id")) Else mintAccAddressID = 0
            If Not sqlDr.IsNull("dely_address_id") Then mintDelAddressID = CInt(sqlDr.Item("dely_address_id")) Else mintDelAddressID = 0
            If Not sqlDr.IsNull("inv_address_id") Then mintInvAddressID = CInt(sqlDr.Item("inv_address_id")) Else mintInvAddressID = 0
            ' Fresh address objects are built on every load. A NULL address part therefore takes
            ' the default of a new clsAddress rather than the text of a previously loaded address.
            Dim paAddress As New clsAddress
            If Not sqlDr.IsNull("address_name") Then paAddress.AddressName = CStr(sqlDr.Item("address_name"))
            If Not sqlDr.IsNull("address1") Then paAddress.Address1 = CStr(sqlDr.Item("address1"))
            If Not sqlDr.IsNull("address2") Then paAddress.Address2 = CStr(sqlDr.Item("address2"))
            If Not sqlDr.IsNull("address3") Then paAddress.Address3 = CStr(sqlDr.Item("address3"))
            If Not sqlDr.IsNull("post_town") Then paAddress.PostTown = CStr(sqlDr.Item("post_town"))
            If Not sqlDr.IsNull("post_code") Then paAddress.Postcode = CStr(sqlDr.Item("post_code"))
            If Not sqlDr.IsNull("county") Then paAddress.County = CStr(sqlDr.Item("county"))
            If Not sqlDr.IsNull("country") Then paAddress.Country = CStr(sqlDr.Item("country"))
            ' The account address carries the address_id read above. The delivery and invoice
            ' addresses below follow the same pattern with their own prefixes and IDs.
            paAddress.AddressId = mintAccAddressID
            mpaDocAddress = paAddress

            ' The delivery address uses the dely_ columns and dely_address_id.
            Dim paDelyAddress As New clsAddress
            If Not sqlDr.IsNull("dely_address_name") Then paDelyAddress.AddressName = CStr(sqlDr.Item("dely_address_name"))
            If Not sqlDr.IsNull("dely_address1") Then paDelyAddress.Address1 = CStr(sqlDr.Item("dely_address1"))
            If Not sqlDr.IsNull("dely_address2") Then paDelyAddress.Address2 = CStr(sqlDr.Item("dely_address2"))
            If Not sqlDr.IsNull("dely_address3") Then paDelyAddress.Address3 = CStr(sqlDr.Item("dely_address3"))
            If Not sqlDr.IsNull("dely_post_town") Then paDelyAddress.PostTown = CStr(sqlDr.Item("dely_post_town"))
            If Not sqlDr.IsNull("dely_post_code") Then paDelyAddress.Postcode = CStr(sqlDr.Item("dely_post_code"))
            If Not sqlDr.IsNull("dely_county") Then paDelyAddress.County = CStr(sqlDr.Item("dely_county"))
            If Not sqlDr.IsNull("dely_country") Then paDelyAddress.Country = CStr(sqlDr.Item("dely_country"))
            paDelyAddress.AddressId = mintDelAddressID
            mpaDelyAddress = paDelyAddress

            ' The invoice address uses the inv_ columns and inv_address_id.
            Dim paInvAddress As New clsAddress
            If Not sqlDr.IsNull("inv_address_name") Then paInvAddress.AddressName = CStr(sqlDr.Item("inv_address_name"))
            If Not sqlDr.IsNull("inv_address1") Then paInvAddress.Address1 = CStr(sqlDr.Item("inv_address1"))
            If Not sqlDr.IsNull("inv_address2") Then paInvAddress.Address2 = CStr(sqlDr.Item("inv_address2"))
            If Not sqlDr.IsNull("inv_address3") Then paInvAddress.Address3 = CStr(sqlDr.Item("inv_address3"))
            If Not sqlDr.IsNull("inv_post_town") Then paInvAddress.PostTown = CStr(sqlDr.Item("inv_post_town"))
            If Not sqlDr.IsNull("inv_post_code") Then paInvAddress.Postcode = CStr(sqlDr.Item("inv_post_code"))
            If Not sqlDr.IsNull("inv_county") Then paInvAddress.County = CStr(sqlDr.Item("inv_county"))
            If Not sqlDr.IsNull("inv_country") Then paInvAddress.Country = CStr(sqlDr.Item("inv_country"))
            paInvAddress.AddressId = mintInvAddressID
            mpaInvAddress = paInvAddress

            ' Delivery terms, transport, country of origin and eu_country all default to 0 when
            ' NULL.
            If Not sqlDr.IsNull("delivery_terms") Then mintTerms = CInt(sqlDr.Item("delivery_terms")) Else mintTerms = 0


            If Not sqlDr.IsNull("transport") Then mintTransport = CInt(sqlDr.Item("transport")) Else mintTransport = 0

            ' Transaction type keeps its previous value when NULL.
            If Not sqlDr.IsNull("transaction_type") Then mstrTransactionType = CStr(sqlDr.Item("transaction_type"))
            If Not sqlDr.IsNull("country_of_origin") Then mintCountryOfOrigin = CInt(sqlDr.Item("country_of_origin")) Else mintCountryOfOrigin = 0

            If Not sqlDr.IsNull("eu_country") Then mintCountryOfDestination = CInt(sqlDr.Item("eu_country")) Else mintCountryOfDestination = 0

            ' These display names come from the subqueries and are NULL when the code is NULL or
            ' has no matching row. The defaults are "Unknown" for status, "Uninvoiced" for invoice
            ' status and "[none]" otherwise.
            If Not sqlDr.IsNull("STATUS_NAME") Then mstrDocStatusName = CStr(sqlDr.Item("STATUS_NAME")) Else mstrDocStatusName = "Unknown"
            If Not sqlDr.IsNull("INV_STATUS_NAME") Then mstrInvStatusName = CStr(sqlDr.Item("INV_STATUS_NAME")) Else mstrInvStatusName = "Uninvoiced"
            If Not sqlDr.IsNull("DEPARTMENT_NAME") Then mstrDepartmentName = CStr(sqlDr.Item("DEPARTMENT_NAME")) Else mstrDepartmentName = "[none]"
            If Not sqlDr.IsNull("MANUF_DEPT_NAME") Then mstrManufDeptName = CStr(sqlDr.Item("MANUF_DEPT_NAME")) Else mstrManufDeptName = "[none]"
            If Not sqlDr.IsNull("DIVISION_NAME") Then mstrDivisionName = CStr(sqlDr.Item("DIVISION_NAME")) Else mstrDivisionName = "[none]"
            ' Currency names and symbols are read whether or not the home-currency block ran, so
            ' they can describe codes left over from an earlier load.
            If Not sqlDr.IsNull("DOCUMENT_CURRENCY_NAME") Then mstrDocCurrencyName = CStr(sqlDr.Item("DOCUMENT_CURRENCY_NAME")) Else mstrDocCurrencyName = "[none]"
            If Not sqlDr.IsNull("ACCOUNT_CURRENCY_NAME") Then mstrAccCurrencyName = CStr(sqlDr.Item("ACCOUNT_CURRENCY_NAME")) Else mstrAccCurrencyName = "[none]"
            If Not sqlDr.IsNull("NOMINAL_CURRENCY_NAME") Then mstrNomCurrencyName = CStr(sqlDr.Item("NOMINAL_CURRENCY_NAME")) Else mstrNomCurrencyName = "[none]"
            If Not sqlDr.IsNull("DOCUMENT_CURRENCY_SYMBOL") Then mstrDocCurrencySymbol = CStr(sqlDr.Item("DOCUMENT_CURRENCY_SYMBOL")) Else mstrDocCurrencySymbol = "[none]"
            If Not sqlDr.IsNull("ACCOUNT_CURRENCY_SYMBOL") Then mstrAccCurrencySymbol = CStr(sqlDr.Item("ACCOUNT_CURRENCY_SYMBOL")) Else mstrAccCurrencySymbol = "[none]"
            If Not sqlDr.IsNull("NOMINAL_CURRENCY_SYMBOL") Then mstrNomCurrencySymbol = CStr(sqlDr.Item("NOMINAL_CURRENCY_SYMBOL")) Else mstrNomCurrencySymbol = "[none]"

            ' New property derived from lif items records and 
            ' included for convinience of access to special code
            mdblCostOfSales = CDbl(sqlDr.Item("COST_OF_SALES"))

            ' Reached only when every unguarded read succeeded. This is the only place the result
            ' becomes True.
            blnOK = True

            ' Only references are dropped here. The adapter and data set are not disposed
            ' explicitly.
            sqlDa = Nothing
            sqlDs = Nothing

        Catch e As Exception
            ' The method name is prefixed so the message identifies where the load failed. A
            ' message box is shown only in mdl.TestMode.
            mstrErrorMessage = "(clsDocument.LoadFromDatabase) " & e.Message
            If mdl.TestMode Then MessageBox.Show(mstrErrorMessage)
        Finally
            ' Runs on success, on failure and on the early return for a wrong row count.
            cnADO.Close()
        End Try

        ' False unless the full read above completed.
        Return blnOK

    End Function

#End Region

End Class
