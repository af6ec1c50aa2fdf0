''' <summary>
''' Loads, saves and deletes one row of dsdba.UNITS_OF_MEASURE, keyed by uom_code. Check each
''' method's return value before reading ErrorMessage, because ErrorMessage is only ever set here
''' and can still hold text from an earlier call.
''' </summary>
Public Class clsUnitOfMeasure

    Private mstrConnection As String
    Private mintMaintainerID As Integer        ' Currently logged in person
    Private mblnTesting As Boolean             ' True for testing mode: see property.

    Private mstrErrorMessage As String

    Private mstrUomCode As String
    Private mstrDescription As String
    Private mstrStatus As String
    Private mdblConvFactor As Double
    Private mstrGroupCode As String
    Private mstrSymbol As String
    Private mstrCode As String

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
        ' Open sits outside the Try, so a failure to connect is thrown to the caller instead of
        ' being put in ErrorMessage.
        SqlConnection.Open()
        Try
            'Firstly check to see if we are updating an existing record
            'this is done by constructing a select on the record, and seeing if the record returns
            strSQL = "SELECT *" & vbNewLine
            strSQL &= " FROM dsdba.UNITS_OF_MEASURE" & vbNewLine
            strSQL &= " WHERE uom_code = @uom_code" & vbNewLine

            Dim sqlSelectCommand As New SqlClient.SqlCommand(strSQL, SqlConnection)
            ' Nothing is sent as an empty string, so the parameter always has a value. Such a key
            ' matches no row, and the UomCode check below then stops the save.
            sqlSelectCommand.Parameters.AddWithValue("@uom_code", If(mstrUomCode, ""))
            Dim sqlDataAdapter As New SqlClient.SqlDataAdapter()
            Dim dsInsert As New DataSet("dsInsert")

            ' The command builder below builds its INSERT and UPDATE from this select command, so
            ' the query must keep returning uom_code for updates to find their row.
            sqlDataAdapter.SelectCommand = sqlSelectCommand
            ' Fill creates the table's columns even when no row comes back, so Tables(0) and
            ' NewRow below always have the full column set.
            sqlDataAdapter.Fill(dsInsert, "Insert")

            Dim drInsert As DataRow

            'Always use a command builder with a data adapter.
            'If you register the command builder here, you can simply
            'modify the dataset and call update. The command builder will 
            'automagically write the insert, modify and add statements.
            Dim cmb As New SqlClient.SqlCommandBuilder(sqlDataAdapter)

            Dim intInsProcessed As Integer

            ' Leaving this block by any path disposes the connection, including the Exit Function
            ' checks below that skip the Close at the end.
            Using cnInsert As SqlClient.SqlConnection = SqlConnection
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    'No record - add a new one.
                    drInsert = dsInsert.Tables(0).NewRow()
                    ' The new row exists only in the DataSet until Update runs, so an Exit
                    ' Function below writes nothing.
                    dsInsert.Tables(0).Rows.Add(drInsert)
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' In Visual Basic, Nothing = "" is True, so an unset UomCode is refused just like
                ' an empty one. The same holds for every check below.
                If Not (mstrUomCode = "") Then
                    drInsert("uom_code") = mstrUomCode
                Else
                    mstrErrorMessage = "The property for string field UomCode cannot be null."
                    Exit Function
                End If

                If Not (mstrDescription = "") Then
                    drInsert("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Exit Function
                End If

                If Not (mstrStatus = "") Then
                    drInsert("status") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Exit Function
                End If

                ' This column is always written, so an unset ConvFactor is stored as 0.
                drInsert("conv_factor") = mdblConvFactor

                If Not (mstrGroupCode = "") Then
                    drInsert("group_code") = mstrGroupCode
                Else
                    ' An empty or unset optional text field is stored as NULL rather than as an
                    ' empty string.
                    drInsert("group_code") = DBNull.Value
                End If

                If Not (mstrSymbol = "") Then
                    drInsert("symbol") = mstrSymbol
                Else
                    drInsert("symbol") = DBNull.Value
                End If

                If Not (mstrCode = "") Then
                    drInsert("code") = mstrCode
                Else
                    drInsert("code") = DBNull.Value
                End If

                'the update method returns an integer showing number of records updated
                'hopefully it will be 1.
                intInsProcessed = sqlDataAdapter.Update(dsInsert, "Insert")
                ' The key is returned only when exactly one row was inserted or updated. Any other
                ' count returns "" and leaves no message.
                If (intInsProcessed = 1) Then
                    Save = mstrUomCode
                End If
            End Using
            sqlDataAdapter = Nothing
            dsInsert = Nothing

        Catch e As Exception
            mstrErrorMessage = e.Message
            ' The console is written only in Testing mode. Otherwise the message is only kept in
            ' ErrorMessage.
            If mblnTesting Then
                'can only write the console if we have created one (in testing mode)
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try
        SqlConnection.Close()

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches UomCode. Otherwise it returns False and
    ''' leaves the fields as they were.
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
            strSQL &= " FROM dsdba.UNITS_OF_MEASURE" & vbNewLine
            strSQL &= " WHERE uom_code = @uom_code" & vbNewLine

            Dim sqlSelectCommand As New SqlClient.SqlCommand(strSQL, SqlConnection)
            sqlSelectCommand.Parameters.AddWithValue("@uom_code", If(mstrUomCode, ""))
            Dim sqlDataAdapter As New SqlClient.SqlDataAdapter()
            Dim dsLookup As New DataSet("dsLookup")

            sqlDataAdapter.SelectCommand = sqlSelectCommand
            sqlDataAdapter.Fill(dsLookup, "Lookup")

            If (dsLookup.Tables(0).Rows.Count = 1) Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

                mstrUomCode = drLookup("uom_code") 'primary
                ' description, status and conv_factor are read without a NULL check. A NULL there
                ' fails the conversion, goes to ErrorMessage and returns False, after the earlier
                ' fields have already been overwritten.
                mstrDescription = drLookup("description")
                mstrStatus = drLookup("status")
                mdblConvFactor = drLookup("conv_factor")
                ' A NULL in an optional column leaves the field holding its previous value rather
                ' than clearing it.
                If Not drLookup.IsNull("group_code") Then mstrGroupCode = drLookup("group_code")
                If Not drLookup.IsNull("symbol") Then mstrSymbol = drLookup("symbol")
                If Not drLookup.IsNull("code") Then mstrCode = drLookup("code")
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
    ''' Returns the number of rows deleted. It is 0 both when nothing matches and when an error
    ''' occurs.
    ''' </summary>
    Public Function Delete() As Integer
        'Deletes the current record by primary key
        Delete = 0

        Dim strSQL As String

        Dim SqlConnection As New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Open is outside the Try here as well, so connection failures reach the caller.
        SqlConnection.Open()
        Try
            strSQL = "DELETE" & vbNewLine
            strSQL &= " FROM dsdba.UNITS_OF_MEASURE" & vbNewLine
            strSQL &= " WHERE uom_code = @uom_code" & vbNewLine

            Dim sqlSelectCommand As New SqlClient.SqlCommand(strSQL, SqlConnection)
            sqlSelectCommand.Parameters.AddWithValue("@uom_code", If(mstrUomCode, ""))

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

    Public Property UomCode() As String
        Get
            UomCode = mstrUomCode
        End Get
        Set(ByVal Value As String)
            mstrUomCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property

    Public Property ConvFactor() As Double
        Get
            ConvFactor = mdblConvFactor
        End Get
        Set(ByVal Value As Double)
            mdblConvFactor = Value
        End Set
    End Property

    Public Property GroupCode() As String
        Get
            GroupCode = mstrGroupCode
        End Get
        Set(ByVal Value As String)
            mstrGroupCode = Value
        End Set
    End Property

    Public Property Symbol() As String
        Get
            Symbol = mstrSymbol
        End Get
        Set(ByVal Value As String)
            mstrSymbol = Value
        End Set
    End Property

    Public Property Code() As String
        Get
            Code = mstrCode
        End Get
        Set(ByVal Value As String)
            mstrCode = Value
        End Set
    End Property

#End Region
End Class
