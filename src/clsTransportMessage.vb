' Loads, saves and deletes one row of DSDBA.transport_msgs, keyed by the Short MessageCode, and
' can also find a row by its intrastat_code. Retrieve, Save and Delete build their WHERE clause
' from MessageCode. RetrieveFromCode sends IntrastatCode as a parameter and, on a single match,
' loads MessageCode as well, so later Save or Delete calls target that row. Save inserts when no
' row has the code and reads the new identity back into MessageCode. Caught exceptions go to
' ErrorMessage and, when Testing is True, to the console.
Imports System.Data.SqlClient
Public Class clsTransportMessage
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Short key, so any identity that Save reads back must lie between -32768 and 32767.
    ''' </summary>
    Private mshtMessageCode As Short
    Private mstrMessage As String
    ''' <summary>
    ''' Optional in the table; Save stores NULL for an empty value, and RetrieveFromCode uses this
    ''' value as its lookup key.
    ''' </summary>
    Private mstrIntrastatCode As String
    ''' <summary>
    ''' Returns MessageCode as it stands after the write: the new identity after an insert, or the
    ''' caller's value after an update. Returns 0 when Message is empty or when an exception is
    ''' caught. Example: MessageCode 0 with no matching row takes the insert path; if the database
    ''' assigns 5, MessageCode becomes 5 and Save returns 5.
    ''' </summary>
    Public Function Save() As Integer
        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim intCount As Integer
        Dim objCmd As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objBuilder As SqlCommandBuilder
        Dim objRow As DataRow
        Dim blnInsert As Boolean = False
        Save = 0
        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Open is outside the Try, so connection failures reach the caller instead of
        ' ErrorMessage.
        objCon.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL += " FROM DSDBA.transport_msgs" & vbNewLine
            strSQL = strSQL & " WHERE message_code = " & CStr(mshtMessageCode) & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            objAdapter = New SqlDataAdapter
            objDS = New DataSet("dsInsert")
            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(objDS, "Insert")
            ' The builder lets Update generate the INSERT or UPDATE statement from this SELECT,
            ' and it must exist before Update runs.
            objBuilder = New SqlCommandBuilder(objAdapter)
            ' Leaving this block, including through Exit Function, disposes the connection,
            ' because the alias refers to objCon.
            Using objTrans As SqlConnection = objCon
                If objDS.Tables(0).Rows.Count = 0 Then
                    'insert mode
                    objRow = objDS.Tables(0).NewRow
                    ' The row is only in the DataSet until Update, so an early exit below leaves
                    ' the table unchanged.
                    objDS.Tables(0).Rows.Add(objRow)
                    blnInsert = True
                Else
                    'update mode
                    objRow = objDS.Tables(0).Rows(0)
                End If
                'Allow for missing fields but of incorrect length
                objRow("message_code") = mshtMessageCode

                'Allow for missing fields but of incorrect length
                If mstrMessage <> "" Then
                    objRow("message") = mstrMessage
                Else
                    ' Nothing compares equal to "" here, so an unset Message also ends Save with a
                    ' result of 0.
                    mstrErrorMessage = "The property for string field Message cannot be null."
                    Exit Function
                End If
                'Allow for missing fields but of incorrect length
                If mstrIntrastatCode <> "" Then
                    objRow("intrastat_code") = mstrIntrastatCode
                Else
                    ' An empty or unset IntrastatCode is stored as NULL.
                    objRow("intrastat_code") = DBNull.Value
                End If
                'If no errors generated - commit whole update
                intCount = objAdapter.Update(objDS, "Insert")
                ' The read-back runs only when Update reports exactly one affected row.
                If intCount = 1 Then
                    ' Only an insert triggers the read-back, so an update never replaces
                    ' MessageCode.
                    If blnInsert Then
                        'Insert mode - get last id
                        Dim objIDCmd As New SqlCommand
                        With objIDCmd
                            .Connection = objCon
                            .CommandText = "SELECT @@IDENTITY"
                            ' CInt yields an Integer, and the assignment narrows it to Short. An
                            ' identity outside the Short range throws here, and the Catch records
                            ' the message.
                            mshtMessageCode = CInt(objIDCmd.ExecuteScalar())
                        End With
                    End If
                End If
            End Using
            ' The Short key is widened to Integer for the return value.
            Save = mshtMessageCode
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objCon.Close()
    End Function
    ''' <summary>
    ''' Returns True and reloads MessageCode, Message and a non-NULL intrastat_code only when
    ''' exactly one row has MessageCode. Zero rows returns False with nothing changed.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Dim blnOK As Boolean
        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim objCmd As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objRow As DataRow
        blnOK = False
        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        objCon.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL += " FROM DSDBA.transport_msgs" & vbNewLine
            strSQL = strSQL & " WHERE message_code = " & CStr(mshtMessageCode) & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            objAdapter = New SqlDataAdapter
            objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(objDS, "Lookup")
            If objDS.Tables(0).Rows.Count = 1 Then
                objRow = objDS.Tables(0).Rows(0)
                mshtMessageCode = CShort(objRow.Item("message_code"))
                mstrMessage = CStr(objRow.Item("message"))
                ' A NULL intrastat_code leaves IntrastatCode at its previous value instead of
                ' clearing it.
                If Not objRow.IsNull("intrastat_code") Then
                    mstrIntrastatCode = CStr(objRow.Item("intrastat_code"))
                End If
                blnOK = True
            End If
            objAdapter = Nothing
            objDS = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objCon.Close()
        Retrieve = blnOK
    End Function

    ''' <summary>
    ''' Returns the number of rows removed for MessageCode: 1 for a match, and 0 for no match or for
    ''' a caught exception.
    ''' </summary>
    Public Function Delete() As Integer
        Dim intRecord As Integer
        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim objCmd As SqlCommand
        intRecord = 0
        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        objCon.Open()
        Try
            strSQL = "DELETE" & vbNewLine
            strSQL += " FROM DSDBA.transport_msgs" & vbNewLine
            strSQL = strSQL & " WHERE message_code = " & CStr(mshtMessageCode) & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            intRecord = objCmd.ExecuteNonQuery
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objCon.Close()
        Delete = intRecord
    End Function
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal strValue As String)
            mstrConnection = strValue
        End Set
    End Property
    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal intValue As Integer)
            mintMaintainerID = intValue
        End Set
    End Property
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal blnValue As Boolean)
            mblnTesting = blnValue
        End Set
    End Property
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal strValue As String)
            mstrErrorMessage = strValue
        End Set
    End Property
    ''' <summary>
    ''' Key for Save, Retrieve and Delete. It is set by Save after an insert and by RetrieveFromCode
    ''' after a single match.
    ''' </summary>
    Public Property MessageCode() As Short
        Get
            MessageCode = mshtMessageCode
        End Get
        Set(ByVal shtValue As Short)
            mshtMessageCode = shtValue
        End Set
    End Property
    Public Property Message() As String
        Get
            Message = mstrMessage
        End Get
        Set(ByVal strValue As String)
            mstrMessage = strValue
        End Set
    End Property
    Public Property IntrastatCode() As String
        Get
            IntrastatCode = mstrIntrastatCode
        End Get
        Set(ByVal strValue As String)
            mstrIntrastatCode = strValue
        End Set
    End Property

    ''' <summary>
    ''' Finds the row whose intrastat_code equals IntrastatCode and loads its fields from it.
    ''' Returns True only for exactly one match. Zero matches, or two or more rows sharing the code,
    ''' return False with the properties unchanged.
    ''' </summary>
    Public Function RetrieveFromCode() As Boolean

        Dim blnOK As Boolean

        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim objCmd As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objRow As DataRow

        blnOK = False

        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        objCon.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL += " FROM DSDBA.transport_msgs" & vbNewLine
            strSQL = strSQL & " WHERE intrastat_code = @intrastat_code" & vbNewLine

            objCmd = New SqlCommand(strSQL, objCon)
            ' Nothing is sent as "". Because SQL equality never matches NULL, rows with a NULL
            ' intrastat_code cannot be found this way.
            objCmd.Parameters.AddWithValue("@intrastat_code", If(mstrIntrastatCode, ""))
            objAdapter = New SqlDataAdapter
            objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(objDS, "Lookup")


            If objDS.Tables(0).Rows.Count = 1 Then
                objRow = objDS.Tables(0).Rows(0)
                ' Loading MessageCode here makes later Save, Retrieve or Delete calls address the
                ' row just found.
                mshtMessageCode = CShort(objRow.Item("message_code"))
                mstrMessage = CStr(objRow.Item("message"))
                If Not objRow.IsNull("intrastat_code") Then
                    mstrIntrastatCode = CStr(objRow.Item("intrastat_code"))
                End If
                blnOK = True
            End If

            objAdapter = Nothing
            objDS = Nothing


        Catch ex As Exception
            ' An exception, such as CStr on a NULL message, returns False with the message stored,
            ' possibly after MessageCode was already replaced.
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        objCon.Close()

        RetrieveFromCode = blnOK

    End Function
End Class
