Option Strict Off
Option Explicit On

''' <summary>
''' Holds one row of PCSDBA.M_MESSAGE_MASTERS (a message template), keyed by MessageID. Every
''' database method opens and closes its own connection from ConnectString. LANGUAGE_CODE is
''' read and written only when the table has that column.
''' </summary>
Public Class clsMessageMaster

    ''' <summary>
    ''' Set this before any database call. Save, Retrieve and Delete each open their own connection
    ''' from it.
    ''' </summary>
    Private mstrConnection As String
    Private mstrAppTitle As String
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String

    ''' <summary>
    ''' The key for Save, Retrieve and Delete. After Save inserts a row, this field holds the new
    ''' identity.
    ''' </summary>
    Private mintMessageID As Integer
    Private mstrMessageName As String
    Private mstrMessageType As String
    Private mstrMessageOwner As String
    Private mstrMessageSubject As String
    Private mstrMessageBody As String
    Private mstrMessageFooter As String
    ''' <summary>
    ''' Save stores these three flags as "Y" or "N" whatever they hold. Retrieve loads them exactly
    ''' as stored, which gives "" for a NULL column.
    ''' </summary>
    Private mstrMessageIsPrivate As String
    Private mstrMessageIsDunning As String
    Private mstrMessageIsQuoting As String
    Private mstrMessageAttachment As String
    Private mstrMessageStatus As String
    ''' <summary>
    ''' Read and written only when the table has a LANGUAGE_CODE column. Otherwise it keeps whatever
    ''' value the caller set.
    ''' </summary>
    Private mstrLanguageCode As String

    ''' <summary>
    ''' Inserts (MessageID 0) or updates the row and returns its id, 0 when MessageName is empty or
    ''' an error is caught. A message without an owner is saved as owned by strUserName.
    ''' </summary>
    Public Function Save(ByVal strUserName As String) As Integer
        Save = 0
        Dim lcnFENBENIX As SqlClient.SqlConnection
        Dim lcmFENBENIX As SqlClient.SqlCommand
        Dim lstrSql As String
        lcnFENBENIX = New SqlClient.SqlConnection
        lcnFENBENIX.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a connection failure is thrown to the caller rather than
        ' returned as 0.
        lcnFENBENIX.Open()
        Try
            ' The row found for MessageID decides between update and insert. Any id with no stored
            ' row, 0 included when no row has it, leads to an insert.
            lstrSql = "SELECT *" & vbNewLine
            lstrSql = lstrSql & " FROM PCSDBA.M_MESSAGE_MASTERS" & vbNewLine
            lstrSql = lstrSql & " WHERE MESSAGE_ID = @MessageID" & vbNewLine
            Dim lintRowsAffected As Integer
            Dim lcmFenbenixData As New SqlClient.SqlCommand(lstrSql, lcnFENBENIX)
            lcmFenbenixData.Parameters.AddWithValue("@MessageID", mintMessageID)
            Dim ldaFenbenixData As New SqlClient.SqlDataAdapter
            Dim ldsFenbenixData As New DataSet("dsInsert")
            ldaFenbenixData.SelectCommand = lcmFenbenixData
            ldaFenbenixData.Fill(ldsFenbenixData, "Insert")
            Dim ldrFenbenixData As DataRow
            Dim lblnNewRow As Boolean = False
            ' The builder derives, from this single-table SELECT, the INSERT and UPDATE that
            ' ldaFenbenixData.Update runs.
            Dim lcbINSERT As New SqlClient.SqlCommandBuilder(ldaFenbenixData)

            ' Leaving the Using block, through Exit Function, an exception or the normal end,
            ' disposes the connection. The Close after the Try then finds it already closed.
            Using lcnFENBENIX
                ' The new row is added only to the in-memory table. Nothing reaches the database
                ' before Update.
                If ldsFenbenixData.Tables(0).Rows.Count = 0 Then
                    ldrFenbenixData = ldsFenbenixData.Tables(0).NewRow()
                    ldsFenbenixData.Tables(0).Rows.Add(ldrFenbenixData)
                    lblnNewRow = True
                Else
                    ldrFenbenixData = ldsFenbenixData.Tables(0).Rows(0)
                End If
                ' Checked after the lookup but before Update. An empty or unset name, which Visual
                ' Basic compares equal to "", therefore returns 0 and writes nothing, even though
                ' a new row may already sit in memory.
                If mstrMessageName <> "" Then
                    ldrFenbenixData("MESSAGE_NAME") = mstrMessageName
                Else
                    mstrErrorMessage = "The property for string field MessageName cannot be null."
                    Exit Function
                End If
                ' The default is written back to the field, so after Save the MessageOwner
                ' property also reads strUserName.
                If mstrMessageOwner = "" Then mstrMessageOwner = strUserName
                ' Blank or unset text columns are stored as NULL rather than "", by way of
                ' NullIfBlank.
                ldrFenbenixData("MESSAGE_TYPE") = NullIfBlank(mstrMessageType)
                ldrFenbenixData("MESSAGE_OWNER") = NullIfBlank(mstrMessageOwner)
                ldrFenbenixData("MESSAGE_SUBJECT") = NullIfBlank(mstrMessageSubject)
                ldrFenbenixData("MESSAGE_BODY") = NullIfBlank(mstrMessageBody)
                ldrFenbenixData("MESSAGE_FOOTER") = NullIfBlank(mstrMessageFooter)
                ' Only a value equal to "Y" is kept as "Y". Anything else, such as "", Nothing or
                ' "X", is stored as "N".
                ldrFenbenixData("MESSAGE_IS_PRIVATE") = If(mstrMessageIsPrivate = "Y", "Y", "N")
                ldrFenbenixData("MESSAGE_IS_DUNNING") = If(mstrMessageIsDunning = "Y", "Y", "N")
                ldrFenbenixData("MESSAGE_IS_QUOTING") = If(mstrMessageIsQuoting = "Y", "Y", "N")
                ldrFenbenixData("MESSAGE_ATTACHMENT") = NullIfBlank(mstrMessageAttachment)
                ldrFenbenixData("MESSAGE_STATUS") = NullIfBlank(mstrMessageStatus)
                ' This check lets the same code run against a table with or without the
                ' LANGUAGE_CODE column.
                If ldsFenbenixData.Tables(0).Columns.Contains("LANGUAGE_CODE") Then
                    ldrFenbenixData("LANGUAGE_CODE") = NullIfBlank(mstrLanguageCode)
                End If

                ' Returns the number of rows written, which is 1 for a successful insert or
                ' update.
                lintRowsAffected = ldaFenbenixData.Update(ldsFenbenixData, "Insert")

                ' A new message takes the identity the insert just made, read on the same
                ' connection.
                If lintRowsAffected = 1 Then
                    If lblnNewRow Then
                        lcmFENBENIX = New SqlClient.SqlCommand
                        lcmFENBENIX.Connection = lcnFENBENIX
                        lcmFENBENIX.CommandText = "SELECT @@IDENTITY"
                        mintMessageID = Convert.ToInt32(lcmFENBENIX.ExecuteScalar())
                    End If
                    ' For an update, the id returned is the MessageID already held. For an insert,
                    ' it is the identity just read.
                    Save = mintMessageID
                End If
            End Using

            ldaFenbenixData = Nothing
            ldsFenbenixData = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try
        lcnFENBENIX.Close()
    End Function

    ''' <summary>
    ''' Loads the message whose id is MessageID. Returns True only when exactly one row matches;
    ''' NULL columns load as "".
    ''' </summary>
    Public Function Retrieve() As Boolean
        ' ErrorMessage is not cleared here, so after a False return it may still hold an earlier
        ' message.
        Retrieve = False
        Dim lcnFENBENIX As SqlClient.SqlConnection
        Dim lcmFENBENIX As SqlClient.SqlCommand
        Dim lstrSql As String
        lcnFENBENIX = New SqlClient.SqlConnection
        lcnFENBENIX.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a connection failure is thrown to the caller rather than
        ' returned as False.
        lcnFENBENIX.Open()
        Try
            lstrSql = "SELECT *" & vbNewLine
            lstrSql = lstrSql & " FROM PCSDBA.M_MESSAGE_MASTERS" & vbNewLine
            lstrSql = lstrSql & " WHERE MESSAGE_ID = @MessageID" & vbNewLine
            lcmFENBENIX = New SqlClient.SqlCommand(lstrSql, lcnFENBENIX)
            lcmFENBENIX.Parameters.AddWithValue("@MessageID", mintMessageID)
            Dim ldaFenbenixLookup As New SqlClient.SqlDataAdapter
            Dim ldrFenbenixLookup As DataRow
            Dim ldsFenbenixLookup As New DataSet("dsLookup")
            ldaFenbenixLookup.SelectCommand = lcmFENBENIX
            ldaFenbenixLookup.Fill(ldsFenbenixLookup, "Lookup")
            ' With no match, every field keeps its earlier value and False is returned.
            If ldsFenbenixLookup.Tables(0).Rows.Count = 1 Then
                ldrFenbenixLookup = ldsFenbenixLookup.Tables(0).Rows(0)
                mintMessageID = ldrFenbenixLookup("MESSAGE_ID")
                ' ToString turns NULL into "". A NULL flag column therefore loads as "" rather
                ' than "N", and a NULL name as "".
                mstrMessageName = ldrFenbenixLookup("MESSAGE_NAME").ToString
                mstrMessageType = ldrFenbenixLookup("MESSAGE_TYPE").ToString
                mstrMessageOwner = ldrFenbenixLookup("MESSAGE_OWNER").ToString
                mstrMessageSubject = ldrFenbenixLookup("MESSAGE_SUBJECT").ToString
                mstrMessageBody = ldrFenbenixLookup("MESSAGE_BODY").ToString
                mstrMessageFooter = ldrFenbenixLookup("MESSAGE_FOOTER").ToString
                mstrMessageIsPrivate = ldrFenbenixLookup("MESSAGE_IS_PRIVATE").ToString
                mstrMessageIsDunning = ldrFenbenixLookup("MESSAGE_IS_DUNNING").ToString
                mstrMessageIsQuoting = ldrFenbenixLookup("MESSAGE_IS_QUOTING").ToString
                mstrMessageAttachment = ldrFenbenixLookup("MESSAGE_ATTACHMENT").ToString
                mstrMessageStatus = ldrFenbenixLookup("MESSAGE_STATUS").ToString
                ' When the column is missing, LanguageCode keeps whatever value it held before.
                If ldsFenbenixLookup.Tables(0).Columns.Contains("LANGUAGE_CODE") Then
                    mstrLanguageCode = ldrFenbenixLookup("LANGUAGE_CODE").ToString
                End If
                Retrieve = True
            End If
            ldaFenbenixLookup = Nothing
            ldsFenbenixLookup = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try
        lcnFENBENIX.Close()
    End Function

    ''' <summary>
    ''' Deletes the message whose id is MessageID. Returns True when one row went.
    ''' </summary>
    Public Function Delete() As Boolean
        Delete = False
        Dim lcnFENBENIX As SqlClient.SqlConnection
        Dim lcmFENBENIX As SqlClient.SqlCommand
        Dim lstrSql As String
        lcnFENBENIX = New SqlClient.SqlConnection
        lcnFENBENIX.ConnectionString = mstrConnection
        lcnFENBENIX.Open()
        Try
            lstrSql = "DELETE" & vbNewLine
            lstrSql = lstrSql & " FROM PCSDBA.M_MESSAGE_MASTERS" & vbNewLine
            lstrSql = lstrSql & " WHERE MESSAGE_ID = @MessageID" & vbNewLine
            lcmFENBENIX = New SqlClient.SqlCommand(lstrSql, lcnFENBENIX)
            lcmFENBENIX.Parameters.AddWithValue("@MessageID", mintMessageID)
            ' ExecuteNonQuery returns the number of rows deleted. Any count other than one sets
            ' the not-found message and leaves Delete False.
            If lcmFENBENIX.ExecuteNonQuery() = 1 Then
                Delete = True
            Else
                mstrErrorMessage = "Message " & mintMessageID & " was not found."
            End If
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try
        lcnFENBENIX.Close()
    End Function

    ''' <summary>
    ''' Visual Basic's = treats Nothing as equal to "", so both an empty string and an unset one
    ''' become DBNull. For example, "" gives NULL and "Hello" stays "Hello".
    ''' </summary>
    Private Function NullIfBlank(ByVal strValue As String) As Object
        If strValue = "" Then Return DBNull.Value
        Return strValue
    End Function

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property AppTitle() As String
        Get
            AppTitle = mstrAppTitle
        End Get
        Set(ByVal Value As String)
            mstrAppTitle = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, each caught error is also written to the console.
    ''' </summary>
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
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

    ''' <summary>
    ''' Save treats a MessageID that matches no row as a request to insert, and then overwrites this
    ''' value with the new row's identity.
    ''' </summary>
    Public Property MessageID() As Integer
        Get
            MessageID = mintMessageID
        End Get
        Set(ByVal Value As Integer)
            mintMessageID = Value
        End Set
    End Property

    Public Property MessageName() As String
        Get
            MessageName = mstrMessageName
        End Get
        Set(ByVal Value As String)
            mstrMessageName = Value
        End Set
    End Property

    Public Property MessageType() As String
        Get
            MessageType = mstrMessageType
        End Get
        Set(ByVal Value As String)
            mstrMessageType = Value
        End Set
    End Property

    Public Property MessageOwner() As String
        Get
            MessageOwner = mstrMessageOwner
        End Get
        Set(ByVal Value As String)
            mstrMessageOwner = Value
        End Set
    End Property

    Public Property MessageSubject() As String
        Get
            MessageSubject = mstrMessageSubject
        End Get
        Set(ByVal Value As String)
            mstrMessageSubject = Value
        End Set
    End Property

    Public Property MessageBody() As String
        Get
            MessageBody = mstrMessageBody
        End Get
        Set(ByVal Value As String)
            mstrMessageBody = Value
        End Set
    End Property

    Public Property MessageFooter() As String
        Get
            MessageFooter = mstrMessageFooter
        End Get
        Set(ByVal Value As String)
            mstrMessageFooter = Value
        End Set
    End Property

    ''' <summary>"Y" or "N".</summary>
    Public Property MessageIsPrivate() As String
        Get
            MessageIsPrivate = mstrMessageIsPrivate
        End Get
        Set(ByVal Value As String)
            mstrMessageIsPrivate = Value
        End Set
    End Property

    ''' <summary>"Y" or "N".</summary>
    Public Property MessageIsDunning() As String
        Get
            MessageIsDunning = mstrMessageIsDunning
        End Get
        Set(ByVal Value As String)
            mstrMessageIsDunning = Value
        End Set
    End Property

    ''' <summary>"Y" or "N".</summary>
    Public Property MessageIsQuoting() As String
        Get
            MessageIsQuoting = mstrMessageIsQuoting
        End Get
        Set(ByVal Value As String)
            mstrMessageIsQuoting = Value
        End Set
    End Property

    Public Property MessageAttachment() As String
        Get
            MessageAttachment = mstrMessageAttachment
        End Get
        Set(ByVal Value As String)
            mstrMessageAttachment = Value
        End Set
    End Property

    Public Property MessageStatus() As String
        Get
            MessageStatus = mstrMessageStatus
        End Get
        Set(ByVal Value As String)
            mstrMessageStatus = Value
        End Set
    End Property

    Public Property LanguageCode() As String
        Get
            LanguageCode = mstrLanguageCode
        End Get
        Set(ByVal Value As String)
            mstrLanguageCode = Value
        End Set
    End Property

End Class
