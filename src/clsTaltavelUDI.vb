' Maps rows of DSDBA.UDI onto private fields. Rows are keyed by prototype number, input method and
' field name, and access_allowed is the only non-key column. Callers set ConnectString and the key
' properties first. Retrieve copies one matching row into the fields, Save inserts or updates a
' row from them, and Delete removes the matching rows. Each method opens its own connection and
' reports errors caught in its Try through ErrorMessage and its return value.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsTaltavelUDI
	'local copy
	Private mstrConnection As String
	Private mintMaintainerID As Integer
	Private mblnTesting As Boolean
	''' <summary>
	''' Set by any failing method and never cleared on success, so the return value, not this text,
	''' tells whether the last call worked.
	''' </summary>
	Private mstrErrorMessage As String
	Private mintPrototypeNo As Integer
	Private mstrFieldName As String
	Private mstrInputMethod As String
	Private mstrAccessAllowed As String



	''' <summary>
	''' Selects rows for the current key so a SqlCommandBuilder can derive INSERT and UPDATE
	''' commands, adds a new row when none exists or edits the first match, then writes back.
	''' Returns True only when exactly one row is affected.
	''' </summary>
	Public Function Save() As Boolean

		Dim lngReturnValue As Integer
		Dim strSQL As String
		Dim blnSuccess As Boolean
		blnSuccess = False
		Dim dbConnection As New SqlConnection
		dbConnection.ConnectionString = mstrConnection
		' Open is outside the Try, so a connection failure raises to the caller rather than
		' setting ErrorMessage.
		dbConnection.Open()
		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.UDI" & vbNewLine
			' PrototypeNo is concatenated as an Integer and defaults to 0 when never set, giving "
			' WHERE PROTOTYPE_NO = 0".
			strSQL = strSQL & " WHERE PROTOTYPE_NO = " & mintPrototypeNo & vbNewLine
			strSQL = strSQL & " AND INPUT_METHOD = @InputMethod" & vbNewLine
			strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@InputMethod", If(mstrInputMethod, ""))
			dbCommand.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
			Dim dbDataAdapter As New SqlDataAdapter
			Dim myDataSet As New DataSet("dsInsert")

			dbDataAdapter.SelectCommand = dbCommand
			dbDataAdapter.Fill(myDataSet, "Insert")

			Dim thisTable As DataTable
			Dim thisRow As DataRow
			' The builder bases its commands on the adapter's SelectCommand; updating an existing
			' row needs the selected columns to include a primary key or unique column.
			Dim myCommandBuilder As New SqlCommandBuilder(dbDataAdapter)

			' Any exit from this block, including Exit Function, disposes the connection.
			Using dbConnection
				thisTable = myDataSet.Tables(0)

				If thisTable.Rows.Count = 0 Then
					thisRow = thisTable.NewRow()
					thisTable.Rows.Add(thisRow)
				Else
					thisRow = thisTable.Rows(0)
				End If

				' PrototypeNo is written without a check, so 0 is accepted. Only the strings are
				' validated, in the order field name, input method, access allowed, and only the
				' first empty one is reported.
				thisRow("prototype_no") = mintPrototypeNo
				' Nothing and "" both compare equal to vbNullString, so either ends Save with a
				' False result and nothing written.
				If mstrFieldName <> vbNullString Then
					thisRow("field_name") = mstrFieldName
				Else
					mstrErrorMessage = "The property for string field FieldName cannot be null."
					Exit Function
				End If
				If mstrInputMethod <> vbNullString Then
					thisRow("input_method") = mstrInputMethod
				Else
					mstrErrorMessage = "The property for string field InputMethod cannot be null."
					Exit Function
				End If
				If mstrAccessAllowed <> vbNullString Then
					thisRow("access_allowed") = mstrAccessAllowed
				Else
					mstrErrorMessage = "The property for string field AccessAllowed cannot be null."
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
	''' Copies the row matching the current key into the fields and returns True only when exactly
	''' one row matches; with zero or several matches the fields stay as they were.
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
			strSQL = strSQL & " FROM DSDBA.UDI" & vbNewLine
			strSQL = strSQL & " WHERE PROTOTYPE_NO = " & mintPrototypeNo & vbNewLine
			strSQL = strSQL & " AND INPUT_METHOD = @InputMethod" & vbNewLine
			strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@InputMethod", If(mstrInputMethod, ""))
			dbCommand.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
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
				mintPrototypeNo = thisRow("prototype_no")
				mstrFieldName = thisRow("field_name")
				mstrInputMethod = thisRow("input_method")
				mstrAccessAllowed = thisRow("access_allowed")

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
	''' Deletes every row matching the current key and returns the count removed; 0 means no match
	''' or an error recorded in ErrorMessage.
	''' </summary>
	Public Function Delete() As Integer

		Dim lngReturnValue As Integer = 0
		Dim strSQL As String
		Dim dbConnection As New SqlConnection
		dbConnection.ConnectionString = mstrConnection
		dbConnection.Open()
		Try

			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.UDI" & vbNewLine
			strSQL = strSQL & " WHERE PROTOTYPE_NO = " & mintPrototypeNo & vbNewLine
			strSQL = strSQL & " AND INPUT_METHOD = @InputMethod" & vbNewLine
			strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@InputMethod", If(mstrInputMethod, ""))
			dbCommand.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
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
	Public Property PrototypeNo() As Integer
		Get
			PrototypeNo = mintPrototypeNo
		End Get
		Set(ByVal Value As Integer)
			mintPrototypeNo = Value
		End Set
	End Property
	Public Property FieldName() As String
		Get
			FieldName = mstrFieldName
		End Get
		Set(ByVal Value As String)
			mstrFieldName = Value
		End Set
	End Property
	Public Property InputMethod() As String
		Get
			InputMethod = mstrInputMethod
		End Get
		Set(ByVal Value As String)
			mstrInputMethod = Value
		End Set
	End Property
	Public Property AccessAllowed() As String
		Get
			AccessAllowed = mstrAccessAllowed
		End Get
		Set(ByVal Value As String)
			mstrAccessAllowed = Value
		End Set
	End Property


End Class
