' Grid-cell and combo/list setup helpers for sales ("SA") and purchase ("PU") forms, added to the
' shared clsTaltavelPopulate class. The first region switches a grid's batch combo and batch text
' columns and its sub-location cells on or off. It fills the sub-location and batch cells through
' sibling Populate routines and clsTaltavelLookups. Each remaining routine opens its own
' SqlConnection from dl.ConnectString, fills a one-table DataSet, binds it to the control as
' CODE/DESCRIPTION and closes the connection. It then picks an initial SelectedIndex. A lookup
' query usually adds a placeholder row whose first column sorts below the real rows, so the
' placeholder comes first.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports FenbeNix.Net

Partial Public Class clsTaltavelPopulate

#Region " Populate Sub-locations and Batch numbers in Parameterised Grid "

    ''' <summary>
    ''' Works on one row only. The batch columns' visibility is set for the whole column, so the
    ''' last row processed decides what every row shows. The cells at intSubLocCol and
    ''' intBatchCboCol must be combo cells, and the cell at intBatchTxtCol must be a text cell.
    ''' Otherwise the implicit cast on assignment fails at run time.
    ''' </summary>
    Public Shared Sub SetSubLocationsAndBatchesInGrid(ByVal dl As clsDatabaseLogon, _
                                                      ByVal dgv As DataGridView, _
                                                      ByVal strBatchHeader As String, _
                                                      ByVal intRow As Integer, _
                                                      ByVal strProgramModule As String, _
                                                      ByVal intBatchCboCol As Integer, _
                                                      ByVal intBatchTxtCol As Integer, _
                                                      ByVal intSubLocCol As Integer, _
                                                      ByVal strBatchedItem As String, _
                                                      ByVal strItemID As String, _
                                                      ByVal strLocation As String, _
                                                      ByVal blnBatchTracking As Boolean, _
                                                      ByVal blnBatchSales As Boolean, _
                                                      ByVal blnBatchPurch As Boolean, _
                                                      Optional ByVal blnLocsWithStock As Boolean = False, _
                                                      Optional ByVal strStandardBatch As String = "")

        '
        ' Routine to turn on/off the Sub-location & Batch cells/columns for a specific Item/Row
        ' depending on the various batch control/flags.
        ' If the item is Batched in any way, then the Sub-location is locked, and a matching Batch
        ' Combo/Input cell must be available for a number to be selected/input.
        ' If the item is NOT Batched then the Sub-location is immediately populated from the
        ' default location, and the Sub-location cell is then selectable. The Batch Combo/Input
        ' cell is locked with no value.
        '
        Dim dgvcSL As DataGridViewComboBoxCell
        Dim dgvcBatchTxt As DataGridViewTextBoxCell
        Dim blnBatch As Boolean = False
        ' Only "O" counts as batched for the flag passed on to PopulateBatchCombo. "Y" still gets
        ' a batch combo below, but with this flag False.
        Dim blnIsBatchedItem As Boolean = (strBatchedItem = "O")
        Dim strDefSubLoc As String

        ' Any module other than "SA" or "PU" leaves blnBatch False. With a module such as "ST",
        ' the Else branch below therefore hides both batch columns. For sales, a non-empty
        ' standard batch is enough on its own to show the batch column, even with every tracking
        ' flag off.
        Select Case strProgramModule
            Case "SA"
                If strStandardBatch <> "" Then
                    blnBatch = True
                Else
                    If blnBatchTracking Or blnBatchSales Then
                        blnBatch = True
                    End If
                End If

            Case "PU"
                If blnBatchTracking Or blnBatchPurch Then
                    blnBatch = True
                End If

            Case Else
        End Select

        With dgv

            ' Sales rows pick the batch from a combo, so the text column is always hidden here.
            ' Every other module (not just "PU") goes through the Else branch and uses the text
            ' column instead.
            If strProgramModule = "SA" Then

                .Columns(intBatchCboCol).Visible = blnBatch
                .Columns(intBatchTxtCol).Visible = False

                ' The sub-location cell's ReadOnly state is not changed in this method. Only its
                ' list of choices is replaced, so a cell earlier locked by
                ' LockSublocationsAndBatchesInGrid stays locked.
                dgvcSL = .Rows(intRow).Cells(intSubLocCol)
                '
                ' If its a Sales order, when selecting an existing invoice
                ' we only need to populate the existing stocked sub-locations
                '
                If blnLocsWithStock Then
                    ' The stock-only variant is fed the item and the batched flag, so the list can
                    ' be narrowed to sub-locations holding this item. The plain call further down
                    ' lists the sub-locations of strLocation without reference to the item.
                    PopulateSubLocsWithStockCombo(dl, strItemID, strLocation, Nothing, dgvcSL, strBatchedItem, True, False)
                Else
                    PopulateSubLocationsCombo(dl, False, strLocation, False, Nothing, dgvcSL, False, True, False, False, False)
                End If

                Select Case strBatchedItem
                    Case "O", "Y"

                        ' dgvcSL is reused here to point at the batch combo cell rather than the
                        ' sub-location cell. Any code added after this point that expects the
                        ' sub-location cell must fetch it again.
                        dgvcSL = .Rows(intRow).Cells(intBatchCboCol)
                        If blnLocsWithStock Then
                            ' For an existing invoice, the value of
                            ' ssStrings.ssUserCancelledString() is passed where the other branch
                            ' passes strItemID, and the fifth argument is False instead of True.
                            ' Both calls pass the standard batch so the combo can offer it.
                            PopulateBatchCombo(dl, ssStrings.ssUserCancelledString(), True, strBatchHeader, False, blnIsBatchedItem, Nothing, dgvcSL, "", True, strStandardBatch)
                        Else
                            PopulateBatchCombo(dl, strItemID, True, strBatchHeader, True, blnIsBatchedItem, Nothing, dgvcSL, "", True, strStandardBatch)
                        End If
                    ' Any batched value other than "O" or "Y" (for example "N" or an empty string)
                    ' locks the batch combo cell. It also blanks the cell, so no batch can be kept
                    ' on a non-batched sales line.
                    Case Else
                        dgvcSL = .Rows(intRow).Cells(intBatchCboCol)
                        dgvcSL.ReadOnly = True
                        dgvcSL.Value = ""
                End Select

            Else

                .Columns(intBatchCboCol).Visible = False
                .Columns(intBatchTxtCol).Visible = blnBatch

                dgvcSL = .Rows(intRow).Cells(intSubLocCol)

                ' Unlike the sales branch, there is no stock-only variant here. The full
                ' sub-location list for strLocation is always loaded before a default is applied.
                PopulateSubLocationsCombo(dl, False, strLocation, False, Nothing, dgvcSL, False, True, False, False, False)

                ' The default sub-location is only looked up when a location is given. It is
                ' written into the cell only if the lookup returns text, so an empty result leaves
                ' whatever value the cell already had.
                If strLocation <> "" Then
                    strDefSubLoc = clsTaltavelLookups.GetDefaultSubLocation(dl, strItemID, strLocation, False)
                    If strDefSubLoc <> "" Then
                        dgvcSL.Value = strDefSubLoc
                    End If
                End If

                ' Only the exact value "N" locks and blanks the batch text cell. For "O", "Y" or
                ' any other value, the text cell keeps its current ReadOnly state and value.
                If strBatchedItem = "N" Then
                    dgvcBatchTxt = .Rows(intRow).Cells(intBatchTxtCol)
                    dgvcBatchTxt.ReadOnly = True
                    dgvcBatchTxt.Value = ""
                End If

            End If

        End With

    End Sub

    ''' <summary>
    ''' Unlike SetSubLocationsAndBatchesInGrid, the sales branch here ignores any standard batch.
    ''' Visibility comes only from the tracking and sales/purchase flags. Both the sub-location cell
    ''' and the batch cell are cleared, not just locked, so values already chosen are lost.
    ''' </summary>
    Public Shared Sub LockSublocationsAndBatchesInGrid(ByVal dl As clsDatabaseLogon, _
                                                       ByVal dgv As DataGridView, _
                                                       ByVal strProgramModule As String, _
                                                       ByVal intBatchCboCol As Integer, _
                                                       ByVal intBatchTxtCol As Integer, _
                                                       ByVal intSubLocCol As Integer, _
                                                       ByVal blnBatchTracking As Boolean, _
                                                       ByVal blnBatchSales As Boolean, _
                                                       ByVal blnBatchPurch As Boolean)

        '
        ' Routine to turn off (lock) the Sub-location & Batch cells/columns for ALL ROWS
        '
        Dim intRow As Int16
        Dim dgvcCbo As DataGridViewComboBoxCell
        Dim dgvcText As DataGridViewTextBoxCell
        Dim blnBatch As Boolean = False

        Select Case strProgramModule
            Case "SA"
                If blnBatchTracking Or blnBatchSales Then
                    blnBatch = True
                End If
            Case "PU"
                If blnBatchTracking Or blnBatchPurch Then
                    blnBatch = True
                End If
            Case Else
        End Select

        With dgv

            ' With zero rows the loop body never runs, so column visibility is left untouched. The
            ' counter intRow is an Int16, so the loop covers row indexes up to 32767. Column
            ' visibility is reassigned on each pass with the same values, so the outcome is the
            ' same as setting it once.
            For intRow = 0 To .Rows.Count - 1

                ' For sales, the batch lives in the combo column at intBatchCboCol. For every
                ' other module it lives in the text column at intBatchTxtCol, matching the split
                ' in SetSubLocationsAndBatchesInGrid.
                If strProgramModule = "SA" Then

                    .Columns(intBatchCboCol).Visible = blnBatch
                    .Columns(intBatchTxtCol).Visible = False

                    dgvcCbo = .Rows(intRow).Cells(intSubLocCol)
                    dgvcCbo.ReadOnly = True
                    dgvcCbo.Value = ""

                    dgvcCbo = .Rows(intRow).Cells(intBatchCboCol)
                    dgvcCbo.ReadOnly = True
                    dgvcCbo.Value = ""

                Else

                    .Columns(intBatchCboCol).Visible = False
                    .Columns(intBatchTxtCol).Visible = blnBatch

                    dgvcCbo = .Rows(intRow).Cells(intSubLocCol)
                    dgvcCbo.ReadOnly = True
                    dgvcCbo.Value = ""

                    dgvcText = .Rows(intRow).Cells(intBatchTxtCol)
                    dgvcText.ReadOnly = True
                    dgvcText.Value = ""

                End If

            Next intRow

        End With

    End Sub

#End Region

    Public Shared Sub PopulateTaltavelTermsCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox)

        Dim db As New SqlConnection
        Dim strSql As String

        Dim intDefaultIndex As Int16 = 0
        Dim blnDefINdexInList As Boolean = False

        db.ConnectionString = dl.ConnectString
        db.Open()

        strSql = "SELECT 2,"
        strSql &= vbCrLf & " MESSAGE_CODE AS CODE,"
        strSql &= vbCrLf & " MESSAGE AS DESCRIPTION"
        strSql &= vbCrLf & " FROM DSDBA.DELIVERY_MSGS"
        strSql &= vbCrLf & " UNION"
        strSql &= vbCrLf & " SELECT 1,"
        strSql &= vbCrLf & " 0,"
        strSql &= vbCrLf & " '<none>'"
        strSql &= vbCrLf & " ORDER BY 1, 2"

        Dim cmdQuery As New SqlCommand(strSql, db)
        Dim adpInvs As New SqlDataAdapter
        Dim dstInvs As New DataSet("dsLookup")

        '
        ' Fill the datatset
        '
        adpInvs.SelectCommand = cmdQuery
        ' Fill names the table "Lookup", but it is read back everywhere as Tables(0), the only
        ' table in this new DataSet.
        adpInvs.Fill(dstInvs, "Lookup")

        '
        ' Take note (TRUE or FALSE) of whether the default index points to the last row
        ' (done now while we have all the data in a dataset)
        '
        If dstInvs.Tables(0).Rows.Count = intDefaultIndex + 1 Then
            ' With intDefaultIndex at 0, this is True only when the query returns exactly one row,
            ' i.e. just the placeholder. In either branch below, index 0 (the placeholder) ends up
            ' selected.
            blnDefINdexInList = True
        End If

        '
        ' Populate the combo
        '
        ctlToPop.DataSource = Nothing
        ' Clearing DataSource first drops the previous binding before the new table is attached
        ' and the member names are set.
        ctlToPop.DataSource = dstInvs.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        ' These are only reference clears. The combo still holds the DataTable through its
        ' DataSource, so the data stays alive after this method returns.
        adpInvs = Nothing
        dstInvs = Nothing

        db.Close()

        ' Selecting an index can raise an exception, for example when the bound table has no rows.
        ' In that case the combo is left with no selection (-1).
        Try
            If blnDefINdexInList Then
                ctlToPop.SelectedIndex = intDefaultIndex
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    Public Shared Sub PopulateTaltavelTransportCombo(ByVal dl As clsDatabaseLogon, _
                                                     ByVal ctlToPop As ComboBox)

        Dim db As New SqlConnection
        Dim strSql As String

        Dim intDefaultIndex As Int16 = 0
        Dim blnDefINdexInList As Boolean = False

        db.ConnectionString = dl.ConnectString
        db.Open()

        strSql = "SELECT 2,"
        strSql &= vbCrLf & " MESSAGE_CODE AS CODE,"
        strSql &= vbCrLf & " MESSAGE AS DESCRIPTION"
        strSql &= vbCrLf & " FROM DSDBA.TRANSPORT_MSGS"
        strSql &= vbCrLf & " UNION"
        strSql &= vbCrLf & " SELECT 1,"
        strSql &= vbCrLf & " 0,"
        strSql &= vbCrLf & " '<none>'"
        strSql &= vbCrLf & " ORDER BY 1, 2"

        Dim cmdQuery As New SqlCommand(strSql, db)
        Dim adpInvs As New SqlDataAdapter
        Dim dstInvs As New DataSet("dsLookup")

        '
        ' Fill the datatset
        '
        adpInvs.SelectCommand = cmdQuery
        adpInvs.Fill(dstInvs, "Lookup")

        '
        ' Take note (TRUE or FALSE) of whether the default index points to the last row
        ' (done now while we have all the data in a dataset)
        '
        If dstInvs.Tables(0).Rows.Count = intDefaultIndex + 1 Then
            blnDefINdexInList = True
        End If

        '
        ' Populate the combo
        '
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstInvs.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        adpInvs = Nothing
        dstInvs = Nothing

        db.Close()

        Try
            If blnDefINdexInList Then
                ctlToPop.SelectedIndex = intDefaultIndex
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Codes here are text, so the placeholder uses 'XX' rather than 0 to keep the UNION's CODE
    ''' column a single type.
    ''' </summary>
    Public Shared Sub PopulateTaltavelTransactionTypeCombo(ByVal dl As clsDatabaseLogon, _
                                                           ByVal ctlToPop As ComboBox)

        Dim db As New SqlConnection
        Dim strSql As String

        Dim intDefaultIndex As Int16 = 0
        Dim blnDefINdexInList As Boolean = False

        db.ConnectionString = dl.ConnectString
        db.Open()

        strSql = "SELECT 2,"
        strSql &= vbCrLf & " CODE AS CODE,"
        ' The display text combines code and title, for example a code "SI" with title "Invoice"
        ' shows as "SI - Invoice". If TITLE is NULL, SQL Server's default concatenation makes the
        ' whole description NULL.
        strSql &= vbCrLf & " CODE + ' - ' + TITLE AS DESCRIPTION"
        strSql &= vbCrLf & " FROM DSDBA.TRANSACTION_TYPES"
        strSql &= vbCrLf & " UNION"
        strSql &= vbCrLf & " SELECT 1,"
        strSql &= vbCrLf & " 'XX',"
        strSql &= vbCrLf & " '<none>'"
        strSql &= vbCrLf & " ORDER BY 1, 2"

        Dim cmdQuery As New SqlCommand(strSql, db)
        Dim adpInvs As New SqlDataAdapter
        Dim dstInvs As New DataSet("dsLookup")

        '
        ' Fill the datatset
        '
        adpInvs.SelectCommand = cmdQuery
        adpInvs.Fill(dstInvs, "Lookup")

        '
        ' Take note (TRUE or FALSE) of whether the default index points to the last row
        ' (done now while we have all the data in a dataset)
        '
        If dstInvs.Tables(0).Rows.Count = intDefaultIndex + 1 Then
            blnDefINdexInList = True
        End If

        '
        ' Populate the combo
        '
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstInvs.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        adpInvs = Nothing
        dstInvs = Nothing

        db.Close()

        Try
            If blnDefINdexInList Then
                ctlToPop.SelectedIndex = intDefaultIndex
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' strEuOrOrigin selects the filter. "E" keeps countries with COUNTRY_TYPE 'EU', "O" keeps
    ''' those with INTRASTAT 'Y', and any other value lists every country. blnUseCodeNotID switches
    ''' the bound value between COUNTRY_ID and SHORT_CODE.
    ''' </summary>
    Public Shared Sub PopulateTaltavelCountryCombo(ByVal dl As clsDatabaseLogon, _
                                                   ByVal ctlToPop As ComboBox, _
                                                   ByVal strEuOrOrigin As String, _
                                                   Optional ByVal blnUseCodeNotID As Boolean = False)

        Dim db As New SqlConnection
        Dim strSql As String

        Dim intDefaultIndex As Int16 = 0
        Dim blnDefINdexInList As Boolean = False

        db.ConnectionString = dl.ConnectString
        db.Open()

        strSql = "SELECT 2,"
        If blnUseCodeNotID Then
            strSql &= vbCrLf & " SHORT_CODE AS CODE,"
        Else
            strSql &= vbCrLf & " COUNTRY_ID AS CODE,"
        End If
        strSql &= vbCrLf & " SHORT_CODE + ' - ' + COUNTRY AS DESCRIPTION"
        strSql &= vbCrLf & " FROM DSDBA.COUNTRIES"
        If strEuOrOrigin = "E" Then
            strSql &= vbCrLf & " WHERE COUNTRY_TYPE = 'EU'"
        End If
        If strEuOrOrigin = "O" Then
            strSql &= vbCrLf & " WHERE INTRASTAT = 'Y'"
        End If
        strSql &= vbCrLf & " UNION"
        strSql &= vbCrLf & " SELECT 1,"
        ' The placeholder's code must match the real CODE column's type: 'XX' when binding to the
        ' text SHORT_CODE, 0 when binding to COUNTRY_ID.
        If blnUseCodeNotID Then
            strSql &= vbCrLf & " 'XX',"
        Else
            strSql &= vbCrLf & " 0,"
        End If
        strSql &= vbCrLf & " '<none>'"
        strSql &= vbCrLf & " ORDER BY 1, 2"

        Dim cmdQuery As New SqlCommand(strSql, db)
        Dim adpInvs As New SqlDataAdapter
        Dim dstInvs As New DataSet("dsLookup")

        '
        ' Fill the datatset
        '
        adpInvs.SelectCommand = cmdQuery
        adpInvs.Fill(dstInvs, "Lookup")

        '
        ' Take note (TRUE or FALSE) of whether the default index points to the last row
        ' (done now while we have all the data in a dataset)
        '
        If dstInvs.Tables(0).Rows.Count = intDefaultIndex + 1 Then
            blnDefINdexInList = True
        End If

        '
        ' Populate the combo
        '
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstInvs.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        adpInvs = Nothing
        dstInvs = Nothing

        db.Close()

        Try
            If blnDefINdexInList Then
                ctlToPop.SelectedIndex = intDefaultIndex
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Only payment terms with STATUS 'A' are listed, headed by '&lt;Select Payment Term&gt;' with
    ''' code 'XX'.
    ''' </summary>
    Public Shared Sub PopulatePaymentTermsCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox)

        Dim db As New SqlConnection
        Dim strSql As String

        Dim intDefaultIndex As Int16 = 0
        Dim blnDefINdexInList As Boolean = False

        db.ConnectionString = dl.ConnectString
        db.Open()

        ' Any failure in building, filling or binding is swallowed here. The connection close and
        ' the selection step below still run. If the failure happens after DataSource was cleared,
        ' the combo is left unbound.
        Try
            strSql = "SELECT 2,"
            strSql &= vbCrLf & " PAYMENT_TERM_CODE AS CODE,"
            strSql &= vbCrLf & " PAYMENT_TERM AS DESCRIPTION"
            strSql &= vbCrLf & " FROM DSDBA.PAYMENT_TERMS"
            strSql &= vbCrLf & " WHERE STATUS = 'A'"
            strSql &= vbCrLf & " UNION"
            strSql &= vbCrLf & " SELECT 1,"
            strSql &= vbCrLf & " 'XX',"
            strSql &= vbCrLf & " '<Select Payment Term>'"
            strSql &= vbCrLf & " ORDER BY 1, 2"

            Dim cmdQuery As New SqlCommand(strSql, db)
            Dim adpInvs As New SqlDataAdapter
            Dim dstInvs As New DataSet("dsLookup")

            '
            ' Fill the datatset
            '
            adpInvs.SelectCommand = cmdQuery
            adpInvs.Fill(dstInvs, "Lookup")

            '
            ' Take note (TRUE or FALSE) of whether the default index points to the last row
            ' (done now while we have all the data in a dataset)
            '
            If dstInvs.Tables(0).Rows.Count = intDefaultIndex + 1 Then
                blnDefINdexInList = True
            End If

            '
            ' Populate the combo
            '
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = dstInvs.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"

            adpInvs = Nothing
            dstInvs = Nothing

        Catch objExc As Exception

        End Try

        db.Close()

        Try
            If blnDefINdexInList Then
                ctlToPop.SelectedIndex = intDefaultIndex
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' blnActiveOnly adds the STATUS = 'A' filter; when it is False, codes of every status are
    ''' listed. As in PopulatePaymentTermsCombo, query and binding errors are swallowed.
    ''' </summary>
    Public Shared Sub PopulateCommodityCodesCombo(ByVal dl As clsDatabaseLogon, _
                                                  ByVal ctlToPop As ComboBox, _
                                                  ByVal blnActiveOnly As Boolean)

        Dim db As New SqlConnection
        Dim strSql As String

        Dim intDefaultIndex As Int16 = 0
        Dim blnDefINdexInList As Boolean = False

        db.ConnectionString = dl.ConnectString
        db.Open()

        Try
            strSql = "SELECT 2,"
            strSql &= vbCrLf & " COMMODITY_CODE AS CODE,"
            strSql &= vbCrLf & " DESCRIPTION"
            strSql &= vbCrLf & " FROM DSDBA.commodity_codes"
            If blnActiveOnly Then
                strSql &= vbCrLf & " WHERE STATUS = 'A'"
            End If

            strSql &= vbCrLf & " UNION"
            strSql &= vbCrLf & " SELECT 1,"
            strSql &= vbCrLf & " 'XX',"
            strSql &= vbCrLf & " '<Select Commodity Code>'"
            strSql &= vbCrLf & " ORDER BY 1, 2"

            Dim cmdQuery As New SqlCommand(strSql, db)
            Dim adpInvs As New SqlDataAdapter
            Dim dstInvs As New DataSet("dsLookup")

            '
            ' Fill the datatset
            '
            adpInvs.SelectCommand = cmdQuery
            adpInvs.Fill(dstInvs, "Lookup")

            '
            ' Take note (TRUE or FALSE) of whether the default index points to the last row
            ' (done now while we have all the data in a dataset)
            '
            If dstInvs.Tables(0).Rows.Count = intDefaultIndex + 1 Then
                blnDefINdexInList = True
            End If

            '
            ' Populate the combo
            '
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = dstInvs.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"

            adpInvs = Nothing
            dstInvs = Nothing

        Catch objExc As Exception

        End Try

        db.Close()

        Try
            If blnDefINdexInList Then
                ctlToPop.SelectedIndex = intDefaultIndex
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Loads every row of DSDBA.LEDGERS into a ListBox, with no placeholder entry, no filter and no
    ''' ORDER BY. The display order is therefore whatever order the server returns.
    ''' </summary>
    Public Shared Sub PopulateTaltavelLedgerList(ByVal dl As clsDatabaseLogon, _
                                                 ByVal ctlToPop As ListBox)

        Dim db As New SqlConnection
        Dim strSql As String

        db.ConnectionString = dl.ConnectString
        db.Open()

        strSql = "SELECT LEDGER AS CODE,"
        strSql &= " TITLE AS DESCRIPTION" & vbCrLf
        strSql &= " FROM DSDBA.LEDGERS" & vbCrLf

        Dim cmdQuery As New SqlCommand(strSql, db)
        Dim adpInvs As New SqlDataAdapter
        Dim dstInvs As New DataSet("dsLookup")

        '
        ' Fill the datatset
        '
        adpInvs.SelectCommand = cmdQuery
        adpInvs.Fill(dstInvs, "Lookup")

        '
        ' Populate the list
        '
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstInvs.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        adpInvs = Nothing
        dstInvs = Nothing

        db.Close()

    End Sub

    ''' <summary>
    ''' Builds one filtered ledger query and binds the result to one of three targets. With
    ''' intFillMethod below 10 it binds a combo as CODE/DESCRIPTION, optionally mirrored to
    ''' ctlToPop2. Otherwise it loads the combo's Items with descriptions only. If lstToPop is
    ''' given, that ListBox gets the codes instead. When exactly one real ledger is found, that
    ''' ledger is selected and, if requested, the combo is disabled.
    ''' </summary>
    Public Shared Sub PopulateLedgerCombo(ByVal dl As clsDatabaseLogon, _
                                          ByVal ctlToPop As ComboBox, _
                                          ByVal FillMethod As sseLedgerComboFillMethod, _
                                          ByVal blnIncSelect As Boolean, _
                                          ByVal blnIncAll As Boolean, _
                                          ByVal strLedgerType As String, _
                                          ByVal strLedger As String, _
                                          ByVal blnTwoCbos As Boolean, _
                                          Optional ByVal ctlToPop2 As ComboBox = Nothing, _
                                          Optional ByVal lstToPop As ListBox = Nothing, _
                                          Optional ByVal blnRestrictToAddresses As Boolean = False, _
                                          Optional ByVal strIndex As String = "", _
                                          Optional ByVal blnLockIfOnlyOneFound As Boolean = False)

        Dim db As New SqlConnection
        Dim strSql As String

        ' The fill method is compared numerically below. Values under 10 bind the DataTable, while
        ' 10 and above add plain item strings, so the Select Case and the < 10 tests must agree
        ' with the enum's numbering.
        Dim intFillMethod As Integer = Convert.ToInt16(FillMethod), intCounter As Integer

        Dim intDefaultIndex As Int16 = 0
        Dim blnDefINdexInList As Boolean = False

        db.ConnectionString = dl.ConnectString
        db.Open()

        ' Real ledger rows get sort key 3, '<Select Ledger>' gets 1 and '<All Ledgers>' gets 2.
        ' That keeps the placeholders at the top in that order, ahead of the ledgers sorted by
        ' code.
        strSql = "SELECT 3,"

        strSql &= " L.LEDGER AS CODE,"
        Select Case intFillMethod
            Case sseLedgerComboFillMethod.Code, sseLedgerComboFillMethod.CodeItems 'Co
                strSql &= " L.LEDGER AS DESCRIPTION" & vbCrLf
            Case sseLedgerComboFillMethod.Title, sseLedgerComboFillMethod.TitleItems 'Ti
                strSql &= " L.TITLE AS DESCRIPTION" & vbCrLf
            Case sseLedgerComboFillMethod.CodeAndTitle, sseLedgerComboFillMethod.CodeAndTitleItems 'Co+Ti
                strSql &= " L.LEDGER + ': ' + L.TITLE AS DESCRIPTION" & vbCrLf
        End Select
        ' Source table is M_LEDGER when MELRETIXDatabase is set, SQSDBA.M_LEDGER when DreamVersion is
        ' above 0, and DSDBA.LEDGERS otherwise.
        If dl.MELRETIXDatabase Then
            strSql &= " FROM M_LEDGER L" & vbCrLf
        Else
            If dl.DreamVersion > 0 Then
                If dl.MELRETIXDatabase Then
                    strSql &= " FROM M_LEDGER L" & vbCrLf
                Else
                    strSql &= " FROM SQSDBA.M_LEDGER L" & vbCrLf
                End If
            Else
                strSql &= " FROM DSDBA.LEDGERS L" & vbCrLf
            End If
        End If

        ' Filter priority: a key name in strIndex wins, then an explicit ledger or list, then the
        ' ledger type. Every path appends a WHERE, so the AND clauses added further down always
        ' attach to an existing condition.
        If strIndex <> "" Then
            '
            ' If we have an INDEX, then get the Ledger from M_KEYS
            '
            strSql &= " WHERE LEDGER = (SELECT LEDGER" & vbCrLf
            strSql &= " FROM SQSDBA.M_KEYS" & vbCrLf
            strSql &= " WHERE KEYNAME = @KEYNAME)" & vbCrLf
        Else
            If strLedger <> "" Then
                ' A "|" in strLedger means several ledgers. The split helper's result is placed
                ' straight after IN, while a single ledger goes through the @LEDGER parameter.
                If InStr(strLedger, "|") > 0 Then
                    strSql &= " WHERE L.LEDGER in " & ssArrays.ssSplitStringOnChar(strLedger, "|", 0, True) & vbCrLf
                Else
                    strSql &= " WHERE L.LEDGER = @LEDGER" & vbCrLf
                End If
            Else
                ' "*" means any type. It only excludes ledgers whose code begins with a space.
                If strLedgerType = "*" Then
                    strSql &= " WHERE LEFT(L.LEDGER,1) <> ' '" & vbCrLf
                Else
                    ' The type column is TYPE in the M_LEDGER tables (DreamVersion above 0) and
                    ' LEDGER_TYPE in DSDBA.LEDGERS. Multi-type lists use the same "|" splitting as
                    ' ledger lists.
                    If dl.DreamVersion > 0 Then
                        If InStr(strLedgerType, "|") > 0 Then
                            strSql &= " WHERE L.TYPE in " & ssArrays.ssSplitStringOnChar(strLedgerType, "|", 0, True) & vbCrLf
                        Else
                            strSql &= " WHERE L.TYPE = @LEDGERTYPE" & vbCrLf
                        End If
                    Else
                        If InStr(strLedgerType, "|") > 0 Then
                            strSql &= " WHERE L.LEDGER_TYPE in " & ssArrays.ssSplitStringOnChar(strLedgerType, "|", 0, True) & vbCrLf
                        Else
                            strSql &= " WHERE L.LEDGER_TYPE = @LEDGERTYPE" & vbCrLf
                        End If
                    End If
                End If
            End If
        End If

        ' Company scoping depends on the setup. With MELRETIXDatabase, a ledger must have a
        ' nominal under the company. With DreamVersion above 0, the ledger must also allow input.
        ' Otherwise the ledger row's own COMPANY must match. When both MELRETIXDatabase and
        ' DreamVersion are set, the two M_ tests apply together.
        If dl.MELRETIXDatabase Then
            strSql &= " AND L.LEDGER IN (SELECT LEDGER FROM M_NOMINAL WHERE COMPANYCODE = @COMPANYCODE)" & vbCrLf
        End If

        If dl.DreamVersion > 0 Then
            strSql &= " AND ISNULL(L.INPUTALLOWED,'N') = 'Y'" & vbCrLf
        Else
            strSql &= " AND L.COMPANY = @COMPANYCODE" & vbCrLf
        End If

        If blnRestrictToAddresses Then
            strSql &= " AND L.LEDGER IN (SELECT DISTINCT LEDGER FROM DSDBA.ADDRESSES)"
        End If
        ' Placeholders are only added for combos. A ListBox target gets real ledgers only. For
        ' fill methods 10 and above, they are added as items after the query instead.
        If lstToPop Is Nothing Then
            ' For a combo, add the select and all
            If intFillMethod < 10 Then
                If blnIncSelect Then
                    strSql &= " UNION"
                    strSql &= " SELECT 1,"
                    strSql &= " 'XXXX',"

                    strSql &= " '<Select Ledger>'"

                    ' intDefaultIndex counts the placeholder rows, so it ends up as the index of
                    ' the first real ledger. For example, with both Select and All it is 2, and
                    ' the first ledger sits at index 2.
                    intDefaultIndex += 1
                End If
                If blnIncAll Then
                    strSql &= " UNION"
                    strSql &= " SELECT 2,"
                    strSql &= " 'ALL',"
                    strSql &= " '<All Ledgers>'"

                    intDefaultIndex += 1
                End If
            Else
                'For the other fill methods the select and all entries are added to the items afterwards
            End If
        End If
        ' All four parameters are always added, even when the chosen filter does not use them. A
        ' Nothing argument is coalesced to an empty string so each parameter carries a value.
        strSql &= " ORDER BY 1, 2" & vbCrLf

        Dim cmdQuery As New SqlCommand(strSql, db)
        cmdQuery.Parameters.AddWithValue("@KEYNAME", If(strIndex, ""))
        cmdQuery.Parameters.AddWithValue("@LEDGER", If(strLedger, ""))
        cmdQuery.Parameters.AddWithValue("@LEDGERTYPE", If(strLedgerType, ""))
        cmdQuery.Parameters.AddWithValue("@COMPANYCODE", If(dl.CompanyCode, ""))
        Dim adpInvs As New SqlDataAdapter
        Dim dstInvs As New DataSet("dsLookup")

        '
        ' Fill the dataset
        '
        adpInvs.SelectCommand = cmdQuery
        adpInvs.Fill(dstInvs, "Lookup")

        '
        ' Take note (TRUE or FALSE) of whether the default index points to the last row
        ' (done now while we have all the data in a dataset)
        '
        If dstInvs.Tables(0).Rows.Count = intDefaultIndex + 1 Then
            ' True only when the result holds the placeholders plus exactly one ledger. For
            ' example, with both placeholders, 3 rows means one ledger, and index 2 will be
            ' selected. For fill methods 10 and above, no placeholders are in the SQL, so this
            ' tests for a single row.
            blnDefINdexInList = True
        End If
        '
        ' Populate the combo/listbox
        '
        Dim dtbCodes As DataRow
        ' ctlToPop2 must be supplied whenever blnTwoCbos is True. It is bound to the same
        ' DataTable as ctlToPop, so both combos share one currency position and move together.
        If lstToPop Is Nothing Then
            If intFillMethod < 10 Then
                ctlToPop.DataSource = Nothing
                ctlToPop.DataSource = dstInvs.Tables(0)
                ctlToPop.ValueMember = "CODE"
                ctlToPop.DisplayMember = "DESCRIPTION"
                If blnTwoCbos Then
                    ctlToPop2.DataSource = dstInvs.Tables(0)
                    ctlToPop2.ValueMember = "CODE"
                    ctlToPop2.DisplayMember = "DESCRIPTION"
                End If
            Else
                ' In the item-list mode, the items are plain description strings with no code
                ' behind them. Increasing intDefaultIndex here shifts the single-ledger index past
                ' the added entries. For example, with Select and All added, one ledger lands at
                ' index 2.
                ctlToPop.Items.Clear()
                If blnIncSelect Then
                    ctlToPop.Items.Add("<Select Ledger>")
                    intDefaultIndex += 1
                End If
                If blnIncAll Then
                    ctlToPop.Items.Add("<All Ledgers>")
                    intDefaultIndex += 1
                End If
                For intCounter = 0 To dstInvs.Tables(0).Rows.Count - 1
                    dtbCodes = dstInvs.Tables(0).Rows(intCounter)
                    ctlToPop.Items.Add(dtbCodes("DESCRIPTION"))
                Next intCounter
            End If
        Else
            ' The ListBox receives the CODE values, not descriptions. The selection step below
            ' still acts on ctlToPop, so a combo is needed even when lstToPop is the target.
            lstToPop.Items.Clear()
            For intCounter = 0 To dstInvs.Tables(0).Rows.Count - 1
                dtbCodes = dstInvs.Tables(0).Rows(intCounter)
                lstToPop.Items.Add(dtbCodes("CODE"))
            Next intCounter
        End If

        adpInvs = Nothing
        dstInvs = Nothing

        db.Close()

        ' Re-enabling first means a combo disabled by an earlier single-ledger call is usable
        ' again when the new result has more than one ledger.
        Try
            ctlToPop.Enabled = True
            If blnDefINdexInList Then
                ctlToPop.SelectedIndex = intDefaultIndex
                If blnLockIfOnlyOneFound Then
                    ctlToPop.Enabled = False
                End If
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Lists input-allowed nominals for the logon's company, headed by '&lt;Select Nominal&gt;',
    ''' which is always selected afterwards. Optional filters narrow by type, ledger, bank flag, and
    ''' leading or trailing characters of the nominal code.
    ''' </summary>
    Public Shared Sub PopulateNominalCombo(ByVal dl As clsDatabaseLogon, _
                                           ByVal ctlToPop As ComboBox, _
                                           ByVal blnTitle As Boolean, _
                                           Optional ByVal strType As String = "", _
                                           Optional ByVal strLedger As String = "", _
                                           Optional ByVal blnBankNoms As Boolean = False, _
                                           Optional ByVal strNomStart As String = "", _
                                           Optional ByVal strNomEnd As String = "")

        Dim db As New SqlConnection
        Dim strSql As String

        Dim intDefaultIndex As Int16 = 0

        db.ConnectionString = dl.ConnectString
        db.Open()

        strSql = "SELECT 2,"
        strSql &= vbCrLf & " NOMINAL AS CODE,"

        If blnTitle Then
            strSql &= vbCrLf & " NOMINAL + ': ' + TITLE AS DESCRIPTION"
        Else
            strSql &= vbCrLf & " NOMINAL AS DESCRIPTION"
        End If
        If dl.MELRETIXDatabase Then
            strSql &= vbCrLf & " FROM M_NOMINAL"
        Else
            strSql &= vbCrLf & " FROM SQSDBA.M_NOMINAL"
        End If
        strSql &= vbCrLf & " WHERE ISNULL(INPUTALLOWED,'N') = 'Y'"

        ' Only "T" and "B" add a TYPE filter. An empty or any other value lists nominals of every
        ' type.
        Select Case strType
            Case "T"
                strSql &= vbCrLf & " AND TYPE = 'T'"
            Case "B"
                strSql &= vbCrLf & " AND TYPE = 'B'"
        End Select
        If strLedger <> "" Then
            strSql &= vbCrLf & " AND LEDGER = @LEDGER"
        End If
        If blnBankNoms Then
            strSql &= vbCrLf & " AND EXTERNALALLOC = 'E'"
        End If
        ' The prefix length is taken from the argument itself. For example, strNomStart "40"
        ' becomes LEFT(NOMINAL,2) = '40', matching nominals that start with 40. strNomEnd works
        ' the same way on the trailing characters.
        If strNomStart <> "" Then
            strSql &= vbCrLf & " AND LEFT(NOMINAL," & Len(strNomStart) & ") = @NOMSTART"
        End If
        If strNomEnd <> "" Then
            strSql &= vbCrLf & " AND RIGHT(NOMINAL," & Len(strNomEnd) & ") = @NOMEND"
        End If
        strSql &= vbCrLf & " AND COMPANYCODE = @COMPANYCODE"
        strSql &= vbCrLf & " UNION"
        strSql &= vbCrLf & " SELECT 1,"
        strSql &= vbCrLf & " 'XXXX',"
        strSql &= vbCrLf & " '<Select Nominal>'"
        strSql &= vbCrLf & " ORDER BY 1, 2" & vbCrLf

        ' intDefaultIndex is raised to 1 for the placeholder, but the selection below always uses
        ' index 0, so the placeholder is what appears selected.
        intDefaultIndex += 1

        Dim cmdQuery As New SqlCommand(strSql, db)
        cmdQuery.Parameters.AddWithValue("@LEDGER", If(strLedger, ""))
        cmdQuery.Parameters.AddWithValue("@NOMSTART", If(strNomStart, ""))
        cmdQuery.Parameters.AddWithValue("@NOMEND", If(strNomEnd, ""))
        cmdQuery.Parameters.AddWithValue("@COMPANYCODE", If(dl.CompanyCode, ""))
        Dim adpInvs As New SqlDataAdapter
        Dim dstInvs As New DataSet("dsLookup")

        '
        ' Fill the datatset
        '
        adpInvs.SelectCommand = cmdQuery
        adpInvs.Fill(dstInvs, "Lookup")

        '
        ' Populate the combo
        '
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstInvs.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        adpInvs = Nothing
        dstInvs = Nothing

        db.Close()

        Try
            ' Index 0 is the '<Select Nominal>' row, because its sort key 1 puts it ahead of the
            ' real rows' 2.
            ctlToPop.SelectedIndex = 0
        Catch objExc As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

End Class
