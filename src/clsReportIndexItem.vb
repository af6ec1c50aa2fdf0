' Maps one row of PCSDBA.D_REPORT_INDEX_ITEMS onto private fields exposed as properties, and
' loads, saves or deletes that row on request. The caller sets ConnectString and the key fields
' first. Retrieve and Delete use ReportIndexItemId, RetrieveFromRecID uses ReportIndexItemRecid
' together with ReportIndexId, and Save uses ReportIndexItemId to choose between update and
' insert. Each database method opens its own connection and closes it before returning. A failure
' caught inside its Try becomes a 0 or False result, with the text left in ErrorMessage and echoed
' to the console when Testing is set.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class clsReportIndexItem

	Private mstrConnection As String
	Private mintMaintainerID As Integer
	Private mblnTesting As Boolean
	''' <summary>
	''' Holds the text of the last validation failure or caught exception. None of the database
	''' methods clear it, so after a successful call it can still hold an older message.
	''' </summary>
	Private mstrErrorMessage As String

	''' <summary>
	''' Primary key of the row. When no row has this id (as with 0 on a new object), Save inserts a
	''' row and replaces this value with the new identity.
	''' </summary>
	Private mintReportIndexItemId As Integer
	Private mintReportIndexId As Integer
	Private mstrReportIndexValueCode As String
	Private mstrReportIndexItemType As String
	''' <summary>
	''' Saved as NULL when 0. Together with mintReportIndexId it forms the lookup key for
	''' RetrieveFromRecID.
	''' </summary>
	Private mintReportIndexItemRecid As Integer
	Private mstrReportIndexItemNominal As String
	Private mstrReportIndexItemLedger As String
	Private mstrReportIndexItemAccount As String
	Private mstrCompany As String

	''' <summary>
	''' Loads the existing row for the current id, if there is one, into a DataSet so that a single
	''' adapter Update can either insert or update it.
	''' </summary>
	Public Function Save() As Integer

		'@Description: Saves the object to the database.
		'@Parameters: None.
		'@Returns: Id of the primary key field for the object. 0 if unsuccessful.

		Dim cmdTemp As SqlCommand
		Dim strSQL As String
		Dim cnDatabase As SqlConnection = New SqlConnection

		Save = 0

		cnDatabase.ConnectionString = mstrConnection

		' Open sits outside the Try, so an empty or invalid connection string throws to the caller
		' instead of producing a 0 result.
		cnDatabase.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_ITEMS" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_ITEM_ID = " & mintReportIndexItemId & vbNewLine

			Dim SqlCmd As SqlCommand
			Dim SqlDA As New SqlDataAdapter
			Dim dsRecord As New DataSet("dsInsert")
			Dim drRecord As DataRow
			Dim intCount As Integer
			Dim blnNew As Boolean = False

			SqlCmd = New SqlCommand(strSQL, cnDatabase)
			SqlDA.SelectCommand = SqlCmd

			' Zero rows means the id is not in the table, which makes this call an insert; one row
			' makes it an update.
			SqlDA.Fill(dsRecord, "Insert")

			' Creating the builder on SqlDA gives the adapter INSERT and UPDATE statements
			' generated from the SELECT *. Without it, Update would have no command to run for the
			' changed row.
			Dim mobjCommand As New SqlCommandBuilder(SqlDA)

			' Disposing the connection at the end of this block also covers the validation exits
			' below, which leave with Save still 0.
			Using cnDatabase

				If dsRecord.Tables(0).Rows.Count = 0 Then
					drRecord = dsRecord.Tables(0).NewRow
					blnNew = True
					dsRecord.Tables(0).Rows.Add(drRecord)
				Else
					drRecord = dsRecord.Tables(0).Rows(0)
				End If

				' Required strings are checked in the order value code, item type, company. The
				' first empty one sets ErrorMessage and exits with 0 before Update, so nothing is
				' written. A Nothing string compares equal to "" here, so an unset property counts
				' as empty.
				drRecord.Item("REPORT_INDEX_ID") = mintReportIndexId
				If mstrReportIndexValueCode <> "" Then
					drRecord.Item("REPORT_INDEX_VALUE_CODE") = mstrReportIndexValueCode
				Else
					mstrErrorMessage = "The property for string field ReportIndexValueCode cannot be null."
					Exit Function
				End If
				If mstrReportIndexItemType <> "" Then
					drRecord.Item("REPORT_INDEX_ITEM_TYPE") = mstrReportIndexItemType
				Else
					mstrErrorMessage = "The property for string field ReportIndexItemType cannot be null."
					Exit Function
				End If
				' Optional columns store 0 or an empty string as NULL, so a Recid of 0 cannot be
				' saved as a real value.
				If mintReportIndexItemRecid <> 0 Then
					drRecord.Item("REPORT_INDEX_ITEM_RECID") = mintReportIndexItemRecid
				Else
					drRecord.Item("REPORT_INDEX_ITEM_RECID") = DBNull.Value
				End If
				If mstrReportIndexItemNominal <> "" Then
					drRecord.Item("REPORT_INDEX_ITEM_NOMINAL") = mstrReportIndexItemNominal
				Else
					drRecord.Item("REPORT_INDEX_ITEM_NOMINAL") = DBNull.Value
				End If
				If mstrReportIndexItemLedger <> "" Then
					drRecord.Item("REPORT_INDEX_ITEM_LEDGER") = mstrReportIndexItemLedger
				Else
					drRecord.Item("REPORT_INDEX_ITEM_LEDGER") = DBNull.Value
				End If
				If mstrReportIndexItemAccount <> "" Then
					drRecord.Item("REPORT_INDEX_ITEM_ACCOUNT") = mstrReportIndexItemAccount
				Else
					drRecord.Item("REPORT_INDEX_ITEM_ACCOUNT") = DBNull.Value
				End If
				If mstrCompany <> "" Then
					drRecord.Item("COMPANY") = mstrCompany
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Exit Function
				End If

				' Update returns the number of rows it wrote. A new item yields 1, and SELECT
				' @@IDENTITY, run on the same open connection, then returns the key that insert
				' generated.
				intCount = SqlDA.Update(dsRecord, "Insert")

				If intCount = 1 Then
					If blnNew Then
						cmdTemp = New SqlCommand
						cmdTemp.Connection = cnDatabase
						cmdTemp.CommandText = "SELECT @@IDENTITY"
						mintReportIndexItemId = System.Convert.ToInt32(cmdTemp.ExecuteScalar())
					End If
				End If

			End Using

			' For an update this is the unchanged id. For an insert whose Update did not report
			' exactly one row, it is still the id the caller set before the call.
			Save = mintReportIndexItemId

			SqlDA = Nothing
			dsRecord = Nothing

		Catch ex As Exception

			' Save stays 0 on this path. An exception from Fill happens before the Using block, so
			' the Close below is what releases the connection in that case.
			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If

		End Try

		cnDatabase.Close()

	End Function

	''' <summary>
	''' Fills the fields only when exactly one row has the current ReportIndexItemId. With zero rows
	''' it returns False and leaves the fields untouched.
	''' </summary>
	Public Function Retrieve() As Boolean

		'@Description: Retrieves the object from the database.
		'@Parameters: None.
		'@Returns: True if successful, False if unsuccessful.

		Dim strSQL As String
		Dim cnDatabase As SqlConnection = New SqlConnection
		Retrieve = False

		cnDatabase.ConnectionString = mstrConnection

		cnDatabase.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_ITEMS" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_ITEM_ID = " & mintReportIndexItemId & vbNewLine

			Dim SqlCmd As SqlCommand
			Dim SqlDA As New SqlDataAdapter
			Dim dsRecord As New DataSet("dsLookup")
			Dim drRecord As DataRow

			SqlCmd = New SqlCommand(strSQL, cnDatabase)
			SqlDA.SelectCommand = SqlCmd

			SqlDA.Fill(dsRecord, "Lookup")

			If dsRecord.Tables(0).Rows.Count = 1 Then

				drRecord = dsRecord.Tables(0).Rows(0)
				mintReportIndexItemId = drRecord.Item("REPORT_INDEX_ITEM_ID")
				mintReportIndexId = drRecord.Item("REPORT_INDEX_ID")
				mstrReportIndexValueCode = drRecord.Item("REPORT_INDEX_VALUE_CODE")
				mstrReportIndexItemType = drRecord.Item("REPORT_INDEX_ITEM_TYPE")
				' A NULL optional column leaves its field with whatever value it already held; it
				' is not reset to 0 or empty. Required columns are converted without a NULL check,
				' so a NULL there raises a cast error. That error is caught here after the earlier
				' fields have already been overwritten.
				If drRecord.IsNull("REPORT_INDEX_ITEM_RECID") = False Then
					mintReportIndexItemRecid = drRecord.Item("REPORT_INDEX_ITEM_RECID")
				End If
				If drRecord.IsNull("REPORT_INDEX_ITEM_NOMINAL") = False Then
					mstrReportIndexItemNominal = drRecord.Item("REPORT_INDEX_ITEM_NOMINAL")
				End If
				If drRecord.IsNull("REPORT_INDEX_ITEM_LEDGER") = False Then
					mstrReportIndexItemLedger = drRecord.Item("REPORT_INDEX_ITEM_LEDGER")
				End If
				If drRecord.IsNull("REPORT_INDEX_ITEM_ACCOUNT") = False Then
					mstrReportIndexItemAccount = drRecord.Item("REPORT_INDEX_ITEM_ACCOUNT")
				End If
				mstrCompany = drRecord.Item("COMPANY")

				Retrieve = True

			End If

			SqlDA = Nothing
			dsRecord = Nothing

		Catch ex As Exception

			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If

		End Try

		cnDatabase.Close()

	End Function

	''' <summary>
	''' Returns the row count from ExecuteNonQuery. A result of 0 covers both "no row had this id"
	''' and "a failure was caught".
	''' </summary>
	Public Function Delete() As Integer

		'@Description: Deletes the object from the database.
		'@Parameters: None.
		'@Returns: Number of records affected. 0 if unsuccessful.

		Dim strSQL As String
		Dim cnDatabase As SqlConnection = New SqlConnection
		Delete = 0

		cnDatabase.ConnectionString = mstrConnection

		cnDatabase.Open()

		Try

			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_ITEMS" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_ITEM_ID = " & mintReportIndexItemId & vbNewLine

			Dim cmdTemp As SqlCommand

			cmdTemp = New SqlCommand(strSQL, cnDatabase)

			Delete = cmdTemp.ExecuteNonQuery()

		Catch ex As Exception

			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If

		End Try

		cnDatabase.Close()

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

	Public Property ReportIndexItemId() As Integer
		Get
			ReportIndexItemId = mintReportIndexItemId
		End Get
		Set(ByVal Value As Integer)
			mintReportIndexItemId = Value
		End Set
	End Property

	Public Property ReportIndexId() As Integer
		Get
			ReportIndexId = mintReportIndexId
		End Get
		Set(ByVal Value As Integer)
			mintReportIndexId = Value
		End Set
	End Property

	Public Property ReportIndexValueCode() As String
		Get
			ReportIndexValueCode = mstrReportIndexValueCode
		End Get
		Set(ByVal Value As String)
			mstrReportIndexValueCode = Value
		End Set
	End Property

	Public Property ReportIndexItemType() As String
		Get
			ReportIndexItemType = mstrReportIndexItemType
		End Get
		Set(ByVal Value As String)
			mstrReportIndexItemType = Value
		End Set
	End Property

	Public Property ReportIndexItemRecid() As Integer
		Get
			ReportIndexItemRecid = mintReportIndexItemRecid
		End Get
		Set(ByVal Value As Integer)
			mintReportIndexItemRecid = Value
		End Set
	End Property

	Public Property ReportIndexItemNominal() As String
		Get
			ReportIndexItemNominal = mstrReportIndexItemNominal
		End Get
		Set(ByVal Value As String)
			mstrReportIndexItemNominal = Value
		End Set
	End Property

	Public Property ReportIndexItemLedger() As String
		Get
			ReportIndexItemLedger = mstrReportIndexItemLedger
		End Get
		Set(ByVal Value As String)
			mstrReportIndexItemLedger = Value
		End Set
	End Property

	Public Property ReportIndexItemAccount() As String
		Get
			ReportIndexItemAccount = mstrReportIndexItemAccount
		End Get
		Set(ByVal Value As String)
			mstrReportIndexItemAccount = Value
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


	''' <summary>
	''' Looks the item up by the pair ReportIndexItemRecid and ReportIndexId, which the caller sets
	''' first. Both keep their given values, and REPORT_INDEX_ITEM_RECID is not read back. Any row
	''' count other than one, including duplicates of the pair, returns False.
	''' </summary>
	Public Function RetrieveFromRecID() As Boolean

		Dim strSQL As String
		Dim cnDatabase As SqlConnection = New SqlConnection
		RetrieveFromRecID = False

		cnDatabase.ConnectionString = mstrConnection

		cnDatabase.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_ITEMS" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_ITEM_RECID = " & mintReportIndexItemRecid & vbNewLine
			strSQL = strSQL & " AND REPORT_INDEX_ID = " & mintReportIndexId & vbNewLine

			Dim SqlCmd As SqlCommand
			Dim SqlDA As New SqlDataAdapter
			Dim dsRecord As New DataSet("dsLookup")
			Dim drRecord As DataRow

			SqlCmd = New SqlCommand(strSQL, cnDatabase)
			SqlDA.SelectCommand = SqlCmd

			SqlDA.Fill(dsRecord, "Lookup")

			If dsRecord.Tables(0).Rows.Count = 1 Then

				drRecord = dsRecord.Tables(0).Rows(0)
				' Overwrites the primary key so that a later Save or Delete acts on the row found
				' here.
				mintReportIndexItemId = drRecord.Item("REPORT_INDEX_ITEM_ID")
				mstrReportIndexValueCode = drRecord.Item("REPORT_INDEX_VALUE_CODE")
				mstrReportIndexItemType = drRecord.Item("REPORT_INDEX_ITEM_TYPE")
				If drRecord.IsNull("REPORT_INDEX_ITEM_NOMINAL") = False Then
					mstrReportIndexItemNominal = drRecord.Item("REPORT_INDEX_ITEM_NOMINAL")
				End If
				If drRecord.IsNull("REPORT_INDEX_ITEM_LEDGER") = False Then
					mstrReportIndexItemLedger = drRecord.Item("REPORT_INDEX_ITEM_LEDGER")
				End If
				If drRecord.IsNull("REPORT_INDEX_ITEM_ACCOUNT") = False Then
					mstrReportIndexItemAccount = drRecord.Item("REPORT_INDEX_ITEM_ACCOUNT")
				End If
				mstrCompany = drRecord.Item("COMPANY")

				RetrieveFromRecID = True

			End If

			SqlDA = Nothing
			dsRecord = Nothing

		Catch ex As Exception

			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If

		End Try

		cnDatabase.Close()

	End Function

End Class
