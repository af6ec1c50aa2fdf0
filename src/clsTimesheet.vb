Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient

''' <summary>
''' One row of SSDBA.M_TIMESHEET, keyed by TIMESHEET_ID. Save, Retrieve and Delete each open
''' their own connection from ConnectString, so it must be set before any of them is called.
''' Failures inside each method are caught and reported through ErrorMessage and the return
''' value instead of being thrown.
''' </summary>
Public Class clsTimesheet

       ' Class-level variables for Properties.
       Private mstrConnection As String
       Private mintMaintainerID As Integer
       Private mblnTesting As Boolean
       Private mstrErrorMessage As String

       ''' <summary>
       ''' Zero marks an instance that has not been saved yet. Save reads the new identity back
       ''' into this field after inserting.
       ''' </summary>
       Private mintTimesheetId As Integer

       Private mstrFileName As String

       ''' <summary>
       ''' Zero means no employee. Save writes zero as NULL. Retrieve leaves the field untouched
       ''' when the column is NULL, so on a fresh instance it stays zero.
       ''' </summary>
       Private mintTraderEmployeeId As Integer

       Private mintBorisEmployeeId As Integer

       Private mintJaniceEmployeeId As Integer

       Private mstrJaniceEmployeeCode As String

       Private mstrCustomerCode As String

       Private mstrCustomerOrderCode As String

       Private mstrOurOrderCode As String

       ''' <summary>
       ''' The default Date value (Nothing, 1 January 0001) means not set, and Save writes it as
       ''' NULL.
       ''' </summary>
       Private mdtWeekCommencing As Date

       Private mdtWeekEnding As Date

       ''' <summary>
       ''' The day and hour counts are always written, zero included, and are never NULL. Retrieve
       ''' depends on this when it reads them without a NULL check.
       ''' </summary>
       Private mdblDaysWorked As Double

       Private mdblDaysHoliday As Double

       Private mdblDaysSick As Double

       Private mdblOvertimeDays As Double

       Private mdblOvertimeHours As Double

       Private mstrMateName As String

       Private mdblMateDaysWorked As Double

       Private mdblMateDaysHoliday As Double

       Private mdblMateDaysSick As Double

       Private mdblMateOvertimeDays As Double

       Private mdblMateOvertimeHours As Double

       ''' <summary>
       ''' Required. Save refuses to write a row while this is empty or Nothing.
       ''' </summary>
       Private mstrStatus As String

	''' <summary>
	''' Save a new instance or changes made to an existing instance of the row in the database.
	''' </summary>
	''' <returns>An integer value of TIMESHEET_ID for the inserted/updated row in the database if successful, otherwise zero.</returns>
	''' <remarks>
	''' Insert a new row or update the matched row of the table based on the primary key fields.
	''' </remarks>
	Public Function Save() As Integer
		'Declare local variables.
		Dim cmdIdentity As SqlCommand
		Dim strSQL As String
		Dim cnMain As SqlClient.SqlConnection
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim adpInsert As SqlClient.SqlDataAdapter
		Dim dsInsert As DataSet
		Dim sqlBuilder As SqlCommandBuilder
		Dim drTable As DataRow
		Dim intRowsCnt As Integer
		Dim intReturnValue As Integer
		Dim blnInserted As Boolean

		' Set default return value.
		intReturnValue = 0

		' Create a connection string.
		cnMain = New SqlClient.SqlConnection
		' The connection is opened outside the Try, so a bad connection string or an
		' unreachable server throws to the caller and ErrorMessage is not set.
		cnMain.ConnectionString = mstrConnection
		cnMain.Open()

		Try
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM SSDBA.M_TIMESHEET" & vbNewLine
			' The key is an Integer, so it goes into the text as plain digits. For example, 42
			' gives "WHERE TIMESHEET_ID = 42".
			strSQL = strSQL & " WHERE TIMESHEET_ID = " & mintTimesheetId & vbNewLine

			' Create a SqlCommand object.
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnMain)

			' Create the dataAdapter & dataSet objects.
			adpInsert = New SqlClient.SqlDataAdapter
			dsInsert = New DataSet("dsInsert")

			' Open data.
			adpInsert.SelectCommand = cmdToExecute
			' Fill leaves an already open connection open, so the Update and the identity
			' query below run on this same connection.
			adpInsert.Fill(dsInsert, "Insert")

			' Create a command builder to auto-generate the Transact-SQL statements.
			sqlBuilder = New SqlClient.SqlCommandBuilder(adpInsert)

			' Leaving this block disposes the connection, including the early Returns for a
			' missing FileName or Status. The Close at the end of the method then has nothing
			' left to close.
			Using cnMain

				' No matching row means insert. Otherwise the first returned row is updated in
				' place.
				If dsInsert.Tables(0).Rows.Count = 0 Then
					' Insert a new row.
					drTable = dsInsert.Tables(0).NewRow
					blnInserted = True
					' Adding the row marks it as Added, so Update issues an INSERT. A fetched
					' row whose values change is issued as an UPDATE.
					dsInsert.Tables(0).Rows.Add(drTable)
				Else
					' Update the matched row.
					drTable = dsInsert.Tables(0).Rows.Item(0)
				End If

				' Default FileName if no value passed for a not null string field.
				If mstrFileName <> "" Then
					' In Visual Basic a Nothing string compares equal to "", so both empty and
					' unset values fall through to the error branch.
					drTable.Item("FILE_NAME") = mstrFileName
				Else
					' Cannot insert a null into a non-null string field.
					mstrErrorMessage = "The property for string field FileName cannot be null."
					' Returns 0 before anything is sent to the database. A row added above
					' exists only in the local DataSet and is discarded.
					Return intReturnValue
				End If

				' Update the fields from the properties.
				If mintTraderEmployeeId <> 0 Then
					' Zero becomes NULL here. The same rule applies to the other employee ids
					' below, and empty strings become NULL likewise.
					drTable.Item("TRADER_EMPLOYEE_ID") = mintTraderEmployeeId
				Else
					drTable.Item("TRADER_EMPLOYEE_ID") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mintBorisEmployeeId <> 0 Then
					drTable.Item("BORIS_EMPLOYEE_ID") = mintBorisEmployeeId
				Else
					drTable.Item("BORIS_EMPLOYEE_ID") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mintJaniceEmployeeId <> 0 Then
					drTable.Item("Janice_EMPLOYEE_ID") = mintJaniceEmployeeId
				Else
					drTable.Item("Janice_EMPLOYEE_ID") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mstrJaniceEmployeeCode <> "" Then
					drTable.Item("Janice_EMPLOYEE_CODE") = mstrJaniceEmployeeCode
				Else
					drTable.Item("Janice_EMPLOYEE_CODE") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mstrCustomerCode <> "" Then
					drTable.Item("CUSTOMER_CODE") = mstrCustomerCode
				Else
					drTable.Item("CUSTOMER_CODE") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mstrCustomerOrderCode <> "" Then
					drTable.Item("CUSTOMER_ORDER_CODE") = mstrCustomerOrderCode
				Else
					drTable.Item("CUSTOMER_ORDER_CODE") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mstrOurOrderCode <> "" Then
					drTable.Item("OUR_ORDER_CODE") = mstrOurOrderCode
				Else
					drTable.Item("OUR_ORDER_CODE") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mdtWeekCommencing <> Nothing Then
					' Comparing with Nothing tests for the default Date, which is written as
					' NULL rather than as year 1.
					drTable.Item("WEEK_COMMENCING") = mdtWeekCommencing
				Else
					drTable.Item("WEEK_COMMENCING") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				If mdtWeekEnding <> Nothing Then
					drTable.Item("WEEK_ENDING") = mdtWeekEnding
				Else
					drTable.Item("WEEK_ENDING") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				drTable.Item("DAYS_WORKED") = mdblDaysWorked

				' Update the fields from the properties.
				drTable.Item("DAYS_HOLIDAY") = mdblDaysHoliday

				' Update the fields from the properties.
				drTable.Item("DAYS_SICK") = mdblDaysSick

				' Update the fields from the properties.
				drTable.Item("OVERTIME_DAYS") = mdblOvertimeDays

				' Update the fields from the properties.
				drTable.Item("OVERTIME_HOURS") = mdblOvertimeHours

				' Update the fields from the properties.
				If mstrMateName <> "" Then
					drTable.Item("MATE_NAME") = mstrMateName
				Else
					drTable.Item("MATE_NAME") = System.DBNull.Value
				End If

				' Update the fields from the properties.
				drTable.Item("MATE_DAYS_WORKED") = mdblMateDaysWorked

				' Update the fields from the properties.
				drTable.Item("MATE_DAYS_HOLIDAY") = mdblMateDaysHoliday

				' Update the fields from the properties.
				drTable.Item("MATE_DAYS_SICK") = mdblMateDaysSick

				' Update the fields from the properties.
				drTable.Item("MATE_OVERTIME_DAYS") = mdblMateOvertimeDays

				' Update the fields from the properties.
				drTable.Item("MATE_OVERTIME_HOURS") = mdblMateOvertimeHours

				' Default Status if no value passed for a not null string field.
				If mstrStatus <> "" Then
					drTable.Item("STATUS") = mstrStatus
				Else
					' Cannot insert a null into a non-null string field.
					mstrErrorMessage = "The property for string field Status cannot be null."
					' Status is checked after all other fields are filled, but nothing has
					' been written yet, so returning here leaves the table unchanged.
					Return intReturnValue
				End If

				' Update the database.
				intRowsCnt = adpInsert.Update(dsInsert, "Insert")

				' The identity is read back only when exactly one row was written and that
				' row was inserted. An update keeps the id it already had.
				If intRowsCnt = 1 Then
					' Get the pass back value if a new row was inserted.
					If blnInserted Then
						' This runs on the same connection as the insert, so @@IDENTITY
						' reports the value generated in this session.
						cmdIdentity = New SqlClient.SqlCommand
						cmdIdentity.Connection = cnMain
						cmdIdentity.CommandText = "SELECT @@IDENTITY"
						mintTimesheetId = Convert.ToInt32(cmdIdentity.ExecuteScalar())
					End If
				End If
			End Using
			' For an update this returns the unchanged id. For an insert it returns the id
			' read back above.
			intReturnValue = mintTimesheetId

			' Clean up.
			adpInsert = Nothing
			dsInsert = Nothing

		Catch ex As Exception
			' Only failures write ErrorMessage. A successful call leaves any earlier message
			' in place, and the return value stays 0.
			mstrErrorMessage = ex.Message

			' Testing only echoes the message to the console. The return value is the same
			' either way.
			If mblnTesting = True Then
				' Show standard error message.
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		' Close Connection.
		cnMain.Close()

		' The return value.
		Return intReturnValue

	End Function

	''' <summary>
	''' Populate properties values of an instance of the row in the database.
	''' </summary>
	''' <returns>True is successful, else false.</returns>
	''' <remarks></remarks>
	Public Function Retrieve() As Boolean
		'Declare local variables.
		Dim strSQL As String
		Dim cnMain As SqlClient.SqlConnection
		Dim cmdToExecute As SqlClient.SqlCommand
		Dim adpLookup As SqlClient.SqlDataAdapter
		Dim dsLookup As DataSet
		Dim drTable As DataRow
		Dim blnReturnValue As Boolean

		' Set default return value.
		blnReturnValue = False

		' Create a connection string.
		cnMain = New SqlClient.SqlConnection
		cnMain.ConnectionString = mstrConnection
		cnMain.Open()

		Try
			strSQL = "SELECT *" & vbNewLine
			strSQL = strSQL & " FROM SSDBA.M_TIMESHEET" & vbNewLine
			strSQL = strSQL & " WHERE TIMESHEET_ID = " & mintTimesheetId & vbNewLine

			' Create a SqlCommand object.
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnMain)

			' Create the dataAdapter & dataSet objects.
			adpLookup = New SqlClient.SqlDataAdapter
			dsLookup = New DataSet("dsLookup")

			' Open data.
			adpLookup.SelectCommand = cmdToExecute
			adpLookup.Fill(dsLookup, "Lookup")

			' Anything other than exactly one row returns False with every property unchanged
			' and no ErrorMessage. FILE_NAME, STATUS, TIMESHEET_ID and the numeric columns are
			' read without a NULL check, because Save never writes them as NULL.
			If dsLookup.Tables(0).Rows.Count = 1 Then

				' Check if row exists.
				drTable = dsLookup.Tables(0).Rows.Item(0)

				' Set properties from the row values.
				mintTimesheetId = drTable.Item("TIMESHEET_ID")

				' Set properties from the row values.
				mstrFileName = drTable.Item("FILE_NAME")

				' Set properties from the row values.
				If Not drTable.IsNull("TRADER_EMPLOYEE_ID") Then
					' A NULL column leaves the property as it was. A fresh instance therefore
					' keeps 0 or Nothing, which Save turns back into NULL.
					mintTraderEmployeeId = drTable.Item("TRADER_EMPLOYEE_ID")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("BORIS_EMPLOYEE_ID") Then
					mintBorisEmployeeId = drTable.Item("BORIS_EMPLOYEE_ID")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("Janice_EMPLOYEE_ID") Then
					mintJaniceEmployeeId = drTable.Item("Janice_EMPLOYEE_ID")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("Janice_EMPLOYEE_CODE") Then
					mstrJaniceEmployeeCode = drTable.Item("Janice_EMPLOYEE_CODE")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("CUSTOMER_CODE") Then
					mstrCustomerCode = drTable.Item("CUSTOMER_CODE")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("CUSTOMER_ORDER_CODE") Then
					mstrCustomerOrderCode = drTable.Item("CUSTOMER_ORDER_CODE")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("OUR_ORDER_CODE") Then
					mstrOurOrderCode = drTable.Item("OUR_ORDER_CODE")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("WEEK_COMMENCING") Then
					' A NULL date leaves the default Date, which Save again writes as NULL, so
					' the value round-trips.
					mdtWeekCommencing = drTable.Item("WEEK_COMMENCING")
				End If

				' Set properties from the row values.
				If Not drTable.IsNull("WEEK_ENDING") Then
					mdtWeekEnding = drTable.Item("WEEK_ENDING")
				End If

				' Set properties from the row values.
				mdblDaysWorked = drTable.Item("DAYS_WORKED")

				' Set properties from the row values.
				mdblDaysHoliday = drTable.Item("DAYS_HOLIDAY")

				' Set properties from the row values.
				mdblDaysSick = drTable.Item("DAYS_SICK")

				' Set properties from the row values.
				mdblOvertimeDays = drTable.Item("OVERTIME_DAYS")

				' Set properties from the row values.
				mdblOvertimeHours = drTable.Item("OVERTIME_HOURS")

				' Set properties from the row values.
				If Not drTable.IsNull("MATE_NAME") Then
					mstrMateName = drTable.Item("MATE_NAME")
				End If

				' Set properties from the row values.
				mdblMateDaysWorked = drTable.Item("MATE_DAYS_WORKED")

				' Set properties from the row values.
				mdblMateDaysHoliday = drTable.Item("MATE_DAYS_HOLIDAY")

				' Set properties from the row values.
				mdblMateDaysSick = drTable.Item("MATE_DAYS_SICK")

				' Set properties from the row values.
				mdblMateOvertimeDays = drTable.Item("MATE_OVERTIME_DAYS")

				' Set properties from the row values.
				mdblMateOvertimeHours = drTable.Item("MATE_OVERTIME_HOURS")

				' Set properties from the row values.
				mstrStatus = drTable.Item("STATUS")

				' Set only after every column has been read. A conversion error part way
				' through goes to the Catch with some properties already overwritten.
				blnReturnValue = True
			End If

			' Clean up.
			adpLookup = Nothing
			dsLookup = Nothing

		Catch ex As Exception
			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				' Show standard error message.
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		' Close connection.
		cnMain.Close()

		Return blnReturnValue

	End Function

	''' <summary>
	''' Delete the row from the database.
	''' </summary>
	''' <returns>Integer number of the rows affected by the delete in the database if successful, otherwise zero.</returns>
	''' <remarks></remarks>
	Public Function Delete() As Integer
		'Declare local variables.
		Dim strSQL As String
		Dim cnMain As SqlClient.SqlConnection
           Dim cmdToExecute As SqlClient.SqlCommand
		Dim intRowsCnt As Integer

		intRowsCnt = 0

		' Create a connection string.
		cnMain = New SqlClient.SqlConnection
		cnMain.ConnectionString = mstrConnection
		' Opened outside the Try, as in Save, so connection failures reach the caller as
		' exceptions.
		cnMain.Open()

		Try
			strSQL = "DELETE" & vbNewLine
			strSQL = strSQL & " FROM SSDBA.M_TIMESHEET" & vbNewLine
			' This statement touches only M_TIMESHEET, matched by the current TimesheetId.
			strSQL = strSQL & " WHERE TIMESHEET_ID = " & mintTimesheetId & vbNewLine

			' Create the SqlCommand object and execute.
			cmdToExecute = New SqlClient.SqlCommand(strSQL, cnMain)
			' 0 comes back both when no row matched and when the delete failed. Only the
			' failure path writes ErrorMessage.
			intRowsCnt = cmdToExecute.ExecuteNonQuery()

		Catch ex As Exception
			mstrErrorMessage = ex.Message

			If mblnTesting = True Then
				' Show standard error message.
				Console.WriteLine(mstrErrorMessage)
			End If
		End Try

		' Close Connection.
		cnMain.Close()

		Return intRowsCnt

	End Function

	' ********************************************************
	' * PROPERTIES
	' ********************************************************

	' Public property for the database connection string.
	Public Property ConnectString() As String
		Get
			' Return value of the member variable.
			ConnectString = mstrConnection
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrConnection = Value
		End Set
	End Property

	' Public property for the database maintainer login ID.
	Public Property MaintainerID() As Integer
		Get
			' Return value of the member variable.
			MaintainerID = mintMaintainerID
		End Get
		Set(ByVal Value As Integer)
			' Assign passed value to the member variable.
			mintMaintainerID = Value
		End Set
	End Property

	' Public property for Testing.
	Public Property Testing() As Boolean
		Get
			' Return value of the member variable.
			Testing = mblnTesting
		End Get
		Set(ByVal Value As Boolean)
			' Assign passed value to the member variable.
			mblnTesting = Value
		End Set
	End Property

	' Public property for the last error message.
	Public Property ErrorMessage() As String
		Get
			' Return value of the member variable.
			ErrorMessage = mstrErrorMessage
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrErrorMessage = Value
		End Set
	End Property

	' Public property for TIMESHEET_ID field of the M_TIMESHEET table.
	Public Property TimesheetId() As Integer
		Get
			' Return value of the member variable.
			TimesheetId = mintTimesheetId
		End Get
		Set(ByVal Value As Integer)
			' Assign passed value to the member variable.
			mintTimesheetId = Value
		End Set
	End Property

	' Public property for FILE_NAME field of the M_TIMESHEET table.
	Public Property FileName() As String
		Get
			' Return value of the member variable.
			FileName = mstrFileName
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrFileName = Value
		End Set
	End Property

	' Public property for TRADER_EMPLOYEE_ID field of the M_TIMESHEET table.
	Public Property TraderEmployeeId() As Integer
		Get
			' Return value of the member variable.
			TraderEmployeeId = mintTraderEmployeeId
		End Get
		Set(ByVal Value As Integer)
			' Assign passed value to the member variable.
			mintTraderEmployeeId = Value
		End Set
	End Property

	' Public property for BORIS_EMPLOYEE_ID field of the M_TIMESHEET table.
	Public Property BorisEmployeeId() As Integer
		Get
			' Return value of the member variable.
			BorisEmployeeId = mintBorisEmployeeId
		End Get
		Set(ByVal Value As Integer)
			' Assign passed value to the member variable.
			mintBorisEmployeeId = Value
		End Set
	End Property

	' Public property for Janice_EMPLOYEE_ID field of the M_TIMESHEET table.
	Public Property JaniceEmployeeId() As Integer
		Get
			' Return value of the member variable.
			JaniceEmployeeId = mintJaniceEmployeeId
		End Get
		Set(ByVal Value As Integer)
			' Assign passed value to the member variable.
			mintJaniceEmployeeId = Value
		End Set
	End Property

	' Public property for Janice_EMPLOYEE_CODE field of the M_TIMESHEET table.
	Public Property JaniceEmployeeCode() As String
		Get
			' Return value of the member variable.
			JaniceEmployeeCode = mstrJaniceEmployeeCode
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrJaniceEmployeeCode = Value
		End Set
	End Property

	' Public property for CUSTOMER_CODE field of the M_TIMESHEET table.
	Public Property CustomerCode() As String
		Get
			' Return value of the member variable.
			CustomerCode = mstrCustomerCode
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrCustomerCode = Value
		End Set
	End Property

	' Public property for CUSTOMER_ORDER_CODE field of the M_TIMESHEET table.
	Public Property CustomerOrderCode() As String
		Get
			' Return value of the member variable.
			CustomerOrderCode = mstrCustomerOrderCode
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrCustomerOrderCode = Value
		End Set
	End Property

	' Public property for OUR_ORDER_CODE field of the M_TIMESHEET table.
	Public Property OurOrderCode() As String
		Get
			' Return value of the member variable.
			OurOrderCode = mstrOurOrderCode
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrOurOrderCode = Value
		End Set
	End Property

	' Public property for WEEK_COMMENCING field of the M_TIMESHEET table.
	Public Property WeekCommencing() As Date
		Get
			' Return value of the member variable.
			WeekCommencing = mdtWeekCommencing
		End Get
		Set(ByVal Value As Date)
			' Assign passed value to the member variable.
			mdtWeekCommencing = Value
		End Set
	End Property

	' Public property for WEEK_ENDING field of the M_TIMESHEET table.
	Public Property WeekEnding() As Date
		Get
			' Return value of the member variable.
			WeekEnding = mdtWeekEnding
		End Get
		Set(ByVal Value As Date)
			' Assign passed value to the member variable.
			mdtWeekEnding = Value
		End Set
	End Property

	' Public property for DAYS_WORKED field of the M_TIMESHEET table.
	Public Property DaysWorked() As Double
		Get
			' Return value of the member variable.
			DaysWorked = mdblDaysWorked
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblDaysWorked = Value
		End Set
	End Property

	' Public property for DAYS_HOLIDAY field of the M_TIMESHEET table.
	Public Property DaysHoliday() As Double
		Get
			' Return value of the member variable.
			DaysHoliday = mdblDaysHoliday
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblDaysHoliday = Value
		End Set
	End Property

	' Public property for DAYS_SICK field of the M_TIMESHEET table.
	Public Property DaysSick() As Double
		Get
			' Return value of the member variable.
			DaysSick = mdblDaysSick
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblDaysSick = Value
		End Set
	End Property

	' Public property for OVERTIME_DAYS field of the M_TIMESHEET table.
	Public Property OvertimeDays() As Double
		Get
			' Return value of the member variable.
			OvertimeDays = mdblOvertimeDays
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblOvertimeDays = Value
		End Set
	End Property

	' Public property for OVERTIME_HOURS field of the M_TIMESHEET table.
	Public Property OvertimeHours() As Double
		Get
			' Return value of the member variable.
			OvertimeHours = mdblOvertimeHours
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblOvertimeHours = Value
		End Set
	End Property

	' Public property for MATE_NAME field of the M_TIMESHEET table.
	Public Property MateName() As String
		Get
			' Return value of the member variable.
			MateName = mstrMateName
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrMateName = Value
		End Set
	End Property

	' Public property for MATE_DAYS_WORKED field of the M_TIMESHEET table.
	Public Property MateDaysWorked() As Double
		Get
			' Return value of the member variable.
			MateDaysWorked = mdblMateDaysWorked
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblMateDaysWorked = Value
		End Set
	End Property

	' Public property for MATE_DAYS_HOLIDAY field of the M_TIMESHEET table.
	Public Property MateDaysHoliday() As Double
		Get
			' Return value of the member variable.
			MateDaysHoliday = mdblMateDaysHoliday
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblMateDaysHoliday = Value
		End Set
	End Property

	' Public property for MATE_DAYS_SICK field of the M_TIMESHEET table.
	Public Property MateDaysSick() As Double
		Get
			' Return value of the member variable.
			MateDaysSick = mdblMateDaysSick
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblMateDaysSick = Value
		End Set
	End Property

	' Public property for MATE_OVERTIME_DAYS field of the M_TIMESHEET table.
	Public Property MateOvertimeDays() As Double
		Get
			' Return value of the member variable.
			MateOvertimeDays = mdblMateOvertimeDays
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblMateOvertimeDays = Value
		End Set
	End Property

	' Public property for MATE_OVERTIME_HOURS field of the M_TIMESHEET table.
	Public Property MateOvertimeHours() As Double
		Get
			' Return value of the member variable.
			MateOvertimeHours = mdblMateOvertimeHours
		End Get
		Set(ByVal Value As Double)
			' Assign passed value to the member variable.
			mdblMateOvertimeHours = Value
		End Set
	End Property

	' Public property for STATUS field of the M_TIMESHEET table.
	Public Property Status() As String
		Get
			' Return value of the member variable.
			Status = mstrStatus
		End Get
		Set(ByVal Value As String)
			' Assign passed value to the member variable.
			mstrStatus = Value
		End Set
       End Property

   End Class
