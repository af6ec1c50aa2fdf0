' Lets the user view, edit, add and delete the payment terms of the logged-on company in an
' editable grid. Load calls SetUpGrid, which fills the grid from PAYMENT_TERMS through a data
' adapter and then restyles and reshapes its columns. The adapter, dataset and binding source are
' kept in fields so the Update button can write grid edits back through the command builder.
' Delete counts uses of the term in two other tables before deleting it, then rebuilds the grid.
' DatabaseLogon must be set before the form loads, because every query reads its connection string
' and company code.
Imports System.Data.SqlClient
Imports FenbeNix.Net.ssControls

Public Class frmPaymentterms


    ' ========== Form Level Variables ========== *

    Private mdl As clsDatabaseLogon

    ''' <summary>
    ''' Sits between the dataset's first table and the grid; it is replaced on every reload.
    ''' </summary>
    Private dbsData As BindingSource

    ''' <summary>
    ''' Attached to daData so it can generate insert, update and delete commands from the select
    ''' command when daData.Update runs.
    ''' </summary>
    Private cbData As SqlCommandBuilder

    Private dsData As DataSet

    ''' <summary>
    ''' Its select command is set in PopulateDataGrid, and btnUpdate_Click reuses it to save
    ''' changes.
    ''' </summary>
    Private daData As SqlDataAdapter

    ' Column IDs for datagridview
    Private mgcCompany As Integer = 0

    ''' <summary>
    ''' These indexes follow the order of the SELECT list. STATUS is re-added at index 3, so
    ''' mgcStatus still points to it.
    ''' </summary>
    Private mgcTermCode As Integer = 1

    Private mgcTermName As Integer = 2

    Private mgcStatus As Integer = 3

    ' ========== EVENTS ========== *
    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' SetUpGrid reads mdl, so DatabaseLogon must already be assigned when the form loads.
        SetUpGrid()

    End Sub
    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing

    End Sub


    ' ========== SET UP STUFF... ========== *
    Private Sub SetUpGrid()

        ' Populate grid
        PopulateDataGrid(dgvData)

        ' Set style
        SetGridStyle(dgvData, 12, 21, 0, False, False, 0, 0)

        ' Change user grid column types
        ChangeUserGridColumnTypes()

        ' This runs after the Status column is rebuilt, so the width set here applies to the new
        ' combobox column.
        CustomiseDataGrid()

        ' Hide the company column
        HideGridColumn(dgvData, "COMPANY")
    End Sub
    Private Sub PopulateDataGrid(ByVal dgvToPop As DataGridView)
        ' *
        ' * PURPOSE : PopulateDataGrid
        ' * PARAMS : as above
        ' * RETURNS : nothing
        ' *

        Dim db As SqlConnection = New SqlConnection
        Dim sSQL As String
        Dim cmdSelect As SqlCommand

        ' Set the data grid to nothing
        ' and clear the columns
        dgvToPop.DataSource = Nothing
        ' Clearing the columns lets the grid build them again from the new table. This matters
        ' because SetUpGrid runs again after every save and delete.
        dgvToPop.Columns.Clear()

        db.ConnectionString = mdl.ConnectString
        db.Open()

        ' Build up SQL 
        sSQL = "SELECT COMPANY,"
        sSQL &= vbCrLf & " PAYMENT_TERM_CODE,"
        sSQL &= vbCrLf & " PAYMENT_TERM,"
        sSQL &= vbCrLf & " STATUS"
        sSQL &= vbCrLf & " FROM DSDBA.PAYMENT_TERMS"
        sSQL &= vbCrLf & " WHERE COMPANY = @Company"
        sSQL &= vbCrLf & " ORDER BY PAYMENT_TERM"

        dbsData = New BindingSource
        cmdSelect = New SqlCommand(sSQL, db)
        ' If the company code is Nothing it becomes an empty string. The query then returns only
        ' rows whose COMPANY is ''.
        cmdSelect.Parameters.AddWithValue("@Company", If(mdl.CompanyCode, ""))
        daData = New SqlDataAdapter
        dsData = New DataSet("dsData")
        ' The builder reads the adapter's select command when it generates commands at update
        ' time, so it can be created before SelectCommand is set.
        cbData = New SqlCommandBuilder(daData)

        daData.SelectCommand = cmdSelect
        daData.Fill(dsData)

        ' The query's result is unnamed, so it lands in Tables(0).
        dbsData.DataSource = dsData.Tables(0)
        dgvToPop.DataSource = dbsData
        ' daData.Update later opens this closed connection itself, because the adapter opens and
        ' closes a closed connection around its work.
        db.Close()


    End Sub
    Private Sub ChangeUserGridColumnTypes()
        '
        ' PURPOSE: Change the getGridTypes()
        ' array so the grid displays properly
        '
        ' PARAMS: Datagridview
        ' RETURNS: nothing
        '

        With dgvData
            Dim dt As DataTable

            dt = GetActiveInactiveDatatable("Withdrawn", False, False)

            ' Status
            .Columns.Remove("STATUS")
            ' The bound STATUS text column is replaced by a combobox column at the same index,
            ' mgcStatus, using dt as its item list.
            AddGridColumn(dgvData, mgcStatus, "Combobox", "STATUS", "Status", dt, "", "", 0, "", False, True, False, False,
                      False, False, False)
            dt = Nothing

        End With

    End Sub
    Private Sub CustomiseDataGrid()
        With dgvData
            .Columns(mgcTermCode).HeaderText = "Code"
            .Columns(mgcTermName).HeaderText = "Terms"
            ' All columns are first sized to fit their content, then the Status width is fixed at
            ' 80.
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            .Columns(mgcStatus).Width = 80

        End With


    End Sub

    ' ========== MENUS ========== *
    Private Sub dgvData_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) _
        Handles dgvData.DataError
        '
        ' PURPOSE: The data error handler
        '
        ' PARAMS: All datagridview events
        ' RETURNS: nothing
        '

        ' Consume the exception

    End Sub
    Private Sub cmsGridDeleteTerm_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles cmsGridDeleteTerm.Click
        '
        ' PURPOSE: Delete selected payment term
        ' PARAMS/RETURNS: As above
        '
        Dim idx As Int16

        With dgvData
            idx = CType(.CurrentCell.RowIndex, Int16)
            ' A negative row index ends the handler before any prompt.
            If idx < 0 Then Return
            Dim paymentTerm As String = .Rows(idx).Cells(mgcTermCode).Value

            If MessageBox.Show("Are you sure you want to delete payment term '" & paymentTerm & "'? This could leave " &
                       "orphan database records...", mdl.AppAndVersion(2), MessageBoxButtons.YesNo,
                           MessageBoxIcon.Question) = Windows.Forms.DialogResult.No Then
                Exit Sub
            End If

            Dim paymentTermCode As String = .Rows(idx).Cells(mgcTermCode).Value
            ' Single quotes are doubled so the code can sit inside SQL literals. For example, AB'C
            ' becomes AB''C.
            Dim sqlTermCode As String = Replace(paymentTermCode, "'", "''")
            Dim sError As String = "", sSQL As String = ""

            ' Check that the selected payment term is not used by any document
            sSQL = "SELECT (SELECT COUNT('x') " &
                   vbCrLf & " FROM DSDBA.DOCUMENTS " &
                   vbCrLf & " WHERE ISNULL(payment_term_code,'') = '" & sqlTermCode & "')" & vbCrLf &
                   " + (SELECT COUNT('x') " &
                   vbCrLf & " FROM PCSDBA.M_QUOTATIONS" &
                   vbCrLf & " WHERE ISNULL(payment_term_code,'') = '" & sqlTermCode & "')"

            Dim o As Object

            o = ssDatabaseServices.ssExecuteScriptScalar(mdl, sError, sSQL)
            ' If the helper returns error text, the count failed, so the delete is abandoned
            ' rather than treating the count as zero.
            If sError <> "" Then
                MessageBox.Show("Error checking payment term usage: " & vbCrLf & sError, mdl.AppAndVersion(2),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            Dim intCount As Integer = Convert.ToInt32(o)

            If intCount > 0 Then
                MessageBox.Show("Sorry, but you can't delete this payment term - it has been used.", mdl.AppAndVersion(2),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
                Return
            End If

            ' The delete is limited to the current company, with its code quoted the same way as
            ' the term code.
            sSQL = "DELETE FROM DSDBA.PAYMENT_TERMS WHERE COMPANY = '" & Replace(mdl.CompanyCode, "'", "''") &
                   "' AND payment_term_code = '" & sqlTermCode & "'"
            Dim wasOK As Int32 = ssDatabaseServices.ssExecuteScript(mdl, sError, sSQL, 30)

            ' A return of 0 counts as failure, and sError is shown to the user.
            If wasOK = 0 Then
                MessageBox.Show("Error deleting payment term: " & vbCrLf & sError, mdl.AppAndVersion(2),
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Exclamation)
                Exit Sub
            End If
            ' Reloads from the database so the deleted term leaves the grid.
            SetUpGrid()
        End With
    End Sub
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles btnUpdate.Click

        Try
            Dim irow As Int16

            With dgvData
                For irow = 0 To .Rows.Count - 1
                    ' Skips the new-row placeholder, then stamps each real row with the current
                    ' company before validating it.
                    If .Rows(irow).IsNewRow Then Continue For
                    ' Set company ID so they don't have to
                    .Rows(irow).Cells(mgcCompany).Value = mdl.CompanyCode


                    ' Validation stops at the first row with a blank code or name, and nothing is
                    ' saved. Company and status values already written to earlier rows stay in the
                    ' grid.
                    If .Rows(irow).Cells(mgcTermCode).Value Is DBNull.Value Then
                        MessageBox.Show("You can't leave the code blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    If .Rows(irow).Cells(mgcTermName).Value Is DBNull.Value Then
                        MessageBox.Show("You can't leave the terms blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK,
                                    MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    ' A blank status gets the default "A" before saving.
                    If .Rows(irow).Cells(mgcStatus).Value Is DBNull.Value Then .Rows(irow).Cells(mgcStatus).Value = "A"
                Next
            End With

            ' Sends every added, changed and deleted row in dsData through the commands the
            ' builder generates.
            daData.Update(dsData)

            ' Reload and refresh grid
            SetUpGrid()


        Catch ex As Exception
            ' This catches errors from both the loop and the update. The grid is not reloaded, so
            ' the user's edits stay on screen.
            MessageBox.Show("Error updating payment terms: " & vbCrLf & ex.Message, mdl.AppAndVersion(2),
                            MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End Try

    End Sub


    ' ========== Properties ========== *

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            ' Setting this replaces the logon used by all later queries, but the grid is not
            ' reloaded when it changes.
            mdl = value
        End Set
    End Property

End Class
