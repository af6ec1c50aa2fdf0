' Maintains accounting years and their periods in a grid, and restores and saves the window's size
' and position in the current user's registry. Loading fills the year tree, selects its first node
' and fills the grid with that year's periods. Later tree selections change mstrYearCode, the year
' every query and save uses. Saving writes each grid row back through a period object. Adding a
' year copies every grid row into a new year, shifting end dates, titles and mnemonics. The
' DatabaseLogon and MyRegistryKey properties must be set before the form loads, because Load uses
' both at once.
Imports FenbeNix.Net

''' <summary>
''' Lists accounting years and edits their periods. The DreamIsMELRETIX and MultiDB settings choose the
''' tables and database used for reading, saving and copying.
''' </summary>
Public Class frmPeriods
#Region "modular variables"
	Private mdl As clsDatabaseLogon
	Private mstrMyRegistryKey As String
	Private mblnDreamIsMELRETIX As Boolean
	Private mblnMultiDB As Boolean
	''' <summary>
	''' True while the year tree is being refilled, so that AfterSelect ignores the selection events
	''' the fill raises.
	''' </summary>
	Private mblnLoading As Boolean
	''' <summary>
	''' Code of the year shown in the grid. Save, PopulatePeriods and AddNewYear all read it, so it
	''' must match the periods currently in the grid.
	''' </summary>
	Private mstrYearCode As String
#End Region

	Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
		' Creates the key first so the reads below find it even on first use.
		ssRegistryServices.ssCreateKeyInHKCU(mstrMyRegistryKey)

		' Each value is read as text and converted on its own. A missing or unreadable value falls
		' back to 0 for position and to the current size for height and width, so one bad entry
		' does not stop the form opening.
		If ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Max",
		System.Convert.ToString(False), False) = "True" Then
			Me.WindowState = FormWindowState.Maximized
		Else
			Try
				Me.Top =
				CInt(System.Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Top", "0", False)))
			Catch ex As Exception
				Me.Top = 0
			End Try
			Try
				Me.Left =
				CInt(System.Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Left", "0", False)))
			Catch ex As Exception
				Me.Left = 0
			End Try
			Try
				Me.Height = CInt(System.Convert.ToSingle(
				ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Height", System.Convert.ToString(Me.Size.Height), False)))
			Catch ex As Exception
				Me.Height = Me.Size.Height
			End Try
			Try
				Me.Width = CInt(System.Convert.ToSingle(
				ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Width", System.Convert.ToString(Me.Size.Width), False)))
			Catch ex As Exception
				Me.Width = Me.Size.Width
			End Try
			Me.WindowState = FormWindowState.Normal
		End If

		' The tree fill selects nodes and raises AfterSelect. The flag makes those events exit
		' early instead of reloading the grid for each node.
		mblnLoading = True
		clsTaltavelPopulate.PopulateTaltavelYearTreeview(mdl, tvYears, True)
		mblnLoading = False
		' Runs after the flag is cleared, so setting SelectedNode here can raise AfterSelect and
		' reload the grid for the chosen year.
		SelectLatestYear()

		PopulatePeriods()

	End Sub

	Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
	Handles Me.FormClosing
		ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey,
			"Max", System.Convert.ToString(Me.WindowState = FormWindowState.Maximized))
		' Bounds are written only in the normal state. Closing while maximised or minimised keeps
		' the last normal bounds, so the next normal opening comes back at that size.
		If Me.WindowState = FormWindowState.Normal Then
			ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey,
				"Top", System.Convert.ToString(Me.Top))
			ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey,
				"Left", System.Convert.ToString(Me.Left))
			ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey,
				"Height", System.Convert.ToString(Me.Height))
			ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey,
				"Width", System.Convert.ToString(Me.Width))
		End If

	End Sub

	Private Sub tvYears_AfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles tvYears.AfterSelect

		' Reset before the loading check, so during a tree fill the label stays blank until
		' SelectLatestYear sets it.
		lblBaseOnYear.Text = "Copy from year: "
		If mblnLoading Then Exit Sub

		mstrYearCode = e.Node.Text
		PopulatePeriods()
		lblBaseOnYear.Text = "Copy from year: " & mstrYearCode
	End Sub

	Private Sub btnAddPeriod_Click(sender As Object, e As EventArgs) Handles btnAddPeriod.Click
		With dgvPeriods
			.Rows.Add()
		End With
	End Sub

	Private Sub btnAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAdd.Click

		If txtNewYear.Text = "" Then
			MessageBox.Show("You must enter a new year code!", mdl.AppAndVersion(2),
			MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Exit Sub
		End If

		If txtNewMnemonic.Text = "" Then
			MessageBox.Show("You must enter a new mnemonic prefix!", mdl.AppAndVersion(2),
			MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Exit Sub
		End If

		Try
			' Checks that the year gap matches the years-to-add setting. For example, selected
			' year "2023", new code "2025" and a setting of 1 gives 2 and is refused. Codes that
			' are not whole numbers, or that overflow Short, throw here, and the empty Catch lets
			' the add go on unchecked.
			Dim nIncrease As Short = System.Convert.ToInt16(Trim(txtNewYear.Text)) - System.Convert.ToInt16(mstrYearCode)
			If nIncrease <> nudAddYears.Value Then
				MessageBox.Show("You probably need to set the numbner of years to add to '" & nIncrease & "'!", mdl.AppAndVersion(2),
				MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If
		Catch ex As Exception

		End Try

		If Not NewYearAvailable() Then
			MessageBox.Show("You can't use this new year code as it has already been used!", mdl.AppAndVersion(2),
			MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			Exit Sub
		End If

		Dim strNewYearCode As String = Trim(txtNewYear.Text)
		' The tree and grid are refreshed only on full success. After a partial failure, rows
		' already inserted stay in the database.
		If AddNewYear(strNewYearCode) Then
			mblnLoading = True
			clsTaltavelPopulate.PopulateTaltavelYearTreeview(mdl, tvYears, True)
			mblnLoading = False
			SelectLatestYear()
			PopulatePeriods()
		End If

	End Sub

	Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click

		Try
			With dgvPeriods
				' Rows are saved one at a time with no transaction. A failed row stops the loop,
				' and rows saved before it are kept.
				For nLoop As Integer = 0 To dgvPeriods.Rows.Count - 1
					If mblnDreamIsMELRETIX Then
						Dim ctMELRETIXPeriod As New clsMELRETIXPeriod

						ctMELRETIXPeriod.ConnectString = ssDatabaseServices.GetPSFDBConnectString(mdl)
						If mblnMultiDB Then
							' In multi-database mode every period is saved under this fixed
							' company code instead of the logon's company.
							ctMELRETIXPeriod.Companycode = "SEA_GBP"
						Else
							ctMELRETIXPeriod.Companycode = mdl.CompanyCode
						End If
						ctMELRETIXPeriod.Yearcode = mstrYearCode
						ctMELRETIXPeriod.Period = ssControls.GetValueFromCellAsString(.Rows(nLoop).Cells(0))
						' The result of Retrieve is ignored. A period that is not found is still
						' given the grid values and saved, so it may be created instead of
						' updated.
						If Not ctMELRETIXPeriod.Retrieve(True) Then
						End If
						ctMELRETIXPeriod.Title = ssControls.GetValueFromCellAsString(.Rows(nLoop).Cells(1))
						ctMELRETIXPeriod.Periodend = ssControls.GetValueFromCellAsDateTime(.Rows(nLoop).Cells(2))
						ctMELRETIXPeriod.Mnemonic = ssControls.GetValueFromCellAsString(.Rows(nLoop).Cells(3))
						' Every saved period is written with access 0, whatever it held before.
						ctMELRETIXPeriod.Access = 0
						If ctMELRETIXPeriod.Save(True) = 0 Then
							MessageBox.Show("An eror occurred updating MELRETIX financial period '" & ctMELRETIXPeriod.Period & "':" & vbNewLine & ctMELRETIXPeriod.ErrorMessage, mdl.AppAndVersion(2),
							MessageBoxButtons.OK, MessageBoxIcon.Error)
							ctMELRETIXPeriod = Nothing
							Exit Sub
						End If

						ctMELRETIXPeriod = Nothing

					Else
						Dim objTaltavelPeriod As New clsTaltavelPeriod

						With objTaltavelPeriod
							.ConnectString = mdl.ConnectString
							.Company = mdl.CompanyCode
							.Yearcode = mstrYearCode
							.Period = ssControls.GetValueFromCellAsString(dgvPeriods.Rows(nLoop).Cells(0))
							' As in the other branch, a failed Retrieve does not stop the save.
							If Not .Retrieve() Then
							End If
							.Title = ssControls.GetValueFromCellAsString(dgvPeriods.Rows(nLoop).Cells(1))
							.Periodend = ssControls.GetValueFromCellAsDateTime(dgvPeriods.Rows(nLoop).Cells(2))
							.Mnemonic = ssControls.GetValueFromCellAsString(dgvPeriods.Rows(nLoop).Cells(3))
							.AccessLevel = 0

							If .Save() = 0 Then
								MessageBox.Show("An eror occurred updating financial period '" & objTaltavelPeriod.Period & "':" & vbNewLine & objTaltavelPeriod.ErrorMessage, mdl.AppAndVersion(2),
								MessageBoxButtons.OK, MessageBoxIcon.Error)
								objTaltavelPeriod = Nothing
								Exit Sub
							End If

						End With
						objTaltavelPeriod = Nothing
					End If
				Next
			End With

			MessageBox.Show("Periods updated.", mdl.AppAndVersion(2),
			MessageBoxButtons.OK, MessageBoxIcon.Information)

		Catch ex As Exception
			MessageBox.Show("Error updating periods:" & vbNewLine & ex.Message, mdl.AppAndVersion(2),
			MessageBoxButtons.OK, MessageBoxIcon.Information)
		End Try

	End Sub

#Region "functions"

	Private Sub PopulatePeriods()
		Dim dsYears As DataSet
		Dim strSQLQuery As String
		Dim strErrorMessage As String
		Dim oRow As DataRow
		Dim nColumn As Integer

		strErrorMessage = ""
		If mblnDreamIsMELRETIX Then
			strSQLQuery = "SELECT PERIOD," & vbNewLine
			strSQLQuery = strSQLQuery & " TITLE," & vbNewLine
			strSQLQuery = strSQLQuery & " PERIODEND," & vbNewLine
			strSQLQuery = strSQLQuery & " MNEMONIC" & vbNewLine
			strSQLQuery = strSQLQuery & " FROM SQSDBA.M_PERIOD" & vbNewLine
			' Quotes in the company and year codes are doubled by EscapeSql, so they cannot end
			' the string literals early.
			strSQLQuery = strSQLQuery & " WHERE COMPANYCODE = '" & EscapeSql(mdl.CompanyCode) & "'" & vbNewLine
			strSQLQuery = strSQLQuery & " AND YEARCODE = '" & EscapeSql(mstrYearCode) & "'" & vbNewLine
			strSQLQuery = strSQLQuery & " ORDER BY PERIODEND"

		Else
			strSQLQuery = "SELECT PERIOD," & vbNewLine
			strSQLQuery = strSQLQuery & " TITLE," & vbNewLine
			strSQLQuery = strSQLQuery & " PERIODEND," & vbNewLine
			strSQLQuery = strSQLQuery & " MNEMONIC" & vbNewLine
			strSQLQuery = strSQLQuery & " FROM DSDBA.PERIOD" & vbNewLine
			strSQLQuery = strSQLQuery & " WHERE COMPANY = '" & EscapeSql(mdl.CompanyCode) & "'" & vbNewLine
			strSQLQuery = strSQLQuery & " AND YEARCODE = '" & EscapeSql(mstrYearCode) & "'" & vbNewLine
			strSQLQuery = strSQLQuery & " ORDER BY PERIODEND"
		End If
		dsYears = ssDatabaseServices.ssGetDataset(mdl, strErrorMessage,
		strSQLQuery, "", "", 0)

		' The grid is cleared first, so grid row indexes match dataset row indexes in the loop
		' below. If the query returns Nothing, the grid is left empty.
		dgvPeriods.Rows.Clear()
		If Not dsYears Is Nothing Then
			For nRow As Integer = 0 To dsYears.Tables(0).Rows.Count - 1
				oRow = dsYears.Tables(0).Rows(nRow)

				dgvPeriods.Rows.Add()
				nColumn = 0
				' Copies the four selected columns by position, so the grid's first four columns
				' must follow the SELECT order: period, title, end date, mnemonic.
				Do While nColumn <= 3
					If nColumn = 2 Then
						' The end date is stored as dd/MM/yyyy text. AddNewYear later parses that
						' text back into a date.
						dgvPeriods.Rows(nRow).Cells(nColumn).Value = Format(oRow(nColumn), "dd/MM/yyyy")
					Else
						dgvPeriods.Rows(nRow).Cells(nColumn).Value = oRow(nColumn)
					End If
					nColumn += 1
				Loop
			Next

		End If

		ssControls.SetGridStyle(dgvPeriods, 12, 21, 0, False, False, 0, 0)

	End Sub

	Private Sub SelectLatestYear()

		Try
			Dim tvnItem As TreeNode

			' Takes the first top-level node. With an empty tree this throws, the empty Catch
			' swallows it, and mstrYearCode and the label stay unchanged.
			tvnItem = tvYears.Nodes.Item(0)
			tvYears.SelectedNode = tvnItem

			mstrYearCode = tvnItem.Text
			lblBaseOnYear.Text = "Copy from year: " & mstrYearCode
		Catch ex As Exception

		End Try

	End Sub

	Private Function NewYearAvailable() As Boolean
		'Returns true if the new year code is unused, and false if it has already been used
		Dim strSQLQuery As String
		Dim strErrorMessage As String
		Dim dsDupePeriod As DataSet

		NewYearAvailable = True
		' Looks in DSDBA.PERIOD only, for any company, whatever the MELRETIX and MultiDB settings.
		strSQLQuery = "SELECT 'x' FROM DSDBA.PERIOD WHERE YEARCODE = '" & EscapeSql(Trim(txtNewYear.Text)) & "'"
		strErrorMessage = ""
		dsDupePeriod = ssDatabaseServices.ssGetDataset(mdl, strErrorMessage,
		strSQLQuery, "", "", 0)
		' The result depends only on whether ssGetDataset returns Nothing. The row count of a
		' returned dataset is not checked.
		If Not dsDupePeriod Is Nothing Then
			NewYearAvailable = False
		End If

	End Function

	Private Function AddNewYear(ByVal strNewYearCode As String) As Boolean
		'Adds the new year
		Dim strSQLQuery As String
		Dim strErrorMessage As String
		Dim strNewMnemonic As String
		Dim nIncrease As Integer
		Dim strThisPeriod As String
		Dim strThisTitle As String
		Dim dtmThisPeriodEnd As Date
		Dim strThisMnemonic As String
		Dim strThisYear As String
		Dim strNewYear As String
		Dim nFailedInsertCount As Integer
		Dim strNewPeriodEnd As String

		AddNewYear = False
		strErrorMessage = ""
		strNewMnemonic = Trim(txtNewMnemonic.Text)
		nIncrease = System.Convert.ToInt32(nudAddYears.Value)

		nFailedInsertCount = 0
		' Each grid row becomes one new period of the new year, using the grid's values, including
		' edits not yet saved.
		For nRow As Short = 0 To dgvPeriods.Rows.Count - 1
			strThisPeriod = ssControls.GetValueFromCellAsString(dgvPeriods.Rows(nRow).Cells(0))
			strThisTitle = CStr(dgvPeriods.Rows(nRow).Cells(1).Value)
			' Rows filled by PopulatePeriods hold the date as dd/MM/yyyy text, so CDate parses it
			' under the current culture.
			dtmThisPeriodEnd = CDate(dgvPeriods.Rows(nRow).Cells(2).Value)
			strThisMnemonic = CStr(dgvPeriods.Rows(nRow).Cells(3).Value)

			strThisYear = Format(dtmThisPeriodEnd, "yyyy")
			' The year of the period end is shifted, not the year code. With an end date in 2024
			' and an increase of 1, the title text "2024" becomes "2025".
			strNewYear = System.Convert.ToString(
			System.Convert.ToInt16(strThisYear) + nIncrease)

			'Period title...
			If strThisPeriod = "00" Then
				' Period "00" has its title changed by swapping the old year code for the new one,
				' not the calendar year.
				strThisTitle = strThisTitle.Replace(mstrYearCode, strNewYearCode)
			Else
				strThisTitle = strThisTitle.Replace(strThisYear, strNewYear)
			End If

			'Mnemonic...
			If strThisPeriod = "" Then
				' A row with no period code gets the new year code as its mnemonic. Other rows get
				' the prefix plus the period, so prefix "FY" and period "03" give "FY03".
				strThisMnemonic = strNewYearCode
			Else
				strThisMnemonic = strNewMnemonic & strThisPeriod
			End If

			' Keeps month-end dates on the last day of February. 29/02/2024 plus 1 year becomes
			' 28/02/2024, then 28/02/2025. 29/02/2024 plus 4 years becomes 28/02/2028, then
			' 29/02/2028 because 2028 is a leap year. A 28/02 end moved into a leap year also
			' becomes 29/02, so 28/02/2023 plus 1 gives 29/02/2024.
			If Format(dtmThisPeriodEnd, "dd/MM") = "29/02" Then
				dtmThisPeriodEnd = DateAdd(DateInterval.Day, -1, dtmThisPeriodEnd)
			End If
			dtmThisPeriodEnd = DateAdd(DateInterval.Year, nIncrease, dtmThisPeriodEnd)
			strNewPeriodEnd = Format(dtmThisPeriodEnd, "yyyy")
			If Format(dtmThisPeriodEnd, "dd/MM") = "28/02" Then
				If DateTime.IsLeapYear(System.Convert.ToInt16(strNewPeriodEnd)) Then
					dtmThisPeriodEnd = DateAdd(DateInterval.Day, 1, dtmThisPeriodEnd)
				End If
			End If

			If mblnMultiDB Then
				Dim lngReturn As Integer
				Dim objMELRETIXSpoofDB As clsDatabaseLogon
				Dim strPassword As String

				' Opens a new connection for every row, to a fixed database as the sa user, with
				' the password fetched through the main logon.
				objMELRETIXSpoofDB = New clsDatabaseLogon(False)
				strPassword = ssDatabaseServices.GetSaPassword(mdl, False)
				objMELRETIXSpoofDB.LogonProgram = mdl.LogonProgram
				objMELRETIXSpoofDB.SystemDBMS = "MSSQL"
				objMELRETIXSpoofDB.MSSQLOnly = True
				objMELRETIXSpoofDB.Database = "PSFSPOOF_GBP"
				objMELRETIXSpoofDB.Server = mdl.Server
				objMELRETIXSpoofDB.UserName = "sa"
				objMELRETIXSpoofDB.Password = strPassword
				lngReturn = objMELRETIXSpoofDB.Connect(False, True, False, False, False)

				' Rows without a period code leave the PERIOD column out of both the column list
				' and the SELECT.
				If strThisPeriod = "" Then
					strSQLQuery = "INSERT M_PERIOD (YEARCODE, TITLE, PERIODEND, ACCESS, MNEMONIC, COMPANYCODE)" & vbNewLine
				Else
					strSQLQuery = "INSERT M_PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, ACCESS, MNEMONIC, COMPANYCODE)" & vbNewLine
				End If
				strSQLQuery = strSQLQuery & " SELECT '" & EscapeSql(strNewYearCode) & "'," & vbNewLine
				If strThisPeriod = "" Then
				Else
					strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisPeriod) & "'," & vbNewLine
				End If
				strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisTitle) & "'," & vbNewLine
				strSQLQuery = strSQLQuery & " '" & ssDatesAndTimes.ssSQLDateString(dtmThisPeriodEnd) & "'," & vbNewLine
				strSQLQuery = strSQLQuery & " 0," & vbNewLine
				strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisMnemonic) & "'," & vbNewLine
				' In multi-database mode every copied row gets the fixed company code.
				strSQLQuery = strSQLQuery & " 'SEA_GBP'" & vbNewLine
				' A return of 0 counts as a failure. The loop goes on to the remaining rows.
				If ssDatabaseServices.ssExecuteScript(objMELRETIXSpoofDB, strErrorMessage, strSQLQuery, 30) = 0 Then
					nFailedInsertCount += 1
				End If

			Else
				If mblnDreamIsMELRETIX Then
					Dim lngReturn As Integer
					Dim objPSFDB As clsDatabaseLogon
					Dim strPassword As String

					' In single-database MELRETIX mode, copies go to SSPSF and the company column is
					' left out.
					objPSFDB = New clsDatabaseLogon(False)
					strPassword = ssDatabaseServices.GetSaPassword(mdl, False)
					objPSFDB.LogonProgram = mdl.LogonProgram
					objPSFDB.SystemDBMS = "MSSQL"
					objPSFDB.MSSQLOnly = True
					objPSFDB.Database = "SSPSF"
					objPSFDB.Server = mdl.Server
					objPSFDB.UserName = "sa"
					objPSFDB.Password = strPassword
					lngReturn = objPSFDB.Connect(False, True, False, False, False)

					If strThisPeriod = "" Then
						strSQLQuery = "INSERT M_PERIOD (YEARCODE, TITLE, PERIODEND, ACCESS, MNEMONIC)" & vbNewLine
					Else
						strSQLQuery = "INSERT M_PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, ACCESS, MNEMONIC)" & vbNewLine
					End If
					strSQLQuery = strSQLQuery & " SELECT '" & EscapeSql(strNewYearCode) & "'," & vbNewLine
					If strThisPeriod = "" Then
					Else
						strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisPeriod) & "'," & vbNewLine
					End If
					strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisTitle) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " '" & ssDatesAndTimes.ssSQLDateString(dtmThisPeriodEnd) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " 0," & vbNewLine
					strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisMnemonic) & "'" & vbNewLine
					If ssDatabaseServices.ssExecuteScript(objPSFDB, strErrorMessage, strSQLQuery, 30) = 0 Then
						nFailedInsertCount += 1
					End If

				Else
					' Has no column list, so the seven values must match the table's column order:
					' year code, period, title, end date, mnemonic, company, access.
					strSQLQuery = "INSERT DSDBA.PERIOD" & vbNewLine
					strSQLQuery = strSQLQuery & " SELECT '" & EscapeSql(strNewYearCode) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisPeriod) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisTitle) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " '" & ssDatesAndTimes.ssSQLDateString(dtmThisPeriodEnd) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " '" & EscapeSql(strThisMnemonic) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " '" & EscapeSql(mdl.CompanyCode) & "'," & vbNewLine
					strSQLQuery = strSQLQuery & " 0" & vbNewLine
					If ssDatabaseServices.ssExecuteScript(mdl, strErrorMessage, strSQLQuery, 30) = 0 Then
						nFailedInsertCount += 1
					End If
				End If
			End If
		Next

		' Returns True only when every row was inserted. The error box appears only when an error
		' message was captured.
		If nFailedInsertCount = 0 Then
			MessageBox.Show("Year added successfully. Please check period end dates carefully, and press 'Update' if you change any details!", mdl.AppAndVersion(2),
			MessageBoxButtons.OK, MessageBoxIcon.Information)
			AddNewYear = True
		Else
			If strErrorMessage <> "" Then
				MessageBox.Show("An eror occurred adding the year:" & vbNewLine & strErrorMessage, mdl.AppAndVersion(2),
				MessageBoxButtons.OK, MessageBoxIcon.Error)
			End If
		End If

	End Function

	''' <summary>
	''' Doubles single quotes so a value can sit inside a quoted SQL literal: it's becomes it''s.
	''' Nothing becomes an empty string.
	''' </summary>
	Private Shared Function EscapeSql(ByVal strValue As String) As String
		If strValue Is Nothing Then Return ""
		Return strValue.Replace("'", "''")
	End Function

#End Region

#Region "properties"
	''' <summary>
	''' Logon used for every query, save and message title. It must be set before the form loads.
	''' </summary>
	Public WriteOnly Property DatabaseLogon() As clsDatabaseLogon
		Set(ByVal value As clsDatabaseLogon)
			mdl = value
		End Set
	End Property
	''' <summary>
	''' Registry path under the current user's hive where the window state is kept.
	''' </summary>
	Public WriteOnly Property MyRegistryKey() As String
		Set(ByVal value As String)
			mstrMyRegistryKey = value
		End Set
	End Property
	Public WriteOnly Property DreamIsMELRETIX() As Boolean
		Set(value As Boolean)
			mblnDreamIsMELRETIX = value
		End Set
	End Property
	''' <summary>
	''' When True, AddNewYear writes to the fixed multi-database target and Save uses the fixed
	''' company code. This takes priority over DreamIsMELRETIX when adding a year.
	''' </summary>
	Public WriteOnly Property MultiDB() As Boolean
		Set(value As Boolean)
			mblnMultiDB = value
		End Set
	End Property
#End Region


End Class
