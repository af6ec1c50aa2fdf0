Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

''' <summary>
''' Holds one PRW_TASKS row keyed by TaskId. Connects through the ConnectString property and reports
''' failures through ErrorMessage instead of raising them.
''' </summary>
Public Class clsPRWTask

	Private mstrConnection As String

	'local variable(s) to hold property value(s)
	Private mintMaintainerID As Integer 'local copy
	Private mblnTesting As Boolean 'local copy
	Private mstrErrorMessage As String 'local copy
	Private mintTaskId As Integer 'local copy
	Private mstrTaskName As String 'local copy

	''' <summary>
	''' Inserts a row when none has this TaskId, otherwise updates it. After exactly one affected
	''' row it reads the identity value. Returns 0 when nothing was written or an error occurred.
	''' </summary>
	Public Function Save() As Integer
		'insert/update a row using this object's property values
		'returns ID if inserted, 0 if not

		Dim strSQL As String
		Dim daInsert As SqlDataAdapter
		Dim objCommand As SqlCommand
		Dim dsInsert As DataSet
		Dim objRow As DataRow
		Dim intRowsAffected As Integer
		Dim intID As Integer = 0
		Dim blnNewRow As Boolean = False

		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mstrConnection
		' Opened before the Try, so a failure to connect is raised to the caller rather than
		' stored in ErrorMessage.
		objConnection.Open()

		Try

			'build SELECT command string
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_TASKS" & vbNewLine
			' TaskId is an Integer, so the concatenated text is only a number. The same holds in
			' Retrieve, Delete and DeleteItems.
			strSQL = strSQL & " WHERE TASK_ID = " & mintTaskId & vbNewLine

			'create data adapter for inserting/updating row
			objCommand = New SqlCommand(strSQL, objConnection)
			daInsert = New SqlDataAdapter
			dsInsert = New DataSet("dsInsert")

			'fill dataset with current row from table
			daInsert.SelectCommand = objCommand
			daInsert.Fill(dsInsert, "Insert")

			'create command builder for generating SQL statements
			Dim objBuilder As New SqlCommandBuilder(daInsert)

			Using objConnection
				'test value of key field(s) to see if row exists
				If dsInsert.Tables(0).Rows.Count = 0 Then
					'row doesn't exist - create new row in dataset for sql to insert
					blnNewRow = True
					objRow = dsInsert.Tables(0).NewRow()
					dsInsert.Tables(0).Rows.Add(objRow)
				Else 'row exists
					'update row in dataset in memory for sql to update 
					objRow = dsInsert.Tables(0).Rows(0)
				End If

				objRow("TASK_ID") = mintTaskId
				' An empty or unset name is stored as NULL.
				If mstrTaskName <> "" Then objRow("TASK_NAME") = mstrTaskName Else objRow("TASK_NAME") = DBNull.Value

				'commit dataset changes to database
				intRowsAffected = daInsert.Update(dsInsert, "Insert")

				If intRowsAffected = 1 Then
					'get identity of inserted row
					If blnNewRow Then
						Dim objSelect As New SqlCommand
						objSelect.Connection = objConnection
						' Runs on the same open connection as the Update, because @@IDENTITY is
						' scoped to the session.
						objSelect.CommandText = "SELECT @@IDENTITY"
						' Option Strict Off converts the scalar result to Integer implicitly.
						intID = objSelect.ExecuteScalar()
						mintTaskId = intID
					Else
						intID = mintTaskId
					End If
				End If

			End Using

			daInsert = Nothing
			dsInsert = Nothing

		Catch excError As Exception

			mstrErrorMessage = excError.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)

		End Try

		objConnection.Close()

		Return intID

	End Function

	''' <summary>
	''' Loads the row for TaskId. A NULL TASK_NAME clears the current name. Returns False
	''' when no row matches.
	''' </summary>
	Public Function Retrieve() As Boolean
		'returns True if row found, else False
		Dim strSQL As String
		Dim daLookup As SqlDataAdapter
		Dim objCommand As SqlCommand
		Dim dsLookup As DataSet
		Dim objRow As DataRow
		Dim blnOK As Boolean = False

		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mstrConnection
		objConnection.Open()

		Try

			'build SELECT command string
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_TASKS" & vbNewLine
			strSQL = strSQL & " WHERE TASK_ID = " & mintTaskId & vbNewLine

			'create adapter and dataset for retrieving row
			objCommand = New SqlCommand(strSQL, objConnection)
			daLookup = New SqlDataAdapter
			dsLookup = New DataSet("dsLookup")

			'fill dataset with data retrieved
			daLookup.SelectCommand = objCommand
			daLookup.Fill(dsLookup, "Lookup")

			'see if row retrieved
			If dsLookup.Tables(0).Rows.Count = 1 Then

				objRow = dsLookup.Tables(0).Rows(0)

				mintTaskId = objRow("TASK_ID")
				If Not objRow.IsNull("TASK_NAME") Then mstrTaskName = objRow("TASK_NAME") Else mstrTaskName = Nothing

				blnOK = True

			End If

			daLookup = Nothing
			dsLookup = Nothing

		Catch excError As Exception

			mstrErrorMessage = excError.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)

		End Try

		objConnection.Close()

		Return blnOK

	End Function

	''' <summary>
	''' Deletes only the PRW_TASKS row. Its PRW_TASK_ITEMS rows stay until DeleteItems is called.
	''' </summary>
	Public Function Delete() As Integer
		'deletes this row or all rows matching selection criteria
		'returns # of rows deleted

		Dim strSQL As String
		Dim objCommand As SqlCommand
		Dim intRowsAffected As Integer = 0

		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mstrConnection
		objConnection.Open()

		Try

			'build DELETE command string
			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_TASKS" & vbNewLine
			strSQL = strSQL & " WHERE TASK_ID = " & mintTaskId & vbNewLine

			'create command object for deleting row
			objCommand = New SqlCommand(strSQL, objConnection)

			'attempt to delete row
			intRowsAffected = objCommand.ExecuteNonQuery

		Catch excError As Exception

			mstrErrorMessage = excError.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)

		End Try

		objConnection.Close()

		Return intRowsAffected

	End Function

	''' <summary>
	''' Removes every PRW_TASK_ITEMS row for TaskId and returns the count. Returns 0 on failure,
	''' with the message in ErrorMessage.
	''' </summary>
	Public Function DeleteItems() As Integer
		'deletes PRW_TASK_ITEMS rows for TASK_ID
		'returns # of rows deleted

		Dim strSQL As String
		Dim objCommand As SqlCommand
		Dim intRowsAffected As Integer = 0

		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mstrConnection
		objConnection.Open()

		Try

			'build DELETE command string
			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_TASK_ITEMS" & vbNewLine
			strSQL = strSQL & " WHERE TASK_ID = " & mintTaskId & vbNewLine

			'create command object for deleting row
			objCommand = New SqlCommand(strSQL, objConnection)

			'attempt to delete rows
			intRowsAffected = objCommand.ExecuteNonQuery

		Catch excError As Exception

			mstrErrorMessage = excError.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)

		End Try

		objConnection.Close()

		Return intRowsAffected

	End Function

	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(Value As String)
			mstrConnection = Value
		End Set
	End Property

	Public Property MaintainerID() As Integer
		Get
			MaintainerID = mintMaintainerID
		End Get
		Set(Value As Integer)
			mintMaintainerID = Value
		End Set
	End Property

	Public Property Testing() As Boolean
		Get
			Testing = mblnTesting
		End Get
		Set(Value As Boolean)
			mblnTesting = Value
		End Set
	End Property

	Public Property ErrorMessage() As String
		Get
			ErrorMessage = mstrErrorMessage
		End Get
		Set(Value As String)
			mstrErrorMessage = Value
		End Set
	End Property

	Public Property TaskId() As Integer
		Get
			TaskId = mintTaskId
		End Get
		Set(Value As Integer)
			mintTaskId = Value
		End Set
	End Property

	Public Property TaskName() As String
		Get
			TaskName = mstrTaskName
		End Get
		Set(Value As String)
			mstrTaskName = Value
		End Set
	End Property

End Class
