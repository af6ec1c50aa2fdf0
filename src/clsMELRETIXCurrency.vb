' Maps one row of the dbo.M_CURRENCY table, keyed by its CURRENCY column, onto private fields
' exposed as properties. A caller sets ConnectString and Currency first. Retrieve then fills the
' other fields from the matching row, Save inserts or updates that row from the fields, and Delete
' removes it. Each method opens its own connection from the stored string. Errors raised inside a
' method's Try block are not rethrown: the exception text goes to ErrorMessage, and also to the
' console when Testing is on.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsMELRETIXCurrency
	
	Private mstrConnection As String

	Private mintMaintainerID As Integer
	
	''' <summary>
	''' When True, each caught error message is also written to the console.
	''' </summary>
	Private mblnTesting As Boolean
	
	''' <summary>
	''' No method clears this, so a message from an earlier failure remains after a later call
	''' succeeds.
	''' </summary>
	Private mstrErrorMessage As String
	
    ' Fields
	Private mstrCurrency As String
	Private mstrTitle As String
	Private mintAccess As Integer
	Private mintCommid As Integer
    Private mstrSymbol As String
    ''' <summary>
    ''' The two decimals fields are Short, matching the Short conversions Retrieve performs on
    ''' DISPLAYDECIMALS and RATEDECIMALS.
    ''' </summary>
    Private mshtDisplaydecimals As Short
    Private mshtRatedecimals As Short
    ''' <summary>
    ''' Written to the ID column on save, but rows are always looked up by CURRENCY, never by this
    ''' value.
    ''' </summary>
    Private mintId As Integer

    ''' <summary>
    ''' Returns the currency code when the adapter reports exactly one affected row, otherwise "".
    ''' The connection is opened before the Try, so a failure in Open escapes to the caller instead
    ''' of being stored in ErrorMessage.
    ''' </summary>
    Public Function Save() As String

        Save = ""

        Dim strSQL As String

        Dim cnnSQL As SqlConnection
        cnnSQL = New SqlClient.SqlConnection
        cnnSQL.ConnectionString = mstrConnection
        cnnSQL.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM dbo.M_CURRENCY" & vbNewLine
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbNewLine

            Dim cmdSQL As SqlCommand
            cmdSQL = New SqlClient.SqlCommand
            cmdSQL.CommandText = strSQL
            cmdSQL.Connection = cnnSQL
            ' Replaces Nothing with "" so the parameter always carries a value; the query then
            ' simply looks for an empty code.
            cmdSQL.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))

            Dim dasSQL As SqlDataAdapter
            dasSQL = New SqlClient.SqlDataAdapter

            Dim dstSQL As DataSet
            dstSQL = New DataSet("dsInsert")

            Dim rowSQL As DataRow

            dasSQL.SelectCommand = cmdSQL

            dasSQL.Fill(dstSQL, "Insert")

            Dim cmbSQL As SqlCommandBuilder
            ' The builder derives INSERT and UPDATE commands from the single-table SELECT *, so
            ' the selected columns must include key information for updates to work.
            cmbSQL = New SqlCommandBuilder(dasSQL)

            Dim intResult As Integer

            Using cnnInsert As SqlConnection = cnnSQL ' reference the existing

                ' With no match a new row is added, which the adapter later INSERTs; otherwise
                ' only the first matched row is changed, which it UPDATEs.
                If dstSQL.Tables(0).Rows.Count = 0 Then
                    rowSQL = dstSQL.Tables(0).NewRow()
                    dstSQL.Tables(0).Rows.Add(rowSQL)
                Else
                    rowSQL = dstSQL.Tables(0).Rows(0)
                End If

                ' In Visual Basic, Nothing compares equal to "", so an unset code also fails here.
                ' The method then returns "" with nothing written, and the Using block still
                ' disposes the connection.
                If mstrCurrency <> "" Then
                    rowSQL("CURRENCY") = mstrCurrency
                Else
                    mstrErrorMessage = "The property for string field Currency cannot be null."
                    Return Save
                End If

                If mstrTitle <> "" Then
                    rowSQL("TITLE") = mstrTitle
                Else
                    mstrErrorMessage = "The property for string field Title cannot be null."
                    Return Save
                End If

                rowSQL("ACCESS") = mintAccess

                rowSQL("COMMID") = mintCommid

                If mstrSymbol <> "" Then
                    rowSQL("SYMBOL") = mstrSymbol
                Else
                    ' An empty Symbol is stored as NULL, the reverse of how Retrieve reads a NULL
                    ' symbol back as "".
                    rowSQL("SYMBOL") = System.DBNull.Value
                End If

                rowSQL("DISPLAYDECIMALS") = mshtDisplaydecimals

                rowSQL("RATEDECIMALS") = mshtRatedecimals

                rowSQL("ID") = mintId

                ' For example, saving a new code inserts one row, Update returns 1, and Save
                ' returns that code.
                intResult = dasSQL.Update(dstSQL, "Insert")

                If intResult = 1 Then
                    Save = mstrCurrency
                End If

            End Using

            dasSQL = Nothing
            dstSQL = Nothing

        Catch excError As Exception

            mstrErrorMessage = excError.Message

            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnnSQL.Close()

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches. With zero or several rows it returns False
    ''' and leaves every field unchanged.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim strSQL As String

        Dim cnnSQL As SqlConnection
        cnnSQL = New SqlClient.SqlConnection
        cnnSQL.ConnectionString = mstrConnection
        cnnSQL.Open()

        Try

            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM dbo.M_CURRENCY" & vbNewLine
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbNewLine

            Dim cmdSQL As SqlCommand
            cmdSQL = New SqlClient.SqlCommand
            cmdSQL.CommandText = strSQL
            cmdSQL.Connection = cnnSQL
            cmdSQL.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))

            Dim dasSQL As SqlDataAdapter
            dasSQL = New SqlClient.SqlDataAdapter

            Dim dstSQL As DataSet
            dstSQL = New DataSet("dsLookup")

            Dim rowSQL As DataRow

            dasSQL.SelectCommand = cmdSQL

            dasSQL.Fill(dstSQL, "Lookup")

            If dstSQL.Tables(0).Rows.Count = 1 Then

                rowSQL = dstSQL.Tables(0).Rows(0)

                ' Option Strict Off lets these Object values convert implicitly. A NULL in any
                ' column other than SYMBOL makes the conversion throw, and because the fields are
                ' assigned in order, the ones set before the failure keep their new values.
                mstrCurrency = rowSQL("CURRENCY")
                mstrTitle = rowSQL("TITLE")
                mintAccess = rowSQL("ACCESS")
                mintCommid = rowSQL("COMMID")
                ' A NULL symbol sets Symbol to "".
                If rowSQL.IsNull("SYMBOL") = False Then
                    mstrSymbol = rowSQL("SYMBOL")
                Else
                    mstrSymbol = ""
                End If
                mshtDisplaydecimals = rowSQL("DISPLAYDECIMALS")
                mshtRatedecimals = rowSQL("RATEDECIMALS")
                mintId = rowSQL("ID")

                Retrieve = True

            End If

            dasSQL = Nothing
            dstSQL = Nothing

        Catch excError As Exception

            mstrErrorMessage = excError.Message

            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnnSQL.Close()

    End Function

    ''' <summary>
    ''' Returns the number of rows deleted by ExecuteNonQuery. This is 0 when no row matches and
    ''' also when the command throws, because the result is never assigned in that case.
    ''' </summary>
    Public Function Delete() As Integer

        Dim strSQL As String

        Dim cnnSQL As SqlConnection
        cnnSQL = New SqlClient.SqlConnection
        cnnSQL.ConnectionString = mstrConnection
        cnnSQL.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM dbo.M_CURRENCY" & vbNewLine
            strSQL = strSQL & " WHERE CURRENCY = @CURRENCY" & vbNewLine

            Dim cmdSQL As SqlCommand
            cmdSQL = New SqlClient.SqlCommand
            cmdSQL.CommandText = strSQL
            cmdSQL.Connection = cnnSQL
            cmdSQL.Parameters.AddWithValue("@CURRENCY", If(mstrCurrency, ""))

            Delete = cmdSQL.ExecuteNonQuery()

        Catch excError As Exception

            mstrErrorMessage = excError.Message

            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If

        End Try

        cnnSQL.Close()

    End Function

    ''' <summary>
    ''' Must be set before Save, Retrieve or Delete, because each of them opens a new connection
    ''' with this string.
    ''' </summary>
    Public Property ConnectString() As String
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
        Get
            ConnectString = mstrConnection
        End Get
    End Property
	
	Public Property MaintainerID() As Integer
		Set(ByVal Value As Integer)
			mintMaintainerID = Value
		End Set
		Get
			MaintainerID = mintMaintainerID
		End Get
	End Property
	
	Public Property Testing() As Boolean
		Set(ByVal Value As Boolean)
			mblnTesting = Value
		End Set
		Get
			Testing = mblnTesting
		End Get
	End Property
	
	''' <summary>
	''' Being settable lets a caller clear a stale message before a call, since the data methods
	''' only ever overwrite it on failure.
	''' </summary>
	Public Property ErrorMessage() As String
		Set(ByVal Value As String)
			mstrErrorMessage = Value
		End Set
		Get
			ErrorMessage = mstrErrorMessage
		End Get
	End Property
	
    ' Properties
    Public Property Currency() As String
        Get
            ' This value is the key for all three data methods, and Save refuses to write when it
            ' is empty.
            Currency = mstrCurrency
        End Get
        Set(ByVal Value As String)
            mstrCurrency = Value
        End Set
    End Property
	
	Public Property Title() As String
		Set(ByVal Value As String)
			mstrTitle = Value
		End Set
		Get
			Title = mstrTitle
		End Get
	End Property
	
	Public Property Access() As Integer
		Set(ByVal Value As Integer)
			mintAccess = Value
		End Set
		Get
			Access = mintAccess
		End Get
	End Property
	
	Public Property Commid() As Integer
		Set(ByVal Value As Integer)
			mintCommid = Value
		End Set
		Get
			Commid = mintCommid
		End Get
	End Property
	
    Public Property Symbol() As String
        Get
            ' An empty value here stands for a NULL SYMBOL column in both directions.
            Symbol = mstrSymbol
        End Get
        Set(ByVal Value As String)
            mstrSymbol = Value
        End Set
    End Property

    Public Property Displaydecimals() As Short
        Get
            Displaydecimals = mshtDisplaydecimals
        End Get
        Set(ByVal Value As Short)
            mshtDisplaydecimals = Value
        End Set
    End Property

    Public Property Ratedecimals() As Short
        Get
            Ratedecimals = mshtRatedecimals
        End Get
        Set(ByVal Value As Short)
            mshtRatedecimals = Value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Id = mintId
        End Get
        Set(ByVal Value As Integer)
            mintId = Value
        End Set
    End Property
End Class
