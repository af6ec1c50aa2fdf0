Imports System.Data.SqlClient

''' <summary>
''' The user group of a user logged on to a "Standalone" (no outside ledger) Taltavel database:
''' its DSDBA.USER_GROUP_INFO row. clsDatabaseLogon keeps it as FenbeNixUserGroup when Retrieve finds it.
''' </summary>
Public Class clsFenbeNixUserGroup

    Private mstrConnection As String
    Private mstrUsergroup As String = ""
    Private mstrErrorMessage As String = ""

    ''' <summary>
    ''' Reads the group's row. True when exactly one row is found.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Retrieve = False
        Dim conn As New SqlConnection
        conn.ConnectionString = mstrConnection
        Try
            conn.Open()
            Dim strSQL As String
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.USER_GROUP_INFO" & vbNewLine
            strSQL = strSQL & " WHERE user_group = @user_group" & vbNewLine
            Dim cmd As New SqlCommand(strSQL, conn)
            cmd.Parameters.AddWithValue("@user_group", If(mstrUsergroup, ""))
            Dim da As New SqlDataAdapter(cmd)
            Dim ds As New DataSet("dsLookup")
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                mstrUsergroup = ds.Tables(0).Rows(0)("user_group")
                Retrieve = True
            End If
        Catch ex As Exception
            mstrErrorMessage = ex.Message
        End Try
        conn.Close()

    End Function

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property Usergroup() As String
        Get
            Usergroup = mstrUsergroup
        End Get
        Set(ByVal Value As String)
            mstrUsergroup = Value
        End Set
    End Property

End Class
