' Posts the stock movements for the current document. One query gathers its lines together with
' split-line rows, batch rows and, when dynamic kits are in use, kit component rows. Each
' qualifying row becomes one stock transaction record, or two for a transfer, after which the
' item's average price, its price-period record and the sublocation's period balance are
' refreshed. UpdateStockBalance is called once after all rows, and UpdateStockPeriodBal is the
' shared helper that adjusts one period balance row. Both methods read document state held by the
' class: mdl, mstrDocType, mstrDocumentNo and several flags.
Imports FenbeNix.Net
Imports FenbeNix.Common.clsTaltavelLookups
Imports FenbeNix.Common.clsTaltavelSPs
Imports System.Data.SqlClient

Partial Public Class clsDocument



#Region " Public Methods "


#Region " Stock Transactions "



    ''' <summary>
    ''' Returns True when every row was posted, when the document type posts no stock, or when a
    ''' customer return is not set to go back to stock. Returns False when an insert fails or an
    ''' exception is caught; a caught exception also leaves its text in mstrErrorMessage.
    ''' blnForceUseDK adds the kit component rows even when mblnUsingDK is off. Rows already posted
    ''' before a failure are not undone by this method.
    ''' </summary>
    Public Function CreateStockTransactions(Optional ByVal blnForceUseDK As Boolean = False) As Boolean

        Dim strSQL As String

        Dim intRow As Short

        Dim objStockTransaction As clsStockTransaction
        Dim strYearAndPeriod As String

        ' Only set for customer returns, where this system setting decides whether the return
        ' touches stock at all.
        Dim blnReturnToStock As Boolean = False

        ' Holds the signed stocktake difference for ST and the quantity actually posted for the
        ' other types. It is reused after the transaction branch to size the period balance
        ' change.
        Dim dblQuantitySold As Double

        ' Set to the row index n in the normal branch so kit component rows get distinct sequence
        ' numbers.
        Dim intSeq As Short

        ' Set inside whichever transaction branch runs and read afterwards to decide the sign of
        ' the period balance change, so every branch must assign it before the balance update.
        Dim blnIsIssue As Boolean

        Dim objConn As New SqlConnection

        Dim strBatchTracking, strITemId, strReplacementId, strItemBatchTracking As String

        ' Cleared at the start so a message left from an earlier call does not survive a
        ' successful run.
        mstrErrorMessage = ""

        objConn.ConnectionString = mdl.ConnectString
        ' Open sits outside the Try, so a connection failure reaches the caller as an exception
        ' without setting mstrErrorMessage. Once the connection is open, the Finally below closes
        ' it on every exit path, including the early Return statements.
        objConn.Open()

        Try

            ' The system-wide setting is only passed to UpdateStockBalance after the loop, and an
            ' empty value is treated as N. Per-row batch handling instead uses each item's own
            ' BATCH_TRACKING column.
            strBatchTracking = GetTaltavelSystemSetting(mdl, "BATCH_TRACKING")
            If strBatchTracking = "" Then
                strBatchTracking = "N"
            End If

            Dim n As Short
            Dim dr As DataRow

            ' Only these ten document types post stock. Any other type falls through to Case Else,
            ' and the method returns True without posting anything.
            Select Case mstrDocType
                Case "GR", "SR", "DS", "CR", "IR", "RE", "II", "IS", "TF", "ST"

                    ' Computed once for the whole document from today's date. The value is split
                    ' at the colon into Yearcode and Period for every transaction, price-period
                    ' and balance record written below.
                    strYearAndPeriod = GetYearAndPeriod(Date.Today)

                    '-------------------------------------------------------------
                    If mstrDocType = "CR" Then
                        ' Any value other than Y, including an empty setting, makes a customer
                        ' return post nothing and report success.
                        blnReturnToStock = (GetTaltavelSystemSetting(mdl, "customer_return_to_stock") = "Y")
                        If Not blnReturnToStock Then
                            Return True
                        End If
                    End If
                    '-------------------------------------------------------------

                    '---------------------------------------------------------------------------
                    'Bit sneaky - use a "dodgy" UNION to get all the batch tracked items into
                    'one result set
                    '---------------------------------------------------------------------------
                    'Flag whether item is part of split (X) and deal with combinations here too
                    'as 'returns' work differently and we don't position the update_stock flag
                    '---------------------------------------------------------------------------
                    strSQL = "SELECT DI.ITEM_ID," & vbCrLf
                    strSQL &= " DI.REPLICA_ITEM_SEQ," & vbCrLf
                    strSQL &= " DI.STOCK_SUBLOCATION," & vbCrLf
                    strSQL &= " DI.TRANSF_FROM_SUBLOC," & vbCrLf
                    strSQL &= " DI.QUANTITY," & vbCrLf
                    ' The ISNULL defaults here and below keep DBNull out of the quantity and price
                    ' arithmetic in the loop, so a missing delivered or stocktake quantity counts
                    ' as 0.
                    strSQL &= " ISNULL(DI.DELIVERED_QUANTITY,0) AS DELIVERED_QUANTITY," & vbCrLf
                    strSQL &= " ISNULL(DI.STOCKTAKE_QUANTITY,0) AS STOCKTAKE_QUANTITY," & vbCrLf
                    strSQL &= " ISNULL(DI.PRICE,0) AS PRICE," & vbCrLf
                    strSQL &= " DI.BATCH_NO," & vbCrLf
                    strSQL &= " I.STOCK_ITEM," & vbCrLf
                    ' An item with no batch tracking value is read as N, which skips both batch
                    ' branches in the loop and leaves BatchNo unset.
                    strSQL &= " ISNULL(I.BATCH_TRACKING,'N') AS BATCH_TRACKING," & vbCrLf
                    strSQL &= " ISNULL(I.AVERAGE_PRICE,0) AS AVERAGE_PRICE," & vbCrLf
                    strSQL &= " ISNULL(I.COST_OF_SALES,0) AS COST_OF_SALES," & vbCrLf
                    strSQL &= " ISNULL(DI.DYN_KIT_ITEM,'N') AS DYN_KIT_ITEM," & vbCrLf
                    ' These constant columns give every branch of the UNION the same shape.
                    ' Ordinary lines are never kit components, so they carry N, component id 0 and
                    ' sequence 0.
                    strSQL &= " 'N' AS DYN_KIT_COMP," & vbCrLf
                    strSQL &= " '0' AS COMPONENT_ID," & vbCrLf
                    strSQL &= " 0 AS SEQNO," & vbCrLf
                    ' A null UPDATE_STOCK counts as Y, so the loop skips only lines explicitly set
                    ' to something else.
                    strSQL &= " ISNULL(DI.UPDATE_STOCK,'Y') AS UPDATE_STOCK" & vbCrLf
                    strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL &= " INNER JOIN DSDBA.ITEMS I" & vbCrLf
                    strSQL &= " ON DI.COMPANY = I.COMPANY " & vbCrLf
                    strSQL &= " AND DI.ITEM_ID = I.ITEM_ID " & vbCrLf
                    strSQL &= " WHERE DI.COMPANY = @Company" & vbCrLf
                    strSQL &= " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
                    ' First branch: every line not flagged X, with its own sublocation, quantities
                    ' and batch.
                    strSQL &= " AND ISNULL(DI.SPLIT_ITEM,'N') <> 'X'" & vbCrLf
                    ' UNION ALL keeps duplicate rows. The column names of the combined result come
                    ' from this first SELECT, which is how the loop can read every row by the same
                    ' names.
                    strSQL &= " UNION ALL" & vbCrLf
                    strSQL &= " SELECT DI.ITEM_ID," & vbCrLf
                    strSQL &= " DI.REPLICA_ITEM_SEQ," & vbCrLf
                    ' Lines flagged X are posted per split row, taking the sublocation, quantity
                    ' and batch from SPLIT_DOC_ITEMS rather than from the document line.
                    strSQL &= " SDI.STOCK_SUBLOCATION," & vbCrLf
                    strSQL &= " DI.TRANSF_FROM_SUBLOC," & vbCrLf
                    strSQL &= " 0 AS QUANTITY," & vbCrLf                 'QTY ALREADY TAKEN FROM STOCK
                    strSQL &= " ISNULL(SDI.QUANTITY,0) AS DELIVERED_QUANTITY," & vbCrLf  'QTY TO DEDUCT FROM STOCK
                    strSQL &= " 0 AS STOCKTAKE_QUANTITY," & vbCrLf
                    strSQL &= " ISNULL(DI.PRICE,0) AS PRICE," & vbCrLf
                    strSQL &= " SDI.BATCH_NO," & vbCrLf
                    strSQL &= " I.STOCK_ITEM," & vbCrLf
                    strSQL &= " ISNULL(I.BATCH_TRACKING,'N') AS BATCH_TRACKING," & vbCrLf
                    strSQL &= " ISNULL(I.AVERAGE_PRICE,0) AS AVERAGE_PRICE," & vbCrLf
                    strSQL &= " ISNULL(I.COST_OF_SALES,0) AS COST_OF_SALES," & vbCrLf
                    strSQL &= " ISNULL(DI.DYN_KIT_ITEM,'N') AS DYN_KIT_ITEM," & vbCrLf
                    strSQL &= " 'N' AS DYN_KIT_COMP," & vbCrLf
                    strSQL &= " '0' AS COMPONENT_ID," & vbCrLf
                    strSQL &= "  0 AS SEQNO," & vbCrLf
                    strSQL &= " ISNULL(DI.UPDATE_STOCK,'Y') AS UPDATE_STOCK" & vbCrLf
                    strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL &= " INNER JOIN DSDBA.ITEMS I" & vbCrLf
                    strSQL &= " ON DI.COMPANY = I.COMPANY" & vbCrLf
                    strSQL &= " AND DI.ITEM_ID = I.ITEM_ID" & vbCrLf
                    strSQL &= " INNER JOIN DSDBA.SPLIT_DOC_ITEMS SDI" & vbCrLf
                    strSQL &= " ON SDI.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL &= " AND SDI.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL &= " AND SDI.ITEM_ID = DI.ITEM_ID" & vbCrLf
                    strSQL &= " AND SDI.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbCrLf
                    strSQL &= " WHERE DI.COMPANY = @Company" & vbCrLf
                    strSQL &= " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
                    strSQL &= " AND ISNULL(DI.SPLIT_ITEM,'N') = 'X'" & vbCrLf
                    strSQL &= " UNION ALL" & vbCrLf
                    strSQL &= " SELECT DI.ITEM_ID," & vbCrLf
                    strSQL &= " DI.REPLICA_ITEM_SEQ," & vbCrLf
                    strSQL &= " DI.STOCK_SUBLOCATION," & vbCrLf
                    strSQL &= " DI.TRANSF_FROM_SUBLOC," & vbCrLf
                    strSQL &= " 0 AS QUANTITY," & vbCrLf
                    ' Third branch: the same X lines again, one row per DOC_ITEM_BATCHES entry,
                    ' with the batch quantity as the delivered quantity and the line's own
                    ' sublocation.
                    strSQL &= " ISNULL(DIB.QUANTITY,0) AS DELIVERED_QUANTITY," & vbCrLf
                    strSQL &= " 0 AS STOCKTAKE_QUANTITY," & vbCrLf
                    strSQL &= " ISNULL(DI.PRICE,0) AS PRICE," & vbCrLf
                    strSQL &= " DIB.BATCH_NO," & vbCrLf
                    strSQL &= " I.STOCK_ITEM," & vbCrLf
                    strSQL &= " ISNULL(I.BATCH_TRACKING,'N') AS BATCH_TRACKING," & vbCrLf
                    strSQL &= " ISNULL(I.AVERAGE_PRICE,0) AS AVERAGE_PRICE," & vbCrLf
                    strSQL &= " ISNULL(I.COST_OF_SALES,0) AS COST_OF_SALES," & vbCrLf
                    strSQL &= " ISNULL(DI.DYN_KIT_ITEM,'N') AS DYN_KIT_ITEM," & vbCrLf
                    strSQL &= " 'N' AS DYN_KIT_COMP," & vbCrLf
                    strSQL &= " '0' AS COMPONENT_ID," & vbCrLf
                    strSQL &= "  0 AS SEQNO," & vbCrLf
                    strSQL &= " ISNULL(DI.UPDATE_STOCK,'Y') AS UPDATE_STOCK" & vbCrLf
                    strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL &= " INNER JOIN DSDBA.ITEMS I" & vbCrLf
                    strSQL &= " ON DI.COMPANY = I.COMPANY" & vbCrLf
                    strSQL &= " AND DI.ITEM_ID = I.ITEM_ID" & vbCrLf
                    strSQL &= " INNER JOIN DSDBA.DOC_ITEM_BATCHES DIB" & vbCrLf
                    strSQL &= " ON DIB.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL &= " AND DIB.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL &= " AND DIB.ITEM_ID = DI.ITEM_ID" & vbCrLf
                    strSQL &= " AND DIB.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbCrLf

                    strSQL &= " WHERE DI.COMPANY = @Company" & vbCrLf
                    strSQL &= " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
                    ' An X line matched in both SPLIT_DOC_ITEMS and DOC_ITEM_BATCHES therefore
                    ' yields rows from both branches, and each of those rows is posted.
                    strSQL &= " AND ISNULL(DI.SPLIT_ITEM,'N') = 'X'" & vbCrLf


                    ' Kit component rows are added when the document uses dynamic kits or the
                    ' caller forces it.
                    If mblnUsingDK Or blnForceUseDK Then


                        strSQL &= " UNION ALL" & vbCrLf
                        ' SOURCE_ITEM_ID lands in the ITEM_ID column of the result, so the loop
                        ' posts stock against the component's source item. The join to ITEMS below
                        ' also uses that source item for STOCK_ITEM, tracking and prices.
                        strSQL &= " SELECT DIC.SOURCE_ITEM_ID," & vbCrLf
                        strSQL &= " DI.REPLICA_ITEM_SEQ," & vbCrLf
                        strSQL &= " DIC.SUBLOCATION AS STOCK_SUBLOCATION," & vbCrLf
                        strSQL &= " DI.TRANSF_FROM_SUBLOC," & vbCrLf
                        ' For example, a line quantity of 4 with a unit quantity of 2.5 gives 10
                        ' here, while DELIVERED_QUANTITY comes straight from the component row.
                        strSQL &= " DI.QUANTITY * DIC.UNIT_QUANTITY AS QUANTITY," & vbCrLf   'qty component managed by
                        strSQL &= " DIC.QUANTITY AS DELIVERED_QUANTITY," & vbCrLf
                        strSQL &= " 0 AS STOCKTAKE_QUANTITY," & vbCrLf
                        strSQL &= " 0 AS PRICE," & vbCrLf
                        ' Without standard batches the component rows carry an empty batch number,
                        ' which the O tracking branch later maps to [none].
                        If mblnUseStandardBatches Then
                            strSQL &= " DIC.BATCH_NO," & vbCrLf

                        Else
                            strSQL &= " '' AS BATCH_NO," & vbCrLf

                        End If
                        strSQL &= " I.STOCK_ITEM," & vbCrLf
                        strSQL &= " ISNULL(I.BATCH_TRACKING,'N') AS BATCH_TRACKING," & vbCrLf
                        strSQL &= " ISNULL(I.AVERAGE_PRICE,0) AS AVERAGE_PRICE," & vbCrLf
                        strSQL &= " ISNULL(I.COST_OF_SALES,0) AS COST_OF_SALES," & vbCrLf
                        ' Component rows are marked as not being a kit parent, so they pass the
                        ' stock-item test in the loop. They are also marked as components, so the
                        ' normal branch numbers them by row position.
                        strSQL &= " 'N' AS DYN_KIT_ITEM," & vbCrLf
                        strSQL &= " 'Y' AS DYN_KIT_COMP," & vbCrLf
                        strSQL &= " DIC.COMPONENT_ID," & vbCrLf
                        strSQL &= " DIC.SEQNO," & vbCrLf
                        strSQL &= " ISNULL(DI.UPDATE_STOCK,'Y') AS UPDATE_STOCK" & vbCrLf

                        strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                        strSQL &= " INNER JOIN DSDBA.DOC_ITEM_COMPS DIC" & vbCrLf
                        strSQL &= " ON DIC.COMPANY = DI.COMPANY" & vbCrLf
                        strSQL &= " AND DIC.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                        strSQL &= " AND DIC.ITEM_ID = DI.ITEM_ID " & vbCrLf
                        strSQL &= " AND DIC.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbCrLf
                        strSQL &= " INNER JOIN DSDBA.ITEMS I" & vbCrLf
                        strSQL &= " ON DIC.COMPANY = I.COMPANY " & vbCrLf
                        strSQL &= " AND DIC.SOURCE_ITEM_ID = I.ITEM_ID " & vbCrLf
                        strSQL &= " WHERE DI.COMPANY = @Company" & vbCrLf
                        strSQL &= " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
                        ' Components are only gathered for lines not flagged X. This last branch
                        ' ends without a line break, so any text appended after it needs its own
                        ' separator.
                        strSQL &= " AND ISNULL(DI.SPLIT_ITEM,'N') <> 'X'"

                    End If

                    Dim objCmd As New SqlCommand(strSQL, objConn)
                    ' A Nothing company or document number is sent as an empty string.
                    objCmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                    objCmd.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
                    Dim objDA As New SqlDataAdapter
                    Dim objDS As New DataSet("dsUpdate")
                    objDA.SelectCommand = objCmd
                    ' The connection is already open, so Fill leaves it open for the rest of the
                    ' method. The result is a single table, read by index 0 below.
                    objDA.Fill(objDS, "Update")


                    intSeq = -1

                    Try

                        ' Rows are handled in result order and never aggregated, so several rows
                        ' for one item each post their own transaction and balance change.
                        For n = 0 To objDS.Tables(0).Rows.Count - 1

                            dr = objDS.Tables(0).Rows(n)
                            ' Only rows whose UPDATE_STOCK is Y are posted; the others produce no
                            ' transaction, price or balance change.
                            If dr("UPDATE_STOCK") = "Y" Then
                                strItemBatchTracking = dr("BATCH_TRACKING")
                                strITemId = dr("ITEM_ID")

                                ' Of the posting types, only DS and CR reach the substitution
                                ' below; every other type keeps the item on the row.
                                Select Case mstrDocType
                                    Case "ST", "TF", "II", "IR", "IS", "RE", "GR", "SR"
                                        ' don't substitute for these documents. We want them to update stock for the item they actually purchased/transferred

                                    Case Else

                                        'Replacement item
                                        If mblnUseReplacementItems Then
                                            ' When a replacement exists, every record for this row
                                            ' uses the replacement id, including the transaction,
                                            ' price and balance updates. An empty result keeps the
                                            ' original id.
                                            strReplacementId = GetReplacementNonDK(mdl, strITemId)
                                            If strReplacementId <> "" Then
                                                strITemId = strReplacementId
                                            End If
                                        End If
                                End Select

                                ' Kit parents and non-stock items are skipped, except on seafood
                                ' kit documents, where every row with UPDATE_STOCK Y is posted.
                                ' Both operands of And and Or are always evaluated here.
                                If (dr("STOCK_ITEM") = "Y" And dr("DYN_KIT_ITEM") = "N") Or mblnSeafoodDKDocument Then


                                    '-------------------------------------------------------------
                                    'SELECT DOCUMENT TYPE FOR PARTICULAR TRANSACTION
                                    '-------------------------------------------------------------

                                    '---------------------------------------------------------------
                                    If mstrDocType = "ST" Then
                                        '---------------------------------------------------------------
                                        'STOCKTAKE - GOING TO CREATE EITHER RE OR IS ON FLY !!
                                        '---------------------------------------------------------------

                                        dblQuantitySold = dr("STOCKTAKE_QUANTITY") - dr("QUANTITY")

                                        ' Stocktake posts the counted quantity minus the line
                                        ' QUANTITY. Counting 8 against 10 gives -2, posted as IS
                                        ' with Quantity -2, while counting 12 gives +2 as RE. A
                                        ' zero difference still inserts an RE of 0. No price is
                                        ' set for stocktake rows.
                                        objStockTransaction = New clsStockTransaction

                                        With objStockTransaction

                                            .ConnectString = mdl.ConnectString
                                            .DocumentType = mstrDocType
                                            .TransactionDate = Date.Now
                                            .ItemId = strITemId
                                            .StockLocation = dr("STOCK_SUBLOCATION")
                                            .Company = mdl.CompanyCode
                                            .SequenceNo = dr("REPLICA_ITEM_SEQ")
                                            .DocumentNo = mstrDocumentNo
                                            .Yearcode = ssLeftOfChar(strYearAndPeriod, ":")
                                            .Period = ssRightOfChar(strYearAndPeriod, ":")
                                            ' The sign is kept on Quantity, so a stocktake issue
                                            ' carries a negative quantity alongside the IS type.
                                            .Quantity = dblQuantitySold
                                            If dblQuantitySold < 0 Then
                                                .TransactionType = "IS"
                                                blnIsIssue = True
                                            Else
                                                .TransactionType = "RE"
                                                blnIsIssue = False
                                            End If

                                            ' Y-tracked items take BATCH_NO as it is, and
                                            ' O-tracked items map a missing or placeholder batch
                                            ' to [none]. Any other tracking value leaves BatchNo
                                            ' unset.
                                            If strItemBatchTracking = "Y" Then
                                                .BatchNo = dr("BATCH_NO")
                                            ElseIf strItemBatchTracking = "O" Then

                                                ' The null test must come first; otherwise Left and
                                                ' the string comparisons below would be applied to
                                                ' DBNull. The placeholders are null, text beginning
                                                ' with <Select, empty text and (None).
                                                If dr.IsNull("BATCH_NO") Then
                                                    .BatchNo = "[none]"
                                                ElseIf Left(dr("BATCH_NO"), 7) = "<Select" Then
                                                    .BatchNo = "[none]"
                                                ElseIf dr("BATCH_NO") = "" Then
                                                    .BatchNo = "[none]"
                                                ElseIf dr("BATCH_NO") = "(None)" Then
                                                    .BatchNo = "[none]"
                                                Else
                                                    .BatchNo = dr("BATCH_NO")
                                                End If


                                            End If

                                            ' Every transaction created here is a forward posting,
                                            ' never a reversal.
                                            .ReverseTransaction = "N"

                                            ' A failed insert stops the whole run. Rows posted
                                            ' earlier stay posted, and the Finally still closes
                                            ' the connection.
                                            If Not .Insert Then
                                                Return False
                                            End If

                                        End With

                                        'Release object memory
                                        objStockTransaction = Nothing

                                    ElseIf mstrDocType = "TF" Then

                                        '---------------------------------------------------------------
                                        'TRANSFER (TF) - going to create TWO actual transactions:
                                        'the first issuing it FROM the sublocation it is transferred from,
                                        'the second receiving it into the sublocation you want to transfer to
                                        '---------------------------------------------------------------
                                        For seq As Short = 1 To 2

                                            ' Seq 1 issues from TRANSF_FROM_SUBLOC and seq 2
                                            ' receives into STOCK_SUBLOCATION. Both records share
                                            ' the line's REPLICA_ITEM_SEQ and quantity, so the two
                                            ' legs always carry the same amount.
                                            objStockTransaction = New clsStockTransaction

                                            With objStockTransaction

                                                .ConnectString = mdl.ConnectString
                                                .DocumentType = mstrDocType
                                                .TransactionDate = Date.Now
                                                .ItemId = strITemId

                                                If seq = 1 Then
                                                    .StockLocation = dr("TRANSF_FROM_SUBLOC")
                                                    .TransactionType = "IS"
                                                    blnIsIssue = True
                                                Else
                                                    .StockLocation = dr("STOCK_SUBLOCATION")
                                                    .TransactionType = "RE"
                                                    blnIsIssue = False
                                                End If

                                                .Company = mdl.CompanyCode
                                                .SequenceNo = dr("REPLICA_ITEM_SEQ")
                                                .DocumentNo = mstrDocumentNo
                                                .Yearcode = ssLeftOfChar(strYearAndPeriod, ":")
                                                .Period = ssRightOfChar(strYearAndPeriod, ":")

                                                ' A positive delivered quantity wins; otherwise the
                                                ' line quantity is moved. For example, delivered 0
                                                ' with quantity 5 moves 5 in each leg, while
                                                ' delivered 3 with quantity 5 moves 3.
                                                If dr("DELIVERED_QUANTITY") > 0 Then
                                                    .Quantity = dr("DELIVERED_QUANTITY")
                                                Else
                                                    .Quantity = dr("QUANTITY")
                                                End If

                                                .Price = dr("PRICE")

                                                If strItemBatchTracking = "Y" Then
                                                    .BatchNo = dr("BATCH_NO")
                                                ElseIf strItemBatchTracking = "O" Then

                                                    If dr.IsNull("BATCH_NO") Then
                                                        .BatchNo = "[none]"
                                                    ElseIf Left(dr("BATCH_NO"), 7) = "<Select" Then
                                                        .BatchNo = "[none]"
                                                    ElseIf dr("BATCH_NO") = "" Then
                                                        .BatchNo = "[none]"
                                                    ElseIf dr("BATCH_NO") = "(None)" Then
                                                        .BatchNo = "[none]"
                                                    Else
                                                        .BatchNo = dr("BATCH_NO")
                                                    End If


                                                End If

                                                .ReverseTransaction = "N"

                                                If Not .Insert Then
                                                    Return False
                                                End If

                                            End With

                                            'Release object memory
                                            objStockTransaction = Nothing


                                        Next 'seq


                                    Else


                                        ' The row's position in the combined result, used as the
                                        ' sequence number for kit component rows.
                                        intSeq = n

                                        '---------------------------------------------------------------
                                        'NORMAL TRANSACTIONS
                                        '---------------------------------------------------------------

                                        objStockTransaction = New clsStockTransaction

                                        With objStockTransaction

                                            .ConnectString = mdl.ConnectString
                                            .DocumentType = mstrDocType
                                            .TransactionDate = Date.Now
                                            .ItemId = strITemId
                                            .StockLocation = dr("STOCK_SUBLOCATION")

                                            .Company = mdl.CompanyCode
                                            ' Component rows carry their parent line's
                                            ' REPLICA_ITEM_SEQ, so several components of one line
                                            ' would share it; the row position gives each
                                            ' component its own number.
                                            If dr("DYN_KIT_COMP") = "Y" Then
                                                .SequenceNo = intSeq
                                            Else
                                                .SequenceNo = dr("REPLICA_ITEM_SEQ")
                                            End If

                                            .DocumentNo = mstrDocumentNo
                                            .Yearcode = ssLeftOfChar(strYearAndPeriod, ":")
                                            .Period = ssRightOfChar(strYearAndPeriod, ":")

                                            Select Case mstrDocType
                                                Case "CR"
                                                    ' With a return table present, the quantity comes
                                                    ' from its rows. Without one, the whole delivered
                                                    ' quantity is posted.
                                                    If Not mdtReturnToStockDataTable Is Nothing Then
                                                        For intRow = 0 To mdtReturnToStockDataTable.Rows.Count - 1
                                                            With mdtReturnToStockDataTable.Rows(intRow)
                                                                If .Item("RETURN QTY") <> 0 Then
                                                                    ' Matches on dr(0) and dr(1), the item id as read
                                                                    ' and REPLICA_ITEM_SEQ, so a replacement substituted
                                                                    ' above does not affect the lookup. Rows with a zero
                                                                    ' return quantity are ignored, and if several rows
                                                                    ' match, the last one wins. With no match, Quantity
                                                                    ' is not assigned in this loop.
                                                                    If .Item("COMPONENT") = dr(0) Then
                                                                        If .Item("SEQ") = dr(1) Then
                                                                            objStockTransaction.Quantity = .Item("RETURN QTY")
                                                                        End If
                                                                    End If
                                                                End If
                                                            End With
                                                        Next
                                                    Else
                                                        .Quantity = dr("DELIVERED_QUANTITY")
                                                    End If


                                                Case "GR", "SR", "DS", "II", "IR", "IS", "RE"
                                                    .Quantity = dr("DELIVERED_QUANTITY")
                                                Case Else
                                                    Return False
                                            End Select
                                            ' Kept for CR, whose period balance change uses the
                                            ' quantity posted here rather than the delivered
                                            ' quantity.
                                            dblQuantitySold = .Quantity

                                            Select Case mstrDocType
                                                ' These types reduce the period balance below; GR,
                                                ' IR, RE and CR increase it.
                                                Case "SR", "DS", "II", "IS"
                                                    ' For example, a DS row delivering 3 later lowers
                                                    ' the sublocation balance by 3, while a GR row
                                                    ' delivering 3 raises it by 3.
                                                    blnIsIssue = True
                                                Case Else
                                                    blnIsIssue = False
                                            End Select
                                            ' The price comes from the document line, and kit
                                            ' component rows always carry 0.
                                            .Price = dr("PRICE")

                                            If strItemBatchTracking = "Y" Then
                                                .BatchNo = dr("BATCH_NO")
                                            ElseIf strItemBatchTracking = "O" Then

                                                If dr.IsNull("BATCH_NO") Then
                                                    .BatchNo = "[none]"
                                                ElseIf Left(dr("BATCH_NO"), 7) = "<Select" Then
                                                    .BatchNo = "[none]"
                                                ElseIf dr("BATCH_NO") = "" Then
                                                    .BatchNo = "[none]"
                                                ElseIf dr("BATCH_NO") = "(None)" Then
                                                    .BatchNo = "[none]"
                                                Else
                                                    .BatchNo = dr("BATCH_NO")
                                                End If


                                            End If

                                            .ReverseTransaction = "N"

                                            If Not .Insert Then
                                                Return False
                                            End If

                                        End With

                                        'Release object memory
                                        objStockTransaction = Nothing

                                    End If

                                    ' Sized per document type as described below. It feeds both
                                    ' the average price update and, signed by blnIsIssue, the
                                    ' period balance.
                                    Dim dblItemQuantity As Double

                                    ' ST uses the size of the stocktake difference, CR the quantity
                                    ' posted, and TF uses QUANTITY rather than the transfer quantity.
                                    ' After a transfer, blnIsIssue holds the second leg's value, so the
                                    ' period balance below applies to the receiving sublocation, and
                                    ' the source sublocation is reduced separately.
                                    Select Case mstrDocType
                                        Case "GR", "SR", "DS", "II", "IR", "IS", "RE"
                                            dblItemQuantity = dr("DELIVERED_QUANTITY")
                                        Case "CR"
                                            dblItemQuantity = dblQuantitySold
                                        Case "ST"
                                            dblItemQuantity = Math.Abs(dblQuantitySold)
                                        Case Else
                                            dblItemQuantity = dr("QUANTITY")
                                    End Select

                                    ' AVERAGE_PRICE and COST_OF_SALES were read when the result
                                    ' set was filled, so several rows for the same item all pass
                                    ' the same starting values. A customer return comes back at the
                                    ' average price, so it is passed as an issue and leaves it as is.
                                    If mstrDocType <> "TF" Then
                                        ' Runs for every posting type except TF. It passes the
                                        ' item id after any replacement, the row's quantity and
                                        ' price, and the item's prices as read when the result set
                                        ' was filled.
                                        UpdateAveragePrice(mdl, blnIsIssue Or mstrDocType = "CR", strITemId, dblItemQuantity, dr("PRICE"), dr("AVERAGE_PRICE"), dr("COST_OF_SALES"))
                                    End If

                                    '----------------------------------------------------------------------------
                                    ' UPDATE AVERAGE COST of SALES on PRICE PERIODS
                                    '----------------------------------------------------------------------------

                                    'hack to put the item avg price on ppp
                                    Dim objItemPricesPeriod As clsItemPricesPeriod
                                    Dim dblAvgPrice As Double
                                    ' Read after UpdateAveragePrice has run, then stored as both
                                    ' the average price and the cost of sales of the current
                                    ' period's price record. This also runs for transfers.
                                    dblAvgPrice = clsTaltavelLookups.GetItemAveragePrice(mdl, strITemId)

                                    objItemPricesPeriod = New clsItemPricesPeriod()
                                    objItemPricesPeriod.ConnectString = mdl.ConnectString

                                    objItemPricesPeriod.Company = mdl.CompanyCode
                                    objItemPricesPeriod.ItemId = strITemId
                                    objItemPricesPeriod.Yearcode = ssLeftOfChar(strYearAndPeriod, ":")
                                    objItemPricesPeriod.Period = ssRightOfChar(strYearAndPeriod, ":")
                                    If Not objItemPricesPeriod.Retrieve() Then
                                    End If
                                    objItemPricesPeriod.AveragePrice = dblAvgPrice
                                    objItemPricesPeriod.CostOfSales = dblAvgPrice

                                    ' A failed save is shown to the user and processing continues,
                                    ' so the transaction already inserted for this row is kept.
                                    If Not objItemPricesPeriod.Save() Then
                                        Windows.Forms.MessageBox.Show(objItemPricesPeriod.ErrorMessage)
                                    End If


                                    '----------------------------------------------------------------------------
                                    ' UPDATE CURRENT PERIODS STOCKPERIODBALANCE
                                    '----------------------------------------------------------------------------

                                    UpdateStockPeriodBal(dr("STOCK_SUBLOCATION"), strITemId, strYearAndPeriod, If(blnIsIssue, -dblItemQuantity, dblItemQuantity))
                                    ' The call above applies the signed quantity to the row's
                                    ' sublocation, for example -3 for a DS of 3 or +3 for a GR of
                                    ' 3. For a transfer it adds QUANTITY to the receiving
                                    ' sublocation, and this second call takes the same amount from
                                    ' the source sublocation.
                                    If mstrDocType = "TF" Then
                                        UpdateStockPeriodBal(dr("TRANSF_FROM_SUBLOC"), strITemId, strYearAndPeriod, -dblItemQuantity)
                                    End If

                                End If

                            End If 'Update_Item

                        Next

                        'SPLIT TRANS (requires _BATCHES)
                        UpdateStockBalance(mdl, mstrDocumentNo, -1, strBatchTracking, "Y", mstrDocType, "N")

                        ' Set only after UpdateStockBalance, which runs once for the whole
                        ' document with -1 and the system-wide batch setting rather than once per
                        ' row.
                        CreateStockTransactions = True

                    Catch ex As Exception
                        ' An exception in the row loop is shown in test mode and then passed on
                        ' to the outer handler.
                        If mdl.TestMode Then
                            Windows.Forms.MessageBox.Show("Error creating stock transactions: " & ex.Message)
                        End If
                        ' Rethrowing hands control to the outer Catch, which records the message
                        ' and leaves the result False.
                        Throw

                    End Try

                    objDA = Nothing
                    objDS = Nothing


                Case Else

            End Select
            ' Reached after a successful loop, and for document types that post nothing.
            CreateStockTransactions = True

        Catch ex As Exception
            ' The prefix shows where the message came from. The return value stays False because
            ' it is only set to True on the success paths.
            mstrErrorMessage = "(clsDocument.CreateStockTransactions) " & ex.Message
            If mdl.TestMode Then
                Windows.Forms.MessageBox.Show(mstrErrorMessage)
            End If
        Finally
            ' Runs on every exit, including the early Returns and caught exceptions.
            objConn.Close()
        End Try


    End Function

    ''' <summary>
    ''' Adds dblChange to the item's STOCK_PERIOD_BAL row for the sublocation and period. When no
    ''' balance exists for this period, it starts from the opening balance for today. For example, an
    ''' opening balance of 50 with a change of -5 gives 45. A failed Save is shown and processing
    ''' continues.
    ''' </summary>
    Private Sub UpdateStockPeriodBal(ByVal strSubLocation As String, ByVal strItemId As String, ByVal strYearAndPeriod As String, ByVal dblChange As Double)
        Dim objStockPeriodBal As New clsStockPeriodBal()
        ' Each call builds a fresh balance object, so nothing is cached between rows; two rows for
        ' the same item and sublocation each retrieve and save in turn.
        objStockPeriodBal.ConnectString = mdl.ConnectString
        objStockPeriodBal.Company = mdl.CompanyCode
        objStockPeriodBal.StockLocation = strSubLocation
        objStockPeriodBal.ItemId = strItemId
        objStockPeriodBal.Yearcode = ssLeftOfChar(strYearAndPeriod, ":")
        objStockPeriodBal.Period = ssRightOfChar(strYearAndPeriod, ":")
        ' A failed Retrieve is treated as the period having no row yet. GetOpeningSPB is then
        ' asked for the balance as of today, not as of the period in strYearAndPeriod.
        If Not objStockPeriodBal.Retrieve() Then
            objStockPeriodBal.Quantity = GetOpeningSPB(mdl, strSubLocation, Date.Today, strItemId)
        End If
        ' Applied whether the row was retrieved or newly seeded; the caller supplies the sign.
        objStockPeriodBal.Quantity += dblChange
        If Not objStockPeriodBal.Save() Then
            Windows.Forms.MessageBox.Show(objStockPeriodBal.ErrorMessage)
        End If
    End Sub


#End Region


#End Region

End Class
