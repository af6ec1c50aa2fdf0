Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports System.Data.SqlClient

''' <summary>
''' One row of SSDBA.D_TIMESHEET, keyed by TIMESHEET_DETAIL_ID. It belongs to a timesheet through
''' TIMESHEET_ID. The connection and error handling work as in clsTimesheet: set ConnectString
''' first, and failures inside each method come back through ErrorMessage and the return value.
''' </summary>
Public Class clsTimesheetDetail

    ' Class-level variables for Properties.
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String

    ''' <summary>
    ''' Zero marks an unsaved detail line. Save replaces it with the identity of the inserted row.
    ''' </summary>
    Private mintTimesheetDetailId As Integer

    ''' <summary>
    ''' Written as it stands, zero included. Unlike the employee ids in clsTimesheet, zero is not
    ''' turned into NULL.
    ''' </summary>
    Private mintTimesheetId As Integer

    ''' <summary>
    ''' Required. The default Date (Nothing) stops Save with an error instead of being written as
    ''' NULL.
    ''' </summary>
    Private mdtWorkDate As Date

    Private mstrAuthorisor As String

    Private mstrJobReference As String

    ''' <summary>
    ''' The hour values are always written, zero included, and Retrieve reads them back without a
    ''' NULL check.
    ''' </summary>
    Private mdblStandardHours As Double

    Private mdblOvertimeHours As Double

    Private mstrMateName As String

    Private mdblMateStandardHours As Double

    Private mdblMateOvertimeHours As Double

    ''' <summary>
    ''' Required. Save stops with an error while this is empty or Nothing.
    ''' </summary>
    Private mstrStatus As String

    Private mstrWorkStatus As String

    Private mstrMateWorkStatus As String

    ''' <summary>
    ''' Save a new instance or changes made to an existing instance of the row in the database.
    ''' </summary>
    ''' <returns>An integer value of TIMESHEET_DETAIL_ID for the inserted/updated row in the database if successful, otherwise zero.</returns>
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
        Dim blnNewRow As Boolean = False

        ' Set default return value.
        intReturnValue = 0

        ' Create a connection string.
        cnMain = New SqlClient.SqlConnection
        cnMain.ConnectionString = mstrConnection
        ' Opened before the Try, so a failure to connect throws to the caller and does not set
        ' ErrorMessage.
        cnMain.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SSDBA.D_TIMESHEET" & vbNewLine
            ' The Integer key is written as digits. For example, 7 gives "WHERE
            ' TIMESHEET_DETAIL_ID = 7".
            strSQL = strSQL & " WHERE TIMESHEET_DETAIL_ID = " & mintTimesheetDetailId & vbNewLine

            ' Create a SqlCommand object.
            cmdToExecute = New SqlClient.SqlCommand(strSQL, cnMain)

            ' Create the dataAdapter & dataSet objects.
            adpInsert = New SqlClient.SqlDataAdapter
            dsInsert = New DataSet("dsInsert")

            ' Open data.
            adpInsert.SelectCommand = cmdToExecute
            ' Fill keeps the open connection open, so Update and the identity query share it.
            adpInsert.Fill(dsInsert, "Insert")

            ' Create a command builder to auto-generate the Transact-SQL statements.
            sqlBuilder = New SqlClient.SqlCommandBuilder(adpInsert)

            ' Disposal at the end of this block also covers the early Returns for a missing
            ' WorkDate or Status.
            Using cnMain

                ' An empty result means a new row is inserted. Otherwise the first returned row is
                ' updated.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    ' Insert a new row.
                    drTable = dsInsert.Tables(0).NewRow
                    ' A row added to the table is marked Added, so Update sends an INSERT for it.
                    dsInsert.Tables(0).Rows.Add(drTable)
                    blnNewRow = True
                Else
                    ' Update the matched row.
                    drTable = dsInsert.Tables(0).Rows.Item(0)
                End If

                ' Update the fields from the properties.
                drTable.Item("TIMESHEET_ID") = mintTimesheetId

                ' Default WorkDate if no value passed for a not null date field.
                If mdtWorkDate <> Nothing Then
                    ' The default Date (Nothing) counts as no value and leads to the error branch
                    ' below.
                    drTable.Item("WORK_DATE") = mdtWorkDate
                Else
                    ' Cannot insert a null into a non-null date field.
                    mstrErrorMessage = "The property for date field WorkDate cannot be null."
                    ' Returns 0 before any database write. The locally added row is dropped with
                    ' the DataSet.
                    Return intReturnValue
                End If

                ' Update the fields from the properties.
                If mstrAuthorisor <> "" Then
                    drTable.Item("AUTHORISOR") = mstrAuthorisor
                Else
                    ' Empty or Nothing strings are stored as NULL. In Visual Basic both compare
                    ' equal to "".
                    drTable.Item("AUTHORISOR") = System.DBNull.Value
                End If

                ' Update the fields from the properties.
                If mstrJobReference <> "" Then
                    drTable.Item("JOB_REFERENCE") = mstrJobReference
                Else
                    drTable.Item("JOB_REFERENCE") = System.DBNull.Value
                End If

                ' Update the fields from the properties.
                drTable.Item("STANDARD_HOURS") = mdblStandardHours

                ' Update the fields from the properties.
                drTable.Item("OVERTIME_HOURS") = mdblOvertimeHours

                ' Update the fields from the properties.
                If mstrMateName <> "" Then
                    drTable.Item("MATE_NAME") = mstrMateName
                Else
                    drTable.Item("MATE_NAME") = System.DBNull.Value
                End If

                ' Update the fields from the properties.
                drTable.Item("MATE_STANDARD_HOURS") = mdblMateStandardHours

                ' Update the fields from the properties.
                drTable.Item("MATE_OVERTIME_HOURS") = mdblMateOvertimeHours

                ' Default Status if no value passed for a not null string field.
                If mstrStatus <> "" Then
                    drTable.Item("STATUS") = mstrStatus
                Else
                    ' Cannot insert a null into a non-null string field.
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    ' Nothing has been written at this point, so the table stays as it was.
                    Return intReturnValue
                End If

                ' Update the fields from the properties.
                If mstrWorkStatus <> "" Then
                    drTable.Item("WORK_STATUS") = mstrWorkStatus
                Else
                    drTable.Item("WORK_STATUS") = System.DBNull.Value
                End If

                ' Update the fields from the properties.
                If mstrMateWorkStatus <> "" Then
                    drTable.Item("MATE_WORK_STATUS") = mstrMateWorkStatus
                Else
                    drTable.Item("MATE_WORK_STATUS") = System.DBNull.Value
                End If

                ' Update the database.
                intRowsCnt = adpInsert.Update(dsInsert, "Insert")

                ' A new identity is fetched only after a single-row insert.
                If intRowsCnt = 1 Then
                    ' Get the pass back value if a new row was inserted.
                    If blnNewRow Then
                        cmdIdentity = New SqlClient.SqlCommand
                        cmdIdentity.Connection = cnMain
                        cmdIdentity.CommandText = "SELECT @@IDENTITY"
                        ' Same connection as the insert, so @@IDENTITY reports the value produced
                        ' by this session.
                        mintTimesheetDetailId = Convert.ToInt32(cmdIdentity.ExecuteScalar())
                    End If
                End If
            End Using
            ' The unchanged id for an update, or the new identity for an insert. It stays 0 when
            ' Save fails.
            intReturnValue = mintTimesheetDetailId

            ' Clean up.
            adpInsert = Nothing
            dsInsert = Nothing

        Catch ex As Exception
            ' Success never clears ErrorMessage, so an earlier message can remain after a good
            ' call.
            mstrErrorMessage = ex.Message

            ' Testing adds a console echo and changes nothing else.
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
        ' Connection failures are thrown to the caller rather than stored in ErrorMessage.
        cnMain.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SSDBA.D_TIMESHEET" & vbNewLine
            strSQL = strSQL & " WHERE TIMESHEET_DETAIL_ID = " & mintTimesheetDetailId & vbNewLine

            ' Create a SqlCommand object.
            cmdToExecute = New SqlClient.SqlCommand(strSQL, cnMain)

            ' Create the dataAdapter & dataSet objects.
            adpLookup = New SqlClient.SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            ' Open data.
            adpLookup.SelectCommand = cmdToExecute
            adpLookup.Fill(dsLookup, "Lookup")

            ' Any row count other than one returns False, leaves the properties untouched and sets
            ' no message. TIMESHEET_ID, WORK_DATE, STATUS and the hour columns are read without
            ' NULL checks, because Save always fills them.
            If dsLookup.Tables(0).Rows.Count = 1 Then

                ' Check if row exists.
                drTable = dsLookup.Tables(0).Rows.Item(0)

                ' Set properties from the row values.
                mintTimesheetDetailId = drTable.Item("TIMESHEET_DETAIL_ID")

                ' Set properties from the row values.
                mintTimesheetId = drTable.Item("TIMESHEET_ID")

                ' Set properties from the row values.
                mdtWorkDate = drTable.Item("WORK_DATE")

                ' Set properties from the row values.
                If Not drTable.IsNull("AUTHORISOR") Then
                    ' A NULL column keeps the previous property value. On a fresh instance that is
                    ' Nothing, which Save writes back as NULL.
                    mstrAuthorisor = drTable.Item("AUTHORISOR")
                End If

                ' Set properties from the row values.
                If Not drTable.IsNull("JOB_REFERENCE") Then
                    mstrJobReference = drTable.Item("JOB_REFERENCE")
                End If

                ' Set properties from the row values.
                mdblStandardHours = drTable.Item("STANDARD_HOURS")

                ' Set properties from the row values.
                mdblOvertimeHours = drTable.Item("OVERTIME_HOURS")

                ' Set properties from the row values.
                If Not drTable.IsNull("MATE_NAME") Then
                    mstrMateName = drTable.Item("MATE_NAME")
                End If

                ' Set properties from the row values.
                mdblMateStandardHours = drTable.Item("MATE_STANDARD_HOURS")

                ' Set properties from the row values.
                mdblMateOvertimeHours = drTable.Item("MATE_OVERTIME_HOURS")

                ' Set properties from the row values.
                mstrStatus = drTable.Item("STATUS")

                ' Set properties from the row values.
                If Not drTable.IsNull("WORK_STATUS") Then
                    mstrWorkStatus = drTable.Item("WORK_STATUS")
                End If

                ' Set properties from the row values.
                If Not drTable.IsNull("MATE_WORK_STATUS") Then
                    mstrMateWorkStatus = drTable.Item("MATE_WORK_STATUS")
                End If
                ' Reached only after every column has been read. An error earlier goes to the
                ' Catch with some properties already changed.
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
        ' Opened before the Try, like the other methods.
        cnMain.Open()

        Try
            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM SSDBA.D_TIMESHEET" & vbNewLine
            ' Removes only this detail line from D_TIMESHEET, matched by TimesheetDetailId.
            strSQL = strSQL & " WHERE TIMESHEET_DETAIL_ID = " & mintTimesheetDetailId & vbNewLine

            ' Create the SqlCommand object and execute.
            cmdToExecute = New SqlClient.SqlCommand(strSQL, cnMain)
            ' 0 means either no matching row or a failure. Only the failure writes ErrorMessage.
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

    ' Public property for TIMESHEET_DETAIL_ID field of the D_TIMESHEET table.
    Public Property TimesheetDetailId() As Integer
        Get
            ' Return value of the member variable.
            TimesheetDetailId = mintTimesheetDetailId
        End Get
        Set(ByVal Value As Integer)
            ' Assign passed value to the member variable.
            mintTimesheetDetailId = Value
        End Set
    End Property

    ' Public property for TIMESHEET_ID field of the D_TIMESHEET table.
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

    ' Public property for WORK_DATE field of the D_TIMESHEET table.
    Public Property WorkDate() As Date
        Get
            ' Return value of the member variable.
            WorkDate = mdtWorkDate
        End Get
        Set(ByVal Value As Date)
            ' Assign passed value to the member variable.
            mdtWorkDate = Value
        End Set
    End Property

    ' Public property for AUTHORISOR field of the D_TIMESHEET table.
    Public Property Authorisor() As String
        Get
            ' Return value of the member variable.
            Authorisor = mstrAuthorisor
        End Get
        Set(ByVal Value As String)
            ' Assign passed value to the member variable.
            mstrAuthorisor = Value
        End Set
    End Property

    ' Public property for JOB_REFERENCE field of the D_TIMESHEET table.
    Public Property JobReference() As String
        Get
            ' Return value of the member variable.
            JobReference = mstrJobReference
        End Get
        Set(ByVal Value As String)
            ' Assign passed value to the member variable.
            mstrJobReference = Value
        End Set
    End Property

    ' Public property for STANDARD_HOURS field of the D_TIMESHEET table.
    Public Property StandardHours() As Double
        Get
            ' Return value of the member variable.
            StandardHours = mdblStandardHours
        End Get
        Set(ByVal Value As Double)
            ' Assign passed value to the member variable.
            mdblStandardHours = Value
        End Set
    End Property

    ' Public property for OVERTIME_HOURS field of the D_TIMESHEET table.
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

    ' Public property for MATE_NAME field of the D_TIMESHEET table.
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

    ' Public property for MATE_STANDARD_HOURS field of the D_TIMESHEET table.
    Public Property MateStandardHours() As Double
        Get
            ' Return value of the member variable.
            MateStandardHours = mdblMateStandardHours
        End Get
        Set(ByVal Value As Double)
            ' Assign passed value to the member variable.
            mdblMateStandardHours = Value
        End Set
    End Property

    ' Public property for MATE_OVERTIME_HOURS field of the D_TIMESHEET table.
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

    ' Public property for STATUS field of the D_TIMESHEET table.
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

    ' Public property for WORK_STATUS field of the D_TIMESHEET table.
    Public Property WorkStatus() As String
        Get
            ' Return value of the member variable.
            WorkStatus = mstrWorkStatus
        End Get
        Set(ByVal Value As String)
            ' Assign passed value to the member variable.
            mstrWorkStatus = Value
        End Set
    End Property

    ' Public property for MATE_WORK_STATUS field of the D_TIMESHEET table.
    Public Property MateWorkStatus() As String
        Get
            ' Return value of the member variable.
            MateWorkStatus = mstrMateWorkStatus
        End Get
        Set(ByVal Value As String)
            ' Assign passed value to the member variable.
            mstrMateWorkStatus = Value
        End Set
    End Property

End Class
