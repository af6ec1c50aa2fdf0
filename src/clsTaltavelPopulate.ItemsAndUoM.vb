Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsTaltavelPopulate

#Region "#### Get Batch Numbers ####"

    ''' <summary>
    ''' Gets a datatable of batch numbers for an item from BATCH_STOCK_BAL.
    ''' </summary>
    ''' <param name="dl">[IN] Database login object</param>
    ''' <param name="strItemID">[IN] Item for which to return the list of batch numbers</param>
    ''' <param name="strStockLocation">[IN] Stock location for which to return the list of batch numbers</param>
    ''' <returns>A datatable of batch numbers for the item or empty</returns>
    ''' <remarks>Mod 2.2.0.11 added</remarks>
    Public Shared Function GetBatchNumbers(ByVal dl As clsDatabaseLogon, _
                                           ByVal strItemID As String, _
                                           ByVal strStockLocation As String, _
                                           ByVal blnWithStock As Boolean) As DataTable

        ' Stays Nothing when anything inside the Try throws, because the Catch swallows the error.
        ' A query that matches no batches still returns a table, just an empty one, so callers can
        ' tell the two cases apart.
        Dim dtBatchNumberTable As DataTable = Nothing
        Dim cnDB As New SqlConnection

        cnDB.ConnectionString = dl.ConnectString
        ' The connection is opened outside the Try, so a failure to connect reaches the caller
        ' instead of producing a Nothing result.
        cnDB.Open()

        Try

            Dim strSQLSelect As String

            ' DISTINCT reduces the balance rows to one row per batch number for the given company,
            ' item and location.
            strSQLSelect = "SELECT DISTINCT BATCH_NO" & vbNewLine
            strSQLSelect &= " FROM DSDBA.BATCH_STOCK_BAL" & vbNewLine
            strSQLSelect &= " WHERE COMPANY = @CompanyCode" & vbNewLine
            strSQLSelect &= " AND ITEM_ID = @ItemID" & vbNewLine
            strSQLSelect &= " AND STOCK_LOCATION = @StockLocation" & vbNewLine
            ' With blnWithStock the filter runs before DISTINCT. A batch is therefore listed if
            ' any one of its rows for this item and location has a quantity above zero. Batches
            ' with only zero or negative balances are left out.
            If blnWithStock Then strSQLSelect &= " AND QUANTITY > 0" & vbNewLine
            strSQLSelect &= " ORDER BY BATCH_NO"

            Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
            ' If(x, "") turns a Nothing argument into an empty string before it is bound, so the
            ' parameter always carries a string.
            cmdPrimaryKeys.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@StockLocation", If(strStockLocation, ""))
            Dim dadPrimaryKeys As New SqlDataAdapter
            Dim dsPrimaryKeys As New DataSet("dsLookup")

            dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
            dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")
            ' The table is read from the DataSet before the local references are cleared. The
            ' returned table stays reachable through the return value.
            dtBatchNumberTable = dsPrimaryKeys.Tables(0)

            dadPrimaryKeys = Nothing
            dsPrimaryKeys = Nothing

        Catch ex As Exception

        End Try

        ' Reached whether or not the Try failed, because the Catch swallows every error raised
        ' after the open.
        cnDB.Close()

        Return dtBatchNumberTable

    End Function

#End Region

#Region "#### Populate Parent Item List ####"

    ''' <summary>
    ''' Populates a listview with outstanding carriage PO lines
    ''' </summary>
    ''' <param name="dl">[IN] clsDatabaseLogon object</param>
    ''' <param name="strLinkField">[IN] How to link the carriage PO with its parent(s): Dx.Ref2,Ref1,Ref2 or ""</param>
    ''' <param name="strLinkValue">[IN] The value to link the carriage PO with its parent(s)</param>
    ''' <param name="strCarriagePO">[IN] The carriage PO No (so we can exclude it)</param>
    ''' <param name="blnPUOnly">[IN] TRUE if only PO should be shown; FALSE if it can contain eith PO or SO</param>
    ''' <param name="ctlLV">[IN] The listview to fill with parents</param>
    ''' <returns>Number of parent items shown</returns>
    ''' <remarks>
    ''' Mod 2.2.0.4 Added PO/SO filter
    ''' Mod 2.2.0.11 Added parent PO Description alongside the number
    ''' </remarks>
    Public Shared Function PopulateParentItemList(ByVal dl As clsDatabaseLogon, _
                                                  ByVal strLinkField As String, _
                                                  ByVal strLinkValue As String, _
                                                  ByVal strCarriagePO As String, _
                                                  ByVal blnPUOnly As Boolean, _
                                                  ByVal blnSAOnly As Boolean, _
                                                  Optional ByVal ctlLV As ListView = Nothing, _
                                                  Optional ByVal ctlLB As ListBox = Nothing) As Integer


        ' Holds the row count that is returned. It stays 0 when the query returns no rows.
        Dim iResult As Integer
        Dim cnDB As New SqlConnection
        Dim blnPopulatingListView As Boolean


        ' The list box wins whenever one is passed, even if a list view is passed too. The list
        ' view is used only when ctlLB is Nothing, so the caller must supply at least one of the
        ' two controls.
        If ctlLB Is Nothing Then
            blnPopulatingListView = True
        Else
            blnPopulatingListView = False
        End If

        iResult = 0
        Dim strSQLSelect As String

        ' The loop reads these four columns by position, 0 to 3, and not by name. Two of them are
        ' both called DESCRIPTION, so reordering this list changes what appears in each column of
        ' the control.
        strSQLSelect = "SELECT DI.ITEM_ID,"

        strSQLSelect &= vbNewLine
        strSQLSelect &= " DI.DESCRIPTION,"
        strSQLSelect &= vbNewLine
        strSQLSelect &= " D.DOCUMENT_NO,"
        strSQLSelect &= vbNewLine
        strSQLSelect &= " DS.DESCRIPTION"
        strSQLSelect &= vbNewLine
        ' The comma joins behave as inner joins through the WHERE conditions below. A document
        ' with no items, or with a status missing from DOC_STATUS, is dropped. Each matching item
        ' gives its own row, so one document can appear several times.
        strSQLSelect &= " FROM DSDBA.DOCUMENTS D,"
        strSQLSelect &= vbNewLine
        strSQLSelect &= " DSDBA.DOCUMENT_ITEMS DI,"
        strSQLSelect &= vbNewLine
        strSQLSelect &= " DSDBA.DOC_STATUS DS"
        strSQLSelect &= vbNewLine
        strSQLSelect &= " WHERE D.COMPANY = DI.COMPANY"
        strSQLSelect &= vbNewLine
        strSQLSelect &= " AND D.DOCUMENT_NO = DI.DOCUMENT_NO"
        strSQLSelect &= vbNewLine
        strSQLSelect &= " AND D.STATUS = DS.STATUS"
        strSQLSelect &= vbNewLine

        strSQLSelect &= " AND D.COMPANY = @CompanyCode"
        strSQLSelect &= vbNewLine
        ' Keeps the carriage document itself out of its own parent list.
        strSQLSelect &= " AND D.DOCUMENT_NO <> @CarriagePO"
        strSQLSelect &= vbNewLine

        ' blnPUOnly takes precedence over blnSAOnly. When both are False, documents of both PO and
        ' SO type are listed.
        If blnPUOnly Then
            strSQLSelect &= " AND D.DOCUMENT_TYPE = 'PO'" & vbNewLine
        Else
            If blnSAOnly Then
                strSQLSelect &= " AND D.DOCUMENT_TYPE = 'SO'" & vbNewLine
            Else
                strSQLSelect &= " AND D.DOCUMENT_TYPE IN ('SO','PO')" & vbNewLine
            End If
        End If

        ' Any other strLinkField, including "", adds no link filter. In that case every PO/SO of
        ' the company except the carriage document is listed, and @LinkValue is bound but not
        ' used.
        If strLinkField = "Ref1" Then
            strSQLSelect &= " AND D.REFERENCE_1 = @LinkValue" & vbNewLine
        ElseIf strLinkField = "Ref2" Then
            strSQLSelect &= " AND D.REFERENCE_2 = @LinkValue" & vbNewLine
        ElseIf strLinkField = "Dx.Ref2" Then
            ' "Dx.Ref2" matches the item-level REFERENCE_2 rather than the document-level one, so
            ' only the matching items of a document are returned.
            strSQLSelect &= " AND DI.REFERENCE_2 = @LinkValue" & vbNewLine
        End If

        ' Document numbers sort by their first four characters and then by the rest as a number,
        ' so ABCD9 comes before ABCD10. The CAST needs digits after the first four characters of
        ' every selected DOCUMENT_NO. A non-numeric remainder makes the query fail.
        strSQLSelect &= " ORDER BY DI.ITEM_ID," & vbNewLine
        strSQLSelect &= " D.DOCUMENT_TYPE," & vbNewLine
        strSQLSelect &= " LEFT(D.DOCUMENT_NO,4)," & vbNewLine
        strSQLSelect &= " CAST(RIGHT(D.DOCUMENT_NO,LEN(D.DOCUMENT_NO)-4) AS NUMERIC)"

        ' No Try surrounds the open and the fill, so database errors propagate to the caller.
        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()
        Dim iRowIDX As Integer
        Dim iRowCount As Integer
        Dim strParentItem As String
        Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
        cmdPrimaryKeys.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
        cmdPrimaryKeys.Parameters.AddWithValue("@CarriagePO", If(strCarriagePO, ""))
        cmdPrimaryKeys.Parameters.AddWithValue("@LinkValue", If(strLinkValue, ""))
        Dim dadPrimaryKeys As New SqlDataAdapter
        Dim dsPrimaryKeys As New DataSet("dsLookup")

        dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
        dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

        ' The control is emptied only after the fill succeeds. A failed query therefore leaves the
        ' earlier contents in place.
        If blnPopulatingListView Then
            ctlLV.Items.Clear()
        Else
            ctlLB.Items.Clear()
        End If

        iRowCount = 0
        Dim drwCurrent As DataRow
        ' Each row adds exactly one list view item to a control that was just cleared, so iRowIDX
        ' is also the index of the item that SubItems.Add extends.
        For iRowIDX = 0 To dsPrimaryKeys.Tables(0).Rows.Count - 1
            drwCurrent = dsPrimaryKeys.Tables(0).Rows(iRowIDX)
            If blnPopulatingListView Then
                ctlLV.Items.Add(drwCurrent(0))
                ctlLV.Items(iRowIDX).SubItems.Add(drwCurrent(1))
                ctlLV.Items(iRowIDX).SubItems.Add(drwCurrent(2))
                ctlLV.Items(iRowIDX).SubItems.Add(drwCurrent(3))


            Else
                ' Builds text such as "ITM1 : Bolt : ABCD12 : Open" from the same four columns, in
                ' the same order as the list view.
                strParentItem = drwCurrent(0) & " : " & drwCurrent(1) & " : " & drwCurrent(2) & " : " & drwCurrent(3)
                ctlLB.Items.Add(strParentItem)
            End If
            ' No row is ever skipped, so the count always ends equal to the number of rows in the
            ' table.
            iRowCount += 1
        Next iRowIDX


        iResult = iRowCount

        dadPrimaryKeys = Nothing
        dsPrimaryKeys = Nothing
        cnDB.Close()

        ' Assigning to the function name sets the return value.
        PopulateParentItemList = iResult

    End Function

#End Region

#Region "#### Populate Item Combo ####"

#Region "#### Populate Item Combo With Specific Criteria (Prefix/Suffix/ABC Code/OIB LIB Flag) ####"
    ''' <summary>
    ''' Populates a combobox with items matching the specific criteria AFTER the prefix
    ''' </summary>
    ''' <param name="dl">[IN] clsDatabaseLogon object</param>
    ''' <param name="cboToPop">[IN] The combobox to populate</param>
    ''' <param name="strAppandversion">[IN] The application name with version (for error handling)</param>
    ''' <param name="strModule">[IN] The module for which to list the items</param>
    ''' <param name="strItemRef">[IN] The 5 number at the end of the appropriat ref field</param>
    ''' <param name="strCriterion">[IN] The specific criterion we are looking for i.e. = '2x' OR CAST(LEFT(ISNULL(I.TEXT_FIELD_EAB_ABC_CODE,' ') as NUMERIC) < 61</param>
    ''' <param name="blnOrderByRefString">[IN] TRUE to order list by the text contained in the TEXT_FIELD field</param>
    ''' <param name="blnOrderByRefValue">[IN] TRUE to order list by the number in the LEFT part of the TEXT_FIELD field</param>
    ''' <returns>The number of items in the combo</returns>
    ''' <remarks>
    ''' Mod 2.2.0.4 Added Overallocated Only Flag
    ''' </remarks>
    Public Shared Function PopulateItemComboByTextFieldValue(ByVal dl As clsDatabaseLogon, _
                                                         ByVal cboToPop As ComboBox, _
                                                         ByVal strAppandversion As String, _
                                                         ByVal strModule As String, _
                                                         ByVal strItemRef As String, _
                                                         ByVal strCriterion As String, _
                                                         ByVal blnOrderByRefString As Boolean, _
                                                         ByVal blnOrderByRefValue As Boolean, _
                                                         Optional ByVal strDocumentNo As String = "", _
                                                         Optional ByVal blnOverAllocatedOnly As Boolean = False) As Integer


        ' Stays 0 if the Try fails after the error message has been shown.
        Dim iResult As Integer
        Dim cnDB As New SqlConnection

        iResult = 0

        cnDB.ConnectionString = dl.ConnectString
        ' Opened outside the Try, so a connection failure reaches the caller without the message
        ' box.
        cnDB.Open()
        Try

            Dim strSQLSelect As String

            ' The constant first column is 2 for item rows and 1 for the placeholder row, so ORDER
            ' BY 1 always puts "<Select Item>" first. The aliases make the combo display
            ' I.ITEM_ID, and its value is MI.DESCRIPTION.
            strSQLSelect = "SELECT 2,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " I.ITEM_ID AS DESCRIPTION,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " MI.DESCRIPTION AS CODE,"
            strSQLSelect &= vbNewLine
            ' The fourth column exists only as a sort key. blnOrderByRefString takes precedence
            ' over blnOrderByRefValue. strItemRef is pasted into the column name, so "X1" selects
            ' I.TEXT_FIELD_X1.
            If blnOrderByRefString Then
                strSQLSelect &= " I.TEXT_FIELD_" & strItemRef & vbNewLine
            Else
                If blnOrderByRefValue Then
                    ' The cast is applied to every row selected, so a single non-numeric value
                    ' makes the whole query fail. That error ends in the Catch, which shows the
                    ' message and returns 0.
                    strSQLSelect &= " CAST(I.TEXT_FIELD_" & strItemRef & " AS NUMERIC)" & vbNewLine
                Else
                    strSQLSelect &= " I.ITEM_ID" & vbNewLine
                End If
            End If
            strSQLSelect &= " FROM DSDBA.ITEMS I," & vbNewLine
            strSQLSelect &= " DSDBA.MODULE_ITEMS MI" & vbNewLine
            strSQLSelect &= " WHERE I.COMPANY = MI.COMPANY" & vbNewLine
            strSQLSelect &= " AND I.ITEM_ID = MI.ITEM_ID" & vbNewLine
            strSQLSelect &= " AND I.STATUS = 'A'" & vbNewLine
            strSQLSelect &= " AND I.COMPANY = @CompanyCode" & vbNewLine
            strSQLSelect &= " AND MI.MODULE = @Module" & vbNewLine
            ' strCriterion is appended as raw SQL after ISNULL(...,''), so it must begin with its
            ' own comparison. For example, "= '2x'" gives ISNULL(I.TEXT_FIELD_X1,'') = '2x'. A
            ' null text field compares as ''.
            strSQLSelect &= " AND ISNULL(I.TEXT_FIELD_" & strItemRef & ",'') " & strCriterion & vbNewLine

            ' Restricts the list to items that appear on the given document. The @DocumentNo
            ' parameter is bound even when this branch is skipped.
            If strDocumentNo <> "" Then
                strSQLSelect &= " AND I.ITEM_ID IN" & vbNewLine
                strSQLSelect &= " (SELECT DISTINCT ITEM_ID" & vbNewLine
                strSQLSelect &= " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
                strSQLSelect &= " WHERE DOCUMENT_NO = @DocumentNo)" & vbNewLine
            End If

            ' Keeps items whose allocations add up to more than TOTAL_STOCK, so allocations of 4 +
            ' 3 = 7 against a stock of 5 qualify. An item with no allocation rows gives a NULL
            ' sum, so it fails the comparison and is left out.
            If blnOverAllocatedOnly Then
                strSQLSelect &= " AND I.ITEM_ID IN" & vbNewLine
                strSQLSelect &= " (SELECT I2.ITEM_ID FROM DSDBA.ITEMS I2" & vbNewLine
                strSQLSelect &= " WHERE (SELECT SUM(ALLOCATION_QUANTITY)" & vbNewLine
                strSQLSelect &= " FROM PCSDBA.D_DOCUMENT_STOCK_ALLOCATION " & vbNewLine
                strSQLSelect &= " WHERE ITEM_ID = I2.ITEM_ID) > I2.TOTAL_STOCK)"
            End If

            ' UNION drops rows that are identical in all four columns. The placeholder's fourth
            ' value must have a type compatible with the item branch's fourth column.
            strSQLSelect &= " UNION SELECT 1,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " '<Select Item>' AS DESCRIPTION,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " 'No Item Selected' AS CODE,"
            strSQLSelect &= vbNewLine
            ' The placeholder gets 0 when the fourth column is the numeric cast, and '' when it is
            ' text or ITEM_ID.
            If blnOrderByRefString Then
                strSQLSelect &= " ''"
            Else
                If blnOrderByRefValue Then
                    strSQLSelect &= " 0"
                Else
                    strSQLSelect &= " ''"
                End If
            End If
            ' Both ref orderings sort by the fourth column after the group column. Without them
            ' the fourth column is ITEM_ID, so sorting on column 2 gives the same order.
            If blnOrderByRefString Then
                strSQLSelect &= " ORDER BY 1, 4"
            Else
                If blnOrderByRefValue Then
                    strSQLSelect &= " ORDER BY 1, 4"
                Else
                    strSQLSelect &= " ORDER BY 1, 2"
                End If
            End If

            Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
            cmdPrimaryKeys.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@Module", If(strModule, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
            Dim dadPrimaryKeys As New SqlDataAdapter
            Dim dsPrimaryKeys As New DataSet("dsLookup")

            dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
            dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

            ' Clearing DataSource first releases the old binding before the new table is attached.
            ' ValueMember and DisplayMember are set once the new table is bound.
            cboToPop.DataSource = Nothing
            cboToPop.DataSource = dsPrimaryKeys.Tables(0)
            cboToPop.ValueMember = "CODE"        'the column that contains the actual code number
            cboToPop.DisplayMember = "DESCRIPTION"  'the column that contains what you will see in the list - description

            Dim iRowCount As Integer
            ' The count includes the placeholder row, so a search with no matching items returns
            ' 1, not 0.
            iRowCount = dsPrimaryKeys.Tables(0).Rows.Count

            iResult = iRowCount

            dadPrimaryKeys = Nothing
            dsPrimaryKeys = Nothing

        Catch ex As Exception
            ' strAppandversion is used only as the message box caption.
            MessageBox.Show("Error populating item dropdown." & vbCrLf & ex.Message, strAppandversion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        cnDB.Close()

        PopulateItemComboByTextFieldValue = iResult

    End Function
#End Region

#Region "#### Populate Item Combo With ABC Criteria ####"
    ''' <summary>
    ''' Populates a combobox with items matching the specific criteria AFTER the prefix
    ''' </summary>
    ''' <param name="dl">[IN] clsDatabaseLogon object</param>
    ''' <param name="cboToPop">[IN] The combobox to populate</param>
    ''' <param name="strAppandversion">[IN] The application name with version (for error handling)</param>
    ''' <param name="strModule">[IN] The module for which to list the items</param>
    ''' <param name="strABCcriteria">[IN] The specific criterion we are looking for i.e. = '2x' OR CAST(LEFT(ISNULL(I.TEXT_FIELD_EAB_ABC_CODE,' ') as NUMERIC) < 61</param>
    ''' <param name="strOrderBy">[IN] TF for Text Field or TFN for Text Field - Numeric</param>
    ''' <param name="strOrderByField">[IN] 5 Number at End of text and/of TF_Numeric field</param>
    ''' <returns>The number of items in the combo</returns>
    ''' <remarks>
    ''' Mod 2.2.0.4 Added Overallocated Only Flag
    ''' </remarks>
    Public Shared Function PopulateItemComboByABC(ByVal dl As clsDatabaseLogon, _
                                                         ByVal cboToPop As ComboBox, _
                                                         ByVal strAppandversion As String, _
                                                         ByVal strModule As String, _
                                                         ByVal strABCcriteria As String, _
                                                         ByVal strOrderBy As String, _
                                                         ByVal strOrderByField As String, _
                                                         Optional ByVal strDocumentNo As String = "", _
                                                         Optional ByVal blnOverAllocatedOnly As Boolean = False) As Integer


        ' Stays 0 when the Try fails, after the message box has been shown.
        Dim iResult As Integer
        Dim cnDB As New SqlConnection

        iResult = 0

        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()
        Try

            Dim strSQLSelect As String

            ' Uses the same column layout as PopulateItemComboByTextFieldValue: the displayed
            ' ITEM_ID, the MI.DESCRIPTION value, and a sort key in the fourth column.
            strSQLSelect = "SELECT 2,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " I.ITEM_ID AS DESCRIPTION,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " MI.DESCRIPTION AS CODE,"
            strSQLSelect &= vbNewLine
            ' "TF" sorts by the raw text field and "TFN" by its numeric value. Any other
            ' strOrderBy sorts by ITEM_ID, although the query always orders by column 4.
            If strOrderBy = "TF" Then
                strSQLSelect &= " I.TEXT_FIELD_" & strOrderByField & vbNewLine
            Else
                If strOrderBy = "TFN" Then
                    ' Null and non-numeric values become 0 before the cast. So NULL gives 0, "abc"
                    ' gives 0 and "12" gives 12.
                    strSQLSelect &= " CAST(CASE WHEN ISNUMERIC(ISNULL(I.TEXT_FIELD_" & strOrderByField & ",'0')) = 0 THEN 0 ELSE ISNULL(I.TEXT_FIELD_" & strOrderByField & ",'0') END AS NUMERIC)" & vbNewLine
                Else
                    strSQLSelect &= " I.ITEM_ID" & vbNewLine
                End If
            End If
            strSQLSelect &= " FROM DSDBA.ITEMS I," & vbNewLine
            strSQLSelect &= " DSDBA.MODULE_ITEMS MI" & vbNewLine
            strSQLSelect &= " WHERE I.COMPANY = MI.COMPANY" & vbNewLine
            strSQLSelect &= " AND I.ITEM_ID = MI.ITEM_ID" & vbNewLine
            strSQLSelect &= " AND I.STATUS = 'A'" & vbNewLine
            strSQLSelect &= " AND I.COMPANY = @CompanyCode" & vbNewLine
            strSQLSelect &= " AND MI.MODULE = @Module" & vbNewLine
            ' strABCcriteria is appended exactly as given, with no AND added. A non-empty value
            ' must therefore start with its own " AND ...", and "" adds no filter.
            strSQLSelect &= strABCcriteria & vbNewLine

            If strDocumentNo <> "" Then
                strSQLSelect &= " AND I.ITEM_ID IN" & vbNewLine
                strSQLSelect &= " (SELECT DISTINCT ITEM_ID" & vbNewLine
                strSQLSelect &= " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
                strSQLSelect &= " WHERE DOCUMENT_NO = @DocumentNo)" & vbNewLine
            End If

            If blnOverAllocatedOnly Then
                strSQLSelect &= " AND I.ITEM_ID IN" & vbNewLine
                strSQLSelect &= " (SELECT I2.ITEM_ID FROM DSDBA.ITEMS I2" & vbNewLine
                strSQLSelect &= " WHERE (SELECT SUM(ALLOCATION_QUANTITY)" & vbNewLine
                strSQLSelect &= " FROM PCSDBA.D_DOCUMENT_STOCK_ALLOCATION " & vbNewLine
                strSQLSelect &= " WHERE ITEM_ID = I2.ITEM_ID) > I2.TOTAL_STOCK)"
            End If

            strSQLSelect &= " UNION SELECT 1,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " '<Select Item>' AS DESCRIPTION,"
            strSQLSelect &= vbNewLine
            strSQLSelect &= " 'No Item Selected' AS CODE,"
            strSQLSelect &= vbNewLine
            ' The placeholder's sort value is numeric 0 for "TFN" and text '0' otherwise, matching
            ' the type of the fourth column in the item branch.
            If strOrderBy = "TFN" Then
                strSQLSelect &= " 0" & vbNewLine
            Else
                strSQLSelect &= " '0'" & vbNewLine
            End If
            ' Column 1 puts the placeholder first, then rows follow in order of the fourth column.
            strSQLSelect &= " ORDER BY 1, 4"

            Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
            cmdPrimaryKeys.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@Module", If(strModule, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
            Dim dadPrimaryKeys As New SqlDataAdapter
            Dim dsPrimaryKeys As New DataSet("dsLookup")

            dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
            dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

            cboToPop.DataSource = Nothing
            cboToPop.DataSource = dsPrimaryKeys.Tables(0)
            cboToPop.ValueMember = "CODE"        'the column that contains the actual code number
            cboToPop.DisplayMember = "DESCRIPTION"  'the column that contains what you will see in the list - description

            Dim iRowCount As Integer
            iRowCount = dsPrimaryKeys.Tables(0).Rows.Count

            ' Includes the placeholder row, so this is 1 when no item qualifies.
            iResult = iRowCount

            dadPrimaryKeys = Nothing
            dsPrimaryKeys = Nothing

        Catch ex As Exception
            MessageBox.Show("Error populating item dropdown." & vbCrLf & ex.Message, strAppandversion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        cnDB.Close()

        PopulateItemComboByABC = iResult

    End Function
#End Region

#Region "#### Populate Item Combo With Single Item ####"
    Public Shared Function PopulateItemComboWithSingleItem(ByVal dl As clsDatabaseLogon, ByVal cboToPop As ComboBox, ByVal strAppandversion As String, _
                                            ByVal strModule As String, ByVal strItemID As String) As Integer

        Dim iResult As Integer
        Dim cnDB As New SqlConnection

        iResult = 0

        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()
        Try
            Dim strSQLSelect As String

            ' Only three columns are returned here, and the item is matched exactly by ID and
            ' module. The result is the placeholder plus one row for each MODULE_ITEMS match of
            ' that item in the module.
            strSQLSelect = "SELECT 2,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " I.ITEM_ID AS DESCRIPTION,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " MI.DESCRIPTION AS CODE"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " FROM DSDBA.ITEMS I,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " DSDBA.MODULE_ITEMS MI"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " WHERE I.COMPANY = MI.COMPANY"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " AND I.ITEM_ID = MI.ITEM_ID"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " AND I.STATUS = 'A'"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " AND I.COMPANY = @CompanyCode"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " AND I.ITEM_ID = @ItemID"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " AND MI.MODULE = @Module"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " UNION SELECT 1,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " '<Select Item>' AS DESCRIPTION,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " 'No Item Selected' AS CODE"
            strSQLSelect &= vbCrLf
            ' Column 1 puts the placeholder first, then rows follow in order of the item ID.
            strSQLSelect &= " ORDER BY 1, 2"

            Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
            cmdPrimaryKeys.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@Module", If(strModule, ""))
            Dim dadPrimaryKeys As New SqlDataAdapter
            Dim dsPrimaryKeys As New DataSet("dsLookup")

            dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
            dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

            cboToPop.DataSource = Nothing
            cboToPop.DataSource = dsPrimaryKeys.Tables(0)
            cboToPop.ValueMember = "CODE"        'the column that contains the actual code number
            cboToPop.DisplayMember = "DESCRIPTION"  'the column that contains what you will see in the list - description

            Dim iRowCount As Integer
            ' A count of 1 means the item was not found, or is not active in that module.
            iRowCount = dsPrimaryKeys.Tables(0).Rows.Count

            iResult = iRowCount

            dadPrimaryKeys = Nothing
            dsPrimaryKeys = Nothing

        Catch ex As Exception
            MessageBox.Show("Error populating single item dropdown." & vbCrLf & ex.Message, strAppandversion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        cnDB.Close()

        PopulateItemComboWithSingleItem = iResult
    End Function
#End Region

#Region "#### Populate Simple Kit Combo ####"
    Public Shared Function PopulateSimpleKitCombo(ByVal dl As clsDatabaseLogon, ByVal cboToPop As ComboBox, ByVal strAppandversion As String) As Integer

        ' Stays 0 if the Try fails after the message has been shown.
        Dim iResult As Integer
        Dim cnDB As New SqlConnection

        iResult = 0

        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()
        Try
            Dim strSQLSelect As String

            ' There is no company filter and no parameter, so every DYNAMIC_ITEM_ID in
            ' SPECIAL_ITEMS is listed. DISTINCT merges only identical ID and description pairs, so
            ' one ID with two descriptions appears twice.
            strSQLSelect = "SELECT DISTINCT 2,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " SI.DYNAMIC_ITEM_ID AS DESCRIPTION,"
            ' A null description becomes 'Special Item', which is also the value the combo returns
            ' for that row.
            strSQLSelect &= " ISNULL(SI.DESCRIPTION,'Special Item') AS CODE"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " FROM DSDBA.SPECIAL_ITEMS SI"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " UNION SELECT 1,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " '<Select Item>' AS DESCRIPTION,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " 'No Item Selected' AS CODE"
            strSQLSelect &= vbCrLf
            ' Puts the placeholder first, then sorts kits by DYNAMIC_ITEM_ID.
            strSQLSelect &= " ORDER BY 1, 2"

            Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
            Dim dadPrimaryKeys As New SqlDataAdapter
            Dim dsPrimaryKeys As New DataSet("dsLookup")

            dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
            dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

            cboToPop.DataSource = Nothing
            cboToPop.DataSource = dsPrimaryKeys.Tables(0)
            cboToPop.ValueMember = "CODE"        'the column that contains the actual code number
            cboToPop.DisplayMember = "DESCRIPTION"  'the column that contains what you will see in the list - description

            Dim iRowCount As Integer
            iRowCount = dsPrimaryKeys.Tables(0).Rows.Count

            iResult = iRowCount

            dadPrimaryKeys = Nothing
            dsPrimaryKeys = Nothing

        Catch ex As Exception
            MessageBox.Show("Error populating simple kit dropdown." & vbCrLf & ex.Message, strAppandversion, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try

        cnDB.Close()

        PopulateSimpleKitCombo = iResult

    End Function
#End Region

#End Region

#Region "#### Populate UoM combo ####"
    Public Shared Sub PopulateUoMCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox, ByVal blnHasCodeOnly As Boolean, Optional ByVal strGroupCodeFilter As String = "", Optional ByVal blnPositivesOnly As Boolean = False)

        Dim cnDB As New SqlConnection
        Dim strSQLSelect As String
        ' Set only when the table holds exactly two rows: the placeholder and one unit.
        Dim blnRecordFound As Boolean = False

        ' Here CODE holds UOM_CODE and DESCRIPTION holds the unit description. The placeholder row
        ' uses the code 'XXXX'.
        strSQLSelect = "SELECT 2,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " UOM_CODE AS CODE,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " DESCRIPTION"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " FROM DSDBA.UNITS_OF_MEASURE"
        strSQLSelect &= vbCrLf
        If strGroupCodeFilter <> "" Then
            strSQLSelect &= " WHERE GROUP_CODE = @GroupCode" & vbCrLf
        Else
            ' GROUP_CODE = GROUP_CODE holds for every row whose GROUP_CODE is not NULL, which
            ' drops rows with a NULL group. It also lets the optional filters below start with
            ' AND.
            strSQLSelect &= " WHERE GROUP_CODE = GROUP_CODE" & vbCrLf
        End If
        If blnHasCodeOnly Then
            ' Removes the unit whose code is '0'. It combines with blnPositivesOnly when both are
            ' set.
            strSQLSelect &= " AND UOM_CODE <> '0'" & vbCrLf
        End If
        If blnPositivesOnly Then
            strSQLSelect &= " AND UOM_CODE > 0" & vbCrLf
        End If
        strSQLSelect &= " UNION"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " SELECT 1,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " 'XXXX' AS CODE,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " '<Select Units>' AS DESCRIPTION"
        strSQLSelect &= vbCrLf
        ' Sorts by column 1 so the placeholder comes first, then by description.
        strSQLSelect &= " ORDER BY 1, 3"
        strSQLSelect &= vbCrLf

        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()

        Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
        ' Bound even when no group filter is used. The unfiltered query does not reference it.
        cmdPrimaryKeys.Parameters.AddWithValue("@GroupCode", If(strGroupCodeFilter, ""))
        Dim dadPrimaryKeys As New SqlDataAdapter
        Dim dsPrimaryKeys As New DataSet("dsLookup")

        dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
        dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

        ' When exactly one unit matches, it is selected automatically. For example, a group filter
        ' that matches a single unit gives two rows, and index 1 is selected.
        If dsPrimaryKeys.Tables(0).Rows.Count = 2 Then
            blnRecordFound = True
        End If

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dsPrimaryKeys.Tables(0)
        ctlToPop.ValueMember = "CODE"        'the column that contains the actual code number
        ctlToPop.DisplayMember = "DESCRIPTION"  'the column that contains what you will see in the list - description
        dadPrimaryKeys = Nothing
        dsPrimaryKeys = Nothing

        ' The connection is closed before selecting, because setting the selection uses only the
        ' bound table.
        cnDB.Close()

        ' If setting the index throws, the combo is left with no selection (-1).
        Try

            If blnRecordFound Then
                ctlToPop.SelectedIndex = 1
            Else
                ctlToPop.SelectedIndex = 0
            End If

        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub
#End Region

#Region "#### Populate UoM Group combo ####"
    Public Shared Sub PopulateUoMGroupCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox)

        ' Same pattern as PopulateUoMCombo, for groups with STATUS 'S'.
        Dim cnDB As New SqlConnection
        Dim strSQLSelect As String
        ' True only when a single group row follows the placeholder, which lets that group be
        ' preselected.
        Dim blnRecordFound As Boolean = False

        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()

        strSQLSelect = "SELECT 2,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " GROUP_CODE AS CODE,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " DESCRIPTION"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " FROM DSDBA.UOM_GROUPS"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " WHERE STATUS = 'S'"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " UNION"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " SELECT 1,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " 'XXXX' AS CODE,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " '<Select Type>' AS DESCRIPTION"
        strSQLSelect &= vbCrLf
        ' The placeholder sorts first, then groups follow by description.
        strSQLSelect &= " ORDER BY 1, 3"
        strSQLSelect &= vbCrLf

        Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
        Dim dadPrimaryKeys As New SqlDataAdapter
        Dim dsPrimaryKeys As New DataSet("dsLookup")

        dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
        dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

        ' Exactly two rows means one group plus the placeholder. In that case the group is
        ' selected automatically.
        If dsPrimaryKeys.Tables(0).Rows.Count = 2 Then
            blnRecordFound = True
        End If

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dsPrimaryKeys.Tables(0)
        ctlToPop.ValueMember = "CODE"        'the column that contains the actual code number
        ctlToPop.DisplayMember = "DESCRIPTION"  'the column that contains what you will see in the list - description
        dadPrimaryKeys = Nothing
        dsPrimaryKeys = Nothing

        cnDB.Close()

        ' If setting the index fails, the combo falls back to no selection.
        Try

            If blnRecordFound Then
                ctlToPop.SelectedIndex = 1
            Else
                ctlToPop.SelectedIndex = 0
            End If

        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub
#End Region

#Region "#### Populate Item Prefix combo ####"
    Public Shared Sub PopulateItemPrefixCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox, ByVal strModule As String, ByVal blnActiveOnly As Boolean)

        Dim cnDB As New SqlConnection
        Dim strSQLSelect As String
        Dim blnRecordFound As Boolean = False

        ' The binding is cleared before the query runs. Because the outer Catch swallows errors, a
        ' failure leaves the combo unbound and empty.
        ctlToPop.DataSource = Nothing
        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()

        Try

            ' The placeholder SELECT comes first here. A UNION takes its column names from the
            ' first SELECT, so the unaliased third column of the prefix rows is still named
            ' DESCRIPTION.
            strSQLSelect = "SELECT 1,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " 'XXXX' AS CODE,"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " '<Select Prefix>' AS DESCRIPTION"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " UNION" & vbCrLf


            ' "", "*" and "All" all mean every module. DISTINCT then merges a prefix that is
            ' listed under several modules, but only when its description is identical in each.
            Select Case strModule
                Case "", "*", "All"
                    strSQLSelect &= " SELECT DISTINCT 2,"
                Case Else
                    strSQLSelect &= " SELECT 2,"

            End Select


            strSQLSelect &= vbCrLf
            strSQLSelect &= " ITEM_PREFIX AS CODE,"
            strSQLSelect &= vbCrLf
            ' Builds display text such as "AB: Widgets" from the prefix and its description.
            strSQLSelect &= " ITEM_PREFIX + ': ' + PREFIX_DESCRIPTION"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " FROM DSDBA.ITEM_PREFIXES"
            strSQLSelect &= vbCrLf
            strSQLSelect &= " WHERE COMPANY = @CompanyCode"
            strSQLSelect &= vbCrLf

            ' A module filter is added only for a specific module name. @Module is bound either
            ' way.
            Select Case strModule
                Case "", "*", "All"
                Case Else
                    strSQLSelect &= " AND MODULE = @Module" & vbCrLf

            End Select

            ' When blnActiveOnly is set, only prefixes with STATUS 'A' are listed.
            If blnActiveOnly Then
                strSQLSelect &= " AND STATUS = 'A'" & vbCrLf
            End If
            strSQLSelect &= " ORDER BY 1, 3"

            Dim cmdPrimaryKeys As New SqlCommand(strSQLSelect, cnDB)
            cmdPrimaryKeys.Parameters.AddWithValue("@CompanyCode", If(dl.CompanyCode, ""))
            cmdPrimaryKeys.Parameters.AddWithValue("@Module", If(strModule, ""))
            Dim dadPrimaryKeys As New SqlDataAdapter
            Dim dsPrimaryKeys As New DataSet("dsLookup")

            dadPrimaryKeys.SelectCommand = cmdPrimaryKeys
            dadPrimaryKeys.Fill(dsPrimaryKeys, "Lookup")

            ' A single prefix plus the placeholder gives two rows, and that prefix is then
            ' preselected.
            If dsPrimaryKeys.Tables(0).Rows.Count = 2 Then
                blnRecordFound = True
            End If

            ctlToPop.DataSource = dsPrimaryKeys.Tables(0)
            ctlToPop.ValueMember = "CODE"        'the column that contains the actual code number
            ctlToPop.DisplayMember = "DESCRIPTION"  'the column that contains what you will see in the list - description
            dadPrimaryKeys = Nothing
            dsPrimaryKeys = Nothing

            ' The inner Try covers only the selection, so a failure there falls back to -1 and
            ' keeps the binding.
            Try

                If blnRecordFound Then
                    ctlToPop.SelectedIndex = 1
                Else
                    ctlToPop.SelectedIndex = 0
                End If

            Catch ex As Exception
                ctlToPop.SelectedIndex = -1
            End Try

        Catch ex As Exception

        End Try

        ' Reached after any swallowed error, because opening the connection is the only step
        ' outside the Try.
        cnDB.Close()

    End Sub
#End Region

#Region "#### Create UoM Info dataset ####"
    Public Shared Function GetUoMGroupInfoDatatable(ByVal dl As clsDatabaseLogon) As DataTable

        ' Becomes the table only when rows exist. The placeholder row is always unioned in, so
        ' every successful fill returns the table.
        Dim dtInfo As DataTable = Nothing
        Dim cnDB As New SqlConnection

        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()

        Dim strSQLSelect As String
        ' This query has no Try, so any database error reaches the caller.
        strSQLSelect = "SELECT 2,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " UG.GROUP_CODE AS CODE,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " UG.DESCRIPTION "
        strSQLSelect &= vbCrLf
        ' Builds text such as "Weight (kg)" from the group description and the symbol of its base
        ' unit.
        strSQLSelect &= " + ' (' "
        strSQLSelect &= vbCrLf
        strSQLSelect &= " + U.SYMBOL"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " + ')' AS DESCRIPTION"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " FROM DSDBA.UOM_GROUPS UG"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " INNER JOIN DSDBA.UNITS_OF_MEASURE U"
        strSQLSelect &= vbCrLf
        ' The inner join drops any group whose base unit is missing. The STATUS filter that
        ' follows applies to the base unit, not to the group.
        strSQLSelect &= " ON U.UOM_CODE = UG.BASE_UNIT"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " WHERE U.STATUS = 'S'"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " UNION"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " SELECT 1,"
        strSQLSelect &= vbCrLf
        strSQLSelect &= " 'XXXX',"
        strSQLSelect &= vbCrLf
        ' The placeholder has no aliases. It takes its column names CODE and DESCRIPTION from the
        ' first SELECT of the UNION.
        strSQLSelect &= " '<Select Hierarchy>'"
        strSQLSelect &= vbCrLf
        ' Sorts by column 1 so the placeholder comes first, then by group code.
        strSQLSelect &= " ORDER BY 1, 2"

        Dim cmdInfo As New SqlCommand(strSQLSelect, cnDB)
        Dim dadInfo As New SqlDataAdapter
        Dim dsInfo As New DataSet("dsLookup")

        dadInfo.SelectCommand = cmdInfo
        dadInfo.Fill(dsInfo, "Lookup")

        ' Returns the filled table as it is, so callers receive the placeholder row together with
        ' the groups.
        If dsInfo.Tables(0).Rows.Count > 0 Then dtInfo = dsInfo.Tables(0)
        dadInfo = Nothing
        dsInfo = Nothing

        cnDB.Close()

        Return dtInfo

    End Function
#End Region

End Class
