''' <summary>
''' Maps one row of PCSDBA.M_IMPORT_LOG onto private fields exposed as properties. Retrieve loads
''' the row by IMPORT_ID, and Save validates the fields and inserts or updates that row. Both
''' methods build a connection from the DatabaseLogon object, which must be set before either is
''' called. After an insert, Save puts the new identity into ImportId, so a later Save or Retrieve
''' targets that row. Errors are caught rather than thrown; their text goes to ErrorMessage, and the
''' return value (0 or False) reports the failure.
''' </summary>
Public Class clsImportLog

    'local variable(s) to hold property value(s)
    Private mdl As clsDatabaseLogon 'local copy
    ''' <summary>
    ''' Last validation or exception message. It is only overwritten, never reset, so it can outlive
    ''' the failure it describes.
    ''' </summary>
    Private mstrErrorMessage As String 'local copy
    ''' <summary>
    ''' Key for both the SELECT and the write. When it is 0 and no row has IMPORT_ID 0, Save inserts
    ''' and then replaces it with the new identity.
    ''' </summary>
    Private mlngImportId As Long 'local copy
    Private mstrCompany As String 'local copy
    Private mstrImportType As String 'local copy
    ''' <summary>
    ''' Save refuses the default Date value, so this must be set before saving.
    ''' </summary>
    Private mdtImportDatetime As Date 'local copy
    Private mstrUserId As String 'local copy
    Private mblnImportSuccess As Boolean 'local copy
    Private mstrImportMessage As String 'local copy
    Private mstrImportedData As String 'local copy
    Private mintErrorCode As Integer 'local copy
    Private mstrFileName As String 'local copy
    Private mblnCleared As Boolean 'local copy
    Private mblnAdvised As Boolean 'local copy

    ''' <summary>
    ''' Returns the IMPORT_ID of the saved row, or 0 if a required field is empty or an exception
    ''' occurs. A matching row is updated; otherwise a new one is added.
    ''' </summary>
    Public Function Save() As Integer


        Dim cmdQuery As SqlClient.SqlCommand
        Dim cmd As SqlClient.SqlCommand
        Dim sCon As SqlClient.SqlConnection
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim sSQL As String
        Dim row As DataRow
        Dim iRows As Integer
        Dim cb As SqlClient.SqlCommandBuilder
        Dim blnNewRow As Boolean = False

        ' Stays 0 on every validation exit below.
        Save = 0

        Try
            sCon = New SqlClient.SqlConnection(mdl.ConnectString)
            ' The connection is opened before the Using block begins, so failures in Fill or in
            ' building the adapter reach the Catch, which closes it.
            sCon.Open()

            sSQL = "SELECT *" & vbNewLine
            sSQL = sSQL & " FROM PCSDBA.M_IMPORT_LOG" & vbNewLine
            ' For example, ImportId 12 produces "WHERE IMPORT_ID = 12".
            sSQL = sSQL & " WHERE IMPORT_ID = " & mlngImportId & vbNewLine

            'Create a select/lookup command.
            cmdQuery = New SqlClient.SqlCommand(sSQL, sCon)

            'Create a DataAdapter to retrieve data into the DataSet.
            da = New SqlClient.SqlDataAdapter

            'Create and fill the dataset.
            ds = New DataSet("dsInsert")
            da.SelectCommand = cmdQuery
            ' Fill loads the schema as well as any matching row, which lets NewRow create a row
            ' with the right columns.
            da.Fill(ds, "Insert")

            'Create a CommandBuilder to generate commands automatically.
            cb = New SqlClient.SqlCommandBuilder(da)

            ' From here the Using disposes the connection on each exit, including the validation
            ' Exit Function statements.
            Using sCon
                'The table will be empty so we have to add a new row.
                If ds.Tables(0).Rows.Count = 0 Then
                    row = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(row)
                    blnNewRow = True
                Else
                    row = ds.Tables(0).Rows(0)
                End If

                ' The checks run after the new row has been added to the DataSet but before
                ' da.Update, so a failure sends nothing to the database. An unset string is
                ' Nothing, which VB treats as equal to "".
                If mstrCompany <> "" Then
                    row.Item("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If
                If mstrImportType <> "" Then
                    row.Item("IMPORT_TYPE") = mstrImportType
                Else
                    mstrErrorMessage = "The property for string field ImportType cannot be null."
                    Exit Function
                End If
                ' Compares against Date's default value (01/01/0001), so only an unset date fails.
                If mdtImportDatetime <> Nothing Then
                    row.Item("IMPORT_DATETIME") = mdtImportDatetime
                Else
                    mstrErrorMessage = "The property for date field ImportDatetime cannot be null."
                    Exit Function
                End If
                If mstrUserId <> "" Then
                    row.Item("USER_ID") = mstrUserId
                Else
                    mstrErrorMessage = "The property for string field UserId cannot be null."
                    Exit Function
                End If

                ' Flags and the error code are written as they stand; unset, they become False and
                ' 0.
                row.Item("IMPORT_SUCCESS") = mblnImportSuccess

                If mstrImportMessage <> "" Then
                    row.Item("IMPORT_MESSAGE") = mstrImportMessage
                Else
                    mstrErrorMessage = "The property for string field ImportMessage cannot be null."
                    Exit Function
                End If
                If mstrImportedData <> "" Then
                    row.Item("IMPORTED_DATA") = mstrImportedData
                Else
                    mstrErrorMessage = "The property for string field ImportedData cannot be null."
                    Exit Function
                End If

                row.Item("ERROR_CODE") = mintErrorCode
                If mstrFileName <> "" Then
                    row.Item("FILE_NAME") = mstrFileName
                Else
                    mstrErrorMessage = "The property for string field FileName cannot be null."
                    Exit Function
                End If

                row.Item("CLEARED") = mblnCleared
                row.Item("ADVISED") = mblnAdvised

                'Insert the row into the database.
                iRows = da.Update(ds, "Insert")

                ' Update reports how many rows it wrote. Only a count of exactly 1 leads to the
                ' identity lookup, and only for a newly added row.
                If iRows = 1 Then
                    ' The id is fetched whenever a row was inserted, and kept, so a second Save
                    ' updates that row instead of adding another.
                    If blnNewRow Then
                        cmd = New SqlClient.SqlCommand
                        cmd.Connection = sCon
                        ' Must run on the same connection, since @@IDENTITY holds the last
                        ' identity generated in that session, from any table.
                        cmd.CommandText = "SELECT @@IDENTITY"
                        ' An identity above the Int32 range makes this conversion throw after the
                        ' insert has happened; the Catch records it and Save returns 0.
                        ImportId = Convert.ToInt32(cmd.ExecuteScalar())
                    End If
                End If
            End Using

            ' Returns ImportId even when no row was written; an update leaves it unchanged. CInt
            ' throws for a Long beyond Integer range.
            Save = CInt(ImportId)

            da = Nothing
            ds = Nothing

            ' Closing here runs after the Using has already disposed the connection.
            sCon.Close()

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            ' The connection may be Nothing if DatabaseLogon was unset or construction failed,
            ' hence the check.
            If sCon IsNot Nothing Then sCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row has the current ImportId; zero matches leave all
    ''' fields untouched and return False.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim cmdQuery As SqlClient.SqlCommand
        Dim sCon As SqlClient.SqlConnection
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim sSQL As String
        Dim row As DataRow

        Retrieve = False

        Try
            ' Throws before sCon is assigned when DatabaseLogon is Nothing, leaving it Nothing in
            ' the Catch.
            sCon = New SqlClient.SqlConnection(mdl.ConnectString)
            sCon.Open()

            sSQL = "SELECT *" & vbNewLine
            sSQL = sSQL & " FROM PCSDBA.M_IMPORT_LOG" & vbNewLine
            sSQL = sSQL & " WHERE IMPORT_ID = " & mlngImportId & vbNewLine

            'Create a select/lookup command.
            cmdQuery = New SqlClient.SqlCommand(sSQL, sCon)

            'Create a DataAdapter to retrieve data into the DataSet.
            da = New SqlClient.SqlDataAdapter

            'Create and fill the dataset.
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmdQuery
            da.Fill(ds, "Lookup")

            'If only one row is returned then read the data from the row.
            If ds.Tables(0).Rows.Count = 1 Then
                row = ds.Tables(0).Rows(0)
                ' Each conversion throws on a NULL column, so a NULL partway through leaves
                ' earlier fields updated and later ones unchanged, with Retrieve returning False.
                mlngImportId = CLng(row.Item("IMPORT_ID"))
                mstrCompany = CStr(row.Item("COMPANY"))
                mstrImportType = CStr(row.Item("IMPORT_TYPE"))
                mdtImportDatetime = CDate(row.Item("IMPORT_DATETIME"))
                mstrUserId = CStr(row.Item("USER_ID"))
                mblnImportSuccess = CBool(row.Item("IMPORT_SUCCESS"))
                mstrImportMessage = CStr(row.Item("IMPORT_MESSAGE"))
                mstrImportedData = CStr(row.Item("IMPORTED_DATA"))
                mintErrorCode = CInt(row.Item("ERROR_CODE"))
                mstrFileName = CStr(row.Item("FILE_NAME"))
                mblnCleared = CBool(row.Item("CLEARED"))
                mblnAdvised = CBool(row.Item("ADVISED"))

                Retrieve = True
            End If

            da = Nothing
            ds = Nothing

            ' This close runs only on the success path; the Catch closes the connection on
            ' failure.
            sCon.Close()

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            ' Guards against a connection that was never created.
            If sCon IsNot Nothing Then sCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Supplies ConnectString to Save and Retrieve and must be set before calling them.
    ''' </summary>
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

    ''' <summary>
    ''' Save assigns the fetched identity here after an insert, so this then holds the new row's
    ''' key.
    ''' </summary>
    Public Property ImportId() As Long
        Get
            ImportId = mlngImportId
        End Get
        Set(ByVal Value As Long)
            mlngImportId = Value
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

    Public Property ImportType() As String
        Get
            ImportType = mstrImportType
        End Get
        Set(ByVal Value As String)
            mstrImportType = Value
        End Set
    End Property

    Public Property ImportDatetime() As Date
        Get
            ImportDatetime = mdtImportDatetime
        End Get
        Set(ByVal Value As Date)
            mdtImportDatetime = Value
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

    Public Property ImportSuccess() As Boolean
        Get
            ImportSuccess = mblnImportSuccess
        End Get
        Set(ByVal Value As Boolean)
            mblnImportSuccess = Value
        End Set
    End Property

    Public Property ImportMessage() As String
        Get
            ImportMessage = mstrImportMessage
        End Get
        Set(ByVal Value As String)
            mstrImportMessage = Value
        End Set
    End Property

    Public Property ImportedData() As String
        Get
            ImportedData = mstrImportedData
        End Get
        Set(ByVal Value As String)
            mstrImportedData = Value
        End Set
    End Property

    Public Property ErrorCode() As Integer
        Get
            ErrorCode = mintErrorCode
        End Get
        Set(ByVal Value As Integer)
            mintErrorCode = Value
        End Set
    End Property

    Public Property FileName() As String
        Get
            FileName = mstrFileName
        End Get
        Set(ByVal Value As String)
            mstrFileName = Value
        End Set
    End Property

    Public Property Cleared() As Boolean
        Get
            Cleared = mblnCleared
        End Get
        Set(ByVal Value As Boolean)
            mblnCleared = Value
        End Set
    End Property

    Public Property Advised() As Boolean
        Get
            Advised = mblnAdvised
        End Get
        Set(ByVal Value As Boolean)
            mblnAdvised = Value
        End Set
    End Property

End Class
