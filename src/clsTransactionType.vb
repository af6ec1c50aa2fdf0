' Loads, saves and deletes one row of DSDBA.Transaction_Types, keyed by the string Code. Callers
' set ConnectString and Code first. Retrieve fills Title from the matching row, Save writes Code
' and Title back (inserting when no row has that code), and Delete removes the row. Each query
' passes Code as the @code parameter, sending Nothing as an empty string. Caught exceptions go to
' ErrorMessage, and to the console when Testing is True.
Imports System.Data.SqlClient
Public Class clsTransactionType
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mstrCode As String
    Private mstrTitle As String
    ''' <summary>
    ''' Returns Code when exactly one row was inserted or updated. Returns "" when Code or Title is
    ''' empty, when the count differs from 1, or when an exception is caught. The key comes from the
    ''' caller, so nothing is read back after an insert.
    ''' </summary>
    Public Function Save() As String
        Dim objCon As SqlConnection
        Dim strSQL As String
        Dim intCount As Integer
        Dim objCmd As SqlCommand
        Dim objAdapter As SqlDataAdapter
        Dim objDS As DataSet
        Dim objBuilder As SqlCommandBuilder
        Dim objRow As DataRow
        Save = ""
        objCon = New SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Open is outside the Try, so connection failures reach the caller rather than
        ' ErrorMessage.
        objCon.Open()
        Try
            strSQL = "SELECT *" & vbNewLine
            strSQL += " FROM DSDBA.Transaction_Types" & vbNewLine
            strSQL += " WHERE code = @code" & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            ' If maps Nothing to "", so the parameter always carries a string value.
            objCmd.Parameters.AddWithValue("@code", If(mstrCode, ""))
            objAdapter = New SqlDataAdapter
            objDS = New DataSet("dsInsert")
            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(objDS, "Insert")
            ' The builder derives the INSERT or UPDATE statement for Update from this SELECT, and
            ' it must be created before Update runs.
            objBuilder = New SqlCommandBuilder(objAdapter)
            ' Leaving this block, including through Exit Function, disposes the connection,
            ' because the alias refers to objCon.
            Using objTrans As SqlConnection = objCon
                If objDS.Tables(0).Rows.Count = 0 Then
                    'insert mode
                    objRow = objDS.Tables(0).NewRow
                    objDS.Tables(0).Rows.Add(objRow)
                Else
                    'update mode
                    objRow = objDS.Tables(0).Rows(0)
                End If
                'Allow for missing fields but of incorrect length
                If mstrCode <> "" Then
                    objRow("code") = mstrCode
                Else
                    ' VB treats Nothing as "" in this comparison, so an unset Code also stops
                    ' here. The added row stays only in the DataSet, and Save returns "".
                    mstrErrorMessage = "The property for string field Code cannot be null."
                    Exit Function
                End If
                If mstrTitle <> "" Then
                    objRow("title") = mstrTitle
                Else
                    mstrErrorMessage = "The property for string field Title cannot be null."
                    Exit Function
                End If
                'If no errors generated - commit whole update
                intCount = objAdapter.Update(objDS, "Insert")
                ' A count of 1 means the row was written; any other count leaves the result as "".
                If intCount = 1 Then
                    Save = mstrCode
                End If
            End Using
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
    ''' Returns True and replaces Code and Title only when exactly one row has the given code. Zero
    ''' rows returns False with nothing changed. An exception returns False with ErrorMessage set.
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
            strSQL += " FROM DSDBA.Transaction_Types" & vbNewLine
            strSQL += " WHERE code = @code" & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            ' Same lookup as Save, so Retrieve and Save address the same row for a given Code.
            objCmd.Parameters.AddWithValue("@code", If(mstrCode, ""))
            objAdapter = New SqlDataAdapter
            objDS = New DataSet("dsLookup")
            objAdapter.SelectCommand = objCmd
            objAdapter.Fill(objDS, "Lookup")
            If objDS.Tables(0).Rows.Count = 1 Then
                objRow = objDS.Tables(0).Rows(0)
                mstrCode = CStr(objRow.Item("code"))
                mstrTitle = CStr(objRow.Item("title"))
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
    ''' Returns the number of rows removed for Code: 1 for a match, and 0 for no match or for a
    ''' caught exception.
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
            strSQL += " FROM DSDBA.Transaction_Types" & vbNewLine
            strSQL += " WHERE code = @code" & vbNewLine
            objCmd = New SqlCommand(strSQL, objCon)
            ' Nothing is sent as "", which deletes only rows whose code is an empty string.
            objCmd.Parameters.AddWithValue("@code", If(mstrCode, ""))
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
    ''' <summary>
    ''' Must be set before any method call, because each method opens a new connection from it.
    ''' </summary>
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
    ''' <summary>
    ''' Written by a failed call, so it is checked together with the return value.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal strValue As String)
            mstrErrorMessage = strValue
        End Set
    End Property
    ''' <summary>
    ''' Key for all three methods. Save looks the row up by this value, so changing Code between
    ''' Retrieve and Save targets a different row, or inserts a new one.
    ''' </summary>
    Public Property Code() As String
        Get
            Code = mstrCode
        End Get
        Set(ByVal strValue As String)
            mstrCode = strValue
        End Set
    End Property
    Public Property Title() As String
        Get
            Title = mstrTitle
        End Get
        Set(ByVal strValue As String)
            mstrTitle = strValue
        End Set
    End Property

End Class
