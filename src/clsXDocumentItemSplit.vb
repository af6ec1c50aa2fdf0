''' <summary>
''' Reads and writes one row of DSDBA.SPLIT_DOC_ITEMS, identified by document number, item id,
''' replica item sequence and split sequence order. Callers set ConnectString and those four key
''' properties before calling Save or Retrieve. Each method opens its own connection inside a Using
''' block and runs the same keyed SELECT: Save edits the fetched row or adds a new one, while
''' Retrieve copies the row into the properties. Failures are caught, and only their message is kept
''' in ErrorMessage.
''' </summary>
Public Class clsXDocumentItemSplit
	Private mstrConnection As String
	Private mstrErrorMessage As String
	Private mstrDocumentNo As String
	Private mstrItemId As String
	Private mintReplicaItemSeq As Integer
	Private mintSplitSeqOrder As Integer
	Private mstrCompany As String
	Private mstrStockSublocation As String
	Private mdblQuantity As Double
	Private mstrBatchNo As String

	''' <summary>
	''' Inserts the row when the key finds nothing; otherwise it updates only company, stock
	''' sublocation, quantity and batch number. Returns True only when the adapter reports one
	''' affected row.
	''' </summary>
	Public Function Save() As Boolean
		Save = False
	'Saves the current instance of the class to the database.
		Try
	'Declare local variables.
			Dim sSql As String
			
	'Open connection to the database.
			Dim oConnect As New SqlClient.SqlConnection
			oConnect.ConnectionString = mstrConnection
			Using oConnect
			oConnect.Open()

	'Build the SQL.
			sSql = "SELECT DOCUMENT_NO," & vbNewLine
			sSql = sSql & " ITEM_ID," & vbNewLine
			sSql = sSql & " REPLICA_ITEM_SEQ," & vbNewLine
			sSql = sSql & " SPLIT_SEQ_ORDER," & vbNewLine
			sSql = sSql & " COMPANY," & vbNewLine
			sSql = sSql & " STOCK_SUBLOCATION," & vbNewLine
			sSql = sSql & " QUANTITY," & vbNewLine
			sSql = sSql & " BATCH_NO" & vbNewLine
			sSql = sSql & " FROM DSDBA.SPLIT_DOC_ITEMS" & vbNewLine
			sSql = sSql & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
			sSql = sSql & " AND ITEM_ID = @ItemId" & vbNewLine
			' The two integer keys are written into the SQL text, for example ReplicaItemSeq 2 and
			' SplitSeqOrder 3 give "AND REPLICA_ITEM_SEQ = 2" and "AND SPLIT_SEQ_ORDER = 3". The
			' last line ends without a newline.
			sSql = sSql & " AND REPLICA_ITEM_SEQ = " & CStr(mintReplicaItemSeq) & vbNewLine
			sSql = sSql & " AND SPLIT_SEQ_ORDER = " & CStr(mintSplitSeqOrder)

	'Execute the SQL.
			Dim oCommand As New SqlClient.SqlCommand(sSql, oConnect)
			' Nothing becomes an empty string, so both parameters always carry a value.
			oCommand.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
			oCommand.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
			Dim oDataAdapter As New SqlClient.SqlDataAdapter
			Dim oDataSet As New DataSet("dsInsert")
			oDataAdapter.SelectCommand = oCommand
			oDataAdapter.Fill(oDataSet, "Insert")

	'Use a SqlCommandBuilder to dynamically build the UPDATE, INSERT and DELETE commands for the SQL in the SqlDataAdapter.
			Dim oCommandBuilder As New SqlClient.SqlCommandBuilder(oDataAdapter)

	'Add/modify a row in the DataTable as appropriate.
			Dim oDataRow As DataRow
				' Key columns are filled only for a new row, so a Save against an existing row
				' never changes its key.
				If oDataSet.Tables(0).Rows.Count = 0 Then
					oDataRow = oDataSet.Tables(0).NewRow
					oDataSet.Tables(0).Rows.Add(oDataRow)
			
					
					If mstrDocumentNo <> "" Then
						oDataRow("document_no") = mstrDocumentNo
					Else
						mstrErrorMessage = "The property for string field DocumentNo cannot be null."
						Exit Function
					End If
			
					If mstrItemId <> "" Then
						oDataRow("item_id") = mstrItemId
					Else
						mstrErrorMessage = "The property for string field ItemId cannot be null."
						Exit Function
					End If
			
					' No check is made here, so zero is an accepted replica sequence.
					oDataRow("replica_item_seq") = mintReplicaItemSeq
			
					' A zero split order is rejected only when inserting, and Save then returns
					' False before any write.
					If mintSplitSeqOrder <> 0 Then
						oDataRow("split_seq_order") = mintSplitSeqOrder
					Else
						mstrErrorMessage = "The property for integer field SplitSeqOrder cannot be zero."
						Exit Function
					End If
			
				Else
					oDataRow = oDataSet.Tables(0).Rows(0)
				End If
		
				
				' Company is required for both new and existing rows. Because Nothing compares
				' equal to "", an unset Company also fails.
				If mstrCompany <> "" Then
					oDataRow("company") = mstrCompany
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Exit Function
				End If
		
				If mstrStockSublocation <> "" Then
					oDataRow("stock_sublocation") = mstrStockSublocation
				Else
					oDataRow("stock_sublocation") = System.DBNull.Value
				End If
		
				' Quantity is always written, including zero, because a Double has no empty state
				' here.
				oDataRow("quantity") = mdblQuantity
		
				If mstrBatchNo <> "" Then
					oDataRow("batch_no") = mstrBatchNo
				Else
					oDataRow("batch_no") = System.DBNull.Value
				End If
		
				
				' Update sends an INSERT or UPDATE built by the SqlCommandBuilder from the SELECT
				' above. Leaving the Using block, including through any Exit Function, disposes
				' the connection.
				Dim iRowsAffected As Integer = oDataAdapter.Update(oDataSet, "Insert")
				If iRowsAffected = 1 Then
					Save = True
				End If

			oDataAdapter = Nothing
	' DataSet
			oDataSet = Nothing
	'Close the database connection.
			oConnect.Close()
			End Using
		Catch ex As Exception
			' Save stays False, and the exception message becomes ErrorMessage.
			mstrErrorMessage = ex.Message
		End Try
		
	End Function
	
	''' <summary>
	''' Copies the matching row into the properties and returns True only when exactly one row
	''' matches.
	''' </summary>
	Public Function Retrieve() As Boolean
		Retrieve = False
	'Fills the propeties of the class with data from the database.
		Try
	'Declare local variables.
			Dim sSql As String
			
	'Open connection to the database.
			Dim oConnect As New SqlClient.SqlConnection
			oConnect.ConnectionString = mstrConnection
			Using oConnect
			oConnect.Open()
			
	'Build the SQL.
			sSql = "SELECT DOCUMENT_NO," & vbNewLine
			sSql = sSql & " ITEM_ID," & vbNewLine
			sSql = sSql & " REPLICA_ITEM_SEQ," & vbNewLine
			sSql = sSql & " SPLIT_SEQ_ORDER," & vbNewLine
			sSql = sSql & " COMPANY," & vbNewLine
			sSql = sSql & " STOCK_SUBLOCATION," & vbNewLine
			sSql = sSql & " QUANTITY," & vbNewLine
			sSql = sSql & " BATCH_NO" & vbNewLine
			sSql = sSql & " FROM DSDBA.SPLIT_DOC_ITEMS" & vbNewLine
			sSql = sSql & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
			sSql = sSql & " AND ITEM_ID = @ItemId" & vbNewLine
			sSql = sSql & " AND REPLICA_ITEM_SEQ = " & CStr(mintReplicaItemSeq) & vbNewLine
			sSql = sSql & " AND SPLIT_SEQ_ORDER = " & CStr(mintSplitSeqOrder)

	'Execute the SQL.
			Dim oCommand As New SqlClient.SqlCommand(sSql, oConnect)
			oCommand.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
			oCommand.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
			Dim oDataAdapter As New SqlClient.SqlDataAdapter
			Dim oDataSet As New DataSet("dsLookup")
			oDataAdapter.SelectCommand = oCommand
			oDataAdapter.Fill(oDataSet, "Lookup")

	'Examine the Dataset you have filled.
	'If it contains a row, read it.
			If oDataSet.Tables(0).Rows.Count = 1 Then
				Dim oDataRow As DataRow
				oDataRow = oDataSet.Tables(0).Rows(0)
				
				mstrDocumentNo = CStr(oDataRow("document_no"))
				mstrItemId = CStr(oDataRow("item_id"))
				mintReplicaItemSeq = CInt(oDataRow("replica_item_seq"))
				mintSplitSeqOrder = CInt(oDataRow("split_seq_order"))
				mstrCompany = CStr(oDataRow("company"))
				' Unlike the key columns, a NULL in these three columns leaves the property's
				' earlier value in place rather than clearing it.
				If Not oDataRow.IsNull("stock_sublocation") Then mstrStockSublocation = CStr(oDataRow("stock_sublocation"))
				If Not oDataRow.IsNull("quantity") Then mdblQuantity = CDbl(oDataRow("quantity"))
				If Not oDataRow.IsNull("batch_no") Then mstrBatchNo = CStr(oDataRow("batch_no"))
				
				Retrieve = True
			End If

			oDataAdapter = Nothing
				' DataSet
			oDataSet = Nothing
			oConnect.Close()
			End Using
		Catch ex As Exception
			mstrErrorMessage = ex.Message
		End Try
		
	End Function
	
	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(ByVal Value As String)
			mstrConnection = Value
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
	
	Public Property DocumentNo() As String
		Get
			DocumentNo = mstrDocumentNo
		End Get
		Set(ByVal Value As String)
			mstrDocumentNo = Value
		End Set
	End Property
	
	Public Property ItemId() As String
		Get
			ItemId = mstrItemId
		End Get
		Set(ByVal Value As String)
			mstrItemId = Value
		End Set
	End Property
	
	''' <summary>
	''' Part of the row key, and inserted into the SQL text as a number.
	''' </summary>
	Public Property ReplicaItemSeq() As Integer
		Get
			ReplicaItemSeq = mintReplicaItemSeq
		End Get
		Set(ByVal Value As Integer)
			mintReplicaItemSeq = Value
		End Set
	End Property
	
	''' <summary>
	''' Part of the row key. It must be nonzero when Save inserts a new row.
	''' </summary>
	Public Property SplitSeqOrder() As Integer
		Get
			SplitSeqOrder = mintSplitSeqOrder
		End Get
		Set(ByVal Value As Integer)
			mintSplitSeqOrder = Value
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
	
	Public Property StockSublocation() As String
		Get
			StockSublocation = mstrStockSublocation
		End Get
		Set(ByVal Value As String)
			mstrStockSublocation = Value
		End Set
	End Property
	
	''' <summary>
	''' Written on every Save. Retrieve leaves it unchanged when the column is NULL.
	''' </summary>
	Public Property Quantity() As Double
		Get
			Quantity = mdblQuantity
		End Get
		Set(ByVal Value As Double)
			mdblQuantity = Value
		End Set
	End Property
	
	Public Property BatchNo() As String
		Get
			BatchNo = mstrBatchNo
		End Get
		Set(ByVal Value As String)
			mstrBatchNo = Value
		End Set
	End Property
	
End Class
