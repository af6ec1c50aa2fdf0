' Maps one row of dsdba.projects, keyed by project_id, onto private fields exposed as properties.
' Save, Retrieve and Delete each open their own connection from ConnectString. Save fetches the
' row by ProjectId, adds a new row if none is found, copies every field into it and writes it
' through builder-generated commands, then reads @@IDENTITY after an insert. Five string fields
' are required. The other fields treat empty, 0 or DateTime.MinValue as NULL, and Retrieve turns
' NULL back into those same values. Exceptions are caught into ErrorMessage and echoed to the
' console when Testing is True.
Option Explicit On
Option Strict On

Imports System.Data.SqlClient

Public Class clsTaltavelProject

#Region "Class-level Variable Declarations"
    ''' <summary>
    ''' The Open call that uses this string sits outside each method's Try block, so a connection
    ''' failure propagates to the caller.
    ''' </summary>
    Private mstrConnection As String
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mintProjectId As Integer
    ''' <summary>
    ''' Company, Title, ProjectCode, Status and Sublevels are required by Save; an empty or Nothing
    ''' value stops the save with ErrorMessage set.
    ''' </summary>
    Private mstrCompany As String
    Private mstrTitle As String
    ''' <summary>
    ''' Written as it stands, so a level of 0 is stored as 0 and not as NULL.
    ''' </summary>
    Private mshtProjectLevel As Short
    Private mstrProjectCode As String
    Private mstrStatus As String
    Private mstrSublevels As String
    ''' <summary>
    ''' Every field from here down is optional: Save stores an empty string, 0 or DateTime.MinValue
    ''' as NULL, and Retrieve restores NULL to that same value.
    ''' </summary>
    Private mstrModule As String
    Private mstrShortTitle As String
    Private mintComponentId As Integer
    Private mintParentProjectId As Integer
    ''' <summary>
    ''' DateTime.MinValue, the default of an unset Date, marks NULL for both dates.
    ''' </summary>
    Private mdtStartDate As DateTime
    Private mdtEndDate As DateTime
    Private mintManager As Integer
    Private mintLeader As Integer
    Private mintSponsor As Integer
    Private mstrLedger As String
    Private mstrAccount As String
    Private mstrTextField1 As String
    Private mstrTextField2 As String
    Private mstrTextField3 As String
    Private mstrTextField4 As String
#End Region

#Region "Class-level Property Declarations"
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property ProjectId() As Integer
        Get
            ProjectId = mintProjectId
        End Get
        Set(ByVal Value As Integer)
            mintProjectId = Value
        End Set
    End Property

    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Title = mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property

    Public Property ProjectLevel() As Short
        Get
            ProjectLevel = mshtProjectLevel
        End Get
        Set(ByVal Value As Short)
            mshtProjectLevel = Value
        End Set
    End Property

    Public Property ProjectCode() As String
        Get
            ProjectCode = mstrProjectCode
        End Get
        Set(ByVal Value As String)
            mstrProjectCode = Value
        End Set
    End Property

    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property

    Public Property Sublevels() As String
        Get
            Sublevels = mstrSublevels
        End Get
        Set(ByVal Value As String)
            mstrSublevels = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes mstrModule, which Save and Retrieve map to the module column.
    ''' </summary>
    Public Property ProgramModule() As String
        Get
            ProgramModule = mstrModule
        End Get
        Set(ByVal Value As String)
            mstrModule = Value
        End Set
    End Property

    Public Property ShortTitle() As String
        Get
            ShortTitle = mstrShortTitle
        End Get
        Set(ByVal Value As String)
            mstrShortTitle = Value
        End Set
    End Property

    Public Property ComponentId() As Integer
        Get
            ComponentId = mintComponentId
        End Get
        Set(ByVal Value As Integer)
            mintComponentId = Value
        End Set
    End Property

    Public Property ParentProjectId() As Integer
        Get
            ParentProjectId = mintParentProjectId
        End Get
        Set(ByVal Value As Integer)
            mintParentProjectId = Value
        End Set
    End Property

    Public Property StartDate() As Date
        Get
            StartDate = mdtStartDate
        End Get
        Set(ByVal Value As Date)
            mdtStartDate = Value
        End Set
    End Property

    Public Property EndDate() As Date
        Get
            EndDate = mdtEndDate
        End Get
        Set(ByVal Value As Date)
            mdtEndDate = Value
        End Set
    End Property

    Public Property Manager() As Integer
        Get
            Manager = mintManager
        End Get
        Set(ByVal Value As Integer)
            mintManager = Value
        End Set
    End Property

    Public Property Leader() As Integer
        Get
            Leader = mintLeader
        End Get
        Set(ByVal Value As Integer)
            mintLeader = Value
        End Set
    End Property

    Public Property Sponsor() As Integer
        Get
            Sponsor = mintSponsor
        End Get
        Set(ByVal Value As Integer)
            mintSponsor = Value
        End Set
    End Property

    Public Property Ledger() As String
        Get
            Ledger = mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property

    Public Property Account() As String
        Get
            Account = mstrAccount
        End Get
        Set(ByVal Value As String)
            mstrAccount = Value
        End Set
    End Property

    Public Property TextField1() As String
        Get
            TextField1 = mstrTextField1
        End Get
        Set(ByVal Value As String)
            mstrTextField1 = Value
        End Set
    End Property

    Public Property TextField2() As String
        Get
            TextField2 = mstrTextField2
        End Get
        Set(ByVal Value As String)
            mstrTextField2 = Value
        End Set
    End Property

    Public Property TextField3() As String
        Get
            TextField3 = mstrTextField3
        End Get
        Set(ByVal Value As String)
            mstrTextField3 = Value
        End Set
    End Property

    Public Property TextField4() As String
        Get
            TextField4 = mstrTextField4
        End Get
        Set(ByVal Value As String)
            mstrTextField4 = Value
        End Set
    End Property

#End Region

#Region "Public Class Methods"
    ''' <summary>
    ''' Returns the saved project_id. It returns 0 when a required field is empty, when an exception
    ''' was caught, or when an update leaves the id unchanged and that id was 0.
    ''' </summary>
    Public Function Save() As Integer
        Save = 0
        Dim strsql As String
        Dim mcnPackages As New SqlConnection
        mcnPackages.ConnectionString = mstrConnection
        mcnPackages.Open()

        Try
            strsql = "SELECT *" & vbCrLf
            strsql = strsql & " FROM dsdba.projects" & vbCrLf
            strsql = strsql & " WHERE project_id = @project_id" & vbCrLf
            Dim cmdPackages As New SqlCommand(strsql, mcnPackages)
            cmdPackages.Parameters.AddWithValue("@project_id", mintProjectId)
            Dim daChargeTo As New SqlDataAdapter
            Dim dstChargeTo As New DataSet("dsInsert")
            daChargeTo.SelectCommand = cmdPackages
            daChargeTo.Fill(dstChargeTo, "Insert")
            Dim drChargeTo As DataRow
            ' Constructing the builder attaches it to the adapter, so Update can produce the
            ' INSERT or UPDATE from the SELECT; the variable is otherwise unused.
            Dim custCB As SqlCommandBuilder = New SqlCommandBuilder(daChargeTo)
            Dim insCommand As SqlCommand
            Dim intRecAffected As Integer
            Dim blnInsert As Boolean = False

            Using mcnPackages
                ' When no row has this id, a new row is added and Update will INSERT it; otherwise
                ' the fetched row is edited and Update will UPDATE it.
                If dstChargeTo.Tables(0).Rows.Count = 0 Then
                    drChargeTo = dstChargeTo.Tables(0).NewRow
                    dstChargeTo.Tables(0).Rows.Add(drChargeTo)
                    blnInsert = True
                Else
                    drChargeTo = dstChargeTo.Tables(0).Rows(0)
                End If


                ' Set on both paths; on an update this rewrites the same value the row was
                ' selected by.
                drChargeTo.Item("project_id") = mintProjectId
                ' On an empty required field, Exit Function leaves Save at 0 and skips Update, so
                ' nothing reaches the database, while leaving Using still disposes the connection.
                ' The checks run in the order Company, Title, ProjectCode, Status, Sublevels, so
                ' only the first empty one is reported. For example, with Company set and Title
                ' empty, ErrorMessage names Title.
                If mstrCompany <> "" Then
                    drChargeTo.Item("company") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Exit Function
                End If
                If mstrTitle <> "" Then
                    drChargeTo.Item("title") = mstrTitle
                Else
                    mstrErrorMessage = "The property for string field Title cannot be null."
                    Exit Function
                End If
                ' The level is written with no check, so any Short value is passed through.
                drChargeTo.Item("project_level") = mshtProjectLevel
                If mstrProjectCode <> "" Then
                    drChargeTo.Item("project_code") = mstrProjectCode
                Else
                    mstrErrorMessage = "The property for string field ProjectCode cannot be null."
                    Exit Function
                End If
                If mstrStatus <> "" Then
                    drChargeTo.Item("status") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Exit Function
                End If
                If mstrSublevels <> "" Then
                    drChargeTo.Item("sublevels") = mstrSublevels
                Else
                    mstrErrorMessage = "The property for string field Sublevels cannot be null."
                    Exit Function
                End If
                ' Optional strings start here; VB treats a Nothing string as equal to "", so unset
                ' and empty values both become NULL.
                If mstrModule <> "" Then
                    drChargeTo.Item("module") = mstrModule
                Else
                    drChargeTo.Item("module") = System.DBNull.Value
                End If
                If mstrShortTitle <> "" Then
                    drChargeTo.Item("short_title") = mstrShortTitle
                Else
                    drChargeTo.Item("short_title") = System.DBNull.Value
                End If
                ' For example, ComponentId 0 writes a NULL component_id, and Retrieve turns that
                ' NULL back into 0; an id of 0 is therefore always stored as NULL.
                If mintComponentId <> 0 Then
                    drChargeTo.Item("component_id") = mintComponentId
                Else
                    drChargeTo.Item("component_id") = System.DBNull.Value
                End If
                If mintParentProjectId <> 0 Then
                    drChargeTo.Item("parent_project_id") = mintParentProjectId
                Else
                    drChargeTo.Item("parent_project_id") = System.DBNull.Value
                End If
                ' An unset date holds DateTime.MinValue and is saved as NULL; any other date is
                ' written as it is.
                If mdtStartDate <> System.DateTime.MinValue Then
                    drChargeTo.Item("start_date") = mdtStartDate
                Else
                    drChargeTo.Item("start_date") = System.DBNull.Value
                End If
                If mdtEndDate <> System.DateTime.MinValue Then
                    drChargeTo.Item("end_date") = mdtEndDate
                Else
                    drChargeTo.Item("end_date") = System.DBNull.Value
                End If
                ' Manager, Leader and Sponsor follow the same rule as the ids above: 0 becomes
                ' NULL.
                If mintManager <> 0 Then
                    drChargeTo.Item("manager") = mintManager
                Else
                    drChargeTo.Item("manager") = System.DBNull.Value
                End If
                If mintLeader <> 0 Then
                    drChargeTo.Item("leader") = mintLeader
                Else
                    drChargeTo.Item("leader") = System.DBNull.Value
                End If
                If mintSponsor <> 0 Then
                    drChargeTo.Item("sponsor") = mintSponsor
                Else
                    drChargeTo.Item("sponsor") = System.DBNull.Value
                End If
                If mstrLedger <> "" Then
                    drChargeTo.Item("ledger") = mstrLedger
                Else
                    drChargeTo.Item("ledger") = System.DBNull.Value
                End If
                If mstrAccount <> "" Then
                    drChargeTo.Item("account") = mstrAccount
                Else
                    drChargeTo.Item("account") = System.DBNull.Value
                End If
                If mstrTextField1 <> "" Then
                    drChargeTo.Item("text_field_1") = mstrTextField1
                Else
                    drChargeTo.Item("text_field_1") = System.DBNull.Value
                End If
                If mstrTextField2 <> "" Then
                    drChargeTo.Item("text_field_2") = mstrTextField2
                Else
                    drChargeTo.Item("text_field_2") = System.DBNull.Value
                End If
                If mstrTextField3 <> "" Then
                    drChargeTo.Item("text_field_3") = mstrTextField3
                Else
                    drChargeTo.Item("text_field_3") = System.DBNull.Value
                End If
                If mstrTextField4 <> "" Then
                    drChargeTo.Item("text_field_4") = mstrTextField4
                Else
                    drChargeTo.Item("text_field_4") = System.DBNull.Value
                End If

                ' Runs the generated command and returns the number of rows written, which is 1 on
                ' success since the table holds one row.
                intRecAffected = daChargeTo.Update(dstChargeTo, "Insert")


                If intRecAffected = 1 Then
                    ' This runs only for a new row: @@IDENTITY gives the last identity value
                    ' created on this connection, so it must be read before Using disposes the
                    ' connection. For example, an identity of 340 makes ProjectId and Save's
                    ' result 340.
                    If blnInsert Then
                        insCommand = New SqlCommand
                        insCommand.Connection = mcnPackages
                        insCommand.CommandText = "SELECT @@IDENTITY"
                        mintProjectId = Convert.ToInt32(insCommand.ExecuteScalar)
                    End If
                End If
            End Using
            ' On an update the field is unchanged, so the caller gets back the id it passed in.
            Save = mintProjectId
            daChargeTo = Nothing
            dstChargeTo = Nothing
        Catch er As System.Exception
            mstrErrorMessage = er.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try


        ' An Exit Function above skips this line. After an exception raised before the Using
        ' block, it closes the connection opened at the start.
        mcnPackages.Close()
    End Function

    ''' <summary>
    ''' Loads every field from the single row whose project_id matches and returns True. It returns
    ''' False when no single row matches or an exception was caught; in the no-match case the fields
    ''' keep their old values.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Retrieve = False
        Dim strsql As String

        Dim mcnPackages As New SqlConnection
        mcnPackages.ConnectionString = mstrConnection
        mcnPackages.Open()

        Try
            strsql = "SELECT *" & vbCrLf
            strsql = strsql & " FROM dsdba.projects" & vbCrLf
            strsql = strsql & " WHERE project_id = @project_id" & vbCrLf
            Dim cmdPackages As New SqlCommand(strsql, mcnPackages)
            cmdPackages.Parameters.AddWithValue("@project_id", mintProjectId)
            Dim daChargeTo As New SqlDataAdapter
            Dim dstChargeTo As New DataSet("dsLookup")
            Dim drChargeTo As DataRow


            daChargeTo.SelectCommand = cmdPackages
            daChargeTo.Fill(dstChargeTo, "Lookup")

            If dstChargeTo.Tables(0).Rows.Count = 1 Then
                drChargeTo = dstChargeTo.Tables(0).Rows(0)
                ' The required columns are read without a NULL check. A NULL here makes the
                ' conversion throw, so Retrieve returns False after the fields assigned before it
                ' were already replaced.
                mintProjectId = CInt(drChargeTo.Item("project_id"))
                mstrCompany = CStr(drChargeTo.Item("company"))
                mstrTitle = CStr(drChargeTo.Item("title"))
                ' CShort narrows the stored level into the Short field; a value outside the Short
                ' range throws and is caught like any other failure.
                mshtProjectLevel = CShort(drChargeTo.Item("project_level"))
                mstrProjectCode = CStr(drChargeTo.Item("project_code"))
                mstrStatus = CStr(drChargeTo.Item("status"))
                mstrSublevels = CStr(drChargeTo.Item("sublevels"))
                ' Optional fields are cleared first, so a NULL column leaves the field unset
                ' rather than carrying over a value from an earlier record.
                mstrModule = Nothing
                mstrShortTitle = Nothing
                mintComponentId = 0
                mintParentProjectId = 0
                mdtStartDate = System.DateTime.MinValue
                mdtEndDate = System.DateTime.MinValue
                mintManager = 0
                mintLeader = 0
                mintSponsor = 0
                mstrLedger = Nothing
                mstrAccount = Nothing
                mstrTextField1 = Nothing
                mstrTextField2 = Nothing
                mstrTextField3 = Nothing
                mstrTextField4 = Nothing
                ' Each optional column is copied only when it is not NULL; otherwise the cleared
                ' value set above stays.
                If Not (drChargeTo.IsNull("module")) Then
                    mstrModule = CStr(drChargeTo.Item("module"))
                End If
                If Not (drChargeTo.IsNull("short_title")) Then
                    mstrShortTitle = CStr(drChargeTo.Item("short_title"))
                End If
                If Not (drChargeTo.IsNull("component_id")) Then
                    mintComponentId = CInt(drChargeTo.Item("component_id"))
                End If
                If Not (drChargeTo.IsNull("parent_project_id")) Then
                    mintParentProjectId = CInt(drChargeTo.Item("parent_project_id"))
                End If
                ' For example, a NULL start_date leaves StartDate at DateTime.MinValue, which a
                ' later Save writes back as NULL, so the column stays NULL across a round trip.
                If Not (drChargeTo.IsNull("start_date")) Then
                    mdtStartDate = CDate(drChargeTo.Item("start_date"))
                End If
                If Not (drChargeTo.IsNull("end_date")) Then
                    mdtEndDate = CDate(drChargeTo.Item("end_date"))
                End If
                If Not (drChargeTo.IsNull("manager")) Then
                    mintManager = CInt(drChargeTo.Item("manager"))
                End If
                If Not (drChargeTo.IsNull("leader")) Then
                    mintLeader = CInt(drChargeTo.Item("leader"))
                End If
                If Not (drChargeTo.IsNull("sponsor")) Then
                    mintSponsor = CInt(drChargeTo.Item("sponsor"))
                End If
                If Not (drChargeTo.IsNull("ledger")) Then
                    mstrLedger = CStr(drChargeTo.Item("ledger"))
                End If
                If Not (drChargeTo.IsNull("account")) Then
                    mstrAccount = CStr(drChargeTo.Item("account"))
                End If
                If Not (drChargeTo.IsNull("text_field_1")) Then
                    mstrTextField1 = CStr(drChargeTo.Item("text_field_1"))
                End If
                If Not (drChargeTo.IsNull("text_field_2")) Then
                    mstrTextField2 = CStr(drChargeTo.Item("text_field_2"))
                End If
                If Not (drChargeTo.IsNull("text_field_3")) Then
                    mstrTextField3 = CStr(drChargeTo.Item("text_field_3"))
                End If
                If Not (drChargeTo.IsNull("text_field_4")) Then
                    mstrTextField4 = CStr(drChargeTo.Item("text_field_4"))
                End If
                Retrieve = True
            End If
            daChargeTo = Nothing
            dstChargeTo = Nothing
        Catch er As System.Exception
            mstrErrorMessage = er.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        mcnPackages.Close()
    End Function

    ''' <summary>
    ''' Deletes the row whose project_id equals ProjectId and returns the number of rows removed: 1
    ''' on a match, 0 for no match or a caught exception. The fields are kept, so a Save right after
    ''' a successful delete would insert the row again.
    ''' </summary>
    Public Function Delete() As Integer
        Delete = 0
        Dim strsql As String
        Dim mcnPackages As New SqlConnection
        mcnPackages.ConnectionString = mstrConnection
        mcnPackages.Open()

        Try
            strsql = "DELETE" & vbCrLf
            strsql = strsql & " FROM dsdba.projects" & vbCrLf
            strsql = strsql & " WHERE project_id = @project_id" & vbCrLf
            Dim cmdPackages As New SqlCommand(strsql, mcnPackages)
            cmdPackages.Parameters.AddWithValue("@project_id", mintProjectId)

            ' ExecuteNonQuery's row count becomes the return value; if it throws, Delete keeps its
            ' initial 0.
            Delete = cmdPackages.ExecuteNonQuery()
        Catch er As System.Exception
            mstrErrorMessage = er.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        mcnPackages.Close()
    End Function

#End Region
End Class
