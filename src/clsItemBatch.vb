' Loads, saves and deletes one row of DSDBA.ITEM_BATCHES, picked by the item id, company and batch
' number held in the properties. A caller sets ConnectString and those three keys, then calls
' Retrieve to copy the stored row into the fields, Save to write the fields back, or Delete to
' remove the row. Save selects the row first, then either fills a new row or edits the found one,
' and a command builder issues the INSERT or UPDATE. Errors come back as return values with the
' message in ErrorMessage, except that Delete lets a failure to open its connection reach the
' caller.
Option Explicit On

Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class clsItemBatch
	Private mstrConnection As String
	''' <summary>
	''' Holds the message of the last failure; no method clears it, so it can hold an older message
	''' and should be read only when a call reports failure.
	''' </summary>
	Private mstrErrorMessage As String
	Private mstrItemId As String
	Private mstrCompany As String
	Private mstrBatchNo As String
	Private mstrStatus As String
	Private mstrComments As String
	Private mstrSecondaryBatchNo As String

	Public Function Save() As Boolean

		Dim strSQL As String
		Dim cnInsert As SqlConnection = Nothing
		Dim cmInsert As SqlCommand
		Dim adInsert As SqlDataAdapter
		Dim dsInsert As DataSet
		Dim drRow As DataRow
		Dim cbUpdate As SqlCommandBuilder
		Dim intRecordsAffected As Integer

		' Stays False unless the adapter reports exactly one changed row, so every early exit
		' below returns False.
		Save = False

		Try
			cnInsert = New SqlConnection
			cnInsert.ConnectionString = mstrConnection
			cnInsert.Open()

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.ITEM_BATCHES" & vbNewLine
			strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
			strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
			strSQL = strSQL & " AND BATCH_NO = @BatchNo"

			cmInsert = New SqlCommand(strSQL, cnInsert)
			' If(..., "") sends an empty string in place of Nothing, so each parameter always has
			' a value; Retrieve and Delete build the same three parameters.
			cmInsert.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
			cmInsert.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
			cmInsert.Parameters.AddWithValue("@BatchNo", If(mstrBatchNo, ""))
			adInsert = New SqlDataAdapter
			dsInsert = New DataSet("dsInsert")

			adInsert.SelectCommand = cmInsert
			adInsert.Fill(dsInsert, "Insert")

			' The builder derives INSERT and UPDATE commands from the SELECT * above; Update then
			' runs INSERT for an added row and UPDATE for a modified one.
			cbUpdate = New SqlCommandBuilder(adInsert)
			Using cnInsert

				' No stored row: a new row is added and all three key fields are required, because
				' they are the columns the lookup matched on; an empty key returns False before
				' anything reaches the database.
				If dsInsert.Tables(0).Rows.Count = 0 Then
					drRow = dsInsert.Tables(0).NewRow
					dsInsert.Tables(0).Rows.Add(drRow)

					' VB string comparison treats Nothing as equal to "", so both an unset and an
					' empty property fail this test.
					If mstrItemId <> "" Then
						drRow.Item("item_id") = mstrItemId
					Else
						mstrErrorMessage = "The property for string field ItemId cannot be null."
						Exit Function
					End If

					If mstrCompany <> "" Then
						drRow.Item("company") = mstrCompany
					Else
						mstrErrorMessage = "The property for string field Company cannot be null."
						Exit Function
					End If

					If mstrBatchNo <> "" Then
						drRow.Item("batch_no") = mstrBatchNo
					Else
						mstrErrorMessage = "The property for string field BatchNo cannot be null."
						Exit Function
					End If

				Else
					' Existing row: the key columns keep their stored values and only status,
					' comments and secondary batch number are rewritten.
					drRow = dsInsert.Tables(0).Rows(0)
				End If

				' Status is required in both branches, so an existing row with Status left empty
				' returns False and is not updated.
				If mstrStatus <> "" Then
					drRow.Item("status") = mstrStatus
				Else
					mstrErrorMessage = "The property for string field Status cannot be null."
					Exit Function
				End If

				' An empty comment is written as NULL, which Retrieve reads back as "".
				If mstrComments <> "" Then
					drRow.Item("comments") = mstrComments
				Else
					drRow.Item("comments") = DBNull.Value
				End If

				' Any exception from setting this column is ignored, so the save still goes ahead
				' when the table has no secondary_batch_no column.
				Try
					If mstrSecondaryBatchNo <> "" Then
						drRow.Item("secondary_batch_no") = mstrSecondaryBatchNo
					Else
						drRow.Item("secondary_batch_no") = DBNull.Value
					End If
				Catch excError As Exception
					' Do nothing
				End Try

				intRecordsAffected = adInsert.Update(dsInsert, "Insert")

				' Update returns the number of rows changed; any count other than 1 leaves the
				' result False without setting ErrorMessage.
				If intRecordsAffected = 1 Then
					Save = True
				End If

			End Using

			adInsert = Nothing
			dsInsert = Nothing
			cnInsert.Close()

		Catch excError As Exception
			mstrErrorMessage = excError.Message
		Finally
			' Runs on every path, including the Exit Function returns inside the Using block.
			If cnInsert IsNot Nothing Then cnInsert.Dispose()
		End Try

	End Function

	Public Function Retrieve() As Boolean

		Dim strSQL As String
		Dim cnLookup As SqlConnection = Nothing
		Dim cmLookup As SqlCommand
		Dim adLookup As SqlDataAdapter
		Dim dsLookup As DataSet
		Dim drRow As DataRow

		Retrieve = False

		Try
			cnLookup = New SqlConnection
			cnLookup.ConnectionString = mstrConnection
			cnLookup.Open()

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.ITEM_BATCHES" & vbNewLine
			strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
			strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
			strSQL = strSQL & " AND BATCH_NO = @BatchNo"

			cmLookup = New SqlCommand(strSQL, cnLookup)
			cmLookup.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
			cmLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
			cmLookup.Parameters.AddWithValue("@BatchNo", If(mstrBatchNo, ""))
			adLookup = New SqlDataAdapter
			dsLookup = New DataSet("dsLookup")

			adLookup.SelectCommand = cmLookup
			adLookup.Fill(dsLookup, "Lookup")

			' Only a single match counts as found; zero rows return False and leave the fields as
			' they were.
			If dsLookup.Tables(0).Rows.Count = 1 Then

				drRow = dsLookup.Tables(0).Rows(0)

				mstrItemId = drRow.Item("item_id")
				mstrCompany = drRow.Item("company")
				mstrBatchNo = drRow.Item("batch_no")
				mstrStatus = drRow.Item("status")

				' A NULL comment or a NULL secondary batch number becomes "".
				If drRow.IsNull("comments") Then
					mstrComments = ""
				Else
					mstrComments = drRow.Item("comments")
				End If

				' If the column is missing, the exception is ignored and the field keeps the value
				' it held before this call.
				Try
					If drRow.IsNull("secondary_batch_no") = False Then
						mstrSecondaryBatchNo = drRow.Item("secondary_batch_no")
					Else
						mstrSecondaryBatchNo = ""
					End If
				Catch excError As Exception
					' Do Nothing, secondary_batch_no is an old field.
				End Try

				Retrieve = True

			End If

			adLookup = Nothing
			dsLookup = Nothing

		Catch excError As Exception
			mstrErrorMessage = excError.Message
		Finally
			If cnLookup IsNot Nothing Then cnLookup.Dispose()
		End Try

	End Function

	Public Function Delete() As Integer

		Dim strSQL As String
		Dim cnDelete As SqlConnection
		Dim cmDelete As SqlCommand

		' Returns the number of rows removed, or 0 when none matched or the command failed; the
		' connection is opened before the Try, so a failure to open it reaches the caller.
		Delete = 0

		cnDelete = New SqlConnection
		cnDelete.ConnectionString = mstrConnection
		cnDelete.Open()

		Try

			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.ITEM_BATCHES" & vbNewLine
			strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
			strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
			strSQL = strSQL & " AND BATCH_NO = @BatchNo"

			cmDelete = New SqlCommand(strSQL, cnDelete)
			cmDelete.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
			cmDelete.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
			cmDelete.Parameters.AddWithValue("@BatchNo", If(mstrBatchNo, ""))
			Delete = cmDelete.ExecuteNonQuery

		Catch excError As Exception
			mstrErrorMessage = excError.Message
		End Try

		cnDelete.Close()

	End Function

	''' <summary>
	''' Must be set before Save, Retrieve or Delete, each of which opens its own connection from it.
	''' </summary>
	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(ByVal vstrConnection As String)
			mstrConnection = vstrConnection
		End Set
	End Property

	Public Property ErrorMessage() As String
		Get
			ErrorMessage = mstrErrorMessage
		End Get
		Set(ByVal vstrErrorMessage As String)
			mstrErrorMessage = vstrErrorMessage
		End Set
	End Property

	''' <summary>
	''' ItemId, Company and BatchNo together pick the row for all three data methods.
	''' </summary>
	Public Property ItemId() As String
		Get
			ItemId = mstrItemId
		End Get
		Set(ByVal vstrItemId As String)
			mstrItemId = vstrItemId
		End Set
	End Property

	Public Property Company() As String
		Get
			Company = mstrCompany
		End Get
		Set(ByVal vstrCompany As String)
			mstrCompany = vstrCompany
		End Set
	End Property

	Public Property BatchNo() As String
		Get
			BatchNo = mstrBatchNo
		End Get
		Set(ByVal vstrBatchNo As String)
			mstrBatchNo = vstrBatchNo
		End Set
	End Property

	Public Property Status() As String
		Get
			Status = mstrStatus
		End Get
		Set(ByVal vstrStatus As String)
			mstrStatus = vstrStatus
		End Set
	End Property

	Public Property Comments() As String
		Get
			Comments = mstrComments
		End Get
		Set(ByVal vstrComments As String)
			mstrComments = vstrComments
		End Set
	End Property

	Public Property SecondaryBatchNo() As String
		Get
			SecondaryBatchNo = mstrSecondaryBatchNo
		End Get
		Set(ByVal vstrSecondaryBatchNo As String)
			mstrSecondaryBatchNo = vstrSecondaryBatchNo
		End Set
	End Property

End Class
