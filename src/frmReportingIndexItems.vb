' Lets the user view and edit the rows of PCSDBA.D_REPORT_INDEX_ITEMS for one reporting index,
' filtered by an item type of COUNTRY or CUSTOMER. Loading fills the index combo. Choosing an
' index fetches its type, and choosing a radio button sets the item type; both paths end in
' SetUpGrid, which builds the grid only when an index is chosen and its type is SANAL or REGANAL.
' The grid is bound through a BindingSource to a DataSet, filled by a SqlDataAdapter whose
' SqlCommandBuilder supplies the save commands. The update button stamps fixed values into each
' row and writes the DataSet back.
Imports System.Data.SqlClient
Public Class frmReportingIndexItems
    Inherits FenbeNix.Net.frmMasterWorkForm

    Private mdl As clsDatabaseLogon
    Private mintCompanyType As Integer
    Private dbsData As BindingSource
    Private cbData As SqlCommandBuilder
    Private dsData As DataSet
    Private daData As SqlDataAdapter
    Private mblnLoading As Boolean
    Private mintIndexID As Integer
    Private mstrIndexType As String
    Private mstrIndexItemType As String
    ''' <summary>
    ''' These are column ordinals that follow the SELECT column order, with REPORT_INDEX_ITEM_ID at
    ''' 0. Each replacement combobox column is added at the same ordinal, so these values stay valid
    ''' after the swap.
    ''' </summary>
    Private mgcIndexID As Integer = 1
    Private mgcIndexValueCode As Integer = 2
    Private mgcIndexItemRecID As Integer = 3
    Private mgcIndexItemType As Integer = 4
    Private mgcIndexItemCompany As Integer = 5

    Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Filling the combo raises SelectedIndexChanged. This flag makes that handler return
        ' early, after it has reset mintIndexID to 0.
        mblnLoading = True

        clsTaltavelPopulate.PopulateReportingIndexesCombo(mdl, cboIndex)
        mblnLoading = False

        ' This sets mstrIndexItemType to COUNTRY. Because mintIndexID is still 0 here, SetUpGrid
        ' returns without querying.
        rbCountry.Checked = True

    End Sub

    Private Sub cboIndex_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cboIndex.SelectedIndexChanged
        ' Populate the data grid for the selected reporting index

        mintIndexID = 0
        mstrIndexType = ""

        If mblnLoading = True Then
            Return
        End If

        ' Position 0 clears the grid and leaves mintIndexID at 0. A later radio button change then
        ' does nothing.
        If cboIndex.SelectedIndex = 0 Then
            dgvData.DataSource = Nothing
            Exit Sub
        End If

        mintIndexID = CInt(cboIndex.SelectedValue)

        Dim objIndex As clsReportIndex
        Dim strMessage As String

        objIndex = New clsReportIndex
        objIndex.ConnectString = mdl.ConnectString
        objIndex.ReportIndexId = mintIndexID

        ' On failure mstrIndexType stays empty while mintIndexID is set. A later radio change
        ' therefore clears the grid instead of loading it.
        If objIndex.Retrieve = False Then
            strMessage = "Error retrieving index information:" & vbNewLine & objIndex.ErrorMessage
            MessageBox.Show(strMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            objIndex = Nothing
            Return
        End If

        mstrIndexType = objIndex.ReportIndexType
        objIndex = Nothing

        SetUpGrid()

    End Sub

    Private Sub rbCountry_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCountry.CheckedChanged
        ' CheckedChanged fires on both buttons when the choice moves. Only the button becoming
        ' checked acts, so the grid is rebuilt once per switch.
        If rbCountry.Checked = True Then
            mstrIndexItemType = "COUNTRY"
            SetUpGrid()
        End If
    End Sub

    Private Sub rbCustomer_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbCustomer.CheckedChanged
        If rbCustomer.Checked = True Then
            mstrIndexItemType = "CUSTOMER"
            SetUpGrid()
        End If
    End Sub

    Private Sub SetUpGrid()

        If mintIndexID = 0 Then
            Exit Sub
        End If

        ' Other index types empty the grid, so rows from an earlier index do not linger.
        If mstrIndexType <> "SANAL" AndAlso mstrIndexType <> "REGANAL" Then
            dgvData.DataSource = Nothing
            dgvData.Columns.Clear()
            Exit Sub
        End If

        ' The order matters. Rebinding creates the columns, the swaps replace some of them, and
        ' only then can headers be set by ordinal and the key columns hidden.
        PopulateDataGrid(dgvData)
        FenbeNix.Net.ssControls.SetGridStyle(dgvData, 12, 21, 0, False, False, 0, 0)
        ChangeUserGridColumnTypes()
        CustomiseDataGrid()
        FenbeNix.Net.ssControls.HideGridColumn(dgvData, "REPORT_INDEX_ITEM_ID")
        FenbeNix.Net.ssControls.HideGridColumn(dgvData, "REPORT_INDEX_ID")
        FenbeNix.Net.ssControls.HideGridColumn(dgvData, "REPORT_INDEX_ITEM_TYPE")
        FenbeNix.Net.ssControls.HideGridColumn(dgvData, "COMPANY")

    End Sub

    ''' <summary>
    ''' Opens a fresh connection for each load and closes it in Finally. The adapter, builder and
    ''' DataSet stay in fields because btnUpdate_Click saves through them.
    ''' </summary>
    Private Sub PopulateDataGrid(ByVal dgvToPop As DataGridView)
        Dim strSQL As String = ""
        Dim cn As SqlConnection

        cn = New SqlConnection
        dgvToPop.DataSource = Nothing
        dgvToPop.Columns.Clear()

        cn.ConnectionString = mdl.ConnectString
        cn.Open()
        Try

        ' For any other type strSQL stays empty. SetUpGrid only calls this method for SANAL or
        ' REGANAL.
        Select Case mstrIndexType
            Case "SANAL", "REGANAL"

                strSQL = "SELECT REPORT_INDEX_ITEM_ID," & vbNewLine
                strSQL = strSQL & " REPORT_INDEX_ID," & vbNewLine
                strSQL = strSQL & " REPORT_INDEX_VALUE_CODE," & vbNewLine
                strSQL = strSQL & " REPORT_INDEX_ITEM_RECID," & vbNewLine
                strSQL = strSQL & " REPORT_INDEX_ITEM_TYPE," & vbNewLine
                strSQL = strSQL & " COMPANY" & vbNewLine
                strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_ITEMS" & vbNewLine
                strSQL = strSQL & " WHERE REPORT_INDEX_ID = @IndexID" & vbNewLine
                strSQL = strSQL & " AND REPORT_INDEX_ITEM_TYPE = @IndexItemType" & vbNewLine
                strSQL = strSQL & " ORDER BY REPORT_INDEX_VALUE_CODE, REPORT_INDEX_ITEM_ID"

            Case Else
                'No others carded

        End Select

        dbsData = New BindingSource
        ' Instantiate the selecting sql command
        Dim cmdData As New SqlCommand(strSQL, cn)
        cmdData.Parameters.AddWithValue("@IndexID", mintIndexID)
        ' An empty string is passed when no radio button has set the item type yet.
        cmdData.Parameters.AddWithValue("@IndexItemType", If(mstrIndexItemType, ""))
        ' Instantiate the Data Adapter
        daData = New SqlDataAdapter
        ' Instantiate the Data Set
        dsData = New DataSet("dsData")
        ' Instantiate the Command Builder
        cbData = New SqlCommandBuilder(daData)
        ' Assign the data adapters select command
        daData.SelectCommand = cmdData
        ' Fill the data set
        daData.Fill(dsData)
        ' Assign the data source of the binding source
        dbsData.DataSource = dsData.Tables(0)
        ' Assign the binding source to the data grid
        dgvToPop.DataSource = dbsData

        Finally
            cn.Close()
        End Try

    End Sub

    ''' <summary>
    ''' For each bound column swapped here, the column is removed and a combobox column for the same
    ''' field is added at the ordinal in the matching field. Its list comes from a lookup table.
    ''' </summary>
    Private Sub ChangeUserGridColumnTypes()
        ' Set the relevant data grid columns to comboboxes

        Dim dt As DataTable

        With Me.dgvData
            Select Case mstrIndexType
                Case "SANAL", "REGANAL"
                    ' Populate the index value combobox

                    dt = clsTaltavelPopulate.GetReportingIndexValueDatatable(mdl, mintIndexID, "")

                    .Columns.Remove("REPORT_INDEX_VALUE_CODE")
                    FenbeNix.Net.ssControls.AddGridColumn(Me.dgvData, mgcIndexValueCode, "Combobox", _
                                "REPORT_INDEX_VALUE_CODE", "Code", dt, "", "", _
                                0, "", False, True, False, False, False, False, False)

                Case Else

            End Select

            Select Case mstrIndexType

                Case "SANAL"
                    ' For SANAL the lookup follows the radio button. REGANAL below always lists
                    ' countries, even when Customer is checked.
                    If rbCountry.Checked = True Then
                        ' Populate the country combobox
                        dt = clsSeafoodReportingLookups.GetSeafoodCountryDatatable(mdl, mintCompanyType)

                        .Columns.Remove("REPORT_INDEX_ITEM_RECID")
                        FenbeNix.Net.ssControls.AddGridColumn(Me.dgvData, mgcIndexItemRecID, "Combobox", _
                                    "REPORT_INDEX_ITEM_RECID", "Country", dt, "", "", _
                                    0, "", False, True, False, False, False, False, False)
                    Else
                        ' Populate the customer combobox
                        dt = clsSeafoodReportingLookups.GetSeafoodCustomerDatatable(mdl, mintCompanyType)

                        .Columns.Remove("REPORT_INDEX_ITEM_RECID")
                        FenbeNix.Net.ssControls.AddGridColumn(Me.dgvData, mgcIndexItemRecID, "Combobox", _
                                    "REPORT_INDEX_ITEM_RECID", "Customer", dt, "", "", _
                                    0, "", False, True, False, False, False, False, False)
                    End If

                Case "REGANAL"
                    ' Populate the country combobox
                    dt = clsSeafoodReportingLookups.GetSeafoodCountryDatatable(mdl, mintCompanyType)

                    .Columns.Remove("REPORT_INDEX_ITEM_RECID")
                    FenbeNix.Net.ssControls.AddGridColumn(Me.dgvData, mgcIndexItemRecID, "Combobox", _
                                "REPORT_INDEX_ITEM_RECID", "Country", dt, "", "", _
                                0, "", False, True, False, False, False, False, False)

                Case Else

            End Select

            dt = Nothing

        End With
    End Sub

    Private Sub CustomiseDataGrid()
        ' Change the heading text and column width according to the
        ' selected index type

        With Me.dgvData
            ' Ordinal 2 is the code combobox column added in ChangeUserGridColumnTypes.
            .Columns(mgcIndexValueCode).HeaderText = "Index Value"


            Select Case mstrIndexType
                ' Only SANAL renames this header. REGANAL keeps the Country header given when its
                ' column was added.
                Case "SANAL"
                    If rbCountry.Checked = True Then
                        .Columns(mgcIndexItemRecID).HeaderText = "Country"
                    Else
                        .Columns(mgcIndexItemRecID).HeaderText = "Customer"
                    End If

                Case Else

            End Select

            .AutoResizeColumns(DataGridViewAutoSizeColumnsMode.AllCells)

        End With
    End Sub

    ''' <summary>
    ''' An attached handler stops the DataGridView from raising its default error dialog, for
    ''' example when a cell value is not in a combo list.
    ''' </summary>
    Private Sub dgvData_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgvData.DataError

    End Sub

    ''' <summary>
    ''' Walks every row, stamping values and checking required cells, and stops at the first row
    ''' that fails. Rows already stamped keep their new values, but nothing is saved.
    ''' </summary>
    Private Sub btnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdate.Click

        Dim i As Int16

        Try
            With Me.dgvData
                For i = 0 To .Rows.Count - 1
                    If .Rows(i).IsNewRow Then Continue For
                    ' Every existing row gets the current index id, so inserted rows carry the
                    ' foreign key the SELECT filters on.
                    .Rows(i).Cells(mgcIndexID).Value = mintIndexID

                    ' Unset cells in newly added grid rows hold DBNull, which is what this check
                    ' catches.
                    If .Rows(i).Cells(mgcIndexValueCode).Value Is DBNull.Value Then
                        MessageBox.Show("You must select a code!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If

                    Select Case mstrIndexType
                        Case "SANAL"
                            ' Only SANAL requires the item reference. For REGANAL a row may be
                            ' saved without one.
                            If .Rows(i).Cells(mgcIndexItemRecID).Value Is DBNull.Value Then
                                If rbCountry.Checked = True Then
                                    MessageBox.Show("You must select a country!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                Else
                                    MessageBox.Show("You must select a customer!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                                End If
                                Exit Sub
                            End If

                        Case Else

                    End Select

                    ' Stamping the type and company makes new rows match the filter query. For
                    ' example, with Country checked a row gets COUNTRY, and the reload with
                    ' @IndexItemType COUNTRY returns it.
                    .Rows(i).Cells(mgcIndexItemType).Value = mstrIndexItemType

                    .Rows(i).Cells(mgcIndexItemCompany).Value = mdl.CompanyCode
                Next
            End With

            ' The command builder derives the INSERT, UPDATE and DELETE statements from the select
            ' command in daData. SetUpGrid then requeries, so the grid shows the stored rows.
            daData.Update(dsData)
            SetUpGrid()

        Catch ex As Exception

            ' A failure while stamping or saving lands here and the grid is not reloaded, so the
            ' user's edits stay on screen.
            MessageBox.Show("Error updating indexes: " & vbNewLine & ex.Message, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)

        End Try

    End Sub

    ''' <summary>
    ''' This must be set before the form loads, because Load and every query read the connection
    ''' string from it.
    ''' </summary>
    Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    ''' <summary>
    ''' This value is passed to the country and customer lookups, and is 0 unless set.
    ''' </summary>
    Property SeafoodCompanyType() As Integer
        Get
            Return mintCompanyType
        End Get
        Set(ByVal value As Integer)
            mintCompanyType = value
        End Set
    End Property

End Class
