Imports FenbeNix.Common.clsTaltavelPopulate
Imports FenbeNix.Net.ssControls
Imports System.Data.SqlClient

Public Class frmReportingIndexes

    'Module level variables
    '----------------------
    Private mdl As clsDatabaseLogon                       'Database logon object
    ''' <summary>
    ''' The adapter, builder and data set are kept at form level because the Update button saves
    ''' through the same objects that loaded the grid.
    ''' </summary>
    Private dbsData As BindingSource                      'Binding source for load
    Private cbData As SqlCommandBuilder                       'Command builder for load
    Private dsData As DataSet                             'Data set object
    Private daData As SqlDataAdapter                          'Data adapter object
    ''' <summary>
    ''' These positions follow the SELECT column order, with 0 being the hidden REPORT_INDEX_ID, so
    ''' adding, removing or reordering selected fields means renumbering them.
    ''' </summary>
    Private mgcIndexType As Integer = 1                         'Column indexes
    Private mgcIndexLevel As Integer = 2 
    Private mgcIndexTitle As Integer = 3
    Private mgcIndexLedger As Integer = 4
    Private mgcIndexSecurity As Integer = 5
    Private mgcIndexStatus As Integer = 6

    Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'This shows the contents of the reporting indexes table in an editable grid.
        'There may be many rows in the table, so this will just be the first
        'few, depending on the screen resolution.

        SetUpGrid()

    End Sub

    Private Sub SetUpGrid()

        'This basically uses the same routines to set up the grid as the loader
        'screen, except that the report index ID field is invisible. This is because
        'there is no "saved" data to load, and the selection query will return
        'all records in the table.

        'Populate the grid with data
        '---------------------------
        PopulateDataGrid(dgvData)

        'Set the grid style
        '------------------
        SetGridStyle(dgvData, 12, 21, 0, False, False, 0, 0)

        'Change some of the column types
        '-------------------------------
        ChangeUserGridColumnTypes()

        'Set grid headers and column widths
        '----------------------------------
        CustomiseDataGrid()

        'Hide the ID column
        '------------------
        HideGridColumn(dgvData, "REPORT_INDEX_ID")

    End Sub

    Private Sub PopulateDataGrid(ByVal dgvToPop As DataGridView)

        Dim strSQL As String
        Dim cnSQL As New SqlConnection
        Dim cmdSQL As SqlCommand

        'This loads the data with a simple select query

        dgvToPop.DataSource = Nothing
        ' Clearing the columns lets this run again after a save without keeping the combobox
        ' columns added on the previous pass.
        dgvToPop.Columns.Clear()

        'Set up the connection
        '---------------------
        cnSQL.ConnectionString = mdl.ConnectString
        cnSQL.Open()
        Try

        'Set up the select query (M entity)
        '----------------------------------
        strSQL = "SELECT REPORT_INDEX_ID," & vbNewLine
        strSQL += " REPORT_INDEX_TYPE," & vbNewLine
        strSQL += " REPORT_INDEX_LEVEL," & vbNewLine
        strSQL += " REPORT_INDEX_TITLE," & vbNewLine
        strSQL += " REPORT_INDEX_LEDGER," & vbNewLine
        strSQL += " REPORT_INDEX_SECURITY," & vbNewLine
        strSQL += " REPORT_INDEX_STATUS" & vbNewLine
        strSQL += " FROM PCSDBA.M_REPORT_INDEXES" & vbNewLine
        strSQL += " ORDER BY REPORT_INDEX_TITLE"


        'Set up data source object
        '-------------------------

        dbsData = New BindingSource()

        ' Set up the SQL command and data adapters for the standard sorts of jobs that we 
        ' will probably want to carry out on this data, then set up the data set object
        ' and populate that too. Note that you will need a SQL variable declared in the
        ' form for the other parts of this routine, ie the adapters and builders don't 
        ' expect you to pass the SQL as an argument.
        ' ------------------------------------------------------------------------------------

        cmdSQL = New SqlCommand(strSQL, cnSQL)
        daData = New SqlDataAdapter()
        dsData = New DataSet("dsData")
        ' The builder derives the insert, update and delete commands from the select, which needs
        ' a key column among those returned, so REPORT_INDEX_ID must stay in the query even though
        ' it is hidden.
        cbData = New SqlCommandBuilder(daData)

        ' Indicate that the data adapter should use the above commands...
        ' ---------------------------------------------------------------
        daData.SelectCommand = cmdSQL

        ' Fill the data set object.
        ' -------------------------
        daData.Fill(dsData)

        ' Set the data source, and that's it.
        ' -----------------------------------
        dbsData.DataSource = dsData.Tables(0)
        dgvToPop.DataSource = dbsData

        Finally
            ' The adapter keeps this connection for the later save, and it reopens a closed connection
            ' itself when Update runs.
            cnSQL.Close()
        End Try


    End Sub

    Private Sub ChangeUserGridColumnTypes()

        'In our table loader, we turn read-only text columns into readable comboboxes
        'when the user might want to change something. For instance, the ACTIVE_YN
        'becomes a combo with Yes|No in it. These are the places where we change that
        'sort of thing.

        'ReportIndexType
        '---------------
        With dgvData

            Dim dtbToUse As DataTable

            dtbToUse = GetReportingIndexTypesDatatable()
            ' The text column is removed and the combobox is added back at the same position, so
            ' the positional column indexes still point at the right fields.
            .Columns.Remove("REPORT_INDEX_TYPE")
            AddGridColumn(dgvData, mgcIndexType, "Combobox", "REPORT_INDEX_TYPE", "Index Type", dtbToUse, "", "", 0, "", False, True, False, False, False, False, False)

            'Active Inactive
            '---------------
            dtbToUse = GetActiveInactiveDatatable("Withdrawn", False, False)
            .Columns.Remove("REPORT_INDEX_STATUS")
            AddGridColumn(dgvData, mgcIndexStatus, "Combobox", "REPORT_INDEX_STATUS", "Status", dtbToUse, "", "", 0, "", False, True, False, False, False, False, False)

            dtbToUse = Nothing

        End With

    End Sub
    Private Sub CustomiseDataGrid()

        'Here, we give each proper headers instead of the actual field names.

        With dgvData

            .Columns(mgcIndexLevel).HeaderText = "Index Level"
            .Columns(mgcIndexTitle).HeaderText = "Index Title"
            .Columns(mgcIndexLedger).HeaderText = "Ledger"
            .Columns(mgcIndexSecurity).HeaderText = "Security Level"


            'Set the column widths so that the data shows
            '--------------------------------------------
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            ' These widths are set after the auto-resize so that they are not overwritten by it.
            .Columns(mgcIndexType).Width = 100
            .Columns(mgcIndexStatus).Width = 80

        End With

    End Sub
    ''' <summary>
    ''' Leaving this empty suppresses the grid's default error dialog, for instance when a stored
    ''' value is not in a combobox list.
    ''' </summary>
    Private Sub dgvData_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvData.DataError

        'This just stops data error messages appearing.

    End Sub

    ''' <summary>
    ''' Checks every row before saving; the first blank required field stops the save, so nothing is
    ''' written until all rows pass.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim intRowCount As Short
        Dim intCount As Short


        Try
            'As usual, we loop through the grid to check the validity of the
            'data.
            '---------------------------------------------------------------

            With dgvData

                .EndEdit()
                dbsData.EndEdit()
                ' A Short counter limits this to 32,767 rows; a larger grid raises an overflow,
                ' which the Catch below reports.
                intRowCount = .Rows.Count - 1
                For intCount = 0 To intRowCount

                    If .Rows(intCount).Cells(mgcIndexType).Value Is DBNull.Value Then
                        MessageBox.Show("You can't leave the index type blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    If .Rows(intCount).Cells(mgcIndexLevel).Value Is DBNull.Value Then
                        MessageBox.Show("You must enter an index level ('1' is OK)!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    If .Rows(intCount).Cells(mgcIndexTitle).Value Is DBNull.Value Then
                        MessageBox.Show("You can't leave the index title blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    If .Rows(intCount).Cells(mgcIndexSecurity).Value Is DBNull.Value Then
                        MessageBox.Show("You must enter a security level (zero is OK)!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    If .Rows(intCount).Cells(mgcIndexStatus).Value Is DBNull.Value Then
                        ' The default is written into the grid cell, so it reaches the data set
                        ' and is saved by the Update below.
                        .Rows(intCount).Cells(mgcIndexStatus).Value = "A"
                    End If


                Next

            End With


            'Now the data is correct, we can update the underlying data set, and
            'the database through that. Note that if you make textual changes, the
            'data adapter picks up the changes, and makes any necessary record insertions
            'as well. You don't have to do this "manually".
            '-------------------------------------------------------------------------
            dbsData.EndEdit()
            daData.Update(dsData)


            'Re-set up the grid
            '------------------
            SetUpGrid()


        Catch ex As Exception
            MessageBox.Show("Error updating indexes: " & vbNewLine & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

    ''' <summary>
    ''' This must be set before the form loads, because loading uses its connect string and the
    ''' messages use its application name.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return Me.mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            Me.mdl = value
        End Set
    End Property

End Class
