' Keeps one row of DSDBA.ITEM_MATRICES, keyed by matrix_code, in private fields exposed as
' properties, and reads, writes or deletes it with a new connection on each call. Retrieve loads
' the fields for MatrixCode, Delete removes that row, and Save inserts or updates from the fields.
' A MatrixCode of 0 asks Save to create a new matrix: GetNextMatrixCode supplies the next code
' before the row is written, and MatrixCode keeps that code afterwards. Errors after the
' connection opens are recorded in ErrorMessage rather than thrown, and the public methods report
' them as 0 or False.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsTaltavelItemMatrix

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean

    Private mstrErrorMessage As String
    ''' <summary>
    ''' 0 means the matrix is not yet stored; Save then replaces it with a generated code.
    ''' </summary>
    Private mintMatrixCode As Integer
    Private mstrDescription As String
    Private mstrFirstAttribute As String
    Private mstrLeftAttribute As String
    Private mstrTopAttribute As String
    ''' <summary>
    ''' The widths are written to the row as they stand. Unlike the string fields, they are never
    ''' checked, so 0 is accepted.
    ''' </summary>
    Private mintTopWidth As Integer
    Private mintLeftWidth As Integer

    ''' <summary>
    ''' Returns the matrix code when exactly one row was written, otherwise 0. For example, with
    ''' MatrixCode 0 and a highest stored code of 41, the SELECT finds no row for code 0, so a new
    ''' row is added, the code becomes 42, and Save returns 42 after the insert.
    ''' </summary>
    Public Function Save() As Integer
        'assume total failure
        Dim intRecordsAffected As Integer = 0
        Dim strSQL As String

        Dim conn As SqlConnection = New SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "SELECT *" & vbNewLine &
            " FROM DSDBA.ITEM_MATRICES" & vbNewLine &
            " WHERE matrix_code = " & mintMatrixCode & vbNewLine

            Dim cmdToExecute As SqlCommand = New SqlCommand(strSQL, conn)

            Dim adpInsert As SqlDataAdapter = New SqlDataAdapter
            Dim dstInsert As DataSet = New DataSet("dsInsert")
            Dim rowInsert As DataRow

            adpInsert.SelectCommand = cmdToExecute

            adpInsert.Fill(dstInsert, "Insert")

            ' When Update runs, the builder generates the INSERT or UPDATE from the SELECT above.
            ' It is not referenced again, but it has to exist before Update is called.
            Dim cmdInsert As SqlCommandBuilder = New SqlCommandBuilder(adpInsert)

            ' Disposing closes the connection on every exit from this block, including the early
            ' Returns after a failed field check.
            Using conn

                ' The row is chosen before any code is generated because the SELECT ran with the
                ' old value. With 0 it matches nothing, so a new row is added.
                If dstInsert.Tables(0).Rows.Count = 0 Then
                    rowInsert = dstInsert.Tables(0).NewRow()
                    dstInsert.Tables(0).Rows.Add(rowInsert)

                Else

                    rowInsert = dstInsert.Tables(0).Rows(0)

                End If

                ' The code is assigned before the string checks below. A save that stops on an
                ' empty field therefore still leaves MatrixCode holding the new code.
                If mintMatrixCode = 0 Then
                    mintMatrixCode = GetNextMatrixCode()
                End If

                rowInsert.Item("matrix_code") = mintMatrixCode

                ' A Nothing string compares equal to "" in Visual Basic, so an unset field is
                ' rejected the same way as an empty one. Each rejection returns 0 and writes
                ' nothing.
                If mstrDescription <> "" Then
                    rowInsert.Item("description") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return intRecordsAffected
                End If

                If mstrFirstAttribute <> "" Then
                    rowInsert.Item("first_attribute") = mstrFirstAttribute
                Else
                    mstrErrorMessage = "The property for string field FirstAttribute cannot be null."
                    Return intRecordsAffected
                End If

                If mstrLeftAttribute <> "" Then
                    rowInsert.Item("left_attribute") = mstrLeftAttribute
                Else
                    mstrErrorMessage = "The property for string field LeftAttribute cannot be null."
                    Return intRecordsAffected
                End If

                If mstrTopAttribute <> "" Then
                    rowInsert.Item("top_attribute") = mstrTopAttribute
                Else
                    mstrErrorMessage = "The property for string field TopAttribute cannot be null."
                    Return intRecordsAffected
                End If

                rowInsert.Item("top_width") = mintTopWidth

                rowInsert.Item("left_width") = mintLeftWidth

                ' Sends the added or modified row and returns the number of rows the database
                ' reported as changed.
                intRecordsAffected = adpInsert.Update(dstInsert, "Insert")

                ' Any other count leaves the function's default return value of 0.
                If intRecordsAffected = 1 Then
                    Save = mintMatrixCode
                End If

            End Using

            adpInsert = Nothing
            dstInsert = Nothing

        Catch ex As Exception

            mstrErrorMessage = ex.Message

            If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)

        End Try

        conn.Close()

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches MatrixCode; no match leaves the fields
    ''' unchanged. A NULL in any column, including the widths read through CInt, throws, and the
    ''' Catch returns False with the earlier fields already replaced.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnOK As Boolean = False
        Dim strSQL As String

        Dim conn As SqlConnection = New SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "SELECT *" & vbNewLine &
            " FROM DSDBA.ITEM_MATRICES" & vbNewLine &
            " WHERE matrix_code = " & mintMatrixCode & vbNewLine

            Dim cmdToExecute As SqlCommand = New SqlCommand(strSQL, conn)

            Dim adpLookup As SqlDataAdapter = New SqlDataAdapter
            Dim dstLookup As DataSet = New DataSet("dsLookup")
            Dim rowLookup As DataRow

            adpLookup.SelectCommand = cmdToExecute

            adpLookup.Fill(dstLookup, "Lookup")

            If dstLookup.Tables(0).Rows.Count = 1 Then

                rowLookup = dstLookup.Tables(0).Rows(0)

                mintMatrixCode = CInt(rowLookup.Item("matrix_code"))
                mstrDescription = CStr(rowLookup.Item("description"))
                mstrFirstAttribute = CStr(rowLookup.Item("first_attribute"))
                mstrLeftAttribute = CStr(rowLookup.Item("left_attribute"))
                mstrTopAttribute = CStr(rowLookup.Item("top_attribute"))
                mintTopWidth = CInt(rowLookup.Item("top_width"))
                mintLeftWidth = CInt(rowLookup.Item("left_width"))

                blnOK = True
            End If

            adpLookup = Nothing
            dstLookup = Nothing

        Catch ex As Exception

            mstrErrorMessage = ex.Message

            If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)

        End Try

        conn.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' Returns the number of rows deleted: 0 when MatrixCode matches nothing or when the command
    ''' fails.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intRecordsAffected As Integer = 0
        Dim strSQL As String

        Dim conn As SqlConnection = New SqlConnection(mstrConnection)

        conn.Open()

        Try
            strSQL = "DELETE" & vbNewLine &
            " FROM DSDBA.ITEM_MATRICES" & vbNewLine &
            " WHERE matrix_code = " & mintMatrixCode & vbNewLine

            Dim cmdToExecute As SqlCommand = New SqlCommand(strSQL, conn)

            intRecordsAffected = cmdToExecute.ExecuteNonQuery()

        Catch ex As Exception

            mstrErrorMessage = ex.Message

            If mblnTesting = True Then Console.WriteLine(mstrErrorMessage)

        End Try

        conn.Close()

        Return intRecordsAffected

    End Function

    ''' <summary>
    ''' Returns the highest matrix code plus one, so 17 gives 18. An empty table gives 1 (0 marks
    ''' a new matrix); an error is passed on to Save, which reports it through ErrorMessage and
    ''' writes nothing. Uses its own connection, separate from Save's.
    ''' </summary>
    Private Function GetNextMatrixCode() As Integer

        Dim strSQL As String

        Dim conn As SqlConnection = New SqlConnection(mstrConnection)

        conn.Open()

        ' The Try has only a Finally block, so this connection is closed even when the query
        ' throws.
        Try

            ' Sorting in descending order and taking the first row gives the highest stored code.
            strSQL = "SELECT TOP 1 MATRIX_CODE" & vbNewLine &
            " FROM DSDBA.ITEM_MATRICES" & vbNewLine &
            " ORDER BY MATRIX_CODE DESC" & vbNewLine

            Dim cmdToExecute As SqlCommand = New SqlCommand(strSQL, conn)

            Dim adpLookup As SqlDataAdapter = New SqlDataAdapter
            Dim dstLookup As DataSet = New DataSet("dsLookup")
            Dim rowLookup As DataRow

            adpLookup.SelectCommand = cmdToExecute

            adpLookup.Fill(dstLookup, "Lookup")
            GetNextMatrixCode = 1

            If dstLookup.Tables(0).Rows.Count = 1 Then

                rowLookup = dstLookup.Tables(0).Rows(0)

                ' With Option Strict Off, the Object read from the column is added to 1 at run
                ' time, and CInt then converts the sum.
                GetNextMatrixCode = CInt(rowLookup.Item("matrix_code") + 1)

            End If

            adpLookup = Nothing
            dstLookup = Nothing

        Finally

            conn.Close()

        End Try

    End Function

    'connection details
    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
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

    Public Property MatrixCode() As Integer
        Get
            Return mintMatrixCode
        End Get
        Set(ByVal Value As Integer)
            mintMatrixCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property FirstAttribute() As String
        Get
            Return mstrFirstAttribute
        End Get
        Set(ByVal Value As String)
            mstrFirstAttribute = Value
        End Set
    End Property

    Public Property LeftAttribute() As String
        Get
            Return mstrLeftAttribute
        End Get
        Set(ByVal Value As String)
            mstrLeftAttribute = Value
        End Set
    End Property

    Public Property TopAttribute() As String
        Get
            Return mstrTopAttribute
        End Get
        Set(ByVal Value As String)
            mstrTopAttribute = Value
        End Set
    End Property

    Public Property TopWidth() As Integer
        Get
            Return mintTopWidth
        End Get
        Set(ByVal Value As Integer)
            mintTopWidth = Value
        End Set
    End Property

    Public Property LeftWidth() As Integer
        Get
            Return mintLeftWidth
        End Get
        Set(ByVal Value As Integer)
            mintLeftWidth = Value
        End Set
    End Property
End Class
