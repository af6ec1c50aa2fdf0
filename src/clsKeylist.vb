' Reads, writes and deletes one SQSDBA.M_KEYLIST row chosen by the Keylist property, keeping its
' columns in private fields behind properties. Callers set ConnectString and Keylist before any
' call, because each method builds its query from them and opens its own connection. Save copies
' Keylist and Title into a filled DataSet row and lets a SqlCommandBuilder write it. Retrieve
' copies the columns back, including HIERARCHICAL, and Delete removes matching rows. Exceptions
' raised after the connection opens become ErrorMessage, echoed to the console when Testing is
' set, and the method returns "0", False or 0.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsKeylist

    Private mstrConnection As String
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Holds the last error text. No method clears it, so it can still hold an old message after a
    ''' later call succeeds.
    ''' </summary>
    Private mstrErrorMessage As String

    Private mstrKeylist As String
    Private mstrTitle As String
    ''' <summary>
    ''' Only Retrieve fills it, and Save never writes it. It becomes 0 when HIERARCHICAL cannot be
    ''' read.
    ''' </summary>
    Private mintHierarchical As Short

    Public Function Save() As String

        Dim strSQL As String
        Dim sqlDataAdapter_Insert As SqlDataAdapter
        Dim dsInsert As DataSet
        Dim drInsert As DataRow
        Dim sqlCommandBuilder_Insert As SqlCommandBuilder
        Dim sqlConnection_Insert As SqlConnection
        Dim intRowsAffected As Integer

        ' Under Option Strict Off the 0 converts to the string "0". Save returns that whenever it
        ' does not reach the final assignment of the key.
        save = 0

        sqlConnection_Insert = New SqlConnection
        sqlConnection_Insert.ConnectionString = mstrConnection
        ' The connection opens before the Try, so a connection failure is not caught here and
        ' reaches the caller.
        sqlConnection_Insert.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_KEYLIST" & vbNewLine
            strSQL = strSQL & " WHERE KEYLIST = @KEYLIST" & vbNewLine

            Dim sqlCommand_Insert As New SqlCommand(strSQL, sqlConnection_Insert)
            ' Nothing is replaced by an empty string so the parameter always carries a value.
            sqlCommand_Insert.Parameters.AddWithValue("@KEYLIST", If(mstrKeylist, ""))
            sqlDataAdapter_Insert = New SqlDataAdapter
            dsInsert = New DataSet("dsInsert")
            sqlDataAdapter_Insert.SelectCommand = sqlCommand_Insert
            sqlDataAdapter_Insert.Fill(dsInsert, "Insert")
            ' The builder derives INSERT and UPDATE commands from this SELECT, and Update uses
            ' them for the new or changed row.
            sqlCommandBuilder_Insert = New SqlCommandBuilder(sqlDataAdapter_Insert)
            ' The connection is disposed when this block ends. That includes the Exit Function
            ' path, where the Close at the end of Save is skipped.
            Using sqlConnection_Insert
                With dsInsert.Tables(0)
                    If .Rows.Count = 0 Then
                        drInsert = .NewRow
                        .Rows.Add(drInsert)
                        ' In Visual Basic, Nothing compares equal to "", so an unset Keylist also
                        ' reaches the error branch. The added row is discarded without Update
                        ' being called, and Save returns "0".
                        If mstrKeylist <> "" Then
                            drInsert("KEYLIST") = mstrKeylist
                        Else
                            mstrErrorMessage = "The property for string field Keylist cannot be null."
                            Exit Function
                        End If
                    Else
                        ' An existing row keeps its stored KEYLIST. Only TITLE is rewritten.
                        drInsert = .Rows(0)
                    End If
                    If mstrTitle <> "" Then
                        drInsert("TITLE") = mstrTitle
                    Else
                        ' An empty or unset Title clears the stored title instead of leaving it
                        ' unchanged.
                        drInsert("TITLE") = System.DBNull.Value
                    End If
                    intRowsAffected = sqlDataAdapter_Insert.Update(dsInsert, "Insert")
                End With
            End Using
            save = mstrKeylist

            sqlDataAdapter_Insert = Nothing
            dsInsert = Nothing

        Catch es_save As Exception
            mstrErrorMessage = es_save.Message

            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        sqlConnection_Insert.Close()

    End Function

    Public Function Retrieve() As Boolean

        Dim strSQL As String
        Dim sqlDataAdapter_Lookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLookup As DataRow

        retrieve = False

        Dim sqlConnection_Lookup As New SqlConnection
        sqlConnection_Lookup.ConnectionString = mstrConnection
        sqlConnection_Lookup.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_KEYLIST" & vbNewLine
            strSQL = strSQL & " WHERE KEYLIST = @KEYLIST" & vbNewLine

            Dim sqlCommand_Lookup As New SqlCommand(strSQL, sqlConnection_Lookup)
            sqlCommand_Lookup.Parameters.AddWithValue("@KEYLIST", If(mstrKeylist, ""))
            sqlDataAdapter_Lookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            sqlDataAdapter_Lookup.SelectCommand = sqlCommand_Lookup
            sqlDataAdapter_Lookup.Fill(dsLookup, "Lookup")
            ' Exactly one matching row is required. Zero or several matches leave every field
            ' untouched and return False.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                ' The key is reloaded from the row, replacing the value that was used in the
                ' query.
                mstrKeylist = drLookup("KEYLIST")
                ' A NULL title leaves any earlier Title value in place, so a reused instance can
                ' keep an old title.
                If drLookup.IsNull("TITLE") = False Then
                    mstrTitle = drLookup("TITLE")
                End If
                ' The inner Try turns any failure reading HIERARCHICAL into 0 without failing
                ' Retrieve. One such failure is a NULL that cannot convert to Short.
                Try
                    mintHierarchical = drLookup("HIERARCHICAL")
                Catch es_hierarchical As Exception
                    mintHierarchical = 0
                End Try
                retrieve = True
            End If

            sqlDataAdapter_Lookup = Nothing
            dsLookup = Nothing

        Catch es_get As Exception
            mstrErrorMessage = es_get.Message

            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        sqlConnection_Lookup.Close()

    End Function

    Public Function Delete() As Integer

        Dim strSQL As String
        Dim intRowsAffected As Integer

        Delete = 0

        Dim sqlConnection_Delete As New SqlConnection
        sqlConnection_Delete.ConnectionString = mstrConnection
        sqlConnection_Delete.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_KEYLIST" & vbNewLine
            strSQL = strSQL & " WHERE KEYLIST = @KEYLIST" & vbNewLine

            Dim sqlCommand_Delete As New SqlCommand(strSQL, sqlConnection_Delete)
            sqlCommand_Delete.Parameters.AddWithValue("@KEYLIST", If(mstrKeylist, ""))
            ' Returns how many rows the DELETE removed: 0 when no row has this key.
            intRowsAffected = sqlCommand_Delete.ExecuteNonQuery

            Delete = intRowsAffected

        Catch es_delete As Exception
            mstrErrorMessage = es_delete.Message

            If mblnTesting = True Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        sqlConnection_Delete.Close()

    End Function

#Region "Public Properties"

    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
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

    Public Property Keylist() As String
        Get
            Return mstrKeylist
        End Get
        Set(ByVal Value As String)
            mstrKeylist = Value
        End Set
    End Property

    Public Property Title() As String
        Get
            Return mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property

    Public ReadOnly Property Hierarchical() As Short
        Get
            Return mintHierarchical
        End Get
    End Property

#End Region


End Class
