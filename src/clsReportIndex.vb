' Maps one row of PCSDBA.M_REPORT_INDEXES, keyed by REPORT_INDEX_ID, onto the properties of this
' class. Set ConnectString and ReportIndexId first. Retrieve then loads the other fields, Save
' inserts or updates the row from them, and Delete removes it. Each method opens and closes its
' own connection, so no connection is held between calls. Errors inside the Try blocks are not
' thrown; they go to ErrorMessage, and the return value falls back to its default of 0 or False.
Imports System.Data.SqlClient
Public Class clsReportIndex

    ''' <summary>
    ''' Looks the row up by ReportIndexId and updates it if found; otherwise it adds a new row and
    ''' inserts it. An id of 0 normally finds nothing and so inserts. Returns the id, or 0 when a
    ''' required field is empty or an error occurs.
    ''' </summary>
    Public Function Save() As Integer

        Dim cmdNew As SqlCommand
        Dim lngInsertCount As Integer
        Dim blnNewRow As Boolean
        Dim strSQL As String
        Dim cnLocal As New SqlConnection
        cnLocal.ConnectionString = mstrConnection
        ' The connection is opened before the Try, so a bad connection string or an unreachable
        ' server raises an exception to the caller instead of setting ErrorMessage.
        cnLocal.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.M_REPORT_INDEXES" & vbNewLine
            strSQL = strSQL & " WHERE REPORT_INDEX_ID = " & mintReportIndexId & vbNewLine

            Dim cmdLocal As New SqlCommand(strSQL, cnLocal)
            Dim daLocal As SqlDataAdapter = New SqlDataAdapter
            Dim dsLocal As DataSet = New DataSet("dsInsert")

            daLocal.SelectCommand = cmdLocal
            daLocal.Fill(dsLocal, "Insert")

            Dim dtrNew As DataRow
            Dim cbInsert As SqlCommandBuilder

            ' The command builder derives the INSERT and UPDATE statements from the SELECT above.
            ' Building the UPDATE needs the selected columns to include the table's primary key or
            ' a unique column.
            cbInsert = New SqlCommandBuilder(daLocal)

            ' Leaving the Using block, including through any Exit Function below, disposes the
            ' connection.
            Using cnLocal
                If dsLocal.Tables(0).Rows.Count = 0 Then
                    dtrNew = dsLocal.Tables(0).NewRow
                    dsLocal.Tables(0).Rows.Add(dtrNew)
                    blnNewRow = True
                Else
                    dtrNew = dsLocal.Tables(0).Rows(0)
                End If

                ' Type, title, ledger and status are required. On an empty value Save stops before
                ' Update, so nothing is written, ErrorMessage names the field, and the return
                ' value stays 0.
                If mstrReportIndexType <> "" Then
                    dtrNew.Item("REPORT_INDEX_TYPE") = mstrReportIndexType
                Else
                    mstrErrorMessage = "The property for string field ReportIndexType cannot be null."
                    Exit Function
                End If

                ' A level of 0 is stored as NULL. Retrieve skips NULL levels, so a fresh object
                ' that saves 0 reads back as 0.
                If mintReportIndexLevel <> 0 Then
                    dtrNew.Item("REPORT_INDEX_LEVEL") = mintReportIndexLevel
                Else
                    dtrNew.Item("REPORT_INDEX_LEVEL") = DBNull.Value
                End If

                If mstrReportIndexTitle <> "" Then
                    dtrNew.Item("REPORT_INDEX_TITLE") = mstrReportIndexTitle
                Else
                    mstrErrorMessage = "The property for string field ReportIndexTitle cannot be null."
                    Exit Function
                End If

                If mstrReportIndexLedger <> "" Then
                    dtrNew.Item("REPORT_INDEX_LEDGER") = mstrReportIndexLedger
                Else
                    mstrErrorMessage = "The property for string field ReportIndexLedger cannot be null."
                    Exit Function
                End If

                If mintReportIndexSecurity <> 0 Then
                    dtrNew.Item("REPORT_INDEX_SECURITY") = mintReportIndexSecurity
                Else
                    dtrNew.Item("REPORT_INDEX_SECURITY") = DBNull.Value
                End If

                If mstrReportIndexStatus <> "" Then
                    dtrNew.Item("REPORT_INDEX_STATUS") = mstrReportIndexStatus
                Else
                    mstrErrorMessage = "The property for string field ReportIndexStatus cannot be null."
                    Exit Function
                End If

                ' Update returns the number of rows written; only a result of exactly 1 goes on to
                ' read a new identity.
                lngInsertCount = daLocal.Update(dsLocal, "Insert")

                If lngInsertCount = 1 Then
                    If blnNewRow Then
                        cmdNew = New SqlCommand
                        cmdNew.Connection = cnLocal
                        ' @@IDENTITY returns the last identity value made in this session on any
                        ' table, so it must run on the same open connection, straight after the
                        ' insert. It runs only for inserts; an update keeps the id it was given.
                        cmdNew.CommandText = "SELECT @@IDENTITY"
                        mintReportIndexId = Convert.ToInt32(cmdNew.ExecuteScalar)
                    End If
                End If
            End Using

            Save = mintReportIndexId

            daLocal = Nothing
            dsLocal = Nothing

        Catch erException As Exception
            mstrErrorMessage = erException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnLocal.Close()
    End Function


    ''' <summary>
    ''' Returns True only when exactly one row matches ReportIndexId; otherwise it returns False and
    ''' the properties are unchanged. Type, title and status are read without a NULL check. A NULL
    ''' in one of them raises an error that lands in ErrorMessage, with the fields read before it
    ''' already set.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim strSQL As String
        Dim cnLocal As New SqlConnection
        cnLocal.ConnectionString = mstrConnection
        cnLocal.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.M_REPORT_INDEXES" & vbNewLine
            strSQL = strSQL & " WHERE REPORT_INDEX_ID = " & mintReportIndexId & vbNewLine

            Dim cmdLocal As New SqlCommand(strSQL, cnLocal)
            Dim daLocal As SqlDataAdapter = New SqlDataAdapter
            Dim dsLocal As DataSet = New DataSet("dsLookup")

            daLocal.SelectCommand = cmdLocal
            daLocal.Fill(dsLocal, "Lookup")

            If dsLocal.Tables(0).Rows.Count = 1 Then
                With dsLocal.Tables(0).Rows(0)
                    mintReportIndexId = .Item("REPORT_INDEX_ID")
                    mstrReportIndexType = .Item("REPORT_INDEX_TYPE")
                    ' When level, ledger or security is NULL, the property keeps whatever value it
                    ' held before this call.
                    If Not .IsNull("REPORT_INDEX_LEVEL") Then mintReportIndexLevel = .Item("REPORT_INDEX_LEVEL")
                    mstrReportIndexTitle = .Item("REPORT_INDEX_TITLE")
                    If Not .IsNull("REPORT_INDEX_LEDGER") Then mstrReportIndexLedger = .Item("REPORT_INDEX_LEDGER")
                    If Not .IsNull("REPORT_INDEX_SECURITY") Then mintReportIndexSecurity = .Item("REPORT_INDEX_SECURITY")
                    mstrReportIndexStatus = .Item("REPORT_INDEX_STATUS")
                    Retrieve = True
                End With
            End If

            daLocal = Nothing
            dsLocal = Nothing

        Catch erException As Exception
            mstrErrorMessage = erException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnLocal.Close()
    End Function


    ''' <summary>
    ''' Returns the number of rows deleted: 1 when the id existed, 0 when it did not or when an
    ''' error occurred.
    ''' </summary>
    Public Function Delete() As Integer

        Dim lngDeleteCount As Integer
        Dim strSQL As String
        Dim cnLocal As New SqlConnection
        cnLocal.ConnectionString = mstrConnection
        cnLocal.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.M_REPORT_INDEXES" & vbNewLine
            strSQL = strSQL & " WHERE REPORT_INDEX_ID = " & mintReportIndexId & vbNewLine

            Dim cmdLocal As New SqlCommand(strSQL, cnLocal)
            lngDeleteCount = cmdLocal.ExecuteNonQuery()
            Delete = lngDeleteCount

        Catch erException As Exception
            mstrErrorMessage = erException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnLocal.Close()
    End Function

    ''' <summary>
    ''' Every data method opens a new connection with this string, so it must be set before Save,
    ''' Retrieve or Delete.
    ''' </summary>
    Private mstrConnection As String
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal strConnection As String)
            mstrConnection = strConnection
        End Set
    End Property


    Private mintMaintainerID As Integer
    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal intMaintainerID As Integer)
            mintMaintainerID = intMaintainerID
        End Set
    End Property


    ''' <summary>
    ''' When True, every caught error is also written to the console.
    ''' </summary>
    Private mblnTesting As Boolean
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal blnTesting As Boolean)
            mblnTesting = blnTesting
        End Set
    End Property

    ''' <summary>
    ''' Set only on failure and never cleared by Save, Retrieve or Delete, so a message from an
    ''' earlier call is still there after a later success.
    ''' </summary>
    Private mstrErrorMessage As String
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal strErrorMessage As String)
            mstrErrorMessage = strErrorMessage
        End Set
    End Property

    ''' <summary>
    ''' The key used by all three data methods; Save replaces it with the new identity after an
    ''' insert.
    ''' </summary>
    Private mintReportIndexId As Integer
    Public Property ReportIndexId() As Integer
        Get
            ReportIndexId = mintReportIndexId
        End Get
        Set(ByVal intReportIndexId As Integer)
            mintReportIndexId = intReportIndexId
        End Set
    End Property

    Private mstrReportIndexType As String
    Public Property ReportIndexType() As String
        Get
            ReportIndexType = mstrReportIndexType
        End Get
        Set(ByVal strReportIndexType As String)
            mstrReportIndexType = strReportIndexType
        End Set
    End Property

    Private mintReportIndexLevel As Integer
    Public Property ReportIndexLevel() As Integer
        Get
            ReportIndexLevel = mintReportIndexLevel
        End Get
        Set(ByVal intReportIndexLevel As Integer)
            mintReportIndexLevel = intReportIndexLevel
        End Set
    End Property

    Private mstrReportIndexTitle As String
    Public Property ReportIndexTitle() As String
        Get
            ReportIndexTitle = mstrReportIndexTitle
        End Get
        Set(ByVal strReportIndexTitle As String)
            mstrReportIndexTitle = strReportIndexTitle
        End Set
    End Property

    Private mstrReportIndexLedger As String
    Public Property ReportIndexLedger() As String
        Get
            ReportIndexLedger = mstrReportIndexLedger
        End Get
        Set(ByVal strReportIndexLedger As String)
            mstrReportIndexLedger = strReportIndexLedger
        End Set
    End Property

    ''' <summary>
    ''' Like the level, 0 means no value: Save writes NULL for it.
    ''' </summary>
    Private mintReportIndexSecurity As Integer
    Public Property ReportIndexSecurity() As Integer
        Get
            ReportIndexSecurity = mintReportIndexSecurity
        End Get
        Set(ByVal intReportIndexSecurity As Integer)
            mintReportIndexSecurity = intReportIndexSecurity
        End Set
    End Property

    Private mstrReportIndexStatus As String
    Public Property ReportIndexStatus() As String
        Get
            ReportIndexStatus = mstrReportIndexStatus
        End Get
        Set(ByVal strReportIndexStatus As String)
            mstrReportIndexStatus = strReportIndexStatus
        End Set
    End Property

End Class
