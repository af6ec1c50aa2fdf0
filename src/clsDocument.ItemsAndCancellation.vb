' Loads a document's item lines into the item collection, rolls item values up into the document
' header, and cancels a document, all against the DSDBA tables for the current company and
' document number. Each method opens its own connection from mdl.ConnectString and catches
' exceptions inside its Try block rather than rethrowing them. Failures are reported through
' mstrErrorMessage, which is shown in a message box only in test mode. The header methods read
' item sums first and then write them through a SqlDataAdapter with a SqlCommandBuilder, so the
' header row must already exist.
Imports System.Data.SqlClient

Partial Public Class clsDocument


    ''' <summary>
    ''' Rebuilds the item collection from DOCUMENT_ITEMS for this document. Each row becomes the
    ''' item at position row+1, in LINE_NO order (or CONTRACT_ITEMID first when blnOrderByCIID is
    ''' set), then ITEM_ID and REPLICA_ITEM_SEQ, and that item then loads its own detail from the
    ''' row's keys. blnEnquiryOnly and blnGetVATValue are only passed through to
    ''' LoadItemFromDatabase.
    ''' </summary>
    Public Function LoadItemsFromDatabase(Optional ByVal blnEnquiryOnly As Boolean = False, Optional ByVal blnOrderByCIID As Boolean = False, Optional ByVal blnGetVATValue As Boolean = False) As Boolean

        Dim blnOK As Boolean = False
        Dim intNoOfItems As Short = 0
        Dim strSQL As String
        Dim intRows As Integer
        Dim intNewItemRow As Integer
        Dim clsDocItem As clsDocItem

        Dim cnn1 As New SqlClient.SqlConnection
        mstrErrorMessage = ""

        ' The connection is opened before the Try block, so a failing Open reaches the caller as
        ' an exception instead of setting mstrErrorMessage.
        With cnn1
            .ConnectionString = mdl.ConnectString
            .Open()
        End With


        Try
            strSQL = "SELECT * FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
            ' Both branches end with a comma so the shared ITEM_ID and REPLICA_ITEM_SEQ tail
            ' appends as further sort keys, ordering rows that share a line number.
            If blnOrderByCIID Then
                strSQL = strSQL & " ORDER BY CONTRACT_ITEMID," & vbNewLine
                strSQL = strSQL & " LINE_NO," & vbNewLine
            Else
                strSQL = strSQL & " ORDER BY LINE_NO," & vbNewLine
            End If
            strSQL = strSQL & " ITEM_ID," & vbNewLine
            strSQL = strSQL & " REPLICA_ITEM_SEQ"

            Dim cmdLookUp As New SqlClient.SqlCommand(strSQL, cnn1)
            ' A Nothing company or document number is bound as an empty string; every query in
            ' this file binds its parameters this way.
            cmdLookUp.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            cmdLookUp.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            Dim drlookUp As New SqlClient.SqlDataAdapter
            Dim dslookUp As New DataSet("dsLookup")

            drlookUp.SelectCommand = cmdLookUp
            drlookUp.Fill(dslookUp, "Documents")

            ' Reset runs before any AddItem call, and the loop then adds positions 1 to n in the
            ' order the query returned the rows.
            mclsItems.Reset()

            intNoOfItems = dslookUp.Tables(0).Rows.Count()

            For intRows = 0 To intNoOfItems - 1
                With dslookUp.Tables(0).Rows
                    ' Positions are one-based: row 0 becomes item 1, and
                    ' DocumentItem(intNewItemRow) fetches the item at the position AddItem was
                    ' given.
                    intNewItemRow = intRows + 1
                    AddItem(intNewItemRow)

                    clsDocItem = New clsDocItem
                    clsDocItem = DocumentItem(intNewItemRow)
                    ' The logon, company, document number and type are set on each item before its
                    ' load call runs.
                    clsDocItem.DatabaseLogon = mdl
                    clsDocItem.Company = mstrCompany
                    clsDocItem.DocumentNumber = mstrDocumentNo
                    clsDocItem.DocumentType = DocumentType

                    ' ITEM_ID and REPLICA_ITEM_SEQ are passed as the row's raw values, and the two
                    ' skipped arguments take their defaults.
                    clsDocItem.LoadItemFromDatabase(.Item(intRows)("ITEM_ID"), .Item(intRows)("REPLICA_ITEM_SEQ"), blnEnquiryOnly, , , blnGetVATValue)

                End With
            Next

            drlookUp = Nothing
            dslookUp = Nothing

            ' intNewItemRow holds the last position reached. With 3 rows it ends at 3 and matches
            ' the count; with no rows both are 0, so an empty document still returns True. An
            ' exception from any item load skips this test and returns False.
            If intNewItemRow = intNoOfItems Then
                blnOK = True
            End If

        Catch exc As Exception

            ' The message box appears only in test mode, so in normal runs the False result and
            ' mstrErrorMessage are the only signs of failure.
            mstrErrorMessage = "(clsDocument.LoadItemsFromDatabase) " & exc.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If

        End Try
        cnn1.Close()

        Return blnOK

    End Function


    ''' <summary>
    ''' Recomputes the header's VAT analysis and net totals from the document's items. Items are
    ''' grouped by tax code, tax rate and VAT nominal, and the first three groups fill the header's
    ''' three VAT slots; these groups are also the only ones summed into the net totals. A positive
    ''' dblForceVAT or dblForceNet overrides the computed VAT total or home net value. On failure
    ''' the method sets the import status to Failed and the return code to 1610.
    ''' </summary>
    Public Sub UpdateHeaderFromItems(Optional ByVal dblForceVAT As Double = 0, Optional ByVal dblForceNet As Double = 0)
        Dim strSQL As String
        Dim drLookUp As SqlClient.SqlDataAdapter
        Dim dsLookUp As DataSet
        Dim drLookUpRow As DataRow
        Dim drUpdate1 As SqlDataAdapter
        Dim dsUpdate1 As DataSet
        Dim drUpdate1Row As DataRow
        Dim drUpdate2 As SqlDataAdapter
        Dim dsUpdate2 As DataSet
        Dim drUpdate2Row As DataRow
        Dim cmbLookUp As SqlClient.SqlCommand
        Dim cmbUpdate1 As SqlClient.SqlCommand
        Dim cmbUpdate2 As SqlClient.SqlCommand
        Dim cmdUpdate1Builder As SqlClient.SqlCommandBuilder
        Dim cmdUpdate2Builder As SqlClient.SqlCommandBuilder
        Dim intTest As Short
        Dim dblHomeNetValue As Double
        Dim dblDocumentNetValue As Double
        Dim dblAccountNetValue As Double
        Dim dblNominalNetValue As Double
        Dim dblVATValue As Double
        Dim dblTotalVATValue As Double
        Dim dblNetRetailValue As Double
        Dim dtEffectiveDate As Date


        Dim cnn1 As New SqlClient.SqlConnection
        mstrErrorMessage = ""

        With cnn1
            .ConnectionString = mdl.ConnectString
            .Open()
        End With

        Try

            ' An unset document date (Nothing or the default Date value) is replaced by
            ' 01/01/1900, so the rate lookup below always has a real cutoff date.
            If IsNothing(mdtDocDate) Then
                dtEffectiveDate = CDate("01/01/1900")
            ElseIf mdtDocDate = CDate(Nothing) Then
                dtEffectiveDate = CDate("01/01/1900")
            Else
                dtEffectiveDate = mdtDocDate
            End If

            ' Rows are read by column index below: 0 tax code, 1 VAT value, 2 quantity, 3 nominal,
            ' 4 to 7 home, document, account and nominal net, 8 document VAT, 9 tax rate, and 10
            ' net retail total. Column 0 is the code from the latest VAT_RATES entry with the same
            ' code and rate that is effective by the document date, or NULL if there is none.
            strSQL = "SELECT (SELECT TOP 1 TAX_CODE" & vbNewLine
            strSQL &= " FROM DSDBA.VAT_RATES" & vbNewLine
            strSQL &= " WHERE TAX_CODE = DI.TAX_CODE" & vbNewLine
            strSQL &= " AND TAX_RATE = DI.TAX_RATE" & vbNewLine
            strSQL &= " AND EFFECTIVE_FROM <= '" & ssDatesAndTimes.ssSQLDateString(dtEffectiveDate) & "'" & vbNewLine
            strSQL &= " ORDER BY EFFECTIVE_FROM DESC) AS TAX_CODE," & vbNewLine
            strSQL = strSQL & " SUM(ISNULL(DI.VAT_VALUE,0))," & vbNewLine
            Select Case mstrDocType
                Case "TF"
                    ' For TF documents a null QUANTITY falls back to OUTSTANDING_QTY in the sum.
                    strSQL = strSQL & " SUM(ISNULL(DI.QUANTITY,DI.OUTSTANDING_QTY))," & vbNewLine
                Case Else
                    strSQL = strSQL & " SUM(DI.QUANTITY)," & vbNewLine
            End Select
            strSQL = strSQL & " VN.NOMINAL," & vbNewLine
            strSQL = strSQL & " SUM(ISNULL(DI.HOME_NET_VALUE,0))," & vbNewLine
            strSQL = strSQL & " SUM(ISNULL(DI.DOCUMENT_NET_VALUE,0))," & vbNewLine
            strSQL = strSQL & " SUM(ISNULL(DI.ACCOUNT_NET_VALUE,0))," & vbNewLine
            strSQL = strSQL & " SUM(ISNULL(DI.NOMINAL_NET_VALUE,0))," & vbNewLine
            strSQL = strSQL & " SUM(ISNULL(DI.DOCUMENT_VAT_VALUE,0))," & vbNewLine
            strSQL = strSQL & " DI.TAX_RATE," & vbNewLine
            ' Each item's net retail price is multiplied by its quantity before summing, with
            ' nulls counted as 0.
            strSQL = strSQL & " SUM(ISNULL(DI.NET_RETAIL_PRICE,0) * ISNULL(DI.QUANTITY,0))" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS DI," & vbNewLine
            strSQL = strSQL & " DSDBA.VAT_NOMINALS VN" & vbNewLine
            strSQL = strSQL & " WHERE DI.DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
            strSQL = strSQL & " AND DI.COMPANY = @COMPANY" & vbNewLine
            ' Items join VAT_NOMINALS on tax code. The INPUTS filter below keeps only 'N' or 'Y'
            ' rows depending on the document type, and a type not listed adds no filter, so rows
            ' of both kinds can match.
            strSQL = strSQL & " AND DI.TAX_CODE = VN.TAX_CODE" & vbNewLine
            Select Case mstrDocType
                Case "SO", "SI", "SC", "RS", "QT", "DS", "CR", "IS", "II", "SK"
                    strSQL = strSQL & " AND VN.INPUTS = 'N'" & vbNewLine
                Case "SQ", "RQ", "PO", "PI", "PC", "DB", "GR", "SR", "RE", "IR", "PK"
                    strSQL = strSQL & " AND VN.INPUTS = 'Y'" & vbNewLine
                Case "TF"
                    strSQL = strSQL & " AND VN.INPUTS = 'N'" & vbNewLine
            End Select
            ' The query returns one row per tax code, tax rate and nominal. An item whose tax code
            ' has no VAT_NOMINALS row is left out of every sum.
            strSQL = strSQL & " GROUP BY DI.TAX_CODE," & vbNewLine
            strSQL = strSQL & " DI.TAX_RATE," & vbNewLine
            strSQL = strSQL & " VN.NOMINAL" & vbNewLine
            cmbLookUp = New SqlClient.SqlCommand(strSQL, cnn1)
            cmbLookUp.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            cmbLookUp.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            drLookUp = New SqlClient.SqlDataAdapter
            dsLookUp = New DataSet("dsLookup")

            drLookUp.SelectCommand = cmbLookUp
            drLookUp.Fill(dsLookUp, "ItemVATdata")


            ' The Using block disposes cnn1 when it ends, after both header updates have run on
            ' this same connection.
            Using (cnn1)
                strSQL = "SELECT DOCUMENT_NO," & vbNewLine
                strSQL = strSQL & " VAT_CODE_RATE1," & vbNewLine
                strSQL = strSQL & " VAT_CODE_RATE2," & vbNewLine
                strSQL = strSQL & " VAT_CODE_RATE3," & vbNewLine
                strSQL = strSQL & " VAT_TOTAL_RATE1," & vbNewLine
                strSQL = strSQL & " VAT_TOTAL_RATE2," & vbNewLine
                strSQL = strSQL & " VAT_TOTAL_RATE3," & vbNewLine
                strSQL = strSQL & " DOCUMENT_VAT_TOTAL_RATE1," & vbNewLine
                strSQL = strSQL & " DOCUMENT_VAT_TOTAL_RATE2," & vbNewLine
                strSQL = strSQL & " DOCUMENT_VAT_TOTAL_RATE3," & vbNewLine
                strSQL = strSQL & " QUANTITY_VAT_RATE1," & vbNewLine
                strSQL = strSQL & " QUANTITY_VAT_RATE2," & vbNewLine
                strSQL = strSQL & " QUANTITY_VAT_RATE3," & vbNewLine
                strSQL = strSQL & " VAT_NOMINAL_RATE1," & vbNewLine
                strSQL = strSQL & " VAT_NOMINAL_RATE2," & vbNewLine
                strSQL = strSQL & " VAT_NOMINAL_RATE3," & vbNewLine
                strSQL = strSQL & " VAT_ACCOUNT_RATE1," & vbNewLine
                strSQL = strSQL & " VAT_ACCOUNT_RATE2," & vbNewLine
                strSQL = strSQL & " VAT_ACCOUNT_RATE3" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
                strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
                strSQL = strSQL & " AND COMPANY = @COMPANY"
                cmbUpdate1 = New SqlClient.SqlCommand(strSQL, cnn1)
                cmbUpdate1.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
                cmbUpdate1.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                drUpdate1 = New SqlClient.SqlDataAdapter
                dsUpdate1 = New DataSet("dsUpdate1")
                drUpdate1.SelectCommand = cmbUpdate1
                drUpdate1.Fill(dsUpdate1, "VATrates")

                ' Rows(0) requires the header row to exist; if it is missing, the exception goes
                ' to the Catch and nothing is written.
                drUpdate1Row = dsUpdate1.Tables(0).Rows(0)
                ' The builder gives drUpdate1 its UPDATE command from the SELECT above, so any
                ' column assigned to drUpdate1Row must be one of those selected.
                cmdUpdate1Builder = New SqlClient.SqlCommandBuilder(drUpdate1)

                ' intTest serves as the slot number 1 to 3 and, after each Update call, holds the
                ' number of rows written.
                intTest = 1
                dblHomeNetValue = 0
                dblTotalVATValue = 0

                ' VAT total forced ?
                If mdblVATForcedTotal <> 0 Then
                    ' The whole forced total goes into slot 1, with the quantities of up to three
                    ' groups summed into it and the nominal of the first group; slots 2 and 3 keep
                    ' their stored values. The forced total counts as the VAT total, so a positive
                    ' dblForceVAT below replaces it rather than adding to it.
                    drUpdate1Row("VAT_TOTAL_RATE1") = mdblVATForcedTotal
                    dblTotalVATValue = mdblVATForcedTotal
                    drUpdate1Row("DOCUMENT_VAT_TOTAL_RATE1") = mdblVATForcedTotal
                    drUpdate1Row("QUANTITY_VAT_RATE1") = 0
                    intTest = 1
                    Do
                        ' The loop stops at the third group or at the last row, whichever comes
                        ' first; with two groups intTest reaches 3, finds no row and exits.
                        If intTest > dsLookUp.Tables(0).Rows.Count Then Exit Do
                        drLookUpRow = dsLookUp.Tables(0).Rows(intTest - 1)
                        drUpdate1Row("QUANTITY_VAT_RATE1") += drLookUpRow(2)
                        If intTest = 1 Then
                            drUpdate1Row("VAT_NOMINAL_RATE1") = drLookUpRow(3)
                            drUpdate1Row("VAT_ACCOUNT_RATE1") = mstrVATAccount
                        End If
                        dblHomeNetValue += drLookUpRow(4)
                        dblDocumentNetValue += drLookUpRow(5)
                        dblAccountNetValue += drLookUpRow(6)
                        dblNominalNetValue += drLookUpRow(7)
                        dblNetRetailValue += drLookUpRow(10)
                        intTest += 1
                    Loop While intTest <= 3
                Else
                    ' Without a forced total, slot n takes group n. With groups A, B, C and D,
                    ' slots 1 to 3 get A, B and C, and D's VAT and net values are counted nowhere.
                    ' Slots beyond the number of groups keep their stored values.
                    intTest = 1
                    Do
                        If intTest > dsLookUp.Tables(0).Rows.Count Then Exit Do
                        drLookUpRow = dsLookUp.Tables(0).Rows(intTest - 1)
                        ' When mstrPostValues is Y, the slots are left as stored and only the net
                        ' totals accumulate.
                        If mstrPostValues <> "Y" Then
                            drUpdate1Row("VAT_CODE_RATE" & CStr(intTest)) = drLookUpRow(0)
                            If mstrVATFromTotals = "Y" Then
                                ' VAT is recomputed from home and document net at the group's rate
                                ' and truncated to two decimals. For example, a home net of
                                ' 123.456 at rate 20 gives 24.6912, and Fix(2469.12)/100 gives
                                ' 24.69. Only the home figure adds to dblTotalVATValue.
                                dblVATValue = (drLookUpRow(4) * drLookUpRow(9)) / 100
                                drUpdate1Row("VAT_TOTAL_RATE" & CStr(intTest)) = Fix(dblVATValue * 100) / 100
                                dblTotalVATValue += drUpdate1Row("VAT_TOTAL_RATE" & CStr(intTest))
                                dblVATValue = (drLookUpRow(5) * drLookUpRow(9)) / 100
                                drUpdate1Row("DOCUMENT_VAT_TOTAL_RATE" & CStr(intTest)) = Fix(dblVATValue * 100) / 100
                            Else
                                ' Otherwise the stored item VAT sums are rounded to two places
                                ' with halves going away from zero, so -3.456 becomes -3.46.
                                ' Again, only the home VAT total is summed.
                                drUpdate1Row("VAT_TOTAL_RATE" & CStr(intTest)) = Math.Round(drLookUpRow(1), 2, MidpointRounding.AwayFromZero)
                                drUpdate1Row("DOCUMENT_VAT_TOTAL_RATE" & CStr(intTest)) = Math.Round(drLookUpRow(8), 2, MidpointRounding.AwayFromZero)
                                dblTotalVATValue += drUpdate1Row("VAT_TOTAL_RATE" & CStr(intTest))
                            End If
                            drUpdate1Row("QUANTITY_VAT_RATE" & CStr(intTest)) = drLookUpRow(2)
                            ' The nominal comes from each group, while every filled slot gets the
                            ' same mstrVATAccount.
                            drUpdate1Row("VAT_NOMINAL_RATE" & CStr(intTest)) = drLookUpRow(3)
                            drUpdate1Row("VAT_ACCOUNT_RATE" & CStr(intTest)) = mstrVATAccount
                        End If
                        dblHomeNetValue += drLookUpRow(4)
                        dblDocumentNetValue += drLookUpRow(5)
                        dblAccountNetValue += drLookUpRow(6)
                        dblNominalNetValue += drLookUpRow(7)
                        dblNetRetailValue += drLookUpRow(10)
                        intTest += 1
                    Loop While intTest <= 3
                End If

                ' A positive forced VAT moves the whole difference into slot 1. For example, a
                ' computed total of 100.00 with a forced 100.02 adds 0.02 to VAT_TOTAL_RATE1,
                ' while DOCUMENT_VAT_TOTAL_RATE1 is not changed. Zero or negative values leave the
                ' totals alone.
                If dblForceVAT > 0 Then
                    If dblForceVAT <> dblTotalVATValue Then
                        drUpdate1Row("VAT_TOTAL_RATE1") += (dblForceVAT - dblTotalVATValue)
                    End If
                End If

                ' The VAT slots are saved before the net totals are read and written, so a failure
                ' in the second part leaves the slots already updated.
                intTest = drUpdate1.Update(dsUpdate1, "VATrates")

                drUpdate1 = Nothing
                dsUpdate1 = Nothing

                ' This SELECT feeds drUpdate2. TRADE_DISCOUNT is selected only for priced RQ
                ' documents and is not assigned in this method.
                strSQL = "SELECT DOCUMENT_NO," & vbNewLine
                strSQL = strSQL & " HOME_NET_VALUE," & vbNewLine
                strSQL = strSQL & " ACCOUNT_NET_VALUE," & vbNewLine
                strSQL = strSQL & " DOCUMENT_NET_VALUE," & vbNewLine
                strSQL = strSQL & " ACCOUNT_NET_VALUE," & vbNewLine
                strSQL = strSQL & " NOMINAL_NET_VALUE," & vbNewLine
                If mstrDocType = "RQ" And Not mblnUnpricedRQ Then
                    strSQL = strSQL & " TRADE_DISCOUNT," & vbNewLine
                End If
                strSQL = strSQL & " EARLY_PAYMENT_DISC," & vbNewLine
                strSQL = strSQL & " NET_RETAIL_VALUE" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
                strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
                strSQL = strSQL & " AND COMPANY = @COMPANY"
                cmbUpdate2 = New SqlClient.SqlCommand(strSQL, cnn1)
                cmbUpdate2.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
                cmbUpdate2.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                drUpdate2 = New SqlClient.SqlDataAdapter
                dsUpdate2 = New DataSet("dsUpdate2")
                drUpdate2.SelectCommand = cmbUpdate2
                drUpdate2.Fill(dsUpdate2, "VATtotals")

                drUpdate2Row = dsUpdate2.Tables(0).Rows(0)
                cmdUpdate2Builder = New SqlClient.SqlCommandBuilder(drUpdate2)

                ' Round the header values
                dblHomeNetValue = Math.Round(dblHomeNetValue, 2, MidpointRounding.AwayFromZero)
                dblDocumentNetValue = Math.Round(dblDocumentNetValue, 2, MidpointRounding.AwayFromZero)
                dblAccountNetValue = Math.Round(dblAccountNetValue, 2, MidpointRounding.AwayFromZero)
                dblNominalNetValue = Math.Round(dblNominalNetValue, 2, MidpointRounding.AwayFromZero)

                'Rounding Force, adjust home net val to supplied total, accounts for minor surplus on invoices
                If dblForceNet > 0 Then
                    ' For example, a rounded home net of 500.00 with dblForceNet 500.01 becomes
                    ' 500.01, while document, account and nominal net keep their computed values.
                    If dblForceNet <> dblHomeNetValue Then
                        dblHomeNetValue += (dblForceNet - dblHomeNetValue)
                    End If
                End If

                ' Home and document net are always written. Account and nominal net are written
                ' only when mstrPostValues is not Y, matching the slot rule above.
                drUpdate2Row("home_net_value") = dblHomeNetValue
                drUpdate2Row("document_net_value") = dblDocumentNetValue
                If mstrPostValues <> "Y" Then
                    drUpdate2Row("account_net_value") = dblAccountNetValue
                    drUpdate2Row("nominal_net_value") = dblNominalNetValue
                End If

                ' Net retail value is written only for RS documents; for any other type the column
                ' keeps its stored value.
                If mstrDocType = "RS" Then
                    drUpdate2Row("net_retail_value") = dblNetRetailValue
                End If

                intTest = drUpdate2.Update(dsUpdate2, "VATtotals")

                drUpdate2 = Nothing
                dsUpdate2 = Nothing

            End Using

        Catch exc As Exception

            ' UpdateHeaderFromItemsNoVAT sets the same Failed status and code 1610 on its own
            ' failures.
            mstrImportStatus = "Failed"
            mintReturnCode = 1610
            mstrErrorMessage = "(clsDocument.UpdateHeaderFromItems) " & exc.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If

        End Try
        cnn1.Close()

    End Sub


    ''' <summary>
    ''' Copies the four net sums of all the document's items into the header, with no VAT grouping,
    ''' nominal join or rounding. The aggregate query has no GROUP BY and returns exactly one row,
    ''' so Rows(0) is always present. With no items the sums are NULL, and the header columns are
    ''' set to null.
    ''' </summary>
    Public Sub UpdateHeaderFromItemsNoVAT()

        Dim strSQL As String
        Dim cmbLookUp As SqlClient.SqlCommand
        Dim drLookUp As SqlClient.SqlDataAdapter
        Dim dsLookUp As DataSet
        Dim drLookUpRow As DataRow
        Dim drUpdate2 As SqlDataAdapter
        Dim dsUpdate2 As DataSet
        Dim drUpdate2Row As DataRow
        Dim cmbUpdate2 As SqlClient.SqlCommand
        Dim cmdUpdate2Builder As SqlClient.SqlCommandBuilder
        Dim intTest As Short

        Dim cnn1 As New SqlClient.SqlConnection
        mstrErrorMessage = ""

        With cnn1
            .ConnectionString = mdl.ConnectString
            .Open()
        End With

        Try

            ' Columns map to drLookUpRow(0) to (3) as home, document, account and nominal net.
            strSQL = "SELECT SUM(ISNULL(DI.HOME_NET_VALUE,0))," & vbNewLine
            strSQL &= " SUM(ISNULL(DI.DOCUMENT_NET_VALUE,0))," & vbNewLine
            strSQL &= " SUM(ISNULL(DI.ACCOUNT_NET_VALUE,0))," & vbNewLine
            strSQL &= " SUM(ISNULL(DI.NOMINAL_NET_VALUE,0))" & vbNewLine
            strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
            strSQL &= " WHERE DI.DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
            strSQL &= " AND DI.COMPANY = @COMPANY"

            cmbLookUp = New SqlClient.SqlCommand(strSQL, cnn1)
            cmbLookUp.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            cmbLookUp.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            drLookUp = New SqlClient.SqlDataAdapter
            dsLookUp = New DataSet("dsLookup")

            drLookUp.SelectCommand = cmbLookUp
            drLookUp.Fill(dsLookUp, "ItemVATdata")

            drLookUpRow = dsLookUp.Tables(0).Rows(0)

            strSQL = "SELECT DOCUMENT_NO," & vbNewLine
            strSQL &= " HOME_NET_VALUE," & vbNewLine
            strSQL &= " DOCUMENT_NET_VALUE," & vbNewLine
            strSQL &= " ACCOUNT_NET_VALUE," & vbNewLine
            strSQL &= " NOMINAL_NET_VALUE" & vbNewLine
            strSQL &= " FROM DSDBA.DOCUMENTS" & vbNewLine
            strSQL &= " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
            strSQL &= " AND COMPANY = @COMPANY"
            cmbUpdate2 = New SqlClient.SqlCommand(strSQL, cnn1)
            cmbUpdate2.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            cmbUpdate2.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            drUpdate2 = New SqlClient.SqlDataAdapter
            dsUpdate2 = New DataSet("dsUpdate2")
            drUpdate2.SelectCommand = cmbUpdate2
            drUpdate2.Fill(dsUpdate2, "VATtotals")

            ' A missing header row throws here and is reported through the Catch with code 1610.
            drUpdate2Row = dsUpdate2.Tables(0).Rows(0)
            cmdUpdate2Builder = New SqlClient.SqlCommandBuilder(drUpdate2)

            ' Unlike UpdateHeaderFromItems, this writes account and nominal net whatever
            ' mstrPostValues holds.
            Using (cnn1)
                drUpdate2Row("home_net_value") = drLookUpRow(0)
                drUpdate2Row("document_net_value") = drLookUpRow(1)
                drUpdate2Row("account_net_value") = drLookUpRow(2)
                drUpdate2Row("nominal_net_value") = drLookUpRow(3)
                intTest = drUpdate2.Update(dsUpdate2, "VATtotals")
            End Using
            drUpdate2 = Nothing
            dsUpdate2 = Nothing

        Catch exc As Exception

            mstrImportStatus = "Failed"
            mintReturnCode = 1610
            mstrErrorMessage = "(clsDocument.UpdateHeaderFromItemsNoVAT) " & exc.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If

        End Try
        cnn1.Close()

    End Sub


    ''' <summary>
    ''' Marks the document header as cancelled and, when exactly one header row was updated, cancels
    ''' its items. It returns True only in that case. The outcome of CancelDocumentItems does not
    ''' change the result, because intItems is set before that call.
    ''' </summary>
    Public Function SetAsCancelled(ByVal blnSeafoodInvoice As Boolean) As Boolean

        Const strOriginal As String = ""
        Dim strDescription As String = strOriginal
        Dim strCODE As String = strOriginal
        Dim strClass As String = strOriginal
        Dim strSQL As String


        Dim lngUpdateSuccess As Short
        Dim blnSuccess As Boolean = False

        Dim intItems As Integer = 0

        Dim cnn1 As New SqlClient.SqlConnection
        mstrErrorMessage = ""

        With cnn1
            .ConnectionString = mdl.ConnectString
            .Open()
        End With

        Try
            strSQL = "SELECT DOCUMENT_NO," & vbNewLine
            strSQL = strSQL & " DOCUMENT_TYPE," & vbNewLine
            strSQL = strSQL & " STATUS," & vbNewLine
            strSQL = strSQL & " INVOICE_STATUS," & vbNewLine
            strSQL = strSQL & " AUTHORISOR," & vbNewLine
            strSQL = strSQL & " AUTHORISED_DATE," & vbNewLine
            strSQL = strSQL & " DEPARTMENT," & vbNewLine
            strSQL = strSQL & " DIVISION," & vbNewLine
            strSQL = strSQL & " REFERENCE_1," & vbNewLine
            strSQL = strSQL & " ACCOUNTING_DOC_NUM," & vbNewLine
            strSQL = strSQL & " POSTED_DATE," & vbNewLine
            strSQL = strSQL & " CANCELLATION_DATE," & vbNewLine
            strSQL = strSQL & " CANCELLED_BY," & vbNewLine
            strSQL = strSQL & " CANCEL_REASON" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO"

            Dim cmbLookUp As New SqlClient.SqlCommand(strSQL, cnn1)
            cmbLookUp.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            cmbLookUp.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            Dim drLookUp As New SqlClient.SqlDataAdapter
            Dim dsLookUp As New DataSet("dsUpdate")

            drLookUp.SelectCommand = cmbLookUp
            drLookUp.Fill(dsLookUp, "Update")

            ' Rows(0) throws if the document is not found, which leaves intItems at 0 and returns
            ' False.
            Dim drLookUpRow As DataRow = dsLookUp.Tables(0).Rows(0)
            Dim cmdLookUpBuilder As New SqlClient.SqlCommandBuilder(drLookUp)

            Using (cnn1)

                ' STATUS always takes ZZ; INVOICE_STATUS takes ZZ only when blnSeafoodInvoice is
                ' True.
                drLookUpRow.Item("STATUS") = "ZZ"

                If blnSeafoodInvoice Then
                    drLookUpRow.Item("INVOICE_STATUS") = "ZZ"
                End If

                ' Authorisation and posting details are cleared to database nulls. The cancel date
                ' comes from the clock, and the user and reason come from mdl.
                drLookUpRow.Item("AUTHORISOR") = DBNull.Value
                drLookUpRow.Item("AUTHORISED_DATE") = DBNull.Value
                drLookUpRow.Item("ACCOUNTING_DOC_NUM") = DBNull.Value
                drLookUpRow.Item("POSTED_DATE") = DBNull.Value
                drLookUpRow.Item("CANCELLATION_DATE") = Date.Now
                drLookUpRow.Item("CANCELLED_BY") = mdl.UserName
                drLookUpRow.Item("CANCEL_REASON") = "Cancelled in " & mdl.AppAndVersion(4)

                lngUpdateSuccess = drLookUp.Update(dsLookUp, "Update")
            End Using
            ' Update returns the number of rows changed, and only exactly 1 triggers the item
            ' cancellation.
            If lngUpdateSuccess = 1 Then
                intItems = -1
                CancelDocumentItems()
            End If

            drLookUp = Nothing
            dsLookUp = Nothing

        Catch exc As Exception

            mstrErrorMessage = "(clsDocument.SetAsCancelled) " & exc.Message
            If mdl.TestMode Then
                MessageBox.Show(mstrErrorMessage)
            End If

        End Try
        cnn1.Close()

        ' intItems is either 0 or -1, so the result is True only after the header update
        ' succeeded. An exception from CancelDocumentItems is caught here but still leaves the
        ' result True.
        SetAsCancelled = (intItems <> 0)

    End Function

End Class
