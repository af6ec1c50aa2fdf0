' Maps one row of PCSDBA.D_REQUIREMENTS onto private fields, exposes them as read/write
' properties, and moves that row between memory and SQL Server. DatabaseLogon must be set first,
' because every instance method builds its connection from its ConnectString. SaveBlankRequirement
' inserts a placeholder row in a freshly numbered batch. Save inserts or updates a row from the
' fields. Both put a new row's identity into the RequirementID field while that field is still 0.
' Retrieve, Delete and GetRelatedRequirements all key on RequirementID, so it must be assigned or
' obtained from a save before they are called.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient
Imports System.Math

Public Class clsRequirement

	''' <summary>
	''' Supplies ConnectString to every instance method, and CompanyCode and UserName to blank
	''' requirements. Until DatabaseLogon is assigned it is Nothing, so reading ConnectString throws
	''' before any Try is entered.
	''' </summary>
	Dim mdl As FenbeNix.Common.clsDatabaseLogon
	''' <summary>
	''' Set by Save and Delete from a caught exception, and by Save when no required date is set.
	''' Nothing here clears it, so an old message survives a later successful call.
	''' </summary>
	Dim mstrErrorMessage As String

	''' <summary>
	''' Identity of the row this instance represents; 0 means not yet saved. The save methods fetch
	''' a new identity only while this is still 0.
	''' </summary>
	Dim mintRequirementID As Integer
	Dim mstrCompany As String
	Dim mstrLedger As String
	Dim mstrAccount As String
	Dim mstrItemId As String
	Dim mstrDescription As String
	Dim mdblQty As Double
	Dim mdblPrice As Double
	Dim mdtRequiredDate As Date

	Dim mstrItemReference As String
	''' <summary>
	''' Seven slots: index 0 maps to column REFERENCE, and indexes 1 to 6 map to REFERENCE_1 to
	''' REFERENCE_6.
	''' </summary>
	Dim mstrReference(6) As String
	''' <summary>
	''' Six slots: index i maps to column REQUIREMENT_INT_(i+1), so index 0 is REQUIREMENT_INT_1 and
	''' index 5 is REQUIREMENT_INT_6.
	''' </summary>
	Dim mintValueInt(5) As Integer
	Dim mstrDocumentNo As String
	Dim mintReplicaItemSeq As Short
	Dim mdtCreateDate As Date
	Dim mstrCreateUser As String
	Dim mdtProcessDate As Date
	Dim mstrProcessUser As String
	''' <summary>
	''' Save compares this against ZZ when a document number is set; otherwise it copies the value
	''' to STATUS as is.
	''' </summary>
	Dim mstrRequirementStatus As String
	Dim mdtExpiryDate As Date
	Dim mintRequirementBatch As Integer
	Dim mstrRequirementType As String
	Dim mstrAltAccount As String
	Dim mstrContact As String
	Dim mstrSupplierReference As String
	Dim mstrManufPartNo As String
	Dim mdblCostPrice As Double
	Dim mstrCurrencyCode As String
	Dim mstrOriginator As String
	Dim mstrAttentionOf As String
	Dim mstrUrgency As String
	Dim mstrDepartment As String
	Dim mstrDivision As String
	Dim mstrAssetName As String
	Dim mstrComments As String
	Dim mdtLastStatusChange As Date
	Dim mstrPurchNominal As String
	Dim mstrPurchAccount As String
	Dim mstrPurchL3Account As String
	''' <summary>
	''' Save writes N when this is empty, and Retrieve reads a NULL column back as N.
	''' </summary>
	Dim mstrRequirementBatchHdr As String

	''' <summary>
	''' Inserts a placeholder row with status BL, an empty item, zero quantity, price and cost
	''' price, and today's dates, stamped with the logon's company and user. The new batch number
	''' goes back through intRequirementBatch. Returns the new identity, or 0 when the insert fails;
	''' exceptions are swallowed and ErrorMessage is not set. If this instance already holds a
	''' RequirementID, that ID is returned instead.
	''' </summary>
	Public Function SaveBlankRequirement(ByRef intRequirementBatch As Integer, ByVal strType As String, ByVal strHeader As String) As Integer

		' --------------------------------------------------------------------
		' Saves a blank requirement in SQL and returns the new RequirementID
		' --------------------------------------------------------------------

		Dim strSelect As String
		Dim conDN As SqlConnection
		Dim cmdDN As SqlCommand
		Dim adpDN As SqlDataAdapter
		Dim dsDN As DataSet
		Dim rowDN As DataRow
		Dim cmbDN As SqlCommandBuilder
		Dim cmdIdentity As SqlCommand
		Dim intRowsAffected As Integer

		SaveBlankRequirement = 0

		conDN = New SqlConnection
		conDN.ConnectionString = mdl.ConnectString
		' The connection opens before the Try, so a connect failure reaches the caller instead of
		' returning 0.
		conDN.Open()
		Try

			' Get the next RequirementBatch
			intRequirementBatch = GetNextRequirementBatch(mdl)

			strSelect = "SELECT *"
			strSelect = strSelect & " FROM PCSDBA.D_REQUIREMENTS"
			' Filtering on ID 0 loads the table's columns into the DataSet, which NewRow needs. It
			' also gives SqlCommandBuilder a select to derive the INSERT from.
			strSelect = strSelect & " WHERE REQUIREMENT_ID = 0"
			cmdDN = New SqlCommand(strSelect, conDN)
			adpDN = New SqlDataAdapter
			dsDN = New DataSet("dsInsert")

			With adpDN
				.SelectCommand = cmdDN
				.Fill(dsDN, "Insert")
				' The builder derives InsertCommand from SelectCommand when Update runs, so it
				' must be created after SelectCommand is assigned.
				cmbDN = New SqlCommandBuilder(adpDN)

				' End Using disposes conDN, so every use of the connection, including the identity
				' query, must stay inside this block.
				Using conDN
					rowDN = dsDN.Tables(0).NewRow
					' Adding the row marks it Added, which makes Update issue an INSERT for it.
					dsDN.Tables(0).Rows.Add(rowDN)
					rowDN.Item("REQUIREMENT_TYPE") = "RQ"
					rowDN.Item("COMPANY") = mdl.CompanyCode
					rowDN.Item("CREATE_USER") = mdl.UserName
					rowDN.Item("CREATE_DATE") = Date.Today
					rowDN.Item("STATUS") = "BL"
					rowDN.Item("ITEM_ID") = ""
					rowDN.Item("QUANTITY") = 0
					rowDN.Item("PRICE") = 0
					rowDN.Item("REQUIRED_DATE") = Date.Today
					' This overwrites the RQ set above, so the stored type is always strType.
					rowDN.Item("REQUIREMENT_TYPE") = strType
					rowDN.Item("REQUIREMENT_BATCH") = intRequirementBatch
					rowDN.Item("REQUIREMENT_BATCH_HDR") = strHeader
					rowDN.Item("COST_PRICE") = 0


					' Update returns the count of rows written; for this single added row a
					' success gives 1.
					intRowsAffected = .Update(dsDN, "Insert")

					If intRowsAffected = 1 Then
						If mintRequirementID = 0 Then
							' SQL Specific.  Oracle uses the sequence.currval
							cmdIdentity = New SqlCommand
							cmdIdentity.Connection = conDN
							' @@IDENTITY reads the last identity generated in this connection's
							' session, so it must run on conDN straight after the insert.
							cmdIdentity.CommandText = "SELECT @@IDENTITY"
							mintRequirementID = Convert.ToInt32(cmdIdentity.ExecuteScalar())
						End If
					End If

				End Using

				' Returns the field rather than the fetched value, so when the instance already
				' held an ID, that old ID comes back.
				SaveBlankRequirement = mintRequirementID

				adpDN = Nothing
				dsDN = Nothing
			End With
		Catch ex As Exception
		End Try

		conDN.Close()
	End Function

	Public Function Save(ByVal intRequirementID As Integer) As Integer

		' --------------------------------------------------------------------
		' Saves the current requirement in SQL and returns the new RequirementID
		' --------------------------------------------------------------------

		Dim strSelect As String
		Dim conDN As SqlConnection
		Dim cmdDN As SqlCommand
		Dim adpDN As SqlDataAdapter
		Dim dsDN As DataSet
		Dim rowDN As DataRow
		Dim cmbDN As SqlCommandBuilder
		Dim cmdIdentity As SqlCommand
		Dim intRowsAffected As Integer
		Dim i As Short

		Save = 0

		' An unassigned Date holds Date.MinValue, which equals Nothing, so this rejects a
		' requirement whose RequiredDate was never set. No connection is opened in that case.
		If mdtRequiredDate = Nothing Then
			mstrErrorMessage = "No Required Date specified"
			Exit Function
		End If

		conDN = New SqlConnection
		conDN.ConnectionString = mdl.ConnectString
		conDN.Open()
		Try

			strSelect = "SELECT *"
			strSelect = strSelect & " FROM PCSDBA.D_REQUIREMENTS"
			' Loads the existing row, if any, so the command builder can generate either an INSERT
			' or an UPDATE from it.
			strSelect = strSelect & " WHERE REQUIREMENT_ID = " & intRequirementID
			cmdDN = New SqlCommand(strSelect, conDN)
			adpDN = New SqlDataAdapter
			dsDN = New DataSet("dsInsert")

			With adpDN
				.SelectCommand = cmdDN
				.Fill(dsDN, "Insert")
				cmbDN = New SqlCommandBuilder(adpDN)

				Using conDN

					' No match means a new requirement. CREATE_USER, CREATE_DATE and COMPANY are
					' written only in this branch, so an update never changes them.
					If dsDN.Tables(0).Rows.Count = 0 Then
						rowDN = dsDN.Tables(0).NewRow
						dsDN.Tables(0).Rows.Add(rowDN)

						' An exception here is ignored; REQUIREMENT_TYPE is assigned again further
						' down.
						Try
							rowDN.Item("REQUIREMENT_TYPE") = mstrRequirementType
						Catch ex As Exception
						End Try


						rowDN.Item("COMPANY") = mstrCompany
						rowDN.Item("CREATE_USER") = mstrCreateUser
						rowDN.Item("CREATE_DATE") = mdtCreateDate
						' A new row always starts at status UP, whatever RequirementStatus holds.
						rowDN.Item("STATUS") = "UP"

						If mstrDocumentNo <> "" Then
							rowDN.Item("DOCUMENT_NO") = mstrDocumentNo
							rowDN.Item("REPLICA_ITEM_SEQ") = mintReplicaItemSeq
						End If

					Else
						rowDN = dsDN.Tables(0).Rows(0)
						' With a document number the status is forced to P unless the caller set
						' ZZ. For example, RequirementStatus UP stores P, while ZZ stores ZZ.
						' Process user and date are written only on this path.
						If mstrDocumentNo <> "" Then
							If mstrRequirementStatus <> "ZZ" Then
								rowDN.Item("STATUS") = "P"
							Else
								rowDN.Item("STATUS") = mstrRequirementStatus
							End If
							rowDN.Item("DOCUMENT_NO") = mstrDocumentNo
							rowDN.Item("REPLICA_ITEM_SEQ") = mintReplicaItemSeq
							rowDN.Item("PROCESS_USER") = mstrProcessUser
							rowDN.Item("PROCESS_DATE") = mdtProcessDate
						Else
							' Without a document number the status is taken from RequirementStatus
							' as it stands.
							rowDN.Item("STATUS") = mstrRequirementStatus
						End If
					End If

					' In VB a Nothing string compares equal to an empty string, so fields never
					' assigned are also written as NULL.
					If mstrLedger <> "" Then
						rowDN.Item("LEDGER") = mstrLedger
					Else
						rowDN.Item("LEDGER") = DBNull.Value
					End If

					If mstrAccount <> "" Then
						rowDN.Item("ACCOUNT") = mstrAccount
					Else
						rowDN.Item("ACCOUNT") = DBNull.Value
					End If
					' ITEM_ID is written without the empty-to-NULL conversion used for the columns
					' around it.
					rowDN.Item("ITEM_ID") = mstrItemId
					If mstrDescription <> "" Then
						rowDN.Item("DESCRIPTION") = mstrDescription
					Else
						rowDN.Item("DESCRIPTION") = DBNull.Value
					End If
					rowDN.Item("QUANTITY") = mdblQty
					rowDN.Item("PRICE") = mdblPrice
					rowDN.Item("REQUIRED_DATE") = mdtRequiredDate

					If mstrItemReference <> "" Then
						rowDN.Item("ITEM_REFERENCE") = mstrItemReference
					Else
						rowDN.Item("ITEM_REFERENCE") = DBNull.Value
					End If

					If mstrReference(0) <> "" Then
						rowDN.Item("REFERENCE") = mstrReference(0)
					Else
						rowDN.Item("REFERENCE") = DBNull.Value
					End If

					' The loop index doubles as the column suffix, so slot 1 goes to REFERENCE_1
					' and slot 6 to REFERENCE_6.
					For i = 1 To 6
						If mstrReference(i) <> "" Then
							rowDN.Item("REFERENCE_" & i.ToString) = mstrReference(i)
						Else
							rowDN.Item("REFERENCE_" & i.ToString) = DBNull.Value
						End If
					Next

					' Integer values are written unconditionally, so an unset slot stores 0 rather
					' than NULL.
					For i = 0 To 5
						rowDN.Item("REQUIREMENT_INT_" & (i + 1).ToString) = mintValueInt(i)
					Next

					' Date.MinValue, the value of an unassigned Date, is stored as NULL.
					If mdtExpiryDate <> Nothing Then
						rowDN.Item("EXPIRY_DATE") = mdtExpiryDate
					Else
						rowDN.Item("EXPIRY_DATE") = DBNull.Value
					End If

					rowDN.Item("REQUIREMENT_BATCH") = mintRequirementBatch


					' An exception on any assignment in this block skips the remaining ones. The
					' row is still sent by the Update below, with the skipped columns left as
					' loaded or, for a new row, empty.
					Try
						If mstrRequirementType <> "" Then
							rowDN.Item("REQUIREMENT_TYPE") = mstrRequirementType
						Else
							rowDN.Item("REQUIREMENT_TYPE") = DBNull.Value
						End If

						If mstrAltAccount <> "" Then
							rowDN.Item("ALT_ACCOUNT") = mstrAltAccount
						Else
							rowDN.Item("ALT_ACCOUNT") = DBNull.Value
						End If

						If mstrContact <> "" Then
							rowDN.Item("CONTACT") = mstrContact
						Else
							rowDN.Item("CONTACT") = DBNull.Value
						End If

						If mstrSupplierReference <> "" Then
							rowDN.Item("SUPPLIER_REFERENCE") = mstrSupplierReference
						Else
							rowDN.Item("SUPPLIER_REFERENCE") = DBNull.Value
						End If

						If mstrManufPartNo <> "" Then
							rowDN.Item("MANUF_PART_NO") = mstrManufPartNo
						Else
							rowDN.Item("MANUF_PART_NO") = DBNull.Value
						End If

						' Cost price is stored as is, so 0 stays 0 rather than becoming NULL.
						rowDN.Item("COST_PRICE") = mdblCostPrice


						If mstrCurrencyCode <> "" Then
							rowDN.Item("CURRENCY_CODE") = mstrCurrencyCode
						Else
							rowDN.Item("CURRENCY_CODE") = DBNull.Value
						End If

						If mstrOriginator <> "" Then
							rowDN.Item("ORIGINATOR") = mstrOriginator
						Else
							rowDN.Item("ORIGINATOR") = DBNull.Value
						End If

						If mstrAttentionOf <> "" Then
							rowDN.Item("ATTENTION_OF") = mstrAttentionOf
						Else
							rowDN.Item("ATTENTION_OF") = DBNull.Value
						End If

						If mstrUrgency <> "" Then
							rowDN.Item("URGENCY") = mstrUrgency
						Else
							rowDN.Item("URGENCY") = DBNull.Value
						End If

						If mstrDepartment <> "" Then
							rowDN.Item("DEPARTMENT") = mstrDepartment
						Else
							rowDN.Item("DEPARTMENT") = DBNull.Value
						End If

						If mstrDivision <> "" Then
							rowDN.Item("DIVISION") = mstrDivision
						Else
							rowDN.Item("DIVISION") = DBNull.Value
						End If

						If mstrAssetName <> "" Then
							rowDN.Item("ASSET_NAME") = mstrAssetName
						Else
							rowDN.Item("ASSET_NAME") = DBNull.Value
						End If

						If mstrComments <> "" Then
							rowDN.Item("COMMENTS") = mstrComments
						Else
							rowDN.Item("COMMENTS") = DBNull.Value
						End If

						If mdtLastStatusChange <> Nothing Then
							rowDN.Item("LAST_STATUS_CHANGE") = mdtLastStatusChange
						Else
							rowDN.Item("LAST_STATUS_CHANGE") = DBNull.Value
						End If

						If mstrPurchNominal <> "" Then
							rowDN.Item("PURCH_NOMINAL") = mstrPurchNominal
						Else
							rowDN.Item("PURCH_NOMINAL") = DBNull.Value
						End If

						If mstrPurchAccount <> "" Then
							rowDN.Item("PURCH_ACCOUNT") = mstrPurchAccount
						Else
							rowDN.Item("PURCH_ACCOUNT") = DBNull.Value
						End If

						If mstrPurchL3Account <> "" Then
							rowDN.Item("PURCH_L3_ACCOUNT") = mstrPurchL3Account
						Else
							rowDN.Item("PURCH_L3_ACCOUNT") = DBNull.Value
						End If

						If mstrRequirementBatchHdr <> "" Then
							rowDN.Item("REQUIREMENT_BATCH_HDR") = mstrRequirementBatchHdr
						Else
							' An empty header flag is stored as N; Retrieve maps a NULL back to N
							' the same way.
							rowDN.Item("REQUIREMENT_BATCH_HDR") = "N"
						End If

					Catch ex As Exception
					End Try


					' The single row is either Added or Modified, so Update sends one INSERT or
					' UPDATE and returns 1 on success.
					intRowsAffected = .Update(dsDN, "Insert")

					If intRowsAffected = 1 Then
						If mintRequirementID = 0 Then
							' SQL Specific.  Oracle uses the sequence.currval
							cmdIdentity = New SqlCommand
							cmdIdentity.Connection = conDN
							cmdIdentity.CommandText = "SELECT @@IDENTITY"
							mintRequirementID = Convert.ToInt32(cmdIdentity.ExecuteScalar())
						End If
					End If

				End Using

				Save = mintRequirementID

				adpDN = Nothing
				dsDN = Nothing
			End With
		Catch ex As Exception
			' Any exception from the fill, builder, update or identity query lands here, and the
			' return stays 0.
			mstrErrorMessage = ex.Message
		End Try

		conDN.Close()

	End Function

	''' <summary>
	''' Loads every column of the row whose ID is RequirementID into the fields. Returns True once
	''' the query has run, even when no row matched. Returns False only when an exception occurs, so
	''' the result does not report whether a row was found.
	''' </summary>
	Public Function Retrieve() As Boolean
		Dim strSelect As String
		Dim conDN As SqlConnection
		Dim cmdDN As SqlCommand
		Dim adpDN As SqlDataAdapter
		Dim dsDN As DataSet
		Dim rowDN As DataRow
		Dim i As Short

		Retrieve = False

		conDN = New SqlConnection
		conDN.ConnectionString = mdl.ConnectString
		conDN.Open()
		Try

			strSelect = "SELECT *"
			strSelect = strSelect & " FROM PCSDBA.D_REQUIREMENTS"
			strSelect = strSelect & " WHERE REQUIREMENT_ID = " & CStr(mintRequirementID)
			cmdDN = New SqlCommand(strSelect, conDN)
			adpDN = New SqlDataAdapter
			dsDN = New DataSet("dsLookup")

			With adpDN
				.SelectCommand = cmdDN
				.Fill(dsDN, "Lookup")

				' A missing row leaves every field as it was.
				If dsDN.Tables(0).Rows.Count = 0 Then
					' requirement not found
				Else
					rowDN = dsDN.Tables(0).Rows(0)

					' These columns are read with no null check. A NULL makes CStr throw; the
					' outer Catch swallows it, and Retrieve returns False with the fields read so
					' far already overwritten.
					mstrCompany = CStr(rowDN.Item("COMPANY"))
					mstrCreateUser = CStr(rowDN.Item("CREATE_USER"))
					' Option Strict Off lets these Object values be assigned straight to typed
					' fields, with the conversion done at run time.
					mdtCreateDate = rowDN.Item("CREATE_DATE")
					mstrRequirementStatus = CStr(rowDN.Item("STATUS"))
					' Nullable columns overwrite their field only when non-null, so on a reused
					' instance a NULL column leaves the previous requirement's value in place.
					If Not rowDN.IsNull("DOCUMENT_NO") Then
						mstrDocumentNo = CStr(rowDN.Item("DOCUMENT_NO"))
					End If
					If Not rowDN.IsNull("REPLICA_ITEM_SEQ") Then
						mintReplicaItemSeq = rowDN.Item("REPLICA_ITEM_SEQ")
					End If
					If Not rowDN.IsNull("PROCESS_USER") Then
						mstrProcessUser = CStr(rowDN.Item("PROCESS_USER"))
					End If
					If Not rowDN.IsNull("PROCESS_DATE") Then
						mdtProcessDate = rowDN.Item("PROCESS_DATE")
					End If
					If Not rowDN.IsNull("LEDGER") Then
						mstrLedger = CStr(rowDN.Item("LEDGER"))
					End If
					If Not rowDN.IsNull("ACCOUNT") Then
						mstrAccount = CStr(rowDN.Item("ACCOUNT"))
					End If
					mstrItemId = CStr(rowDN.Item("ITEM_ID"))
					If Not rowDN.IsNull("DESCRIPTION") Then
						mstrDescription = CStr(rowDN.Item("DESCRIPTION"))
					End If
					mdblQty = rowDN.Item("QUANTITY")
					mdblPrice = rowDN.Item("PRICE")
					mdtRequiredDate = rowDN.Item("REQUIRED_DATE")
					If Not rowDN.IsNull("ITEM_REFERENCE") Then
						mstrItemReference = CStr(rowDN.Item("ITEM_REFERENCE"))
					End If

					If Not rowDN.IsNull("REFERENCE") Then
						mstrReference(0) = CStr(rowDN.Item("REFERENCE"))
					End If

					For i = 1 To 6
						If Not rowDN.IsNull("REFERENCE_" & i.ToString) Then
							mstrReference(i) = CStr(rowDN.Item("REFERENCE_" & i.ToString))
						End If
					Next

					For i = 0 To 5
						If Not rowDN.IsNull("REQUIREMENT_INT_" & (i + 1).ToString) Then
							' A NULL slot keeps its prior value here, whereas Save always writes
							' the held integer, 0 when unset.
							mintValueInt(i) = CInt(rowDN.Item("REQUIREMENT_INT_" & (i + 1).ToString))
						End If
					Next

					If Not rowDN.IsNull("EXPIRY_DATE") Then
						mdtExpiryDate = CDate(rowDN.Item("EXPIRY_DATE"))
					End If

					If Not rowDN.IsNull("REQUIREMENT_BATCH") Then
						mintRequirementBatch = CInt(rowDN.Item("REQUIREMENT_BATCH"))
					End If

					' As in Save, an exception in this block skips the remaining columns but does
					' not change the result.
					Try
						If Not rowDN.IsNull("REQUIREMENT_TYPE") Then
							mstrRequirementType = CStr(rowDN.Item("REQUIREMENT_TYPE"))
						End If
						If Not rowDN.IsNull("ALT_ACCOUNT") Then
							mstrAltAccount = CStr(rowDN.Item("ALT_ACCOUNT"))
						End If
						If Not rowDN.IsNull("CONTACT") Then
							mstrContact = CStr(rowDN.Item("CONTACT"))
						End If
						If Not rowDN.IsNull("SUPPLIER_REFERENCE") Then
							mstrSupplierReference = CStr(rowDN.Item("SUPPLIER_REFERENCE"))
						End If
						If Not rowDN.IsNull("MANUF_PART_NO") Then
							mstrManufPartNo = CStr(rowDN.Item("MANUF_PART_NO"))
						End If

						' Read with no null check. A NULL cost price throws into the Catch just
						' below, leaving every later column in this block unread.
						mdblCostPrice = rowDN.Item("COST_PRICE")

						If Not rowDN.IsNull("CURRENCY_CODE") Then
							mstrCurrencyCode = CStr(rowDN.Item("CURRENCY_CODE"))
						End If
						If Not rowDN.IsNull("ORIGINATOR") Then
							mstrOriginator = CStr(rowDN.Item("ORIGINATOR"))
						End If
						If Not rowDN.IsNull("ATTENTION_OF") Then
							mstrAttentionOf = CStr(rowDN.Item("ATTENTION_OF"))
						End If
						If Not rowDN.IsNull("URGENCY") Then
							mstrUrgency = CStr(rowDN.Item("URGENCY"))
						End If
						If Not rowDN.IsNull("DEPARTMENT") Then
							mstrDepartment = CStr(rowDN.Item("DEPARTMENT"))
						End If
						If Not rowDN.IsNull("DIVISION") Then
							mstrDivision = CStr(rowDN.Item("DIVISION"))
						End If
						If Not rowDN.IsNull("ASSET_NAME") Then
							mstrAssetName = CStr(rowDN.Item("ASSET_NAME"))
						End If
						If Not rowDN.IsNull("COMMENTS") Then
							mstrComments = CStr(rowDN.Item("COMMENTS"))
						End If

						If Not rowDN.IsNull("LAST_STATUS_CHANGE") Then
							mdtLastStatusChange = rowDN.Item("LAST_STATUS_CHANGE")
						End If

						If Not rowDN.IsNull("PURCH_NOMINAL") Then
							mstrPurchNominal = CStr(rowDN.Item("PURCH_NOMINAL"))
						End If

						If Not rowDN.IsNull("PURCH_ACCOUNT") Then
							mstrPurchAccount = CStr(rowDN.Item("PURCH_ACCOUNT"))
						End If

						If Not rowDN.IsNull("PURCH_L3_ACCOUNT") Then
							mstrPurchL3Account = CStr(rowDN.Item("PURCH_L3_ACCOUNT"))
						End If

						If Not rowDN.IsNull("REQUIREMENT_BATCH_HDR") Then
							mstrRequirementBatchHdr = CStr(rowDN.Item("REQUIREMENT_BATCH_HDR"))
						Else
							' A NULL header flag is read as N, the same default Save writes for an
							' empty value.
							mstrRequirementBatchHdr = "N"
						End If

					Catch ex As Exception
					End Try
				End If

				Retrieve = True

				adpDN = Nothing
				dsDN = Nothing
			End With

		Catch ex As Exception
		End Try

		conDN.Close()

	End Function
	''' <summary>
	''' Deletes the row whose ID is RequirementID and returns the count of rows removed: 1 when
	''' found, 0 when no row matches or an exception occurs. On an exception ErrorMessage is also
	''' set. The fields, including RequirementID, are left as they were.
	''' </summary>
	Public Function Delete() As Integer
		' --------------------------------------------------------------------
		' Deletes the requirement from SQL
		' --------------------------------------------------------------------

		Dim strSelect As String
		Dim conDN As SqlConnection
		Dim cmdDN As SqlCommand
		Dim intRowsAffected As Integer

		Delete = 0

		conDN = New SqlConnection
		conDN.ConnectionString = mdl.ConnectString
		conDN.Open()

		Try
			strSelect = "DELETE" & vbNewLine
			strSelect = strSelect & " FROM PCSDBA.D_REQUIREMENTS"
			strSelect = strSelect & " WHERE REQUIREMENT_ID = " & CStr(mintRequirementID)

			cmdDN = New SqlCommand(strSelect, conDN)

			intRowsAffected = cmdDN.ExecuteNonQuery()

			Delete = intRowsAffected

		Catch ex As Exception
			mstrErrorMessage = ex.Message
		End Try

		conDN.Close()
	End Function
	''' <summary>
	''' Returns a DataSet holding only the REQUIREMENT_ID column of the other rows in this
	''' instance's batch, or Nothing when there are none or the query fails. For example, batch 42
	''' holding IDs 100, 101 and 102, read from ID 101, returns 100 and 102.
	''' </summary>
	Public Function GetRelatedRequirements() As DataSet
		' --------------------------------------------------------------------
		' Returns any requirements that form part of this requirement batch
		' --------------------------------------------------------------------

		Dim strSelect As String
		Dim conDN As SqlConnection
		Dim cmdDN As SqlCommand
		Dim adpDN As SqlDataAdapter
		Dim dsDN As DataSet

		GetRelatedRequirements = Nothing

		conDN = New SqlConnection
		conDN.ConnectionString = mdl.ConnectString
		conDN.Open()
		Try

			strSelect = "SELECT REQUIREMENT_ID" & vbNewLine
			strSelect = strSelect & " FROM PCSDBA.D_REQUIREMENTS" & vbNewLine
			strSelect = strSelect & " WHERE REQUIREMENT_BATCH = " & CStr(mintRequirementBatch) & vbNewLine
			' Excludes this requirement itself, so a batch of one yields Nothing.
			strSelect = strSelect & " AND REQUIREMENT_ID <> " & CStr(mintRequirementID) & vbNewLine
			' don't return anything if the batch is zero.  Any existing requirements with a zero REQUIREMENT_BATCH
			' were created BEFORE RequirementBatching was implemented.
			strSelect = strSelect & " AND REQUIREMENT_BATCH <> 0"

			cmdDN = New SqlCommand(strSelect, conDN)
			adpDN = New SqlDataAdapter
			dsDN = New DataSet("dsLookup")

			With adpDN
				.SelectCommand = cmdDN
				.Fill(dsDN, "Lookup")

				' An empty result comes back as Nothing rather than an empty DataSet, so callers
				' must test for Nothing.
				If dsDN.Tables(0).Rows.Count > 0 Then
					GetRelatedRequirements = dsDN
				End If

				adpDN = Nothing
				dsDN = Nothing
			End With

		Catch ex As Exception
		End Try

		conDN.Close()
	End Function

	''' <summary>
	''' Shared, so it can number a batch without an instance. It has no Catch, so database errors go
	''' to the caller.
	''' </summary>
	Public Shared Function GetNextRequirementBatch(ByVal dl As clsDatabaseLogon) As Integer

		' --------------------------------------------------------------------
		' Returns the next RequirementBatch number to use
		' --------------------------------------------------------------------

		Dim strSelect As String
		Dim conDN As SqlConnection
		Dim cmdDN As SqlCommand
		Dim adpDN As SqlDataAdapter
		Dim dsDN As DataSet
		Dim rowDN As DataRow

		GetNextRequirementBatch = 0

		conDN = New SqlConnection
		conDN.ConnectionString = dl.ConnectString
		conDN.Open()
		Try
		' ISNULL turns the MAX of an empty table into 0, so the first batch is 1; with a current
		' maximum of 41 the method returns 42.
		strSelect = "SELECT ISNULL(MAX(REQUIREMENT_BATCH),0) AS MAX_NO" & vbNewLine
		strSelect = strSelect & " FROM PCSDBA.D_REQUIREMENTS"
		cmdDN = New SqlCommand(strSelect, conDN)
		adpDN = New SqlDataAdapter
		dsDN = New DataSet("dsLookup")
		With adpDN
			.SelectCommand = cmdDN
			.Fill(dsDN, "Lookup")
			' An aggregate with no GROUP BY always returns exactly one row, so this branch is
			' taken whenever the query succeeds.
			If dsDN.Tables(0).Rows.Count = 1 Then
				rowDN = dsDN.Tables(0).Rows(0)
				' Under Option Strict Off the Object in MAX_NO is converted at run time before the
				' + 1.
				GetNextRequirementBatch = rowDN.Item("MAX_NO") + 1
			End If
			adpDN = Nothing
			dsDN = Nothing
		End With
		Finally
		' The Finally closes the connection on both success and failure.
		conDN.Close()
		End Try
	End Function
	''' <summary>
	''' Must be assigned before any instance method is called; GetNextRequirementBatch, being
	''' Shared, takes its logon as a parameter instead.
	''' </summary>
	Public Property DatabaseLogon() As clsDatabaseLogon
		Get
			DatabaseLogon = mdl
		End Get
		Set(ByVal Value As clsDatabaseLogon)
			mdl = Value
		End Set
	End Property
	''' <summary>
	''' Holds the last message set by Save or Delete. A successful call does not clear it, so a
	''' caller that needs a fresh value must reset it first.
	''' </summary>
	Public Property ErrorMessage() As String
		Get
			ErrorMessage = mstrErrorMessage
		End Get
		Set(ByVal Value As String)
			mstrErrorMessage = Value
		End Set
	End Property
	''' <summary>
	''' Selects which row Retrieve, Delete and GetRelatedRequirements act on. Leave it 0 before a
	''' save that should pick up the new identity.
	''' </summary>
	Public Property RequirementID() As Integer
		Get
			RequirementID = mintRequirementID
		End Get
		Set(ByVal Value As Integer)
			mintRequirementID = Value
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
	Public Property Ledger() As String
		Get
			Ledger = mstrLedger
		End Get
		Set(ByVal Value As String)
			mstrLedger = Value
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
	Public Property ItemID() As String
		Get
			ItemID = mstrItemId
		End Get
		Set(ByVal Value As String)
			mstrItemId = Value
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
	Public Property Quantity() As Double
		Get
			Quantity = mdblQty
		End Get
		Set(ByVal Value As Double)
			mdblQty = Value
		End Set
	End Property
	Public Property Price() As Double
		Get
			Price = mdblPrice
		End Get
		Set(ByVal Value As Double)
			mdblPrice = Value
		End Set
	End Property

	''' <summary>
	''' Must be set before Save, which refuses to run while this holds Date.MinValue.
	''' </summary>
	Public Property RequiredDate() As Date
		Get
			RequiredDate = mdtRequiredDate
		End Get
		Set(ByVal Value As Date)
			mdtRequiredDate = Value
		End Set
	End Property
	Public Property ItemReference() As String
		Get
			ItemReference = mstrItemReference
		End Get
		Set(ByVal Value As String)
			mstrItemReference = Value
		End Set
	End Property
	''' <summary>
	''' Backed by slot 0 of the reference array and stored in column REFERENCE.
	''' </summary>
	Public Property DocumentReference() As String
		Get
			DocumentReference = mstrReference(0)
		End Get
		Set(ByVal Value As String)
			mstrReference(0) = Value
		End Set
	End Property
	''' <summary>
	''' Reference1 to Reference6 use slots 1 to 6, stored in REFERENCE_1 to REFERENCE_6.
	''' </summary>
	Public Property Reference1() As String
		Get
			Reference1 = mstrReference(1)
		End Get
		Set(ByVal Value As String)
			mstrReference(1) = Value
		End Set
	End Property
	Public Property Reference2() As String
		Get
			Reference2 = mstrReference(2)
		End Get
		Set(ByVal Value As String)
			mstrReference(2) = Value
		End Set
	End Property
	Public Property Reference3() As String
		Get
			Reference3 = mstrReference(3)
		End Get
		Set(ByVal Value As String)
			mstrReference(3) = Value
		End Set
	End Property
	Public Property Reference4() As String
		Get
			Reference4 = mstrReference(4)
		End Get
		Set(ByVal Value As String)
			mstrReference(4) = Value
		End Set
	End Property
	Public Property Reference5() As String
		Get
			Reference5 = mstrReference(5)
		End Get
		Set(ByVal Value As String)
			mstrReference(5) = Value
		End Set
	End Property

	Public Property Reference6() As String
		Get
			Reference6 = mstrReference(6)
		End Get
		Set(ByVal Value As String)
			mstrReference(6) = Value
		End Set
	End Property

	''' <summary>
	''' ValueInt1 to ValueInt6 use array indexes 0 to 5, one below their number, and are stored in
	''' REQUIREMENT_INT_1 to REQUIREMENT_INT_6.
	''' </summary>
	Public Property ValueInt1() As Integer
		Get
			ValueInt1 = mintValueInt(0)
		End Get
		Set(ByVal Value As Integer)
			mintValueInt(0) = Value
		End Set
	End Property


	Public Property ValueInt2() As Integer
		Get
			ValueInt2 = mintValueInt(1)
		End Get
		Set(ByVal Value As Integer)
			mintValueInt(1) = Value
		End Set
	End Property


	Public Property ValueInt3() As Integer
		Get
			ValueInt3 = mintValueInt(2)
		End Get
		Set(ByVal Value As Integer)
			mintValueInt(2) = Value
		End Set
	End Property


	Public Property ValueInt4() As Integer
		Get
			ValueInt4 = mintValueInt(3)
		End Get
		Set(ByVal Value As Integer)
			mintValueInt(3) = Value
		End Set
	End Property


	Public Property ValueInt5() As Integer
		Get
			ValueInt5 = mintValueInt(4)
		End Get
		Set(ByVal Value As Integer)
			mintValueInt(4) = Value
		End Set
	End Property


	Public Property ValueInt6() As Integer
		Get
			ValueInt6 = mintValueInt(5)
		End Get
		Set(ByVal Value As Integer)
			mintValueInt(5) = Value
		End Set
	End Property
	''' <summary>
	''' A non-empty value makes Save write DOCUMENT_NO and REPLICA_ITEM_SEQ. On an existing row it
	''' also switches the status to P, unless the status is ZZ, and records the process user and
	''' date.
	''' </summary>
	Public Property DocumentNumber() As String
		Get
			DocumentNumber = mstrDocumentNo
		End Get
		Set(ByVal Value As String)
			mstrDocumentNo = Value
		End Set
	End Property
	Public Property ReplicaItemSeq() As Short
		Get
			ReplicaItemSeq = mintReplicaItemSeq
		End Get
		Set(ByVal Value As Short)
			mintReplicaItemSeq = Value
		End Set
	End Property
	''' <summary>
	''' Save writes this only when it inserts a new row.
	''' </summary>
	Public Property CreateDate() As Date
		Get
			CreateDate = mdtCreateDate
		End Get
		Set(ByVal Value As Date)
			mdtCreateDate = Value
		End Set
	End Property
	Public Property CreateUser() As String
		Get
			CreateUser = mstrCreateUser
		End Get
		Set(ByVal Value As String)
			mstrCreateUser = Value
		End Set
	End Property
	Public Property ProcessDate() As Date
		Get
			ProcessDate = mdtProcessDate
		End Get
		Set(ByVal Value As Date)
			mdtProcessDate = Value
		End Set
	End Property
	Public Property ProcessUser() As String
		Get
			ProcessUser = mstrProcessUser
		End Get
		Set(ByVal Value As String)
			mstrProcessUser = Value
		End Set
	End Property
	''' <summary>
	''' Save ignores this on insert. On update it is stored as is, or replaced by P when a document
	''' number is set and the value is not ZZ.
	''' </summary>
	Public Property RequirementStatus() As String
		Get
			RequirementStatus = mstrRequirementStatus
		End Get
		Set(ByVal Value As String)
			mstrRequirementStatus = Value
		End Set
	End Property
	''' <summary>
	''' Leave unassigned for a NULL expiry; Date.MinValue is stored as NULL.
	''' </summary>
	Public Property ExpiryDate() As Date
		Get
			ExpiryDate = mdtExpiryDate
		End Get
		Set(ByVal Value As Date)
			mdtExpiryDate = Value
		End Set
	End Property
	''' <summary>
	''' GetRelatedRequirements matches other rows on this value and returns nothing for batch 0.
	''' </summary>
	Public Property RequirementBatch() As Integer
		Get
			RequirementBatch = mintRequirementBatch
		End Get
		Set(ByVal Value As Integer)
			mintRequirementBatch = Value
		End Set
	End Property

	Public Property RequirementType() As String
		Get
			RequirementType = mstrRequirementType
		End Get
		Set(ByVal Value As String)
			mstrRequirementType = Value
		End Set
	End Property

	Public Property AltAccount() As String
		Get
			AltAccount = mstrAltAccount
		End Get
		Set(ByVal Value As String)
			mstrAltAccount = Value
		End Set
	End Property

	Public Property Contact() As String
		Get
			Contact = mstrContact
		End Get
		Set(ByVal Value As String)
			mstrContact = Value
		End Set
	End Property

	Public Property SupplierReference() As String
		Get
			SupplierReference = mstrSupplierReference
		End Get
		Set(ByVal Value As String)
			mstrSupplierReference = Value
		End Set
	End Property

	Public Property ManufPartNo() As String
		Get
			ManufPartNo = mstrManufPartNo
		End Get
		Set(ByVal Value As String)
			mstrManufPartNo = Value
		End Set
	End Property

	''' <summary>
	''' Unlike most fields, 0 is stored as 0. A NULL column makes Retrieve skip the columns read
	''' after it.
	''' </summary>
	Public Property CostPrice() As Double
		Get
			CostPrice = mdblCostPrice
		End Get
		Set(ByVal Value As Double)
			mdblCostPrice = Value
		End Set
	End Property

	Public Property CurrencyCode() As String
		Get
			CurrencyCode = mstrCurrencyCode
		End Get
		Set(ByVal Value As String)
			mstrCurrencyCode = Value
		End Set
	End Property

	Public Property Originator() As String
		Get
			Originator = mstrOriginator
		End Get
		Set(ByVal Value As String)
			mstrOriginator = Value
		End Set
	End Property

	Public Property AttentionOf() As String
		Get
			AttentionOf = mstrAttentionOf
		End Get
		Set(ByVal Value As String)
			mstrAttentionOf = Value
		End Set
	End Property

	Public Property Urgency() As String
		Get
			Urgency = mstrUrgency
		End Get
		Set(ByVal Value As String)
			mstrUrgency = Value
		End Set
	End Property

	Public Property Department() As String
		Get
			Department = mstrDepartment
		End Get
		Set(ByVal Value As String)
			mstrDepartment = Value
		End Set
	End Property

	Public Property Division() As String
		Get
			Division = mstrDivision
		End Get
		Set(ByVal Value As String)
			mstrDivision = Value
		End Set
	End Property

	Public Property AssetName() As String
		Get
			AssetName = mstrAssetName
		End Get
		Set(ByVal Value As String)
			mstrAssetName = Value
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

	''' <summary>
	''' Not updated when the status changes; Save writes whatever is held here, or NULL when
	''' unassigned.
	''' </summary>
	Public Property LastStatusChange() As Date
		Get
			LastStatusChange = mdtLastStatusChange
		End Get
		Set(ByVal Value As Date)
			mdtLastStatusChange = Value
		End Set
	End Property

	Public Property PurchNominal() As String
		Get
			PurchNominal = mstrPurchNominal
		End Get
		Set(ByVal Value As String)
			mstrPurchNominal = Value
		End Set
	End Property

	Public Property PurchAccount() As String
		Get
			PurchAccount = mstrPurchAccount
		End Get
		Set(ByVal Value As String)
			mstrPurchAccount = Value
		End Set
	End Property

	Public Property PurchL3Account() As String
		Get
			PurchL3Account = mstrPurchL3Account
		End Get
		Set(ByVal Value As String)
			mstrPurchL3Account = Value
		End Set
	End Property

	''' <summary>
	''' Save stores N when this is empty, and Retrieve sets it to N when the column is NULL.
	''' </summary>
	Public Property RequirementBatchHdr() As String
		Get
			RequirementBatchHdr = mstrRequirementBatchHdr
		End Get
		Set(ByVal Value As String)
			mstrRequirementBatchHdr = Value
		End Set
	End Property


End Class
