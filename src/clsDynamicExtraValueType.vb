''' <summary>
''' Loads and stores one row of DSDBA.extra_value_types keyed by element_type, extra_value_type and
''' company, holding the columns in private string fields exposed as properties. After ConnectString
''' and the three key properties are set, Retrieve fills Description and Status from the matching
''' row. Save inserts a new row, or updates description and status on the existing one. Each call
''' opens and disposes its own connection, and a failed check or exception leaves its reason in
''' ErrorMessage.
''' </summary>
Public Class clsDynamicExtraValueType

    'local variable to hold property values
    Private mstrConnection As String
    ''' <summary>
    ''' Set by failed checks and caught exceptions; neither method resets it before starting, so a
    ''' caller must clear it or compare results itself.
    ''' </summary>
    Private mstrErrorMessage As String
    Private mstrElementType As String
    Private mstrExtraValueType As String
    Private mstrCompany As String
    Private mstrDescription As String
    Private mstrStatus As String


    ''' <summary>
    ''' Requires a non-empty Description and Status on every save, but requires non-empty keys only
    ''' when no row matches. Nothing and "" both fail the &lt;&gt; "" tests. Returns True only when
    ''' Update reports one affected row.
    ''' </summary>
    Public Function Save() As Boolean

        Dim blnReturn As Boolean = False
        ' Starts as Nothing and is created inside the Try, so the Finally can tell whether the
        ' connection object exists before disposing it.
        Dim dbConnection As SqlClient.SqlConnection = Nothing
        Try
            Dim sql As String

            'used with SqlClient
            dbConnection = New SqlClient.SqlConnection
            dbConnection.ConnectionString = mstrConnection

            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.extra_value_types" & vbCrLf
            sql += " WHERE element_type = @element_type" & vbCrLf
            sql += " AND extra_value_type = @extra_value_type" & vbCrLf
            sql += " AND company = @company"

            Dim daNonQuery As SqlClient.SqlDataAdapter
            Dim dbCommand As SqlClient.SqlCommand
            Dim dsNonQuery As DataSet
            Dim drNonQuery As DataRow
            Dim intResult As Integer
            Dim cb As SqlClient.SqlCommandBuilder

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            ' Unset keys are searched as empty strings. Example: with Company Nothing, no stored
            ' row matches company = '', so the insert path runs and stops at the Company check
            ' with False.
            dbCommand.Parameters.AddWithValue("@element_type", If(mstrElementType, ""))
            dbCommand.Parameters.AddWithValue("@extra_value_type", If(mstrExtraValueType, ""))
            dbCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            daNonQuery = New SqlClient.SqlDataAdapter
            dsNonQuery = New DataSet("dsInsert")
            daNonQuery.SelectCommand = dbCommand
            daNonQuery.Fill(dsNonQuery, "Insert")
            ' Generates the insert and update commands for the Insert table from the SELECT above;
            ' Update below relies on them.
            cb = New SqlClient.SqlCommandBuilder(daNonQuery)

            ' Leaving this block, through its end or an early Return, disposes the connection.
            Using (dbConnection)

                If dsNonQuery.Tables(0).Rows.Count = 0 Then
                    drNonQuery = dsNonQuery.Tables(0).NewRow
                    'table key fields

                    dsNonQuery.Tables(0).Rows.Add(drNonQuery)
                    If mstrElementType <> "" Then
                        drNonQuery("element_type") = mstrElementType
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field ElementType cannot be null."
                        Return blnReturn
                    End If
                    If mstrExtraValueType <> "" Then
                        drNonQuery("extra_value_type") = mstrExtraValueType
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field ExtraValueType cannot be null."
                        Return blnReturn
                    End If
                    If mstrCompany <> "" Then
                        drNonQuery("company") = mstrCompany
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field Company cannot be null."
                        Return blnReturn
                    End If
                Else
                    'record already exists
                    drNonQuery = dsNonQuery.Tables(0).Rows(0)
                End If

                'set table non-key fields 

                If mstrDescription <> "" Then
                    drNonQuery("description") = mstrDescription
                Else
                    'field may not be NULL
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return blnReturn
                End If
                If mstrStatus <> "" Then
                    drNonQuery("status") = mstrStatus
                Else
                    'field may not be NULL
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Return blnReturn
                End If

                ' The count is the number of rows the generated INSERT or UPDATE touched; only a
                ' count of 1 yields True.
                intResult = daNonQuery.Update(dsNonQuery, "Insert")
                If intResult = 1 Then
                    blnReturn = True
                End If

            End Using

            'close dataadapter
            daNonQuery = Nothing
            'close dataset
            dsNonQuery = Nothing

        Catch ex As Exception
            ' Catches connection, SQL and update errors alike and keeps only the message; the
            ' method then returns False.
            mstrErrorMessage = ex.Message
        Finally
            ' Disposes the connection on every exit path, provided it was created.
            If dbConnection IsNot Nothing Then dbConnection.Dispose()
        End Try

        Return blnReturn

    End Function
    ''' <summary>
    ''' Fills Description and Status, and rewrites the three keys, from the single row matching the
    ''' key properties; it returns True only for exactly one matching row. No match returns False
    ''' without touching ErrorMessage.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False
        Dim dbConnection As SqlClient.SqlConnection = Nothing
        Try
            Dim sql As String

            'used with SqlClient
            dbConnection = New SqlClient.SqlConnection
            dbConnection.ConnectionString = mstrConnection

            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.extra_value_types" & vbCrLf
            sql += " WHERE element_type = @element_type" & vbCrLf
            sql += " AND extra_value_type = @extra_value_type" & vbCrLf
            sql += " AND company = @company"

            Dim da As SqlClient.SqlDataAdapter
            Dim ds As DataSet
            Dim dr As DataRow
            Dim dbCommand As SqlClient.SqlCommand

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            dbCommand.Parameters.AddWithValue("@element_type", If(mstrElementType, ""))
            dbCommand.Parameters.AddWithValue("@extra_value_type", If(mstrExtraValueType, ""))
            dbCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = dbCommand
            da.Fill(ds, "Lookup")

            ' Zero or several matching rows skip the copy, and the fields keep their earlier
            ' values.
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)

                'assign row to class variables
                'key fields
                mstrElementType = dr("element_type")
                ' The keys are overwritten with the stored values. These can differ from the
                ' filter in trailing spaces, because SQL Server string comparison ignores them.
                mstrExtraValueType = dr("extra_value_type")
                mstrCompany = dr("company")

                'other data fields
                mstrDescription = dr("description")
                ' Assigning a DBNull column to a String raises a cast error that ends in the
                ' Catch, after the earlier fields have already been replaced.
                mstrStatus = dr("status")

                blnReturn = True
            End If

            da = Nothing
            ds = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        Finally
            If dbConnection IsNot Nothing Then dbConnection.Dispose()
        End Try

        Return blnReturn

    End Function

    ''' <summary>
    ''' Read afresh on each Save or Retrieve to build a new connection.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal value As String)
            mstrConnection = value
        End Set
    End Property

    ''' <summary>
    ''' Writable, so a caller can clear a stale message before calling Save or Retrieve.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal value As String)
            mstrErrorMessage = value
        End Set
    End Property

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
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal value As String)
            mstrCompany = value
        End Set
    End Property
    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal value As String)
            mstrDescription = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal value As String)
            mstrStatus = value
        End Set
    End Property

End Class
