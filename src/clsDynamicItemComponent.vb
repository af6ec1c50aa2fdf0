''' <summary>
''' Keeps one row of DSDBA.item_components in memory, identified by item_type, component_id, the
''' integer seqno and company, with stem_value and the Double quantity as data. Retrieve copies the
''' single matching row into the fields, Save inserts or updates that row from them, and Delete
''' removes the rows matching the same four keys and returns how many were removed. All three
''' methods build the same WHERE clause from the key fields, so ConnectString and the keys must be
''' set before any of them is called.
''' </summary>
Public Class clsDynamicItemComponent

    'local variable to hold property values
    Private mstrConnection As String
    Private mstrErrorMessage As String
    Private mstrItemType As String
    Private mstrComponentId As String
    ''' <summary>
    ''' An integer key with no empty check: an unset Seqno is 0 and is searched, inserted and
    ''' deleted as seqno 0.
    ''' </summary>
    Private mintSeqno As Integer
    Private mstrCompany As String
    Private mstrStemValue As String
    ''' <summary>
    ''' Written on every save with no check, so 0 is stored when Quantity was never set.
    ''' </summary>
    Private mdblQuantity As Double


    ''' <summary>
    ''' Requires non-empty string keys when inserting, and StemValue on every save; returns True
    ''' only when Update reports one row. There is no Finally here: the connection is released by
    ''' the Using blocks, which also run when an early Return or an exception leaves them.
    ''' </summary>
    Public Function Save() As Boolean

        Dim blnReturn As Boolean = False
        Try
            Dim sql As String

            Dim dbConnection As SqlClient.SqlConnection
            'used with SqlClient
            dbConnection = New SqlClient.SqlConnection
            dbConnection.ConnectionString = mstrConnection

            ' The outer block covers everything from Open onward, so an exception anywhere after
            ' the connection is created still disposes it before the Catch runs.
            Using (dbConnection)
            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.item_components" & vbCrLf
            sql += " WHERE item_type = @item_type" & vbCrLf
            sql += " AND component_id = @component_id" & vbCrLf
            sql += " AND seqno = @seqno" & vbCrLf
            sql += " AND company = @company"

            Dim daNonQuery As SqlClient.SqlDataAdapter
            Dim dbCommand As SqlClient.SqlCommand
            Dim dsNonQuery As DataSet
            Dim drNonQuery As DataRow
            Dim intResult As Integer
            Dim cb As SqlClient.SqlCommandBuilder

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            dbCommand.Parameters.AddWithValue("@item_type", If(mstrItemType, ""))
            dbCommand.Parameters.AddWithValue("@component_id", If(mstrComponentId, ""))
            ' Seqno goes in as an Integer parameter without the empty-string substitution used for
            ' the string keys.
            dbCommand.Parameters.AddWithValue("@seqno", mintSeqno)
            dbCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            daNonQuery = New SqlClient.SqlDataAdapter
            dsNonQuery = New DataSet("dsInsert")
            daNonQuery.SelectCommand = dbCommand
            daNonQuery.Fill(dsNonQuery, "Insert")
            ' Derives the INSERT and UPDATE statements from the SELECT, which Update needs to send
            ' the row.
            cb = New SqlClient.SqlCommandBuilder(daNonQuery)

            ' Leaving this inner block already disposes the connection. The Close and the outer
            ' End Using further down act on that same object.
            Using (dbConnection)

                If dsNonQuery.Tables(0).Rows.Count = 0 Then
                    drNonQuery = dsNonQuery.Tables(0).NewRow
                    'table key fields

                    dsNonQuery.Tables(0).Rows.Add(drNonQuery)
                    If mstrItemType <> "" Then
                        drNonQuery("item_type") = mstrItemType
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field ItemType cannot be null."
                        Return blnReturn
                    End If
                    If mstrComponentId <> "" Then
                        drNonQuery("component_id") = mstrComponentId
                    Else
                        'key field may not be NULL
                        mstrErrorMessage = "The property for string field ComponentId cannot be null."
                        Return blnReturn
                    End If
                    ' Stored without a check, so a new component with an unset Seqno is inserted
                    ' as seqno 0.
                    drNonQuery("seqno") = mintSeqno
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

                If mstrStemValue <> "" Then
                    ' Checked on inserts and updates alike; an empty StemValue makes Save return
                    ' False without sending anything.
                    drNonQuery("stem_value") = mstrStemValue
                Else
                    'field may not be NULL
                    mstrErrorMessage = "The property for string field StemValue cannot be null."
                    Return blnReturn
                End If
                ' Always written. An update therefore resets quantity to 0 if Quantity was never
                ' set on this object.
                drNonQuery("quantity") = mdblQuantity

                ' One inserted or updated row gives 1; any other count leaves the result False.
                intResult = daNonQuery.Update(dsNonQuery, "Insert")
                If intResult = 1 Then
                    blnReturn = True
                End If

            End Using

            'close dataadapter
            daNonQuery = Nothing
            'close dataset
            dsNonQuery = Nothing

            'close connection
            dbConnection.Close()
            End Using

        Catch ex As Exception
            ' The Using blocks have already disposed the connection by the time this runs; only
            ' the message is kept.
            mstrErrorMessage = ex.Message
        End Try

        Return blnReturn

    End Function
    ''' <summary>
    ''' Looks up the row by the four key properties and, when exactly one matches, replaces all six
    ''' value fields and returns True. Zero or several matches return False with ErrorMessage
    ''' untouched.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False
        Try
            Dim sql As String

            Dim dbConnection As SqlClient.SqlConnection
            'used with SqlClient
            dbConnection = New SqlClient.SqlConnection
            dbConnection.ConnectionString = mstrConnection

            Using (dbConnection)
            dbConnection.Open()

            sql = "SELECT *" & vbCrLf
            sql += " FROM DSDBA.item_components" & vbCrLf
            sql += " WHERE item_type = @item_type" & vbCrLf
            sql += " AND component_id = @component_id" & vbCrLf
            sql += " AND seqno = @seqno" & vbCrLf
            sql += " AND company = @company"

            Dim da As SqlClient.SqlDataAdapter
            Dim ds As DataSet
            Dim dr As DataRow
            Dim dbCommand As SqlClient.SqlCommand

            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            dbCommand.Parameters.AddWithValue("@item_type", If(mstrItemType, ""))
            dbCommand.Parameters.AddWithValue("@component_id", If(mstrComponentId, ""))
            dbCommand.Parameters.AddWithValue("@seqno", mintSeqno)
            dbCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = dbCommand
            da.Fill(ds, "Lookup")

            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)

                'assign row to class variables
                'key fields
                mstrItemType = dr("item_type")
                mstrComponentId = dr("component_id")
                ' seqno and quantity are converted implicitly to Integer and Double. A DBNull in
                ' any column raises a cast error that the Catch records, after earlier fields have
                ' already changed.
                mintSeqno = dr("seqno")
                mstrCompany = dr("company")

                'other data fields
                mstrStemValue = dr("stem_value")
                mdblQuantity = dr("quantity")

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
    ''' <summary>
    ''' Returns the number of rows removed. It is 0 when nothing matched or when the command failed,
    ''' and a failure leaves its reason in ErrorMessage. Example: keys matching one stored row
    ''' return 1.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intReturn As Integer = 0
        Dim sql As String

        Dim dbConnection As SqlClient.SqlConnection
        'used with SqlClient
        dbConnection = New SqlClient.SqlConnection
        dbConnection.ConnectionString = mstrConnection

        ' Open sits outside the Try, so a bad connection string or an unreachable server raises
        ' the exception to the caller instead of filling ErrorMessage.
        dbConnection.Open()

        Try

            sql = "DELETE" & vbCrLf
            sql += " FROM DSDBA.item_components" & vbCrLf
            sql += " WHERE item_type = @item_type" & vbCrLf
            sql += " AND component_id = @component_id" & vbCrLf
            sql += " AND seqno = @seqno" & vbCrLf
            sql += " AND company = @company"

            Dim dbCommand As SqlClient.SqlCommand
            dbCommand = New SqlClient.SqlCommand(sql, dbConnection)
            dbCommand.Parameters.AddWithValue("@item_type", If(mstrItemType, ""))
            dbCommand.Parameters.AddWithValue("@component_id", If(mstrComponentId, ""))
            dbCommand.Parameters.AddWithValue("@seqno", mintSeqno)
            dbCommand.Parameters.AddWithValue("@company", If(mstrCompany, ""))
            ' ExecuteNonQuery yields the rows affected by the DELETE. The count can exceed 1 only
            ' if several rows share all four key values.
            intReturn = dbCommand.ExecuteNonQuery
        Catch ex As Exception
            mstrErrorMessage = ex.Message
        End Try

        ' Runs after the Catch has absorbed any command error, so the connection is closed whether
        ' or not the delete succeeded.
        dbConnection.Close()

        Return intReturn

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

    Public Property ItemType() As String
        Get
            ItemType = mstrItemType
        End Get
        Set(ByVal value As String)
            mstrItemType = value
        End Set
    End Property
    Public Property ComponentId() As String
        Get
            ComponentId = mstrComponentId
        End Get
        Set(ByVal value As String)
            mstrComponentId = value
        End Set
    End Property
    ''' <summary>
    ''' Part of the key for all three methods; 0 is a valid value, not "unset", as far as the code
    ''' is concerned.
    ''' </summary>
    Public Property Seqno() As Integer
        Get
            Seqno = mintSeqno
        End Get
        Set(ByVal value As Integer)
            mintSeqno = value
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
    Public Property StemValue() As String
        Get
            StemValue = mstrStemValue
        End Get
        Set(ByVal value As String)
            mstrStemValue = value
        End Set
    End Property
    Public Property Quantity() As Double
        Get
            Quantity = mdblQuantity
        End Get
        Set(ByVal value As Double)
            mdblQuantity = value
        End Set
    End Property

End Class
