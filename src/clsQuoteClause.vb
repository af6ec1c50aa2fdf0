' Maps one row of PCSDBA.M_QUOTE_CLAUSES, keyed by ClauseId, to an object. Each method opens its
' own connection from ConnectString. Any exception is caught and its message stored in
' ErrorMessage, and it is also printed when Testing is set. Save chooses between insert and update
' by whether a row with the current ClauseId exists, and after an insert it replaces ClauseId with
' the new identity. Retrieve copies all columns of the keyed row into the fields, and Delete
' removes that row.
Imports System.Data.SqlClient

Public Class clsQuoteClause

    Private mstrConnection As String
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String

    ''' <summary>
    ''' Save uses this as its lookup key, and when no row matches it inserts and stores the
    ''' generated id here.
    ''' </summary>
    Private mintClauseId As Integer
    Private mstrClauseTitle As String
    Private mstrClauseText As String
    Private mintDisplaySeq As Integer
    Private mstrStatus As String

    ''' <summary>
    ''' Returns ClauseId after Update completes, or 0 when ClauseTitle, ClauseText or Status is
    ''' empty or an exception occurs. DisplaySeq is written without a check, so 0 is stored when it
    ''' was never set. Example: ClauseId 12 with an existing row fetches that row, overwrites its
    ''' four columns, updates it and returns 12.
    ''' </summary>
    Public Function Save() As Integer

        Save = 0

        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try


            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_CLAUSES" & vbNewLine
            strSQL = strSQL & " WHERE CLAUSE_ID = " & mintClauseId & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)

            Dim sdaSQL As New SqlDataAdapter
            Dim dstSQL As New DataSet("dsInsert")

            sdaSQL.SelectCommand = scmSQL
            sdaSQL.Fill(dstSQL, "Insert")

            Dim drwSQL As DataRow
            ' Created before Update so the adapter has INSERT and UPDATE commands derived from the
            ' select's columns.
            Dim scbSQL As New SqlCommandBuilder(sdaSQL)

            Dim intCount As Integer
            Dim blnInserted As Boolean = False
            Dim scmSQLIdentity As SqlCommand
            Using cnSQL

                If dstSQL.Tables(0).Rows.Count = 0 Then
                    drwSQL = dstSQL.Tables(0).NewRow
                    dstSQL.Tables(0).Rows.Add(drwSQL)
                    ' @@IDENTITY is read below only when this is true; an update keeps the
                    ' ClauseId the caller set.
                    blnInserted = True
                Else
                    drwSQL = dstSQL.Tables(0).Rows(0)
                End If

                ' These checks come before Update, so an empty title, text or status exits with 0
                ' and writes nothing. A Nothing string equals "" in this comparison and is
                ' rejected as well.
                If mstrClauseTitle <> "" Then
                    drwSQL("CLAUSE_TITLE") = mstrClauseTitle
                Else
                    mstrErrorMessage = "The property for string field ClauseTitle cannot be null."
                    Exit Function
                End If
                If mstrClauseText <> "" Then
                    drwSQL("CLAUSE_TEXT") = mstrClauseText
                Else
                    mstrErrorMessage = "The property for string field ClauseText cannot be null."
                    Exit Function
                End If
                drwSQL("DISPLAY_SEQ") = mintDisplaySeq
                If mstrStatus <> "" Then
                    drwSQL("STATUS") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Exit Function
                End If

                ' Sends the added or modified row; the returned count is 1 when that row was
                ' written.
                intCount = sdaSQL.Update(dstSQL, "Insert")
                If intCount = 1 Then
                    ' Only a fresh insert reads @@IDENTITY. It runs on the
                    ' insert's own connection, so it sees that session's value.
                    If blnInserted Then
                        scmSQLIdentity = New SqlCommand
                        scmSQLIdentity.Connection = cnSQL
                        scmSQLIdentity.CommandText = "SELECT @@IDENTITY"
                        mintClauseId = Convert.ToInt32(scmSQLIdentity.ExecuteScalar())
                    End If
                End If

            End Using

            Save = mintClauseId

            sdaSQL = Nothing
            dstSQL = Nothing

        Catch excError As Exception
            mstrErrorMessage = excError.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnSQL.Close()

    End Function

    ''' <summary>
    ''' Fills every field from the row matching ClauseId and returns True only when exactly one row
    ''' comes back; otherwise the fields stay as they were. A NULL column throws during its
    ''' conversion, which leaves the result False and ErrorMessage set, with the earlier fields
    ''' already replaced.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Retrieve = False
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_CLAUSES" & vbNewLine
            strSQL = strSQL & " WHERE CLAUSE_ID = " & mintClauseId & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)
            Dim sdaSQL As New SqlDataAdapter
            Dim dstSQL As New DataSet("dsLookup")

            sdaSQL.SelectCommand = scmSQL
            sdaSQL.Fill(dstSQL, "Lookup")

            If dstSQL.Tables(0).Rows.Count = 1 Then

                Dim drwSQL As DataRow
                drwSQL = dstSQL.Tables(0).Rows(0)

                mintClauseId = CInt(drwSQL.Item("CLAUSE_ID"))
                mstrClauseTitle = CStr(drwSQL.Item("CLAUSE_TITLE"))
                mstrClauseText = CStr(drwSQL.Item("CLAUSE_TEXT"))
                mintDisplaySeq = CInt(drwSQL.Item("DISPLAY_SEQ"))
                mstrStatus = CStr(drwSQL.Item("STATUS"))

                Retrieve = True
            End If

            sdaSQL = Nothing
            dstSQL = Nothing

        Catch excError As Exception
            mstrErrorMessage = excError.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnSQL.Close()

    End Function

    ''' <summary>
    ''' Returns the number of rows removed for ClauseId; this is 0 when none matched or the command
    ''' threw.
    ''' </summary>
    Public Function Delete() As Integer

        Delete = 0
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_CLAUSES" & vbNewLine
            strSQL = strSQL & " WHERE CLAUSE_ID = " & mintClauseId & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)
            Delete = scmSQL.ExecuteNonQuery()

        Catch excError As Exception
            mstrErrorMessage = excError.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnSQL.Close()

    End Function

    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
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

    Public Property ClauseId() As Integer
        Get
            Return mintClauseId
        End Get
        Set(ByVal Value As Integer)
            mintClauseId = Value
        End Set
    End Property
    Public Property ClauseTitle() As String
        Get
            Return mstrClauseTitle
        End Get
        Set(ByVal Value As String)
            mstrClauseTitle = Value
        End Set
    End Property
    Public Property ClauseText() As String
        Get
            Return mstrClauseText
        End Get
        Set(ByVal Value As String)
            mstrClauseText = Value
        End Set
    End Property
    Public Property DisplaySeq() As Integer
        Get
            Return mintDisplaySeq
        End Get
        Set(ByVal Value As Integer)
            mintDisplaySeq = Value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property

End Class
