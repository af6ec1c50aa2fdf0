' Builds a week-by-week availability picture in a DataGridView whose rows are matched by the item
' ID in column 1 and whose balance columns each stand for one Monday-based week, adjusting the
' values already in those cells. PopulateExistingAvailabilityGrid opens one SqlConnection from the
' clsDatabaseLogon and runs a fixed sequence of grouped queries. Results filled into tables named
' "Required" and the caller's dsExtraRequirements are subtracted from the matching week cells, and
' then results filled into tables named "Expected" are added. Each result row is placed by its
' item ID, or its replacement item ID, and by its week date. Two closing passes over the whole
' grid call ssControls.GetBalanceToFromColumns, first to mark at most one cell per row orange and
' then to rewrite and colour every balance cell.
Imports System
Imports System.Data
Imports System.Math
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports FenbeNix.Net

Partial Public Class clsTaltavelPopulate

    ''' <summary>
    ''' Nothing is returned; every change lands in dgvToPop in place. dtFirstMonday and dtLastMonday
    ''' bound the dated columns, and intLastGridCol is the last column the week search looks at.
    ''' strLocation reaches only the two SubClauseOS_UA_TF filters, and strItemLike, when not empty,
    ''' limits every query to item IDs that start with it. blnDKLicenced adds the DOC_ITEM_COMPS
    ''' branch to the first query. dsExtraRequirements, when given, is applied after the three
    ''' subtracting queries and before the adding ones.
    ''' </summary>
    Public Shared Sub PopulateExistingAvailabilityGrid(ByVal dl As clsDatabaseLogon, ByVal strAppAndVersion As String, ByVal blnDKLicenced As Boolean, ByVal blnIncSalesReturns As Boolean, ByVal blnIncPurchaseReturns As Boolean, ByVal dgvToPop As DataGridView, ByVal strLocation As String, ByVal dtFirstMonday As Date, ByVal dtLastMonday As Date, ByVal intLastGridCol As Integer, Optional ByVal strItemLike As String = "", Optional ByVal dsExtraRequirements As DataSet = Nothing, Optional ByVal blnGridHasRequirementColumn As Boolean = False)
        Dim cnn As New SqlConnection
        Dim cmd, cmd2 As SqlCommand
        Dim da, da2 As SqlDataAdapter
        ' ds, da and cmd serve the subtracting queries and ds2, da2 and cmd2 the adding ones. Each
        ' query builds new objects and replaces the previous ones.
        Dim ds, ds2 As DataSet
        Dim dr, dr2 As DataRow
        Dim strSQL As String
        Dim strItemId As String
        ' dblBalance is the summed quantity of the current result row. Whether it is taken from or
        ' added to a cell depends only on which block reads it.
        Dim dblBalance As Double
        Dim dtRequiredDate As Date
        ' Holds the helper's figure in the two closing passes over the grid.
        Dim dblCullCell As Double
        ' All three counters are Int16, so a result table or grid with more than 32,767 rows
        ' overflows the counter. Inside the Try that ends the method at the Catch's message box.
        Dim iRow As Int16, jRow As Int16, jCol As Int16
        ' The first balance column is 4 + intGridItemCol. That makes it column 5 normally and
        ' column 6 when index 5 holds a requirement column.
        Dim intGridItemCol As Int16 = 1
        Dim dgvCell As Windows.Forms.DataGridViewCell
        cnn.ConnectionString = dl.ConnectString
        ' The connection is opened before the Try, so a failure to open it goes straight to the
        ' caller instead of to the message box below.
        cnn.Open()

        ' The requirement column shifts every week one place to the right. The week offset is jCol
        ' - 4 - intGridItemCol, so jCol 7 means dtFirstMonday + 14 days without it and
        ' dtFirstMonday + 7 days with it.
        If blnGridHasRequirementColumn = True Then intGridItemCol = 2

        ' The outer Try has no Catch; its Finally only clears references. The inner Try catches
        ' every Exception, so a failing query leaves the grid holding whatever changes the earlier
        ' blocks had already made.
        Try
            With dgvToPop
                Try
                    ' First subtracting query: per item and week, QUANTITY less DELIVERED_QUANTITY
                    ' (a null delivery counts as zero) from DOCUMENT_ITEMS lines that pass the
                    ' SubClauseOS_SO filter. The second column is the REPLACE_ITEM_ID with
                    ' REPLACE_WHEN 'A', or an empty string when there is none. That scalar
                    ' subquery must yield at most one row for the query to run. Lines whose
                    ' DYN_KIT_ITEM is 'Y' are left out here; only the DOC_ITEM_COMPS branch counts
                    ' them, through their components.
                    strSQL = "SELECT DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = DI.ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & " SUM(DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY,0))," & vbCrLf
                    ' The week date starts from the line's DELIVERY_DATE, else the document's,
                    ' else the current time. It moves back by its DATEPART(dw) number of days and
                    ' then forward two days. Under DATEFIRST 7 (the us_english setting), a
                    ' Wednesday has dw 4, goes back to the Saturday before and forward to the
                    ' Monday of its own week. A Sunday has dw 1, goes back one day and lands on
                    ' the following Monday. The time of day survives, which is why the .NET side
                    ' strips it later.
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate())))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " WHERE D.COMPANY = @CompanyCode" & vbCrLf
                    ' This is a prefix match: strItemLike "AB" matches "AB1" and "ABX" but not
                    ' "XAB". A % or _ inside strItemLike still acts as a LIKE wildcard. When
                    ' strItemLike is empty the clause is left out, and the @ItemLike parameter
                    ' bound below goes unused.
                    If strItemLike <> "" Then strSQL = strSQL & " AND DI.ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_SO(blnIncSalesReturns, True) & vbCrLf
                    strSQL = strSQL & " AND ISNULL(DI.DYN_KIT_ITEM,'N') <> 'Y'" & vbCrLf
                    strSQL = strSQL & " GROUP BY DI.ITEM_ID," & vbCrLf
                    ' SQL Server does not accept a select-list alias such as WCM in GROUP BY, so
                    ' the whole week expression is repeated here. A change to the week rule has to
                    ' be made in every copy.
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))" & vbCrLf
                    ' UNION, not UNION ALL, is used here. A component row that equals a row of the
                    ' first branch in all four columns is therefore returned once. The component
                    ' branch always has an empty replacement column, so component IDs are never
                    ' swapped for a REPLACE_ITEM_ID.
                    If blnDKLicenced = True Then
                        strSQL = strSQL & " UNION" & vbCrLf
                        strSQL = strSQL & " SELECT DIC.SOURCE_ITEM_ID," & vbCrLf
                        strSQL = strSQL & " ''," & vbCrLf
                        ' Each component's share follows the part of its kit line still
                        ' outstanding. For example, a line of 10 with 4 delivered and a component
                        ' QUANTITY of 30 gives 6 / 10 * 30 = 18.
                        strSQL = strSQL & " SUM((DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY,0)) / DI.QUANTITY * DIC.QUANTITY)," & vbCrLf
                        strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate())))) AS 'WCM'" & vbCrLf
                        strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
                        strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                        strSQL = strSQL & " ON DI.COMPANY = D.COMPANY" & vbCrLf
                        strSQL = strSQL & " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbCrLf
                        strSQL = strSQL & " INNER JOIN DSDBA.DOC_ITEM_COMPS DIC" & vbCrLf
                        strSQL = strSQL & " ON DIC.COMPANY = DI.COMPANY" & vbCrLf
                        strSQL = strSQL & " AND DIC.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                        strSQL = strSQL & " AND DIC.ITEM_ID = DI.ITEM_ID" & vbCrLf
                        ' All four keys, including REPLICA_ITEM_SEQ, tie each component row to
                        ' exactly one document line.
                        strSQL = strSQL & " AND DIC.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbCrLf
                        strSQL = strSQL & " WHERE D.COMPANY = @CompanyCode" & vbCrLf
                        If strItemLike <> "" Then strSQL = strSQL & " AND DIC.SOURCE_ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                        strSQL = strSQL & clsTaltavelLookups.SubClauseOS_SO(blnIncSalesReturns, True) & vbCrLf
                        strSQL = strSQL & " GROUP BY DIC.SOURCE_ITEM_ID," & vbCrLf
                        strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))" & vbCrLf
                    End If
                    ' ORDER BY 1, 3 sorts by item ID and then by the summed quantity, not by date.
                    ' The blocks below only add into or subtract from cells, so their totals do
                    ' not depend on row order.
                    strSQL = strSQL & " ORDER BY 1, 3"
                    cmd = New SqlCommand(strSQL, cnn)
                    ' @ItemLike is bound on every command even when the text has no LIKE clause;
                    ' SQL Server ignores a parameter the text does not reference.
                    cmd.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode)
                    cmd.Parameters.AddWithValue("@ItemLike", strItemLike)
                    da = New SqlDataAdapter
                    ds = New DataSet("dsRequired")
                    da.SelectCommand = cmd
                    ' Fill creates the table as Tables(0). Each row is then read by position: 0 is
                    ' the item ID, 1 the replacement ID, 2 the quantity and 3 the week date.
                    da.Fill(ds, "Required")
                    If ds.Tables(0).Rows.Count > 0 Then
                        For iRow = 0 To ds.Tables(0).Rows.Count - 1
                            dr = ds.Tables(0).Rows(iRow)
                            ' DoEvents runs once per result row so the window keeps repainting. It
                            ' also lets queued user input and other handlers run while the grid is
                            ' only partly updated.
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr(0)
                            ' A non-empty replacement ID takes the place of the item ID, so the
                            ' figures are booked against the grid row of the replacing item.
                            If dr(1) <> "" Then strItemId = dr(1)
                            dblBalance = dr(2)
                            dtRequiredDate = dr(3)
                            ' Formatting to "dd MMMM yyyy" and parsing back drops the time of day,
                            ' so a Monday at 14:30 becomes that Monday at 00:00. That lets the
                            ' equality test against dtFirstMonday + 7n days match. The round trip
                            ' uses the current culture's month names in both directions.
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            ' Every grid row is compared with the item ID, so the cost of each
                            ' block is grid rows times result rows.
                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    ' Any date on or before dtFirstMonday, overdue dates included,
                                    ' is booked to the first balance column. This Exit For leaves
                                    ' the grid-row search itself, so only the first grid row with
                                    ' this item is changed. An in-range date, by contrast, reaches
                                    ' every matching row.
                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value - dblBalance
                                        Exit For
                                    End If

                                    ' A date after dtLastMonday is dropped, and this Exit For also
                                    ' ends the row search. A date up to dtLastMonday whose week
                                    ' lies past intLastGridCol is dropped too, since the week loop
                                    ' stops there.
                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        ' Column jCol stands for the week dtFirstMonday + 7 *
                                        ' (jCol - first balance column) days, so the column after
                                        ' the first is dtFirstMonday + 7. A date that matches no
                                        ' column, such as one not on a Monday at midnight, is
                                        ' dropped without notice. This Exit For ends only the week
                                        ' search. The row search carries on, so a later grid row
                                        ' with the same item ID is also updated.
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            ' Value is Object, so the subtraction is late-bound.
                                            ' The cell must hold something numeric, or the whole
                                            ' method stops at the Catch.
                                            dgvCell.Value = dgvCell.Value - dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next
                        Next
                    End If

                    ' Second subtracting query: QUANTITY above zero from WORKS_ORDER_ALLOCS and
                    ' PROVISIONAL_ALLOCS, each joined back to its parent DOCUMENT_ITEMS line
                    ' through PARENT_ITEM_ID and PARENT_ITEM_SEQ. The week comes from the parent
                    ' line's delivery date, then the document's, then the current time, by the
                    ' same Monday rule as the first query. Both halves use the SubClauseOS_WO
                    ' filter on the parent document.
                    strSQL = "SELECT WOA.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = WOA.ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & " SUM(WOA.QUANTITY)," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate())))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.WORKS_ORDER_ALLOCS WOA" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & " ON DI.COMPANY = WOA.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND DI.DOCUMENT_NO = WOA.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " AND DI.ITEM_ID = WOA.PARENT_ITEM_ID" & vbCrLf
                    strSQL = strSQL & " AND DI.REPLICA_ITEM_SEQ = WOA.PARENT_ITEM_SEQ" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & " ON D.COMPANY = Di.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND D.DOCUMENT_NO = Di.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " WHERE WOA.COMPANY = @CompanyCode" & vbCrLf
                    If strItemLike <> "" Then strSQL = strSQL & " AND WOA.ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    strSQL = strSQL & " AND WOA.QUANTITY > 0" & vbCrLf
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_WO(True) & vbCrLf
                    strSQL = strSQL & " GROUP BY WOA.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))" & vbCrLf
                    ' UNION merges the two allocation tables into one result. A PROVISIONAL_ALLOCS
                    ' row equal in all four columns to a WORKS_ORDER_ALLOCS row is returned only
                    ' once.
                    strSQL = strSQL & " UNION" & vbCrLf
                    strSQL = strSQL & " SELECT WOA.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = WOA.ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & " SUM(WOA.QUANTITY)," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate())))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.PROVISIONAL_ALLOCS WOA" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & " ON DI.COMPANY = WOA.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND DI.DOCUMENT_NO = WOA.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " AND DI.ITEM_ID = WOA.PARENT_ITEM_ID" & vbCrLf
                    strSQL = strSQL & " AND DI.REPLICA_ITEM_SEQ = WOA.PARENT_ITEM_SEQ" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & " ON D.COMPANY = Di.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND D.DOCUMENT_NO = Di.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " WHERE WOA.COMPANY = @CompanyCode" & vbCrLf
                    If strItemLike <> "" Then strSQL = strSQL & " AND WOA.ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    strSQL = strSQL & " AND WOA.QUANTITY > 0" & vbCrLf
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_WO(True) & vbCrLf
                    strSQL = strSQL & " GROUP BY WOA.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))" & vbCrLf
                    strSQL = strSQL & " ORDER BY 1, 3"
                    cmd = New SqlCommand(strSQL, cnn)
                    cmd.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode)
                    cmd.Parameters.AddWithValue("@ItemLike", strItemLike)
                    da = New SqlDataAdapter
                    ds = New DataSet("dsRequired")
                    da.SelectCommand = cmd
                    da.Fill(ds, "Required")
                    ' An empty result skips the block and leaves the grid as the first query left
                    ' it.
                    If ds.Tables(0).Rows.Count > 0 Then
                        For iRow = 0 To ds.Tables(0).Rows.Count - 1
                            dr = ds.Tables(0).Rows(iRow)
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr(0)
                            If dr(1) <> "" Then strItemId = dr(1)
                            dblBalance = dr(2)
                            dtRequiredDate = dr(3)
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    ' The same placement as the first block applies here: on or
                                    ' before dtFirstMonday to the first balance column of the
                                    ' first matching row only, after dtLastMonday dropped,
                                    ' otherwise to the exact week column.
                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value - dblBalance
                                        Exit For
                                    End If

                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        ' For example, with no requirement column, jCol 6 matches
                                        ' dtFirstMonday + 7 and jCol 8 matches dtFirstMonday + 21.
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            dgvCell.Value = dgvCell.Value - dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next
                        Next
                    End If

                    ' Third subtracting query: the full QUANTITY (null as zero, nothing delivered
                    ' taken off) of DOCUMENT_ITEMS lines that pass SubClauseOS_UA_TF_OUT for
                    ' strLocation.
                    strSQL = "SELECT DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = DI.ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & " SUM(ISNULL(DI.QUANTITY,0))," & vbCrLf
                    ' The week comes from DOCUMENT_DATE plus one day. Under DATEFIRST 7, a
                    ' Saturday document becomes Sunday (dw 1) and lands on the Monday two days
                    ' after it. A Sunday document becomes the next day's Monday. Monday to Friday
                    ' stay in their own week, for example Friday becomes Saturday (dw 7) and goes
                    ' back to that week's Monday.
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, DATEADD(day, 1, D.DOCUMENT_DATE)), DATEADD(day, 1, D.DOCUMENT_DATE))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " WHERE D.COMPANY = @CompanyCode" & vbCrLf
                    If strItemLike <> "" Then strSQL = strSQL & " AND DI.ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    ' strLocation is passed only to this filter and to SubClauseOS_UA_TF_IN
                    ' further down; no other query text here takes it.
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_UA_TF_OUT(strLocation) & vbCrLf
                    strSQL = strSQL & " GROUP BY DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, DATEADD(day, 1, D.DOCUMENT_DATE)), DATEADD(day, 1, D.DOCUMENT_DATE)))" & vbCrLf
                    strSQL = strSQL & " ORDER BY 1, 3"
                    cmd = New SqlCommand(strSQL, cnn)
                    cmd.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode)
                    cmd.Parameters.AddWithValue("@ItemLike", strItemLike)
                    da = New SqlDataAdapter
                    ds = New DataSet("dsRequired")
                    da.SelectCommand = cmd
                    da.Fill(ds, "Required")
                    ' Rows are placed exactly as in the earlier blocks and still subtracted; the
                    ' date rule is the only difference.
                    If ds.Tables(0).Rows.Count > 0 Then
                        For iRow = 0 To ds.Tables(0).Rows.Count - 1
                            dr = ds.Tables(0).Rows(iRow)
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr(0)
                            If dr(1) <> "" Then strItemId = dr(1)
                            dblBalance = dr(2)
                            dtRequiredDate = dr(3)
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    ' The document-date week counts as overdue, and goes to the
                                    ' first balance column, whenever it is on or before
                                    ' dtFirstMonday.
                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value - dblBalance
                                        Exit For
                                    End If

                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            dgvCell.Value = dgvCell.Value - dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next
                        Next
                    End If

                    ' Populate Extra Requirements, SO/WO in new system
                    If dsExtraRequirements IsNot Nothing Then
                        ' The caller's table is applied after the three queries and before the
                        ' adding ones. Its first table needs ITEM_ID, QUANTITY_REQD and
                        ' REQUIRED_DATE_WCM columns. The value at index 1 is taken as the
                        ' replacement item ID, so that column must hold a string, empty when there
                        ' is none. The date gets the time-stripping round trip but is not moved to
                        ' a Monday here, so it must already be a Monday to reach a later week
                        ' column.
                        For iRow = 0 To dsExtraRequirements.Tables(0).Rows.Count - 1
                            dr = dsExtraRequirements.Tables(0).Rows(iRow)
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr("ITEM_ID")
                            If dr(1) <> "" Then strItemId = dr(1)
                            dblBalance = dr("QUANTITY_REQD")
                            dtRequiredDate = dr("REQUIRED_DATE_WCM")
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    ' Set the requirement column if necessary
                                    If blnGridHasRequirementColumn Then .Rows(jRow).Cells(5).Value = dblBalance

                                    ' The requirement cell is set by plain assignment on each
                                    ' matching grid row before any date test, even when the date
                                    ' is then dropped. Several table rows for one item overwrite
                                    ' each other, so the last one wins.
                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value - dblBalance
                                        Exit For
                                    End If

                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            dgvCell.Value = dgvCell.Value - dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next
                        Next

                    End If

                    ' First adding query, read into the "Expected" table: QUANTITY less
                    ' DELIVERED_QUANTITY per item and week from DOCUMENT_ITEMS lines passing
                    ' SubClauseOS_PO. blnIncPurchaseReturns is passed through, with two empty
                    ' strings. The week follows the line's or document's delivery date, as in the
                    ' first query.
                    strSQL = "SELECT DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = DI.ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & " SUM(DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY,0))," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate())))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " WHERE D.COMPANY = @CompanyCode" & vbCrLf
                    If strItemLike <> "" Then strSQL = strSQL & " AND DI.ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_PO(blnIncPurchaseReturns, True, "", "") & vbCrLf
                    strSQL = strSQL & " GROUP BY DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))" & vbCrLf
                    ' Here the order is item then week date, spelled out in full. As with ORDER BY
                    ' 1, 3 above, the order does not change the totals.
                    strSQL = strSQL & " ORDER BY DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))"
                    cmd2 = New SqlCommand(strSQL, cnn)
                    cmd2.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode)
                    cmd2.Parameters.AddWithValue("@ItemLike", strItemLike)
                    da2 = New SqlDataAdapter
                    ds2 = New DataSet("dsExpected")
                    da2.SelectCommand = cmd2
                    da2.Fill(ds2, "Expected")
                    ' From this block on, rows are added where the earlier blocks subtracted.
                    ' After all blocks, a cell holds its starting value plus the "Expected" sums
                    ' less the "Required" and caller-supplied sums for its item and week.
                    If ds2.Tables(0).Rows.Count > 0 Then
                        For iRow = 0 To ds2.Tables(0).Rows.Count - 1
                            dr2 = ds2.Tables(0).Rows(iRow)
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr2(0)
                            If dr2(1) <> "" Then strItemId = dr2(1)
                            dblBalance = dr2(2)
                            dtRequiredDate = dr2(3)
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    ' Adding uses the same placement as subtracting, so overdue
                                    ' incoming quantities also pile into the first balance column
                                    ' of the first matching row.
                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value + dblBalance
                                        Exit For
                                    End If

                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    ' A week date that falls between columns, which can happen
                                    ' when GetDate() supplied it, matches no column and is not
                                    ' added anywhere.
                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            dgvCell.Value = dgvCell.Value + dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next

                        Next
                    End If

                    ' Second adding query: OUTSTANDING_QTY (null as zero) of DOCUMENT_ITEMS lines
                    ' passing the same SubClauseOS_WO filter that the allocation query applies to
                    ' its parent lines.
                    strSQL = "SELECT DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = DI.ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & " SUM(ISNULL(DI.OUTSTANDING_QTY,0))," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate())))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " WHERE D.COMPANY = @CompanyCode" & vbCrLf
                    If strItemLike <> "" Then strSQL = strSQL & " AND DI.ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_WO(True) & vbCrLf
                    strSQL = strSQL & " GROUP BY DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))" & vbCrLf
                    strSQL = strSQL & " ORDER BY DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))"
                    cmd2 = New SqlCommand(strSQL, cnn)
                    cmd2.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode)
                    cmd2.Parameters.AddWithValue("@ItemLike", strItemLike)
                    da2 = New SqlDataAdapter
                    ds2 = New DataSet("dsExpected")
                    da2.SelectCommand = cmd2
                    da2.Fill(ds2, "Expected")
                    ' Placement and the time-stripping round trip are the same as in the first
                    ' adding block.
                    If ds2.Tables(0).Rows.Count > 0 Then
                        For iRow = 0 To ds2.Tables(0).Rows.Count - 1
                            dr2 = ds2.Tables(0).Rows(iRow)
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr2(0)
                            If dr2(1) <> "" Then strItemId = dr2(1)
                            dblBalance = dr2(2)
                            dtRequiredDate = dr2(3)
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value + dblBalance
                                        Exit For
                                    End If

                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            dgvCell.Value = dgvCell.Value + dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next
                        Next
                    End If

                    ' Third adding query: ISSUE_QUANTITY less RETURN_QUANTITY (null as zero) from
                    ' PCSDBA.D_DOCUMENT_ITEM_FINISHING, booked against RETURN_ITEM_ID rather than
                    ' the line's own item. For example, 50 issued with 20 returned adds 30. The
                    ' document lines are chosen by the same SubClauseOS_PO filter as the first
                    ' adding query, and the week follows the line's delivery date.
                    strSQL = "SELECT DIF.RETURN_ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = DIF.RETURN_ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & "  SUM(DIF.ISSUE_QUANTITY - ISNULL(DIF.RETURN_QUANTITY,0))," & vbCrLf
                    strSQL = strSQL & "  DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate())))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & "  FROM DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & "  INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & "  ON D.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL = strSQL & "  AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & "  INNER JOIN PCSDBA.D_DOCUMENT_ITEM_FINISHING DIF" & vbCrLf
                    strSQL = strSQL & "  ON DIF.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & "  AND DIF.ITEM_ID = DI.ITEM_ID" & vbCrLf
                    strSQL = strSQL & "  AND DIF.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbCrLf
                    strSQL = strSQL & "  WHERE D.COMPANY = @CompanyCode" & vbCrLf
                    ' The prefix filter applies to RETURN_ITEM_ID here, since that is the item the
                    ' result is booked against.
                    If strItemLike <> "" Then strSQL = strSQL & " AND DIF.RETURN_ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_PO(blnIncPurchaseReturns, True, "", "") & vbCrLf
                    strSQL = strSQL & "  GROUP BY DIF.RETURN_ITEM_ID," & vbCrLf
                    strSQL = strSQL & "  DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))" & vbCrLf
                    strSQL = strSQL & "  ORDER BY DIF.RETURN_ITEM_ID," & vbCrLf
                    strSQL = strSQL & "  DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))), ISNULL(DI.DELIVERY_DATE,ISNULL(D.DELIVERY_DATE,GetDate()))))"
                    cmd2 = New SqlCommand(strSQL, cnn)
                    cmd2.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode)
                    cmd2.Parameters.AddWithValue("@ItemLike", strItemLike)
                    da2 = New SqlDataAdapter
                    ds2 = New DataSet("dsExpected")
                    da2.SelectCommand = cmd2
                    da2.Fill(ds2, "Expected")
                    ' The replacement lookup for this query is keyed on RETURN_ITEM_ID, so a
                    ' replaced return item is booked to its replacement's grid row.
                    If ds2.Tables(0).Rows.Count > 0 Then
                        For iRow = 0 To ds2.Tables(0).Rows.Count - 1
                            dr2 = ds2.Tables(0).Rows(iRow)
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr2(0)
                            If dr2(1) <> "" Then strItemId = dr2(1)
                            dblBalance = dr2(2)
                            dtRequiredDate = dr2(3)
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value + dblBalance
                                        Exit For
                                    End If

                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            dgvCell.Value = dgvCell.Value + dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next

                        Next
                    End If

                    ' The last adding query mirrors the third subtracting one. It uses
                    ' SubClauseOS_UA_TF_IN with strLocation, the full QUANTITY, and the
                    ' DOCUMENT_DATE-plus-one week rule, so a Saturday or Sunday document date
                    ' counts in the following week.
                    strSQL = "SELECT DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " (SELECT ISNULL((SELECT REPLACE_ITEM_ID FROM DSDBA.REPLACEMENT_ITEMS WHERE GENERATED_ITEM_ID = DI.ITEM_ID AND REPLACE_WHEN = 'A'),''))," & vbCrLf
                    strSQL = strSQL & " SUM(ISNULL(DI.QUANTITY,0))," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, DATEADD(day, 1, D.DOCUMENT_DATE)), DATEADD(day, 1, D.DOCUMENT_DATE))) AS 'WCM'" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
                    strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
                    strSQL = strSQL & " WHERE D.COMPANY = @CompanyCode" & vbCrLf
                    If strItemLike <> "" Then strSQL = strSQL & " AND DI.ITEM_ID LIKE @ItemLike + '%'" & vbCrLf
                    strSQL = strSQL & clsTaltavelLookups.SubClauseOS_UA_TF_IN(strLocation) & vbCrLf
                    strSQL = strSQL & " GROUP BY DI.ITEM_ID," & vbCrLf
                    strSQL = strSQL & " DATEADD(day, 2, DATEADD(day, -1 * DATEPART(dw, DATEADD(day, 1, D.DOCUMENT_DATE)), DATEADD(day, 1, D.DOCUMENT_DATE)))" & vbCrLf
                    strSQL = strSQL & " ORDER BY 1, 3"
                    cmd2 = New SqlCommand(strSQL, cnn)
                    cmd2.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode)
                    cmd2.Parameters.AddWithValue("@ItemLike", strItemLike)
                    da2 = New SqlDataAdapter
                    ds2 = New DataSet("dsExpected")
                    da2.SelectCommand = cmd2
                    da2.Fill(ds2, "Expected")
                    ' This is the final adjustment to the raw week cells; everything after it
                    ' reads the grid as it now stands.
                    If ds2.Tables(0).Rows.Count > 0 Then
                        For iRow = 0 To ds2.Tables(0).Rows.Count - 1
                            dr2 = ds2.Tables(0).Rows(iRow)
                            Windows.Forms.Application.DoEvents()
                            strItemId = dr2(0)
                            If dr2(1) <> "" Then strItemId = dr2(1)
                            dblBalance = dr2(2)
                            dtRequiredDate = dr2(3)
                            dtRequiredDate = Convert.ToDateTime(Format(dtRequiredDate, "dd MMMM yyyy"))

                            For jRow = 0 To .Rows.Count - 1
                                If .Rows(jRow).Cells(1).Value = strItemId Then

                                    ' Adding here completes the grid's raw per-week figures.
                                    If dtRequiredDate <= dtFirstMonday Then
                                        jCol = 4 + intGridItemCol
                                        dgvCell = .Rows(jRow).Cells(jCol)
                                        dgvCell.Value = dgvCell.Value + dblBalance
                                        Exit For
                                    End If

                                    If dtRequiredDate > dtLastMonday Then Exit For

                                    For jCol = 4 + intGridItemCol + 1 To intLastGridCol
                                        If dtRequiredDate = DateAdd(DateInterval.Day, 7 * (jCol - 4 - intGridItemCol), dtFirstMonday) Then
                                            dgvCell = .Rows(jRow).Cells(jCol)
                                            dgvCell.Value = dgvCell.Value + dblBalance
                                            Exit For
                                        End If
                                    Next

                                End If
                            Next

                        Next
                    End If

                    'Cull negative results
                    For iRow = 0 To .Rows.Count - 1
                        ' For each grid row the week columns are scanned left to right, asking
                        ' ssControls.GetBalanceToFromColumns for the figure over column 4 through
                        ' jCol. The first negative figure colours that cell orange and ends the
                        ' scan, so a row gets at most one orange cell. The start index is 4 in
                        ' both layouts. This pass must run before the next one, which overwrites
                        ' these same cells.
                        For jCol = 4 + intGridItemCol To intLastGridCol
                            dblCullCell = ssControls.GetBalanceToFromColumns(dgvToPop, iRow, 4, jCol)
                            If dblCullCell < 0 Then
                                .Rows(iRow).Cells(jCol).Style.BackColor = Drawing.Color.Orange
                                Exit For
                            End If
                        Next
                    Next

                    'Setting cell values.
                    For iRow = 0 To .Rows.Count - 1
                        ' Each balance cell is replaced by the helper's figure for columns jCol -
                        ' 1 to jCol. Going left to right matters: when jCol - 1 is a balance
                        ' column, it was rewritten one step earlier, so each call sees the value
                        ' this loop just wrote to its left. For the first balance column, jCol - 1
                        ' is column 4, or the requirement column 5 when there is one.
                        For jCol = 4 + intGridItemCol To intLastGridCol
                            dblCullCell = ssControls.GetBalanceToFromColumns(dgvToPop, iRow, jCol - 1, jCol)
                            .Rows(iRow).Cells(jCol).Value = dblCullCell
                            ' An orange cell still gets its new value but keeps its colour. Only
                            ' other cells are recoloured: Tomato below zero, LightGreen at zero or
                            ' above. The comparison matches because both colours come from
                            ' Drawing.Color.Orange.
                            If .Rows(iRow).Cells(jCol).Style.BackColor = Drawing.Color.Orange Then
                                Continue For
                            End If
                            If dblCullCell < 0 Then
                                .Rows(iRow).Cells(jCol).Style.BackColor = Drawing.Color.Tomato
                            Else
                                .Rows(iRow).Cells(jCol).Style.BackColor = Drawing.Color.LightGreen
                            End If
                        Next
                    Next

                Catch ex As Exception
                    ' Any exception from the queries, the casts or the grid updates skips every
                    ' remaining block, including the colouring. It shows its message with
                    ' strAppAndVersion as the title and then lets the method return normally.
                    MessageBox.Show("Error populating existing availability grid:" & vbNewLine & ex.Message, _
                        strAppAndVersion, _
                        MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                End Try
            End With
        Finally
            ' Clearing these references is the only work in the Finally. The connection is closed
            ' after it.
            da = Nothing
            ds = Nothing
            da2 = Nothing
            ds2 = Nothing
        End Try
        ' Close is reached on the normal path and after the inner Catch has handled an error,
        ' because nothing escapes that Catch.
        cnn.Close()

    End Sub
End Class
