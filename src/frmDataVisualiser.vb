' Displays the rows of a DataTable in the dgvMain grid, with a record count label. Callers set the
' public properties before the form loads, because the Load handler reads them once. It uses the
' first table of MainDataSet if one was given, otherwise MainDataTable, and calls LoadData when
' that table has rows or TidyGrid when it is empty or missing. LoadData rebuilds the grid columns
' from the table's column names, copies each value with some display mapping, can append a running
' total of the last column, and then hides the requested columns.
Imports FenbeNix.Net
Imports FenbeNix.Net.ssControls
Imports FenbeNix.Net.ssStrings

Public Class frmDataVisualiser

    Private mblnDontSentenceCaseColumnNames As Boolean
    ''' <summary>
    ''' Applied as the form width after loading, but only when it is greater than 0.
    ''' </summary>
    Private mintOverrideWidth As Integer

    Private mdsMainDataSet As DataSet
    Private mdtMainDataTable As DataTable


    ''' <summary>
    ''' Index of a grid column to hide after loading. It defaults to 0, so unless a caller sets -1
    ''' the first column is hidden.
    ''' </summary>
    Private mintHideColumn As Int16
    ''' <summary>
    ''' Extra column indexes to hide. Entries of -1 are skipped.
    ''' </summary>
    Private mintAlsoHideColumns() As Int16
    Private mblnAddRunningTotal As Boolean


    ''' <summary>
    ''' A row whose value in mintWarningColumn equals this text gets mintRedColumn's cell coloured
    ''' red in that row.
    ''' </summary>
    Private mstrWarningText As String
    Private mintWarningColumn As Int32
    Private mintRedColumn As Int32

    Private Sub frmDataVisualiser_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' With the top area hidden, the grid moves up and grows by 40 to fill the freed space.
        If Me.TopBitsVisible = False Then
            dgvMain.Height += 40
            dgvMain.Top = 10
        End If

        lblRecordsFound.Text = "0 Records Found"
        ' A supplied DataSet takes precedence: its first table replaces any table set through
        ' MainDataTable.
        If mdsMainDataSet IsNot Nothing Then
            mdtMainDataTable = mdsMainDataSet.Tables(0)
        End If

        If mdtMainDataTable IsNot Nothing Then
            If mdtMainDataTable.Rows.Count > 0 Then
                LoadData()
            Else
                TidyGrid()
            End If
        Else
            TidyGrid()
        End If

        ' Width is applied last, so the override stands whatever the grid loading did.
        If mintOverrideWidth > 0 Then
            Me.Width = mintOverrideWidth
        End If

    End Sub

    Private Sub frmDataVisualiser_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Rows are cleared on close, so reopening the same instance rebuilds the grid from scratch
        ' in Load.
        dgvMain.Rows.Clear()
        lblRecordsFound.Text = "0 Records Found"
    End Sub

    Private Sub frmDataVisualiser_TakeActionNow() Handles Me.TakeActionNow

    End Sub

    ''' <summary>
    ''' Rebuilds the grid columns and rows from mdtMainDataTable, which the caller has already
    ''' checked is non-null with at least one row.
    ''' </summary>
    Private Sub LoadData()
        dgvMain.Rows.Clear()
        dgvMain.Columns.Clear()
        lblRecordsFound.Text = "0 Records Found"

        Dim drRow As DataRow
        Dim intCol As Int16
        Dim intRow As Int16
        Dim intColumnCount As Int16
        Dim strColumnName As String
        Dim strColumnTag As String
        Dim strColumnText As String
        With mdtMainDataTable

            intColumnCount = .Columns.Count

            ' Columns are walked from last to first and each is added at position 0. Inserting at
            ' the front rebuilds the table's left-to-right order, so grid column N matches table
            ' column N, which the cell copying below relies on.
            For intCol = (.Columns.Count - 1) To 0 Step -1

                ' The column Name (after "col") turns slashes, backslashes and pipes into
                ' underscores and drops apostrophes. For example, "Start_Date/Time" becomes tag
                ' "Start_Date_Time".
                strColumnName = .Columns(intCol).ColumnName
                strColumnName = Replace(strColumnName, "/", "_")
                strColumnName = Replace(strColumnName, "\", "_")
                strColumnName = Replace(strColumnName, "|", "_")
                strColumnName = Replace(strColumnName, "'", "")
                strColumnTag = strColumnName

                ' The header text keeps slashes but turns underscores into spaces, so
                ' "Start_Date/Time" shows as "Start Date/Time" before optional sentence casing.
                strColumnName = .Columns(intCol).ColumnName
                strColumnName = Replace(strColumnName, "\", "_")
                strColumnName = Replace(strColumnName, "|", "_")
                strColumnName = Replace(strColumnName, "'", "")
                strColumnName = Replace(strColumnName, "_", " ")
                If mblnDontSentenceCaseColumnNames = False Then strColumnName = ssSentenceCase(strColumnName, True, False, True, True)
                strColumnText = strColumnName

                ssControls.AddGridColumn(dgvMain, 0, "Textbox", "col" & strColumnTag, strColumnText, Nothing, "", "", 0, "", False, True, False, False, False, False, False)

            Next

            ' The running-total column is placed at index intColumnCount, after every data column.
            If mblnAddRunningTotal = True Then ssControls.AddGridColumn(dgvMain, intColumnCount, "Textbox", "colRunningTotal", "Running Total", Nothing, "", "", 0, "", False, True, False, False, False, False, False)

        End With

        With dgvMain

            For intRow = 0 To (mdtMainDataTable.Rows.Count - 1)

                drRow = mdtMainDataTable.Rows(intRow)

                .Rows.Add()

                For intCol = 0 To (mdtMainDataTable.Columns.Count - 1)
                    Dim strOutput As String
                    ' Null cells are left empty.
                    If drRow.IsNull(intCol) = False Then
                        strOutput = CType(drRow.Item(intCol), String)
                        ' Non-numeric text that parses as a date is shown as dd/MM/yyyy. Numbers
                        ' are excluded so they are never reformatted as dates.
                        If IsNumeric(strOutput) = False And IsDate(strOutput) = True Then
                            .Rows(intRow).Cells(intCol).Value = Format(drRow.Item(intCol), "dd/MM/yyyy")
                        Else

                            Select Case UCase(mdtMainDataTable.Columns(intCol).ColumnName)
                                Case "ACTIVE"
                                    ' Only single-character values are mapped: "0", "N" or "n"
                                    ' show "No" and any other single character shows "Yes". Longer
                                    ' values are copied unchanged.
                                    If Len(drRow.Item(intCol)) = 1 Then
                                        If Convert.ToString(drRow.Item(intCol)) = "0" Or UCase(drRow.Item(intCol)) = "N" Then
                                            .Rows(intRow).Cells(intCol).Value = "No"
                                        Else
                                            .Rows(intRow).Cells(intCol).Value = "Yes"
                                        End If
                                    Else
                                        .Rows(intRow).Cells(intCol).Value = drRow.Item(intCol)
                                    End If

                                Case "STATUS"

                                    ' Single-character codes map A to Active and S to System
                                    ' (either case), and every other single character to
                                    ' Withdrawn. Longer values are copied unchanged.
                                    If Len(drRow.Item(intCol)) = 1 Then
                                        If UCase(drRow.Item(intCol)) = "A" Then
                                            .Rows(intRow).Cells(intCol).Value = "Active"
                                        Else

                                            If UCase(drRow.Item(intCol)) = "S" Then
                                                .Rows(intRow).Cells(intCol).Value = "System"
                                            Else
                                                .Rows(intRow).Cells(intCol).Value = "Withdrawn"
                                            End If

                                        End If
                                    Else
                                        .Rows(intRow).Cells(intCol).Value = drRow.Item(intCol)
                                    End If

                                Case Else

                                    .Rows(intRow).Cells(intCol).Value = drRow.Item(intCol)
                                    ' The warning check runs only in this branch, so date-like
                                    ' values and ACTIVE or STATUS columns never trigger it.
                                    If intCol = mintWarningColumn Then
                                        If drRow.Item(intCol) = mstrWarningText Then
                                            .Rows(intRow).Cells(mintRedColumn).Style.BackColor = Color.Red
                                        End If
                                    End If

                            End Select

                        End If

                    End If
                Next

                ' After the inner loop, intCol equals the table's column count, so cell intCol is
                ' the running total and intCol - 1 is the last data column. For last-column values
                ' 5, -8 and 10, the totals are 5, -3 and 7.
                If mblnAddRunningTotal = True Then
                    If intRow = 0 Then
                        .Rows(intRow).Cells(intCol).Value = .Rows(intRow).Cells(intCol - 1).Value
                    Else
                        .Rows(intRow).Cells(intCol).Value = .Rows(intRow - 1).Cells(intCol).Value + .Rows(intRow).Cells(intCol - 1).Value
                    End If
                    ' Negative totals are highlighted in red, such as -3 in the example above.
                    If .Rows(intRow).Cells(intCol).Value < 0 Then .Rows(intRow).Cells(intCol).Style.BackColor = Color.Red
                End If

            Next

        End With

        ssControls.SetGridStyle(dgvMain, 12, 23, 0, False, False, 0, 0)
        ' After the loop, intRow equals the row count, so 3 rows give "3 Records Found".
        lblRecordsFound.Text = intRow.ToString & " Records Found"

        If mintHideColumn > -1 Then dgvMain.Columns(mintHideColumn).Visible = False

        If mintAlsoHideColumns IsNot Nothing Then
            ' The upper bound of an empty array is -1, so an empty array skips the loop.
            If mintAlsoHideColumns.GetUpperBound(0) >= 0 Then
                For intLoop As Int16 = 0 To mintAlsoHideColumns.GetUpperBound(0)
                    If mintAlsoHideColumns(intLoop) > -1 Then dgvMain.Columns(mintAlsoHideColumns(intLoop)).Visible = False
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Used when there is no data: styles the empty grid the same way LoadData does and resets the
    ''' count.
    ''' </summary>
    Private Sub TidyGrid()
        ssControls.SetGridStyle(dgvMain, 12, 23, 0, False, False, 0, 0)
        lblRecordsFound.Text = "0 Records Found"

    End Sub

    Public Property HideColumn() As Int16
        Get
            Return mintHideColumn
        End Get
        Set(ByVal value As Int16)
            mintHideColumn = value
        End Set
    End Property

    Public Property AlsoHideColumns() As Int16()
        Get
            Return mintAlsoHideColumns
        End Get
        Set(ByVal value As Int16())
            mintAlsoHideColumns = value
        End Set
    End Property

    Public Property AddRunningTotal() As Boolean
        Get
            Return mblnAddRunningTotal
        End Get
        Set(ByVal value As Boolean)
            mblnAddRunningTotal = value
        End Set
    End Property
    ''' <summary>
    ''' Read only in Load. When set, its first table overrides MainDataTable.
    ''' </summary>
    Public Property MainDataSet() As DataSet
        Get
            Return mdsMainDataSet
        End Get
        Set(ByVal value As DataSet)
            mdsMainDataSet = value
        End Set
    End Property
    ''' <summary>
    ''' Used only when MainDataSet is not set, since Load otherwise replaces it.
    ''' </summary>
    Public Property MainDataTable() As DataTable
        Get
            Return mdtMainDataTable
        End Get
        Set(ByVal value As DataTable)
            mdtMainDataTable = value
        End Set
    End Property
    Public Property DontSentenceCaseColumnNames() As Boolean
        Get
            Return mblnDontSentenceCaseColumnNames
        End Get
        Set(ByVal value As Boolean)
            mblnDontSentenceCaseColumnNames = value
        End Set
    End Property
    Public Property OverrideWidth() As Integer
        Get
            Return mintOverrideWidth
        End Get
        Set(ByVal value As Integer)
            mintOverrideWidth = value
        End Set
    End Property

    Public Property WarningText() As String
        Get
            Return mstrWarningText
        End Get
        Set(ByVal value As String)
            mstrWarningText = value
        End Set
    End Property

    ''' <summary>
    ''' An index into the table's columns, compared only for columns outside the ACTIVE and STATUS
    ''' mappings.
    ''' </summary>
    Public Property WarningColumn() As Integer
        Get
            Return mintWarningColumn
        End Get
        Set(ByVal value As Integer)
            mintWarningColumn = value
        End Set
    End Property

    ''' <summary>
    ''' A grid column index whose cell is coloured red when the warning text matches in that row.
    ''' </summary>
    Public Property RedColumn() As Integer
        Get
            Return mintRedColumn
        End Get
        Set(ByVal value As Integer)
            mintRedColumn = value
        End Set
    End Property

End Class
