' Maps one row of DSDBA.employee_groups, keyed by group_id, onto private fields exposed as
' properties, and moves it to and from the database. The caller sets ConnectString and GroupId,
' then calls Retrieve to load the other fields, Save to insert or update from them, or Delete to
' remove the row. Each call opens its own connection from ConnectString. Failures after the
' connection opens are not thrown: they leave a message in ErrorMessage, echoed to the console
' when Testing is True, and show up as a zero or False result.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsTaltavelEmployeeGroup

    ''' <summary>
    ''' Used by every call to open a connection. The Open sits outside each Try block, so a bad or
    ''' missing connection string is thrown to the caller and not recorded in ErrorMessage.
    ''' </summary>
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean

    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key for all three operations; Save replaces it with the database identity value after
    ''' inserting a new row.
    ''' </summary>
    Private mintGroupId As Integer
    Private mstrCompany As String
    Private mstrDescription As String
    Private mstrAutoAssign As String

    ''' <summary>
    ''' Returns the group id on success and 0 when a required field is empty or an exception occurs.
    ''' Loads the current row for GroupId into a DataSet, edits it or adds a new one, and has a
    ''' SqlCommandBuilder write it back through the adapter.
    ''' </summary>
    Public Function Save() As Integer
        'assume total failure
        Dim intRecordsAffected As Integer = 0
        Dim strSQL As String

        Dim conn As SqlConnection = New SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "SELECT *" & vbNewLine &
            " FROM DSDBA.employee_groups" & vbNewLine &
            " WHERE group_id = " & mintGroupId & vbNewLine

            Dim cmdToExecute As SqlCommand = New SqlCommand(strSQL, conn)

            Dim adpInsert As SqlDataAdapter = New SqlDataAdapter
            Dim dstInsert As DataSet = New DataSet("dsInsert")
            Dim rowInsert As DataRow
            Dim blnNewRow As Boolean = False

            adpInsert.SelectCommand = cmdToExecute

            adpInsert.Fill(dstInsert, "Insert")

            ' When Update runs, the builder generates the INSERT or UPDATE from the SELECT above.
            ' It is not referenced again, but it has to exist before Update is called.
            Dim cmdInsert As SqlCommandBuilder = New SqlCommandBuilder(adpInsert)

            ' Disposing closes the connection on every exit from this block, including the early
            ' Returns below, which skip the Close at the end.
            Using conn

                ' No row for GroupId means an insert; blnNewRow records this so that the new
                ' identity is read back after Update.
                If dstInsert.Tables(0).Rows.Count = 0 Then
                    rowInsert = dstInsert.Tables(0).NewRow()
                    dstInsert.Tables(0).Rows.Add(rowInsert)
                    blnNewRow = True

                Else

                    rowInsert = dstInsert.Tables(0).Rows(0)

                End If

                rowInsert.Item("group_id") = mintGroupId

                ' In Visual Basic a Nothing string compares equal to "", so both an unset and an
                ' empty Company stop the save here, with 0 returned and nothing written.
                ' Description and AutoAssign follow the same rule.
                If mstrCompany <> "" Then
                    rowInsert.Item("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return intRecordsAffected
                End If

                If mstrDescription <> "" Then
                    rowInsert.Item("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return intRecordsAffected
                End If

                If mstrAutoAssign <> "" Then
                    rowInsert.Item("auto_assign") = mstrAutoAssign
                Else
                    mstrErrorMessage = "The property for string field AutoAssign cannot be null."
                    Return intRecordsAffected
                End If

                ' Sends the added or modified row and returns the number of rows the database
                ' reported as changed.
                intRecordsAffected = adpInsert.Update(dstInsert, "Insert")

                If intRecordsAffected = 1 Then
                    If blnNewRow Then

                        Dim cmd As New SqlCommand()
                        With cmd
                            .Connection = conn
                            ' @@IDENTITY gives the last identity value created on this connection,
                            ' so the query has to run on conn, inside the Using block, right after
                            ' the insert.
                            .CommandText = "SELECT @@IDENTITY"

                            'need to get the new code
                            mintGroupId = CInt(.ExecuteScalar)

                        End With

                    End If

                End If

            End Using

            ' Assigning to the function name sets the return value. An exception skips this line,
            ' leaving the default of 0.
            Save = mintGroupId

            adpInsert = Nothing
            dstInsert = Nothing

        Catch ex As Exception

            mstrErrorMessage = ex.Message

            If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)

        End Try

        conn.Close()

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches GroupId, and then overwrites the fields from
    ''' it. No match leaves every field as it was. A NULL in any column makes CStr throw, so the
    ''' Catch returns False with the fields before that column already replaced.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String

        Dim conn As SqlConnection = New SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "SELECT *" & vbNewLine &
            " FROM DSDBA.employee_groups" & vbNewLine &
            " WHERE group_id = " & mintGroupId & vbNewLine

            Dim cmdToExecute As SqlCommand = New SqlCommand(strSQL, conn)

            Dim adpLookup As SqlDataAdapter = New SqlDataAdapter
            Dim dstLookup As DataSet = New DataSet("dsLookup")
            Dim rowLookup As DataRow

            adpLookup.SelectCommand = cmdToExecute

            adpLookup.Fill(dstLookup, "Lookup")

            If dstLookup.Tables(0).Rows.Count = 1 Then

                rowLookup = dstLookup.Tables(0).Rows(0)

                mintGroupId = CInt(rowLookup.Item("group_id"))
                mstrCompany = CStr(rowLookup.Item("company"))
                mstrDescription = CStr(rowLookup.Item("description"))
                mstrAutoAssign = CStr(rowLookup.Item("auto_assign"))

                blnOK = True
            End If

            adpLookup = Nothing
            dstLookup = Nothing

        Catch ex As Exception

            mstrErrorMessage = ex.Message

            If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)

        End Try

        conn.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' Returns the number of rows deleted: 0 when GroupId matches nothing or when the command
    ''' fails.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intRecordsAffected As Integer = 0
        Dim strSQL As String

        Dim conn As SqlConnection = New SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "DELETE" & vbNewLine &
            " FROM DSDBA.employee_groups" & vbNewLine &
            " WHERE group_id = " & mintGroupId & vbNewLine

            Dim cmdToExecute As SqlCommand = New SqlCommand(strSQL, conn)

            intRecordsAffected = cmdToExecute.ExecuteNonQuery()

        Catch ex As Exception

            mstrErrorMessage = ex.Message

            If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)

        End Try

        conn.Close()

        Return intRecordsAffected

    End Function

    'connection details
    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property

    Public Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property GroupId() As Integer
        Get
            Return mintGroupId
        End Get
        Set(ByVal Value As Integer)
            mintGroupId = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property AutoAssign() As String
        Get
            Return mstrAutoAssign
        End Get
        Set(ByVal Value As String)
            mstrAutoAssign = Value
        End Set
    End Property
End Class
