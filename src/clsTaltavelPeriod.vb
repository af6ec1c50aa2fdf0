Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Holds one row of DSDBA.PERIOD (a financial period), keyed by Company, Yearcode and Period.
''' ConnectString must be set first. The table has no primary key, so Save updates the row by
''' its key and inserts it when none was updated.
''' </summary>
Public Class clsTaltavelPeriod

    ''' <summary>
    ''' Connection string read at the start of each Save and Retrieve, and each call opens and
    ''' closes its own connection.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' When True, each caught error message is also written to the console.
    ''' </summary>
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Set by a blank year code in Save or by any caught exception, and never cleared by Save or
    ''' Retrieve, so a caller must reset it before a call to tell whether that call failed.
    ''' </summary>
    Private mstrErrorMessage As String

    Private mstrCompany As String
    Private mstrYearcode As String
    Private mstrPeriod As String
    Private mstrTitle As String
    ''' <summary>
    ''' Date.MinValue, the default for a new instance, stands for no end date and is written as
    ''' NULL.
    ''' </summary>
    Private mdtmPeriodend As Date
    Private mstrMnemonic As String
    Private mintAccessLevel As Integer

    ''' <summary>
    ''' Writes the period and returns the number of rows written: 0 when the year code is blank or
    ''' an error is caught (reason in ErrorMessage).
    ''' </summary>
    Public Function Save() As Integer

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        Save = 0
        ' In Visual Basic, comparing Nothing with "" gives True, so both an unset and an empty
        ' year code stop the save here, and no connection is opened.
        If mstrYearcode = "" Then
            mstrErrorMessage = "The property for string field Yearcode cannot be null."
            Exit Function
        End If

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a connection failure raises an exception to the caller
        ' instead of setting ErrorMessage and returning 0.
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "UPDATE DSDBA.PERIOD" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " SET TITLE = @TITLE," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " PERIODEND = @PERIODEND," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " MNEMONIC = @MNEMONIC," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " ACCESS_LEVEL = @ACCESS_LEVEL" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE COMPANY = @COMPANY" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND YEARCODE = @YEARCODE" & vbNewLine
            ' ISNULL maps a stored NULL period to '', and AddParameters sends '' for an unset
            ' Period, so an unset Period matches rows whose PERIOD is NULL or empty.
            mstrSQLCommand = mstrSQLCommand & " AND ISNULL(PERIOD, '') = @PERIOD" & vbNewLine

            Dim mcmdUpdate As New SqlCommand(mstrSQLCommand, mcnDatabase)
            AddParameters(mcmdUpdate)
            ' ExecuteNonQuery returns the number of rows changed; if several rows share the key,
            ' all of them are updated and the count is above 1.
            Save = mcmdUpdate.ExecuteNonQuery

            ' The insert runs only when the update matched nothing, so a row whose PERIOD is NULL
            ' is updated rather than duplicated.
            If Save = 0 Then
                mstrSQLCommand = "INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, MNEMONIC, COMPANY, ACCESS_LEVEL)" & vbNewLine
                mstrSQLCommand = mstrSQLCommand & " VALUES (@YEARCODE, @PERIOD, @TITLE, @PERIODEND, @MNEMONIC, @COMPANY, @ACCESS_LEVEL)" & vbNewLine
                Dim mcmdInsert As New SqlCommand(mstrSQLCommand, mcnDatabase)
                ' A new command needs its own parameter set, so the same seven values are added
                ' again from the current fields.
                AddParameters(mcmdInsert)
                Save = mcmdInsert.ExecuteNonQuery
            End If

        Catch ex As Exception
            ' Also covers a failed insert, so the return is 0 whatever the failing statement was.
            Save = 0
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        mcnDatabase.Close()

    End Function

    ''' <summary>
    ''' Loads the period of Company, Yearcode and Period. True only when exactly one row matches;
    ''' with no match the fields keep their values.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        Retrieve = False
        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "SELECT *" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM DSDBA.PERIOD" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE COMPANY = @COMPANY" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND YEARCODE = @YEARCODE" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND ISNULL(PERIOD, '') = @PERIOD" & vbNewLine

            Dim mcmdLookup As New SqlCommand(mstrSQLCommand, mcnDatabase)
            ' Nothing is mapped to "" in the same way as in AddParameters, so Retrieve finds rows
            ' that Save wrote with blank keys.
            mcmdLookup.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            mcmdLookup.Parameters.AddWithValue("@YEARCODE", If(mstrYearcode, ""))
            mcmdLookup.Parameters.AddWithValue("@PERIOD", If(mstrPeriod, ""))
            Dim maddLookup As New SqlDataAdapter
            Dim mdsLookup As New DataSet("dsLookup")
            maddLookup.SelectCommand = mcmdLookup
            maddLookup.Fill(mdsLookup, "Lookup")

            ' With zero matches, or with several rows sharing the key, the fields stay unchanged
            ' and Retrieve returns False.
            If mdsLookup.Tables(0).Rows.Count = 1 Then
                With mdsLookup.Tables(0).Rows(0)
                    ' DBNull.ToString gives "", so a NULL title or mnemonic becomes an empty
                    ' string.
                    mstrTitle = .Item("TITLE").ToString
                    ' A NULL end date or access level leaves the previous field value in place
                    ' instead of resetting it.
                    If Not IsDBNull(.Item("PERIODEND")) Then mdtmPeriodend = CDate(.Item("PERIODEND"))
                    mstrMnemonic = .Item("MNEMONIC").ToString
                    If Not IsDBNull(.Item("ACCESS_LEVEL")) Then mintAccessLevel = CInt(.Item("ACCESS_LEVEL"))
                End With
                Retrieve = True
            End If

            maddLookup = Nothing
            mdsLookup = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        mcnDatabase.Close()

    End Function

    ''' <summary>
    ''' Builds the parameters shared by the UPDATE and the INSERT; the text fields go out as "" when
    ''' unset, so the row is written with empty strings, not NULLs.
    ''' </summary>
    Private Sub AddParameters(ByVal cmd As SqlCommand)
        cmd.Parameters.AddWithValue("@YEARCODE", If(mstrYearcode, ""))
        cmd.Parameters.AddWithValue("@PERIOD", If(mstrPeriod, ""))
        cmd.Parameters.AddWithValue("@TITLE", If(mstrTitle, ""))
        ' Example: a new instance whose Periodend was never set holds Date.MinValue, so PERIODEND
        ' is written as NULL, and Retrieve of that row leaves it at Date.MinValue.
        If mdtmPeriodend = Date.MinValue Then
            cmd.Parameters.AddWithValue("@PERIODEND", DBNull.Value)
        Else
            cmd.Parameters.AddWithValue("@PERIODEND", mdtmPeriodend)
        End If
        cmd.Parameters.AddWithValue("@MNEMONIC", If(mstrMnemonic, ""))
        cmd.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
        ' Sent as an integer even when never set, so an unset level is written as 0.
        cmd.Parameters.AddWithValue("@ACCESS_LEVEL", mintAccessLevel)
    End Sub

    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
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
    ''' <summary>
    ''' Writable so a caller can clear it before calling Save or Retrieve.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property
    Public Property Yearcode() As String
        Get
            Yearcode = mstrYearcode
        End Get
        Set(ByVal Value As String)
            mstrYearcode = Value
        End Set
    End Property
    Public Property Period() As String
        Get
            Period = mstrPeriod
        End Get
        Set(ByVal Value As String)
            mstrPeriod = Value
        End Set
    End Property
    Public Property Title() As String
        Get
            Title = mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property
    ''' <summary>
    ''' Setting Date.MinValue makes the next Save store NULL in PERIODEND.
    ''' </summary>
    Public Property Periodend() As Date
        Get
            Periodend = mdtmPeriodend
        End Get
        Set(ByVal Value As Date)
            mdtmPeriodend = Value
        End Set
    End Property
    Public Property Mnemonic() As String
        Get
            Mnemonic = mstrMnemonic
        End Get
        Set(ByVal Value As String)
            mstrMnemonic = Value
        End Set
    End Property
    Public Property AccessLevel() As Integer
        Get
            AccessLevel = mintAccessLevel
        End Get
        Set(ByVal Value As Integer)
            mintAccessLevel = Value
        End Set
    End Property
End Class
