Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports FenbeNix.Common.BaseUtilities
Imports FenbeNix.Common.EnumUtilities
Partial Public Class clsTaltavelLookups

#Region "Stock at Location Clauses"
#Region "Order Outstanding"
	''' <summary>
	''' Returns an " AND ..." tail for a query that joins DOCUMENTS D to DOCUMENT_ITEMS DI, keeping
	''' purchase-order lines that still have quantity due. The account filters are added only when
	''' non-empty. A Nothing argument stays Nothing after escaping and compares equal to "" in VB,
	''' so it adds no filter either.
	''' </summary>
	Public Shared Function SubClauseOS_PO(ByVal blnIncPurchReturns As Boolean, ByVal blnIncUnAuth As Boolean, Optional ByVal strAccount As String = "", Optional ByVal strExcAccount As String = "") As String

		strAccount = EscapeSqlLiteral(strAccount)
		strExcAccount = EscapeSqlLiteral(strExcAccount)

		' Common SubClause For All Purch Orders.
		Dim strTemp As String = " AND D.DOCUMENT_TYPE = 'PO'" & vbNewLine
		'1. Qty > Del Qty (or Del Qty + Ret Qty, if Purch Returns required).
		strTemp &= " AND DI.QUANTITY > (ISNULL(DI.DELIVERED_QUANTITY,0)" & vbNewLine
		' Adding RETURNED_QUANTITY makes the test stricter. With ordered 10, delivered 8 and
		' returned 2, the line passes without the flag (10 > 8) but fails with it (10 > 10).
		If blnIncPurchReturns = True Then
			strTemp &= " + ISNULL(DI.RETURNED_QUANTITY,0)" & vbNewLine
		End If
		' Closes the bracketed total whether or not the returns term was added, so the parentheses
		' balance in both cases.
		strTemp &= " )" & vbNewLine
		'2. Sts = 'AO', 'PD', 'PS' (or = 'UO', if Unauth OO's required).
		If blnIncUnAuth = True Then
			strTemp &= " AND D.STATUS IN ('UO','AO','PD','PS')" & vbNewLine
		Else
			strTemp &= " AND D.STATUS IN ('AO','PD','PS')" & vbNewLine
		End If
		'3. Detail Sts not in ZZ or D, and Complete (isnull) = N.
		strTemp &= " AND DI.STATUS NOT IN ('ZZ','D')" & vbNewLine
		' No line break follows this condition, but the account conditions below begin with a
		' space, so the tokens stay separate.
		strTemp &= " AND ISNULL(DI.COMPLETE,'N') = 'N'"

		If strAccount <> "" Then
			strTemp &= " AND D.ACCOUNT = '" & strAccount & "'" & vbNewLine
		End If

		' Inclusion and exclusion can both be given. If they name the same account, the two
		' conditions contradict each other and no rows match.
		If strExcAccount <> "" Then
			strTemp &= " AND D.ACCOUNT <> '" & strExcAccount & "'" & vbNewLine
		End If

		SubClauseOS_PO = strTemp

	End Function

	''' <summary>
	''' Works-order counterpart of SubClauseOS_PO. It tests the stored OUTSTANDING_QTY instead of
	''' computing quantity minus delivered, and it has no returns or account options.
	''' </summary>
	Public Shared Function SubClauseOS_WO(ByVal blnIncUnAuth As Boolean) As String

		' Common SubClause For All For All Wks Orders.
		Dim strTemp As String = " AND D.DOCUMENT_TYPE = 'WO'" & vbNewLine
		'1. Outstanding_qty > 0.
		strTemp &= " AND DI.OUTSTANDING_QTY > 0" & vbNewLine
		'2. Sts = 'A', 'IP'(or = 'UA','A','IP', if Unauth WOs required).
		If blnIncUnAuth = True Then
			strTemp &= " AND D.STATUS IN ('UA','A','IP')" & vbNewLine
		Else
			strTemp &= " AND D.STATUS IN ('A','IP')" & vbNewLine
		End If
		'3. Detail Sts not in ZZ or D, and Complete (isnull) = N.
		strTemp &= " AND DI.STATUS NOT IN ('ZZ','D')" & vbNewLine
		strTemp &= " AND ISNULL(DI.COMPLETE,'N') = 'N'"

		SubClauseOS_WO = strTemp

	End Function

	''' <summary>
	''' Tail for unauthorised transfers arriving at one location: the destination D.STOCK_LOCATION
	''' must equal it and the source must differ. A transfer from a location to itself is therefore
	''' counted neither here nor by SubClauseOS_UA_TF_OUT.
	''' </summary>
	Public Shared Function SubClauseOS_UA_TF_IN(ByVal strToLocation As String) As String

		strToLocation = EscapeSqlLiteral(strToLocation)

		' Common SubClause For All Incoming "UnAuth TFs". 
		Dim strTemp As String = " AND D.DOCUMENT_TYPE = 'TF'" & vbNewLine
        'TF Status = UA.
        strTemp &= " AND D.STATUS = 'UA'" & vbNewLine
		'TF Detail Status = "Outstanding" only
		strTemp &= " AND DI.STATUS = 'T'" & vbNewLine
		'Only from TFs TO Specific Location.  
		strTemp &= " AND D.STOCK_LOCATION = '" & strToLocation & "'"
        'Exclude TFs FROM Specific Location.
        strTemp &= " AND D.TRANSF_FROM_LOC <> '" & strToLocation & "'"

        SubClauseOS_UA_TF_IN = strTemp

	End Function

	''' <summary>
	''' Mirror of the incoming version, with the source and destination columns swapped: the source
	''' must be the given location and the destination somewhere else.
	''' </summary>
	Public Shared Function SubClauseOS_UA_TF_OUT(ByVal strFromLocation As String) As String

		strFromLocation = EscapeSqlLiteral(strFromLocation)

		' Common SubClause For All Outgoing "UnAuth TFs". 
		Dim strTemp As String = " AND D.DOCUMENT_TYPE = 'TF'" & vbNewLine
		'TF Status = UA
		strTemp &= " AND D.STATUS = 'UA'" & vbNewLine
		'TF Detail Status = "Outstanding" only.
		strTemp &= " AND DI.STATUS = 'T'" & vbNewLine
		'Only from TFs FROM Specific Location. 
		strTemp &= " AND D.TRANSF_FROM_LOC = '" & strFromLocation & "'"
        'Exclude TFs TO Specific Location. 
        strTemp &= " AND D.STOCK_LOCATION <> '" & strFromLocation & "'"

        SubClauseOS_UA_TF_OUT = strTemp

	End Function


	''' <summary>
	''' Returns a parenthesised scalar subquery that sums STOCK_BALANCE quantities for the outer MI
	''' item and company, or 0 when no balance rows match. The location and parent filters apply
	''' only when non-empty. ExcludeLoc turns both of them from equality to inequality together, so
	''' "stock everywhere except X" is ExcludeLoc = True with strLocation = X.
	''' </summary>
	Public Shared Function ClauseStockAtLoc(ByVal strCompany As String, ByVal blnIncludePlatedVersions As Boolean, Optional ByVal strLocation As String = "", Optional ByVal strParentLocation As String = "", Optional ByVal ExcludeLoc As Boolean = False, Optional ByVal strUseQuarantineStock As String = "N") As String

		strCompany = EscapeSqlLiteral(strCompany)
		strLocation = EscapeSqlLiteral(strLocation)
		strParentLocation = EscapeSqlLiteral(strParentLocation)

		Dim strTemp As String = "(SELECT ISNULL(SUM(SB.QUANTITY),0)" & vbNewLine
		strTemp &= " FROM DSDBA.STOCK_BALANCE SB," & vbNewLine
		strTemp &= " DSDBA.STOCK_LOCATIONS SL" & vbNewLine
		strTemp &= " WHERE SB.COMPANY = SL.COMPANY" & vbNewLine
		strTemp &= " AND SB.STOCK_LOCATION = SL.STOCK_LOCATION" & vbNewLine
		strTemp &= " AND SB.COMPANY = MI.COMPANY" & vbNewLine
		' Only the exact value "Y" removes quarantine locations from the sum. The default "N", or
		' any other value, keeps them in.
		If strUseQuarantineStock = "Y" Then
			strTemp &= " AND SB.STOCK_LOCATION NOT IN" & vbNewLine
			strTemp &= " (SELECT STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS" & vbNewLine
			strTemp &= " WHERE QUARANTINE_LOCATION = 'Y')" & vbNewLine
		End If
		If blnIncludePlatedVersions = True Then
			' With plated versions, the list holds the MI item itself plus one built ID per active
			' type-1 element value. Each built ID is the text up to and including the first
			' DYNAMIC_ITEM_SEP, then the element value, the separator again, and the rest of the
			' ID. For "AB-12" with separator "-" and value "GL", this gives "AB-GL-12". If the
			' separator is absent, CHARINDEX returns 0 and the built ID becomes value + separator
			' + the whole original ID.
			strTemp &= " AND SB.ITEM_ID IN (SELECT MI.ITEM_ID UNION SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
			strTemp &= " + ELEMENT_VALUE" & vbNewLine
			strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
			strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
			strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
			strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
			strTemp &= " AND STATUS = 'A')" & vbNewLine
		Else
			strTemp &= " AND SB.ITEM_ID = MI.ITEM_ID" & vbNewLine
		End If
		' Company is matched both through the MI.COMPANY correlation and against the literal
		' argument, so if the two differ the sum is 0.
		strTemp &= " AND SB.COMPANY = '" & strCompany & "'" & vbNewLine
		If strLocation <> "" Then
			If ExcludeLoc = True Then
				strTemp &= " AND SL.STOCK_LOCATION <> '" & strLocation & "'" & vbNewLine
			Else
				strTemp &= " AND SL.STOCK_LOCATION = '" & strLocation & "'" & vbNewLine
			End If
		End If
		If strParentLocation <> "" Then
			If ExcludeLoc = True Then
				strTemp &= " AND SL.PARENT_LOCATION <> '" & strParentLocation & "'" & vbNewLine
			Else
				strTemp &= " AND SL.PARENT_LOCATION = '" & strParentLocation & "'" & vbNewLine
			End If
		End If
		' Closing the subquery makes the fragment one numeric expression that callers can add,
		' subtract or select.
		strTemp &= ")"

		ClauseStockAtLoc = strTemp

	End Function

	''' <summary>
	''' Returns outstanding sales on the plated variants of the MI item, plus optional component
	''' demand, minus stock of those same variants. The base item itself is not in these lists. A
	''' positive result means demand exceeds stock: 15 outstanding against 10 held gives 5. Location
	''' arguments filter only the stock part; the order sums cover the whole company.
	''' </summary>
	Public Shared Function ClauseOOCPlatedNIS(ByVal strCompany As String, ByVal blnLicenceDK As Boolean, ByVal blnIncSalesReturns As Boolean, ByVal blnIncUnAuth As Boolean, Optional ByVal strLocation As String = "", Optional ByVal strParentLocation As String = "", Optional ByVal ExcludeLoc As Boolean = False) As String

		strCompany = EscapeSqlLiteral(strCompany)
		strLocation = EscapeSqlLiteral(strLocation)
		strParentLocation = EscapeSqlLiteral(strParentLocation)

		' Stock OOC for Plated Variants (NIS from their respective Non-Plated Items, including Plated Versions) - Void WIPs.
		Dim strTemp As String = "(SELECT ISNULL((SELECT ISNULL(SUM(DI.QUANTITY" & vbNewLine
		strTemp &= " - ISNULL(DI.DELIVERED_QUANTITY,0)" & vbNewLine
		' With returns included, returned quantity is added back to the outstanding amount:
		' ordered 10, delivered 7, returned 2 gives 5. The same flag is also passed on to
		' SubClauseOS_SO.
		If blnIncSalesReturns = True Then
			strTemp &= " + ISNULL(DI.RETURNED_QUANTITY,0)" & vbNewLine
		End If
		strTemp &= " ),0)" & vbNewLine
		strTemp &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
		strTemp &= " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
		strTemp &= " ON D.COMPANY = DI.COMPANY" & vbNewLine
		strTemp &= " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbNewLine
		strTemp &= " WHERE D.COMPANY = '" & strCompany & "'" & vbNewLine
		strTemp &= " AND DI.ITEM_ID IN (SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
		strTemp &= " + ELEMENT_VALUE" & vbNewLine
		strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
		strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
		strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
		strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
		strTemp &= " AND STATUS = 'A')" & vbNewLine
		' The sales-order subclause text goes inside the inner SELECT, before the "),0))" that
		' closes the SUM, both ISNULL calls and the outer bracket.
		strTemp &= clsTaltavelLookups.SubClauseOS_SO(blnIncSalesReturns, blnIncUnAuth) & "),0))"

		If blnLicenceDK = True Then
			strTemp &= vbNewLine
			' For blnLicenceDK, each line's undelivered fraction is applied to its component rows
			' and counted against the component's SOURCE_ITEM_ID. A line of 10 with 4 delivered
			' and a component quantity of 20 contributes 6 / 10 * 20 = 12. Returned quantity is
			' not part of this term.
			strTemp &= " + (SELECT ISNULL((SELECT ISNULL(SUM((DI.QUANTITY" & vbNewLine
			strTemp &= " - ISNULL(DI.DELIVERED_QUANTITY,0))" & vbNewLine
			strTemp &= " / DI.QUANTITY * DIC.QUANTITY),0)" & vbNewLine
			strTemp &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
			strTemp &= " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
			strTemp &= " ON DI.COMPANY = D.COMPANY" & vbNewLine
			strTemp &= " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
			strTemp &= " INNER JOIN DSDBA.DOC_ITEM_COMPS DIC" & vbNewLine
			strTemp &= " ON DIC.COMPANY = DI.COMPANY" & vbNewLine
			strTemp &= " AND DIC.DOCUMENT_NO = DI.DOCUMENT_NO" & vbNewLine
			strTemp &= " AND DIC.ITEM_ID = DI.ITEM_ID" & vbNewLine
			strTemp &= " AND DIC.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbNewLine
			strTemp &= " WHERE D.COMPANY = '" & strCompany & "'" & vbNewLine
			strTemp &= " AND DIC.SOURCE_ITEM_ID IN (SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
			strTemp &= " + ELEMENT_VALUE" & vbNewLine
			strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
			strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
			strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
			strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
			strTemp &= " AND STATUS = 'A')" & vbNewLine
			strTemp &= clsTaltavelLookups.SubClauseOS_SO(blnIncSalesReturns, blnIncUnAuth) & "),0))"
		End If

		' Subtracts stock held under the same built variant IDs. It uses the same filters as
		' ClauseStockAtLoc's plated branch, but without the base item or the quarantine option.
		strTemp &= " - (SELECT ISNULL(SUM(SB.QUANTITY),0)" & vbNewLine
		strTemp &= " FROM DSDBA.STOCK_BALANCE SB," & vbNewLine
		strTemp &= " DSDBA.STOCK_LOCATIONS SL" & vbNewLine
		strTemp &= " WHERE SB.COMPANY = SL.COMPANY" & vbNewLine
		strTemp &= " AND SB.STOCK_LOCATION = SL.STOCK_LOCATION" & vbNewLine
		strTemp &= " AND SB.COMPANY = MI.COMPANY" & vbNewLine
		strTemp &= " AND SB.ITEM_ID IN (SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
		strTemp &= " + ELEMENT_VALUE" & vbNewLine
		strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
		strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
		strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
		strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
		strTemp &= " AND STATUS = 'A')" & vbNewLine
		strTemp &= " AND SB.COMPANY = '" & strCompany & "'" & vbNewLine
		If strLocation <> "" Then
			If ExcludeLoc = True Then
				strTemp &= " AND SL.STOCK_LOCATION <> '" & strLocation & "'" & vbNewLine
			Else
				strTemp &= " AND SL.STOCK_LOCATION = '" & strLocation & "'" & vbNewLine
			End If
		End If
		If strParentLocation <> "" Then
			If ExcludeLoc = True Then
				strTemp &= " AND SL.PARENT_LOCATION <> '" & strParentLocation & "'" & vbNewLine
			Else
				strTemp &= " AND SL.PARENT_LOCATION = '" & strParentLocation & "'" & vbNewLine
			End If
		End If
		strTemp &= ")"

		ClauseOOCPlatedNIS = strTemp

	End Function

	''' <summary>
	''' Sales demand for the MI item, optionally widened to its plated versions, with the same
	''' optional component term as ClauseOOCPlatedNIS. It has no stock subtraction and no location
	''' filters.
	''' </summary>
	Public Shared Function ClauseOOC(ByVal strCompany As String, ByVal blnIncludePlatedVersions As Boolean, ByVal blnLicenceDK As Boolean, ByVal blnIncSalesReturns As Boolean, ByVal blnIncUnAuth As Boolean) As String

		strCompany = EscapeSqlLiteral(strCompany)

		Dim strTemp As String = "(SELECT ISNULL((SELECT ISNULL(SUM(DI.QUANTITY" & vbNewLine
		strTemp &= " - ISNULL(DI.DELIVERED_QUANTITY,0)" & vbNewLine
		If blnIncSalesReturns = True Then
			strTemp &= " + ISNULL(DI.RETURNED_QUANTITY,0)" & vbNewLine
		End If
		strTemp &= " ),0)" & vbNewLine
		strTemp &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
		strTemp &= " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
		strTemp &= " ON D.COMPANY = DI.COMPANY" & vbNewLine
		strTemp &= " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbNewLine
		strTemp &= " WHERE D.COMPANY = '" & strCompany & "'" & vbNewLine

		If blnIncludePlatedVersions = True Then
			strTemp &= " AND DI.ITEM_ID IN (SELECT MI.ITEM_ID UNION SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
			strTemp &= " + ELEMENT_VALUE" & vbNewLine
			strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
			strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
			strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
			strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
			strTemp &= " AND STATUS = 'A')" & vbNewLine
		Else
			strTemp &= " AND DI.ITEM_ID = MI.ITEM_ID" & vbNewLine
		End If
		' Lines flagged DYN_KIT_ITEM = 'Y' are left out of the direct sum. A NULL flag is read as
		' 'N', so those lines stay in.
		strTemp &= " AND ISNULL(DI.DYN_KIT_ITEM,'N') <> 'Y'" & vbNewLine
		strTemp &= clsTaltavelLookups.SubClauseOS_SO(blnIncSalesReturns, blnIncUnAuth) & "),0))"

        If blnLicenceDK = True Then
            strTemp &= vbNewLine
            strTemp &= " + (SELECT ISNULL((SELECT ISNULL(SUM((DI.QUANTITY" & vbNewLine
            strTemp &= " - ISNULL(DI.DELIVERED_QUANTITY,0))" & vbNewLine
            strTemp &= " / DI.QUANTITY * DIC.QUANTITY),0)" & vbNewLine
            strTemp &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
            strTemp &= " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
            strTemp &= " ON DI.COMPANY = D.COMPANY" & vbNewLine
            strTemp &= " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
            strTemp &= " INNER JOIN DSDBA.DOC_ITEM_COMPS DIC" & vbNewLine
            strTemp &= " ON DIC.COMPANY = DI.COMPANY" & vbNewLine
            strTemp &= " AND DIC.DOCUMENT_NO = DI.DOCUMENT_NO" & vbNewLine
            strTemp &= " AND DIC.ITEM_ID = DI.ITEM_ID" & vbNewLine
            strTemp &= " AND DIC.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbNewLine
            strTemp &= " WHERE D.COMPANY = '" & strCompany & "'" & vbNewLine

            ' The component term switches between the item-plus-variants list and the single item
            ' in step with the direct term, so both halves count the same set of item IDs.
            If blnIncludePlatedVersions = True Then
                strTemp &= " AND DIC.SOURCE_ITEM_ID IN (SELECT MI.ITEM_ID UNION SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
                strTemp &= " + ELEMENT_VALUE" & vbNewLine
                strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
                strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
                strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
                strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
                strTemp &= " AND STATUS = 'A')" & vbNewLine
            Else
                strTemp &= " AND DIC.SOURCE_ITEM_ID = MI.ITEM_ID" & vbNewLine
            End If

            strTemp &= clsTaltavelLookups.SubClauseOS_SO(blnIncSalesReturns, blnIncUnAuth) & "),0))"
        End If

		ClauseOOC = strTemp

	End Function

	Public Shared Function ClauseATW(ByVal strCompany As String, ByVal blnIncludePlatedVersions As Boolean, ByVal blnIncUnAuth As Boolean) As String

		strCompany = EscapeSqlLiteral(strCompany)

		' Each SUM is wrapped in ISNULL because SUM over no rows is NULL. Without the wrapper, an
		' item with no works-order allocations would make the whole sum with the provisional term
		' NULL instead of a number.
		Dim strTemp As String = "(SELECT ISNULL((SELECT SUM(QUANTITY)" & vbNewLine
		strTemp &= " FROM DSDBA.WORKS_ORDER_ALLOCS" & vbNewLine
		strTemp &= " WHERE COMPANY = I.COMPANY" & vbNewLine

		If blnIncludePlatedVersions = True Then
			' The company literal is used only to look up the separator. The allocation rows
			' themselves are filtered by I.COMPANY.
			strTemp &= " AND ITEM_ID IN (SELECT I.ITEM_ID UNION SELECT SUBSTRING(I.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),I.ITEM_ID,1))" & vbNewLine
			strTemp &= " + ELEMENT_VALUE" & vbNewLine
			strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
			strTemp &= " + SUBSTRING(I.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),I.ITEM_ID,1)+1,LEN(I.ITEM_ID))" & vbNewLine
			strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
			strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
			strTemp &= " AND STATUS = 'A')" & vbNewLine
		Else
			strTemp &= " AND ITEM_ID = I.ITEM_ID" & vbNewLine
		End If

		strTemp &= "),0))" & vbNewLine

		If blnIncUnAuth = True Then
			strTemp &= " + (SELECT ISNULL((SELECT SUM(QUANTITY)" & vbNewLine
			strTemp &= " FROM DSDBA.PROVISIONAL_ALLOCS" & vbNewLine
			strTemp &= " WHERE COMPANY = I.COMPANY" & vbNewLine
			If blnIncludePlatedVersions = True Then
				strTemp &= " AND ITEM_ID IN (SELECT I.ITEM_ID UNION SELECT SUBSTRING(I.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),I.ITEM_ID,1))" & vbNewLine
				strTemp &= " + ELEMENT_VALUE" & vbNewLine
				strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
				strTemp &= " + SUBSTRING(I.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),I.ITEM_ID,1)+1,LEN(I.ITEM_ID))" & vbNewLine
				strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
				strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
				strTemp &= " AND STATUS = 'A')" & vbNewLine
			Else
				strTemp &= " AND ITEM_ID = I.ITEM_ID" & vbNewLine
			End If
			strTemp &= "),0))" & vbNewLine
		End If

        ClauseATW = strTemp

	End Function

	''' <summary>On Any_Item_Enquiry.aspx, to avoid unnecessary Multiplication, IF Plating AND NO Finishing-Orders THEN strUseFinishingOrders = "Y".</summary>
	''' <param name="strUseFinishingOrders">On Any Screen which includes JOIN on DSDBA.ITEMS prefixed by MI. with list on Stock_Levels MUST BE "Y", ELSE if having only Items AND Descr. on List THEN strUseFinishingOrders = "N".</param>
	Public Shared Function ClauseATP(ByVal strUseFinishingOrders As String, ByVal blnIncUnAuth As Boolean, Optional ByVal blnItemEnq As Boolean = False) As String

		' Starts as the literal 0, so every flag combination still yields a valid numeric
		' expression. Only strUseFinishingOrders = "Y" together with blnIncUnAuth replaces it with
		' a subquery.
		Dim strTemp As String = " 0"

		' Allocated To Plating Quantity
		' As Per Improvement Log ID 480 in System Improvements.XLS.
		If strUseFinishingOrders = "Y" Then
			If blnIncUnAuth = True Then
				strTemp = "(SELECT ISNULL((SELECT SUM(ISSUE_QUANTITY)" & vbNewLine
				strTemp &= " FROM PCSDBA.D_DOCUMENT_ITEM_FINISHING" & vbNewLine
				If blnItemEnq = True Then
					strTemp &= " WHERE COMPANY = I.COMPANY" & vbNewLine
					strTemp &= " AND ISSUE_ITEM_ID = I.ITEM_ID" & vbNewLine
				Else
					strTemp &= " WHERE COMPANY = MI.COMPANY" & vbNewLine
					strTemp &= " AND ISSUE_ITEM_ID = MI.ITEM_ID" & vbNewLine
				End If
				' Keeps finishing rows whose issue document has status 'UA' and whose
				' GRN_DOCUMENT_NO is exactly ''. A NULL GRN_DOCUMENT_NO does not equal '', so such
				' rows are excluded.
				strTemp &= " AND (SELECT STATUS FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = ISSUE_DOCUMENT_NO) = 'UA'" & vbNewLine
				strTemp &= " AND GRN_DOCUMENT_NO = ''),0))" & vbNewLine
			End If
		End If

		ClauseATP = strTemp

	End Function

	''' <summary>
	''' Purchase quantity still due on qualifying order lines for MI.ITEM_ID: ordered 10 with 4
	''' delivered contributes 6. Empty account arguments are passed to the subclause, so every
	''' account is included.
	''' </summary>
	Public Shared Function ClauseOOS(ByVal blnIncPurchReturns As Boolean, ByVal blnIncUnAuth As Boolean, Optional ByVal strAccount As String = "", Optional ByVal strExcAccount As String = "") As String

		' All Purchases OO's.
		Dim strTemp As String = "(SELECT ISNULL((SELECT ISNULL(SUM(QUANTITY" & vbNewLine
		strTemp &= " - ISNULL(DI.DELIVERED_QUANTITY,0)" & vbNewLine

		If blnIncPurchReturns = True Then
			strTemp &= " + ISNULL(DI.RETURNED_QUANTITY,0)" & vbNewLine
		End If
		strTemp &= " ),0)" & vbNewLine
		strTemp &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
		strTemp &= " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
		strTemp &= " ON DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
		strTemp &= " AND DI.COMPANY = D.COMPANY" & vbNewLine
		strTemp &= " WHERE ITEM_ID = MI.ITEM_ID" & vbNewLine
		strTemp &= SubClauseOS_PO(blnIncPurchReturns, blnIncUnAuth, "", "") & "),0))"

		ClauseOOS = strTemp

	End Function

	''' <summary>
	''' Sums OUTSTANDING_QTY over the works-order lines that SubClauseOS_WO accepts for MI.ITEM_ID.
	''' Because the subclause requires a value above 0, no line lowers the total.
	''' </summary>
	Public Shared Function ClauseOOW(ByVal blnIncUnAuth As Boolean) As String

		' Outstanding on Works_Orders : Subclause limited to Other Factors which may Influence the selection.
		Dim strTemp As String = "(SELECT ISNULL((SELECT ISNULL(SUM(OUTSTANDING_QTY),0)" & vbNewLine
		strTemp &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
		strTemp &= " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
		strTemp &= " ON DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
		strTemp &= " AND DI.COMPANY = D.COMPANY" & vbNewLine
		strTemp &= " WHERE ITEM_ID = MI.ITEM_ID" & vbNewLine
		strTemp &= SubClauseOS_WO(blnIncUnAuth) & "),0))"

		ClauseOOW = strTemp

	End Function


	Public Shared Function ClauseOOP(ByVal strCompany As String, ByVal blnIncludePlatedVersions As Boolean, Optional ByVal blnItemEnq As Boolean = False) As String

		strCompany = EscapeSqlLiteral(strCompany)

		Dim strTemp As String = "(SELECT ISNULL((SELECT SUM(F.ISSUE_QUANTITY" & vbNewLine
		strTemp &= " - ISNULL(F.RETURN_QUANTITY,0))" & vbNewLine
		strTemp &= " FROM PCSDBA.D_DOCUMENT_ITEM_FINISHING F" & vbNewLine
		strTemp &= " INNER JOIN DSDBA.DOCUMENTS D" & vbNewLine
		strTemp &= " ON D.DOCUMENT_NO = F.DOCUMENT_NO" & vbNewLine
		If blnItemEnq = True Then
			strTemp &= " WHERE F.COMPANY = I.COMPANY" & vbNewLine

			If blnIncludePlatedVersions = True Then
				strTemp &= " AND F.RETURN_ITEM_ID IN (SELECT I.ITEM_ID UNION SELECT SUBSTRING(I.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),I.ITEM_ID,1))" & vbNewLine
				strTemp &= " + ELEMENT_VALUE" & vbNewLine
				strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
				strTemp &= " + SUBSTRING(I.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),I.ITEM_ID,1)+1,LEN(I.ITEM_ID))" & vbNewLine
				strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
				strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
				strTemp &= " AND STATUS = 'A')" & vbNewLine
			Else
				strTemp &= " AND F.RETURN_ITEM_ID = I.ITEM_ID" & vbNewLine
			End If

		Else
			strTemp &= " WHERE F.COMPANY = MI.COMPANY" & vbNewLine

			If blnIncludePlatedVersions = True Then
				strTemp &= " AND F.RETURN_ITEM_ID IN (SELECT MI.ITEM_ID UNION SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
				strTemp &= " + ELEMENT_VALUE" & vbNewLine
				strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
				strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
				strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
				strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
				strTemp &= " AND STATUS = 'A')" & vbNewLine
			Else
				strTemp &= " AND F.RETURN_ITEM_ID = MI.ITEM_ID" & vbNewLine
			End If

		End If

		' The status filter ends the WHERE, and the brackets close the SUM's subquery and the
		' outer ISNULL together.
		strTemp &= " AND D.STATUS IN ('AO','PD')),0))"

		ClauseOOP = strTemp


	End Function

	''' <summary>
	''' Totals DI quantity on unauthorised transfer lines for the MI item, or its plated versions,
	''' moving into strLocation when blnIncoming is set and out of it otherwise.
	''' </summary>
	Public Shared Function ClauseUATF(ByVal strCompany As String, ByVal strLocation As String, ByVal blnIncludePlatedVersions As Boolean, ByVal blnIncoming As Boolean) As String

		strCompany = EscapeSqlLiteral(strCompany)

		Dim strTemp As String = "(SELECT ISNULL((SELECT SUM(ISNULL(QUANTITY,0))" & vbNewLine
		strTemp &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
		strTemp &= " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
		strTemp &= " ON DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
		strTemp &= " AND DI.COMPANY = D.COMPANY" & vbNewLine

		If blnIncludePlatedVersions = True Then
			strTemp &= " WHERE ITEM_ID IN (SELECT MI.ITEM_ID UNION SELECT SUBSTRING(MI.ITEM_ID,1,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1))" & vbNewLine
			strTemp &= " + ELEMENT_VALUE" & vbNewLine
			strTemp &= " + (SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "')" & vbNewLine
			strTemp &= " + SUBSTRING(MI.ITEM_ID,CHARINDEX((SELECT DYNAMIC_ITEM_SEP FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = '" & strCompany & "'),MI.ITEM_ID,1)+1,LEN(MI.ITEM_ID))" & vbNewLine
			strTemp &= " FROM DSDBA.ELEMENT_VALUES" & vbNewLine
			strTemp &= " WHERE ELEMENT_TYPE = 1" & vbNewLine
			strTemp &= " AND STATUS = 'A')" & vbNewLine
		Else
			strTemp &= " WHERE ITEM_ID = MI.ITEM_ID" & vbNewLine
		End If

		'Incoming TF's
		If blnIncoming = True Then
			' strLocation is not escaped in this function because each transfer subclause escapes
			' it itself. Escaping here as well would turn one quote into four.
			strTemp &= SubClauseOS_UA_TF_IN(strLocation)
		Else
			strTemp &= SubClauseOS_UA_TF_OUT(strLocation)
		End If

		strTemp = strTemp & "),0))"

		ClauseUATF = strTemp

	End Function

	''' <summary>
	''' Unlike the other clauses, this one carries its own column alias STOCK_IN_QUARANTINE, so it
	''' fits only as a select-list item, not inside arithmetic. It counts stock at locations where
	''' QUARANTINE_LOCATION is 'Y' and FREE_STOCK is 'Y' or NULL.
	''' </summary>
	Public Shared Function ClauseInQ() As String

		Dim strTemp As String = "(SELECT ISNULL((SELECT SUM(QUANTITY)" & vbNewLine
		strTemp &= " FROM DSDBA.STOCK_BALANCE" & vbNewLine
		strTemp &= " WHERE COMPANY = MI.COMPANY" & vbNewLine
		strTemp &= " AND ITEM_ID = MI.ITEM_ID" & vbNewLine
		strTemp &= " AND STOCK_LOCATION IN" & vbNewLine
		strTemp &= " (SELECT STOCK_LOCATION FROM DSDBA.STOCK_LOCATIONS WHERE ISNULL(QUARANTINE_LOCATION,'N') = 'Y' AND ISNULL(FREE_STOCK,'Y') = 'Y')" & vbNewLine
		' Grouping by ITEM_ID when only one item is selected yields at most one row, so the
		' subquery stays scalar. When there are no rows, ISNULL turns the result into 0.
		strTemp &= " GROUP BY ITEM_ID),0)) AS STOCK_IN_QUARANTINE" & vbNewLine

		ClauseInQ = strTemp

	End Function

	''' <summary>
	''' Doubles each single quote so the value can sit inside '...' in the generated SQL: a'b
	''' becomes a''b. Nothing is returned unchanged, and an empty string stays empty.
	''' </summary>
	Private Shared Function EscapeSqlLiteral(ByVal strValue As String) As String

		If strValue Is Nothing Then
			Return strValue
		End If
		Return strValue.Replace("'", "''")

	End Function
#End Region
#End Region

End Class
