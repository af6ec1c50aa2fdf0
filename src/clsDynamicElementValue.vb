' Reads and writes one row of DSDBA.element_values, whose key is the triple element_type,
' element_value and company. Callers set ConnectString and the three key properties; Retrieve then
' loads Description, Status and DisplaySeq, while Save writes them back, inserting the row when
' the key is not yet stored. Both methods return a Boolean and route exception text to
' ErrorMessage; Save also reports empty required strings there. Connections are opened per call
' and not kept on the object.
Imports System.Data.SqlClient
Public Class clsDynamicElementValue
    Private mstrConnection As String
    Private mstrErrorMessage As String

    Private mstrElementType As String
    Private mstrElementValue As String
    Private mstrCompany As String
    Private mstrDescription As String
    Private mstrStatus As String
    Private mintDisplaySeq As Integer

    ''' <summary>
    ''' Looks the key up first, so one method handles both insert and update; it returns True only
    ''' when Update affects exactly one row. When the row exists, only description, status and
    ''' display_seq are overwritten.
    ''' </summary>
    Public Function Save() As Boolean
        Save = False
        Dim myConnection As New SqlConnection
        Try
            myConnection.ConnectionString = mstrConnection
            myConnection.Open()
            Dim sSQL As String
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.element_values" & vbNewLine
            sSQL &= " WHERE element_type = @ElementType" & vbNewLine
            sSQL &= " AND element_value = @ElementValue" & vbNewLine
            sSQL &= " AND company = @Company"
            Dim myCommand As New SqlCommand(sSQL, myConnection)
            ' All three key parameters get "" in place of Nothing, matching the checks below that
            ' treat both the same.
            myCommand.Parameters.AddWithValue("@ElementType", If(Me.ElementType, ""))
            myCommand.Parameters.AddWithValue("@ElementValue", If(Me.ElementValue, ""))
            myCommand.Parameters.AddWithValue("@Company", If(Me.Company, ""))
            Dim myCommandBuilder As SqlCommandBuilder
            Dim myDataAdapter As New SqlDataAdapter
            Dim myDataSet As New DataSet("dsInsert")
            Dim myRow As DataRow
            Dim intResult As Integer
            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Insert")
            ' The command builder generates the write commands from the three-column SELECT; it
            ' has to exist before Update is called.
            myCommandBuilder = New SqlCommandBuilder(myDataAdapter)
            ' Leaving this block by any route, including Exit Function, disposes the connection;
            ' on an exception the Catch below also disposes it.
            Using myConnection
                ' Insert path: each of the three key columns is checked in turn and the first
                ' empty one ends the call. For example ElementType = "A", ElementValue = Nothing
                ' returns False with the ElementValue message and writes nothing.
                If myDataSet.Tables.Item(0).Rows.Count = 0 Then
                    myRow = myDataSet.Tables.Item(0).NewRow()
                    myDataSet.Tables.Item(0).Rows.Add(myRow)
                    If Me.ElementType <> "" Then
                        myRow("element_type") = Me.ElementType
                    Else
                        'Data validation error line
                        Me.ErrorMessage = "The property for string field " & _
                          "ElementType cannot be null."
                        Exit Function
                    End If
                    If Me.ElementValue <> "" Then
                        myRow("element_value") = Me.ElementValue
                    Else
                        'Data validation error line
                        Me.ErrorMessage = "The property for string field " & _
                          "ElementValue cannot be null."
                        Exit Function
                    End If
                    If Me.Company <> "" Then
                        myRow("company") = Me.Company
                    Else
                        'Data validation error line
                        Me.ErrorMessage = "The property for string field " & _
                          "Company cannot be null."
                        Exit Function
                    End If
                Else
                    myRow = myDataSet.Tables.Item(0).Rows(0)
                End If
                If Me.Description <> "" Then
                    myRow("description") = Me.Description
                Else
                    'Data validation error line
                    Me.ErrorMessage = "The property for string field " & _
                      "Description cannot be null."
                    Exit Function
                End If
                If Me.Status <> "" Then
                    myRow("status") = Me.Status
                Else
                    'Data validation error line
                    Me.ErrorMessage = "The property for string field " & _
                      "Status cannot be null."
                    Exit Function
                End If
                ' An Integer property cannot be Nothing, so DisplaySeq is stored as is, 0 when
                ' unset.
                myRow("display_seq") = Me.DisplaySeq
                intResult = myDataAdapter.Update(myDataSet, "Insert")
                If intResult = 1 Then Save = True
            End Using
            myDataAdapter = Nothing
            myDataSet = Nothing
            myConnection.Close()
        Catch e As Exception
            ' The message is kept for the caller; the method still returns False because the
            ' result was set before the Try.
            mstrErrorMessage = e.Message()
            myConnection.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Looks up the row by all three key columns and copies its values into the properties,
    ''' returning True only when exactly one row comes back. On success the connection is closed by
    ''' Close; on an exception only the Catch block disposes it.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim myConnection As New SqlConnection
        Try
            myConnection.ConnectionString = mstrConnection
            myConnection.Open()
            Dim sSQL As String
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.element_values" & vbNewLine
            sSQL &= " WHERE element_type = @ElementType" & vbNewLine
            sSQL &= " AND element_value = @ElementValue" & vbNewLine
            sSQL &= " AND company = @Company"
            Dim myCommand As New SqlCommand(sSQL, myConnection)
            myCommand.Parameters.AddWithValue("@ElementType", If(Me.ElementType, ""))
            myCommand.Parameters.AddWithValue("@ElementValue", If(Me.ElementValue, ""))
            myCommand.Parameters.AddWithValue("@Company", If(Me.Company, ""))
            Dim myDataAdapter As New SqlDataAdapter
            Dim myDataSet As New DataSet("dsLookup")
            Dim myRow As DataRow

            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Lookup")
            ' A zero count returns False with no ErrorMessage, which lets a caller tell an absent
            ' row apart from a failed query.
            If myDataSet.Tables.Item(0).Rows.Count = 1 Then
                myRow = myDataSet.Tables.Item(0).Rows(0)
                Me.ElementType = myRow("element_type")
                Me.ElementValue = myRow("element_value")
                Me.Company = myRow("company")
                Me.Description = myRow("description")
                Me.Status = myRow("status")
                Me.DisplaySeq = myRow("display_seq")
                Retrieve = True
            End If
            myDataAdapter = Nothing
            myDataSet = Nothing
            myConnection.Close()
        Catch e As Exception
            mstrErrorMessage = e.Message()
            myConnection.Dispose()
        End Try
    End Function

    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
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

    Public Property ElementType() As String
        Get
            Return mstrElementType
        End Get
        Set(ByVal Value As String)
            mstrElementType = Value
        End Set
    End Property

    Public Property ElementValue() As String
        Get
            Return mstrElementValue
        End Get
        Set(ByVal Value As String)
            mstrElementValue = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Return mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property

    Public Property DisplaySeq() As Integer
        Get
            Return mintDisplaySeq
        End Get
        Set(ByVal Value As Integer)
            mintDisplaySeq = Value
        End Set
    End Property
End Class
