' Maintains one row of DSDBA.ITEM_ATTRIBUTES, keyed by attribute_code and carrying a description.
' Callers set ConnectString and AttributeCode. Save then inserts or updates the row, Retrieve
' loads the description, Delete removes it, and AttrributeCodeInUse checks MODULE_ITEMS for
' references to the code. Each method opens its own connection inside its Try, so a failure lands
' in ErrorMessage, is echoed to the console when Testing is set, and yields the method's empty
' result. An unset AttributeCode is sent to SQL as an empty string.
Imports System.Data.SqlClient
Public Class clsTaltavelItemAttribute

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Holds the last caught error or validation message; no method resets it.
    ''' </summary>
    Private mstrErrorMessage As String
    Private mstrAttributeCode As String
    Private mstrDescription As String

    ''' <summary>
    ''' Returns the saved attribute code when Update writes exactly one row, and an empty string
    ''' after a validation failure or a caught exception. Callers therefore test for "" rather than
    ''' for a Boolean.
    ''' </summary>
    Public Function Save() as string

        Save = ""

        Dim inti As Integer
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.ITEM_ATTRIBUTES" & vbNewLine
            strSQL = strSQL & " WHERE attribute_code = @attribute_code" & vbNewLine

            Dim sqlInsert As New SqlCommand(strSQL, sqlConnect)
            sqlInsert.Parameters.AddWithValue("@attribute_code", If(mstrAttributeCode, ""))
            Dim sdaInsert As New SqlDataAdapter
            Dim dstInsert As New DataSet("dsInsert")
            sdaInsert.SelectCommand = sqlInsert
        
            ' Zero or one row comes back for the code. The command builder created next turns the
            ' later Update into an INSERT for a new row or an UPDATE for the loaded one.
            sdaInsert.Fill(dstInsert, "Insert")
        
            Dim drwInsert As DataRow
            Dim sqlbInsert As SqlCommandBuilder

            sqlbInsert = New SqlCommandBuilder(sdaInsert)

            Using sqlConnect
                If dstInsert.Tables(0).Rows.Count = 0 Then
                    drwInsert = dstInsert.Tables(0).NewRow
                    dstInsert.Tables(0).Rows.Add(drwInsert)
                Else
                    drwInsert = dstInsert.Tables(0).Rows.Item(0)
                End If
        
                ' Nothing compares equal to "" in VB, so an unset or empty code stops Save here.
                ' Exit Function leaves Save at "", and the Using block disposes the connection.
                If mstrAttributeCode <> "" Then
                    drwInsert("attribute_code") = mstrAttributeCode
                Else
                    mstrErrorMessage = "The property for string field AttributeCode cannot be null."
                    Exit Function
                End If

                ' Description is required too; when the row already exists, this value overwrites
                ' the stored description.
                If mstrDescription <> "" Then
                    drwInsert("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Exit Function
                End If

                inti = sdaInsert.Update(dstInsert, "Insert")

                ' Checks if record is inserted successfully.If it is inserted -intrecords=1
        
                If inti = 1 Then
                    ' For example, saving code COL with a description inserts the row and returns
                    ' COL. Saving again with a new description updates that same row and also
                    ' returns COL.
                    Save = mstrAttributeCode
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
        ' Closing here covers failures raised before the Using block was reached, such as a failed
        ' Open or Fill.
        sqlConnect.Close()
    
    End Function

    ''' <summary>
    ''' Loads the description only when exactly one row matches AttributeCode. A NULL description
    ''' cannot convert to String, so it ends in the Catch with Retrieve still False.
    ''' </summary>
    Public Function Retrieve() as boolean

        Retrieve = False
    
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.ITEM_ATTRIBUTES" & vbNewLine
            strSQL = strSQL & " WHERE attribute_code = @attribute_code" & vbNewLine

            Dim sqlLookup As New SqlCommand(strSQL, sqlConnect)
            sqlLookup.Parameters.AddWithValue("@attribute_code", If(mstrAttributeCode, ""))
            Dim sdaLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")
            Dim drwLookup As DataRow

            sdaLookup.SelectCommand = sqlLookup
            sdaLookup.Fill(dstLookup, "Lookup")
        
            If dstLookup.Tables(0).Rows.Count = 1 then
                drwLookup = dstLookup.Tables(0).Rows(0)
                mstrAttributeCode = drwLookup("attribute_code")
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
    ''' Counts MODULE_ITEMS rows that use the code in either ATTRIBUTE_CODE_1 or ATTRIBUTE_CODE_2
    ''' and returns True when the total is above zero. A caught exception also returns False, which
    ''' looks the same as an unused code.
    ''' </summary>
    Public Function AttrributeCodeInUse() as boolean

        AttrributeCodeInUse = False
    
        Dim intRecordCount As Integer = 0
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            strSQL = "SELECT COUNT(*)" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE ATTRIBUTE_CODE_1 = @attribute_code" & vbNewLine
        
            ' UNION removes duplicate rows. Counts 4 and 4 therefore come back as a single row 4,
            ' while 0 and 3 come back as two rows summing to 3. Either way the zero test below
            ' gives the right answer.
            strSQL = strSQL & " UNION SELECT COUNT(*)" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE ATTRIBUTE_CODE_2 = @attribute_code" & vbNewLine

            Dim sqlLookup As New SqlCommand(strSQL, sqlConnect)
            sqlLookup.Parameters.AddWithValue("@attribute_code", If(Me.AttributeCode, ""))
            Dim sdaLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")
            Dim drwLookup As DataRow
            Dim shtRecord As Short

            sdaLookup.SelectCommand = sqlLookup
            sdaLookup.Fill(dstLookup, "Lookup")
        
            If dstLookup.Tables(0).Rows.Count > 0 then
                ' The loop sums the one or two rows the union returns.
                For shtRecord = 0 To dstLookup.Tables(0).Rows.Count - 1
                    drwLookup = dstLookup.Tables(0).Rows(shtRecord)
                    intRecordCount = intRecordCount + drwLookup.Item(0)
                Next shtRecord
            
                If intRecordCount > 0 then
                    AttrributeCodeInUse = True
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
    ''' Deletes by AttributeCode without consulting AttrributeCodeInUse, so any reference check is
    ''' up to the caller. It returns the affected row count, or 0 after a caught exception.
    ''' </summary>
    Public Function Delete() as integer

        Dim strSQL As String
        Dim sqlConnect As New SqlConnection

        Try
            sqlConnect.ConnectionString = mstrConnection
            sqlConnect.Open()

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.ITEM_ATTRIBUTES" & vbNewLine
            strSQL = strSQL & " WHERE attribute_code = @attribute_code" & vbNewLine

            Dim sqlDelete As New SqlCommand(strSQL, sqlConnect)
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
