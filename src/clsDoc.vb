Option Strict Off
Option Explicit On

''' <summary>
''' An embedded object attached to one document item. Save, Retrieve and Delete all find the row by
''' document number, description, item ID and replica item sequence. Each call opens and closes its
''' own connection.
''' </summary>
Public Class clsDocItemObject

    '-----------------------------------------------------------------------
    ' PUBLIC PROPERTIES (used by other classes to pass data into this class)
    '-----------------------------------------------------------------------

    ' ConnectString
    ' MaintainerID
    ' Testing
    ' ErrorMessage
    ' DocumentNo
    ' ItemId
    ' ReplicaItemSeq
    ' Description
    ' ClassName
    ' EditAfterAuth
    ' LinkFileName
    ' AutoPrint
    ' OleObject

    '-------------------------------------------------------------------------
    ' PRIVATE VARIABLES (not seen by other classes that use this class)
    '-------------------------------------------------------------------------
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mstrDocumentNo As String
    Private mstrItemId As String
    Private mintReplicaItemSeq As Integer
    Private mstrDescription As String
    Private mstrClassName As String
    Private mstrEditAfterAuth As String
    Private mstrLinkFileName As String
    Private mstrAutoPrint As String
    Private mblbOleObject() As Byte

    ''' <summary>
    ''' The key properties DocumentNo, Description, ItemId and ReplicaItemSeq select the row. If
    ''' none matches, a new row is inserted with those values. DocumentNo, ItemId, Description,
    ''' ClassName and EditAfterAuth must all be non-empty.
    ''' </summary>
    Public Function Save() As Boolean
        '********************************************************************
        'Description: Save current record. If record does not exist, one is
        '             created.
        'Returns:     True if the record has been saved or false if failed.
        'Parameters:  
        '********************************************************************
        Dim blnResult As Boolean = False
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        '---------------------------------------------------------------
        ' Attempt to load the relevant row from the database using the 
        ' primary key fields.
        '---------------------------------------------------------------
        objDBConnection.ConnectionString = mstrConnection
        ' Opening happens outside the Try. A bad connection string or an unreachable server raises
        ' to the caller and leaves ErrorMessage unchanged. Only failures after this point are
        ' caught.
        objDBConnection.Open()
        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOC_ITEM_OBJECTS" & vbCrLf
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DESCRIPTION = @DESCRIPTION" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND REPLICA_ITEM_SEQ = @REPLICA_ITEM_SEQ"

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            ' Nothing is replaced by "" so every parameter carries a value. An unset key then
            ' searches for an empty key.
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            objDBCommand.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))
            objDBCommand.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
            ' Part of the key. It is 0 when never set, and 0 is looked up like any other sequence.
            objDBCommand.Parameters.AddWithValue("@REPLICA_ITEM_SEQ", mintReplicaItemSeq)

            ' Create empty DB Adapter and DataSet object
            Dim objDBAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As DataSet = New DataSet("dsInsert")

            ' Assign select command to DB adapter and fill the DataSet object
            objDBAdapter.SelectCommand = objDBCommand
            objDBAdapter.Fill(objDataSet, "Insert")

            ' Create command builder object to build insert/update commands for us
            Dim objDBCommandBuilder As New SqlClient.SqlCommandBuilder(objDBAdapter)

            ' The connection is disposed when this block exits
            Using objDBInsertConnection As SqlClient.SqlConnection = objDBConnection
                Dim objDataRow As DataRow

                '-------------------------------------------------------------------
                ' If record exists in database, load it into the dataset object,
                ' otherwise add a new row.
                '-------------------------------------------------------------------
                If (objDataSet.Tables(0).Rows.Count = 0) Then
                    ' When nothing matched, Fill has still built the table's columns from the
                    ' query schema. NewRow therefore yields a row with every column, and the
                    ' builder later generates an INSERT for it.
                    objDataRow = objDataSet.Tables(0).NewRow()
                    objDataSet.Tables(0).Rows.Add(objDataRow)
                Else
                    objDataRow = objDataSet.Tables(0).Rows(0)
                End If

                ' Validation runs only after the row has been added to the table. A failed check
                ' therefore returns before Update, and nothing reaches the database. The Using
                ' block still disposes the connection on that early return. In Visual Basic a
                ' String that is Nothing compares equal to "", so an unset value fails this check
                ' just as an empty one does.
                If mstrDocumentNo <> "" Then
                    ' On an existing row the key columns get back the same values they matched on.
                    ' Only the non-key columns can change.
                    objDataRow("document_no") = mstrDocumentNo
                Else
                    mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                    Return blnResult
                End If
                If mstrItemId <> "" Then
                    objDataRow("item_id") = mstrItemId
                Else
                    mstrErrorMessage = "The property for string field ItemId cannot be null."
                    Return blnResult
                End If
                ' ReplicaItemSeq is an Integer with no unset state, so 0 is written as a real
                ' sequence value.
                objDataRow("replica_item_seq") = mintReplicaItemSeq
                If mstrDescription <> "" Then
                    objDataRow("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return blnResult
                End If
                If mstrClassName <> "" Then
                    objDataRow("class_name") = mstrClassName
                Else
                    mstrErrorMessage = "The property for string field ClassName cannot be null."
                    Return blnResult
                End If
                If mstrEditAfterAuth <> "" Then
                    objDataRow("edit_after_auth") = mstrEditAfterAuth
                Else
                    mstrErrorMessage = "The property for string field EditAfterAuth cannot be null."
                    Return blnResult
                End If
                ' An empty or unset name is written as NULL. Retrieve skips NULL columns, so this
                ' does not read back as "".
                If mstrLinkFileName <> "" Then
                    objDataRow("link_file_name") = mstrLinkFileName
                Else
                    objDataRow("link_file_name") = DBNull.Value
                End If
                ' AUTO_PRINT is optional at item level and stored as NULL when empty. The
                ' document-level class rejects an empty AutoPrint instead.
                If mstrAutoPrint <> "" Then
                    objDataRow("AUTO_PRINT") = mstrAutoPrint
                Else
                    objDataRow("AUTO_PRINT") = DBNull.Value
                End If
                
                ' Only Nothing is stored as NULL. A zero-length array is not Nothing and is
                ' written as empty binary data.
                If Not mblbOleObject Is Nothing Then
                    objDataRow("ole_object") = mblbOleObject
                Else
                    objDataRow("ole_object") = DBNull.Value
                End If

                ' Insert or update the record
                Dim intRows As Integer
                ' Update runs the generated INSERT for an added row or UPDATE for a modified one
                ' and returns the rows affected. Only exactly one affected row counts as saved.
                intRows = objDBAdapter.Update(objDataSet, "Insert")
                If intRows = 1 Then
                    blnResult = True
                End If
            End Using

            ' Ensure that resources used are freed
            objDBAdapter = Nothing
            objDataSet = Nothing
        Catch objException As Exception
            ' Errors from the query, the generated statements or value conversion land here. The
            ' message replaces any earlier one. ErrorMessage is never cleared on success, so a
            ' message left from an earlier call does not mean this call failed.
            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        ' Reached after normal completion or a caught exception. A Return inside the Using block
        ' skips this line, but the block has already disposed the connection by then.
        objDBConnection.Close()


        Return blnResult

    End Function

    ''' <summary>
    ''' Set all four key properties before calling. Only the matching row's values are copied into
    ''' the properties.
    ''' </summary>
    Public Function Retrieve() As Boolean
        '********************************************************************
        'Description:  Retrieve current record.
        'Returns:      True if successful or false if failed.
        'Parameters:  
        '********************************************************************
        Dim blnResult As Boolean = False
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        objDBConnection.ConnectionString = mstrConnection
        objDBConnection.Open()

        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOC_ITEM_OBJECTS" & vbCrLf
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DESCRIPTION = @DESCRIPTION" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND REPLICA_ITEM_SEQ = @REPLICA_ITEM_SEQ"

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            objDBCommand.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))
            objDBCommand.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
            objDBCommand.Parameters.AddWithValue("@REPLICA_ITEM_SEQ", mintReplicaItemSeq)

            ' Create empty DB Adapter and DataSet object
            Dim objDBAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As DataSet = New DataSet("dsLookup")

            ' Assign select command to DB adapter and fill the DataSet object
            objDBAdapter.SelectCommand = objDBCommand
            objDBAdapter.Fill(objDataSet, "Lookup")

            ' Load values only if exactly one record was retrieved
            If objDataSet.Tables(0).Rows.Count = 1 Then
                Dim objDataRow As DataRow
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' Load values from data row into class atributes
                mstrDocumentNo = objDataRow.Item("document_no")
                mstrItemId = objDataRow.Item("item_id")
                mintReplicaItemSeq = objDataRow.Item("replica_item_seq")
                mstrDescription = objDataRow.Item("description")
                mstrClassName = objDataRow.Item("class_name")
                mstrEditAfterAuth = objDataRow.Item("edit_after_auth")
                ' Nullable columns are skipped when NULL, so a value set by the caller or left by
                ' an earlier Retrieve survives. Clear LinkFileName, AutoPrint and OleObject first
                ' when reusing an instance for a different row.
                If Not objDataRow.IsNull("link_file_name") Then mstrLinkFileName = objDataRow.Item("link_file_name")
                If Not objDataRow.IsNull("AUTO_PRINT") Then mstrAutoPrint = objDataRow.Item("AUTO_PRINT")
                If Not objDataRow.IsNull("ole_object") Then mblbOleObject = CType(objDataRow.Item("ole_object"), Byte())

                ' Set return value
                blnResult = True
            End If

            ' Ensure that resources used are freed
            objDBAdapter = Nothing
            objDataSet = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()

        Return blnResult
    End Function

    ''' <summary>
    ''' Set all four key properties before calling. Every row matching them is removed.
    ''' </summary>
    Public Function Delete() As Integer
        '********************************************************************
        'Description:  Delete current record.
        'Returns:      Number of rows processed
        'Parameters:  
        '********************************************************************
        Dim intResult As Integer = 0
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        objDBConnection.ConnectionString = mstrConnection
        objDBConnection.Open()

        Try
            strSQL = "DELETE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOC_ITEM_OBJECTS" & vbCrLf
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DESCRIPTION = @DESCRIPTION" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND REPLICA_ITEM_SEQ = @REPLICA_ITEM_SEQ"

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            objDBCommand.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))
            objDBCommand.Parameters.AddWithValue("@ITEM_ID", If(mstrItemId, ""))
            objDBCommand.Parameters.AddWithValue("@REPLICA_ITEM_SEQ", mintReplicaItemSeq)

            ' Counts every row removed. 0 means no match or a caught exception, and only
            ' ErrorMessage tells the two apart.
            intResult = objDBCommand.ExecuteNonQuery()


        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()

        Return intResult
    End Function

    Public Property ConnectString() As String
        '******************************************************************************************
        'Description:  Getter for property ConnectString
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property
    Public Property MaintainerID() As Integer
        '******************************************************************************************
        'Description:  Getter for property MaintainerID
        'Returns:      Integer
        'Parameters:   None
        '****************************************************************************************** 
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property
    Public Property Testing() As Boolean
        '******************************************************************************************
        'Description:  Getter for property Testing
        'Returns:      Boolean
        'Parameters:   None
        '****************************************************************************************** 
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property
    Public Property ErrorMessage() As String
        '******************************************************************************************
        'Description:  Getter for property ErrorMessage
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
    Public Property DocumentNo() As String
        '******************************************************************************************
        'Description:  Getter for property DocumentNo
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property
    Public Property ItemId() As String
        '******************************************************************************************
        'Description:  Getter for property ItemId
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property
    Public Property ReplicaItemSeq() As Integer
        '******************************************************************************************
        'Description:  Getter for property ReplicaItemSeq
        'Returns:      Integer
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ReplicaItemSeq = mintReplicaItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintReplicaItemSeq = Value
        End Set
    End Property
    Public Property Description() As String
        '******************************************************************************************
        'Description:  Getter for property Description
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property
    Public Property ClassName() As String
        '******************************************************************************************
        'Description:  Getter for property ClassName
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ClassName = mstrClassName
        End Get
        Set(ByVal Value As String)
            mstrClassName = Value
        End Set
    End Property
    Public Property EditAfterAuth() As String
        '******************************************************************************************
        'Description:  Getter for property EditAfterAuth
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            EditAfterAuth = mstrEditAfterAuth
        End Get
        Set(ByVal Value As String)
            mstrEditAfterAuth = Value
        End Set
    End Property
    Public Property LinkFileName() As String
        '******************************************************************************************
        'Description:  Getter for property LinkFileName
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            LinkFileName = mstrLinkFileName
        End Get
        Set(ByVal Value As String)
            mstrLinkFileName = Value
        End Set
    End Property
    Public Property AutoPrint() As String
        '******************************************************************************************
        'Description:  Getter for property AutoPrint
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            AutoPrint = mstrAutoPrint
        End Get
        Set(ByVal Value As String)
            mstrAutoPrint = Value
        End Set
    End Property
    Public Property OleObject() As Byte()
        '******************************************************************************************
        'Description:  Getter for property OleObject
        'Returns:      Byte()
        'Parameters:   None
        '****************************************************************************************** 
        Get
            OleObject = mblbOleObject
        End Get
        Set(ByVal Value() As Byte)
            mblbOleObject = Value
        End Set
    End Property

End Class

''' <summary>
''' An embedded object attached to a whole document. Save, Retrieve and Delete find the row by
''' document number and description. Each call opens and closes its own connection.
''' </summary>
Public Class clsDocumentObject

    '-----------------------------------------------------------------------
    ' PUBLIC PROPERTIES (used by other classes to pass data into this class)
    '-----------------------------------------------------------------------

    ' ConnectString
    ' MaintainerID
    ' Testing
    ' ErrorMessage
    ' DocumentNo
    ' Description
    ' ClassName
    ' EditAfterAuth
    ' AutoPrint
    ' LinkFileName
    ' OleObject

    '-------------------------------------------------------------------------
    ' PRIVATE VARIABLES (not seen by other classes that use this class)
    '-------------------------------------------------------------------------
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mstrDocumentNo As String
    Private mstrDescription As String
    Private mstrClassName As String
    Private mstrEditAfterAuth As String
    Private mstrAutoPrint As String
    Private mstrLinkFileName As String
    Private mblbOleObject() As Byte

    ''' <summary>
    ''' Returns -1 on success, which equals CInt(True), and 0 on failure. A caller that tests the
    ''' result as a Boolean still reads True and False.
    ''' </summary>
    Public Function Save() As Integer
        '********************************************************************
        'Description: Save current record. If record does not exist, one is
        '             created.
        'Returns:     -1 if the record has been saved or 0 if failed
        'Parameters:  
        '********************************************************************
        Dim intResult As Integer = 0
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        '---------------------------------------------------------------
        ' Attempt to load the relevant row from the database using the 
        ' primary key fields.
        '---------------------------------------------------------------
        objDBConnection.ConnectionString = mstrConnection
        ' Opened outside the Try, so a connection failure raises to the caller instead of setting
        ' ErrorMessage.
        objDBConnection.Open()
        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_OBJECTS" & vbCrLf
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DESCRIPTION = @DESCRIPTION"

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            ' Nothing becomes "" so each parameter has a value.
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            objDBCommand.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))

            ' Create empty DB Adapter and DataSet object
            Dim objDBAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As DataSet = New DataSet("dsInsert")

            ' Assign select command to DB adapter and fill the DataSet object
            objDBAdapter.SelectCommand = objDBCommand
            ' Fill still creates the table with its columns when no row matches. The new row added
            ' below then has every column of DOCUMENT_OBJECTS.
            objDBAdapter.Fill(objDataSet, "Insert")

            ' Create command builder object to build insert/update commands for us
            Dim objDBCommandBuilder As New SqlClient.SqlCommandBuilder(objDBAdapter)

            ' The connection is disposed when this block exits
            Using objDBInsertConnection As SqlClient.SqlConnection = objDBConnection
                Dim objDataRow As DataRow

                '-------------------------------------------------------------------
                ' If record exists in database, load it into the dataset object,
                ' otherwise add a new row.
                '-------------------------------------------------------------------
                If (objDataSet.Tables(0).Rows.Count = 0) Then
                    objDataRow = objDataSet.Tables(0).NewRow()
                    objDataSet.Tables(0).Rows.Add(objDataRow)
                Else
                    objDataRow = objDataSet.Tables(0).Rows(0)
                End If

                ' Checks run after the row is already in the table. A failure returns 0 before
                ' Update, so nothing is written. A Nothing string compares equal to "" and fails
                ' the check too.
                If mstrDocumentNo <> "" Then
                    objDataRow("document_no") = mstrDocumentNo
                Else
                    mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                    Return intResult
                End If
                If mstrDescription <> "" Then
                    objDataRow("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return intResult
                End If
                If mstrClassName <> "" Then
                    objDataRow("class_name") = mstrClassName
                Else
                    mstrErrorMessage = "The property for string field ClassName cannot be null."
                    Return intResult
                End If
                If mstrEditAfterAuth <> "" Then
                    objDataRow("edit_after_auth") = mstrEditAfterAuth
                Else
                    mstrErrorMessage = "The property for string field EditAfterAuth cannot be null."
                    Return intResult
                End If
                ' AutoPrint is required here, unlike the item-level class. Retrieve also reads it
                ' without a NULL check.
                If mstrAutoPrint <> "" Then
                    objDataRow("auto_print") = mstrAutoPrint
                Else
                    mstrErrorMessage = "The property for string field AutoPrint cannot be null."
                    Return intResult
                End If
                ' Empty becomes NULL, and Retrieve leaves the property untouched when the column
                ' is NULL.
                If mstrLinkFileName <> "" Then
                    objDataRow("link_file_name") = mstrLinkFileName
                Else
                    objDataRow("link_file_name") = DBNull.Value
                End If
                ' Only Nothing becomes NULL. An empty array is stored as empty binary data.
                If Not mblbOleObject Is Nothing Then
                    objDataRow("ole_object") = mblbOleObject
                Else
                    objDataRow("ole_object") = DBNull.Value
                End If

                ' Insert or update the record
                Dim intRows As Integer
                ' Only exactly one affected row turns the result into -1.
                intRows = objDBAdapter.Update(objDataSet, "Insert")
                If intRows = 1 Then
                    intResult = -1
                End If
            End Using

            ' Ensure that resources used are freed
            objDBAdapter = Nothing
            objDataSet = Nothing
        Catch objException As Exception
            ' Replaces any earlier message. The message is not cleared on success, so it may be
            ' stale after a later successful call.
            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()

        Return intResult

    End Function

    ''' <summary>
    ''' Set DocumentNo and Description before calling. They select the row to read.
    ''' </summary>
    Public Function Retrieve() As Boolean
        '********************************************************************
        'Description:  Retrieve current record.
        'Returns:      True if sucessful or false if failed.
        'Parameters:  
        '********************************************************************
        Dim blnResult As Boolean = False
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        objDBConnection.ConnectionString = mstrConnection
        objDBConnection.Open()

        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_OBJECTS" & vbCrLf
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DESCRIPTION = @DESCRIPTION"

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            objDBCommand.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))

            ' Create empty DB Adapter and DataSet object
            Dim objDBAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As DataSet = New DataSet("dsLookup")

            ' Assign select command to DB adapter and fill the DataSet object
            objDBAdapter.SelectCommand = objDBCommand
            objDBAdapter.Fill(objDataSet, "Lookup")

            ' Load values only if exactly one record was retrieved
            If objDataSet.Tables(0).Rows.Count = 1 Then
                Dim objDataRow As DataRow
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' Load values from data row into class atributes
                mstrDocumentNo = objDataRow.Item("document_no")
                mstrDescription = objDataRow.Item("description")
                mstrClassName = objDataRow.Item("class_name")
                mstrEditAfterAuth = objDataRow.Item("edit_after_auth")
                ' No NULL check here. A NULL AUTO_PRINT cannot convert to String, and Retrieve
                ' fails through the Catch with the fields above already overwritten.
                mstrAutoPrint = objDataRow.Item("auto_print")
                ' NULL columns are skipped, so values from an earlier Retrieve or from the caller
                ' remain.
                If Not objDataRow.IsNull("link_file_name") Then mstrLinkFileName = objDataRow.Item("link_file_name")
                If Not objDataRow.IsNull("ole_object") Then mblbOleObject = CType(objDataRow.Item("ole_object"), Byte())
                ' Set return value
                blnResult = True
            End If

            ' Ensure that resources used are freed
            objDBAdapter = Nothing
            objDataSet = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()

        Return blnResult
    End Function

    ''' <summary>
    ''' Removes every row matching DocumentNo and Description and returns how many. 0 also results
    ''' when an exception is caught.
    ''' </summary>
    Public Function Delete() As Integer
        '********************************************************************
        'Description:  Delete current record.
        'Returns:      Number of rows processed
        'Parameters:  
        '********************************************************************
        Dim intResult As Integer = 0
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        objDBConnection.ConnectionString = mstrConnection
        objDBConnection.Open()

        Try
            strSQL = "DELETE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_OBJECTS" & vbCrLf
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DESCRIPTION = @DESCRIPTION"

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))
            objDBCommand.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))

            intResult = objDBCommand.ExecuteNonQuery()


        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()

        Return intResult
    End Function

    Public Property ConnectString() As String
        '******************************************************************************************
        'Description:  Getter for property ConnectString
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property
    Public Property MaintainerID() As Integer
        '******************************************************************************************
        'Description:  Getter for property MaintainerID
        'Returns:      Integer
        'Parameters:   None
        '****************************************************************************************** 
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property
    Public Property Testing() As Boolean
        '******************************************************************************************
        'Description:  Getter for property Testing
        'Returns:      Boolean
        'Parameters:   None
        '****************************************************************************************** 
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property
    Public Property ErrorMessage() As String
        '******************************************************************************************
        'Description:  Getter for property ErrorMessage
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
    Public Property DocumentNo() As String
        '******************************************************************************************
        'Description:  Getter for property DocumentNo
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property
    Public Property Description() As String
        '******************************************************************************************
        'Description:  Getter for property Description
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property
    Public Property ClassName() As String
        '******************************************************************************************
        'Description:  Getter for property ClassName
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ClassName = mstrClassName
        End Get
        Set(ByVal Value As String)
            mstrClassName = Value
        End Set
    End Property
    Public Property EditAfterAuth() As String
        '******************************************************************************************
        'Description:  Getter for property EditAfterAuth
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            EditAfterAuth = mstrEditAfterAuth
        End Get
        Set(ByVal Value As String)
            mstrEditAfterAuth = Value
        End Set
    End Property
    Public Property AutoPrint() As String
        '******************************************************************************************
        'Description:  Getter for property AutoPrint
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            AutoPrint = mstrAutoPrint
        End Get
        Set(ByVal Value As String)
            mstrAutoPrint = Value
        End Set
    End Property
    Public Property LinkFileName() As String
        '******************************************************************************************
        'Description:  Getter for property LinkFileName
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            LinkFileName = mstrLinkFileName
        End Get
        Set(ByVal Value As String)
            mstrLinkFileName = Value
        End Set
    End Property
    Public Property OleObject() As Byte()
        '******************************************************************************************
        'Description:  Getter for property OleObject
        'Returns:      Byte()
        'Parameters:   None
        '****************************************************************************************** 
        Get
            OleObject = mblbOleObject
        End Get
        Set(ByVal Value() As Byte)
            mblbOleObject = Value
        End Set
    End Property

End Class

''' <summary>
''' Consignment details for one document. Save, Retrieve and Delete find the row by company and
''' document number. Save updates the first matching row or inserts one. Each call opens and closes
''' its own connection.
''' </summary>
Public Class clsConsignmentDetails

    '-----------------------------------------------------------------------
    ' PUBLIC PROPERTIES (used by other classes to pass data into this class)
    '-----------------------------------------------------------------------

    ' ConnectString
    ' MaintainerID
    ' Testing
    ' ErrorMessage
    ' Company
    ' DocumentNo
    ' ConsignorLedger
    ' ConsignorAccount
    ' ConsignmentNoteNo
    ' ConfirmationDate
    ' NumberOfPackages

    '-------------------------------------------------------------------------
    ' PRIVATE VARIABLES (not seen by other classes that use this class)
    '-------------------------------------------------------------------------
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mstrCompany As String
    Private mstrDocumentNo As String
    Private mstrConsignorLedger As String
    Private mstrConsignorAccount As String
    Private mstrConsignmentNoteNo As String
    Private mdtConfirmationDate As Date
    Private mintNumberOfPackages As Integer

    ''' <summary>
    ''' Company and DocumentNo select the row. Company, DocumentNo, ConsignorLedger,
    ''' ConsignorAccount and ConsignmentNoteNo must be non-empty and ConfirmationDate must be set,
    ''' or False is returned with a message and nothing is written.
    ''' </summary>
    Public Function Save() As Boolean
        '********************************************************************
        'Description: Save current record. If record does not exist, one is
        '             created.
        'Returns:     True if the record has been saved or false if failed.
        'Parameters:  
        '********************************************************************
        Dim blnResult As Boolean = False
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        '---------------------------------------------------------------
        ' Attempt to load the relevant row from the database using the 
        ' primary key fields.
        '---------------------------------------------------------------
        objDBConnection.ConnectionString = mstrConnection
        ' Outside the Try, so a failure to open raises to the caller and leaves ErrorMessage as it
        ' was.
        objDBConnection.Open()
        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.DOCUMENT_CONSIGNMENT_DETAILS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            ' Nothing becomes "" so both parameters always carry a value.
            objDBCommand.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))

            ' Create empty DB Adapter and DataSet object
            Dim objDBAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As DataSet = New DataSet("dsInsert")

            ' Assign select command to DB adapter and fill the DataSet object
            objDBAdapter.SelectCommand = objDBCommand
            ' Even with no match Fill builds the columns, so the new row below has the table's
            ' full schema.
            objDBAdapter.Fill(objDataSet, "Insert")

            ' Create command builder object to build insert/update commands for us
            Dim objDBCommandBuilder As New SqlClient.SqlCommandBuilder(objDBAdapter)

            ' The connection is disposed when this block exits
            Using objDBInsertConnection As SqlClient.SqlConnection = objDBConnection
                Dim objDataRow As DataRow

                '-------------------------------------------------------------------
                ' If record exists in database, load it into the dataset object,
                ' otherwise add a new row.
                '-------------------------------------------------------------------
                If (objDataSet.Tables(0).Rows.Count = 0) Then
                    objDataRow = objDataSet.Tables(0).NewRow()
                    objDataSet.Tables(0).Rows.Add(objDataRow)
                Else
                    objDataRow = objDataSet.Tables(0).Rows(0)
                End If

                ' The row is already in the table when these checks run. A failure returns before
                ' Update, so the table is not changed. Nothing compares equal to "" and fails as
                ' well.
                If mstrCompany <> "" Then
                    objDataRow("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return blnResult
                End If
                If mstrDocumentNo <> "" Then
                    objDataRow("DOCUMENT_NO") = mstrDocumentNo
                Else
                    mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                    Return blnResult
                End If
                If mstrConsignorLedger <> "" Then
                    objDataRow("CONSIGNOR_LEDGER") = mstrConsignorLedger
                Else
                    mstrErrorMessage = "The property for string field ConsignorLedger cannot be null."
                    Return blnResult
                End If
                If mstrConsignorAccount <> "" Then
                    objDataRow("CONSIGNOR_ACCOUNT") = mstrConsignorAccount
                Else
                    mstrErrorMessage = "The property for string field ConsignorAccount cannot be null."
                    Return blnResult
                End If
                If mstrConsignmentNoteNo <> "" Then
                    objDataRow("CONSIGNMENT_NOTE_NO") = mstrConsignmentNoteNo
                Else
                    mstrErrorMessage = "The property for string field ConsignmentNoteNo cannot be null."
                    Return blnResult
                End If
                ' Nothing for a Date is its default value, so only an unset date is rejected. Any
                ' other date passes.
                If mdtConfirmationDate <> Nothing Then
                    objDataRow("CONFIRMATION_DATE") = mdtConfirmationDate
                Else
                    mstrErrorMessage = "The property for date field ConfirmationDate cannot be null."
                    Return blnResult
                End If
                ' Not validated. Zero and negative counts are written as given.
                objDataRow("NUMBER_OF_PACKAGES") = mintNumberOfPackages

                ' Insert or update the record
                Dim intRows As Integer
                ' Exactly one affected row means saved. Any other count returns False without a
                ' message.
                intRows = objDBAdapter.Update(objDataSet, "Insert")
                If intRows = 1 Then
                    blnResult = True
                End If
            End Using

            ' Ensure that resources used are freed
            objDBAdapter = Nothing
            objDataSet = Nothing
        Catch objException As Exception
            ' The last error replaces any earlier one and is not cleared by later successful
            ' calls.
            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()


        Return blnResult

    End Function

    ''' <summary>
    ''' Set Company and DocumentNo before calling. They select the row to read.
    ''' </summary>
    Public Function Retrieve() As Boolean
        '********************************************************************
        'Description:  Retrieve current record.
        'Returns:      True if successful or false if failed.
        'Parameters:  
        '********************************************************************
        Dim blnResult As Boolean = False
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        objDBConnection.ConnectionString = mstrConnection
        objDBConnection.Open()

        Try
            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.DOCUMENT_CONSIGNMENT_DETAILS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            objDBCommand.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))

            ' Create empty DB Adapter and DataSet object
            Dim objDBAdapter As New SqlClient.SqlDataAdapter
            Dim objDataSet As DataSet = New DataSet("dsLookup")

            ' Assign select command to DB adapter and fill the DataSet object
            objDBAdapter.SelectCommand = objDBCommand
            objDBAdapter.Fill(objDataSet, "Lookup")

            ' Load values only if exactly one record was retrieved
            If objDataSet.Tables(0).Rows.Count = 1 Then
                Dim objDataRow As DataRow
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' Load values from data row into class atributes
                mstrCompany = objDataRow.Item("COMPANY")
                mstrDocumentNo = objDataRow.Item("DOCUMENT_NO")
                mstrConsignorLedger = objDataRow.Item("CONSIGNOR_LEDGER")
                mstrConsignorAccount = objDataRow.Item("CONSIGNOR_ACCOUNT")
                mstrConsignmentNoteNo = objDataRow.Item("CONSIGNMENT_NOTE_NO")
                ' A NULL date or package count cannot convert to Date or Integer. Retrieve then
                ' fails through the Catch, with the string fields above already overwritten.
                mdtConfirmationDate = objDataRow.Item("CONFIRMATION_DATE")
                mintNumberOfPackages = objDataRow.Item("NUMBER_OF_PACKAGES")

                ' Set return value
                blnResult = True
            End If

            ' Ensure that resources used are freed
            objDBAdapter = Nothing
            objDataSet = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()

        Return blnResult
    End Function

    ''' <summary>
    ''' Removes every row for this company and document number and returns how many. 0 also follows
    ''' a caught exception.
    ''' </summary>
    Public Function Delete() As Integer
        '********************************************************************
        'Description:  Delete current record.
        'Returns:      Number of rows processed
        'Parameters:  
        '********************************************************************
        Dim intResult As Integer = 0
        Dim strSQL As String
        Dim objDBConnection As New SqlClient.SqlConnection()

        objDBConnection.ConnectionString = mstrConnection
        ' Opened outside the Try, so a connection failure raises to the caller.
        objDBConnection.Open()

        Try
            strSQL = "DELETE" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.DOCUMENT_CONSIGNMENT_DETAILS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf

            ' Create the DB command object
            Dim objDBCommand As New SqlClient.SqlCommand(strSQL, objDBConnection)
            objDBCommand.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            objDBCommand.Parameters.AddWithValue("@DOCUMENT_NO", If(mstrDocumentNo, ""))

            intResult = objDBCommand.ExecuteNonQuery()

        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objDBConnection.Close()

        Return intResult
    End Function

    Public Property ConnectString() As String
        '******************************************************************************************
        'Description:  Getter for property ConnectString
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property
    Public Property MaintainerID() As Integer
        '******************************************************************************************
        'Description:  Getter for property MaintainerID
        'Returns:      Integer
        'Parameters:   None
        '****************************************************************************************** 
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property
    Public Property Testing() As Boolean
        '******************************************************************************************
        'Description:  Getter for property Testing
        'Returns:      Boolean
        'Parameters:   None
        '****************************************************************************************** 
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property
    Public Property ErrorMessage() As String
        '******************************************************************************************
        'Description:  Getter for property ErrorMessage
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
    Public Property Company() As String
        '******************************************************************************************
        'Description:  Getter for property Company
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property
    Public Property DocumentNo() As String
        '******************************************************************************************
        'Description:  Getter for property DocumentNo
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property
    Public Property ConsignorLedger() As String
        '******************************************************************************************
        'Description:  Getter for property ConsignorLedger
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ConsignorLedger = mstrConsignorLedger
        End Get
        Set(ByVal Value As String)
            mstrConsignorLedger = Value
        End Set
    End Property
    Public Property ConsignorAccount() As String
        '******************************************************************************************
        'Description:  Getter for property ConsignorAccount
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ConsignorAccount = mstrConsignorAccount
        End Get
        Set(ByVal Value As String)
            mstrConsignorAccount = Value
        End Set
    End Property
    Public Property ConsignmentNoteNo() As String
        '******************************************************************************************
        'Description:  Getter for property ConsignmentNoteNo
        'Returns:      String
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ConsignmentNoteNo = mstrConsignmentNoteNo
        End Get
        Set(ByVal Value As String)
            mstrConsignmentNoteNo = Value
        End Set
    End Property
    Public Property ConfirmationDate() As Date
        '******************************************************************************************
        'Description:  Getter for property ConfirmationDate
        'Returns:      Date
        'Parameters:   None
        '****************************************************************************************** 
        Get
            ConfirmationDate = mdtConfirmationDate
        End Get
        Set(ByVal Value As Date)
            mdtConfirmationDate = Value
        End Set
    End Property
    Public Property NumberOfPackages() As Integer
        '******************************************************************************************
        'Description:  Getter for property NumberOfPackages
        'Returns:      Integer
        'Parameters:   None
        '****************************************************************************************** 
        Get
            NumberOfPackages = mintNumberOfPackages
        End Get
        Set(ByVal Value As Integer)
            mintNumberOfPackages = Value
        End Set
    End Property

End Class
