' Keeps one row of PCSDBA.D_QUOTE_CURRENCY, keyed by the Currency string rather than by a
' generated id, together with its CURRRATE value. Save, Retrieve and Delete each open their own
' connection and pass the key as the @CURRENCY parameter, using "" when Currency is Nothing. Save
' inserts when no row has that code and otherwise updates the existing row. No identity is read
' back, because the caller supplies the key. Exceptions are stored in ErrorMessage and also
' printed when Testing is on.
Imports System.Data.SqlClient

Public Class clsQuoteCurrency

    Private mstrConnection As String
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String

    Private mstrCurrency As String
    Private mdblCurrrate As Double

    ''' <summary>
    ''' Returns Currency when Update reports one row written, and "" otherwise, including when
    ''' Currency is empty or an exception occurs. Example: Currency "USD" with no existing row adds
    ''' a row with that code and the rate, Update returns 1, and Save returns "USD".
    ''' </summary>
    Public Function Save() As String

        Save = ""
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try


            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_QUOTE_CURRENCY" & vbNewLine
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)
            ' Substituting "" keeps the parameter carrying a string value, so an unset Currency
            ' simply matches no row.
            scmSQL.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))

            Dim sdaSQL As New SqlDataAdapter
            Dim dstSQL As New DataSet("dsInsert")

            sdaSQL.SelectCommand = scmSQL
            sdaSQL.Fill(dstSQL, "Insert")

            Dim drwSQL As DataRow
            Dim scbSQL As New SqlCommandBuilder(sdaSQL)

            Dim intCount As Integer
            Using cnSQL

                If dstSQL.Tables(0).Rows.Count = 0 Then
                    drwSQL = dstSQL.Tables(0).NewRow
                    dstSQL.Tables(0).Rows.Add(drwSQL)
                Else
                    drwSQL = dstSQL.Tables(0).Rows(0)
                End If

                ' This check comes after the lookup, so an empty Currency still runs the select
                ' before Save exits with "". CURRRATE has no check and stores 0 when the rate was
                ' never set.
                If mstrCurrency <> "" Then
                    drwSQL("CURRENCY") = mstrCurrency
                Else
                    mstrErrorMessage = "The property for string field Currency cannot be null."
                    Exit Function
                End If
                drwSQL("CURRRATE") = mdblCurrrate

                intCount = sdaSQL.Update(dstSQL, "Insert")

            End Using

            ' Tested after the Using block ends because only the count is needed. intCount remains
            ' 0 if Update changed nothing.
            If intCount = 1 Then

                Save = mstrCurrency

            End If

            sdaSQL = Nothing
            dstSQL = Nothing

        Catch excError As Exception
            mstrErrorMessage = excError.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnSQL.Close()

    End Function

    ''' <summary>
    ''' Loads CURRENCY and CURRRATE for the given code and returns True only when exactly one row
    ''' matches. Otherwise the fields keep their previous values. A NULL column makes its conversion
    ''' throw, which leaves the result False and ErrorMessage set.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Retrieve = False
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_QUOTE_CURRENCY" & vbNewLine
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)
            scmSQL.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))
            Dim sdaSQL As New SqlDataAdapter
            Dim dstSQL As New DataSet("dsLookup")

            sdaSQL.SelectCommand = scmSQL
            sdaSQL.Fill(dstSQL, "Lookup")

            If dstSQL.Tables(0).Rows.Count = 1 Then

                Dim drwSQL As DataRow
                drwSQL = dstSQL.Tables(0).Rows(0)

                mstrCurrency = CStr(drwSQL.Item("CURRENCY"))
                mdblCurrrate = CDbl(drwSQL.Item("CURRRATE"))

                Retrieve = True
            End If

            sdaSQL = Nothing
            dstSQL = Nothing

        Catch excError As Exception
            mstrErrorMessage = excError.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnSQL.Close()

    End Function

    ''' <summary>
    ''' Returns the affected-row count for the Currency key; 0 means nothing matched or an exception
    ''' was caught.
    ''' </summary>
    Public Function Delete() As Integer

        Delete = 0
        Dim strSQL As String

        Dim cnSQL As New SqlConnection(mstrConnection)

        cnSQL.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM PCSDBA.D_QUOTE_CURRENCY" & vbNewLine
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbNewLine

            Dim scmSQL As New SqlCommand(strSQL, cnSQL)
            scmSQL.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))
            Delete = scmSQL.ExecuteNonQuery()

        Catch excError As Exception
            mstrErrorMessage = excError.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        cnSQL.Close()

    End Function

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

    Public Property Currency() As String
        Get
            Return mstrCurrency
        End Get
        Set(ByVal Value As String)
            mstrCurrency = Value
        End Set
    End Property
    Public Property Currrate() As Double
        Get
            Return mdblCurrrate
        End Get
        Set(ByVal Value As Double)
            mdblCurrrate = Value
        End Set
    End Property

End Class
