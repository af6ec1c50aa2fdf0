Imports System.Data
Imports System.Data.SqlClient

''' <summary>
''' Object for the production system user table.
''' </summary>
Public Class clsProductionSystemUser

	''' <summary>
	''' Connection string used by every database method; each method opens and closes its own
	''' connection from it.
	''' </summary>
	Private mstrConnection As String
	''' <summary>
	''' When set, each caught error message is also written to the console.
	''' </summary>
	Private mblnTesting As Boolean
	''' <summary>
	''' Holds the message from the last validation failure or caught exception; no method clears it
	''' on success, so it can be left over from an earlier call.
	''' </summary>
	Private mstrErrorMessage As String

	''' <summary>
	''' Key for Save, Retrieve and Delete; Save overwrites it with the new identity after an insert,
	''' and each Retrieve method overwrites it from the matched row.
	''' </summary>
	Private mintPersonId As Int32
	Private mstrPersonName As String
	Private mstrJobTitle As String
	Private mstrBarcode As String
	Private mstrUserName As String
	Private mstrPassword As String
	Private mstrDatabaseName As String
	Private mstrServerName As String
	Private mintAccessLevel As Int32
	Private mstrStatus As String

	''' <summary>
	''' Loads the row with the current PersonId into a DataSet, copies every property into it, and
	''' lets a SqlCommandBuilder generate the INSERT or UPDATE; returns the person id on success and
	''' 0 when validation fails or an exception is caught.
	''' </summary>
	Public Function Save() As Int32
		'---------------------------------------------------------------------------
		' Purpose : Updates the object.
		' Inputs  : None
		' Outputs : Row identifier.
		' Notes   : An object property cannot be null.
		'---------------------------------------------------------------------------

		Dim strSQL As String
		Dim intRows As Int32 = 0
		Dim cmdPara As SqlCommand
		Dim conMain As SqlConnection = New SqlConnection

		conMain.ConnectionString = mstrConnection
		' Opened before the Try, so a connection failure raises to the caller rather than setting
		' ErrorMessage.
		conMain.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL &= " FROM SSDBA.M_PROD_SYSTEM_USER" & vbNewLine
			strSQL &= " WHERE PERSON_ID = " & mintPersonId & vbNewLine
			Dim cmdSelect As SqlCommand = New SqlCommand(strSQL, conMain)
			Dim dadUpdate As SqlDataAdapter = New SqlDataAdapter
			Dim dstUpdate As DataSet = New DataSet("dsInsert")
			Dim drwInsert As DataRow
			Dim rowsaffected As Int32
			Dim blnNewRow As Boolean = False

			dadUpdate.SelectCommand = cmdSelect
			dadUpdate.Fill(dstUpdate, "Insert")
			' The command builder derives the INSERT and UPDATE commands from the adapter's
			' SELECT, so it has to exist before Update is called.
			Dim cmdUpdate As SqlCommandBuilder = New SqlCommandBuilder(dadUpdate)

			' Using disposes conMain on leaving the block, including through the early validation
			' Returns.
			Using conMain
				' No matching row means an insert: a blank row is added, so a new object whose
				' PersonId is still 0 takes this branch when no row has id 0.
				If dstUpdate.Tables(0).Rows.Count = 0 Then
					drwInsert = dstUpdate.Tables(0).NewRow
					dstUpdate.Tables(0).Rows.Add(drwInsert)
					blnNewRow = True
				Else
					drwInsert = dstUpdate.Tables(0).Rows(0)
				End If

				' Each string property is checked in turn; the first empty one sets ErrorMessage
				' and returns 0 before Update, so the added or edited row is discarded and nothing
				' is written. A Nothing value also fails, since Nothing <> "" is False in Visual
				' Basic.
				If mstrPersonName <> "" Then
					drwInsert("PERSON_NAME") = mstrPersonName
				Else
					mstrErrorMessage = "The property for string field PersonName cannot be null."
					Return intRows
				End If

				If mstrJobTitle <> "" Then
					drwInsert("JOB_TITLE") = mstrJobTitle
				Else
					mstrErrorMessage = "The property for string field JobTitle cannot be null."
					Return intRows
				End If

				If mstrBarcode <> "" Then
					drwInsert("BARCODE") = mstrBarcode
				Else
					mstrErrorMessage = "The property for string field Barcode cannot be null."
					Return intRows
				End If

				If mstrUserName <> "" Then
					drwInsert("USER_NAME") = mstrUserName
				Else
					mstrErrorMessage = "The property for string field UserName cannot be null."
					Return intRows
				End If

				If mstrPassword <> "" Then
					drwInsert("PASSWORD") = mstrPassword
				Else
					mstrErrorMessage = "The property for string field Password cannot be null."
					Return intRows
				End If

				If mstrDatabaseName <> "" Then
					drwInsert("DATABASE_NAME") = mstrDatabaseName
				Else
					mstrErrorMessage = "The property for string field DatabaseName cannot be null."
					Return intRows
				End If

				If mstrServerName <> "" Then
					drwInsert("SERVER_NAME") = mstrServerName
				Else
					mstrErrorMessage = "The property for string field ServerName cannot be null."
					Return intRows
				End If

				' AccessLevel is written without a check, so its default of 0 is saved if it was
				' never set.
				drwInsert("ACCESS_LEVEL") = mintAccessLevel

				If mstrStatus <> "" Then
					drwInsert("STATUS") = mstrStatus
				Else
					mstrErrorMessage = "The property for string field Status cannot be null."
					Return intRows
				End If

				' Update runs the generated INSERT for a new row or UPDATE for an existing one;
				' the identity is read only when exactly one row was affected and the row was new.
				rowsaffected = dadUpdate.Update(dstUpdate, "Insert")

				If rowsaffected = 1 Then
					'successful
					If blnNewRow Then
						cmdPara = New SqlCommand
						cmdPara.Connection = conMain
						' Runs on the same open connection, so it returns the last identity value
						' generated in this session, which becomes the new PersonId.
						cmdPara.CommandText = "SELECT @@IDENTITY"
						mintPersonId = Convert.ToInt32(cmdPara.ExecuteScalar())
					End If
				End If
			End Using 'the connection will get closed here

			' Set only after the Using block completes, so an exception from Fill or Update leaves
			' the return value at 0; for an existing row it returns the unchanged PersonId.
			intRows = mintPersonId
			dadUpdate = Nothing
			dstUpdate = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)
		End Try

		conMain.Close()

		Return intRows
	End Function

	''' <summary>
	''' Selects by the current PersonId and copies the row into the fields only when exactly one row
	''' matches; with zero or several rows the fields stay as they were and False is returned.
	''' </summary>
	Public Function Retrieve() As Boolean
		'---------------------------------------------------------------------------
		' Purpose : Populates the object.
		' Inputs  : None
		' Outputs : True/False.
		' Notes   : N/A
		'---------------------------------------------------------------------------

		Dim strSQL As String
		Dim blnOK As Boolean = False
		Dim conMain As SqlConnection = New SqlConnection

		conMain.ConnectionString = mstrConnection
		conMain.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL &= " FROM SSDBA.M_PROD_SYSTEM_USER" & vbNewLine
			strSQL &= " WHERE PERSON_ID = " & mintPersonId & vbNewLine

			Dim cmdSelect As SqlCommand = New SqlCommand(strSQL, conMain)
			Dim dadLookup As SqlDataAdapter = New SqlDataAdapter
			Dim dstLookup As DataSet = New DataSet("dsLookup")
			Dim drwLookup As DataRow

			dadLookup.SelectCommand = cmdSelect
			dadLookup.Fill(dstLookup, "Lookup")

			' A NULL in any column fails the conversion to String or Int32, which lands in the
			' Catch with earlier fields already overwritten and returns False.
			If dstLookup.Tables(0).Rows.Count = 1 Then
				drwLookup = dstLookup.Tables(0).Rows(0)

				mintPersonId = drwLookup("PERSON_ID")
				mstrPersonName = drwLookup("PERSON_NAME")
				mstrJobTitle = drwLookup("JOB_TITLE")
				mstrBarcode = drwLookup("BARCODE")
				mstrUserName = drwLookup("USER_NAME")
				mstrPassword = drwLookup("PASSWORD")
				mstrDatabaseName = drwLookup("DATABASE_NAME")
				mstrServerName = drwLookup("SERVER_NAME")
				mintAccessLevel = drwLookup("ACCESS_LEVEL")
				mstrStatus = drwLookup("STATUS")

				blnOK = True
			End If

			dadLookup = Nothing
			dstLookup = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)
		End Try

		conMain.Close()

		Return blnOK
	End Function
	''' <summary>
	''' Deletes rows matching the current PersonId and returns the count from ExecuteNonQuery, which
	''' is 0 when none matched or an exception was caught; the object's fields keep their values
	''' afterwards.
	''' </summary>
	Public Function Delete() As Int32
		'---------------------------------------------------------------------------
		' Purpose : Delete a row from the database based on the critreria passed
		'				 to the procedure.
		' Inputs  : None
		' Outputs : Return code.
		' Notes   : N/A
		'---------------------------------------------------------------------------

		Dim strSQL As String
		Dim intRows As Int32 = 0
		Dim conMain As SqlConnection = New SqlConnection

		conMain.ConnectionString = mstrConnection
		conMain.Open()

		Try

			strSQL = "DELETE" & vbNewLine
			strSQL &= " FROM SSDBA.M_PROD_SYSTEM_USER" & vbNewLine
			strSQL &= " WHERE PERSON_ID = " & mintPersonId & vbNewLine

			Dim cmdDelete As SqlCommand = New SqlCommand(strSQL, conMain)

			intRows = cmdDelete.ExecuteNonQuery

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)
		End Try

		conMain.Close()

		Return intRows
	End Function

	''' <summary>
	''' Must be set before any database method, since each one opens a new connection from this
	''' string at its start.
	''' </summary>
	Public Property ConnectString() As String
		Set(ByVal Value As String)
			mstrConnection = Value
		End Set
		Get
			Return mstrConnection
		End Get
	End Property

	Public Property Testing() As Boolean
		Set(ByVal Value As Boolean)
			mblnTesting = Value
		End Set
		Get
			Return mblnTesting
		End Get
	End Property

	Public Property ErrorMessage() As String
		Set(ByVal Value As String)
			mstrErrorMessage = Value
		End Set
		Get
			Return mstrErrorMessage
		End Get
	End Property

	''' <summary>
	''' Setting this before Save chooses update versus insert, and before Retrieve or Delete chooses
	''' the target row.
	''' </summary>
	Public Property PersonId() As Int32
		Set(ByVal Value As Int32)
			mintPersonId = Value
		End Set
		Get
			Return mintPersonId
		End Get
	End Property

	Public Property PersonName() As String
		Set(ByVal Value As String)
			mstrPersonName = Value
		End Set
		Get
			Return mstrPersonName
		End Get
	End Property

	Public Property JobTitle() As String
		Set(ByVal Value As String)
			mstrJobTitle = Value
		End Set
		Get
			Return mstrJobTitle
		End Get
	End Property

	Public Property Barcode() As String
		Set(ByVal Value As String)
			mstrBarcode = Value
		End Set
		Get
			Return mstrBarcode
		End Get
	End Property

	Public Property UserName() As String
		Set(ByVal Value As String)
			mstrUserName = Value
		End Set
		Get
			Return mstrUserName
		End Get
	End Property

	Public Property Password() As String
		Set(ByVal Value As String)
			mstrPassword = Value
		End Set
		Get
			Return mstrPassword
		End Get
	End Property

	Public Property DatabaseName() As String
		Set(ByVal Value As String)
			mstrDatabaseName = Value
		End Set
		Get
			Return mstrDatabaseName
		End Get
	End Property

	Public Property ServerName() As String
		Set(ByVal Value As String)
			mstrServerName = Value
		End Set
		Get
			Return mstrServerName
		End Get
	End Property

	Public Property AccessLevel() As Int32
		Set(ByVal Value As Int32)
			mintAccessLevel = Value
		End Set
		Get
			Return mintAccessLevel
		End Get
	End Property

	Public Property Status() As String
		Set(ByVal Value As String)
			mstrStatus = Value
		End Set
		Get
			Return mstrStatus
		End Get
	End Property
	''' <summary>
	''' Follows the same copy rules as Retrieve but matches on BARCODE through a parameter; a
	''' Nothing argument is sent as an empty string, and more than one row with the barcode counts
	''' as not found.
	''' </summary>
	Public Function RetrieveFromBarcode(ByVal strBarcode As String) As Boolean

		Dim strSQL As String
		Dim blnOK As Boolean = False
		Dim conMain As SqlConnection = New SqlConnection

		conMain.ConnectionString = mstrConnection
		conMain.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL &= " FROM SSDBA.M_PROD_SYSTEM_USER" & vbNewLine
			strSQL &= " WHERE BARCODE = @BARCODE" & vbNewLine

			Dim cmdSelect As SqlCommand = New SqlCommand(strSQL, conMain)
			cmdSelect.Parameters.AddWithValue("@BARCODE", If(strBarcode, ""))
			Dim dadLookup As SqlDataAdapter = New SqlDataAdapter
			Dim dstLookup As DataSet = New DataSet("dsLookup")
			Dim drwLookup As DataRow

			dadLookup.SelectCommand = cmdSelect
			dadLookup.Fill(dstLookup, "Lookup")

			If dstLookup.Tables(0).Rows.Count = 1 Then
				drwLookup = dstLookup.Tables(0).Rows(0)

				mintPersonId = drwLookup("PERSON_ID")
				mstrPersonName = drwLookup("PERSON_NAME")
				mstrJobTitle = drwLookup("JOB_TITLE")
				mstrBarcode = drwLookup("BARCODE")
				mstrUserName = drwLookup("USER_NAME")
				mstrPassword = drwLookup("PASSWORD")
				mstrDatabaseName = drwLookup("DATABASE_NAME")
				mstrServerName = drwLookup("SERVER_NAME")
				mintAccessLevel = drwLookup("ACCESS_LEVEL")
				mstrStatus = drwLookup("STATUS")

				blnOK = True
			End If

			dadLookup = Nothing
			dstLookup = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)
		End Try

		conMain.Close()

		Return blnOK
	End Function

	''' <summary>
	''' Matches PERSON_NAME exactly through a parameter with the same single-row rule, so duplicate
	''' names return False and leave the object unchanged.
	''' </summary>
	Public Function RetrieveFromName(ByVal strName As String) As Boolean

		Dim strSQL As String
		Dim blnOK As Boolean = False
		Dim conMain As SqlConnection = New SqlConnection

		conMain.ConnectionString = mstrConnection
		conMain.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL &= " FROM SSDBA.M_PROD_SYSTEM_USER" & vbNewLine
			strSQL &= " WHERE PERSON_NAME= @PERSON_NAME" & vbNewLine

			Dim cmdSelect As SqlCommand = New SqlCommand(strSQL, conMain)
			cmdSelect.Parameters.AddWithValue("@PERSON_NAME", If(strName, ""))
			Dim dadLookup As SqlDataAdapter = New SqlDataAdapter
			Dim dstLookup As DataSet = New DataSet("dsLookup")
			Dim drwLookup As DataRow

			dadLookup.SelectCommand = cmdSelect
			dadLookup.Fill(dstLookup, "Lookup")

			If dstLookup.Tables(0).Rows.Count = 1 Then
				drwLookup = dstLookup.Tables(0).Rows(0)

				' On success PersonId is replaced, so a following Save or Delete targets the
				' matched row.
				mintPersonId = drwLookup("PERSON_ID")
				mstrPersonName = drwLookup("PERSON_NAME")
				mstrJobTitle = drwLookup("JOB_TITLE")
				mstrBarcode = drwLookup("BARCODE")
				mstrUserName = drwLookup("USER_NAME")
				mstrPassword = drwLookup("PASSWORD")
				mstrDatabaseName = drwLookup("DATABASE_NAME")
				mstrServerName = drwLookup("SERVER_NAME")
				mintAccessLevel = drwLookup("ACCESS_LEVEL")
				mstrStatus = drwLookup("STATUS")

				blnOK = True
			End If

			dadLookup = Nothing
			dstLookup = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)
		End Try

		conMain.Close()

		Return blnOK
	End Function

End Class
