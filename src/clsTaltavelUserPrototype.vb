''' <summary>
''' Maps one row of DSDBA.USER_PROTOTYPES, keyed by Usergroup and PrototypeNo, onto an object with
''' Save, Retrieve and Delete. All three share the same WHERE clause: Usergroup as a parameter and
''' PrototypeNo formatted into the text. Save requires Usergroup, Maintain and AllowUse, while seven
''' flag columns are optional and stored as NULL when empty. Retrieve skips NULL flags, so those
''' properties keep their previous values, and a Save after that writes the earlier values back.
''' Errors are caught into ErrorMessage, printed when Testing is True, leaving the result False or
''' 0.
''' </summary>
Public Class clsTaltavelUserPrototype

    'local variable(s) to hold property value(s)
    Private mstrConnection As String 'local copy
    Private mintMaintainerID As Integer 'local copy
    Private mblnTesting As Boolean 'local copy
    ''' <summary>
    ''' Set by each method on a caught exception or a failed required-field check and never cleared
    ''' by them, so it can hold text from an earlier call.
    ''' </summary>
    Private mstrErrorMessage As String 'local copy
    Private mstrUsergroup As String 'local copy
    Private mintPrototypeNo As Integer 'local copy
    Private mstrMaintain As String 'local copy
    ''' <summary>
    ''' Required on Save along with Usergroup and Maintain; an empty or Nothing value stops the Save
    ''' before anything is written.
    ''' </summary>
    Private mstrAllowUse As String 'local copy
    ''' <summary>
    ''' First of seven optional flags, running through mstrNominalMandatory: Save stores empty or
    ''' Nothing as NULL, and Retrieve leaves the field untouched when the column is NULL.
    ''' </summary>
    Private mstrDeptMandatory As String 'local copy
    Private mstrRefMandatory As String 'local copy
    Private mstrDelyMandatory As String 'local copy
    Private mstrEditGenericOnly As String 'local copy
    Private mstrNoCreateAndAuth As String 'local copy
    Private mstrDueDateMandatory As String 'local copy
    Private mstrNominalMandatory As String 'local copy

    ''' <summary>
    ''' Save this class.
    ''' </summary>
    Public Function Save() As Boolean

        ' Returns True only when the adapter reports exactly one affected row; every early exit
        ' and caught exception leaves it False.
        Save = False

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String
        Dim intRecordsAffected As Integer

        dbConnection.ConnectionString = mstrConnection
        ' Opened before the Try, so connection failures throw to the caller instead of setting
        ' ErrorMessage.
        dbConnection.Open()

        Try

            strSQL = "SELECT *" & vbNewLine &
                     " FROM DSDBA.USER_PROTOTYPES" & vbNewLine &
                     " WHERE USERGROUP = @usergroup" & vbNewLine
            ' PrototypeNo enters the statement as Integer text, e.g. 3 gives AND PROTOTYPE_NO = 3,
            ' while Usergroup stays a parameter.
            strSQL = strSQL &
                     " AND PROTOTYPE_NO = " & mintPrototypeNo

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            ' Nothing is sent as "", so the query still runs; the required check below then
            ' rejects the empty Usergroup.
            dbCommand.Parameters.AddWithValue("@usergroup", If(mstrUsergroup, ""))
            Dim dbDataAdapter As New SqlClient.SqlDataAdapter : Dim dsInsert As New DataSet("dsInsert") : Dim drInsert As DataRow
            Dim dbCommandBuilder As SqlClient.SqlCommandBuilder
            Dim connLocal As SqlClient.SqlConnection

            dbDataAdapter.SelectCommand = dbCommand
            ' The "Insert" table name must match the one passed to Update, and the
            ' SqlCommandBuilder derives INSERT and UPDATE from this adapter's SELECT, so the Fill
            ' must come first.
            dbDataAdapter.Fill(dsInsert, "Insert")
            dbCommandBuilder = New SqlClient.SqlCommandBuilder(dbDataAdapter)
            ' Same object as dbConnection, so the Finally disposes it on every exit, including the
            ' required-field exits that skip the final Close.
            connLocal = dbConnection
            Try
                ' No match adds a new row to insert; otherwise the first matched row is updated,
                ' with its key columns rewritten to the values used to find it.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    drInsert = dsInsert.Tables(0).NewRow
                    dsInsert.Tables(0).Rows.Add(drInsert)
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' VB treats Nothing as equal to "", so both exit here with Save False and
                ' ErrorMessage naming the first missing required field in column order.
                If mstrUsergroup <> "" Then
                    drInsert.Item("usergroup") = mstrUsergroup
                Else
                    mstrErrorMessage = "The property for string field Usergroup cannot be null."
                    Exit Function
                End If

                drInsert.Item("prototype_no") = mintPrototypeNo

                If mstrMaintain <> "" Then
                    drInsert.Item("maintain") = mstrMaintain
                Else
                    mstrErrorMessage = "The property for string field Maintain cannot be null."
                    Exit Function
                End If

                If mstrAllowUse <> "" Then
                    drInsert.Item("allow_use") = mstrAllowUse
                Else
                    mstrErrorMessage = "The property for string field AllowUse cannot be null."
                    Exit Function
                End If

                ' Optional flag: empty or Nothing becomes DBNull, so clearing the property and
                ' saving stores NULL; the same pattern follows for the other six flags.
                If mstrDeptMandatory <> "" Then
                    drInsert.Item("dept_mandatory") = mstrDeptMandatory
                Else
                    drInsert.Item("dept_mandatory") = DBNull.Value
                End If

                If mstrRefMandatory <> "" Then
                    drInsert.Item("ref_mandatory") = mstrRefMandatory
                Else
                    drInsert.Item("ref_mandatory") = DBNull.Value
                End If

                If mstrDelyMandatory <> "" Then
                    drInsert.Item("dely_mandatory") = mstrDelyMandatory
                Else
                    drInsert.Item("dely_mandatory") = DBNull.Value
                End If

                If mstrEditGenericOnly <> "" Then
                    drInsert.Item("edit_generic_only") = mstrEditGenericOnly
                Else
                    drInsert.Item("edit_generic_only") = DBNull.Value
                End If

                If mstrNoCreateAndAuth <> "" Then
                    drInsert.Item("no_create_and_auth") = mstrNoCreateAndAuth
                Else
                    drInsert.Item("no_create_and_auth") = DBNull.Value
                End If

                If mstrDueDateMandatory <> "" Then
                    drInsert.Item("due_date_mandatory") = mstrDueDateMandatory
                Else
                    drInsert.Item("due_date_mandatory") = DBNull.Value
                End If

                If mstrNominalMandatory <> "" Then
                    drInsert.Item("nominal_mandatory") = mstrNominalMandatory
                Else
                    drInsert.Item("nominal_mandatory") = DBNull.Value
                End If

                ' Save / Update.
                intRecordsAffected = dbDataAdapter.Update(dsInsert, "Insert")

                If intRecordsAffected = 1 Then
                    Save = True
                End If

            Finally
                If connLocal Is Nothing = False Then
                    connLocal.Dispose()
                End If
            End Try

            dbDataAdapter = Nothing : dsInsert = Nothing

        Catch herr As Exception

            ' Exceptions from the SELECT, the Update or a conversion end here, with Save still
            ' False.
            mstrErrorMessage = herr.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        dbConnection.Close()

    End Function


    ''' <summary>
    ''' Retrieve this class.
    ''' </summary>
    Public Function Retrieve() As Boolean

        ' Returns True only when exactly one row matches Usergroup and PrototypeNo; zero rows
        ' leaves every field as it was.
        Retrieve = False

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "SELECT *" & vbNewLine &
                     " FROM DSDBA.USER_PROTOTYPES" & vbNewLine &
                     " WHERE USERGROUP = @usergroup" & vbNewLine
            strSQL = strSQL &
                     " AND PROTOTYPE_NO = " & mintPrototypeNo

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            dbCommand.Parameters.AddWithValue("@usergroup", If(mstrUsergroup, ""))
            Dim dbDataAdapter As New SqlClient.SqlDataAdapter : Dim dsLookup As New DataSet("dsLookup") : Dim drLookup As DataRow
            dbDataAdapter.SelectCommand = dbCommand
            dbDataAdapter.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                ' The four required columns are converted on assignment; a NULL in one throws into
                ' the Catch, after the earlier fields have already been overwritten.
                mstrUsergroup = drLookup.Item("usergroup")
                mintPrototypeNo = drLookup.Item("prototype_no")
                mstrMaintain = drLookup.Item("maintain")
                mstrAllowUse = drLookup.Item("allow_use")
                ' Each NULL flag is skipped rather than cleared, e.g. an instance that read
                ' dept_mandatory from one row and then retrieves a row where it is NULL keeps the
                ' first row's value.
                If Not (drLookup.IsNull("dept_mandatory")) Then
                    mstrDeptMandatory = drLookup.Item("dept_mandatory")
                End If
                If Not (drLookup.IsNull("ref_mandatory")) Then
                    mstrRefMandatory = drLookup.Item("ref_mandatory")
                End If
                If Not (drLookup.IsNull("dely_mandatory")) Then
                    mstrDelyMandatory = drLookup.Item("dely_mandatory")
                End If
                If Not (drLookup.IsNull("edit_generic_only")) Then
                    mstrEditGenericOnly = drLookup.Item("edit_generic_only")
                End If
                If Not (drLookup.IsNull("no_create_and_auth")) Then
                    mstrNoCreateAndAuth = drLookup.Item("no_create_and_auth")
                End If
                If Not (drLookup.IsNull("due_date_mandatory")) Then
                    mstrDueDateMandatory = drLookup.Item("due_date_mandatory")
                End If
                If Not (drLookup.IsNull("nominal_mandatory")) Then
                    mstrNominalMandatory = drLookup.Item("nominal_mandatory")
                End If
                Retrieve = True
            End If

            ' close the DB objects...
            dbDataAdapter = Nothing : dsLookup = Nothing

        Catch herr As Exception

            mstrErrorMessage = herr.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        dbConnection.Close()

    End Function

    ''' <summary>
    ''' Delete this class.
    ''' </summary>
    Public Function Delete() As Integer

        ' Returns the ExecuteNonQuery count for the Usergroup and PrototypeNo pair, 0 when nothing
        ' matched or an exception was caught; the fields are left as they were.
        Delete = 0

        Dim dbConnection As New SqlClient.SqlConnection
        Dim strSQL As String

        dbConnection.ConnectionString = mstrConnection
        dbConnection.Open()

        Try

            strSQL = "DELETE" & vbNewLine &
                     " FROM DSDBA.USER_PROTOTYPES" & vbNewLine &
                     " WHERE USERGROUP = @usergroup" & vbNewLine
            strSQL = strSQL &
                     " AND PROTOTYPE_NO = " & mintPrototypeNo

            ' End of SQL Statement...
            Dim dbCommand As New SqlClient.SqlCommand(strSQL, dbConnection)
            dbCommand.Parameters.AddWithValue("@usergroup", If(mstrUsergroup, ""))
            Delete = dbCommand.ExecuteNonQuery

        Catch herr As Exception

            mstrErrorMessage = herr.Message
            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        dbConnection.Close()

    End Function

    ' Read/Write Properties...
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal value As String)
            ' Must be set before any data method, since each opens a fresh connection from it.
            mstrConnection = value
        End Set
    End Property
    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal value As Integer)
            mintMaintainerID = value
        End Set
    End Property
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal value As Boolean)
            mblnTesting = value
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
    Public Property Usergroup() As String
        Get
            Usergroup = mstrUsergroup
        End Get
        Set(ByVal value As String)
            mstrUsergroup = value
        End Set
    End Property
    Public Property PrototypeNo() As Integer
        Get
            PrototypeNo = mintPrototypeNo
        End Get
        Set(ByVal value As Integer)
            mintPrototypeNo = value
        End Set
    End Property
    Public Property Maintain() As String
        Get
            Maintain = mstrMaintain
        End Get
        Set(ByVal value As String)
            mstrMaintain = value
        End Set
    End Property
    Public Property AllowUse() As String
        Get
            AllowUse = mstrAllowUse
        End Get
        Set(ByVal value As String)
            mstrAllowUse = value
        End Set
    End Property
    ''' <summary>
    ''' Any string is accepted here; Save stores it unchanged, and an empty string or Nothing
    ''' becomes NULL in the database.
    ''' </summary>
    Public Property DeptMandatory() As String
        Get
            DeptMandatory = mstrDeptMandatory
        End Get
        Set(ByVal value As String)
            mstrDeptMandatory = value
        End Set
    End Property
    Public Property RefMandatory() As String
        Get
            RefMandatory = mstrRefMandatory
        End Get
        Set(ByVal value As String)
            mstrRefMandatory = value
        End Set
    End Property
    Public Property DelyMandatory() As String
        Get
            DelyMandatory = mstrDelyMandatory
        End Get
        Set(ByVal value As String)
            mstrDelyMandatory = value
        End Set
    End Property
    Public Property EditGenericOnly() As String
        Get
            EditGenericOnly = mstrEditGenericOnly
        End Get
        Set(ByVal value As String)
            mstrEditGenericOnly = value
        End Set
    End Property
    Public Property NoCreateAndAuth() As String
        Get
            NoCreateAndAuth = mstrNoCreateAndAuth
        End Get
        Set(ByVal value As String)
            mstrNoCreateAndAuth = value
        End Set
    End Property
    Public Property DueDateMandatory() As String
        Get
            DueDateMandatory = mstrDueDateMandatory
        End Get
        Set(ByVal value As String)
            mstrDueDateMandatory = value
        End Set
    End Property
    Public Property NominalMandatory() As String
        Get
            NominalMandatory = mstrNominalMandatory
        End Get
        Set(ByVal value As String)
            mstrNominalMandatory = value
        End Set
    End Property


End Class
