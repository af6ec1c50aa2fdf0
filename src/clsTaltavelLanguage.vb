' Maps one row of PCSDBA.M_LANGUAGES, keyed by LanguageCode, onto this object's properties. Save,
' Retrieve and Delete each open a connection from ConnectString, which has to be set beforehand,
' and pass the code as @LANGUAGE_CODE. Save updates the matching row or inserts one for a new
' code, and returns the code on success. Retrieve loads the row and Delete removes it. Caught
' errors are kept in ErrorMessage and also printed when Testing is on.
Option Strict Off
Option Explicit On 

Imports System
Imports System.Data
Imports System.Data.SqlClient
Public Class clsTaltavelLanguage

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mstrLanguageCode As String
    Private mstrLanguagaeName As String
    ''' <summary>
    ''' A Boolean has no empty state, so Save always writes it; an object never assigned Active
    ''' saves False.
    ''' </summary>
    Private mblnActive As Boolean

    ''' <summary>
    ''' Returns LanguageCode when exactly one row changed, otherwise an empty string. Example: a new
    ''' code with a non-empty name inserts a row and returns the code, while an empty name returns
    ''' "" and writes nothing.
    ''' </summary>
    Public Function Save() As String

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String
        Dim mrowLanguage As DataRow
        Dim mintInsertCount As Integer

        Save = ""

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        ' Opened before the Try, so a connection failure reaches the caller instead of
        ' ErrorMessage.
        mcnDatabase.Open()

        Try
            'Build the strictly formatted SQL query statement
            mstrSQLCommand = "SELECT *" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_LANGUAGES" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE LANGUAGE_CODE = @LANGUAGE_CODE" & vbNewLine

            Dim mcmdInsert As New SqlCommand(mstrSQLCommand, mcnDatabase)
            ' An unset code becomes an empty string, so the parameter always carries a value and
            ' the lookup can run.
            mcmdInsert.Parameters.AddWithValue("@LANGUAGE_CODE", If(mstrLanguageCode, ""))
            Dim maddInsert As New SqlDataAdapter
            Dim mdsInsert As New DataSet("dsInsert")
            maddInsert.SelectCommand = mcmdInsert
            maddInsert.Fill(mdsInsert, "Insert")
            ' Kept only for its side effect: it gives the adapter the INSERT and UPDATE commands
            ' that Update below needs.
            Dim mcmbInsert As New SqlClient.SqlCommandBuilder(maddInsert)

            Using mcnDatabase
                'Get a new row from the strictly formatted data table
                'If no rows are there then add a new row
                'Else get the first and only row

                If mdsInsert.Tables(0).Rows.Count = 0 Then
                    mrowLanguage = mdsInsert.Tables(0).NewRow
                    mdsInsert.Tables(0).Rows.Add(mrowLanguage)
                Else
                    mrowLanguage = mdsInsert.Tables(0).Rows(0)
                End If

                ' Only the code and the name are required. The first empty one exits with ""
                ' before Update, and Nothing counts as empty in VB string comparison.
                If mstrLanguageCode <> "" Then
                    mrowLanguage.Item("LANGUAGE_CODE") = mstrLanguageCode
                Else
                    mstrErrorMessage = "The property for string field LanguageCode cannot be null."
                    Exit Function
                End If

                If mstrLanguagaeName <> "" Then
                    ' The column is spelled LANGUAGAE_NAME here and in Retrieve, and both must
                    ' match the table.
                    mrowLanguage.Item("LANGUAGAE_NAME") = mstrLanguagaeName
                Else
                    mstrErrorMessage = "The property for string field LanguagaeName cannot be null."
                    Exit Function
                End If

                mrowLanguage.Item("ACTIVE") = mblnActive

                ' Sends the generated INSERT or UPDATE; a count other than 1 leaves the result
                ' empty.
                mintInsertCount = maddInsert.Update(mdsInsert, "Insert")
                If mintInsertCount = 1 Then Save = mstrLanguageCode
            End Using

            maddInsert = Nothing
            mdsInsert = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        ' Closes the connection when an exception came before the Using block; after the block it
        ' has already been disposed.
        mcnDatabase.Close()

    End Function
    ''' <summary>
    ''' Returns True only for exactly one matching row, after copying the code, the name and the
    ''' flag; no match leaves the properties as they were.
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
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_LANGUAGES" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE LANGUAGE_CODE = @LANGUAGE_CODE" & vbNewLine

            Dim mcmdLookup As New SqlCommand(mstrSQLCommand, mcnDatabase)
            mcmdLookup.Parameters.AddWithValue("@LANGUAGE_CODE", If(mstrLanguageCode, ""))
            Dim maddLookup As New SqlDataAdapter
            Dim mdsLookup As New DataSet("dsLookup")
            maddLookup.SelectCommand = mcmdLookup
            maddLookup.Fill(mdsLookup, "Lookup")

            If mdsLookup.Tables(0).Rows.Count = 1 Then
                With mdsLookup.Tables(0).Rows(0)
                    mstrLanguageCode = CStr(.Item("LANGUAGE_CODE"))
                    mstrLanguagaeName = CStr(.Item("LANGUAGAE_NAME"))
                    ' CBool needs a non-NULL value. A NULL ACTIVE throws and Retrieve returns
                    ' False, with the code and name already replaced.
                    mblnActive = CBool(.Item("ACTIVE"))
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
    ''' Returns the number of deleted rows, which is 0 when none matched or after a caught
    ''' exception.
    ''' </summary>
    Public Function Delete() As Integer

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String

        Delete = 0

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        mcnDatabase.Open()

        Try
            mstrSQLCommand = "DELETE" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_LANGUAGES" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE LANGUAGE_CODE = @LANGUAGE_CODE" & vbNewLine

            Dim mcmdCommand As New SqlCommand(mstrSQLCommand, mcnDatabase)
            mcmdCommand.Parameters.AddWithValue("@LANGUAGE_CODE", If(mstrLanguageCode, ""))
            Delete = mcmdCommand.ExecuteNonQuery

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        mcnDatabase.Close()

    End Function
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
    Public Property LanguageCode() As String
        Get
            LanguageCode = mstrLanguageCode
        End Get
        Set(ByVal Value As String)
            mstrLanguageCode = Value
        End Set
    End Property
    Public Property LanguagaeName() As String
        Get
            LanguagaeName = mstrLanguagaeName
        End Get
        Set(ByVal Value As String)
            mstrLanguagaeName = Value
        End Set
    End Property
    Public Property Active() As Boolean
        Get
            Active = mblnActive
        End Get
        Set(ByVal Value As Boolean)
            mblnActive = Value
        End Set
    End Property
End Class
