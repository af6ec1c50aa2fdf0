' Holds one company's workflow settings as plain fields and copies them to and from the
' PCSDBA.WORKFLOW_SETTINGS row whose COMPANY matches. A caller sets DatabaseLogon first, because
' it supplies both the connection string and the company code. Retrieve then fills the fields,
' falling back to defaults when exactly one row is not found. The caller edits properties, and
' Save writes them back, inserting the row when none exists. Neither method throws: both return
' False and leave the reason in ErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports VB = Microsoft.VisualBasic

Public Class clsPXWorkflowSettings
	''' <summary>
	''' Supplies ConnectString and CompanyCode to both Save and Retrieve and is read at every call.
	''' If it is Nothing, either method fails inside its Try and returns False with the exception
	''' message.
	''' </summary>
	Private mdl As clsDatabaseLogon
	''' <summary>
	''' Written only on failure paths in Save and Retrieve and never cleared, so after a successful
	''' call it can still hold the message from an earlier failure.
	''' </summary>
	Private mstrErrorMessage As String

	Private mstrB2BMethod As String
	Private mstrUseDeliveryOrders As String
	Private mstrUseMaintItems As String
	Private mstrUseDeliveryConf As String
	Private mstrUseSettlementInvoices As String
	''' <summary>
	''' UseInvoiceHsk, UseInvoiceRepost and UseInvoiceSurcharges have no column in Save or Retrieve.
	''' Retrieve resets them to "N" and Save never writes them, so values set through their
	''' properties are not persisted.
	''' </summary>
	Private mstrUseInvoiceHsk As String
	Private mstrUseInvoiceRepost As String
	Private mstrUseInvoiceSurcharges As String
	Private mstrPostWIPToDoctype As String
	Private mstrReverseWIPToDoctype As String
	Private mstrCreditNoteTemplate As String
	Private mstrPostWIPToNominal As String
	Private mstrPostWIPToAccount As String
	Private mstrUseCorporatePackageInvoices As String
	Private mstrUseWorksheetOrders As String
	Private mstrAccrualTemplate As String
	Private mstrUseClearance As String
	Private mstrUseBulkReturns As String
	Private mstrUseBulkInvoicing As String
	Private mstrUseAutoDespatches As String
	''' <summary>
	''' Save always writes this value, so 0 is stored as 0 rather than NULL, unlike the string
	''' fields and the months field.
	''' </summary>
	Private mintPayNowDays As Integer
	Private mstrAutoAccrueUsingDoctype As String
	Private mstrAutoAccrueSuspenseNom As String
	Private mstrUseItemAllocation As String
	Private mstrUseFinishingOrders As String
	Private mstrDefaultFinishingItem As String
	Private mstrUseQuoting As String
	Private mstrUseProduction As String
	Private mstrUseSCM As String
	Private mstrReverseCreditTemplate As String
	Private mstrUseElectronicTrading As String
	Private mstrUseQuarantineStock As String
	Private mstrUseBartender As String
	Private mintUseByDefaultMonths As Integer

	''' <summary>
	''' Reads the company's row, or adds a new one to the in-memory table, copies the fields onto it
	''' and lets the adapter send one INSERT or UPDATE. Returns True only after daP21.Update
	''' completes. An empty required field returns False before Update is reached, so nothing is
	''' written to the database.
	''' </summary>
	Public Function Save() As Boolean
		Dim blnReturn As Boolean
		Dim cnP21 As SqlConnection
		Dim cmdP21 As SqlCommand
		Dim daP21 As SqlDataAdapter
		Dim dsP21 As DataSet
		Dim drP21 As DataRow
		Dim scbP21 As SqlCommandBuilder
		Dim strSQL As String
		Dim intRecAffected As Integer

		Try
			'Initialise the variables...
			blnReturn = False

			'Open the database connection...
			cnP21 = New SqlConnection
			cnP21.ConnectionString = mdl.ConnectString
			cnP21.Open()

			'Load the current values in the record to update...
			strSQL = "SELECT *" & VB.vbNewLine
			strSQL = strSQL & " FROM PCSDBA.WORKFLOW_SETTINGS" & VB.vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & VB.vbNewLine

			'Fill the data set with the required records...
			cmdP21 = New SqlCommand(strSQL, cnP21)
			' If() turns a Nothing CompanyCode into "", so the parameter always carries a string
			' and the same row is addressed as in Retrieve.
			cmdP21.Parameters.AddWithValue("@COMPANY", If(mdl.CompanyCode, ""))
			daP21 = New SqlDataAdapter
			dsP21 = New DataSet("dsInsert")
			daP21.SelectCommand = cmdP21
			' Fill uses the connection that is already open and leaves it open. Zero rows means no
			' settings are stored yet for this company.
			daP21.Fill(dsP21, "Insert")

			'Build command set to update the data tables...
			scbP21 = New SqlCommandBuilder(daP21)

			' When Update runs, the command builder created above generates the INSERT or UPDATE
			' from the schema of the SELECT *. Leaving this Using block disposes the connection,
			' including on the early Return taken for an empty required field.
			Using cnP21
				'...exist in the database...
				If dsP21.Tables(0).Rows.Count = 0 Then
					'...doesn't exist, so we need to insert a new record...
					drP21 = dsP21.Tables(0).NewRow
					' Adding the row before setting any column puts it in the Added state, so
					' Update issues an INSERT for it. COMPANY is filled in only for a new row, and
					' an empty CompanyCode stops the save at that point.
					dsP21.Tables(0).Rows.Add(drP21)

					'...add the key fields...
					If mdl.CompanyCode <> "" Then drP21("COMPANY") = mdl.CompanyCode Else mstrErrorMessage = "The property for string field Company cannot be null." : Return blnReturn

				Else
					' An existing row is edited in place, so Update issues an UPDATE. If several
					' rows match, only the first is used.
					drP21 = dsP21.Tables(0).Rows(0)

				End If

				' These five columns are required. An empty value, or Nothing, which VB's = treats
				' as equal to "", sets ErrorMessage and returns False. For example, B2BMethod =
				' "XREF" with UseMaintItems = "" stops at the third check, and no SQL is sent.
				If mstrB2BMethod <> "" Then drP21("B2B_METHOD") = mstrB2BMethod Else mstrErrorMessage = "The property for string field B2BMethod cannot be null." : Return blnReturn
				If mstrUseDeliveryOrders <> "" Then drP21("USE_DELIVERY_ORDERS") = mstrUseDeliveryOrders Else mstrErrorMessage = "The property for string field UseDeliveryOrders cannot be null." : Return blnReturn
				If mstrUseMaintItems <> "" Then drP21("USE_MAINT_ITEMS") = mstrUseMaintItems Else mstrErrorMessage = "The property for string field UseMaintItems cannot be null." : Return blnReturn
				If mstrUseDeliveryConf <> "" Then drP21("USE_DELIVERY_CONF") = mstrUseDeliveryConf Else mstrErrorMessage = "The property for string field UseDeliveryConf cannot be null." : Return blnReturn
				If mstrUseSettlementInvoices <> "" Then drP21("USE_SETTLEMENT_INVOICES") = mstrUseSettlementInvoices Else mstrErrorMessage = "The property for string field UseSettlementInvoices cannot be null." : Return blnReturn
				' From here on an empty string is stored as NULL instead of being rejected.
				' Retrieve turns NULL back into its default, so UseClearance = "" is saved as NULL
				' and read back as "N", while a template left as "" comes back as "".
				If mstrPostWIPToDoctype <> "" Then drP21("POST_WIP_TO_DOCTYPE") = mstrPostWIPToDoctype Else drP21("POST_WIP_TO_DOCTYPE") = System.DBNull.Value
				If mstrReverseWIPToDoctype <> "" Then drP21("REVERSE_WIP_TO_DOCTYPE") = mstrReverseWIPToDoctype Else drP21("REVERSE_WIP_TO_DOCTYPE") = System.DBNull.Value
				If mstrCreditNoteTemplate <> "" Then drP21("CREDIT_NOTE_TEMPLATE") = mstrCreditNoteTemplate Else drP21("CREDIT_NOTE_TEMPLATE") = System.DBNull.Value
				If mstrPostWIPToNominal <> "" Then drP21("POST_WIP_TO_NOMINAL") = mstrPostWIPToNominal Else drP21("POST_WIP_TO_NOMINAL") = System.DBNull.Value
				If mstrPostWIPToAccount <> "" Then drP21("POST_WIP_TO_ACCOUNT") = mstrPostWIPToAccount Else drP21("POST_WIP_TO_ACCOUNT") = System.DBNull.Value
				If mstrUseCorporatePackageInvoices <> "" Then drP21("USE_CORPORATE_PACKAGE_INVOICES") = mstrUseCorporatePackageInvoices Else drP21("USE_CORPORATE_PACKAGE_INVOICES") = System.DBNull.Value
				If mstrUseWorksheetOrders <> "" Then drP21("USE_WORKSHEET_ORDERS") = mstrUseWorksheetOrders Else drP21("USE_WORKSHEET_ORDERS") = System.DBNull.Value
				If mstrAccrualTemplate <> "" Then drP21("ACCRUAL_TEMPLATE") = mstrAccrualTemplate Else drP21("ACCRUAL_TEMPLATE") = System.DBNull.Value
				If mstrUseClearance <> "" Then drP21("USE_CLEARANCE") = mstrUseClearance Else drP21("USE_CLEARANCE") = System.DBNull.Value
				If mstrUseBulkInvoicing <> "" Then drP21("USE_BULK_INVOICING") = mstrUseBulkInvoicing Else drP21("USE_BULK_INVOICING") = System.DBNull.Value
				If mstrUseBulkReturns <> "" Then drP21("USE_BULK_RETURNS") = mstrUseBulkReturns Else drP21("USE_BULK_RETURNS") = System.DBNull.Value
				If mstrUseAutoDespatches <> "" Then drP21("USE_AUTO_DESPATCHES") = mstrUseAutoDespatches Else drP21("USE_AUTO_DESPATCHES") = System.DBNull.Value
				' Written unconditionally, so zero and negative values are stored as given, unlike
				' USE_BY_DEFAULT_MONTHS.
				drP21("PAY_NOW_DAYS") = mintPayNowDays
				If mstrAutoAccrueUsingDoctype <> "" Then drP21("AUTO_ACCRUE_USING_DOCTYPE") = mstrAutoAccrueUsingDoctype Else drP21("AUTO_ACCRUE_USING_DOCTYPE") = System.DBNull.Value
				If mstrAutoAccrueSuspenseNom <> "" Then drP21("AUTO_ACCRUE_SUSPENSE_NOM") = mstrAutoAccrueSuspenseNom Else drP21("AUTO_ACCRUE_SUSPENSE_NOM") = System.DBNull.Value

				' Each later column is wrapped in its own Try because DataRow's indexer throws
				' when the table has no column of that name. In that case only that field is
				' skipped, and the rest of the save goes ahead.
				Try
					If mstrUseItemAllocation <> "" Then drP21("USE_ITEM_ALLOCATION") = mstrUseItemAllocation Else drP21("USE_ITEM_ALLOCATION") = System.DBNull.Value
				Catch ex As Exception

				End Try

				Try
					If mstrUseFinishingOrders <> "" Then drP21("USE_FINISHING_ORDERS") = mstrUseFinishingOrders Else drP21("USE_FINISHING_ORDERS") = System.DBNull.Value
				Catch ex As Exception

				End Try

				Try
					If mstrDefaultFinishingItem <> "" Then drP21("DEFAULT_FINISHING_ITEM") = mstrDefaultFinishingItem Else drP21("DEFAULT_FINISHING_ITEM") = System.DBNull.Value
				Catch ex As Exception

				End Try

				Try
					If mstrUseQuoting <> "" Then drP21("USE_QUOTING") = mstrUseQuoting Else drP21("USE_QUOTING") = System.DBNull.Value
				Catch ex As Exception

				End Try

				Try
					If mstrUseProduction <> "" Then drP21("USE_PRODUCTION") = mstrUseProduction Else drP21("USE_PRODUCTION") = System.DBNull.Value
				Catch ex As Exception

				End Try

				Try
					If mstrUseSCM <> "" Then drP21("USE_SCM") = mstrUseSCM Else drP21("USE_SCM") = System.DBNull.Value
				Catch ex As Exception

				End Try

				Try
					If mstrReverseCreditTemplate <> "" Then drP21("REVERSE_CREDIT_TEMPLATE") = mstrReverseCreditTemplate Else drP21("REVERSE_CREDIT_TEMPLATE") = System.DBNull.Value
				Catch ex As Exception

				End Try

				' Set to NULL on every save, whatever the row held before, and the class keeps no
				' field for it. No Try surrounds this line, so a table without the column makes
				' the whole save fail.
				drP21("SEAFOOD_MULTI_DB") = System.DBNull.Value

				Try
					If mstrUseElectronicTrading <> "" Then drP21("USE_ELECTRONIC_TRADING") = mstrUseElectronicTrading Else drP21("USE_ELECTRONIC_TRADING") = System.DBNull.Value
				Catch ex As Exception

				End Try

				Try
					If mstrUseQuarantineStock <> "" Then drP21("USE_QUARANTINE_STOCK") = mstrUseQuarantineStock Else drP21("USE_QUARANTINE_STOCK") = System.DBNull.Value
				Catch ex As Exception

				End Try


				' USE_BARTENDER and USE_BY_DEFAULT_MONTHS share one Try. If the table has no
				' USE_BARTENDER column, the months value is skipped as well.
				Try
					If mstrUseBartender <> "" Then drP21("USE_BARTENDER") = mstrUseBartender Else drP21("USE_BARTENDER") = System.DBNull.Value
					' Zero or a negative number is stored as NULL. Retrieve then reads it
					' back as 0.
					If mintUseByDefaultMonths > 0 Then drP21("USE_BY_DEFAULT_MONTHS") = mintUseByDefaultMonths Else drP21("USE_BY_DEFAULT_MONTHS") = System.DBNull.Value
				Catch ex As Exception

				End Try

				' Sends the single pending row. A database error here jumps to the outer Catch, so
				' the method returns False with the exception message.
				intRecAffected = daP21.Update(dsP21, "Insert")

			End Using

			blnReturn = True
			daP21 = Nothing
			dsP21 = Nothing
			cnP21.Close()

		Catch ex As Exception
			' Any failure ends up here, whether a connection error, a missing column on an
			' unguarded assignment above, or a failed Update. The exception is recorded and never
			' rethrown.
			mstrErrorMessage = ex.Message
			If cnP21 IsNot Nothing Then cnP21.Dispose()

		End Try

		Return blnReturn

	End Function

	''' <summary>
	''' Resets every field to its default, then overwrites the fields from the company's row when
	''' exactly one row matches. Returns True only in that one-row case. Zero rows or several rows
	''' return False without setting ErrorMessage, so the message cannot tell "nothing stored" apart
	''' from duplicates.
	''' </summary>
	Public Function Retrieve() As Boolean
		Dim blnReturn As Boolean
		Dim cnP21 As SqlConnection
		Dim cmd As SqlCommand
		Dim da As SqlDataAdapter
		Dim ds As DataSet
		Dim dr As DataRow
		Dim strSQL As String

		Try
			'Initialise variables...
			blnReturn = False

			' Defaults apply even when the read fails, so a False result still leaves these
			' values. UseElectronicTrading, UseQuarantineStock and UseBartender are cleared
			' and UseByDefaultMonths is set to 0.
			mstrB2BMethod = "XREF"
			mstrUseDeliveryOrders = "N"
			mstrUseMaintItems = "N"
			mstrUseDeliveryConf = "N"
			mstrUseSettlementInvoices = "N"
			mstrUseInvoiceHsk = "N"
			mstrUseInvoiceRepost = "N"
			mstrUseInvoiceSurcharges = "N"
			mstrPostWIPToDoctype = ""
			mstrReverseWIPToDoctype = ""
			mstrCreditNoteTemplate = ""
			mstrPostWIPToNominal = ""
			mstrPostWIPToAccount = ""
			mstrUseCorporatePackageInvoices = "N"
			mstrUseWorksheetOrders = "N"
			mstrAccrualTemplate = ""
			mstrUseClearance = "N"
			mstrUseBulkReturns = "N"
			mstrUseBulkInvoicing = "N"
			mstrUseAutoDespatches = "N"
			mintPayNowDays = 0
			mstrAutoAccrueUsingDoctype = ""
			mstrAutoAccrueSuspenseNom = ""
			mstrUseItemAllocation = "N"
			mstrUseFinishingOrders = "N"
			mstrDefaultFinishingItem = ""
			mstrUseQuoting = "N"
			mstrUseProduction = "N"
			mstrUseSCM = "N"
			mstrReverseCreditTemplate = ""
			mstrUseElectronicTrading = ""
			mstrUseQuarantineStock = ""
			mstrUseBartender = ""
			mintUseByDefaultMonths = 0

			'Open the database connection...
			cnP21 = New SqlConnection
			cnP21.ConnectionString = mdl.ConnectString
			cnP21.Open()

			strSQL = "SELECT *" & VB.vbNewLine
			strSQL = strSQL & " FROM PCSDBA.WORKFLOW_SETTINGS" & VB.vbNewLine
			strSQL = strSQL & " WHERE COMPANY = @COMPANY" & VB.vbNewLine

			'Fill the data set with the required records...
			cmd = New SqlCommand(strSQL, cnP21)
			' Uses the same COMPANY parameter as Save, so both methods address the same row.
			cmd.Parameters.AddWithValue("@COMPANY", If(mdl.CompanyCode, ""))
			da = New SqlDataAdapter
			ds = New DataSet("dsLookup")
			da.SelectCommand = cmd
			da.Fill(ds, "Lookup")

			'Make sure that we only have 1 record...
			If ds.Tables(0).Rows.Count = 1 Then
				' Values are copied out by column name from the single matching row.
				dr = ds.Tables(0).Rows(0)
				' With Option Strict Off, the Object from the row converts implicitly to String.
				' These five columns are not checked for NULL, so a NULL throws and the outer
				' Catch returns False. Fields copied before the failure keep their read values,
				' and the rest keep their defaults.
				mstrB2BMethod = dr("B2B_METHOD")
				mstrUseDeliveryOrders = dr("USE_DELIVERY_ORDERS")
				mstrUseMaintItems = dr("USE_MAINT_ITEMS")
				mstrUseDeliveryConf = dr("USE_DELIVERY_CONF")
				mstrUseSettlementInvoices = dr("USE_SETTLEMENT_INVOICES")
				' Nullable columns are copied only when they hold a value, so a NULL leaves the
				' default set above; for example, a NULL USE_CLEARANCE yields "N".
				If Not dr.IsNull("POST_WIP_TO_DOCTYPE") Then mstrPostWIPToDoctype = dr("POST_WIP_TO_DOCTYPE")
				If Not dr.IsNull("REVERSE_WIP_TO_DOCTYPE") Then mstrReverseWIPToDoctype = dr("REVERSE_WIP_TO_DOCTYPE")
				If Not dr.IsNull("CREDIT_NOTE_TEMPLATE") Then mstrCreditNoteTemplate = dr("CREDIT_NOTE_TEMPLATE")
				If Not dr.IsNull("POST_WIP_TO_NOMINAL") Then mstrPostWIPToNominal = dr("POST_WIP_TO_NOMINAL")
				If Not dr.IsNull("POST_WIP_TO_ACCOUNT") Then mstrPostWIPToAccount = dr("POST_WIP_TO_ACCOUNT")
				If Not dr.IsNull("USE_CORPORATE_PACKAGE_INVOICES") Then mstrUseCorporatePackageInvoices = dr("USE_CORPORATE_PACKAGE_INVOICES")
				If Not dr.IsNull("USE_WORKSHEET_ORDERS") Then mstrUseWorksheetOrders = dr("USE_WORKSHEET_ORDERS")
				If Not dr.IsNull("ACCRUAL_TEMPLATE") Then mstrAccrualTemplate = dr("ACCRUAL_TEMPLATE")
				If Not dr.IsNull("USE_CLEARANCE") Then mstrUseClearance = dr("USE_CLEARANCE")
				If Not dr.IsNull("USE_BULK_RETURNS") Then mstrUseBulkReturns = dr("USE_BULK_RETURNS")
				If Not dr.IsNull("USE_BULK_INVOICING") Then mstrUseBulkInvoicing = dr("USE_BULK_INVOICING")
				If Not dr.IsNull("USE_AUTO_DESPATCHES") Then mstrUseAutoDespatches = dr("USE_AUTO_DESPATCHES")
				' Converts implicitly to Integer; a NULL leaves 0.
				If Not dr.IsNull("PAY_NOW_DAYS") Then mintPayNowDays = dr("PAY_NOW_DAYS")
				If Not dr.IsNull("AUTO_ACCRUE_USING_DOCTYPE") Then mstrAutoAccrueUsingDoctype = dr("AUTO_ACCRUE_USING_DOCTYPE")
				If Not dr.IsNull("AUTO_ACCRUE_SUSPENSE_NOM") Then mstrAutoAccrueSuspenseNom = dr("AUTO_ACCRUE_SUSPENSE_NOM")

				' As in Save, a missing column is ignored field by field. The default stays in
				' place, and the method can still return True.
				Try
					If Not dr.IsNull("USE_ITEM_ALLOCATION") Then mstrUseItemAllocation = dr("USE_ITEM_ALLOCATION")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("USE_FINISHING_ORDERS") Then mstrUseFinishingOrders = dr("USE_FINISHING_ORDERS")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("DEFAULT_FINISHING_ITEM") Then mstrDefaultFinishingItem = dr("DEFAULT_FINISHING_ITEM")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("USE_QUOTING") Then mstrUseQuoting = dr("USE_QUOTING")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("USE_PRODUCTION") Then mstrUseProduction = dr("USE_PRODUCTION")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("USE_SCM") Then mstrUseSCM = dr("USE_SCM")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("REVERSE_CREDIT_TEMPLATE") Then mstrReverseCreditTemplate = dr("REVERSE_CREDIT_TEMPLATE")
				Catch ex As Exception

				End Try

				Try
					' These three default to "" rather than "N". A NULL or missing column
					' therefore leaves them empty, and a later Save writes NULL for them again.
					If Not dr.IsNull("USE_ELECTRONIC_TRADING") Then mstrUseElectronicTrading = dr("USE_ELECTRONIC_TRADING")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("USE_QUARANTINE_STOCK") Then mstrUseQuarantineStock = dr("USE_QUARANTINE_STOCK")
				Catch ex As Exception

				End Try

				Try
					If Not dr.IsNull("USE_BARTENDER") Then mstrUseBartender = dr("USE_BARTENDER")
					' Shares its Try with USE_BARTENDER, so if that column is missing the months
					' value stays 0.
					If Not dr.IsNull("USE_BY_DEFAULT_MONTHS") Then mintUseByDefaultMonths = dr("USE_BY_DEFAULT_MONTHS")
				Catch ex As Exception

				End Try

				blnReturn = True
			End If

			da = Nothing
			ds = Nothing
			' Also reached on the zero-row and multi-row paths, so the connection is closed before
			' False is returned.
			cnP21.Close()

		Catch ex As Exception
			mstrErrorMessage = ex.Message
			' Only the failure path disposes the connection; the normal path closes it instead.
			If cnP21 IsNot Nothing Then cnP21.Dispose()

		End Try

		Return (blnReturn)

	End Function

	''' <summary>
	''' Must be set before Save or Retrieve. Both methods read ConnectString and CompanyCode from it
	''' at each call, so changing CompanyCode points the next call at another company's row.
	''' </summary>
	Public Property DatabaseLogon() As clsDatabaseLogon
		Get
			Return mdl
		End Get
		Set (value As clsDatabaseLogon)
			mdl = value
		End Set
	End Property

	Public Property ErrorMessage() As String
		Get
			Return mstrErrorMessage
		End Get
		Set (value As String)
			mstrErrorMessage = value
		End Set
	End Property

	''' <summary>
	''' Required by Save. Retrieve sets it to "XREF" before reading the row.
	''' </summary>
	Public Property B2BMethod() As String
		Get
			Return mstrB2BMethod
		End Get
		Set (value As String)
			mstrB2BMethod = value
		End Set
	End Property

	''' <summary>
	''' Required by Save like B2BMethod; UseMaintItems, UseDeliveryConf and UseSettlementInvoices
	''' follow the same rule, each defaulting to "N" in Retrieve.
	''' </summary>
	Public Property UseDeliveryOrders() As String
		Get
			Return mstrUseDeliveryOrders
		End Get
		Set (value As String)
			mstrUseDeliveryOrders = value
		End Set
	End Property

	Public Property UseMaintItems() As String
		Get
			Return mstrUseMaintItems
		End Get
		Set (value As String)
			mstrUseMaintItems = value
		End Set
	End Property

	Public Property UseDeliveryConf() As String
		Get
			Return mstrUseDeliveryConf
		End Get
		Set (value As String)
			mstrUseDeliveryConf = value
		End Set
	End Property

	Public Property UseSettlementInvoices() As String
		Get
			Return mstrUseSettlementInvoices
		End Get
		Set (value As String)
			mstrUseSettlementInvoices = value
		End Set
	End Property

	Public Property UseInvoiceHsk() As String
		Get
			Return mstrUseInvoiceHsk
		End Get
		Set (value As String)
			mstrUseInvoiceHsk = value
		End Set
	End Property

	Public Property UseInvoiceRepost() As String
		Get
			Return mstrUseInvoiceRepost
		End Get
		Set (value As String)
			mstrUseInvoiceRepost = value
		End Set
	End Property

	Public Property UseInvoiceSurcharges() As String
		Get
			Return mstrUseInvoiceSurcharges
		End Get
		Set (value As String)
			mstrUseInvoiceSurcharges = value
		End Set
	End Property

	''' <summary>
	''' Optional: "" is saved as NULL, and Retrieve returns "" when the column is NULL.
	''' </summary>
	Public Property PostWIPToDoctype() As String
		Get
			Return mstrPostWIPToDoctype
		End Get
		Set (value As String)
			mstrPostWIPToDoctype = value
		End Set
	End Property

	Public Property ReverseWIPToDoctype() As String
		Get
			Return mstrReverseWIPToDoctype
		End Get
		Set (value As String)
			mstrReverseWIPToDoctype = value
		End Set
	End Property

	Public Property CreditNoteTemplate() As String
		Get
			Return mstrCreditNoteTemplate
		End Get
		Set (value As String)
			mstrCreditNoteTemplate = value
		End Set
	End Property

	Public Property PostWIPToNominal() As String
		Get
			Return mstrPostWIPToNominal
		End Get
		Set (value As String)
			mstrPostWIPToNominal = value
		End Set
	End Property

	Public Property PostWIPToAccount() As String
		Get
			Return mstrPostWIPToAccount
		End Get
		Set (value As String)
			mstrPostWIPToAccount = value
		End Set
	End Property

	Public Property UseCorporatePackageInvoices() As String
		Get
			Return mstrUseCorporatePackageInvoices
		End Get
		Set (value As String)
			mstrUseCorporatePackageInvoices = value
		End Set
	End Property

	Public Property UseWorksheetOrders() As String
		Get
			Return mstrUseWorksheetOrders
		End Get
		Set (value As String)
			mstrUseWorksheetOrders = value
		End Set
	End Property

	Public Property AccrualTemplate() As String
		Get
			Return mstrAccrualTemplate
		End Get
		Set (value As String)
			mstrAccrualTemplate = value
		End Set
	End Property

	Public Property UseClearance() As String
		Get
			Return mstrUseClearance
		End Get
		Set (value As String)
			mstrUseClearance = value
		End Set
	End Property

	Public Property UseBulkReturns() As String
		Get
			Return mstrUseBulkReturns
		End Get
		Set (value As String)
			mstrUseBulkReturns = value
		End Set
	End Property

	Public Property UseBulkInvoicing() As String
		Get
			Return mstrUseBulkInvoicing
		End Get
		Set (value As String)
			mstrUseBulkInvoicing = value
		End Set
	End Property

	Public Property UseAutoDespatches() As String
		Get
			Return mstrUseAutoDespatches
		End Get
		Set (value As String)
			mstrUseAutoDespatches = value
		End Set
	End Property

	''' <summary>
	''' No range check. Save stores any Integer as given, and Retrieve returns 0 when the column is
	''' NULL.
	''' </summary>
	Public Property PayNowDays() As Integer
		Get
			Return mintPayNowDays
		End Get
		Set (value As Integer)
			mintPayNowDays = value
		End Set
	End Property

	Public Property AutoAccrueUsingDoctype() As String
		Get
			Return mstrAutoAccrueUsingDoctype
		End Get
		Set (value As String)
			mstrAutoAccrueUsingDoctype = value
		End Set
	End Property

	Public Property AutoAccrueSuspenseNom() As String
		Get
			Return mstrAutoAccrueSuspenseNom
		End Get
		Set (value As String)
			mstrAutoAccrueSuspenseNom = value
		End Set
	End Property

	''' <summary>
	''' Retrieve defaults this to "N" and keeps that default when the database has no such column.
	''' Save skips the column silently in that case.
	''' </summary>
	Public Property UseItemAllocation() As String
		Get
			Return mstrUseItemAllocation
		End Get
		Set (value As String)
			mstrUseItemAllocation = value
		End Set
	End Property

	Public Property UseFinishingOrders() As String
		Get
			Return mstrUseFinishingOrders
		End Get
		Set (value As String)
			mstrUseFinishingOrders = value
		End Set
	End Property

	Public Property DefaultFinishingItem() As String
		Get
			Return mstrDefaultFinishingItem
		End Get
		Set (value As String)
			mstrDefaultFinishingItem = value
		End Set
	End Property

	Public Property UseQuoting() As String
		Get
			Return mstrUseQuoting
		End Get
		Set (value As String)
			mstrUseQuoting = value
		End Set
	End Property

	Public Property UseProduction() As String
		Get
			Return mstrUseProduction
		End Get
		Set (value As String)
			mstrUseProduction = value
		End Set
	End Property

	Public Property UseSCM() As String
		Get
			Return mstrUseSCM
		End Get
		Set (value As String)
			mstrUseSCM = value
		End Set
	End Property

	Public Property ReverseCreditTemplate() As String
		Get
			Return mstrReverseCreditTemplate
		End Get
		Set (value As String)
			mstrReverseCreditTemplate = value
		End Set
	End Property

	''' <summary>
	''' Defaults to "" rather than "N", so an unset value round-trips as NULL and comes back as "".
	''' </summary>
	Public Property UseElectronicTrading() As String
		Get
			Return mstrUseElectronicTrading
		End Get
		Set (value As String)
			mstrUseElectronicTrading = value
		End Set
	End Property

	Public Property UseQuarantineStock() As String
		Get
			Return mstrUseQuarantineStock
		End Get
		Set (value As String)
			mstrUseQuarantineStock = value
		End Set
	End Property

	Public Property UseBartender() As String
		Get
			Return mstrUseBartender
		End Get
		Set (value As String)
			mstrUseBartender = value
		End Set
	End Property

	''' <summary>
	''' No check is made here. Save applies the greater-than-zero rule when writing, and Retrieve
	''' returns 0 for NULL.
	''' </summary>
	Public Property UseByDefaultMonths() As Integer
		Get
			Return mintUseByDefaultMonths
		End Get
		Set (value As Integer)
			mintUseByDefaultMonths = value
		End Set
	End Property

End Class
