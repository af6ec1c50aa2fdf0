' Maps one row of PCSDBA.D_QUOTATION_COMMENTS to an object. Callers set ConnectString and the key
' or field properties, then call Save, Retrieve, RetrieveFromQuoteAndSeq or Delete. Each of those
' methods opens its own SqlConnection and builds its SQL from the current field values. On an
' exception it stores the message in ErrorMessage instead of throwing, and also prints it when
' Testing is true. Both retrieve methods fill every field from the row, so a later Save with the
' loaded QuotationCommentId updates that row rather than inserting. A Save that inserts writes the
' generated identity back into QuotationCommentId.
Imports System.Data.SqlClient

Public Class clsQuotationComment

    Private mstrConnection As String
    Private mblnTesting As Boolean
    ''' <summary>
    ''' The methods here only ever set this field, so it keeps the last message until a caller
    ''' resets it through ErrorMessage.
    ''' </summary>
    Private mstrErrorMessage As String

    ''' <summary>
    ''' With the default value of zero, Save looks up QUOTATION_COMMENT_ID = 0; when no such row
    ''' exists it inserts and replaces this value with the new identity.
    ''' </summary>
    Private mintQuotationCommentId As Integer
    Private mintQuotationId As Integer
    Private mintCommentSeq As Integer
    Private mstrCommentUser As String
    Private mdtCommentDatetime As Date
    Private mstrComment As String

    ''' <summary>
    ''' Selects the row by QuotationCommentId, adds a new row if none comes back, and otherwise
    ''' edits the fetched row. sdaSQL.Update then sends an INSERT or an UPDATE generated from the
    ''' select. Returns the row's id, or 0 when a required field is empty or an exception occurs.
    ''' Example: QuotationCommentId = 0 with no matching row inserts and returns the new identity,
    ''' say 57, which also becomes QuotationCommentId.
    ''' </summary>
    Public Function Save() As Integer

        Save = 0

        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try


            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_COMMENTS" & vbNewLine
            strSQL = strSQL & " WHERE QUOTATION_COMMENT_ID = " & mintQuotationCommentId & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)

            Dim sdaSQL As New SqlDataAdapter
            Dim dstSQL As New DataSet("dsInsert")

            sdaSQL.SelectCommand = scmSQL
            sdaSQL.Fill(dstSQL, "Insert")

            Dim drwSQL As DataRow
            ' The builder must exist before Update, because it reads the select's columns to
            ' generate the adapter's insert and update commands.
            Dim scbSQL As New SqlCommandBuilder(sdaSQL)

            Dim intCount As Integer
            Dim blnNewRow As Boolean = False
            Dim scmSQLIdentity As SqlCommand
            ' Using disposes cnSQL when the block ends, including when an Exit Function or an
            ' exception leaves it.
            Using cnSQL

                If dstSQL.Tables(0).Rows.Count = 0 Then
                    drwSQL = dstSQL.Tables(0).NewRow
                    dstSQL.Tables(0).Rows.Add(drwSQL)
                    ' This flag is kept because only an inserted row has an identity to read back;
                    ' an update keeps the id the caller already set.
                    blnNewRow = True
                Else
                    drwSQL = dstSQL.Tables(0).Rows(0)
                End If

                drwSQL("QUOTATION_ID") = mintQuotationId
                drwSQL("COMMENT_SEQ") = mintCommentSeq
                ' These checks run after the row is added or fetched but before Update, so an
                ' empty value makes Save return 0 with nothing written. In Visual Basic a Nothing
                ' string compares equal to "", so it is rejected too.
                If mstrCommentUser <> "" Then
                    drwSQL("COMMENT_USER") = mstrCommentUser
                Else
                    mstrErrorMessage = "The property for string field CommentUser cannot be null."
                    Exit Function
                End If
                ' A Date cannot be null, so Nothing here means Date.MinValue, the value of an
                ' unset field, and that is what this check rejects.
                If mdtCommentDatetime <> Nothing Then
                    drwSQL("COMMENT_DATETIME") = mdtCommentDatetime
                Else
                    mstrErrorMessage = "The property for date field CommentDatetime cannot be null."
                    Exit Function
                End If
                If mstrComment <> "" Then
                    drwSQL("COMMENT") = mstrComment
                Else
                    mstrErrorMessage = "The property for string field Comment cannot be null."
                    Exit Function
                End If

                ' Update returns how many rows it changed, and only a count of 1 leads to reading
                ' the identity.
                intCount = sdaSQL.Update(dstSQL, "Insert")
                If intCount = 1 Then
                    ' The generated ID is read whenever a new row was inserted.
                    ' @@IDENTITY is read on this same, still open connection, so it reflects this
                    ' session's insert.
                    If blnNewRow Then
                        scmSQLIdentity = New SqlCommand
                        scmSQLIdentity.Connection = cnSQL
                        scmSQLIdentity.CommandText = "SELECT @@IDENTITY"
                        mintQuotationCommentId = Convert.ToInt32(scmSQLIdentity.ExecuteScalar())
                    End If
                End If

            End Using

            ' This is the existing id after an update, or the identity just read after an insert.
            ' If Update changed no rows, it is whatever id was already set.
            Save = mintQuotationCommentId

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
    ''' Loads the row whose QUOTATION_COMMENT_ID equals QuotationCommentId into all fields and
    ''' returns True. It returns False with the fields untouched when the select returns anything
    ''' other than exactly one row. A NULL in any column makes its conversion throw, so the method
    ''' returns False with ErrorMessage set, and the fields assigned before that column are already
    ''' overwritten.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Retrieve = False
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_COMMENTS" & vbNewLine
            strSQL = strSQL & " WHERE QUOTATION_COMMENT_ID = " & mintQuotationCommentId & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)
            Dim sdaSQL As New SqlDataAdapter
            Dim dstSQL As New DataSet("dsLookup")

            sdaSQL.SelectCommand = scmSQL
            sdaSQL.Fill(dstSQL, "Lookup")

            If dstSQL.Tables(0).Rows.Count = 1 Then

                Dim drwSQL As DataRow
                drwSQL = dstSQL.Tables(0).Rows(0)

                mintQuotationCommentId = CInt(drwSQL.Item("QUOTATION_COMMENT_ID"))
                mintQuotationId = CInt(drwSQL.Item("QUOTATION_ID"))
                mintCommentSeq = CInt(drwSQL.Item("COMMENT_SEQ"))
                mstrCommentUser = CStr(drwSQL.Item("COMMENT_USER"))
                mdtCommentDatetime = CDate(drwSQL.Item("COMMENT_DATETIME"))
                mstrComment = CStr(drwSQL.Item("COMMENT"))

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
    ''' Deletes by QuotationCommentId and returns the affected-row count from ExecuteNonQuery. A
    ''' result of 0 means either no row matched or an exception was caught. The object's fields are
    ''' left as they were.
    ''' </summary>
    Public Function Delete() As Integer

        Delete = 0
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_COMMENTS" & vbNewLine
            strSQL = strSQL & " WHERE QUOTATION_COMMENT_ID = " & mintQuotationCommentId & vbNewLine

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

    Public Property QuotationCommentId() As Integer
        Get
            Return mintQuotationCommentId
        End Get
        Set(ByVal Value As Integer)
            mintQuotationCommentId = Value
        End Set
    End Property
    Public Property QuotationId() As Integer
        Get
            Return mintQuotationId
        End Get
        Set(ByVal Value As Integer)
            mintQuotationId = Value
        End Set
    End Property
    Public Property CommentSeq() As Integer
        Get
            Return mintCommentSeq
        End Get
        Set(ByVal Value As Integer)
            mintCommentSeq = Value
        End Set
    End Property
    Public Property CommentUser() As String
        Get
            Return mstrCommentUser
        End Get
        Set(ByVal Value As String)
            mstrCommentUser = Value
        End Set
    End Property
    Public Property CommentDatetime() As Date
        Get
            Return mdtCommentDatetime
        End Get
        Set(ByVal Value As Date)
            mdtCommentDatetime = Value
        End Set
    End Property
    Public Property Comment() As String
        Get
            Return mstrComment
        End Get
        Set(ByVal Value As String)
            mstrComment = Value
        End Set
    End Property

    ''' <summary>
    ''' Works like Retrieve, but finds the row by the QuotationId and CommentSeq pair and also fills
    ''' QuotationCommentId, so a later Save or Delete targets that row. If the pair matches more
    ''' than one row, Count is not 1 and the method returns False.
    ''' </summary>
    Public Function RetrieveFromQuoteAndSeq() As Boolean

        RetrieveFromQuoteAndSeq = False
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_QUOTATION_COMMENTS" & vbNewLine
            strSQL = strSQL & " WHERE QUOTATION_ID = " & mintQuotationId & vbNewLine
            strSQL = strSQL & " AND COMMENT_SEQ = " & mintCommentSeq

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)
            Dim sdaSQL As New SqlDataAdapter
            Dim dstSQL As New DataSet("dsLookup")

            sdaSQL.SelectCommand = scmSQL
            sdaSQL.Fill(dstSQL, "Lookup")

            If dstSQL.Tables(0).Rows.Count = 1 Then

                Dim drwSQL As DataRow
                drwSQL = dstSQL.Tables(0).Rows(0)

                mintQuotationCommentId = CInt(drwSQL.Item("QUOTATION_COMMENT_ID"))
                mintQuotationId = CInt(drwSQL.Item("QUOTATION_ID"))
                mintCommentSeq = CInt(drwSQL.Item("COMMENT_SEQ"))
                mstrCommentUser = CStr(drwSQL.Item("COMMENT_USER"))
                mdtCommentDatetime = CDate(drwSQL.Item("COMMENT_DATETIME"))
                mstrComment = CStr(drwSQL.Item("COMMENT"))

                RetrieveFromQuoteAndSeq = True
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

End Class
