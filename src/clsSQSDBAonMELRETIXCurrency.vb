' Maps one row of SQSDBA.M_CURRENCY, keyed by the currency code, to properties and moves it with
' Retrieve, Save and Delete. Each call opens a fresh connection from ConnectString, builds a
' parameterised statement on CURRENCY, catches exceptions into ErrorMessage (also printed when
' Testing is set) and closes the connection. Save inserts a missing row or updates the existing
' one through a SqlCommandBuilder, and Retrieve fills the fields only when exactly one row
' matches.
Option Explicit On
Option Strict On

Public Class clsSQSDBAonMELRETIXCurrency

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key for every statement; Save returns it on success, and a Nothing value is sent as an empty
    ''' string.
    ''' </summary>
    Private mstrCurrency As String
    Private mstrTitle As String
    Private mintSqsaccess As Integer
    Private mstrSymbol As String
    ''' <summary>
    ''' Held as Short. Save writes it unchanged, including 0, and Retrieve's CShort throws
    ''' OverflowException for a stored value outside -32768 to 32767, which the Catch turns into a
    ''' False result.
    ''' </summary>
    Private mshtNodp As Short

    ''' <summary>
    ''' Returns Currency when Update writes exactly one row, otherwise an empty string. The keyed
    ''' SELECT gives either zero rows, so a new row is added and later inserted, or one row, which
    ''' is edited and later updated; the command builder derives both statements from the SELECT.
    ''' </summary>
    Public Function Save() As String

        Dim strReturn As String
        Dim strSQL As String
        Dim cnSave As SqlClient.SqlConnection
        Dim cmSave As SqlClient.SqlCommand
        Dim daSave As SqlClient.SqlDataAdapter
        Dim dsSave As DataSet
        Dim dcbSave As SqlClient.SqlCommandBuilder
        Dim drSave As DataRow
        Dim intAffected As Integer

        strReturn = ""

        cnSave = New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        ' Outside the Try: an open failure is thrown to the caller, not stored in ErrorMessage.
        cnSave.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_CURRENCY" & vbCrLf
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbCrLf

            cmSave = New SqlClient.SqlCommand(strSQL, cnSave)
            cmSave.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))
            daSave = New SqlClient.SqlDataAdapter
            dsSave = New DataSet("dsInsert")

            daSave.SelectCommand = cmSave
            daSave.Fill(dsSave, "Insert")

            ' Must follow the assignment of SelectCommand; the builder generates INSERT and UPDATE
            ' from that query when Update runs.
            dcbSave = New SqlClient.SqlCommandBuilder(daSave)

            Using cnSave

                If dsSave.Tables(0).Rows.Count = 0 Then
                    drSave = dsSave.Tables(0).NewRow
                    dsSave.Tables(0).Rows.Add(drSave)
                Else
                    drSave = dsSave.Tables(0).Rows(0)
                End If

                ' Required text: Nothing and "" both fail, Currency is checked before Title, and
                ' the early return happens before Update, so nothing is written.
                If mstrCurrency <> "" Then
                    drSave.Item("CURRENCY") = mstrCurrency
                Else
                    mstrErrorMessage = "The property for string field Currency cannot be null."
                    Return strReturn
                End If

                If mstrTitle <> "" Then
                    drSave.Item("TITLE") = mstrTitle
                Else
                    mstrErrorMessage = "The property for string field Title cannot be null."
                    Return strReturn
                End If

                ' Sqsaccess and Nodp are written unchecked, so 0 is stored as a value, not as
                ' NULL.
                drSave.Item("SQSACCESS") = mintSqsaccess

                ' Retrieve sets Symbol to "" when the column is NULL, so a row loaded without a
                ' symbol is saved back with NULL.
                If mstrSymbol <> "" Then
                    drSave.Item("SYMBOL") = mstrSymbol
                Else
                    drSave.Item("SYMBOL") = DBNull.Value
                End If

                drSave.Item("NODP") = mshtNodp

                ' A database error or concurrency conflict raised here is caught below and leaves
                ' the result empty.
                intAffected = daSave.Update(dsSave, "Insert")

                If intAffected = 1 Then
                    strReturn = mstrCurrency
                End If

            End Using

            daSave = Nothing
            dsSave = Nothing

        Catch objException As Exception

            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnSave.Close()

        Return strReturn

    End Function

    ''' <summary>
    ''' True only when exactly one row matches; zero rows returns False without an error message. A
    ''' NULL in CURRENCY, TITLE, SQSACCESS or NODP throws in the conversion, is caught, and leaves
    ''' the fields assigned before it already overwritten.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim cnRetrieve As SqlClient.SqlConnection
        Dim cmSelect As SqlClient.SqlCommand
        Dim daSelect As SqlClient.SqlDataAdapter
        Dim dsSelect As DataSet
        Dim drSelect As DataRow

        cnRetrieve = New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        cnRetrieve.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_CURRENCY" & vbCrLf
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbCrLf

            cmSelect = New SqlClient.SqlCommand(strSQL, cnRetrieve)
            cmSelect.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))
            daSelect = New SqlClient.SqlDataAdapter
            dsSelect = New DataSet("dsLookup")

            daSelect.SelectCommand = cmSelect
            daSelect.Fill(dsSelect, "Lookup")

            If dsSelect.Tables(0).Rows.Count = 1 Then

                drSelect = dsSelect.Tables(0).Rows(0)

                mstrCurrency = CStr(drSelect("CURRENCY"))
                mstrTitle = CStr(drSelect("TITLE"))
                mintSqsaccess = CInt(drSelect("SQSACCESS"))
                ' Resetting Symbol to "" for NULL means a NULL symbol never leaves an earlier
                ' value in place.
                If Not drSelect.IsNull("SYMBOL") Then
                    mstrSymbol = CStr(drSelect("SYMBOL"))
                Else
                    mstrSymbol = ""
                End If
                mshtNodp = CShort(drSelect("NODP"))

                blnReturn = True

            End If

            daSelect = Nothing
            dsSelect = Nothing

        Catch objException As Exception

            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnRetrieve.Close()

        Return blnReturn

    End Function

    ''' <summary>
    ''' Returns the number of rows removed for Currency; 0 covers both no match and a caught
    ''' exception.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intReturn As Integer = 0
        Dim strSQL As String
        Dim cnDelete As SqlClient.SqlConnection
        Dim cmDelete As SqlClient.SqlCommand

        cnDelete = New SqlClient.SqlConnection With {
            .ConnectionString = mstrConnection
        }
        cnDelete.Open()

        Try

            strSQL = "DELETE" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_CURRENCY" & vbCrLf
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbCrLf

            cmDelete = New SqlClient.SqlCommand(strSQL, cnDelete)
            cmDelete.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))

            intReturn = cmDelete.ExecuteNonQuery()

        Catch objException As Exception

            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnDelete.Close()

        Return intReturn

    End Function


    ''' <summary>
    ''' Must be set first; each method builds its own connection from it and opens that connection
    ''' before any error handling.
    ''' </summary>
    Public Property ConnectString As String
        Get
            Return mstrConnection
        End Get
        Set(Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property

    Public Property Testing As Boolean
        Get
            Return mblnTesting
        End Get
        Set(Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property ErrorMessage As String
        Get
            Return mstrErrorMessage
        End Get
        Set(Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    Public Property Currency As String
        Get
            Return mstrCurrency
        End Get
        Set(Value As String)
            mstrCurrency = Value
        End Set
    End Property

    Public Property Title As String
        Get
            Return mstrTitle
        End Get
        Set(Value As String)
            mstrTitle = Value
        End Set
    End Property

    Public Property Sqsaccess As Integer
        Get
            Return mintSqsaccess
        End Get
        Set(Value As Integer)
            mintSqsaccess = Value
        End Set
    End Property

    Public Property Symbol As String
        Get
            Return mstrSymbol
        End Get
        Set(Value As String)
            mstrSymbol = Value
        End Set
    End Property

    Public Property Nodp As Short
        Get
            Return mshtNodp
        End Get
        Set(Value As Short)
            mshtNodp = Value
        End Set
    End Property

End Class
