' Maps one row of DSDBA.GENERIC_ITEMS, keyed by company and item type, onto string fields exposed
' through properties, and moves that row to and from SQL Server. Callers set ConnectString,
' Company and ItemType first. Retrieve then loads the row into the fields, Save writes the fields
' back as an insert or an update, Delete removes the row, Copy duplicates it under another item
' type, and CopyItems duplicates the matching DSDBA.ITEM_COMPONENTS rows. Each method opens its
' own connection and builds the same parameterized company and item-type filter. It reports
' failure through a False or zero result plus a text in ErrorMessage rather than by throwing.
' Strict checking is off, which lets Retrieve assign DataRow column values straight into String
' fields.
Option Strict Off
Option Explicit On

Public Class clsGenericItem

    ''' <summary>
    ''' Connection string that every method reads to open a fresh SqlConnection; nothing checks that
    ''' it has been set before use.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' Last failure text, written by the methods on a validation failure or a caught exception; no
    ''' method clears it, so it is only meaningful after a False or zero result.
    ''' </summary>
    Private mstrErrorMessage As String
    
    ''' <summary>
    ''' Together with mstrCompany this forms the key in every WHERE clause; a Nothing value is sent
    ''' as an empty string parameter, so it matches no normal row.
    ''' </summary>
    Private mstrItemType As String
    Private mstrCompany As String
    Private mstrDescription As String
    Private mstrDescFromMaster As String
    ''' <summary>
    ''' Save requires a value here, while Copy ignores it and writes "A" on every row it creates.
    ''' </summary>
    Private mstrStatus As String
    Private mstrTaxCode As String
    Private mstrUomCode As String
    Private mstrUomGroup As String
    Private mstrNominalMask As String
    ''' <summary>
    ''' From here down every field is optional: Save writes an empty or Nothing value as DBNull, and
    ''' Retrieve turns a NULL column back into Nothing.
    ''' </summary>
    Private mstrAccountMask As String
    Private mstrPaNominalMask As String
    Private mstrPaAccountMask As String
    Private mstrCosNominalMask As String
    Private mstrCosAccountMask As String
    Private mstrCommodityCode As String
    Private mstrTextField1 As String
    Private mstrTextField2 As String
    Private mstrTextField3 As String

#Region " Class Methods "

    ''' <summary>
    ''' Reads the row for the current key, edits it in place or adds a new one, and lets a
    ''' SqlCommandBuilder generate the INSERT or UPDATE that the adapter then runs. A missing
    ''' required field returns False with a message before anything is written; otherwise the result
    ''' is True only when Update reports exactly one row written.
    ''' </summary>
    Public Function Save() As Boolean
        Save = False
        Dim sqlConnection As System.Data.SqlClient.SqlConnection = Nothing
        Try
            Dim iUpdateCount As Integer
            Dim sSQL As String
            Dim sqlcSave As System.Data.SqlClient.SqlCommand
            Dim sqldaSave As System.Data.SqlClient.SqlDataAdapter
            Dim sqlobUpdate As System.Data.SqlClient.SqlCommandBuilder
            Dim dsInsert As DataSet
            Dim drInsert As DataRow
            sqlConnection = New System.Data.SqlClient.SqlConnection
            sqlConnection.ConnectionString = Me.ConnectString
            sqlConnection.Open()

            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.GENERIC_ITEMS" & vbNewLine
            sSQL &= " WHERE COMPANY = @COMPANY" & vbNewLine
            sSQL &= " AND ITEM_TYPE = @ITEM_TYPE"

            sqlcSave = New System.Data.SqlClient.SqlCommand(sSQL, sqlConnection)
            sqlcSave.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            sqlcSave.Parameters.AddWithValue("@ITEM_TYPE", If(mstrItemType, ""))
            sqldaSave = New System.Data.SqlClient.SqlDataAdapter
            dsInsert = New DataSet("dsInsert")

            sqldaSave.SelectCommand = sqlcSave
            ' Fill loads the existing row, if any, and with it the table's column schema, so
            ' NewRow below gets every column even when nothing matched.
            sqldaSave.Fill(dsInsert, "Insert")

            ' The builder attaches itself to the adapter and derives INSERT and UPDATE commands
            ' from the SELECT when Update runs, so it must exist before Update; updating an
            ' existing row needs a primary key or unique column the builder can find.
            sqlobUpdate = New System.Data.SqlClient.SqlCommandBuilder(sqldaSave)

            ' Leaving this block disposes the connection, including on the early Return False
            ' paths below.
            Using sqlConnection
                If dsInsert.Tables(0).Rows.Count = 0 Then 'If no record was found then this is an add otherwise it is an edit
                    drInsert = dsInsert.Tables(0).NewRow
                    ' The new row is added to the table before its fields are filled; if a later
                    ' check returns False, Update is never called and the half-filled row is
                    ' discarded with the DataSet.
                    dsInsert.Tables(0).Rows.Add(drInsert)
                    ' In VB a String that is Nothing compares equal to an empty string, so these
                    ' checks reject both. Company and item type are written only on a new row
                    ' because an existing row already matched them.
                    If mstrItemType <> "" Then
                        drInsert("ITEM_TYPE") = mstrItemType
                    Else
                        mstrErrorMessage = "The property for string field ItemType cannot be null."
                        Return False
                    End If
                    If mstrCompany <> "" Then
                        drInsert("COMPANY") = mstrCompany
                    Else
                        mstrErrorMessage = "The property for string field Company cannot be null."
                        Return False
                    End If
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' Required fields are checked in this order: Description, DescFromMaster, Status,
                ' TaxCode, UomCode, UomGroup and NominalMask. The first empty one sets
                ' ErrorMessage and stops the save, so each call reports only one problem.
                If mstrDescription <> "" Then
                    drInsert("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return False
                End If

                If mstrDescFromMaster <> "" Then
                    drInsert("DESC_FROM_MASTER") = mstrDescFromMaster
                Else
                    mstrErrorMessage = "The property for string field DescFromMaster cannot be null."
                    Return False
                End If

                If mstrStatus <> "" Then
                    drInsert("STATUS") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Return False
                End If

                If mstrTaxCode <> "" Then
                    drInsert("TAX_CODE") = mstrTaxCode
                Else
                    mstrErrorMessage = "The property for string field TaxCode cannot be null."
                    Return False
                End If

                If mstrUomCode <> "" Then
                    drInsert("UOM_CODE") = mstrUomCode
                Else
                    mstrErrorMessage = "The property for string field UomCode cannot be null."
                    Return False
                End If

                If mstrUomGroup <> "" Then
                    drInsert("UOM_GROUP") = mstrUomGroup
                Else
                    mstrErrorMessage = "The property for string field UomGroup cannot be null."
                    Return False
                End If

                If mstrNominalMask <> "" Then
                    drInsert("NOMINAL_MASK") = mstrNominalMask
                Else
                    mstrErrorMessage = "The property for string field NominalMask cannot be null."
                    Return False
                End If

                ' An empty or Nothing value is stored as DBNull, so an empty string can never be
                ' stored in these columns through Save.
                If mstrAccountMask <> "" Then
                    drInsert("ACCOUNT_MASK") = mstrAccountMask
                Else
                    drInsert("ACCOUNT_MASK") = System.DBNull.Value
                End If

                If mstrPaNominalMask <> "" Then
                    drInsert("PA_NOMINAL_MASK") = mstrPaNominalMask
                Else
                    drInsert("PA_NOMINAL_MASK") = System.DBNull.Value
                End If

                If mstrPaAccountMask <> "" Then
                    drInsert("PA_ACCOUNT_MASK") = mstrPaAccountMask
                Else
                    drInsert("PA_ACCOUNT_MASK") = System.DBNull.Value
                End If

                If mstrCosNominalMask <> "" Then
                    drInsert("COS_NOMINAL_MASK") = mstrCosNominalMask
                Else
                    drInsert("COS_NOMINAL_MASK") = System.DBNull.Value
                End If

                If mstrCosAccountMask <> "" Then
                    drInsert("COS_ACCOUNT_MASK") = mstrCosAccountMask
                Else
                    drInsert("COS_ACCOUNT_MASK") = System.DBNull.Value
                End If

                If mstrCommodityCode <> "" Then
                    drInsert("COMMODITY_CODE") = mstrCommodityCode
                Else
                    drInsert("COMMODITY_CODE") = System.DBNull.Value
                End If

                If mstrTextField1 <> "" Then
                    drInsert("TEXT_FIELD_1") = mstrTextField1
                Else
                    drInsert("TEXT_FIELD_1") = System.DBNull.Value

                End If

                If mstrTextField2 <> "" Then
                    drInsert("TEXT_FIELD_2") = mstrTextField2
                Else
                    drInsert("TEXT_FIELD_2") = System.DBNull.Value

                End If

                If mstrTextField3 <> "" Then
                    drInsert("TEXT_FIELD_3") = mstrTextField3
                Else
                    drInsert("TEXT_FIELD_3") = System.DBNull.Value

                End If
              
                ' Update runs the builder's INSERT for an added row or its UPDATE for a modified
                ' one. For example, with one matching row the count is 1 and Save returns True;
                ' any other count leaves Save False without setting ErrorMessage.
                iUpdateCount = sqldaSave.Update(dsInsert, "Insert")
                If iUpdateCount = 1 Then
                    Save = True
                End If
                'Close the connection
            End Using

            sqldaSave = Nothing
            dsInsert = Nothing
            sqlConnection.Close()
        Catch e As Exception
            ' Database and conversion errors all land here: the text goes to ErrorMessage and the
            ' method returns the False it started with.
            mstrErrorMessage = e.Message
            If sqlConnection IsNot Nothing Then sqlConnection.Close()
        End Try
    End Function

    ''' <summary>
    ''' Duplicates every GENERIC_ITEMS row matching the current key into a new row with ITEM_TYPE
    ''' set to strToNewItemType and STATUS set to "A"; every other column is copied from the source
    ''' row. The object's fields only supply the key and are not changed. The result is True only
    ''' when the adapter reports exactly one row inserted.
    ''' </summary>
    Public Function Copy(ByVal strToNewItemType As String) As Boolean
        Copy = False
        Dim sqlConnection As System.Data.SqlClient.SqlConnection = Nothing
        Try
            Dim iCounter As Integer
            Dim iUpdateCount As Integer
            Dim sSQL As String
            Dim sqlcSave As System.Data.SqlClient.SqlCommand
            Dim sqldaSave As System.Data.SqlClient.SqlDataAdapter
            Dim sqlobUpdate As System.Data.SqlClient.SqlCommandBuilder
            Dim dsLookup As DataSet
            Dim drLookup As DataRow
            Dim drInsert As DataRow
            sqlConnection = New System.Data.SqlClient.SqlConnection
            sqlConnection.ConnectionString = Me.ConnectString
            sqlConnection.Open()
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.GENERIC_ITEMS" & vbNewLine
            sSQL &= " WHERE COMPANY = @COMPANY" & vbNewLine
            sSQL &= " AND ITEM_TYPE = @ITEM_TYPE"
            sqlcSave = New System.Data.SqlClient.SqlCommand(sSQL, sqlConnection)
            sqlcSave.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            sqlcSave.Parameters.AddWithValue("@ITEM_TYPE", If(mstrItemType, ""))
            sqldaSave = New System.Data.SqlClient.SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            sqldaSave.SelectCommand = sqlcSave
            sqldaSave.Fill(dsLookup, "Lookup")
            ' The builder supplies the INSERT command that Update uses for the rows added in the
            ' loop.
            sqlobUpdate = New System.Data.SqlClient.SqlCommandBuilder(sqldaSave)

            Using sqlConnection
                ' The To bound is evaluated once when the loop starts, so rows added inside the
                ' loop are not copied again. With two matching rows, the table grows to four and
                ' only the two added rows are inserted.
                For iCounter = 0 To dsLookup.Tables(0).Rows.Count - 1
                    drLookup = dsLookup.Tables(0).Rows(iCounter)
                    drInsert = dsLookup.Tables(0).NewRow
                    ' ItemArray copies every column value, including COMPANY, so the copy stays in
                    ' the same company before ITEM_TYPE and STATUS are overwritten.
                    drInsert.ItemArray = drLookup.ItemArray
                    drInsert("ITEM_TYPE") = strToNewItemType
                    drInsert("STATUS") = "A"
                    dsLookup.Tables(0).Rows.Add(drInsert)
                Next

                ' Filled rows are Unchanged, so Update sends only the added copies as INSERTs; no
                ' matching rows gives a count of 0, and Copy returns False without an error
                ' message.
                iUpdateCount = sqldaSave.Update(dsLookup, "Lookup")
            End Using
            If iUpdateCount = 1 Then Copy = True
            sqldaSave = Nothing
            dsLookup = Nothing
            sqlConnection.Close()
        Catch e As Exception
            mstrErrorMessage = e.Message
            If sqlConnection IsNot Nothing Then sqlConnection.Close()
        End Try
    End Function


    ''' <summary>
    ''' Removes the GENERIC_ITEMS rows for the current key and returns how many were deleted. A
    ''' result of 0 means either that nothing matched or that the command failed; only a failure
    ''' sets ErrorMessage.
    ''' </summary>
    Public Function Delete() As Integer
        Delete = 0
        Dim sSQL As String
        Dim sqlConnection As System.Data.SqlClient.SqlConnection
        Dim sqlcDelete As System.Data.SqlClient.SqlCommand
        sqlConnection = New System.Data.SqlClient.SqlConnection
        sqlConnection.ConnectionString = Me.ConnectString
        ' The connection is opened outside the Try, so a bad connection string or an unreachable
        ' server throws to the caller instead of setting ErrorMessage.
        sqlConnection.Open()
        Try
            sSQL = "DELETE" & vbNewLine
            sSQL &= " FROM DSDBA.GENERIC_ITEMS" & vbNewLine
            sSQL &= " WHERE COMPANY = @COMPANY" & vbNewLine
            sSQL &= " AND ITEM_TYPE = @ITEM_TYPE"

            sqlcDelete = New System.Data.SqlClient.SqlCommand(sSQL, sqlConnection)
            sqlcDelete.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            sqlcDelete.Parameters.AddWithValue("@ITEM_TYPE", If(mstrItemType, ""))
            Delete = sqlcDelete.ExecuteNonQuery
        Catch e As Exception
            mstrErrorMessage = e.Message

        End Try
        ' Reached after both a successful delete and a caught error, so the connection is closed
        ' in either case.
        sqlConnection.Close()
    End Function

    Public Function ItemExists() As Boolean

    End Function

    ''' <summary>
    ''' Copies each ITEM_COMPONENTS row for the current key to a new row whose ITEM_TYPE is
    ''' strToNewID. Only COMPANY, COMPONENT_ID, SEQNO, STEM_VALUE and QUANTITY are copied; any other
    ''' column keeps the DataTable's default. Returns True when the inserted count equals the source
    ''' count, which includes the case of no components at all.
    ''' </summary>
    Public Function CopyItems(ByVal strToNewID As String) As Boolean
        Dim sSQL As String
        Dim iCounter As Integer
        Dim iUpdateCount As Integer
        Dim iUpdateCounter As Integer
        Dim iRecordCount As Integer = 0
        CopyItems = False
        Dim sqlConnection As System.Data.SqlClient.SqlConnection
        Dim sqldaSave As System.Data.SqlClient.SqlDataAdapter
        Dim sqlobUpdate As System.Data.SqlClient.SqlCommandBuilder
        Dim drLookup As DataRow
        Dim drInsert As DataRow

        Try
            sqlConnection = New System.Data.SqlClient.SqlConnection
            sqlConnection.ConnectionString = Me.ConnectString
            sqlConnection.Open()
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.ITEM_COMPONENTS" & vbNewLine
            sSQL &= " WHERE COMPANY = @COMPANY" & vbNewLine
            sSQL &= " AND ITEM_TYPE = @ITEM_TYPE"
            Dim sqlcSave As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand(sSQL, sqlConnection)
            sqlcSave.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            sqlcSave.Parameters.AddWithValue("@ITEM_TYPE", If(mstrItemType, ""))
            sqldaSave = New System.Data.SqlClient.SqlDataAdapter
            Dim dsLookup As DataSet = New DataSet("dsLookup")
            sqldaSave.SelectCommand = sqlcSave
            sqldaSave.Fill(dsLookup, "Lookup")
            sqlobUpdate = New System.Data.SqlClient.SqlCommandBuilder(sqldaSave)

            Using sqlConnection
                ' The count is taken before the loop, so the new rows appended below are not
                ' revisited.
                iRecordCount = dsLookup.Tables(0).Rows.Count
                For iCounter = 0 To iRecordCount - 1
                    drLookup = dsLookup.Tables(0).Rows(iCounter)
                    drInsert = dsLookup.Tables(0).NewRow
                    drInsert("ITEM_TYPE") = strToNewID
                    drInsert("COMPANY") = drLookup("COMPANY")
                    drInsert("COMPONENT_ID") = drLookup("COMPONENT_ID")
                    drInsert("SEQNO") = drLookup("SEQNO")
                    drInsert("STEM_VALUE") = drLookup("STEM_VALUE")
                    drInsert("QUANTITY") = drLookup("QUANTITY")
                    dsLookup.Tables(0).Rows.Add(drInsert)
                    ' Update runs once per pass, and each call inserts only the newly added row
                    ' and accepts it, so earlier copies are not sent again. For example, three
                    ' components give three calls each returning 1, so iUpdateCount is 3, equal to
                    ' iRecordCount, and the result is True. An exception part-way does not undo
                    ' the inserts already made.
                    iUpdateCounter = sqldaSave.Update(dsLookup, "Lookup")
                    iUpdateCount = iUpdateCount + iUpdateCounter

                Next iCounter
            End Using

            If iUpdateCount = iRecordCount Then
                CopyItems = True
            End If
            sqldaSave = Nothing
            dsLookup = Nothing
            sqlConnection.Close()

        Catch e As Exception
            mstrErrorMessage = e.Message
            If sqlConnection IsNot Nothing Then sqlConnection.Close()

        End Try

    End Function


    ''' <summary>
    ''' Loads the fields from the GENERIC_ITEMS row for the current key. Only exactly one match
    ''' counts: with zero rows every field is left untouched and the method returns False without
    ''' setting ErrorMessage.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim sSQL As String
        Dim sqlConnection As System.Data.SqlClient.SqlConnection
        Dim sqlcRetrieve As System.Data.SqlClient.SqlCommand
        Dim sqldaRetrieve As System.Data.SqlClient.SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLookup As DataRow
        
        Try
            sqlConnection = New System.Data.SqlClient.SqlConnection
            sqlConnection.ConnectionString = Me.ConnectString
            sqlConnection.Open()
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.GENERIC_ITEMS" & vbNewLine
            sSQL &= " WHERE COMPANY = @COMPANY" & vbNewLine
            sSQL &= " AND ITEM_TYPE = @ITEM_TYPE"
            sqlcRetrieve = New System.Data.SqlClient.SqlCommand(sSQL, sqlConnection)
            sqlcRetrieve.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            sqlcRetrieve.Parameters.AddWithValue("@ITEM_TYPE", If(mstrItemType, ""))
            sqldaRetrieve = New System.Data.SqlClient.SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            sqldaRetrieve.SelectCommand = sqlcRetrieve
            sqldaRetrieve.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                ' Required columns are assigned directly and converted from Object to String
                ' implicitly. A NULL in any of them raises a cast error that the Catch turns into
                ' ErrorMessage, and the fields assigned before it stay overwritten.
                mstrItemType = drLookup("ITEM_TYPE")
                mstrCompany = drLookup("COMPANY")
                mstrDescription = drLookup("DESCRIPTION")
                mstrDescFromMaster = drLookup("DESC_FROM_MASTER")
                mstrStatus = drLookup("STATUS")
                mstrTaxCode = drLookup("TAX_CODE")
                mstrUomCode = drLookup("UOM_CODE")
                mstrUomGroup = drLookup("UOM_GROUP")
                mstrNominalMask = drLookup("NOMINAL_MASK")
                ' A NULL column leaves the field as Nothing, so no value from an earlier item is
                ' kept.
                mstrAccountMask = Nothing
                mstrPaNominalMask = Nothing
                mstrPaAccountMask = Nothing
                mstrCosNominalMask = Nothing
                mstrCosAccountMask = Nothing
                mstrCommodityCode = Nothing
                mstrTextField1 = Nothing
                mstrTextField2 = Nothing
                mstrTextField3 = Nothing
                If Not drLookup.IsNull("ACCOUNT_MASK") Then
                    mstrAccountMask = drLookup("ACCOUNT_MASK")
                End If
                If Not drLookup.IsNull("PA_NOMINAL_MASK") Then
                    mstrPaNominalMask = drLookup("PA_NOMINAL_MASK")
                End If
                If Not drLookup.IsNull("PA_ACCOUNT_MASK") Then
                    mstrPaAccountMask = drLookup("PA_ACCOUNT_MASK")
                End If
                If Not drLookup.IsNull("COS_NOMINAL_MASK") Then
                    mstrCosNominalMask = drLookup("COS_NOMINAL_MASK")
                End If
                If Not drLookup.IsNull("COS_ACCOUNT_MASK") Then
                    mstrCosAccountMask = drLookup("COS_ACCOUNT_MASK")
                End If
                If Not drLookup.IsNull("COMMODITY_CODE") Then
                    mstrCommodityCode = drLookup("COMMODITY_CODE")
                End If
                If Not drLookup.IsNull("TEXT_FIELD_1") Then
                    mstrTextField1 = drLookup("TEXT_FIELD_1")
                End If
                If Not drLookup.IsNull("TEXT_FIELD_2") Then
                    mstrTextField2 = drLookup("TEXT_FIELD_2")
                End If
                If Not drLookup.IsNull("TEXT_FIELD_3") Then
                    mstrTextField3 = drLookup("TEXT_FIELD_3")
                End If
                Retrieve = True
            End If
            sqldaRetrieve = Nothing
            dsLookup = Nothing
            sqlConnection.Close()
        Catch e As Exception
            mstrErrorMessage = e.Message
            If sqlConnection IsNot Nothing Then sqlConnection.Close()
        End Try
    End Function

#End Region

#Region " Class Properties "

    ''' <summary>
    ''' Must be set before any method is called; each method reads it once to open its own
    ''' connection.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' Methods write this only on failure, so a caller can clear it before a call to tell a new
    ''' message from an old one.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' Forms the key together with Company; changing it after Retrieve makes Save, Delete and Copy
    ''' act on a different row.
    ''' </summary>
    Public Property ItemType() As String
        Get
            ItemType = mstrItemType
        End Get
        Set(ByVal Value As String)
            mstrItemType = Value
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

    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property DescFromMaster() As String
        Get
            DescFromMaster = mstrDescFromMaster
        End Get
        Set(ByVal Value As String)
            mstrDescFromMaster = Value
        End Set
    End Property

    ''' <summary>
    ''' Save rejects an empty value, and Copy sets "A" on the rows it creates whatever this holds.
    ''' </summary>
    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property

    Public Property TaxCode() As String
        Get
            TaxCode = mstrTaxCode
        End Get
        Set(ByVal Value As String)
            mstrTaxCode = Value
        End Set
    End Property

    Public Property UomCode() As String
        Get
            UomCode = mstrUomCode
        End Get
        Set(ByVal Value As String)
            mstrUomCode = Value
        End Set
    End Property

    Public Property UomGroup() As String
        Get
            UomGroup = mstrUomGroup
        End Get
        Set(ByVal Value As String)
            mstrUomGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' Last of the fields Save requires; Save returns False with a message while it is empty or
    ''' Nothing.
    ''' </summary>
    Public Property NominalMask() As String
        Get
            NominalMask = mstrNominalMask
        End Get
        Set(ByVal Value As String)
            mstrNominalMask = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional: an empty or Nothing value is saved as NULL, and a NULL column reads back as
    ''' Nothing.
    ''' </summary>
    Public Property AccountMask() As String
        Get
            AccountMask = mstrAccountMask
        End Get
        Set(ByVal Value As String)
            mstrAccountMask = Value
        End Set
    End Property

    Public Property PaNominalMask() As String
        Get
            PaNominalMask = mstrPaNominalMask
        End Get
        Set(ByVal Value As String)
            mstrPaNominalMask = Value
        End Set
    End Property

    Public Property PaAccountMask() As String
        Get
            PaAccountMask = mstrPaAccountMask
        End Get
        Set(ByVal Value As String)
            mstrPaAccountMask = Value
        End Set
    End Property

    Public Property CosNominalMask() As String
        Get
            CosNominalMask = mstrCosNominalMask
        End Get
        Set(ByVal Value As String)
            mstrCosNominalMask = Value
        End Set
    End Property

    Public Property CosAccountMask() As String
        Get
            CosAccountMask = mstrCosAccountMask
        End Get
        Set(ByVal Value As String)
            mstrCosAccountMask = Value
        End Set
    End Property

    Public Property CommodityCode() As String
        Get
            CommodityCode = mstrCommodityCode
        End Get
        Set(ByVal Value As String)
            mstrCommodityCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional like the masks; the same NULL and Nothing mapping applies to TextField2 and
    ''' TextField3.
    ''' </summary>
    Public Property TextField1() As String
        Get
            TextField1 = mstrTextField1
        End Get
        Set(ByVal Value As String)
            mstrTextField1 = Value
        End Set
    End Property

    Public Property TextField2() As String
        Get
            TextField2 = mstrTextField2
        End Get
        Set(ByVal Value As String)
            mstrTextField2 = Value
        End Set
    End Property

    Public Property TextField3() As String
        Get
            TextField3 = mstrTextField3
        End Get
        Set(ByVal Value As String)
            mstrTextField3 = Value
        End Set
    End Property


#End Region

End Class
