''' <summary>
''' Maps one row of PCSDBA.M_EXPORT_LOG onto private fields exposed as properties. Retrieve reads
''' the row by EXPORT_ID, and Save inserts or updates it. Callers must set DatabaseLogon first,
''' because both methods open a new SqlConnection from its ConnectString. Save fills a DataSet with
''' the same SELECT that Retrieve uses, lets a SqlCommandBuilder derive the write, and after an
''' insert stores the new identity in ExportId, so that field links successive calls. Neither method
''' throws: each catches exceptions, puts the text in ErrorMessage and signals failure through its
''' return value (0 or False).
''' </summary>
Public Class clsExportLog

    'local variable(s) to hold property value(s)
    Private mdl As clsDatabaseLogon 'local copy
    ''' <summary>
    ''' Holds the text of the last validation failure or caught exception. Save and Retrieve only
    ''' ever set it and never clear it, so after a success it can still show an earlier failure;
    ''' check the return value first.
    ''' </summary>
    Private mstrErrorMessage As String 'local copy
    ''' <summary>
    ''' Key used in the WHERE clause of both Save and Retrieve. At its default of 0, Save inserts a
    ''' new row unless a row with EXPORT_ID 0 exists, and after an insert Save replaces it with the
    ''' generated identity.
    ''' </summary>
    Private mlngExportId As Long 'local copy
    Private mstrCompany As String 'local copy
    Private mstrExportType As String 'local copy
    ''' <summary>
    ''' Required by Save: a value that was never set stays at Date's default (Nothing), and Save
    ''' rejects it.
    ''' </summary>
    Private mdtExportDatetime As Date 'local copy
    Private mstrUserId As String 'local copy
    Private mblnExportSuccess As Boolean 'local copy
    Private mstrExportMessage As String 'local copy
    Private mstrExportedData As String 'local copy
    Private mintErrorCode As Integer 'local copy
    Private mstrFileName As String 'local copy
    Private mblnCleared As Boolean 'local copy
    Private mblnAdvised As Boolean 'local copy

    ''' <summary>
    ''' Returns the row's EXPORT_ID on success, and 0 when validation fails or an exception is
    ''' caught. Whether it inserts or updates depends only on whether the SELECT for the current
    ''' ExportId finds a row.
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

        ' 0 is the failure result, and every early Exit Function below leaves it unchanged.
        Save = 0

        Try
            sCon = New SqlClient.SqlConnection(mdl.ConnectString)
            ' The Using disposes the connection on every exit path, including the validation Exit
            ' Function statements inside it.
            Using sCon
            sCon.Open()

            sSQL = "SELECT *" & vbNewLine
            sSQL = sSQL & " FROM PCSDBA.M_EXPORT_LOG" & vbNewLine
            ' The Long key is concatenated as digits; for example, ExportId 57 gives "WHERE
            ' EXPORT_ID = 57".
            sSQL = sSQL & " WHERE EXPORT_ID = " & mlngExportId & vbNewLine

            'Create a select/lookup command.
            cmdQuery = New SqlClient.SqlCommand(sSQL, sCon)

            'Create a DataAdapter to retrieve data into the DataSet.
            da = New SqlClient.SqlDataAdapter

            'Create and fill the dataset.
            ds = New DataSet("dsInsert")
            da.SelectCommand = cmdQuery
            ' Fill also gives the table its column schema, which NewRow needs when no row matched.
            da.Fill(ds, "Insert")

            'Create a CommandBuilder to generate commands automatically.
            cb = New SqlClient.SqlCommandBuilder(da)

                'The table will be empty so we have to add a new row.
                If ds.Tables(0).Rows.Count = 0 Then
                    row = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(row)
                    blnNewRow = True
                Else
                    row = ds.Tables(0).Rows(0)
                End If

                ' Required strings are checked after the row is already in the DataSet, but each
                ' Exit Function leaves before da.Update, so a failed check writes nothing. In VB
                ' an unset (Nothing) string compares equal to "", so it fails just like an empty
                ' one.
                If mstrCompany <> "" Then
                    row.Item("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If
                If mstrExportType <> "" Then
                    row.Item("EXPORT_TYPE") = mstrExportType
                Else
                    mstrErrorMessage = "The property for string field ExportType cannot be null."
                    Exit Function
                End If
                ' Nothing for a Date is its default value (01/01/0001), so this check only rejects
                ' a date that was never set.
                If mdtExportDatetime <> Nothing Then
                    row.Item("EXPORT_DATETIME") = mdtExportDatetime
                Else
                    mstrErrorMessage = "The property for date field ExportDatetime cannot be null."
                    Exit Function
                End If
                If mstrUserId <> "" Then
                    row.Item("USER_ID") = mstrUserId
                Else
                    mstrErrorMessage = "The property for string field UserId cannot be null."
                    Exit Function
                End If

                ' Boolean and Integer fields are not checked; if never set they are written as
                ' False and 0.
                row.Item("EXPORT_SUCCESS") = mblnExportSuccess

                If mstrExportMessage <> "" Then
                    row.Item("EXPORT_MESSAGE") = mstrExportMessage
                Else
                    mstrErrorMessage = "The property for string field ExportMessage cannot be null."
                    Exit Function
                End If
                If mstrExportedData <> "" Then
                    row.Item("EXPORTED_DATA") = mstrExportedData
                Else
                    mstrErrorMessage = "The property for string field ExportedData cannot be null."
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

                ' Update returns the number of rows written, and any count other than 1 skips the
                ' identity lookup, leaving ExportId as it was.
                If iRows = 1 Then
                    ' The id is fetched whenever a row was inserted, and kept, so a second Save
                    ' updates that row instead of adding another.
                    If blnNewRow Then
                        cmd = New SqlClient.SqlCommand
                        cmd.Connection = sCon
                        ' @@IDENTITY is read on the same connection because it is scoped to the
                        ' session. It returns the last identity created there, in any table.
                        cmd.CommandText = "SELECT @@IDENTITY"
                        ' Convert.ToInt32 throws for an identity above Int32.MaxValue. The Catch
                        ' then records the message, and Save stays 0 even though the row was
                        ' already inserted.
                        ExportId = Convert.ToInt32(cmd.ExecuteScalar())
                    End If
                End If
            End Using

            ' This runs whether or not a row was written, so for an existing row it returns the
            ' unchanged ExportId. CInt throws if the Long is outside the Integer range.
            Save = CInt(ExportId)

            da = Nothing
            ds = Nothing

            sCon.Close()

        Catch ex As Exception
            ' Covers connection, SQL and conversion failures, including a DatabaseLogon that was
            ' never set; the result stays 0.
            mstrErrorMessage = ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Loads the fields from the row whose EXPORT_ID equals ExportId and returns True only when
    ''' exactly one row matches. With no match, every field keeps its previous value.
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
            ' If DatabaseLogon was not set, this throws before sCon is assigned, which is why the
            ' Finally checks for Nothing.
            sCon = New SqlClient.SqlConnection(mdl.ConnectString)
            sCon.Open()

            sSQL = "SELECT *" & vbNewLine
            sSQL = sSQL & " FROM PCSDBA.M_EXPORT_LOG" & vbNewLine
            sSQL = sSQL & " WHERE EXPORT_ID = " & mlngExportId & vbNewLine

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
                mlngExportId = CLng(row.Item("EXPORT_ID"))
                ' CStr, CDate, CBool and CInt throw on a NULL column. Fields assigned before that
                ' column keep their new values, the rest keep their old ones, and Retrieve returns
                ' False.
                mstrCompany = CStr(row.Item("COMPANY"))
                mstrExportType = CStr(row.Item("EXPORT_TYPE"))
                mdtExportDatetime = CDate(row.Item("EXPORT_DATETIME"))
                mstrUserId = CStr(row.Item("USER_ID"))
                mblnExportSuccess = CBool(row.Item("EXPORT_SUCCESS"))
                mstrExportMessage = CStr(row.Item("EXPORT_MESSAGE"))
                mstrExportedData = CStr(row.Item("EXPORTED_DATA"))
                mintErrorCode = CInt(row.Item("ERROR_CODE"))
                mstrFileName = CStr(row.Item("FILE_NAME"))
                mblnCleared = CBool(row.Item("CLEARED"))
                mblnAdvised = CBool(row.Item("ADVISED"))

                Retrieve = True
            End If

            da = Nothing
            ds = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            ' Closes the connection on every path: success, no match or exception.
            If sCon IsNot Nothing Then sCon.Close()
        End Try

    End Function

    ''' <summary>
    ''' Must be set before Save or Retrieve, since both read its ConnectString.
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
    ''' Save writes the fetched identity through this property, so after an insert it holds the new
    ''' row's key.
    ''' </summary>
    Public Property ExportId() As Long
        Get
            ExportId = mlngExportId
        End Get
        Set(ByVal Value As Long)
            mlngExportId = Value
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

    Public Property ExportType() As String
        Get
            ExportType = mstrExportType
        End Get
        Set(ByVal Value As String)
            mstrExportType = Value
        End Set
    End Property

    Public Property ExportDatetime() As Date
        Get
            ExportDatetime = mdtExportDatetime
        End Get
        Set(ByVal Value As Date)
            mdtExportDatetime = Value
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

    Public Property ExportSuccess() As Boolean
        Get
            ExportSuccess = mblnExportSuccess
        End Get
        Set(ByVal Value As Boolean)
            mblnExportSuccess = Value
        End Set
    End Property

    Public Property ExportMessage() As String
        Get
            ExportMessage = mstrExportMessage
        End Get
        Set(ByVal Value As String)
            mstrExportMessage = Value
        End Set
    End Property

    Public Property ExportedData() As String
        Get
            ExportedData = mstrExportedData
        End Get
        Set(ByVal Value As String)
            mstrExportedData = Value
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
