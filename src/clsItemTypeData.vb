' Keeps one row of PCSDBA.M_ITEM_TYPE_DATA, keyed by ITEM_TYPE_GROUP_ID, in private fields exposed
' as properties, and saves, reads or deletes that row. Each of those instance methods opens its
' own connection from ConnectString, so ConnectString and ItemTypeGroupId must be set before
' calling them. Errors are not thrown; the message goes into ErrorMessage and is printed to the
' console when Testing is on. Two shared methods take a clsDatabaseLogon instead of instance
' state. FetchAll lists a company's rows, and MatchItemTypeToGroup finds the row whose item type
' and element patterns fit a given item, trying stored prefixes only if the plain search finds
' nothing.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports FenbeNix.Net.ssStrings
Public Class clsItemTypeData

	Private mstrConnection As String
	Private mblnTesting As Boolean
	''' <summary>
	''' Set to the exception text or to a validation message by Save, Retrieve and Delete; no method
	''' clears it on success, so it may still hold an earlier failure.
	''' </summary>
	Private mstrErrorMessage As String
	''' <summary>
	''' Key used in the WHERE clause of Save, Retrieve and Delete; Save replaces it with the new
	''' identity value after inserting a row.
	''' </summary>
	Private mintItemTypeGroupId As Integer
	Private mstrCompany As String
	Private mstrDKI As String
	Private mstrItemType As String
	''' <summary>
	''' The three element fields and mstrBagType are optional: Save writes an empty or Nothing value
	''' as NULL, and Retrieve turns NULL back into Nothing.
	''' </summary>
	Private mstrElement1 As String
	Private mstrElement2 As String
	Private mstrElement3 As String
	Private mintTestSeq As Integer
	Private mstrBagType As String
	Private mintInnerPackagingTypeId As Integer
	Private mintPerCarton As Integer
	Private mdblProdPick As Double
	Private mdblProdMark As Double
	Private mdblProdDip As Double
	Private mdblProdAssemble As Double
	Private mdblProdKit As Double
	Private mdblProdPack As Double

#Region " Public Properties "

	''' <summary>
	''' Returns the row's id: the unchanged id after an update, the new identity after an insert. It
	''' returns 0 when Company, DKI or ItemType is empty, and also on any exception, because the
	''' function value is assigned only after the write succeeds.
	''' </summary>
	Public Function Save() As Integer
		Dim sql As SqlClient.SqlCommand
		Dim strSQL As String
		Dim conn As New SqlClient.SqlConnection

		conn.ConnectionString = mstrConnection
		Try
			conn.Open()
			' The current row is read first so the adapter can tell whether to update the existing
			' row or insert a new one.
			strSQL = "SELECT *" & vbCrLf
			strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_DATA" & vbCrLf
			strSQL = strSQL & " WHERE ITEM_TYPE_GROUP_ID = " & CStr(mintItemTypeGroupId) & vbCrLf
			Dim cmd As New SqlClient.SqlCommand(strSQL, conn)
			Dim sdadData As New SqlClient.SqlDataAdapter
			Dim dsData As New DataSet("dsInsert")
			Dim rowData As DataRow
			Dim intRowsAffected As Integer
			Dim blnNewRow As Boolean

			sdadData.SelectCommand = cmd
			sdadData.Fill(dsData, "Insert")
			' The command builder derives the INSERT and UPDATE commands from the SELECT * above;
			' it must exist before Update is called, or Update has no command to run.
			Dim cmbCommand As New SqlClient.SqlCommandBuilder(sdadData)

			'Create new entry and add it to the dataset
			Using conn
				' No matching row means insert; a fresh object with id 0 normally finds nothing,
				' so a blank row is added and then filled.
				If dsData.Tables(0).Rows.Count = 0 Then
					blnNewRow = True
					rowData = dsData.Tables(0).NewRow
					dsData.Tables(0).Rows.Add(rowData)
				Else
					rowData = dsData.Tables(0).Rows(0)
				End If

				' In VB a Nothing string compares equal to "", so an unset Company fails this
				' check just like an empty one, and the method returns before anything is written.
				If mstrCompany <> "" Then
					rowData("COMPANY") = mstrCompany
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Return 0
				End If

				If mstrDKI <> "" Then
					rowData("DYNAMIC_ITEM") = mstrDKI
				Else
					mstrErrorMessage = "The property for string field DKI cannot be null."
					Return 0
				End If

				If mstrItemType <> "" Then
					rowData("ITEM_TYPE") = mstrItemType
				Else
					mstrErrorMessage = "The property for string field ItemType cannot be null."
					Return 0
				End If

				If mstrElement1 <> "" Then
					rowData("ELEMENT_1") = mstrElement1
				Else
					rowData("ELEMENT_1") = DBNull.Value
				End If

				If mstrElement2 <> "" Then
					rowData("ELEMENT_2") = mstrElement2
				Else
					rowData("ELEMENT_2") = DBNull.Value
				End If

				If mstrElement3 <> "" Then
					rowData("ELEMENT_3") = mstrElement3
				Else
					rowData("ELEMENT_3") = DBNull.Value
				End If
				' Numeric fields are written without a check, so an unset value is stored as 0
				' rather than NULL.
				rowData("TEST_SEQ") = mintTestSeq
				If mstrBagType <> "" Then
					rowData("BAG_TYPE") = mstrBagType
				Else
					rowData("BAG_TYPE") = DBNull.Value
				End If
				rowData("INNER_PACKAGING_TYPE_ID") = mintInnerPackagingTypeId
				rowData("PER_CARTON") = mintPerCarton
				rowData("PROD_PICK") = mdblProdPick
				rowData("PROD_MARK") = mdblProdMark
				rowData("PROD_DIP") = mdblProdDip
				rowData("PROD_ASSEMBLE") = mdblProdAssemble
				rowData("PROD_KIT") = mdblProdKit
				rowData("PROD_PACK") = mdblProdPack

				'Write the updated dataset to the database table
				intRowsAffected = sdadData.Update(dsData, "Insert")

				' Update returns the number of rows written. The new id is read only after exactly
				' one row was inserted for a record that had no row yet.
				If intRowsAffected = 1 Then
					' Reads the identity value generated on this connection by the insert just
					' made, so that later Retrieve or Delete calls target the new row.
					If blnNewRow Then
						sql = New SqlClient.SqlCommand
						sql.Connection = conn
						sql.CommandText = "SELECT @@IDENTITY"
						mintItemTypeGroupId = Convert.ToInt32(sql.ExecuteScalar())
					End If
				End If
			End Using
			Save = mintItemTypeGroupId
			sdadData = Nothing
			dsData = Nothing

		Catch Excep As Exception
			' The exception is swallowed; callers must compare the return value with 0 and read
			' ErrorMessage.
			mstrErrorMessage = Excep.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)
		End Try
		conn.Close()

	End Function

	''' <summary>
	''' Returns True only when exactly one row has the current id; with no row the fields stay
	''' untouched and the result is False.
	''' </summary>
	Public Function Retrieve() As Boolean
		Dim strSQL As String
		Dim conn As New SqlClient.SqlConnection

		conn.ConnectionString = mstrConnection
		Try
			conn.Open()
			strSQL = "SELECT *" & vbCrLf
			strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_DATA" & vbCrLf
			strSQL = strSQL & " WHERE ITEM_TYPE_GROUP_ID = " & CStr(mintItemTypeGroupId) & vbCrLf
			Dim cmd As New SqlClient.SqlCommand(strSQL, conn)
			Dim sdadData As New SqlClient.SqlDataAdapter
			Dim dsData As New DataSet("dsLookup")
			Dim rowData As DataRow

			sdadData.SelectCommand = cmd
			sdadData.Fill(dsData, "Lookup")

			If dsData.Tables(0).Rows.Count = 1 Then
				rowData = dsData.Tables(0).Rows(0)
				' Values are converted implicitly; a NULL in any of these unchecked columns raises
				' a cast error, which is caught and leaves the result False.
				mintItemTypeGroupId = rowData("ITEM_TYPE_GROUP_ID")
				mstrCompany = rowData("COMPANY")
				mstrDKI = rowData("DYNAMIC_ITEM")
				mstrItemType = rowData("ITEM_TYPE")
				' A NULL column clears the field's previous value.
				If Not rowData.IsNull("ELEMENT_1") Then
					mstrElement1 = rowData("ELEMENT_1")
				Else
					mstrElement1 = Nothing
				End If
				If Not rowData.IsNull("ELEMENT_2") Then
					mstrElement2 = rowData("ELEMENT_2")
				Else
					mstrElement2 = Nothing
				End If
				If Not rowData.IsNull("ELEMENT_3") Then
					mstrElement3 = rowData("ELEMENT_3")
				Else
					mstrElement3 = Nothing
				End If
				mintTestSeq = rowData("TEST_SEQ")
				If Not rowData.IsNull("BAG_TYPE") Then
					mstrBagType = rowData("BAG_TYPE")
				Else
					mstrBagType = Nothing
				End If
				mintInnerPackagingTypeId = rowData("INNER_PACKAGING_TYPE_ID")
				mintPerCarton = rowData("PER_CARTON")
				mdblProdPick = rowData("PROD_PICK")
				mdblProdMark = rowData("PROD_MARK")
				mdblProdDip = rowData("PROD_DIP")
				mdblProdAssemble = rowData("PROD_ASSEMBLE")
				mdblProdKit = rowData("PROD_KIT")
				mdblProdPack = rowData("PROD_PACK")
				Retrieve = True
			End If
			sdadData = Nothing
			dsData = Nothing

		Catch Excep As Exception
			mstrErrorMessage = Excep.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)
		End Try
		conn.Close()

	End Function

	''' <summary>
	''' Returns the number of rows removed, 0 when none matched or on error; the fields keep their
	''' values, so a later Save finds no row and inserts one with a new id.
	''' </summary>
	Public Function Delete() As Integer
		Dim strSQL As String
		Dim conn As New SqlClient.SqlConnection

		conn.ConnectionString = mstrConnection
		Try
			conn.Open()
			strSQL = "DELETE" & vbCrLf
			strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_DATA" & vbCrLf
			strSQL = strSQL & " WHERE ITEM_TYPE_GROUP_ID = " & CStr(mintItemTypeGroupId) & vbCrLf
			Dim cmd As New SqlClient.SqlCommand(strSQL, conn)

			Delete = cmd.ExecuteNonQuery()

		Catch Excep As Exception
			mstrErrorMessage = Excep.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)
		End Try
		conn.Close()

	End Function

	''' <summary>
	''' Read by Save, Retrieve and Delete each time they build a connection; the shared methods use
	''' the logon's connect string instead.
	''' </summary>
	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(ByVal Value As String)
			mstrConnection = Value
		End Set
	End Property

	''' <summary>
	''' Its only effect is to echo caught error messages to the console.
	''' </summary>
	Public Property Testing() As Boolean
		Get
			Testing = mblnTesting
		End Get
		Set(ByVal Value As Boolean)
			mblnTesting = Value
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
	''' Selects the row that Save, Retrieve and Delete act on; Save overwrites it after an insert.
	''' </summary>
	Public Property ItemTypeGroupId() As Integer
		Get
			ItemTypeGroupId = mintItemTypeGroupId
		End Get
		Set(ByVal Value As Integer)
			mintItemTypeGroupId = Value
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

	Public Property DKI() As String
		Get
			DKI = mstrDKI
		End Get
		Set(ByVal Value As String)
			mstrDKI = Value
		End Set
	End Property

	Public Property ItemType() As String
		Get
			ItemType = mstrItemType
		End Get
		Set(ByVal Value As String)
			mstrItemType = Value
		End Set
	End Property

	Public Property Element1() As String
		Get
			Element1 = mstrElement1
		End Get
		Set(ByVal Value As String)
			mstrElement1 = Value
		End Set
	End Property

	Public Property Element2() As String
		Get
			Element2 = mstrElement2
		End Get
		Set(ByVal Value As String)
			mstrElement2 = Value
		End Set
	End Property

	Public Property Element3() As String
		Get
			Element3 = mstrElement3
		End Get
		Set(ByVal Value As String)
			mstrElement3 = Value
		End Set
	End Property

	Public Property TestSeq() As Integer
		Get
			TestSeq = mintTestSeq
		End Get
		Set(ByVal Value As Integer)
			mintTestSeq = Value
		End Set
	End Property

	Public Property BagType() As String
		Get
			BagType = mstrBagType
		End Get
		Set(ByVal Value As String)
			mstrBagType = Value
		End Set
	End Property

	Public Property InnerPackagingTypeId() As Integer
		Get
			InnerPackagingTypeId = mintInnerPackagingTypeId
		End Get
		Set(ByVal Value As Integer)
			mintInnerPackagingTypeId = Value
		End Set
	End Property

	Public Property PerCarton() As Integer
		Get
			PerCarton = mintPerCarton
		End Get
		Set(ByVal Value As Integer)
			mintPerCarton = Value
		End Set
	End Property

	Public Property ProdPick() As Double
		Get
			ProdPick = mdblProdPick
		End Get
		Set(ByVal Value As Double)
			mdblProdPick = Value
		End Set
	End Property

	Public Property ProdMark() As Double
		Get
			ProdMark = mdblProdMark
		End Get
		Set(ByVal Value As Double)
			mdblProdMark = Value
		End Set
	End Property

	Public Property ProdDip() As Double
		Get
			ProdDip = mdblProdDip
		End Get
		Set(ByVal Value As Double)
			mdblProdDip = Value
		End Set
	End Property

	Public Property ProdAssemble() As Double
		Get
			ProdAssemble = mdblProdAssemble
		End Get
		Set(ByVal Value As Double)
			mdblProdAssemble = Value
		End Set
	End Property

	Public Property ProdKit() As Double
		Get
			ProdKit = mdblProdKit
		End Get
		Set(ByVal Value As Double)
			mdblProdKit = Value
		End Set
	End Property

	Public Property ProdPack() As Double
		Get
			ProdPack = mdblProdPack
		End Get
		Set(ByVal Value As Double)
			mdblProdPack = Value
		End Set
	End Property


#End Region

#Region " Public Operations "

	''' <summary>
	''' Returns every row for the logon's company ordered by TEST_SEQ, or Nothing when there are
	''' none or when the query fails. The Open call sits outside the Try, so a connection failure
	''' reaches the caller as an exception.
	''' </summary>
	Public Shared Function FetchAll(ByVal dl As clsDatabaseLogon) As DataSet

		Dim strSQL As String
		Dim conn As New SqlClient.SqlConnection

		FetchAll = Nothing
		conn.ConnectionString = dl.ConnectString
		conn.Open()
		Try
			strSQL = "SELECT *" & vbCrLf
			strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_DATA" & vbCrLf
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
			strSQL = strSQL & " ORDER BY TEST_SEQ"
			Dim cmd As New SqlClient.SqlCommand(strSQL, conn)
			' A Nothing company code is sent as an empty string, which matches only rows whose
			' COMPANY is empty.
			cmd.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
			Dim sdadData As New SqlClient.SqlDataAdapter
			Dim dsData As New DataSet("dsLookup")

			sdadData.SelectCommand = cmd
			sdadData.Fill(dsData, "Lookup")

			If dsData.Tables(0).Rows.Count > 0 Then
				FetchAll = dsData
			End If
			sdadData = Nothing
			dsData = Nothing

		Catch Excep As Exception
			' Outside test mode the error is silent and the caller receives Nothing.
			If dl.TestMode Then
				MessageBox.Show("Testing Error:" & vbCrLf & Excep.Message, "clsItemTypeGroup:FetchAll", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
		End Try
		conn.Close()

	End Function

	''' <summary>
	''' strElements(0) is the item type to search for; the later entries are checked against
	''' ELEMENT_1 to ELEMENT_3 of each candidate row. The While loop runs at most two passes: first
	''' one query with the item type as given, then, if nothing matched, one query per stored prefix
	''' that the item type starts with, with that prefix removed. The result is the matching row, or
	''' Nothing.
	''' </summary>
	Public Shared Function MatchItemTypeToGroup(ByVal dl As clsDatabaseLogon, ByVal strDKI As String, ByVal strElements() As String, ByVal blnFirstCharFilter As Boolean, ByVal blnSearchWithoutWildcards As Boolean, ByVal blnPlated As Boolean) As DataRow

		Dim strSQL As String
		Dim intControlCount As Integer
		Dim strStoredItemType As String
		Dim strOrigStoredItemType As String
		Dim dsSuffClass As DataSet
		Dim dsPrefClass As DataSet
		Dim inti As Integer
		Dim j As Integer
		Dim strSearchElement As String
		Dim intNextStartSeq As Integer
		Dim intRowIdx As Integer
		Dim blnPrefixing As Boolean
		Dim blnItemTypeFound As Boolean
		Dim strError As String = ""
		Dim strItemTypePrefix As String
		Dim intItemTypePrefixLength As Integer

		MatchItemTypeToGroup = Nothing
		Dim conn As New SqlClient.SqlConnection

		conn.ConnectionString = dl.ConnectString
		Try
		conn.Open()

		'First, get a list of Item Type Suffixes
		dsSuffClass = ssDatabaseServices.ssGetDataset(dl, strError, "SELECT ITEM_TYPE_PRESUF FROM PCSDBA.M_ITEM_TYPE_PRESUFS WHERE ITEM_TYPE_PRESUF_TYPE = 'S'", "", "", 0)
		dsPrefClass = ssDatabaseServices.ssGetDataset(dl, strError, "SELECT ITEM_TYPE_PRESUF FROM PCSDBA.M_ITEM_TYPE_PRESUFS WHERE ITEM_TYPE_PRESUF_TYPE = 'P'", "", "", 0)
		intNextStartSeq = 1
		blnPrefixing = False
		blnItemTypeFound = False
		' The first pass searches with the unmodified item type; the loop bound of 1 makes j run
		' only once.
		strSearchElement = strElements(0)
		While True
			For j = 0 To (intNextStartSeq - 1)
				If blnPrefixing Then
					strItemTypePrefix = dsPrefClass.Tables(0).Rows(j)(0)
					intItemTypePrefixLength = strItemTypePrefix.Length
					' Prefixes the item type does not start with are skipped. For example, prefix
					' "X" and item type "XY10" give the search text "Y10".
					If Not strItemTypePrefix = Left(strElements(0), intItemTypePrefixLength) Then
						Continue For
					End If
					strSearchElement = Right(strElements(0), strElements(0).Length - intItemTypePrefixLength)
				End If
				strSQL = "SELECT ITEM_TYPE_GROUP_ID," & vbCrLf
				strSQL = strSQL & " COMPANY," & vbCrLf
				strSQL = strSQL & " DYNAMIC_ITEM," & vbCrLf
				strSQL = strSQL & " ITEM_TYPE," & vbCrLf
				strSQL = strSQL & " ISNULL(ELEMENT_1,'') AS ELEMENT_1," & vbCrLf
				strSQL = strSQL & " ISNULL(ELEMENT_2,'') AS ELEMENT_2," & vbCrLf
				strSQL = strSQL & " ISNULL(ELEMENT_3,'') AS ELEMENT_3," & vbCrLf
				strSQL = strSQL & " TEST_SEQ," & vbCrLf
				strSQL = strSQL & " BAG_TYPE," & vbCrLf
				strSQL = strSQL & " INNER_PACKAGING_TYPE_ID," & vbCrLf
				strSQL = strSQL & " PER_CARTON," & vbCrLf
				strSQL = strSQL & " PROD_PICK," & vbCrLf
				strSQL = strSQL & " PROD_MARK," & vbCrLf
				strSQL = strSQL & " PROD_DIP," & vbCrLf
				strSQL = strSQL & " PROD_ASSEMBLE," & vbCrLf
				strSQL = strSQL & " PROD_KIT," & vbCrLf
				strSQL = strSQL & " PROD_PACK" & vbCrLf
				strSQL = strSQL & " FROM PCSDBA.M_ITEM_TYPE_DATA" & vbCrLf
				strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
				strSQL = strSQL & " AND DYNAMIC_ITEM = @DKI" & vbCrLf
				' The filter keeps rows whose ITEM_TYPE, cut at the first '[' or '{', is a leading
				' part of the search text, or of the text with '^' put in front, plus rows that
				' start with the search text. For example, stored "AB[x]" has the head "AB", and
				' search "AB7" passes because LEFT('AB7',2) = 'AB'.
				If blnFirstCharFilter Then
					strSQL = strSQL & " AND((" & vbCrLf
					strSQL = strSQL & " CASE CHARINDEX('[',ITEM_TYPE,1) WHEN 0 THEN ITEM_TYPE" & vbCrLf
					strSQL = strSQL & " ELSE LEFT(ITEM_TYPE,CHARINDEX('[',ITEM_TYPE,1)-1)" & vbCrLf
					strSQL = strSQL & " END = LEFT(@SEARCH,len(CASE CHARINDEX('[',ITEM_TYPE,1) WHEN 0 THEN ITEM_TYPE" & vbCrLf
					strSQL = strSQL & " ELSE LEFT(ITEM_TYPE,CHARINDEX('[',ITEM_TYPE,1)-1)" & vbCrLf
					strSQL = strSQL & " END))" & vbCrLf
					strSQL = strSQL & " )" & vbCrLf
					strSQL = strSQL & " OR(" & vbCrLf
					strSQL = strSQL & " CASE CHARINDEX('{',ITEM_TYPE,1) WHEN 0 THEN ITEM_TYPE" & vbCrLf
					strSQL = strSQL & " ELSE LEFT(ITEM_TYPE,CHARINDEX('{',ITEM_TYPE,1)-1)" & vbCrLf
					strSQL = strSQL & " END = LEFT(@SEARCH,len(CASE CHARINDEX('{',ITEM_TYPE,1) WHEN 0 THEN ITEM_TYPE" & vbCrLf
					strSQL = strSQL & " ELSE LEFT(ITEM_TYPE,CHARINDEX('{',ITEM_TYPE,1)-1)" & vbCrLf
					strSQL = strSQL & " END))" & vbCrLf
					strSQL = strSQL & " )" & vbCrLf
					strSQL = strSQL & " OR(" & vbCrLf
					strSQL = strSQL & " CASE CHARINDEX('[',ITEM_TYPE,1) WHEN 0 THEN ITEM_TYPE" & vbCrLf
					strSQL = strSQL & " ELSE LEFT(ITEM_TYPE,CHARINDEX('[',ITEM_TYPE,1)-1)" & vbCrLf
					strSQL = strSQL & " END = LEFT('^' + @SEARCH,len(CASE CHARINDEX('[',ITEM_TYPE,1) WHEN 0 THEN ITEM_TYPE" & vbCrLf
					strSQL = strSQL & " ELSE LEFT(ITEM_TYPE,CHARINDEX('[',ITEM_TYPE,1)-1)" & vbCrLf
					strSQL = strSQL & " END))" & vbCrLf
					strSQL = strSQL & " )" & vbCrLf
					strSQL = strSQL & " OR(" & vbCrLf
					strSQL = strSQL & " ITEM_TYPE LIKE @SEARCH + '%'"
					strSQL = strSQL & " )" & vbCrLf
					strSQL = strSQL & " OR(" & vbCrLf
					strSQL = strSQL & " ITEM_TYPE LIKE '^' + @SEARCH + '%'"
					strSQL = strSQL & " ))" & vbCrLf
					' The longest head is ordered first, so more specific item types are tested
					' before shorter ones; TEST_SEQ breaks ties.
					strSQL = strSQL & " ORDER BY LEN(CASE CHARINDEX('[',ITEM_TYPE,1) WHEN 0 THEN ITEM_TYPE" & vbCrLf
					strSQL = strSQL & " ELSE LEFT(ITEM_TYPE,CHARINDEX('[',ITEM_TYPE,1)-1)" & vbCrLf
					strSQL = strSQL & " END) DESC," & vbCrLf
					strSQL = strSQL & " TEST_SEQ"
				Else
					strSQL = strSQL & " ORDER BY TEST_SEQ"
				End If
				Dim cmd As New SqlClient.SqlCommand(strSQL, conn)
				cmd.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
				cmd.Parameters.AddWithValue("@DKI", If(strDKI, ""))
				cmd.Parameters.AddWithValue("@SEARCH", If(strSearchElement, ""))
				Dim sdadData As New SqlClient.SqlDataAdapter
				Dim dsData As New DataSet("dsLookup")

				sdadData.SelectCommand = cmd
				sdadData.Fill(dsData, "Lookup")

				If dsData.Tables(0).Rows.Count > 0 Then
					For intRowIdx = 0 To dsData.Tables(0).Rows.Count - 1
						Dim rowData As DataRow = dsData.Tables(0).Rows(intRowIdx)
						If rowData("item_type_group_id") = 18553 Then
							Console.WriteLine(rowData("ITEM_TYPE"))
						End If
						strStoredItemType = CStr(rowData("ITEM_TYPE"))
						strOrigStoredItemType = strStoredItemType
						' A stored type ending in "§" is tested once per suffix row, with each "§"
						' replaced by that suffix. With 3 suffix rows, "AB§" is tried as AB plus
						' each suffix in turn; any other type is tried once as stored.
						If Right(strStoredItemType, 1) = "§" Then
							intControlCount = dsSuffClass.Tables(0).Rows.Count
						Else
							intControlCount = 1
						End If
						For inti = 0 To (intControlCount - 1)
							If Right(strOrigStoredItemType, 1) = "§" Then
								strStoredItemType = Replace(strOrigStoredItemType, "§", CStr(dsSuffClass.Tables(0).Rows(inti)(0)))
							End If
							If ssStringMeetsDatabaseFieldCriteria(strSearchElement, strStoredItemType, "", blnSearchWithoutWildcards) Then
								' When not plated, an array of two entries checks only entry 1
								' against ELEMENT_1. Larger arrays skip entry 1: they check entry
								' 2 against ELEMENT_2, then entry 3 against ELEMENT_3 when a
								' fourth entry exists. When plated, entries 1, 2 and 3 are checked
								' in order, stopping at the array's last entry.
								If Not blnPlated Then
									If strElements.Length = 2 Then
										If ssStringMeetsDatabaseFieldCriteria(strElements(1), CStr(rowData("ELEMENT_1")), ",", blnSearchWithoutWildcards) Then
											If strElements.GetUpperBound(0) = 1 Then
												MatchItemTypeToGroup = rowData
												blnItemTypeFound = True
												' The first row that passes all checks becomes the
												' result, and the jump skips the remaining rows and
												' suffixes of this query.
												GoTo NextPrefix
											ElseIf ssStringMeetsDatabaseFieldCriteria(strElements(2), CStr(rowData("ELEMENT_2")), ",", blnSearchWithoutWildcards) Then
												MatchItemTypeToGroup = rowData
												blnItemTypeFound = True
												GoTo NextPrefix
											End If
										End If
									Else
										If ssStringMeetsDatabaseFieldCriteria(strElements(2), CStr(rowData("ELEMENT_2")), ",", blnSearchWithoutWildcards) Then
											If strElements.GetUpperBound(0) = 2 Then
												MatchItemTypeToGroup = rowData
												blnItemTypeFound = True
												GoTo NextPrefix
											ElseIf ssStringMeetsDatabaseFieldCriteria(strElements(3), CStr(rowData("ELEMENT_3")), ",", blnSearchWithoutWildcards) Then
												MatchItemTypeToGroup = rowData
												blnItemTypeFound = True
												GoTo NextPrefix
											End If
										End If
									End If
								Else
									If ssStringMeetsDatabaseFieldCriteria(strElements(1), CStr(rowData("ELEMENT_1")), ",", blnSearchWithoutWildcards) Then
										If strElements.GetUpperBound(0) = 1 Then
											MatchItemTypeToGroup = rowData
											blnItemTypeFound = True
											GoTo NextPrefix
										ElseIf ssStringMeetsDatabaseFieldCriteria(strElements(2), CStr(rowData("ELEMENT_2")), ",", blnSearchWithoutWildcards) Then
											If strElements.GetUpperBound(0) = 2 Then
												MatchItemTypeToGroup = rowData
												blnItemTypeFound = True
												GoTo NextPrefix
											ElseIf ssStringMeetsDatabaseFieldCriteria(strElements(3), CStr(rowData("ELEMENT_3")), ",", blnSearchWithoutWildcards) Then
												MatchItemTypeToGroup = rowData
												blnItemTypeFound = True
												GoTo NextPrefix
											End If
										End If
									End If
								End If
							End If
						Next
					Next
				End If
NextPrefix:
				sdadData = Nothing
				dsData = Nothing
			Next
			' A match in either pass ends the search; otherwise the loop ends after the prefix
			' pass, whether or not it matched.
			If blnItemTypeFound Then
				Exit While
			End If
			If blnPrefixing Then
				Exit While
			End If
			' The second pass runs the query once per prefix row (none when no prefixes are stored).
			If dsPrefClass Is Nothing Then Exit While
			' The prefix count becomes the bound of the j loop, so each prefix row gets its own
			' query.
			intNextStartSeq = dsPrefClass.Tables(0).Rows.Count
			blnPrefixing = True
		End While
		Catch Excep As Exception
			' Errors are swallowed, and the caller receives whatever row had matched before the
			' error, or Nothing.
			If dl.TestMode Then
				MessageBox.Show("Testing Error:" & vbCrLf & Excep.Message, "clsItemTypeGroup:MatchItemTypeToGroup", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
			End If
		End Try
		conn.Close()

	End Function


	''' <summary>
	''' Fields start at their defaults, ids 0 and strings Nothing. Save on a fresh object therefore
	''' returns 0 until Company, DKI and ItemType are set.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub

#End Region
End Class
