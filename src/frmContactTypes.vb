Imports System.Data.SqlClient
Imports FenbeNix.Net

''' <summary>
''' Class for handling the procedures and functions relating to contact types.
''' </summary>
Public Class frmContactTypes
    Inherits FenbeNix.Net.frmMasterDialog

    Private mdl As clsDatabaseLogon

    Private dbsData As BindingSource
    Private cbData As SqlCommandBuilder
    Private dsData As DataSet
    Private daData As SqlDataAdapter

    ''' <summary>
    ''' These indexes rely on the SELECT column order ID, name, status. STATUS must stay at index 2
    ''' after it is swapped for a combo column.
    ''' </summary>
    Private mgcID As Integer = 0
    Private mgcTypeName As Integer = 1
    Private mgcStatus As Integer = 2

    Private Sub Me_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        SetUpGrid()

    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

    End Sub

    ''' <summary>
    ''' Read-only is reapplied to system rows whenever the grid gets focus. Any error is ignored, so
    ''' focusing the grid never shows a message.
    ''' </summary>
    Private Sub dgvData_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvData.Enter

        Try
            LockRows()
        Catch ex As Exception

        End Try

    End Sub

    Private Sub SetUpGrid()
        ' Sets up the datagrids and the combos/lists/sorts/populates/disables etc.

        PopulateDataGrid(dgvData)

        'Set looks of data GRID
        '(normal colour, alternate colour, background colour required, grid lines visible,column headings visible,forecolor,backcolour)
        ssControls.SetGridStyle(dgvData, 12, 21, 0, False, False, 0, 0)
        ' This must follow PopulateDataGrid because it replaces the STATUS column just loaded.
        ' CustomiseDataGrid must come after it because it sizes that new column.
        ChangeUserGridColumnTypes()
        'Change certain columns into combos/buttons/whatever.
        CustomiseDataGrid()
        'Customise column widths and so on so it looks good.
        ssControls.HideGridColumn(dgvData, "CONTACT_TYPE_ID")
        ' Runs last so it reads status values from the final set of columns.
        LockRows()
    End Sub
    Private Sub PopulateDataGrid(ByVal dgvToPop As DataGridView)
        ' Populates the datagrid with the contact types.

        Dim strSql As String
        Dim dbConn As New SqlConnection

        ' Clearing first stops columns from piling up when the grid is reloaded after a delete or
        ' update.
        dgvToPop.DataSource = Nothing
        dgvToPop.Columns.Clear()

        ' Assign the connection string from the database logon
        dbConn.ConnectionString = mdl.ConnectString
        dbConn.Open()
        Try

        ' Select all contact types...
        strSql = "SELECT CONTACT_TYPE_ID,"
        strSql = strSql & vbCrLf & " CONTACT_TYPE_NAME,"
        strSql = strSql & vbCrLf & " STATUS"
        strSql = strSql & vbCrLf & " FROM PCSDBA.M_CONTACT_TYPES"
        strSql = strSql & vbCrLf & " ORDER BY CONTACT_TYPE_ID"

        dbsData = New BindingSource
        Dim cmdData As New SqlCommand(strSql, dbConn)
        daData = New SqlDataAdapter
        dsData = New DataSet("dsData")
        ' The builder generates the INSERT, UPDATE and DELETE commands used by daData.Update. It
        ' needs the key column CONTACT_TYPE_ID in the SELECT.
        cbData = New SqlCommandBuilder(daData)

        ' Fill the data adapter
        daData.SelectCommand = cmdData
        daData.Fill(dsData)
        dbsData.DataSource = dsData.Tables(0)

        ' Show data...
        dgvToPop.DataSource = dbsData

        Finally
            ' Close connection
            dbConn.Close()
        End Try

    End Sub
    Private Sub ChangeUserGridColumnTypes()
        ' Convert certain columns into more user-friendly data such as a list field.

        ' Prepare status table
        Dim dtStatus As DataTable
        dtStatus = ssControls.GetActiveInactiveDatatable("Withdrawn", True, False)
        dgvData.Columns.Remove("STATUS")
        ssControls.AddGridColumn(dgvData, mgcStatus, "Combobox", "STATUS", "Status", dtStatus, "", "", 0, "", False, True, False, False, False, False, False)
        dtStatus = Nothing
    End Sub
    Private Sub CustomiseDataGrid()
        ' Does extra things to the currently populated grid like change the column header text.

        With dgvData

            ' Change the HEADER DISPLAY TEXT
            .Columns.Item(mgcTypeName).HeaderText = "Contact Type Name"

            ' Resize all the WIDTHS to fit the amount of text thats in them.
            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)
            ' Set after the auto-resize, otherwise the resize would overwrite this width.
            .Columns.Item(mgcStatus).Width = 80
        End With

    End Sub
    Private Sub LockRows()
        Dim i As Short
        Dim sStatus As String

        With dgvData
            For i = 0 To .Rows.Count - 1
                sStatus = .Rows(i).Cells(mgcStatus).Value
                ' "S" marks system types. Only these rows become read-only, and the delete handler
                ' refuses them too.
                If (sStatus = "S") Then
                    .Rows(i).ReadOnly = True
                End If
            Next
        End With
    End Sub
    Private Sub dgvData_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvData.DataError
        ' We get an ignorable exception when navigating datagrid values using
        ' TAB key. Silently trap this error so that program doesn't produce spurious error message.
    End Sub
    Private Sub cmsGridDeleteContactType_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmsGridDeleteContactType.Click
        Dim i As Short
        Dim strStatus As String
        Dim strTypeName As String
        Dim intContactTypeID As Integer
        Dim ii As Short
        Dim strDeleteSQL As String

        With dgvData

            ' Get the current ROW index
            i = .CurrentCell.RowIndex
            If (i < 0) Then
                Exit Sub
            End If

            ' Make sure you cant delete SYSTEM types
            strStatus = .Rows(i).Cells(mgcStatus).Value

            If strStatus = "S" Then

                ' Not allowed to delete
                MessageBox.Show("Sorry, but you can't delete system contact types.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub

            Else

                ' User / ACTIVE / INACTIVE can be deleted...

                strTypeName = .Rows(i).Cells(mgcTypeName).Value
                ' Only Yes goes on to delete. Any other answer leaves the data untouched.
                Select Case MessageBox.Show("Are you sure you want to delete contact type '" & strTypeName & "'? This could leave orphan database records...", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    Case System.Windows.Forms.DialogResult.Yes

                        ' Remove the contact type.

                        intContactTypeID = .Rows(i).Cells(mgcID).Value
                        Dim objUsageCount As Object
                        Dim intUsageCount2 As Integer
                        Dim strUsageSQL As String
                        Dim strError As String = ""

                        ' Sums rows in both tables whose CONTACT_ID equals the selected ID. For
                        ' example, 2 documents plus 0 quotations gives 2, and the delete is
                        ' refused.
                        strUsageSQL = "SELECT (SELECT COUNT('x') "
                        strUsageSQL = strUsageSQL & vbCrLf & " FROM DSDBA.DOCUMENTS "
                        strUsageSQL = strUsageSQL & vbCrLf & " WHERE ISNULL(CONTACT_ID,0) = " & intContactTypeID & ")"
                        strUsageSQL = strUsageSQL & vbCrLf & " + (SELECT COUNT('x') "
                        strUsageSQL = strUsageSQL & vbCrLf & " FROM PCSDBA.M_QUOTATIONS"
                        strUsageSQL = strUsageSQL & vbCrLf & " WHERE ISNULL(CONTACT_ID,0) = " & intContactTypeID & ")"
                        objUsageCount = ssDatabaseServices.ssExecuteScriptScalar(mdl, strError, strUsageSQL)
                        If strError <> "" Then
                            MessageBox.Show("Error checking contact type usage: " & vbCrLf & strError, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If
                        ' A Nothing result converts to 0, which lets the delete go ahead.
                        intUsageCount2 = Convert.ToInt32(objUsageCount)

                        If intUsageCount2 > 0 Then
                            MessageBox.Show("Sorry, but you can't delete this contact type - it has been used.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        strDeleteSQL = "DELETE FROM PCSDBA.M_CONTACT_TYPES WHERE CONTACT_TYPE_ID = " & intContactTypeID & ""

                        If ssDatabaseServices.ssExecuteScript(mdl, strError, strDeleteSQL, 30) = False Then
                            MessageBox.Show("Error deleting contact type: " & vbCrLf & strError, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Exit Sub
                        End If

                        ' Reloads from the database so the deleted row disappears. Unsaved grid
                        ' edits are discarded by the reload.
                        SetUpGrid()

                    Case Else
                        Exit Sub

                End Select

            End If
        End With
    End Sub

    Private Sub btnUpdate_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnUpdate.Click
        Dim i As Short

        Try

            With dgvData
                ' Every row is checked before anything is written. The first null name stops the
                ' save with no changes stored.
                For i = 0 To .Rows.Count - 1
                    If .Rows(i).Cells(mgcTypeName).Value Is DBNull.Value Then
                        MessageBox.Show("You can't leave the contact type name blank!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    If .Rows(i).Cells(mgcStatus).Value Is DBNull.Value Then
                        ' A null status is stored as "A".
                        .Rows(i).Cells(mgcStatus).Value = "A"
                    End If
                Next
            End With
            ' If this throws, the message is shown and the grid is not reloaded, so the user's
            ' edits stay on screen.
            daData.Update(dsData)
            SetUpGrid()
        Catch ex As Exception
            MessageBox.Show("Error updating contact types: " & vbCrLf & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
    End Sub

    ''' <summary>
    ''' Must be set before the form loads, because Load opens a connection from mdl.ConnectString.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property
End Class
