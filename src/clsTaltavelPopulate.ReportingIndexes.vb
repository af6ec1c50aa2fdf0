' Fills Windows Forms combo boxes with lookup lists read from SQL Server: reports, reporting
' indexes, index values and stock sublocations. Each query unions the real rows with one or more
' synthetic rows, such as '<Select Report>', that carry a low sort key in the first column. ORDER
' BY 1, 3 keeps those synthetic rows on top and sorts the rest by description. The Get...Datatable
' functions return the filled table, or Nothing when the fill throws, and the matching Populate...
' subs bind it with CODE as the value and DESCRIPTION as the text. GetReportingIndexTypesDatatable
' builds its rows in memory with no database call.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsTaltavelPopulate

    ''' <summary>
    ''' Binds the active reports of one section, or every active bespoke report, under a '&lt;Select
    ''' Report&gt;' row with code XXX. DAG is always excluded, and a shop user sees only RSDB. On
    ''' any error the combo is left with no selection and disabled.
    ''' </summary>
    Public Shared Sub PopulateReportsCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox, ByVal strSection As String,
                                           Optional ByVal blnAllBespoke As Boolean = False, Optional ByVal blnShopUser As Boolean = False)

        Dim oCn As New SqlConnection
        Dim strSQL As String
        Dim intNoItems As Short = 0
        Dim blnSingleItem As Boolean = True 'assume single

        Try

            oCn.ConnectionString = dl.ConnectString
            oCn.Open()

            strSQL = "SELECT 2 AS SORTER,"
            strSQL = strSQL & vbNewLine & " REPORT_CODE AS CODE,"
            strSQL = strSQL & vbNewLine & " REPORT_NAME AS DESCRIPTION"
            strSQL = strSQL & vbNewLine & " FROM PCSDBA.EXCEL_REPORTS"
            ' With blnAllBespoke the section filter is replaced, not combined, so strSection has
            ' no effect; @Section is still added below but the query never refers to it.
            If blnAllBespoke Then
                strSQL = strSQL & vbNewLine & " WHERE IS_BESPOKE = 1"
            Else
                strSQL = strSQL & vbNewLine & " WHERE REPORT_SECTION = @Section"
            End If
            strSQL = strSQL & vbNewLine & " AND STATUS = 'A'"
            If blnShopUser Then
                'Just bring back the Reporting Suite
                strSQL = strSQL & vbNewLine & " AND REPORT_CODE = 'RSDB'"
            End If
            strSQL = strSQL & vbNewLine & " AND REPORT_CODE <> 'DAG'"
            ' UNION (not UNION ALL) also drops duplicate rows; the placeholder's sort key of 1
            ' puts it above the real reports, which all carry 2.
            strSQL = strSQL & vbNewLine & " UNION"
            strSQL = strSQL & vbNewLine & " SELECT 1 AS SORTER,"
            strSQL = strSQL & vbNewLine & " 'XXX' AS CODE,"
            strSQL = strSQL & vbNewLine & " '<Select Report>' AS DESCRIPTION"
            ' intNoItems counts the synthetic rows, here only the placeholder.
            intNoItems += 1
            strSQL = strSQL & vbNewLine & " ORDER BY 1, 3"
            Dim oCmd As New SqlCommand(strSQL, oCn)
            oCmd.Parameters.AddWithValue("@Section", If(strSection, ""))
            Dim oDa As New SqlDataAdapter
            Dim oDs As New DataSet("dsLookup")
            oDa.SelectCommand = oCmd
            oDa.Fill(oDs)
            If oDs.Tables(0).Rows.Count = intNoItems + 1 Then
                blnSingleItem = True
            End If
            ctlToPop.DataSource = oDs.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ctlToPop.SelectedIndex = 0
            ' Enabled only when at least one real report came back: two matching reports give 3
            ' rows and an enabled combo, while no matches leave only the placeholder (1 row) and
            ' disable it.
            If oDs.Tables(0).Rows.Count > 1 Then
                ctlToPop.Enabled = True
            Else
                ctlToPop.Enabled = False
            End If
            oDa = Nothing
            oDs = Nothing
            oCn.Close()
        Catch ex As Exception
            oCn.Close()
            ctlToPop.SelectedIndex = -1
            ctlToPop.Enabled = False
        End Try

    End Sub

    ''' <summary>
    ''' Each Rows.Add copies the array's current values into a new row, so refilling oElem for the
    ''' second row leaves the first unchanged.
    ''' </summary>
    Public Shared Function GetReportingIndexTypesDatatable() As DataTable

        Dim oDT As New DataTable
        Dim oElem(1) As String

        oDT.Columns.Add("CODE")
        oDT.Columns.Add("DESCRIPTION")
        oElem(0) = "SANAL"
        oElem(1) = "Sales Analysis"
        oDT.Rows.Add(oElem)
        oElem(0) = "REGANAL"
        oElem(1) = "Regional Analysis"
        oDT.Rows.Add(oElem)
        Return oDT

    End Function

    ''' <summary>
    ''' Returns every reporting index under a '&lt;Select Index&gt;' row with code 0. The connection
    ''' opens before the Try, so a logon failure reaches the caller, while a failed fill is
    ''' swallowed and yields Nothing.
    ''' </summary>
    Public Shared Function GetReportingIndexesDatatable(ByVal dl As clsDatabaseLogon) As DataTable

        Dim oDT As DataTable = Nothing
        Dim oCn As New SqlConnection
        oCn.ConnectionString = dl.ConnectString
        oCn.Open()
        Dim strSQL As String
        Try
            ' The sort column has no name; ORDER BY 1, 3 refers to columns by position, so
            ' placeholder key 0 sorts ahead of index rows keyed 1.
            strSQL = "SELECT 0,"
            strSQL = strSQL & vbNewLine & " 0 AS CODE,"
            strSQL = strSQL & vbNewLine & " '<Select Index>' AS DESCRIPTION"
            strSQL = strSQL & vbNewLine & " UNION"
            strSQL = strSQL & vbNewLine & " SELECT 1,"
            strSQL = strSQL & vbNewLine & " REPORT_INDEX_ID AS CODE,"
            strSQL = strSQL & vbNewLine & " REPORT_INDEX_TITLE AS DESCRIPTION"
            strSQL = strSQL & vbNewLine & " FROM PCSDBA.M_REPORT_INDEXES"
            strSQL = strSQL & vbNewLine & " ORDER BY 1, 3"
            Dim oCmd As New SqlCommand(strSQL, oCn)
            Dim oDa As New SqlDataAdapter
            Dim oDs As New DataSet("dsLookup")
            oDa.SelectCommand = oCmd
            Dim intResult As Integer = oDa.Fill(oDs, "Lookup")
            oDT = oDs.Tables(0)
            oDa = Nothing
            oDs = Nothing
        Catch ex As Exception

        End Try
        oCn.Close()

        Return oDT

    End Function

    Public Shared Sub PopulateReportingIndexesCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox)

        ' Unbinding first clears the old list; if the lookup returns Nothing the combo keeps no
        ' data source.
        ctlToPop.DataSource = Nothing
        Dim oDT As DataTable = GetReportingIndexesDatatable(dl)
        If Not oDT Is Nothing Then
            ctlToPop.DataSource = oDT
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
        End If

    End Sub

    ''' <summary>
    ''' Selects index values by numeric ID, or, when intIndexID is 0 or less, by joining to the
    ''' index master where REPORT_INDEX_TYPE equals strIndexName. A '&lt;Select Code&gt;' row with
    ''' code XXXX always heads the list. A connection failure reaches the caller, and a fill failure
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function GetReportingIndexValueDatatable(ByVal dl As clsDatabaseLogon, Optional ByVal intIndexID As Integer = 0,
                                                           Optional ByVal strIndexName As String = "") As DataTable
        'intIndexID might not be known so we may have its name instead
        Dim oDT As DataTable = Nothing
        Dim oCn As New SqlConnection
        oCn.ConnectionString = dl.ConnectString
        oCn.Open()
        Dim strSQL As String
        Try
            strSQL = "SELECT 0,"
            strSQL = strSQL & vbNewLine & " 'XXXX' AS CODE,"
            strSQL = strSQL & vbNewLine & " '<Select Code>' AS DESCRIPTION"
            strSQL = strSQL & vbNewLine & " UNION"
            If intIndexID > 0 Then
                strSQL = strSQL & vbNewLine & " SELECT 1,"
                strSQL = strSQL & vbNewLine & " REPORT_INDEX_VALUE_CODE AS CODE,"
                strSQL = strSQL & vbNewLine & " REPORT_INDEX_VALUE_TITLE AS DESCRIPTION"
                strSQL = strSQL & vbNewLine & " FROM PCSDBA.D_REPORT_INDEX_VALUES"
                ' The ID is written straight into the SQL text; the trailing vbNewLine keeps it
                ' apart from the ORDER BY appended below, which brings no newline of its own.
                strSQL = strSQL & vbNewLine & " WHERE REPORT_INDEX_ID = " & intIndexID & vbNewLine
            Else
                strSQL = strSQL & vbNewLine & " SELECT 1, "
                strSQL = strSQL & vbNewLine & " IV.REPORT_INDEX_VALUE_CODE AS CODE,"
                strSQL = strSQL & vbNewLine & " IV.REPORT_INDEX_VALUE_TITLE AS DESCRIPTION"
                strSQL = strSQL & vbNewLine & " FROM PCSDBA.M_REPORT_INDEXES I"
                strSQL = strSQL & vbNewLine & " INNER JOIN PCSDBA.D_REPORT_INDEX_VALUES IV"
                strSQL = strSQL & vbNewLine & " ON IV.REPORT_INDEX_ID = I.REPORT_INDEX_ID"
                strSQL = strSQL & vbNewLine & " WHERE I.REPORT_INDEX_TYPE = @IndexType"
            End If
            ' No vbNewLine here; the leading space still separates ORDER BY from @IndexType in the
            ' name branch.
            strSQL = strSQL & " ORDER BY 1, 3"
            Dim oCmd As New SqlCommand(strSQL, oCn)
            ' Added in both branches, though only the name branch refers to @IndexType; a null
            ' name is sent as an empty string.
            oCmd.Parameters.AddWithValue("@IndexType", If(strIndexName, ""))
            Dim oDa As New SqlDataAdapter
            Dim oDs As New DataSet("dsLookup")
            oDa.SelectCommand = oCmd
            Dim intResult As Integer = oDa.Fill(oDs, "Lookup")
            oDT = oDs.Tables(0)
            oDa = Nothing
            oDs = Nothing
        Catch ex As Exception

        End Try
        oCn.Close()
        Return oDT

    End Function

    ''' <summary>
    ''' Pass either the index ID or its type name; the combo is unbound first and rebound only if a
    ''' table comes back.
    ''' </summary>
    Public Shared Sub PopulateReportingIndexValuesCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox,
                                                        Optional ByVal intIndexID As Integer = 0,
                                                        Optional ByVal strIndexName As String = "")

        ctlToPop.DataSource = Nothing
        Dim oDT As DataTable = GetReportingIndexValueDatatable(dl, intIndexID, strIndexName)
        If Not oDT Is Nothing Then
            ctlToPop.DataSource = oDT
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
        End If

    End Sub

    ''' <summary>
    ''' Lists the company's stock sublocations under one parent (strLoc) or under every group-item
    ''' location, optionally active only. '&lt;Select Sublocation&gt;' (key 1), '&lt;All
    ''' Sublocations&gt;' (key 2) and '&lt;None&gt;' (key 3) are added as requested, and the
    ''' starting selection depends on whether exactly one real sublocation came back.
    ''' </summary>
    Public Shared Sub xPopulateSubLocationsCombo2(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox,
                                                  ByVal blnAllCoMainLocs As Boolean,
                                                  ByVal strLoc As String,
                                                  ByVal blnAllowAllSubLocs As Boolean,
                                                  Optional ByVal blnAllowNone As Boolean = False,
                                                  Optional ByVal blnActiveOnly As Boolean = False)

        Dim oCn As New SqlConnection
        Dim strSQL As String
        Dim intNoItems As Short = 0
        Dim blnSingleItem As Boolean = False 'assume not

        oCn.ConnectionString = dl.ConnectString
        oCn.Open()

        strSQL = "SELECT 3,"
        strSQL = strSQL & vbNewLine & " STOCK_LOCATION AS CODE,"
        strSQL = strSQL & vbNewLine & " DESCRIPTION"
        strSQL = strSQL & vbNewLine & " FROM DSDBA.STOCK_LOCATIONS"
        strSQL = strSQL & vbNewLine & " WHERE COMPANY = @Company"
        If blnAllCoMainLocs Then
            strSQL = strSQL & vbNewLine & " AND PARENT_LOCATION IN"
            strSQL = strSQL & vbNewLine & " (SELECT STOCK_LOCATION"
            strSQL = strSQL & vbNewLine & " FROM DSDBA.STOCK_LOCATIONS"
            strSQL = strSQL & vbNewLine & " WHERE COMPANY = @Company"
            strSQL = strSQL & vbNewLine & " AND GROUP_ITEM = 'Y'"
            strSQL = strSQL & vbNewLine & " AND PARENT_LOCATION IS NOT NULL)"
        Else
            strSQL = strSQL & vbNewLine & " AND PARENT_LOCATION = @Loc"
        End If
        If blnActiveOnly Then
            strSQL = strSQL & vbNewLine & " AND STATUS = 'A'"
        End If
        strSQL = strSQL & vbNewLine & " UNION"
        strSQL = strSQL & vbNewLine & " SELECT 1,"
        strSQL = strSQL & vbNewLine & " 'XXXX',"
        strSQL = strSQL & vbNewLine & " '<Select Sublocation>'"
        ' intNoItems ends as the number of synthetic rows: 1, plus one each for blnAllowAllSubLocs
        ' and blnAllowNone.
        intNoItems += 1
        If blnAllowAllSubLocs Then
            strSQL = strSQL & vbNewLine & " UNION"
            strSQL = strSQL & vbNewLine & " SELECT 2,"
            strSQL = strSQL & vbNewLine & " 'ALL',"
            strSQL = strSQL & vbNewLine & " '<All Sublocations>'"
            intNoItems += 1
        End If
        If blnAllowNone Then
            strSQL = strSQL & vbNewLine & " UNION"
            strSQL = strSQL & vbNewLine & " SELECT 3,"
            strSQL = strSQL & vbNewLine & " 'NONE',"
            strSQL = strSQL & vbNewLine & " '<None>'"
            intNoItems += 1
        End If
        strSQL = strSQL & vbNewLine & " ORDER BY 1, 3"

        Dim oCmd As New SqlCommand(strSQL, oCn)
        ' One @Company parameter serves both places it appears; @Loc is added even when the
        ' group-item branch never refers to it.
        oCmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        oCmd.Parameters.AddWithValue("@Loc", If(strLoc, ""))
        Dim oDa As New SqlDataAdapter
        Dim oDs As New DataSet("dsLookup")
        oDa.SelectCommand = oCmd
        ' Finally closes the connection even when the fill fails; the exception still propagates,
        ' leaving the combo untouched.
        Try
            oDa.Fill(oDs, "Lookup")
        Finally
            oCn.Close()
        End Try
        ' With All allowed and None not, intNoItems is 2, so three rows mean exactly one real
        ' sublocation.
        If oDs.Tables(0).Rows.Count = intNoItems + 1 Then
            blnSingleItem = True
        End If
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = oDs.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"
        oDa = Nothing
        oDs = Nothing
        Try
            ' With one real sublocation and no None row, index intNoItems skips the synthetic
            ' rows: placeholder (0), All (1), location (2), so index 2 selects the location.
            ' Otherwise the placeholder at index 0 is selected.
            If blnSingleItem Then
                If blnAllowNone Then
                    ctlToPop.SelectedIndex = 0
                Else
                    ctlToPop.SelectedIndex = intNoItems
                End If
            Else 'multiple items
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ' If setting the index throws, the combo is left with nothing selected.
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

End Class
