' Maps one row of PCSDBA.M_ITEM_TYPE_PRICING_RULES, keyed by ITEM_TYPE_PRICING_RULE_ID, onto the
' properties of an object. Callers set ConnectString, then set ItemTypePricingRuleId and call
' Retrieve to load the other fields, fill the fields and call Save to insert or update, or call
' Delete to remove the row. Each method opens its own connection from ConnectString and closes it
' before returning. Failures are not thrown: each method catches the exception, stores its message
' in ErrorMessage, echoes it to the console when Testing is true, and returns 0 or False.
Imports System.Data.SqlClient

Public Class clsItemTypePricingRule

	Private mstrConnection As String
	Private mblnTesting As Boolean
	''' <summary>
	''' Set by validation failures and caught exceptions in Save, Retrieve and Delete. No method
	''' clears it, so it can still hold an earlier call's message after a later call succeeds.
	''' </summary>
	Private mstrErrorMessage As String

	''' <summary>
	''' Mirror the table's columns one to one. Save writes them to the row and Retrieve reads them
	''' back.
	''' </summary>
	Private mintItemTypePricingRuleId As Integer
	Private mstrCompany As String
	Private mintPriceListId As Integer
	Private mstrItemType As String
	Private mstrAppliesTo As String
	Private mstrCodeFind As String
	Private mstrCodeReplace As String
	Private mdblUplift As Double

	''' <summary>
	''' Returns the row's id on success, and 0 when a required string is empty or an exception is
	''' caught. The row is looked up by ItemTypePricingRuleId. If none matches, a new row is
	''' inserted and the property is replaced by the database-assigned identity. That happens for id
	''' 0 on a fresh object, and also for an id whose row was deleted.
	''' </summary>
	Public Function Save() As Integer

		Dim intReturn As Integer = 0
		Dim strSQL As String
		Dim objConnection As New SqlConnection
		Dim intCount As Integer
		Dim blnNewRow As Boolean = False

		objConnection.ConnectionString = mstrConnection

		Try
			objConnection.Open()

			strSQL = ""
			strSQL = strSQL & "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_PRICING_RULES" & vbNewLine
			strSQL = strSQL & " WHERE ITEM_TYPE_PRICING_RULE_ID = " & Me.ItemTypePricingRuleId & vbNewLine

			Dim objCommand As New SqlClient.SqlCommand(strSQL, objConnection)
			Dim objAdapter As New SqlClient.SqlDataAdapter
			Dim objDataSet As New DataSet("dsInsert")

			objAdapter.SelectCommand = objCommand
			objAdapter.Fill(objDataSet, "Insert")

			Dim objRow As DataRow
			' The builder derives the INSERT and UPDATE commands that objAdapter.Update uses from
			' this single-table SELECT.
			Dim objBuilder As New SqlClient.SqlCommandBuilder(objAdapter)
			' objUpdate refers to the same connection object, so leaving this block disposes
			' objConnection.
			Using objUpdate As SqlConnection = objConnection

				If objDataSet.Tables(0).Rows.Count = 0 Then
					blnNewRow = True
					objRow = objDataSet.Tables(0).NewRow
					objDataSet.Tables(0).Rows.Add(objRow)
				Else
					objRow = objDataSet.Tables(0).Rows(0)
				End If

				' In VB a Nothing string compares equal to "", so each of these checks rejects
				' both Nothing and empty. The early Return comes before Update, so the row added
				' to the DataSet is never written and 0 is returned.
				If Me.Company <> "" Then
					objRow("COMPANY") = Me.Company
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Return intReturn
				End If
				objRow("PRICE_LIST_ID") = Me.PriceListId
				If Me.ItemType <> "" Then
					objRow("ITEM_TYPE") = Me.ItemType
				Else
					mstrErrorMessage = "The property for string field ItemType cannot be null."
					Return intReturn
				End If
				If Me.AppliesTo <> "" Then
					objRow("APPLIES_TO") = Me.AppliesTo
				Else
					mstrErrorMessage = "The property for string field AppliesTo cannot be null."
					Return intReturn
				End If
				If Me.CodeFind <> "" Then
					objRow("CODE_FIND") = Me.CodeFind
				Else
					mstrErrorMessage = "The property for string field CodeFind cannot be null."
					Return intReturn
				End If
				If Me.CodeReplace <> "" Then
					objRow("CODE_REPLACE") = Me.CodeReplace
				Else
					' An empty replacement is stored as NULL. Retrieve then sets CodeReplace
					' to Nothing.
					objRow("CODE_REPLACE") = DBNull.Value
				End If
				objRow("UPLIFT") = Me.Uplift

				' Sends an INSERT for the added row or an UPDATE for the changed existing row.
				' intCount is the number of rows reported as affected.
				intCount = objAdapter.Update(objDataSet, "Insert")
				' The identity is read back only for a new row, which is when no row had the current id.
				If intCount = 1 Then
					If blnNewRow = True Then
						Dim objCmd As New SqlCommand
						objCmd.Connection = objConnection
						' Runs on the same still-open connection as the insert, so it reads the
						' identity generated on that connection.
						objCmd.CommandText = "SELECT @@IDENTITY"
						Me.ItemTypePricingRuleId = Convert.ToInt32(objCmd.ExecuteScalar())
					End If
				End If
			End Using

			' For an update this is the unchanged id. For an insert it is the identity read above.
			intReturn = Me.ItemTypePricingRuleId
			objAdapter = Nothing
			objDataSet = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		objConnection.Close()

		Return intReturn

	End Function


	''' <summary>
	''' True only when exactly one row matches. A NULL CODE_REPLACE sets CodeReplace to Nothing.
	''' </summary>
	Public Function Retrieve() As Boolean

		Dim blnReturn As Boolean = False
		Dim strSQL As String
		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mstrConnection

		Try
			objConnection.Open()

			strSQL = ""
			strSQL = strSQL & "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_PRICING_RULES" & vbNewLine
			strSQL = strSQL & " WHERE ITEM_TYPE_PRICING_RULE_ID = " & Me.ItemTypePricingRuleId & vbNewLine

			Dim objCommand As New SqlClient.SqlCommand(strSQL, objConnection)
			Dim objAdapter As New SqlClient.SqlDataAdapter
			Dim objDataSet As New DataSet("dsLookup")

			objAdapter.SelectCommand = objCommand
			objAdapter.Fill(objDataSet, "Lookup")

			' Zero rows leaves every property as it was and returns False. A DBNull in any column
			' other than CODE_REPLACE makes CType throw. The exception is caught, but properties
			' assigned before the failing column keep their new values.
			If objDataSet.Tables(0).Rows.Count = 1 Then
				Dim objRow As DataRow = objDataSet.Tables(0).Rows(0)
				Me.ItemTypePricingRuleId = CType(objRow("ITEM_TYPE_PRICING_RULE_ID"), Integer)
				Me.Company = CType(objRow("COMPANY"), String)
				Me.PriceListId = CType(objRow("PRICE_LIST_ID"), Integer)
				Me.ItemType = CType(objRow("ITEM_TYPE"), String)
				Me.AppliesTo = CType(objRow("APPLIES_TO"), String)
				Me.CodeFind = CType(objRow("CODE_FIND"), String)
				If objRow.IsNull("CODE_REPLACE") = False Then
					Me.CodeReplace = CType(objRow("CODE_REPLACE"), String)
				Else
					Me.CodeReplace = Nothing
				End If
				Me.Uplift = CType(objRow("UPLIFT"), Double)
				blnReturn = True
			End If

			objAdapter = Nothing
			objDataSet = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		objConnection.Close()

		Return blnReturn

	End Function


	''' <summary>
	''' Returns the count from ExecuteNonQuery: 1 when the id exists, and 0 when none matches or an
	''' exception is caught. The properties, including the id, are left unchanged.
	''' </summary>
	Public Function Delete() As Integer

		Dim intReturn As Integer = 0
		Dim strSQL As String
		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mstrConnection

		Try
			objConnection.Open()

			strSQL = ""
			strSQL = strSQL & "DELETE" & vbNewLine
			strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_PRICING_RULES" & vbNewLine
			strSQL = strSQL & " WHERE ITEM_TYPE_PRICING_RULE_ID = " & Me.ItemTypePricingRuleId & vbNewLine

			Dim objCommand As New SqlClient.SqlCommand(strSQL, objConnection)

			intReturn = objCommand.ExecuteNonQuery()

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			If mblnTesting = True Then
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		objConnection.Close()

		Return intReturn

	End Function


	''' <summary>
	''' Must be set before Save, Retrieve or Delete, because each builds its connection from it.
	''' </summary>
	Property ConnectString() As String
		Get
			Return mstrConnection
		End Get
		Set(ByVal Value As String)
			mstrConnection = Value
		End Set
	End Property

	''' <summary>
	''' When True, each caught exception message is also written to the console.
	''' </summary>
	Property Testing() As Boolean
		Get
			Return mblnTesting
		End Get
		Set(ByVal Value As Boolean)
			mblnTesting = Value
		End Set
	End Property

	Property ErrorMessage() As String
		Get
			Return mstrErrorMessage
		End Get
		Set(ByVal Value As String)
			mstrErrorMessage = Value
		End Set
	End Property

	Property ItemTypePricingRuleId() As Integer
		Get
			Return mintItemTypePricingRuleId
		End Get
		Set(ByVal Value As Integer)
			mintItemTypePricingRuleId = Value
		End Set
	End Property

	Property Company() As String
		Get
			Return mstrCompany
		End Get
		Set(ByVal Value As String)
			mstrCompany = Value
		End Set
	End Property

	Property PriceListId() As Integer
		Get
			Return mintPriceListId
		End Get
		Set(ByVal Value As Integer)
			mintPriceListId = Value
		End Set
	End Property

	Property ItemType() As String
		Get
			Return mstrItemType
		End Get
		Set(ByVal Value As String)
			mstrItemType = Value
		End Set
	End Property

	Property AppliesTo() As String
		Get
			Return mstrAppliesTo
		End Get
		Set(ByVal Value As String)
			mstrAppliesTo = Value
		End Set
	End Property

	Property CodeFind() As String
		Get
			Return mstrCodeFind
		End Get
		Set(ByVal Value As String)
			mstrCodeFind = Value
		End Set
	End Property

	Property CodeReplace() As String
		Get
			Return mstrCodeReplace
		End Get
		Set(ByVal Value As String)
			mstrCodeReplace = Value
		End Set
	End Property

	''' <summary>
	''' Written to UPLIFT as is. Save applies no range check, so zero and negative values are stored
	''' too.
	''' </summary>
	Property Uplift() As Double
		Get
			Return mdblUplift
		End Get
		Set(ByVal Value As Double)
			mdblUplift = Value
		End Set
	End Property

End Class
