Imports System.Windows.Forms

''' <summary>
''' Shared database helpers. Each call opens and closes its own connection, and nothing here runs in
''' a transaction, so a False return can follow changes already saved.
''' </summary>
Public Class clsTaltavelSPs
    ''' <summary>
    ''' Runs the stored procedure 'usp_UpdateOnOrder', which calculates the quantity on order
    ''' for an item. Note the values for Allocated and On Works Order are updated seperately.
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strItemID">
    ''' The item to update the figures for
    ''' </param>
    ''' <param name="strWhich">
    ''' Either SO or PO - must tally with either the customer or the supplier and not both
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateOnOrderFigs(ByVal dl As clsDatabaseLogon, _
                    ByVal strItemID As String, ByVal strWhich As String) As Boolean
        ' True only when every procedure chosen by strWhich returns 0. strWhich also accepts "WO",
        ' which runs two procedures in turn on the same connection.
        Dim blnReturn As Boolean = False
        Dim intNoOfStoredProcedures As Int16 = 0
        Dim intSuccesses As Int16 = 0
        Dim cnConnection As New SqlClient.SqlConnection()
        Dim strStoredProcedures(1) As String

        'open a new connection
        cnConnection.ConnectionString = dl.ConnectString
        ' Open sits outside the Try, so a connection failure raises to the caller instead of
        ' returning False.
        cnConnection.Open()

        Try
            'set up coommand object
            Dim cmProcess As SqlClient.SqlCommand
            'set up return value parameter
            Dim prmRetval As SqlClient.SqlParameter

            ' Any other value leaves the command text unset; execution then throws, the Catch
            ' swallows it, and the result is False.
            Select Case strWhich
                Case "SO"
                    strStoredProcedures(0) = "dsdba.usp_UpdateOnOrderCustomer"
                    strStoredProcedures(1) = ""
                    intNoOfStoredProcedures = 1
                Case "PO"
                    strStoredProcedures(0) = "dsdba.usp_UpdateOnOrderSupplier"
                    strStoredProcedures(1) = ""
                    intNoOfStoredProcedures = 1
                Case "WO"
                    strStoredProcedures(0) = "dsdba.usp_UpdateOnOrderWorks"
                    strStoredProcedures(1) = "dsdba.usp_UpdateAllocToWorks"
                    intNoOfStoredProcedures = 2
                Case Else
                    'nowt
            End Select

            'setup new command
            cmProcess = New SqlClient.SqlCommand With _
                {.CommandType = CommandType.StoredProcedure, _
                 .CommandText = strStoredProcedures(0), _
                 .Connection = cnConnection}

            'ass return value parameter
            prmRetval = New SqlClient.SqlParameter("@Retval", SqlDbType.Int)
            ' Only a RETURN value of 0 counts as success.
            prmRetval.Direction = ParameterDirection.ReturnValue
            cmProcess.Parameters.Add(prmRetval)

            'put parameters on
            cmProcess.Parameters.AddWithValue("@as_item_id", strItemID)
            cmProcess.Parameters.AddWithValue("@as_document", "")
            cmProcess.Parameters.AddWithValue("@as_company", dl.CompanyCode)
            cmProcess.Parameters.AddWithValue("@ad_quantity", 0)
            ' @DKI goes to the customer procedure only; the works procedures get the same list
            ' without it.
            If strWhich = "SO" Then
                cmProcess.Parameters.AddWithValue("@DKI", "N")
            End If
            cmProcess.Parameters.AddWithValue("@as_recalc", "Y")

            cmProcess.ExecuteNonQuery()
            If prmRetval.Value = 0 Then
                intSuccesses += 1
            End If

            'ditto for second stored procedure
            If strStoredProcedures(1) <> "" Then
                'setup new command
                cmProcess = New SqlClient.SqlCommand With _
                    {.CommandType = CommandType.StoredProcedure, _
                     .CommandText = strStoredProcedures(1), _
                     .Connection = cnConnection}

                'ass return value parameter
                prmRetval = New SqlClient.SqlParameter("@Retval", SqlDbType.Int)
                prmRetval.Direction = ParameterDirection.ReturnValue
                cmProcess.Parameters.Add(prmRetval)

                'put parameters on
                cmProcess.Parameters.AddWithValue("@as_item_id", strItemID)
                cmProcess.Parameters.AddWithValue("@as_document", "")
                cmProcess.Parameters.AddWithValue("@as_company", dl.CompanyCode)
                cmProcess.Parameters.AddWithValue("@ad_quantity", 0)
                cmProcess.Parameters.AddWithValue("@as_recalc", "Y")

                cmProcess.ExecuteNonQuery()
                If prmRetval.Value = 0 Then
                    intSuccesses += 1
                End If
            End If


            'what have we got?
            If intSuccesses = intNoOfStoredProcedures Then
                ' All chosen procedures must succeed; for "WO", one success out of two still gives
                ' False.
                blnReturn = True
            End If

        Catch exError As Exception
            'something went wrong
        End Try

        ' Every exception is swallowed, so the connection is closed here on both paths and the
        ' caller only sees False.
        cnConnection.Close()

        Return blnReturn
    End Function

    ''' <summary>
    ''' Runs the stored procedure 'usp_CalcStockBalance'.
    ''' If important information is not passed then the s.p. determines all the relavant info
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strDocumentNo">
    ''' The document being updated
    ''' </param>
    ''' <param name="intUpdateNo">
    ''' Only mission critical to undo changes to the stock balance
    ''' </param>
    ''' <param name="strBatchTracking">
    ''' </param>
    ''' <param name="strIgnoreNegatives">
    ''' </param>
    ''' <param name="strDocumentType">
    ''' </param>
    ''' <param name="strReverseTransaction">
    ''' Indicator to say whether the transctions are to be undone
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateStockBalance(ByVal dl As clsDatabaseLogon, _
                    ByVal strDocumentNo As String, ByVal intUpdateNo As Integer, _
                    ByVal strBatchTracking As String, _
                    ByVal strIgnoreNegatives As String, ByVal strDocumentType As String, _
                    ByVal strReverseTransaction As String) As Boolean
        ' True means the procedure finished without an exception; no return value is checked.
        Dim blnReturn As Boolean = False
        Dim intNoOfStoredProcedures As Int16 = 0
        Dim intSuccesses As Int16 = 0
        Dim cnConnection As New SqlClient.SqlConnection()

        'open a new connection
        cnConnection.ConnectionString = dl.ConnectString
        cnConnection.Open()

        Try
            'set up coommand object
            Dim cmProcess As SqlClient.SqlCommand

            'setup new command
            cmProcess = New SqlClient.SqlCommand With _
                {.CommandType = CommandType.StoredProcedure, _
                 .CommandText = "dsdba.usp_CalcStockBalance", _
                 .Connection = cnConnection}

            'put parameters on
            cmProcess.Parameters.AddWithValue("@as_document_no", strDocumentNo)
            ' −1 is the marker for "not supplied" and is sent as NULL. Every other value,
            ' including 0, is passed through.
            If intUpdateNo = -1 Then
                cmProcess.Parameters.AddWithValue("@ai_update_no", DBNull.Value)
            Else
                cmProcess.Parameters.AddWithValue("@ai_update_no", intUpdateNo)
            End If
            cmProcess.Parameters.AddWithValue("@as_company", dl.CompanyCode)
            cmProcess.Parameters.AddWithValue("@as_batch_tracking", strBatchTracking)
            cmProcess.Parameters.AddWithValue("@as_ignore_negatives", strIgnoreNegatives)
            cmProcess.Parameters.AddWithValue("@as_document_type", strDocumentType)
            cmProcess.Parameters.AddWithValue("@as_reverse_transaction", strReverseTransaction)

            cmProcess.ExecuteNonQuery()
            blnReturn = True
        Catch exError As Exception
            'something went wrong
        End Try

        cnConnection.Close()
        Return blnReturn
    End Function

    ''' <summary>
    ''' Runs the stored procedure 'AveragePrice', which calculates the cost of sales and
    ''' hence the average price
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="blnIssue">
    ''' Whether or not stock was issued or received
    ''' </param>
    '''<param name="strItemID">
    ''' The item to update the figures for
    ''' </param>
    ''' <param name="dblQuantity">
    ''' </param>
    ''' <param name="dblPrice">
    ''' </param>
    ''' <param name="dblAVP">
    ''' </param>
    ''' <param name="dblCoS">
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateAveragePrice(ByVal dl As clsDatabaseLogon, _
                    ByVal blnIssue As Boolean, ByVal strItemID As String, _
                    ByVal dblQuantity As Double, ByVal dblPrice As Double, _
                    ByRef dblAVP As Double, ByRef dblCoS As Double)
        ' No return type is declared, so the Boolean comes back boxed as Object.
        Dim blnReturn As Boolean = False
        Dim intNoOfStoredProcedures As Int16 = 0
        Dim intSuccesses As Int16 = 0
        Dim cnConnection As New SqlClient.SqlConnection()

        'open a new connection
        cnConnection.ConnectionString = dl.ConnectString
        cnConnection.Open()

        Try
            'set up coommand object
            Dim cmProcess As SqlClient.SqlCommand

            'setup new command
            cmProcess = New SqlClient.SqlCommand With _
                {.CommandType = CommandType.StoredProcedure, _
                 .CommandText = "dsdba.usp_AveragePrice", _
                 .Connection = cnConnection}

            'put parameters on
            cmProcess.Parameters.AddWithValue("@as_item_id", strItemID)
            cmProcess.Parameters.AddWithValue("@as_company", dl.CompanyCode)
            ' An issue sends a negative quantity and a NULL received value, and dblPrice is
            ' ignored. A receipt sends the quantity and price × quantity; 5 at 2.40 sends 12.00.
            If blnIssue Then
                cmProcess.Parameters.AddWithValue("@af_quantity", -1 * dblQuantity)
                cmProcess.Parameters.AddWithValue("@af_received_value", DBNull.Value)
            Else
                cmProcess.Parameters.AddWithValue("@af_quantity", dblQuantity)
                cmProcess.Parameters.AddWithValue("@af_received_value", dblPrice * dblQuantity)
            End If
            cmProcess.Parameters.AddWithValue("@ad_average_price", dblAVP).Direction = ParameterDirection.InputOutput
            cmProcess.Parameters.AddWithValue("@ad_cost_of_sales", dblCoS).Direction = ParameterDirection.InputOutput

            cmProcess.ExecuteNonQuery()
            If Not IsDBNull(cmProcess.Parameters("@ad_average_price").Value) Then dblAVP = CDbl(cmProcess.Parameters("@ad_average_price").Value)
            If Not IsDBNull(cmProcess.Parameters("@ad_cost_of_sales").Value) Then dblCoS = CDbl(cmProcess.Parameters("@ad_cost_of_sales").Value)
            blnReturn = True
        Catch exError As Exception
            'something went wrong
        End Try

        cnConnection.Close()
        Return blnReturn
    End Function

    ''' <summary>
    ''' Runs the stored procedure 'usp_UpdateOrder', which updates the parent
    ''' document where necessary
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strDocumentNo">
    ''' The new document
    ''' </param>
    ''' <param name="strParentDocNo">
    ''' The parent document number
    ''' </param>
    ''' <param name="strParentDocType">
    ''' The parent document type
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateParentOrderFromGoodsNote(ByVal dl As clsDatabaseLogon, _
                    ByVal strDocumentNo As String, ByVal strParentDocNo As String, _
                    ByVal strParentDocType As String) As Boolean
        ' The parent number goes to @as_Order and the new document to @as_GRN. True means the
        ' procedure ran without an exception.
        Dim blnReturn As Boolean = False
        Dim cnConnection As New SqlClient.SqlConnection()

        'open a new connection
        cnConnection.ConnectionString = dl.ConnectString
        cnConnection.Open()

        Try
            'set up coommand object
            Dim cmProcess As SqlClient.SqlCommand

            'setup new command
            cmProcess = New SqlClient.SqlCommand With _
                {.CommandType = CommandType.StoredProcedure, _
                 .CommandText = "dsdba.usp_UpdateOrder", _
                 .Connection = cnConnection}

            'put parameters on
            cmProcess.Parameters.AddWithValue("@as_Order", strParentDocNo)
            cmProcess.Parameters.AddWithValue("@as_GRN", strDocumentNo)
            cmProcess.Parameters.AddWithValue("@as_ParentType", strParentDocType)

            cmProcess.ExecuteNonQuery()
            blnReturn = True
        Catch exError As Exception
            'something went wrong
        End Try

        cnConnection.Close()
        Return blnReturn
    End Function

    ''' <summary>
    ''' Runs the stored procedure 'usp_GetCreditBalance', which determines the customer
    ''' credit information
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strLedger">
    ''' The customer record (ledger)
    ''' </param>
    ''' <param name="strAccount">
    ''' The customer account
    ''' </param>
    ''' <param name="strDocType">
    ''' The parent document number
    ''' </param>
    ''' <param name="strDocNumber">
    ''' The parent document type
    ''' </param>
    ''' <param name="intIncReturns">
    ''' 
    ''' </param>
    ''' <param name="dblCreditLimit">
    ''' Credit information generated by the stored procedure
    ''' </param>
    ''' <param name="dblDebtValue">
    ''' ditto
    ''' </param>
    ''' <param name="dblOrderValue">
    ''' ditto
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function GetCreditBalance(ByVal dl As clsDatabaseLogon, ByVal strLedger As String, _
                    ByVal strAccount As String, ByVal strDocType As String, _
                    ByVal strDocNumber As String, _
                    intIncReturns As Integer, ByRef dblCreditLimit As Double, _
                    ByRef dblDebtValue As Double, _
                    ByRef dblOrderValue As Double) As Boolean

        Dim blnReturn As Boolean = False
        Dim cnConnection As New SqlClient.SqlConnection()

        'open a new connection
        cnConnection.ConnectionString = dl.ConnectString
        cnConnection.Open()

        Try
            'set up coommand object
            Dim cmProcess As SqlClient.SqlCommand

            'setup new command
            cmProcess = New SqlClient.SqlCommand With _
                {.CommandType = CommandType.StoredProcedure, _
                 .CommandText = "DSDBA.usp_GetCreditBalance", _
                 .Connection = cnConnection}

            'put parameters on
            cmProcess.Parameters.AddWithValue("@as_Company", dl.CompanyCode)
            cmProcess.Parameters.AddWithValue("@as_Ledger", strLedger)
            cmProcess.Parameters.AddWithValue("@as_Account", strAccount)
            cmProcess.Parameters.AddWithValue("@as_DocType", strDocType)
            cmProcess.Parameters.AddWithValue("@as_DocNumber", strDocNumber)
            cmProcess.Parameters.AddWithValue("@ai_IncReturns", intIncReturns)
            cmProcess.Parameters.Add("@ad_CreditLimit", SqlDbType.Float)
            cmProcess.Parameters("@ad_CreditLimit").Direction = ParameterDirection.Output
            cmProcess.Parameters.Add("@ad_DebtValue", SqlDbType.Float)
            cmProcess.Parameters("@ad_DebtValue").Direction = ParameterDirection.Output
            cmProcess.Parameters.Add("@ad_OrderValue", SqlDbType.Float)
            cmProcess.Parameters("@ad_OrderValue").Direction = ParameterDirection.Output

            cmProcess.ExecuteNonQuery()
            ' Outputs are read in this order. A failure on a later one leaves the earlier ByRef
            ' values already set. A NULL output cannot convert to Double and lands in the Catch.
            dblCreditLimit = cmProcess.Parameters("@ad_CreditLimit").Value
            dblDebtValue = cmProcess.Parameters("@ad_DebtValue").Value
            dblOrderValue = cmProcess.Parameters("@ad_OrderValue").Value
            blnReturn = True
        Catch exError As Exception
            'something went wrong
            If dl.TestMode Then
                ' Errors are shown only in test mode; otherwise the caller just gets False.
                MessageBox.Show("GetCreditBalance SP Error: " & vbNewLine & exError.Message)
            End If
        End Try

        cnConnection.Close()
        Return blnReturn
    End Function

    ''' <summary>
    ''' Function to get the correct status and invoice status for a document that has been
    ''' generated by FENBENIX with zero values on the order lines
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strParentDocNo">
    ''' The zero value document number
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function CompleteZeroOrderLines(ByVal dl As clsDatabaseLogon, _
                    ByVal strParentDocNo As String) As Boolean
        ' Returns False only when the parent or its items cannot be loaded. Otherwise it returns
        ' True, whether or not anything was completed.
        Dim blnReturn As Boolean = False
        Dim docParent As clsTaltavelDocument, objItem As clsTaltavelDocumentItem
        Dim intItemCount As Integer = 0
        Dim intZeroItemCount As Integer = 0
        Dim intFullyDeliveredCount As Integer = 0
        Dim intPartDeliveredCount As Integer = 0
        Dim intNoDeliveryCount As Integer = 0

        'set up the parent document object
        docParent = New clsTaltavelDocument With _
            {.ConnectString = dl.ConnectString, .Company = dl.CompanyCode, _
             .DocumentNo = strParentDocNo}

        'try to retrieve the parent in order to update it
        If docParent.Retrieve() = False Then
            'something went wrong
            Return blnReturn
        End If

        'load the parent'w items too
        If docParent.LoadItemsFromDatabase() = False Then
            'something went wrong
            Return blnReturn
        End If

        'see what has actually been delivered
        For Each objItem In docParent.DocumentItems
            ' DS counts as fully delivered. B with zero delivered and zero quantity counts as a
            ' zero line, and any other B as partial. Every other status counts toward
            ' intNoDeliveryCount.
            intItemCount = intItemCount + 1
            'only score if not cancelled
            Select Case objItem.Status
                Case "DS"
                    'ignore as it is cancelled
                    intFullyDeliveredCount = intFullyDeliveredCount + 1
                Case "B"
                    'need to concentrate on outstanding lines though
                    If objItem.DeliveredQuantity = 0 And objItem.Quantity = 0 Then
                        'zero value line not delivered at all yet
                        intZeroItemCount = intZeroItemCount + 1
                        'no delivery yet
                    Else
                        'at least partially delivered
                        intPartDeliveredCount = intPartDeliveredCount + 1
                    End If
                Case Else
                    'cancelled
                    intNoDeliveryCount = intNoDeliveryCount + 1
            End Select
        Next

        'if we have processed all zero value lines
        If intZeroItemCount + intFullyDeliveredCount = intItemCount Then
            'update all remaining invoice status values and status
            For Each objItem In docParent.DocumentItems
                intItemCount = intItemCount + 1
                'only score if not cancelled
                Select Case objItem.Status
                    ' Reached only when every line is DS or an undelivered zero B line, so each B
                    ' here is a zero line. An empty document also passes (0 + 0 = 0) and is set to
                    ' D.
                    Case "B"
                        'need to concentrate on outstanding lines though
                        objItem.Complete = "Y"
                        objItem.Status = "DS"
                        objItem.InvoiceStatus = "IV"
                        objItem.Save()
                End Select
            Next
            'complete the document too
            docParent.Status = "D"
            ' The header is saved after the lines.
            docParent.Save()
        End If
        blnReturn = True

        Return blnReturn
    End Function

    ''' <summary>
    ''' Recalculates STOCK_BALANCE and BATCH_STOCK_BAL quantities from STOCK_TRANSACTIONS in one
    ''' batch. It returns 1 on success and 0 after a warning box on failure.
    ''' </summary>
    Public Shared Function UpdateStockBalances(ByVal dl As clsDatabaseLogon, ByVal strAppAndVersion As String, _
                                               ByVal strItemID As String, _
                                               Optional ByVal shtDefaultCastDPs As Short = 2) As Integer

        Dim intResult As Integer = 0
        Dim sqlUpdateQry As String
        Dim sqlUpdate As System.Data.SqlClient.SqlCommand

        'DECLARE VARIABLES
        Dim sqlCon As New System.Data.SqlClient.SqlConnection With {.ConnectionString = dl.ConnectString}
        ' Open sits outside the Try, so a connection failure raises to the caller instead of
        ' returning 0.
        sqlCon.Open()

        sqlUpdateQry = "DECLARE @ItemID VARCHAR(40)" & vbNewLine
        sqlUpdateQry &= " DECLARE @Location varchar(40)" & vbNewLine
        sqlUpdateQry &= " DECLARE @Batch varchar(40)" & vbNewLine

        sqlUpdateQry &= " DECLARE PROCESS_CURSOR CURSOR FOR " & vbNewLine
        sqlUpdateQry &= " SELECT DISTINCT ITEM_ID, STOCK_LOCATION, BATCH_NO" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_TRANSACTIONS " & vbNewLine
        sqlUpdateQry &= " WHERE COMPANY = @CompanyCode" & vbNewLine

        ' Nothing and "" both mean all the company's items, since VB compares Nothing equal to "".
        ' @FilterItemID is bound either way and goes unused without the AND.
        If strItemID <> "" Then
            sqlUpdateQry &= " AND ITEM_ID = @FilterItemID" & vbNewLine
        End If

        sqlUpdateQry &= " OPEN PROCESS_CURSOR" & vbNewLine
        sqlUpdateQry &= " FETCH NEXT FROM PROCESS_CURSOR INTO @ItemID, @Location, @Batch" & vbNewLine
        ' @@fetch_status −1 ends the loop. −2 marks a row deleted since the cursor opened, and
        ' that row is skipped.
        sqlUpdateQry &= " WHILE (@@fetch_status <> -1)" & vbNewLine
        sqlUpdateQry &= " BEGIN" & vbNewLine
        sqlUpdateQry &= " IF (@@fetch_status <> -2)" & vbNewLine
        sqlUpdateQry &= " BEGIN" & vbNewLine
        ' A missing balance row is created with quantity 0 first, so the UPDATE ... FROM below has
        ' a row to write to. The INSERT has no column list, so it depends on the table's column
        ' order. The batch insert further down uses a different order.
        sqlUpdateQry &= " IF NOT EXISTS (SELECT 'X'" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_BALANCE" & vbNewLine
        sqlUpdateQry &= " WHERE ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND COMPANY = @CompanyCode" & vbNewLine
        sqlUpdateQry &= " AND STOCK_LOCATION = @Location)" & vbNewLine
        sqlUpdateQry &= " BEGIN" & vbNewLine
        sqlUpdateQry &= " INSERT DSDBA.STOCK_BALANCE " & vbNewLine
        sqlUpdateQry &= " SELECT @CompanyCode, @ItemID, @Location, 0, 'N'" & vbNewLine
        sqlUpdateQry &= " END" & vbNewLine

        sqlUpdateQry &= " UPDATE DSDBA.STOCK_BALANCE" & vbNewLine
        ' shtDefaultCastDPs is concatenated into the text as the scale of DECIMAL(13, n), so it
        ' must be between 0 and 13. It leaves 13 − n digits before the point; the default of 2
        ' allows up to 99,999,999,999.99. A larger quantity overflows and fails the whole batch.
        ' Each cast value is rounded to 4 places before summing.
        sqlUpdateQry &= " SET QUANTITY = (SELECT ISNULL((SELECT SUM(ROUND(CAST(T.QUANTITY AS DECIMAL (13," & shtDefaultCastDPs & ")),4))" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_TRANSACTIONS T" & vbNewLine
        ' The inner join to DOCUMENTS means only transactions with a DOCUMENTS row count toward
        ' the total.
        sqlUpdateQry &= " INNER JOIN DSDBA.DOCUMENTS D" & vbNewLine
        sqlUpdateQry &= " ON T.COMPANY = D.COMPANY" & vbNewLine
        sqlUpdateQry &= " AND T.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
        sqlUpdateQry &= " INNER JOIN DSDBA.STOCK_BALANCE SB" & vbNewLine
        sqlUpdateQry &= " ON T.COMPANY = SB.COMPANY" & vbNewLine
        sqlUpdateQry &= " AND T.ITEM_ID = SB.ITEM_ID" & vbNewLine
        sqlUpdateQry &= " AND T.STOCK_LOCATION = SB.STOCK_LOCATION" & vbNewLine
        sqlUpdateQry &= " WHERE T.ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND T.COMPANY = @CompanyCode" & vbNewLine
        sqlUpdateQry &= " AND SB.STOCK_LOCATION = @Location" & vbNewLine
        ' ISNULL makes a location whose transactions all drop out of the join total 0.
        sqlUpdateQry &= " ),0))" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_TRANSACTIONS T" & vbNewLine
        sqlUpdateQry &= " INNER JOIN DSDBA.STOCK_BALANCE SB" & vbNewLine
        sqlUpdateQry &= " ON SB.COMPANY = T.COMPANY" & vbNewLine
        sqlUpdateQry &= " AND SB.ITEM_ID = T.ITEM_ID" & vbNewLine
        sqlUpdateQry &= " AND SB.STOCK_LOCATION = T.STOCK_LOCATION" & vbNewLine
        sqlUpdateQry &= " WHERE SB.ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND SB.COMPANY = @CompanyCode" & vbNewLine
        sqlUpdateQry &= " AND SB.STOCK_LOCATION = @Location" & vbNewLine

        ' Batch totals are kept only for non-NULL batch numbers. Transactions with no batch count
        ' toward the location total only.
        sqlUpdateQry &= " IF @Batch IS NOT NULL" & vbNewLine
        sqlUpdateQry &= " BEGIN" & vbNewLine
        sqlUpdateQry &= " IF NOT EXISTS (SELECT 'X'" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.BATCH_STOCK_BAL" & vbNewLine
        sqlUpdateQry &= " WHERE ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND COMPANY = @CompanyCode" & vbNewLine
        sqlUpdateQry &= " AND STOCK_LOCATION = @Location" & vbNewLine
        sqlUpdateQry &= " AND BATCH_NO = @Batch)" & vbNewLine
        sqlUpdateQry &= " BEGIN" & vbNewLine
        sqlUpdateQry &= " INSERT DSDBA.BATCH_STOCK_BAL " & vbNewLine
        sqlUpdateQry &= " SELECT @ItemID, @CompanyCode, @Batch, @Location, 0, 'N'" & vbNewLine
        sqlUpdateQry &= " END" & vbNewLine

        ' This uses the same sum as the location total, further restricted to one batch.
        sqlUpdateQry &= " UPDATE DSDBA.BATCH_STOCK_BAL" & vbNewLine
        sqlUpdateQry &= " SET QUANTITY = (SELECT ISNULL((SELECT SUM(ROUND(CAST(T.QUANTITY AS DECIMAL (13," & shtDefaultCastDPs & ")),4))" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_TRANSACTIONS T" & vbNewLine
        sqlUpdateQry &= " INNER JOIN DSDBA.DOCUMENTS D" & vbNewLine
        sqlUpdateQry &= " ON T.COMPANY = D.COMPANY" & vbNewLine
        sqlUpdateQry &= " AND T.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
        sqlUpdateQry &= " INNER JOIN DSDBA.BATCH_STOCK_BAL SB" & vbNewLine
        sqlUpdateQry &= " ON T.COMPANY = SB.COMPANY" & vbNewLine
        sqlUpdateQry &= " AND T.ITEM_ID = SB.ITEM_ID" & vbNewLine
        sqlUpdateQry &= " AND T.STOCK_LOCATION = SB.STOCK_LOCATION" & vbNewLine
        sqlUpdateQry &= " AND T.BATCH_NO = SB.BATCH_NO" & vbNewLine
        sqlUpdateQry &= " WHERE T.ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND T.COMPANY = @CompanyCode" & vbNewLine
        sqlUpdateQry &= " AND SB.STOCK_LOCATION = @Location" & vbNewLine
        sqlUpdateQry &= " AND SB.BATCH_NO = @Batch" & vbNewLine
        sqlUpdateQry &= " ),0))" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_TRANSACTIONS T" & vbNewLine
        sqlUpdateQry &= " INNER JOIN DSDBA.BATCH_STOCK_BAL SB" & vbNewLine
        sqlUpdateQry &= " ON SB.COMPANY = T.COMPANY" & vbNewLine
        sqlUpdateQry &= " AND SB.ITEM_ID = T.ITEM_ID" & vbNewLine
        sqlUpdateQry &= " AND SB.STOCK_LOCATION = T.STOCK_LOCATION" & vbNewLine
        sqlUpdateQry &= " AND T.BATCH_NO = SB.BATCH_NO" & vbNewLine
        sqlUpdateQry &= " WHERE SB.ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND SB.COMPANY = @CompanyCode" & vbNewLine
        sqlUpdateQry &= " AND SB.STOCK_LOCATION = @Location" & vbNewLine
        sqlUpdateQry &= " AND SB.BATCH_NO = @Batch" & vbNewLine
        sqlUpdateQry &= " END" & vbNewLine

        sqlUpdateQry &= " FETCH NEXT FROM PROCESS_CURSOR INTO @ItemID, @Location, @Batch" & vbNewLine
        sqlUpdateQry &= " END" & vbNewLine
        sqlUpdateQry &= " END" & vbNewLine
        sqlUpdateQry &= " CLOSE PROCESS_CURSOR" & vbNewLine
        sqlUpdateQry &= " DEALLOCATE PROCESS_CURSOR" & vbNewLine

        'PROCESS QUERY
        Try
            ' The 300-second timeout covers the whole cursor loop, which can be long when no item
            ' filter is given.
            sqlUpdate = New System.Data.SqlClient.SqlCommand(sqlUpdateQry, sqlCon) With {.CommandTimeout = 300}
            sqlUpdate.Parameters.AddWithValue("@FilterItemID", If(strItemID, ""))
            sqlUpdate.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            intResult = sqlUpdate.ExecuteNonQuery
            ' The affected-row count is discarded; callers only get 1 or 0.
            intResult = 1
        Catch ex As Exception
            intResult = 0
            MessageBox.Show("An error occurred in function 'UpdateStockBalances':" & vbNewLine & ex.Message, strAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        sqlCon.Close()

        Return intResult
    End Function

    ''' <summary>
    ''' Sets ITEMS.TOTAL_STOCK from STOCK_BALANCE, so it should run after UpdateStockBalances when
    ''' both are needed. Errors go to the console and a warning box; nothing is returned.
    ''' </summary>
    Public Shared Sub UpdateTotalStockFigure(ByVal dl As clsDatabaseLogon, ByVal strAppAndVersion As String, _
                                             ByVal strItemID As String)

        Dim intResult As Integer = 0
        Dim sqlUpdateQry As String
        Dim sqlUpdate As System.Data.SqlClient.SqlCommand

        'DECLARE VARIABLES
        Dim sqlCon As New System.Data.SqlClient.SqlConnection With {.ConnectionString = dl.ConnectString}
        sqlCon.Open()

        sqlUpdateQry = "DECLARE @ItemID VARCHAR(40)" & vbNewLine

        sqlUpdateQry &= " DECLARE PROCESS_CURSOR CURSOR FOR " & vbNewLine
        sqlUpdateQry &= " SELECT DISTINCT ITEM_ID" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_TRANSACTIONS " & vbNewLine
        sqlUpdateQry &= " WHERE COMPANY = @CompanyCode" & vbNewLine

        ' Nothing or "" means every item of the company that has transactions.
        If strItemID <> "" Then
            sqlUpdateQry &= " AND ITEM_ID = @FilterItemID" & vbNewLine
        End If

        sqlUpdateQry &= " OPEN PROCESS_CURSOR" & vbNewLine
        sqlUpdateQry &= " FETCH NEXT FROM PROCESS_CURSOR INTO @ItemID" & vbNewLine
        sqlUpdateQry &= " WHILE (@@fetch_status <> -1)" & vbNewLine
        sqlUpdateQry &= " BEGIN" & vbNewLine
        sqlUpdateQry &= " IF (@@fetch_status <> -2)" & vbNewLine
        sqlUpdateQry &= " BEGIN" & vbNewLine

        ' Only locations whose FREE_STOCK is 'Y' or NULL are summed. Locations with no
        ' STOCK_LOCATIONS row drop out of the inner join. Balances of 10 ('Y'), 5 (NULL) and 3
        ' ('N') give 15. An item with no balance rows gets 0.
        sqlUpdateQry &= " UPDATE DSDBA.ITEMS" & vbNewLine
        sqlUpdateQry &= " SET TOTAL_STOCK = " & vbNewLine
        sqlUpdateQry &= " (SELECT ISNULL((SELECT SUM(SB.QUANTITY)" & vbNewLine
        sqlUpdateQry &= " FROM DSDBA.STOCK_BALANCE SB" & vbNewLine
        sqlUpdateQry &= " INNER JOIN DSDBA.STOCK_LOCATIONS SL" & vbNewLine
        sqlUpdateQry &= " ON SB.COMPANY = SL.COMPANY" & vbNewLine
        sqlUpdateQry &= " AND SB.STOCK_LOCATION = SL.STOCK_LOCATION" & vbNewLine
        sqlUpdateQry &= " WHERE SB.ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND SB.COMPANY = @CompanyCode" & vbNewLine
        ' This fragment has no trailing newline, but the next one starts with a space, so WHERE
        ' stays a separate word.
        sqlUpdateQry &= " AND ISNULL(SL.FREE_STOCK,'Y') = 'Y'),0))"

        sqlUpdateQry &= " WHERE ITEM_ID = @ItemID" & vbNewLine
        sqlUpdateQry &= " AND COMPANY = @CompanyCode" & vbNewLine

        sqlUpdateQry &= " FETCH NEXT FROM PROCESS_CURSOR INTO @ItemID" & vbNewLine
        sqlUpdateQry &= " END" & vbNewLine
        sqlUpdateQry &= " END" & vbNewLine
        sqlUpdateQry &= " CLOSE PROCESS_CURSOR" & vbNewLine
        sqlUpdateQry &= " DEALLOCATE PROCESS_CURSOR" & vbNewLine

        'PROCESS QUERY
        Try
            sqlUpdate = New System.Data.SqlClient.SqlCommand(sqlUpdateQry, sqlCon) With {.CommandTimeout = 300}
            sqlUpdate.Parameters.AddWithValue("@FilterItemID", If(strItemID, ""))
            sqlUpdate.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            sqlUpdate.ExecuteNonQuery()
        Catch ex As Exception
            Console.WriteLine(strItemID & " - " & ex.Message)
            MessageBox.Show("An error occurred in function 'UpdateTotalStockFigure':" & vbNewLine & ex.Message, strAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

        sqlCon.Close()

    End Sub

    ''' <summary>
    ''' Queries and updates the relevant fields in the parent document lines
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strDocumentNo">
    ''' The document being updated
    ''' </param>
    ''' <param name="strParentDocumentNo">
    ''' The parent document number
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateParentDocsFromReturnOrCanx(ByVal dl As clsDatabaseLogon, _
                ByVal strDocumentNo As String, ByVal strParentDocumentNo As String, _
                ByVal blnCancelledGoods As Boolean, ByVal blnCancelledReturn As Boolean) As Boolean

        ' The parent comes from the child's own ParentDocumentNo.
        Dim blnReturn As Boolean = False
        'set up new database connection
        Dim docChild As New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = strDocumentNo}
        Dim objItemChild As clsTaltavelDocumentItem
        Dim docParent As clsTaltavelDocument
        Dim objItemParent As clsTaltavelDocumentItem
        Dim docGrandparent As clsTaltavelDocument
        Dim objItemGrandparent As clsTaltavelDocumentItem

        'try to retrieve the child in order to update it
        If docChild.Retrieve() = False Then
            'something went wrong
            Return blnReturn
        End If

        'load the child's items too
        If docChild.LoadItemsFromDatabase() = False Then
            'something went wrong
            Return blnReturn
        End If

        'set up new database connection
        docParent = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = docChild.ParentDocumentNo}

        'try to retrieve the parent in order to update it
        If docParent.Retrieve() = False Then
            'something went wrong
            Return blnReturn
        End If

        'load the parent's items to
        If docParent.LoadItemsFromDatabase() = False Then
            'something went wrong
            Return blnReturn
        End If

        ' Lines match on ItemId, and on the parent's ReplicaItemSeq equalling the child's
        ' ParentItemSeq.
        For Each objItemChild In docChild.DocumentItems
            For Each objItemParent In docParent.DocumentItems
                If objItemParent.ItemId = objItemChild.ItemId Then
                    If objItemParent.ReplicaItemSeq = objItemChild.ParentItemSeq Then
                        'check to see whether the document was a return or cancelled goods
                        If blnCancelledGoods Then
                            ' blnCancelledGoods takes precedence over blnCancelledReturn. With
                            ' neither set, the child counts as a return. Returned 2 plus a child
                            ' delivering 3 gives 5, and cancelling that return brings it back to
                            ' 2.
                            objItemParent.DeliveredQuantity -= objItemChild.DeliveredQuantity
                        ElseIf blnCancelledReturn Then
                            objItemParent.ReturnedQuantity -= objItemChild.DeliveredQuantity
                        Else
                            objItemParent.ReturnedQuantity += objItemChild.DeliveredQuantity
                        End If
                        ' Lines are saved one at a time, so a False here follows earlier lines
                        ' already saved.
                        If objItemParent.Save = False Then
                            'something went wrong
                            Return blnReturn
                        End If
                    End If
                End If
            Next
        Next

        'as the invoices are usually 1-1 and 1 then it is possible
        'that there is a grandparent (DSP/GRN/GRE/GRC) that needs updating so
        'try here by simulating a children load for the parent document
        'set up new database connection
        docGrandparent = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = docParent.ParentDocumentNo}

        'try to retrieve the grandparent in order to update it
        If docGrandparent.Retrieve() = False Then
            'something went wrong
        Else
            'load the grandparent's items to
            If docGrandparent.LoadItemsFromDatabase() = False Then
                'something went wrong
                Return blnReturn
            End If
        End If

        ' A grandparent that cannot be retrieved does not give False; only a failed item load
        ' after a successful retrieve does. Grandparent lines match on the same child
        ' ParentItemSeq and get the same adjustment.
        For Each objItemChild In docChild.DocumentItems
            For Each objItemGrandparent In docGrandparent.DocumentItems
                If objItemGrandparent.ItemId = objItemChild.ItemId Then
                    If objItemGrandparent.ReplicaItemSeq = objItemChild.ParentItemSeq Then
                        'check to see whether the document was a return or cancelled goods
                        If blnCancelledGoods Then
                            objItemGrandparent.DeliveredQuantity -= objItemChild.DeliveredQuantity
                        ElseIf blnCancelledReturn Then
                            objItemGrandparent.ReturnedQuantity -= objItemChild.DeliveredQuantity
                        Else
                            objItemGrandparent.ReturnedQuantity += objItemChild.DeliveredQuantity
                        End If
                        If objItemGrandparent.Save = False Then
                            'something went wrong
                            Return blnReturn
                        End If
                    End If
                End If
            Next
        Next

        'success
        blnReturn = True

        'dispose of everything
        docChild = Nothing
        objItemChild = Nothing
        docParent = Nothing
        objItemParent = Nothing
        docGrandparent = Nothing
        objItemGrandparent = Nothing

        Return blnReturn
    End Function

    ''' <summary>
    ''' Queries and updates the relevant fields in the parent document lines
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strDocumentNo">
    ''' The document being updated
    ''' </param>
    ''' <param name="strMatched">
    ''' 
    ''' </param>
    ''' <param name="blnMultiSource">
    ''' 
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateParentDocsFromInvoice(ByVal dl As clsDatabaseLogon, _
                                         ByVal strDocumentNo As String, _
                                         ByRef strMatched As String, _
                                         ByVal blnMultiSource As Boolean) As Boolean

        ' Each parent line and header is saved as it is changed, so a False return can follow
        ' updates already written. Running this twice for the same invoice adds its quantities
        ' twice.
        Dim blnReturn As Boolean = False
        'rare cases have the parent duplicated in the DSPs and/or the GRNs
        'set up new database connection
        Dim docChild As clsTaltavelDocument
        Dim objItemChild As clsTaltavelDocumentItem
        Dim docParent As clsTaltavelDocument
        Dim objItemParent As clsTaltavelDocumentItem
        Dim docGrandParent As clsTaltavelDocument
        Dim objItemGrandParent As clsTaltavelDocumentItem
        Dim strChildDocType As String = ""
        Dim strSearchList As String = ""
        Dim blnUseParent As Boolean = False
        Dim dsDocuments As DataSet
        Dim intDocCount As Int16 = 0
        Dim intCount As Int16
        Dim drDocument As DataRow
        Dim strDocuments(1) As String
        Dim strDocTypes(1) As String
        Dim dblDocQuantity As Double
        Dim blnIsInvoiceComplete As Boolean
        Dim strReplacementValue As String
        Dim strProcessedParents() As String
        Dim intProcesseParentCount As Integer = 0

        ' strMatched is always reset first, so a False return leaves it at "N" unless a save had
        ' already set it.
        strMatched = "N"
        'see if it's been processed
        ReDim strProcessedParents(intProcesseParentCount)
        ' The processed list starts with one empty entry, so the ReDim Preserve and the search
        ' below always have an array to work on.
        strProcessedParents(intProcesseParentCount) = ""
        docChild = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = strDocumentNo}

        'try to retrieve the child in order to update it
        If docChild.Retrieve() = False Then
            'something went wrong
            Return blnReturn
        End If

        'load the child's items too
        If docChild.LoadItemsFromDatabase() = False Then
            'something went wrong
            Return blnReturn
        End If

        'establish which invoice is being dealt with
        strChildDocType = docChild.DocumentType
        ' Each invoice type looks for its own pair of related types, and PC searches through the
        ' parent flag. Any other type returns False before anything is changed.
        Select Case strChildDocType
            Case "SI"
                'customer invoice
                'may need to check for direct customer invoices
                '(not sales invoices) for future upgrades
                strSearchList = "('DS','SO')"
            Case "PI"
                'supplier invoice
                strSearchList = "('GR','PO')"
            Case "SC"
                'customer credit note
                strSearchList = "('CR','DS')"
            Case "PC"
                'supplier credit note
                strSearchList = "('SR','GR')"
                blnUseParent = True
            Case Else
                'wrong type
                Return blnReturn
        End Select

        'now find the related document(s) by checking what the
        'parent document generated
        dsDocuments = clsDocumentXref.GetRelatedDocuments(dl, strDocumentNo, strSearchList, blnUseParent, False, False, False)

        'get out if there are no children
        If dsDocuments Is Nothing Then
            ' Having no related documents is not an error; True is returned with nothing changed.
            blnReturn = True
            Return blnReturn
        End If

        'extract the child documents into string or string array
        intDocCount = dsDocuments.Tables(0).Rows.Count

        'get out if there are no children after all
        If intDocCount = 0 Then
            blnReturn = True
            Return blnReturn
        End If

        'collect the preceding document details (if any)
        For intCount = 0 To intDocCount - 1
            ' strDocuments(0) is the related document. strDocuments(1) is its parent_document_no,
            ' but only for the delivery or return type that matches the invoice: DS for SI, GR for
            ' PI, CR for SC and SR for PC.
            drDocument = dsDocuments.Tables(0).Rows(intCount)
            'document numbers
            strDocuments(0) = drDocument("document_no")
            'document types
            strDocTypes(0) = drDocument("document_type")
            Select Case strChildDocType
                Case "SI"
                    Select Case strDocTypes(0)
                        Case "DS"
                            'see if there is a grandparent GRN/GRE/GRC
                            If drDocument.IsNull("parent_document_no") = False Then
                                strDocuments(1) = drDocument("parent_document_no")
                            Else
                                strDocuments(1) = ""
                            End If
                        Case Else
                            'safe to assume this was directly linked to a SO
                    End Select
                Case "PI"
                    Select Case strDocTypes(0)
                        Case "GR"
                            'see if there is a grandparent SRN/SRE/SRC
                            If drDocument.IsNull("parent_document_no") = False Then
                                strDocuments(1) = drDocument("parent_document_no")
                            Else
                                strDocuments(1) = ""
                            End If
                        Case Else
                            'safe to assume this was directly linked to a SO
                    End Select
                Case "SC"
                    Select Case strDocTypes(0)
                        Case "CR"
                            'see if there is a grandparent CRN/CRE/CRC
                            If drDocument.IsNull("parent_document_no") = False Then
                                strDocuments(1) = drDocument("parent_document_no")
                            Else
                                strDocuments(1) = ""
                            End If
                        Case Else
                            'safe to assume this was directly linked to a SO
                    End Select
                Case "PC"
                    Select Case strDocTypes(0)
                        Case "SR"
                            'see if there is a grandparent SRQ/SRE/SRC
                            If drDocument.IsNull("parent_document_no") = False Then
                                strDocuments(1) = drDocument("parent_document_no")
                            Else
                                strDocuments(1) = ""
                            End If
                        Case Else
                            'safe to assume this was directly linked to a SO
                    End Select
                Case Else
                    'wrong type
                    Return blnReturn
            End Select

            'so we've got zero, one 0r two documents preceding the invoice
            If strDocuments(0) <> "" Then
                'one or two
                'set up new database connection
                docParent = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                    .Company = dl.CompanyCode, .DocumentNo = strDocuments(0)}

                'try to retrieve the parent in order to update it
                If docParent.Retrieve() = False Then
                    'something went wrong
                    Return blnReturn
                End If

                'load the parent's items too
                If docParent.LoadItemsFromDatabase() = False Then
                    'something went wrong
                    Return blnReturn
                End If

                'check whether the inv is complete or not as we find items
                blnIsInvoiceComplete = True
                'now parse items together
                For Each objItemChild In docChild.DocumentItems
                    'cool must be one or two
                    dblDocQuantity = objItemChild.Quantity

                    For Each objItemParent In docParent.DocumentItems
                        If objItemParent.ItemId = objItemChild.ItemId Then
                            If objItemParent.ReplicaItemSeq = objItemChild.ParentItemSeq Then
                                ' The invoice line's Quantity is added to the related line that
                                ' has the same ItemId and whose ReplicaItemSeq equals the invoice
                                ' line's ParentItemSeq.
                                objItemParent.InvoicedQuantity += dblDocQuantity
                                'need to set the status also
                                'but only for sales & purchase invoices
                                'NOT credit notes
                                If strDocTypes(0) = "SO" Or strDocTypes(0) = "PO" Then
                                    If objItemParent.InvoicedQuantity >= objItemParent.Quantity Then
                                        objItemParent.InvoiceStatus = "ID"
                                    Else
                                        objItemParent.InvoiceStatus = "IP"
                                        blnIsInvoiceComplete = False
                                    End If
                                Else
                                    'pretty much definately a DSP/GRN
                                    If objItemParent.InvoicedQuantity >= objItemParent.DeliveredQuantity Then
                                        objItemParent.InvoiceStatus = "IV"
                                    Else
                                        objItemParent.InvoiceStatus = "PI"
                                        blnIsInvoiceComplete = False
                                    End If
                                End If
                                If objItemParent.Save = False Then
                                    'something went wrong
                                    Return blnReturn
                                End If
                            End If
                        End If
                    Next
                Next

                'now go through items again to set the return value
                For Each objItemParent In docParent.DocumentItems
                    ' The header is complete only if every line is ID or IV, including lines this
                    ' invoice did not touch.
                    Select Case objItemParent.InvoiceStatus
                        Case "ID", "IV"
                            'this item is completely invoiced so can be ignored
                        Case Else
                            'this item is not fully invoiced so need to update the rtn value
                            blnIsInvoiceComplete = False
                    End Select
                Next

                If blnIsInvoiceComplete = True Then
                    docParent.InvoiceStatus = "IV"
                    'set the matched field too
                    'only for supplier documents
                    If strChildDocType = "PI" Or strChildDocType = "PC" Then
                        ' Matched is set only for supplier invoices and credit notes. strMatched
                        ' reports "Y" only when the related document is an order.
                        docParent.Matched = "Y"
                        If strDocTypes(0) = "SO" Or strDocTypes(0) = "PO" Then
                            strMatched = "Y"
                        Else
                            'must be a DSP/GRN
                            'will it be this simple?
                        End If
                    End If
                Else
                    docParent.InvoiceStatus = "PI"
                End If

                'if we've got this far we can save the parent
                If docParent.Save() = False Then
                    'omg - something went wrong
                    If dl.TestMode Then
                        ' The save error is shown only in test mode; otherwise the caller just
                        ' gets False.
                        MessageBox.Show("Test mode - error saving parent: " & docParent.ErrorMessage, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    Return blnReturn
                End If
                'add to the string list
                intProcesseParentCount += 1
                ReDim Preserve strProcessedParents(intProcesseParentCount)
                strProcessedParents(intProcesseParentCount) = strDocuments(0)
            End If

            If strDocuments(1) <> "" Then
                'strProcessed parent should now hold processed GPs
                'so need to work out if this one has already been processed
                'and then update accordingly
                Dim blnAlreadyUpdated As Boolean = FenbeNix.Net.ssStrings.ssIsInStringArray(strDocuments(1), strProcessedParents)
                '...and only two (GP)
                'set up new database connection
                docGrandParent = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                    .Company = dl.CompanyCode, .DocumentNo = strDocuments(1)}

                'try to retrieve the parent in order to update it
                If docGrandParent.Retrieve() = False Then
                    'something went wrong
                    Return blnReturn
                End If

                'load the parent's items too
                If docGrandParent.LoadItemsFromDatabase() = False Then
                    'something went wrong
                    Return blnReturn
                End If
                'check if the parents's invoice is complete
                'check whether the inv is complete or not as we find items
                blnIsInvoiceComplete = True
                'now parse items together
                For Each objItemChild In docChild.DocumentItems
                    'cool must be one or two
                    dblDocQuantity = objItemChild.Quantity
                    For Each objItemGrandParent In docGrandParent.DocumentItems
                        If objItemGrandParent.ItemId = objItemChild.ItemId Then
                            If objItemGrandParent.ReplicaItemSeq = objItemChild.ParentItemSeq Then
                                ' When this grandparent number is already in the processed list,
                                ' the quantity is not added again. Line statuses and the header
                                ' are still recomputed and saved.
                                If blnAlreadyUpdated = False Then
                                    objItemGrandParent.InvoicedQuantity += dblDocQuantity
                                End If

                                'need to set the status also
                                If objItemGrandParent.InvoicedQuantity >= objItemGrandParent.Quantity Then
                                    ' Grandparent lines are compared with their ordered Quantity,
                                    ' not with delivered.
                                    objItemGrandParent.InvoiceStatus = "IV"
                                Else
                                    objItemGrandParent.InvoiceStatus = "PI"
                                    blnIsInvoiceComplete = False
                                End If
                                If objItemGrandParent.Save = False Then
                                    'something went wrong
                                    Return blnReturn
                                End If
                            End If
                        End If
                    Next
                Next

                'now go through items again to set the return value
                For Each objItemGrandParent In docGrandParent.DocumentItems
                    ' The grandparent header needs every line at IV to count as complete.
                    Select Case objItemGrandParent.InvoiceStatus
                        Case "IV"
                            'this item is completely invoiced so can be ignored
                        Case Else
                            'this item is not fully invoiced so need to update the rtn value
                            blnIsInvoiceComplete = False
                    End Select
                Next

                If blnIsInvoiceComplete = True Then
                    docGrandParent.InvoiceStatus = "IV"
                    'set the matched field too
                    'only for supplier documents
                    If strChildDocType = "PI" Or strChildDocType = "PC" Then
                        docGrandParent.Matched = "Y"
                        ' For supplier documents strMatched becomes "Y" whenever the grandparent
                        ' ends fully invoiced, whatever the related type.
                        strMatched = "Y"
                    End If
                Else
                    docGrandParent.InvoiceStatus = "PI"
                End If

                'if we've got this far we can save the parent
                If docGrandParent.Save() = False Then
                    'omg - something went wrong
                    Return blnReturn
                End If
                'add to the already processed list
                intProcesseParentCount += 1
                ReDim Preserve strProcessedParents(intProcesseParentCount)
                ' Recording the grandparent lets a later related document that shares it skip
                ' adding the quantity a second time.
                strProcessedParents(intProcesseParentCount) = strDocuments(1)
            End If
        Next

        'success
        blnReturn = True

        'dispose of everything
        docChild = Nothing
        objItemChild = Nothing
        docParent = Nothing
        objItemParent = Nothing
        docGrandParent = Nothing
        objItemGrandParent = Nothing
        dsDocuments = Nothing

        Return blnReturn
    End Function

    ''' <summary>
    ''' Rebuilds delivered, returned and invoiced totals and statuses for the start document and its
    ''' related documents, then sets Matched for fully invoiced purchase orders. It returns False
    ''' only when a document or its items cannot be loaded; every other outcome returns True, with
    ''' strResult saying what happened.
    ''' </summary>
    Public Shared Function UpdateDocumentQuantitiesAndStatus(ByVal dl As clsDatabaseLogon, _
                                        ByVal strDocumentNo As String, ByVal blnCheckUsingParents As Boolean, _
                                        ByRef strResult As String) As Boolean

        Dim blnReturn As Boolean = False
        Dim blnIsFirstDocDeliveryNote As Boolean
        Dim docFirstLevel As clsTaltavelDocument
        Dim objItemFirstLevel As clsTaltavelDocumentItem
        Dim docSecondLevel As clsTaltavelDocument
        Dim objItemSecondLevel As clsTaltavelDocumentItem
        Dim docThirdLevel As clsTaltavelDocument
        Dim objThirdLevelItem As clsTaltavelDocumentItem
        Dim strOriginalDocType As String
        Dim strFirstChildDocType As String = ""
        Dim strSecondChildDocType As String = ""
        Dim strSearchListFirstLevels As String = ""
        Dim strSearchListSecondLevels As String = ""
        Dim blnUseParents As Boolean = False
        Dim blnUseParentsForSpecialCase As Boolean = False
        Dim dsFirstLevels As DataSet = Nothing
        ' The counts are Int16, so a table of more than 32767 rows overflows on assignment and
        ' throws to the caller.
        Dim intFirstLevelCount As Int16 = 0
        Dim intCount1 As Int16
        Dim drFirstLevels As DataRow
        Dim strFirstLevels As String
        Dim strFirstLevelTypes As String
        Dim dsSecondLevels As DataSet = Nothing
        Dim intSecondLevelCount As Int16 = 0
        Dim intCount2 As Int16
        Dim drSecondLevels As DataRow
        Dim strSecondLevels As String
        Dim strSecondLevelTypes As String
        Dim dsThirdLevel As DataSet = Nothing
        Dim intThirdLevelCount As Int16 = 0
        Dim intCount3 As Int16
        Dim drThirdLevel As DataRow
        Dim strThirdLevels As String
        Dim strThirdLevelTypes As String

        Dim intDeliveryState As Integer
        Dim intInvoiceState As Integer
        Dim blnItemOutstanding As Boolean
        Dim blnDeliveriesOutstanding As Boolean
        Dim blnSetToComplete As Boolean
        Dim blnChildrenOutstanding As Boolean
        Dim blnSetInvoicesToComplete As Boolean
        Dim blnGrandChildrenOutstanding As Boolean

        Dim lngLoop As Int16

        'set up the counters
        Dim arrCounters(3) As Integer
        ' arrCounters holds four slots (0 to 3); only 0 to 2 are zeroed and used.
        For lngLoop = 0 To 2
            arrCounters(lngLoop) = 0
        Next

        'init the create matched document no string
        Dim blnMatched As Boolean = False

        'set up new database connection
        docFirstLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = strDocumentNo}

        'try to retrieve the child in order to update it
        If docFirstLevel.Retrieve() = False Then
            'something went wrong
            strResult = "Cannot find start document."
            ' Each early return sets strResult and returns False. Lines and documents saved before
            ' the failure stay saved.
            Return blnReturn
        End If

        'load the child's items too
        If docFirstLevel.LoadItemsFromDatabase() = False Then
            'something went wrong
            strResult = "Cannot find start document items."
            Return blnReturn
        End If

        'establish which document is being dealt with
        blnIsFirstDocDeliveryNote = False
        strOriginalDocType = docFirstLevel.DocumentType

        ' SO and PO look for deliveries and returns first, then invoices. Delivery and return
        ' notes skip the first level and only look up direct PI and PC documents, for sales-side
        ' notes too.
        Select Case strOriginalDocType
            Case "SO"
                'sales (customer) order
                strSearchListFirstLevels = "('DS','CR')"
                strSearchListSecondLevels = "('SI','SC')"
            Case "PO"
                'purchase (supplier) order
                strSearchListFirstLevels = "('GR','SR')"
                strSearchListSecondLevels = "('PI','PC')"
            Case "DS", "CR", "GR", "SR"
                'delivery[s] or returns into stock
                blnIsFirstDocDeliveryNote = True
                strSearchListFirstLevels = "('')"
                strSearchListSecondLevels = "('PI','PC')"
            Case Else
                'uknown so get out
                strResult = "Unknown start document type."
                Return blnReturn
        End Select

        If blnIsFirstDocDeliveryNote = False Then
            'now find the related document(s) by checking what the
            'parent document generated
            If blnCheckUsingParents Then
                dsFirstLevels = clsDocumentXref.GetRelatedDocuments(dl, strDocumentNo, strSearchListFirstLevels, blnUseParents, True, False, False)
            Else
                dsFirstLevels = clsDocumentXref.GetRelatedDocuments(dl, strDocumentNo, strSearchListFirstLevels, blnUseParents, False, False, False)
            End If

            'reset the ordered and delivered quantities
            'this will be aggregated with DSP/GRN/CRN/SRN
            For Each objItemFirstLevel In docFirstLevel.DocumentItems
                objItemFirstLevel.DeliveredQuantity = 0
                objItemFirstLevel.ReturnedQuantity = 0
                objItemFirstLevel.InvoicedQuantity = 0
            Next

            'get out if there are no children
            If dsFirstLevels Is Nothing = False Then

                blnUseParentsForSpecialCase = True

                'extract the first level children documents
                intFirstLevelCount = dsFirstLevels.Tables(0).Rows.Count
                If intFirstLevelCount > 0 Then
                    'leetle sleight of hand here
                    'we assume that all the grandchildren
                    'are the same type (will it always be so??)
                    'firstly update each document and all its children

                    'collect the preceding document details (if any)
                    For intCount1 = 0 To intFirstLevelCount - 1
                        drFirstLevels = dsFirstLevels.Tables(0).Rows(intCount1)
                        'document numbers
                        strFirstLevels = drFirstLevels("DOCUMENT_NO")
                        'document types
                        strFirstLevelTypes = drFirstLevels("DOCUMENT_TYPE")

                        'now find the related document(s) by checking what the
                        'first child document generated
                        If blnCheckUsingParents Then
                            dsSecondLevels = clsDocumentXref.GetRelatedDocuments(dl, strFirstLevels, strSearchListSecondLevels, blnUseParents, True, True, False)
                        Else
                            dsSecondLevels = clsDocumentXref.GetRelatedDocuments(dl, strFirstLevels, strSearchListSecondLevels, blnUseParents, False, False, False)
                        End If

                        'set up new database connection
                        docSecondLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                            .Company = dl.CompanyCode, .DocumentNo = strFirstLevels}

                        'try to retrieve the second child in order to update it
                        If docSecondLevel.Retrieve() = False Then
                            'something went wrong
                            strResult = "Missing child document: " & strFirstLevels & "."
                            Return blnReturn
                        End If

                        'load the child's items too
                        If docSecondLevel.LoadItemsFromDatabase() = False Then
                            'something went wrong
                            strResult = "Missing child document items for: " & strFirstLevels & "."
                            Return blnReturn
                        End If

                        'reset the invoiced quantities
                        For Each objItemSecondLevel In docSecondLevel.DocumentItems
                            ' Delivery lines get their invoiced totals rebuilt from the grandchild
                            ' invoices below, so they start from zero here.
                            objItemSecondLevel.InvoicedQuantity = 0
                        Next

                        ' These flags are reset for each delivery document. blnChildrenOutstanding
                        ' stays True only while no line has any invoicing.
                        ' blnGrandChildrenOutstanding stays True only while every line seen is
                        ' fully invoiced. Together they pick the header code below.
                        blnChildrenOutstanding = True
                        blnSetInvoicesToComplete = True
                        blnGrandChildrenOutstanding = True
                        'read through the items and update those that match
                        'in both child documents to the current parent item
                        'that way the child qty totals are parsed into the parent
                        For Each objItemFirstLevel In docFirstLevel.DocumentItems
                            For Each objItemSecondLevel In docSecondLevel.DocumentItems
                                If objItemFirstLevel.ItemId = objItemSecondLevel.ItemId Then
                                    ' Here an order line and a delivery line match when they share
                                    ' ItemId and ReplicaItemSeq. Grandchild and direct invoice
                                    ' lines are matched on ParentItemSeq instead.
                                    If objItemFirstLevel.ReplicaItemSeq = objItemSecondLevel.ReplicaItemSeq Then

                                        'update the parent order here with the total delivered
                                        'or return quantity depending on the document type
                                        'in the item object
                                        'if clause added to correctly set returns etc.
                                        'on the original parent order line
                                        Select Case strFirstLevelTypes
                                            ' DS and GR add to delivered. CR and SR move the
                                            ' quantity from delivered to returned. For an order
                                            ' line of 10, a GR of 6 and an SR of 2 give delivered
                                            ' 4 and returned 2.
                                            Case "DS", "GR"
                                                'this is straightforward
                                                objItemFirstLevel.DeliveredQuantity += objItemSecondLevel.DeliveredQuantity
                                            Case "CR"
                                                'returns means that we need to add to the
                                                'returned quantity on the original order
                                                'but thake off the delivered quantity
                                                objItemFirstLevel.DeliveredQuantity -= objItemSecondLevel.DeliveredQuantity
                                                objItemFirstLevel.ReturnedQuantity += objItemSecondLevel.DeliveredQuantity
                                            Case "SR"
                                                objItemFirstLevel.DeliveredQuantity -= objItemSecondLevel.DeliveredQuantity
                                                objItemFirstLevel.ReturnedQuantity += objItemSecondLevel.DeliveredQuantity
                                        End Select

                                        'now update the invoices for the grandchildren
                                        If dsSecondLevels Is Nothing = False Then
                                            intSecondLevelCount = dsSecondLevels.Tables(0).Rows.Count
                                            If intSecondLevelCount > 0 Then
                                                For intCount2 = 0 To intSecondLevelCount - 1
                                                    ' Each grandchild document is fetched and loaded
                                                    ' again for every matched pair of order line and
                                                    ' delivery line.
                                                    drSecondLevels = dsSecondLevels.Tables(0).Rows(intCount2)
                                                    'document numbers
                                                    strSecondLevels = drSecondLevels("DOCUMENT_NO")
                                                    'document types
                                                    strSecondLevelTypes = drSecondLevels("DOCUMENT_TYPE")

                                                    'set up new database connection
                                                    docThirdLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                                                        .Company = dl.CompanyCode, .DocumentNo = strSecondLevels}

                                                    'try to retrieve the grandchild in order to update it
                                                    If docThirdLevel.Retrieve() = False Then
                                                        'something went wrong
                                                        strResult = "Missing Grandchild document: " & strSecondLevels & "."
                                                        Return blnReturn
                                                    End If

                                                    'load the grandchild's items too
                                                    If docThirdLevel.LoadItemsFromDatabase() = False Then
                                                        'something went wrong
                                                        strResult = "Missing Grandchild document items for: " & strSecondLevels & "."
                                                        Return blnReturn
                                                    End If

                                                    For Each objThirdLevelItem In docThirdLevel.DocumentItems
                                                        If objItemSecondLevel.ItemId = objThirdLevelItem.ItemId Then
                                                            If objItemSecondLevel.ReplicaItemSeq = objThirdLevelItem.ParentItemSeq Then
                                                                'need to update both the parent and child item
                                                                Select Case strSecondLevelTypes
                                                                    ' SI and PI add the invoice line quantity to both
                                                                    ' the order line and the delivery line. SC and PC
                                                                    ' subtract it from both. Any other type changes
                                                                    ' nothing.
                                                                    Case "SI", "PI"
                                                                        objItemFirstLevel.InvoicedQuantity += objThirdLevelItem.Quantity
                                                                        objItemSecondLevel.InvoicedQuantity += objThirdLevelItem.Quantity
                                                                    Case "SC", "PC"
                                                                        objItemFirstLevel.InvoicedQuantity -= objThirdLevelItem.Quantity
                                                                        objItemSecondLevel.InvoicedQuantity -= objThirdLevelItem.Quantity
                                                                End Select
                                                            End If
                                                        End If
                                                    Next
                                                    ' This counter grows once per grandchild document
                                                    ' for each matched line pair, not once per document.
                                                    ' The matched check further down compares it with
                                                    ' intSecondLevelCount.
                                                    arrCounters(2) += 1
                                                Next
                                            End If
                                        End If
                                    End If
                                End If

                                'now we need to update the invoice status of the child line
                                intInvoiceState = 0
                                ' The invoice state is 0 when nothing is invoiced or credits have
                                ' taken the total to zero or below. It is 1 when the total is
                                ' above zero but below Quantity, and 2 once it reaches Quantity.
                                ' For a line of 10, invoiced 4 gives 1, and invoiced 10 or 12
                                ' gives 2.
                                If objItemSecondLevel.InvoicedQuantity > 0 Then
                                    intInvoiceState = 1
                                    If objItemSecondLevel.InvoicedQuantity >= objItemSecondLevel.Quantity Then
                                        intInvoiceState = 2
                                    End If
                                End If
                                Select Case intInvoiceState
                                    Case 0
                                        'nothing yet
                                        blnGrandChildrenOutstanding = False
                                        objItemSecondLevel.InvoiceStatus = ""
                                    Case 1
                                        'partially invoiced
                                        blnChildrenOutstanding = False
                                        blnGrandChildrenOutstanding = False
                                        Select Case strFirstLevelTypes
                                            Case "DS", "GR"
                                                objItemSecondLevel.InvoiceStatus = "PI"
                                            Case "CR", "SR"
                                                objItemSecondLevel.InvoiceStatus = "PC"
                                        End Select
                                    Case 2
                                        'fully invoiced
                                        blnChildrenOutstanding = False
                                        Select Case strFirstLevelTypes
                                            Case "DS", "GR"
                                                objItemSecondLevel.InvoiceStatus = "IV"
                                            Case "CR", "SR"
                                                objItemSecondLevel.InvoiceStatus = "CR"
                                        End Select
                                End Select
                                objItemSecondLevel.Save()
                            Next  'child lines
                        Next  'order lines

                        'finally update the main child header too
                        If blnChildrenOutstanding Then
                            docSecondLevel.InvoiceStatus = "UI"
                        Else
                            If blnGrandChildrenOutstanding Then
                                Select Case strFirstLevelTypes
                                    Case "DS", "GR"
                                        docSecondLevel.InvoiceStatus = "IV"
                                    Case "CR", "SR"
                                        docSecondLevel.InvoiceStatus = "CR"
                                End Select
                                ' arrCounters(1) counts delivery documents whose header ended
                                ' fully invoiced in the first pass. Direct invoices are added to
                                ' the same counter further down.
                                arrCounters(1) += 1
                            Else
                                Select Case strFirstLevelTypes
                                    Case "DS", "GR"
                                        docSecondLevel.InvoiceStatus = "PI"
                                    Case "CR", "SR"
                                        docSecondLevel.InvoiceStatus = "PC"
                                End Select
                            End If
                        End If
                        docSecondLevel.Save()
                    Next  'first child loop (delivery notes)

                    'now recheck each child header against its saved lines
                    For intCount1 = 0 To intFirstLevelCount - 1
                        drFirstLevels = dsFirstLevels.Tables(0).Rows(intCount1)
                        blnChildrenOutstanding = True
                        blnSetInvoicesToComplete = True
                        blnGrandChildrenOutstanding = True
                        'document numbers
                        strFirstLevels = drFirstLevels("DOCUMENT_NO")
                        'document types
                        strFirstLevelTypes = drFirstLevels("DOCUMENT_TYPE")

                        'now retrieve the document again
                        docSecondLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                            .Company = dl.CompanyCode, .DocumentNo = strFirstLevels}

                        docSecondLevel.Retrieve()
                        docSecondLevel.LoadItemsFromDatabase()

                        For Each objItemSecondLevel In docSecondLevel.DocumentItems
                            Select Case objItemSecondLevel.InvoiceStatus
                                Case "", "UI"
                                    'nothing yet
                                    blnGrandChildrenOutstanding = False
                                Case "PI", "IP", "PC"
                                    'partially invoiced
                                    blnChildrenOutstanding = False
                                    blnGrandChildrenOutstanding = False
                                Case "IV", "ID", "CR"
                                    'fully invoiced
                                    blnChildrenOutstanding = False
                            End Select
                        Next

                        If blnChildrenOutstanding Then
                            docSecondLevel.InvoiceStatus = "UI"
                        Else
                            If blnGrandChildrenOutstanding Then
                                Select Case strFirstLevelTypes
                                    Case "DS", "GR"
                                        docSecondLevel.InvoiceStatus = "IV"
                                    Case "CR", "SR"
                                        docSecondLevel.InvoiceStatus = "CR"
                                End Select
                            Else
                                Select Case strFirstLevelTypes
                                    Case "DS", "GR"
                                        docSecondLevel.InvoiceStatus = "PI"
                                    Case "CR", "SR"
                                        docSecondLevel.InvoiceStatus = "PC"
                                End Select
                            End If
                        End If

                        docSecondLevel.Save()
                    Next  'child loop
                End If

            End If
        End If

        'now retrieve the direct children (invoices) in order to update the parent
        If blnCheckUsingParents Then
            dsThirdLevel = clsDocumentXref.GetRelatedDocuments(dl, strDocumentNo, strSearchListSecondLevels, blnUseParents, True, True, False)
        Else
            dsThirdLevel = clsDocumentXref.GetRelatedDocuments(dl, strDocumentNo, strSearchListSecondLevels, blnUseParents, False, False, False)
        End If
        If dsThirdLevel Is Nothing = False Then
            intThirdLevelCount = dsThirdLevel.Tables(0).Rows.Count
            If intThirdLevelCount > 0 Then
                'collect the preceding document details (if any)
                For intCount3 = 0 To intThirdLevelCount - 1
                    drThirdLevel = dsThirdLevel.Tables(0).Rows(intCount3)
                    'document numbers
                    strThirdLevels = drThirdLevel("DOCUMENT_NO")
                    'document types
                    strThirdLevelTypes = drThirdLevel("DOCUMENT_TYPE")

                    'set up new database connection
                    docSecondLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                        .Company = dl.CompanyCode, .DocumentNo = strThirdLevels}

                    'try to retrieve the direct child in order to update it
                    If docSecondLevel.Retrieve() = False Then
                        'something went wrong
                        strResult = "Missing grandchild (direct) document: " & strThirdLevels & "."
                        Return blnReturn
                    End If

                    'load the child's items too
                    If docSecondLevel.LoadItemsFromDatabase() = False Then
                        'something went wrong
                        strResult = "Missing grandchild (direct) document items for: " & strThirdLevels & "."
                        Return blnReturn
                    End If

                    'read through the items and update those that match
                    'in both documents to the current parent item
                    'that way the child qty totals are parsed into the parent
                    For Each objItemFirstLevel In docFirstLevel.DocumentItems
                        For Each objItemSecondLevel In docSecondLevel.DocumentItems
                            If objItemFirstLevel.ItemId = objItemSecondLevel.ItemId Then
                                If objItemFirstLevel.ReplicaItemSeq = objItemSecondLevel.ParentItemSeq Then

                                    'update the parent order here with the total delivered
                                    'or return quantity depending on the document type
                                    Select Case strThirdLevelTypes
                                        ' A direct invoice counts as both delivered and invoiced.
                                        ' A direct credit note moves quantity from delivered to
                                        ' returned and also reduces invoiced. For an order line of
                                        ' 10, a PI of 10 then a PC of 3 give delivered 7, returned
                                        ' 3 and invoiced 7.
                                        Case "SI", "PI"
                                            'this is straightforward
                                            objItemFirstLevel.DeliveredQuantity += objItemSecondLevel.Quantity
                                            'and for now we only want to see sales invoices
                                            objItemFirstLevel.InvoicedQuantity += objItemSecondLevel.Quantity
                                        Case "SC", "PC"
                                            'credit notes means that we need to add to the
                                            'returned quantity on the original order
                                            objItemFirstLevel.DeliveredQuantity -= objItemSecondLevel.Quantity
                                            objItemFirstLevel.ReturnedQuantity += objItemSecondLevel.Quantity
                                            'and penultimately also take off any
                                            'matching invoice quantity
                                            objItemFirstLevel.InvoicedQuantity -= objItemSecondLevel.Quantity
                                    End Select
                                    'finally we need to
                                    'label the row box so we can tell it's a direct child
                                    objItemFirstLevel.TempString = "Direct"
                                End If
                            End If
                        Next
                    Next
                    ' Each direct invoice or credit note adds one here, whether or not any of its
                    ' lines matched.
                    arrCounters(1) += 1   'hold the number of direct grandchildren found
                Next 'all direct documents
            End If
        End If

        'now process the parent line items
        'everything must be completed bedfor the parent can be completed
        'set up the status initialisers

        blnItemOutstanding = True
        ' These flags drive the order header. blnItemOutstanding stays True only while no line has
        ' any delivery. blnSetToComplete stays True only while every line is fully delivered. An
        ' order with no lines ends as AO and UI.
        blnDeliveriesOutstanding = True
        blnSetToComplete = True
        blnChildrenOutstanding = True
        blnSetInvoicesToComplete = True
        blnGrandChildrenOutstanding = True
        For Each objItemFirstLevel In docFirstLevel.DocumentItems
            'get out if we're processing a goods in note
            'as there are no children pas les petites enfants
            If Not blnIsFirstDocDeliveryNote Then
                ' The delivery state uses DeliveredQuantity net of returns. A line of 10 delivered
                ' in full and then returned by 2 drops back to state 1.
                intDeliveryState = 0
                If objItemFirstLevel.DeliveredQuantity > 0 Then
                    intDeliveryState = 1
                    If objItemFirstLevel.DeliveredQuantity >= objItemFirstLevel.Quantity Then
                        intDeliveryState = 2
                    End If
                End If
                ' Sales orders use B, PS and DS; purchase orders use B, PD and D. Delivery-note
                ' starts skip this block and keep their line status.
                Select Case intDeliveryState
                    Case 0
                        'nothing yet
                        blnSetToComplete = False
                        objItemFirstLevel.Status = "B"
                    Case 1
                        'partially delivered
                        blnItemOutstanding = False
                        blnSetToComplete = False
                        Select Case strOriginalDocType
                            Case "SO"
                                'partially delivered sales order
                                objItemFirstLevel.Status = "PS"
                            Case "PO"
                                'partially delivered purchase order
                                objItemFirstLevel.Status = "PD"
                        End Select
                    Case 2
                        'fully delivered
                        blnItemOutstanding = False
                        Select Case strOriginalDocType
                            Case "SO"
                                'fully delivered sales order
                                objItemFirstLevel.Status = "DS"
                            Case "PO"
                                'fully delivered purchase order
                                objItemFirstLevel.Status = "D"
                        End Select
                End Select
            End If

            intInvoiceState = 0
            If objItemFirstLevel.InvoicedQuantity > 0 Then
                intInvoiceState = 1
                If objItemFirstLevel.InvoicedQuantity >= objItemFirstLevel.Quantity Then
                    intInvoiceState = 2
                End If
            End If
            Select Case intInvoiceState
                Case 0
                    'nothing yet
                    blnGrandChildrenOutstanding = False
                    objItemFirstLevel.InvoiceStatus = ""
                Case 1
                    'partially invoiced
                    blnChildrenOutstanding = False
                    blnGrandChildrenOutstanding = False
                    Select Case strOriginalDocType
                        Case "SO", "PO"
                            'partial supplier invoice
                            'is it direct??
                            If objItemFirstLevel.TempString = "Direct" Then
                                objItemFirstLevel.InvoiceStatus = "IP"
                            Else
                                objItemFirstLevel.InvoiceStatus = "PI"
                            End If
                        Case "DS", "GR"
                            'partial resellers invoice
                            'will we actually get to see this???
                            objItemFirstLevel.InvoiceStatus = "PI"
                        Case "CR", "SR"
                            'partial resellers credit note
                            'will we actually get to see this???
                            objItemFirstLevel.InvoiceStatus = "PC"
                    End Select
                Case 2
                    blnChildrenOutstanding = False
                    'fully invoiced
                    'and parent is also full (if not direct)
                    Select Case strOriginalDocType
                        Case "SO", "PO"
                            'supplier invoice
                            If objItemFirstLevel.TempString = "Direct" Then
                                objItemFirstLevel.InvoiceStatus = "ID"
                            Else
                                objItemFirstLevel.InvoiceStatus = "IV"
                            End If
                        Case "DS", "GR"
                            'resellers invoice
                            'will we actually get to see this???
                            objItemFirstLevel.InvoiceStatus = "IV"
                        Case "CR", "SR"
                            'resellers credit note
                            'will we actually get to see this???
                            objItemFirstLevel.InvoiceStatus = "CR"
                    End Select
            End Select

        Next  'order lines

        'now update the parent header too
        If blnIsFirstDocDeliveryNote = False Then
            ' The header becomes AO when nothing was delivered, D when every line is fully
            ' delivered, and PD otherwise. Only SO and PO headers change here.
            If blnItemOutstanding Then
                Select Case strOriginalDocType
                    Case "SO", "PO"
                        'nothing delivered yet
                        docFirstLevel.Status = "AO"
                End Select
            Else
                'is anything outstanding?
                If blnSetToComplete = True Then
                    'all items are set to complete
                    Select Case strOriginalDocType
                        Case "SO", "PO"
                            docFirstLevel.Status = "D"
                    End Select
                Else
                    'items are still being processed so set to partially delivered
                    Select Case strOriginalDocType
                        Case "SO", "PO"
                            docFirstLevel.Status = "PD"
                    End Select
                End If
            End If
        End If

        ' This uses the same rule as for delivery documents. arrCounters(0) is set to 1 only when
        ' the header ends fully invoiced, and the matched check relies on that.
        If blnChildrenOutstanding Then
            docFirstLevel.InvoiceStatus = "UI"
        Else
            If blnGrandChildrenOutstanding Then
                Select Case strOriginalDocType
                    Case "SO", "PO", "DS", "GR"
                        docFirstLevel.InvoiceStatus = "IV"
                    Case "CR", "SR"
                        docFirstLevel.InvoiceStatus = "CR"
                End Select
                'invoice complete
                arrCounters(0) = 1
            Else
                Select Case strOriginalDocType
                    Case "SO", "PO", "DS", "GR"
                        docFirstLevel.InvoiceStatus = "PI"
                    Case "CR", "SR"
                        docFirstLevel.InvoiceStatus = "PC"
                End Select
            End If
        End If


        'now work out if the document is a "matched document
        'this is if the the parent is an order (a purchase order)
        'and all grandchildren are invoices (purchase invoices)
        'in other words the number of child invoices equals the
        'total number of children
        If strOriginalDocType = "PO" Then
            ' Only a PO can become matched. Fully invoiced children plus direct invoices must
            ' equal the first-level plus direct counts. arrCounters(2) must equal
            ' intSecondLevelCount, which holds the count from the last delivery document's lookup.
            ' The header must also be fully invoiced.
            If arrCounters(1) = intFirstLevelCount + intThirdLevelCount Then
                If arrCounters(2) = intSecondLevelCount Then
                    If arrCounters(0) = 1 Then
                        'matched document
                        blnMatched = True
                        docFirstLevel.Matched = "Y"
                    End If
                End If
            End If
        End If

        'potentially matches made here:
        '(c) children
        '(gc) grandchildren
        '(dc) direct children
        If blnMatched Then
            If Not dsFirstLevels Is Nothing Then
                For lngLoop = 0 To intFirstLevelCount - 1
                    ' Column 0 of the related-documents table is taken as the document number,
                    ' while the loops above use the DOCUMENT_NO name. Reordering that result's
                    ' columns changes what gets marked matched.
                    strFirstLevels = dsFirstLevels.Tables(0).Rows(lngLoop)(0)
                    docSecondLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                        .Company = dl.CompanyCode, .DocumentNo = strFirstLevels}
                    If docSecondLevel.Retrieve = False Then
                        ' A failed retrieve only sets the message; the function still returns
                        ' True. The message replaces the default completion text.
                        strResult = "Update complete but (c) matching failed."
                    Else
                        docSecondLevel.Matched = "Y"
                        docSecondLevel.Save()
                    End If
                Next

                For lngLoop = 0 To intSecondLevelCount - 1
                    strSecondLevels = dsSecondLevels.Tables(0).Rows(lngLoop)(0)
                    'set up new database connection
                    docThirdLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                        .Company = dl.CompanyCode, .DocumentNo = strSecondLevels}
                    If docThirdLevel.Retrieve = False Then
                        strResult = "Update complete but (gc) matching failed."
                    Else
                        docThirdLevel.Matched = "Y"
                        docThirdLevel.Save()
                    End If
                Next

                For lngLoop = 0 To intThirdLevelCount - 1
                    strThirdLevels = dsThirdLevel.Tables(0).Rows(lngLoop)(0)
                    'set up new database connection
                    docSecondLevel = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                        .Company = dl.CompanyCode, .DocumentNo = strThirdLevels}
                    If docSecondLevel.Retrieve = False Then
                        strResult = "Update complete but (dc) matching failed."
                    Else
                        docSecondLevel.Matched = "Y"
                        docSecondLevel.Save()
                    End If
                Next
            End If
        End If

        'need to be good here and save the doc growk
        'and besides we need to save the total qtys
        docFirstLevel.Save()

        'finally save all the latest order line aggregate values
        For Each objItemFirstLevel In docFirstLevel.DocumentItems
            ' The header is saved first, then every order line, so the rebuilt line totals are the
            ' last values written.
            objItemFirstLevel.Save()
        Next

        'success
        blnReturn = True
        ' The default text is set only when strResult is empty, so text the caller passed in, or
        ' an earlier matching message, is kept.
        If strResult = "" Then
            strResult = "Update complete."
        End If

        'dispose of everything
        docFirstLevel = Nothing
        objItemFirstLevel = Nothing
        docSecondLevel = Nothing
        objItemSecondLevel = Nothing
        docThirdLevel = Nothing
        objThirdLevelItem = Nothing
        dsFirstLevels = Nothing
        dsSecondLevels = Nothing

        Return blnReturn
    End Function

    ''' <summary>
    ''' Queries and updates the relevant fields in the parent document lines
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strDocumentNo">
    ''' The document being updated
    ''' </param>
    ''' <param name="strParentDocumentNo">
    ''' The parent document number
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateParentSaleFromDS(ByVal dl As clsDatabaseLogon, _
                      ByVal strDocumentNo As String, ByVal strParentDocumentNo As String) As Boolean

        ' Adds each delivery line's DeliveredQuantity to the matching order line, so calling it
        ' twice for one note adds twice. A parent that cannot be retrieved returns True with
        ' nothing changed.
        Dim blnReturn As Boolean = False
        'set up new database connection
        Dim docChild As New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = strDocumentNo}
        Dim objItemChild As clsTaltavelDocumentItem
        Dim docParent As clsTaltavelDocument
        Dim objItemParent As clsTaltavelDocumentItem
        Dim dblDocQuantity As Double
        Dim blnIsOrderComplete As Boolean

        'try to retrieve the child in order to update it
        If docChild.Retrieve() = False Then
            'something went wrong
            Return blnReturn
        End If

        'load the child's items too
        If docChild.LoadItemsFromDatabase() = False Then
            'something went wrong
            Return blnReturn
        End If

        'set up new database connection
        docParent = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = strParentDocumentNo}

        'try to retrieve the parent in order to update it
        If docParent.Retrieve() = False Then
            'something went wrong
            Return True
        End If

        'load the parent's items too
        If docParent.LoadItemsFromDatabase() = False Then
            'something went wrong
            Return blnReturn
        End If

        'check whether the inv is complete or not as we find items
        blnIsOrderComplete = True

        For Each objItemChild In docChild.DocumentItems
            'cool must be one or two
            dblDocQuantity = objItemChild.DeliveredQuantity

            For Each objItemParent In docParent.DocumentItems
                If objItemParent.ItemId = objItemChild.ItemId Then
                    If objItemParent.ReplicaItemSeq = objItemChild.ParentItemSeq Then
                        ' With 10 ordered and 4 already delivered, a note of 6 brings the line to
                        ' 10 and sets DS.
                        objItemParent.DeliveredQuantity += dblDocQuantity
                        'need to set the status also
                        If objItemParent.DeliveredQuantity >= objItemParent.Quantity Then
                            objItemParent.Status = "DS"
                        Else
                            objItemParent.Status = "PS"
                            'not complete
                            blnIsOrderComplete = False
                        End If
                        If objItemParent.Save = False Then
                            'something went wrong
                            Return blnReturn
                        End If
                    End If
                End If
            Next
        Next

        'now go through items again to set the return value
        If blnIsOrderComplete = True Then
            ' The header becomes D when every matched line reached its quantity. Order lines this
            ' note did not touch do not affect it.
            docParent.Status = "D"
        Else
            docParent.Status = "PD"
        End If

        'if we've got this far we can save the parent
        If docParent.Save() = False Then
            'something went wrong
            Return blnReturn
        End If

        'success
        blnReturn = True

        'dispose of everything
        docChild = Nothing
        objItemChild = Nothing
        docParent = Nothing
        objItemParent = Nothing

        Return blnReturn
    End Function

    ''' <summary>
    ''' Queries and updates the relevant fields in the parent document lines
    ''' </summary>
    ''' <param name="dl">Object capturing logon attributes</param>
    ''' <param name="strDocumentNo">
    ''' The document being updated
    ''' </param>
    ''' <returns>True if successful, false otherwise</returns>
    Public Shared Function UpdateParentSaleFromInvoice(ByVal dl As clsDatabaseLogon, _
                                     ByVal strDocumentNo As String) As Boolean

        ' Adds each invoice line's Quantity to the related lines, so repeating the call for one
        ' invoice adds again.
        Dim blnReturn As Boolean = False
        'set up new database connection
        Dim docChild As clsTaltavelDocument
        Dim objItemChild As clsTaltavelDocumentItem
        Dim docParent As clsTaltavelDocument
        Dim objItemParent As clsTaltavelDocumentItem
        Dim docGrandParent As clsTaltavelDocument
        Dim objItemGrandParent As clsTaltavelDocumentItem
        Dim strChildDocType As String = ""
        Dim strSearchList As String = ""
        Dim blnUseParent As Boolean = False
        Dim dsDocuments As DataSet
        Dim intDocCount As Int16 = 0
        Dim drDocument As DataRow
        Dim strDocuments(1) As String
        Dim strDocTypes(1) As String
        Dim dblDocQuantity As Double
        Dim blnIsInvoiceComplete As Boolean

        docChild = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
            .Company = dl.CompanyCode, .DocumentNo = strDocumentNo}

        'try to retrieve the child in order to update it
        If docChild.Retrieve() = False Then
            'something went wrong
            Return blnReturn
        End If

        'load the child's items too
        If docChild.LoadItemsFromDatabase() = False Then
            'something went wrong
            Return blnReturn
        End If

        'establish which invoice is being dealt with
        strChildDocType = docChild.DocumentType

        ' Searches for related documents of type DS or RS.
        strSearchList = "('DS','RS')"

        'now find the related document(s) by checking what the
        'parent document generated
        dsDocuments = clsDocumentXref.GetRelatedDocuments(dl, strDocumentNo, strSearchList, blnUseParent, False, False, False)

        'get out if there are no children
        If dsDocuments Is Nothing Then
            blnReturn = True
            Return blnReturn
        End If

        'extract the child documents into string or string array
        intDocCount = dsDocuments.Tables(0).Rows.Count
        ' Only the first related row is used, and parent_document_no is read only when that row is
        ' DS and it is not NULL. With no rows both entries stay Nothing, which VB compares equal to
        ' "", so nothing is updated and True is returned.
        If intDocCount > 0 Then
            'we assume that there will be only one child (AM)
            drDocument = dsDocuments.Tables(0).Rows(0)
            'document numbers
            strDocuments(0) = drDocument("document_no")
            'document types
            strDocTypes(0) = drDocument("document_type")

            If strDocTypes(0) = "DS" AndAlso drDocument.IsNull("parent_document_no") = False Then
                'and a grandchild
                strDocuments(1) = drDocument("parent_document_no")
            End If
        End If

        'so we've got 1 documents preceding the DSP
        If strDocuments(0) <> "" Then
            'one document (AM)
            'set up new database connection
            docParent = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                .Company = dl.CompanyCode, .DocumentNo = strDocuments(0)}

            'try to retrieve the AM in order to update it
            If docParent.Retrieve() = False Then
                'something went wrong
                Return blnReturn
            End If

            'load the parent's items too
            If docParent.LoadItemsFromDatabase() = False Then
                'something went wrong
                Return blnReturn
            End If

            'check whether the inv is complete or not as we find items
            blnIsInvoiceComplete = True
            'now parse items together
            For Each objItemChild In docChild.DocumentItems
                'cool must be one or two
                dblDocQuantity = objItemChild.Quantity

                For Each objItemParent In docParent.DocumentItems
                    If objItemParent.ItemId = objItemChild.ItemId Then
                        If objItemParent.ReplicaItemSeq = objItemChild.ParentItemSeq Then
                            ' Parent lines are compared with DeliveredQuantity and set to IV or
                            ' PI.
                            objItemParent.InvoicedQuantity += dblDocQuantity
                            'need to set the status also
                            'but only for sales & purchase invoices
                            'NOT credit notes
                            If objItemParent.InvoicedQuantity >= objItemParent.DeliveredQuantity Then
                                objItemParent.InvoiceStatus = "IV"
                            Else
                                objItemParent.InvoiceStatus = "PI"
                                blnIsInvoiceComplete = False
                            End If
                            If objItemParent.Save = False Then
                                'something went wrong
                                Return blnReturn
                            End If
                        End If
                    End If
                Next
            Next

            'now go through items again to set the return value
            If blnIsInvoiceComplete = True Then
                ' The header reflects only the lines this invoice matched.
                docParent.InvoiceStatus = "IV"
            Else
                docParent.InvoiceStatus = "PI"
            End If

            If docParent.Save() = False Then
                'something went wrong
                Return blnReturn
            End If
        End If

        If strDocuments(1) <> "" Then
            'one or two
            'set up new database connection
            docGrandParent = New clsTaltavelDocument With {.ConnectString = dl.ConnectString, _
                .Company = dl.CompanyCode, .DocumentNo = strDocuments(1)}

            'try to retrieve the parent in order to update it
            If docGrandParent.Retrieve() = False Then
                'something went wrong
                Return blnReturn
            End If

            'load the parent's items too
            If docGrandParent.LoadItemsFromDatabase() = False Then
                'something went wrong
                Return blnReturn
            End If

            'check whether the inv is complete or not as we find items
            blnIsInvoiceComplete = True
            'now parse items together

            For Each objItemChild In docChild.DocumentItems
                'cool must be one or two
                dblDocQuantity = objItemChild.Quantity
                For Each objItemGrandParent In docGrandParent.DocumentItems
                    If objItemGrandParent.ItemId = objItemChild.ItemId Then
                        If objItemGrandParent.ReplicaItemSeq = objItemChild.ParentItemSeq Then

                            ' Grandparent lines are compared with their ordered Quantity.
                            objItemGrandParent.InvoicedQuantity += dblDocQuantity

                            'need to set the status also
                            If objItemGrandParent.InvoicedQuantity >= objItemGrandParent.Quantity Then
                                objItemGrandParent.InvoiceStatus = "IV"
                            Else
                                objItemGrandParent.InvoiceStatus = "PI"
                                blnIsInvoiceComplete = False
                            End If
                            If objItemGrandParent.Save = False Then
                                'something went wrong
                                Return blnReturn
                            End If
                        End If
                    End If
                Next
            Next

            'now go through items again to set the return value
            If blnIsInvoiceComplete = True Then
                docGrandParent.InvoiceStatus = "IV"
            Else
                docGrandParent.InvoiceStatus = "PI"
            End If

            'if we've got this far we can save the parent
            If docGrandParent.Save() = False Then
                'omg - something went wrong
                Return blnReturn
            End If
        End If

        'success
        blnReturn = True

        'dispose of everything
        docChild = Nothing
        objItemChild = Nothing
        docParent = Nothing
        objItemParent = Nothing
        docGrandParent = Nothing
        objItemGrandParent = Nothing
        dsDocuments = Nothing

        Return blnReturn
    End Function

    ''' <summary>
    ''' Returns the first result table of the procedure. Any error, including no result set, gives
    ''' Nothing.
    ''' </summary>
    Public Shared Function GetItemScheduleReportData(dl As clsDatabaseLogon, dtEndDate As Date) As DataTable
        Dim dtReturn As DataTable = Nothing
        Dim cnConnection As New SqlClient.SqlConnection()
        Const strStoredProcedure As String = "dsdba.sp_dm_iur_schedule"


        'open a new connection
        cnConnection.ConnectionString = dl.ConnectString
        ' Open sits outside the Try, so a connection failure raises to the caller.
        cnConnection.Open()

        Try
            'set up coommand object
            Dim cmProcess As New SqlClient.SqlCommand
            'setup new command
            With cmProcess
                .CommandType = CommandType.StoredProcedure
                .CommandText = strStoredProcedure
                .Connection = cnConnection
            End With

            'add parameters
            With cmProcess
                .Parameters.AddWithValue("@date", dtEndDate)
                .Parameters.AddWithValue("@company", dl.CompanyCode)
            End With

            Dim ds As New DataSet
            Dim da As New SqlClient.SqlDataAdapter(cmProcess)
            da.Fill(ds)
            If ds IsNot Nothing Then
                dtReturn = ds.Tables(0)
            End If

            da = Nothing
            ds = Nothing

        Catch exError As Exception
            'something went wrong
            Return Nothing
        End Try

        cnConnection.Close()

        Return dtReturn
    End Function
End Class
