' Manages one row of DSDBA.PRW_TASK_ITEMS, identified by an integer TaskId and a string ItemId,
' with ItemQty as its data. Save inserts or updates the row, Retrieve loads it, and Delete removes
' it, each on a connection opened from ConnectString for that call alone. The connection is opened
' before each Try, so a failure to connect reaches the caller as an exception. Other failures are
' stored in ErrorMessage and, when Testing is True, also written to the console.
Imports System.Data.SqlClient
Public Class clsPRWTaskItem
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String

    Private mintTaskId As Integer
    Private mstrItemId As String
    Private mdblItemQty As Double

    ''' <summary>
    ''' TASK_ID and ITEM_ID are written on both the new-row and existing-row paths, and ItemId is
    ''' the only value validated. Returns True only when Update reports one affected row.
    ''' </summary>
    Public Function Save() As Boolean
        Save = False
        Dim myConnection As New SqlConnection
        myConnection.ConnectionString = mstrConnection
        myConnection.Open()
        Try
            Dim sSQL As String
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.PRW_TASK_ITEMS" & vbNewLine
            ' TaskId is an Integer, so it is placed into the SQL text as digits while ItemId goes
            ' in as a parameter; for example TaskId 42 gives "WHERE TASK_ID = 42".
            sSQL &= " WHERE TASK_ID = " & Me.TaskId & vbNewLine
            sSQL &= " AND ITEM_ID = @ItemId" & vbNewLine

            Dim myCommand As New SqlCommand(sSQL, myConnection)
            ' A Nothing ItemId is sent as "", which the ItemId check below also rejects on save.
            myCommand.Parameters.AddWithValue("@ItemId", If(Me.ItemId, ""))
            Dim myCommandBuilder As SqlCommandBuilder
            Dim myDataAdapter As New SqlDataAdapter
            Dim myDataSet As New DataSet("dsInsert")
            Dim myRow As DataRow
            Dim intResult As Integer
            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Insert")
            myCommandBuilder = New SqlCommandBuilder(myDataAdapter)
            ' End Using disposes the connection, so the Exit Function below still releases it.
            Using myConnection
            If myDataSet.Tables.Item(0).Rows.Count = 0 Then
                myRow = myDataSet.Tables.Item(0).NewRow()
                myDataSet.Tables.Item(0).Rows.Add(myRow)
            Else
                myRow = myDataSet.Tables.Item(0).Rows(0)
            End If
            myRow("TASK_ID") = Me.TaskId
            If Me.ItemId <> "" Then
                myRow("ITEM_ID") = Me.ItemId
            Else
                'Data validation error line
                Me.ErrorMessage = "The property for string field " & _
                  "ItemId cannot be null."
                Exit Function
            End If
            ' ItemQty is a Double and is stored without checks.
            myRow("ITEM_QTY") = Me.ItemQty
            intResult = myDataAdapter.Update(myDataSet, "Insert")
            If intResult = 1 Then Save = True
            End Using
            myDataAdapter = Nothing
            myDataSet = Nothing
        Catch e As Exception
            mstrErrorMessage = e.Message()
            ' Testing only adds console output; the return value and ErrorMessage are the same
            ' either way.
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        myConnection.Close()
    End Function
    ''' <summary>
    ''' Returns True only when exactly one row matches TaskId and ItemId, after copying its three
    ''' columns into the properties; no match returns False without a message.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim myConnection As New SqlConnection
        myConnection.ConnectionString = mstrConnection
        myConnection.Open()
        Try
            Dim sSQL As String
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.PRW_TASK_ITEMS" & vbNewLine
            sSQL &= " WHERE TASK_ID = " & Me.TaskId & vbNewLine
            sSQL &= " AND ITEM_ID = @ItemId" & vbNewLine

            Dim myCommand As New SqlCommand(sSQL, myConnection)
            myCommand.Parameters.AddWithValue("@ItemId", If(Me.ItemId, ""))
            Dim myDataAdapter As New SqlDataAdapter
            Dim myDataSet As New DataSet("dsLookup")
            Dim myRow As DataRow

            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Lookup")
            If myDataSet.Tables.Item(0).Rows.Count = 1 Then
                myRow = myDataSet.Tables.Item(0).Rows(0)
                Me.TaskId = myRow("TASK_ID")
                Me.ItemId = myRow("ITEM_ID")
                Me.ItemQty = myRow("ITEM_QTY")
                Retrieve = True
            End If
            myDataAdapter = Nothing
            myDataSet = Nothing
        Catch e As Exception
            mstrErrorMessage = e.Message()
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        myConnection.Close()
    End Function
    ''' <summary>
    ''' Returns the number of rows ExecuteNonQuery reports deleted: 1 for a matching row, 0 when
    ''' nothing matched, and also 0 when the command throws, because intResults keeps its default.
    ''' </summary>
    Public Function Delete() As Integer
        Dim intResults As Integer
        Dim myConnection As New SqlConnection
        myConnection.ConnectionString = mstrConnection
        myConnection.Open()
        Try
            Dim sSQL As String
            sSQL = "DELETE" & vbNewLine
            sSQL &= " FROM DSDBA.PRW_TASK_ITEMS" & vbNewLine
            sSQL &= " WHERE TASK_ID = " & Me.TaskId & vbNewLine
            sSQL &= " AND ITEM_ID = @ItemId" & vbNewLine

            Dim myCommand As New SqlCommand(sSQL, myConnection)
            myCommand.Parameters.AddWithValue("@ItemId", If(Me.ItemId, ""))
            intResults = myCommand.ExecuteNonQuery()
        Catch e As Exception
            mstrErrorMessage = e.Message()
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        myConnection.Close()
        Delete = intResults
    End Function 'Delete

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
    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property TaskId() As Integer
        Get
            Return mintTaskId
        End Get
        Set(ByVal Value As Integer)
            mintTaskId = Value
        End Set
    End Property

    Public Property ItemId() As String
        Get
            Return mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property

    Public Property ItemQty() As Double
        Get
            Return mdblItemQty
        End Get
        Set(ByVal Value As Double)
            mdblItemQty = Value
        End Set
    End Property
End Class
