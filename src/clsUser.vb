Imports System.Data.SqlClient

''' <summary>
''' Loads, saves and deletes one row of dsdba.users, keyed by userid. ErrorMessage is only ever set,
''' never cleared, so check each return value before relying on it.
''' </summary>
Public Class clsUser

    Private mstrConnection As String
    Private mintMaintainerID As Integer        ' Currently logged in person
    Private mblnTesting As Boolean             ' True for testing mode: see property.

    Private mstrErrorMessage As String

    Private mstrUserid As String
    Private mstrUsergroup As String
    Private mstrTitle As String

    ''' -----------------------------------------------------------------------------
    ''' <summary>
    ''' Save the item
    ''' In this class SAVE can be used for both INSERT and UPDATE as it checks for
    ''' existance of record by key.
    ''' </summary>
    ''' -----------------------------------------------------------------------------
    Public Function Save() As String
        'Returns the key of the written record
        Save = ""

        Dim strSQL As String
        'build your SQL carefully this is a lot easier than hacking about strings
        'I make a habit of putting the crlf characters before each keyword so that 
        'The SQL is easy to change.
        Dim SqlConnection As New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Open is outside the Try, so a failure to connect is thrown to the caller, not put in
        ' ErrorMessage.
        SqlConnection.Open()
        Try
            'Firstly check to see if we are updating an existing record
            'this is done by constructing a select on the record, and seeing if the record returns
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM dsdba.users" & vbNewLine
            strSQL &= " WHERE userid = @userid" & vbNewLine

            Dim sqlSelectCommand As New SqlCommand(strSQL, SqlConnection)
            ' A Nothing key is sent as "" so the parameter always has a value. Such a key matches
            ' no row, and Save is then stopped by the Userid check.
            sqlSelectCommand.Parameters.AddWithValue("@userid", If(mstrUserid, ""))
            Dim sqlDataAdapter As New SqlDataAdapter()
            Dim dsInsert As New DataSet("dsInsert")

            ' The command builder creates its INSERT and UPDATE from this select, so the query
            ' must keep returning userid.
            sqlDataAdapter.SelectCommand = sqlSelectCommand
            ' Fill creates the columns even when no row matches, so NewRow below gets the full
            ' schema.
            sqlDataAdapter.Fill(dsInsert, "Insert")

            Dim drInsert As DataRow

            'Always use a command builder with a data adapter.
            'If you register the command builder here, you can simply
            'modify the dataset and call update. The command builder will 
            'automagically write the insert, modify and add statements.
            Dim cmb As New SqlCommandBuilder(sqlDataAdapter)

            Dim intInsProcessed As Integer

            ' Leaving this block by any path, Exit Function included, disposes the connection.
            Using cnInsert As SqlClient.SqlConnection = SqlConnection
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    'No record - add a new one.
                    drInsert = dsInsert.Tables(0).NewRow()
                    dsInsert.Tables(0).Rows.Add(drInsert)
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' Nothing = "" is True in Visual Basic, so an unset Userid is refused as well as
                ' an empty one. The added row is never written because Update is not reached.
                If Not (mstrUserid = "") Then
                    drInsert("userid") = mstrUserid
                Else
                    mstrErrorMessage = "The property for string field Userid cannot be null."
                    Exit Function
                End If

                If Not (mstrUsergroup = "") Then
                    drInsert("usergroup") = mstrUsergroup
                Else
                    ' An empty or unset Usergroup or Title is stored as NULL.
                    drInsert("usergroup") = DBNull.Value
                End If

                If Not (mstrTitle = "") Then
                    drInsert("title") = mstrTitle
                Else
                    drInsert("title") = DBNull.Value
                End If

                'the update method returns an integer showing number of records updated
                'hopefully it will be 1.
                intInsProcessed = sqlDataAdapter.Update(dsInsert, "Insert")
                ' Only exactly one affected row returns the key. Any other count returns "" with
                ' no message.
                If (intInsProcessed = 1) Then
                    Save = mstrUserid
                End If
            End Using
            sqlDataAdapter = Nothing
            dsInsert = Nothing

        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                'can only write the console if we have created one (in testing mode)
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try
        SqlConnection.Close()

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches Userid. Otherwise every field stays as it
    ''' was.
    ''' </summary>
    Public Function Retrieve() As Boolean
        'Retrieve the record specified by primary key.
        Retrieve = False

        Dim strSQL As String
        'build your SQL carefully this is a lot easier than hacking about strings
        'I make a habit of putting the crlf characters before each keyword so that 
        'The SQL is easy to change.
        Dim SqlConnection As New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        SqlConnection.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM dsdba.users" & vbNewLine
            strSQL &= " WHERE userid = @userid" & vbNewLine

            Dim sqlSelectCommand As New SqlCommand(strSQL, SqlConnection)
            sqlSelectCommand.Parameters.AddWithValue("@userid", If(mstrUserid, ""))
            Dim sqlDataAdapter As New SqlDataAdapter()
            Dim dsLookup As New DataSet("dsLookup")

            sqlDataAdapter.SelectCommand = sqlSelectCommand
            sqlDataAdapter.Fill(dsLookup, "Lookup")

            If (dsLookup.Tables(0).Rows.Count = 1) Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

                mstrUserid = drLookup("userid") 'primary
                ' A NULL usergroup or title is read as Nothing, which Save writes back as NULL.
                If Not drLookup.IsNull("usergroup") Then mstrUsergroup = drLookup("usergroup") Else mstrUsergroup = Nothing
                If Not drLookup.IsNull("title") Then mstrTitle = drLookup("title") Else mstrTitle = Nothing
                Retrieve = True
            End If

            sqlDataAdapter = Nothing
            dsLookup = Nothing

        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try
        SqlConnection.Close()

    End Function

    ''' <summary>
    ''' Returns the number of rows deleted. It is 0 both for no match and for an error.
    ''' </summary>
    Public Function Delete() As Integer
        'Deletes the current record by primary key
        Delete = 0

        Dim strSQL As String

        Dim SqlConnection As New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Open is outside the Try, so connection failures reach the caller.
        SqlConnection.Open()
        Try
            strSQL = "DELETE" & vbNewLine
            strSQL &= " FROM dsdba.users" & vbNewLine
            strSQL &= " WHERE userid = @userid" & vbNewLine

            Dim sqlSelectCommand As New SqlCommand(strSQL, SqlConnection)
            sqlSelectCommand.Parameters.AddWithValue("@userid", If(mstrUserid, ""))

            Delete = sqlSelectCommand.ExecuteNonQuery()

        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        SqlConnection.Close()

    End Function

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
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
            'Set to true to put the class into a testing mode.
            'When in testing mode the class logs to the screen.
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


#Region " Class Properties"

    Public Property Userid() As String
        Get
            Userid = mstrUserid
        End Get
        Set(ByVal Value As String)
            mstrUserid = Value
        End Set
    End Property

    Public Property Usergroup() As String
        Get
            Usergroup = mstrUsergroup
        End Get
        Set(ByVal Value As String)
            mstrUsergroup = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Title = mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property

#End Region
End Class
