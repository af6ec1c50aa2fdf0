' Shared lookup functions that read prices, stock quantities, stock dates, a stock value and
' whether a nominal exists from the DSDBA tables of a SQL Server database, using the connection
' string and, in most lookups, the company code held on a clsDatabaseLogon. Each database function
' opens its own SqlConnection, binds most inputs as command parameters, fills a DataSet through a
' SqlDataAdapter, takes a value only when the expected number of rows comes back, and closes the
' connection before returning. Exceptions raised inside each Try are discarded, so a failed query
' looks the same to the caller as an empty one: 0, an empty string, Nothing, False or the default
' date. GetItemFIFOValue works on the newest-first receipts from GetTransactionsForFIFO,
' GetLastStockMovementDate relies on ParseDocTypeList, and no state is shared between calls.
Imports System.Collections.Generic
Imports System.Data.SqlClient

Partial Public Class clsTaltavelLookups

    ''' <summary>
    ''' Finds the item's price on the newest price list that is already in effect and whose series
    ''' uses the requested currency. strDescription is an output: it receives that price list's
    ''' header description, and keeps whatever the caller passed when no row matches or the read
    ''' fails. In those cases the function returns 0.
    ''' </summary>
    Public Shared Function GetListPrice(ByRef strDescription As String,
                                        dl As clsDatabaseLogon,
                                        strItemID As String,
                                        strCurrency As String) As Double
        ' Purpose : Get item list price from a series that matches the currency
        ' Inputs  : Series description, Database logon object, Item ID, currency
        ' Returns : Item List Price

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblPrice As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        ' Opening happens before the Try, so a connection failure reaches the caller; once the
        ' connection is open, any failure in the query is caught and the default 0 is returned.
        cn.Open()

        Try

            strSQL = "SELECT TOP 1 PLH.DESCRIPTION," & vbCrLf
            strSQL = strSQL & " PLI.PRICE," & vbCrLf
            strSQL = strSQL & " PLI.DESCRIPTION AS ITEM_DESCRIPTION," & vbCrLf
            strSQL = strSQL & " PLI.ITEM_ID," & vbCrLf
            strSQL = strSQL & " PLI.UOM_CODE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.PRICE_LIST_ITEMS PLI" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.PRICE_LIST_HEADERS PLH" & vbCrLf
            strSQL = strSQL & " ON PLH.PRICE_LIST_ID = PLI.PRICE_LIST_ID" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.PRICE_LIST_SERIES PLS" & vbCrLf
            strSQL = strSQL & " ON PLS.SERIES_ID = PLH.SERIES_ID" & vbCrLf
            ' Only lists whose EFFECTIVE_FROM has passed qualify, and the descending order with
            ' TOP 1 picks the latest of them. For example, lists effective a month ago and a week
            ' ago both qualify and the week-old list wins, while a list starting tomorrow is
            ' ignored.
            strSQL = strSQL & " WHERE PLH.EFFECTIVE_FROM < GETDATE()" & vbCrLf
            strSQL = strSQL & " AND PLS.COMPANY = PLI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND PLS.CURRENCY = @Currency" & vbCrLf
            strSQL = strSQL & " AND PLI.ITEM_ID = @ItemID"
            strSQL = strSQL & " ORDER BY PLH.EFFECTIVE_FROM DESC"

            cmToRun = New SqlCommand(strSQL, cn)
            ' If() turns a Nothing argument into an empty string, because a parameter whose value
            ' is Nothing counts as not supplied when the command runs; an empty currency or item
            ' simply matches no rows.
            cmToRun.Parameters.AddWithValue("@Currency", If(strCurrency, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            ' TOP 1 means at most one row comes back, so a count of 1 is the found case and 0
            ' leaves the defaults in place.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                ' The implicit conversion to Double throws if PRICE is NULL; that exception is
                ' caught below, and because the description is assigned after the price,
                ' strDescription is then left unchanged.
                dblPrice = drLU("PRICE")
                ' pass back series description
                strDescription = CStr(drLU("DESCRIPTION"))
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblPrice

    End Function

    ''' <summary>
    ''' Reads the item's price from the module item table for the logon's company and the given
    ''' module. There is no TOP 1 here, so the price is used only when exactly one row matches; no
    ''' rows or several rows both give 0. A NULL price becomes 0 through ISNULL in the query.
    ''' </summary>
    Public Shared Function GetStandardItemPrice(dl As clsDatabaseLogon,
                                                strItemID As String,
                                                strModule As String) As Double
        ' Purpose : Get standard item price
        ' Inputs  : Database logon object, Item ID, module code
        ' Returns : Item Standard Price

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblPrice As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try

            strSQL = "SELECT ISNULL(PRICE,0) AS PRICE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND MODULE = @Module" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ItemID"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@Module", If(strModule, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                dblPrice = drLU("PRICE")
            End If

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblPrice

    End Function

    ''' <summary>
    ''' Takes the price from the line of the newest document of the given type for this ledger,
    ''' account and currency, skipping documents with status 'ZZ'. Whatever the header says,
    ''' strPriceType works as an output: it is set to "None" on entry and to "Last used" only when a
    ''' price was read, so callers can tell a real zero price from having no document history.
    ''' </summary>
    Public Shared Function GetLastDocumentPrice(ByRef strPriceType As String,
                                                dl As clsDatabaseLogon,
                                                strDocumentType As String,
                                                strLedger As String,
                                                strAccount As String,
                                                strCurrency As String,
                                                strItemID As String) As Double
        ' Purpose : Get item price from the most recent document line
        ' Inputs  : Price Type passed ByRef (Not Used)
        '           Database logon object
        '           Document type
        '           Ledger
        '           Account
        '           Currency
        '           Item ID
        ' Returns : Item Price

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblPrice As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        ' Set before the Try so the caller sees "None" even when the query fails or finds nothing;
        ' the incoming value is never read.
        strPriceType = "None"

        Try

            ' When several documents share the newest DOCUMENT_DATE, the ORDER BY has no further
            ' tie-break, so which of those lines supplies the price is not fixed.
            strSQL = "SELECT TOP 1 DI.DOCUMENT_PRICE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " ON DI.COMPANY  = D.COMPANY" & vbCrLf
            strSQL = strSQL & " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " WHERE D.[STATUS] <> 'ZZ'" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_TYPE = @DocumentType" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_CURRENCY = @Currency" & vbCrLf
            strSQL = strSQL & " AND D.LEDGER = @Ledger" & vbCrLf
            strSQL = strSQL & " AND D.ACCOUNT = @Account" & vbCrLf
            strSQL = strSQL & " AND DI.ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " ORDER BY D.DOCUMENT_DATE DESC"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@DocumentType", If(strDocumentType, ""))
            cmToRun.Parameters.AddWithValue("@Currency", If(strCurrency, ""))
            cmToRun.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            cmToRun.Parameters.AddWithValue("@Account", If(strAccount, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                ' Column 0 is DOCUMENT_PRICE, the only selected column; a NULL there fails the
                ' conversion, the exception is caught, and strPriceType stays "None".
                dblPrice = drLU.Item(0)
                strPriceType = "Last used"
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblPrice

    End Function

    ''' <summary>
    ''' Returns the price on the newest line for the item on a 'PO' document, filtering only by
    ''' type, status and item, and passes that document's currency back through strCurrency. When
    ''' nothing is found or the read fails, 0 is returned and strCurrency keeps the value the caller
    ''' passed in.
    ''' </summary>
    Public Shared Function GetLastPurchasePrice(dl As clsDatabaseLogon,
                                                strItemID As String,
                                                ByRef strCurrency As String) As Double
        ' Purpose : Get item price from most recent purchase order
        ' Inputs  : Database logon object, Item ID
        ' Returns : Item Purchase Price

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblPrice As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try

            strSQL = "SELECT TOP 1 DI.DOCUMENT_PRICE," & vbCrLf
            strSQL = strSQL & " D.DOCUMENT_CURRENCY" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " ON DI.COMPANY  = D.COMPANY" & vbCrLf
            strSQL = strSQL & " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " WHERE D.[STATUS] <> 'ZZ'" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_TYPE = 'PO'" & vbCrLf
            strSQL = strSQL & " AND DI.ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " ORDER BY D.DOCUMENT_DATE DESC"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                dblPrice = drLU.Item(0)
                ' A NULL document currency is reported as the logon's home currency, so a found
                ' price always comes back with a currency beside it.
                If drLU.IsNull(1) Then
                    strCurrency = dl.HomeCurrency
                ' Pass currency back by reference
                Else
                    strCurrency = CStr(drLU.Item(1))
                End If
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblPrice

    End Function

    ''' <summary>
    ''' Collects the item's incoming stock movements for the logon's company: 'RE' transactions that
    ''' are not reversals, have a positive quantity and belong to a document whose status is not
    ''' 'ZZ' and whose type is not 'ST' or 'TF'. Rows come back newest first, which GetItemFIFOValue
    ''' depends on. An empty result, or a failure after the connection opens, returns Nothing
    ''' instead of an empty DataSet.
    ''' </summary>
    Public Shared Function GetTransactionsForFIFO(dl As clsDatabaseLogon,
                                                  strItem As String) As DataSet
        ' Purpose : Get stock transactions used for FIFO calc
        ' Inputs  : Database connection object, item ID
        ' Returns : FIFO Detial DataSet or Nothing if no FIFO batches

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim dsReturn As DataSet = Nothing
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        ' connect to stock database
        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try

            ' Standard transactions query
            strSQL = "SELECT ST.DOCUMENT_NO," & vbCrLf
            strSQL = strSQL & " D.DOCUMENT_TYPE," & vbCrLf
            strSQL = strSQL & " ST.TRANSACTION_DATE," & vbCrLf
            strSQL = strSQL & " ST.QUANTITY," & vbCrLf
            ' A missing price counts as 0, so such a batch adds quantity to the FIFO walk but
            ' nothing to the value.
            strSQL = strSQL & " ISNULL(ST.PRICE,0) AS PRICE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.STOCK_TRANSACTIONS ST" & vbCrLf
            strSQL = strSQL & " ON DI.COMPANY = ST.COMPANY" & vbCrLf
            strSQL = strSQL & " AND DI.DOCUMENT_NO = ST.DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DI.ITEM_ID = ST.ITEM_ID" & vbCrLf
            ' Each document line is matched to its own stock transaction through REPLICA_ITEM_SEQ
            ' = SEQUENCE_NO, so a document with several lines for the same item yields one row per
            ' line rather than every pairing of lines and transactions.
            strSQL = strSQL & " AND DI.REPLICA_ITEM_SEQ = ST.SEQUENCE_NO" & vbCrLf
            strSQL = strSQL & " WHERE DI.COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND DI.ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " AND ST.TRANSACTION_TYPE = 'RE'" & vbCrLf
            strSQL = strSQL & " AND ST.REVERSE_TRANSACTION = 'N'" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_TYPE NOT IN ('ST','TF')" & vbCrLf
            strSQL = strSQL & " AND D.STATUS <> 'ZZ'" & vbCrLf
            strSQL = strSQL & " AND ST.QUANTITY > 0" & vbCrLf
            strSQL = strSQL & " ORDER BY ST.TRANSACTION_DATE DESC"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItem, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            ' if we have some batches, populate the dataset
            If dsLookup.Tables(0).Rows.Count > 0 Then
                ' The filled DataSet itself is returned, holding one table named "Lookup" that
                ' callers reach as Tables(0).
                dsReturn = dsLookup
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dsReturn

    End Function

    ''' <summary>
    ''' Values a quantity of stock by treating it as made up of the most recent receipts: it walks
    ''' the batches from GetTransactionsForFIFO newest first, taking whole batches until the
    ''' remaining quantity fits inside one batch, which is then taken only in part. For 15 units
    ''' with batches of 10 at 2.00 then 8 at 3.00, the first batch is used whole for 20.00 leaving
    ''' 5, and the second covers those 5 for 15.00, a total of 35.00.
    ''' </summary>
    Public Shared Function GetItemFIFOValue(dl As clsDatabaseLogon,
                                            strItem As String,
                                            dblQtyInStock As Double) As Double
        ' Purpose : Calculate the value of free stock based on FIFO method
        ' Inputs  : Database connection object, item ID, quantity to value
        ' Returns : Value

        Dim dblTotalValue As Double = 0
        Dim intMaxBatches As Integer
        Dim drData As DataRow
        Dim dblLineValue As Double
        Dim dblLineQty As Double
        ' dblQtyRemain counts down the quantity still to be valued, starting from the full
        ' requested quantity.
        Dim dblQtyRemain As Double = dblQtyInStock
        Dim dsTrans As DataSet

        Try
            ' Get all the incoming transactions for FIFO calc
            dsTrans = GetTransactionsForFIFO(dl, strItem)

            ' if we have some batches to work with
            If dsTrans IsNot Nothing Then
                intMaxBatches = dsTrans.Tables(0).Rows.Count - 1
                ' Work back until all items covered
                For nBatch As Integer = 0 To intMaxBatches
                    drData = dsTrans.Tables(0).Rows(nBatch)
                    dblLineQty = 0
                    dblLineValue = 0
                    ' If the whole batch covers the quantity remaining, work with that quantity and stop
                    If dblQtyRemain <= drData.Item("QUANTITY") Then
                        dblLineQty = dblQtyRemain
                        dblLineValue = CDbl(drData.Item("PRICE"))
                        dblTotalValue += (dblLineQty * dblLineValue)
                        Exit For
                    Else
                        ' not all of the batch matters in calculating the value, use up all batch
                        ' quantities and determine the quantity remaining.
                        dblLineQty = drData.Item("QUANTITY")
                        dblLineValue = drData.Item("PRICE")
                        dblTotalValue += (dblLineQty * dblLineValue)
                        dblQtyRemain -= dblLineQty
                    End If
                Next
            End If

        Catch exSQL As Exception
        End Try

        Return dblTotalValue

    End Function

    ''' <summary>
    ''' Reads the stock total held on the item record itself rather than summing balance rows. Here
    ''' the connection is opened inside the Try, so a connection failure also returns 0 instead of
    ''' reaching the caller, and Close on a connection that never opened does not raise.
    ''' </summary>
    Public Shared Function GetTotalStock(dl As clsDatabaseLogon,
                                         strItem As String) As Double
        ' Purpose : Get total stock for item
        ' Inputs  : Database connection object, item ID
        ' Returns : Stock Balance from items stock balance header

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblTotalStock As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        Try

            cn.ConnectionString = dl.ConnectString
            cn.Open()

            strSQL = "SELECT I.TOTAL_STOCK AS STOCKBAL" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEMS I" & vbCrLf
            strSQL = strSQL & " WHERE I.COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = @ItemID"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItem, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                ' A NULL TOTAL_STOCK fails the conversion and is caught, so it reads as 0.
                dblTotalStock = drLU("STOCKBAL")
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblTotalStock

    End Function

    ''' <summary>
    ''' Sums the item's balances across every child location of one parent location, named by its
    ''' location code, or by its description when blnUseDesc is True. When strUseQuarantineStock is
    ''' "Y", locations flagged as quarantine are left out of the sum; any other value, including an
    ''' empty string, keeps them in.
    ''' </summary>
    Public Shared Function GetStockAtLocation(dl As clsDatabaseLogon,
                                              strItemID As String,
                                              strParentLoc As String,
                                              strUseQuarantineStock As String,
                                              Optional ByVal blnUseDesc As Boolean = False) As Double
        ' Purpose : Get stock at specified locaiton if blnUseDesc = False or description

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblTotalStock As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        Try

            cn.ConnectionString = dl.ConnectString
            cn.Open()

            strSQL = "SELECT SUM(QUANTITY) AS STOCKBAL" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.STOCK_BALANCE" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ItemID" & vbCrLf
            If strUseQuarantineStock = "Y" Then
                strSQL = strSQL & " AND STOCK_LOCATION NOT IN" & vbCrLf
                strSQL = strSQL & " (SELECT STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS" & vbCrLf
                strSQL = strSQL & " WHERE QUARANTINE_LOCATION = 'Y')" & vbCrLf
            End If
            strSQL = strSQL & " AND STOCK_LOCATION IN" & vbCrLf
            strSQL = strSQL & " (SELECT STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS" & vbCrLf
            ' The innermost subquery is compared with =, so it must return a single location; if a
            ' description is shared by several locations SQL Server raises an error, which is
            ' caught, and the result is 0. A parent that matches nothing gives no child locations
            ' and also 0.
            strSQL = strSQL & " WHERE PARENT_LOCATION =" & vbCrLf
            strSQL = strSQL & " (SELECT STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS" & vbCrLf
            If blnUseDesc Then
                strSQL = strSQL & " WHERE DESCRIPTION = @ParentLoc))" & vbCrLf
            Else
                strSQL = strSQL & " WHERE STOCK_LOCATION = @ParentLoc))" & vbCrLf
            End If
            ' Grouping by ITEM_ID makes the query return no row at all when nothing matches,
            ' instead of one row holding a NULL sum, so the Rows.Count check leaves the result at
            ' 0.
            strSQL = strSQL & " GROUP BY ITEM_ID"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            cmToRun.Parameters.AddWithValue("@ParentLoc", If(strParentLoc, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                dblTotalStock = drLU("STOCKBAL")
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblTotalStock

    End Function

    ''' <summary>
    ''' Sums the item's balances at the child locations of strParentLoc, matched by code only, then
    ''' subtracts the item's ALLOC_TO_WORKS and ON_ORDER_FROM_CUSTOMER quantities, both read from
    ''' the item record with NULL treated as 0.
    ''' </summary>
    Public Shared Function GetFreeStockAtLocation(dl As clsDatabaseLogon,
                                                  strItemID As String,
                                                  strParentLoc As String) As Double
        ' Purpose : Get the specified item's free stock balance at a specific location.  Calculated by deducting
        '           the item's 'Alloc to Works' and 'On order from customer' quantities from the in-stock 
        '           quantity at the specified location.

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblTotalStock As Double = 0
        Dim dblFreeStock As Double
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        Try

            cn.ConnectionString = dl.ConnectString
            cn.Open()

            strSQL = "SELECT" & vbCrLf
            strSQL = strSQL & " SUM(STOCKBAL.QUANTITY) as STOCKBAL," & vbCrLf
            strSQL = strSQL & " ISNULL(I.ALLOC_TO_WORKS,0) AS ALLOC_TO_WORKS," & vbCrLf
            strSQL = strSQL & " ISNULL(I.ON_ORDER_FROM_CUSTOMER,0) AS ON_ORDER_FROM_CUSTOMER" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEMS I" & vbCrLf
            strSQL = strSQL & " JOIN DSDBA.STOCK_BALANCE as STOCKBAL" & vbCrLf
            strSQL = strSQL & "   ON STOCKBAL.COMPANY = I.COMPANY" & vbCrLf
            strSQL = strSQL & "  AND STOCKBAL.ITEM_ID = I.ITEM_ID" & vbCrLf
            strSQL = strSQL & " WHERE I.COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = @ItemID" & vbCrLf
            strSQL &= "AND STOCKBAL.STOCK_LOCATION IN (select STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS where PARENT_LOCATION = @ParentLoc)"
            ' The two item quantities repeat on every joined balance row, so grouping on them lets
            ' them sit beside the SUM and keeps the balances in one sum per distinct pair. With no
            ' balance rows at those locations the join yields nothing and the function returns 0
            ' rather than a negative figure.
            strSQL &= "group by  ISNULL(I.ALLOC_TO_WORKS,0), ISNULL(I.ON_ORDER_FROM_CUSTOMER,0)"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            cmToRun.Parameters.AddWithValue("@ParentLoc", If(strParentLoc, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                ' Worked example: balances of 60 and 40 at two child locations give STOCKBAL 100;
                ' with ALLOC_TO_WORKS 20 and ON_ORDER_FROM_CUSTOMER 15 the free stock is 100 - 20
                ' - 15 = 65. The result goes below zero when those two quantities exceed the
                ' balance.
                dblFreeStock = drLU("STOCKBAL")
                dblFreeStock -= drLU("ALLOC_TO_WORKS")
                dblFreeStock -= drLU("ON_ORDER_FROM_CUSTOMER")
                ' The figure is copied into the return value only after both subtractions succeed,
                ' so a failed conversion returns 0 rather than a partial amount.
                dblTotalStock = dblFreeStock
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblTotalStock

    End Function

    ''' <summary>
    ''' Sums the item's quantity at exactly one location, without the parent lookup the other
    ''' location functions use. A non-empty strBatchNo switches the source to the batch balance
    ''' table and adds a batch filter; an empty batch reads the ordinary balance table across all
    ''' batches.
    ''' </summary>
    Public Shared Function GetStockAtSubLocation(dl As clsDatabaseLogon,
                                                 strItemID As String,
                                                 strLoc As String,
                                                 Optional ByVal strBatchNo As String = "") As Double
        ' Purpose : Get all stock for an item at the supplied branch location
        ' Inputs  : database logon, item ID, branch location, optional batch
        ' Returns : Quantity available

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblTotalStock As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        Try

            cn.ConnectionString = dl.ConnectString
            cn.Open()

            strSQL = "SELECT SUM(QUANTITY) AS STOCKBAL" & vbCrLf
            If strBatchNo <> "" Then
                strSQL = strSQL & " FROM DSDBA.BATCH_STOCK_BAL" & vbCrLf
            Else
                strSQL = strSQL & " FROM DSDBA.STOCK_BALANCE" & vbCrLf
            End If
            strSQL = strSQL & " WHERE COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " AND STOCK_LOCATION = @Loc" & vbCrLf
            If strBatchNo <> "" Then
                strSQL = strSQL & " AND BATCH_NO = @BatchNo" & vbCrLf
            End If
            strSQL = strSQL & " GROUP BY ITEM_ID"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            cmToRun.Parameters.AddWithValue("@Loc", If(strLoc, ""))
            ' @BatchNo is bound in every case; when no batch is given the SQL never refers to it,
            ' so the extra parameter has no effect.
            cmToRun.Parameters.AddWithValue("@BatchNo", If(strBatchNo, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                dblTotalStock = drLU("STOCKBAL")
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblTotalStock

    End Function

    ''' <summary>
    ''' Returns the item's stock period balance at one location for the last period before the one
    ''' that contains dtDate. The inner query finds the first listed period whose PERIODEND is on or
    ''' after dtDate, and the outer query takes the newest balance row with a smaller YEARCODE +
    ''' PERIOD key. ISNULL wraps the whole lookup, so a successful run returns one row and a missing
    ''' balance reads as 0.
    ''' </summary>
    Public Shared Function GetOpeningSPB(dl As clsDatabaseLogon,
                                         strLocation As String,
                                         dtDate As Date,
                                         strItem As String) As Double
        ' Purpose : Get SPB balance as at last SPB before the year supplied
        ' Inputs  : database logon, location, year, item
        ' Returns : Quantity as at last period

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLU As DataRow
        Dim dblStockBal As Double = 0
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try
            strSQL = "(SELECT ISNULL((SELECT TOP 1 QUANTITY" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.STOCK_PERIOD_BAL" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " AND STOCK_LOCATION = @Location" & vbCrLf
            strSQL = strSQL & " AND YEARCODE + PERIOD <" & vbCrLf
            strSQL = strSQL & " (SELECT TOP 1 YEARCODE + PERIOD" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
            ' The date is written into the SQL as yyyyMMdd text rather than passed as a parameter,
            ' so the server must be able to read it.
            strSQL = strSQL & " WHERE PERIODEND >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtDate) & "'" & vbCrLf
            strSQL = strSQL & " AND PERIOD IS NOT NULL" & vbCrLf
            ' Period codes in this list are skipped when choosing the period that contains dtDate.
            ' If dtDate falls after every period end, the inner query returns NULL, no balance
            ' compares as smaller, and the result is 0.
            strSQL = strSQL & " AND PERIOD NOT IN ('R','00','13','98','99')" & vbCrLf
            strSQL = strSQL & " ORDER BY PERIODEND)" & vbCrLf
            strSQL = strSQL & " ORDER BY YEARCODE DESC, PERIOD DESC),0))"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItem, ""))
            cmToRun.Parameters.AddWithValue("@Location", If(strLocation, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLU = dsLookup.Tables(0).Rows(0)
                ' Column 0 is the unnamed ISNULL result, so it is read by position.
                dblStockBal = drLU(0)
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dblStockBal

    End Function

    ''' <summary>
    ''' Finds the transaction date of the item's most recent stock movement on a document whose
    ''' status is not 'ZZ', optionally limited to certain document types and to the child locations
    ''' of strLoc. When nothing is found or the query fails, the Date default (DateTime.MinValue) is
    ''' returned, so a caller checking for no movement must compare with that value.
    ''' </summary>
    Public Shared Function GetLastStockMovementDate(dl As clsDatabaseLogon,
                                                    strItem As String,
                                                    strDocTypesIn As String,
                                                    Optional ByVal strLoc As String = "") As Date
        ' Purpose : Retrieve the last date a stock movement took place based on
        '           the document type or section of documents
        ' Inputs  : Database control, item ID, string of doc types
        '           Either string or empty
        '           String lists doc types i.e. "('ST','TF')"
        '           Empty string results in all doc types being tested
        ' Returns : Last movement date or Nothing if none found

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim dtLastMovement As Date = Nothing
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try
            ' Standard stock transactions query
            strSQL = "SELECT TOP 1 ST.TRANSACTION_DATE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.STOCK_TRANSACTIONS ST" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENTS D" & vbCrLf
            strSQL = strSQL & " ON ST.COMPANY = D.COMPANY" & vbCrLf
            strSQL = strSQL & " AND ST.DOCUMENT_NO = D.DOCUMENT_NO" & vbCrLf
            ' The company test sits in the join condition; for an inner join this filters the same
            ' way as a WHERE clause.
            strSQL = strSQL & " AND D.COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " WHERE ST.ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " AND D.STATUS <> 'ZZ'" & vbCrLf
            ' The caller's text list is broken into separate values, each bound as its own
            ' parameter. For "('ST','TF')" the values are ST and TF, the names are @DocType0 and
            ' @DocType1, and the clause becomes IN (@DocType0, @DocType1); an empty or blank list
            ' adds no clause, so every document type qualifies.
            Dim lstDocTypes As List(Of String) = ParseDocTypeList(strDocTypesIn)
            If lstDocTypes.Count > 0 Then
                Dim lstDocTypeNames As New List(Of String)
                For intType As Integer = 0 To lstDocTypes.Count - 1
                    lstDocTypeNames.Add("@DocType" & intType)
                Next
                strSQL = strSQL & " AND D.DOCUMENT_TYPE IN (" & String.Join(", ", lstDocTypeNames) & ")" & vbCrLf
            End If
            ' Add a location filter if supplied
            If strLoc <> "" Then
                strSQL = strSQL & " AND ST.STOCK_LOCATION IN" & vbCrLf
                strSQL = strSQL & " (SELECT STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS" & vbCrLf
                strSQL = strSQL & " WHERE PARENT_LOCATION = @Loc)" & vbCrLf
            End If
            strSQL = strSQL & " ORDER BY ST.TRANSACTION_DATE DESC"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItem, ""))
            ' @Loc is bound even when no location filter was added; the SQL then does not refer to
            ' it.
            cmToRun.Parameters.AddWithValue("@Loc", If(strLoc, ""))
            ' Names are built from the same index as in the IN clause above, so the two loops must
            ' stay in step.
            For intType As Integer = 0 To lstDocTypes.Count - 1
                cmToRun.Parameters.AddWithValue("@DocType" & intType, lstDocTypes(intType))
            Next
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            ' if we have a record set, pass back the max date
            If dsLookup.Tables(0).Rows.Count = 1 Then
                ' CDate on a NULL TRANSACTION_DATE throws; the exception is caught and the default
                ' date is returned.
                dtLastMovement = CDate(dsLookup.Tables(0).Rows(0).Item(0))
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dtLastMovement

    End Function

    ''' <summary>
    ''' Turns a SQL-style list into bare values: trim, drop one pair of outer parentheses, split on
    ''' commas, trim each part, strip one pair of single quotes and turn doubled quotes into one.
    ''' For example " ('ST', 'TF') " gives ST and TF, "ST,TF" without quotes gives the same, and
    ''' Nothing or "()" gives an empty list.
    ''' </summary>
    Private Shared Function ParseDocTypeList(strList As String) As List(Of String)
        ' Split a doc type list such as "('ST','TF')" into its individual values
        Dim lstTypes As New List(Of String)
        Dim strBody As String = If(strList, "").Trim()
        If strBody.StartsWith("(") AndAlso strBody.EndsWith(")") Then
            strBody = strBody.Substring(1, strBody.Length - 2)
        End If
        ' The split ignores quoting, so a comma inside a quoted value would cut it in two.
        For Each strPart As String In strBody.Split(","c)
            Dim strValue As String = strPart.Trim()
            If strValue.Length >= 2 AndAlso strValue.StartsWith("'") AndAlso strValue.EndsWith("'") Then
                strValue = strValue.Substring(1, strValue.Length - 2).Replace("''", "'")
            End If
            ' Empty parts, such as the one after a trailing comma or a quoted empty string '', are
            ' dropped.
            If strValue <> "" Then
                lstTypes.Add(strValue)
            End If
        Next
        Return lstTypes
    End Function

    ''' <summary>
    ''' Returns YEARCODE and PERIOD of the item's earliest stock transaction for the logon's
    ''' company, joined by a dot, or an empty string when there are none. Unlike the movement-date
    ''' lookup, no document status or type is checked.
    ''' </summary>
    Public Shared Function GetOldestStockTranPeriod(dl As clsDatabaseLogon, strItem As String) As String
        ' Purpose : Get oldest stock transaction period for item
        ' Inputs  : Database connection object, item ID
        ' Returns : Period in format yyyy.pp

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim strOldestPeriod As String = ""
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try
            ' Standard stock transactions query
            strSQL = "SELECT TOP 1 ST.YEARCODE + '.' + ST.PERIOD" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.STOCK_TRANSACTIONS ST" & vbCrLf
            strSQL = strSQL & " WHERE ST.COMPANY = @CompanyCode AND ST.ITEM_ID = @ItemID" & vbCrLf
            strSQL = strSQL & " ORDER BY ST.TRANSACTION_DATE"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItem, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            ' A NULL value in this column makes CStr fail; the error is caught and the result
            ' stays empty.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                ' if we have a record set, pass back the period
                strOldestPeriod = CStr(dsLookup.Tables(0).Rows(0).Item(0))
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return strOldestPeriod

    End Function

    ''' <summary>
    ''' Returns one row per balance record of the item for the logon's company, each with its
    ''' location and that location's parent. Rows are neither summed nor grouped and no ORDER BY is
    ''' given, so any grouping by parent or ordering is up to the caller. No rows, or a failure
    ''' after opening, gives Nothing instead of an empty table.
    ''' </summary>
    Public Shared Function GetStockBalances(dl As clsDatabaseLogon,
                                            strItemID As String) As DataTable
        ' Purpose : Get stock balances grouped by branch
        ' Inputs  : Database logon control, Item ID
        ' Returns : DataTable or nothing if no stock balances found

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim dtReturn As DataTable = Nothing
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try

            strSQL = "SELECT SL.PARENT_LOCATION," & vbCrLf
            strSQL = strSQL & " SB.STOCK_LOCATION," & vbCrLf
            strSQL = strSQL & " SB.QUANTITY" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.STOCK_BALANCE SB" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.STOCK_LOCATIONS SL" & vbCrLf
            strSQL = strSQL & " ON SL.COMPANY = SB.COMPANY" & vbCrLf
            strSQL = strSQL & " AND SL.STOCK_LOCATION = SB.STOCK_LOCATION" & vbCrLf
            strSQL = strSQL & " WHERE SB.COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND SB.ITEM_ID = @ItemID" & vbCrLf

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count > 0 Then
                ' The table handed back is the one the adapter filled, with columns
                ' PARENT_LOCATION, STOCK_LOCATION and QUANTITY.
                dtReturn = dsLookup.Tables(0)
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return dtReturn

    End Function

    ''' <summary>
    ''' Checks for a nominal for the logon's company by selecting a constant for each matching row.
    ''' True needs exactly one match, so no match, several matches or a query failure all give
    ''' False.
    ''' </summary>
    Public Shared Function TaltavelNominalExists(dl As clsDatabaseLogon,
                                                 strNominal As String) As Boolean
        ' Purpose : Determine whether a nominal exists in Taltavel
        ' Inputs  : Database logon control, Nominal to test
        ' Returns : True or False

        Dim strSQL As String
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim blnReturn As Boolean = False
        Dim cn As New SqlConnection
        Dim cmToRun As SqlCommand

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try
            strSQL = "SELECT 'x'" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.NOMINALS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @CompanyCode" & vbCrLf
            strSQL = strSQL & " AND NOMINAL = @Nominal"

            cmToRun = New SqlCommand(strSQL, cn)
            cmToRun.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmToRun.Parameters.AddWithValue("@Nominal", If(strNominal, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            daLookup.SelectCommand = cmToRun
            daLookup.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                blnReturn = True
            End If

            daLookup = Nothing
            dsLookup = Nothing

        Catch exSQL As Exception
        End Try

        cn.Close()

        Return blnReturn

    End Function

End Class
