' Maps rows of DSDBA.USERGROUP_ACCOUNTS onto private fields. Rows are matched on company, ledger,
' account, module and usergroup, and nominal is the one non-key value. Retrieve, Save and Delete
' all build their WHERE clause from those five fields, so callers set ConnectString and all five
' before calling any of them. Save inserts a row or rewrites the existing one, Retrieve copies
' exactly one match into the fields, and Delete removes all matches. Errors caught in each Try are
' reported through ErrorMessage and the return value.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsTaltavelUserGroupAccount
	'local copy
	Private mstrConnection As String
	Private mintMaintainerID As Integer
	Private mblnTesting As Boolean
	''' <summary>
	''' Set by any failing method and never cleared on success, so a message from an earlier call
	''' can remain after a later one returns True.
	''' </summary>
	Private mstrErrorMessage As String
	Private mstrUsergroup As String
	Private mstrLedger As String
	Private mstrAccount As String
	''' <summary>
	''' Nominal is not part of any WHERE clause, so saving a different nominal for an existing key
	''' changes that row instead of adding another.
	''' </summary>
	Private mstrNominal As String
	Private mstrModule As String
	Private mstrCompany As String



	''' <summary>
	''' Selects rows for the current five-part key so a SqlCommandBuilder can derive INSERT and
	''' UPDATE commands. It then adds a row when none matches or edits the first match and writes it
	''' back. Returns True only when exactly one row is affected.
	''' </summary>
	Public Function Save() As Boolean

		Dim lngReturnValue As Integer
		Dim strSQL As String
		Dim blnSuccess As Boolean
		blnSuccess = False
		Dim dbConnection As New SqlConnection
		dbConnection.ConnectionString = mstrConnection
		' Open is outside the Try, so a connection failure raises to the caller rather than being
		' recorded in ErrorMessage.
		dbConnection.Open()
		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.USERGROUP_ACCOUNTS" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
			strSQL = strSQL & " AND LEDGER = @Ledger" & vbNewLine
			strSQL = strSQL & " AND ACCOUNT = @Account" & vbNewLine
			strSQL = strSQL & " AND MODULE = @Module" & vbNewLine
			strSQL = strSQL & " AND USERGROUP = @Usergroup" & vbNewLine

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			' A Nothing property is sent as "", so the select then finds only rows whose column
			' holds an empty string.
			dbCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
			dbCommand.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
			dbCommand.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
			dbCommand.Parameters.AddWithValue("@Module", If(mstrModule, ""))
			dbCommand.Parameters.AddWithValue("@Usergroup", If(mstrUsergroup, ""))
			Dim dbDataAdapter As New SqlDataAdapter
			Dim myDataSet As New DataSet("dsInsert")

			dbDataAdapter.SelectCommand = dbCommand
			dbDataAdapter.Fill(myDataSet, "Insert")

			Dim thisTable As DataTable
			Dim thisRow As DataRow
			' The builder derives its commands from the adapter's SelectCommand; updating an
			' existing row needs the selected columns to include a primary key or unique column.
			Dim myCommandBuilder As New SqlCommandBuilder(dbDataAdapter)

			' Any exit from this block, including the Exit Function paths below, disposes the
			' connection.
			Using dbConnection
				thisTable = myDataSet.Tables(0)

				' No match means a new row that Update will insert; with several matches only the
				' first is changed.
				If thisTable.Rows.Count = 0 Then
					thisRow = thisTable.NewRow()
					thisTable.Rows.Add(thisRow)
				Else
					thisRow = thisTable.Rows(0)
				End If

				' Checks run in the order usergroup, ledger, account, nominal, module, company,
				' and Nothing or "" stops at the first failure. For example, if Ledger and Company
				' are both empty, ErrorMessage names only Ledger and Save returns False with
				' nothing written.
				If mstrUsergroup <> vbNullString Then
					thisRow("usergroup") = mstrUsergroup
				Else
					mstrErrorMessage = "The property for string field Usergroup cannot be null."
					Exit Function
				End If
				If mstrLedger <> vbNullString Then
					thisRow("ledger") = mstrLedger
				Else
					mstrErrorMessage = "The property for string field Ledger cannot be null."
					Exit Function
				End If
				If mstrAccount <> vbNullString Then
					thisRow("account") = mstrAccount
				Else
					mstrErrorMessage = "The property for string field Account cannot be null."
					Exit Function
				End If
				If mstrNominal <> vbNullString Then
					thisRow("nominal") = mstrNominal
				Else
					mstrErrorMessage = "The property for string field Nominal cannot be null."
					Exit Function
				End If
				If mstrModule <> vbNullString Then
					thisRow("module") = mstrModule
				Else
					mstrErrorMessage = "The property for string field Module cannot be null."
					Exit Function
				End If
				If mstrCompany <> vbNullString Then
					thisRow("company") = mstrCompany
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Exit Function
				End If

				' Update returns the rows affected by the generated INSERT or UPDATE; any count
				' other than 1 leaves the result False.
				lngReturnValue = dbDataAdapter.Update(myDataSet, "Insert")

				If lngReturnValue = 1 Then
					blnSuccess = True
				End If
			End Using
			dbDataAdapter = Nothing
			myDataSet = Nothing
		Catch e As Exception
			' The message is kept for ErrorMessage and printed to the console only when Testing is
			' True.
			mstrErrorMessage = e.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		dbConnection.Close()

		Save = blnSuccess


	End Function
	''' <summary>
	''' Copies the row matching all five key fields into the fields and returns True only when
	''' exactly one row matches; zero or several matches leave the fields unchanged.
	''' </summary>
	Public Function Retrieve() As Boolean

		Dim strSQL As String
		Dim blnSuccess As Boolean
		blnSuccess = False
		Dim dbConnection As New SqlConnection
		dbConnection.ConnectionString = mstrConnection
		dbConnection.Open()
		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.USERGROUP_ACCOUNTS" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
			strSQL = strSQL & " AND LEDGER = @Ledger" & vbNewLine
			strSQL = strSQL & " AND ACCOUNT = @Account" & vbNewLine
			strSQL = strSQL & " AND MODULE = @Module" & vbNewLine
			strSQL = strSQL & " AND USERGROUP = @Usergroup" & vbNewLine

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
			dbCommand.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
			dbCommand.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
			dbCommand.Parameters.AddWithValue("@Module", If(mstrModule, ""))
			dbCommand.Parameters.AddWithValue("@Usergroup", If(mstrUsergroup, ""))
			Dim dbDataAdapter As New SqlDataAdapter
			Dim myDataSet As New DataSet("dsLookup")

			Dim thisTable As DataTable
			Dim thisRow As DataRow

			dbDataAdapter.SelectCommand = dbCommand
			dbDataAdapter.Fill(myDataSet, "Lookup")

			If myDataSet.Tables(0).Rows.Count = 1 Then

				thisTable = myDataSet.Tables(0)
				thisRow = thisTable.Rows(0)

				' Option Strict Off makes these conversions implicit; a DBNull in any column
				' throws a cast error, caught below, after the earlier fields were already
				' overwritten.
				mstrUsergroup = thisRow("usergroup")
				mstrLedger = thisRow("ledger")
				mstrAccount = thisRow("account")
				mstrNominal = thisRow("nominal")
				mstrModule = thisRow("module")
				mstrCompany = thisRow("company")

				blnSuccess = True
			End If
			dbDataAdapter = Nothing
			myDataSet = Nothing
		Catch e As Exception
			mstrErrorMessage = e.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		dbConnection.Close()

		Retrieve = blnSuccess

	End Function
	''' <summary>
	''' Deletes every row matching the five key fields and returns the count removed; 0 means no
	''' match or an error recorded in ErrorMessage.
	''' </summary>
	Public Function Delete() As Integer

		Dim lngReturnValue As Integer = 0
		Dim strSQL As String
		Dim dbConnection As New SqlConnection
		dbConnection.ConnectionString = mstrConnection
		dbConnection.Open()
		Try

			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.USERGROUP_ACCOUNTS" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
			strSQL = strSQL & " AND LEDGER = @Ledger" & vbNewLine
			strSQL = strSQL & " AND ACCOUNT = @Account" & vbNewLine
			strSQL = strSQL & " AND MODULE = @Module" & vbNewLine
			strSQL = strSQL & " AND USERGROUP = @Usergroup" & vbNewLine

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
			dbCommand.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
			dbCommand.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
			dbCommand.Parameters.AddWithValue("@Module", If(mstrModule, ""))
			dbCommand.Parameters.AddWithValue("@Usergroup", If(mstrUsergroup, ""))
			lngReturnValue = dbCommand.ExecuteNonQuery()

		Catch e As Exception
			mstrErrorMessage = e.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		dbConnection.Close()

		Delete = lngReturnValue

	End Function
	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(ByVal Value As String)
			mstrConnection = Value
		End Set
	End Property
	Public Property MaintainerID() As Integer
		Get
			MaintainerID = mintMaintainerID
		End Get
		Set(ByVal Value As Integer)
			mintMaintainerID = Value
		End Set
	End Property
	Public Property Testing() As Boolean
		Get
			Testing = mblnTesting
		End Get
		Set(ByVal Value As Boolean)
			mblnTesting = Value
		End Set
	End Property
	Public Property ErrorMessage() As String
		Get
			ErrorMessage = mstrErrorMessage
		End Get
		Set(ByVal Value As String)
			mstrErrorMessage = Value
		End Set
	End Property
	Public Property Usergroup() As String
		Get
			Usergroup = mstrUsergroup
		End Get
		Set(ByVal Value As String)
			mstrUsergroup = Value
		End Set
	End Property
	Public Property Ledger() As String
		Get
			Ledger = mstrLedger
		End Get
		Set(ByVal Value As String)
			mstrLedger = Value
		End Set
	End Property
	Public Property Account() As String
		Get
			Account = mstrAccount
		End Get
		Set(ByVal Value As String)
			mstrAccount = Value
		End Set
	End Property
	Public Property Nominal() As String
		Get
			Nominal = mstrNominal
		End Get
		Set(ByVal Value As String)
			mstrNominal = Value
		End Set
	End Property
	''' <summary>
	''' Reads and writes the field bound to the MODULE column, which Save validates and all three
	''' queries match on.
	''' </summary>
	Public Property ProgramModule() As String
		Get
			ProgramModule = mstrModule
		End Get
		Set(ByVal Value As String)
			mstrModule = Value
		End Set
	End Property
	Public Property Company() As String
		Get
			Company = mstrCompany
		End Get
		Set(ByVal Value As String)
			mstrCompany = Value
		End Set
	End Property


End Class
