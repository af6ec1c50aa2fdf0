' Maps one row of DSDBA.VAT, keyed by tax_code, onto fields exposed as properties. A caller sets
' ConnectString and TaxCode, then calls Retrieve to load the row, Save to insert or update it, or
' Delete to remove it. Save requires TaxCode, Description and Recoverable to be non-empty and
' writes NULL only for an empty Currency. Retrieve reads those three required columns without NULL
' checks and resets Currency to an empty string when its column is NULL. Errors are caught into
' ErrorMessage and reported through each method's return value.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsTaltavelVATCode

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mstrTaxCode As String
    Private mstrDescription As String
    ''' <summary>
    ''' The only optional column: empty is written as NULL and NULL is read back as empty.
    ''' </summary>
    Private mstrCurrency As String
    Private mstrRecoverable As String


    ''' <summary>
    ''' Returns TaxCode when Update writes exactly one row, otherwise "". A missing row is inserted
    ''' and an existing one updated, using commands that the SqlCommandBuilder derives from the
    ''' SELECT.
    ''' </summary>
    Public Function Save() As String

        Dim strSQL As String
        Dim ds As DataSet
        Dim dr As DataRow
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim cb As SqlClient.SqlCommandBuilder
        Dim cn As SqlClient.SqlConnection
        Dim intUpdatedRows As Integer

        Save = ""
        Dim conn As New SqlClient.SqlConnection

        conn.ConnectionString = mstrConnection
        conn.Open()
        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.VAT" & vbNewLine
            strSQL = strSQL & " WHERE tax_code = @tax_code" & vbNewLine
            cmd = New SqlCommand(strSQL, conn)
            ' Nothing becomes an empty string so the parameter always has a value.
            cmd.Parameters.AddWithValue("@tax_code", If(mstrTaxCode, ""))
            da = New SqlDataAdapter
            ds = New DataSet("dsInsert")

            da.SelectCommand = cmd
            da.Fill(ds, "Insert")
            cb = New SqlClient.SqlCommandBuilder(da)

            Using conn
                If ds.Tables(0).Rows.Count = 0 Then
                    dr = ds.Tables(0).NewRow
                    ds.Tables(0).Rows.Add(dr)
                Else
                    dr = ds.Tables(0).Rows(0)
                End If

                ' Checks run in the order TaxCode, Description, Recoverable. The first empty one
                ' sets ErrorMessage and returns "" before Update, so nothing is written. Example:
                ' TaxCode "S" with an empty Description stops at the Description message.
                If mstrTaxCode <> "" Then dr("tax_code") = mstrTaxCode Else mstrErrorMessage = "The property for string field TaxCode cannot be null." : Return Save
                If mstrDescription <> "" Then dr("description") = mstrDescription Else mstrErrorMessage = "The property for string field Description cannot be null." : Return Save
                ' Currency is the one optional column; empty or Nothing becomes NULL.
                If mstrCurrency <> "" Then dr("currency") = mstrCurrency Else dr("currency") = DBNull.Value
                If mstrRecoverable <> "" Then dr("recoverable") = mstrRecoverable Else mstrErrorMessage = "The property for string field Recoverable cannot be null." : Return Save

                intUpdatedRows = da.Update(ds, "Insert")

                ' Only a count of exactly 1 returns the key; any other count leaves "".
                If intUpdatedRows = 1 Then
                    Save = mstrTaxCode
                End If
            End Using

            da = Nothing
            ds = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        conn.Close()

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches. Otherwise the fields are unchanged, and
    ''' ErrorMessage is set only if an exception was caught.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim strSQL As String
        Dim ds As DataSet
        Dim dr As DataRow
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim cn As SqlClient.SqlConnection

        Retrieve = False
        Dim conn As New SqlClient.SqlConnection

        conn.ConnectionString = mstrConnection
        conn.Open()
        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.VAT" & vbNewLine
            strSQL = strSQL & " WHERE tax_code = @tax_code" & vbNewLine

            cmd = New SqlCommand(strSQL, conn)
            cmd.Parameters.AddWithValue("@tax_code", If(mstrTaxCode, ""))
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")

            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)
                ' These required columns are read without NULL checks; Save never writes NULL to
                ' them.
                mstrTaxCode = dr("tax_code")
                mstrDescription = dr("description")
                ' Unlike the other fields, Currency is reset to "" on NULL, so no earlier value
                ' carries over.
                If dr.IsNull("currency") = False Then mstrCurrency = dr("currency") Else mstrCurrency = ""
                mstrRecoverable = dr("recoverable")
                Retrieve = True
            End If

            da = Nothing
            ds = Nothing
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        conn.Close()

    End Function

    ''' <summary>
    ''' Returns the number of rows deleted, so 0 means no match. An exception also returns 0 and
    ''' sets ErrorMessage.
    ''' </summary>
    Public Function Delete() As Integer

        Dim strSQL As String
        Dim cmd As SqlClient.SqlCommand
        Dim cn As SqlClient.SqlConnection

        Delete = 0
        Dim conn As New SqlClient.SqlConnection

        conn.ConnectionString = mstrConnection
        conn.Open()
        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.VAT" & vbNewLine
            strSQL = strSQL & " WHERE tax_code = @tax_code" & vbNewLine
            cmd = New SqlCommand(strSQL, conn)
            cmd.Parameters.AddWithValue("@tax_code", If(mstrTaxCode, ""))

            Delete = cmd.ExecuteNonQuery()
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        conn.Close()

    End Function

    ''' <summary>
    ''' Must be set before any database method.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            MaintainerID = mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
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

    Public Property TaxCode() As String
        Get
            TaxCode = mstrTaxCode
        End Get
        Set(ByVal Value As String)
            mstrTaxCode = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Optional; an empty value is stored as NULL.
    ''' </summary>
    Public Property Currency() As String
        Get
            Currency = mstrCurrency
        End Get
        Set(ByVal Value As String)
            mstrCurrency = Value
        End Set
    End Property

    ''' <summary>
    ''' Required by Save; an empty value stops it before anything is written.
    ''' </summary>
    Public Property Recoverable() As String
        Get
            Recoverable = mstrRecoverable
        End Get
        Set(ByVal Value As String)
            mstrRecoverable = Value
        End Set
    End Property

End Class
