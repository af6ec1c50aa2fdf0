Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports FenbeNix.Net

Partial Public Class clsTaltavelPopulate

    'Nodes on the tree will be set as:-
    '---------------------------------
    '.ImageIndex = 0 - Group node which cannot be selected
    '.ImageIndex = 1 - Sub group node which cannot be selected
    '.ImageIndex = 3 - Item node which contains item details and can be selected
    '.Tag will contain the item details separated by |


    ''' <summary>
    ''' Populates a TreeView with item groups and items from the database.
    ''' </summary>
    ''' <param name="dl">database logon object containing the connection string</param>
    ''' <param name="ctlToPop">treeview control object that is being populated</param>
    ''' <param name="strModule">currently selected module</param>
    ''' <param name="blnExpandRoot">flag to determine whether the first/root node shoulkd be expanded</param>
    ''' <param name="strCommissionItemRef">currently selected sales commission UDF name</param>
    ''' <param name="intSortOption">selected sort option (not actually a true/false flag, but an int value)</param>
    ''' <param name="blnItemTreeUsesDescriptions">selected option - sort/display by description or by numerical value</param>
    ''' <param name="strGroupNameFilter">list of group names to be excluded/exclusively included from the returned record subset</param>
    ''' <param name="blnGroupNameIsExclusion">flag denoting whether group name list is an inclusion or an exclusion</param>
    ''' <remarks>amended 280407 - added optional 'use average price' parameter in place of the MI price for RS items which are also Stock items. Using a 'smart' name 
    ''' in case it's needed for other modules</remarks>
    ''' <remarks>added 140508 - optional flag parameter to signify that only items which have BOMs attached should be returned</remarks>
    ''' <remarks>amended 300508 - added optional flag parameter blnIncSpecialItemsAtTop, to signify whether special/dynamic kit items should be included at the top
    ''' of the tree/list, and if so, whether they should be displayed in the correct list position 
    ''' blnFormerlyAllModulesNowNotUsed however being a "ghost" parameter no longer actually used</remarks>
    ''' <remarks>amended 070808 - added optional Boolean parameter blnShowItemDescription, which if true displays the item description instead of the item ID
    ''' </remarks>
    ''' <remarks>amended 240714 - added optional Boolean parameter blnIncInactive, which if true includes inactive items.
    ''' </remarks>
    ''' <remarks>amended 180814 - added optional Boolean parameter blnShowGroupsWithNoItems</remarks>
    Public Shared Sub PopulateTreeView(ByVal dl As clsDatabaseLogon, _
                                    ByVal ctlToPop As TreeView, _
                                    ByVal strModule As String, _
                                    ByVal blnExpandRoot As Boolean, _
                                    ByVal blnExpandAll As Boolean, _
                                    ByVal strCommissionItemRef As String, _
                                    ByVal intSortOption As Integer, _
                                    ByVal blnItemTreeUsesDescriptions As Boolean, _
                                    Optional ByVal strGroupNameFilter As String = "", _
                                    Optional ByVal blnGroupNameIsExclusion As Boolean = False, _
                                    Optional ByVal blnUseAveragePriceForStock As Boolean = False, _
                                    Optional ByVal blnItemsWithBOMSOnly As Boolean = False, _
                                    Optional ByVal blnIncSpecialItemsAtTop As Boolean = False, _
                                    Optional ByVal blnFormerlyAllModulesNowNotUsed As Boolean = False, _
                                    Optional ByVal blnShowItemDescription As Boolean = False, _
                                    Optional ByVal blnShowItemIDAndDescription As Boolean = False, _
                                    Optional ByVal blnIncInactive As Boolean = False, _
                                    Optional ByVal blnShowGroupsWithNoItems As Boolean = False)


        Dim conLocal As New SqlConnection
        Dim strSQL As String
        Dim intCount As Integer
        Dim blnFirst As Boolean
        Dim ndGroupBase, ndSubGroup, ndProduct As TreeNode
        Dim ndArrayMaxDepth(3) As TreeNode
        Dim strNewParent, strOldParent As String
        Dim strItem(21) As String
        Dim blnProdGroupSecurity As Boolean = False

        Dim strOldItem As String = ssStrings.ssUserCancelledString()
        Dim strItemID, strItemName, strItemIDDesc As String

        'Also, need to check whether this comapany uses Production Group Security
        Select Case dl.UserGroup
            ' These user groups skip production group security in every module.
            Case "SQSDBA", "DSDBA"
                'Force flag off if user is SysDBA
                blnProdGroupSecurity = False

            Case Else
                ' Stock work is never limited by production group security.
                If strModule = "ST" Then
                    blnProdGroupSecurity = False
                Else
                    ' Other users are limited only when the company setting is exactly "Y".
                    If clsTaltavelLookups.GetTaltavelSystemSetting(dl, "PROD_GRP_SECURITY") = "Y" Then
                        blnProdGroupSecurity = True
                    Else
                        blnProdGroupSecurity = False
                    End If
                End If
        End Select

        conLocal.ConnectionString = dl.ConnectString
        conLocal.Open()
        Try
            ' Every SELECT joined by UNION must list the same columns in the same order, because
            ' the union and the positional ORDER BY match them by position. Keep this block, the
            ' item block and the group-only block in step. UNION rather than UNION ALL also drops
            ' rows that are identical in every column.
            If blnIncSpecialItemsAtTop = True Then
                strSQL = "SELECT 1 AS GROUP_LEVEL," & vbCrLf
                strSQL = strSQL & " 1 as GROUP_TYPE," & vbCrLf
                strSQL = strSQL & " 1 AS GRP_SEQ," & vbCrLf 'top of the list
                strSQL = strSQL & " 0 AS ITEM_SEQ," & vbCrLf 'top of the list
                strSQL = strSQL & " 'KITTED ITEMS' AS GROUP_DESC," & vbCrLf
                strSQL = strSQL & " SI.DYNAMIC_ITEM_ID AS ITEM_ID," & vbCrLf
                strSQL = strSQL & " ISNULL(SI.DESCRIPTION,'<NO DESCRIPTION>') AS ITEM_DESC," & vbCrLf
                strSQL = strSQL & " 0 AS PRICE," & vbCrLf 'Will prob need amending if Sales Commission is enabled
                strSQL = strSQL & " 0 AS RETAIL_PRICE," & vbCrLf
                strSQL = strSQL & " (SELECT UOM_CODE FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @COMPANY AND ITEM_TYPE = 'DEFAULT') AS UOM_CODE," & vbCrLf
                strSQL = strSQL & " (SELECT TAX_CODE FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @COMPANY AND ITEM_TYPE = 'DEFAULT') AS TAX_CODE," & vbCrLf
                strSQL = strSQL & " (SELECT NOMINAL_MASK FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @COMPANY AND ITEM_TYPE = 'DEFAULT') AS NOMINAL_MASK," & vbCrLf
                strSQL = strSQL & " (SELECT ISNULL((SELECT ACCOUNT_MASK FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @COMPANY AND ITEM_TYPE = 'DEFAULT'),'')) AS ACCOUNT_MASK," & vbCrLf
                strSQL = strSQL & " '' AS L3_ACCOUNT_MASK," & vbCrLf
                strSQL = strSQL & " '' AS COS_NOMINAL_MASK," & vbCrLf
                strSQL = strSQL & " '' AS COS_ACCOUNT_MASK," & vbCrLf
                strSQL = strSQL & " '' AS TO_NOMINAL_MASK," & vbCrLf
                strSQL = strSQL & " '' AS TO_ACCOUNT_MASK," & vbCrLf
                strSQL = strSQL & " '' AS TO_L3_ACCOUNT_MASK," & vbCrLf
                strSQL = strSQL & " 'No' AS COMM_REF," & vbCrLf 'Will prob need amending if Sales Commission is enabled
                strSQL = strSQL & " 0 AS ITEM_COUNT," & vbCrLf
                strSQL = strSQL & " 0 AS GROUP_ID," & vbCrLf 'Use to load selected products when a group is clicked
                strSQL = strSQL & " 'N' AS STOCK_ITEM," & vbCrLf
                strSQL = strSQL & " 'N' AS BATCH_TRACKING," & vbCrLf
                strSQL = strSQL & " (SELECT DESCRIPTION FROM DSDBA.UNITS_OF_MEASURE WHERE UOM_CODE =" & vbCrLf
                strSQL = strSQL & " (SELECT UOM_CODE FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @COMPANY AND ITEM_TYPE = 'DEFAULT')) AS UOM_DESCRIPTION," & vbCrLf
                strSQL = strSQL & " (SELECT SYMBOL FROM DSDBA.UNITS_OF_MEASURE WHERE UOM_CODE =" & vbCrLf
                strSQL = strSQL & " (SELECT UOM_CODE FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @COMPANY AND ITEM_TYPE = 'DEFAULT')) AS UOM_SYMBOL," & vbCrLf
                strSQL = strSQL & " 'Y' AS DYN_KIT_ITEM," & vbCrLf 'Allows e.g. something checkable on return
                strSQL = strSQL & " 0 AS ITEM_MASS," & vbCrLf 'Not used for special items
                strSQL = strSQL & " 0 AS AVERAGE_PRICE," & vbCrLf 'Not used for special items
                strSQL = strSQL & " '' AS BARCODE" & vbCrLf 'Not used for special items
                strSQL = strSQL & " FROM DSDBA.SPECIAL_ITEMS SI" & vbCrLf
                strSQL = strSQL & " UNION" & vbCrLf
                strSQL = strSQL & " SELECT IG.GROUP_LEVEL," & vbCrLf
            Else
                strSQL = "SELECT IG.GROUP_LEVEL," & vbCrLf
            End If
            strSQL = strSQL & " 0 as GROUP_TYPE," & vbCrLf
            strSQL = strSQL & " IG.SEQUENCE_NO AS GRP_SEQ," & vbCrLf
            strSQL = strSQL & " MI.SEQUENCE_NO AS ITEM_SEQ," & vbCrLf
            strSQL = strSQL & " IG.DESCRIPTION AS GROUP_DESC," & vbCrLf
            strSQL = strSQL & " MI.ITEM_ID," & vbCrLf
            strSQL = strSQL & " MI.DESCRIPTION AS ITEM_DESC," & vbCrLf
            ' Only ST with the flag on takes the average price. All other modules take the module
            ' item price.
            If strModule = "ST" And blnUseAveragePriceForStock = True Then
                'For STOCK, use the average price (will be 'removed' from GUI display anyway - 
                'not required for STK
                'NOTE: If any other modules want to use a 'use average price instead' option, then 
                'add them to the if statement with Or strModule = "XX"
                strSQL = strSQL & " ISNULL(I.AVERAGE_PRICE,0) AS PRICE," & vbCrLf
            Else
                strSQL = strSQL & " ISNULL(MI.PRICE,0) AS PRICE," & vbCrLf
            End If

            If strModule = "RS" Then
                strSQL = strSQL & " ISNULL(MI.RETAIL_PRICE,0) AS RETAIL_PRICE," & vbCrLf
            Else
                strSQL = strSQL & " 0 AS RETAIL_PRICE," & vbCrLf
            End If

            'get the UOM for all items, regardless of whether STOCK or NON_STOCK
            Select Case strModule
                Case "SA", "RS", "All"
                    strSQL = strSQL & " I.SALES_UOM AS UOM_CODE," & vbCrLf

                Case "PU"
                    strSQL = strSQL & " I.PURCH_UOM AS UOM_CODE," & vbCrLf

                Case "ST"
                    strSQL = strSQL & " I.SKU_UNITS AS UOM_CODE," & vbCrLf
            End Select

            strSQL = strSQL & " I.TAX_CODE AS TAX_CODE," & vbCrLf
            strSQL = strSQL & " ISNULL(MI.NOMINAL_MASK,'') AS NOMINAL_MASK," & vbCrLf
            strSQL = strSQL & " ISNULL(MI.ACCOUNT_MASK,'') AS ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " ISNULL(MI.L3_ACCOUNT_MASK,'') AS L3_ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " ISNULL(I.COS_NOMINAL_MASK,'') AS COS_NOMINAL_MASK," & vbCrLf
            strSQL = strSQL & " ISNULL(I.COS_ACCOUNT_MASK,'') AS COS_ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " ISNULL(MI.TO_NOMINAL_MASK,'') AS TO_NOMINAL_MASK," & vbCrLf
            strSQL = strSQL & " ISNULL(MI.TO_ACCOUNT_MASK,'') AS TO_ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " ISNULL(MI.TO_L3_ACCOUNT_MASK,'') AS TO_L3_ACCOUNT_MASK," & vbCrLf

            If strCommissionItemRef <> "" Then
                ' The UDF suffix becomes part of a column name and cannot be a parameter. Doubling
                ' "]" keeps it inside the bracketed identifier. An empty reference gives every
                ' item 'No'.
                strSQL = strSQL & " ISNULL(I.[TEXT_FIELD_" & strCommissionItemRef.Replace("]", "]]") & "],'No') AS COMM_REF," & vbCrLf
            Else
                strSQL = strSQL & " 'No' AS COMM_REF," & vbCrLf
            End If

            strSQL = strSQL & " ISNULL(IG.ITEM_COUNT,0) AS ITEM_COUNT," & vbCrLf
            strSQL = strSQL & " IG.GROUP_ID AS GROUP_ID," & vbCrLf 'Use to load selected products when a group is clicked
            strSQL = strSQL & " ISNULL(I.STOCK_ITEM,'N') AS STOCK_ITEM," & vbCrLf
            strSQL = strSQL & " ISNULL(I.BATCH_TRACKING,'N') AS BATCH_TRACKING," & vbCrLf
            strSQL = strSQL & " U.DESCRIPTION AS UOM_DESCRIPTION," & vbCrLf
            strSQL = strSQL & " U.SYMBOL AS UOM_SYMBOL," & vbCrLf
            strSQL = strSQL & " 'N' AS DYN_KIT_ITEM," & vbCrLf 'Allows e.g. something checkable on return
            strSQL = strSQL & " ISNULL(I.MASS_PER_BASE_UNIT,0) AS ITEM_MASS," & vbCrLf 'Use to work out shipping containers required in SA
            strSQL = strSQL & " ISNULL(I.AVERAGE_PRICE,0) AS AVERAGE_PRICE," & vbCrLf
            strSQL = strSQL & " ISNULL(I.BARCODE,'') AS BARCODE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEMS I" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbCrLf
            strSQL = strSQL & " ON I.COMPANY = MI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = MI.ITEM_ID " & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.ITEM_GROUPS IG" & vbCrLf
            strSQL = strSQL & " ON MI.COMPANY = IG.COMPANY" & vbCrLf
            strSQL = strSQL & " AND MI.MODULE = IG.MODULE" & vbCrLf
            strSQL = strSQL & " AND MI.GROUP_ID = IG.GROUP_ID" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.UNITS_OF_MEASURE U" & vbCrLf
            Select Case strModule
                Case "SA", "RS", "All"
                    strSQL = strSQL & " ON I.SALES_UOM = U.UOM_CODE" & vbCrLf

                Case "PU"
                    strSQL = strSQL & " ON I.PURCH_UOM = U.UOM_CODE" & vbCrLf

                Case "ST"
                    strSQL = strSQL & " ON I.SKU_UNITS = U.UOM_CODE" & vbCrLf
            End Select
            strSQL = strSQL & " WHERE IG.COMPANY = @COMPANY" & vbCrLf
            ' RS reads the SA module's items. All applies no module filter, though @MODULE is
            ' still supplied and simply goes unused.
            If strModule <> "All" Then
                'Add the current module
                If strModule = "RS" Then
                    'For RS, we need to disregard modules' to be displayed
                    strSQL = strSQL & " AND MI.MODULE = 'SA'" & vbCrLf
                Else
                    strSQL = strSQL & " AND MI.MODULE = @MODULE" & vbCrLf
                End If
            End If
            ' A list joined with "|" becomes an IN list of numbered parameters. A single name is
            ' compared against @GROUP_NAME.
            If strGroupNameFilter <> "" Then
                'GOT SOME GROUP DESCRIPTIONS TO INCLUDE OR EXCLUDE
                If InStr(strGroupNameFilter, "|") > 0 Then
                    If blnGroupNameIsExclusion Then
                        strSQL = strSQL & " AND (IG.DESCRIPTION NOT IN " & GroupNameParamList(strGroupNameFilter) & vbCrLf
                    Else
                        strSQL = strSQL & " AND (IG.DESCRIPTION IN " & GroupNameParamList(strGroupNameFilter) & vbCrLf
                    End If
                Else
                    If blnGroupNameIsExclusion Then
                        strSQL = strSQL & " AND (IG.DESCRIPTION <> @GROUP_NAME" & vbCrLf
                    Else
                        strSQL = strSQL & " AND (IG.DESCRIPTION = @GROUP_NAME" & vbCrLf
                    End If
                End If
                ' Root-level groups pass the name filter either way, so the tree keeps its base
                ' node. This also closes the parenthesis opened by the filter above.
                strSQL = strSQL & " OR IG.GROUP_LEVEL = 0)"
            End If
            ' Item rows come only from groups whose count is above zero. A null count counts as
            ' zero.
            strSQL = strSQL & " AND ISNULL(IG.ITEM_COUNT,0) > 0" & vbCrLf 'Only include non-empty groups

            'If fitering on production groups, then the AND IG.GROUP_ID IN statement below, will handle items and groups
            'If not filtering on production groups, then the statement below will handle the hiding of items on the tree
            If blnItemsWithBOMSOnly Then
                'Only display items with BOMs assigned
                strSQL = strSQL & " AND I.ITEM_ID IN (" & vbCrLf
                ' The BOM check is matched on company only. Any BOM header for the item ID
                ' qualifies.
                strSQL = strSQL & " SELECT ITEM_ID FROM DSDBA.BOM_HEADER" & vbCrLf
                strSQL = strSQL & " WHERE COMPANY = I.COMPANY)" & vbCrLf
            End If

            If blnIncInactive = False Then
                strSQL = strSQL & " AND I.STATUS = 'A'" & vbCrLf
            End If

            ' Only groups that the user's group has been given access to in this module and
            ' company are kept.
            If blnProdGroupSecurity = True Then
                strSQL = strSQL & " AND IG.GROUP_ID IN" & vbCrLf
                strSQL = strSQL & " (SELECT GROUP_ID FROM" & vbCrLf
                strSQL = strSQL & " DSDBA.USERGROUP_PGROUPS" & vbCrLf
                strSQL = strSQL & " WHERE USERGROUP = @USERGROUP" & vbCrLf
                strSQL = strSQL & " AND MODULE = IG.MODULE" & vbCrLf
                strSQL = strSQL & " AND COMPANY = IG.COMPANY" & vbCrLf
                strSQL = strSQL & " AND GROUP_ACCESS = 'Y')" & vbCrLf
            End If
            ' This part yields one row per group with an empty ITEM_ID. These rows create the
            ' group nodes, including groups that no item row reaches.
            strSQL = strSQL & " UNION" & vbCrLf
            strSQL = strSQL & " SELECT IG.GROUP_LEVEL," & vbCrLf
            strSQL = strSQL & " 0 as GROUP_TYPE," & vbCrLf
            strSQL = strSQL & " IG.SEQUENCE_NO AS GRP_SEQ," & vbCrLf
            strSQL = strSQL & " 0 AS ITEM_SEQ," & vbCrLf
            strSQL = strSQL & " IG.DESCRIPTION AS GROUP_DESC," & vbCrLf
            strSQL = strSQL & " '' AS ITEM_ID," & vbCrLf
            strSQL = strSQL & " '' AS ITEM_DESC," & vbCrLf
            strSQL = strSQL & " 0 AS PRICE," & vbCrLf
            strSQL = strSQL & " 0 AS RETAIL_PRICE," & vbCrLf
            strSQL = strSQL & " '' AS UOM_CODE," & vbCrLf
            strSQL = strSQL & " '' AS TAX_CODE," & vbCrLf
            strSQL = strSQL & " '' AS NOMINAL_MASK," & vbCrLf
            strSQL = strSQL & " '' AS ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " '' AS L3_ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " '' AS COS_NOMINAL_MASK," & vbCrLf
            strSQL = strSQL & " '' AS COS_ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " '' AS TO_NOMINAL_MASK," & vbCrLf
            strSQL = strSQL & " '' AS TO_ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " '' AS TO_L3_ACCOUNT_MASK," & vbCrLf
            strSQL = strSQL & " '' AS COMM_REF," & vbCrLf
            strSQL = strSQL & " ISNULL(IG.ITEM_COUNT,0) AS ITEM_COUNT," & vbCrLf
            strSQL = strSQL & " IG.GROUP_ID AS GROUP_ID," & vbCrLf 'Use to load selected products when a group is clicked
            strSQL = strSQL & " 'N' AS STOCK_ITEM," & vbCrLf
            strSQL = strSQL & " 'N' AS BATCH_TRACKING," & vbCrLf
            strSQL = strSQL & " '' AS UOM_DESCRIPTION," & vbCrLf
            strSQL = strSQL & " '' AS UOM_SYMBOL," & vbCrLf
            strSQL = strSQL & " 'N' AS DYN_KIT_ITEM," & vbCrLf 'Allows e.g. something checkable on return
            strSQL = strSQL & " 0 AS ITEM_MASS," & vbCrLf 'Use to work out shipping containers required in SA
            strSQL = strSQL & " 0 AS AVERAGE_PRICE," & vbCrLf
            strSQL = strSQL & " '' AS BARCODE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ITEM_GROUPS IG" & vbCrLf
            strSQL = strSQL & " WHERE IG.COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND IG.GROUP_LEVEL >= 0" & vbCrLf 'Selected groups must be in hierarchy
            If strModule <> "All" Then
                'Add the current module
                If strModule = "RS" Then
                    'For RS, we need to disregard modules' to be displayed
                    strSQL = strSQL & " AND IG.MODULE = 'SA'" & vbCrLf
                Else
                    strSQL = strSQL & " AND IG.MODULE = @MODULE" & vbCrLf
                End If
            End If
            If strGroupNameFilter <> "" Then
                'GOT SOME GROUP DESCRIPTIONS TO INCLUDE OR EXCLUDE
                If InStr(strGroupNameFilter, "|") > 0 Then
                    If blnGroupNameIsExclusion Then
                        strSQL = strSQL & " AND (IG.DESCRIPTION NOT IN " & GroupNameParamList(strGroupNameFilter) & vbCrLf
                    Else
                        strSQL = strSQL & " AND (IG.DESCRIPTION IN " & GroupNameParamList(strGroupNameFilter) & vbCrLf
                    End If
                Else
                    If blnGroupNameIsExclusion Then
                        strSQL = strSQL & " AND (IG.DESCRIPTION <> @GROUP_NAME" & vbCrLf
                    Else
                        strSQL = strSQL & " AND (IG.DESCRIPTION = @GROUP_NAME" & vbCrLf
                    End If
                End If
                strSQL = strSQL & " OR IG.GROUP_LEVEL = 0)"
            End If
            ' Unless blnShowGroupsWithNoItems, groups with no items are left out.
            If blnShowGroupsWithNoItems = False Then
                strSQL = strSQL & " AND ISNULL(IG.ITEM_COUNT,0) > 0" & vbCrLf
            End If
            If blnProdGroupSecurity = True Then
                strSQL = strSQL & " AND IG.GROUP_ID IN" & vbCrLf
                strSQL = strSQL & " (SELECT GROUP_ID FROM" & vbCrLf
                strSQL = strSQL & " DSDBA.USERGROUP_PGROUPS" & vbCrLf
                strSQL = strSQL & " WHERE USERGROUP = @USERGROUP" & vbCrLf
                strSQL = strSQL & " AND MODULE = IG.MODULE" & vbCrLf
                strSQL = strSQL & " AND COMPANY = IG.COMPANY" & vbCrLf
                strSQL = strSQL & " AND GROUP_ACCESS = 'Y')" & vbCrLf
            End If

            ' Sorting is by column position, not name: 3 is GRP_SEQ, 4 is ITEM_SEQ, 6 is ITEM_ID
            ' and 7 is ITEM_DESC. Adding or moving a column in any branch of the UNION silently
            ' changes what is sorted. The loop below needs each group's header row to come before
            ' its items, and needs rows of one group to be adjacent. Group-only rows carry
            ' ITEM_SEQ 0 and ITEM_ID '', so they sort ahead of items in the same GRP_SEQ that have
            ' a higher sequence or a non-empty ID.
            Select Case intSortOption
                Case 1 : strSQL = strSQL & " ORDER BY 3, 4"
                Case 2 : strSQL = strSQL & " ORDER BY 3, 6"
                Case 3 : strSQL = strSQL & " ORDER BY 3, 7"
                Case Else : strSQL = strSQL & " ORDER BY 3, 4"
            End Select

            'Create the objects
            Dim cmdLocal As New SqlCommand(strSQL, conLocal)
            ' Nothing is swapped for an empty string so each parameter carries a value. Every
            ' parameter is added even when this query's text does not use it.
            cmdLocal.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
            cmdLocal.Parameters.AddWithValue("@MODULE", If(strModule, ""))
            cmdLocal.Parameters.AddWithValue("@GROUP_NAME", If(strGroupNameFilter, ""))
            cmdLocal.Parameters.AddWithValue("@USERGROUP", If(dl.UserGroup, ""))
            ' These names must match those built by GroupNameParamList. Both split on "|" and
            ' number from 0, so "A|B|C" binds @GROUP_NAME_0 to A, @GROUP_NAME_1 to B and
            ' @GROUP_NAME_2 to C. An empty segment, as in "A||B", binds an empty string.
            If InStr(strGroupNameFilter, "|") > 0 Then
                Dim strGroupNames() As String = strGroupNameFilter.Split("|"c)
                For intIdx As Integer = 0 To strGroupNames.Length - 1
                    cmdLocal.Parameters.AddWithValue("@GROUP_NAME_" & intIdx, strGroupNames(intIdx))
                Next
            End If

            Dim adpLocal As New SqlDataAdapter
            Dim dsLocal As New DataSet("dsLookup")
            adpLocal.SelectCommand = cmdLocal

            'Tell the DataAdapter to Fill the DataSet
            adpLocal.Fill(dsLocal, "Lookup")

            'Clear the TreeView
            ctlToPop.Nodes.Clear()

            strOldParent = "BartholomewXQuill"
            strNewParent = ""

            'Set the flag
            blnFirst = True
            ndGroupBase = New TreeNode
            ndSubGroup = New TreeNode

            'Add the child myTables to the TreeView
            For intCount = 0 To dsLocal.Tables(0).Rows.Count - 1
                'Pick up the data
                With dsLocal.Tables(0).Rows(intCount)

                    'Store the item ID of this product - if it has            
                    'changed, and the previously-written product was
                    'actually cancelled, remove it here
                    strItemID = .Item("ITEM_ID")
                    strItemName = .Item("ITEM_DESC")
                    If blnShowItemIDAndDescription = True Then
                        strItemIDDesc = strItemID & ": " & strItemName
                    ElseIf blnShowItemDescription = True Then
                        strItemIDDesc = strItemName
                    Else
                        strItemIDDesc = strItemID
                    End If

                    strNewParent = .Item("GROUP_DESC")

                    ' The first sorted row becomes the single root node, whatever its GROUP_LEVEL.
                    ' strOldParent's starting value is never compared, because this branch skips
                    ' the comparison.
                    If blnFirst = True Then
                        'This is the base, add it at level 0
                        ndGroupBase = ctlToPop.Nodes.Add(strNewParent, strNewParent, 0, 0)
                        ndGroupBase.Tag = .Item("GROUP_ID")

                        'Turn off the flag
                        blnFirst = False

                        ndArrayMaxDepth(0) = ndGroupBase
                    Else
                        'Add the group to the TreeView
                        If strNewParent <> strOldParent Then
                            ' Each sub group hangs off the last node recorded one level up. For
                            ' example, a level 2 group goes under the most recent level 1 group.
                            ' ndArrayMaxDepth has slots 0 to 3, so GROUP_LEVEL must be 1 to 3 on
                            ' every row after the first. A level 0 or a level above 3 indexes
                            ' outside the array and throws, which the Catch swallows with the tree
                            ' half built.
                            ndSubGroup = ndArrayMaxDepth(.Item("GROUP_LEVEL") - 1).Nodes.Add(strNewParent, strNewParent, 1, 2)
                            ndSubGroup.Tag = .Item("GROUP_ID")
                            ndArrayMaxDepth(.Item("GROUP_LEVEL")) = ndSubGroup
                        End If
                    End If

                    ' Group-only rows have an empty ITEM_ID and add no product node.
                    If strItemID > "" Then
                        ' Items under a sub group go to ndSubGroup, the group most recently
                        ' created. This is correct only while each item row follows its own
                        ' group's header row in the sorted result.
                        If .Item("GROUP_LEVEL") = 0 Then
                            ndProduct = ndGroupBase.Nodes.Add(strItemIDDesc, strItemIDDesc, 3, 4)
                        Else
                            ndProduct = ndSubGroup.Nodes.Add(strItemIDDesc, strItemIDDesc, 3, 4)
                        End If

                        ' The tooltip shows the description only when the node text shows the ID
                        ' alone.
                        If blnShowItemDescription = False And blnShowItemIDAndDescription = False Then
                            ndProduct.ToolTipText = strItemName
                        End If

                        'Build the Tag as fields 0 to 21
                        If blnItemTreeUsesDescriptions = True Then
                            ' Field 0 holds ITEM_ID when the flag is True and the description
                            ' otherwise.
                            strItem(0) = .Item("ITEM_ID") 'ItemID
                        Else
                            strItem(0) = .Item("ITEM_DESC") 'ItemDescription
                        End If
                        strItem(1) = .Item("PRICE") 'Item price
                        strItem(2) = .Item("UOM_CODE") 'Unit of Measure
                        strItem(3) = .Item("TAX_CODE") 'Tax code
                        strItem(4) = .Item("NOMINAL_MASK") 'Nominal mask
                        strItem(5) = .Item("ACCOUNT_MASK") 'Account mask
                        strItem(6) = .Item("L3_ACCOUNT_MASK") 'L3 Account mask
                        strItem(7) = .Item("COMM_REF") 'Commission ref on the item.(SA)
                        strItem(8) = .Item("STOCK_ITEM") 'Stock item flag
                        strItem(9) = .Item("BATCH_TRACKING") 'Batch or no batch tracking?
                        strItem(10) = .Item("UOM_DESCRIPTION") 'UOM description
                        strItem(11) = .Item("UOM_SYMBOL") 'UOM symbol
                        strItem(12) = .Item("DYN_KIT_ITEM") 'Whether to allow when returning e.g.
                        strItem(13) = .Item("COS_NOMINAL_MASK") 'Nominal mask for COS postings
                        strItem(14) = .Item("COS_ACCOUNT_MASK") 'Account mask for COS postings
                        strItem(15) = .Item("RETAIL_PRICE") 'Retail price (used for RS items where RRP is stored in here too
                        strItem(16) = .Item("ITEM_MASS") 'Item mass (used in SA to allow calculation of containers required)
                        strItem(17) = .Item("TO_NOMINAL_MASK") 'Nominal mask for TO postings
                        strItem(18) = .Item("TO_ACCOUNT_MASK") 'Account mask for TO postings
                        strItem(19) = .Item("TO_L3_ACCOUNT_MASK") 'L3 account mask for TO postings
                        strItem(20) = .Item("AVERAGE_PRICE") 'Average price of the item
                        strItem(21) = .Item("BARCODE")
                        ndProduct.Tag = ssArrays.ssConcatenateWithChar(strItem, "|")
                    End If

                    strOldParent = strNewParent

                    strOldItem = strItemID 'Will be the user cancelled string initially, so OK whatever happens here
                End With
            Next

            'Expand the nodes as requested
            If blnExpandRoot = True Then
                ndGroupBase.Expand()
            End If
            If blnExpandAll = True Then
                ctlToPop.ExpandAll()
            End If

            'Clear the object
            adpLocal = Nothing
            dsLocal = Nothing
        Catch exError As Exception
            ' Outside test mode, errors are swallowed. The connection is still closed below. A
            ' failure in Open, before the Try, is not caught here.
            If dl.TestMode Then MessageBox.Show(exError.Message)
        End Try

        'Close all connections
        conLocal.Close()

    End Sub

    ''' <summary>
    ''' Populates a combo with batches for the selected item.
    ''' </summary>
    ''' <param name="dl">database logon object containing the connection string</param>
    ''' <param name="strItem">id of item for which batches are required</param>
    ''' <param name="blnActiveOnly">flag denoting whether only active batches should be used</param>
    ''' <param name="strBatchName">description of type of batch (batch/serial)</param>
    ''' <param name="blnWithLocAndQty">flag denoting whether location and quantity should be displayed in dropdown</param>
    ''' <param name="blnOptional">flag denoting whether "no batch" option should be included</param>
    ''' <remarks>Note that the CODE for the "no batch" row is set to zero - this means the row is always selected first if in
    ''' sort order. This appears to be a bug, except that all instances of this routine always return the "no batch" record as
    ''' the first (and only) record where called! So we're OK at present!!!</remarks>
    ''' <remarks>amended 150507 - added optional parameter strLocation to return batches with a quantity greater than zero in a specified location - used for 'repeat issue' in Mfg.</remarks>
    ''' <remarks>amended 250709 - added optional parameter strStandardBatch for Quality Control to allow the population of the 
    ''' Standard Batches combo on the Process Q tab in Batch Results. Note that this option default to "", and displays the ITEM_BATCHES records. 
    ''' If this is populated with an ID, then the routine will return standard batches (M_STANDARD_BATCHES table) instead, without 
    ''' filtering on the strItem parameter passed to the routine.
    ''' </remarks>
    ''' <remarks>amended 120216 - added optional Boolean parameter blnWithQty to return ONLY records with a quantity greater than zero, regardless of the location. Used in SA and PUR.
    ''' Made necessary because the SQL creates booleans depending on the module from which the routine is called
    ''' </remarks>
    Public Shared Sub PopulateBatchCombo(ByVal dl As clsDatabaseLogon, _
        ByVal strItem As String, _
        ByVal blnActiveOnly As Boolean, _
        ByVal strBatchName As String, _
        ByVal blnWithLocAndQty As Boolean, _
        ByVal blnOptional As Boolean, _
        Optional ByVal ctlToPop As ComboBox = Nothing, _
        Optional ByVal dgvCtlToPop As DataGridViewComboBoxCell = Nothing, _
        Optional ByVal strLocation As String = "", _
        Optional ByVal blnWithQty As Boolean = False, _
        Optional ByVal strStandardBatch As String = "")

        Dim conLocal As New SqlConnection
        Dim strSQL As String

        'records are returned in code order - first, EXCEPT the "no batch" row.
        'This is set to zero, meaning the [none] row is the one to get chosen.
        'This appears to be a BUG - but all calls to this routine always return
        'the actual "no batch" record as the first (and only) record anyway! 
        'So we're OK at present!!!
        Dim intSelect As Short = 0
        Dim blnOptionalFlag As Boolean = False

        ' The first column ranks the rows for ORDER BY 1, 3. The prompt (0) comes first, then
        ' [none] (1), then batches (2) ordered by description.
        strSQL = "SELECT 2," & vbCrLf
        strSQL = strSQL & " IB.BATCH_NO AS CODE," & vbCrLf

        ' With the flag on, each row reads "batch: qty @ location description (location code)". A
        ' missing location description makes the whole text NULL under SQL Server's default null
        ' concatenation.
        If blnWithLocAndQty = True Then
            strSQL = strSQL & " IB.BATCH_NO" & vbCrLf
            strSQL = strSQL & " + ': '" & vbCrLf
            strSQL = strSQL & " + CAST(BSB.QUANTITY AS VARCHAR)" & vbCrLf
            strSQL = strSQL & " + ' @ '" & vbCrLf
            strSQL = strSQL & " + (SELECT DESCRIPTION FROM DSDBA.STOCK_LOCATIONS" & vbCrLf
            strSQL = strSQL & " WHERE STOCK_LOCATION = BSB.STOCK_LOCATION" & vbCrLf
            strSQL = strSQL & " AND BSB.COMPANY = @COMPANY)" & vbCrLf
            strSQL = strSQL & " + ' ('" & vbCrLf
            strSQL = strSQL & " + BSB.STOCK_LOCATION" & vbCrLf
            strSQL = strSQL & " + ')'" & vbCrLf
            strSQL = strSQL & " AS DESCRIPTION" & vbCrLf
        Else
            strSQL = strSQL & " IB.BATCH_NO AS DESCRIPTION" & vbCrLf
        End If

        'added 250709 for QC use
        If strStandardBatch <> "" Then
            ' Only whether strStandardBatch is empty matters. Its value never reaches the SQL, and
            ' the item filter is dropped.
            strSQL = strSQL & " FROM PCSDBA.M_STANDARD_BATCHES IB" & vbCrLf
        Else
            strSQL = strSQL & " FROM DSDBA.ITEM_BATCHES IB" & vbCrLf
        End If

        ' A location limits the list to batches with a balance row at that location. blnWithQty
        ' further limits it to balances above zero.
        If strLocation <> "" Then
            'WANT JUST THOSE FOR THIS STOCK LOCATION WITH AVAILABLE QUANTITY FOR ISSUE TO PROD
            strSQL = strSQL & " INNER JOIN DSDBA.BATCH_STOCK_BAL BSB" & vbCrLf
            strSQL = strSQL & " ON IB.COMPANY = BSB.COMPANY" & vbCrLf
            strSQL = strSQL & " AND IB.ITEM_ID = BSB.ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND IB.BATCH_NO = BSB.BATCH_NO" & vbCrLf
            strSQL = strSQL & " WHERE IB.COMPANY = @COMPANY" & vbCrLf
            'added 250709 for QC use
            If strStandardBatch = "" Then
                strSQL = strSQL & " AND BSB.ITEM_ID = @ITEM" & vbCrLf
            End If
            strSQL = strSQL & " AND BSB.STOCK_LOCATION = @LOCATION" & vbCrLf
            If blnWithQty = True Then
                strSQL = strSQL & " AND BSB.QUANTITY > 0 " & vbCrLf
            End If
        Else
            'WANT BATCHES AND, OPTIONALLY, LOCS FOR SPECIFED ITEM (SA, PU, LO MODULES)
            If blnWithLocAndQty = True Then
                strSQL = strSQL & " INNER JOIN DSDBA.BATCH_STOCK_BAL BSB" & vbCrLf
                strSQL = strSQL & " ON IB.COMPANY = BSB.COMPANY" & vbCrLf
                strSQL = strSQL & " AND IB.ITEM_ID = BSB.ITEM_ID" & vbCrLf
                strSQL = strSQL & " AND IB.BATCH_NO = BSB.BATCH_NO" & vbCrLf
                strSQL = strSQL & " WHERE IB.COMPANY = @COMPANY" & vbCrLf
                'added 250709 for QC use
                If strStandardBatch = "" Then
                    strSQL = strSQL & " AND BSB.ITEM_ID = @ITEM" & vbCrLf
                End If
                If blnWithQty = True Then
                    strSQL = strSQL & " AND BSB.QUANTITY > 0 " & vbCrLf
                End If
            Else
                'JUST BATCHES FOR SPECIFIED ITEM
                strSQL = strSQL & " WHERE IB.COMPANY = @COMPANY" & vbCrLf
                'added 250709 for QC use
                If strStandardBatch = "" Then
                    strSQL = strSQL & " AND IB.ITEM_ID = @ITEM" & vbCrLf
                End If
            End If
        End If

        ' The status check is on the batch table. Balance rows have no status test.
        If blnActiveOnly = True Then
            'CAN NO LONGER RETURN WHOLESALE BATCHES!
            strSQL = strSQL & " AND IB.STATUS = 'A'" & vbCrLf
        End If

        ' The [none] row uses the text itself as its code.
        If blnOptional Then
            strSQL = strSQL & " UNION" & vbCrLf
            strSQL = strSQL & " SELECT 1," & vbCrLf
            strSQL = strSQL & " '[none]'," & vbCrLf
            strSQL = strSQL & " '[none]'" & vbCrLf
            intSelect = intSelect + 1
        End If
        strSQL = strSQL & " UNION" & vbCrLf
        strSQL = strSQL & " SELECT 0," & vbCrLf
        ' 'XXXX' is the prompt's code. A grid cell is always set to it below.
        strSQL = strSQL & " 'XXXX'," & vbCrLf
        strSQL = strSQL & " '<Select ' + @BATCH_NAME + '>'" & vbCrLf
        intSelect = intSelect + 1
        strSQL = strSQL & " ORDER BY 1, 3" & vbCrLf

        conLocal.ConnectionString = dl.ConnectString

        'Open connection
        conLocal.Open()
        Try

        'Create the objects
        Dim cmdLocal As New SqlCommand(strSQL, conLocal)
        cmdLocal.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
        cmdLocal.Parameters.AddWithValue("@ITEM", If(strItem, ""))
        cmdLocal.Parameters.AddWithValue("@LOCATION", If(strLocation, ""))
        cmdLocal.Parameters.AddWithValue("@BATCH_NAME", If(strBatchName, ""))

        Dim adpLocal As New SqlDataAdapter
        Dim dsLocal As New DataSet("dsLookup")
        adpLocal.SelectCommand = cmdLocal

        'Tell the DataAdapter to Fill the DataSet
        adpLocal.Fill(dsLocal, "Lookup")

        'Have we added a blank row?
        If dsLocal.Tables(0).Rows.Count = intSelect + 1 Then
            'Yes we have - get the selecteditem to be the blank row
            blnOptionalFlag = True
        End If

        'Set the DisplayMember and ValueMember properties
        'for the ComboBox so it can retrieve the RFC code
        'when the user selects an item from the list
        If dgvCtlToPop Is Nothing Then
            ' ctlToPop must be supplied when no grid cell is given. Errors here are not caught.
            ' Clearing DataSource first drops the old binding before the new table is attached.
            ' CODE and DESCRIPTION are the column aliases in the query.
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = dsLocal.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
        Else
            dgvCtlToPop.DataSource = Nothing
            dgvCtlToPop.DataSource = dsLocal.Tables(0)
            dgvCtlToPop.ValueMember = "CODE"
            dgvCtlToPop.DisplayMember = "DESCRIPTION"
        End If

        'Clear the object
        adpLocal = Nothing
        dsLocal = Nothing

        ' The bound table stays referenced by the control after the connection closes and dsLocal
        ' is released.
        Finally
            conLocal.Close()
        End Try

        Try
            'Set the selected index to either 0 or the optional row as required
            If dgvCtlToPop Is Nothing Then
                If blnOptionalFlag Then
                    ctlToPop.SelectedIndex = intSelect
                Else
                    ctlToPop.SelectedIndex = 0
                End If
            Else
                dgvCtlToPop.Value = "XXXX"
            End If
        Catch exError As Exception
            ' If the index cannot be set, the combo is left with no selection or an empty cell
            ' value.
            If dgvCtlToPop Is Nothing Then
                ctlToPop.SelectedIndex = -1
            Else
                dgvCtlToPop.Value = ""
            End If
        End Try

    End Sub

    Private Shared Function GroupNameParamList(ByVal strFilter As String) As String
        Dim strNames() As String = strFilter.Split("|"c)
        Dim strParams(strNames.Length - 1) As String
        For intIdx As Integer = 0 To strNames.Length - 1
            strParams(intIdx) = "@GROUP_NAME_" & intIdx
        Next
        Return "(" & String.Join(", ", strParams) & ")"
    End Function

End Class
