' Reads, writes and deletes one row of DSDBA.delivery_msgs and keeps that row's columns in private
' fields, which the public properties expose. A caller sets ConnectString and MessageCode or
' IntrastatCode, then calls Save, Retrieve, RetrieveFromCode or Delete. Each of these calls opens
' its own SqlConnection from mstrConnection and closes it before returning. Save inserts or
' updates depending on whether the message code already exists, and after an insert it reads back
' the generated code. Exceptions thrown after the connection opens are caught: the text goes to
' ErrorMessage, is echoed to the console when Testing is set, and the method returns its default
' value instead of throwing.
Imports System.Data.SqlClient
Public Class clsDeliveryMessage

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Holds the text of the last caught exception or validation failure. No method clears it, so
    ''' it can still carry a message from an earlier call.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key of the row. Save treats 0 as a new message and, after inserting, replaces it with the
    ''' identity value the database generated.
    ''' </summary>
    Private mshtMessageCode As Short
    Private mstrMessage As String
    Private mstrIntrastatCode As String

    ''' <summary>
    ''' Returns the message code. After an update it is the existing code; after an insert from code
    ''' 0 it is the new code. It is 0 when validation fails or an exception is caught, because Save
    ''' is then never assigned.
    ''' </summary>
    Public Function Save() as integer

        Dim inti As Integer
        Dim sqlInsertCommand As SqlCommand
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = mstrConnection
        ' Open runs before the Try, so a connection failure reaches the caller as an exception
        ' instead of being stored in ErrorMessage.
        sqlConnect.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.delivery_msgs" & vbNewLine
            strSQL = strSQL & " WHERE message_code = @message_code" & vbNewLine

            Dim sqlInsert As New SqlCommand(strSQL, sqlConnect)
            sqlInsert.Parameters.AddWithValue("@message_code", mshtMessageCode)
            Dim sdaInsert As New SqlDataAdapter
            Dim dstInsert As New DataSet("dsInsert")
            sdaInsert.SelectCommand = sqlInsert
        
            sdaInsert.Fill(dstInsert, "Insert")
        
            Dim drwInsert As DataRow
            Dim sqlbInsert As SqlCommandBuilder

            ' The builder derives the INSERT and UPDATE statements that Update runs from the
            ' SELECT * set as SelectCommand above.
            sqlbInsert = New SqlCommandBuilder(sdaInsert)

            ' The Using block disposes the connection on every exit from it, including the Exit
            ' Function taken when Message is missing.
            Using sqlConnect
                ' No matching row means Update will issue an INSERT; a found row is edited in
                ' place and produces an UPDATE.
                If dstInsert.Tables(0).Rows.Count = 0 Then
                    drwInsert = dstInsert.Tables(0).NewRow
                    dstInsert.Tables(0).Rows.Add(drwInsert)
                Else
                    drwInsert = dstInsert.Tables(0).Rows.Item(0)
                End If
        
                drwInsert("message_code") = mshtMessageCode

                ' VB string comparison treats Nothing as equal to "", so an unset Message and an
                ' empty one both stop Save here, before anything is written.
                If mstrMessage <> "" Then
                    drwInsert("message") = mstrMessage
                Else
                    mstrErrorMessage = "The property for string field Message cannot be null."
                    Exit Function
                End If

                ' An empty or unset IntrastatCode is stored as NULL, not as an empty string.
                If mstrIntrastatCode <> "" Then
                    drwInsert("intrastat_code") = mstrIntrastatCode
                Else
                    drwInsert("intrastat_code") = DBNull.value
                End If

                ' Update sends the statement the builder generated for the row's state, added or
                ' modified.
                inti = sdaInsert.Update(dstInsert, "Insert")

                ' Checks if record is inserted successfully.If it is inserted -intrecords=1
        
                If inti = 1 Then
                    ' To check if record is inserted or updated? If inserted then the message code is 0
                    If mshtMessageCode = 0 Then
                        ' @@IDENTITY must run on this same connection because it returns the last
                        ' identity value generated in that session. For example, a message saved
                        ' from code 0 that the database numbers 42 leaves both MessageCode and the
                        ' return value at 42.
                        sqlInsertCommand = New SqlCommand
                        sqlInsertCommand.Connection = sqlConnect
                        sqlInsertCommand.CommandText = "SELECT @@IDENTITY"
                
                        mshtMessageCode = CInt(sqlInsertCommand.ExecuteScalar())
                    End If
                End If
        
            End Using ' sqlConnect
            Save = mshtMessageCode
        
            sdaInsert = nothing
            dstInsert = Nothing

        Catch e As Exception

            mstrErrorMessage = e.Message
            If mblnTesting =  True Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        ' Closing here covers failures raised before the Using block was reached, such as in Fill.
        sqlConnect.Close()
    
    End Function

    ''' <summary>
    ''' Loads the row matching MessageCode into the fields and returns True only when exactly one
    ''' row comes back. Zero rows return False and leave the fields unchanged; a caught exception
    ''' also returns False.
    ''' </summary>
    Public Function Retrieve() as boolean

        Retrieve = False
    
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = mstrConnection
        ' As in Save, a failure to open the connection propagates to the caller.
        sqlConnect.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.delivery_msgs" & vbNewLine
            strSQL = strSQL & " WHERE message_code = @message_code" & vbNewLine

            Dim sqlLookup As New SqlCommand(strSQL, sqlConnect)
            sqlLookup.Parameters.AddWithValue("@message_code", mshtMessageCode)
            Dim sdaLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")
            Dim drwLookup As DataRow

            sdaLookup.SelectCommand = sqlLookup
            sdaLookup.Fill(dstLookup, "Lookup")
        
            If dstLookup.Tables(0).Rows.Count = 1 then
                drwLookup = dstLookup.Tables(0).Rows(0)
                mshtMessageCode = drwLookup("message_code")
                mstrMessage = drwLookup("message")
                ' A NULL intrastat_code sets IntrastatCode to Nothing.
                If Not drwLookup.IsNull("intrastat_code") Then
                    mstrIntrastatCode = drwLookup("intrastat_code")
                Else
                    mstrIntrastatCode = Nothing
                End If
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
    ''' Deletes by MessageCode and returns the row count ExecuteNonQuery reports. The result is 0
    ''' when nothing matched or an exception was caught.
    ''' </summary>
    Public Function Delete() as integer

        Dim strSQL As String
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = mstrConnection
        sqlConnect.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.delivery_msgs" & vbNewLine
            strSQL = strSQL & " WHERE message_code = @message_code" & vbNewLine

            Dim sqlDelete As New SqlCommand(strSQL, sqlConnect)
            sqlDelete.Parameters.AddWithValue("@message_code", mshtMessageCode)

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

    Public Property MessageCode() as short
        Get
            Return mshtMessageCode
        End Get
        Set
            mshtMessageCode = Value
        End Set
    End Property

    Public Property Message() as string
        Get
            Return mstrMessage
        End Get
        Set
            mstrMessage = Value
        End Set
    End Property

    Public Property IntrastatCode() as string
        Get
            Return mstrIntrastatCode
        End Get
        Set
            mstrIntrastatCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Finds the message by IntrastatCode instead of by code and loads it only when exactly one row
    ''' matches, so two rows sharing a code return False just as zero rows do. An unset
    ''' IntrastatCode is sent as an empty string, which cannot match the NULL that Save writes for
    ''' empty codes.
    ''' </summary>
    Public Function RetrieveFromCode() as boolean

        RetrieveFromCode = False
    
        Dim strSQL As String
        Dim sqlConnect As New SqlConnection
        sqlConnect.ConnectionString = mstrConnection
        sqlConnect.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.delivery_msgs" & vbNewLine
            strSQL = strSQL & " WHERE intrastat_code = @intrastat_code" & vbNewLine

            Dim sqlLookup As New SqlCommand(strSQL, sqlConnect)
            sqlLookup.Parameters.AddWithValue("@intrastat_code", If(mstrIntrastatCode, ""))
            Dim sdaLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")
            Dim drwLookup As DataRow

            sdaLookup.SelectCommand = sqlLookup
            sdaLookup.Fill(dstLookup, "Lookup")
        
            If dstLookup.Tables(0).Rows.Count = 1 then
                drwLookup = dstLookup.Tables(0).Rows(0)
                mshtMessageCode = drwLookup("message_code")
                mstrMessage = drwLookup("message")
                ' The WHERE clause matched on this column, so the value read here is never NULL.
                If Not drwLookup.IsNull("intrastat_code") Then
                    mstrIntrastatCode = drwLookup("intrastat_code")
                End If
                RetrieveFromCode = True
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

End Class
