''' <summary>
''' Saves and loads one row of DSDBA.DOC_ITEM_BATCHES, keyed by DocumentNo, ItemId, ReplicaItemSeq
''' and SplitSeqOrder together. This class writes nothing to the console, and its Save returns True
''' or False rather than the key.
''' </summary>
Public Class clsXDocumentItemBatch
    Private mstrConnection As String
    Private mstrErrorMessage As String

    Private mstrDocumentNo As String
    Private mstrItemId As String
    Private mintReplicaItemSeq As Integer
    Private mintSplitSeqOrder As Integer
    Private mstrCompany As String
    Private mdblQuantity As Double
    Private mstrBatchNo As String
    Public Function Save() As Boolean
        'Returns True when the record was written
        Save = False
        Try
            Dim strSQL As String
            'build your SQL carefully this is a lot easier than hacking about strings
            'I thought I'd put in commas separating fields
            'I make a habit of putting the crlf characters before each keyword so that 
            'The SQL is easy to change.
            Dim SqlConnection As New SqlClient.SqlConnection With {
                .ConnectionString = mstrConnection
            }
            ' Open is inside the Try here, so a failure to connect ends up in ErrorMessage and
            ' Save returns False.
            ' Leaving this block by any path, Exit Function included, disposes the connection.
            Using cnInsert As SqlClient.SqlConnection = SqlConnection
            SqlConnection.Open()
            'Firstly check to see if we are updating an existing record
            'this is done by constructing a select on the record, and seeing if the record returns
            strSQL = "SELECT DOCUMENT_NO," & vbNewLine
            strSQL &= " ITEM_ID," & vbNewLine
            strSQL &= " REPLICA_ITEM_SEQ," & vbNewLine
            strSQL &= " SPLIT_SEQ_ORDER," & vbNewLine
            strSQL &= " COMPANY," & vbNewLine
            strSQL &= " QUANTITY," & vbNewLine
            ' The command builder creates its INSERT and UPDATE from this column list, so a column
            ' left out of it is never written.
            strSQL &= " BATCH_NO" & vbNewLine
            strSQL &= " FROM DSDBA.DOC_ITEM_BATCHES" & vbNewLine
            strSQL &= " WHERE DOCUMENT_NO = @document_no" & vbNewLine
            strSQL &= " AND ITEM_ID = @item_id" & vbNewLine
            ' The two integer key parts go straight into the text. For ReplicaItemSeq 3 and
            ' SplitSeqOrder 2 the tail reads "AND REPLICA_ITEM_SEQ = 3" and "AND SPLIT_SEQ_ORDER =
            ' 2".
            strSQL &= " AND REPLICA_ITEM_SEQ = " & mintReplicaItemSeq & vbNewLine
            strSQL &= " AND SPLIT_SEQ_ORDER = " & mintSplitSeqOrder

            Dim sqlSelectCommand As New SqlClient.SqlCommand(strSQL, SqlConnection)
            sqlSelectCommand.Parameters.AddWithValue("@document_no", If(mstrDocumentNo, ""))
            sqlSelectCommand.Parameters.AddWithValue("@item_id", If(mstrItemId, ""))
            Dim sqlDataAdapter As New SqlClient.SqlDataAdapter()
            Dim dsInsert As New DataSet("dsInsert")

            sqlDataAdapter.SelectCommand = sqlSelectCommand
            ' Fill creates the columns even with no match, so NewRow below has them all.
            sqlDataAdapter.Fill(dsInsert, "Insert")

            Dim drInsert As DataRow

            'Always use a command builder with a data adapter.
            'If you register the command builder here, you can simply
            'modify the dataset and call update. The command builder will 
            'automagically write the insert, modify and add statements.
            Dim cmb As New SqlClient.SqlCommandBuilder(sqlDataAdapter)

            Dim intInsProcessed As Integer

                If dsInsert.Tables(0).Rows.Count = 0 Then
                    'No record - add a new one.
                    drInsert = dsInsert.Tables(0).NewRow
                    dsInsert.Tables(0).Rows.Add(drInsert)

                    ' Key columns are checked and set only for a new row. An existing row found by
                    ' the key keeps its key values as they are.
                    If Not (mstrDocumentNo = "") Then
                        drInsert("document_no") = mstrDocumentNo
                    Else
                        mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                        Exit Function
                    End If

                    If Not (mstrItemId = "") Then
                        drInsert("item_id") = mstrItemId
                    Else
                        mstrErrorMessage = "The property for string field ItemId cannot be null."
                        Exit Function
                    End If

                    ' ReplicaItemSeq is written without a check, so 0 is accepted here, while
                    ' SplitSeqOrder must be non-zero.
                    drInsert("replica_item_seq") = mintReplicaItemSeq

                    If Not (mintSplitSeqOrder = 0) Then
                        drInsert("split_seq_order") = mintSplitSeqOrder
                    Else
                        mstrErrorMessage = "The property for integer field SplitSeqOrder cannot be zero."
                        Exit Function
                    End If
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' Company is required on both paths, so an update is also refused when Company is
                ' empty or unset. Nothing = "" is True in Visual Basic, so Nothing fails the same
                ' way as "".
                If Not (mstrCompany = "") Then
                    drInsert("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If

                ' This column is always written, so an unset Quantity is stored as 0.
                drInsert("quantity") = mdblQuantity

                If Not (mstrBatchNo = "") Then
                    drInsert("batch_no") = mstrBatchNo
                Else
                    ' An empty or unset BatchNo is stored as NULL.
                    drInsert("batch_no") = DBNull.Value
                End If

                'the update method returns an integer showing number of records updated
                'hopefully it will be 1.
                intInsProcessed = sqlDataAdapter.Update(dsInsert, "Insert")
                ' Only exactly one affected row counts as saved.
                If (intInsProcessed = 1) Then
                    Save = True
                End If
            sqlDataAdapter = Nothing
            dsInsert = Nothing
            SqlConnection.Close()
            End Using

        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches all four key parts. Otherwise the fields are
    ''' left as they were.
    ''' </summary>
    Public Function Retrieve() As Boolean
        'Retrieve the record specified by primary key.
        Retrieve = False
        Try
            Dim strSQL As String
            'build your SQL carefully this is a lot easier than hacking about strings
            'I thought I'd put in commas separating fields
            'I make a habit of putting the crlf characters before each keyword so that 
            'The SQL is easy to change.
            Dim SqlConnection As New SqlClient.SqlConnection With {
                .ConnectionString = mstrConnection
            }
            Using cnLookup As SqlClient.SqlConnection = SqlConnection
            SqlConnection.Open()
            strSQL = "SELECT DOCUMENT_NO," & vbNewLine
            strSQL &= " ITEM_ID," & vbNewLine
            strSQL &= " REPLICA_ITEM_SEQ," & vbNewLine
            strSQL &= " SPLIT_SEQ_ORDER," & vbNewLine
            strSQL &= " COMPANY," & vbNewLine
            strSQL &= " QUANTITY," & vbNewLine
            strSQL &= " BATCH_NO" & vbNewLine
            strSQL &= " FROM DSDBA.DOC_ITEM_BATCHES" & vbNewLine
            strSQL &= " WHERE DOCUMENT_NO = @document_no" & vbNewLine
            strSQL &= " AND ITEM_ID = @item_id" & vbNewLine
            strSQL &= " AND REPLICA_ITEM_SEQ = " & mintReplicaItemSeq & vbNewLine
            strSQL &= " AND SPLIT_SEQ_ORDER = " & mintSplitSeqOrder

            Dim sqlSelectCommand As New SqlClient.SqlCommand(strSQL, SqlConnection)
            sqlSelectCommand.Parameters.AddWithValue("@document_no", If(mstrDocumentNo, ""))
            sqlSelectCommand.Parameters.AddWithValue("@item_id", If(mstrItemId, ""))
            Dim sqlDataAdapter As New SqlClient.SqlDataAdapter()
            Dim dsLookup As New DataSet("dsLookup")

            sqlDataAdapter.SelectCommand = sqlSelectCommand
            sqlDataAdapter.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

                ' The SELECT names its columns in upper case. DataRow lookup ignores case when
                ' there is no exact match, so these lower-case names still resolve, here and in
                ' Save.
                mstrDocumentNo = drLookup("document_no") 'primary
                mstrItemId = drLookup("item_id") 'primary
                mintReplicaItemSeq = drLookup("replica_item_seq") 'primary
                mintSplitSeqOrder = drLookup("split_seq_order") 'primary
                ' company is read without a NULL check, so a NULL there fails the conversion and
                ' is reported through ErrorMessage.
                mstrCompany = drLookup("company")
                ' A NULL quantity or batch_no leaves the previous value in place rather than
                ' clearing it.
                If Not drLookup.IsNull("quantity") Then mdblQuantity = drLookup("quantity")
                If Not drLookup.IsNull("batch_no") Then mstrBatchNo = drLookup("batch_no")
                Retrieve = True
            End If

            sqlDataAdapter = Nothing
            dsLookup = Nothing
            SqlConnection.Close()
            End Using

        Catch e As Exception
            mstrErrorMessage = e.Message
        End Try
    End Function

#Region " Class Properties"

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

    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property

    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property

    Public Property ReplicaItemSeq() As Integer
        Get
            ReplicaItemSeq = mintReplicaItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintReplicaItemSeq = Value
        End Set
    End Property

    Public Property SplitSeqOrder() As Integer
        Get
            SplitSeqOrder = mintSplitSeqOrder
        End Get
        Set(ByVal Value As Integer)
            mintSplitSeqOrder = Value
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

    Public Property Quantity() As Double
        Get
            Quantity = mdblQuantity
        End Get
        Set(ByVal Value As Double)
            mdblQuantity = Value
        End Set
    End Property

    Public Property BatchNo() As String
        Get
            BatchNo = mstrBatchNo
        End Get
        Set(ByVal Value As String)
            mstrBatchNo = Value
        End Set
    End Property

#End Region
End Class
