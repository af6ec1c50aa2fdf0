' Maps one row of DSDBA.TEXT_FIELD_LOOKUPS onto private fields that are exposed as properties. A
' row is identified by its table name, field name, document label and sequence number. Callers set
' ConnectString and those key properties first. Retrieve then copies the matching row into the
' fields, Save inserts or updates a row from the fields, and Delete removes every matching row.
' Each method opens its own connection and reports errors caught in its Try through ErrorMessage
' and its return value rather than by throwing.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsTaltavelTextFieldLookup
	'local copy
	Private mstrConnection As String
	Private mintMaintainerID As Integer
	Private mblnTesting As Boolean
	''' <summary>
	''' Set by any failing method and never cleared when a later call succeeds, so a stale message
	''' can remain; the return value is the outcome to check.
	''' </summary>
	Private mstrErrorMessage As String
	''' <summary>
	''' TableName, FieldName, Seqno and DocumentLabel together form the key that all three methods
	''' match on; Value is the only non-key data written or read.
	''' </summary>
	Private mstrTableName As String
	Private mstrFieldName As String
	Private mintSeqno As Integer
	Private mstrValue As String
	Private mstrDocumentLabel As String



	''' <summary>
	''' Selects the row for the current key so a SqlCommandBuilder can derive INSERT and UPDATE
	''' commands from that select. It then adds a new row or edits the first match and writes it
	''' back. Returns True only when the adapter reports exactly one row affected.
	''' </summary>
	Public Function Save() As Boolean

		Dim lngReturnValue As Integer
		Dim strSQL As String
		Dim blnSuccess As Boolean
		blnSuccess = False
		Dim dbConnection As New SqlConnection
		dbConnection.ConnectionString = mstrConnection
		' Open sits outside the Try, so a bad connection string or unreachable server raises to
		' the caller instead of setting ErrorMessage.
		dbConnection.Open()
		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
			strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
			strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
			' ISNULL makes a NULL label compare as empty, so a Nothing or empty DocumentLabel
			' (sent as "") matches rows whose label is NULL or empty.
			strSQL = strSQL & " AND ISNULL(DOCUMENT_LABEL,'') = @DocumentLabel"
			' Seqno is an Integer, so the concatenated text is only digits and an optional minus
			' sign; e.g. Seqno 3 gives " AND SEQNO = 3".
			strSQL = strSQL & " AND SEQNO = " & mintSeqno

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@TableName", If(mstrTableName, ""))
			dbCommand.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
			dbCommand.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
			Dim dbDataAdapter As New SqlDataAdapter
			Dim myDataSet As New DataSet("dsInsert")

			dbDataAdapter.SelectCommand = dbCommand
			dbDataAdapter.Fill(myDataSet, "Insert")

			Dim thisTable As DataTable
			Dim thisRow As DataRow
			' The builder generates INSERT and UPDATE commands from the adapter's SelectCommand;
			' updating an existing row needs the selected columns to include a primary key or
			' unique column.
			Dim myCommandBuilder As New SqlCommandBuilder(dbDataAdapter)

			' Leaving this block, including through any Exit Function below, disposes the
			' connection.
			Using dbConnection
				thisTable = myDataSet.Tables(0)

				' No match means a new row that Update will insert; with several matches only the
				' first is edited.
				If thisTable.Rows.Count = 0 Then
					thisRow = thisTable.NewRow()
					thisTable.Rows.Add(thisRow)
				Else
					thisRow = thisTable.Rows(0)
				End If

				' Comparing with vbNullString treats Nothing and "" alike, so either one ends Save
				' with a False result, skips the later checks and writes nothing to the database.
				If mstrTableName <> vbNullString Then
					thisRow("table_name") = mstrTableName
				Else
					mstrErrorMessage = "The property for string field TableName cannot be null."
					Exit Function
				End If
				If mstrFieldName <> vbNullString Then
					thisRow("field_name") = mstrFieldName
				Else
					mstrErrorMessage = "The property for string field FieldName cannot be null."
					Exit Function
				End If
				thisRow("seqno") = mintSeqno
				If mstrValue <> vbNullString Then
					thisRow("value") = mstrValue
				Else
					mstrErrorMessage = "The property for string field Value cannot be null."
					Exit Function
				End If
				' Save requires a non-empty label here, although the select above also accepts an
				' empty one.
				If mstrDocumentLabel <> vbNullString Then
					thisRow("DOCUMENT_LABEL") = mstrDocumentLabel
				Else
					mstrErrorMessage = "The property for string field DocumentLabel cannot be null."
					Exit Function
				End If

				' Update sends an INSERT for an added row or an UPDATE for a modified one and
				' returns the rows affected; any count other than 1 leaves the result False.
				lngReturnValue = dbDataAdapter.Update(myDataSet, "Insert")

				If lngReturnValue = 1 Then
					blnSuccess = True
				End If
			End Using
			dbDataAdapter = Nothing
			myDataSet = Nothing
		Catch e As Exception
			mstrErrorMessage = e.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		dbConnection.Close()

		Save = blnSuccess


	End Function
	''' <summary>
	''' Loads the row matching the current key into the fields. Returns True only when exactly one
	''' row matches; zero or several matches return False and leave the fields and ErrorMessage
	''' unchanged.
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
			strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
			strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
			strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
			strSQL = strSQL & " AND ISNULL(DOCUMENT_LABEL,'') = @DocumentLabel"
			strSQL = strSQL & " AND SEQNO = " & mintSeqno

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@TableName", If(mstrTableName, ""))
			dbCommand.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
			dbCommand.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
			Dim dbDataAdapter As New SqlDataAdapter
			Dim myDataSet As New DataSet("dsLookup")

			Dim thisTable As DataTable
			Dim thisRow As DataRow

			dbDataAdapter.SelectCommand = dbCommand
			dbDataAdapter.Fill(myDataSet, "Lookup")

			If myDataSet.Tables(0).Rows.Count = 1 Then

				thisTable = myDataSet.Tables(0)
				thisRow = thisTable.Rows(0)

				' With Option Strict Off these columns are converted implicitly; a DBNull in any
				' of them throws a cast error that the Catch records, after earlier fields have
				' already been overwritten.
				mstrTableName = thisRow("table_name")
				mstrFieldName = thisRow("field_name")
				mintSeqno = thisRow("seqno")
				mstrValue = thisRow("value")
				' A NULL label leaves the field as it was, which the ISNULL match means was
				' already Nothing or empty.
				If Not thisRow.IsNull("DOCUMENT_LABEL") Then mstrDocumentLabel = thisRow("DOCUMENT_LABEL")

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
	''' Deletes every row matching the current key and returns how many were removed; 0 means either
	''' no match or an error recorded in ErrorMessage.
	''' </summary>
	Public Function Delete() As Integer

		Dim lngReturnValue As Integer = 0
		Dim strSQL As String
		Dim dbConnection As New SqlConnection
		dbConnection.ConnectionString = mstrConnection
		dbConnection.Open()
		Try

			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
			strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
			strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
			strSQL = strSQL & " AND ISNULL(DOCUMENT_LABEL,'') = @DocumentLabel"
			strSQL = strSQL & " AND SEQNO = " & mintSeqno

			Dim dbCommand As New SqlCommand(strSQL, dbConnection)
			dbCommand.Parameters.AddWithValue("@TableName", If(mstrTableName, ""))
			dbCommand.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
			dbCommand.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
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
	Public Property TableName() As String
		Get
			TableName = mstrTableName
		End Get
		Set(ByVal Value As String)
			mstrTableName = Value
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
	Public Property Seqno() As Integer
		Get
			Seqno = mintSeqno
		End Get
		Set(ByVal Value As Integer)
			mintSeqno = Value
		End Set
	End Property
	Public Property Value() As String
		Get
			Value = mstrValue
		End Get
		Set(ByVal Value As String)
			mstrValue = Value
		End Set
	End Property
	Public Property DocumentLabel() As String
		Get
			DocumentLabel = mstrDocumentLabel
		End Get
		Set(ByVal Value As String)
			mstrDocumentLabel = Value
		End Set
	End Property


End Class
