Imports System.Data.SqlClient

Partial Public Class clsTaltavelPopulate

    ''' <summary>
    ''' Lists purchase orders (DOCUMENT_TYPE 'PO') of the logon's company that have finishing rows.
    ''' Each gets one ListView row with document number, account title, document date, delivery date
    ''' and status description as sub-items. Returns the number of rows listed, which equals the
    ''' item count because the list is cleared before filling.
    ''' </summary>
    Public Shared Function PopulateFinishingOrderList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlLV As System.Windows.Forms.ListView, ByVal blnUnDelOnly As Boolean) As Integer

        Dim res As Integer = 0

        Dim oConnection As New SqlConnection

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        ' DISTINCT is needed because the join to D_DOCUMENT_ITEM_FINISHING yields one row per
        ' finishing row; an order with three finishing rows would otherwise be listed three times.
        Dim strSQLQuery As String = "SELECT DISTINCT D.DOCUMENT_NO," & vbCrLf
        strSQLQuery += " DA.TITLE," & vbCrLf
        strSQLQuery += " D.DOCUMENT_DATE," & vbCrLf
        strSQLQuery += " D.DELIVERY_DATE," & vbCrLf
        strSQLQuery += " S.DESCRIPTION" & vbCrLf

        strSQLQuery += " FROM DSDBA.DOCUMENTS D" & vbCrLf

        ' These are inner joins, so an order is left out when its ledger/account pair has no
        ' M_ACCOUNT row or its status has no DOC_STATUS row.
        strSQLQuery += " INNER JOIN SQSDBA.M_ACCOUNT DA" & vbCrLf
        strSQLQuery += " ON D.LEDGER = DA.LEDGER" & vbCrLf
        strSQLQuery += " AND D.ACCOUNT = DA.ACCOUNT" & vbCrLf

        strSQLQuery += " INNER JOIN DSDBA.DOC_STATUS S" & vbCrLf
        strSQLQuery += " ON D.STATUS = S.STATUS" & vbCrLf

        strSQLQuery += " INNER JOIN PCSDBA.D_DOCUMENT_ITEM_FINISHING DIF" & vbCrLf
        strSQLQuery += " ON D.DOCUMENT_NO = DIF.DOCUMENT_NO " & vbCrLf

        strSQLQuery += " WHERE D.COMPANY = @Company" & vbCrLf
        strSQLQuery += " AND D.DOCUMENT_TYPE = 'PO'" & vbCrLf
        ' ISNULL maps a missing status to 'B' so such orders are kept; a bare NULL NOT IN (...)
        ' evaluates to unknown and would drop the row.
        strSQLQuery += " AND ISNULL(D.STATUS,'B') not in ('ZZ','D')" & vbCrLf

        strSQLQuery += " ORDER BY D.DOCUMENT_NO DESC"

        Dim iRowsFound As Integer
        Dim dr As DataRow

        Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
        cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))

        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet("dsLookup")

        da.SelectCommand = cmdFind

        da.Fill(ds, "Lookup")

        ctlLV.Items.Clear()

        iRowsFound = ds.Tables(0).Rows.Count

        res = iRowsFound

        ' Items was cleared above, so the item added in each pass sits at position iIndex, which
        ' the sub-item lines rely on. Sub-items follow the SELECT column order.
        For iIndex As Integer = 0 To iRowsFound - 1

            dr = ds.Tables(0).Rows(iIndex)

            ctlLV.Items.Add(dr(0))
            ctlLV.Items(iIndex).SubItems.Add(dr(1))
            ctlLV.Items(iIndex).SubItems.Add(dr(2))
            ctlLV.Items(iIndex).SubItems.Add(dr(3))
            ctlLV.Items(iIndex).SubItems.Add(dr(4))

        Next

        da = Nothing
        ds = Nothing

        oConnection.Close()

        Return res

    End Function

    ''' <summary>
    ''' Binds the combo to the company's active generic item types, with the type as both value and
    ''' display text, sorted by type and with no selection.
    ''' </summary>
    Public Shared Sub PopulateGenericItemsCombo(ByVal strConnectString As String, ByVal strCompany As String, ByVal ctlToPop As System.Windows.Forms.ComboBox)

        Dim oConnection As New SqlConnection
        Dim oCmd As SqlCommand
        Dim strSQLQuery As String = ""

        oConnection.ConnectionString = strConnectString
        ' The connection is opened outside the Try, so a failure to connect reaches the caller,
        ' while query and binding errors do not.
        oConnection.Open()

        ' Any exception in the query or binding is swallowed, which can leave the combo unbound or
        ' only partly set up. The connection is still closed below.
        Try

            strSQLQuery = "SELECT ITEM_TYPE AS CODE," & vbCrLf
            strSQLQuery += " ITEM_TYPE AS DESCRIPTION" & vbCrLf

            strSQLQuery += " FROM DSDBA.GENERIC_ITEMS" & vbCrLf
            strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf
            strSQLQuery += " AND STATUS = 'A'" & vbCrLf
            strSQLQuery += " ORDER BY ITEM_TYPE"

            oCmd = New SqlCommand(strSQLQuery, oConnection)
            oCmd.Parameters.AddWithValue("@Company", If(strCompany, ""))

            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet("dsLookup")

            da.SelectCommand = oCmd

            da.Fill(ds, "Lookup")

            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = ds.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ctlToPop.SelectedIndex = -1

            da = Nothing
            ds = Nothing

        Catch ex As Exception

        End Try

        oConnection.Close()

    End Sub

    ''' <summary>
    ''' Follows the same pattern as PopulateGenericItemsCombo, for the company's active values of
    ''' one element type, ordered by DISPLAY_SEQ rather than by value.
    ''' </summary>
    Public Shared Sub PopulateElementCombo(ByVal strConnectString As String, ByVal strCompany As String, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal intElementNo As Integer)

        Dim oConnection As New SqlConnection
        Dim oCmd As SqlCommand
        Dim strSQLQuery As String = ""

        oConnection.ConnectionString = strConnectString
        oConnection.Open()

        Try

            strSQLQuery = "SELECT ELEMENT_VALUE AS CODE," & vbCrLf
            strSQLQuery += " ELEMENT_VALUE AS DESCRIPTION" & vbCrLf

            strSQLQuery += " FROM DSDBA.ELEMENT_VALUES" & vbCrLf
            strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf
            strSQLQuery += " AND STATUS = 'A'" & vbCrLf
            ' The element number goes into the SQL text as its integer digits, so 3 gives "AND
            ' ELEMENT_TYPE = 3".
            strSQLQuery += " AND ELEMENT_TYPE = " & intElementNo.ToString & vbCrLf
            strSQLQuery += " ORDER BY DISPLAY_SEQ"

            oCmd = New SqlCommand(strSQLQuery, oConnection)
            oCmd.Parameters.AddWithValue("@Company", If(strCompany, ""))

            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet("dsLookup")

            da.SelectCommand = oCmd

            da.Fill(ds, "Lookup")

            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = ds.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ctlToPop.SelectedIndex = -1

            da = Nothing
            ds = Nothing

        Catch ex As Exception

        End Try

        oConnection.Close()

    End Sub


    ''' <summary>
    ''' Lists the company's requirements with the given status, one ListView row per requirement ID,
    ''' and returns the number of rows listed. Results can be limited to a document-date range and
    ''' an extra caller clause.
    ''' </summary>
    Public Shared Function PopulateRequirementList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlLV As System.Windows.Forms.ListView, ByVal strLedger As String, ByVal strStatus As String, ByVal dtFromDate As DateTime, ByVal dtToDate As DateTime, Optional ByVal strAndClause As String = "") As Integer

        Dim res As Integer = 0

        Dim oConnection As New SqlConnection

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        Dim strSQLQuery As String = "SELECT R.REQUIREMENT_ID," & vbCrLf
        strSQLQuery += " ISNULL(R.REFERENCE_2,'<none>')," & vbCrLf
        strSQLQuery += " ISNULL(R.ITEM_REFERENCE,'<none>')," & vbCrLf
        strSQLQuery += " R.ITEM_ID," & vbCrLf
        strSQLQuery += " (SELECT PACKAGE_NAME" & vbCrLf
        strSQLQuery += " FROM PCSDBA.M_CORPORATE_PACKAGES" & vbCrLf
        strSQLQuery += " WHERE PACKAGE_ID = R.REQUIREMENT_INT_1)" & vbCrLf
        strSQLQuery += " FROM PCSDBA.D_REQUIREMENTS R" & vbCrLf

        ' The LEFT JOIN keeps requirements that have no matching account.
        strSQLQuery += " LEFT JOIN SQSDBA.M_ACCOUNT DA" & vbCrLf
        strSQLQuery += " ON R.LEDGER = DA.LEDGER" & vbCrLf
        strSQLQuery += " AND R.ACCOUNT = DA.ACCOUNT" & vbCrLf

        strSQLQuery += " WHERE R.COMPANY = @Company" & vbCrLf
        strSQLQuery += " AND R.STATUS = @Status" & vbCrLf
        ' Comparing a DateTime with Nothing tests for DateTime.MinValue, so passing the default
        ' date leaves that bound out. A set lower bound starts at "00:00AM" of the from-date, and
        ' a set upper bound ends at "11:59PM" of the to-date.
        If dtFromDate <> Nothing Then
            strSQLQuery += " AND R.DOCUMENT_DATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtFromDate) & " 00:00AM'" & vbCrLf
        End If
        If dtToDate <> Nothing Then
            strSQLQuery += " AND R.DOCUMENT_DATE <= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtToDate) & " 11:59PM'" & vbCrLf
        End If
        ' strAndClause is appended verbatim after the date conditions and before ORDER BY, so it
        ' must begin with a connective such as " AND ".
        If strAndClause <> "" Then
            strSQLQuery += strAndClause & vbCrLf
        End If
        strSQLQuery += " ORDER BY R.REQUIREMENT_ID"

        Dim iRowsFound, iIndex, iFound As Integer
        Dim dr As DataRow

        Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
        cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdFind.Parameters.AddWithValue("@Status", If(strStatus, ""))

        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet("dsLookup")

        da.SelectCommand = cmdFind

        da.Fill(ds, "Lookup")

        iFound = -1

        iRowsFound = ds.Tables(0).Rows.Count
        ctlLV.Items.Clear()

        For iIndex = 0 To iRowsFound - 1

            dr = ds.Tables(0).Rows(iIndex)

            ctlLV.Items.Add(dr(0))
            ctlLV.Items(iIndex).SubItems.Add(dr(1))
            ctlLV.Items(iIndex).SubItems.Add(dr(2))
            ctlLV.Items(iIndex).SubItems.Add(dr(3))
            ' Column 4, the package name, is NULL-checked here; columns 1 and 2 were already
            ' replaced in SQL by ISNULL.
            If dr.IsNull(4) Then
                ctlLV.Items(iIndex).SubItems.Add("<none>")
            Else
                ctlLV.Items(iIndex).SubItems.Add(dr(4))
            End If

        Next

        iFound += 1
        res = iRowsFound

        da = Nothing
        ds = Nothing

        oConnection.Close()

        Return res

    End Function

    ''' <summary>
    ''' Binds the list box to the child locations of strLoc for the logon's company, with
    ''' STOCK_LOCATION as value and DESCRIPTION as text. ORDER BY 2 sorts by description, and
    ''' blnActiveOnly adds the STATUS = 'A' filter.
    ''' </summary>
    Public Shared Sub PopulateSubLocationsList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ListBox, ByVal strLoc As String, Optional ByVal blnActiveOnly As Boolean = False)

        Dim oConnection As New SqlConnection

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        Dim strSQLQuery As String = "SELECT STOCK_LOCATION AS CODE," & vbCrLf
        strSQLQuery += " DESCRIPTION" & vbCrLf

        strSQLQuery += " FROM DSDBA.STOCK_LOCATIONS" & vbCrLf
        strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf
        strSQLQuery += " AND PARENT_LOCATION = @Loc" & vbCrLf
        If blnActiveOnly = True Then
            strSQLQuery += " AND STATUS = 'A'" & vbCrLf
        End If
        strSQLQuery += " ORDER BY 2" & vbCrLf

        Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
        cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdFind.Parameters.AddWithValue("@Loc", If(strLoc, ""))

        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet("dsLookup")

        da.SelectCommand = cmdFind

        da.Fill(ds, "Lookup")

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = ds.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"
        ' ClearSelected leaves no item selected after binding.
        ctlToPop.ClearSelected()

        da = Nothing
        ds = Nothing

        oConnection.Close()

    End Sub

    ''' <summary>
    ''' Fills the list box with "class : description" items for the company's ABC classes, with a
    ''' '&lt;NONE&gt;' entry ahead of them.
    ''' </summary>
    Public Shared Sub PopulateClassesList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ListBox)

        Dim iRowsFound As Integer
        Dim dr As DataRow

        Dim oConnection As New SqlConnection

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        ' The constant first column sets the order: 1 for the placeholder and 2 for the classes.
        ' So '<NONE>' comes first, followed by the classes sorted by ABC_CLASS.
        Dim strSQLQuery As String = "SELECT 2," & vbCrLf
        strSQLQuery += " ABC_CLASS," & vbCrLf
        strSQLQuery += " ABC_DESCRIPTION" & vbCrLf

        strSQLQuery += " FROM DSDBA.STOCKTAKE_FREQ" & vbCrLf
        strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf

        strSQLQuery += " UNION SELECT 1," & vbCrLf
        strSQLQuery += " ''," & vbCrLf
        strSQLQuery += " '<NONE>'"

        strSQLQuery += " ORDER BY 1, 2" & vbCrLf

        Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
        cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))

        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet("dsLookup")

        da.SelectCommand = cmdFind

        da.Fill(ds, "Lookup")

        ctlToPop.Items.Clear()

        iRowsFound = ds.Tables(0).Rows.Count

        For iIndex As Integer = 0 To iRowsFound - 1

            dr = ds.Tables(0).Rows(iIndex)

            ' The placeholder row (sorter 1) shows its description alone. Class rows show code and
            ' description joined by " : ", so class A with description D appears as "A : D".
            If dr(0) = 1 Then
                ctlToPop.Items.Add(dr(2))
            Else
                ctlToPop.Items.Add(dr(1) & " : " & dr(2))
            End If

        Next

        da = Nothing
        ds = Nothing

        oConnection.Close()

    End Sub

    ''' <summary>
    ''' Binds the combo to the company's ABC classes with CODE as value. A '&lt;Select Class&gt;'
    ''' row of code 'XXXX' comes first, then an optional '&lt;All Classes&gt;' row of code 'ALL',
    ''' and an optional '&lt;NONE&gt;' row of code '' comes after the classes.
    ''' </summary>
    Public Shared Sub PopulateClassesCombo(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnIncNone As Boolean, ByVal blnIncAll As Boolean)

        Dim oConnection As New SqlConnection
        Dim strSQLQuery As String
        Dim iSelect As Short = 0
        Dim blnSelect As Boolean = False

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        ' Sorter values fix the order: 1 select, 2 all, 3 classes, 4 none. So '<NONE>' sorts last
        ' here, unlike in PopulateClassesList.
        strSQLQuery = "SELECT 3," & vbCrLf
        strSQLQuery += " ABC_CLASS AS CODE," & vbCrLf
        strSQLQuery += " ABC_DESCRIPTION AS DESCRIPTION" & vbCrLf

        strSQLQuery += " FROM DSDBA.STOCKTAKE_FREQ" & vbCrLf
        strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf
        If blnIncNone Then
            strSQLQuery += " UNION" & vbCrLf
            strSQLQuery += " SELECT 4," & vbCrLf
            strSQLQuery += " '' AS CODE," & vbCrLf
            strSQLQuery += " '<NONE>' AS DESCRIPTION"
        End If

        If blnIncAll Then
            strSQLQuery += " UNION" & vbCrLf
            strSQLQuery += " SELECT 2," & vbCrLf
            strSQLQuery += " 'ALL' AS CODE," & vbCrLf
            strSQLQuery += " '<All Classes>' AS DESCRIPTION" & vbCrLf
            ' iSelect counts the placeholder rows ahead of the classes: 1, or 2 with '<All
            ' Classes>'. It is therefore the index of the first row after them.
            iSelect += 1
        End If

        strSQLQuery += " UNION" & vbCrLf
        strSQLQuery += " SELECT 1," & vbCrLf
        strSQLQuery += " 'XXXX' AS CODE," & vbCrLf
        strSQLQuery += " '<Select Class>' AS DESCRIPTION" & vbCrLf
        iSelect += 1

        strSQLQuery += " ORDER BY 1, 2"

        Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
        cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))

        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet("dsLookup")

        da.SelectCommand = cmdFind

        da.Fill(ds, "Lookup")

        ' A row count of iSelect + 1 means exactly one row past the placeholders. Example: with
        ' blnIncAll set, blnIncNone clear and one class, the rows are select, all and class; the
        ' count 3 equals 2 + 1, so index 2, the class, is selected. With blnIncNone set and no
        ' classes, that single row is '<NONE>'. Any other count selects index 0, '<Select Class>'.
        If ds.Tables(0).Rows.Count = iSelect + 1 Then
            blnSelect = True
        End If

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = ds.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        da = Nothing
        ds = Nothing

        oConnection.Close()

        ' The index is set only after binding; if setting it throws, the combo is left with no
        ' selection.
        Try
            If blnSelect Then
                ctlToPop.SelectedIndex = iSelect
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try
    End Sub

    ''' <summary>
    ''' Fills the list box with "label : title" items for the company's prototypes of template type
    ''' strType, for one document type or several when blnMultipleTypes is set. There is no ORDER
    ''' BY, so item order is whatever the server returns.
    ''' </summary>
    Public Shared Sub PopulateTemplatesList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ListBox, ByVal strDocType As String, ByVal strType As String, Optional ByVal blnMultipleTypes As Boolean = False)

        Dim iRowsFound As Integer
        Dim dr As DataRow

        Dim oConnection As New SqlConnection

        Dim strSQLQuery As String = "SELECT DOCUMENT_LABEL," & vbCrLf
        strSQLQuery += " DOCUMENT_TITLE" & vbCrLf

        strSQLQuery += " FROM DSDBA.PROTOTYPES" & vbCrLf
        strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf
        strSQLQuery += " AND TEMPLATE_PROTOTYPE = @Type" & vbCrLf
        If blnMultipleTypes = True Then
            ' In multiple-type mode strDocType is placed into the SQL text as is, so it must be a
            ' parenthesised list such as ('A','B'); @DocType is then not added.
            strSQLQuery += " AND DOCUMENT_TYPE IN " & strDocType & vbCrLf
        Else
            strSQLQuery += " AND DOCUMENT_TYPE = @DocType" & vbCrLf
        End If

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
        cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdFind.Parameters.AddWithValue("@Type", If(strType, ""))
        If blnMultipleTypes = False Then
            cmdFind.Parameters.AddWithValue("@DocType", If(strDocType, ""))
        End If

        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet("dsLookup")

        da.SelectCommand = cmdFind

        da.Fill(ds, "Lookup")

        ctlToPop.Items.Clear()

        iRowsFound = ds.Tables(0).Rows.Count

        For iIndex As Integer = 0 To iRowsFound - 1

            dr = ds.Tables(0).Rows(iIndex)

            ctlToPop.Items.Add(dr(0) & " : " & dr(1))

        Next

        da = Nothing
        ds = Nothing

        oConnection.Close()

    End Sub

    ''' <summary>
    ''' Fills the list box with "id : description" items for the company's home addresses
    ''' (ADDRESS_TYPE 'H') of sub type strDI, plus an 'XXXX : UNSPECIFIED ADDRESS' entry. The text
    ''' before " : " is the address ID or 'XXXX'.
    ''' </summary>
    Public Shared Sub PopulateHomeAddressList(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ListBox, ByVal strDI As String)

        Dim iRowsFound As Integer
        Dim dr As DataRow

        Dim oConnection As New SqlConnection

        Dim strSQLQuery As String = "SELECT 'XXXX'," & vbCrLf
        strSQLQuery += " 'UNSPECIFIED ADDRESS'" & vbCrLf

        strSQLQuery += " UNION" & vbCrLf
        ' The ID is cast to VARCHAR so both halves of the UNION share a text column with 'XXXX'.
        ' With no ORDER BY, the query does not fix the placeholder's position.
        strSQLQuery += " SELECT CAST(ADDRESS_ID AS VARCHAR)," & vbCrLf
        strSQLQuery += " DESCRIPTION" & vbCrLf

        strSQLQuery += " FROM DSDBA.ADDRESSES" & vbCrLf
        strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf
        strSQLQuery += " AND ADDRESS_TYPE = 'H'" & vbCrLf
        strSQLQuery += " AND SUB_TYPE = @DI" & vbCrLf

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
        cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmdFind.Parameters.AddWithValue("@DI", If(strDI, ""))

        Dim da As SqlDataAdapter = New SqlDataAdapter
        Dim ds As DataSet = New DataSet("dsLookup")

        da.SelectCommand = cmdFind

        da.Fill(ds, "Lookup")

        ctlToPop.Items.Clear()

        iRowsFound = ds.Tables(0).Rows.Count

        For iIndex As Integer = 0 To iRowsFound - 1

            dr = ds.Tables(0).Rows(iIndex)

            ctlToPop.Items.Add(dr(0) & " : " & dr(1))

        Next

        da = Nothing
        ds = Nothing

        oConnection.Close()

    End Sub

    ''' <summary>
    ''' Fills the combo with four fixed items, '&lt;Select Kitchen&gt;' first, without a database
    ''' call.
    ''' </summary>
    Public Shared Sub PopulateKitchenCombo(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnSelect As Boolean, ByVal blnAll As Boolean)

        Dim iSelect As Short = 0
        Dim blnUseSelect As Boolean = False

        ctlToPop.Items.Clear()
        ctlToPop.Items.Add("<Select Kitchen>")
        ctlToPop.Items.Add("Bistro")
        ctlToPop.Items.Add("Banqueting")
        ctlToPop.Items.Add("Pastry")

        ' blnUseSelect is False as declared, so index 0, the placeholder, is selected; if that
        ' throws, the catch leaves no selection.
        Try
            If blnUseSelect Then
                ctlToPop.SelectedIndex = iSelect
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Binds the combo to every row of PRW_TASKS, with TASK_ID as value and "id : name" as text,
    ''' after a '&lt;Select Task&gt;' row of code 0, and selects that row.
    ''' </summary>
    Public Shared Sub PopulateTaskCombo(ByVal dl As FenbeNix.Common.clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox)

        Dim oConnection As New SqlConnection

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        Dim strSQLQuery As String = "SELECT 2, TASK_ID AS CODE," & vbCrLf
        strSQLQuery += " CAST(TASK_ID AS VARCHAR) + ' : ' + TASK_NAME AS DESCRIPTION" & vbCrLf

        strSQLQuery += " FROM DSDBA.PRW_TASKS" & vbCrLf

        strSQLQuery += " UNION" & vbCrLf
        strSQLQuery += " SELECT 1, 0 AS CODE," & vbCrLf
        strSQLQuery += " '<Select Task>' AS DESCRIPTION" & vbCrLf

        ' Rows sort by sorter and then by description text, so IDs compare as strings: "10 : ..."
        ' comes before "2 : ...".
        strSQLQuery += " ORDER BY 1, 3"

        ' Query and binding failures are swallowed; the connection opened above is closed
        ' afterwards either way.
        Try

            Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)

            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet("dsLookup")

            da.SelectCommand = cmdFind

            da.Fill(ds, "Lookup")

            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = ds.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"

            da = Nothing
            ds = Nothing

            Try
                ctlToPop.SelectedIndex = 0
            Catch ex As Exception
                ctlToPop.SelectedIndex = -1
            End Try
        Catch ex As Exception

        End Try

        oConnection.Close()

    End Sub

    ''' <summary>
    ''' Binds the combo to the company's purchase orders for strAccount, after a '&lt;Select
    ''' Order&gt;' row of number 'XXXX', and returns the number of rows bound. Orders with status ZZ
    ''' or D are excluded; a NULL status counts as 'B' and is kept.
    ''' </summary>
    Public Shared Function PopulateOutstandingOrdersCombo(ByVal dl As FenbeNix.Common.clsDatabaseLogon _
                                                        , ByVal ctlCbo As System.Windows.Forms.ComboBox _
                                                        , ByVal strAccount As String _
                                                        ) As Integer

        Dim res As Integer = 0

        Dim oConnection As New SqlConnection

        oConnection.ConnectionString = dl.ConnectString
        oConnection.Open()

        Dim strSQLQuery As String = "SELECT 0, 'XXXX' AS DOCUMENT_NO," & vbCrLf
        strSQLQuery += " '<Select Order>' AS DESCRIPTION" & vbCrLf

        strSQLQuery += " UNION" & vbCrLf
        strSQLQuery += " SELECT 1, DOCUMENT_NO," & vbCrLf
        ' CONVERT style 103 formats the date as dd/mm/yyyy, so each item reads "number
        ' (dd/mm/yyyy)".
        strSQLQuery += " DOCUMENT_NO + ' (' + CONVERT(VARCHAR(10), DOCUMENT_DATE, 103) + ')'  AS DESCRIPTION" & vbCrLf

        strSQLQuery += " FROM DSDBA.DOCUMENTS" & vbCrLf
        strSQLQuery += " WHERE COMPANY = @Company" & vbCrLf
        strSQLQuery += " AND DOCUMENT_TYPE = 'PO'" & vbCrLf
        strSQLQuery += " AND ISNULL(STATUS,'B') not in ('ZZ','D')" & vbCrLf
        strSQLQuery += " AND ACCOUNT = @Account" & vbCrLf

        ' Sorter 0 keeps the placeholder first; the orders follow by document number, highest
        ' first.
        strSQLQuery += " ORDER BY 1, 2 DESC"

        Try

            Dim cmdFind As SqlCommand = New SqlCommand(strSQLQuery, oConnection)
            cmdFind.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmdFind.Parameters.AddWithValue("@Account", If(strAccount, ""))

            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet("dsLookup")

            da.SelectCommand = cmdFind

            da.Fill(ds, "Lookup")

            ctlCbo.DataSource = Nothing
            ' A successful fill always includes the placeholder row, so the result is at least 1,
            ' and 1 means the account has no orders. 0 is returned only when the query throws; the
            ' catch swallows the error and the combo stays unbound because DataSource was cleared
            ' first.
            res = ds.Tables(0).Rows.Count
            If res > 0 Then
                ctlCbo.DataSource = ds.Tables(0)
                ctlCbo.ValueMember = "DOCUMENT_NO"
                ctlCbo.DisplayMember = "DESCRIPTION"
            End If

            da = Nothing
            ds = Nothing

        Catch ex As Exception
        End Try

        oConnection.Close()

        Return res

    End Function

End Class
