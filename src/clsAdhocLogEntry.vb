' Reads, writes and deletes one row of PCSDBA.M_ADHOC_LOGGING, matched on EventId. DatabaseLogon
' must be set first, because every method opens its own connection from its ConnectString, and
' Save stamps its CompanyCode into COMPANY. Save loads the matching row or creates one, copies the
' properties in, and returns the key; for a new row that key is the one the database generated.
' Retrieve fills the properties from the row and Delete removes it. Caught errors go to
' ErrorMessage instead of being thrown, and Testing also prints them.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports System
Imports System.Data.SqlClient

Public Class clsAdhocLogEntry

    Private mdl As clsDatabaseLogon
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Holds the text of the last failed check or caught exception; nothing here clears it on
    ''' success.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' A value of 0, or a key with no stored row, makes Save insert a row; Save then writes the
    ''' generated key here.
    ''' </summary>
    Private mlngEventId As Long
    Private mstrUserName As String
    Private mdtEventDate As Date
    Private mstrEventType As String
    Private mstrEventScreen As String
    Private mstrEventDetail As String
    Private mstrDocumentNo As String
    Private mstrItemId As String
    Private mintReplicaItemSeq As Integer

    ''' <summary>
    ''' Returns the saved key, or 0 after a failed check or a caught exception. Example: with
    ''' EventId 57 and a stored row 57, that row is updated and 57 is returned; with no row 57, a
    ''' new row is inserted and the generated key, say 1234, replaces 57 in EventId and is returned.
    ''' </summary>
    Public Function Save() As Integer

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String
        Dim mrowLogEntry As DataRow
        Dim mintInsertCount As Integer
        Dim mcmdNewID As SqlCommand
        Dim mblnNewRow As Boolean = False

        Save = 0

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mdl.ConnectString
        ' Open sits outside the Try, so a missing logon or a connection failure is thrown to the
        ' caller and is not stored in ErrorMessage.
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "SELECT *" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_ADHOC_LOGGING" & vbNewLine
            ' CStr of the Long gives plain digits, so EventId 57 yields WHERE EVENT_ID = 57.
            mstrSQLCommand = mstrSQLCommand & " WHERE EVENT_ID = " & CStr(mlngEventId) & vbNewLine

            Dim mcmdInsert As New SqlCommand(mstrSQLCommand, mcnDatabase)
            Dim maddInsert As New SqlDataAdapter
            Dim mdsInsert As New DataSet("dsInsert")
            maddInsert.SelectCommand = mcmdInsert
            ' Fill gives the table the columns of M_ADHOC_LOGGING even when no row matches, so
            ' NewRow below has every column to set.
            maddInsert.Fill(mdsInsert, "Insert")
            ' Never used by name, but creating it attaches generated INSERT and UPDATE commands to
            ' the adapter. Without it Update below has nothing to run, and the UPDATE needs the
            ' table's key among the selected columns.
            Dim mcmbInsert As New SqlClient.SqlCommandBuilder(maddInsert)

            ' Disposing at the end of the block closes the connection, including when a check
            ' below leaves the function early.
            Using mcnDatabase
                'Get a new row from the strictly formatted data table
                'If no rows are there then add a new row
                'Else get the first and only row

                If mdsInsert.Tables(0).Rows.Count = 0 Then
                    mrowLogEntry = mdsInsert.Tables(0).NewRow
                    mdsInsert.Tables(0).Rows.Add(mrowLogEntry)
                    mblnNewRow = True
                Else
                    mrowLogEntry = mdsInsert.Tables(0).Rows(0)
                End If

                ' The five required fields are checked in this order, and the first empty one ends
                ' Save with 0 before Update runs, so nothing is written. An unset string fails
                ' too, because VB compares Nothing as equal to an empty string.
                If mstrUserName <> "" Then
                    mrowLogEntry.Item("USER_NAME") = mstrUserName
                Else
                    mstrErrorMessage = "The property for string field UserName cannot be null."
                    Exit Function
                End If

                ' #00:00:00# is the default Date value, so an EventDate that was never assigned is
                ' rejected.
                If mdtEventDate <> #00:00:00# Then
                    mrowLogEntry.Item("EVENT_DATE") = mdtEventDate
                Else
                    mstrErrorMessage = "The property for date field EventDate cannot be null."
                    Exit Function
                End If

                If mstrEventType <> "" Then
                    mrowLogEntry.Item("EVENT_TYPE") = mstrEventType
                Else
                    mstrErrorMessage = "The property for string field EventType cannot be null."
                    Exit Function
                End If

                If mstrEventScreen <> "" Then
                    mrowLogEntry.Item("EVENT_SCREEN") = mstrEventScreen
                Else
                    mstrErrorMessage = "The property for string field EventScreen cannot be null."
                    Exit Function
                End If

                If mstrEventDetail <> "" Then
                    mrowLogEntry.Item("EVENT_DETAIL") = mstrEventDetail
                Else
                    mstrErrorMessage = "The property for string field EventDetail cannot be null."
                    Exit Function
                End If

                ' COMPANY always comes from the logon, overwriting whatever a stored row held.
                mrowLogEntry.Item("COMPANY") = mdl.CompanyCode

                ' Empty optional values, and a ReplicaItemSeq of 0, are written as DBNull, so
                ' saving over a stored row clears those columns.
                If mstrDocumentNo <> "" Then
                    mrowLogEntry.Item("DOCUMENT_NO") = mstrDocumentNo
                Else
                    mrowLogEntry.Item("DOCUMENT_NO") = System.DBNull.Value
                End If

                If mstrItemId <> "" Then
                    mrowLogEntry.Item("ITEM_ID") = mstrItemId
                Else
                    mrowLogEntry.Item("ITEM_ID") = System.DBNull.Value
                End If

                If mintReplicaItemSeq <> 0 Then
                    mrowLogEntry.Item("REPLICA_ITEM_SEQ") = mintReplicaItemSeq
                Else
                    mrowLogEntry.Item("REPLICA_ITEM_SEQ") = System.DBNull.Value
                End If

                ' Runs the builder's INSERT for the added row or its UPDATE for the found one, and
                ' returns how many rows changed.
                mintInsertCount = maddInsert.Update(mdsInsert, "Insert")

                If mintInsertCount = 1 Then

                    ' An entry with EventId 0, or one whose EventId matched no row, takes the
                    ' generated key. @@IDENTITY is read on the same open connection straight
                    ' after the insert, so this has to stay inside the Using block.
                    If mlngEventId = 0 OrElse mblnNewRow Then
                        mcmdNewID = New SqlCommand
                        mcmdNewID.Connection = mcnDatabase
                        mcmdNewID.CommandText = "SELECT @@IDENTITY"
                        ' @@IDENTITY comes back as a decimal, which CInt converts before it is
                        ' stored in the Long field.
                        mlngEventId = CInt(mcmdNewID.ExecuteScalar)
                    End If

                End If
            End Using

            Save = mlngEventId

            maddInsert = Nothing
            mdsInsert = Nothing

        Catch ex As Exception
            ' Covers the lookup, the update and the identity read; Save then returns 0.
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        ' Closes the connection when an exception came before the Using block took it; after the
        ' block it is already disposed.
        mcnDatabase.Close()

    End Function
    ''' <summary>
    ''' Copies the row matched by EventId into the properties and returns True only when exactly one
    ''' row came back; no match leaves every property unchanged.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        Retrieve = False

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mdl.ConnectString
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "SELECT *" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_ADHOC_LOGGING" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE EVENT_ID = " & CStr(mlngEventId) & vbNewLine

            Dim mcmdLookup As New SqlCommand(mstrSQLCommand, mcnDatabase)
            Dim maddLookup As New SqlDataAdapter
            Dim mdsLookup As New DataSet("dsLookup")
            maddLookup.SelectCommand = mcmdLookup
            maddLookup.Fill(mdsLookup, "Lookup")

            If mdsLookup.Tables(0).Rows.Count = 1 Then
                With mdsLookup.Tables(0).Rows(0)
                    mlngEventId = CLng(.Item("EVENT_ID"))
                    ' Required columns are read without a NULL check. A NULL throws and Retrieve
                    ' returns False, while the fields assigned before it keep their new values.
                    mstrUserName = CStr(.Item("USER_NAME"))
                    mdtEventDate = CDate(.Item("EVENT_DATE"))
                    mstrEventType = CStr(.Item("EVENT_TYPE"))
                    mstrEventScreen = CStr(.Item("EVENT_SCREEN"))
                    mstrEventDetail = CStr(.Item("EVENT_DETAIL"))
                    ' A NULL optional column leaves the property as it was before the call, so a
                    ' DocumentNo set earlier on this object survives loading a row without one.
                    If Not .IsNull("DOCUMENT_NO") Then mstrDocumentNo = CStr(.Item("DOCUMENT_NO"))
                    If Not .IsNull("ITEM_ID") Then mstrItemId = CStr(.Item("ITEM_ID"))
                    If Not .IsNull("REPLICA_ITEM_SEQ") Then mintReplicaItemSeq = CInt(.Item("REPLICA_ITEM_SEQ"))
                End With

                Retrieve = True
            End If

            maddLookup = Nothing
            mdsLookup = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        mcnDatabase.Close()

    End Function
    ''' <summary>
    ''' Returns the count from ExecuteNonQuery, which is 0 when no row matched or an exception was
    ''' caught.
    ''' </summary>
    Public Function Delete() As Integer

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        Delete = 0

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mdl.ConnectString
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "DELETE" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_ADHOC_LOGGING" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE EVENT_ID = " & CStr(mlngEventId) & vbNewLine

            Dim mcmdCommand As New SqlCommand(mstrSQLCommand, mcnDatabase)
            Delete = mcmdCommand.ExecuteNonQuery

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        mcnDatabase.Close()

    End Function
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property
    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property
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
    ''' Picks the row for Retrieve and Delete; after a Save that inserted, it holds the generated
    ''' key.
    ''' </summary>
    Public Property EventId() As Long
        Get
            EventId = mlngEventId
        End Get
        Set(ByVal Value As Long)
            mlngEventId = Value
        End Set
    End Property
    Public Property UserName() As String
        Get
            UserName = mstrUserName
        End Get
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property
    Public Property EventDate() As Date
        Get
            EventDate = mdtEventDate
        End Get
        Set(ByVal Value As Date)
            mdtEventDate = Value
        End Set
    End Property
    Public Property EventType() As String
        Get
            EventType = mstrEventType
        End Get
        Set(ByVal Value As String)
            mstrEventType = Value
        End Set
    End Property
    Public Property EventScreen() As String
        Get
            EventScreen = mstrEventScreen
        End Get
        Set(ByVal Value As String)
            mstrEventScreen = Value
        End Set
    End Property
    Public Property EventDetail() As String
        Get
            EventDetail = mstrEventDetail
        End Get
        Set(ByVal Value As String)
            mstrEventDetail = Value
        End Set
    End Property
    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property
    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property
    Public Property ReplicaItemSeq() As Integer
        Get
            ReplicaItemSeq = mintReplicaItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintReplicaItemSeq = Value
        End Set
    End Property
End Class
