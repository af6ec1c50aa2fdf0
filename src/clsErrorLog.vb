' Stores and reloads one error-log record in the M_ERROR_LOG table, keyed by ERROR_ID. The caller
' sets DatabaseLogon, whose ConnectString opens each connection, and fills the field properties.
' It then calls Save to insert or update the row, or sets ErrorId and calls Retrieve to load the
' fields back. Both methods report failure through ErrorMessage rather than throwing: Save returns
' 0 and Retrieve returns False. After a Save that inserts, ErrorId holds the identity the database
' assigned.
Option Strict On
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data
Imports System.Data.SqlClient
Public Class clsErrorLog
	
	''' <summary>
	''' Must be set through DatabaseLogon before Save or Retrieve; if it is Nothing, reading
	''' ConnectString throws and the Catch records the message.
	''' </summary>
	Private mdl As clsDatabaseLogon
	''' <summary>
	''' Shared error channel for Save and Retrieve; neither clears it, so a message from an earlier
	''' call stays until replaced.
	''' </summary>
	Private mstrErrorMessage As String
	''' <summary>
	''' Lookup key for both methods; Save replaces it with the new identity when it inserts a row.
	''' </summary>
	Private mlngErrorId As Long
	Private mstrCompany As String
	Private mstrErrorType As String
	Private mdtErrorDatetime As Date
	Private mstrUserId As String
	Private mlngErrorNumber As Long
	Private mstrErrorText As String
	Private mblnEmailed As Boolean
	
    ''' <summary>
    ''' Loads the row whose ERROR_ID matches ErrorId, or adds a new one when none matches, then
    ''' copies the fields into it and writes it back through the adapter. Returns the resulting
    ''' ErrorId: the existing id on update, the new identity on insert, and 0 when a check fails or
    ''' an exception is caught.
    ''' </summary>
    Public Function Save() As Integer

        Dim lstrSelect As String
        Dim llngReturn As Integer
        Dim myConnectionString As String
        Dim myConnection As SqlConnection = Nothing
        Dim myCommand As SqlCommand
        Dim myDataAdapter As SqlDataAdapter
        Dim myDataSet As DataSet
        Dim myCommandBuilder As SqlCommandBuilder
        Dim myDataRow As DataRow
        Dim myLastID As SqlCommand
        Dim blnNewRow As Boolean = False


        Try

            myConnection = New SqlConnection
            myConnection.ConnectionString = mdl.ConnectString
            myConnection.Open()

            'Build the select string
            lstrSelect = "SELECT *" & vbNewLine
            lstrSelect = lstrSelect & " FROM PCSDBA.M_ERROR_LOG" & vbNewLine
            ' ErrorId is a Long, so it is concatenated as digits; with 42 the clause reads WHERE
            ' ERROR_ID = 42.
            lstrSelect = lstrSelect & " WHERE ERROR_ID = " & mlngErrorId & vbNewLine


            myCommand = New SqlCommand(lstrSelect, myConnection)
            myDataAdapter = New SqlDataAdapter
            myDataSet = New DataSet("dsInsert")

            'Fill the dataset.
            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Insert")

            ' The builder derives INSERT and UPDATE commands from the SELECT * text, so it must be
            ' created after SelectCommand is set and before Update is called.
            myCommandBuilder = New SqlCommandBuilder(myDataAdapter)

            Using myConnection

                ' No match means a new entry; blnNewRow records that so only an inserted row asks
                ' for the identity afterwards.
                If myDataSet.Tables(0).Rows.Count = 0 Then

                    'Create a record
                    myDataRow = myDataSet.Tables(0).NewRow
                    myDataSet.Tables(0).Rows.Add(myDataRow)
                    blnNewRow = True

                Else

                    'Use an existing record
                    myDataRow = myDataSet.Tables(0).Rows(0)

                End If

                'Set the key.
                If mstrCompany <> "" Then
                    myDataRow("COMPANY") = mstrCompany
                Else
                    ' The checks run in column order and stop at the first empty value, and a
                    ' Nothing string compares equal to "" so it fails too. Exit Function returns 0
                    ' and nothing is written to the database.
                    mstrErrorMessage = "The property for string field " & "Company" & " cannot be null."
                    Exit Function
                End If

                'Set the key.
                If mstrErrorType <> "" Then
                    myDataRow("ERROR_TYPE") = mstrErrorType
                Else
                    mstrErrorMessage = "The property for string field " & "ErrorType" & " cannot be null."
                    Exit Function
                End If

                'Update the ErrorDatetime field.
                If mdtErrorDatetime <> Nothing Then
                    myDataRow("ERROR_DATETIME") = mdtErrorDatetime
                Else
                    ' A Date never assigned equals Nothing, which is 1/1/0001 00:00, so such a
                    ' record is rejected here.
                    mstrErrorMessage = "The property for date field " & "ErrorDatetime" & " cannot be null."
                    Exit Function
                End If

                'Update the UserId field.
                If mstrUserId <> "" Then
                    myDataRow("USER_ID") = mstrUserId
                Else
                    mstrErrorMessage = "The property for string field " & "UserId" & " cannot be null."
                    Exit Function
                End If

                'Update the ErrorNumber field.
                myDataRow("ERROR_NUMBER") = mlngErrorNumber

                'Update the ErrorText field.
                If mstrErrorText <> "" Then
                    myDataRow("ERROR_TEXT") = mstrErrorText
                Else
                    mstrErrorMessage = "The property for string field " & "ErrorText" & " cannot be null."
                    Exit Function
                End If

                ' EMAILED, like ERROR_NUMBER above, is written without a check, so unset values
                ' store False and 0.
                myDataRow("EMAILED") = mblnEmailed

                'Call update on the dataadapter to perform the insert transaction.
                llngReturn = myDataAdapter.Update(myDataSet, "Insert")

                ' Update returns the number of rows affected; only a result of 1 leads on to
                ' reading the identity.
                If llngReturn = 1 Then
                    ' Only a row that was inserted asks for the new identity.
                    If blnNewRow Then
                        myLastID = New SqlCommand
                        myLastID.Connection = myConnection
                        ' Runs on the same open connection as the insert, so it reads the identity
                        ' generated in this session.
                        myLastID.CommandText = "SELECT @@IDENTITY"
                        ' Assigning through the ErrorId property updates mlngErrorId, which Save
                        ' then returns.
                        ErrorId = Convert.ToInt32(myLastID.ExecuteScalar)
                    End If
                End If

            End Using

            ' CInt narrows the Long id; an id above Integer.MaxValue throws OverflowException,
            ' which the Catch records.
            Save = CInt(ErrorId)

            'Release object references.
            myDataAdapter = Nothing
            myDataSet = Nothing

            'Close the connection.
            myConnection.Close()


        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try

    End Function

    ''' <summary>
    ''' Loads the row whose ERROR_ID equals ErrorId into the fields and returns True. With no
    ''' matching row it returns False and leaves the fields and ErrorMessage unchanged.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Dim lstrSelect As String
        Dim myConnectionString As String
        Dim myConnection As SqlConnection = Nothing
        Dim myCommand As SqlCommand
        Dim myDataAdapter As SqlDataAdapter
        Dim myDataSet As DataSet
        Dim myDataRow As DataRow


        Try

            myConnection = New SqlConnection
            myConnection.ConnectionString = mdl.ConnectString
            myConnection.Open()

            'Build the select string
            lstrSelect = "SELECT *" & vbNewLine
            lstrSelect = lstrSelect & " FROM PCSDBA.M_ERROR_LOG" & vbNewLine
            lstrSelect = lstrSelect & " WHERE ERROR_ID = " & mlngErrorId & vbNewLine

            myCommand = New SqlCommand(lstrSelect, myConnection)
            myDataAdapter = New SqlDataAdapter
            myDataSet = New DataSet("dsLookup")

            'Fill the dataset.
            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Lookup")

            'Setup the data row and return the row field values
            If myDataSet.Tables(0).Rows.Count = 1 Then

                myDataRow = myDataSet.Tables(0).Rows(0)

                'Populate the properties with the row values
                mlngErrorId = CLng(myDataRow("ERROR_ID"))
                ' These conversions throw on a DBNull column; the Catch then records the message
                ' and returns False, but fields assigned before that column keep their new values.
                mstrCompany = CStr(myDataRow("COMPANY"))
                mstrErrorType = CStr(myDataRow("ERROR_TYPE"))
                mdtErrorDatetime = CDate(myDataRow("ERROR_DATETIME"))
                mstrUserId = CStr(myDataRow("USER_ID"))
                mlngErrorNumber = CLng(myDataRow("ERROR_NUMBER"))
                mstrErrorText = CStr(myDataRow("ERROR_TEXT"))
                mblnEmailed = CBool(myDataRow("EMAILED"))

                Retrieve = True

            End If
            'Release object references.
            myDataAdapter = Nothing
            myDataSet = Nothing

            'Close the connection.
            myConnection.Close()

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            If myConnection IsNot Nothing Then myConnection.Dispose()
        End Try

    End Function
	
	Public Property DatabaseLogon() As clsDatabaseLogon
		Get
			DatabaseLogon = mdl
		End Get
		Set(ByVal Value As clsDatabaseLogon)
			mdl = Value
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
	
    Public Property ErrorId() As Long
        Get
            ErrorId = mlngErrorId
        End Get
        Set(ByVal Value As Long)
            mlngErrorId = Value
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
	
	Public Property ErrorType() As String
		Get
			ErrorType = mstrErrorType
		End Get
		Set(ByVal Value As String)
			mstrErrorType = Value
		End Set
	End Property
	
	Public Property ErrorDatetime() As Date
		Get
			ErrorDatetime = mdtErrorDatetime
		End Get
		Set(ByVal Value As Date)
			mdtErrorDatetime = Value
		End Set
	End Property
	
	Public Property UserId() As String
		Get
			UserId = mstrUserId
		End Get
		Set(ByVal Value As String)
			mstrUserId = Value
		End Set
	End Property
	
	Public Property ErrorNumber() As Long
		Get
			ErrorNumber = mlngErrorNumber
		End Get
		Set(ByVal Value As Long)
			mlngErrorNumber = Value
		End Set
	End Property
	
	Public Property ErrorText() As String
		Get
			ErrorText = mstrErrorText
		End Get
		Set(ByVal Value As String)
			mstrErrorText = Value
		End Set
	End Property
	
	Public Property Emailed() As Boolean
		Get
			Emailed = mblnEmailed
		End Get
		Set(ByVal Value As Boolean)
			mblnEmailed = Value
		End Set
	End Property
End Class
