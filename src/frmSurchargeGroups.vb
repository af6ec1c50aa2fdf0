' Maintains the list of surcharge groups, each a code and a name, for the logged-on company in an
' editable grid bound to PCSDBA.M_SURCHARGE_GROUPS, the same table that the group items form reads
' its group combo box from. DatabaseLogon must be set before the form loads. Loading fetches the
' rows sorted by name, relabels the headers and hides COMPANY. Saving stamps the company on every
' row, requires both a code and a name, writes the changes through the adapter and reloads the
' grid.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient
Imports System.Drawing

Public Class frmSurchargeGroups

    Private mdl As clsDatabaseLogon
    Private dbsData As BindingSource
    Private cbData As SqlCommandBuilder
    Private dsData As DataSet
    Private daData As SqlDataAdapter

#Region "Constants"
    ''' <summary>
    ''' Column positions matching the SELECT order in PopulateDataGrid; CustomiseDataGrid and
    ''' btnUpdate_Click address columns by these numbers.
    ''' </summary>
    Private mgcCompany As Integer = 0
    Private mgcGroupCode As Integer = 1
    Private mgcGroupName As Integer = 2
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

        ' This must run first because it clears and rebinds the columns that the later steps
        ' rename and hide.
        PopulateDataGrid(dgvData)
        Net.ssControls.SetGridStyle(dgvData, 12, 21, 0, False, False, 0, 0)

        ' Change columns to comboboxes
        ChangeUserGridColumnTypes()

        ' Customise grid 
        CustomiseDataGrid()

        Net.ssControls.HideGridColumn(dgvData, "COMPANY")

    End Sub

    ' Description:  Goes to database and pulls down data
    Private Sub PopulateDataGrid(ByVal dgvToPop As DataGridView)

        Dim lstrSelect As String = ""
        Dim dbcData As New SqlConnection

        ' Unbinding and clearing lets a reload after a save start from an empty grid, with no
        ' columns left over.
        dgvToPop.DataSource = Nothing
        dgvToPop.Columns.Clear()

        dbcData.ConnectionString = mdl.ConnectString
        dbcData.Open()
        Try

        lstrSelect = "SELECT COMPANY," & vbNewLine
        lstrSelect &= " SURCHARGE_GROUP_CODE," & vbNewLine
        lstrSelect &= " SURCHARGE_GROUP_NAME" & vbNewLine
        lstrSelect &= " FROM PCSDBA.M_SURCHARGE_GROUPS" & vbNewLine
        lstrSelect &= " WHERE COMPANY = @Company" & vbNewLine
        lstrSelect &= " ORDER BY SURCHARGE_GROUP_NAME"

        dbsData = New BindingSource
        Dim lcmmData As New SqlCommand(lstrSelect, dbcData)
        ' A Nothing company code is passed as an empty string.
        lcmmData.Parameters.AddWithValue("@Company", If(mdl.CompanyCode, ""))
        daData = New SqlDataAdapter
        dsData = New DataSet("dsData")
        ' The builder derives insert, update and delete commands from the SELECT, ready for the
        ' later call to daData.Update.
        cbData = New SqlCommandBuilder(daData)

        daData.SelectCommand = lcmmData
        daData.Fill(dsData)
        dbsData.DataSource = dsData.Tables(0)
        dgvToPop.DataSource = dbsData

        Finally
        ' Closing here does no harm, because Update later opens the connection by itself.
        dbcData.Close()
        End Try

    End Sub

    ' Description:  Changes certain columns to comboboxes
    Private Sub ChangeUserGridColumnTypes()

        With dgvData

        End With

    End Sub

    ' Description:  Customises the Datagrid
    Private Sub CustomiseDataGrid()

        With dgvData
            ' Header text is set by index, so it relies on the SELECT listing the code and then
            ' the name after COMPANY.
            .Columns(mgcGroupCode).HeaderText = "Group Code"
            .Columns(mgcGroupName).HeaderText = "Group Name"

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
                ' Rows are checked in display order, skipping the new-row placeholder; the first
                ' row with no code or no name stops the save before anything is written to the
                ' database.
                For lintI = 0 To CShort(.Rows.Count - 1)
                    If .Rows(lintI).IsNewRow Then Continue For
                    .Rows(lintI).Cells(mgcCompany).Value = mdl.CompanyCode
                    If .Rows(lintI).Cells(mgcGroupCode).Value Is System.DBNull.Value Then
                        MessageBox.Show("You must enter a code!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                    If .Rows(lintI).Cells(mgcGroupName).Value Is System.DBNull.Value Then
                        MessageBox.Show("You must enter a name!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Exit Sub
                    End If
                Next lintI
            End With

            ' After a successful write the grid is rebuilt from the database, so new groups take
            ' their place in name order.
            daData.Update(dsData)
            SetUpGrid()

        Catch ex As Exception

            ' Any failure leaves the edits in the grid so they can be corrected and saved again.
            MessageBox.Show("Error updating indexes: " & vbNewLine & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

        End Try

    End Sub
#End Region

#Region "Properties"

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
