''' <summary>
''' Keeps one account comment row of DSDBA.ACCOUNT_COMMENTS in memory and moves it to and from the
''' database. The row is identified by five key values: company, account, ledger, comment date and
''' user id. Callers set ConnectString and the key properties first. They then call Save, Retrieve
''' or Delete, each of which opens its own connection and binds the same five values through
''' AddKeyParameters. None of the three throws on a database failure: each catches the exception,
''' stores its message in ErrorMessage, and prints it when Testing is on.
''' </summary>
Public Class clsAccountComment
	Private mstrConnection As String
	Private mblnTesting As Boolean
	Private mstrErrorMessage As String
	Private mstrCompany As String
	Private mstrAccount As String
	Private mstrLedger As String
	Private mstrCommentDateTime As String
	Private mstrUserid As String
	Private mstrDescription As String
	Private mstrComments As String

	''' <summary>
	''' Runs the key SELECT, then inserts or updates through a SqlCommandBuilder. Returns True only
	''' when the adapter reports exactly one affected row. When a validation check fails, it returns
	''' False with the reason in ErrorMessage.
	''' </summary>
	Public Function Save() As Boolean
		Save = False
	'Saves the current instance of the class to the database.
		Dim sSql As String

	'Open connection to the database.
		Dim oConnect As New SqlClient.SqlConnection
		oConnect.ConnectionString = mstrConnection
		oConnect.Open()
		
		Try
			
	'Build the SQL.
			sSql = "SELECT *" & vbNewLine
			sSql = sSql & " FROM DSDBA.ACCOUNT_COMMENTS" & vbNewLine
			sSql = sSql & " WHERE ACCOUNT = @Account" & vbNewLine
			sSql = sSql & " AND LEDGER = @Ledger" & vbNewLine
			sSql = sSql & " AND COMPANY = @Company" & vbNewLine
			sSql = sSql & " AND COMMENT_DATE = @CommentDate" & vbNewLine
			sSql = sSql & " AND USERID = @Userid" & vbNewLine

	'Execute the SQL.
			Dim oCommand As New SqlClient.SqlCommand(sSql, oConnect)
			' Binds the same five key values that Retrieve and Delete use, so all three methods
			' find the same row.
			AddKeyParameters(oCommand)
			Dim oDataAdapter As New SqlClient.SqlDataAdapter
			Dim oDataSet As New DataSet("dsInsert")
			oDataAdapter.SelectCommand = oCommand
			oDataAdapter.Fill(oDataSet, "Insert")

	'Use a SqlCommandBuilder to dynamically build the UPDATE, INSERT and DELETE commands for the SQL in the SqlDataAdapter.
			Dim oCommandBuilder As New SqlClient.SqlCommandBuilder(oDataAdapter)

	'Add/modify a row in the DataTable as appropriate.
			Dim oDataRow As DataRow
			Using oConnect
				' With no matching row, a new row is added in the Added state and Update sends an
				' INSERT. Otherwise the fetched row is changed in place and Update sends an
				' UPDATE.
				If oDataSet.Tables(0).Rows.Count = 0 Then
					oDataRow = oDataSet.Tables(0).NewRow
					oDataSet.Tables(0).Rows.Add(oDataRow)
				Else
					oDataRow = oDataSet.Tables(0).Rows(0)
				End If

				' Visual Basic treats Nothing as equal to "", so an unset property fails these
				' checks just like an empty one. Each Exit Function leaves Save at False and
				' happens before Update, so nothing is written.
				If mstrCompany <> "" Then
					oDataRow("company") = mstrCompany
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Exit Function
				End If
		
				If mstrAccount <> "" Then
					oDataRow("account") = mstrAccount
				Else
					mstrErrorMessage = "The property for string field Account cannot be null."
					Exit Function
				End If
		
				If mstrLedger <> "" Then
					oDataRow("ledger") = mstrLedger
				Else
					mstrErrorMessage = "The property for string field Ledger cannot be null."
					Exit Function
				End If
		
				' The comment date only has to be text that IsDate accepts. It is stored as given,
				' and the database converts it to the column type.
				If IsDate(mstrCommentDateTime) Then
					oDataRow("comment_date") = mstrCommentDateTime
				Else
					mstrErrorMessage = "The property for date field CommentDate cannot be null."
					Exit Function
				End If
		
				If mstrUserid <> "" Then
					oDataRow("userid") = mstrUserid
				Else
					mstrErrorMessage = "The property for string field Userid cannot be null."
					Exit Function
				End If

				' Empty optional text is written as a database NULL rather than an empty string.
				If mstrDescription <> "" Then
					oDataRow("description") = mstrDescription
				Else
					oDataRow("description") = System.DBNull.Value
				End If
		
				If mstrComments <> "" Then
					oDataRow("comments") = mstrComments
				Else
					oDataRow("comments") = System.DBNull.Value
				End If
		
				' The SqlCommandBuilder created above generates the INSERT or UPDATE from the
				' SELECT, which must return a primary key or unique column for an UPDATE to be
				' built.
				Dim iRowsAffected As Integer = oDataAdapter.Update(oDataSet, "Insert")
				If iRowsAffected = 1 Then
					Save = True
				End If
			End Using

			oDataAdapter = Nothing
			oDataSet = Nothing
		Catch ex As Exception
			' Any database or conversion error lands here, and Save keeps its initial False.
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
	'Close the database connection.
		oConnect.Close()
	End Function
	
	''' <summary>
	''' Loads the non-key and key columns of the row matching the current key properties. Returns
	''' True only when exactly one row matches; otherwise it leaves the properties unchanged.
	''' </summary>
	Public Function Retrieve() As Boolean
		Retrieve = False
	'Fills the propeties of the class with data from the database.
		Dim sSql As String

	'Open connection to the database.
		Dim oConnect As New SqlClient.SqlConnection
		oConnect.ConnectionString = mstrConnection
		oConnect.Open()

		Try
			
	'Build the SQL.
			sSql = "SELECT *" & vbNewLine
			sSql = sSql & " FROM DSDBA.ACCOUNT_COMMENTS" & vbNewLine
			sSql = sSql & " WHERE ACCOUNT = @Account" & vbNewLine
			sSql = sSql & " AND LEDGER = @Ledger" & vbNewLine
			sSql = sSql & " AND COMPANY = @Company" & vbNewLine
			sSql = sSql & " AND COMMENT_DATE = @CommentDate" & vbNewLine
			sSql = sSql & " AND USERID = @Userid" & vbNewLine

	'Execute the SQL.
			Dim oCommand As New SqlClient.SqlCommand(sSql, oConnect)
			AddKeyParameters(oCommand)
			Dim oDataAdapter As New SqlClient.SqlDataAdapter
			Dim oDataSet As New DataSet("dsLookup")
			oDataAdapter.SelectCommand = oCommand
			oDataAdapter.Fill(oDataSet, "Lookup")

	'Examine the Dataset you have filled.
	'If it contains a row, read it.
			If oDataSet.Tables(0).Rows.Count = 1 Then
				' Zero rows, or more than one, leaves Retrieve at False.
				Dim oDataRow As DataRow
				oDataRow = oDataSet.Tables(0).Rows(0)
				
				mstrCompany = CStr(oDataRow("company"))
				mstrAccount = CStr(oDataRow("account"))
				mstrLedger = CStr(oDataRow("ledger"))
				' Millisecond precision makes the stored string match the column exactly when it
				' is later passed back as @CommentDate.
				mstrCommentDateTime = Format(oDataRow("comment_date"), "yyyy-MM-dd HH:mm:ss.fff")
				mstrUserid = CStr(oDataRow("userid"))
				' A NULL in an optional column clears the property to an empty string.
				If Not oDataRow.IsNull("description") Then mstrDescription = CStr(oDataRow("description")) Else mstrDescription = ""
				If Not oDataRow.IsNull("comments") Then mstrComments = CStr(oDataRow("comments")) Else mstrComments = ""
				
				Retrieve = True
			End If

			oDataAdapter = Nothing
			oDataSet = Nothing
		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try

	'Close the database connection.
		oConnect.Close()
	End Function
	
	''' <summary>
	''' Deletes the rows matching the five key values and returns the number removed. It returns 0
	''' when nothing matches or when an exception is caught before the count is assigned.
	''' </summary>
	Public Function Delete() As Integer
		Dim sSql As String

	'Open connection to the database.
		Dim oConnect As New SqlClient.SqlConnection
		oConnect.ConnectionString = mstrConnection
		oConnect.Open()

		Try
			
	'Build the SQL.
			sSql = "DELETE" & vbNewLine
			sSql = sSql & " FROM DSDBA.ACCOUNT_COMMENTS" & vbNewLine
			sSql = sSql & " WHERE ACCOUNT = @Account" & vbNewLine
			sSql = sSql & " AND LEDGER = @Ledger" & vbNewLine
			sSql = sSql & " AND COMPANY = @Company" & vbNewLine
			sSql = sSql & " AND COMMENT_DATE = @CommentDate" & vbNewLine
			sSql = sSql & " AND USERID = @Userid" & vbNewLine

	'Execute the SQL.
			Dim oCommand As New SqlClient.SqlCommand(sSql, oConnect)
			AddKeyParameters(oCommand)
			Delete = oCommand.ExecuteNonQuery
		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		oConnect.Close()
	End Function

	'Supplies the key values of the current comment to a command.
	Private Sub AddKeyParameters(ByVal oCommand As SqlClient.SqlCommand)
		' A Nothing key is replaced by an empty string, so every placeholder in the shared WHERE
		' clause always receives a value.
		oCommand.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
		oCommand.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
		oCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
		oCommand.Parameters.AddWithValue("@CommentDate", If(mstrCommentDateTime, ""))
		oCommand.Parameters.AddWithValue("@Userid", If(mstrUserid, ""))
	End Sub
	
	''' <summary>
	''' Must be set before calling Save, Retrieve or Delete, because each opens a new connection
	''' from it.
	''' </summary>
	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(ByVal Value As String)
			mstrConnection = Value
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
	
	''' <summary>
	''' Holds the message from the most recent failure. No method resets it on success.
	''' </summary>
	Public Property ErrorMessage() As String
		Get
			ErrorMessage = mstrErrorMessage
		End Get
		Set(ByVal Value As String)
			mstrErrorMessage = Value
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
	
	Public Property Account() As String
		Get
			Account = mstrAccount
		End Get
		Set(ByVal Value As String)
			mstrAccount = Value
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
	
	''' <summary>
	''' Kept as a string. Save requires text that IsDate accepts, and Retrieve fills it in the
	''' yyyy-MM-dd HH:mm:ss.fff form.
	''' </summary>
	Public Property CommentDateTime() As String
		Get
			CommentDateTime = mstrCommentDateTime
		End Get
		Set(ByVal Value As String)
			mstrCommentDateTime = Value
		End Set
	End Property
	
	Public Property Userid() As String
		Get
			Userid = mstrUserid
		End Get
		Set(ByVal Value As String)
			mstrUserid = Value
		End Set
	End Property
	
	Public Property Description() As String
		Get
			Description = mstrDescription
		End Get
		Set(ByVal Value As String)
			mstrDescription = Value
		End Set
	End Property
	
	Public Property Comments() As String
		Get
			Comments = mstrComments
		End Get
		Set(ByVal Value As String)
			mstrComments = Value
		End Set
	End Property
	
End Class
