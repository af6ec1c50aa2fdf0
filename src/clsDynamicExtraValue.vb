' Reads and writes one row of DSDBA.extra_values, identified by four key columns (element_type,
' extra_value_type, element_value, company), through the class's private string fields. A caller
' sets ConnectString and the key properties, then calls Retrieve to copy the matching row into the
' fields. Alternatively the caller also sets ExtraValue and calls Save, which inserts the row when
' none matches or changes extra_value on the row that does. Both methods use the same fields as
' input and output. Each returns False on failure, and a failed check or exception leaves its
' reason in ErrorMessage.
Imports System.Data.SqlClient
Public Class clsDynamicExtraValue

    'local variable to hold property values
    Private mstrConnection As String
    ''' <summary>
    ''' Holds the text of the last failed check or exception. Neither Save nor Retrieve clears it,
    ''' so a message from an earlier call can still be here after a later success.
    ''' </summary>
    Private mstrErrorMessage As String
    Private mstrElementType As String
    Private mstrExtraValueType As String
    Private mstrElementValue As String
    Private mstrCompany As String
    Private mstrExtraValue As String


    ''' <summary>
    ''' Returns True only when the adapter reports exactly one row written. The key values are
    ''' written only when a new row is inserted; on an existing row only extra_value changes. An
    ''' empty or Nothing value stops the save before anything is sent, since VB's &lt;&gt; treats
    ''' Nothing as equal to an empty string.
    ''' </summary>
    Public Function Save() As Boolean

        Dim blnReturn As Boolean = False
        Dim dbConnection As SqlClient.SqlConnection = New SqlClient.SqlConnection
        Try

            Dim sql As String

            'used with SqlClient
            dbConnection.ConnectionString = mstrConnection

            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.extra_values" & vbCrLf
            sql += " WHERE element_type = @element_type" & vbCrLf
            sql += " AND extra_value_type = @extra_value_type" & vbCrLf
            sql += " AND element_value = @element_value" & vbCrLf
            sql += " AND company = @company"

            Dim da As SqlDataAdapter
            Dim dbCommand As SqlCommand
            Dim ds As DataSet
            Dim dr As DataRow

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            ' Nothing keys are sent as empty strings. With ElementType unset, the query looks for
            ' element_type = '' and finds no row unless one is stored with an empty key. The
            ' insert path then rejects the empty key and Save returns False.
            dbCommand.Parameters.AddWithValue("@element_type", If(mstrElementType, ""))
            dbCommand.Parameters.AddWithValue("@extra_value_type", If(mstrExtraValueType, ""))
            dbCommand.Parameters.AddWithValue("@element_value", If(mstrElementValue, ""))
            dbCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsInsert")
            da.SelectCommand = dbCommand
            ' Fills one table named Insert, which the code below reaches as Tables(0).
            da.Fill(ds, "Insert")
            ' The builder derives the INSERT and UPDATE commands that da.Update needs from this
            ' SELECT; without it Update has no command for the added or changed row.
            Dim cb As New SqlClient.SqlCommandBuilder(da)

            ' Ending this block disposes the connection, including when one of the early Returns
            ' below leaves it.
            Using (dbConnection)
                If ds.Tables(0).Rows.Count = 0 Then
                    dr = ds.Tables(0).NewRow
                    'table key fields

                    ds.Tables(0).Rows.Add(dr)
                    If mstrElementType <> "" Then
                        dr("element_type") = mstrElementType
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field ElementType cannot be null."
                        Return blnReturn
                    End If
                    If mstrExtraValueType <> "" Then
                        dr("extra_value_type") = mstrExtraValueType
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field ExtraValueType cannot be null."
                        Return blnReturn
                    End If
                    If mstrElementValue <> "" Then
                        dr("element_value") = mstrElementValue
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field ElementValue cannot be null."
                        Return blnReturn
                    End If
                    If mstrCompany <> "" Then
                        dr("company") = mstrCompany
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field Company cannot be null."
                        Return blnReturn
                    End If
                Else
                    'record already exists
                    dr = ds.Tables(0).Rows(0)
                End If

                'set table non-key fields 

                If mstrExtraValue <> "" Then
                    dr("extra_value") = mstrExtraValue
                Else
                    'field may not be NULL
                    mstrErrorMessage = "The property for string field ExtraValue cannot be null."
                    Return blnReturn
                End If

                ' Sends the added or modified row through the builder's commands. The result is
                ' the number of rows affected, so one inserted or updated row gives 1 and True.
                Dim intResult As Integer = da.Update(ds, "Insert")
                If intResult = 1 Then
                    blnReturn = True
                End If

            End Using

            'close dataadapter
            da = Nothing
            'close dataset
            ds = Nothing

        Catch ex As Exception
            ' Any database or conversion error ends here. The method then returns False with the
            ' exception text in ErrorMessage.
            mstrErrorMessage = ex.Message
        Finally
            ' Runs on every path, including the early Returns and any error raised before the
            ' Using block was entered.
            dbConnection.Dispose()
        End Try

        Return blnReturn

    End Function
    ''' <summary>
    ''' Uses the key properties as the filter. When exactly one row matches, it replaces all five
    ''' value fields with the stored columns and returns True. No match, or more than one match,
    ''' leaves the fields and ErrorMessage untouched, so a False result alone does not mean an error
    ''' occurred.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False
        Dim dbConnection As SqlConnection = New SqlClient.SqlConnection
        Try

            Dim sql As String
            'used with SqlClient
            dbConnection.ConnectionString = mstrConnection

            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.extra_values" & vbCrLf
            sql += " WHERE element_type = @element_type" & vbCrLf
            sql += " AND extra_value_type = @extra_value_type" & vbCrLf
            sql += " AND element_value = @element_value" & vbCrLf
            sql += " AND company = @company"

            Dim da As SqlDataAdapter
            Dim ds As DataSet
            Dim dr As DataRow

            Dim dbCommand As SqlClient.SqlCommand

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            dbCommand.Parameters.AddWithValue("@element_type", If(mstrElementType, ""))
            dbCommand.Parameters.AddWithValue("@extra_value_type", If(mstrExtraValueType, ""))
            dbCommand.Parameters.AddWithValue("@element_value", If(mstrElementValue, ""))
            dbCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = dbCommand
            da.Fill(ds, "Lookup")

            ' Example: keys that match one stored row give Rows.Count = 1 and the copy below. A
            ' filter of empty strings usually gives 0 rows and False.
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)

                'assign row to class variables
                'key fields
                mstrElementType = dr("element_type")
                ' Each column is converted implicitly to String. A DBNull value raises a cast
                ' error that the Catch records, and any field assigned before it keeps its new
                ' value.
                mstrExtraValueType = dr("extra_value_type")
                mstrElementValue = dr("element_value")
                mstrCompany = dr("company")

                'other data fields
                mstrExtraValue = dr("extra_value")

                blnReturn = True
            End If

            da = Nothing
            ds = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            dbConnection.Dispose()
        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' Must be set before Save or Retrieve, since each call opens a new connection from this
    ''' string.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal value As String)
            mstrConnection = value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal value As String)
            mstrErrorMessage = value
        End Set
    End Property

    ''' <summary>
    ''' The key properties are the lookup filter for both Save and Retrieve, and after a successful
    ''' Retrieve they hold the stored values.
    ''' </summary>
    Public Property ElementType() As String
        Get
            ElementType = mstrElementType
        End Get
        Set(ByVal value As String)
            mstrElementType = value
        End Set
    End Property
    Public Property ExtraValueType() As String
        Get
            ExtraValueType = mstrExtraValueType
        End Get
        Set(ByVal value As String)
            mstrExtraValueType = value
        End Set
    End Property
    Public Property ElementValue() As String
        Get
            ElementValue = mstrElementValue
        End Get
        Set(ByVal value As String)
            mstrElementValue = value
        End Set
    End Property
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal value As String)
            mstrCompany = value
        End Set
    End Property
    Public Property ExtraValue() As String
        Get
            ExtraValue = mstrExtraValue
        End Get
        Set(ByVal value As String)
            mstrExtraValue = value
        End Set
    End Property

End Class
