Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Public Class clsMelvizaPopulate

	''' <summary>
	''' Builds a SELECT over the production user table, limited to STATUS 'A' when blnActiveOnly is
	''' set, and replaces the list box items with each row's PERSON_NAME in name order.
	''' </summary>
	Public Shared Sub PopulateProductionUsersList(ByVal strConnectionSSDB As String, ByVal ctlToPop As ListBox, Optional ByVal blnActiveOnly As Boolean = False)
		'--------------------------------------------------------------------------------
		' Purpose: Selects the production system users (optionally only active ones)
		'			and populates the listbox.
		'--------------------------------------------------------------------------------

		Dim i As Int32
		Dim strSQL As String
		Dim cnnLookup As SqlConnection = New SqlConnection

		cnnLookup.ConnectionString = strConnectionSSDB
		' The connection is opened outside the Try, so a bad connection string or an unreachable
		' server raises to the caller instead of showing the message box.
		cnnLookup.Open()

		Try
			strSQL = "SELECT *" & vbNewLine
			strSQL &= " FROM SSDBA.M_PROD_SYSTEM_USER" & vbNewLine

			If blnActiveOnly Then
				strSQL &= " WHERE STATUS = 'A'" & vbNewLine
			End If

			strSQL &= " ORDER BY PERSON_NAME"

			Dim cmdLookup As SqlCommand = New SqlCommand(strSQL, cnnLookup)
			Dim daLookup As SqlDataAdapter = New SqlDataAdapter
			Dim dsLookup As DataSet = New DataSet("dsLookup")
			Dim drwLookup As DataRow

			daLookup.SelectCommand = cmdLookup
			daLookup.Fill(dsLookup, "Lookup")

			' Clearing happens only after Fill succeeds, so a failed query leaves the earlier
			' items in place, and each item is the raw PERSON_NAME value of a row.
			ctlToPop.Items.Clear()

			For i = 0 To dsLookup.Tables(0).Rows.Count - 1
				drwLookup = dsLookup.Tables(0).Rows(i)
				ctlToPop.Items.Add(drwLookup("PERSON_NAME"))
			Next

			daLookup = Nothing
			dsLookup = Nothing

		Catch ex As Exception
			MessageBox.Show("Error populating production users list." & vbCrLf & ex.Message, "clsMelvizaPopulate", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End Try

		cnnLookup.Close()

	End Sub

	''' <summary>
	''' Binds the list box to a CODE/DESCRIPTION table of employees; the two flags give four WHERE
	''' variants, and AND is used only when the status filter has already opened the WHERE clause.
	''' </summary>
	Public Shared Sub PopulateEmployeeList(ByVal strConnectionSSDB As String, ByVal ctlToPop As ListBox, ByVal blnActiveUsersOnly As Boolean, ByVal blnReportUsersOnly As Boolean)

		Dim strSQL As String
		Dim daLookup As SqlDataAdapter
		Dim dsLookup As DataSet
		Dim cmdLookup As SqlCommand
		Dim cnnLookup As SqlConnection = New SqlConnection

		cnnLookup.ConnectionString = strConnectionSSDB
		cnnLookup.Open()

		Try

			strSQL = "SELECT EMPLOYEE_ID AS CODE," & vbNewLine
			' Joins first name and surname with a space only when the surname is non-empty, so 'A'
			' with a NULL surname gives 'A', while 'A' with 'B' gives 'A B'.
			strSQL &= " ISNULL(FIRST_NAME,'') + CASE ISNULL(SURNAME,'') WHEN '' THEN '' ELSE ' ' END + ISNULL(SURNAME,'') AS DESCRIPTION" & vbNewLine
			strSQL &= " FROM SSDBA.M_EMPLOYEE" & vbNewLine

			If blnActiveUsersOnly Then
				strSQL &= " WHERE STATUS = 'A'" & vbNewLine
				If blnReportUsersOnly Then
					strSQL &= " AND EMPLOYEE_ID IN (SELECT DISTINCT EMPLOYEE_ID FROM SSDBA.D_REPORT_USERS)" & vbNewLine
				End If
			Else
				If blnReportUsersOnly Then
					strSQL &= " WHERE EMPLOYEE_ID IN (SELECT DISTINCT EMPLOYEE_ID FROM SSDBA.D_REPORT_USERS)" & vbNewLine
				End If
			End If
			strSQL &= " ORDER BY FIRST_NAME + ' ' + SURNAME"

			cmdLookup = New SqlCommand(strSQL, cnnLookup)
			daLookup = New SqlDataAdapter
			dsLookup = New DataSet("dsLookup")
			daLookup.SelectCommand = cmdLookup
			daLookup.Fill(dsLookup, "Lookup")

			' Setting DataSource to Nothing first drops any earlier binding before the new table
			' is attached; ValueMember and DisplayMember then point at the CODE and DESCRIPTION
			' aliases from the SELECT.
			ctlToPop.DataSource = Nothing
			ctlToPop.DataSource = dsLookup.Tables(0)
			ctlToPop.ValueMember = "CODE"
			ctlToPop.DisplayMember = "DESCRIPTION"

			daLookup = Nothing
			dsLookup = Nothing

		Catch ex As Exception
			MessageBox.Show("Error populating employee list." & vbCrLf & ex.Message, "clsMelvizaPopulate", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
		End Try

		cnnLookup.Close()

	End Sub
End Class
