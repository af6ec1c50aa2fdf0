' Keeps a marker row in DSDBA.PRW_FIXED for one company and document number, the only columns this
' class writes. Callers set ConnectString, Company and DocumentNo. Save adds the row when it is
' missing, Retrieve reports whether exactly one exists, and Delete removes it. Each method opens
' its own connection, and caught errors go to ErrorMessage and, when Testing is set, to the
' console.
Option Strict Off
Option Explicit On

Public Class clsPRWFix
	
	Private mstrConnection As String
	Private mintMaintainerID As Integer
	Private mblnTesting As Boolean
	''' <summary>
	''' Holds the text of the last failure; a later successful call does not clear it.
	''' </summary>
	Private mstrErrorMessage As String
	
	Public Property ConnectString() As String
		Get 
			Return mstrConnection
		End Get
		Set
			
			mstrConnection = value
			
		End Set
	End Property
	Public Property MaintainerID() As Integer
		Get 
			Return mintMaintainerID
		End Get
		Set
			
			mintMaintainerID = value
			
		End Set
	End Property
	Public Property Testing() As Boolean
		Get 
			Return mblnTesting
		End Get
		Set
			
			mblnTesting = value
			
		End Set
	End Property
	Public Property ErrorMessage() As String
		Get 
			Return mstrErrorMessage
		End Get
		Set
			
			mstrErrorMessage = value
			
		End Set
	End Property
	
	Private mstrCompany As String
	Public Property Company() As String
		Get 
			Return mstrCompany
		End Get
		Set
			
			mstrCompany = value
			
		End Set
	End Property
	'Document
	Private mstrDocumentNo As String
	Public Property DocumentNo() As String
		Get 
			Return mstrDocumentNo
		End Get
		Set
			
			mstrDocumentNo = value
			
		End Set
	End Property
	
	''' <summary>
	''' Loads the row for the key, adds a new one if none exists, sets both key columns and lets a
	''' SqlCommandBuilder produce the INSERT or UPDATE. Returns True only when Update reports one
	''' row; for an existing row, the columns are set to the values they already hold.
	''' </summary>
	Public Function Save() As Boolean
		
		
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim strSQL As String
		Dim cnUpdate As SqlClient.SqlConnection
		Dim drUpdate As DataRow
		cnUpdate = New SqlClient.SqlConnection
		cnUpdate.ConnectionString = mstrConnection
		cnUpdate.Open
		
		Try
			
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_FIXED" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO"
			
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnUpdate)
			' Nothing becomes "" so both parameters have a value.
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			Dim daUpdate As New SqlClient.SqlDataAdapter
			Dim dsUpdate As New DataSet("dsInsert")
			
			daUpdate.SelectCommand = cmdToExecute
			daUpdate.Fill(dsUpdate, "Insert")
			
			Dim objBuilder As New SqlClient.SqlCommandBuilder(daUpdate)
			Dim intRecordsAffected As Integer
			
			' Leaving this block, including through an early Return False, disposes the
			' connection.
			Using cnUpdate
				' Check for existing record
				If dsUpdate.Tables(0).Rows.Count = 0 Then
					
					
					' The new row is only in the DataTable until Update runs, so the checks below
					' can still return False with nothing stored.
					drUpdate = dsUpdate.Tables(0).NewRow
					dsUpdate.Tables(0).Rows.Add(drUpdate)
					
				Else
					
					drUpdate = dsUpdate.Tables(0).Rows(0)
					
				End If
				
				' Nothing and "" both fail here, because VB compares a Nothing string as empty.
				If mstrCompany <> "" Then
					drUpdate("COMPANY") = mstrCompany
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Return False
				End If
				
				If mstrDocumentNo <> "" Then
					drUpdate("DOCUMENT_NO") = mstrDocumentNo
				Else
					mstrErrorMessage = "The property for string field DocumentNo cannot be null."
					Return False
				End If
				
				
				
				intRecordsAffected = daUpdate.Update(dsUpdate, "Insert")
				
				If intRecordsAffected = 1 Then
					Save = True
				End If
			End Using
			
			
			daUpdate = Nothing
			dsUpdate = Nothing
			
		Catch excep As Exception
			mstrErrorMessage = excep.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		
		' Also closes the connection when an exception was thrown before the Using block was
		' reached.
		cnUpdate.Close
		
	End Function
	
	''' <summary>
	''' Returns True only when exactly one row matches the key, so it also serves as an existence
	''' test; the properties are then reloaded from that row.
	''' </summary>
	Public Function Retrieve() As Boolean
		
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim strSQL As String
		Dim cnLookup As SqlClient.SqlConnection
		
		
		
		cnLookup = New SqlClient.SqlConnection
		cnLookup.ConnectionString = mstrConnection
		cnLookup.Open
		
		Try
			
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_FIXED" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO"
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnLookup)
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			
			Dim daLookup As New SqlClient.SqlDataAdapter
			Dim dsLookup As New DataSet("dsLookup")
			
			daLookup.SelectCommand = cmdToExecute
			daLookup.Fill(dsLookup, "Lookup")
			
			Dim drLookup As DataRow
			
			If dsLookup.Tables(0).Rows.Count = 1 Then
				
				drLookup = dsLookup.Tables(0).Rows(0)
				
				mstrCompany = drLookup("COMPANY")
				mstrDocumentNo = drLookup("DOCUMENT_NO")
				
				
				Retrieve = True
			End If
			
			daLookup = Nothing
			dsLookup = Nothing
			
		Catch excep As Exception
			mstrErrorMessage = excep.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		
		cnLookup.Close
	End Function
	
	''' <summary>
	''' Returns the number of rows removed, and 0 when none matched or when an error was caught and
	''' put in ErrorMessage.
	''' </summary>
	Public Function Delete() As Integer
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim strSQL As String
		Dim cnDelete As SqlClient.SqlConnection
		Dim intRecordsAffected As Integer
		
		cnDelete = New SqlClient.SqlConnection
		cnDelete.ConnectionString = mstrConnection
		cnDelete.Open
		
		Try
			
			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_FIXED" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO"
			
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnDelete)
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			intRecordsAffected = cmdToExecute.ExecuteNonQuery
			
			Delete = intRecordsAffected
			
		Catch excep As Exception
			mstrErrorMessage = excep.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		
		' Reached after success and after a caught error, so the connection is closed in both
		' cases.
		cnDelete.Close
		
	End Function
	
	
End Class
