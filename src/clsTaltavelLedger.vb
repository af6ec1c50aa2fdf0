Public Class clsTaltavelLedger

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean

    Private mstrErrorMessage As String
    Private mstrTitle As String
    Private mstrLedger As String
    Private mstrLedgerType As String
    Private mstrInputAllowed As String
    Private mstrNominal As String
    Private mstrCompany As String

    ''' <summary>
    ''' Returns the ledger key when exactly one row was written, otherwise an empty string. With an
    ''' empty Ledger, the SELECT still runs with "" as the key before the required-field check stops
    ''' the save.
    ''' </summary>
    Public Function Save() As String
        'assume total failure
        Dim strSavedLedger As String = ""
        Dim strSQL As String

        Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "SELECT *" & vbNewLine &
            " FROM DSDBA.LEDGERS" & vbNewLine &
            " WHERE ledger = @ledger" & vbNewLine

            Dim intRecordsAffected As Integer
            Dim cmdToExecute As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conn)
            ' If() turns a Nothing key into "", so AddWithValue always receives a string.
            cmdToExecute.Parameters.AddWithValue("@ledger", If(mstrLedger, ""))

            Dim adpInsert As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
            Dim dstInsert As DataSet = New DataSet("dsInsert")
            Dim rowInsert As DataRow

            adpInsert.SelectCommand = cmdToExecute

            adpInsert.Fill(dstInsert, "Insert")

            ' When Update runs, the builder generates the INSERT or UPDATE from the SELECT above.
            ' It is not referenced again, but it has to exist before Update is called.
            Dim cmdInsert As SqlClient.SqlCommandBuilder = New SqlClient.SqlCommandBuilder(adpInsert)

            Using conn

                ' No row for the key means an insert; otherwise the loaded row is edited in place
                ' and Update sends an UPDATE.
                If dstInsert.Tables(0).Rows.Count = 0 Then
                    rowInsert = dstInsert.Tables(0).NewRow()
                    dstInsert.Tables(0).Rows.Add(rowInsert)

                Else

                    rowInsert = dstInsert.Tables(0).Rows(0)

                End If

                ' Optional column: an unset or empty Title is stored as NULL instead of an empty
                ' string. The ledger_type, input_allowed, nominal and company columns follow the
                ' same rule.
                If mstrTitle <> "" Then
                    rowInsert.Item("title") = mstrTitle
                Else
                    rowInsert.Item("title") = DBNull.Value
                End If

                ' An empty Ledger returns "" from inside the Using block, so the connection is
                ' released and nothing is written.
                If mstrLedger <> "" Then
                    rowInsert.Item("ledger") = mstrLedger
                Else
                    mstrErrorMessage = "The property for string field Ledger cannot be null."
                    Return strSavedLedger
                End If

                If mstrLedgerType <> "" Then
                    rowInsert.Item("ledger_type") = mstrLedgerType
                Else
                    rowInsert.Item("ledger_type") = DBNull.Value
                End If

                If mstrInputAllowed <> "" Then
                    rowInsert.Item("input_allowed") = mstrInputAllowed
                Else
                    rowInsert.Item("input_allowed") = DBNull.Value
                End If

                If mstrNominal <> "" Then
                    rowInsert.Item("nominal") = mstrNominal
                Else
                    rowInsert.Item("nominal") = DBNull.Value
                End If

                If mstrCompany <> "" Then
                    rowInsert.Item("company") = mstrCompany
                Else
                    rowInsert.Item("company") = DBNull.Value
                End If

                ' Sends the added or modified row and returns the number of rows the database
                ' reported as changed.
                intRecordsAffected = adpInsert.Update(dstInsert, "Insert")

                If intRecordsAffected = 1 Then
                    strSavedLedger = mstrLedger
                End If

            End Using

            adpInsert = Nothing
            dstInsert = Nothing

        Catch ex As Exception

            mstrErrorMessage = ex.Message

            If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)

        End Try

        conn.Close()

        Return strSavedLedger

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches Ledger. NULL columns are skipped, so their
    ''' fields keep their earlier values; for example, a Title set before the call survives a row
    ''' whose title is NULL.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String

        Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "SELECT *" & vbNewLine &
            " FROM DSDBA.LEDGERS" & vbNewLine &
            " WHERE ledger = @ledger" & vbNewLine

            Dim cmdToExecute As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conn)
            cmdToExecute.Parameters.AddWithValue("@ledger", If(mstrLedger, ""))

            Dim adpLookup As SqlClient.SqlDataAdapter = New SqlClient.SqlDataAdapter
            Dim dstLookup As DataSet = New DataSet("dsLookup")
            Dim rowLookup As DataRow

            adpLookup.SelectCommand = cmdToExecute

            adpLookup.Fill(dstLookup, "Lookup")

            If dstLookup.Tables(0).Rows.Count = 1 Then

                rowLookup = dstLookup.Tables(0).Rows(0)

                If Not rowLookup.IsNull("title") Then mstrTitle = CStr(rowLookup.Item("title"))
                ' The ledger column is read without a NULL check because it holds the key that the
                ' row just matched.
                mstrLedger = CStr(rowLookup.Item("ledger"))
                If Not rowLookup.IsNull("ledger_type") Then mstrLedgerType = CStr(rowLookup.Item("ledger_type"))
                If Not rowLookup.IsNull("input_allowed") Then mstrInputAllowed = CStr(rowLookup.Item("input_allowed"))
                If Not rowLookup.IsNull("nominal") Then mstrNominal = CStr(rowLookup.Item("nominal"))
                If Not rowLookup.IsNull("company") Then mstrCompany = CStr(rowLookup.Item("company"))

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
    ''' Returns the number of rows deleted: 0 when the key matches nothing or when the command
    ''' fails.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intRecordsAffected As Integer = 0
        Dim strSQL As String

        Dim conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "DELETE" & vbNewLine &
            " FROM DSDBA.LEDGERS" & vbNewLine &
            " WHERE ledger = @ledger" & vbNewLine

            Dim cmdToExecute As SqlClient.SqlCommand = New SqlClient.SqlCommand(strSQL, conn)
            ' A Nothing key is sent as "", the same way as in Save and Retrieve.
            cmdToExecute.Parameters.AddWithValue("@ledger", If(mstrLedger, ""))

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

    Public Property Title() As String
        Get
            Return mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property

    Public Property Ledger() As String
        Get
            Return mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property

    Public Property LedgerType() As String
        Get
            Return mstrLedgerType
        End Get
        Set(ByVal Value As String)
            mstrLedgerType = Value
        End Set
    End Property

    Public Property InputAllowed() As String
        Get
            Return mstrInputAllowed
        End Get
        Set(ByVal Value As String)
            mstrInputAllowed = Value
        End Set
    End Property

    Public Property Nominal() As String
        Get
            Return mstrNominal
        End Get
        Set(ByVal Value As String)
            mstrNominal = Value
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
End Class
