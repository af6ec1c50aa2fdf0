' Reads, writes and deletes rows of PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES, each holding one attribute
' entry for one replica of a document item, keyed by company, document number, item, replica
' sequence and attribute code. Callers set ConnectString and the key properties first. Save,
' Retrieve, Delete and DeleteAllForItem each open their own connection and use those fields as the
' WHERE key, while Save and Retrieve also move EntryCode between the object and the row. Caught
' failures go to ErrorMessage (and to the console when Testing is set), and the method returns
' False or 0; a failed Open is not caught. CopyAttributes is shared and works from a
' clsDatabaseLogon instead of instance state.
Option Strict Off
Option Explicit On

Public Class clsDocumentItemAttribute
	
	''' <summary>
	''' Every data method opens its own SqlConnection with this string, so it must be set before any
	''' call.
	''' </summary>
	Private mstrConnection As String
	Private mintMaintainerID As Integer
	''' <summary>
	''' When True, caught exception messages are also written to the console.
	''' </summary>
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
	'Document Item
	Private mstrItemId As String
	Public Property ItemId() As String
		Get 
			Return mstrItemId
		End Get
		Set
			
			mstrItemId = value
			
		End Set
	End Property
	''' <summary>
	''' Part of the key in every query, concatenated into the SQL text as an integer, so a value
	''' never set is 0 and matches rows with sequence 0.
	''' </summary>
	Private mintReplicaItemSeq As Integer
	Public Property ReplicaItemSeq() As Integer
		Get 
			Return mintReplicaItemSeq
		End Get
		Set
			
			mintReplicaItemSeq = value
			
		End Set
	End Property
	'Document Item Attribute
	Private mstrAttributeCode As String
	Public Property AttributeCode() As String
		Get 
			Return mstrAttributeCode
		End Get
		Set
			
			mstrAttributeCode = value
			
		End Set
	End Property
	Private mstrEntryCode As String
	Public Property EntryCode() As String
		Get 
			Return mstrEntryCode
		End Get
		Set
			
			mstrEntryCode = value
			
		End Set
	End Property
	''' <summary>
	''' Only Retrieve sets this: the DESCRIPTION found for the attribute and entry code pair, or
	''' empty when the entry code is NULL or has no match.
	''' </summary>
	Private mstrEntryCodeDescription As String
	Public ReadOnly Property EntryCodeDescription() As String
		Get 
			Return mstrEntryCodeDescription
		End Get
	End Property
	
	
	''' <summary>
	''' Inserts or updates the row for the five-part key. It loads the matching row, adds a new one
	''' if none came back, copies the properties in, and lets a SqlCommandBuilder generate the
	''' INSERT or UPDATE that the adapter runs. Returns True only when exactly one row is written.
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
			strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
			strSQL = strSQL & " AND ITEM_ID = @ITEM_ID" & vbNewLine
			strSQL = strSQL & " AND REPLICA_ITEM_SEQ = " & mintReplicaItemSeq & vbNewLine
			strSQL = strSQL & " AND ATTRIBUTE_CODE = @ATTRIBUTE_CODE" & vbNewLine
			
			
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnUpdate)
			' Nothing properties become empty strings so every parameter has a value; such an
			' empty key matches no row, and the checks below reject it before anything is written.
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdToExecute.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
			cmdToExecute.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
			Dim daUpdate As New SqlClient.SqlDataAdapter
			Dim dsUpdate As New DataSet("dsInsert")
			
			daUpdate.SelectCommand = cmdToExecute
			daUpdate.Fill(dsUpdate, "Insert")
			
			' The builder must exist before Update so the adapter can derive its INSERT and UPDATE
			' commands from the SELECT above.
			Dim objBuilder As New SqlClient.SqlCommandBuilder(daUpdate)
			Dim intRecordsAffected As Integer
			
			' Leaving this block, including through the early Return False paths, disposes the
			' connection.
			Using cnUpdate
				' Check for existing record
				If dsUpdate.Tables(0).Rows.Count = 0 Then
					
					
					' The new row is only in the DataTable until Update runs, so a validation
					' failure below writes nothing to the database.
					drUpdate = dsUpdate.Tables(0).NewRow
					dsUpdate.Tables(0).Rows.Add(drUpdate)
					
				Else
					drUpdate = dsUpdate.Tables(0).Rows(0)
					
					
					
				End If
				
				' A Nothing string compares equal to "" in VB, so both fail this check; for
				' example Company = Nothing sets ErrorMessage and returns False.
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
				
				If mstrItemId <> "" Then
					drUpdate("ITEM_ID") = mstrItemId
				Else
					mstrErrorMessage = "The property for string field ItemId cannot be null."
					Return False
				End If
				
				' No check here: the integer always has a value, 0 when never set.
				drUpdate("REPLICA_ITEM_SEQ") = mintReplicaItemSeq
				
				If mstrAttributeCode <> "" Then
					drUpdate("ATTRIBUTE_CODE") = mstrAttributeCode
				Else
					mstrErrorMessage = "The property for string field AttributeCode cannot be null."
					Return False
				End If
				
				' The entry code is optional: Nothing or "" is stored as NULL, which Retrieve
				' turns back into "".
				If mstrEntryCode <> "" Then
					drUpdate("ENTRY_CODE") = mstrEntryCode
				Else
					drUpdate("ENTRY_CODE") = DBNull.Value
				End If
				
				
				
				' Runs one INSERT for the added row or one UPDATE for the loaded row.
				intRecordsAffected = daUpdate.Update(dsUpdate, "Insert")
				
				' Any other count leaves the result at its default False without setting
				' ErrorMessage.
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
	''' Loads the row for the five-part key into the properties and returns True only when exactly
	''' one row matches. With none or several, the properties keep their values and the result is
	''' False.
	''' </summary>
	Public Function Retrieve() As Boolean
		
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim strSQL As String
		Dim cnLookup As SqlClient.SqlConnection
		
		
		
		cnLookup = New SqlClient.SqlConnection
		cnLookup.ConnectionString = mstrConnection
		cnLookup.Open
		
		Try
			
			strSQL = "SELECT A.*," & vbNewLine
			' The correlated subquery yields the entry's description, or NULL when
			' ATTRIBUTE_ENTRIES has no row for that attribute and entry code.
			strSQL = strSQL & " (SELECT DESCRIPTION FROM DSDBA.ATTRIBUTE_ENTRIES" & vbNewLine
			strSQL = strSQL & " WHERE ATTRIBUTE_CODE = A.ATTRIBUTE_CODE" & vbNewLine
			strSQL = strSQL & " AND ENTRY_CODE = A.ENTRY_CODE) AS ENTRY_CODE_DESCRIPTION" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES A" & vbNewLine
			strSQL = strSQL & " WHERE A.COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND A.DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
			strSQL = strSQL & " AND A.ITEM_ID = @ITEM_ID" & vbNewLine
			strSQL = strSQL & " AND A.REPLICA_ITEM_SEQ = " & mintReplicaItemSeq & vbNewLine
			strSQL = strSQL & " AND A.ATTRIBUTE_CODE = @ATTRIBUTE_CODE" & vbNewLine
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnLookup)
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdToExecute.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
			cmdToExecute.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
			
			Dim daLookup As New SqlClient.SqlDataAdapter
			Dim dsLookup As New DataSet("dsLookup")
			
			daLookup.SelectCommand = cmdToExecute
			daLookup.Fill(dsLookup, "Lookup")
			
			Dim drLookup As DataRow
			
			If dsLookup.Tables(0).Rows.Count = 1 Then
				
				drLookup = dsLookup.Tables(0).Rows(0)
				
				mstrCompany = drLookup("COMPANY")
				mstrDocumentNo = drLookup("DOCUMENT_NO")
				mstrItemId = drLookup("ITEM_ID")
				mintReplicaItemSeq = drLookup("REPLICA_ITEM_SEQ")
				mstrAttributeCode = drLookup("ATTRIBUTE_CODE")
				
				' A NULL entry code clears both code and description; otherwise a NULL description
				' becomes "" through DBNull's ToString.
				If drLookup.IsNull("ENTRY_CODE") = False Then
					mstrEntryCode = drLookup("ENTRY_CODE")
					mstrEntryCodeDescription = drLookup("ENTRY_CODE_DESCRIPTION").ToString()
				Else
					mstrEntryCode = ""
					mstrEntryCodeDescription = ""
				End If
				
				
				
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
	''' Deletes the row for the five-part key and returns the number of rows removed: 1 when it
	''' existed, and 0 when it did not or when an error was caught and put in ErrorMessage.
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
			strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
			strSQL = strSQL & " AND ITEM_ID = @ITEM_ID" & vbNewLine
			strSQL = strSQL & " AND REPLICA_ITEM_SEQ = " & mintReplicaItemSeq & vbNewLine
			strSQL = strSQL & " AND ATTRIBUTE_CODE = @ATTRIBUTE_CODE" & vbNewLine

			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnDelete)
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdToExecute.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
			cmdToExecute.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
			intRecordsAffected = cmdToExecute.ExecuteNonQuery
			
			Delete = intRecordsAffected
			
		Catch excep As Exception
			mstrErrorMessage = excep.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		
		cnDelete.Close
		
	End Function
	
	''' <summary>
	''' Deletes every attribute row of one item replica, matching on company, document, item and
	''' replica sequence but not attribute code. Returns True once the statement runs, even when it
	''' removed nothing, and False only after a caught error.
	''' </summary>
	Public Function DeleteAllForItem() As Boolean
		
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim strSQL As String
		Dim cnDelete As SqlClient.SqlConnection
		Dim intRecordsAffected As Integer
		
		cnDelete = New SqlClient.SqlConnection
		cnDelete.ConnectionString = mstrConnection
		cnDelete.Open
		
		Try
			
			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
			strSQL = strSQL & " AND ITEM_ID = @ITEM_ID" & vbNewLine
			strSQL = strSQL & " AND REPLICA_ITEM_SEQ = " & mintReplicaItemSeq & vbNewLine
			
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnDelete)
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdToExecute.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
			intRecordsAffected = cmdToExecute.ExecuteNonQuery
			
			DeleteAllForItem = True
			
		Catch excep As Exception
			mstrErrorMessage = excep.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try
		
		cnDelete.Close
		
	End Function
	
	''' <summary>
	''' Copies every attribute row of strFromDocument for dl.CompanyCode to strToDocument. Item,
	''' replica sequence, attribute and entry codes are kept. Rows already under the target document
	''' are not removed first. Returns False when a read or insert fails.
	''' </summary>
	Public Shared Function CopyAttributes(ByVal dl As clsDatabaseLogon, ByVal strFromDocument As String, ByVal strToDocument As String) As Boolean
		'------------------------------------------------------------------------------------------------------------
		' Copy the Attributes from one Document to another
		'   ALERT: Currently Copies based upon using the Document Number as a Key,
		'      not a Sales Order!
		'------------------------------------------------------------------------------------------------------------
		Dim strSQL As String
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim cnUpdate As SqlClient.SqlConnection
		Dim drGet As DataRow
		
		' One connection, opened from the logon's connect string, serves the read and every
		' insert; a failed Open reaches the caller.
		cnUpdate = New SqlClient.SqlConnection
		cnUpdate.ConnectionString = dl.ConnectString
		cnUpdate.Open()
		
		Try
			
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
			strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbNewLine
			
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnUpdate)
			cmdToExecute.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
			cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(strFromDocument, ""))
			Dim daUpdate As New SqlClient.SqlDataAdapter
			Dim dsUpdate As New DataSet("dsLookup")
			
			daUpdate.SelectCommand = cmdToExecute
			' All source rows are read into memory before any insert, so the loop works on this
			' snapshot even when both document numbers are the same.
			daUpdate.Fill(dsUpdate, "Lookup")
			
			Dim i As Integer
			For i = 0 To dsUpdate.Tables(0).Rows.Count - 1
				
				drGet = dsUpdate.Tables(0).Rows(i)
				'Loop on all Rows and copy the Codes
				strSQL = "INSERT PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES" & vbNewLine
				strSQL = strSQL & " (COMPANY," & vbNewLine
				strSQL = strSQL & " DOCUMENT_NO," & vbNewLine
				strSQL = strSQL & " ITEM_ID," & vbNewLine
				strSQL = strSQL & " REPLICA_ITEM_SEQ," & vbNewLine
				strSQL = strSQL & " ATTRIBUTE_CODE," & vbNewLine
				strSQL = strSQL & " ENTRY_CODE)" & vbNewLine
				strSQL = strSQL & " VALUES (" & vbNewLine
				strSQL = strSQL & " @COMPANY," & vbNewLine
				strSQL = strSQL & " @DOCUMENT_NO," & vbNewLine
				strSQL = strSQL & " @ITEM_ID," & vbNewLine
				' The replica sequence is copied from the source row into the SQL text; item and
				' attribute codes go through parameters as strings.
				strSQL = strSQL & " " & drGet("REPLICA_ITEM_SEQ") & "," & vbNewLine
				strSQL = strSQL & " @ATTRIBUTE_CODE," & vbNewLine
				strSQL = strSQL & " @ENTRY_CODE)" & vbNewLine
				
				cmdToExecute = New SqlClient.SqlCommand(strSQL, cnUpdate)
				cmdToExecute.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
				cmdToExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(strToDocument, ""))
				cmdToExecute.Parameters.AddWithValue("@ITEM_ID", drGet("ITEM_ID").ToString())
				cmdToExecute.Parameters.AddWithValue("@ATTRIBUTE_CODE", drGet("ATTRIBUTE_CODE").ToString())
				' The ENTRY_CODE value is passed as read, so a NULL in the source
				' arrives as NULL in the target.
				cmdToExecute.Parameters.AddWithValue("@ENTRY_CODE", drGet("ENTRY_CODE"))
				' No transaction is opened here, so when one insert fails, the rows inserted
				' before it stay in the target document.
				cmdToExecute.ExecuteNonQuery()
				
			Next i
			
			daUpdate = Nothing
			dsUpdate = Nothing
			
			CopyAttributes = True
			
		Catch excep As Exception
			
			' Errors are shown only in TestMode. The copy then returns False.
			If dl.TestMode = True Then
				MessageBox.Show(excep.Message)
			End If
		End Try
		
		' Reached after success and after a caught error, so the connection is closed in both
		' cases.
		cnUpdate.Close()
		
	End Function
	
End Class
