' Loads a sales quotation's header and its line items from SQL Server into this class's member
' fields, and supplies the lookups the class needs: next revision number, document number range
' update, VAT account and accounting year/period. LoadFromDatabase has to run before
' LoadItemsFromDatabase, because the item query filters on mstrCompany and mstrQuotationNo, which
' the header load fills from the row it finds. The two loaders connect through mstrConnection,
' while the private lookups connect through mdl.ConnectString, and each opens and closes its own
' connection. Failures are reported either in a MessageBox or through mstrImportStatus and
' mintReturnCode, and each method then returns its default of False, 0 or an empty string.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsQuotation

    ''' <summary>
    ''' Runs two steps in a fixed order, ReplaceMasks then SetDocumentAsAuthorised, and stops at the
    ''' first one that fails. Each failure sets mstrImportStatus to "Failed" and its own
    ''' mintReturnCode (4050 for the mask step, 4040 for authorisation), so a caller can tell which
    ''' step stopped the authorisation.
    ''' </summary>
    Public Function AuthoriseDocument(Optional ByVal blnRetail As Boolean = False) As Boolean

        ' This method authorises a Sales Quotation.

        ' The default is to return FALSE.
        Dim blnOK As Boolean = False
        ' Passed to SetDocumentAsAuthorised as "N" and never changed before that call.
        Dim strCanChangeAddresses As String = "N"
        Dim decDiscountMarkup As Decimal

        ' Replace any masks the doc's items may have
        If Not ReplaceMasks() Then
            mstrImportStatus = "Failed"
            mintReturnCode = 4050
            Return False
        End If

        If Not SetDocumentAsAuthorised(strCanChangeAddresses) Then
            mstrImportStatus = "Failed"
            mintReturnCode = 4040
            ' Leaves with blnOK still at its initial False, so this path returns False just like
            ' the early Return above.
            Exit Function
        Else
            ' Set return value to TRUE
            blnOK = True
        End If

        ' Return
        Return blnOK

TidyUpAndExit:
    End Function

    ''' <summary>
    ''' Finds at most one M_QUOTATIONS row and copies its columns into the header fields, the three
    ''' address objects and the lookup names. blnUseID takes precedence over blnUseRef1: the ID
    ''' search uses mintQuotationId alone, while the other two searches also filter on
    ''' mintRevisionNo. Returns True only when exactly one row is found and every field is copied
    ''' without an exception.
    ''' </summary>
    Public Function LoadFromDatabase(ByVal intDreamVer As Integer, _
                            Optional ByVal blnUseID As Boolean = False, _
                            Optional ByVal blnUseRef1 As Boolean = False, _
                            Optional ByVal strDocumentType As String = "") As Boolean

        ' This method retrieves the supplied document's details from the database.
        ' If it loads ok then Return TRUE, else return FALSE.

        ' Initialise function's return value
        Dim blnOK As Boolean = False

        ' Set up the SQL to retrieve the invoice's main details
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim decExchangeRate As Decimal
        Dim decExchangeDivideBy As Decimal
        Dim paAddress As clsAddress

        ' Set up the connection to the database
        Dim cnT As SqlConnection = New SqlConnection
        ' The connection is opened before the Try, so a failure to open goes to the caller rather
        ' than to the MessageBox in the Catch.
        cnT.ConnectionString = mstrConnection
        cnT.Open()
        Try

            strSQL = "SELECT D.*,"
            strSQL = strSQL & " (SELECT DESCRIPTION FROM PCSDBA.M_QUOTE_STATUS S WHERE S.STATUS = D.STATUS) AS STATUS_NAME," & vbNewLine

            ' intDreamVer picks where the currency title comes from: any positive value reads
            ' SQSDBA.M_CURRENCY, and zero or a negative value reads DSDBA.CURRENCY.
            If intDreamVer > 0 Then
                strSQL = strSQL & " (SELECT TITLE FROM SQSDBA.M_CURRENCY S WHERE S.CURRENCY = D.DOCUMENT_CURRENCY) AS DOCUMENT_CURRENCY_NAME" & vbNewLine

            Else
                strSQL = strSQL & " (SELECT TITLE FROM DSDBA.CURRENCY S WHERE S.CURRENCY = D.DOCUMENT_CURRENCY) AS DOCUMENT_CURRENCY_NAME" & vbNewLine
            End If

            strSQL = strSQL & " FROM PCSDBA.M_QUOTATIONS D" & vbNewLine
            If blnUseID Then
                ' The ID lookup is the only one with no REVISION_NO condition, so it matches
                ' whichever revision holds that QUOTATION_ID.
                strSQL = strSQL & " WHERE D.QUOTATION_ID = " & mintQuotationId & vbNewLine
            Else
                If blnUseRef1 Then
                    strSQL = strSQL & " WHERE D.REFERENCE_1 = @Reference1" & vbNewLine
                    strSQL = strSQL & " AND D.DOCUMENT_TYPE = @DocumentType" & vbNewLine
                Else
                    strSQL = strSQL & " WHERE D.QUOTATION_NO = @QuotationNo" & vbNewLine
                End If
                ' Appended to both the REFERENCE_1 and the QUOTATION_NO conditions, so these
                ' searches load only the revision already held in mintRevisionNo.
                strSQL = strSQL & " AND REVISION_NO = " & mintRevisionNo
            End If

            ' Set up the command object
            cmd = New SqlCommand(strSQL, cnT)
            ' All three parameters are added whatever WHERE clause was built; SQL Server ignores
            ' the ones the chosen clause does not reference. A Nothing field is sent as an empty
            ' string.
            cmd.Parameters.AddWithValue("@Reference1", If(mstrReference1, ""))
            cmd.Parameters.AddWithValue("@DocumentType", If(strDocumentType, ""))
            cmd.Parameters.AddWithValue("@QuotationNo", If(mstrQuotationNo, ""))

            ' get the Order's main details
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Documents")

            ' Check that the invoice exists
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)
            Else
                dr = Nothing
                Return blnOK
            End If

            ' Populate the object's properties
            mstrCompany = dr("COMPANY")
            mstrQuotationNo = dr("QUOTATION_NO")
            mdtCreatedDate = dr("CREATED_DATE")
            mstrCreatedBy = dr("CREATED_BY")
            ' Date and user fields guarded only by an If, with no Else, keep whatever they held
            ' before this call when the column is null. Reusing the object for another quotation
            ' can therefore carry over stale values.
            If Not dr.IsNull("AUTHORISATION_DATE") Then mdtAuthorisationDate = dr("AUTHORISATION_DATE")
            If Not dr.IsNull("AUTHORISED_BY") Then mstrAuthorisedBy = dr("AUTHORISED_BY")

            If Not dr.IsNull("CANCELLATION_DATE") Then mdtCancellationDate = dr("CANCELLATION_DATE")
            If Not dr.IsNull("CANCELLED_BY") Then mstrCancelledBy = dr("CANCELLED_BY")
            If Not dr.IsNull("CONVERSION_DATE") Then mdtConversionDate = dr("CONVERSION_DATE")
            If Not dr.IsNull("CONVERTED_BY") Then mstrConvertedBy = dr("CONVERTED_BY")
            If Not dr.IsNull("LAST_MODIFIED_DATE") Then mdtLastModifiedDate = dr("LAST_MODIFIED_DATE")
            If Not dr.IsNull("LAST_MODIFIED_BY") Then mstrLastModifiedBy = dr("LAST_MODIFIED_BY")

            mstrDocumentType = dr("DOCUMENT_TYPE")
            mdtQuotationDate = dr("QUOTATION_DATE")
            mintPrototypeNo = dr("PROTOTYPE_NO")

            If Not dr.IsNull("DELIVERY_DATE") Then mdtDeliveryDate = dr("DELIVERY_DATE")

            ' Fixed to SA at the moment to avoid the old quotations implementation
            mstrModule = "SA"
            mstrDocumentTitle = dr("DOCUMENT_TITLE")

            If Not dr.IsNull("DEPARTMENT") Then
                mstrDepartment = dr("DEPARTMENT")
            Else
                mstrDepartment = ""
            End If

            If Not dr.IsNull("DIVISION") Then
                mstrDivision = dr("DIVISION")
            Else
                mstrDivision = ""
            End If

            If Not dr.IsNull("COMMENTS") Then
                mstrComments = dr("COMMENTS")
            Else
                mstrComments = ""
            End If

            If Not dr.IsNull("INTERNAL_COMMENTS") Then
                mstrInternalComments = dr("INTERNAL_COMMENTS")
            Else
                mstrInternalComments = ""
            End If

            If Not dr.IsNull("REFERENCE") Then
                mstrReference = dr("REFERENCE")
            Else
                mstrReference = ""
            End If

            If Not dr.IsNull("REFERENCE_1") Then
                mstrReference1 = dr("REFERENCE_1")
            Else
                mstrReference1 = ""
            End If
            If Not dr.IsNull("REFERENCE_2") Then
                mstrReference2 = dr("REFERENCE_2")
            Else
                mstrReference2 = ""
            End If
            If Not dr.IsNull("REFERENCE_3") Then
                mstrReference3 = dr("REFERENCE_3")
            Else
                mstrReference3 = ""
            End If
            If Not dr.IsNull("REFERENCE_4") Then
                mstrReference4 = dr("REFERENCE_4")
            Else
                mstrReference4 = ""
            End If
            If Not dr.IsNull("REFERENCE_5") Then
                mstrReference5 = dr("REFERENCE_5")
            Else
                mstrReference5 = ""
            End If
            If Not dr.IsNull("REFERENCE_6") Then
                mstrReference6 = dr("REFERENCE_6")
            Else
                mstrReference6 = ""
            End If

            If Not dr.IsNull("DELIVERY_REFERENCE") Then
                mstrDeliveryReference = dr("DELIVERY_REFERENCE")
            Else
                mstrDeliveryReference = ""
            End If

            If Not dr.IsNull("START_DATE") Then mdtStartDate = dr("START_DATE")
            If Not dr.IsNull("END_DATE") Then mdtEndDate = dr("END_DATE")

            mstrStatus = dr("STATUS")

            If Not dr.IsNull("DOCUMENT_CURRENCY") Then
                mstrDocumentCurrency = dr("DOCUMENT_CURRENCY")
            Else
                ' A null DOCUMENT_CURRENCY falls back to the home currency from
                ' GetHomeCurrencyLocal, whereas a null HOME_CURRENCY just becomes an empty string.
                mstrDocumentCurrency = GetHomeCurrencyLocal()
            End If
            If Not dr.IsNull("HOME_CURRENCY") Then
                mstrHomeCurrency = dr("HOME_CURRENCY")
            Else
                mstrHomeCurrency = ""
            End If
            If Not dr.IsNull("DOCUMENT_EXCH_RATE") Then
                mdblDocumentExchRate = dr("DOCUMENT_EXCH_RATE")
            Else
                ' A null exchange rate is taken as 1, so converting between document and home
                ' values leaves them unchanged.
                mdblDocumentExchRate = 1
            End If

            If Not dr.IsNull("LEDGER") Then
                mstrLedger = dr("LEDGER")
            Else
                mstrLedger = ""
            End If
            If Not dr.IsNull("ACCOUNT") Then
                mstrAccount = dr("ACCOUNT")
            Else
                mstrAccount = ""
            End If
            If Not dr.IsNull("ACCOUNT_TITLE") Then
                mstrAccountTitle = dr("ACCOUNT_TITLE")
            Else
                mstrAccountTitle = ""
            End If
            If Not dr.IsNull("OVERRIDE_VAT_CODE") Then
                mstrOverrideVatCode = dr("OVERRIDE_VAT_CODE")
            Else
                mstrOverrideVatCode = ""
            End If

            If Not dr.IsNull("TRADE_DISCOUNT") Then
                mdblTradeDiscount = dr("TRADE_DISCOUNT")
            Else
                mdblTradeDiscount = 0
            End If

            ' Default to zero
            mdblHomeNetValue = 0
            mdblDocumentNetValue = 0

            ' Calculate the Home Net Value and Document Net Value
            If Not dr.IsNull("HOME_NET_VALUE") Then mdblHomeNetValue = dr("HOME_NET_VALUE")
            If Not dr.IsNull("DOCUMENT_NET_VALUE") Then mdblDocumentNetValue = dr("DOCUMENT_NET_VALUE")

            ' Like the guarded dates above, these three keep their previous values when the column
            ' is null.
            If Not dr.IsNull("MIN_ORDER_VALUE") Then mdblMinOrderValue = dr("MIN_ORDER_VALUE")
            If Not dr.IsNull("CARRIAGE_VALUE") Then mdblCarriageValue = dr("CARRIAGE_VALUE")
            If Not dr.IsNull("LEAD_TIME_TEXT") Then mstrLeadTimeText = dr("LEAD_TIME_TEXT")

            ' Check if we have a document address ID
            If Not dr.IsNull("ADDRESS_ID") Then
                ' The three address IDs use 0 to mean that no address record is linked.
                mintAddressId = dr("ADDRESS_ID")
            Else
                mintAddressId = 0
            End If

            ' Check if we have a delivery address ID
            If Not dr.IsNull("DELY_ADDRESS_ID") Then
                mintDelyAddressId = dr("DELY_ADDRESS_ID")
            Else
                mintDelyAddressId = 0
            End If

            ' Check if we have an invoice address ID
            If Not dr.IsNull("INV_ADDRESS_ID") Then
                mintInvAddressId = dr("INV_ADDRESS_ID")
            Else
                mintInvAddressId = 0
            End If

            ' Instantiate a new address object and populate it
            paAddress = New clsAddress

            ' A new clsAddress is built for each of the document, delivery and invoice addresses.
            ' The member objects are replaced rather than updated, and any column that is null
            ' keeps the clsAddress default.
            If Not dr.IsNull("ADDRESS_NAME") Then paAddress.AddressName = dr("ADDRESS_NAME")
            If Not dr.IsNull("ADDRESS1") Then paAddress.Address1 = dr("ADDRESS1")
            If Not dr.IsNull("ADDRESS2") Then paAddress.Address2 = dr("ADDRESS2")
            If Not dr.IsNull("ADDRESS3") Then paAddress.Address3 = dr("ADDRESS3")
            If Not dr.IsNull("POST_TOWN") Then paAddress.PostTown = dr("POST_TOWN")
            If Not dr.IsNull("POST_CODE") Then paAddress.Postcode = dr("POST_CODE")
            If Not dr.IsNull("COUNTY") Then paAddress.County = dr("COUNTY")
            If Not dr.IsNull("COUNTRY") Then paAddress.Country = dr("COUNTRY")

            ' Set the return object
            mpaDocAddress = paAddress

            ' Instantiate a new address object and populate it
            paAddress = New clsAddress

            If Not dr.IsNull("DELY_ADDRESS_NAME") Then paAddress.AddressName = dr("DELY_ADDRESS_NAME")
            If Not dr.IsNull("DELY_ADDRESS1") Then paAddress.Address1 = dr("DELY_ADDRESS1")
            If Not dr.IsNull("DELY_ADDRESS2") Then paAddress.Address2 = dr("DELY_ADDRESS2")
            If Not dr.IsNull("DELY_ADDRESS3") Then paAddress.Address3 = dr("DELY_ADDRESS3")
            If Not dr.IsNull("DELY_POST_TOWN") Then paAddress.PostTown = dr("DELY_POST_TOWN")
            If Not dr.IsNull("DELY_POST_CODE") Then paAddress.Postcode = dr("DELY_POST_CODE")
            If Not dr.IsNull("DELY_COUNTY") Then paAddress.County = dr("DELY_COUNTY")
            If Not dr.IsNull("DELY_COUNTRY") Then paAddress.Country = dr("DELY_COUNTRY")

            ' Set the return object
            mpaDelyAddress = paAddress

            ' Instantiate a new address object and populate it
            paAddress = New clsAddress

            If Not dr.IsNull("INV_ADDRESS_NAME") Then paAddress.AddressName = dr("INV_ADDRESS_NAME")
            If Not dr.IsNull("INV_ADDRESS1") Then paAddress.Address1 = dr("INV_ADDRESS1")
            If Not dr.IsNull("INV_ADDRESS2") Then paAddress.Address2 = dr("INV_ADDRESS2")
            If Not dr.IsNull("INV_ADDRESS3") Then paAddress.Address3 = dr("INV_ADDRESS3")
            If Not dr.IsNull("INV_POST_TOWN") Then paAddress.PostTown = dr("INV_POST_TOWN")
            If Not dr.IsNull("INV_POST_CODE") Then paAddress.Postcode = dr("INV_POST_CODE")
            If Not dr.IsNull("INV_COUNTY") Then paAddress.County = dr("INV_COUNTY")
            If Not dr.IsNull("INV_COUNTRY") Then paAddress.Country = dr("INV_COUNTRY")

            ' Set the return object
            mpaInvAddress = paAddress

            ' Set the remaining properties
            If Not dr.IsNull("DELIVERY_TERMS") Then
                mintDeliveryTerms = dr("DELIVERY_TERMS")
            Else
                mintDeliveryTerms = 0
            End If

            If Not dr.IsNull("TRANSPORT") Then
                mintTransport = dr("TRANSPORT")
            Else
                mintTransport = 0
            End If

            If Not dr.IsNull("TRANSACTION_TYPE") Then mstrTransactionType = dr("TRANSACTION_TYPE")

            If Not dr.IsNull("COUNTRY_OF_ORIGIN") Then
                mintCountryOfOrigin = dr("COUNTRY_OF_ORIGIN")
            Else
                mintCountryOfOrigin = 0
            End If

            If Not dr.IsNull("EU_COUNTRY") Then
                ' Set through the EuCountry property rather than a backing field, so any logic in
                ' that property's setter also runs during the load.
                EuCountry = dr("EU_COUNTRY")
            Else
                EuCountry = 0
            End If

            If Not dr.IsNull("MASS") Then mdblMass = dr("MASS")
            ' STATUS_NAME comes from the correlated subquery, so it is null when STATUS has no row
            ' in M_QUOTE_STATUS; that case shows as "Unknown".
            If Not dr.IsNull("STATUS_NAME") Then mstrDocStatusName = dr("STATUS_NAME") Else mstrDocStatusName = "Unknown"

            If Not dr.IsNull("DOCUMENT_CURRENCY_NAME") Then
                mstrDocCurrencyName = dr("DOCUMENT_CURRENCY_NAME")
            Else
                ' Null when the currency subquery finds no match, including when DOCUMENT_CURRENCY
                ' itself is null; shown as "[none]".
                mstrDocCurrencyName = "[none]"
            End If

            ' Flag success
            blnOK = True

            ' Tidy up
            da = Nothing
            ds = Nothing

        Catch excep As Exception
            ' Any exception during the query or the copy is shown to the user and the method
            ' returns False. blnOK is set only after the last field, so a partly copied object
            ' never returns True.
            MessageBox.Show(("An error occurred retrieving the quotation from the " & "database:" & vbNewLine & excep.Message), "clsQuotation.LoadFromDatabase", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Finally
            cnT.Close()
        End Try

        ' Return
        Return blnOK

TidyUpAndExit:
    End Function

    ''' <summary>
    ''' Replaces either the normal item collection or the BoQ collection (blnIsBoQ chooses which)
    ''' with one item per row in D_QUOTATION_ITEMS or D_QUOTATION_BOQS for the current company,
    ''' quotation number and revision. Each item then loads its own details through
    ''' LoadItemFromDatabase. mstrCompany, mstrQuotationNo and mintRevisionNo must already be set,
    ''' usually by LoadFromDatabase.
    ''' </summary>
    Public Function LoadItemsFromDatabase(ByVal blnIsBoQ As Boolean, Optional ByVal blnEnquiryOnly As Boolean = False) As Boolean

        ' This method retrieves the supplied quotation's line items' details from the database.
        ' If it loads ok then Return TRUE, else return FALSE.
        ' Load it's items.

        ' Initialise function's return value
        Dim blnOK As Boolean = False
        Dim sqlConn As New SqlConnection
        Dim sqlCmd As SqlCommand
        Dim sqlDA As SqlDataAdapter
        Dim sqlDS As DataSet
        Dim sqlDR As DataRow
        Dim lngItemCount As Short = 0
        Dim intLoop As Integer
        Dim lngLineNo As Integer
        Dim cqiItem As clsQuotationItem
        Dim strSQL As String

        ' Set up the connection to the database
        sqlConn.ConnectionString = mstrConnection
        With sqlConn
            ' Only the Close below is inside a Try, so an exception from Open, Fill or an item
            ' load goes to the caller without the MessageBox.
            .Open()

            ' get the Orders items' details
            '===============================================================================================

            ' Set up the SQL to retrieve the order's details
            If blnIsBoQ Then
                strSQL = "SELECT * FROM PCSDBA.D_QUOTATION_BOQS" & vbNewLine
            Else
                strSQL = "SELECT * FROM PCSDBA.D_QUOTATION_ITEMS" & vbNewLine
            End If
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND QUOTATION_NO = @QuotationNo" & vbNewLine
            strSQL = strSQL & " AND REVISION_NO = " & mintRevisionNo & vbNewLine
            ' Sorting by LINE_NO, then ITEM_ID, then REPLICA_ITEM_SEQ sets the order in which
            ' items are numbered below.
            strSQL = strSQL & " ORDER BY LINE_NO," & vbNewLine
            strSQL = strSQL & " ITEM_ID," & vbNewLine
            strSQL = strSQL & " REPLICA_ITEM_SEQ"

            ' Set up the command object
            sqlCmd = New SqlCommand(strSQL, sqlConn)
            sqlCmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlCmd.Parameters.AddWithValue("@QuotationNo", If(mstrQuotationNo, ""))

            ' Add the command object to the data adapter
            sqlDA = New SqlDataAdapter
            sqlDS = New DataSet("dsLookup")
            sqlDA.SelectCommand = sqlCmd
            sqlDA.Fill(sqlDS, "Documents")

            ' Clear the collection that holds the quotation's items
            If blnIsBoQ Then
                ' The matching collection is emptied only after the query has succeeded, so a
                ' failed Fill leaves the previous items in place.
                mclsQuotationBoQItems.Reset()
            Else
                mclsQuotationItems.Reset()
            End If

            ' Loop thru the returned records adding an item to the .Items collection
            ' for each line item found.
            lngItemCount = sqlDS.Tables(0).Rows.Count
            For intLoop = 0 To (lngItemCount - 1)
                sqlDR = sqlDS.Tables(0).Rows(intLoop)

                ' Add an item for each returned row and load the item's properties.
                lngLineNo = intLoop + 1
                ' AddItem creates the entry under lngLineNo, and the lookup just below fetches
                ' that same entry back by number, so both must use the same numbering.
                AddItem(lngLineNo, blnIsBoQ)

                ' Instantiate a new item object
                cqiItem = New clsQuotationItem(2, blnIsBoQ)

                ' Get the item added
                If blnIsBoQ Then
                    ' QuotationBoQItem and Item return the entry that AddItem just created, so the
                    ' object created on the line above is replaced at once.
                    cqiItem = QuotationBoQItem(lngLineNo)
                Else
                    cqiItem = Item(lngLineNo)
                End If

                ' Set up the item object's properties
                With cqiItem
                    .ConnectString = mstrConnection
                    .Databaselogon = mdl
                    ' Each item takes its quotation number, revision and document type from this
                    ' object's properties, which must therefore be loaded first.
                    .QuotationNo = QuotationNo
                    .RevisionNo = RevisionNo
                    .DocumentType = DocumentType
                    .IsBoQ = blnIsBoQ

                    ' Retrieve the item details from the database
                    .LoadItemFromDatabase(sqlDR("ITEM_ID"), sqlDR("REPLICA_ITEM_SEQ"), blnEnquiryOnly)
                End With
            Next intLoop

            ' Tidy up
            sqlDA = Nothing
            sqlDS = Nothing

            ' Flag success
            If lngLineNo = lngItemCount Then blnOK = True

        End With

        'Close the database connection
        Try
            sqlConn.Close()
        Catch excep As Exception
            MessageBox.Show(("An error occurred retrieving the quotation's items from the " & "database:" & vbNewLine & excep.Message), "clsQuotation.LoadItemsFromDatabase", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        ' Return function value
        Return blnOK

    End Function

    ''' <summary>
    ''' Returns one more than the highest REVISION_NO stored for mstrQuotationNo. For example,
    ''' stored revisions 0, 1 and 2 give 3. When no revision exists, or when the query fails (after
    ''' a warning message), the result is 0.
    ''' </summary>
    Private Function GetNextRevisionNumber() As Integer

        Dim strSQL As String
        Dim intRevisionNo As Integer = 0
        Dim cnTemp As SqlConnection = New SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow

        cnTemp.ConnectionString = mdl.ConnectString
        cnTemp.Open()

        Try

            strSQL = "SELECT REVISION_NO" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.M_QUOTATIONS" & vbNewLine
            strSQL = strSQL & " WHERE QUOTATION_NO = @QuotationNo" & vbNewLine
            strSQL = strSQL & " ORDER BY REVISION_NO DESC" & vbNewLine

            ' Set up the command object
            cmd = New SqlCommand(strSQL, cnTemp)
            cmd.Parameters.AddWithValue("@QuotationNo", If(mstrQuotationNo, ""))

            ' Create a data adapter
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "NextSeq")

            ' Check that we have data
            If ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                ' The rows are sorted by REVISION_NO descending, so the first row holds the
                ' maximum. dr(0) is converted implicitly under Option Strict Off.
                intRevisionNo = dr(0) + 1
            End If

            ' Tidy up
            da = Nothing
            ds = Nothing

        Catch excep As Exception
            MessageBox.Show("Error getting next revision number!", "clsQuotation.GetNextRevisionNumber", MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        ' Close the connection
        cnTemp.Close()

        ' Return
        Return intRevisionNo

    End Function

    ''' <summary>
    ''' Writes lngSeq into DOCUMENT_NO_SEQ of the first open number range for strLabel. An open
    ''' range is one whose current sequence is still below END_RANGE, and the first is the one with
    ''' the lowest START_RANGE. Returns True only when the update changes exactly one row. The
    ''' caller supplies lngSeq, and this method does not compute or check it against the range. Both
    ''' parameters are ByRef but neither is assigned.
    ''' </summary>
    Private Function SetNextDocumentNumber(ByRef strLabel As String, ByRef lngSeq As Integer) As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim intRowsAffected As Int16

        Dim cnT As SqlConnection = New SqlConnection
        cnT.ConnectionString = mdl.ConnectString
        cnT.Open()

        Try

            strSQL = "SELECT TOP 1" & vbNewLine
            strSQL = strSQL & " DOCUMENT_LABEL," & vbNewLine
            strSQL = strSQL & " START_RANGE," & vbNewLine
            strSQL = strSQL & " DOCUMENT_NO_SEQ" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_RANGES" & vbNewLine
            strSQL = strSQL & " WHERE DOCUMENT_LABEL = @DocumentLabel" & vbNewLine
            ' Ranges whose sequence has reached END_RANGE are skipped, so numbering moves on to
            ' the next range in START_RANGE order.
            strSQL = strSQL & " AND DOCUMENT_NO_SEQ < END_RANGE" & vbNewLine
            strSQL = strSQL & " ORDER BY START_RANGE"

            ' Get the next available sequence number
            Using cnT
                Dim cmd As SqlCommand
                Dim da As SqlDataAdapter
                Dim ds As DataSet
                Dim dr As DataRow
                Dim cb As SqlCommandBuilder

                ' Set up the command object
                cmd = New SqlCommand(strSQL, cnT)
                cmd.Parameters.AddWithValue("@DocumentLabel", If(strLabel, ""))

                ' get the Order's main details
                da = New SqlDataAdapter
                ds = New DataSet("dsUpdate")
                da.SelectCommand = cmd
                da.Fill(ds, "NextSeq")

                ' Get a ref to the required row
                dr = ds.Tables(0).Rows(0)

                ' Create a command builder to take top row from a table and make it editable
                cb = New SqlCommandBuilder(da)

                ' Now let's make some changes and update the database
                dr.Item("DOCUMENT_NO_SEQ") = lngSeq
                ' da.Update sends only the changed row and returns the number of rows the
                ' generated UPDATE affected.
                intRowsAffected = da.Update(ds, "NextSeq")

                ' Set the return value
                If intRowsAffected = 1 Then blnOK = True

                ' Tidy up
                da = Nothing
                ds = Nothing

            End Using

        Catch excep As Exception
        End Try

        ' Close the connection
        cnT.Close()

        ' Return the result
        Return blnOK

    End Function

    ''' <summary>
    ''' Looks up the automatic tax account for the document date. On Dream (mdl.DreamVersion not
    ''' zero) it takes the lowest ACCOUNT, among the ledgers of type 'X' for the company, that has
    ''' an M_TAXACCOUNT row with TAXSTATUS 'O' and AUTOMATIC 'Y' and an end date on or after
    ''' dtDocDate. Otherwise it returns the first LEDGER of type 'X' from DSDBA.LEDGERS. An
    ''' exception sets mstrImportStatus to "Failed" and mintReturnCode to 1850, and returns an empty
    ''' string.
    ''' </summary>
    Private Function GetVATAccount(ByRef dtDocDate As Date) As String

        Dim strVATAccount As String = ""
        Dim strSQL As String
        Dim cnTemp As SqlConnection = New SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow

        cnTemp.ConnectionString = mdl.ConnectString
        cnTemp.Open()

        Try

            If mdl.DreamVersion <> 0 Then
                ' Dream 3

                strSQL = "SELECT ISNULL(MIN(A.ACCOUNT),''),"
                strSQL = strSQL & vbNewLine & " MIN(T.STARTDATE),"
                strSQL = strSQL & vbNewLine & " MIN(T.ENDDATE)"
                strSQL = strSQL & vbNewLine & " FROM SQSDBA.M_ACCOUNT A,"
                strSQL = strSQL & vbNewLine & " SQSDBA.M_TAXACCOUNT T"
                strSQL = strSQL & vbNewLine & " WHERE A.LEDGER IN"
                strSQL = strSQL & vbNewLine & " (SELECT LEDGER"
                strSQL = strSQL & vbNewLine & " FROM SQSDBA.M_LEDGER"
                strSQL = strSQL & vbNewLine & " WHERE TYPE = 'X'"

                Select Case mdl.Database
                    Case Else
                        ' The Select Case has only a Case Else, so this company filter is added
                        ' for every mdl.Database value. A ledger with a null COMPANYCODE matches
                        ' any company.
                        strSQL = strSQL & vbNewLine & " AND ISNULL(COMPANYCODE,@Company) = @Company)"
                End Select
                strSQL = strSQL & vbNewLine & " AND A.LEDGER = T.LEDGER"
                strSQL = strSQL & vbNewLine & " AND A.ACCOUNT = T.ACCOUNT"
                strSQL = strSQL & vbNewLine & " AND T.TAXSTATUS = 'O'"
                strSQL = strSQL & vbNewLine & " AND T.AUTOMATIC = 'Y'"
                ' Only tax accounts whose end date is on or after the document date qualify. The
                ' date is sent as yyyyMMdd text.
                strSQL = strSQL & vbNewLine & " AND T.ENDDATE >= '" & ssDatesAndTimes.ssSQLDateString(dtDocDate) & "'"
                strSQL = strSQL & vbNewLine & " ORDER BY MIN(T.STARTDATE)"

            Else
                ' This query has no company condition, so @Company, though still added below, is
                ' not used on this branch.
                strSQL = "SELECT LEDGER FROM DSDBA.LEDGERS WHERE LEDGER_TYPE = 'X'"

            End If

            ' Set up the command object
            cmd = New SqlCommand(strSQL, cnTemp)
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))

            ' Create a data adapter
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Documents")

            ' Check that we have data
            If ds.Tables(0).Rows.Count > 0 Then
                ' On the non-Dream branch, an empty LEDGERS result leaves the return value as an
                ' empty string.
                dr = ds.Tables(0).Rows(0)
                strVATAccount = dr(0)
            End If

            ' Tidy up
            da = Nothing
            ds = Nothing

        Catch excep As Exception
            mstrImportStatus = "Failed"
            mintReturnCode = 1850
        End Try

        ' Close the connection
        cnTemp.Close()

        ' Return
        Return strVATAccount

    End Function

    ''' <summary>
    ''' Returns "YEARCODE:PERIOD" for the first accounting period whose PERIODEND falls on or after
    ''' dtWhen, which is the period containing that date. A date after one period's end but before
    ''' the next period's end resolves to the later period. Returns an empty string when no period
    ''' qualifies. An exception sets mstrImportStatus to "Failed" and mintReturnCode to 1860.
    ''' </summary>
    Private Function GetYearAndPeriod(ByRef dtWhen As Date) As String

        Dim strYearAndPeriod As String = ""
        Dim strSQL As String
        Dim cnTemp As SqlConnection = New SqlConnection
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow

        cnTemp.ConnectionString = mdl.ConnectString
        cnTemp.Open()

        Try

            If mdl.DreamVersion <> 0 Then
                ' Dream tables are used for any non-zero DreamVersion; only version 300 and above
                ' also restrict periods to the current company.
                strSQL = "SELECT TOP 1 YEARCODE + ':' + PERIOD"
                strSQL = strSQL & " FROM SQSDBA.M_PERIOD"
                ' The date goes into the SQL as text from ssDatesAndTimes.ssSQLDateString, and the
                ' listed PERIOD codes are excluded, so only the periods that remain can be
                ' returned.
                strSQL = strSQL & " WHERE PERIODEND >= '" & ssDatesAndTimes.ssSQLDateString(dtWhen) & "'"
                strSQL = strSQL & " AND PERIOD IS NOT NULL"
                strSQL = strSQL & " AND PERIOD NOT IN ('R','00','13','14','15','98','99')"
                If mdl.DreamVersion >= 300 Then
                    strSQL = strSQL & " AND COMPANYCODE = @Company" & vbNewLine
                End If
                ' Ascending PERIODEND with TOP 1 picks the earliest qualifying period end, not the
                ' latest.
                strSQL = strSQL & " ORDER BY PERIODEND"
            Else
                strSQL = "SELECT TOP 1 YEARCODE + ':' + PERIOD"
                strSQL = strSQL & " FROM DSDBA.PERIOD"
                strSQL = strSQL & " WHERE PERIODEND >= '" & ssDatesAndTimes.ssSQLDateString(dtWhen) & "'"
                strSQL = strSQL & " AND PERIOD IS NOT NULL"
                strSQL = strSQL & " AND PERIOD NOT IN ('R','00','13','14','15','98','99')"
                strSQL = strSQL & " ORDER BY PERIODEND"
            End If

            ' Set up the command object
            cmd = New SqlCommand(strSQL, cnTemp)
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))

            ' Create a data adapter
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "YearAndPeriod")

            ' Check that we have data
            If ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                strYearAndPeriod = dr(0)
            End If

            ' Tidy up
            da = Nothing
            ds = Nothing

        Catch excep As Exception
            mstrImportStatus = "Failed"
            mintReturnCode = 1860
        End Try

        ' Close the connection
        cnTemp.Close()

        ' Return
        Return strYearAndPeriod

    End Function

End Class
