' Keeps one row per user and application in a current-users table, so that callers can record a
' logon, test for an existing logon, count users of an application, read a logon back and remove
' it. Callers first set ConnectString, Userid and LogonApplication; most methods key their SQL on
' the last two of these. UseDUGTable chooses between SQSDBA.DUG_CURRENT_USERS and
' DSDBA.CURRENT_USERS for every method except GetApplicationLogonCount, which always reads
' DSDBA.CURRENT_USERS. Each method opens and closes its own connection, and most failures are
' reported through ErrorMessage or a False or zero result rather than thrown.
Option Explicit On 

Public Class clsTaltavelCurrentUser
    Private mstrConnection As String
    ''' <summary>
    ''' Set from the exception message by GetApplicationLogonCount, CheckExisting, Add and Retrieve,
    ''' and by Add's own checks; it is never cleared, so an old message survives a later call that
    ''' succeeds.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' When True, CheckExisting, Add, Delete, ClearAllForUserAtWS, ClearAllForUser and Retrieve use
    ''' SQSDBA.DUG_CURRENT_USERS instead of DSDBA.CURRENT_USERS.
    ''' </summary>
    Private mblnUseDUGTable As Boolean

    Private mstrUserid As String
    Private mstrLogonApplication As String
    Private mintLogonSeq As Integer
    Private mdtLogonTime As Date
    Private mstrComputer As String
    Private mstrLogonVersion As String

    ''' <summary>
    ''' Written only by CheckExisting when it finds the user on a different computer, and exposed
    ''' through the read-only OtherComputer property.
    ''' </summary>
    Private mstrOtherComputer As String

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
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

    Public Property UseDUGTable() As Boolean
        Get
            UseDUGTable = mblnUseDUGTable
        End Get
        Set(ByVal Value As Boolean)
            mblnUseDUGTable = Value
        End Set
    End Property

    ''' <summary>
    ''' Counts distinct user ids logged on to LogonApplication, or to it and strRelatedProgram
    ''' together. For example, user A in both applications and user B in one of them gives 2,
    ''' because COUNT(DISTINCT) counts A once. On a query error the method records ErrorMessage and
    ''' returns 0.
    ''' </summary>
    Public Function GetApplicationLogonCount(Optional ByVal strRelatedProgram As String = "") As Short
        Dim intReturnCount As Short
        Dim strSQL As String
        Dim cnTaltavelGeneric As New SqlClient.SqlConnection
        Dim cmdCount As SqlClient.SqlCommand

        intReturnCount = 0

        cnTaltavelGeneric.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a connection failure reaches the caller as an exception
        ' instead of being stored in ErrorMessage.
        cnTaltavelGeneric.Open()

        Try
            strSQL = "SELECT COUNT(DISTINCT [USERID])" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbNewLine
            If strRelatedProgram = "" Then
                strSQL = strSQL & " WHERE LOGON_APPLICATION = @LogonApplication"
            Else
                ' With a related program, rows of both applications are counted, apart from any
                ' row whose LOGON_SEQ also appears on a SQSDBA or DSDBA row of those applications.
                ' Those two accounts' sessions are removed by sequence number, not just by user
                ' id.
                strSQL = strSQL & " WHERE LOGON_APPLICATION IN (@LogonApplication,@RelatedProgram)" & vbNewLine
                strSQL = strSQL & " AND LOGON_SEQ NOT IN" & vbNewLine
                strSQL = strSQL & " (SELECT LOGON_SEQ FROM DSDBA.CURRENT_USERS" & vbNewLine
                strSQL = strSQL & " WHERE LOGON_APPLICATION IN (@LogonApplication,@RelatedProgram)" & vbNewLine
                strSQL = strSQL & " AND USERID IN ('SQSDBA','DSDBA'))" & vbNewLine
            End If

            cmdCount = New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
            cmdCount.Parameters.AddWithValue("@LogonApplication", If(mstrLogonApplication, ""))
            ' This parameter is bound even when the SQL without a related program does not refer
            ' to it.
            cmdCount.Parameters.AddWithValue("@RelatedProgram", If(strRelatedProgram, ""))

            Dim sdaSQL As New SqlClient.SqlDataAdapter
            Dim dsSQL As New DataSet("dsInsert")

            sdaSQL.SelectCommand = cmdCount

            sdaSQL.Fill(dsSQL, "Lookup")

            If dsSQL.Tables(0).Rows.Count > 0 Then

                ' The scalar COUNT result is narrowed implicitly to Short.
                intReturnCount = dsSQL.Tables(0).Rows(0).Item(0)

            End If

            sdaSQL = Nothing
            dsSQL = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        End Try

        cnTaltavelGeneric.Close()

        GetApplicationLogonCount = intReturnCount

    End Function

    ''' <summary>
    ''' Returns 0 when the user has no row with a non-null computer for LogonApplication. It returns
    ''' 1 when every such row is at strWorkstation, and 2 when any row is at another computer; in
    ''' that case OtherComputer holds the last such computer. For example, rows at WS1 and then WS2,
    ''' checked from WS1, give 1 and then 2, and OtherComputer is WS2.
    ''' </summary>
    Public Function CheckExisting(ByVal strWorkstation As String) As Integer
        Dim intReturnCode As Integer
        Dim strSQL As String
        Dim cnTaltavelGeneric As New SqlClient.SqlConnection
        Dim cmdLookup As SqlClient.SqlCommand

        intReturnCode = 0

        cnTaltavelGeneric.ConnectionString = mstrConnection
        cnTaltavelGeneric.Open()

        Try
            strSQL = "SELECT *" & vbNewLine
            If mblnUseDUGTable Then
                strSQL = strSQL & " FROM SQSDBA.DUG_CURRENT_USERS" & vbNewLine
            Else
                strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbNewLine
            End If

            strSQL = strSQL & " WHERE USERID = @Userid" & vbNewLine
            strSQL = strSQL & " AND LOGON_APPLICATION = @LogonApplication"

            cmdLookup = New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
            cmdLookup.Parameters.AddWithValue("@Userid", If(mstrUserid, ""))
            cmdLookup.Parameters.AddWithValue("@LogonApplication", If(mstrLogonApplication, ""))

            Dim sdaSQL As New SqlClient.SqlDataAdapter
            Dim dsSQL As New DataSet("dsInsert")
            Dim drRow As DataRow
            Dim intCount As Short

            sdaSQL.SelectCommand = cmdLookup

            sdaSQL.Fill(dsSQL, "Lookup")

            If dsSQL.Tables(0).Rows.Count > 0 Then
                For intCount = 0 To dsSQL.Tables(0).Rows.Count - 1
                    drRow = dsSQL.Tables(0).Rows(intCount)

                    ' Overwritten on every row, so LogonTime ends up holding the last row's time,
                    ' including rows whose computer is null.
                    mdtLogonTime = CDate(drRow.Item("logon_time"))

                    If Not drRow.IsNull("computer") Then
                        ' Rows with a null computer are skipped entirely and cannot change the
                        ' return code.
                        If drRow.Item("computer") = strWorkstation Then
                            'this user is already logged on at the present workstation
                            If intReturnCode < 2 Then
                                intReturnCode = 1
                            End If
                        Else
                            'this user is also logged on at mstrOtherComputer 
                            mstrOtherComputer = drRow.Item("computer")
                            ' Once 2 is set, the guard on the 1 branch stops a later match at this
                            ' workstation from lowering the code back to 1.
                            intReturnCode = 2
                        End If
                    End If
                Next
            End If

            sdaSQL = Nothing
            dsSQL = Nothing

        Catch ex As Exception
            ' After a failure the code returned is whatever the loop had reached, or 0 if the
            ' query itself failed.
            mstrErrorMessage = ex.Message
        End Try

        cnTaltavelGeneric.Close()

        CheckExisting = intReturnCode

    End Function

    ''' <summary>
    ''' Saves the current properties as the row for Userid and LogonApplication. When no row exists
    ''' it inserts one; otherwise it updates the first row found. It returns True only when the
    ''' adapter reports exactly one affected row.
    ''' </summary>
    Public Function Add() As Boolean
        Dim blnAddAll As Boolean
        blnAddAll = False
        Dim cnTaltavelGeneric As New SqlClient.SqlConnection

        Try
            Dim strSQL As String

            cnTaltavelGeneric.ConnectionString = mstrConnection
            cnTaltavelGeneric.Open()

            strSQL = "SELECT * " & vbNewLine
            If mblnUseDUGTable Then
                strSQL = strSQL & " FROM SQSDBA.DUG_CURRENT_USERS" & vbNewLine
            Else
                strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbNewLine
            End If

            strSQL = strSQL & " WHERE USERID = @Userid" & vbNewLine
            strSQL = strSQL & " AND LOGON_APPLICATION = @LogonApplication"

            Dim cmdInsert As New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
            cmdInsert.Parameters.AddWithValue("@Userid", If(mstrUserid, ""))
            cmdInsert.Parameters.AddWithValue("@LogonApplication", If(mstrLogonApplication, ""))
            Dim sdaSQL As New SqlClient.SqlDataAdapter()
            Dim dsSQL As New DataSet("dsInsert")
            sdaSQL.SelectCommand = cmdInsert
            ' The SELECT * fill gives the table the column schema, which the command builder below
            ' needs to generate INSERT and UPDATE commands from this select.
            sdaSQL.Fill(dsSQL, "Insert")

            Dim cmdBuilder As New SqlClient.SqlCommandBuilder(sdaSQL)
            Dim intRowsAffected As Integer
            Dim drRow As DataRow

            Using cnTaltavelGeneric
                ' An existing row keeps its userid, application and logon time; only the sequence,
                ' computer and version are rewritten on it.
                If dsSQL.Tables(0).Rows.Count = 0 Then
                    drRow = dsSQL.Tables(0).NewRow()
                    dsSQL.Tables(0).Rows.Add(drRow)

                    ' In VB a Nothing string compares equal to "", so an unset Userid fails this
                    ' test too. The Exit Function calls below leave before Update, so nothing is
                    ' written and the method returns False with ErrorMessage set.
                    If mstrUserid <> "" Then
                        drRow.Item("userid") = mstrUserid
                    Else
                        mstrErrorMessage = "The property for string field Userid cannot be null."
                        Exit Function
                    End If

                    If mstrLogonApplication <> "" Then
                        drRow.Item("logon_application") = mstrLogonApplication
                    Else
                        mstrErrorMessage = "The property for string field LogonApplication cannot be null."
                        Exit Function
                    End If

                    ' An unset Date holds DateTime.MinValue, which is why that value counts as
                    ' missing.
                    If mdtLogonTime <> System.DateTime.MinValue Then
                        drRow.Item("logon_time") = mdtLogonTime
                    Else
                        mstrErrorMessage = "The property for date field LogonTime cannot be null."
                        Exit Function
                    End If
                Else
                    drRow = dsSQL.Tables(0).Rows(0)
                End If

                drRow.Item("logon_seq") = mintLogonSeq

                If mstrComputer <> "" Then
                    drRow.Item("computer") = mstrComputer
                Else
                    ' An empty Computer or LogonVersion is stored as database NULL rather than as
                    ' an empty string.
                    drRow.Item("computer") = System.DBNull.Value
                End If

                Try
                    ' Wrapped on its own, so a table without a logon_version column still saves
                    ' the other fields.
                    If mstrLogonVersion <> "" Then
                        drRow.Item("logon_version") = mstrLogonVersion
                    Else
                        drRow.Item("logon_version") = System.DBNull.Value
                    End If
                Catch ex As Exception
                    'field may not exist - ignore the exception and continue
                End Try

                ' Update sends the insert or update for the changed row through the builder's
                ' commands and returns how many rows changed.
                intRowsAffected = sdaSQL.Update(dsSQL, "Insert")

                If intRowsAffected = 1 Then
                    blnAddAll = True
                End If
            End Using

            sdaSQL = Nothing
            dsSQL = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            ' The connection was already disposed at the end of the Using block; Close still runs
            ' on the error paths that leave earlier.
            cnTaltavelGeneric.Close()
        End Try

        Return blnAddAll

    End Function

    Property Userid() As String
        Get
            Userid = mstrUserid
        End Get
        Set(ByVal Value As String)
            mstrUserid = Value
        End Set
    End Property

    Property LogonApplication() As String
        Get
            LogonApplication = mstrLogonApplication
        End Get
        Set(ByVal Value As String)
            mstrLogonApplication = Value
        End Set
    End Property

    Property LogonSeq() As Integer
        Get
            LogonSeq = mintLogonSeq
        End Get
        Set(ByVal Value As Integer)
            mintLogonSeq = Value
        End Set
    End Property

    Property LogonTime() As Date
        Get
            LogonTime = mdtLogonTime
        End Get
        Set(ByVal Value As Date)
            mdtLogonTime = Value
        End Set
    End Property

    Property Computer() As String
        Get
            Computer = mstrComputer
        End Get
        Set(ByVal Value As String)
            mstrComputer = Value
        End Set
    End Property

    Property LogonVersion() As String
        Get
            LogonVersion = mstrLogonVersion
        End Get
        Set(ByVal Value As String)
            mstrLogonVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds a meaningful value only after CheckExisting has returned 2.
    ''' </summary>
    ReadOnly Property OtherComputer() As String
        Get
            OtherComputer = mstrOtherComputer
        End Get
    End Property

    ''' <summary>
    ''' Removes every row for Userid and LogonApplication. It returns True once the statement has
    ''' run, even when no row matched, and False on any exception. A failure is swallowed without
    ''' setting ErrorMessage.
    ''' </summary>
    Public Function Delete() As Boolean
        Delete = False

        Try
            Dim cmdDelete As SqlClient.SqlCommand
            Dim strSQL As String

            Dim cnTaltavelGeneric As New SqlClient.SqlConnection
            cnTaltavelGeneric.ConnectionString = mstrConnection

            cnTaltavelGeneric.Open()

            Using cnTaltavelGeneric
                cmdDelete = New SqlClient.SqlCommand
                cmdDelete.Connection = cnTaltavelGeneric

                strSQL = "DELETE" & vbNewLine
                If mblnUseDUGTable Then
                    strSQL = strSQL & " FROM SQSDBA.DUG_CURRENT_USERS" & vbNewLine
                Else
                    strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbNewLine
                End If
                strSQL = strSQL & " WHERE USERID = @Userid" & vbNewLine
                strSQL = strSQL & " AND LOGON_APPLICATION = @LogonApplication"

                cmdDelete.CommandText = strSQL
                cmdDelete.Parameters.AddWithValue("@Userid", If(mstrUserid, ""))
                cmdDelete.Parameters.AddWithValue("@LogonApplication", If(mstrLogonApplication, ""))
                ' ExecuteScalar runs the DELETE; its result is not read.
                cmdDelete.ExecuteScalar()

                Delete = True
            End Using

            cnTaltavelGeneric.Close()

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Like Delete, but it only removes rows whose COMPUTER equals strWorkstation. Rows with a NULL
    ''' computer never match the equality test and are kept.
    ''' </summary>
    Public Function ClearAllForUserAtWS(ByVal strWorkstation As String) As Boolean
        ClearAllForUserAtWS = False

        Try
            Dim cmdDelete As SqlClient.SqlCommand
            Dim strSQL As String

            Dim cnTaltavelGeneric As New SqlClient.SqlConnection
            cnTaltavelGeneric.ConnectionString = mstrConnection

            cnTaltavelGeneric.Open()

            Using cnTaltavelGeneric
                cmdDelete = New SqlClient.SqlCommand
                cmdDelete.Connection = cnTaltavelGeneric

                strSQL = "DELETE" & vbNewLine
                If mblnUseDUGTable Then
                    strSQL = strSQL & " FROM SQSDBA.DUG_CURRENT_USERS" & vbNewLine
                Else
                    strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbNewLine
                End If
                strSQL = strSQL & " WHERE USERID = @Userid" & vbNewLine
                strSQL = strSQL & " AND LOGON_APPLICATION = @LogonApplication"
                ' The leading space keeps the appended condition separate, because the line before
                ' it ends without a newline.
                strSQL = strSQL & " AND COMPUTER = @Computer"

                cmdDelete.CommandText = strSQL
                cmdDelete.Parameters.AddWithValue("@Userid", If(mstrUserid, ""))
                cmdDelete.Parameters.AddWithValue("@LogonApplication", If(mstrLogonApplication, ""))
                cmdDelete.Parameters.AddWithValue("@Computer", If(strWorkstation, ""))
                cmdDelete.ExecuteScalar()

                ClearAllForUserAtWS = True
            End Using

            cnTaltavelGeneric.Close()

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Runs the same DELETE for Userid and LogonApplication as Delete does, with the same
    ''' True/False result and silent failure.
    ''' </summary>
    Public Function ClearAllForUser() As Boolean
        ClearAllForUser = False

        Try
            Dim cmdDelete As SqlClient.SqlCommand
            Dim strSQL As String

            Dim cnTaltavelGeneric As New SqlClient.SqlConnection
            cnTaltavelGeneric.ConnectionString = mstrConnection

            cnTaltavelGeneric.Open()

            Using cnTaltavelGeneric
                cmdDelete = New SqlClient.SqlCommand
                cmdDelete.Connection = cnTaltavelGeneric

                strSQL = "DELETE" & vbNewLine
                If mblnUseDUGTable Then
                    strSQL = strSQL & " FROM SQSDBA.DUG_CURRENT_USERS" & vbNewLine
                Else
                    strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbNewLine
                End If
                strSQL = strSQL & " WHERE USERID = @Userid" & vbNewLine
                strSQL = strSQL & " AND LOGON_APPLICATION = @LogonApplication"

                cmdDelete.CommandText = strSQL
                cmdDelete.Parameters.AddWithValue("@Userid", If(mstrUserid, ""))
                cmdDelete.Parameters.AddWithValue("@LogonApplication", If(mstrLogonApplication, ""))
                cmdDelete.ExecuteScalar()

                ClearAllForUser = True
            End Using

            cnTaltavelGeneric.Close()

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Loads the properties from the row for Userid and LogonApplication. It returns True only when
    ''' exactly one row matches; with zero rows or several rows the properties are left unchanged
    ''' and the result is False.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim cnTaltavelGeneric As New SqlClient.SqlConnection

        Try
            Dim strSQL As String

            cnTaltavelGeneric.ConnectionString = mstrConnection
            cnTaltavelGeneric.Open()

            strSQL = "SELECT *" & vbNewLine
            If mblnUseDUGTable Then
                strSQL = strSQL & " FROM SQSDBA.DUG_CURRENT_USERS" & vbNewLine
            Else
                strSQL = strSQL & " FROM DSDBA.CURRENT_USERS" & vbNewLine
            End If
            strSQL = strSQL & " WHERE USERID = @Userid" & vbNewLine
            strSQL = strSQL & " AND LOGON_APPLICATION = @LogonApplication"

            Dim cmdLookup As SqlClient.SqlCommand
            cmdLookup = New SqlClient.SqlCommand(strSQL, cnTaltavelGeneric)
            cmdLookup.Parameters.AddWithValue("@Userid", If(mstrUserid, ""))
            cmdLookup.Parameters.AddWithValue("@LogonApplication", If(mstrLogonApplication, ""))

            Dim sdaSQL As New SqlClient.SqlDataAdapter
            Dim dsSQL As New DataSet("dsLookup")
            Dim drRow As DataRow

            sdaSQL.SelectCommand = cmdLookup

            Dim intRowsReturned As Integer

            sdaSQL.Fill(dsSQL, "Lookup")

            intRowsReturned = dsSQL.Tables(0).Rows.Count

            If intRowsReturned = 1 Then
                drRow = dsSQL.Tables(0).Rows(0)


                mstrUserid = CStr(drRow.Item("USERID"))

                mstrLogonApplication = CStr(drRow.Item("LOGON_APPLICATION"))

                mintLogonSeq = CInt(drRow.Item("LOGON_SEQ"))

                mdtLogonTime = CDate(drRow.Item("LOGON_TIME"))

                ' A NULL COMPUTER or LOGON_VERSION leaves the earlier property value in place
                ' instead of clearing it.
                If Not drRow.IsNull("COMPUTER") Then
                    mstrComputer = CStr(drRow.Item("COMPUTER"))
                End If

                Try
                    ' A missing LOGON_VERSION column raises an exception here, which is caught so
                    ' that Retrieve can still succeed.
                    If Not drRow.IsNull("LOGON_VERSION") Then
                        mstrLogonVersion = CStr(drRow.Item("LOGON_VERSION"))
                    End If
                Catch ex As Exception
                    'field may not exist - ignore the exception and continue
                End Try

                Retrieve = True

            End If

            sdaSQL = Nothing
            dsSQL = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            cnTaltavelGeneric.Close()
        End Try

    End Function

End Class
