' Loads, saves and deletes one row of SQSDBA.D_KEYLISTKEY, using the instance's properties both as
' the key and as the row buffer. Retrieve copies columns into the private fields. Save copies the
' fields into a filled DataSet row and lets a SqlCommandBuilder issue the INSERT or UPDATE. Delete
' runs a DELETE with the same WHERE clause. Callers set ConnectString and the key (Keylist and
' Keylistkey, or ID with MELRETIX) before any call, because each method rebuilds its query from
' them and opens its own connection. The connection opens before each Try, so only errors after
' the open become ErrorMessage.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Data access for one entry of a code list in SQSDBA.D_KEYLISTKEY. With MELRETIX set, the row is
''' addressed by ID. Otherwise it is addressed by the pair KEYLIST and KEYLISTKEY. Query failures go
''' to ErrorMessage.
''' </summary>
Public Class clsKeylistKey

    Private mstrConnection As String
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Holds the last error text. No method clears it, so it can keep a message from an earlier
    ''' call after a later one succeeds.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Read at the start of every call. It switches the WHERE clause of all three methods and
    ''' decides whether Retrieve loads ID, ParentNodeID and Folder.
    ''' </summary>
    Private mblnMELRETIX As Boolean
    Private mstrKeylist As String
    Private mstrKeylistkey As String
    Private mstrTitle As String
    ''' <summary>
    ''' Save treats 0 as unset and writes NULL. Keylistnumber = 0 stores NULL, while 7 stores 7, so
    ''' Save cannot store a real zero.
    ''' </summary>
    Private mintKeylistnumber As Integer
    ''' <summary>
    ''' Follows the same rule as the number: Save writes 0.0 as NULL and writes any other value,
    ''' negatives included.
    ''' </summary>
    Private mdblKeylistvalue As Double
    Private mstrKeylisttext As String

    ''' <summary>
    ''' Used only when MELRETIX is set. The Integer is concatenated into the SQL text as digits
    ''' instead of being passed as a parameter.
    ''' </summary>
    Private mintID As Integer
    ''' <summary>
    ''' Only a MELRETIX Retrieve loads it, and Save never writes PARENT_NODE_ID back, so setting the
    ''' property changes nothing stored.
    ''' </summary>
    Private mintParentNodeID As Integer
    ''' <summary>
    ''' Read from FOLDER by a MELRETIX Retrieve but never written by Save.
    ''' </summary>
    Private mintFolder As Short

    Public Function Save() As String

        Dim strSQL As String
        Dim sqlDataAdapter_Insert As SqlDataAdapter
        Dim dsInsert As DataSet
        Dim drInsert As DataRow
        Dim sqlCommandBuilder_Insert As SqlCommandBuilder
        Dim sqlConnection_Insert As SqlConnection
        Dim intRowsAffected As Integer
        Dim blnNewRow As Boolean = False

        ' Under Option Strict Off this becomes the string "0". Save returns it unless exactly one
        ' row is written.
        save = 0

        sqlConnection_Insert = New SqlConnection
        sqlConnection_Insert.ConnectionString = mstrConnection
        sqlConnection_Insert.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.D_KEYLISTKEY" & vbNewLine
            If mblnMELRETIX = True Then
                ' An ID of 42 produces "WHERE ID = 42". An ID of 0 matches no row unless one is
                ' stored with ID 0, so Save goes on to insert.
                strSQL = strSQL & " WHERE ID = " & mintID & vbNewLine
            Else
                strSQL = strSQL & " WHERE KEYLIST = @KEYLIST" & vbNewLine
                strSQL = strSQL & " AND KEYLISTKEY = @KEYLISTKEY" & vbNewLine
            End If

            Dim sqlCommand_Insert As New SqlCommand(strSQL, sqlConnection_Insert)
            ' Both parameters are always added. The MELRETIX query does not reference them.
            sqlCommand_Insert.Parameters.AddWithValue("@KEYLIST", If(mstrKeylist, ""))
            sqlCommand_Insert.Parameters.AddWithValue("@KEYLISTKEY", If(mstrKeylistkey, ""))
            sqlDataAdapter_Insert = New SqlDataAdapter
            dsInsert = New DataSet("dsInsert")
            sqlDataAdapter_Insert.SelectCommand = sqlCommand_Insert
            sqlDataAdapter_Insert.Fill(dsInsert, "Insert")
            ' Built on the adapter so that Update can generate the INSERT or UPDATE from this
            ' SELECT without explicit command text.
            sqlCommandBuilder_Insert = New SqlCommandBuilder(sqlDataAdapter_Insert)
            ' Disposing at the end of this block closes the connection. That also covers the
            ' validation exits below, where the Close at the end of Save is never reached.
            Using sqlConnection_Insert
                With dsInsert.Tables(0)
                    If .Rows.Count = 0 Then
                        drInsert = .NewRow
                        ' The row is added before validation. An early exit just abandons it in
                        ' the local DataSet.
                        .Rows.Add(drInsert)
                        blnNewRow = True
                    Else
                        drInsert = .Rows(0)
                    End If
                    ' These checks run for new and existing rows alike. On failure, nothing is
                    ' sent and the function returns "0". In MELRETIX mode, an existing row's KEYLIST
                    ' and KEYLISTKEY are overwritten with the current properties.
                    If mstrKeylist <> "" Then
                        drInsert("KEYLIST") = mstrKeylist
                    Else
                        mstrErrorMessage = "The property for string field Keylist cannot be null."
                        Exit Function
                    End If
                    If mstrKeylistkey <> "" Then
                        drInsert("KEYLISTKEY") = mstrKeylistkey
                    Else
                        mstrErrorMessage = "The property for string field Keylistkey cannot be null."
                        Exit Function
                    End If
                    If mstrTitle <> "" Then
                        drInsert("TITLE") = mstrTitle
                    Else
                        drInsert("TITLE") = System.DBNull.Value
                    End If
                    ' Nothing for an Integer is 0, so this test is simply Keylistnumber <> 0.
                    If mintKeylistnumber <> Nothing Then
                        drInsert("KEYLISTNUMBER") = mintKeylistnumber
                    Else
                        drInsert("KEYLISTNUMBER") = System.DBNull.Value
                    End If
                    If mdblKeylistvalue <> Nothing Then
                        drInsert("KEYLISTVALUE") = mdblKeylistvalue
                    Else
                        drInsert("KEYLISTVALUE") = System.DBNull.Value
                    End If
                    ' As with Title, an unset or empty text writes NULL.
                    If mstrKeylisttext <> "" Then
                        drInsert("KEYLISTTEXT") = mstrKeylisttext
                    Else
                        drInsert("KEYLISTTEXT") = System.DBNull.Value
                    End If

                    ' Sends the single added or modified row and returns how many rows the
                    ' database reported.
                    intRowsAffected = sqlDataAdapter_Insert.Update(dsInsert, "Insert")

                    ' Any other count leaves the return at "0", even though no exception occurred.
                    If intRowsAffected = 1 Then
                        If mblnMELRETIX = True Then
                            ' A freshly inserted MELRETIX row reads its ID. @@IDENTITY gives the
                            ' last identity generated in this connection's session, in any scope.
                            If blnNewRow Then
                                Dim sqlCommand_Identity As System.Data.SqlClient.SqlCommand = New System.Data.SqlClient.SqlCommand
                                sqlCommand_Identity.Connection = sqlConnection_Insert
                                sqlCommand_Identity.CommandText = "SELECT @@IDENTITY"
                                ' If this throws, the row is already inserted but the outer Catch
                                ' makes Save return "0" and ID keeps its old value. One case is
                                ' @@IDENTITY being NULL, which makes the Int32 conversion fail.
                                mintID = Convert.ToInt32(sqlCommand_Identity.ExecuteScalar())
                            End If
                        End If
                        ' The return value is the Keylistkey text in both modes. Callers read a
                        ' new ID through the ID property.
                        save = mstrKeylistkey
                    End If

                End With
            End Using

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

        ' Stays False unless exactly one row is found and every read below succeeds.
        retrieve = False

        Dim sqlConnection_Lookup As New SqlConnection
        sqlConnection_Lookup.ConnectionString = mstrConnection
        sqlConnection_Lookup.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.D_KEYLISTKEY" & vbNewLine
            If mblnMELRETIX = True Then
                strSQL = strSQL & " WHERE ID = " & mintID & vbNewLine
            Else
                strSQL = strSQL & " WHERE KEYLIST = @KEYLIST" & vbNewLine
                strSQL = strSQL & " AND KEYLISTKEY = @KEYLISTKEY" & vbNewLine
            End If

            Dim sqlCommand_Lookup As New SqlCommand(strSQL, sqlConnection_Lookup)
            sqlCommand_Lookup.Parameters.AddWithValue("@KEYLIST", If(mstrKeylist, ""))
            sqlCommand_Lookup.Parameters.AddWithValue("@KEYLISTKEY", If(mstrKeylistkey, ""))
            sqlDataAdapter_Lookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            sqlDataAdapter_Lookup.SelectCommand = sqlCommand_Lookup
            sqlDataAdapter_Lookup.Fill(dsLookup, "Lookup")
            ' Zero or several matches, such as duplicate key pairs, return False and change no
            ' field.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                drLookup = dsLookup.Tables(0).Rows(0)
                mstrKeylist = drLookup("KEYLIST")
                mstrKeylistkey = drLookup("KEYLISTKEY")
                ' NULL columns leave the field's earlier value, so an instance reused for another
                ' key can keep an old Title, number, value or text.
                If drLookup.IsNull("TITLE") = False Then
                    mstrTitle = drLookup("TITLE")
                End If
                If drLookup.IsNull("KEYLISTNUMBER") = False Then
                    mintKeylistnumber = drLookup("KEYLISTNUMBER")
                End If
                If drLookup.IsNull("KEYLISTVALUE") = False Then
                    mdblKeylistvalue = drLookup("KEYLISTVALUE")
                End If
                If drLookup.IsNull("KEYLISTTEXT") = False Then
                    mstrKeylisttext = drLookup("KEYLISTTEXT")
                End If

                ' ID, ParentNodeID and Folder are loaded only in MELRETIX mode.
                If mblnMELRETIX = True Then
                    ' These direct conversions throw on a NULL ID or FOLDER. The Catch then
                    ' returns False, although the fields above have already been overwritten.
                    mintID = drLookup("ID")
                    If drLookup.IsNull("PARENT_NODE_ID") = False Then
                        mintParentNodeID = drLookup("PARENT_NODE_ID")
                    End If
                    mintFolder = drLookup("FOLDER")
                End If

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

    ''' <summary>
    ''' Deletes by ID in MELRETIX mode, otherwise by KEYLIST and KEYLISTKEY. Returns the number of rows
    ''' removed, or 0 on failure.
    ''' </summary>
    Public Function Delete() As Integer

        Dim strSQL As String
        Dim intRowsAffected As Integer

        ' Stays 0 when an exception is caught below.
        Delete = 0

        Dim sqlConnection_Delete As New SqlConnection
        sqlConnection_Delete.ConnectionString = mstrConnection
        sqlConnection_Delete.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.D_KEYLISTKEY" & vbNewLine
            If mblnMELRETIX = True Then
                strSQL = strSQL & " WHERE ID = " & mintID & vbNewLine
            Else
                strSQL = strSQL & " WHERE KEYLIST = @KEYLIST" & vbNewLine
                strSQL = strSQL & " AND KEYLISTKEY = @KEYLISTKEY" & vbNewLine
            End If

            Dim sqlCommand_Delete As New SqlCommand(strSQL, sqlConnection_Delete)
            sqlCommand_Delete.Parameters.AddWithValue("@KEYLIST", If(mstrKeylist, ""))
            sqlCommand_Delete.Parameters.AddWithValue("@KEYLISTKEY", If(mstrKeylistkey, ""))
            ' In MELRETIX mode this removes the row with that ID. Otherwise it removes every row
            ' with the key pair, and the count covers all of them.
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

    ''' <summary>
    ''' Because each call rebuilds its query, switching this between Retrieve and Save changes which
    ''' row Save targets.
    ''' </summary>
    Public Property MELRETIX() As Boolean
        Get
            Return mblnMELRETIX
        End Get
        Set(ByVal Value As Boolean)
            mblnMELRETIX = Value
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

    Public Property Keylistkey() As String
        Get
            Return mstrKeylistkey
        End Get
        Set(ByVal Value As String)
            mstrKeylistkey = Value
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

    Public Property Keylistnumber() As Integer
        Get
            Return mintKeylistnumber
        End Get
        Set(ByVal Value As Integer)
            mintKeylistnumber = Value
        End Set
    End Property

    Public Property Keylistvalue() As Double
        Get
            Return mdblKeylistvalue
        End Get
        Set(ByVal Value As Double)
            mdblKeylistvalue = Value
        End Set
    End Property

    Public Property Keylisttext() As String
        Get
            Return mstrKeylisttext
        End Get
        Set(ByVal Value As String)
            mstrKeylisttext = Value
        End Set
    End Property

    ''' <summary>
    ''' In MELRETIX mode, 0 means a new row. Save fills in the generated ID after an insert.
    ''' </summary>
    Public Property ID() As Integer
        Get
            Return mintID
        End Get
        Set(ByVal Value As Integer)
            mintID = Value
        End Set
    End Property

    Public Property ParentNodeID() As Integer
        Get
            Return mintParentNodeID
        End Get
        Set(ByVal Value As Integer)
            mintParentNodeID = Value
        End Set
    End Property

    Public Property Folder() As Short
        Get
            Return mintFolder
        End Get
        Set(ByVal Value As Short)
            mintFolder = Value
        End Set
    End Property

#End Region


End Class
