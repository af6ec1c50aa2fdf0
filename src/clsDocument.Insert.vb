' Saves the current document object as one row of DSDBA.DOCUMENTS. The row is new, or with
' mblnForceUpdateNotNew set it replaces the stored row with the same number. Insert checks the
' type and reads the prototype row. It then settles the document number and validates year,
' period, VAT account and account. Next it copies the object's fields into a DataRow, and a
' SqlCommandBuilder turns that row into the INSERT or UPDATE. An auto-allocated number is recorded
' through SetNextDocumentNumber just before the row is written. The cross-reference and optional
' authorise steps run only after the save. Inside the Try, results go to mstrImportStatus,
' mintReturnCode and mstrErrorMessage, with 1000 meaning success.
Option Strict Off
Option Explicit On
Imports System.IO
Imports System.Configuration
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports FenbeNix.Net.ssStrings
Imports FenbeNix.Net.ssIO

Partial Public Class clsDocument

    ''' <summary>
    ''' Writes this object's header to DSDBA.DOCUMENTS. A positive intUseDocumentNo, joined to
    ''' strUseDocumentLabel, supplies a fixed document number and bypasses GetNextDocumentNumber.
    ''' blnRetail and blnMultiSource are only handed on to AuthoriseDocument, and strMultiSource
    ''' only to the cross-reference call for SI, PI, SC and PC documents. Callers read the outcome
    ''' from mstrImportStatus and mintReturnCode once the call returns.
    ''' </summary>
    Public Sub Insert(Optional ByVal strUseDocumentLabel As String = "",
                      Optional ByVal intUseDocumentNo As Integer = 0,
                      Optional ByVal blnRetail As Boolean = False,
                      Optional ByVal blnMultiSource As Boolean = False,
                      Optional ByVal strMultiSource As String = "")

        ' ----------------------------------------------------------------------------------------------------------
        ' This render function updates the Document table from this object
        ' ----------------------------------------------------------------------------------------------------------
        Dim sSQL As String
        ' Holds the value from GetNextDocumentNumber on the auto-numbering path only. It stays 0
        ' when the number comes from the caller or from intUseDocumentNo, and the save step tests
        ' it again before recording it.
        Dim iNextDocNo As Integer
        ' Left at the default Date, the value written as #12:00:00 AM#, unless a due date is
        ' worked out for a posting document. The due-date step tests for that default to decide
        ' whether to write the column at all.
        Dim dtDueDate As Date
        Dim strYearPeriod As String
        ' Set only when mstrDocumentNo already held a number on entry. At the save step that path
        ' writes the row straight through the adapter, without calling SetNextDocumentNumber.
        Dim blnNewDocument As Boolean = False
        Dim iUpdated As Short

        ' Initialise variables
        mstrErrorMessage = ""

        ' One connection serves both the prototype lookup and the DOCUMENTS select and save. It is
        ' finished with before the cross-reference and authorise steps, which do not receive it.
        Dim cnCHData As New SqlConnection()

        ' Open the Database
        cnCHData.ConnectionString = mdl.ConnectString
        ' The Open call sits before the Try, so a connection failure leaves this method as an
        ' exception instead of setting code 1290.
        cnCHData.Open()

        ' Every failure inside this block either jumps to Insert_Exit with a return code already
        ' set or lands in the Catch, which sets 1290. The Finally closes the connection in all
        ' cases.
        Try

            ' Obtain the lookup data.

            Select Case mstrDocType
                ' None of the four groups checks anything more; together they only list the
                ' accepted codes. Any other value, an empty mstrDocType included, fails with 1990
                ' before the database is queried.
                Case "CE", "ME"
                    ' No validation of type.
                Case "RQ", "PO", "PI", "PC", "DB", "SO", "SI", "SC", "RS", "QT", "SK"
                    ' No validation of type.
                Case "GR", "SR", "DS", "CR", "IS", "RE", "PK"
                    ' No validation of type.
                Case "SQ", "II", "IR", "ST", "TF", "WO"
                    ' No validation of type.
                Case Else
                    ' Jumping to Insert_Exit skips the prototype read, the numbering and the save,
                    ' so nothing is written for an unknown type.
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1990  '1990 = Invalid Document Type
                    GoTo Insert_Exit
            End Select

            ' Sets the success baseline. Later steps compare mintReturnCode with 1000 to tell
            ' whether an earlier step already recorded a failure, so this must run before any of
            ' them.
            mstrImportStatus = "OK"
            mintReturnCode = 1000

            ' Reads the whole prototype row for mintPrototype. Further down it supplies
            ' goods_or_service and commitments, and defaults for dynamic_kitting, department,
            ' transf_from_dept and stock_items_module.
            sSQL = "Select *" & vbNewLine
            sSQL = sSQL & " FROM DSDBA.PROTOTYPES" & vbNewLine
            sSQL = sSQL & " WHERE PROTOTYPE_NO = " & mintPrototype

            Dim cmdPrototype As New SqlCommand(sSQL, cnCHData)
            Dim daPrototype As New SqlDataAdapter
            Dim datPrototype As New DataSet("dsLookup")
            Dim drPrototypes As DataRow

            daPrototype.SelectCommand = cmdPrototype
            daPrototype.Fill(datPrototype, "PrototypeData")
            ' Takes the first row without checking the count. A prototype number with no row
            ' therefore throws here, and the method ends with 1290 before any numbering is done.
            drPrototypes = datPrototype.Tables(0).Rows(0)

            ' Document No is automatic.
            If mstrDocumentNo <> "" Then
                ' A number already present on entry is kept exactly as given. The flag set here
                ' later sends the save straight to the adapter's Update, with no call to
                ' SetNextDocumentNumber.
                blnNewDocument = True

                ' 7/6/2004.
                ' Use the seafood doc no here, to correctly update the documents table.
                If intUseDocumentNo > 0 Then
                    ' Only records mstrUseSeafoodDocumentNo, for example label "SF" and 42 giving
                    ' "SF42"; mstrDocumentNo itself is unchanged. A non-empty
                    ' mstrUseSeafoodDocumentNo later changes how parent_document_no,
                    ' invoice_status and due_date are written, and how the row is saved.
                    mstrUseSeafoodDocumentNo = strUseDocumentLabel & intUseDocumentNo.ToString()
                End If
            Else
                ' Need to up-ticket the system last number for this prototype and document type.

                ' 7/6/2004.
                ' If this is a seafood document then DO NOT up-ticket the corresponding system last number.
                ' Just use the seafood document number exactly as it is on the text file.
                If intUseDocumentNo > 0 Then
                    ' With no number on entry but a positive intUseDocumentNo, the joined label
                    ' and number become the document number directly. GetNextDocumentNumber is
                    ' never called on this path, so iNextDocNo stays 0.
                    mstrUseSeafoodDocumentNo = strUseDocumentLabel & intUseDocumentNo.ToString()
                    mstrDocumentNo = mstrUseSeafoodDocumentNo
                Else
                    ' Asks for the next number for mstrDocLabel. The value is passed to
                    ' SetNextDocumentNumber only at the save step, after all validation and field
                    ' copying has succeeded.
                    iNextDocNo = GetNextDocumentNumber(mstrDocLabel)
                    ' GetNextDocumentNumber returns -1 on failure, and the save stops. Code 1120 is
                    ' set only while the return code is still 1000, so a code set by
                    ' GetNextDocumentNumber is not overwritten.
                    If iNextDocNo = -1 Then
                        If mintReturnCode = 1000 Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 1120 '1120 = Unable to obtain next Doc No
                        End If
                        GoTo Insert_Exit
                    End If

                    ' The number is the label followed by the plain integer text, with no padding:
                    ' label "PO" and 1234 give "PO1234".
                    mstrDocumentNo = mstrDocLabel & iNextDocNo
                End If
            End If

            ' The ST module skips the year and period, VAT account and account checks entirely, so
            ' its documents reach the save without them.
            If mstrModule = "ST" Then
            Else
                ' Only the emptiness of the result is used. The year and period text itself is not
                ' stored on the row by this method.
                strYearPeriod = GetYearAndPeriod(mdtDocDate)
                If strYearPeriod = "" Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1210 '"No Year & Period"
                    GoTo Insert_Exit
                End If

                ' 12/04/2003. Use the default VAT account if the VAT account is not specified
                mstrVATAccount = GetVATAccount(mdtDocDate)
                ' mstrVATAccount is replaced by GetVATAccount's result for the document date
                ' whatever it held before. An empty result stops the save with 1220.
                If mstrVATAccount = "" Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1220 '"No VAT a/c & Not a VAT Exempt Nominal"
                    GoTo Insert_Exit
                End If

                ' 18/05/2006
                ' Don't need a LEDGER & ACCOUNT code for documents that came directly from file.
                If mblnImportingFromFile = False Then
                    ' 15/10/2007
                    ' If this is an unpriced ticket then only validate the Ledger & Account.
                    If mblnUnpricedRQ = False Then
                        ' Account checks apply only to documents not being imported from file and
                        ' not marked as unpriced requisitions. Even then only the listed types
                        ' need mstrAccount; RQ, CE, ME, SQ, II, IR, ST, TF and WO pass without
                        ' one.
                        Select Case mstrDocType
                            Case "SO", "SI", "SC", "PO", "PI", "PC", "DB", "RS", "QT", "SK"
                                If mstrAccount = "" Then
                                    mstrImportStatus = "Failed"
                                    mintReturnCode = 1230 '"No ledger or account"
                                    GoTo Insert_Exit
                                End If

                            Case "GR", "SR", "DS", "CR", "IS", "RE", "PK"
                                If mstrAccount = "" Then
                                    mstrImportStatus = "Failed"
                                    mintReturnCode = 1230 '"No ledger or account"
                                    GoTo Insert_Exit
                                End If

                            Case Else
                        End Select

                    End If
                End If

            End If

            ' 31/10/2007
            ' Do the insert here.
            sSQL = "Select * FROM DSDBA.DOCUMENTS" & vbNewLine
            ' The select fixes the column set that SqlCommandBuilder works from. A forced update
            ' loads the stored row by number. Otherwise the 'x' filter returns the schema with no
            ' rows, so the only row in the table is the one added below, and Update issues a
            ' single INSERT.
            If mblnForceUpdateNotNew Then
                '   Force the update of a document not new(inserted) here.
                sSQL = sSQL & " WHERE DOCUMENT_NO = @DocumentNo"
            Else
                ' This will pick up no rows as document_no cannot be "x".
                sSQL = sSQL & " WHERE DOCUMENT_NO = 'x'"
            End If


            ' The number is passed as a parameter on the forced-update path. It must already be
            ' final here, because the same value is written to DOCUMENT_NO below.
            Dim cmdDocumentInsert As New SqlCommand(sSQL, cnCHData)
            If mblnForceUpdateNotNew Then
                cmdDocumentInsert.Parameters.AddWithValue("@DocumentNo", mstrDocumentNo)
            End If
            Dim daDocumentInsert As New SqlDataAdapter
            Dim datDocumentInsert As New DataSet("dsInsert")
            Dim drDocument As DataRow

            Dim cmdBuild As SqlCommandBuilder

            daDocumentInsert.SelectCommand = cmdDocumentInsert
            daDocumentInsert.Fill(datDocumentInsert, "Documents")

            ' A forced update expects the row to exist; an empty result throws at Rows(0), and the
            ' method ends with 1290. The loaded row is then edited in place, so columns this
            ' method does not assign keep their stored values.
            If mblnForceUpdateNotNew Then
                ' Update the first row in the dataset.
                drDocument = datDocumentInsert.Tables(0).Rows(0)
            Else
                ' Insert a new row into the dataset.
                drDocument = datDocumentInsert.Tables(0).NewRow
                ' Adding the row gives it the Added state, which is what makes Update send an
                ' INSERT. Columns never assigned below stay DBNull in that row.
                datDocumentInsert.Tables(0).Rows.Add(drDocument)
            End If

            ' The builder derives the INSERT and UPDATE commands from the select when Update runs.
            ' For the UPDATE on the forced path, it needs the select to return key or unique
            ' column information for DOCUMENTS.
            cmdBuild = New SqlCommandBuilder(daDocumentInsert)

            ' The Using block disposes the connection when it ends, including when a GoTo leaves
            ' it early. All field copying and the save happen inside it.
            Using (cnCHData)
                'Set Document Table new Row Values 

                drDocument.Item("COMPANY") = mstrCompany
                ' DOCUMENT_NO is written even on a forced update, so the number settled above is
                ' the one stored.
                drDocument.Item("DOCUMENT_NO") = mstrDocumentNo

                If mstrDocumentNo <> "" Then
                    ' We have an existing document no.
                    ' So don't overwrite the existing created_Date & creator fields.
                    If mdtExistingCreateDate <> #12:00:00 AM# Then
                        drDocument.Item("CREATED_DATE") = mdtExistingCreateDate
                    Else
                        drDocument.Item("CREATED_DATE") = Date.Today
                    End If

                    If mstrExistingCreator <> "" Then
                        drDocument.Item("CREATOR") = mstrExistingCreator
                    Else
                        ' A creator name containing a backslash is stored as a backslash followed
                        ' by what ssRightOfChar returns for that name and the backslash. A name
                        ' without one is stored unchanged.
                        If InStr(mstrCreateUser, "\") > 0 Then
                            drDocument.Item("CREATOR") = "\" & ssRightOfChar(mstrCreateUser, "\")
                        Else
                            drDocument.Item("CREATOR") = mstrCreateUser
                        End If
                    End If

                Else
                    drDocument.Item("CREATED_DATE") = Date.Today
                    If InStr(mstrCreateUser, "\") > 0 Then
                        drDocument.Item("CREATOR") = "\" & ssRightOfChar(mstrCreateUser, "\")
                    Else
                        drDocument.Item("CREATOR") = mstrCreateUser
                    End If
                End If

                ' Type, date and prototype number are written unconditionally, so a forced update
                ' can change them on the stored row.
                drDocument.Item("DOCUMENT_TYPE") = mstrDocType
                drDocument.Item("DOCUMENT_DATE") = mdtDocDate
                drDocument.Item("PROTOTYPE_NO") = mintPrototype

                ' Delivery date and copies printed are written only when set. Otherwise a new row
                ' leaves them DBNull and a forced update keeps the stored values.
                If mdtDeliveryDate <> #12:00:00 AM# Then
                    drDocument.Item("DELIVERY_DATE") = mdtDeliveryDate
                End If

                If mshtCopiesPrinted > 0 Then
                    drDocument.Item("COPIES_PRINTED") = mshtCopiesPrinted
                End If


                ' SI & PI only.
                Select Case mstrDocType
                    ' invoice_from_order is written only for SI and PI, as "Y" or "N" from
                    ' mblnInvoiceFromOrder. Other types leave it untouched.
                    Case "SI", "PI"

                        If mblnInvoiceFromOrder Then
                            drDocument.Item("invoice_from_order") = "Y"
                        Else
                            drDocument.Item("invoice_from_order") = "N"
                        End If

                    Case Else
                        ' do nothing
                End Select

                ' 01/11/2007
                If mblnManualDocument Then
                    ' A manually raised document skips the parent lookup, so mcParentDoc is not
                    ' refreshed and no parent_document_no is written.
                    drDocument.Item("manually_raised") = "Y"
                Else
                    ' 18/05/2006
                    ' If document is not manually raised then get the parent document type from the xref table.
                    mcParentDoc = New clsDocument(Nothing, "")
                    ' The parent is loaded into a new clsDocument that shares mdl. It is kept in
                    ' mcParentDoc because the cross-reference step after the save passes it to
                    ' SetDocumentXref. That step also runs only for documents that are not manual.
                    mcParentDoc.DocumentNumber = mstrParentDoc
                    mcParentDoc.DatabaseLogon = mdl
                    mcParentDoc.LoadFromDatabase(False, "")

                    ' 16/03/2005 Added to indicate that document number was obtained automatically rather than being user typed in.
                    drDocument.Item("manually_raised") = "N"

                    ' 08/05/2014
                    ' Need to populate the parent blank for all imported docs.
                    Select Case mstrDocType

                        ' GR, SR, DS, CR, SK and PK write parent_document_no even when
                        ' mstrParentDoc is empty. PO writes it only when it is non-empty. Every
                        ' other type writes it only when mstrUseSeafoodDocumentNo is set.
                        Case "GR", "SR", "DS", "CR", "SK", "PK"
                            drDocument.Item("parent_document_no") = mstrParentDoc

                        Case "PO"
                            ' Blank for all imported purchase orders.
                            If mstrParentDoc <> "" Then
                                drDocument.Item("parent_document_no") = mstrParentDoc
                            End If

                        Case Else
                            If mstrUseSeafoodDocumentNo <> "" Then
                                drDocument.Item("parent_document_no") = mstrParentDoc
                            End If
                    End Select

                End If


                ' document_title is written as given. A PO titled exactly "Stock Replenishment" is
                ' handled differently for stock_location and nominal_mask further down.
                drDocument.Item("document_title") = mstrDocTitle

                ' Need to get the goods_or_service from the prototype record.
                If mstrDocType = "WO" Then
                    ' WO always stores "G". Every other type copies goods_or_service from the
                    ' prototype row, and all types copy commitments, including any DBNull there.
                    drDocument.Item("goods_or_service") = "G"
                Else
                    drDocument.Item("goods_or_service") = drPrototypes.Item("goods_or_service")
                End If

                drDocument.Item("commitments") = drPrototypes.Item("commitments")

                ' dynamic_kitting is written only in the SA module. With mblnUsingDK set, an
                ' explicit mstrDynamicKitting comes first, then the prototype's value, then "N".
                ' Without mblnUsingDK the value is "N".
                If mstrModule = "SA" Then
                    If mblnUsingDK = True Then
                        If mstrDynamicKitting <> "" Then
                            drDocument.Item("dynamic_kitting") = mstrDynamicKitting
                        Else
                            If drPrototypes.IsNull("dynamic_kitting") Then
                                drDocument.Item("dynamic_kitting") = "N"
                            Else
                                drDocument.Item("dynamic_kitting") = drPrototypes.Item("dynamic_kitting")
                            End If
                        End If
                    Else
                        drDocument.Item("dynamic_kitting") = "N"
                    End If

                    Select Case mstrDocType
                        ' A manual DS or CR in the SA module then overrides the value just set
                        ' with NULL.
                        Case "DS", "CR"
                            'Credit notes and delivery charges don't have a kit header.
                            If mblnManualDocument Then
                                drDocument.Item("dynamic_kitting") = DBNull.Value
                            End If
                        Case Else
                            'do nothing
                    End Select
                End If

                ' A Nothing mstrPostValues leaves the column alone, but an empty string is written
                ' as an empty string. Most text fields below turn empty into NULL instead.
                If Not mstrPostValues Is Nothing Then
                    drDocument.Item("post_Values") = mstrPostValues
                End If

                If mstrPostCOS <> "" Then
                    drDocument.Item("post_cost_of_sales") = mstrPostCOS
                Else
                    ' When mstrPostCOS is empty, post_cost_of_sales defaults to "Y" only for RS;
                    ' other types leave the column unset.
                    If mstrDocType = "RS" Then
                        drDocument.Item("post_cost_of_sales") = "Y"
                    End If
                End If

                ' "XXXX" counts as unset, like an empty string, so either one falls back to the
                ' prototype's department. transf_from_dept follows the same rule for TF documents.
                If mstrDepartment <> "" And mstrDepartment <> "XXXX" Then
                    drDocument.Item("department") = mstrDepartment
                Else
                    drDocument.Item("department") = drPrototypes.Item("department")
                End If

                If mstrDocType = "TF" Then
                    If mstrFromDept <> "" And mstrFromDept <> "XXXX" Then
                        drDocument.Item("transf_from_dept") = mstrFromDept
                    Else
                        drDocument.Item("transf_from_dept") = drPrototypes.Item("transf_from_dept")
                    End If
                End If

                ' Division uses "XX" as its unset marker. Unlike department there is no prototype
                ' fallback, so an unset division leaves the column untouched.
                If mstrDiv <> "" And mstrDiv <> "XX" Then
                    drDocument.Item("division") = mstrDiv
                End If

                ' From here most optional fields follow one rule: a value is written when present,
                ' and DBNull when the text is empty or the date unset. On a forced update this
                ' clears stored values the object does not hold.
                If mstrComments <> "" Then
                    drDocument.Item("comments") = mstrComments
                Else
                    drDocument.Item("comments") = DBNull.Value
                End If

                If mstrInternalComments <> "" Then
                    drDocument.Item("internal_comments") = mstrInternalComments
                Else
                    drDocument.Item("internal_comments") = DBNull.Value
                End If


                ' mstrReference is read at indexes 0 to 6 into reference and reference_1 to
                ' reference_6, so it must hold at least seven entries. A shorter array throws
                ' outside any inner Try and ends the save with 1290.
                If mstrReference(0) <> "" Then
                    drDocument.Item("reference") = mstrReference(0)
                Else
                    drDocument.Item("reference") = DBNull.Value
                End If

                If mstrReference(1) <> "" Then
                    drDocument.Item("reference_1") = mstrReference(1)
                Else
                    drDocument.Item("reference_1") = DBNull.Value
                End If

                If mstrReference(2) <> "" Then
                    drDocument.Item("reference_2") = mstrReference(2)
                Else
                    drDocument.Item("reference_2") = DBNull.Value
                End If

                If mstrReference(3) <> "" Then
                    drDocument.Item("reference_3") = mstrReference(3)
                Else
                    drDocument.Item("reference_3") = DBNull.Value
                End If

                If mstrReference(4) <> "" Then
                    drDocument.Item("reference_4") = mstrReference(4)
                Else
                    drDocument.Item("reference_4") = DBNull.Value
                End If

                If mstrReference(5) <> "" Then
                    drDocument.Item("reference_5") = mstrReference(5)
                Else
                    drDocument.Item("reference_5") = DBNull.Value
                End If

                If mstrReference(6) <> "" Then
                    drDocument.Item("reference_6") = mstrReference(6)
                Else
                    drDocument.Item("reference_6") = DBNull.Value
                End If


                If mstrDelyRef <> "" Then
                    drDocument.Item("delivery_reference") = mstrDelyRef
                Else
                    drDocument.Item("delivery_reference") = DBNull.Value
                End If


                If mdtStartDate <> #12:00:00 AM# Then
                    drDocument.Item("start_date") = mdtStartDate
                Else
                    drDocument.Item("start_date") = DBNull.Value
                End If

                If mdtEndDate <> #12:00:00 AM# Then
                    drDocument.Item("end_date") = mdtEndDate
                Else
                    drDocument.Item("end_date") = DBNull.Value
                End If

                If mstrContractNo <> "" Then
                    drDocument.Item("contract_no") = mstrContractNo
                Else
                    drDocument.Item("contract_no") = DBNull.Value
                End If

                ' These inner Try blocks swallow any exception from their assignments, such as one
                ' raised by a column missing from DOCUMENTS. The save then continues without those
                ' values.
                Try
                    If mstrConsignmentNoteNo <> "" Then
                        drDocument.Item("consignment_note_no") = mstrConsignmentNoteNo
                    Else
                        drDocument.Item("consignment_note_no") = DBNull.Value
                    End If
                Catch ex As Exception
                    ' do nothing
                End Try

                ' 19/09/2003
                ' Update the inserted_datetime to the current date & time.
                Try
                    ' INSERTED_DATETIME stores whatever the object holds. No current time is taken
                    ' here, and an unset value becomes NULL.
                    If mdtInsertedDatetime <> #12:00:00 AM# Then
                        drDocument.Item("INSERTED_DATETIME") = mdtInsertedDatetime
                    Else
                        drDocument.Item("INSERTED_DATETIME") = DBNull.Value
                    End If

                Catch ex As Exception

                End Try

                ' 19/06/2003
                Try
                    If mstrPaymentTermCode <> "" Then
                        drDocument.Item("payment_term_code") = mstrPaymentTermCode
                    Else
                        drDocument.Item("payment_term_code") = DBNull.Value
                    End If
                Catch ex As Exception

                End Try

                ' One exception in this block skips every later assignment in it, including
                ' CONTACT_ID and the originating program and screen, yet the row is still saved.
                ' An unknown CP_ column name is one example.
                Try
                    If mstrCpAcknowledged <> "" Then
                        drDocument.Item("CP_ACKNOWLEDGED") = mstrCpAcknowledged
                    Else
                        drDocument.Item("CP_ACKNOWLEDGED") = DBNull.Value
                    End If

                    If mstrCpAcknowledgedBy <> "" Then
                        drDocument.Item("CP_ACKNOWLEDGED_BY") = mstrCpAcknowledgedBy
                    Else
                        drDocument.Item("CP_ACKNOWLEDGED_BY") = DBNull.Value
                    End If

                    If mdtCpAcknowledgedDate <> #12:00:00 AM# Then
                        drDocument.Item("CP_ACKNOWLEDGED_DATE") = mdtCpAcknowledgedDate
                    Else
                        drDocument.Item("CP_ACKNOWLEDGED_DATE") = DBNull.Value
                    End If


                    If mstrCpReviewed <> "" Then
                        drDocument.Item("CP_REVIEWED") = mstrCpReviewed
                    Else
                        drDocument.Item("CP_REVIEWED") = DBNull.Value
                    End If

                    If mstrCpReviewedBy <> "" Then
                        drDocument.Item("CP_REVIEWED_BY") = mstrCpReviewedBy
                    Else
                        drDocument.Item("CP_REVIEWED_BY") = DBNull.Value
                    End If

                    If mdtCpReviewedDate <> #12:00:00 AM# Then
                        drDocument.Item("CP_REVIEWED_DATE") = mdtCpReviewedDate
                    Else
                        drDocument.Item("CP_REVIEWED_DATE") = DBNull.Value
                    End If


                    If mstrCpReleased <> "" Then
                        drDocument.Item("CP_RELEASED") = mstrCpReleased
                    Else
                        drDocument.Item("CP_RELEASED") = DBNull.Value
                    End If

                    If mstrCpReleasedBy <> "" Then
                        drDocument.Item("CP_RELEASED_BY") = mstrCpReleasedBy
                    Else
                        drDocument.Item("CP_RELEASED_BY") = DBNull.Value
                    End If

                    If mdtCpReleasedDate <> #12:00:00 AM# Then
                        drDocument.Item("CP_RELEASED_DATE") = mdtCpReleasedDate
                    Else
                        drDocument.Item("CP_RELEASED_DATE") = DBNull.Value
                    End If

                    If mstrCpProcessed <> "" Then
                        drDocument.Item("CP_PROCESSED") = mstrCpProcessed
                    Else
                        drDocument.Item("CP_PROCESSED") = DBNull.Value
                    End If

                    If mstrCpProcessedBy <> "" Then
                        drDocument.Item("CP_PROCESSED_BY") = mstrCpProcessedBy
                    Else
                        drDocument.Item("CP_PROCESSED_BY") = DBNull.Value
                    End If

                    If mdtCpProcessedDate <> #12:00:00 AM# Then
                        drDocument.Item("CP_PROCESSED_DATE") = mdtCpProcessedDate
                    Else
                        drDocument.Item("CP_PROCESSED_DATE") = DBNull.Value
                    End If


                    If mstrCpTraveller <> "" Then
                        drDocument.Item("CP_TRAVELLER") = mstrCpTraveller
                    Else
                        drDocument.Item("CP_TRAVELLER") = DBNull.Value
                    End If

                    If mstrCpTravellerBy <> "" Then
                        drDocument.Item("CP_TRAVELLER_BY") = mstrCpTravellerBy
                    Else
                        drDocument.Item("CP_TRAVELLER_BY") = DBNull.Value
                    End If

                    If mdtCpTravellerDate <> #12:00:00 AM# Then
                        drDocument.Item("CP_TRAVELLER_DATE") = mdtCpTravellerDate
                    Else
                        drDocument.Item("CP_TRAVELLER_DATE") = DBNull.Value
                    End If


                    If mstrRCVat <> "" Then
                        drDocument.Item("RC_VAT") = mstrRCVat
                    Else
                        drDocument.Item("RC_VAT") = DBNull.Value
                    End If

                    If mstrVATFromTotals <> "" Then
                        drDocument.Item("VAT_FROM_TOTALS") = mstrVATFromTotals
                    Else
                        drDocument.Item("VAT_FROM_TOTALS") = DBNull.Value
                    End If

                    ' CONTACT_ID is written even when mintContactID is 0; zero is not turned into
                    ' NULL here, as it is for ExtRecID or requisitioner.
                    drDocument.Item("CONTACT_ID") = mintContactID

                    If mstrOriginatingProgram <> "" Then
                        drDocument.Item("ORIGINATING_PROGRAM") = mstrOriginatingProgram
                    Else
                        drDocument.Item("ORIGINATING_PROGRAM") = DBNull.Value
                    End If

                    If mstrOriginatingScreen <> "" Then
                        drDocument.Item("ORIGINATING_SCREEN") = mstrOriginatingScreen
                    Else
                        drDocument.Item("ORIGINATING_SCREEN") = DBNull.Value
                    End If


                Catch ex As Exception

                End Try

                Try
                    If mstrCopiedFromDocumentNo <> "" Then
                        drDocument.Item("COPIED_FROM_DOCUMENT_NO") = mstrCopiedFromDocumentNo
                    Else
                        drDocument.Item("COPIED_FROM_DOCUMENT_NO") = DBNull.Value
                    End If

                    If mstrManualLineNumbering <> "" Then
                        drDocument.Item("MANUAL_LINE_NUMBERING") = mstrManualLineNumbering
                    Else
                        drDocument.Item("MANUAL_LINE_NUMBERING") = DBNull.Value
                    End If

                    If mdtReadydate <> #12:00:00 AM# Then
                        drDocument.Item("READY_DATE") = mdtReadydate
                    Else
                        drDocument.Item("READY_DATE") = DBNull.Value
                    End If

                Catch ex As Exception

                End Try

                Try
                    ' A forced VAT total of exactly 0.0 counts as unset and is stored as NULL. Any
                    ' other value, negatives included, is written.
                    If mdblVATForcedTotal <> 0.0 Then
                        drDocument.Item("VAT_FORCED_TOTAL") = mdblVATForcedTotal
                    Else
                        drDocument.Item("VAT_FORCED_TOTAL") = DBNull.Value
                    End If

                Catch ex As Exception

                End Try

                Try
                    ' REPEATING_DOCUMENT char(1)
                    If mstrRepeatingDocument <> "" Then
                        drDocument.Item("repeating_document") = mstrRepeatingDocument
                    Else
                        drDocument.Item("repeating_document") = DBNull.Value
                    End If

                Catch ex As Exception

                End Try

                Try
                    If mstrMeterDocument <> "" Then
                        drDocument.Item("meter_document") = mstrMeterDocument
                    Else
                        drDocument.Item("meter_document") = DBNull.Value
                    End If

                Catch ex As Exception

                End Try

                Try
                    If mstrCollectionOrder <> "" Then
                        drDocument.Item("collection_order") = mstrCollectionOrder
                    Else
                        drDocument.Item("collection_order") = DBNull.Value
                    End If

                    ' Specify if this document originated from file and is to be printed
                    ' by the invoice import program.
                    If mstrElectronicDocument <> "" Then
                        drDocument.Item("electronic_document") = mstrElectronicDocument
                    Else
                        drDocument.Item("electronic_document") = DBNull.Value
                    End If

                    ' An external system tag co's when printing documents.
                    ' If a document not printed from file (electronic_document="N") then
                    '  use the original company tag.
                    ' If a document from an electronic document (electronic_document="Y") then
                    '  use the external system tag here instead.
                    ' 15/09/2016. External system tag applied here.
                    If mstrElectronicDocTag <> "" Then
                        drDocument.Item("electronic_doc_tag") = mstrElectronicDocTag
                    Else
                        drDocument.Item("electronic_doc_tag") = DBNull.Value
                    End If
                Catch ex As Exception

                End Try

                Try
                    If mstrCollectionReference <> "" Then
                        drDocument.Item("collection_reference") = mstrCollectionReference
                    Else
                        drDocument.Item("collection_reference") = DBNull.Value
                    End If

                    If mstreStatusImport <> "" Then
                        drDocument.Item("eStatus_Import") = mstreStatusImport
                    Else
                        drDocument.Item("eStatus_Import") = DBNull.Value
                    End If

                    If mstreStatusReview <> "" Then
                        drDocument.Item("eStatus_Review") = mstreStatusReview
                    Else
                        drDocument.Item("eStatus_Review") = DBNull.Value
                    End If

                    If mstrParentOrderNo <> "" Then
                        drDocument.Item("parent_order_no") = mstrParentOrderNo
                    Else
                        drDocument.Item("parent_order_no") = DBNull.Value
                    End If

                    If mstrImportedFromFilename <> "" Then
                        drDocument.Item("imported_from_filename") = mstrImportedFromFilename
                    Else
                        drDocument.Item("imported_from_filename") = DBNull.Value
                    End If

                Catch ex As Exception
                    ' Do nothing
                End Try

                ' 04/02/2010
                ' Insert contact detail value.

                Try
                    If mstrContactDetails <> "" Then
                        drDocument.Item("CONTACT_DETAILS") = mstrContactDetails
                    Else
                        drDocument.Item("CONTACT_DETAILS") = DBNull.Value
                    End If

                Catch ex As Exception
                    ' Do nothing
                End Try

                ' 30/08/2012
                ' Insert event_account
                Try
                    If mstrEventAccount <> "" Then
                        drDocument.Item("EVENT_ACCOUNT") = mstrEventAccount
                    Else
                        drDocument.Item("EVENT_ACCOUNT") = DBNull.Value
                    End If

                Catch ex As Exception
                    ' Do nothing
                End Try

                ' 08/10/2013
                ' Convert to use the Ext Rec ID.
                Try
                    ' ExtRecID treats 0 as unset and stores NULL for it.
                    If mintExtRecID <> 0 Then
                        drDocument.Item("ExtRecID") = mintExtRecID
                    Else
                        drDocument.Item("ExtRecID") = DBNull.Value
                    End If

                Catch ex As Exception
                    ' Do nothing
                End Try

                ' 05/10/2015
                ' Need to set these values here as the .Update function upticks the doc no in the system:- import demons are multi-threading.
                If mstrAccountingDocNum <> "" Then
                    ' We have a document already existing in Sage.
                    drDocument.Item("accounting_doc_num") = mstrAccountingDocNum
                    ' accounting_doc_num is written only when the object holds one. posted_date is
                    ' written only alongside it, and only when set, so with no accounting number
                    ' neither column is touched.
                    If mdtPostedDate <> #12:00:00 AM# Then
                        ' Actual date from the text file.
                        drDocument.Item("posted_date") = mdtPostedDate
                    End If
                End If

                'In order to avoid posting to ledger or account status for a stock module document,
                'the MATCHED column is initialised to a row value of N.
                Select Case mstrDocType
                    ' GR, SR, DS, CR, IS, RE and PK set matched to "N" and leave the net values
                    ' alone. SO, PO, RQ, RS, QT and SK zero both net values without touching
                    ' matched. ST, TF and WO touch none of the three, and every other type sets
                    ' all three.
                    Case "GR", "SR", "DS", "CR", "IS", "RE", "PK"
                        ' Not for Stock or Account Status module documents
                        drDocument.Item("matched") = "N"

                    Case "SO", "PO", "RQ", "RS", "QT", "SK"
                        ' Setting these to 0 avoids a hash mismatch as the document net value will eventually be stamped at authorise time.
                        drDocument.Item("home_net_value") = 0
                        drDocument.Item("document_net_value") = 0

                    Case "ST", "TF", "WO"
                        'Do Nothing

                    Case Else
                        drDocument.Item("matched") = "N"
                        drDocument.Item("home_net_value") = 0
                        drDocument.Item("document_net_value") = 0
                End Select

                ' fifopricescalculated and objects are reset on every save, forced updates
                ' included.
                drDocument.Item("fifopricescalculated") = 0
                drDocument.Item("objects") = "N"

                ' A forced update never changes status. It changes invoice_status only when
                ' mstrUseSeafoodDocumentNo is set, copying mstrSeafoodInvoiceStatus. A new row
                ' always gets a status and, depending on type, an invoice_status.
                If mblnForceUpdateNotNew Then
                    ' If we have a seafood doc then update the seafood invoice status only. Not the status.

                    ' 27/07/2004
                    ' 09/05/2014
                    If mstrUseSeafoodDocumentNo <> "" Then
                        drDocument.Item("invoice_status") = mstrSeafoodInvoiceStatus
                    End If
                Else
                    ' mblnQuicksave gives "QS" for any type. Without it, PO and SO start as "UO"
                    ' and every other type as "UA".
                    If mstrDocType = "PO" Or mstrDocType = "SO" Then
                        If mblnQuicksave = True Then
                            drDocument.Item("status") = "QS" 'cQuickSaved
                        Else
                            drDocument.Item("status") = "UO" 'cUnauthorisedOrder
                        End If
                    Else
                        If mblnQuicksave = True Then
                            ' If this document is being inserted in quick save mode then override the status to a code of QS.
                            drDocument.Item("status") = "QS" 'cQuickSaved
                        Else
                            drDocument.Item("status") = "UA" 'cUnauthorised
                        End If
                    End If

                    ' "UI" goes to GR, SR, DS, CR, PO, SO, RS, QT and any RQ not flagged unpriced;
                    ' an unpriced RQ leaves invoice_status DBNull in the new row. SI copies
                    ' mstrSeafoodInvoiceStatus only when mstrUseSeafoodDocumentNo is set. IS, RE
                    ' and all other types get NULL.
                    Select Case mstrDocType
                        Case "GR", "SR", "DS", "CR"
                            drDocument.Item("invoice_status") = "UI" 'cUninvoiced
                        Case "IS", "RE"
                            drDocument.Item("invoice_status") = DBNull.Value
                        Case "PO", "SO", "RS"
                            drDocument.Item("invoice_status") = "UI" 'cUninvoiced
                        Case "QT"
                            drDocument.Item("invoice_status") = "UI" 'cUninvoiced
                        Case "RQ"
                            If mblnUnpricedRQ = False Then
                                drDocument.Item("invoice_status") = "UI" 'cUninvoiced
                            End If

                        ' Sales Invoice
                        Case "SI"
                            If mstrUseSeafoodDocumentNo <> "" Then
                                drDocument.Item("invoice_status") = mstrSeafoodInvoiceStatus
                            Else
                                drDocument.Item("invoice_status") = DBNull.Value
                            End If

                        Case Else
                            drDocument.Item("invoice_status") = DBNull.Value

                    End Select
                End If

                If mshtCopiesPrinted > 0 Then
                    drDocument.Item("COPIES_PRINTED") = mshtCopiesPrinted
                End If

                ' requisitions and requisitioner treat empty text and 0 as unset, and both are
                ' stored as NULL.
                If mstrRequisitions <> "" Then
                    drDocument.Item("requisitions") = mstrRequisitions
                Else
                    drDocument.Item("requisitions") = DBNull.Value
                End If

                If mintRequisitioner <> 0 Then
                    drDocument.Item("requisitioner") = mintRequisitioner
                Else
                    drDocument.Item("requisitioner") = DBNull.Value
                End If

                ' 24/01/2007
                If mstrSublocation = "none" Then
                    ' The text "none" is normalised to empty on the object itself. After this call
                    ' mstrSublocation therefore reads empty, and no stock_sublocation is written
                    ' for it below.
                    mstrSublocation = ""
                End If

                ' Set the Default Stock Locations from the Prototype's Default Stock Location3/Sub Location.
                Select Case mstrDocType
                    ' Stock location columns depend on type. A PO gets stock_location only when
                    ' titled exactly "Stock Replenishment" and a location is set. GR, SR, DS and
                    ' CR always write mstrLocation, even when it is empty.
                    Case "PO"
                        If mstrDocTitle = "Stock Replenishment" Then
                            If mstrLocation <> "" Then
                                drDocument.Item("stock_location") = mstrLocation
                            End If
                        End If

                    Case "GR", "SR", "DS", "CR"

                        drDocument.Item("stock_location") = mstrLocation
                        If mstrSublocation <> "" Then
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If

                    Case "IS", "RE"

                        drDocument.Item("stock_location") = mstrLocation

                        If mstrSublocation <> "" Then
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If

                        ' IS, RE, SQ, II and IR take stock_items_module from the prototype,
                        ' falling back to "ST" when the prototype holds NULL.
                        If drPrototypes.IsNull("stock_items_module") Then
                            drDocument.Item("stock_items_module") = "ST"
                        Else
                            drDocument.Item("stock_items_module") = drPrototypes.Item("stock_items_module")
                        End If

                    Case "SQ"

                        'does this not cause a duplicate entry when trying to insert a new or update an existing stock record?
                        'the stock record gets fetched again before posting to the stock table.
                        If mstrSublocation <> "" Then
                            ' SQ writes the location only together with a sublocation; with no
                            ' sublocation neither column is set.
                            drDocument.Item("stock_location") = mstrLocation
                            ' 24/01/2007
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If

                        If drPrototypes.IsNull("stock_items_module") Then
                            drDocument.Item("stock_items_module") = "ST"
                        Else
                            drDocument.Item("stock_items_module") = drPrototypes.Item("stock_items_module")
                        End If

                    Case "II"
                        drDocument.Item("stock_location") = mstrLocation

                        If mstrSublocation <> "" Then
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If

                        If drPrototypes.IsNull("stock_items_module") Then
                            drDocument.Item("stock_items_module") = "ST"
                        Else
                            drDocument.Item("stock_items_module") = drPrototypes.Item("stock_items_module")
                        End If

                        ' II and IR copy mstrIssueToDepartment as given, whether empty or not.
                        drDocument.Item("issue_to_dept") = mstrIssueToDepartment
                        ' Stores the issues department if not a nil department from line level.

                    Case "IR"
                        drDocument.Item("stock_location") = mstrLocation
                        If mstrSublocation <> "" Then
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If
                        If drPrototypes.IsNull("stock_items_module") Then
                            drDocument.Item("stock_items_module") = "ST"
                        Else
                            drDocument.Item("stock_items_module") = drPrototypes.Item("stock_items_module")
                        End If

                        drDocument.Item("issue_to_dept") = mstrIssueToDepartment

                    ' ST always writes the location and writes stocktake_item_id only when set. TF
                    ' also records the from-location and from-sublocation as they stand, even when
                    ' empty.
                    Case "ST"
                        drDocument.Item("stock_location") = mstrLocation
                        If mstrStocktakeItemID <> "" Then
                            drDocument.Item("stocktake_item_id") = mstrStocktakeItemID
                        End If

                    Case "TF"

                        drDocument.Item("stock_location") = mstrLocation
                        If mstrSublocation <> "" Then
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If

                        drDocument.Item("transf_from_loc") = mstrFromLocation
                        drDocument.Item("transf_from_subloc") = mstrFromSublocation

                    ' WO and RS write location and sublocation only when set, and WO also writes
                    ' manuf_dept when set. Types not listed store no location at all.
                    Case "WO"

                        If mstrLocation <> "" Then
                            drDocument.Item("stock_location") = mstrLocation
                        End If
                        If mstrSublocation <> "" Then
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If
                        If mstrManufDepartment <> "" Then
                            drDocument.Item("manuf_dept") = mstrManufDepartment
                        End If

                    Case "RS"
                        ' 11/01/2007.
                        If mstrLocation <> "" Then
                            drDocument.Item("stock_location") = mstrLocation
                        End If
                        If mstrSublocation <> "" Then
                            drDocument.Item("stock_sublocation") = mstrSublocation
                        End If

                    Case Else
                        ' Do nothing
                End Select

                ' SI & PI no longer updated here as they are updated within the PostLedger function where the stock issue process 'is floored'.
                ' See CalcCostFromOrder function.

                ' ...always the house currency code for stock module documents.
                If mstrHomeCurrencyCode = "" Then
                    ' An empty home currency is filled from mdl.HomeCurrency on the object itself,
                    ' so the field stays set after this call.
                    mstrHomeCurrencyCode = mdl.HomeCurrency
                End If

                ' ST documents get home_currency here, whatever the module. When the block below
                ' also runs for them, it writes the same value again.
                If mstrDocType = "ST" Then
                    drDocument.Item("home_currency") = mstrHomeCurrencyCode
                End If

                ' This block runs for every module except ST, and within the ST module only for
                ' IS, RE and SQ. For example, an ST-module TF document skips the currencies,
                ' ledger, account and all address and trader columns.
                If mstrModule <> "ST" Or (mstrDocType = "IS" Or mstrDocType = "RE" Or mstrDocType = "SQ") Then
                    ' An unpriced requisition skips currencies, nominal, ledger, account, due date
                    ' and exchange rates. It still gets the address reset, address IDs and trader
                    ' details below.
                    If mblnUnpricedRQ = False Then
                        ' Sage bank changes. Instead of a header currency build entries in the currency columns.
                        drDocument.Item("home_currency") = mstrHomeCurrencyCode
                        drDocument.Item("document_currency") = mstrDocCurrencyCode

                        drDocument.Item("account_currency") = mstrAccCurrencyCode

                        drDocument.Item("nominal") = mstrNominal
                        drDocument.Item("ledger") = mstrLedger

                        drDocument.Item("account") = mstrAccount
                        drDocument.Item("account_title") = mstrAccountTitle

                        ' 10/03/2008
                        If mblnManualDocument Then
                            ' Manual document.
                            Select Case mstrDocType
                                ' Manual documents write nominal_mask only for RQ, for SO, and for
                                ' a PO not titled "Stock Replenishment". Imported documents always
                                ' write it. In every case it takes the same value as nominal.
                                Case "RQ"
                                    ' Apply nominal to Unpriced Requisition only.
                                    drDocument.Item("nominal_mask") = mstrNominal

                                Case "PO"
                                    If Not (mstrDocTitle = "Stock Replenishment") Then
                                        drDocument.Item("nominal_mask") = mstrNominal
                                    End If

                                Case "SO"
                                    drDocument.Item("nominal_mask") = mstrNominal

                                Case Else
                                    ' Do nothing
                            End Select
                        Else
                            ' Imported Document.
                            drDocument.Item("nominal_mask") = mstrNominal

                        End If

                        ' 28/01/2014
                        ' Reset the item schedules field. This allows amendments to be made and suppliers then notified by email.
                        drDocument.Item("item_schedules") = "N"

                        ' Insert the VAT Code from Import file for Invoices and Credit Notes against Seafood Orders
                        If mstrOverrideVatCode <> "" Then
                            ' override_vat_code is written only when set, so an empty value keeps
                            ' the stored code on a forced update.
                            drDocument.Item("override_vat_code") = mstrOverrideVatCode
                        End If
                        ' Posting documents work out a due date below. Other documents touch
                        ' due_date only when mstrUseSeafoodDocumentNo is set.
                        If mblnPostingDoc Then
                            ' An explicit due date wins. Otherwise the due date is the document
                            ' date plus mintDueDateDays; for example, 30 gives the document date
                            ' plus 30 days. A negative day count leaves the due date unset.
                            If mdtDueDate <> #12:00:00 AM# Then
                                dtDueDate = mdtDueDate

                            Else
                                ' 30/10/2014
                                If mintDueDateDays < 0 Then
                                    ' Do not populate the due date as invoice date just unknown
                                Else
                                    ' For example, an mintDueDateDays of 14 adds 14 calendar days
                                    ' to mdtDocDate. A value of 0 gives the document date itself,
                                    ' which is not the unset value, so it is written.
                                    dtDueDate = DateAdd(DateInterval.Day, mintDueDateDays, mdtDocDate)
                                End If
                            End If

                            ' 30/10/2014
                            ' Update the due date only if a date has been worked out. Otherwise the due date is spuriously blanked out.
                            If dtDueDate <> #12:00:00 AM# Then
                                ' Testing against the unset Date also keeps the default date from
                                ' being written when the day count is negative and no explicit
                                ' date exists.
                                drDocument.Item("due_date") = dtDueDate
                            End If


                        Else
                            ' Blank due date for unprinted seafood orders.

                            ' Don't blank out for SI or PI against orders
                            ' 24/03/2004

                            If mstrUseSeafoodDocumentNo <> "" Then
                                ' Here an unset mdtDueDate is written as NULL, clearing any stored
                                ' due date, whereas the posting path leaves the column alone in
                                ' that case.
                                If mdtDueDate = #12:00:00 AM# Then
                                    drDocument.Item("due_date") = DBNull.Value
                                Else
                                    drDocument.Item("due_date") = mdtDueDate
                                End If
                            End If
                        End If

                        ' 11/6/2004. Reference payment terms code has been moved from clsDocument to in clsDocumentDetails.

                        ' 26/09/2005
                        Select Case mstrDocType
                            Case "RQ"

                                ' AutoQuote
                                drDocument.Item("trade_discount") = mdblTradeDiscount

                            Case Else
                                ' Both branches store mdblTradeDiscount unchanged, so RQ behaves
                                ' like every other type.
                                drDocument.Item("trade_discount") = mdblTradeDiscount

                        End Select

                        Select Case mstrDocType
                            ' GR, SR, DS, CR, IS and RE record only document_exch_rate, and only
                            ' with mblnCurrencyOnGoods set. All other types record the nominal
                            ' currency, header_vat "Y" and all three exchange rates.
                            Case "GR", "SR", "DS", "CR", "IS", "RE"
                                If mblnCurrencyOnGoods Then
                                    drDocument.Item("document_exch_rate") = mdblDocExchangeRate
                                End If

                            Case Else
                                drDocument.Item("nominal_currency") = mstrNomCurrencyCode
                                drDocument.Item("header_vat") = "Y"
                                drDocument.Item("document_exch_rate") = mdblDocExchangeRate
                                drDocument.Item("account_exch_rate") = mdblAccExchangeRate
                                drDocument.Item("nominal_exch_rate") = mdblNomExchangeRate
                        End Select
                    End If

                    ' RECORD TRADER DETAILS                      [Also applies to 'ST;IS' and 'ST;RE']

                    ' Address ID
                    ' If addresses were not imported then always make sure all parts of address are nulled.
                    ' This is called in case the import file is called again with a new set of addresses.
                    drDocument.Item("address_id") = DBNull.Value
                    drDocument.Item("dely_address_id") = DBNull.Value
                    drDocument.Item("inv_address_id") = DBNull.Value

                    drDocument.Item("address_name") = DBNull.Value
                    drDocument.Item("address1") = DBNull.Value
                    drDocument.Item("address2") = DBNull.Value
                    drDocument.Item("address3") = DBNull.Value
                    drDocument.Item("post_town") = DBNull.Value
                    drDocument.Item("post_code") = DBNull.Value
                    drDocument.Item("county") = DBNull.Value
                    drDocument.Item("country") = DBNull.Value

                    drDocument.Item("dely_address_name") = DBNull.Value
                    drDocument.Item("dely_address1") = DBNull.Value
                    drDocument.Item("dely_address2") = DBNull.Value
                    drDocument.Item("dely_address3") = DBNull.Value
                    drDocument.Item("dely_post_town") = DBNull.Value
                    drDocument.Item("dely_post_code") = DBNull.Value
                    drDocument.Item("dely_county") = DBNull.Value
                    drDocument.Item("dely_country") = DBNull.Value

                    drDocument.Item("inv_address_name") = DBNull.Value
                    drDocument.Item("inv_address1") = DBNull.Value
                    drDocument.Item("inv_address2") = DBNull.Value
                    drDocument.Item("inv_address3") = DBNull.Value
                    drDocument.Item("inv_post_town") = DBNull.Value
                    drDocument.Item("inv_post_code") = DBNull.Value
                    drDocument.Item("inv_county") = DBNull.Value
                    drDocument.Item("inv_country") = DBNull.Value

                    ' Only positive IDs are written over the NULLs set just above. An ID of 0
                    ' therefore leaves the column NULL and, on a forced update, drops the stored
                    ' address link.
                    If mintAccAddressID > 0 Then
                        drDocument.Item("address_id") = mintAccAddressID
                    End If
                    If mintDelAddressID > 0 Then
                        drDocument.Item("dely_address_id") = mintDelAddressID
                    End If
                    If mintInvAddressID > 0 Then
                        drDocument.Item("inv_address_id") = mintInvAddressID
                    End If

                    If mblnUnpricedRQ = False Then
                        ' The account address is applied part by part, and only non-empty parts
                        ' replace the NULLs. An unpriced RQ or a Nothing mpaDocAddress leaves
                        ' every part NULL.
                        If Not mpaDocAddress Is Nothing Then
                            If Len(mpaDocAddress.AddressName) > 0 Then
                                drDocument.Item("address_name") = mpaDocAddress.AddressName
                            End If
                            If Len(mpaDocAddress.Address1) > 0 Then
                                drDocument.Item("address1") = mpaDocAddress.Address1
                            End If
                            If Len(mpaDocAddress.Address2) > 0 Then
                                drDocument.Item("address2") = mpaDocAddress.Address2
                            End If
                            If Len(mpaDocAddress.Address3) > 0 Then
                                drDocument.Item("address3") = mpaDocAddress.Address3
                            End If
                            If Len(mpaDocAddress.PostTown) > 0 Then
                                drDocument.Item("post_town") = mpaDocAddress.PostTown
                            End If
                            If Len(mpaDocAddress.Postcode) > 0 Then
                                drDocument.Item("post_code") = mpaDocAddress.Postcode
                            End If
                            If Len(mpaDocAddress.County) > 0 Then
                                drDocument.Item("county") = mpaDocAddress.County
                            End If
                            If Len(mpaDocAddress.Country) > 0 Then
                                drDocument.Item("country") = mpaDocAddress.Country
                            End If
                        End If
                    End If

                    ' IS and RE keep the delivery and invoice address parts NULL and leave the
                    ' delivery terms, transport, transaction type and country columns untouched.
                    If mstrDocType <> "IS" And mstrDocType <> "RE" Then
                        If Not mpaDelyAddress Is Nothing Then

                            If Len(mpaDelyAddress.AddressName) > 0 Then
                                drDocument.Item("dely_address_name") = mpaDelyAddress.AddressName
                            End If
                            If Len(mpaDelyAddress.Address1) > 0 Then
                                drDocument.Item("dely_address1") = mpaDelyAddress.Address1
                            End If
                            If Len(mpaDelyAddress.Address2) > 0 Then
                                drDocument.Item("dely_address2") = mpaDelyAddress.Address2
                            End If
                            If Len(mpaDelyAddress.Address3) > 0 Then
                                drDocument.Item("dely_address3") = mpaDelyAddress.Address3
                            End If
                            If Len(mpaDelyAddress.PostTown) > 0 Then
                                drDocument.Item("dely_post_town") = mpaDelyAddress.PostTown
                            End If
                            If Len(mpaDelyAddress.Postcode) > 0 Then
                                drDocument.Item("dely_post_code") = mpaDelyAddress.Postcode
                            End If
                            If Len(mpaDelyAddress.County) > 0 Then
                                drDocument.Item("dely_county") = mpaDelyAddress.County
                            End If
                            If Len(mpaDelyAddress.Country) > 0 Then
                                drDocument.Item("dely_country") = mpaDelyAddress.Country
                            End If

                        End If

                        If Not mpaInvAddress Is Nothing Then

                            If Len(mpaInvAddress.AddressName) > 0 Then
                                drDocument.Item("inv_address_name") = mpaInvAddress.AddressName
                            End If
                            If Len(mpaInvAddress.Address1) > 0 Then
                                drDocument.Item("inv_address1") = mpaInvAddress.Address1
                            End If
                            If Len(mpaInvAddress.Address2) > 0 Then
                                drDocument.Item("inv_address2") = mpaInvAddress.Address2
                            End If
                            If Len(mpaInvAddress.Address3) > 0 Then
                                drDocument.Item("inv_address3") = mpaInvAddress.Address3
                            End If
                            If Len(mpaInvAddress.PostTown) > 0 Then
                                drDocument.Item("inv_post_town") = mpaInvAddress.PostTown
                            End If
                            If Len(mpaInvAddress.Postcode) > 0 Then
                                drDocument.Item("inv_post_code") = mpaInvAddress.Postcode
                            End If
                            If Len(mpaInvAddress.County) > 0 Then
                                drDocument.Item("inv_county") = mpaInvAddress.County
                            End If
                            If Len(mpaInvAddress.Country) > 0 Then
                                drDocument.Item("inv_country") = mpaInvAddress.Country
                            End If
                        End If

                        'International Bolt-on
                        If mintTerms > 0 Then
                            ' Terms, transport, origin and destination are written only when above
                            ' 0; 0 or less is stored as NULL.
                            drDocument.Item("DELIVERY_TERMS") = mintTerms
                        Else
                            drDocument.Item("DELIVERY_TERMS") = DBNull.Value
                        End If
                        If mintTransport > 0 Then
                            drDocument.Item("TRANSPORT") = mintTransport
                        Else
                            drDocument.Item("TRANSPORT") = DBNull.Value
                        End If
                        ' Transaction type treats "XX" like empty text and stores NULL for it.
                        If mstrTransactionType <> "" AndAlso mstrTransactionType <> "XX" Then
                            drDocument.Item("TRANSACTION_TYPE") = mstrTransactionType
                        Else
                            drDocument.Item("TRANSACTION_TYPE") = DBNull.Value
                        End If
                        If mintCountryOfOrigin > 0 Then
                            drDocument.Item("COUNTRY_OF_ORIGIN") = mintCountryOfOrigin
                        Else
                            drDocument.Item("COUNTRY_OF_ORIGIN") = DBNull.Value
                        End If
                        If mintCountryOfDestination > 0 Then
                            drDocument.Item("EU_COUNTRY") = mintCountryOfDestination
                        Else
                            drDocument.Item("EU_COUNTRY") = DBNull.Value
                        End If
                    End If

                End If

                ' INSERT Document Table Row. 

                If blnNewDocument Then
                    ' Update an existing doc no.
                    iUpdated = daDocumentInsert.Update(datDocumentInsert, "Documents")
                Else
                    ' A fixed number recorded in mstrUseSeafoodDocumentNo is saved straight away,
                    ' like a number supplied on entry, without calling SetNextDocumentNumber.
                    If mstrUseSeafoodDocumentNo <> "" Then
                        ' 27/07/2004
                        ' Update an existing seafood doc no.
                        iUpdated = daDocumentInsert.Update(datDocumentInsert, "Documents")

                    Else
                        ' Insert a new doc no.
                        ' 31/10/2007
                        If iNextDocNo = 0 Then
                            ' On the auto-numbering path an iNextDocNo of 0 fails with 1120, but
                            ' only while the return code is still 1000.
                            If mintReturnCode = 1000 Then
                                mstrImportStatus = "Failed"
                                mintReturnCode = 1120 '1120 = Unable to obtain next Doc No
                                GoTo Insert_Exit
                            End If
                        End If

                        ' Auto-numbered documents record iNextDocNo as the system last number
                        ' before the row is written. When SetNextDocumentNumber returns False, the
                        ' row is not saved, the result is 1490 and the save stops.
                        If SetNextDocumentNumber(mstrDocLabel, iNextDocNo) Then
                            ' Update sends the single row's INSERT, or its UPDATE on a forced
                            ' update. An exception from it ends in the Catch with 1290, after
                            ' SetNextDocumentNumber has already recorded the number.
                            iUpdated = daDocumentInsert.Update(datDocumentInsert, "Documents")
                        Else
                            mstrImportStatus = "Failed"
                            mintReturnCode = 1490 'Document no already existing.
                            GoTo Insert_Exit
                        End If
                    End If
                End If

                ' These lines clear local references only; End Using disposes the connection
                ' itself.
                daPrototype = Nothing
                datPrototype = Nothing
                daDocumentInsert = Nothing
                datDocumentInsert = Nothing

            End Using

            cnCHData.Close()

            ' 20/02/2009
            ' Don't load xref info when a manually created document.
            If mblnManualDocument = False Then
                Select Case mstrDocType
                    ' SI, PI, SC and PC link to the parent through SetDocumentXref with
                    ' strMultiSource. The listed delivery codes pass True as the second argument
                    ' and no multisource text. Other types, and all manual documents, write no
                    ' cross-reference.
                    Case "SI", "PI", "SC", "PC"
                        ' Set multisource entry.
                        If Not clsDocumentXref.SetDocumentXref(mdl, False, mcParentDoc, mstrDocType, _
                                                                 mstrDocumentNo, mdtDocDate, strMultiSource) Then
                            ' By this point the document row has already been saved. A failure
                            ' here sets 4030, and the auto-authorise step below is skipped.
                            mstrImportStatus = "Failed"
                            mintReturnCode = 4030 '4030 = Unable to load document XREF table
                        End If

                    Case "DS", "GR", "DR", "SR"
                        If Not clsDocumentXref.SetDocumentXref(mdl, True, mcParentDoc, mstrDocType, _
                                                                 mstrDocumentNo, mdtDocDate, "") Then
                            mstrImportStatus = "Failed"
                            mintReturnCode = 4030 '4030 = Unable to load document XREF table
                        End If

                    Case Else
                        ' Any other.


                End Select
            End If

            ' 30/08/2012
            ' Expansion
            ' Auto Authorise option.
            ' Runs only when the save and the cross-reference left the return code at 1000.
            If mblnInsertAsAuthorised = True And mintReturnCode = 1000 Then
                ' The date argument is the unset Date value. blnRetail and blnMultiSource come
                ' from the caller, and False is passed for the other two flags.
                AuthoriseDocument(False, #12:00:00 AM#, blnRetail, False, blnMultiSource)
            End If

' Validation failures jump here with their code already set, and a successful run falls through.
' In both cases only local references are cleared before the Finally closes the connection.
Insert_Exit:
            daPrototype = Nothing
            datPrototype = Nothing
            daDocumentInsert = Nothing
            datDocumentInsert = Nothing

        Catch Excp As Exception
            ' Any exception in the Try replaces whatever code was set with 1290 and keeps the
            ' message prefixed with the method name. This covers the Rows(0) reads for the
            ' prototype and for a forced update, and the adapter calls.
            mstrImportStatus = "Failed"
            mintReturnCode = 1290 '1290 = Unexpected Error in clsDocument.Insert module
            mstrErrorMessage = "(clsDocument.Insert) " & Excp.Message
            If mdl.TestMode Then
                ' In test mode the message is also shown in a dialog, which blocks until it is
                ' dismissed.
                MessageBox.Show(mstrErrorMessage)
            End If
        Finally
            ' Close runs on every path out of the Try, including the GoTo exits and runs where End
            ' Using has already disposed the connection.
            cnCHData.Close()
        End Try

        cnCHData = Nothing

    End Sub

End Class
