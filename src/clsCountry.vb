' Maps one row of DSDBA.countries onto an object. Callers set ConnectString and a key, either
' CountryId or ShortCode (optionally with Country), then call Save, Retrieve, RetrieveFromCode,
' RetrieveFromCodeAndName or Delete. Each data method opens its own SqlConnection from
' mstrConnection, reads or writes the private fields behind the properties, and closes the
' connection before returning. Errors inside the data work are caught into ErrorMessage, and
' echoed to the console when Testing is True, while the return value stays at 0 or False. A
' successful lookup overwrites the fields with the found row, so a later Save or Delete targets
' that same row.
Imports System.Data.SqlClient

Public Class clsCountry

    'local variable(s) to hold property value(s)
    Private mstrConnection As String 'local copy
    Private mintMaintainerID As Integer 'local copy
    Private mblnTesting As Boolean 'local copy
    ''' <summary>
    ''' Written by every method on a caught exception or a failed required-field check, and cleared
    ''' by none of them, so after a later success it still holds the earlier text; judge the outcome
    ''' by the return value.
    ''' </summary>
    Private mstrErrorMessage As String 'local copy
    ''' <summary>
    ''' Key shared by Save, Retrieve and Delete, which format it into their SQL text as an Integer;
    ''' Save resets it to 0 for a new row and then replaces it with the new identity, and the code
    ''' lookups overwrite it with the found row's id.
    ''' </summary>
    Private mintCountryId As Integer 'local copy
    Private mstrShortCode As String 'local copy
    Private mstrCountry As String 'local copy
    Private mstrCountryType As String 'local copy
    ''' <summary>
    ''' The only optional column here: Save stores DBNull when it is empty or Nothing, and every
    ''' lookup sets it back to Nothing when the column is NULL.
    ''' </summary>
    Private mstrIntrastat As String 'local copy

    ''' <summary>
    ''' Save this class.
    ''' </summary>
    Public Function Save() As Integer

        ' Stays 0 on every failure path, both caught exceptions and required-field exits;
        ' otherwise the method returns the row's country_id.
        Save = 0

        Dim dbConnection As New SqlConnection
        Dim strSQL As String
        Dim intRecordsAffected As Integer

        dbConnection.ConnectionString = mstrConnection
        ' Open runs before the Try, so a missing or bad connection string or an unreachable server
        ' throws to the caller instead of filling ErrorMessage.
        dbConnection.Open()

        Try

            strSQL = "SELECT *" & vbNewLine &
                     " FROM DSDBA.countries" & vbNewLine
            ' With CountryId 0 this becomes WHERE country_id = 0, which unless such a row exists
            ' returns nothing and leads to an insert.
            strSQL = strSQL & _
                     " WHERE country_id = " & mintCountryId & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlCommand(strSQL, dbConnection)
            Dim dbDataAdapter As New SqlDataAdapter : Dim dsInsert As New DataSet("dsInsert") : Dim drInsert As DataRow
            Dim dbCommandBuilder As SqlCommandBuilder
            Dim connLocal As SqlConnection

            dbDataAdapter.SelectCommand = dbCommand
            ' The table name "Insert" given to Fill must match the one later passed to Update, and
            ' the SqlCommandBuilder below derives its INSERT and UPDATE commands from this
            ' adapter's SELECT, so the select has to run first on the same adapter.
            dbDataAdapter.Fill(dsInsert, "Insert")
            dbCommandBuilder = New SqlCommandBuilder(dbDataAdapter)
            ' connLocal is the same object as dbConnection, so the Finally disposes the connection
            ' on every exit from this block, including the required-field exits, which skip the
            ' Close at the end of the method.
            connLocal = dbConnection
            Try
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    drInsert = dsInsert.Tables(0).NewRow
                    dsInsert.Tables(0).Rows.Add(drInsert)
                    ' Resetting the key marks the row as new so the identity read after Update
                    ' runs; this happens before validation, so a new-row Save that fails a
                    ' required-field check also leaves CountryId at 0.
                    mintCountryId = 0
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                drInsert.Item("country_id") = mintCountryId

                ' VB string comparison treats Nothing as equal to "", so both fail here; the
                ' method then exits with Save still 0, ErrorMessage naming the field, and no
                ' Update issued.
                If mstrShortCode <> "" Then
                    drInsert.Item("short_code") = mstrShortCode
                Else
                    mstrErrorMessage = "The property for string field ShortCode cannot be null."
                    Exit Function
                End If

                If mstrCountry <> "" Then
                    drInsert.Item("country") = mstrCountry
                Else
                    mstrErrorMessage = "The property for string field Country cannot be null."
                    Exit Function
                End If

                If mstrCountryType <> "" Then
                    drInsert.Item("country_type") = mstrCountryType
                Else
                    mstrErrorMessage = "The property for string field CountryType cannot be null."
                    Exit Function
                End If

                ' Empty or Nothing becomes a database NULL rather than an empty string, matching
                ' how the lookups turn NULL back into Nothing.
                If mstrIntrastat <> "" Then
                    drInsert.Item("intrastat") = mstrIntrastat
                Else
                    drInsert.Item("intrastat") = DBNull.Value
                End If

                ' Save / Update.
                intRecordsAffected = dbDataAdapter.Update(dsInsert, "Insert")

                If intRecordsAffected = 1 Then
                    If mintCountryId = 0 Then
                        Dim sqlSelectCmd = New SqlCommand()
                        sqlSelectCmd.Connection = dbConnection
                        ' @@IDENTITY gives the last identity value generated in this connection's
                        ' session, so it must run on the same still-open dbConnection straight
                        ' after Update; the Object result is converted to Integer on assignment.
                        sqlSelectCmd.CommandText = "SELECT @@IDENTITY"
                        mintCountryId = sqlSelectCmd.ExecuteScalar()
                    End If

                End If

            Finally
                If connLocal Is Nothing = False Then
                    connLocal.Dispose()
                End If
            End Try
            ' Reached whenever the inner block ends without an exception, so an existing row
            ' returns its id even if Update reported a count other than 1.
            Save = mintCountryId
            dbDataAdapter = Nothing : dsInsert = Nothing

        Catch herr As Exception

            ' Any exception from the SELECT, the Update or a conversion lands here; Save is still
            ' 0, and the caller must read ErrorMessage for the reason.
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

        ' Returns True only when exactly one row matches CountryId; zero rows leaves every field
        ' as it was and ErrorMessage untouched.
        Retrieve = False

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "SELECT *" & vbNewLine &
                     " FROM DSDBA.countries" & vbNewLine
            strSQL = strSQL & _
                     " WHERE country_id = " & mintCountryId & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            Dim dbDataAdapter As New SqlClient.SqlDataAdapter : Dim dsLookup As New DataSet("dsLookup") : Dim drLookup As DataRow
            dbDataAdapter.SelectCommand = dbCommand
            dbDataAdapter.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                mintCountryId = drLookup.Item("country_id")
                ' Each value is converted to String on assignment; a NULL in a required column
                ' throws InvalidCastException into the Catch, after CountryId and any earlier
                ' fields have already been overwritten.
                mstrShortCode = drLookup.Item("short_code")
                mstrCountry = CStr(drLookup.Item("country"))
                mstrCountryType = drLookup.Item("country_type")
                ' A NULL Intrastat clears the property.
                If Not (drLookup.IsNull("intrastat")) Then
                    mstrIntrastat = CStr(drLookup.Item("intrastat"))
                Else
                    mstrIntrastat = Nothing
                End If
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

        ' Returns the count from ExecuteNonQuery, e.g. 1 when a row with CountryId existed, and 0
        ' when none did or an exception was caught; the object's fields are left as they were.
        Delete = 0

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "DELETE" & vbNewLine &
                     " FROM DSDBA.countries" & vbNewLine
            strSQL = strSQL & _
                     " WHERE country_id = " & mintCountryId & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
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
            ' Must be set before any data method runs, because each one opens a fresh connection
            ' from this value.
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
    Public Property CountryId() As Integer
        Get
            CountryId = mintCountryId
        End Get
        Set(ByVal value As Integer)
            mintCountryId = value
        End Set
    End Property
    Public Property ShortCode() As String
        Get
            ShortCode = mstrShortCode
        End Get
        Set(ByVal value As String)
            mstrShortCode = value
        End Set
    End Property
    Public Property Country() As String
        Get
            Country = mstrCountry
        End Get
        Set(ByVal value As String)
            mstrCountry = value
        End Set
    End Property
    Public Property CountryType() As String
        Get
            CountryType = mstrCountryType
        End Get
        Set(ByVal value As String)
            mstrCountryType = value
        End Set
    End Property
    Public Property Intrastat() As String
        Get
            Intrastat = mstrIntrastat
        End Get
        Set(ByVal value As String)
            mstrIntrastat = value
        End Set
    End Property

    ''' <summary>
    ''' Retrieve this class.
    ''' </summary>
    Public Function RetrieveFromCode() As Boolean

        ' Looks up by ShortCode instead of CountryId and returns True when a row is found; TOP 1
        ' with no ORDER BY means that if several rows share a code, the server picks which one
        ' comes back.
        RetrieveFromCode = False

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "SELECT TOP 1 *" & vbNewLine &
                     " FROM DSDBA.countries" & vbNewLine
            strSQL = strSQL & _
                     " WHERE short_code = @short_code" & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            ' A Nothing ShortCode is sent as an empty string, so the parameter always has a value
            ' and only a row stored with an empty code could match.
            dbCommand.Parameters.AddWithValue("@short_code", If(mstrShortCode, ""))
            Dim dbDataAdapter As New SqlClient.SqlDataAdapter : Dim dsLookup As New DataSet("dsLookup") : Dim drLookup As DataRow
            dbDataAdapter.SelectCommand = dbCommand
            dbDataAdapter.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                ' On success CountryId is replaced by the found row's key, so a following Save or
                ' Delete works on that row.
                mintCountryId = drLookup.Item("country_id")
                mstrShortCode = drLookup.Item("short_code")
                mstrCountry = drLookup.Item("country")
                mstrCountryType = drLookup.Item("country_type")
                If Not (drLookup.IsNull("intrastat")) Then
                    mstrIntrastat = drLookup.Item("intrastat")
                Else
                    mstrIntrastat = Nothing
                End If
                RetrieveFromCode = True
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
    ''' Retrieve this class.
    ''' </summary>
    Public Function RetrieveFromCodeAndName() As Boolean

        ' Same as RetrieveFromCode, but a row must match both short_code and country; either
        ' property left Nothing is sent as an empty string.
        RetrieveFromCodeAndName = False

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "SELECT TOP 1 *" & vbNewLine &
                     " FROM DSDBA.countries" & vbNewLine
            strSQL = strSQL & _
                     " WHERE short_code = @short_code" & vbNewLine
            strSQL = strSQL & _
                     " AND country = @country" & vbNewLine

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            dbCommand.Parameters.AddWithValue("@short_code", If(mstrShortCode, ""))
            dbCommand.Parameters.AddWithValue("@country", If(mstrCountry, ""))
            Dim dbDataAdapter As New SqlClient.SqlDataAdapter : Dim dsLookup As New DataSet("dsLookup") : Dim drLookup As DataRow
            dbDataAdapter.SelectCommand = dbCommand
            dbDataAdapter.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                mintCountryId = drLookup.Item("country_id")
                mstrShortCode = drLookup.Item("short_code")
                mstrCountry = drLookup.Item("country")
                mstrCountryType = drLookup.Item("country_type")
                If Not (drLookup.IsNull("intrastat")) Then
                    mstrIntrastat = drLookup.Item("intrastat")
                Else
                    mstrIntrastat = Nothing
                End If
                RetrieveFromCodeAndName = True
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

End Class
