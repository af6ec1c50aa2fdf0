' Maps one row of DSDBA.EMPLOYEES to fields and reads, writes and deletes it by employee id, with
' a lookup by user id and a search for the single default buyer. Save selects the row by
' EmployeeId, inserts a new row when none matches or updates the found one through a command
' builder, and after an insert reads back the identity the database assigned. Retrieve turns NULL
' columns into Nothing, 0 or -1, values that Save writes back as NULL. Caught exceptions go to
' ErrorMessage and, when Testing is set, the console; each method opens its connection before its
' Try, so a failure to open reaches the caller.
Option Explicit On

Imports System.Data.Sql
Imports System.Data.SqlClient

Public Class clsTaltavelEmployee
	Private mstrConnection As String
	''' <summary>
	''' When True, every caught exception message is also written to the console.
	''' </summary>
	Private mblnTesting As Boolean
	''' <summary>
	''' Holds the message of the last failure; no method clears it, so it can hold an older message
	''' and should be read only when a call reports failure.
	''' </summary>
	Private mstrErrorMessage As String
	''' <summary>
	''' Key for Save, Retrieve and Delete; Save replaces it with the generated identity after an
	''' insert, and a lookup by user id replaces it with the stored id.
	''' </summary>
	Private mintEmployeeId As Integer
	Private mstrCompany As String
	Private mstrSurname As String
	Private mstrForenames As String
	Private mstrInitials As String
	Private mstrTitle As String
	Private mstrStatus As String
	Private mstrTimesheets As String
	Private mstrUserid As String
	Private mstrChargeRateStd As String
	Private mstrChargeRateOt1 As String
	Private mstrChargeRateOt2 As String
	Private mstrDepartment As String
	Private mdblStandardHours As Double
	Private mstrStockLocation As String
	Private mstrJobCode As String
	Private mstrDefaultBuyer As String
	Private mstrAllLocations As String
	Private mintInvoiceAddress As Integer
	Private mintDeliveryAddress As Integer
	Private mstrEmail As String
	Private mstrPhone1 As String
	Private mstrPhone2 As String
	Private mstrNotes As String
	Private mstrOffice As String
	Private mstrEnableOtherTrays As String

	Public Function Save() As Integer

		Dim strSQL As String
		Dim cnInsert As SqlConnection
		Dim cmInsert As SqlCommand
		Dim adInsert As SqlDataAdapter
		Dim dsInsert As DataSet
		Dim drRow As DataRow
		Dim cbUpdate As SqlCommandBuilder
		Dim intRecordsAffected As Integer
		Dim cmIdentity As SqlCommand
		Dim blnNewRow As Boolean = False

		' Stays 0 when a required field is empty or an exception occurs; otherwise Save returns
		' the employee id, which after an insert is the newly generated one.
		Save = 0

		cnInsert = New SqlConnection
		cnInsert.ConnectionString = mstrConnection
		cnInsert.Open()

		Try
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.EMPLOYEES" & vbNewLine
			' The integer id is placed straight into the text; an id such as 0 that matches no row
			' makes Save insert a new row.
			strSQL = strSQL & " WHERE employee_id = " & mintEmployeeId & vbNewLine

			cmInsert = New SqlCommand(strSQL, cnInsert)
			adInsert = New SqlDataAdapter
			dsInsert = New DataSet("dsInsert")

			adInsert.SelectCommand = cmInsert
			adInsert.Fill(dsInsert, "Insert")

			' The builder derives INSERT and UPDATE commands from the SELECT * above, and Update
			' picks INSERT for the added row or UPDATE for the modified one.
			cbUpdate = New SqlCommandBuilder(adInsert)
			Using cnInsert

				If dsInsert.Tables(0).Rows.Count = 0 Then
					drRow = dsInsert.Tables(0).NewRow
					dsInsert.Tables(0).Rows.Add(drRow)
					' Marks the insert case so the generated identity is read back only for a new
					' row.
					blnNewRow = True
				Else
					drRow = dsInsert.Tables(0).Rows(0)
				End If

				' Written in both cases; for an existing row it equals the id that found the row.
				drRow.Item("employee_id") = mintEmployeeId


				' Company through Timesheets are required: the first empty one, in this order,
				' sets ErrorMessage and returns 0 before anything reaches the database, and VB
				' treats Nothing as equal to "", so an unset property also fails.
				If mstrCompany <> "" Then
					drRow.Item("company") = mstrCompany
				Else
					mstrErrorMessage = "The property for string field Company cannot be null."
					Exit Function
				End If

				If mstrSurname <> "" Then
					drRow.Item("surname") = mstrSurname
				Else
					mstrErrorMessage = "The property for string field Surname cannot be null."
					Exit Function
				End If

				If mstrForenames <> "" Then
					drRow.Item("forenames") = mstrForenames
				Else
					mstrErrorMessage = "The property for string field Forenames cannot be null."
					Exit Function
				End If

				If mstrInitials <> "" Then
					drRow.Item("initials") = mstrInitials
				Else
					mstrErrorMessage = "The property for string field Initials cannot be null."
					Exit Function
				End If

				If mstrTitle <> "" Then
					drRow.Item("title") = mstrTitle
				Else
					mstrErrorMessage = "The property for string field Title cannot be null."
					Exit Function
				End If

				If mstrStatus <> "" Then
					drRow.Item("status") = mstrStatus
				Else
					mstrErrorMessage = "The property for string field Status cannot be null."
					Exit Function
				End If

				If mstrTimesheets <> "" Then
					drRow.Item("timesheets") = mstrTimesheets
				Else
					mstrErrorMessage = "The property for string field Timesheets cannot be null."
					Exit Function
				End If

				' From here every field is optional and an empty string writes NULL; for example a
				' Userid of "" is saved as NULL, which Retrieve reads back as Nothing.
				If mstrUserid <> "" Then
					drRow.Item("userid") = mstrUserid
				Else
					drRow.Item("userid") = DBNull.Value
				End If

				If mstrChargeRateStd <> "" Then
					drRow.Item("charge_rate_std") = mstrChargeRateStd
				Else
					drRow.Item("charge_rate_std") = DBNull.Value
				End If

				If mstrChargeRateOt1 <> "" Then
					drRow.Item("charge_rate_ot1") = mstrChargeRateOt1
				Else
					drRow.Item("charge_rate_ot1") = DBNull.Value
				End If

				If mstrChargeRateOt2 <> "" Then
					drRow.Item("charge_rate_ot2") = mstrChargeRateOt2
				Else
					drRow.Item("charge_rate_ot2") = DBNull.Value
				End If

				If mstrDepartment <> "" Then
					drRow.Item("department") = mstrDepartment
				Else
					drRow.Item("department") = DBNull.Value
				End If

				If mdblStandardHours <> 0 Then
					drRow.Item("standard_hours") = mdblStandardHours
				Else
					drRow.Item("standard_hours") = DBNull.Value
				End If

				If mstrStockLocation <> "" Then
					drRow.Item("stock_location") = mstrStockLocation
				Else
					drRow.Item("stock_location") = DBNull.Value
				End If

				If mstrJobCode <> "" Then
					drRow.Item("job_code") = mstrJobCode
				Else
					drRow.Item("job_code") = DBNull.Value
				End If

				If mstrDefaultBuyer <> "" Then
					drRow.Item("default_buyer") = mstrDefaultBuyer
				Else
					drRow.Item("default_buyer") = DBNull.Value
				End If

				If mstrAllLocations <> "" Then
					drRow.Item("all_locations") = mstrAllLocations
				Else
					drRow.Item("all_locations") = DBNull.Value
				End If

				' 0 and the -1 that Retrieve gives for a NULL address both map to NULL, so
				' saving a loaded record with no invoice address keeps it NULL.
				If mintInvoiceAddress > 0 Then
					drRow.Item("invoice_address") = mintInvoiceAddress
				Else
					drRow.Item("invoice_address") = DBNull.Value
				End If

				' Same mapping as the invoice address: 42 is written as 42, while 0 or the -1 from
				' Retrieve is written as NULL.
				If mintDeliveryAddress > 0 Then
					drRow.Item("delivery_address") = mintDeliveryAddress
				Else
					drRow.Item("delivery_address") = DBNull.Value
				End If

				If mstrEmail <> "" Then
					drRow.Item("email") = mstrEmail
				Else
					drRow.Item("email") = DBNull.Value
				End If

				If mstrPhone1 <> "" Then
					drRow.Item("phone1") = mstrPhone1
				Else
					drRow.Item("phone1") = DBNull.Value
				End If

				If mstrPhone2 <> "" Then
					drRow.Item("phone2") = mstrPhone2
				Else
					drRow.Item("phone2") = DBNull.Value
				End If

				If mstrNotes <> "" Then
					drRow.Item("notes") = mstrNotes
				Else
					drRow.Item("notes") = DBNull.Value
				End If

				If mstrOffice <> "" Then
					drRow.Item("office") = mstrOffice
				Else
					drRow.Item("office") = DBNull.Value
				End If

				If mstrEnableOtherTrays <> "" Then
					drRow.Item("enable_other_trays") = mstrEnableOtherTrays
				Else
					drRow.Item("enable_other_trays") = DBNull.Value
				End If

				' Issues the INSERT or UPDATE built by the command builder and returns the number
				' of rows changed.
				intRecordsAffected = adInsert.Update(dsInsert, "Insert")

				If intRecordsAffected = 1 Then
					If blnNewRow Then
						' The identity query runs on the same open connection right after the
						' insert, before the Using block disposes it; for example, if the new row
						' is numbered 57, Save returns 57 and EmployeeId becomes 57.
						cmIdentity = New SqlCommand
						cmIdentity.Connection = cnInsert
						cmIdentity.CommandText = "SELECT @@IDENTITY"
						mintEmployeeId = System.Convert.ToInt32(cmIdentity.ExecuteScalar())
					End If
				End If

			End Using

			' Also reached when Update changed no row; the EmployeeId is then returned unchanged.
			Save = mintEmployeeId

			adInsert = Nothing
			dsInsert = Nothing
		Catch excError As Exception
			mstrErrorMessage = excError.Message
			' Printing happens only in testing mode; the message is kept in ErrorMessage either
			' way.
			If mblnTesting Then
				System.Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		' An early Exit Function skips this line, but leaving the Using block has already disposed
		' the connection.
		cnInsert.Close()

	End Function

	''' <summary>
	''' A non-empty user id looks the employee up by the userid column; with no argument or "", the
	''' lookup uses the current EmployeeId.
	''' </summary>
	Public Function Retrieve(Optional ByVal strUserID As String = "") As Boolean

		Dim strSQL As String
		Dim cnLookup As SqlConnection
		Dim cmLookup As SqlCommand
		Dim adLookup As SqlDataAdapter
		Dim dsLookup As DataSet
		Dim drRow As DataRow

		Retrieve = False

		cnLookup = New SqlConnection
		cnLookup.ConnectionString = mstrConnection
		cnLookup.Open()

		Try

			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.EMPLOYEES" & vbNewLine

			If strUserID <> "" Then
				strSQL = strSQL & " WHERE [userid] = @UserId" & vbNewLine
			Else
				strSQL = strSQL & " WHERE employee_id = " & mintEmployeeId & vbNewLine
			End If

			cmLookup = New SqlCommand(strSQL, cnLookup)
			If strUserID <> "" Then
				' Only the user id branch needs a parameter, because the other branch places the
				' integer id in the text.
				cmLookup.Parameters.AddWithValue("@UserId", strUserID)
			End If
			adLookup = New SqlDataAdapter
			dsLookup = New DataSet("dsLookup")

			adLookup.SelectCommand = cmLookup
			adLookup.Fill(dsLookup, "Lookup")

			' Exactly one row is required; none, or several rows sharing a userid, returns False
			' and leaves all fields as they were.
			If dsLookup.Tables(0).Rows.Count = 1 Then

				drRow = dsLookup.Tables(0).Rows(0)

				' Copying the stored id matters after a lookup by user id, since the object then
				' holds the key that Save and Delete use.
				mintEmployeeId = drRow.Item("employee_id")
				mstrCompany = drRow.Item("company")
				mstrSurname = drRow.Item("surname")
				mstrForenames = drRow.Item("forenames")
				mstrInitials = drRow.Item("initials")
				mstrTitle = drRow.Item("title")
				mstrStatus = drRow.Item("status")
				mstrTimesheets = drRow.Item("timesheets")

				' A NULL in an optional column clears the field, so reusing one object for
				' several lookups does not carry values over between them.
				mstrUserid = Nothing
				mstrChargeRateStd = Nothing
				mstrChargeRateOt1 = Nothing
				mstrChargeRateOt2 = Nothing
				mstrDepartment = Nothing
				mdblStandardHours = 0
				mstrStockLocation = Nothing
				mstrJobCode = Nothing
				mstrDefaultBuyer = Nothing
				mstrAllLocations = Nothing
				mstrEmail = Nothing
				mstrPhone1 = Nothing
				mstrPhone2 = Nothing
				mstrNotes = Nothing
				mstrOffice = Nothing
				mstrEnableOtherTrays = Nothing
				If drRow.IsNull("userid") = False Then
					mstrUserid = drRow.Item("userid")
				End If

				If drRow.IsNull("charge_rate_std") = False Then
					mstrChargeRateStd = drRow.Item("charge_rate_std")
				End If

				If drRow.IsNull("charge_rate_ot1") = False Then
					mstrChargeRateOt1 = drRow.Item("charge_rate_ot1")
				End If

				If drRow.IsNull("charge_rate_ot2") = False Then
					mstrChargeRateOt2 = drRow.Item("charge_rate_ot2")
				End If

				If drRow.IsNull("department") = False Then
					mstrDepartment = drRow.Item("department")
				End If

				' A NULL leaves StandardHours at the 0 set above, which Save writes back as NULL.
				If drRow.IsNull("standard_hours") = False Then
					mdblStandardHours = drRow.Item("standard_hours")
				End If

				If drRow.IsNull("stock_location") = False Then
					mstrStockLocation = drRow.Item("stock_location")
				End If

				If drRow.IsNull("job_code") = False Then
					mstrJobCode = drRow.Item("job_code")
				End If

				If drRow.IsNull("default_buyer") = False Then
					mstrDefaultBuyer = drRow.Item("default_buyer")
				End If

				If drRow.IsNull("all_locations") = False Then
					mstrAllLocations = drRow.Item("all_locations")
				End If

				' Both address fields are set on every path, to the stored id or -1, which is why
				' they are not cleared with the others above.
				If drRow.IsNull("invoice_address") = False Then
					mintInvoiceAddress = drRow.Item("invoice_address")
				Else
					mintInvoiceAddress = -1
				End If

				If drRow.IsNull("delivery_address") = False Then
					mintDeliveryAddress = drRow.Item("delivery_address")
				Else
					mintDeliveryAddress = -1
				End If

				If drRow.IsNull("email") = False Then
					mstrEmail = drRow.Item("email")
				End If

				If drRow.IsNull("phone1") = False Then
					mstrPhone1 = drRow.Item("phone1")
				End If

				If drRow.IsNull("phone2") = False Then
					mstrPhone2 = drRow.Item("phone2")
				End If

				If drRow.IsNull("notes") = False Then
					mstrNotes = drRow.Item("notes")
				End If

				If drRow.IsNull("office") = False Then
					mstrOffice = drRow.Item("office")
				End If

				If drRow.IsNull("enable_other_trays") = False Then
					mstrEnableOtherTrays = drRow.Item("enable_other_trays")
				End If

				Retrieve = True

			End If

			adLookup = Nothing
			dsLookup = Nothing
		Catch excError As Exception
			mstrErrorMessage = excError.Message
			If mblnTesting Then
				System.Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		cnLookup.Close()

	End Function

	''' <summary>
	''' Gives the id of the one employee flagged DEFAULT_BUYER = 'Y'; none, more than one, or a
	''' failed query returns 0, and only ErrorMessage on this object can change.
	''' </summary>
	Public Function GetDefaultBuyer() As Integer

		Dim strSQL As String
		Dim cnLookup As SqlConnection
		Dim cmLookup As SqlCommand
		Dim adLookup As SqlDataAdapter
		Dim dsLookup As DataSet
		Dim drRow As DataRow

		GetDefaultBuyer = 0

		cnLookup = New SqlConnection
		cnLookup.ConnectionString = mstrConnection
		cnLookup.Open()

		Try

			strSQL = "SELECT EMPLOYEE_ID" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.EMPLOYEES" & vbNewLine
			strSQL = strSQL & " WHERE DEFAULT_BUYER = 'Y'" & vbNewLine

			cmLookup = New SqlCommand(strSQL, cnLookup)
			adLookup = New SqlDataAdapter
			dsLookup = New DataSet("dsLookup")

			adLookup.SelectCommand = cmLookup
			adLookup.Fill(dsLookup, "Lookup")

			If dsLookup.Tables(0).Rows.Count = 1 Then

				drRow = dsLookup.Tables(0).Rows(0)

				' Column 0 is EMPLOYEE_ID, the only column the query selects.
				GetDefaultBuyer = drRow.Item(0)

			End If

			adLookup = Nothing
			dsLookup = Nothing
		Catch excError As Exception
			mstrErrorMessage = excError.Message
			If mblnTesting Then
				System.Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		cnLookup.Close()

	End Function

	Public Function Delete() As Integer

		Dim strSQL As String
		Dim cnDelete As SqlConnection
		Dim cmDelete As SqlCommand

		' Returns the number of rows removed for the current EmployeeId, or 0 when none matched or
		' the command failed.
		Delete = 0

		cnDelete = New SqlConnection
		cnDelete.ConnectionString = mstrConnection
		cnDelete.Open()

		Try

			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM DSDBA.EMPLOYEES" & vbNewLine
			' The integer id is placed straight into the text, as in Save.
			strSQL = strSQL & " WHERE employee_id = " & mintEmployeeId & vbNewLine

			cmDelete = New SqlCommand(strSQL, cnDelete)
			Delete = cmDelete.ExecuteNonQuery

		Catch excError As Exception
			mstrErrorMessage = excError.Message
			If mblnTesting Then
				System.Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		cnDelete.Close()

	End Function

	''' <summary>
	''' Must be set before any data method, each of which opens its own connection from it.
	''' </summary>
	Public Property ConnectString() As String
		Get
			ConnectString = mstrConnection
		End Get
		Set(ByVal vstrConnection As String)
			mstrConnection = vstrConnection
		End Set
	End Property

	Public Property Testing() As Boolean
		Get
			Testing = mblnTesting
		End Get
		Set(ByVal vblnTesting As Boolean)
			mblnTesting = vblnTesting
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
	''' Set this before Save, Retrieve without a user id, or Delete; after an insert, Save
	''' overwrites it with the new id.
	''' </summary>
	Public Property EmployeeId() As Integer
		Get
			EmployeeId = mintEmployeeId
		End Get
		Set(ByVal vintEmployeeId As Integer)
			mintEmployeeId = vintEmployeeId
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

	Public Property Surname() As String
		Get
			Surname = mstrSurname
		End Get
		Set(ByVal vstrSurname As String)
			mstrSurname = vstrSurname
		End Set
	End Property

	Public Property Forenames() As String
		Get
			Forenames = mstrForenames
		End Get
		Set(ByVal vstrForenames As String)
			mstrForenames = vstrForenames
		End Set
	End Property

	Public Property Initials() As String
		Get
			Initials = mstrInitials
		End Get
		Set(ByVal vstrInitials As String)
			mstrInitials = vstrInitials
		End Set
	End Property

	Public Property Title() As String
		Get
			Title = mstrTitle
		End Get
		Set(ByVal vstrTitle As String)
			mstrTitle = vstrTitle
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

	Public Property Timesheets() As String
		Get
			Timesheets = mstrTimesheets
		End Get
		Set(ByVal vstrTimesheets As String)
			mstrTimesheets = vstrTimesheets
		End Set
	End Property

	''' <summary>
	''' Retrieve can find an employee by this value when it is passed as the argument; Save writes
	''' "" or Nothing as NULL.
	''' </summary>
	Public Property Userid() As String
		Get
			Userid = mstrUserid
		End Get
		Set(ByVal vstrUserid As String)
			mstrUserid = vstrUserid
		End Set
	End Property

	Public Property ChargeRateStd() As String
		Get
			ChargeRateStd = mstrChargeRateStd
		End Get
		Set(ByVal vstrChargeRateStd As String)
			mstrChargeRateStd = vstrChargeRateStd
		End Set
	End Property

	Public Property ChargeRateOt1() As String
		Get
			ChargeRateOt1 = mstrChargeRateOt1
		End Get
		Set(ByVal vstrChargeRateOt1 As String)
			mstrChargeRateOt1 = vstrChargeRateOt1
		End Set
	End Property

	Public Property ChargeRateOt2() As String
		Get
			ChargeRateOt2 = mstrChargeRateOt2
		End Get
		Set(ByVal vstrChargeRateOt2 As String)
			mstrChargeRateOt2 = vstrChargeRateOt2
		End Set
	End Property

	Public Property Department() As String
		Get
			Department = mstrDepartment
		End Get
		Set(ByVal vstrDepartment As String)
			mstrDepartment = vstrDepartment
		End Set
	End Property

	''' <summary>
	''' Save stores 0 as NULL, and a NULL read by Retrieve sets this value to 0.
	''' </summary>
	Public Property StandardHours() As Double
		Get
			StandardHours = mdblStandardHours
		End Get
		Set(ByVal vdblStandardHours As Double)
			mdblStandardHours = vdblStandardHours
		End Set
	End Property

	Public Property StockLocation() As String
		Get
			StockLocation = mstrStockLocation
		End Get
		Set(ByVal vstrStockLocation As String)
			mstrStockLocation = vstrStockLocation
		End Set
	End Property

	Public Property JobCode() As String
		Get
			JobCode = mstrJobCode
		End Get
		Set(ByVal vstrJobCode As String)
			mstrJobCode = vstrJobCode
		End Set
	End Property

	''' <summary>
	''' GetDefaultBuyer looks for the value 'Y' in this column across all employees.
	''' </summary>
	Public Property DefaultBuyer() As String
		Get
			DefaultBuyer = mstrDefaultBuyer
		End Get
		Set(ByVal vstrDefaultBuyer As String)
			mstrDefaultBuyer = vstrDefaultBuyer
		End Set
	End Property

	Public Property AllLocations() As String
		Get
			AllLocations = mstrAllLocations
		End Get
		Set(ByVal vstrAllLocations As String)
			mstrAllLocations = vstrAllLocations
		End Set
	End Property

	''' <summary>
	''' Save stores 0 or -1 as NULL. After Retrieve, -1 means the column was NULL.
	''' </summary>
	Public Property InvoiceAddress() As Integer
		Get
			InvoiceAddress = mintInvoiceAddress
		End Get
		Set(ByVal vintInvoiceAddress As Integer)
			mintInvoiceAddress = vintInvoiceAddress
		End Set
	End Property

	''' <summary>
	''' Uses the same convention as InvoiceAddress: -1 after Retrieve means NULL, and Save writes 0
	''' or below as NULL.
	''' </summary>
	Public Property DeliveryAddress() As Integer
		Get
			DeliveryAddress = mintDeliveryAddress
		End Get
		Set(ByVal vintDeliveryAddress As Integer)
			mintDeliveryAddress = vintDeliveryAddress
		End Set
	End Property

	Public Property Email() As String
		Get
			Email = mstrEmail
		End Get
		Set(ByVal vstrEmail As String)
			mstrEmail = vstrEmail
		End Set
	End Property

	Public Property Phone1() As String
		Get
			Phone1 = mstrPhone1
		End Get
		Set(ByVal vstrPhone1 As String)
			mstrPhone1 = vstrPhone1
		End Set
	End Property

	Public Property Phone2() As String
		Get
			Phone2 = mstrPhone2
		End Get
		Set(ByVal vstrPhone2 As String)
			mstrPhone2 = vstrPhone2
		End Set
	End Property

	Public Property Notes() As String
		Get
			Notes = mstrNotes
		End Get
		Set(ByVal vstrNotes As String)
			mstrNotes = vstrNotes
		End Set
	End Property

	Public Property Office() As String
		Get
			Office = mstrOffice
		End Get
		Set(ByVal vstrOffice As String)
			mstrOffice = vstrOffice
		End Set
	End Property

	Public Property EnableOtherTrays() As String
		Get
			EnableOtherTrays = mstrEnableOtherTrays
		End Get
		Set(ByVal vstrEnableOtherTrays As String)
			mstrEnableOtherTrays = vstrEnableOtherTrays
		End Set
	End Property

End Class
