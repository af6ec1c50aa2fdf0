' Keeps one row of PCSDBA.M_ATTACHMENT_GROUPS in memory and moves it to and from SQL Server. A
' caller sets ConnectString and either AttachmentGroupId or Description, then calls Retrieve or
' RetrieveFromDescription to load the other fields, Save to insert or update the row, or Delete to
' remove it. Each database method opens its own connection, catches errors raised by its query and
' leaves the exception text in ErrorMessage, which is also printed to the console when Testing is
' set. Save returns the row's id, taking the new identity after an insert.
Option Strict Off
Option Explicit On

Public Class clsAttachmentGroup

    ''' <summary>
    ''' Must be set before any database method is called, because each one opens a new connection
    ''' with it.
    ''' </summary>
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Only written by the methods, never cleared by them, so after a successful call it can still
    ''' hold the message from an earlier failed one.
    ''' </summary>
    Private mstrErrorMessage As String

    ''' <summary>
    ''' The key used in the WHERE clause of Save, Retrieve and Delete. When Save finds no row for
    ''' it, a new row is inserted and this field then takes the new identity.
    ''' </summary>
    Private mintAttachmentGroupId As Integer
    Private mstrDescription As String
    Private mintDisplaySeq As Integer
    Private mstrStatus As String

    ''' <summary>
    ''' Reads the row for the current id, edits it or adds a new one in a DataSet, and writes it
    ''' back through the adapter. Returns the id, or 0 when Description is empty or an error was
    ''' caught.
    ''' </summary>
    Public Function Save() As Integer
        Save = 0
        Dim lcnFENBENIX As SqlClient.SqlConnection
        Dim lcmFENBENIX As SqlClient.SqlCommand
        Dim lstrSql As String
        lcnFENBENIX = New SqlClient.SqlConnection
        lcnFENBENIX.ConnectionString = mstrConnection
        lcnFENBENIX.Open()
        Try
            lstrSql = "SELECT *" & vbNewLine
            lstrSql = lstrSql & " FROM PCSDBA.M_ATTACHMENT_GROUPS" & vbNewLine
            lstrSql = lstrSql & " WHERE ATTACHMENT_GROUP_ID = " & mintAttachmentGroupId & vbNewLine
            Dim lintRowsAffected As Integer
            Dim lblnNewRow As Boolean = False
            Dim lcmFenbenixData As New SqlClient.SqlCommand(lstrSql, lcnFENBENIX)
            Dim ldaFenbenixData As New SqlClient.SqlDataAdapter
            Dim ldsFenbenixData As New DataSet("dsInsert")
            ldaFenbenixData.SelectCommand = lcmFenbenixData
            ldaFenbenixData.Fill(ldsFenbenixData, "Insert")
            Dim ldrFenbenixData As DataRow
            ' The builder creates the INSERT and UPDATE commands that Update runs, based on the
            ' SELECT * above from a single table.
            Dim lcbINSERT As New SqlClient.SqlCommandBuilder(ldaFenbenixData)

            ' The connection is disposed at End Using, and also when Exit Function leaves from
            ' inside this block.
            Using lcnFENBENIX
                If ldsFenbenixData.Tables(0).Rows.Count = 0 Then
                    lblnNewRow = True
                    ldrFenbenixData = ldsFenbenixData.Tables(0).NewRow()
                    ldsFenbenixData.Tables(0).Rows.Add(ldrFenbenixData)
                Else
                    ldrFenbenixData = ldsFenbenixData.Tables(0).Rows(0)
                End If
                ' Description is required. Nothing compares equal to "" here, so it is rejected
                ' too. The method then returns 0 before Update runs, and a new row added to the
                ' DataSet is never written.
                If mstrDescription <> "" Then
                    ldrFenbenixData("DESCRIPTION") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Exit Function
                End If
                ' Always written, so a group whose DisplaySeq was never set is saved with 0.
                ldrFenbenixData("DISPLAY_SEQ") = mintDisplaySeq
                ' An empty or Nothing status is stored as NULL, which Retrieve later skips without
                ' changing the field.
                If mstrStatus <> "" Then
                    ldrFenbenixData("STATUS") = mstrStatus
                Else
                    ldrFenbenixData("STATUS") = DBNull.Value
                End If

                lintRowsAffected = ldaFenbenixData.Update(ldsFenbenixData, "Insert")

                ' The new identity is read only when exactly one row was written and that row
                ' was inserted. For example, a new group gets the identity value the insert
                ' just created. The id of an existing row that was updated is kept as it is.
                If lintRowsAffected = 1 Then
                    If lblnNewRow Then
                        lcmFENBENIX = New SqlClient.SqlCommand
                        lcmFENBENIX.Connection = lcnFENBENIX
                        ' Runs on the same open connection, so it returns the identity most
                        ' recently made in this session, which is the insert above.
                        lcmFENBENIX.CommandText = "SELECT @@IDENTITY"
                        mintAttachmentGroupId = Convert.ToInt32(lcmFENBENIX.ExecuteScalar())
                    End If
                End If
            End Using

            ' For an updated row the id is unchanged. For example, an existing group 7 is saved
            ' and 7 is returned.
            Save = mintAttachmentGroupId
            ldaFenbenixData = Nothing
            ldsFenbenixData = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try
        lcnFENBENIX.Close()
    End Function

    ''' <summary>
    ''' Loads the fields only when exactly one row has the current id. Otherwise it returns False
    ''' and the fields stay as they were.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim lcnFENBENIX As SqlClient.SqlConnection
        Dim lcmFENBENIX As SqlClient.SqlCommand
        Dim lstrSql As String
        lcnFENBENIX = New SqlClient.SqlConnection
        lcnFENBENIX.ConnectionString = mstrConnection
        lcnFENBENIX.Open()
        Try
            lstrSql = "SELECT *" & vbNewLine
            lstrSql = lstrSql & " FROM PCSDBA.M_ATTACHMENT_GROUPS" & vbNewLine
            lstrSql = lstrSql & " WHERE ATTACHMENT_GROUP_ID = " & mintAttachmentGroupId & vbNewLine
            lcmFENBENIX = New SqlClient.SqlCommand(lstrSql, lcnFENBENIX)
            Dim ldaFenbenixLookup As New SqlClient.SqlDataAdapter
            Dim ldrFenbenixLookup As DataRow
            Dim ldsFenbenixLookup As New DataSet("dsLookup")
            ldaFenbenixLookup.SelectCommand = lcmFENBENIX
            ldaFenbenixLookup.Fill(ldsFenbenixLookup, "Lookup")
            If ldsFenbenixLookup.Tables(0).Rows.Count = 1 Then
                ldrFenbenixLookup = ldsFenbenixLookup.Tables(0).Rows(0)
                ' With Option Strict Off these column values are converted implicitly to the field
                ' types.
                mintAttachmentGroupId = ldrFenbenixLookup("ATTACHMENT_GROUP_ID")
                mstrDescription = ldrFenbenixLookup("DESCRIPTION")
                mintDisplaySeq = ldrFenbenixLookup("DISPLAY_SEQ")
                ' A NULL STATUS keeps whatever mstrStatus held before, such as a value from an
                ' earlier load.
                If Not ldrFenbenixLookup.IsNull("STATUS") Then
                    mstrStatus = ldrFenbenixLookup("STATUS")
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
    ''' Returns the count from ExecuteNonQuery, which is 1 when the row existed, and 0 when no row
    ''' matched or an error was caught.
    ''' </summary>
    Public Function Delete() As Integer
        Delete = 0
        Dim lcnFENBENIX As SqlClient.SqlConnection
        Dim lcmFENBENIX As SqlClient.SqlCommand
        Dim lstrSql As String
        lcnFENBENIX = New SqlClient.SqlConnection
        lcnFENBENIX.ConnectionString = mstrConnection
        lcnFENBENIX.Open()
        Try
            lstrSql = "DELETE" & vbNewLine
            lstrSql = lstrSql & " FROM PCSDBA.M_ATTACHMENT_GROUPS" & vbNewLine
            lstrSql = lstrSql & " WHERE ATTACHMENT_GROUP_ID = " & mintAttachmentGroupId & vbNewLine
            lcmFENBENIX = New SqlClient.SqlCommand(lstrSql, lcnFENBENIX)
            Delete = lcmFENBENIX.ExecuteNonQuery()
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try
        lcnFENBENIX.Close()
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

    Public Property AttachmentGroupId() As Integer
        Get
            AttachmentGroupId = mintAttachmentGroupId
        End Get
        Set(ByVal Value As Integer)
            mintAttachmentGroupId = Value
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

    Public Property DisplaySeq() As Integer
        Get
            DisplaySeq = mintDisplaySeq
        End Get
        Set(ByVal Value As Integer)
            mintDisplaySeq = Value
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

    ''' <summary>
    ''' Finds a group by its exact description, passed as a parameter, and loads all its fields,
    ''' including the id. Returns True only when exactly one row matches, so a description shared by
    ''' two groups returns False.
    ''' </summary>
    Public Function RetrieveFromDescription() As Boolean
        RetrieveFromDescription = False
        Dim lcnFENBENIX As SqlClient.SqlConnection
        Dim lcmFENBENIX As SqlClient.SqlCommand
        Dim lstrSql As String
        lcnFENBENIX = New SqlClient.SqlConnection
        lcnFENBENIX.ConnectionString = mstrConnection
        lcnFENBENIX.Open()
        Try
            lstrSql = "SELECT *" & vbNewLine
            lstrSql = lstrSql & " FROM PCSDBA.M_ATTACHMENT_GROUPS" & vbNewLine
            lstrSql = lstrSql & " WHERE DESCRIPTION = @DESCRIPTION" & vbNewLine
            lcmFENBENIX = New SqlClient.SqlCommand(lstrSql, lcnFENBENIX)
            ' Nothing is replaced by "", so the parameter always carries a string value.
            lcmFENBENIX.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))
            Dim ldaFenbenixLookup As New SqlClient.SqlDataAdapter
            Dim ldrFenbenixLookup As DataRow
            Dim ldsFenbenixLookup As New DataSet("dsLookup")
            ldaFenbenixLookup.SelectCommand = lcmFENBENIX
            ldaFenbenixLookup.Fill(ldsFenbenixLookup, "Lookup")
            If ldsFenbenixLookup.Tables(0).Rows.Count = 1 Then
                ldrFenbenixLookup = ldsFenbenixLookup.Tables(0).Rows(0)
                mintAttachmentGroupId = ldrFenbenixLookup("ATTACHMENT_GROUP_ID")
                ' The description is read back from the row, which replaces the value used in the
                ' search.
                mstrDescription = ldrFenbenixLookup("DESCRIPTION")
                mintDisplaySeq = ldrFenbenixLookup("DISPLAY_SEQ")
                If Not ldrFenbenixLookup.IsNull("STATUS") Then
                    mstrStatus = ldrFenbenixLookup("STATUS")
                End If
                RetrieveFromDescription = True
            End If
            ldaFenbenixLookup = Nothing
            ldsFenbenixLookup = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try
        lcnFENBENIX.Close()
    End Function

End Class
