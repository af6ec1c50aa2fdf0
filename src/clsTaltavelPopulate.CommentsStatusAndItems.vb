' Fills Windows Forms controls from SQL Server lookups and fixed lists: a comments grid, two
' approved-status combos, an item combo and a kit TreeView. Each Shared method works on its own
' and shares no state with the others. Each database method opens its own connection from
' dl.ConnectString, builds its SQL as text and fills a DataSet through a SqlDataAdapter. It then
' binds or copies the rows into the control and closes the connection. In most methods the query
' work sits inside a Try with an empty Catch, so a failure ends the fill quietly. The grid keeps
' whatever rows were added before the failure, and a combo keeps its earlier binding.
Imports System.Data.SqlTypes
Imports System.Data.SqlClient
Imports DbSqlServer = System.Data.SqlClient
Imports System.Deployment.Application
Imports System.Security.Cryptography
Imports System.Net.Mail
Imports System.Math
Imports System.Text.RegularExpressions
Imports CS = FenbeNix.Common.CommonSubroutines
Imports WEBGLOB = FenbeNix.Common.Utils
Imports FenbeNix.Net
Imports FenbeNix

Partial Public Class clsTaltavelPopulate

    ' purpose: populate a comments grid with comments held for a given document (either multi-comments held in T_DOC_COMM or old-style comment held within the document header

    Public Shared Sub PopulateCommentsGrid(ByVal dl As clsDatabaseLogon, ByVal dgvToPop As DataGridView, ByVal blnMultiCommentMode As Boolean, ByVal blnRequirementMode As Boolean, ByVal strCommentType As String, ByVal strDocumentLabel As String, ByVal intDocumentNo As Integer, ByVal intRequirementID As Integer, ByVal strDocumentNo As String)

        ' populates a comments grid
        Dim strSQL As String = ""

        ' The connection opens before the Try, so a failed Open reaches the caller; failures after
        ' that point are caught at the end of the method.
        Dim recCommon As New DbSqlServer.SqlConnection
        Dim sqlCommon As DbSqlServer.SqlCommand
        Dim adpCommon As DbSqlServer.SqlDataAdapter
        Dim dstCommon As DataSet
        Dim drwCommon As DataRow

        ' extra variables used
        Dim i As Int16
        Dim strCommentTypeRetrieved As String
        Dim strCommentTypeDescription As String = ""

        recCommon.ConnectionString = dl.ConnectString
        recCommon.Open()

        ' clear items out currently displayed first
        dgvToPop.Rows.Clear()

        Try

            ' Only one of three tables is read. Multi-comment mode wins over requirement mode when
            ' both flags are set, and the old-style header table is used when neither is set.
            strSQL = "SELECT *" & vbNewLine
            If blnMultiCommentMode = True Then
                strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_COMMENTS" & vbNewLine
                strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_LABEL = @DOCUMENT_LABEL" & vbNewLine
                ' The multi-comment branch takes the document number from intDocumentNo, converted
                ' to text, while the old-style branch at 59 matches the strDocumentNo parameter
                ' instead.
                strSQL = strSQL & " AND DOCUMENT_NO = " & CStr(intDocumentNo) & vbNewLine
                strSQL = strSQL & " AND COMMENT_TYPE = @COMMENT_TYPE" & vbNewLine
                strSQL = strSQL & " ORDER BY COMMENT_SEQ"
            ElseIf blnRequirementMode = True Then

                strSQL = strSQL & " FROM PCSDBA.D_REQUIREMENT_COMMENTS" & vbNewLine
                strSQL = strSQL & " WHERE REQUIREMENT_ID = " & CStr(intRequirementID)

            Else
                strSQL = strSQL & " FROM DSDBA.DOCUMENT_COMMENTS" & vbNewLine
                strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
                strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO"
            End If

            ' All four parameters are added whatever branch was chosen, and SQL Server ignores
            ' those the text does not use. A Nothing argument is sent as an empty string, so it
            ' matches no rows and does not raise an error.
            sqlCommon = New DbSqlServer.SqlCommand(strSQL, recCommon)
            sqlCommon.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
            sqlCommon.Parameters.AddWithValue("@DOCUMENT_LABEL", If(strDocumentLabel, ""))
            sqlCommon.Parameters.AddWithValue("@COMMENT_TYPE", If(strCommentType, ""))
            sqlCommon.Parameters.AddWithValue("@DOCUMENT_NO", If(strDocumentNo, ""))

            adpCommon = New DbSqlServer.SqlDataAdapter
            dstCommon = New DataSet("dsLookup")
            adpCommon.SelectCommand = sqlCommon
            adpCommon.Fill(dstCommon, "Lookup")

            ' The loop index doubles as the grid row index, which holds only because the grid was
            ' cleared at 39 and each pass adds exactly one row. The index is an Int16, so more
            ' than 32767 rows would overflow it and end the fill through the outer Catch.
            For i = 0 To dstCommon.Tables(0).Rows.Count - 1

                drwCommon = dstCommon.Tables(0).Rows(i)
                ' If COMMENT_TYPE is DBNull, CStr throws and the outer Catch ends the loop,
                ' leaving the rows added so far.
                strCommentTypeRetrieved = CStr(drwCommon("COMMENT_TYPE"))

                ' A code that matches none of these cases keeps the description of the previous
                ' row, because the variable is not reset on each pass. If the first row has an
                ' unknown code, its description is an empty string.
                Select Case strCommentTypeRetrieved

                    Case "R"
                        strCommentTypeDescription = "Debt Recovery"

                    Case "D"
                        strCommentTypeDescription = "General Comment"

                    Case "F"
                        strCommentTypeDescription = "Fitter's comments"

                    Case "P"
                        strCommentTypeDescription = "Picker's comments"

                    Case "NF"
                        strCommentTypeDescription = "Non-fit reason"

                    Case "RV"
                        strCommentTypeDescription = "Revisit reason"

                    Case "A"
                        strCommentTypeDescription = "Aborted reason"

                End Select

                ' have to show comment type by description (e.g 'D' = 'General Comment')
                With dgvToPop
                    ' The cells are filled by position: 0 type description, 1 date, 2 user, 3
                    ' comment text, and in multi-comment mode 4 complete flag and 5 sequence. The
                    ' grid must have at least 4 columns, or 6 in multi-comment mode.
                    .Rows.Add()
                    .Rows(i).Cells(0).Value = strCommentTypeDescription
                    .Rows(i).Cells(3).Value = drwCommon("COMMENTS")

                    ' extra attempt in place as for some comments these fields are not populated !!!
                    Try
                        ' Because the date and the user share one Try, a failed date format also
                        ' leaves the user cell empty. HH gives 24-hour time, so 2:05 pm shows as
                        ' 14:05.
                        .Rows(i).Cells(1).Value = Format(drwCommon("COMMENT_DATE"), "dd/MM/yyyy HH:mm")
                        .Rows(i).Cells(2).Value = drwCommon("COMMENT_USER")
                    Catch ex As Exception

                    End Try

                    ' extra 'Complete' flag and hidden sequence field for multi-comments
                    If blnMultiCommentMode = True Then
                        Try
                            ' DBNull and "N" both give 0, and any other value, such as "Y", gives
                            ' 1.
                            If drwCommon.IsNull("COMPLETE") Then
                                .Rows(i).Cells(4).Value = 0
                            Else
                                If drwCommon("COMPLETE") = "N" Then
                                    .Rows(i).Cells(4).Value = 0
                                Else
                                    .Rows(i).Cells(4).Value = 1
                                End If
                            End If

                            ' COMMENT_SEQ is kept in cell 5, and its ORDER BY at 50 sets the row
                            ' order in multi-comment mode.
                            .Rows(i).Cells(5).Value = drwCommon("COMMENT_SEQ")
                        Catch ex As Exception

                        End Try
                    End If

                End With

            Next i

            adpCommon = Nothing
            dstCommon = Nothing

        Catch ex As Exception

        End Try

        ' This runs after the Try, so the connection is closed whether or not the query or loop
        ' failed.
        recCommon.Close()

    End Sub

    ' VATAPPROV...Please ensure that any change also gets reflected in the VATAPPROV corresponding function
    ' purpose: to populate a combo box with the list of possible approved statuses as a standard list of possible codes, basically as used in MELRETIX 4.1

    Public Shared Sub PopulateApprovedStatusComboWithCodes(ByVal cboToPop As ComboBox, ByVal blnIncBlocked As Boolean)

        ' Built in memory with no database call. The two columns are added without a type, so
        ' every CODE value, including "-2", is a string.
        Dim dstCommon As DataTable

        Dim arrRecord(1) As String

        dstCommon = New DataTable
        ' column headings
        dstCommon.Columns.Add("CODE")
        dstCommon.Columns.Add("DESCRIPTION")
        arrRecord(0) = ""
        arrRecord(1) = "<Select Status>"
        dstCommon.Rows.Add(arrRecord)
        arrRecord(0) = "1"
        arrRecord(1) = "Preferred"
        dstCommon.Rows.Add(arrRecord)
        arrRecord(0) = "0"
        arrRecord(1) = "Approved"
        dstCommon.Rows.Add(arrRecord)
        arrRecord(0) = "-2"
        arrRecord(1) = "Listed"
        dstCommon.Rows.Add(arrRecord)

        ' When included, Blocked ("-1") is added last, after Listed, not in numeric order.
        If blnIncBlocked = True Then
            arrRecord(0) = "-1"
            arrRecord(1) = "Blocked"
            dstCommon.Rows.Add(arrRecord)
        End If

        ' set data source for combo
        cboToPop.DataSource = Nothing
        ' The DataSource is cleared first, so the new table replaces any earlier binding rather
        ' than mixing with it.
        cboToPop.DataSource = dstCommon
        ' set value to match on (index value will be system code)
        cboToPop.ValueMember = "CODE"
        ' set what text is shown for each row
        cboToPop.DisplayMember = "DESCRIPTION"
        cboToPop.SelectedIndex = 0

        dstCommon = Nothing

    End Sub

    ' 3.0d...
    ' purpose: to populate a combo with the possible approved statuses used in the PO suite

    Public Shared Sub PopulateApprovedStatusCombo(ByVal dl As clsDatabaseLogon, ByVal cboToPop As ComboBox, ByVal blnIncSelect As Boolean, ByVal blnIncAll As Boolean)

        Dim strSQL As String = ""

        Dim recCommon As New DbSqlServer.SqlConnection
        Dim sqlCommon As DbSqlServer.SqlCommand
        Dim adpCommon As DbSqlServer.SqlDataAdapter
        Dim dstCommon As DataSet

        recCommon.ConnectionString = dl.ConnectString
        recCommon.Open()

        Try

            ' The leading constant (3 for real rows, 1 and 2 for the extra rows) is the first
            ' column. ORDER BY 3 sorts by the third column, DESCRIPTION, so that constant does not
            ' decide the row order.
            strSQL = "SELECT 3,"
            strSQL = strSQL & vbNewLine
            strSQL = strSQL & " AIP.PREF_CODE AS CODE,"
            strSQL = strSQL & vbNewLine
            strSQL = strSQL & " AIP.PREF_DESCRIPTION AS DESCRIPTION"
            strSQL = strSQL & vbNewLine
            ' Every row of ACCOUNT_ITEM_PREFS is read, with no company filter.
            strSQL = strSQL & " FROM DSDBA.ACCOUNT_ITEM_PREFS AIP"
            strSQL = strSQL & vbNewLine
            If blnIncSelect = True Then
                strSQL = strSQL & " UNION SELECT 1,"
                strSQL = strSQL & vbNewLine
                ' The placeholder codes -1000 and 1000 sit in the same CODE column as PREF_CODE,
                ' so UNION needs them to have a type compatible with PREF_CODE. UNION also drops
                ' duplicate rows.
                strSQL = strSQL & " -1000 AS CODE,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " '<Select Status>' AS DESCRIPTION"
                strSQL = strSQL & vbNewLine
            End If
            If blnIncAll = True Then
                strSQL = strSQL & " UNION SELECT 2,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " 1000 AS CODE,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " '<All>' AS DESCRIPTION"
                strSQL = strSQL & vbNewLine
            End If
            strSQL = strSQL & " ORDER BY 3"

            sqlCommon = New DbSqlServer.SqlCommand(strSQL, recCommon)

            adpCommon = New DbSqlServer.SqlDataAdapter
            dstCommon = New DataSet("dsLookup")
            adpCommon.SelectCommand = sqlCommon
            adpCommon.Fill(dstCommon, "Lookup")

            ' set data source for combo
            cboToPop.DataSource = Nothing
            ' Unlike the coded version above, no SelectedIndex is set here, so the selection is
            ' left to the binding.
            cboToPop.DataSource = dstCommon.Tables(0)
            ' set value to match on (index value will be system code)
            cboToPop.ValueMember = "CODE"
            ' set what text is shown for each row
            cboToPop.DisplayMember = "DESCRIPTION"

            adpCommon = Nothing
            dstCommon = Nothing

        Catch ex As Exception

        End Try

        recCommon.Close()

    End Sub

    ' purpose: to populate a combo with the list of items for a module, based on whether backwards info is needed or not

    Public Shared Function PopulateItemCombo(ByVal dl As clsDatabaseLogon, ByVal cboToPop As ComboBox, ByVal strModule As String, ByVal blnBackwards As Boolean, _
                                             Optional ByVal strDescStarts As String = "", Optional ByVal blnBatchedItems As Boolean = False, _
                                             Optional ByVal blnIncInactive As Boolean = False) As Integer

        Dim intRowCount As Integer = 0

        Dim strSQL As String = ""

        Dim recCommon As New DbSqlServer.SqlConnection
        Dim sqlCommon As DbSqlServer.SqlCommand
        Dim adpCommon As DbSqlServer.SqlDataAdapter
        Dim dstCommon As DataSet

        recCommon.ConnectionString = dl.ConnectString
        recCommon.Open()

        Try

            ' Backwards mode swaps the columns: the combo shows item IDs and returns the
            ' description as its value. In the normal mode it shows descriptions and returns item
            ' IDs.
            If blnBackwards = True Then
                strSQL = "SELECT 2,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " MI.DESCRIPTION AS CODE,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " MI.ITEM_ID AS DESCRIPTION"
                strSQL = strSQL & vbNewLine
            Else
                strSQL = "SELECT 2,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " MI.ITEM_ID AS CODE,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " MI.DESCRIPTION AS DESCRIPTION"
                strSQL = strSQL & vbNewLine
            End If
            ' The items table is joined to the module's item list through the WHERE clause on
            ' company and item ID.
            strSQL = strSQL & " FROM DSDBA.ITEMS I,"
            strSQL = strSQL & vbNewLine
            strSQL = strSQL & " DSDBA.MODULE_ITEMS MI"
            strSQL = strSQL & vbNewLine
            strSQL = strSQL & " WHERE I.COMPANY = MI.COMPANY"
            strSQL = strSQL & vbNewLine
            strSQL = strSQL & " AND I.ITEM_ID = MI.ITEM_ID"
            strSQL = strSQL & vbNewLine
            ' By default only items with STATUS 'A' are listed; blnIncInactive drops that filter.
            If blnIncInactive = False Then
                strSQL = strSQL & " AND I.STATUS = 'A'"
                strSQL = strSQL & vbNewLine
            End If
            strSQL = strSQL & " AND I.COMPANY = @COMPANY"
            strSQL = strSQL & vbNewLine
            strSQL = strSQL & " AND MI.MODULE = @MODULE"
            strSQL = strSQL & vbNewLine
            If strDescStarts <> "" Then
                ' Despite the parameter name, this matches the start of ITEM_ID. For example, "AB"
                ' matches "AB100" but not "XAB".
                strSQL = strSQL & " AND MI.ITEM_ID LIKE @DESC_STARTS + '%'"
                strSQL = strSQL & vbNewLine
            End If
            ' for the 14n module (amended returns) we must only select items that are batched
            If blnBatchedItems = True Then
                ' This keeps only items whose BATCH_TRACKING is 'Y' or 'O'.
                strSQL = strSQL & " AND I.BATCH_TRACKING IN ('Y','O')"
                strSQL = strSQL & vbNewLine
            End If
            ' The placeholder row gets sort key 1 and real items get 2, so "<Select Item>" always
            ' comes first.
            strSQL = strSQL & " UNION SELECT 1,"
            strSQL = strSQL & vbNewLine
            If blnBackwards = True Then
                strSQL = strSQL & " 'No Item Selected' AS CODE,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " '<Select Item>' AS DESCRIPTION"
                strSQL = strSQL & vbNewLine
            Else
                strSQL = strSQL & " '' AS CODE,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " '<Select Item>' AS DESCRIPTION"
                strSQL = strSQL & vbNewLine
            End If
            ' The second sort column is the one holding ITEM_ID in each mode: CODE (column 2)
            ' normally, and DESCRIPTION (column 3) in backwards mode. So items are always ordered
            ' by ID.
            strSQL = strSQL & " ORDER BY 1, " & If(blnBackwards, "3", "2")

            sqlCommon = New DbSqlServer.SqlCommand(strSQL, recCommon)
            sqlCommon.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
            sqlCommon.Parameters.AddWithValue("@MODULE", If(strModule, ""))
            ' This parameter is added even when the filter at 316 is off; SQL Server simply
            ' ignores it.
            sqlCommon.Parameters.AddWithValue("@DESC_STARTS", If(strDescStarts, ""))

            adpCommon = New DbSqlServer.SqlDataAdapter
            dstCommon = New DataSet("dsLookup")
            adpCommon.SelectCommand = sqlCommon
            adpCommon.Fill(dstCommon, "Lookup")

            ' set data source for combo
            cboToPop.DataSource = Nothing
            cboToPop.DataSource = dstCommon.Tables(0)
            ' set value to match on (index value will be system code)
            cboToPop.ValueMember = "CODE"
            ' set what text is shown for each row
            cboToPop.DisplayMember = "DESCRIPTION"

            ' The count includes the placeholder row, so 1 means no real items matched. The method
            ' returns 0 only if the query failed before this line.
            intRowCount = dstCommon.Tables(0).Rows.Count

            adpCommon = Nothing
            dstCommon = Nothing

        Catch ex As Exception

        End Try

        recCommon.Close()

        Return intRowCount

    End Function

    ' purpose: to populate a TreeView with the list of dynamic kit trees and items for a given module. The module will either be DK for full-blown dynamic kit trees or CK for single-node simple kit components
    ' and also special items. DK will always show just the 7 generic object items but the CK screen will display the list of special items as well as CK 'obsolete' components.
    ' Their description which can be entered by the user on the CK maintenance screen will need to be shown rather than the literal 'Special Item' description.
    Public Shared Sub PopulateTreeViewDK(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As TreeView, ByVal strModule As String, ByVal blnExpandRoot As Boolean, ByVal blnExpandAll As Boolean, Optional ByVal blnShowSpecialItemDescriptions As Boolean = False)

        ' populates a known tree
        Dim recCommon As New DbSqlServer.SqlConnection
        Dim sqlCommon As DbSqlServer.SqlCommand
        Dim adpCommon As DbSqlServer.SqlDataAdapter
        Dim dstCommon As DataSet
        Dim drwCommon As DataRow
        Dim anyNode, anyNode2 As TreeNode

        Dim arrItemDetails(19) As String
        Dim strSQL As String
        Dim i As Int32

        recCommon.ConnectionString = dl.ConnectString
        recCommon.Open()

        ' Any module code other than "DK" takes the special-items branch, not only "CK".
        If strModule = "DK" Then
            ' quite simple
            strSQL = "SELECT 1 AS SORTER," & vbNewLine
            strSQL = strSQL & " 'Dynamic Items' AS GROUP_DESC," & vbNewLine
            strSQL = strSQL & " GI.ITEM_TYPE AS ITEM_ID," & vbNewLine
            strSQL = strSQL & " GI.DESCRIPTION AS ITEM_DESC," & vbNewLine
            strSQL = strSQL & " GI.UOM_CODE," & vbNewLine
            strSQL = strSQL & " GI.TAX_CODE," & vbNewLine
            ' The masks are wrapped in ISNULL so that the CStr calls at 492-502 get text and not
            ' DBNull.
            strSQL = strSQL & " ISNULL(GI.NOMINAL_MASK,'') AS NOMINAL_MASK," & vbNewLine
            strSQL = strSQL & " ISNULL(GI.ACCOUNT_MASK,'') AS ACCOUNT_MASK," & vbNewLine
            strSQL = strSQL & " ISNULL(GI.COS_NOMINAL_MASK,'') AS COS_NOMINAL_MASK," & vbNewLine
            strSQL = strSQL & " ISNULL(GI.COS_ACCOUNT_MASK,'') AS COS_ACCOUNT_MASK," & vbNewLine
            strSQL = strSQL & " U.DESCRIPTION AS UOM_DESCRIPTION," & vbNewLine
            strSQL = strSQL & " U.SYMBOL AS UOM_SYMBOL," & vbNewLine
            strSQL = strSQL & " 'Y' AS DYN_KIT_ITEM" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.GENERIC_ITEMS GI" & vbNewLine
            ' The inner join drops generic items whose UOM_CODE has no match in UNITS_OF_MEASURE.
            strSQL = strSQL & " INNER JOIN DSDBA.UNITS_OF_MEASURE U" & vbNewLine
            strSQL = strSQL & " ON GI.UOM_CODE = U.UOM_CODE" & vbNewLine
            strSQL = strSQL & " WHERE GI.COMPANY = @COMPANY" & vbNewLine
            strSQL = strSQL & " AND GI.STATUS = 'A'" & vbNewLine
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 0 AS SORTER," & vbNewLine
            strSQL = strSQL & " 'Dynamic Items' AS GROUP_DESC," & vbNewLine
            strSQL = strSQL & " '' AS ITEM_ID," & vbNewLine
            strSQL = strSQL & " '' AS ITEM_DESC," & vbNewLine
            strSQL = strSQL & " '' AS UOM_CODE," & vbNewLine
            strSQL = strSQL & " '' AS TAX_CODE," & vbNewLine
            strSQL = strSQL & " '' AS NOMINAL_MASK," & vbNewLine
            strSQL = strSQL & " '' AS ACCOUNT_MASK," & vbNewLine
            strSQL = strSQL & " '' AS COS_NOMINAL_MASK," & vbNewLine
            strSQL = strSQL & " '' AS COS_ACCOUNT_MASK," & vbNewLine
            strSQL = strSQL & " '' AS UOM_DESCRIPTION," & vbNewLine
            strSQL = strSQL & " '' AS UOM_SYMBOL," & vbNewLine
            strSQL = strSQL & " 'Y' AS DYN_KIT_ITEM" & vbNewLine
            strSQL = strSQL & " ORDER BY 1, 2"

        Else

            ' The header and the items use the same group text, and the flag switches it between
            ' "Simple Kits" and "Special Items". The root node shows that text.
            strSQL = "SELECT 1 AS SORTER," & vbNewLine
            If blnShowSpecialItemDescriptions = True Then
                strSQL = strSQL & " 'Simple Kits' AS GROUP_DESC," & vbNewLine
            Else
                strSQL = strSQL & " 'Special Items' AS GROUP_DESC," & vbNewLine
            End If
            strSQL = strSQL & " SI.DYNAMIC_ITEM_ID AS ITEM_ID," & vbNewLine
            If blnShowSpecialItemDescriptions = True Then
                ' With descriptions on, a null DESCRIPTION falls back to the literal 'Special
                ' Item', the same text used when the flag is off.
                strSQL = strSQL & " ISNULL(SI.DESCRIPTION,'Special Item') AS ITEM_DESC," & vbNewLine
            Else
                strSQL = strSQL & " 'Special Item' AS ITEM_DESC," & vbNewLine
            End If
            strSQL = strSQL & " 'Y' AS DYN_KIT_ITEM" & vbNewLine
            ' SPECIAL_ITEMS is read without any company filter.
            strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS SI" & vbNewLine
            If blnShowSpecialItemDescriptions = True Then
                ' OK, leave description as Special Item...Did not add a screen to change the sales item description in the Maintain CK Components screen after all...
            End If
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 0 AS SORTER," & vbNewLine
            If blnShowSpecialItemDescriptions = True Then
                strSQL = strSQL & " 'Simple Kits' AS GROUP_DESC," & vbNewLine
            Else
                strSQL = strSQL & " 'Special Items' AS GROUP_DESC," & vbNewLine
            End If
            strSQL = strSQL & " '' AS ITEM_ID," & vbNewLine
            strSQL = strSQL & " '' AS ITEM_DESC," & vbNewLine
            strSQL = strSQL & " 'Y' AS DYN_KIT_ITEM" & vbNewLine
            strSQL = strSQL & " ORDER BY 1, 2"

        End If

        ' 19.07.06 populate items
        sqlCommon = New DbSqlServer.SqlCommand(strSQL, recCommon)
        ' The query and the fill run outside any Try, so a database failure here reaches the
        ' caller.
        sqlCommon.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))

        adpCommon = New DbSqlServer.SqlDataAdapter
        dstCommon = New DataSet("dsLookup")
        adpCommon.SelectCommand = sqlCommon
        adpCommon.Fill(dstCommon, "Lookup")

        ' 20.10.05
        ctlToPop.Nodes.Clear()
        ' anyNode starts as an unattached node, so Expand at 536 still has an object when no rows
        ' come back.
        anyNode = New TreeNode

        For i = 0 To dstCommon.Tables(0).Rows.Count - 1

            drwCommon = dstCommon.Tables(0).Rows(i)

            ' level 1 (dynamic parent OR SF special items) - global parent node (first row in result-set)
            If i = 0 Then
                ' primary node (Parent kit/special item node)
                anyNode = ctlToPop.Nodes.Add(CStr(drwCommon("GROUP_DESC")), CStr(drwCommon("GROUP_DESC")), 0, 0)
                ' tag not assigned to top-most node (grouping node 'Kit items/Special items')
            Else
                ' child nodes
                anyNode2 = anyNode.Nodes.Add(CStr(drwCommon("ITEM_ID")), CStr(drwCommon("ITEM_ID")), 3, 4)
                ' Both branches fill every slot from 0 to 19 on each pass. Because the reused
                ' array is fully overwritten, no value carries over from the previous item.
                If strModule = "DK" Then
                    arrItemDetails(0) = CStr(drwCommon("ITEM_DESC"))
                    arrItemDetails(1) = CStr(0)
                    arrItemDetails(2) = CStr(drwCommon("UOM_CODE"))
                    arrItemDetails(3) = CStr(drwCommon("TAX_CODE"))
                    arrItemDetails(4) = CStr(drwCommon("NOMINAL_MASK"))
                    arrItemDetails(5) = CStr(drwCommon("ACCOUNT_MASK"))
                    arrItemDetails(6) = ""
                    arrItemDetails(7) = ""
                    arrItemDetails(8) = "N"
                    arrItemDetails(9) = "N"
                    arrItemDetails(10) = CStr(drwCommon("UOM_DESCRIPTION"))
                    arrItemDetails(11) = CStr(drwCommon("UOM_SYMBOL"))
                    arrItemDetails(12) = CStr(drwCommon("DYN_KIT_ITEM"))
                    arrItemDetails(13) = CStr(drwCommon("COS_NOMINAL_MASK"))
                    arrItemDetails(14) = CStr(drwCommon("COS_ACCOUNT_MASK"))
                    arrItemDetails(15) = CStr(0)
                    arrItemDetails(16) = CStr(0)
                    arrItemDetails(17) = ""
                    arrItemDetails(18) = ""
                    arrItemDetails(19) = ""
                Else
                    ' Special items carry only the description and the kit flag; the UOM, tax and
                    ' mask slots are left empty.
                    arrItemDetails(0) = CStr(drwCommon("ITEM_DESC"))
                    arrItemDetails(1) = CStr(0)
                    arrItemDetails(2) = ""
                    arrItemDetails(3) = ""
                    arrItemDetails(4) = ""
                    arrItemDetails(5) = ""
                    arrItemDetails(6) = ""
                    arrItemDetails(7) = ""
                    arrItemDetails(8) = "N"
                    arrItemDetails(9) = "N"
                    arrItemDetails(10) = ""
                    arrItemDetails(11) = ""
                    arrItemDetails(12) = CStr(drwCommon("DYN_KIT_ITEM"))
                    arrItemDetails(13) = ""
                    arrItemDetails(14) = ""
                    arrItemDetails(15) = CStr(0)
                    arrItemDetails(16) = CStr(0)
                    arrItemDetails(17) = ""
                    arrItemDetails(18) = ""
                    arrItemDetails(19) = ""
                End If
                ' The 20 slots are passed with "|" to ssArrays.ssConcatenateWithChar to form the
                ' node's Tag. Each slot has a fixed position, so the two branches above must keep
                ' the same layout.
                anyNode2.Tag = ssArrays.ssConcatenateWithChar(arrItemDetails, "|")
            End If

        Next i

        ' Only the root is expanded here; ExpandAll below opens every level.
        If blnExpandRoot = True Then
            anyNode.Expand()
        End If

        If blnExpandAll = True Then
            ctlToPop.ExpandAll()
        End If

        adpCommon = Nothing
        dstCommon = Nothing

        recCommon.Close()

    End Sub

End Class
