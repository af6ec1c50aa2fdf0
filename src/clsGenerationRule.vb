''' <summary>
''' Reads and writes one row of DSDBA.generation_rules selected by rule_id alone, with company,
''' rule_seq, description and status as ordinary data columns. Retrieve looks the row up by RuleId
''' and copies every column into the fields. Save inserts the row when RuleId is new, or otherwise
''' overwrites all four data columns of the existing row. Results come back as a Boolean, and a
''' failed check or exception leaves its reason in ErrorMessage.
''' </summary>
Public Class clsGenerationRule

    'local variable to hold property values
    Private mstrConnection As String
    Private mstrErrorMessage As String
    Private mstrRuleId As String
    Private mstrCompany As String
    ''' <summary>
    ''' Stored on every save without a check, so an unset RuleSeq writes 0.
    ''' </summary>
    Private mintRuleSeq As Integer
    Private mstrDescription As String
    Private mstrStatus As String


    ''' <summary>
    ''' Company is checked on every save here, not only on insert, because it is not part of the
    ''' lookup. Saving with a different Company changes the company of the existing rule instead of
    ''' adding a row.
    ''' </summary>
    Public Function Save() As Boolean

        Dim blnReturn As Boolean = False
        Dim dbConnection As SqlClient.SqlConnection = Nothing
        Try
            Dim sql As String

            'used with SqlClient
            dbConnection = New SqlClient.SqlConnection
            dbConnection.ConnectionString = mstrConnection

            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.generation_rules" & vbCrLf
            ' Only rule_id filters the rows, so the same RuleId used for another company finds and
            ' updates this row.
            sql += " WHERE rule_id = @rule_id" & vbCrLf

            Dim daNonQuery As SqlClient.SqlDataAdapter
            Dim dbCommand As SqlClient.SqlCommand
            Dim dsNonQuery As DataSet
            Dim drNonQuery As DataRow
            Dim intResult As Integer
            Dim cb As SqlClient.SqlCommandBuilder

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            dbCommand.Parameters.AddWithValue("@rule_id", If(mstrRuleId, ""))
            daNonQuery = New SqlClient.SqlDataAdapter
            dsNonQuery = New DataSet("dsInsert")
            daNonQuery.SelectCommand = dbCommand
            daNonQuery.Fill(dsNonQuery, "Insert")
            cb = New SqlClient.SqlCommandBuilder(daNonQuery)

            ' Leaving this block disposes the connection, including through the early Returns
            ' below.
            Using (dbConnection)

                If dsNonQuery.Tables(0).Rows.Count = 0 Then
                    drNonQuery = dsNonQuery.Tables(0).NewRow
                    'table key fields

                    dsNonQuery.Tables(0).Rows.Add(drNonQuery)
                    If mstrRuleId <> "" Then
                        drNonQuery("rule_id") = mstrRuleId
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field RuleId cannot be null."
                        ' Returning here skips Update; the added row exists only in the local data
                        ' set.
                        Return blnReturn
                    End If
                Else
                    'record already exists
                    drNonQuery = dsNonQuery.Tables(0).Rows(0)
                End If

                'set table non-key fields 

                If mstrCompany <> "" Then
                    drNonQuery("company") = mstrCompany
                Else
                    'field may not be NULL
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return blnReturn
                End If
                drNonQuery("rule_seq") = mintRuleSeq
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

                ' Sends the added or modified row with the builder's commands and counts the
                ' affected rows.
                intResult = daNonQuery.Update(dsNonQuery, "Insert")

            End Using

            ' Tested after the Using block has closed the connection. Only a count of exactly 1
            ' gives True, and an early Return inside the block never reaches this test.
            If intResult = 1 Then
                blnReturn = True
            End If


            'close dataadapter
            daNonQuery = Nothing
            'close dataset
            dsNonQuery = Nothing

            'close connection
            dbConnection.Close()

        Catch ex As Exception
            ' Disposal on the error path happens here, since this method has no Finally; the
            ' normal path relies on the Using block.
            mstrErrorMessage = ex.Message
            If dbConnection IsNot Nothing Then dbConnection.Dispose()
        End Try

        Return blnReturn

    End Function
    ''' <summary>
    ''' Returns True and fills every field only when exactly one row has this RuleId. No match
    ''' returns False and leaves ErrorMessage unchanged.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False
        Try
            Dim sql As String

            Dim dbConnection As SqlClient.SqlConnection
            'used with SqlClient
            dbConnection = New SqlClient.SqlConnection
            dbConnection.ConnectionString = mstrConnection

            ' Open runs before the Using block begins but inside the Try, so an exception from
            ' Open is recorded in ErrorMessage.
            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.generation_rules" & vbCrLf
            sql += " WHERE rule_id = @rule_id" & vbCrLf

            Using (dbConnection)
            Dim da As SqlClient.SqlDataAdapter
            Dim ds As DataSet
            Dim dr As DataRow
            Dim dbCommand As SqlClient.SqlCommand

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            dbCommand.Parameters.AddWithValue("@rule_id", If(mstrRuleId, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = dbCommand
            da.Fill(ds, "Lookup")

            ' With rule_id as the only filter, a count other than 1 means the rule is absent or
            ' stored more than once.
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)

                'assign row to class variables
                'key fields
                mstrRuleId = dr("rule_id")

                'other data fields
                mstrCompany = dr("company")
                ' rule_seq is converted implicitly to Integer. A DBNull in this or a string column
                ' raises a cast error that ends in the Catch.
                mintRuleSeq = dr("rule_seq")
                mstrDescription = dr("description")
                mstrStatus = dr("status")

                blnReturn = True
            End If

            da = Nothing
            ds = Nothing

            'close connection
            dbConnection.Close()
            End Using

        Catch ex As Exception
            mstrErrorMessage = ex.Message
        End Try

        Return blnReturn

    End Function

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

    Public Property RuleId() As String
        Get
            RuleId = mstrRuleId
        End Get
        Set(ByVal value As String)
            mstrRuleId = value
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
    ''' <summary>
    ''' Sent with every Save, never checked; Retrieve overwrites it with the stored rule_seq.
    ''' </summary>
    Public Property RuleSeq() As Integer
        Get
            RuleSeq = mintRuleSeq
        End Get
        Set(ByVal value As Integer)
            mintRuleSeq = value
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
