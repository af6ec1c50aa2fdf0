' Maintains one row of DSDBA.ATTRIBUTE_ENTRIES; the pair entry_code and attribute_code identifies
' the row, which carries a description. Callers set ConnectString and both codes. Save then
' inserts or updates the row, Retrieve loads its description, Delete removes it, and
' AttrributeEntryInUse counts references to the pair in other tables. Each method opens its own
' SqlConnection inside its Try, so connection failures are caught like any other: the text goes to
' ErrorMessage, is echoed to the console when Testing is set, and the method returns False or 0.
' Every query sends an unset code as an empty string.
Imports System.Data.SqlClient
Public Class clsTaltavelAttributeEntry

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Holds the last caught error or validation message. These methods never clear it, so a value
    ''' left from an earlier call can remain.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' EntryCode and AttributeCode together form the key that every query filters on.
    ''' </summary>
    Private mstrEntryCode As String
    Private mstrAttributeCode As String
    Private mstrDescription As String

    ''' <summary>
    ''' Returns True only when Update reports exactly one row written. Validation failures and
    ''' caught exceptions leave the Boolean default, False.
    ''' </summary>
    Public Function Save() as boolean

        Dim inti As Integer
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.ATTRIBUTE_ENTRIES" & vbNewLine
            strSQL = strSQL & " WHERE entry_code = @entry_code" & vbNewLine
            strSQL = strSQL & " AND attribute_code = @attribute_code" & vbNewLine

            Dim sqlInsert As New SqlCommand(strSQL, sqlConnect)
            sqlInsert.Parameters.AddWithValue("@entry_code", If(mstrEntryCode, ""))
            sqlInsert.Parameters.AddWithValue("@attribute_code", If(mstrAttributeCode, ""))
            Dim sdaInsert As New SqlDataAdapter
            Dim dstInsert As New DataSet("dsInsert")
            sdaInsert.SelectCommand = sqlInsert
        
            ' Fill runs before the field checks below, so a missing code still costs one lookup
            ' round trip before Save rejects it.
            sdaInsert.Fill(dstInsert, "Insert")
        
            Dim drwInsert As DataRow
            Dim sqlbInsert As SqlCommandBuilder

            ' The builder derives the INSERT and UPDATE statements that Update runs from the
            ' SELECT * above.
            sqlbInsert = New SqlCommandBuilder(sdaInsert)

            Using sqlConnect
                ' An empty result means a new pair, so the added row becomes an INSERT. Otherwise
                ' the found row becomes an UPDATE, and its description is overwritten.
                If dstInsert.Tables(0).Rows.Count = 0 Then
                    drwInsert = dstInsert.Tables(0).NewRow
                    dstInsert.Tables(0).Rows.Add(drwInsert)
                Else
                    drwInsert = dstInsert.Tables(0).Rows.Item(0)
                End If
        
                ' All three fields are required. Nothing compares equal to "" in VB, so an unset
                ' or empty value makes Save exit with False before writing, and the Using block
                ' still disposes the connection.
                If mstrEntryCode <> "" Then
                    drwInsert("entry_code") = mstrEntryCode
                Else
                    mstrErrorMessage = "The property for string field EntryCode cannot be null."
                    Exit Function
                End If

                If mstrAttributeCode <> "" Then
                    drwInsert("attribute_code") = mstrAttributeCode
                Else
                    mstrErrorMessage = "The property for string field AttributeCode cannot be null."
                    Exit Function
                End If

                If mstrDescription <> "" Then
                    drwInsert("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Exit Function
                End If

                ' Update returns the number of rows written, so 1 means the single insert or
                ' update went through.
                inti = sdaInsert.Update(dstInsert, "Insert")

                ' Checks if record is inserted successfully.If it is inserted -intrecords=1
        
                If inti = 1 Then
                    Save = True
                End If
        
            End Using ' sqlConnect
        
            sdaInsert = nothing
            dstInsert = Nothing

        Catch e As Exception

            mstrErrorMessage = e.Message
            If mblnTesting =  True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        ' The Using block may already have disposed the connection by here. Close covers paths
        ' that left the Try before reaching it, such as a failed Open or Fill.
        sqlConnect.Close()
    
    End Function

    ''' <summary>
    ''' Needs both codes set and loads the row only when exactly one matches. Otherwise it returns
    ''' False and the fields keep their values.
    ''' </summary>
    Public Function Retrieve() as boolean

        Retrieve = False
    
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.ATTRIBUTE_ENTRIES" & vbNewLine
            strSQL = strSQL & " WHERE entry_code = @entry_code" & vbNewLine
            strSQL = strSQL & " AND attribute_code = @attribute_code" & vbNewLine

            Dim sqlLookup As New SqlCommand(strSQL, sqlConnect)
            sqlLookup.Parameters.AddWithValue("@entry_code", If(mstrEntryCode, ""))
            sqlLookup.Parameters.AddWithValue("@attribute_code", If(mstrAttributeCode, ""))
            Dim sdaLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")
            Dim drwLookup As DataRow

            sdaLookup.SelectCommand = sqlLookup
            sdaLookup.Fill(dstLookup, "Lookup")
        
            If dstLookup.Tables(0).Rows.Count = 1 then
                drwLookup = dstLookup.Tables(0).Rows(0)
                mstrEntryCode = drwLookup("entry_code")
                mstrAttributeCode = drwLookup("attribute_code")
                ' A NULL description cannot convert to String, so it ends in the Catch, with
                ' Retrieve still False after the codes have already been overwritten.
                mstrDescription = drwLookup("description")
                Retrieve = True
            End If
        
            sdaLookup = nothing
            dstLookup = Nothing

        Catch e As Exception

            mstrErrorMessage = e.Message
            If mblnTesting =  True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try
        sqlConnect.Close()

    End Function

    ''' <summary>
    ''' Reports whether the entry pair is referenced in other tables; blnBartenderMode selects which
    ''' tables are searched.
    ''' </summary>
    Public Function AttrributeEntryInUse(blnBartenderMode as boolean) as boolean

        ' False is also the result after a caught exception, so a caller can tell an error from an
        ' unused pair only through ErrorMessage.
        AttrributeEntryInUse = False
    
        Dim intRecordCount As Integer = 0
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            ' Check if bartender mode is set, if yes, select the correct table
            If blnBartenderMode =  True Then

                ' Bartender mode checks only PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES, a table in a
                ' different schema, and yields a single count row.
                strSQL = "SELECT COUNT(*)" & vbNewLine
                strSQL = strSQL & " FROM PCSDBA.D_DOCUMENT_ITEM_ATTRIBUTES" & vbNewLine
                strSQL = strSQL & " WHERE ATTRIBUTE_CODE = @attribute_code" & vbNewLine
                strSQL = strSQL & " AND ENTRY_CODE = @entry_code" & vbNewLine

            Else

                ' Otherwise the pair is checked in both attribute and entry slot pairs of
                ' MODULE_ITEMS and in MATRIX_ENTRIES, and each check yields one count.
                strSQL = "SELECT COUNT(*)" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS MI" & vbNewLine
                strSQL = strSQL & " WHERE MI.ATTRIBUTE_CODE_1 = @attribute_code" & vbNewLine
                strSQL = strSQL & " AND MI.ENTRY_CODE_1 = @entry_code" & vbNewLine
            
                ' UNION drops duplicate rows, so equal counts merge. For example, counts 2, 2 and
                ' 0 come back as the two rows 2 and 0 and sum to 2, not 4. The sum is only
                ' compared with zero, and a nonzero count always survives the merge, so the answer
                ' is unaffected.
                strSQL = strSQL & " UNION SELECT COUNT(*)" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS MI" & vbNewLine
                strSQL = strSQL & " WHERE MI.ATTRIBUTE_CODE_2 = @attribute_code" & vbNewLine
                strSQL = strSQL & " AND MI.ENTRY_CODE_2 = @entry_code" & vbNewLine

                strSQL = strSQL & " UNION SELECT COUNT(*)" & vbNewLine
                strSQL = strSQL & " FROM DSDBA.MATRIX_ENTRIES" & vbNewLine
                strSQL = strSQL & " WHERE ATTRIBUTE_CODE = @attribute_code" & vbNewLine
                strSQL = strSQL & " AND ENTRY_CODE = @entry_code" & vbNewLine

            End If
        
            Dim sqlLookup As New SqlCommand(strSQL, sqlConnect)
            ' Me.AttributeCode and Me.EntryCode read the same fields that the other methods use
            ' directly.
            sqlLookup.Parameters.AddWithValue("@attribute_code", If(Me.AttributeCode, ""))
            sqlLookup.Parameters.AddWithValue("@entry_code", If(Me.EntryCode, ""))
            Dim sdaLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")
            Dim drwLookup As DataRow
            Dim shtRecord As Short

            sdaLookup.SelectCommand = sqlLookup
            sdaLookup.Fill(dstLookup, "Lookup")
        
            If dstLookup.Tables(0).Rows.Count > 0 then
                ' The loop sums every returned row, which covers the single row of bartender mode
                ' and the one to three rows of the union.
                For shtRecord = 0 To dstLookup.Tables(0).Rows.Count - 1
                    drwLookup = dstLookup.Tables(0).Rows(shtRecord)
                    intRecordCount = intRecordCount + drwLookup.Item(0)
                Next shtRecord
            
                If intRecordCount > 0 then
                    AttrributeEntryInUse = True
                End If
            
            End If
        
            sdaLookup = nothing
            dstLookup = Nothing

        Catch e As Exception

            mstrErrorMessage = e.Message
            If mblnTesting =  True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try
        sqlConnect.Close()

    End Function

    ''' <summary>
    ''' Removes the row matching both codes and returns the count ExecuteNonQuery reports. The
    ''' result is 0 when nothing matched or an exception was caught.
    ''' </summary>
    Public Function Delete() as integer

        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.ATTRIBUTE_ENTRIES" & vbNewLine
            strSQL = strSQL & " WHERE entry_code = @entry_code" & vbNewLine
            strSQL = strSQL & " AND attribute_code = @attribute_code" & vbNewLine

            Dim sqlDelete As New SqlCommand(strSQL, sqlConnect)
            sqlDelete.Parameters.AddWithValue("@entry_code", If(mstrEntryCode, ""))
            sqlDelete.Parameters.AddWithValue("@attribute_code", If(mstrAttributeCode, ""))

            Delete = sqlDelete.ExecuteNonQuery()

        Catch e As Exception

            mstrErrorMessage = e.Message
            If mblnTesting =  True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try
        sqlConnect.Close()

    End Function

    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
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

    Public Property ErrorMessage() as string
        Get
            Return mstrErrorMessage
        End Get
        Set
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property EntryCode() as string
        Get
            Return mstrEntryCode
        End Get
        Set
            mstrEntryCode = Value
        End Set
    End Property

    Public Property AttributeCode() as string
        Get
            Return mstrAttributeCode
        End Get
        Set
            mstrAttributeCode = Value
        End Set
    End Property

    Public Property Description() as string
        Get
            Return mstrDescription
        End Get
        Set
            mstrDescription = Value
        End Set
    End Property

End Class
