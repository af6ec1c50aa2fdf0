' Maps one row of DSDBA.USERGROUP_PGROUPS, keyed by the pair Usergroup and GroupId, onto an object
' with Save, Retrieve and Delete. All three build the same WHERE clause, with Usergroup passed as
' a SQL parameter and GroupId formatted into the text, so they address the same row. Each opens
' and closes its own connection from ConnectString, and caught errors go to ErrorMessage, printed
' when Testing is True, with the result left at False or 0. Module, company and group access are
' handled as plain required strings, with no NULL conversion in either direction.
Imports System.Data.SqlClient

Public Class clsTaltavelUserGroupItemGroup

    'local variable(s) to hold property value(s)
    Private mstrConnection As String 'local copy
    Private mintMaintainerID As Integer 'local copy
    Private mblnTesting As Boolean 'local copy
    Private mstrErrorMessage As String 'local copy
    Private mstrUsergroup As String 'local copy
    Private mintGroupId As Integer 'local copy
    ''' <summary>
    ''' Backs the ProgramModule property and the module column.
    ''' </summary>
    Private mstrModule As String 'local copy
    Private mstrCompany As String 'local copy
    Private mstrGroupAccess As String 'local copy

    ''' <summary>
    ''' Save this class.
    ''' </summary>
    Public Function Save() As Boolean

        ' Save returns True only when the adapter reports exactly one affected row; every early
        ' exit and caught exception leaves it False.
        Save = False

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String
        Dim intRecordsAffected As Integer

        dbConnection.ConnectionString = mstrConnection
        ' Open is outside the Try, so connection failures throw to the caller rather than setting
        ' ErrorMessage.
        dbConnection.Open()

        Try

            strSQL = "SELECT *" & vbNewLine &
                     " FROM DSDBA.USERGROUP_PGROUPS" & vbNewLine &
                     " WHERE USERGROUP = @usergroup" & vbNewLine
            strSQL = strSQL & _
                     " AND GROUP_ID = " & mintGroupId & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            ' Nothing becomes "" so the parameter always has a value; an empty Usergroup then
            ' fails the required check below before anything is written.
            dbCommand.Parameters.AddWithValue("@usergroup", If(mstrUsergroup, ""))
            Dim dbDataAdapter As New SqlClient.SqlDataAdapter : Dim dsInsert As New DataSet("dsInsert") : Dim drInsert As DataRow
            Dim dbCommandBuilder As SqlClient.SqlCommandBuilder
            Dim connLocal As SqlClient.SqlConnection

            dbDataAdapter.SelectCommand = dbCommand
            ' The "Insert" table name must match the one passed to Update, and the command builder
            ' below derives its INSERT and UPDATE from this adapter's SELECT.
            dbDataAdapter.Fill(dsInsert, "Insert")
            dbCommandBuilder = New SqlClient.SqlCommandBuilder(dbDataAdapter)
            ' Same object as dbConnection, so the Finally disposes it on every exit, including the
            ' required-field exits that skip the final Close.
            connLocal = dbConnection
            Try
                ' No match means a new row; otherwise the first matched row is changed in place,
                ' and its key columns are rewritten with the values used to find it.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    drInsert = dsInsert.Tables(0).NewRow
                    dsInsert.Tables(0).Rows.Add(drInsert)
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' Nothing compares equal to "" in VB, so both exit here with Save False and
                ' ErrorMessage naming the field; the checks run in column order, so only the first
                ' missing field is reported.
                If mstrUsergroup <> "" Then
                    drInsert.Item("usergroup") = mstrUsergroup
                Else
                    mstrErrorMessage = "The property for string field Usergroup cannot be null."
                    Exit Function
                End If

                drInsert.Item("group_id") = mintGroupId

                If mstrModule <> "" Then
                    drInsert.Item("module") = mstrModule
                Else
                    mstrErrorMessage = "The property for string field Module cannot be null."
                    Exit Function
                End If

                If mstrCompany <> "" Then
                    drInsert.Item("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If

                If mstrGroupAccess <> "" Then
                    drInsert.Item("group_access") = mstrGroupAccess
                Else
                    mstrErrorMessage = "The property for string field GroupAccess cannot be null."
                    Exit Function
                End If

                ' Save / Update.
                intRecordsAffected = dbDataAdapter.Update(dsInsert, "Insert")

                If intRecordsAffected = 1 Then
                    Save = True
                End If

            Finally
                If connLocal Is Nothing = False Then
                    connLocal.Dispose()
                End If
            End Try

            dbDataAdapter = Nothing : dsInsert = Nothing

        Catch herr As Exception

            mstrErrorMessage = herr.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        dbConnection.Close()

    End Function

    ''' <summary>
    ''' Retrieve this class.
    ''' </summary>
    Public Function Retrieve() As Boolean

        ' Returns True only when exactly one row matches Usergroup and GroupId; zero rows leaves
        ' the fields unchanged.
        Retrieve = False

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "SELECT *" & vbNewLine &
                     " FROM DSDBA.USERGROUP_PGROUPS" & vbNewLine &
                     " WHERE USERGROUP = @usergroup" & vbNewLine
            strSQL = strSQL & _
                     " AND GROUP_ID = " & mintGroupId & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            dbCommand.Parameters.AddWithValue("@usergroup", If(mstrUsergroup, ""))
            Dim dbDataAdapter As New SqlClient.SqlDataAdapter : Dim dsLookup As New DataSet("dsLookup") : Dim drLookup As DataRow
            dbDataAdapter.SelectCommand = dbCommand
            dbDataAdapter.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                ' Every column is converted to String or Integer on assignment; a NULL in any of
                ' them throws into the Catch, and the fields copied before it keep their new
                ' values.
                mstrUsergroup = drLookup.Item("usergroup")
                mintGroupId = drLookup.Item("group_id")
                mstrModule = drLookup.Item("module")
                mstrCompany = drLookup.Item("company")
                mstrGroupAccess = drLookup.Item("group_access")
                Retrieve = True
            End If

            ' close the DB objects...
            dbDataAdapter = Nothing : dsLookup = Nothing

        Catch herr As Exception

            mstrErrorMessage = herr.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        dbConnection.Close()

    End Function

    ''' <summary>
    ''' Delete this class.
    ''' </summary>
    Public Function Delete() As Integer

        ' Returns the ExecuteNonQuery count for the Usergroup and GroupId pair, 0 when nothing
        ' matched or an exception was caught.
        Delete = 0

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "DELETE" & vbNewLine &
                     " FROM DSDBA.USERGROUP_PGROUPS" & vbNewLine &
                     " WHERE USERGROUP = @usergroup" & vbNewLine
            strSQL = strSQL & _
                     " AND GROUP_ID = " & mintGroupId & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            dbCommand.Parameters.AddWithValue("@usergroup", If(mstrUsergroup, ""))
            Delete = dbCommand.ExecuteNonQuery

        Catch herr As Exception

            mstrErrorMessage = herr.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        dbConnection.Close()

    End Function

    ' Read/Write Properties...
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal value As String)
            ' Must be set before calling any data method, since each opens a fresh connection from
            ' it.
            mstrConnection = value
        End Set
    End Property
    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal value As Integer)
            mintMaintainerID = value
        End Set
    End Property
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal value As Boolean)
            mblnTesting = value
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal value As String)
            mstrErrorMessage = value
        End Set
    End Property
    Public Property Usergroup() As String
        Get
            Usergroup = mstrUsergroup
        End Get
        Set(ByVal value As String)
            mstrUsergroup = value
        End Set
    End Property
    Public Property GroupId() As Integer
        Get
            GroupId = mintGroupId
        End Get
        Set(ByVal value As Integer)
            mintGroupId = value
        End Set
    End Property
    Public Property ProgramModule() As String
        Get
            ProgramModule = mstrModule
        End Get
        Set(ByVal value As String)
            mstrModule = value
        End Set
    End Property
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal value As String)
            mstrCompany = value
        End Set
    End Property
    Public Property GroupAccess() As String
        Get
            GroupAccess = mstrGroupAccess
        End Get
        Set(ByVal value As String)
            mstrGroupAccess = value
        End Set
    End Property


End Class
