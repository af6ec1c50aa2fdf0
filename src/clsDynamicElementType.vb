' Maps one row of DSDBA.element_types, identified by element_type together with company, onto
' properties that callers fill and read. Retrieve copies the stored row into the properties; Save
' validates them and either inserts a new row or updates the one already stored under the same
' key. Each call opens and disposes its own SqlConnection from ConnectString, so the properties
' are the only state kept between calls. Failures come back as False with the reason in
' ErrorMessage, both for exceptions and for required string properties left empty.
Imports System.Data.SqlClient
Public Class clsDynamicElementType
    Private mstrConnection As String
    Private mstrErrorMessage As String

    Private mstrElementType As String
    Private mstrCompany As String
    Private mintElementSeq As Integer
    Private mstrDescription As String
    Private mstrStatus As String
    Private mstrRequiredType As String
    Private mstrItemDescFlag As String
    Private mstrItemPriceFlag As String
    Private mstrItemIdFlag As String

    ''' <summary>
    ''' Runs the keyed SELECT to learn whether the row exists, edits that row or a new one in the
    ''' DataSet, and pushes the change with the adapter. Seven string properties are required;
    ''' ElementSeq is not checked. The result is True only when the adapter reports exactly one row
    ''' written.
    ''' </summary>
    Public Function Save() As Boolean
        Save = False
        Dim myConnection As New SqlConnection
        Try
            myConnection.ConnectionString = mstrConnection
            myConnection.Open()
            Dim sSQL As String
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.element_types" & vbNewLine
            sSQL &= " WHERE element_type = @ElementType" & vbNewLine
            sSQL &= " AND company = @Company"
            Dim myCommand As New SqlCommand(sSQL, myConnection)
            ' Empty-string fallbacks keep Nothing out of the parameters; with a Nothing key the
            ' SELECT searches for an empty string, and on the insert path the checks below reject
            ' it.
            myCommand.Parameters.AddWithValue("@ElementType", If(Me.ElementType, ""))
            myCommand.Parameters.AddWithValue("@Company", If(Me.Company, ""))
            Dim myCommandBuilder As SqlCommandBuilder
            Dim myDataAdapter As New SqlDataAdapter
            Dim myDataSet As New DataSet("dsInsert")
            Dim myRow As DataRow
            Dim intResult As Integer
            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Insert")
            ' Attaching the builder to the adapter is what gives Update its generated INSERT and
            ' UPDATE commands; without it Update would have no command for the changed row.
            myCommandBuilder = New SqlCommandBuilder(myDataAdapter)
            Using myConnection
                ' Zero rows: a new row is added to the table first and its two key columns are
                ' filled after; the order does not matter because nothing reaches the database
                ' until Update.
                If myDataSet.Tables.Item(0).Rows.Count = 0 Then
                    myRow = myDataSet.Tables.Item(0).NewRow()
                    myDataSet.Tables.Item(0).Rows.Add(myRow)
                    ' Nothing and "" both count as empty here, since Visual Basic compares a
                    ' Nothing string as equal to "".
                    If Me.ElementType <> "" Then
                        myRow("element_type") = Me.ElementType
                    Else
                        'Data validation error line
                        Me.ErrorMessage = "The property for string field " & _
                          "ElementType cannot be null."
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
                ' ElementSeq needs no check: an Integer is never Nothing, and an unset value
                ' writes 0.
                myRow("element_seq") = Me.ElementSeq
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
                ' RequiredType and the three flag properties follow the same rule: any empty one
                ' stops Save before Update, so the stored row is left as it was. For example
                ' ItemPriceFlag = "" returns False with the ItemPriceFlag message even when every
                ' other value is set.
                If Me.RequiredType <> "" Then
                    myRow("required_type") = Me.RequiredType
                Else
                    'Data validation error line
                    Me.ErrorMessage = "The property for string field " & _
                      "RequiredType cannot be null."
                    Exit Function
                End If
                If Me.ItemDescFlag <> "" Then
                    myRow("item_desc_flag") = Me.ItemDescFlag
                Else
                    'Data validation error line
                    Me.ErrorMessage = "The property for string field " & _
                      "ItemDescFlag cannot be null."
                    Exit Function
                End If
                If Me.ItemPriceFlag <> "" Then
                    myRow("item_price_flag") = Me.ItemPriceFlag
                Else
                    'Data validation error line
                    Me.ErrorMessage = "The property for string field " & _
                      "ItemPriceFlag cannot be null."
                    Exit Function
                End If
                If Me.ItemIdFlag <> "" Then
                    myRow("item_id_flag") = Me.ItemIdFlag
                Else
                    'Data validation error line
                    Me.ErrorMessage = "The property for string field " & _
                      "ItemIdFlag cannot be null."
                    Exit Function
                End If
                ' Update issues the generated INSERT for an added row or UPDATE for a changed one;
                ' the count it returns is compared with 1 below.
                intResult = myDataAdapter.Update(myDataSet, "Insert")
                If intResult = 1 Then Save = True
            End Using
            myDataAdapter = Nothing
            myDataSet = Nothing
            myConnection.Close()
        Catch e As Exception
            mstrErrorMessage = e.Message()
        Finally
            myConnection.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Fills the properties from the row matching ElementType and Company, returning True only for
    ''' exactly one match. No match returns False and leaves ErrorMessage untouched; any exception,
    ''' including a failed conversion of a DBNull column, is caught and its message stored.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim myConnection As New SqlConnection
        Try
            myConnection.ConnectionString = mstrConnection
            myConnection.Open()
            Dim sSQL As String
            sSQL = "SELECT *" & vbNewLine
            sSQL &= " FROM DSDBA.element_types" & vbNewLine
            sSQL &= " WHERE element_type = @ElementType" & vbNewLine
            sSQL &= " AND company = @Company"
            Dim myCommand As New SqlCommand(sSQL, myConnection)
            myCommand.Parameters.AddWithValue("@ElementType", If(Me.ElementType, ""))
            myCommand.Parameters.AddWithValue("@Company", If(Me.Company, ""))
            Dim myDataAdapter As New SqlDataAdapter
            Dim myDataSet As New DataSet("dsLookup")
            Dim myRow As DataRow

            myDataAdapter.SelectCommand = myCommand
            myDataAdapter.Fill(myDataSet, "Lookup")
            If myDataSet.Tables.Item(0).Rows.Count = 1 Then
                myRow = myDataSet.Tables.Item(0).Rows(0)
                ' Column values come back as Object and are converted implicitly to each
                ' property's type; element_seq must convert to Integer.
                Me.ElementType = myRow("element_type")
                Me.Company = myRow("company")
                Me.ElementSeq = myRow("element_seq")
                Me.Description = myRow("description")
                Me.Status = myRow("status")
                Me.RequiredType = myRow("required_type")
                Me.ItemDescFlag = myRow("item_desc_flag")
                Me.ItemPriceFlag = myRow("item_price_flag")
                Me.ItemIdFlag = myRow("item_id_flag")
                Retrieve = True
            End If
            myDataAdapter = Nothing
            myDataSet = Nothing
            myConnection.Close()
        Catch e As Exception
            mstrErrorMessage = e.Message()
        Finally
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

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property ElementSeq() As Integer
        Get
            Return mintElementSeq
        End Get
        Set(ByVal Value As Integer)
            mintElementSeq = Value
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

    Public Property RequiredType() As String
        Get
            Return mstrRequiredType
        End Get
        Set(ByVal Value As String)
            mstrRequiredType = Value
        End Set
    End Property

    Public Property ItemDescFlag() As String
        Get
            Return mstrItemDescFlag
        End Get
        Set(ByVal Value As String)
            mstrItemDescFlag = Value
        End Set
    End Property

    Public Property ItemPriceFlag() As String
        Get
            Return mstrItemPriceFlag
        End Get
        Set(ByVal Value As String)
            mstrItemPriceFlag = Value
        End Set
    End Property

    Public Property ItemIdFlag() As String
        Get
            Return mstrItemIdFlag
        End Get
        Set(ByVal Value As String)
            mstrItemIdFlag = Value
        End Set
    End Property
End Class
