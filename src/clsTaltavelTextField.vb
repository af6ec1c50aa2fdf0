' Reads, writes and deletes one row of DSDBA.TEXT_FIELDS on SQL Server, and reads the matching
' rows of DSDBA.TEXT_FIELD_LOOKUPS, keyed in every query on table name, field name and document
' label. A caller sets ConnectString and the three key properties first. Retrieve then copies the
' row's columns into the private fields, and Save copies those fields back, inserting or updating
' through a data adapter. Each method opens its own connection and reports failure through its
' return value, leaving the exception text in ErrorMessage instead of throwing. The exception is a
' failure to open the connection, which happens outside the Try.
Imports System.Data.SqlClient

''' <summary>
''' Each instance mirrors a single TEXT_FIELDS row in its private fields, so the key properties must
''' identify that row before Save, Retrieve, Delete or GetLookups is called.
''' </summary>
Public Class clsTaltavelTextField

    '---------------------------------------------------------------------------------------
    ' File        : clsTaltavelTextFields
    ' Description : Data Access Code for the table TEXT_FIELDS
    '------------------------------------------------------------------------------------------
    ' Mandatory private members
    '----------------------------
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    ''' <summary>
    ''' When True, every exception message caught by the data methods is also written to the
    ''' console.
    ''' </summary>
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Set from the exception message when a method catches an error, or by Save when a required
    ''' value is empty. No method clears it on success, so check the return value before reading it.
    ''' </summary>
    Private mstrErrorMessage As String

    ' Table specific private members
    '-----------------------------------
    Private mstrTableName As String
    ''' <summary>
    ''' TableName, FieldName and DocumentLabel together form the key used in every WHERE clause
    ''' below.
    ''' </summary>
    Private mstrFieldName As String
    Private mstrDisplayed As String
    ''' <summary>
    ''' Heading, Validated and DisplayType are optional. Save writes DBNull when they are empty, and
    ''' Retrieve leaves them unchanged when the column is NULL.
    ''' </summary>
    Private mstrHeading As String
    Private mstrValidated As String
    Private mstrSortList As String
    Private mstrDisplayType As String
    Private mstrDocumentLabel As String


    '-------------------------------------------------------------------------------------
    ' Table specific fuctions
    '-------------------------------------------------------------------------------------
    Public Function Save() As Boolean
        '------------------------------------------------------------------------------------------
        '   save the TextField object in the TEXT_FIELDS table.
        ' Returns TRUE if successful
        ' This function handles both  insertions and updates.
        '------------------------------------------------------------------------------------------
        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim sqlConnection As SqlConnection
        ' The connection is opened before the Try, so a bad connection string or an unreachable
        ' server raises an exception to the caller instead of setting ErrorMessage.
        sqlConnection = New SqlConnection(mstrConnection)
        sqlConnection.Open()
        Try
            ' The SELECT fetches any existing row for the key, both to choose between insert and
            ' update and to give the command builder the table's columns.
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
            strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
            strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
            ' ISNULL makes a NULL DOCUMENT_LABEL compare equal to an empty string, so a key with
            ' no label matches rows stored with either NULL or ''.
            strSQL = strSQL & " AND ISNULL(DOCUMENT_LABEL,'') = @DocumentLabel"

            Dim sqlCom As New SqlCommand(strSQL, sqlConnection)
            ' If(x, "") turns a Nothing key value into an empty string, so each parameter always
            ' carries a value. With DocumentLabel left as Nothing, the query therefore matches
            ' rows whose label is NULL or empty.
            sqlCom.Parameters.AddWithValue("@TableName", If(mstrTableName, ""))
            sqlCom.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
            sqlCom.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
            Dim sqlDA As New SqlDataAdapter
            Dim dsInsert As New DataSet("dsInsert")
            sqlDA.SelectCommand = sqlCom
            Dim intReturnCode As Integer
            Dim drInsert As DataRow
            ' If several rows match the key, only Rows(0) is edited below.
            sqlDA.Fill(dsInsert, "Insert")
            ' The command builder derives the INSERT and UPDATE statements from the SELECT, which
            ' needs the selected columns to include a primary key or unique column of TEXT_FIELDS.
            ' It has to exist before Update is called.
            Dim sqlCB As New SqlCommandBuilder(sqlDA)

            ' Leaving this block, including through any of the early Return statements below,
            ' disposes the connection.
            Using sqlConnection  'add using so connection disposed at end of block
                ' If nothing returned, then this is a new record
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    'Creating a new record.
                    drInsert = dsInsert.Tables(0).NewRow
                    ' Adding the new row marks it Added, so Update issues an INSERT for it. An
                    ' existing row becomes Modified once its items are assigned and gets an
                    ' UPDATE.
                    dsInsert.Tables(0).Rows.Add(drInsert)
                Else
                    ' We are updating an existing record
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' In Visual Basic a Nothing string compares equal to "", so each required check
                ' rejects both Nothing and empty values. TableName, FieldName, Displayed, SortList
                ' and DocumentLabel are required, and a rejection returns False before Update,
                ' leaving the database untouched.
                If mstrTableName <> "" Then
                    drInsert.Item("table_name") = mstrTableName
                Else
                    mstrErrorMessage = "The property for string field TableName cannot be null."
                    Return blnReturn
                End If

                If mstrFieldName <> "" Then
                    drInsert.Item("field_name") = mstrFieldName
                Else
                    mstrErrorMessage = "The property for string field FieldName cannot be null."
                    Return blnReturn
                End If

                If mstrDisplayed <> "" Then
                    drInsert.Item("displayed") = mstrDisplayed
                Else
                    mstrErrorMessage = "The property for string field Displayed cannot be null."
                    Return blnReturn
                End If

                If mstrHeading <> "" Then
                    drInsert.Item("heading") = mstrHeading
                Else
                    ' Optional columns are written as DBNull when their property is empty or
                    ' Nothing, so a previously stored value is cleared on update.
                    drInsert.Item("heading") = DBNull.Value
                End If

                If mstrValidated <> "" Then
                    drInsert.Item("validated") = mstrValidated
                Else
                    drInsert.Item("validated") = DBNull.Value
                End If

                If mstrSortList <> "" Then
                    drInsert.Item("SORT_LIST") = mstrSortList
                Else
                    mstrErrorMessage = "The property for string field SortList cannot be null."
                    Return blnReturn
                End If

                If mstrDisplayType <> "" Then
                    drInsert.Item("DISPLAY_TYPE") = mstrDisplayType
                Else
                    drInsert.Item("DISPLAY_TYPE") = DBNull.Value
                End If

                ' A non-empty DocumentLabel is required to save, even though the key lookup above
                ' treats NULL and '' as the same label.
                If mstrDocumentLabel <> "" Then
                    drInsert.Item("DOCUMENT_LABEL") = mstrDocumentLabel
                Else
                    mstrErrorMessage = "The property for string field DocumentLabel cannot be null."
                    Return blnReturn
                End If

                ' Update sends the single added or modified row and returns the number of rows
                ' affected. For example, a new key gives one INSERT that returns 1, so Save
                ' returns True; any other count leaves the result False.
                intReturnCode = sqlDA.Update(dsInsert, "Insert")
                If intReturnCode = 1 Then
                    blnReturn = True
                End If
            End Using

            sqlDA = Nothing
            dsInsert = Nothing

        Catch ex As Exception
            ' Any error from the query, the column assignments or the update is kept in
            ' ErrorMessage, and Save returns False.
            mstrErrorMessage = ex.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        ' On the normal path the Using block has already disposed the connection. This Close is
        ' what releases it when an exception is thrown before that block.
        sqlConnection.Close()

        Return blnReturn

    End Function

    ''' <summary>
    ''' Looks up the row by the three key properties and overwrites the private fields with its
    ''' columns only when exactly one row matches. Zero or several matches return False and leave
    ''' every field as it was.
    ''' </summary>
    Public Function Retrieve() As Boolean
        '------------------------------------------------------------------------------------------
        ' Retrieve a TextField object from the TEXT_FIELDS table based on "uk" (alternate key)
        ' Returns TRUE if successful
        '------------------------------------------------------------------------------------------
        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim sqlConnection As SqlConnection
        sqlConnection = New SqlConnection(mstrConnection)
        sqlConnection.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
            strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
            strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
            strSQL = strSQL & " AND ISNULL(DOCUMENT_LABEL,'') = @DocumentLabel"
            Dim sqlCom As New SqlCommand(strSQL, sqlConnection)
            sqlCom.Parameters.AddWithValue("@TableName", If(mstrTableName, ""))
            sqlCom.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
            sqlCom.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
            Dim sqlDA As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            sqlDA.SelectCommand = sqlCom
            sqlDA.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

                ' Map values from row to local variables here
                ' Remember not all values are stored within string fields.
                mstrTableName = drLookup.Item("table_name")
                ' TABLE_NAME, FIELD_NAME, DISPLAYED and SORT_LIST are assigned without a NULL
                ' check. A NULL in any of them raises a cast exception, which is caught below, and
                ' Retrieve returns False after the fields assigned before it have already changed.
                mstrFieldName = drLookup.Item("field_name")
                mstrDisplayed = drLookup.Item("displayed")
                ' A NULL optional column is skipped, so the field keeps whatever value it held
                ' before the call rather than becoming Nothing.
                If Not drLookup.IsNull("heading") Then
                    mstrHeading = drLookup.Item("heading")
                End If
                If Not drLookup.IsNull("validated") Then
                    mstrValidated = drLookup.Item("validated")
                End If
                mstrSortList = drLookup.Item("SORT_LIST")
                If Not drLookup.IsNull("DISPLAY_TYPE") Then
                    mstrDisplayType = drLookup.Item("DISPLAY_TYPE")
                End If
                ' When the stored label is NULL, the field keeps the value that was used as the
                ' key.
                If Not drLookup.IsNull("DOCUMENT_LABEL") Then mstrDocumentLabel = drLookup.Item("DOCUMENT_LABEL")

                blnReturn = True
            End If

            sqlDA = Nothing
            dsLookup = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        sqlConnection.Close()

        Return blnReturn

    End Function

   
  
    ''' <summary>
    ''' Deletes every row matching the key and returns the count. The count is 0 when nothing
    ''' matches or when the command fails, and a failure also sets ErrorMessage.
    ''' </summary>
    Public Function Delete() As Integer
        '------------------------------------------------------------------------------------------
        ' Delete a TextField object from the TEXT_FIELDS table based on "uk" (alternate key)
        ' Returns number rows deleted
        '------------------------------------------------------------------------------------------
        Dim intRowsAffected As Integer = 0
        Dim strSQL As String
        Dim sqlConnection As SqlConnection
        sqlConnection = New SqlConnection(mstrConnection)
        sqlConnection.Open()
        Try
            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELDS" & vbNewLine
            strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
            strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
            strSQL = strSQL & " AND ISNULL(DOCUMENT_LABEL,'') = @DocumentLabel"
            Dim sqlCom As New SqlCommand(strSQL, sqlConnection)
            sqlCom.Parameters.AddWithValue("@TableName", If(mstrTableName, ""))
            sqlCom.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
            sqlCom.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
            ' Set number of rows deleted to function return value.
            intRowsAffected = sqlCom.ExecuteNonQuery()
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        sqlConnection.Close()

        Return intRowsAffected

    End Function


    '------------------------------------------------------------------------------------
    ' Load a lookup table
    '------------------------------------------------------------------------------------

    Public Function GetLookups() As DataTable
        '------------------------------------------------------------------------------------------
        ' Get all the lookups for this field from the TEXT_FIELD_LOOKUPS table
        ' Returns a data table
        '------------------------------------------------------------------------------------------
        Dim dtTable As DataTable = Nothing
        ' GetLookups returns the TEXT_FIELD_LOOKUPS rows for the same key as a DataTable. It
        ' returns Nothing when no rows match or the query fails, so callers must test for Nothing
        ' rather than for an empty table.
        Dim strSQL As String
        Dim sqlConnection As SqlConnection
        sqlConnection = New SqlConnection(mstrConnection)
        sqlConnection.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
            strSQL = strSQL & " WHERE TABLE_NAME = @TableName" & vbNewLine
            strSQL = strSQL & " AND FIELD_NAME = @FieldName" & vbNewLine
            strSQL = strSQL & " AND ISNULL(DOCUMENT_LABEL,'') = @DocumentLabel"
            Dim sqlCom As New SqlCommand(strSQL, sqlConnection)
            sqlCom.Parameters.AddWithValue("@TableName", If(mstrTableName, ""))
            sqlCom.Parameters.AddWithValue("@FieldName", If(mstrFieldName, ""))
            sqlCom.Parameters.AddWithValue("@DocumentLabel", If(mstrDocumentLabel, ""))
            Dim sqlDA As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            sqlDA.SelectCommand = sqlCom
            sqlDA.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count > 0 Then
                dtTable = dsLookup.Tables(0)
            End If

            sqlDA = Nothing
            dsLookup = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        sqlConnection.Close()

        Return dtTable

    End Function

    ''' <summary>
    ''' Each data method reads this when it creates its SqlConnection, so it must be set before the
    ''' first call.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal value As String)
            mstrConnection = value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(ByVal value As Integer)
            mintMaintainerID = value
        End Set
    End Property

    Public Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal value As Boolean)
            mblnTesting = value
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal value As String)
            mstrErrorMessage = value
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return mstrTableName
        End Get
        Set(ByVal value As String)
            mstrTableName = value
        End Set
    End Property

    Public Property FieldName() As String
        Get
            Return mstrFieldName
        End Get
        Set(ByVal value As String)
            mstrFieldName = value
        End Set
    End Property

    Public Property Displayed() As String
        Get
            Return mstrDisplayed
        End Get
        Set(ByVal value As String)
            mstrDisplayed = value
        End Set
    End Property

    Public Property Heading() As String
        Get
            Return mstrHeading
        End Get
        Set(ByVal value As String)
            mstrHeading = value
        End Set
    End Property

    Public Property Validated() As String
        Get
            Return mstrValidated
        End Get
        Set(ByVal value As String)
            mstrValidated = value
        End Set
    End Property

    Public Property SortList() As String
        Get
            Return mstrSortList
        End Get
        Set(ByVal value As String)
            mstrSortList = value
        End Set
    End Property

    Public Property DisplayType() As String
        Get
            Return mstrDisplayType
        End Get
        Set(ByVal value As String)
            mstrDisplayType = value
        End Set
    End Property

    ''' <summary>
    ''' Part of the key in every query, where Nothing and "" select the same rows; Save still
    ''' rejects an empty value.
    ''' </summary>
    Public Property DocumentLabel() As String
        Get
            Return mstrDocumentLabel
        End Get
        Set(ByVal value As String)
            mstrDocumentLabel = value
        End Set
    End Property
End Class
