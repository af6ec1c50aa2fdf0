' Keeps one row of PCSDBA.M_QUOTE_STATUS, keyed by Status, in step with three properties through
' Retrieve, Save and Delete. Each method opens its own connection from ConnectString, filters on
' STATUS, catches exceptions into ErrorMessage (echoed to the console when Testing is set) and
' closes the connection before returning.
Option Explicit On
Option Strict On

Public Class clsQuoteStatus

    Private mstrConnection As String
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Key: every SELECT and DELETE filters on STATUS with this value, and Save returns it on
    ''' success; a Nothing value is sent as an empty string.
    ''' </summary>
    Private mstrStatus As String
    Private mstrDescription As String
    ''' <summary>
    ''' Written by Save as is, so 0 is stored rather than NULL.
    ''' </summary>
    Private mintDisplaySeq As Integer

    ''' <summary>
    ''' Inserts or updates the status row and returns Status when Update reports exactly one row,
    ''' otherwise an empty string. A keyed SELECT fills a DataSet, a SqlCommandBuilder derives
    ''' INSERT and UPDATE from it, and one DataRow is added or edited before a single Update.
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
        ' Opened outside the Try, so an open failure reaches the caller rather than ErrorMessage.
        cnSave.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_STATUS" & vbCrLf
            strSQL = strSQL & " WHERE STATUS = @STATUS" & vbCrLf

            cmSave = New SqlClient.SqlCommand(strSQL, cnSave)
            cmSave.Parameters.AddWithValue("@STATUS", If(mstrStatus, ""))
            daSave = New SqlClient.SqlDataAdapter
            dsSave = New DataSet("dsInsert")

            daSave.SelectCommand = cmSave
            daSave.Fill(dsSave, "Insert")

            ' Created after SelectCommand is set, since it derives its commands from that query
            ' when Update runs.
            dcbSave = New SqlClient.SqlCommandBuilder(daSave)

            Using cnSave

                If dsSave.Tables(0).Rows.Count = 0 Then
                    drSave = dsSave.Tables(0).NewRow
                    dsSave.Tables(0).Rows.Add(drSave)
                Else
                    drSave = dsSave.Tables(0).Rows(0)
                End If

                ' Nothing and "" both fail these checks. Either required field missing returns ""
                ' before Update, with Status checked first, and the Using block still disposes the
                ' connection.
                If mstrStatus <> "" Then
                    drSave.Item("STATUS") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Return strReturn
                End If

                If mstrDescription <> "" Then
                    drSave.Item("DESCRIPTION") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return strReturn
                End If

                drSave.Item("DISPLAY_SEQ") = mintDisplaySeq

                intAffected = daSave.Update(dsSave, "Insert")

            End Using

            ' Checked after the Using block ends; the count is already held in intAffected, so
            ' disposing the connection does not change it.
            If intAffected = 1 Then
                strReturn = mstrStatus
            End If

            daSave = Nothing
            dsSave = Nothing

        Catch objException As Exception

            mstrErrorMessage = objException.Message

            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        ' Covers paths where the Using block was not reached; Close on a disposed connection
        ' raises no error.
        cnSave.Close()

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns True only for exactly one matching row, copying all three columns. A NULL in any of
    ''' them throws, is caught and yields False, with the fields assigned before it already
    ''' overwritten.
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
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_STATUS" & vbCrLf
            strSQL = strSQL & " WHERE STATUS = @STATUS" & vbCrLf

            cmSelect = New SqlClient.SqlCommand(strSQL, cnRetrieve)
            cmSelect.Parameters.AddWithValue("@STATUS", If(mstrStatus, ""))
            daSelect = New SqlClient.SqlDataAdapter
            dsSelect = New DataSet("dsLookup")

            daSelect.SelectCommand = cmSelect
            daSelect.Fill(dsSelect, "Lookup")

            If dsSelect.Tables(0).Rows.Count = 1 Then

                drSelect = dsSelect.Tables(0).Rows(0)

                mstrStatus = CStr(drSelect("STATUS"))
                mstrDescription = CStr(drSelect("DESCRIPTION"))
                mintDisplaySeq = CInt(drSelect("DISPLAY_SEQ"))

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
    ''' Returns the number of rows deleted for Status, or 0 when none matched or an exception was
    ''' caught.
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
            strSQL = strSQL & " FROM PCSDBA.M_QUOTE_STATUS" & vbCrLf
            strSQL = strSQL & " WHERE STATUS = @STATUS" & vbCrLf

            cmDelete = New SqlClient.SqlCommand(strSQL, cnDelete)
            cmDelete.Parameters.AddWithValue("@STATUS", If(mstrStatus, ""))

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


    Public Property ConnectString As String
        Get
            Return mstrConnection
        End Get
        Set(Value As String)
            mstrConnection = Value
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

    Public Property Status As String
        Get
            Return mstrStatus
        End Get
        Set(Value As String)
            mstrStatus = Value
        End Set
    End Property

    Public Property Description As String
        Get
            Return mstrDescription
        End Get
        Set(Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property DisplaySeq As Integer
        Get
            Return mintDisplaySeq
        End Get
        Set(Value As Integer)
            mintDisplaySeq = Value
        End Set
    End Property

End Class
