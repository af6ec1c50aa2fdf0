' Static lookups over the DSDBA stock, document and pricing tables, each opening its own
' SqlConnection from the logon's connection string. Each function builds a SELECT, fills a DataSet
' through a SqlDataAdapter, and reduces it to a DataTable, a DataSet, a flag or a single number.
' Document, item and account values are passed as parameters through AddLookupParameter. Every
' stock-transaction and balance query also filters on the company taken from the logon. Every
' function that runs a query, except GetAccountItemPrice, swallows errors raised inside its Try
' block and returns whatever its result held at that point, usually Nothing, False or 0.
' GetItemPrice chains the price lookups in a fixed order, stops at the first that yields a price,
' and reports the winning source through its ByRef price type.
Imports System.Data.SqlClient

Partial Public Class clsTaltavelLookups

#Region "Class Lookups"

    ''' <summary>
    ''' Turns a Nothing value into an empty string before adding it, so the parameter always carries
    ''' a value. AddWithValue types the parameter from the String, giving an NVarChar parameter.
    ''' </summary>
    Private Shared Sub AddLookupParameter(ByVal cmd As SqlCommand, ByVal strName As String, ByVal strValue As String)
        cmd.Parameters.AddWithValue(strName, If(strValue, ""))
    End Sub

    ''' <summary>
    ''' Returns the matrix's entries joined to their attribute descriptions, sorted by attribute
    ''' code and then sequence number. Returns Nothing if the query fails.
    ''' </summary>
    Public Shared Function GetAttributeEntries(ByVal dl As clsDatabaseLogon, ByVal intMatrixCode As Integer) As DataTable
        'Retrieve the attribute entries of a matrix
        Dim dataTableReturn As DataTable = Nothing

        Dim conn As New SqlConnection
        conn.ConnectionString = dl.ConnectString
        ' The connection is opened before the Try, so a failure to connect raises to the caller
        ' instead of returning Nothing.
        conn.Open()

        Try
            Dim strSelect As String

            strSelect = "SELECT ME.ENTRY_CODE,"
            ' Each fragment is followed by a line break so the SQL text reads line by line; the
            ' leading space on every fragment keeps words apart either way.
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " ME.SEQ_NO,"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " AE.DESCRIPTION,"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " AE.ATTRIBUTE_CODE"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " FROM DSDBA.ATTRIBUTE_ENTRIES AE,"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " DSDBA.MATRIX_ENTRIES ME"
            strSelect = strSelect & vbCrLf
            ' The Integer matrix code is written straight into the SQL text; for 42 this gives
            ' WHERE ME.MATRIX_CODE = 42.
            strSelect = strSelect & " WHERE ME.MATRIX_CODE = " & intMatrixCode
            strSelect = strSelect & vbCrLf
            ' Matching on both entry code and attribute code keeps an entry from pairing with an
            ' attribute entry of a different attribute that shares its entry code.
            strSelect = strSelect & " AND AE.ENTRY_CODE = ME.ENTRY_CODE"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " AND AE.ATTRIBUTE_CODE = ME.ATTRIBUTE_CODE"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " ORDER BY ATTRIBUTE_CODE, SEQ_NO"
            Dim cmdLookup As SqlClient.SqlCommand
            cmdLookup = New SqlClient.SqlCommand(strSelect, conn)

            Dim daLookup As New SqlClient.SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")

            ' Only the single Lookup table filled above is returned; a matrix with no entries
            ' yields an empty table, not Nothing.
            dataTableReturn = dsLookup.Tables(0)

            daLookup = Nothing
            dsLookup = Nothing

        Catch ex As Exception

        End Try

        ' Runs after both success and a swallowed error, since the Catch does not rethrow.
        conn.Close()

        Return dataTableReturn
    End Function

    ''' <summary>
    ''' Checks whether stock transaction totals agree with delivered quantities for a document in
    ''' the logon's company, using per-item sums from STOCK_TRANSACTIONS and DOCUMENT_ITEMS. intRows
    ''' receives the row count of the summary query. Only document type "DS" is actually compared;
    ''' any other type returns True once the query has run. An error before the query completes
    ''' returns False and leaves intRows unchanged.
    ''' </summary>
    Public Shared Function CheckDocumentTransactions(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String, _
                                                     ByVal strDocumentType As String, ByVal blnCancelled As Boolean, _
                                                     ByRef intRows As Integer) As Boolean
        'Retrieve the transactions for a document
        Dim blnReturn As Boolean = False
        Dim strSql As String

        Dim conn As New SqlClient.SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            ' The outer SUMs have no GROUP BY, so the query yields exactly one row. That row holds
            ' NULLs when no item appears in both tables, because items missing from either side
            ' drop out of the inner join.
            strSql = "SELECT SUM(ST.QUANTITY),"
            strSql = strSql & vbCrLf
            strSql = strSql & " SUM(DI.DELIVERED_QUANTITY)"
            strSql = strSql & vbCrLf
            ' Each side is summed per item before joining so several rows for one item collapse
            ' into one; joining raw rows would multiply one side's quantities by the other side's
            ' row count.
            strSql = strSql & " FROM (SELECT COMPANY, DOCUMENT_NO, ITEM_ID, SUM(QUANTITY) AS QUANTITY"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE DOCUMENT_NO = @DocumentNo AND COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " GROUP BY COMPANY, DOCUMENT_NO, ITEM_ID) ST"
            strSql = strSql & vbCrLf
            strSql = strSql & " INNER JOIN (SELECT COMPANY, DOCUMENT_NO, ITEM_ID, SUM(DELIVERED_QUANTITY) AS DELIVERED_QUANTITY"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.DOCUMENT_ITEMS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE DOCUMENT_NO = @DocumentNo AND COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " GROUP BY COMPANY, DOCUMENT_NO, ITEM_ID) DI"
            strSql = strSql & vbCrLf
            strSql = strSql & " ON DI.COMPANY = ST.COMPANY"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND DI.DOCUMENT_NO = ST.DOCUMENT_NO"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND DI.ITEM_ID = ST.ITEM_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE ST.DOCUMENT_NO = @DocumentNo"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            Dim cmdTransactions As SqlClient.SqlCommand
            cmdTransactions = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdTransactions, "@DocumentNo", strDocumentNo)
            AddLookupParameter(cmdTransactions, "@CompanyCode", dl.CompanyCode)

            Dim daTransactions As New SqlClient.SqlDataAdapter
            Dim dsTransactions As New DataSet("dsLookup")
            daTransactions.SelectCommand = cmdTransactions
            daTransactions.Fill(dsTransactions, "Lookup")

            ' Given the single-row aggregate above, this is 1 whenever the query runs.
            intRows = dsTransactions.Tables(0).Rows.Count

            ' Set to True before the checks so a document with no failing row passes; any mismatch
            ' below turns it False and nothing turns it back.
            blnReturn = True

            If intRows > 0 Then
                Dim drTransaction As DataRow
                Dim intCount As Short
                For intCount = 0 To intRows - 1
                    drTransaction = dsTransactions.Tables(0).Rows(intCount)

                    Select Case strDocumentType
                        Case "DS"

                            ' A cancelled DS document must have transactions that net to zero. For
                            ' example, an issue of -5 and its reversal of +5 sum to 0 and pass,
                            ' while -5 alone fails.
                            If blnCancelled = True Then
                                If drTransaction(0) <> 0 Then
                                    blnReturn = False
                                End If
                            Else
                                ' Otherwise the stock movement must be the negation of the
                                ' delivered quantity. Delivered 5 with transactions summing to -5
                                ' passes, since 5 * -1 = -5, while transactions of -3 fail.
                                If drTransaction(0) <> (drTransaction(1) * -1) Then
                                    blnReturn = False
                                End If
                            End If

                        ' Other document types are not compared, so blnReturn stays True.
                        Case Else

                    End Select
                Next
            End If

            daTransactions = Nothing
            dsTransactions = Nothing

        Catch ex As Exception

        End Try

        ' Runs whether the query succeeded or an error was swallowed.
        conn.Close()

        Return blnReturn
    End Function

    ''' <summary>
    ''' Returns the distinct numbers of documents in the logon's company that have STATUS 'ZZ' and
    ''' at least one stock transaction for the item. Returns Nothing when there are none or the
    ''' query fails.
    ''' </summary>
    Public Shared Function GetCancelledStockDocuments(ByVal dl As clsDatabaseLogon, ByVal strItemID As String) As DataSet
        'Retrieve the cancelled stock documents for the item
        Dim dsReturn As DataSet = Nothing
        Dim strSelect As String

        Dim conn As New SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            ' DISTINCT is needed because the join yields one row per matching transaction; a
            ' document with three transactions for the item would otherwise appear three times.
            strSelect = "SELECT DISTINCT D.DOCUMENT_NO"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " FROM DSDBA.DOCUMENTS D"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " INNER JOIN DSDBA.STOCK_TRANSACTIONS ST"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " ON D.COMPANY = ST.COMPANY"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " AND D.DOCUMENT_NO = ST.DOCUMENT_NO"
            strSelect = strSelect & vbCrLf
            ' With an inner join, filtering the company in the ON clause has the same effect as
            ' filtering it in WHERE.
            strSelect = strSelect & " AND D.COMPANY = @CompanyCode"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " WHERE D.STATUS = 'ZZ'"
            strSelect = strSelect & vbCrLf
            strSelect = strSelect & " AND ST.ITEM_ID = @ItemID"
            Dim cmdThisDocument As SqlClient.SqlCommand
            cmdThisDocument = New SqlClient.SqlCommand(strSelect, conn)
            AddLookupParameter(cmdThisDocument, "@CompanyCode", dl.CompanyCode)
            AddLookupParameter(cmdThisDocument, "@ItemID", strItemID)

            Dim daThisDocument As New SqlClient.SqlDataAdapter
            Dim dsThisDocument As New DataSet("dsLookup")
            daThisDocument.SelectCommand = cmdThisDocument
            daThisDocument.Fill(dsThisDocument, "Lookup")

            ' An empty result is returned as Nothing rather than an empty DataSet, so an empty
            ' result and a failed query look the same to the caller.
            If dsThisDocument.Tables(0).Rows.Count > 0 Then
                dsReturn = dsThisDocument
            End If
            daThisDocument = Nothing
            dsThisDocument = Nothing

        Catch ex As Exception

        End Try

        conn.Close()

        Return dsReturn
    End Function

    ''' <summary>
    ''' Sums the item's stock transaction quantities on one document per batch, in batch order. When
    ''' blnNonZeroBalsOnly is set, only batches whose quantities don't net to zero are kept. The sum
    ''' column has no alias, so it must be read by position. Returns Nothing when no batch qualifies
    ''' or the query fails.
    ''' </summary>
    Public Shared Function GetDocumentTransactionBalancesByBatch(ByVal dl As clsDatabaseLogon, _
                                                                 ByVal strDocumentNo As String, _
                                                                 ByVal strItemID As String, _
                                                                 ByVal blnNonZeroBalsOnly As Boolean) As DataSet
        'Retrieve the transaction balances per batch for an item on a document
        Dim dsReturn As DataSet = Nothing
        Dim strSql As String

        Dim conn As New SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            ' Null batch numbers are mapped to the text '!NULL' so all unbatched transactions form
            ' one group with a usable string key. For example, batch A with +10 and -10 plus two
            ' unbatched rows of +2 and +1 gives rows (A, 0) and (!NULL, 3).
            strSql = "SELECT ISNULL(ST.BATCH_NO, '!NULL') AS BATCH_NO, SUM(ST.QUANTITY)"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS ST"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE ST.DOCUMENT_NO = @DocumentNo"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            strSql = strSql & " GROUP BY ISNULL(ST.BATCH_NO, '!NULL')"
            strSql = strSql & vbCrLf
            ' HAVING filters the groups after summing, so in the example above only (!NULL, 3)
            ' would remain.
            If blnNonZeroBalsOnly Then
                strSql = strSql & " HAVING SUM(ST.QUANTITY) <> 0"
                strSql = strSql & vbCrLf
            End If
            ' Ordering uses the same ISNULL expression, so the '!NULL' group sorts among the batch
            ' numbers as text.
            strSql = strSql & " ORDER BY ISNULL(ST.BATCH_NO, '!NULL')"
            Dim cmdBalances As SqlClient.SqlCommand
            cmdBalances = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdBalances, "@DocumentNo", strDocumentNo)
            AddLookupParameter(cmdBalances, "@CompanyCode", dl.CompanyCode)
            AddLookupParameter(cmdBalances, "@ItemID", strItemID)

            Dim daBalances As New SqlClient.SqlDataAdapter
            Dim dsBalances As New DataSet("dsLookup")
            daBalances.SelectCommand = cmdBalances
            daBalances.Fill(dsBalances, "Lookup")

            ' The same empty-means-Nothing rule as the other DataSet lookups applies here.
            If dsBalances.Tables(0).Rows.Count > 0 Then
                dsReturn = dsBalances
            End If
            daBalances = Nothing
            dsBalances = Nothing

        Catch ex As Exception

        End Try

        conn.Close()

        Return dsReturn
    End Function

    ''' <summary>
    ''' Returns the summed stock QUANTITY for an item in the logon's company. When a batch number is
    ''' given it sums that batch in BATCH_STOCK_BAL; otherwise it sums the item's STOCK_BALANCE
    ''' rows. Returns 0 when there is no result or the lookup fails.
    ''' </summary>
    Public Shared Function GetBatchTotal(ByVal dl As clsDatabaseLogon, _
                                         ByVal strItemID As String, _
                                         ByVal strBatchNo As String) As Double
        'Retrieve a balance for a batch
        Dim dblReturn As Double = 0
        Dim strSql As String

        Dim conn As New SqlClient.SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            strSql = "SELECT SUM(QUANTITY) AS QUANTITY"
            strSql = strSql & vbCrLf
            ' In VB, Nothing compares equal to an empty string, so a Nothing batch number also
            ' selects the item-wide STOCK_BALANCE total.
            If strBatchNo <> "" Then
                strSql = strSql & " FROM DSDBA.BATCH_STOCK_BAL"
                strSql = strSql & vbCrLf
            Else
                strSql = strSql & " FROM DSDBA.STOCK_BALANCE"
                strSql = strSql & vbCrLf
            End If
            strSql = strSql & " WHERE COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            If strBatchNo <> "" Then
                strSql = strSql & " AND BATCH_NO = @BatchNo"
                strSql = strSql & vbCrLf
            End If
            Dim cmdBalances As SqlClient.SqlCommand
            cmdBalances = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdBalances, "@CompanyCode", dl.CompanyCode)
            AddLookupParameter(cmdBalances, "@ItemID", strItemID)
            ' @BatchNo is added in both cases; the item-wide query simply does not refer to it.
            AddLookupParameter(cmdBalances, "@BatchNo", strBatchNo)

            Dim daBalances As New SqlClient.SqlDataAdapter
            Dim dsBalances As New DataSet("dsLookup")
            daBalances.SelectCommand = cmdBalances
            daBalances.Fill(dsBalances, "Lookup")

            ' SUM without GROUP BY always returns one row. When no balance rows match, the sum is
            ' NULL, converting it to Double raises an error, and the Catch leaves the result at 0.
            If dsBalances.Tables(0).Rows.Count = 1 Then
                Dim drBalance As DataRow
                drBalance = dsBalances.Tables(0).Rows(0)
                ' The value is read through the QUANTITY alias given to the sum.
                dblReturn = drBalance("QUANTITY")
            End If
            daBalances = Nothing
            dsBalances = Nothing

        Catch ex As Exception

        End Try

        conn.Close()

        Return dblReturn
    End Function

    ''' <summary>
    ''' Returns every STOCK_TRANSACTIONS column for a document in the logon's company. Rows are
    ''' ordered by item and then sequence number, so each item's transactions are contiguous and in
    ''' order. Returns Nothing when there are none or the query fails.
    ''' </summary>
    Public Shared Function GetDocumentTransactions(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String) As DataSet
        'Retrieve the transactions for a document
        Dim dsReturn As DataSet = Nothing
        Dim strSql As String

        Dim conn As New SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            strSql = "SELECT ST.*"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS ST"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE ST.DOCUMENT_NO = @DocumentNo"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " ORDER BY ST.ITEM_ID, ST.SEQUENCE_NO"
            Dim cmdTransactions As SqlClient.SqlCommand
            cmdTransactions = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdTransactions, "@DocumentNo", strDocumentNo)
            AddLookupParameter(cmdTransactions, "@CompanyCode", dl.CompanyCode)

            Dim daTransactions As New SqlClient.SqlDataAdapter
            Dim dsTransactions As New DataSet("dsLookup")
            daTransactions.SelectCommand = cmdTransactions
            daTransactions.Fill(dsTransactions, "Lookup")

            If dsTransactions.Tables(0).Rows.Count > 0 Then
                dsReturn = dsTransactions
            End If
            daTransactions = Nothing
            dsTransactions = Nothing

        Catch ex As Exception

        End Try

        conn.Close()

        Return dsReturn
    End Function

    ''' <summary>
    ''' Returns all stock transactions for one item on a document in the logon's company. Returns
    ''' Nothing when there are none or the query fails.
    ''' </summary>
    Public Shared Function GetDocumentItemTransactions(ByVal dl As clsDatabaseLogon, _
                                                       ByVal strDocumentNo As String, _
                                                       ByVal strItemID As String) As DataSet
        'Retrieve the transactions for a document item
        Dim dsReturn As DataSet = Nothing
        Dim strSql As String

        Dim conn As New SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            strSql = "SELECT ST.*"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS ST"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE ST.DOCUMENT_NO = @DocumentNo"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            ' Groups the rows by stock location; within a location, rows with higher
            ' REVERSE_TRANSACTION values come first, then rows follow sequence number.
            strSql = strSql & " ORDER BY ST.STOCK_LOCATION, ST.REVERSE_TRANSACTION DESC, ST.SEQUENCE_NO"
            Dim cmdTransactions As SqlClient.SqlCommand
            cmdTransactions = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdTransactions, "@DocumentNo", strDocumentNo)
            AddLookupParameter(cmdTransactions, "@CompanyCode", dl.CompanyCode)
            AddLookupParameter(cmdTransactions, "@ItemID", strItemID)

            Dim daTransactions As New SqlClient.SqlDataAdapter
            Dim dsTransactions As New DataSet("dsLookup")
            daTransactions.SelectCommand = cmdTransactions
            daTransactions.Fill(dsTransactions, "Lookup")

            If dsTransactions.Tables(0).Rows.Count > 0 Then
                dsReturn = dsTransactions
            End If
            daTransactions = Nothing
            dsTransactions = Nothing

        Catch ex As Exception

        End Try

        conn.Close()

        Return dsReturn
    End Function

    ''' <summary>
    ''' Returns all transactions for the item on the document that belong to a batch whose
    ''' quantities don't net to zero there. For example, batch A with +5 and -5 is left out, while
    ''' batch B with +5 and -3 (net 2) has both rows returned. Returns Nothing when no such batch
    ''' exists or the query fails.
    ''' </summary>
    Public Shared Function GetUnbalancedDocumentItemTransactions(ByVal dl As clsDatabaseLogon, _
                                                                 ByVal strDocumentNo As String, _
                                                                 ByVal strItemID As String) As DataSet
        'Retrieve the transactions for a document item in batches that don't balance
        Dim dsReturn As DataSet = Nothing
        Dim strSql As String

        Dim conn As New SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            strSql = "SELECT ST.*"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS ST"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE ST.DOCUMENT_NO = @DocumentNo"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            ' A NULL BATCH_NO never satisfies IN, so unbatched transactions are excluded even when
            ' their net is non-zero, unlike the '!NULL' grouping in
            ' GetDocumentTransactionBalancesByBatch.
            strSql = strSql & " AND ST.BATCH_NO IN (SELECT BATCH_NO"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS ST"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE ST.DOCUMENT_NO = @DocumentNo"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ST.ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            strSql = strSql & " GROUP BY BATCH_NO"
            strSql = strSql & vbCrLf
            ' The subquery repeats the document, company and item filters, so each batch's balance
            ' comes only from this document's transactions for this item.
            strSql = strSql & " HAVING SUM(ST.QUANTITY) <> 0 )"
            strSql = strSql & vbCrLf
            ' Ordering by location and then batch keeps each unbalanced batch's transactions
            ' together within a location.
            strSql = strSql & " ORDER BY ST.STOCK_LOCATION, ST.BATCH_NO, ST.REVERSE_TRANSACTION DESC, ST.SEQUENCE_NO"
            Dim cmdTransactions As SqlClient.SqlCommand
            cmdTransactions = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdTransactions, "@DocumentNo", strDocumentNo)
            AddLookupParameter(cmdTransactions, "@CompanyCode", dl.CompanyCode)
            AddLookupParameter(cmdTransactions, "@ItemID", strItemID)

            Dim daTransactions As New SqlClient.SqlDataAdapter
            Dim dsTransactions As New DataSet("dsLookup")
            daTransactions.SelectCommand = cmdTransactions
            daTransactions.Fill(dsTransactions, "Lookup")

            If dsTransactions.Tables(0).Rows.Count > 0 Then
                dsReturn = dsTransactions
            End If
            daTransactions = Nothing
            dsTransactions = Nothing

        Catch ex As Exception

        End Try

        conn.Close()

        Return dsReturn
    End Function

    ''' <summary>
    ''' Compares stored stock figures for an item with the sums of its stock transactions at three
    ''' levels and returns only the figures that differ. Each row holds batch, location, stored
    ''' quantity and transaction sum, with the last column unnamed. Returns Nothing when every level
    ''' agrees or the query fails.
    ''' </summary>
    Public Shared Function GetUnbalancedStockTotals(ByVal dl As clsDatabaseLogon, ByVal strItemID As String) As DataSet
        'Retrieve the stock totals of an item that don't match the sum of its transactions
        Dim dsReturn As DataSet = Nothing
        Dim strSql As String

        Dim conn As New SqlConnection
        Try
            conn.ConnectionString = dl.ConnectString
            conn.Open()

            ' The first level covers each BATCH_STOCK_BAL row for the item, compared with the
            ' transactions for the same company, item, location and batch.
            strSql = "SELECT BSB.BATCH_NO, BSB.STOCK_LOCATION, BSB.QUANTITY,"
            strSql = strSql & vbCrLf
            ' ISNULL turns a missing transaction sum into 0, so a stored balance with no
            ' transactions is reported unless it is itself 0.
            strSql = strSql & " (SELECT ISNULL((SELECT SUM(QUANTITY)"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = BSB.COMPANY AND ITEM_ID = BSB.ITEM_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND STOCK_LOCATION = BSB.STOCK_LOCATION"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND BATCH_NO = BSB.BATCH_NO), 0))"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.BATCH_STOCK_BAL BSB"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            ' The sum is computed again here because a select-list expression can't be referred to
            ' in WHERE; both copies must stay identical for the reported sum to match the test.
            strSql = strSql & " AND (SELECT ISNULL((SELECT SUM(QUANTITY)"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = BSB.COMPANY AND ITEM_ID = BSB.ITEM_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND STOCK_LOCATION = BSB.STOCK_LOCATION"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND BATCH_NO = BSB.BATCH_NO), 0)) <> BSB.QUANTITY"
            strSql = strSql & vbCrLf
            ' UNION also removes exact duplicate rows across the three levels.
            strSql = strSql & " UNION"
            strSql = strSql & vbCrLf
            ' The second level covers each STOCK_BALANCE row, labelled with batch 'ALL' and
            ' compared with all of the item's transactions at that location. For example, a stored
            ' 10 against transactions summing to 8 gives ('ALL', location, 10, 8).
            strSql = strSql & " SELECT 'ALL', SB.STOCK_LOCATION, SB.QUANTITY,"
            strSql = strSql & vbCrLf
            strSql = strSql & " (SELECT ISNULL((SELECT SUM(QUANTITY)"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = SB.COMPANY AND ITEM_ID = SB.ITEM_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND STOCK_LOCATION = SB.STOCK_LOCATION), 0))"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_BALANCE SB"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND (SELECT ISNULL((SELECT SUM(QUANTITY)"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = SB.COMPANY AND ITEM_ID = SB.ITEM_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND STOCK_LOCATION = SB.STOCK_LOCATION), 0)) <> SB.QUANTITY"
            strSql = strSql & vbCrLf
            strSql = strSql & " UNION"
            strSql = strSql & vbCrLf
            ' The third level covers the item's TOTAL_STOCK from ITEMS, labelled 'ALL' and 'TOTAL'
            ' and compared with every transaction for the item in the company.
            strSql = strSql & " SELECT 'ALL', 'TOTAL', I.TOTAL_STOCK,"
            strSql = strSql & vbCrLf
            strSql = strSql & " (SELECT ISNULL((SELECT SUM(QUANTITY)"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = I.COMPANY AND ITEM_ID = I.ITEM_ID), 0))"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.ITEMS I"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = @CompanyCode"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND (SELECT ISNULL((SELECT SUM(QUANTITY)"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.STOCK_TRANSACTIONS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE COMPANY = I.COMPANY AND ITEM_ID = I.ITEM_ID), 0)) <> I.TOTAL_STOCK"
            Dim cmdUnbalanced As SqlClient.SqlCommand
            cmdUnbalanced = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdUnbalanced, "@CompanyCode", dl.CompanyCode)
            AddLookupParameter(cmdUnbalanced, "@ItemID", strItemID)

            Dim daUnbalanced As New SqlClient.SqlDataAdapter
            Dim dsUnbalanced As New DataSet("dsLookup")
            daUnbalanced.SelectCommand = cmdUnbalanced
            daUnbalanced.Fill(dsUnbalanced, "Lookup")

            If dsUnbalanced.Tables(0).Rows.Count > 0 Then
                dsReturn = dsUnbalanced
            End If
            daUnbalanced = Nothing
            dsUnbalanced = Nothing

        Catch ex As Exception

        End Try

        conn.Close()

        Return dsReturn
    End Function

    ''' <summary>
    ''' Returns the PRICE on the parent document's line for the item and replica item sequence,
    ''' within the logon's company. Returns 0 when no line matches, more than one matches, or the
    ''' lookup fails.
    ''' </summary>
    Public Shared Function GetParentItemPrice(ByVal dl As clsDatabaseLogon, _
                                              ByVal strParentDocumentType As String, _
                                              ByVal strParentDocumentNo As String, _
                                              ByVal strItemID As String, _
                                              ByVal intRIS As Integer) As Double
        'Returns the price of an item on a parent document
        Dim dblReturn As Double = 0
        Dim strSql As String

        Dim conn As New SqlConnection
        conn.ConnectionString = dl.ConnectString
        ' Opened outside the Try, so a connection failure raises to the caller.
        conn.Open()

        Try
            strSql = "SELECT DI.PRICE"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.DOCUMENTS D"
            strSql = strSql & vbCrLf
            strSql = strSql & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI"
            strSql = strSql & vbCrLf
            strSql = strSql & " ON DI.COMPANY = D.COMPANY"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND DI.DOCUMENT_NO = D.DOCUMENT_NO"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE D.COMPANY = @CompanyCode AND D.DOCUMENT_TYPE = @DocumentType"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND D.DOCUMENT_NO = @DocumentNo"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND DI.ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            ' intRIS is an Integer written into the SQL text, so 2 gives REPLICA_ITEM_SEQ = 2; the
            ' other values are sent as parameters.
            strSql = strSql & " AND DI.REPLICA_ITEM_SEQ = " & intRIS

            Dim cmdPrice As SqlClient.SqlCommand
            cmdPrice = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdPrice, "@CompanyCode", dl.CompanyCode)
            AddLookupParameter(cmdPrice, "@DocumentType", strParentDocumentType)
            AddLookupParameter(cmdPrice, "@DocumentNo", strParentDocumentNo)
            AddLookupParameter(cmdPrice, "@ItemID", strItemID)

            Dim daPrice As New SqlClient.SqlDataAdapter
            Dim dsPrice As New DataSet("dsLookup")
            daPrice.SelectCommand = cmdPrice
            daPrice.Fill(dsPrice, "Lookup")

            ' Requiring exactly one row means duplicate matching lines return 0 rather than any
            ' one of their prices.
            If dsPrice.Tables(0).Rows.Count = 1 Then
                Dim drPrice As DataRow
                drPrice = dsPrice.Tables(0).Rows(0)
                dblReturn = drPrice(0)
            End If

            daPrice = Nothing
            dsPrice = Nothing
        Catch ex As Exception

        End Try

        conn.Close()
        Return dblReturn
    End Function

    ''' <summary>
    ''' Resolves an item's price from the first source that yields one and sets strPriceType to that
    ''' source's code: AI, PLA, PLT or PL with the price list description in brackets, or MI.
    ''' strPriceType is cleared first, so it stays empty when no source yields a price and 0 is
    ''' returned.
    ''' </summary>
    Public Shared Function GetItemPrice(ByRef strPriceType As String, _
                                        ByVal dl As clsDatabaseLogon, _
                                        ByVal strItemID As String, _
                                        ByVal strModule As String, _
                                        ByVal intTemplateID As Integer, _
                                        ByVal strCurrency As String, _
                                        Optional ByVal strLedger As String = "", _
                                        Optional ByVal strAccount As String = "", Optional ByVal blnIncludeLastPricePaid As Boolean = False) As Double
        'This function returns from searching in order:
        '1a. ACC - if strLedger > "" AND account item price
        '1b. ACC - if strLedger > "" - account contract price list
        '2. TMP - if template contract price list
        '3. CURR - if contract price list
        '4. MOD - if module standard item price 
        Dim dblReturn As Double = 0
        Dim dblPrice As Double = 0
        Dim strDescription As String = ""
        Dim blnPriceGot As Boolean = False

        strPriceType = ""

        ' Both ledger and account must be non-empty for the account sources to be tried; both
        ' default to empty.
        If strLedger <> "" And strAccount <> "" Then
            dblPrice = GetAccountItemPrice(dl, strItemID, strLedger, strAccount)
            ' The account item price counts whenever it is non-zero, negative values included,
            ' whereas the list prices below count only when above zero.
            If dblPrice <> 0 Then
                dblReturn = dblPrice
                blnPriceGot = True
                strPriceType = "AI"
            Else
                ' Reached when the account has no item price or it is 0; on a match,
                ' strDescription receives the price list header's description.
                dblPrice = GetAccountListPrice(strDescription, dl, strItemID, _
                                     strCurrency, strLedger, strAccount)
                ' For example, an account list price of 12.5 from a list described as Trade
                ' returns 12.5 with type "PLA (Trade)".
                If dblPrice > 0 Then
                    dblReturn = dblPrice
                    blnPriceGot = True
                    strPriceType = "PLA (" & strDescription & ")"
                End If
            End If
        End If

        ' A template ID of 0 or less skips the template price list.
        If Not blnPriceGot And intTemplateID > 0 Then
            dblPrice = GetTemplateListPrice(strDescription, dl, strItemID, _
                                 strCurrency, intTemplateID)
            If dblPrice > 0 Then
                dblReturn = dblPrice
                blnPriceGot = True
                strPriceType = "PLT (" & strDescription & ")"
            End If
        End If

        ' Tried whenever the earlier sources gave nothing, keyed only by item and currency.
        If Not blnPriceGot Then
            dblPrice = GetListPrice(strDescription, dl, strItemID, strCurrency)
            If dblPrice > 0 Then
                dblReturn = dblPrice
                blnPriceGot = True
                strPriceType = "PL (" & strDescription & ")"
            End If
        End If

        ' The last source is keyed by module rather than currency and, like the account item
        ' price, accepts any non-zero value.
        If Not blnPriceGot Then
            dblPrice = GetStandardItemPrice(dl, strItemID, strModule)
            If dblPrice <> 0 Then
                dblReturn = dblPrice
                blnPriceGot = True
                strPriceType = "MI"
            End If
        End If

        If Not blnPriceGot Then dblReturn = 0
        Return dblReturn
    End Function

    ''' <summary>
    ''' Returns the account's own price for the item from the ACCOUNT_ITEMS row whose effective
    ''' window covers the current time, taking the most recently started row. A missing row or NULL
    ''' price gives 0. Errors are not caught here: Finally only closes the connection, so exceptions
    ''' reach the caller, including GetItemPrice.
    ''' </summary>
    Public Shared Function GetAccountItemPrice(ByVal dl As clsDatabaseLogon, ByVal strItemID As String, _
                                           ByVal strLedger As String, ByVal strAccount As String) As Double
        'Returns the price of an item for an account
        Dim dblReturn As Double = 0
        Dim strSql As String

        Dim conn As New SqlConnection
        conn.ConnectionString = dl.ConnectString
        conn.Open()

        Try
            strSql = "SELECT TOP 1 ITEM_PRICE"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.ACCOUNT_ITEMS"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE LEDGER = @Ledger"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ACCOUNT = @Account"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND ITEM_ID = @ItemID"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND EFFECTIVE_FROM <= GETDATE()"
            strSql = strSql & vbCrLf
            ' A NULL EFFECTIVE_TO is replaced by the current time, so a row with no end date stays
            ' open-ended.
            strSql = strSql & " AND ISNULL(EFFECTIVE_TO, GETDATE()) >= GETDATE()"
            strSql = strSql & vbCrLf
            ' TOP 1 with this ordering picks the row with the latest start date when several
            ' windows cover the current time.
            strSql = strSql & " ORDER BY EFFECTIVE_FROM DESC"
            Dim cmdPrice As SqlClient.SqlCommand
            cmdPrice = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdPrice, "@Ledger", strLedger)
            AddLookupParameter(cmdPrice, "@Account", strAccount)
            AddLookupParameter(cmdPrice, "@ItemID", strItemID)

            Dim daPrice As New SqlClient.SqlDataAdapter
            Dim dsPrice As New DataSet("dsLookup")
            daPrice.SelectCommand = cmdPrice
            daPrice.Fill(dsPrice, "Lookup")

            If dsPrice.Tables(0).Rows.Count = 1 AndAlso Not dsPrice.Tables(0).Rows(0).IsNull(0) Then
                Dim drPrice As DataRow
                drPrice = dsPrice.Tables(0).Rows(0)
                dblReturn = drPrice(0)
            End If

            daPrice = Nothing
            dsPrice = Nothing
        Finally
            conn.Close()
        End Try

        Return dblReturn
    End Function

    ''' <summary>
    ''' Returns the item's price from the price list series assigned to the account in the given
    ''' currency, taking the header with the latest EFFECTIVE_FROM that has already started.
    ''' strDescription is set to that header's DESCRIPTION. On no match or failure it returns 0 and
    ''' leaves strDescription unchanged.
    ''' </summary>
    Public Shared Function GetAccountListPrice(ByRef strDescription As String, ByVal dl As clsDatabaseLogon, _
                                           ByVal strItemID As String, _
                                           ByVal strCurrency As String, _
                                           ByVal strLedger As String, _
                                           ByVal strAccount As String) As Double
        'Returns the price of an item for an account
        Dim dblReturn As Double = 0
        Dim strSql As String

        Dim conn As New SqlConnection
        conn.ConnectionString = dl.ConnectString
        conn.Open()

        Try
            strSql = "SELECT TOP 1 PLH.DESCRIPTION,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.PRICE,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.DESCRIPTION AS ITEM_DESCRIPTION,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.ITEM_ID,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.UOM_CODE"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.PRICE_LIST_ITEMS PLI"
            strSql = strSql & vbCrLf
            strSql = strSql & " INNER JOIN DSDBA.PRICE_LIST_HEADERS PLH"
            strSql = strSql & vbCrLf
            strSql = strSql & " ON PLH.PRICE_LIST_ID = PLI.PRICE_LIST_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " INNER JOIN DSDBA.PRICE_LIST_SERIES PLS"
            strSql = strSql & vbCrLf
            strSql = strSql & " ON PLS.SERIES_ID = PLH.SERIES_ID"
            strSql = strSql & vbCrLf
            ' The start must be strictly before the current time, a stricter test than the <= used
            ' for account item prices; no end date is checked, so the newest started list wins.
            strSql = strSql & " WHERE PLH.EFFECTIVE_FROM < GETDATE()"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND PLS.COMPANY = PLI.COMPANY"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND PLS.CURRENCY = @Currency"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND PLI.ITEM_ID = @ItemID"
            ' From here the fragments carry no line break, but each begins with a space, so the
            ' SQL words stay separate. An account with no ACCOUNTS row makes the subquery NULL, so
            ' nothing matches and 0 is returned.
            strSql = strSql & " AND PLS.SERIES_ID = (SELECT SERIES_ID FROM DSDBA.ACCOUNTS WHERE COMPANY = PLI.COMPANY AND LEDGER = @Ledger AND ACCOUNT = @Account)"
            strSql = strSql & " ORDER BY PLH.EFFECTIVE_FROM DESC"
            Dim cmdPrice As SqlClient.SqlCommand
            cmdPrice = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdPrice, "@Currency", strCurrency)
            AddLookupParameter(cmdPrice, "@ItemID", strItemID)
            AddLookupParameter(cmdPrice, "@Ledger", strLedger)
            AddLookupParameter(cmdPrice, "@Account", strAccount)

            Dim daPrice As New SqlClient.SqlDataAdapter
            Dim dsPrice As New DataSet("dsLookup")
            daPrice.SelectCommand = cmdPrice
            daPrice.Fill(dsPrice, "Lookup")

            ' TOP 1 limits the result to at most one row, so this test fails only when nothing
            ' matched.
            If dsPrice.Tables(0).Rows.Count = 1 Then
                Dim drPrice As DataRow
                drPrice = dsPrice.Tables(0).Rows(0)
                dblReturn = drPrice("PRICE")
                strDescription = drPrice("DESCRIPTION")
            End If

            daPrice = Nothing
            dsPrice = Nothing
        Catch ex As Exception

        End Try

        conn.Close()
        Return dblReturn
    End Function

    ''' <summary>
    ''' Performs the same lookup as GetAccountListPrice, except that the price list series comes
    ''' from the PROTOTYPES row whose PROTOTYPE_NO equals the template number.
    ''' </summary>
    Public Shared Function GetTemplateListPrice(ByRef strDescription As String, ByVal dl As clsDatabaseLogon, _
                                                ByVal strItemID As String, _
                                                ByVal strCurrency As String, _
                                                ByVal intTemplate As Integer) As Double
        'Returns the price of an item for a template
        Dim dblReturn As Double = 0
        Dim strSql As String

        Dim conn As New SqlConnection
        conn.ConnectionString = dl.ConnectString
        conn.Open()

        Try
            strSql = "SELECT TOP 1 PLH.DESCRIPTION,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.PRICE,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.DESCRIPTION AS ITEM_DESCRIPTION,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.ITEM_ID,"
            strSql = strSql & vbCrLf
            strSql = strSql & " PLI.UOM_CODE"
            strSql = strSql & vbCrLf
            strSql = strSql & " FROM DSDBA.PRICE_LIST_ITEMS PLI"
            strSql = strSql & vbCrLf
            strSql = strSql & " INNER JOIN DSDBA.PRICE_LIST_HEADERS PLH"
            strSql = strSql & vbCrLf
            strSql = strSql & " ON PLH.PRICE_LIST_ID = PLI.PRICE_LIST_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " INNER JOIN DSDBA.PRICE_LIST_SERIES PLS"
            strSql = strSql & vbCrLf
            strSql = strSql & " ON PLS.SERIES_ID = PLH.SERIES_ID"
            strSql = strSql & vbCrLf
            strSql = strSql & " WHERE PLH.EFFECTIVE_FROM < GETDATE()"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND PLS.COMPANY = PLI.COMPANY"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND PLS.CURRENCY = @Currency"
            strSql = strSql & vbCrLf
            strSql = strSql & " AND PLI.ITEM_ID = @ItemID"
            ' A template number with no PROTOTYPES row makes the subquery NULL, so nothing matches
            ' and 0 is returned.
            strSql = strSql & " AND PLS.SERIES_ID = (SELECT SERIES_ID FROM DSDBA.PROTOTYPES WHERE PROTOTYPE_NO = @Template)"
            strSql = strSql & " ORDER BY PLH.EFFECTIVE_FROM DESC"
            Dim cmdPrice As SqlClient.SqlCommand
            cmdPrice = New SqlClient.SqlCommand(strSql, conn)
            AddLookupParameter(cmdPrice, "@Currency", strCurrency)
            AddLookupParameter(cmdPrice, "@ItemID", strItemID)
            ' The template number is an Integer, so it is added directly rather than through
            ' AddLookupParameter, which takes only strings.
            cmdPrice.Parameters.AddWithValue("@Template", intTemplate)

            Dim daPrice As New SqlClient.SqlDataAdapter
            Dim dsPrice As New DataSet("dsLookup")
            daPrice.SelectCommand = cmdPrice
            daPrice.Fill(dsPrice, "Lookup")

            ' On a match the header description goes back through strDescription, which
            ' GetItemPrice places in brackets after PLT.
            If dsPrice.Tables(0).Rows.Count = 1 Then
                Dim drPrice As DataRow
                drPrice = dsPrice.Tables(0).Rows(0)
                dblReturn = drPrice("PRICE")
                strDescription = drPrice("DESCRIPTION")
            End If

            daPrice = Nothing
            dsPrice = Nothing
        Catch ex As Exception

        End Try

        conn.Close()
        Return dblReturn
    End Function

#End Region

End Class
