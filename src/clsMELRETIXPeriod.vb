Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Holds one row of the MELRETIX ledger's M_PERIOD (a financial period), keyed by Companycode,
''' Yearcode and Period. ConnectString must be set first. Retrieve and Save take blnSQSDBA: True
''' works on SQSDBA.M_PERIOD, False on the unqualified M_PERIOD of the MELRETIX database. The
''' table has no primary key, so Save updates the row by its key and inserts it when none was
''' updated.
''' </summary>
Public Class clsMELRETIXPeriod

    ''' <summary>
    ''' Set this before Save or Retrieve. Each call opens its own connection from it and closes that
    ''' connection before returning.
    ''' </summary>
    Private mstrConnection As String
    ''' <summary>
    ''' When True, each caught error is also written to the console.
    ''' </summary>
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String

    Private mstrCompanycode As String
    Private mstrYearcode As String
    Private mstrPeriod As String
    Private mstrTitle As String
    ''' <summary>
    ''' Date.MinValue, the default, stands for "no period end". Save sends it as NULL, and Retrieve
    ''' leaves this value untouched when the stored PERIODEND is NULL.
    ''' </summary>
    Private mdtmPeriodend As Date
    Private mstrMnemonic As String
    ''' <summary>
    ''' Sent as it stands, so an Access value never set is saved as 0.
    ''' </summary>
    Private mintAccess As Integer

    ''' <summary>
    ''' Writes the period and returns the number of rows written: 0 when the year code is blank or
    ''' an error is caught (reason in ErrorMessage).
    ''' </summary>
    Public Function Save(ByVal blnSQSDBA As Boolean) As Integer

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        Save = 0
        ' In Visual Basic an unset string compares equal to "". A Yearcode that was never assigned
        ' is therefore refused here as well, before any connection is opened.
        If mstrYearcode = "" Then
            mstrErrorMessage = "The property for string field Yearcode cannot be null."
            Exit Function
        End If

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a connection failure is thrown to the caller rather than
        ' returned as 0.
        mcnDatabase.Open()

        Try
            ' Wrapping PERIOD in ISNULL lets a blank Period match a stored NULL. For example, with
            ' Period unset, @PERIOD is '', and a row whose PERIOD is NULL or '' is the one
            ' updated.
            mstrSQLCommand = "UPDATE " & TableName(blnSQSDBA) & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " SET TITLE = @TITLE," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " PERIODEND = @PERIODEND," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " MNEMONIC = @MNEMONIC," & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " ACCESS = @ACCESS" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE COMPANYCODE = @COMPANYCODE" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND YEARCODE = @YEARCODE" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND ISNULL(PERIOD, '') = @PERIOD" & vbNewLine

            Dim mcmdUpdate As New SqlCommand(mstrSQLCommand, mcnDatabase)
            AddParameters(mcmdUpdate)
            ' This is the number of rows the UPDATE changed. Several rows may share company, year
            ' and period, and the returned count is then above 1.
            Save = mcmdUpdate.ExecuteNonQuery

            ' The row is inserted only when the UPDATE matched nothing. A blank Period is inserted
            ' as '', not NULL, and the ISNULL match above still finds it later.
            If Save = 0 Then
                mstrSQLCommand = "INSERT INTO " & TableName(blnSQSDBA) & " (YEARCODE, PERIOD, TITLE, PERIODEND, MNEMONIC, COMPANYCODE, ACCESS)" & vbNewLine
                mstrSQLCommand = mstrSQLCommand & " VALUES (@YEARCODE, @PERIOD, @TITLE, @PERIODEND, @MNEMONIC, @COMPANYCODE, @ACCESS)" & vbNewLine
                Dim mcmdInsert As New SqlCommand(mstrSQLCommand, mcnDatabase)
                AddParameters(mcmdInsert)
                Save = mcmdInsert.ExecuteNonQuery
            End If

        Catch ex As Exception
            ' Reset here so that a failure after the update count was taken, for example during
            ' the insert, still returns 0.
            Save = 0
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        ' Runs after success and after a caught error alike.
        mcnDatabase.Close()

    End Function

    ''' <summary>
    ''' Loads the period of Company, Yearcode and Period. True only when exactly one row matches;
    ''' with no match the fields keep their values.
    ''' </summary>
    Public Function Retrieve(ByVal blnSQSDBA As Boolean) As Boolean

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        ' ErrorMessage is not cleared here, so after a False return it may still hold a message
        ' from an earlier Save or Retrieve.
        Retrieve = False
        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "SELECT *" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM " & TableName(blnSQSDBA) & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE COMPANYCODE = @COMPANYCODE" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " AND YEARCODE = @YEARCODE" & vbNewLine
            ' Uses the same blank-to-NULL period rule as Save, so Retrieve finds a row that Save
            ' wrote with an empty Period.
            mstrSQLCommand = mstrSQLCommand & " AND ISNULL(PERIOD, '') = @PERIOD" & vbNewLine

            Dim mcmdLookup As New SqlCommand(mstrSQLCommand, mcnDatabase)
            mcmdLookup.Parameters.AddWithValue("@COMPANYCODE", If(mstrCompanycode, ""))
            mcmdLookup.Parameters.AddWithValue("@YEARCODE", If(mstrYearcode, ""))
            mcmdLookup.Parameters.AddWithValue("@PERIOD", If(mstrPeriod, ""))
            Dim maddLookup As New SqlDataAdapter
            Dim mdsLookup As New DataSet("dsLookup")
            maddLookup.SelectCommand = mcmdLookup
            maddLookup.Fill(mdsLookup, "Lookup")

            ' Two rows sharing company, year and period also return False, leaving every field as
            ' it was.
            If mdsLookup.Tables(0).Rows.Count = 1 Then
                With mdsLookup.Tables(0).Rows(0)
                    ' ToString turns a NULL column into "", so Title and Mnemonic are always
                    ' replaced on a match.
                    mstrTitle = .Item("TITLE").ToString
                    If Not IsDBNull(.Item("PERIODEND")) Then mdtmPeriodend = CDate(.Item("PERIODEND"))
                    mstrMnemonic = .Item("MNEMONIC").ToString
                    ' A NULL ACCESS keeps the value held before, as PERIODEND does above.
                    If Not IsDBNull(.Item("ACCESS")) Then mintAccess = CInt(.Item("ACCESS"))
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
    ''' A table name cannot be passed as a SQL parameter, so it is concatenated into the statement.
    ''' It is only ever one of these two fixed strings.
    ''' </summary>
    Private Shared Function TableName(ByVal blnSQSDBA As Boolean) As String
        If blnSQSDBA Then Return "SQSDBA.M_PERIOD"
        Return "M_PERIOD"
    End Function

    ''' <summary>
    ''' Adds all seven parameters, and both the UPDATE and the INSERT use every one of them. This
    ''' list and the two statements must therefore change together.
    ''' </summary>
    Private Sub AddParameters(ByVal cmd As SqlCommand)
        cmd.Parameters.AddWithValue("@YEARCODE", If(mstrYearcode, ""))
        cmd.Parameters.AddWithValue("@PERIOD", If(mstrPeriod, ""))
        cmd.Parameters.AddWithValue("@TITLE", If(mstrTitle, ""))
        ' A Periodend that was never set stays Date.MinValue and is sent as NULL. One set to a
        ' real date, for example the last day of a month, is sent as that date.
        If mdtmPeriodend = Date.MinValue Then
            cmd.Parameters.AddWithValue("@PERIODEND", DBNull.Value)
        Else
            cmd.Parameters.AddWithValue("@PERIODEND", mdtmPeriodend)
        End If
        cmd.Parameters.AddWithValue("@MNEMONIC", If(mstrMnemonic, ""))
        cmd.Parameters.AddWithValue("@COMPANYCODE", If(mstrCompanycode, ""))
        cmd.Parameters.AddWithValue("@ACCESS", mintAccess)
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
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property
    Public Property Companycode() As String
        Get
            Companycode = mstrCompanycode
        End Get
        Set(ByVal Value As String)
            mstrCompanycode = Value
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
    Public Property Access() As Integer
        Get
            Access = mintAccess
        End Get
        Set(ByVal Value As Integer)
            mintAccess = Value
        End Set
    End Property
End Class
