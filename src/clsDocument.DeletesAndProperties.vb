' Gives the document object its database lookups, its delete routines and its public state. Each
' lookup and delete opens its own SqlConnection from the connection string in mdl and runs its SQL
' on it, so no two calls share a connection or a transaction. The lookups return an empty string
' or 0 when nothing is found or an error is caught. On an error they also write mstrImportStatus,
' mintReturnCode and mstrErrorMessage, which callers read back through the ImportStatus,
' ReturnCode and ErrorMessage properties. The delete methods report through their Boolean result
' and mstrErrorMessage. The properties are plain accessors over the class's fields, apart from a
' few that derive a value or fall back to another one.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Partial Public Class clsDocument
	'=========================
	'PRIVATE GLOBAL VARIABLES
	'=========================
	
	'=== MAIN VARIABLES ===
	
	'-----------------------------
	
	'---------------------------
	'Dream 7 Requirement
	'---------------------------
	
	Private Function GetYearAndPeriod(ByRef dtWhen As Date) As String
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		'PURPOSE: Read Database to retrieve an Year and Period
		'ACCEPTS: Date
		'RETURNS: Year and Period
		'''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
		GetYearAndPeriod = ""
		
		' The result is one string: the period's YEARCODE and PERIOD joined by a colon, or "" when
		' no period matches or the query fails. A caller that needs the two parts separately must
		' split it on the colon.
		Dim strSelect As String
		Dim cnYearAndPeriod As SqlConnection = New SqlConnection
		mstrErrorMessage = ""
		
		cnYearAndPeriod.ConnectionString = mdl.ConnectString
		' The Try below starts after Open, so its Catch and the failure codes it sets apply to
		' building, running and reading the query.
		cnYearAndPeriod.Open()
		
		Try
			' mdl.DreamVersion picks the schema. Zero reads DSDBA.PERIOD, and any other value
			' reads SQSDBA.M_PERIOD. From version 300 up, that query is also limited to the
			' document's company.
			If mdl.DreamVersion <> 0 Then
				' TOP 1 with ORDER BY PERIODEND ascending yields the earliest period whose end is
				' on or after the date. Example: with periods ending 31 Jan and 28 Feb and a date
				' of 15 Feb, January is skipped because its end is before the date, and February's
				' row is returned.
				strSelect = "SELECT TOP 1 YEARCODE + ':' + PERIOD"
				strSelect = strSelect & " FROM SQSDBA.M_PERIOD"
				' The date goes into the SQL as yyyyMMdd text, whatever the current culture.
				strSelect = strSelect & " WHERE PERIODEND >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtWhen) & "'"
				strSelect = strSelect & " AND PERIOD IS NOT NULL"
				' Rows whose PERIOD is one of these codes are skipped even when their end date
				' would be the earliest match, so the next period that passes the filter is
				' returned instead.
				strSelect = strSelect & " AND PERIOD NOT IN ('R','00','13','14','15','98','99')"
				' The company filter is only appended from version 300. The parameter is still
				' added to the command in every branch, and the other queries simply do not
				' reference it.
				If mdl.DreamVersion >= 300 Then strSelect = strSelect & " AND COMPANYCODE = @COMPANYCODE" & vbNewLine
				strSelect = strSelect & " ORDER BY PERIODEND"
			Else
				strSelect = "SELECT TOP 1 YEARCODE + ':' + PERIOD"
				strSelect = strSelect & " FROM DSDBA.PERIOD"
				strSelect = strSelect & " WHERE PERIODEND >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtWhen) & "'"
				strSelect = strSelect & " AND PERIOD IS NOT NULL"
				strSelect = strSelect & " AND PERIOD NOT IN ('R','00','13','14','15','98','99')"
				strSelect = strSelect & " ORDER BY PERIODEND"
			End If
			Dim cmdExecute As SqlCommand = New SqlCommand(strSelect, cnYearAndPeriod)
			' A company of Nothing is sent as an empty string, so the version 300 filter then only
			' matches rows whose COMPANYCODE is empty.
			cmdExecute.Parameters.AddWithValue("@COMPANYCODE", If(mstrCompany, ""))
			Dim daDocuments As SqlDataAdapter = New SqlDataAdapter
			Dim dsDocuments As DataSet = New DataSet("dsLookup")
			
			daDocuments.SelectCommand = cmdExecute
			' Fill names the table "YearAndPeriod", but the code reads Tables(0), which is the
			' only table this DataSet holds.
			daDocuments.Fill(dsDocuments, "YearAndPeriod")
			
			' Only the first row is read; with TOP 1 there is never more than one.
			If dsDocuments.Tables(0).Rows.Count > 0 Then
				Dim objRow As DataRow
				objRow = dsDocuments.Tables(0).Rows(0)
				GetYearAndPeriod = CStr(objRow(0))
			End If
			
			'Tidy up
			daDocuments = Nothing
			dsDocuments = Nothing
		Catch exErr As Exception
			' On failure, the status, return code 1860 and the prefixed message are left on the
			' object for the caller, and the function still returns its initial "".
			mstrImportStatus = "Failed"
			mintReturnCode = 1860
			mstrErrorMessage = "(clsDocument.GetYearAndPeriod) " & exErr.Message
			' In test mode the message is also shown in a dialog, which blocks until it is
			' dismissed.
			If mdl.TestMode = True Then
				MessageBox.Show(mstrErrorMessage)
			End If
		End Try
		
		cnYearAndPeriod.Close()
		
	End Function
	
	
	''' <summary>
	''' Looks up the VAT account for a document dated dtDocDate and returns it as a string, or ""
	''' when none is found or the query fails. Version 0 reads a ledger of type X from DSDBA.LEDGERS
	''' without looking at the date. Other versions search the SQSDBA account and tax account tables
	''' for the company.
	''' </summary>
	Private Function GetVATAccount(ByRef dtDocDate As Date) As String
		Dim strSelect As String
		
		GetVATAccount = ""
		
		Dim cnVATAccount As SqlConnection = New SqlConnection
		mstrErrorMessage = ""
		
		cnVATAccount.ConnectionString = mdl.ConnectString
		cnVATAccount.Open()
		
		Try
			' There is no ORDER BY here, so if several ledgers have type X, the value returned is
			' from whichever row SQL Server delivers first.
			If mdl.DreamVersion = 0 Then
				strSelect = "SELECT LEDGER FROM DSDBA.LEDGERS WHERE LEDGER_TYPE = 'X'"
			Else
				' MIN over the whole join with no GROUP BY always returns exactly one row, even
				' when nothing matches. ISNULL then turns the missing account into "", so the row
				' count test below passes and the function returns "" instead of reading a DBNull.
				' When several accounts qualify, MIN picks the lowest account code.
				strSelect = "SELECT ISNULL(MIN(A.ACCOUNT),''),"
				strSelect = strSelect & vbNewLine & " MIN(T.STARTDATE),"
				strSelect = strSelect & vbNewLine & " MIN(T.ENDDATE)"
				strSelect = strSelect & vbNewLine & " FROM SQSDBA.M_ACCOUNT A,"
				strSelect = strSelect & vbNewLine & " SQSDBA.M_TAXACCOUNT T"
				strSelect = strSelect & vbNewLine & " WHERE A.LEDGER IN"
				strSelect = strSelect & vbNewLine & " (SELECT LEDGER"
				strSelect = strSelect & vbNewLine & " FROM SQSDBA.M_LEDGER"
				strSelect = strSelect & vbNewLine & " WHERE TYPE = 'X'"
				Dim dbName As String = mdl.Database

				' A ledger with a NULL COMPANYCODE matches every company, while one with a company
				' set must equal mstrCompany. Example: for company A, ledgers with COMPANYCODE
				' NULL or A qualify and one with B does not. The closing parenthesis ends the
				' ledger subquery.
				strSelect = strSelect & vbNewLine & " AND ISNULL(COMPANYCODE,@COMPANYCODE) = @COMPANYCODE)" & vbNewLine
				' The join conditions sit outside the subquery. They pair each account with its
				' tax account rows on both LEDGER and ACCOUNT, and only tax rows with TAXSTATUS
				' 'O' and AUTOMATIC 'Y' count.
				strSelect = strSelect & " AND A.LEDGER = T.LEDGER"
				strSelect = strSelect & vbNewLine & " AND A.ACCOUNT = T.ACCOUNT"
				strSelect = strSelect & vbNewLine & " AND T.TAXSTATUS = 'O'"
				strSelect = strSelect & vbNewLine & " AND T.AUTOMATIC = 'Y'"
				' Only the end date is compared with the document date, so a tax account whose
				' STARTDATE is after the document date still qualifies.
				strSelect = strSelect & vbNewLine & " AND T.ENDDATE >= '" & FenbeNix.Net.ssDatesAndTimes.ssSQLDateString(dtDocDate) & "'" & vbNewLine
				' With a single aggregate row, this ORDER BY has nothing to reorder. The start and
				' end dates selected with the account are fetched, but only column 0 is returned.
				strSelect = strSelect & " ORDER BY MIN(T.STARTDATE)"
			End If
			Dim cmdExecute As SqlCommand = New SqlCommand(strSelect, cnVATAccount)
			' As in GetYearAndPeriod, a company of Nothing is sent as "", and the version 0 query
			' ignores the parameter.
			cmdExecute.Parameters.AddWithValue("@COMPANYCODE", If(mstrCompany, ""))
			Dim daDocuments As SqlDataAdapter = New SqlDataAdapter
			Dim dsDocuments As DataSet = New DataSet("dsLookup")
			
			daDocuments.SelectCommand = cmdExecute
			daDocuments.Fill(dsDocuments, "Documents")
			
			If dsDocuments.Tables(0).Rows.Count > 0 Then
				Dim objRow As DataRow
				objRow = dsDocuments.Tables(0).Rows(0)
				GetVATAccount = CStr(objRow.Item(0))
			End If
			
			'Tidy up
			daDocuments = Nothing
			dsDocuments = Nothing
		Catch exErr As Exception
			mstrImportStatus = "Failed"
			' Same failure handling as GetYearAndPeriod but with return code 1850, so ReturnCode
			' tells the two lookups apart.
			mintReturnCode = 1850
			mstrErrorMessage = "(clsDocument.GetVATAccount) " & exErr.Message
			If mdl.TestMode = True Then
				MessageBox.Show(mstrErrorMessage)
			End If
		End Try
		
		cnVATAccount.Close()
	End Function
	
	
	''' <summary>
	''' Increments the DOCUMENT_MATCHING counter in DSDBA.SEQUENCES and returns the new value. It
	''' returns 0 when the row is missing, when the update changes a row count other than one, or
	''' when any step throws.
	''' </summary>
	Private Function GetNewMatchNumber() As Long
		'return match to go and add one..save...that gives new match number
		Dim strSelect As String
		Dim objRow As DataRow
		Dim lngNextSeq As Long
		Dim intCount As Integer
		Dim cmdExecute As SqlCommand
		Dim daDocuments As SqlDataAdapter
		Dim dsDocuments As DataSet
		Dim cmdUpdate As SqlCommand
		Dim daUpdate As SqlDataAdapter
		Dim dsUpdate As DataSet
		Dim cbUpdate As SqlCommandBuilder
		
		GetNewMatchNumber = 0
		
		'Open connection to check for match ref
		Dim cnMatchNumber As SqlConnection = New SqlConnection
		mstrErrorMessage = ""
		
		cnMatchNumber.ConnectionString = mdl.ConnectString
		cnMatchNumber.Open()
		
		Try
			
			'Build Select string
			strSelect = "SELECT SEQUENCE_TYPE,"
			strSelect = strSelect & vbNewLine & " SEQUENCE_NO"
			strSelect = strSelect & vbNewLine & " FROM DSDBA.SEQUENCES"
			strSelect = strSelect & vbNewLine & " WHERE SEQUENCE_TYPE = 'DOCUMENT_MATCHING'"
			
			'Build Lookup command
			cmdExecute = New SqlCommand(strSelect, cnMatchNumber)
			daDocuments = New SqlDataAdapter
			dsDocuments = New DataSet("dsLookup")
			daDocuments.SelectCommand = cmdExecute
			
			' The lookup assumes the DOCUMENT_MATCHING row exists. With no row, Rows(0) throws and
			' the Catch returns 0 with return code 1880.
			daDocuments.Fill(dsDocuments, "Lookup")
			objRow = dsDocuments.Tables(0).Rows(0)
			' This first read is overwritten by the second fill below, and that second value is
			' the one the update is based on.
			lngNextSeq = CLng(objRow.Item("SEQUENCE_NO"))
			daDocuments = Nothing
			dsDocuments = Nothing
			
			'Update sequence no
			Using cnUpdateSequence As SqlConnection = cnMatchNumber
				'Build Update command
				cmdUpdate = New SqlCommand(strSelect, cnMatchNumber)
				daUpdate = New SqlDataAdapter
				dsUpdate = New DataSet("dsUpdate")
				daUpdate.SelectCommand = cmdUpdate
				daUpdate.Fill(dsUpdate, "NextSeq")
				objRow = dsUpdate.Tables(0).Rows(0)
				lngNextSeq = CLng(objRow.Item("SEQUENCE_NO"))
				' The builder attaches itself to daUpdate and supplies the UPDATE command when
				' Update is called, so it must be created before that call.
				cbUpdate = New SqlCommandBuilder(daUpdate)
				' Example: a stored SEQUENCE_NO of 41 is written back as 42, and 42 becomes the
				' result.
				objRow.Item("SEQUENCE_NO") = lngNextSeq + 1
				' The new value follows the second fill. By default the builder's UPDATE also
				' matches the values read there. If another process changed the row in between,
				' the update raises a concurrency exception, which is caught below and gives 0.
				intCount = daUpdate.Update(dsUpdate, "NextSeq")
				' Update returns the number of rows it changed. Any count other than one leaves
				' the result at 0.
				If intCount = 1 Then
					GetNewMatchNumber = lngNextSeq + 1
				End If
				daUpdate = Nothing
				dsUpdate = Nothing
			End Using
		Catch exErr As Exception
			mstrImportStatus = "Failed"
			' Return code 1880 marks a failure in this method, whether in the lookup, the fill or
			' the update.
			mintReturnCode = 1880
			mstrErrorMessage = "(clsDocument.GetNewMatchNumber) " & exErr.Message
			If mdl.TestMode = True Then
				MessageBox.Show(mstrErrorMessage)
			End If
		End Try
		
		cnMatchNumber.Close()
	End Function
	''' <summary>
	''' Removes a document's rows table by table on one connection, running each DELETE on its own
	''' with no transaction. It returns True only if every statement it issued ran without an
	''' exception. A failure part way leaves the earlier deletes in place and returns False with
	''' mstrErrorMessage set. Unlike the lookups, it does not touch the status or return code
	''' fields.
	''' </summary>
	Private Function DeleteDocument(ByVal blnIncSurcharges As Boolean, ByVal blnLeaveDocumentHeader As Boolean) As Boolean
		DeleteDocument = False
		mstrErrorMessage = ""
		Dim strDelete As String
		Dim cmdExecute As SqlCommand
		Dim cnWrite As New SqlConnection
		cnWrite.ConnectionString = mdl.ConnectString
		cnWrite.Open()
		Try
			' Surcharge rows are keyed differently from the rest: by company, by the first four
			' characters of mstrDocumentNo as the label, and by the remaining characters converted
			' to an integer. Example: "ABCD000123" gives label "ABCD" and DOCUMENT_NO 123, so
			' leading zeros in the number part do not matter.
			If blnIncSurcharges Then
				strDelete = "DELETE FROM PCSDBA.D_DOCUMENT_SURCHARGES"
				strDelete = strDelete & " WHERE COMPANY = @COMPANY"
				strDelete = strDelete & " AND DOCUMENT_LABEL = @DOCUMENT_LABEL"
				' If the characters from position 5 on are not a valid integer, or the number has
				' fewer than five characters, ToInt32 throws before any delete has run. Nothing is
				' removed and the method returns False.
				strDelete = strDelete & " AND DOCUMENT_NO = " & CStr(System.Convert.ToInt32(Mid(mstrDocumentNo, 5)))
				cmdExecute = New SqlCommand(strDelete, cnWrite)
				cmdExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
				cmdExecute.Parameters.AddWithValue("@DOCUMENT_LABEL", Left(mstrDocumentNo, 4))
				cmdExecute.ExecuteNonQuery()
			End If
			' The remaining tables are matched on the full document number string. The item detail
			' tables are cleared before DOCUMENT_ITEMS, and DOCUMENT_ITEMS before the header; keep
			' that order when adding tables.
			strDelete = "DELETE FROM DSDBA.DOC_ITEM_COMPS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			strDelete = "DELETE FROM DSDBA.SPLIT_DOC_ITEMS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			strDelete = "DELETE FROM DSDBA.DOC_ITEM_BATCHES"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			strDelete = "DELETE FROM DSDBA.DOC_ITEM_ELEMENTS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			strDelete = "DELETE FROM DSDBA.DOCUMENT_ITEMS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			' With blnLeaveDocumentHeader True, the DOCUMENTS row survives with no items under it;
			' only the item-level rows are removed.
			If blnLeaveDocumentHeader = False Then
				strDelete = "DELETE FROM DSDBA.DOCUMENTS"
				strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
				cmdExecute = New SqlCommand(strDelete, cnWrite)
				cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
				cmdExecute.ExecuteNonQuery()
			End If
			
			DeleteDocument = True
		Catch exErr As Exception
			mstrErrorMessage = "(clsDocument.DeleteDocument) " & exErr.Message
			If mdl.TestMode = True Then
				MessageBox.Show(mstrErrorMessage)
			End If
		End Try
		cmdExecute = Nothing
		cnWrite.Close()
	End Function
	''' <summary>
	''' Public counterpart of DeleteDocument for a different set of tables: surcharges,
	''' PCSDBA.D_DOCUMENT_SUBITEMS, DOCUMENT_ITEMS, PCSDBA.STA_STOCK_TRANSACTIONS and the header. It
	''' leaves DOC_ITEM_COMPS, SPLIT_DOC_ITEMS, DOC_ITEM_BATCHES and DOC_ITEM_ELEMENTS alone. Called
	''' with no arguments, it deletes the surcharges and the header as well.
	''' </summary>
	Public Function DeleteSeafoodDocument(Optional ByVal blnDeleteSurchargesAsWell As Boolean = True, Optional ByVal blnLeaveDocumentHeaders As Boolean = False) As Boolean
		DeleteSeafoodDocument = False
		mstrErrorMessage = ""
		Dim strDelete As String
		Dim cmdExecute As SqlCommand
		Dim cnWrite As New SqlConnection
		cnWrite.ConnectionString = mdl.ConnectString
		cnWrite.Open()
		Try
			If blnDeleteSurchargesAsWell Then
				strDelete = "DELETE FROM PCSDBA.D_DOCUMENT_SURCHARGES"
				strDelete = strDelete & " WHERE COMPANY = @COMPANY"
				strDelete = strDelete & " AND DOCUMENT_LABEL = @DOCUMENT_LABEL"
				' Same label and integer split as in DeleteDocument. A number whose tail is not an
				' integer fails here, before anything is deleted.
				strDelete = strDelete & " AND DOCUMENT_NO = " & CStr(System.Convert.ToInt32(Mid(mstrDocumentNo, 5)))
				cmdExecute = New SqlCommand(strDelete, cnWrite)
				cmdExecute.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
				cmdExecute.Parameters.AddWithValue("@DOCUMENT_LABEL", Left(mstrDocumentNo, 4))
				cmdExecute.ExecuteNonQuery()
			End If
			strDelete = "DELETE FROM PCSDBA.D_DOCUMENT_SUBITEMS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			
			strDelete = "DELETE FROM DSDBA.DOCUMENT_ITEMS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			
			' Stock transaction rows are removed after the items and before the header. Like the
			' other statements, this one runs outside any transaction, so a failure here leaves
			' the items already gone and returns False.
			strDelete = "DELETE FROM PCSDBA.STA_STOCK_TRANSACTIONS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			
			If blnLeaveDocumentHeaders = False Then
				strDelete = "DELETE FROM DSDBA.DOCUMENTS"
				strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
				cmdExecute = New SqlCommand(strDelete, cnWrite)
				cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
				cmdExecute.ExecuteNonQuery()
			End If
			
			DeleteSeafoodDocument = True
		Catch exErr As Exception
			mstrErrorMessage = "(clsDocument.DeleteSeafoodDocument) " & exErr.Message
			If mdl.TestMode = True Then
				MessageBox.Show(mstrErrorMessage)
			End If
		End Try
		cmdExecute = Nothing
		cnWrite.Close()
	End Function
	''' <summary>
	''' Removes only the DOCUMENT_ITEMS rows for mstrDocumentNo and keeps the header, the surcharges
	''' and every detail table. On the success path the connection is closed inside the Try, right
	''' after the delete.
	''' </summary>
	Public Function DeleteDocumentItems() As Boolean
		DeleteDocumentItems = False
		Dim strDelete As String
		Dim cmdExecute As SqlCommand
		Dim cnWrite As New SqlConnection
		mstrErrorMessage = ""
		
		cnWrite.ConnectionString = mdl.ConnectString
		cnWrite.Open()
		
		Try
			strDelete = "DELETE FROM DSDBA.DOCUMENT_ITEMS"
			strDelete = strDelete & " WHERE DOCUMENT_NO = @DOCUMENT_NO"
			cmdExecute = New SqlCommand(strDelete, cnWrite)
			cmdExecute.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
			cmdExecute.ExecuteNonQuery()
			cnWrite.Close()
			
			DeleteDocumentItems = True
		Catch exErr As Exception
			mstrErrorMessage = "(clsDocument.DeleteDocumentItems) " & exErr.Message
			If mdl.TestMode = True Then
				MessageBox.Show(mstrErrorMessage)
			End If
		End Try
	End Function
	
	
	Public Property ForceUpdateNotNew() As Boolean
		Get
			ForceUpdateNotNew = mblnForceUpdateNotNew
		End Get
		Set(ByVal Value As Boolean)
			mblnForceUpdateNotNew = Value
		End Set
	End Property
	Public Property ImportVersion() As String
		Get
			ImportVersion = mstrImportVersion
		End Get
		Set(ByVal Value As String)
			mstrImportVersion = Value
		End Set
	End Property
	''' <summary>
	''' The lookups set this to "Failed" on error; nothing in this file sets any other value.
	''' </summary>
	Public Property ImportStatus() As String
		Get
			ImportStatus = mstrImportStatus
		End Get
		Set(ByVal Value As String)
			mstrImportStatus = Value
		End Set
	End Property
	''' <summary>
	''' A Short over mintReturnCode. The lookups set 1850, 1860 or 1880 on failure, and the delete
	''' methods leave it unchanged.
	''' </summary>
	Public Property ReturnCode() As Short
		Get
			ReturnCode = mintReturnCode
		End Get
		Set(ByVal Value As Short)
			mintReturnCode = Value
		End Set
	End Property
	''' <summary>
	''' Each database method in this file clears mstrErrorMessage on entry, so it holds only the
	''' last call's failure, prefixed with the class and method name.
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
	''' mdl must be set before any lookup or delete runs, since they read its ConnectString,
	''' DreamVersion and TestMode.
	''' </summary>
	Public Property DatabaseLogon() As clsDatabaseLogon
		Get
			DatabaseLogon = mdl
		End Get
		Set(ByVal Value As clsDatabaseLogon)
			mdl = Value
		End Set
	End Property
	Public Property Quicksave() As Boolean
		Get
			Quicksave = mblnQuicksave
		End Get
		Set(ByVal Value As Boolean)
			mblnQuicksave = Value
		End Set
	End Property
	Public Property InsertAsAuthorised() As Boolean
		Get
			InsertAsAuthorised = mblnInsertAsAuthorised
		End Get
		Set(ByVal Value As Boolean)
			mblnInsertAsAuthorised = Value
		End Set
	End Property
	
	Public Property UnPricedReq() As Boolean
		Get
			UnPricedReq = mblnUnpricedRQ
		End Get
		Set(ByVal Value As Boolean)
			mblnUnpricedRQ = Value
		End Set
	End Property
	Public Property ImportingFromFile() As Boolean
		Get
			ImportingFromFile = mblnImportingFromFile
		End Get
		Set(ByVal Value As Boolean)
			mblnImportingFromFile = Value
		End Set
	End Property
	Public Property AccAddressID() As Integer
		Get
			AccAddressID = mintAccAddressID
		End Get
		Set(ByVal Value As Integer)
			mintAccAddressID = Value
		End Set
	End Property
	Public Property InvAddressID() As Integer
		Get
			InvAddressID = mintInvAddressID
		End Get
		Set(ByVal Value As Integer)
			mintInvAddressID = Value
		End Set
	End Property
	Public Property DelAddressID() As Integer
		Get
			DelAddressID = mintDelAddressID
		End Get
		Set(ByVal Value As Integer)
			mintDelAddressID = Value
		End Set
	End Property
	Public Property UseClientAccountAddress() As Boolean
		Get
			UseClientAccountAddress = mblnUseClientAccountAddress
		End Get
		Set(ByVal Value As Boolean)
			mblnUseClientAccountAddress = Value
		End Set
	End Property
	Public Property UseClientDeliveryAddress() As Boolean
		Get
			UseClientDeliveryAddress = mblnUseClientDeliveryAddress
		End Get
		Set(ByVal Value As Boolean)
			mblnUseClientDeliveryAddress = Value
		End Set
	End Property
	Public Property UsingDK() As Boolean
		Get
			UsingDK = mblnUsingDK
		End Get
		Set(ByVal Value As Boolean)
			mblnUsingDK = Value
		End Set
	End Property
	Public Property ExistingCreateDate() As Date
		Get
			ExistingCreateDate = mdtExistingCreateDate
		End Get
		Set(ByVal Value As Date)
			mdtExistingCreateDate = Value
		End Set
	End Property
	Public Property ExistingCreator() As String
		Get
			ExistingCreator = mstrExistingCreator
		End Get
		Set(ByVal Value As String)
			mstrExistingCreator = Value
		End Set
	End Property
	Public Property SeafoodDKDocument() As Boolean
		Get
			SeafoodDKDocument = mblnSeafoodDKDocument
		End Get
		Set(ByVal Value As Boolean)
			mblnSeafoodDKDocument = Value
		End Set
	End Property
	Public Property SkipReturnToStock() As Boolean
		Get
			SkipReturnToStock = mblnSkipReturnToStock
		End Get
		Set(ByVal Value As Boolean)
			mblnSkipReturnToStock = Value
		End Set
	End Property
	''' <summary>
	''' DataTable is a reference type, so the setter stores the caller's table itself; later changes
	''' made through either reference are seen by both.
	''' </summary>
	Public Property ReturnToStockDataTable() As DataTable
		Get
			ReturnToStockDataTable = mdtReturnToStockDataTable
		End Get
		Set(ByVal Value As DataTable)
			mdtReturnToStockDataTable = Value
		End Set
	End Property
	Public Property cPrototype() As clsPrototype
		Get
			cPrototype = mcPrototype
		End Get
		Set(ByVal Value As clsPrototype)
			mcPrototype = Value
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
	Public Property DocumentType() As String
		Get
			DocumentType = mstrDocType
		End Get
		Set(ByVal Value As String)
			mstrDocType = Value
		End Set
	End Property
	Public Property DocumentTitle() As String
		Get
			DocumentTitle = mstrDocTitle
		End Get
		Set(ByVal Value As String)
			mstrDocTitle = Value
		End Set
	End Property
	Public Property Prototype() As Short
		Get
			Prototype = mintPrototype
		End Get
		Set(ByVal Value As Short)
			mintPrototype = Value
		End Set
	End Property
	''' <summary>
	''' When no label has been set, the getter falls back to the first four characters of the
	''' document number, the same slice the surcharge deletes use. VB compares Nothing equal to "",
	''' so an unset label also falls back. Example: with no label and number "ABCD000123" it returns
	''' "ABCD"; with neither set it returns "".
	''' </summary>
	Public Property DocumentLabel() As String
		Get
			If mstrDocLabel = "" Then
				DocumentLabel = Left(mstrDocumentNo, 4)
			Else
				DocumentLabel = mstrDocLabel
			End If
		End Get
		Set(ByVal Value As String)
			mstrDocLabel = Value
		End Set
	End Property
	''' <summary>
	''' DocumentNumber is the key for every delete in this file. The surcharge deletes expect four
	''' label characters followed by an integer.
	''' </summary>
	Public Property DocumentNumber() As String
		Get
			DocumentNumber = mstrDocumentNo
		End Get
		Set(ByVal Value As String)
			mstrDocumentNo = Value
		End Set
	End Property
	Public Property DocumentDate() As Date
		Get
			DocumentDate = mdtDocDate
		End Get
		Set(ByVal Value As Date)
			mdtDocDate = Value
		End Set
	End Property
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
	Public Property AuthDate() As Date
		Get
			AuthDate = mdtAuthDate
		End Get
		Set(ByVal Value As Date)
			mdtAuthDate = Value
		End Set
	End Property
	Public Property AuthUser() As String
		Get
			AuthUser = mstrAuthUser
		End Get
		Set(ByVal Value As String)
			mstrAuthUser = Value
		End Set
	End Property
	Public Property CancelDate() As Date
		Get
			CancelDate = mdtCancelDate
		End Get
		Set(ByVal Value As Date)
			mdtCancelDate = Value
		End Set
	End Property
	Public Property CancelUser() As String
		Get
			CancelUser = mstrCancelUser
		End Get
		Set(ByVal Value As String)
			mstrCancelUser = Value
		End Set
	End Property
	Public Property CancelReason() As String
		Get
			CancelReason = mstrCancelReason
		End Get
		Set(ByVal Value As String)
			mstrCancelReason = Value
		End Set
	End Property
	Public Property CopiesPrinted() As Short
		Get
			CopiesPrinted = mshtCopiesPrinted
		End Get
		Set(ByVal Value As Short)
			mshtCopiesPrinted = Value
		End Set
	End Property
	Public Property TradeDiscount() As Double
		Get
			TradeDiscount = mdblTradeDiscount
		End Get
		Set(ByVal Value As Double)
			mdblTradeDiscount = Value
		End Set
	End Property
	Public Property DocStatus() As String
		Get
			DocStatus = mstrDocStatus
		End Get
		Set(ByVal Value As String)
			mstrDocStatus = Value
		End Set
	End Property
	Public Property InvStatus() As String
		Get
			InvStatus = mstrInvStatus
		End Get
		Set(ByVal Value As String)
			mstrInvStatus = Value
		End Set
	End Property
	Public Property AccountingDocNum() As String
		Get
			AccountingDocNum = mstrAccountingDocNum
		End Get
		Set(ByVal Value As String)
			mstrAccountingDocNum = Value
		End Set
	End Property
	Public Property PostedDate() As Date
		Get
			PostedDate = mdtPostedDate
		End Get
		Set(ByVal Value As Date)
			mdtPostedDate = Value
		End Set
	End Property
	''' <summary>
	''' Matched has no setter here, so callers can only read it.
	''' </summary>
	Public ReadOnly Property Matched() As String
		Get
			Matched = mstrMatched
		End Get
	End Property
	Public Property ParentDocumentNumber() As String
		Get
			ParentDocumentNumber = mstrParentDoc
		End Get
		Set(ByVal Value As String)
			mstrParentDoc = Value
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
			Division = mstrDiv
		End Get
		Set(ByVal Value As String)
			mstrDiv = Value
		End Set
	End Property
	Public Property DeliveryDate() As Date
		Get
			DeliveryDate = mdtDeliveryDate
		End Get
		Set(ByVal Value As Date)
			mdtDeliveryDate = Value
		End Set
	End Property
	Public Property DueDate() As Date
		Get
			DueDate = mdtDueDate
		End Get
		Set(ByVal Value As Date)
			mdtDueDate = Value
		End Set
	End Property
	Public Property OverrideVatCode() As String
		Get
			OverrideVatCode = mstrOverrideVatCode
		End Get
		Set(ByVal Value As String)
			mstrOverrideVatCode = Value
		End Set
	End Property
	''' <summary>
	''' VatCode1 to VatCode3 map to indexes 0 to 2 of mstrVATCodeRate.
	''' </summary>
	Public Property VatCode1() As String
		Get
			VatCode1 = mstrVATCodeRate(0)
		End Get
		Set(ByVal Value As String)
			mstrVATCodeRate(0) = Value
		End Set
	End Property
	Public Property VatCode2() As String
		Get
			VatCode2 = mstrVATCodeRate(1)
		End Get
		Set(ByVal Value As String)
			mstrVATCodeRate(1) = Value
		End Set
	End Property
	Public Property VatCode3() As String
		Get
			VatCode3 = mstrVATCodeRate(2)
		End Get
		Set(ByVal Value As String)
			mstrVATCodeRate(2) = Value
		End Set
	End Property
	''' <summary>
	''' DocumentReference is slot 0 of mstrReference, and Reference1 to Reference6 are slots 1 to 6,
	''' so the array needs at least seven elements.
	''' </summary>
	Public Property DocumentReference() As String
		Get
			DocumentReference = mstrReference(0)
		End Get
		Set(ByVal Value As String)
			mstrReference(0) = Value
		End Set
	End Property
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
	
	Public Property DocAddress() As clsAddress
		Get
			DocAddress = mpaDocAddress
		End Get
		Set(ByVal Value As clsAddress)
			mpaDocAddress = Value
		End Set
	End Property
	
	Public Property DelAddress() As clsAddress
		Get
			DelAddress = mpaDelyAddress
		End Get
		Set(ByVal Value As clsAddress)
			mpaDelyAddress = Value
		End Set
	End Property
	
	Public Property InvAddress() As clsAddress
		Get
			InvAddress = mpaInvAddress
		End Get
		Set(ByVal Value As clsAddress)
			mpaInvAddress = Value
		End Set
	End Property
	Public Property ExtComments() As String
		Get
			ExtComments = mstrComments
		End Get
		Set(ByVal Value As String)
			mstrComments = Value
		End Set
	End Property
	Public Property IntComments() As String
		Get
			IntComments = mstrInternalComments
		End Get
		Set(ByVal Value As String)
			mstrInternalComments = Value
		End Set
	End Property
	Public Property DynamicKitting() As String
		Get
			DynamicKitting = mstrDynamicKitting
		End Get
		Set(ByVal Value As String)
			mstrDynamicKitting = Value
		End Set
	End Property
	''' <summary>
	''' UsingStandardBatch is backed by mblnUsingStandardBatch, a separate field from the
	''' mblnUseStandardBatches behind UseStandardBatches, so setting one does not change the other.
	''' </summary>
	Public Property UsingStandardBatch() As Boolean
		Get
			UsingStandardBatch = mblnUsingStandardBatch
		End Get
		Set(ByVal Value As Boolean)
			mblnUsingStandardBatch = Value
		End Set
	End Property
	Public Property StandardBatch() As String
		Get
			StandardBatch = mstrStandardBatch
		End Get
		Set(ByVal Value As String)
			mstrStandardBatch = Value
		End Set
	End Property
	Public Property PostCoS() As String
		Get
			PostCoS = mstrPostCOS
		End Get
		Set(ByVal Value As String)
			mstrPostCOS = Value
		End Set
	End Property
	Public Property Location() As String
		Get
			Location = mstrLocation
		End Get
		Set(ByVal Value As String)
			mstrLocation = Value
		End Set
	End Property
	Public Property SubLocation() As String
		Get
			SubLocation = mstrSublocation
		End Get
		Set(ByVal Value As String)
			mstrSublocation = Value
		End Set
	End Property
	Public Property FromLocation() As String
		Get
			FromLocation = mstrFromLocation
		End Get
		Set(ByVal Value As String)
			mstrFromLocation = Value
		End Set
	End Property
	Public Property FromSublocation() As String
		Get
			FromSublocation = mstrFromSublocation
		End Get
		Set(ByVal Value As String)
			mstrFromSublocation = Value
		End Set
	End Property
	''' <summary>
	''' ToDept is backed by mstrIssueToDepartment, not by a field named after the property.
	''' </summary>
	Public Property ToDept() As String
		Get
			' MAY 2011
			ToDept = mstrIssueToDepartment
		End Get
		Set(ByVal Value As String)
			' MAY 2011
			mstrIssueToDepartment = Value
		End Set
	End Property
	Public Property FromDept() As String
		Get
			FromDept = mstrFromDept
		End Get
		Set(ByVal Value As String)
			mstrFromDept = Value
		End Set
	End Property
	Public Property ManufDepartment() As String
		Get
			ManufDepartment = mstrManufDepartment
		End Get
		Set(ByVal Value As String)
			mstrManufDepartment = Value
		End Set
	End Property
	Public Property DeliveryReference() As String
		Get
			DeliveryReference = mstrDelyRef
		End Get
		Set(ByVal Value As String)
			mstrDelyRef = Value
		End Set
	End Property
	Public Property StartDate() As Date
		Get
			StartDate = mdtStartDate
		End Get
		Set(ByVal Value As Date)
			mdtStartDate = Value
		End Set
	End Property
	Public Property EndDate() As Date
		Get
			EndDate = mdtEndDate
		End Get
		Set(ByVal Value As Date)
			mdtEndDate = Value
		End Set
	End Property
	Public Property ContractNo() As String
		Get
			ContractNo = mstrContractNo
		End Get
		Set(ByVal Value As String)
			mstrContractNo = Value
		End Set
	End Property
	Public Property Nominal() As String
		Get
			Nominal = mstrNominal
		End Get
		Set(ByVal Value As String)
			mstrNominal = Value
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
	Public Property AccountTitle() As String
		Get
			AccountTitle = mstrAccountTitle
		End Get
		Set(ByVal Value As String)
			mstrAccountTitle = Value
		End Set
	End Property
	Public Property Terms() As Integer
		Get
			Terms = mintTerms
		End Get
		Set(ByVal Value As Integer)
			mintTerms = Value
		End Set
	End Property
	Public Property Transport() As Integer
		Get
			Transport = mintTransport
		End Get
		Set(ByVal Value As Integer)
			mintTransport = Value
		End Set
	End Property
	Public Property TransactionType() As String
		Get
			TransactionType = mstrTransactionType
		End Get
		Set(ByVal Value As String)
			mstrTransactionType = Value
		End Set
	End Property
	Public Property CountryOfOrigin() As Integer
		Get
			CountryOfOrigin = mintCountryOfOrigin
		End Get
		Set(ByVal Value As Integer)
			mintCountryOfOrigin = Value
		End Set
	End Property
	Public Property CountryOfDestination() As Integer
		Get
			CountryOfDestination = mintCountryOfDestination
		End Get
		Set(ByVal Value As Integer)
			mintCountryOfDestination = Value
		End Set
	End Property
	Public Property StocktakeItemID() As String
		Get
			StocktakeItemID = mstrStocktakeItemID
		End Get
		Set(ByVal Value As String)
			mstrStocktakeItemID = Value
		End Set
	End Property
	Public Property PostValues() As String
		Get
			PostValues = mstrPostValues
		End Get
		Set(ByVal Value As String)
			mstrPostValues = Value
		End Set
	End Property
	Public Property HomeNetValue() As Double
		Get
			HomeNetValue = mdblHomeNetValue
		End Get
		Set(ByVal Value As Double)
			mdblHomeNetValue = Value
		End Set
	End Property
	Public Property DocNetValue() As Double
		Get
			DocNetValue = mdblDocNetValue
		End Get
		Set(ByVal Value As Double)
			mdblDocNetValue = Value
		End Set
	End Property
	Public Property NomNetValue() As Double
		Get
			NomNetValue = mdblNomNetValue
		End Get
		Set(ByVal Value As Double)
			mdblNomNetValue = Value
		End Set
	End Property
	Public Property AccNetValue() As Double
		Get
			AccNetValue = mdblAccNetValue
		End Get
		Set(ByVal Value As Double)
			mdblAccNetValue = Value
		End Set
	End Property
	''' <summary>
	''' Declared with no type, so under Option Strict Off it returns Object. It sums elements 1 to 3
	''' of mdblVATValueRate and leaves element 0 out; for example, 10 + 5 + 0 gives 15.
	''' </summary>
	Public ReadOnly Property HomeVATValue()
		Get
			HomeVATValue = mdblVATValueRate(1) + mdblVATValueRate(2) + mdblVATValueRate(3)
		End Get
	End Property
	''' <summary>
	''' Same as HomeVATValue but over mdblDocumentVATValueRate, again using elements 1 to 3 only.
	''' </summary>
	Public ReadOnly Property DocVATValue()
		Get
			DocVATValue = mdblDocumentVATValueRate(1) + mdblDocumentVATValueRate(2) + mdblDocumentVATValueRate(3)
		End Get
	End Property
	Public Property HomeCurrencyCode() As String
		Get
			HomeCurrencyCode = mstrHomeCurrencyCode
		End Get
		Set(ByVal Value As String)
			mstrHomeCurrencyCode = Value
		End Set
	End Property
	Public Property DocCurrencyCode() As String
		Get
			DocCurrencyCode = mstrDocCurrencyCode
		End Get
		Set(ByVal Value As String)
			mstrDocCurrencyCode = Value
		End Set
	End Property
	Public Property DocExchangeRate() As Double
		Get
			DocExchangeRate = mdblDocExchangeRate
		End Get
		Set(ByVal Value As Double)
			mdblDocExchangeRate = Value
		End Set
	End Property
	Public Property AccCurrencyCode() As String
		Get
			AccCurrencyCode = mstrAccCurrencyCode
		End Get
		Set(ByVal Value As String)
			mstrAccCurrencyCode = Value
		End Set
	End Property
	Public Property AccExchangeRate() As Double
		Get
			AccExchangeRate = mdblAccExchangeRate
		End Get
		Set(ByVal Value As Double)
			mdblAccExchangeRate = Value
		End Set
	End Property
	Public Property NomCurrencyCode() As String
		Get
			NomCurrencyCode = mstrNomCurrencyCode
		End Get
		Set(ByVal Value As String)
			mstrNomCurrencyCode = Value
		End Set
	End Property
	Public Property NomExchangeRate() As Double
		Get
			NomExchangeRate = mdblNomExchangeRate
		End Get
		Set(ByVal Value As Double)
			mdblNomExchangeRate = Value
		End Set
	End Property
	Public Property NetRetailValue() As Double
		Get
			NetRetailValue = mdblNetRetailValue
		End Get
		Set(ByVal Value As Double)
			mdblNetRetailValue = Value
		End Set
	End Property
	''' <summary>
	''' The four currency symbols and CostOfSales have no setter here, so callers can only read
	''' them.
	''' </summary>
	Public ReadOnly Property HomeCurrencySymbol() As String
		Get
			HomeCurrencySymbol = mstrHomeCurrencySymbol
		End Get
	End Property
	Public ReadOnly Property DocCurrencySymbol() As String
		Get
			DocCurrencySymbol = mstrDocCurrencySymbol
		End Get
	End Property
	Public ReadOnly Property AccCurrencySymbol() As String
		Get
			AccCurrencySymbol = mstrAccCurrencySymbol
		End Get
	End Property
	Public ReadOnly Property NomCurrencySymbol() As String
		Get
			NomCurrencySymbol = mstrNomCurrencySymbol
		End Get
	End Property
	Public ReadOnly Property CostOfSales() As Double
		Get
			CostOfSales = mdblCostOfSales
		End Get
	End Property
	'----------------------------
	
	Public Property ConsignmentNoteNo() As String
		Get
			ConsignmentNoteNo = mstrConsignmentNoteNo
		End Get
		Set(ByVal Value As String)
			mstrConsignmentNoteNo = Value
		End Set
	End Property
	Public Property InsertedDatetime() As Date
		Get
			InsertedDatetime = mdtInsertedDatetime
		End Get
		Set(ByVal Value As Date)
			mdtInsertedDatetime = Value
		End Set
	End Property
	''' <summary>
	''' UseStandardBatches is a separate flag from UsingStandardBatch and has its own backing field.
	''' </summary>
	Public Property UseStandardBatches() As Boolean
		Get
			UseStandardBatches = mblnUseStandardBatches
		End Get
		Set(ByVal Value As Boolean)
			mblnUseStandardBatches = Value
		End Set
	End Property
	Public Property PaymentTermCode() As String
		Get
			PaymentTermCode = mstrPaymentTermCode
		End Get
		Set(ByVal Value As String)
			mstrPaymentTermCode = Value
		End Set
	End Property
	Public Property PaymentTermName() As String
		Get
			PaymentTermName = mstrPaymentTermName
		End Get
		Set(ByVal Value As String)
			mstrPaymentTermName = Value
		End Set
	End Property
	Public Property RepeatingDocument() As String
		Get
			RepeatingDocument = mstrRepeatingDocument
		End Get
		Set(ByVal Value As String)
			mstrRepeatingDocument = Value
		End Set
	End Property
	Public Property MeterDocument() As String
		Get
			MeterDocument = mstrMeterDocument
		End Get
		Set(ByVal Value As String)
			mstrMeterDocument = Value
		End Set
	End Property
	Public Property CollectionOrder() As String
		Get
			CollectionOrder = mstrCollectionOrder
		End Get
		Set(ByVal Value As String)
			mstrCollectionOrder = Value
		End Set
	End Property
	Public Property ElectronicDocument() As String
		Get
			ElectronicDocument = mstrElectronicDocument
		End Get
		Set(ByVal Value As String)
			mstrElectronicDocument = Value
		End Set
	End Property
	
	Public Property ElectronicDocTag() As String
		Get
			ElectronicDocTag = mstrElectronicDocTag
		End Get
		Set(ByVal Value As String)
			mstrElectronicDocTag = Value
		End Set
	End Property
	
	
	Public Property CollectionReference() As String
		Get
			CollectionReference = mstrCollectionReference
		End Get
		Set(ByVal Value As String)
			mstrCollectionReference = Value
		End Set
	End Property
	
	
	''' <summary>
	''' eStatusImport is a plain accessor over mstreStatusImport. It is separate from ImportStatus
	''' and its mstrImportStatus field, which the lookups set to "Failed".
	''' </summary>
	Public Property eStatusImport() As String
		Get
			eStatusImport = mstreStatusImport
		End Get
		Set(ByVal Value As String)
			mstreStatusImport = Value
		End Set
	End Property
	
End Class
