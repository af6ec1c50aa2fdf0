' Keeps one settings row per company in DSDBA.PRW_SETTINGS, with one private field per column and
' a property for each. Retrieve loads the row whose COMPANY equals the logon's company code into
' the fields, and Save writes the fields back through a data adapter, inserting the row if none
' exists and updating it otherwise. Delete removes the rows for that company code. DatabaseLogon
' must be assigned before any of the three calls, because each reads its connection string and
' company code. Errors inside the Try blocks are stored in ErrorMessage and reported through the
' return value, not thrown.
Option Strict Off
Option Explicit On
Imports System.Data.SqlClient

Public Class clsPRWSettings

	''' <summary>
	''' Supplies both the connection string and the company code that is the key for every query in
	''' this class; it is Nothing until DatabaseLogon is set.
	''' </summary>
	Private mdl As clsDatabaseLogon

	'local variable(s) to hold property value(s)
	Private mintMaintainerID As Integer 'local copy
	Private mblnTesting As Boolean 'local copy
	''' <summary>
	''' Holds the message of the last failure; no method clears it, so it may still hold an earlier
	''' message after a later call succeeds.
	''' </summary>
	Private mstrErrorMessage As String 'local copy
	Private mshtVersion As Short 'local copy
	Private mstrLedger As String 'local copy
	Private mstrTemplateP As String 'local copy
	Private mstrTemplateU As String 'local copy
	Private mstrDeptFilter As String 'local copy
	Private mstrFinanceTrantype As String 'local copy
	Private mstrBudgetTrantype As String 'local copy
	Private mstrItemIncludes As String 'local copy
	Private mstrUseBudget As String 'local copy
	Private mstrDefaultAccount As String 'local copy
	Private mstrDefaultItem As String 'local copy
	''' <summary>
	''' Zero here means "no limit stored": Save writes NULL for 0, and Retrieve leaves the field
	''' alone when the column is NULL.
	''' </summary>
	Private mintFdLimit As Integer 'local copy
	Private mstrCatalogueNoMandatory As String 'local copy
	Private mstrRefForRequisitioner As String 'local copy
	Private mstrRefForDelyClass As String 'local copy
	Private mstrUseItemOptions As String 'local copy
	Private mshtDefLeadTime As Short 'local copy
	Private mstrAllowAdvancedSearch As String 'local copy
	Private mstrAllowPriceUom As String 'local copy
	Private mstrRefForUserRef As String 'local copy
	Private mstrPreventUomEvents As String 'local copy
	Private mstrPurchEmail As String 'local copy
	Private mstrTemplateP2 As String 'local copy
	Private mstrCompany As String 'local copy
	Private mstrUseTasks As String 'local copy
	Private mstrUseTransfers As String 'local copy
	Private mintTemplateNoP As Integer 'local copy
	Private mintTemplateNoU As Integer 'local copy
	Private mintTemplateNoP2 As Integer 'local copy

	''' <summary>
	''' Returns True only when the adapter reports exactly one row written; returns False on
	''' validation failure, on an exception, or when no row was written.
	''' </summary>
	Public Function Save() As Boolean
		'insert/update a row using this object's property values
		'returns True if row was inserted/updated, else False

		Dim strSQL As String
		Dim daInsert As SqlDataAdapter
		Dim objCommand As SqlCommand
		Dim dsInsert As DataSet
		Dim objRow As DataRow
		Dim intRowsAffected As Integer
		Dim blnOK As Boolean = False

		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mdl.ConnectString
		' The connection is opened outside the Try, so a failure to connect is thrown to the
		' caller instead of being stored in ErrorMessage.
		objConnection.Open()

		Try

			'build SELECT command string
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_SETTINGS" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine

			'create data adapter for inserting/updating row
			objCommand = New SqlCommand(strSQL, objConnection)
			' Appending an empty string turns a Nothing company code into "", so the parameter
			' always carries a string value.
			objCommand.Parameters.AddWithValue("@COMPANY", mdl.CompanyCode & "")
			daInsert = New SqlDataAdapter
			dsInsert = New DataSet("dsInsert")

			'fill dataset with current row from table
			daInsert.SelectCommand = objCommand
			' Fill with a table name yields one table, so the later Tables(0) references this
			' "Insert" table whether or not any row matched.
			daInsert.Fill(dsInsert, "Insert")

			'create command builder for generating SQL statements
			Dim objBuilder As New SqlCommandBuilder(daInsert)

			' Leaving this block by any route, including the early Returns below, disposes the
			' connection.
			Using objConnection
				'test value of key field(s) to see if row exists
				If dsInsert.Tables(0).Rows.Count = 0 Then
					'row doesn't exist - create new row in dataset for sql to insert
					objRow = dsInsert.Tables(0).NewRow()
					' The added row is in the Added state, so the adapter's Update issues an
					' INSERT for it; the existing row in the other branch issues an UPDATE once
					' its values are set.
					dsInsert.Tables(0).Rows.Add(objRow)
				Else 'row exists
					'update row in dataset in memory for sql to update 
					objRow = dsInsert.Tables(0).Rows(0)
				End If

				objRow("VERSION") = mshtVersion
				' Empty strings are stored as NULL; for example, Ledger = "" writes NULL while
				' Ledger = "GL" writes "GL".
				If mstrLedger <> "" Then objRow("LEDGER") = mstrLedger Else objRow("LEDGER") = DBNull.Value
				If mstrTemplateP <> "" Then objRow("TEMPLATE_P") = mstrTemplateP Else objRow("TEMPLATE_P") = DBNull.Value
				If mstrTemplateU <> "" Then objRow("TEMPLATE_U") = mstrTemplateU Else objRow("TEMPLATE_U") = DBNull.Value
				If mstrDeptFilter <> "" Then objRow("DEPT_FILTER") = mstrDeptFilter Else objRow("DEPT_FILTER") = DBNull.Value
				If mstrFinanceTrantype <> "" Then objRow("FINANCE_TRANTYPE") = mstrFinanceTrantype Else objRow("FINANCE_TRANTYPE") = DBNull.Value
				If mstrBudgetTrantype <> "" Then objRow("BUDGET_TRANTYPE") = mstrBudgetTrantype Else objRow("BUDGET_TRANTYPE") = DBNull.Value
				' ItemIncludes and UseBudget are required. If either is empty, Save returns False
				' before Update is called, so the values already placed in the in-memory row are
				' never sent.
				If mstrItemIncludes <> "" Then
					objRow("ITEM_INCLUDES") = mstrItemIncludes
				Else
					mstrErrorMessage = "The property for string field ItemIncludes cannot be null."
					Return blnOK
				End If
				If mstrUseBudget <> "" Then
					objRow("USE_BUDGET") = mstrUseBudget
				Else
					mstrErrorMessage = "The property for string field UseBudget cannot be null."
					Return blnOK
				End If
				If mstrDefaultAccount <> "" Then objRow("DEFAULT_ACCOUNT") = mstrDefaultAccount Else objRow("DEFAULT_ACCOUNT") = DBNull.Value
				If mstrDefaultItem <> "" Then objRow("DEFAULT_ITEM") = mstrDefaultItem Else objRow("DEFAULT_ITEM") = DBNull.Value
				' FdLimit = 0 writes NULL, so zero cannot be stored as a real limit. FdLimit = 500
				' writes 500, and Retrieve of that row sets the field back to 500.
				If mintFdLimit <> 0 Then objRow("FD_LIMIT") = mintFdLimit Else objRow("FD_LIMIT") = DBNull.Value
				If mstrCatalogueNoMandatory <> "" Then objRow("CATALOGUE_NO_MANDATORY") = mstrCatalogueNoMandatory Else objRow("CATALOGUE_NO_MANDATORY") = DBNull.Value
				If mstrRefForRequisitioner <> "" Then objRow("REF_FOR_REQUISITIONER") = mstrRefForRequisitioner Else objRow("REF_FOR_REQUISITIONER") = DBNull.Value
				If mstrRefForDelyClass <> "" Then objRow("REF_FOR_DELY_CLASS") = mstrRefForDelyClass Else objRow("REF_FOR_DELY_CLASS") = DBNull.Value
				If mstrUseItemOptions <> "" Then objRow("USE_ITEM_OPTIONS") = mstrUseItemOptions Else objRow("USE_ITEM_OPTIONS") = DBNull.Value
				' DefLeadTime uses the same rule as FdLimit: 0 becomes NULL.
				If mshtDefLeadTime <> 0 Then objRow("DEF_LEAD_TIME") = mshtDefLeadTime Else objRow("DEF_LEAD_TIME") = DBNull.Value
				If mstrAllowAdvancedSearch <> "" Then objRow("ALLOW_ADVANCED_SEARCH") = mstrAllowAdvancedSearch Else objRow("ALLOW_ADVANCED_SEARCH") = DBNull.Value
				If mstrAllowPriceUom <> "" Then objRow("ALLOW_PRICE_UOM") = mstrAllowPriceUom Else objRow("ALLOW_PRICE_UOM") = DBNull.Value
				If mstrRefForUserRef <> "" Then objRow("REF_FOR_USER_REF") = mstrRefForUserRef Else objRow("REF_FOR_USER_REF") = DBNull.Value
				If mstrPreventUomEvents <> "" Then objRow("PREVENT_UOM_EVENTS") = mstrPreventUomEvents Else objRow("PREVENT_UOM_EVENTS") = DBNull.Value
				If mstrPurchEmail <> "" Then objRow("PURCH_EMAIL") = mstrPurchEmail Else objRow("PURCH_EMAIL") = DBNull.Value
				If mstrTemplateP2 <> "" Then objRow("TEMPLATE_P2") = mstrTemplateP2 Else objRow("TEMPLATE_P2") = DBNull.Value
				' An empty Company falls back to the logon's code, so a new row gets the key that
				' later lookups search for. A Company that differs from the logon's code writes
				' the row under that other code, and the next Retrieve or Save by the logon's code
				' will not find it.
				If mstrCompany <> "" Then objRow("COMPANY") = mstrCompany Else objRow("COMPANY") = mdl.CompanyCode
				' USE_TASKS and USE_TRANSFERS default to "N" instead of NULL when left empty.
				If mstrUseTasks <> "" Then objRow("USE_TASKS") = mstrUseTasks Else objRow("USE_TASKS") = "N"
				If mstrUseTransfers <> "" Then objRow("USE_TRANSFERS") = mstrUseTransfers Else objRow("USE_TRANSFERS") = "N"
				If mintTemplateNoP <> 0 Then objRow("TEMPLATE_NO_P") = mintTemplateNoP Else objRow("TEMPLATE_NO_P") = DBNull.Value
				If mintTemplateNoU <> 0 Then objRow("TEMPLATE_NO_U") = mintTemplateNoU Else objRow("TEMPLATE_NO_U") = DBNull.Value
				If mintTemplateNoP2 <> 0 Then objRow("TEMPLATE_NO_P2") = mintTemplateNoP2 Else objRow("TEMPLATE_NO_P2") = DBNull.Value

				'commit dataset changes to database
				intRowsAffected = daInsert.Update(dsInsert, "Insert")

				' An insert or an update of the single row gives 1; any other count leaves the
				' result False.
				If intRowsAffected = 1 Then blnOK = True

			End Using

			daInsert = Nothing
			dsInsert = Nothing

		Catch excError As Exception

			mstrErrorMessage = excError.Message
			' With Testing on, the message is also echoed to the console.
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)

		End Try

		' If an exception occurred before the Using block was entered, the connection is still
		' open here, and this Close releases it. On the other paths it was already disposed by End
		' Using.
		objConnection.Close()

		Return blnOK

	End Function

	''' <summary>
	''' Returns True only when exactly one row matches the logon's company code. Zero or several
	''' matching rows return False and leave every field unchanged.
	''' </summary>
	Public Function Retrieve() As Boolean
		'returns True if row found, else False
		Dim strSQL As String
		Dim daLookup As SqlDataAdapter
		Dim objCommand As SqlCommand
		Dim dsLookup As DataSet
		Dim objRow As DataRow
		Dim blnOK As Boolean = False

		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mdl.ConnectString
		objConnection.Open()

		Try

			'build SELECT command string
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_SETTINGS" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine

			'create adapter and dataset for retrieving row
			objCommand = New SqlCommand(strSQL, objConnection)
			' Uses the same company parameter as Save and Delete, so all three methods address the
			' same row.
			objCommand.Parameters.AddWithValue("@COMPANY", mdl.CompanyCode & "")
			daLookup = New SqlDataAdapter
			dsLookup = New DataSet("dsLookup")

			'fill dataset with data retrieved
			daLookup.SelectCommand = objCommand
			daLookup.Fill(dsLookup, "Lookup")

			'see if row retrieved
			If dsLookup.Tables(0).Rows.Count = 1 Then

				objRow = dsLookup.Tables(0).Rows(0)

				' VERSION is read without a NULL check, and Option Strict Off converts the Object
				' to Short at run time. A NULL here throws a cast error, which is caught below and
				' stored in ErrorMessage.
				mshtVersion = objRow("VERSION")
				' A NULL column leaves the field's previous value in place instead of clearing it,
				' so reusing one object for several companies can carry values over from an
				' earlier row.
				If Not objRow.IsNull("LEDGER") Then mstrLedger = objRow("LEDGER")
				If Not objRow.IsNull("TEMPLATE_P") Then mstrTemplateP = objRow("TEMPLATE_P")
				If Not objRow.IsNull("TEMPLATE_U") Then mstrTemplateU = objRow("TEMPLATE_U")
				If Not objRow.IsNull("DEPT_FILTER") Then mstrDeptFilter = objRow("DEPT_FILTER")
				If Not objRow.IsNull("FINANCE_TRANTYPE") Then mstrFinanceTrantype = objRow("FINANCE_TRANTYPE")
				If Not objRow.IsNull("BUDGET_TRANTYPE") Then mstrBudgetTrantype = objRow("BUDGET_TRANTYPE")
				' These two columns are read without NULL checks, matching Save's rule that they
				' must be non-empty. A NULL throws, leaving the fields assigned above already
				' loaded and the ones below unchanged.
				mstrItemIncludes = objRow("ITEM_INCLUDES")
				mstrUseBudget = objRow("USE_BUDGET")
				If Not objRow.IsNull("DEFAULT_ACCOUNT") Then mstrDefaultAccount = objRow("DEFAULT_ACCOUNT")
				If Not objRow.IsNull("DEFAULT_ITEM") Then mstrDefaultItem = objRow("DEFAULT_ITEM")
				If Not objRow.IsNull("FD_LIMIT") Then mintFdLimit = objRow("FD_LIMIT")
				If Not objRow.IsNull("CATALOGUE_NO_MANDATORY") Then mstrCatalogueNoMandatory = objRow("CATALOGUE_NO_MANDATORY")
				If Not objRow.IsNull("REF_FOR_REQUISITIONER") Then mstrRefForRequisitioner = objRow("REF_FOR_REQUISITIONER")
				If Not objRow.IsNull("REF_FOR_DELY_CLASS") Then mstrRefForDelyClass = objRow("REF_FOR_DELY_CLASS")
				If Not objRow.IsNull("USE_ITEM_OPTIONS") Then mstrUseItemOptions = objRow("USE_ITEM_OPTIONS")
				If Not objRow.IsNull("DEF_LEAD_TIME") Then mshtDefLeadTime = objRow("DEF_LEAD_TIME")
				If Not objRow.IsNull("ALLOW_ADVANCED_SEARCH") Then mstrAllowAdvancedSearch = objRow("ALLOW_ADVANCED_SEARCH")
				If Not objRow.IsNull("ALLOW_PRICE_UOM") Then mstrAllowPriceUom = objRow("ALLOW_PRICE_UOM")
				If Not objRow.IsNull("REF_FOR_USER_REF") Then mstrRefForUserRef = objRow("REF_FOR_USER_REF")
				If Not objRow.IsNull("PREVENT_UOM_EVENTS") Then mstrPreventUomEvents = objRow("PREVENT_UOM_EVENTS")
				If Not objRow.IsNull("PURCH_EMAIL") Then mstrPurchEmail = objRow("PURCH_EMAIL")
				If Not objRow.IsNull("TEMPLATE_P2") Then mstrTemplateP2 = objRow("TEMPLATE_P2")
				' Company is loaded from the row, so a Save right after a successful Retrieve
				' writes back the same key.
				If Not objRow.IsNull("COMPANY") Then mstrCompany = objRow("COMPANY")
				If Not objRow.IsNull("USE_TASKS") Then mstrUseTasks = objRow("USE_TASKS")
				If Not objRow.IsNull("USE_TRANSFERS") Then mstrUseTransfers = objRow("USE_TRANSFERS")
				If Not objRow.IsNull("TEMPLATE_NO_P") Then mintTemplateNoP = objRow("TEMPLATE_NO_P")
				If Not objRow.IsNull("TEMPLATE_NO_U") Then mintTemplateNoU = objRow("TEMPLATE_NO_U")
				If Not objRow.IsNull("TEMPLATE_NO_P2") Then mintTemplateNoP2 = objRow("TEMPLATE_NO_P2")

				blnOK = True

			End If

			daLookup = Nothing
			dsLookup = Nothing

		Catch excError As Exception

			mstrErrorMessage = excError.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)

		End Try

		objConnection.Close()

		Return blnOK

	End Function

	''' <summary>
	''' The count starts at 0 and stays 0 when the command throws, so a 0 result means either no
	''' matching row or a failure; check ErrorMessage to tell them apart.
	''' </summary>
	Public Function Delete() As Integer
		'deletes this row or all rows matching selection criteria
		'returns # of rows deleted

		Dim strSQL As String
		Dim objCommand As SqlCommand
		Dim intRowsAffected As Integer = 0

		Dim objConnection As New SqlConnection

		objConnection.ConnectionString = mdl.ConnectString
		objConnection.Open()

		Try

			'build DELETE command string
			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.PRW_SETTINGS" & vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine

			'create command object for deleting row
			objCommand = New SqlCommand(strSQL, objConnection)
			' The WHERE clause uses the logon's company code, not the Company property.
			objCommand.Parameters.AddWithValue("@COMPANY", mdl.CompanyCode & "")

			'attempt to delete row
			intRowsAffected = objCommand.ExecuteNonQuery

		Catch excError As Exception

			mstrErrorMessage = excError.Message
			If mblnTesting Then Console.WriteLine(mstrErrorMessage)

		End Try

		' There is no Using block here, so this Close is what releases the connection, including
		' after a caught exception.
		objConnection.Close()

		Return intRowsAffected

	End Function

	''' <summary>
	''' This must be set before Save, Retrieve or Delete, which all read mdl's connection string and
	''' company code.
	''' </summary>
	Public Property DatabaseLogon() As clsDatabaseLogon
		Get
			DatabaseLogon = mdl
		End Get
		Set(Value As clsDatabaseLogon)
			mdl = Value
		End Set
	End Property

	Public Property MaintainerID() As Integer
		Get
			MaintainerID = mintMaintainerID
		End Get
		Set(Value As Integer)
			mintMaintainerID = Value
		End Set
	End Property

	''' <summary>
	''' When True, each caught error message is also written to the console.
	''' </summary>
	Public Property Testing() As Boolean
		Get
			Testing = mblnTesting
		End Get
		Set(Value As Boolean)
			mblnTesting = Value
		End Set
	End Property

	''' <summary>
	''' Set by Save, Retrieve and Delete when they fail. The setter lets a caller clear it before a
	''' call.
	''' </summary>
	Public Property ErrorMessage() As String
		Get
			ErrorMessage = mstrErrorMessage
		End Get
		Set(Value As String)
			mstrErrorMessage = Value
		End Set
	End Property

	''' <summary>
	''' Save always writes this value, including 0, unlike the other numeric fields.
	''' </summary>
	Public Property Version() As Short
		Get
			Version = mshtVersion
		End Get
		Set(value As Short)
			mshtVersion = value
		End Set
	End Property

	Public Property Ledger() As String
		Get
			Ledger = mstrLedger
		End Get
		Set(value As String)
			mstrLedger = value
		End Set
	End Property

	Public Property TemplateP() As String
		Get
			TemplateP = mstrTemplateP
		End Get
		Set(value As String)
			mstrTemplateP = value
		End Set
	End Property

	Public Property TemplateU() As String
		Get
			TemplateU = mstrTemplateU
		End Get
		Set(value As String)
			mstrTemplateU = value
		End Set
	End Property

	Public Property DeptFilter() As String
		Get
			DeptFilter = mstrDeptFilter
		End Get
		Set(value As String)
			mstrDeptFilter = value
		End Set
	End Property

	Public Property FinanceTrantype() As String
		Get
			FinanceTrantype = mstrFinanceTrantype
		End Get
		Set(value As String)
			mstrFinanceTrantype = value
		End Set
	End Property

	Public Property BudgetTrantype() As String
		Get
			BudgetTrantype = mstrBudgetTrantype
		End Get
		Set(value As String)
			mstrBudgetTrantype = value
		End Set
	End Property

	''' <summary>
	''' Save refuses to run with this empty.
	''' </summary>
	Public Property ItemIncludes() As String
		Get
			ItemIncludes = mstrItemIncludes
		End Get
		Set(value As String)
			mstrItemIncludes = value
		End Set
	End Property

	''' <summary>
	''' Save refuses to run with this empty.
	''' </summary>
	Public Property UseBudget() As String
		Get
			UseBudget = mstrUseBudget
		End Get
		Set(value As String)
			mstrUseBudget = value
		End Set
	End Property

	Public Property DefaultAccount() As String
		Get
			DefaultAccount = mstrDefaultAccount
		End Get
		Set(value As String)
			mstrDefaultAccount = value
		End Set
	End Property

	Public Property DefaultItem() As String
		Get
			DefaultItem = mstrDefaultItem
		End Get
		Set(value As String)
			mstrDefaultItem = value
		End Set
	End Property

	''' <summary>
	''' 0 is saved as NULL.
	''' </summary>
	Public Property FdLimit() As Integer
		Get
			FdLimit = mintFdLimit
		End Get
		Set(value As Integer)
			mintFdLimit = value
		End Set
	End Property

	Public Property CatalogueNoMandatory() As String
		Get
			CatalogueNoMandatory = mstrCatalogueNoMandatory
		End Get
		Set(value As String)
			mstrCatalogueNoMandatory = value
		End Set
	End Property

	Public Property RefForRequisitioner() As String
		Get
			RefForRequisitioner = mstrRefForRequisitioner
		End Get
		Set(value As String)
			mstrRefForRequisitioner = value
		End Set
	End Property

	Public Property RefForDelyClass() As String
		Get
			RefForDelyClass = mstrRefForDelyClass
		End Get
		Set(value As String)
			mstrRefForDelyClass = value
		End Set
	End Property

	Public Property UseItemOptions() As String
		Get
			UseItemOptions = mstrUseItemOptions
		End Get
		Set(value As String)
			mstrUseItemOptions = value
		End Set
	End Property

	''' <summary>
	''' 0 is saved as NULL.
	''' </summary>
	Public Property DefLeadTime() As Short
		Get
			DefLeadTime = mshtDefLeadTime
		End Get
		Set(value As Short)
			mshtDefLeadTime = value
		End Set
	End Property

	Public Property AllowAdvancedSearch() As String
		Get
			AllowAdvancedSearch = mstrAllowAdvancedSearch
		End Get
		Set(value As String)
			mstrAllowAdvancedSearch = value
		End Set
	End Property

	Public Property AllowPriceUom() As String
		Get
			AllowPriceUom = mstrAllowPriceUom
		End Get
		Set(value As String)
			mstrAllowPriceUom = value
		End Set
	End Property

	Public Property RefForUserRef() As String
		Get
			RefForUserRef = mstrRefForUserRef
		End Get
		Set(value As String)
			mstrRefForUserRef = value
		End Set
	End Property

	Public Property PreventUomEvents() As String
		Get
			PreventUomEvents = mstrPreventUomEvents
		End Get
		Set(value As String)
			mstrPreventUomEvents = value
		End Set
	End Property

	Public Property PurchEmail() As String
		Get
			PurchEmail = mstrPurchEmail
		End Get
		Set(value As String)
			mstrPurchEmail = value
		End Set
	End Property

	Public Property TemplateP2() As String
		Get
			TemplateP2 = mstrTemplateP2
		End Get
		Set(value As String)
			mstrTemplateP2 = value
		End Set
	End Property

	''' <summary>
	''' If left empty, Save stores the logon's company code in its place.
	''' </summary>
	Public Property Company() As String
		Get
			Company = mstrCompany
		End Get
		Set(value As String)
			mstrCompany = value
		End Set
	End Property

	''' <summary>
	''' If left empty, Save stores "N".
	''' </summary>
	Public Property UseTasks() As String
		Get
			UseTasks = mstrUseTasks
		End Get
		Set(value As String)
			mstrUseTasks = value
		End Set
	End Property

	''' <summary>
	''' If left empty, Save stores "N".
	''' </summary>
	Public Property UseTransfers() As String
		Get
			UseTransfers = mstrUseTransfers
		End Get
		Set(value As String)
			mstrUseTransfers = value
		End Set
	End Property

	''' <summary>
	''' 0 is saved as NULL; the same holds for TemplateNoU and TemplateNoP2.
	''' </summary>
	Public Property TemplateNoP() As Integer
		Get
			TemplateNoP = mintTemplateNoP
		End Get
		Set(value As Integer)
			mintTemplateNoP = value
		End Set
	End Property

	Public Property TemplateNoU() As Integer
		Get
			TemplateNoU = mintTemplateNoU
		End Get
		Set(value As Integer)
			mintTemplateNoU = value
		End Set
	End Property

	Public Property TemplateNoP2() As Integer
		Get
			TemplateNoP2 = mintTemplateNoP2
		End Get
		Set(value As Integer)
			mintTemplateNoP2 = value
		End Set
	End Property

End Class
