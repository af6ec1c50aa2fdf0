' Reads, writes and deletes component allocation rows for a document. Each row is identified by
' item, company, document number, parent item and parent item sequence. The Authorised flag picks
' the table every method works on: works_order_allocs when True, provisional_allocs when False. It
' must therefore hold the same value across a Save and a later Retrieve or DeleteForDocument on
' the same row. The caller sets ConnectString and the key properties before each call. Each method
' opens its own connection, reports failure through ErrorMessage and returns False rather than
' throwing.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Public Class clsWorksOrderAllocation
	
	''' <summary>
	''' Read by every method; it must be set through ConnectString before any call.
	''' </summary>
	Private mstrConnection As String
	''' <summary>
	''' No method clears it, so a message from an earlier call stays until replaced.
	''' </summary>
	Private mstrErrorMessage As String
	''' <summary>
	''' Not a column: it only chooses the table, and Retrieve never changes it.
	''' </summary>
	Private mblnAuthorised As Boolean
	Private mstrItemId As String
	Private mstrCompany As String
	Private mstrDescription As String
	Private mstrDocumentNo As String
	Private mstrParentItemId As String
	''' <summary>
	''' Part of the key, concatenated into the SQL as digits; with 3 the clause reads AND
	''' PARENT_ITEM_SEQ = 3.
	''' </summary>
	Private mintParentItemSeq As Integer
	Private mdblQuantity As Double
	Private mstrUomCode As String
	Private mdblQtyPerUnit As Double
	
	
	
	Public Sub New()
		
		MyBase.New()
		
	End Sub
	
	''' <summary>
	''' Finds the row for the five key values, or adds one when none matches, then copies every
	''' field into it and writes it back through the adapter. Returns True only when Update reports
	''' exactly one affected row, and False when a check fails or an exception is caught.
	''' </summary>
	Public Function Save() As Boolean
		'**Description:  Writes out the fields to the Works Order or Provisional table.
		'**Returns:  True on success.
		Dim lstrSelect As String
		Dim llngReturn As Integer
		Dim myConnectionString As String
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim myDataAdapter As SqlDataAdapter
		Dim myDataSet As DataSet
		Dim myCommandBuilder As SqlCommandBuilder
		Dim myDataRow As DataRow
		
		Try
		
        myConnection = New SqlConnection
        myConnection.ConnectionString = mstrConnection
		myConnection.Open()
		
		'Build the select string
		lstrSelect = "SELECT *" & vbNewLine
        ' Retrieve and DeleteForDocument repeat this same choice, so a row saved with Authorised
        ' True is not found by calls made with it False.
        If mblnAuthorised = True Then
            lstrSelect = lstrSelect & " FROM DSDBA.works_order_allocs" & vbNewLine
        Else
            lstrSelect = lstrSelect & " FROM DSDBA.provisional_allocs" & vbNewLine
        End If
		lstrSelect = lstrSelect & " WHERE ITEM_ID = @ItemId" & vbNewLine
		lstrSelect = lstrSelect & " AND COMPANY = @Company" & vbNewLine
		lstrSelect = lstrSelect & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
		lstrSelect = lstrSelect & " AND PARENT_ITEM_ID = @ParentItemId" & vbNewLine
		lstrSelect = lstrSelect & " AND PARENT_ITEM_SEQ = " & mintParentItemSeq
		
		myCommand = New SqlCommand(lstrSelect, myConnection)
		' The If operator substitutes an empty string for Nothing so each parameter is sent with a
		' value.
		myCommand.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
		myCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
		myCommand.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
		myCommand.Parameters.AddWithValue("@ParentItemId", If(mstrParentItemId, ""))
		myDataAdapter = New SqlDataAdapter
		myDataSet = New DataSet("dsInsert")
		
		'Fill the dataset.
		myDataAdapter.SelectCommand = myCommand
		myDataAdapter.Fill(myDataSet, "Insert")
		
		' Derives INSERT and UPDATE commands from the SELECT text; it must exist before Update
		' runs.
		myCommandBuilder = New SqlCommandBuilder(myDataAdapter)
		
		Using myConnection
			
			' For an existing row, the key columns below are rewritten with the values they were
			' found by, so only the other fields change.
			If myDataSet.Tables(0).Rows.Count = 0 Then
				
				'Create a record
				myDataRow = myDataSet.Tables(0).NewRow
				myDataSet.Tables(0).Rows.Add(myDataRow)
				
			Else
				
				'Use an existing record
				myDataRow = myDataSet.Tables(0).Rows(0)
				
			End If
			
			'Set the key.
			If mstrItemId <> "" Then
				myDataRow("item_id") = mstrItemId
			Else
				' Checks run in the order ItemId, Company, Description, DocumentNo, ParentItemId,
				' UomCode and stop at the first empty one; a Nothing string compares equal to ""
				' and fails too. Exit Function returns False and nothing is written.
				mstrErrorMessage = "The property for string field " & "ItemId" & " cannot be null."
				Exit Function
			End If
			
			'Set the key.
			If mstrCompany <> "" Then
				myDataRow("company") = mstrCompany
			Else
				mstrErrorMessage = "The property for string field " & "Company" & " cannot be null."
				Exit Function
			End If
			
			'Update the Description field.
			If mstrDescription <> "" Then
				myDataRow("description") = mstrDescription
			Else
				mstrErrorMessage = "The property for string field " & "Description" & " cannot be null."
				Exit Function
			End If
			
			'Set the key.
			If mstrDocumentNo <> "" Then
				myDataRow("document_no") = mstrDocumentNo
			Else
				mstrErrorMessage = "The property for string field " & "DocumentNo" & " cannot be null."
				Exit Function
			End If
			
			'Set the key.
			If mstrParentItemId <> "" Then
				myDataRow("parent_item_id") = mstrParentItemId
			Else
				mstrErrorMessage = "The property for string field " & "ParentItemId" & " cannot be null."
				Exit Function
			End If
			
			'Update the ParentItemSeq field.
			myDataRow("parent_item_seq") = mintParentItemSeq
			
			'Update the Quantity field.
			myDataRow("quantity") = mdblQuantity
			
			'Update the UomCode field.
			If mstrUomCode <> "" Then
				myDataRow("uom_code") = mstrUomCode
			Else
				mstrErrorMessage = "The property for string field " & "UomCode" & " cannot be null."
				Exit Function
			End If
			
			'Update the QtyPerUnit field.
			myDataRow("qty_per_unit") = mdblQtyPerUnit
			
			'Call update on the dataadapter to perform the insert transaction.
			llngReturn = myDataAdapter.Update(myDataSet, "Insert")
			' Only an affected-row count of exactly 1 sets True. ParentItemSeq, Quantity and
			' QtyPerUnit were written above without checks, so unset values are saved as 0.
			If llngReturn = 1 Then Save = True
			
		End Using
		'Release object references.
		
        myDataAdapter = Nothing
        myDataSet = Nothing
		
		'Close the connection.
		myConnection.Close()
		
		Catch ex As Exception
		mstrErrorMessage = ex.Message
		Finally
		' Finally disposes the connection on every path, including the Exit Function returns
		' inside the Using block.
		If myConnection IsNot Nothing Then myConnection.Dispose()
		End Try
		
    End Function

    ''' <summary>
    ''' Loads all fields for the five key values from the table Authorised selects and returns True
    ''' only when exactly one row matches. Zero rows return False with the fields unchanged.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Dim lstrSelect As String
        Dim myConnectionString As String
        Dim myConnection As SqlConnection
        Dim myCommand As SqlCommand
        Dim myDataAdapter As SqlDataAdapter
        Dim myDataSet As DataSet
        Dim myDataRow As DataRow


        Try

            myConnection = New SqlConnection
            With myConnection

                .ConnectionString = mstrConnection
                .Open()

                'Build the select string
                lstrSelect = "SELECT *" & vbNewLine
                If mblnAuthorised = True Then
                    lstrSelect = lstrSelect & " FROM DSDBA.works_order_allocs" & vbNewLine
                Else
                    lstrSelect = lstrSelect & " FROM DSDBA.provisional_allocs" & vbNewLine
                End If
                lstrSelect = lstrSelect & " WHERE ITEM_ID = @ItemId" & vbNewLine
                lstrSelect = lstrSelect & " AND COMPANY = @Company" & vbNewLine
                lstrSelect = lstrSelect & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
                lstrSelect = lstrSelect & " AND PARENT_ITEM_ID = @ParentItemId" & vbNewLine
                lstrSelect = lstrSelect & " AND PARENT_ITEM_SEQ = " & mintParentItemSeq

                myCommand = New SqlCommand(lstrSelect, myConnection)
                myCommand.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
                myCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                myCommand.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
                myCommand.Parameters.AddWithValue("@ParentItemId", If(mstrParentItemId, ""))
                myDataAdapter = New SqlDataAdapter
                myDataSet = New DataSet("dsLookup")

                'Fill the dataset.
                myDataAdapter.SelectCommand = myCommand
                myDataAdapter.Fill(myDataSet, "Lookup")

                'Setup the data row and return the row field values
                If myDataSet.Tables(0).Rows.Count = 1 Then

                    myDataRow = myDataSet.Tables(0).Rows(0)

                    'Populate the properties with the row values
                    mstrItemId = myDataRow("item_id")
                    ' Each column is converted implicitly to its field's type. A DBNull in any
                    ' column throws, and the Catch records the message and returns False. Fields
                    ' assigned before that column keep their new values.
                    mstrCompany = myDataRow("company")
                    mstrDescription = myDataRow("description")
                    mstrDocumentNo = myDataRow("document_no")
                    mstrParentItemId = myDataRow("parent_item_id")
                    mintParentItemSeq = myDataRow("parent_item_seq")
                    mdblQuantity = myDataRow("quantity")
                    mstrUomCode = myDataRow("uom_code")
                    mdblQtyPerUnit = myDataRow("qty_per_unit")
                    Retrieve = True

                End If

                'Release object references.
                myDataAdapter = Nothing
                myDataSet = Nothing

                .Close()

            End With

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try

    End Function
	
	''' <summary>
	''' Deletes every allocation for Company and DocumentNo in the selected table, across all items
	''' and parents. Returns True once the command runs, even if no row matched.
	''' </summary>
	Public Function DeleteForDocument() As Boolean
		Dim lstrSelect As String
		Dim myConnectionString As String
        Dim myConnection As SqlConnection
		Dim myCommand As SqlCommand
		
		Try
		
		myConnection = New SqlConnection
		With myConnection
			.ConnectionString = mstrConnection
			.Open()
			
			'Build the delete string
			lstrSelect = "DELETE" & vbNewLine
			If mblnAuthorised = True Then
				lstrSelect = lstrSelect & " FROM DSDBA.works_order_allocs" & vbNewLine
			Else
				lstrSelect = lstrSelect & " FROM DSDBA.provisional_allocs" & vbNewLine
			End If
			lstrSelect = lstrSelect & " WHERE COMPANY = @Company" & vbNewLine
			lstrSelect = lstrSelect & " AND DOCUMENT_NO = @DocumentNo" & vbNewLine
			
			myCommand = New SqlCommand(lstrSelect, myConnection)
			myCommand.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
			myCommand.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
			' The affected-row count is discarded; only an exception turns the result False.
			myCommand.ExecuteNonQuery()
			DeleteForDocument = True
			
			.Close()
			
		End With
		
		Catch ex As Exception
		mstrErrorMessage = ex.Message
		Finally
		If myConnection IsNot Nothing Then myConnection.Dispose()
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
	
	''' <summary>
	''' Chooses between the two allocation tables for all three database methods.
	''' </summary>
	Public Property Authorised() As Boolean
		Get
			Authorised = mblnAuthorised
		End Get
		Set(ByVal Value As Boolean)
			mblnAuthorised = Value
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
	
	Public Property Company() As String
		Get
			Company = mstrCompany
		End Get
		Set(ByVal Value As String)
			mstrCompany = Value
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
	Public Property DocumentNo() As String
		Get
			DocumentNo = mstrDocumentNo
		End Get
		Set(ByVal Value As String)
			mstrDocumentNo = Value
		End Set
	End Property
	
	Public Property ParentItemId() As String
		Get
			ParentItemId = mstrParentItemId
		End Get
		Set(ByVal Value As String)
			mstrParentItemId = Value
		End Set
	End Property
	
	''' <summary>
	''' Compared by value in the SQL text, so the default 0 selects rows whose sequence is 0.
	''' </summary>
	Public Property ParentItemSeq() As Integer
		Get
			ParentItemSeq = mintParentItemSeq
		End Get
		Set(ByVal Value As Integer)
			mintParentItemSeq = Value
		End Set
	End Property
	
	Public Property Quantity() As Double
		Get
			Quantity = mdblQuantity
		End Get
		Set(ByVal Value As Double)
			mdblQuantity = Value
		End Set
	End Property
	
	Public Property UomCode() As String
		Get
			UomCode = mstrUomCode
		End Get
		Set(ByVal Value As String)
			mstrUomCode = Value
		End Set
	End Property
	
	Public Property QtyPerUnit() As Double
		Get
			QtyPerUnit = mdblQtyPerUnit
		End Get
		Set(ByVal Value As Double)
			mdblQtyPerUnit = Value
		End Set
	End Property
End Class
