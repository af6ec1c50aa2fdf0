' Maintains which surcharges belong to which surcharge group for the logged-on company, in an
' editable grid bound to PCSDBA.D_SURCHARGE_GROUPS. The DatabaseLogon property must be set before
' the form loads, because loading reads its connection string and company code straight away.
' Loading fetches the rows into a DataSet, replaces the two code columns with combo boxes filled
' from the group and surcharge master tables, and hides COMPANY. Saving stamps the company on each
' row, checks that both codes are present, writes the changes through the adapter and then
' rebuilds the grid from the database.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient
Imports System.Drawing

Public Class frmSurchargeGroupItems

    ''' <summary>
    ''' Logon details that supply the connection string, the company code and the caption used by
    ''' the message boxes; it is set through DatabaseLogon.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private dbsData As BindingSource
    ''' <summary>
    ''' Kept alongside daData so that the adapter can generate insert, update and delete commands
    ''' from its SELECT when btnUpdate_Click calls Update.
    ''' </summary>
    Private cbData As SqlCommandBuilder
    Private dsData As DataSet
    Private daData As SqlDataAdapter

#Region "Constants"
    ''' <summary>
    ''' Grid column positions, matching the column order of the SELECT in PopulateDataGrid; the
    ''' combo columns are re-added at these same positions.
    ''' </summary>
    Private mgcCompany As Integer = 0
    Private mgcGroupCode As Integer = 1
    Private mgcSurchargeCode As Integer = 2
#End Region

#Region "Form Events"

    
    ' Description:  Form load, setup grid
    Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        SetUpGrid()
    End Sub

#End Region

#Region "Program Specific"
    
    ' Description:  Set Grid as a whole
    Private Sub SetUpGrid()

        ' Populating must come first because it clears all columns and rebinds, so the later steps
        ' always work on freshly bound columns, including when the grid is rebuilt after a save.
        PopulateDataGrid(dgvData)
        Net.ssControls.SetGridStyle(dgvData, 12, 21, 0, False, False, 0, 0)

        ' Change columns to comboboxes
        ChangeUserGridColumnTypes()

        ' Customise grid 
        CustomiseDataGrid()

        ' COMPANY stays in the data so it is saved, but it is hidden because btnUpdate_Click fills
        ' it from the logon.
        Net.ssControls.HideGridColumn(dgvData, "COMPANY")


    End Sub
    
    ' Description:  Goes to database and pulls down data
    Private Sub PopulateDataGrid(ByVal dgvToPop As DataGridView)

        Dim lstrSelect As String = ""
        Dim dbcData As New SqlConnection

        ' Unbinding and dropping the previous columns, including combo columns added earlier,
        ' keeps repeated calls from stacking extra columns.
        dgvToPop.DataSource = Nothing
        dgvToPop.Columns.Clear()

        dbcData.ConnectionString = mdl.ConnectString
        dbcData.Open()
        Try

        lstrSelect = "SELECT COMPANY," & vbNewLine
        lstrSelect &= " SURCHARGE_GROUP_CODE," & vbNewLine
        lstrSelect &= " SURCHARGE_CODE" & vbNewLine
        lstrSelect &= " FROM PCSDBA.D_SURCHARGE_GROUPS" & vbNewLine
        lstrSelect &= " WHERE COMPANY = @Company" & vbNewLine
        lstrSelect &= " ORDER BY SURCHARGE_GROUP_CODE, SURCHARGE_CODE"

        dbsData = New BindingSource
        Dim lcmmData As New SqlCommand(lstrSelect, dbcData)
        ' A Nothing company code is sent as an empty string rather than as Nothing.
        lcmmData.Parameters.AddWithValue("@Company", If(mdl.CompanyCode, ""))
        daData = New SqlDataAdapter
        dsData = New DataSet("dsData")
        ' Each load creates a new adapter, data set and command builder, replacing those from any
        ' earlier load.
        cbData = New SqlCommandBuilder(daData)

        daData.SelectCommand = lcmmData
        daData.Fill(dsData)
        dbsData.DataSource = dsData.Tables(0)
        dgvToPop.DataSource = dbsData

        Finally
        ' The connection is needed only for Fill; when saving, DataAdapter.Update opens and closes
        ' a closed connection by itself.
        dbcData.Close()
        End Try

    End Sub
    
    ' Description:  Changes certain columns to comboboxes
    Private Sub ChangeUserGridColumnTypes()
        Dim lstrError As String = ""
        Dim lstrSelect As String
        Dim ldstSelect As DataSet
        Dim ldtbSelect As DataTable

        With dgvData

            ' Group Code
            lstrSelect = "SELECT SURCHARGE_GROUP_CODE AS CODE, SURCHARGE_GROUP_NAME AS DESCRIPTION FROM PCSDBA.M_SURCHARGE_GROUPS WHERE COMPANY = '" & _
                Replace(mdl.CompanyCode, "'", "''") & "'"
            ldstSelect = ssDatabaseServices.ssGetDataset(mdl, lstrError, lstrSelect, "", "", 0)
            ' Both look-up queries alias their columns CODE and DESCRIPTION, the same names that
            ' LookupTable gives its empty table.
            ldtbSelect = LookupTable(ldstSelect)
            ' The bound text column is removed and a combo column with the same data property name
            ' is added at index mgcGroupCode, so the combo column still binds to
            ' SURCHARGE_GROUP_CODE.
            .Columns.Remove("SURCHARGE_GROUP_CODE")
            Net.ssControls.AddGridColumn(dgvData, mgcGroupCode, "Combobox", "SURCHARGE_GROUP_CODE", "Group Code", ldtbSelect, "", "", 0, "", False, True, False, False, False, False, False)

            ' Surcharge
            lstrSelect = "SELECT SURCHARGE_CODE AS CODE, SURCHARGE_NAME AS DESCRIPTION FROM PCSDBA.M_SURCHARGES WHERE COMPANY = '" & _
                Replace(mdl.CompanyCode, "'", "''") & "'"
            ldstSelect = ssDatabaseServices.ssGetDataset(mdl, lstrError, lstrSelect, "", "", 0)
            ldtbSelect = LookupTable(ldstSelect)
            .Columns.Remove("SURCHARGE_CODE")
            Net.ssControls.AddGridColumn(dgvData, mgcSurchargeCode, "Combobox", "SURCHARGE_CODE", "Surcharge Code", ldtbSelect, "", "", 0, "", False, True, False, False, False, False, False)

            ldtbSelect = Nothing

        End With

    End Sub
    
    ' Description:  The look-up rows, or an empty CODE/DESCRIPTION table when there are none
    Private Shared Function LookupTable(ByVal ldstSelect As DataSet) As DataTable
        ' When ssGetDataset returns Nothing, the combo still gets a data source with the expected
        ' CODE and DESCRIPTION columns, just with no rows.
        If ldstSelect IsNot Nothing Then Return ldstSelect.Tables(0)
        Dim ldtbEmpty As New DataTable("Lookup")
        ldtbEmpty.Columns.Add("CODE", GetType(String))
        ldtbEmpty.Columns.Add("DESCRIPTION", GetType(String))
        Return ldtbEmpty
    End Function

    ' Description:  Customises the Datagrid
    Private Sub CustomiseDataGrid()

        With dgvData

            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        End With

    End Sub
    
    ' Description:  Supresses error that occur when loading data
    Private Sub dgvData_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvData.DataError

    End Sub
    
    ' Description:  Updates the grid
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Try
            Dim lintI As Short

            With dgvData
                ' Each row other than the blank new-row placeholder gets the current company and
                ' is then checked for both codes; the first row that lacks either one stops the
                ' save before anything is written to the database.
                For lintI = 0 To CShort(.Rows.Count - 1)
                    If .Rows(lintI).IsNewRow Then Continue For
                    .Rows(lintI).Cells(mgcCompany).Value = mdl.CompanyCode
                    If .Rows(lintI).Cells(mgcGroupCode).Value Is System.DBNull.Value Then
                        MessageBox.Show("You must enter a group code!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    If .Rows(lintI).Cells(mgcSurchargeCode).Value Is System.DBNull.Value Then
                        MessageBox.Show("You must enter a surcharge code!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Next lintI
            End With

            ' Update sends all added, changed and deleted rows using the builder's commands; the
            ' grid is then rebuilt so it shows the stored rows in group and surcharge order.
            daData.Update(dsData)


            SetUpGrid()

        Catch ex As Exception

            ' Failures in the checks or in the save end up here; the grid is not reloaded, so the
            ' user's edits stay on screen.
            MessageBox.Show("Error updating indexes: " & vbNewLine & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Must be set before the form is shown, because Load uses it at once.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property
#End Region

End Class
