' Maps one row of PCSDBA.D_REPORT_INDEX_VALUES onto private fields exposed as properties, and
' loads, saves or deletes it through a separate connection opened for each call. Retrieve and
' Delete find the row by ReportIndexValueId, and RetrieveFromCode finds it by
' ReportIndexValueCode. Save inserts when that id matches no row and updates otherwise, writing
' any new identity back into the id field. Failures caught inside each method give a 0 or False
' result, with the text in ErrorMessage, which is echoed to the console when Testing is set.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class clsReportIndexValue

	Private mstrConnection As String
	Private mintMaintainerID As Integer
	Private mblnTesting As Boolean
	Private mstrErrorMessage As String

	''' <summary>
	''' Primary key. When no row has this id (such as 0 on a new object), Save inserts and replaces
	''' it with the generated identity.
	''' </summary>
	Private mintReportIndexValueId As Integer
	Private mintReportIndexId As Integer
	Private mstrReportIndexValueCode As String
	Private mstrReportIndexValueTitle As String
	''' <summary>
	''' Saved as NULL when 0. It is read back only when the column is not NULL.
	''' </summary>
	Private mintReportIndexValueSeq As Integer
	Private mstrReportIndexValueStatus As String
	Private mstrReportIndexValueAccount As String

	''' <summary>
	''' Loads the row for the current id, if any, into a DataSet so that one adapter Update can
	''' either insert it or update it.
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

		' Open is outside the Try, so a bad or empty connection string throws to the caller rather
		' than returning 0.
		cnDatabase.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_VALUES" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_VALUE_ID = " & mintReportIndexValueId & vbNewLine

			Dim SqlCmd As SqlCommand
			Dim SqlDA As New SqlDataAdapter
			Dim dsRecord As New DataSet("dsInsert")
			Dim drRecord As DataRow
			Dim intCount As Integer
			Dim blnNew As Boolean = False

			SqlCmd = New SqlCommand(strSQL, cnDatabase)
			SqlDA.SelectCommand = SqlCmd

			SqlDA.Fill(dsRecord, "Insert")

			' Creating the builder attaches generated INSERT and UPDATE commands to SqlDA. Without
			' it, the Update call below has no command for the changed row.
			Dim mobjCommand As New SqlCommandBuilder(SqlDA)

			Using cnDatabase

				' No row means an insert. The new row is added before its columns are set, and the
				' adapter sends it as an INSERT on Update.
				If dsRecord.Tables(0).Rows.Count = 0 Then
					drRecord = dsRecord.Tables(0).NewRow
					blnNew = True
					dsRecord.Tables(0).Rows.Add(drRecord)
				Else
					drRecord = dsRecord.Tables(0).Rows(0)
				End If

				' Required strings are checked in the order code, title, status. The first empty
				' one sets ErrorMessage and exits with 0 before anything is written. Nothing
				' compares equal to "" here, so an unset property fails the check.
				drRecord.Item("REPORT_INDEX_ID") = mintReportIndexId
				If mstrReportIndexValueCode <> "" Then
					drRecord.Item("REPORT_INDEX_VALUE_CODE") = mstrReportIndexValueCode
				Else
					mstrErrorMessage = "The property for string field ReportIndexValueCode cannot be null."
					Exit Function
				End If
				If mstrReportIndexValueTitle <> "" Then
					drRecord.Item("REPORT_INDEX_VALUE_TITLE") = mstrReportIndexValueTitle
				Else
					mstrErrorMessage = "The property for string field ReportIndexValueTitle cannot be null."
					Exit Function
				End If
				' A sequence of 0 is stored as NULL. When that row is reloaded, Retrieve leaves
				' mintReportIndexValueSeq at its previous value.
				If mintReportIndexValueSeq <> 0 Then
					drRecord.Item("REPORT_INDEX_VALUE_SEQ") = mintReportIndexValueSeq
				Else
					drRecord.Item("REPORT_INDEX_VALUE_SEQ") = DBNull.Value
				End If
				If mstrReportIndexValueStatus <> "" Then
					drRecord.Item("REPORT_INDEX_VALUE_STATUS") = mstrReportIndexValueStatus
				Else
					mstrErrorMessage = "The property for string field ReportIndexValueStatus cannot be null."
					Exit Function
				End If
				If mstrReportIndexValueAccount <> "" Then
					drRecord.Item("REPORT_INDEX_VALUE_ACCOUNT") = mstrReportIndexValueAccount
				Else
					drRecord.Item("REPORT_INDEX_VALUE_ACCOUNT") = DBNull.Value
				End If

				' A new row gives a count of 1, after which SELECT @@IDENTITY on the same
				' connection returns its generated key.
				intCount = SqlDA.Update(dsRecord, "Insert")

				If intCount = 1 Then
					If blnNew Then
						cmdTemp = New SqlCommand
						cmdTemp.Connection = cnDatabase
						cmdTemp.CommandText = "SELECT @@IDENTITY"
						mintReportIndexValueId = System.Convert.ToInt32(cmdTemp.ExecuteScalar())
					End If
				End If

			End Using

			' Returns the existing id for an update and the new identity for a successful insert.
			Save = mintReportIndexValueId

			SqlDA = Nothing
			dsRecord = Nothing

		Catch ex As Exception

			' Save stays 0 here. If Fill threw, the connection is still open and the Close below
			' releases it.
			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If

		End Try

		cnDatabase.Close()

	End Function

	''' <summary>
	''' Fills the fields only when exactly one row has the current ReportIndexValueId. Zero rows
	''' return False with the fields unchanged.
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
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_VALUES" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_VALUE_ID = " & mintReportIndexValueId & vbNewLine

			Dim SqlCmd As SqlCommand
			Dim SqlDA As New SqlDataAdapter
			Dim dsRecord As New DataSet("dsLookup")
			Dim drRecord As DataRow

			SqlCmd = New SqlCommand(strSQL, cnDatabase)
			SqlDA.SelectCommand = SqlCmd

			SqlDA.Fill(dsRecord, "Lookup")

			If dsRecord.Tables(0).Rows.Count = 1 Then

				drRecord = dsRecord.Tables(0).Rows(0)
				mintReportIndexValueId = drRecord.Item("REPORT_INDEX_VALUE_ID")
				mintReportIndexId = drRecord.Item("REPORT_INDEX_ID")
				mstrReportIndexValueCode = drRecord.Item("REPORT_INDEX_VALUE_CODE")
				mstrReportIndexValueTitle = drRecord.Item("REPORT_INDEX_VALUE_TITLE")
				' A NULL optional column keeps the field's previous value. A NULL in a required
				' column raises a cast error, which is caught after some fields have already
				' changed.
				If drRecord.IsNull("REPORT_INDEX_VALUE_SEQ") = False Then
					mintReportIndexValueSeq = drRecord.Item("REPORT_INDEX_VALUE_SEQ")
				End If
				mstrReportIndexValueStatus = drRecord.Item("REPORT_INDEX_VALUE_STATUS")
				If drRecord.IsNull("REPORT_INDEX_VALUE_ACCOUNT") = False Then
					mstrReportIndexValueAccount = drRecord.Item("REPORT_INDEX_VALUE_ACCOUNT")
				End If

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
	''' Returns the count from ExecuteNonQuery, so 0 means either no matching row or a caught
	''' failure.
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
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_VALUES" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_VALUE_ID = " & mintReportIndexValueId & vbNewLine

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

	Public Property ReportIndexValueId() As Integer
		Get
			ReportIndexValueId = mintReportIndexValueId
		End Get
		Set(ByVal Value As Integer)
			mintReportIndexValueId = Value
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

	Public Property ReportIndexValueTitle() As String
		Get
			ReportIndexValueTitle = mstrReportIndexValueTitle
		End Get
		Set(ByVal Value As String)
			mstrReportIndexValueTitle = Value
		End Set
	End Property

	Public Property ReportIndexValueSeq() As Integer
		Get
			ReportIndexValueSeq = mintReportIndexValueSeq
		End Get
		Set(ByVal Value As Integer)
			mintReportIndexValueSeq = Value
		End Set
	End Property

	Public Property ReportIndexValueStatus() As String
		Get
			ReportIndexValueStatus = mstrReportIndexValueStatus
		End Get
		Set(ByVal Value As String)
			mstrReportIndexValueStatus = Value
		End Set
	End Property

	Public Property ReportIndexValueAccount() As String
		Get
			ReportIndexValueAccount = mstrReportIndexValueAccount
		End Get
		Set(ByVal Value As String)
			mstrReportIndexValueAccount = Value
		End Set
	End Property


	''' <summary>
	''' Matches on the value code alone, across every report index. It succeeds only when exactly
	''' one row has that code, so a code shared by two rows returns False and leaves the fields
	''' unchanged.
	''' </summary>
	Public Function RetrieveFromCode() As Boolean

		Dim strSQL As String
		Dim cnDatabase As SqlConnection = New SqlConnection
		RetrieveFromCode = False

		cnDatabase.ConnectionString = mstrConnection

		cnDatabase.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_REPORT_INDEX_VALUES" & vbNewLine
			strSQL = strSQL & " WHERE REPORT_INDEX_VALUE_CODE = @ReportIndexValueCode" & vbNewLine

			Dim SqlCmd As SqlCommand
			Dim SqlDA As New SqlDataAdapter
			Dim dsRecord As New DataSet("dsLookup")
			Dim drRecord As DataRow

			SqlCmd = New SqlCommand(strSQL, cnDatabase)
			' The code is sent as a parameter, with Nothing mapped to "". A parameter whose value
			' is Nothing is not sent, and the query would then fail.
			SqlCmd.Parameters.AddWithValue("@ReportIndexValueCode", If(mstrReportIndexValueCode, ""))
			SqlDA.SelectCommand = SqlCmd

			SqlDA.Fill(dsRecord, "Lookup")

			If dsRecord.Tables(0).Rows.Count = 1 Then

				drRecord = dsRecord.Tables(0).Rows(0)
				' Overwrites the id and ReportIndexId so that a later Save or Delete targets the
				' row found here.
				mintReportIndexValueId = drRecord.Item("REPORT_INDEX_VALUE_ID")
				mintReportIndexId = drRecord.Item("REPORT_INDEX_ID")
				mstrReportIndexValueCode = drRecord.Item("REPORT_INDEX_VALUE_CODE")
				mstrReportIndexValueTitle = drRecord.Item("REPORT_INDEX_VALUE_TITLE")
				If drRecord.IsNull("REPORT_INDEX_VALUE_SEQ") = False Then
					mintReportIndexValueSeq = drRecord.Item("REPORT_INDEX_VALUE_SEQ")
				End If
				mstrReportIndexValueStatus = drRecord.Item("REPORT_INDEX_VALUE_STATUS")
				If drRecord.IsNull("REPORT_INDEX_VALUE_ACCOUNT") = False Then
					mstrReportIndexValueAccount = drRecord.Item("REPORT_INDEX_VALUE_ACCOUNT")
				End If

				RetrieveFromCode = True

			End If

			SqlDA = Nothing
			dsRecord = Nothing

		Catch ex As Exception

			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If

		End Try

		' Closes the connection on both the success and the caught-exception paths.
		cnDatabase.Close()

	End Function

End Class
