' Keeps one row of PCSDBA.M_GDPR_BASES in step with this object, matched on GdprBasisCode.
' ConnectString must be set first, since each method opens its own connection from it and passes
' the code as @GDPR_BASIS_CODE. Save inserts a row for a new code or updates the stored one, and
' returns the code only when one row changed. Retrieve copies the stored row into the properties
' and Delete removes it. Caught errors go to ErrorMessage and are printed when Testing is on.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data.SqlClient

Public Class clsGDPRBasis

    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' This is the key for every query. All four data fields are strings and must be non-empty for
    ''' Save to write.
    ''' </summary>
    Private mstrGdprBasisCode As String
    Private mstrGdprBasisDescription As String
    Private mstrRequiresDate As String
    Private mstrStatus As String

    ''' <summary>
    ''' Returns GdprBasisCode on success, or an empty string after a failed check, a row count other
    ''' than 1 or a caught exception. Example: saving a new code inserts a row; changing Status and
    ''' saving again updates that same row.
    ''' </summary>
    Public Function Save() As String

        Dim mcnDatabase As SqlConnection
        Dim mstrSQLCommand As String
        Dim mrowGDPRBases As DataRow
        Dim mintInsertCount As Integer

        Save = ""

        mcnDatabase = New SqlConnection
        mcnDatabase.ConnectionString = mstrConnection
        ' Opened outside the Try, so a connection failure is thrown to the caller rather than
        ' stored in ErrorMessage.
        mcnDatabase.Open()

        Try
            'Build the strictly formatted SQL query statement
            mstrSQLCommand = "SELECT *" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_GDPR_BASES" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE GDPR_BASIS_CODE = @GDPR_BASIS_CODE" & vbNewLine

            Dim mcmdInsert As New SqlCommand(mstrSQLCommand, mcnDatabase)
            ' If(..., "") gives an unset code an empty string, so the parameter always has a
            ' value. The lookup then runs and Save stops at the code check.
            mcmdInsert.Parameters.AddWithValue("@GDPR_BASIS_CODE", If(mstrGdprBasisCode, ""))
            Dim maddInsert As New SqlDataAdapter
            Dim mdsInsert As New DataSet("dsInsert")
            maddInsert.SelectCommand = mcmdInsert
            maddInsert.Fill(mdsInsert, "Insert")
            ' Not used by name, but creating it supplies the adapter's INSERT and UPDATE commands,
            ' built from this SELECT. Update below cannot run without it, and an update needs the
            ' table's key among the selected columns.
            Dim mcmbInsert As New SqlClient.SqlCommandBuilder(maddInsert)

            ' Disposing at the end of the block closes the connection, also on an early exit from
            ' a check.
            Using mcnDatabase
                'Get a new row from the strictly formatted data table
                'If no rows are there then add a new row
                'Else get the first and only row

                If mdsInsert.Tables(0).Rows.Count = 0 Then
                    mrowGDPRBases = mdsInsert.Tables(0).NewRow
                    mdsInsert.Tables(0).Rows.Add(mrowGDPRBases)
                Else
                    mrowGDPRBases = mdsInsert.Tables(0).Rows(0)
                End If

                ' Fields are checked in this order, and the first empty one returns "" before
                ' Update, so nothing is written. VB compares Nothing as equal to an empty string,
                ' so an unset property fails as well.
                If mstrGdprBasisCode <> "" Then
                    mrowGDPRBases.Item("GDPR_BASIS_CODE") = mstrGdprBasisCode
                Else
                    mstrErrorMessage = "The property for string field GdprBasisCode cannot be null."
                    Exit Function
                End If

                If mstrGdprBasisDescription <> "" Then
                    mrowGDPRBases.Item("GDPR_BASIS_DESCRIPTION") = mstrGdprBasisDescription
                Else
                    mstrErrorMessage = "The property for string field GdprBasisDescription cannot be null."
                    Exit Function
                End If

                If mstrRequiresDate <> "" Then
                    mrowGDPRBases.Item("REQUIRES_DATE") = mstrRequiresDate
                Else
                    mstrErrorMessage = "The property for string field RequiresDate cannot be null."
                    Exit Function
                End If

                If mstrStatus <> "" Then
                    mrowGDPRBases.Item("STATUS") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Exit Function
                End If

                ' Runs the generated INSERT for an added row or UPDATE for a found one, and
                ' returns the number of changed rows.
                mintInsertCount = maddInsert.Update(mdsInsert, "Insert")
                If mintInsertCount = 1 Then Save = mstrGdprBasisCode
            End Using

            maddInsert = Nothing
            mdsInsert = Nothing

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        ' Closes the connection when an exception came before the Using block; otherwise it is
        ' already disposed.
        mcnDatabase.Close()

    End Function
    ''' <summary>
    ''' Returns True only when exactly one row has GdprBasisCode, after copying all four columns
    ''' into the properties; with no match nothing is changed.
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
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_GDPR_BASES" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE GDPR_BASIS_CODE = @GDPR_BASIS_CODE" & vbNewLine

            Dim mcmdLookup As New SqlCommand(mstrSQLCommand, mcnDatabase)
            mcmdLookup.Parameters.AddWithValue("@GDPR_BASIS_CODE", If(mstrGdprBasisCode, ""))
            Dim maddLookup As New SqlDataAdapter
            Dim mdsLookup As New DataSet("dsLookup")
            maddLookup.SelectCommand = mcmdLookup
            maddLookup.Fill(mdsLookup, "Lookup")

            If mdsLookup.Tables(0).Rows.Count = 1 Then
                With mdsLookup.Tables(0).Rows(0)
                    ' Each column goes through CStr without a NULL check. A NULL throws and
                    ' Retrieve returns False, while earlier fields keep their new values.
                    mstrGdprBasisCode = CStr(.Item("GDPR_BASIS_CODE"))
                    mstrGdprBasisDescription = CStr(.Item("GDPR_BASIS_DESCRIPTION"))
                    mstrRequiresDate = CStr(.Item("REQUIRES_DATE"))
                    mstrStatus = CStr(.Item("STATUS"))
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
    ''' Returns the number of deleted rows, which is 0 when no row matched or an exception was
    ''' caught.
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
            mstrSQLCommand = mstrSQLCommand & " FROM PCSDBA.M_GDPR_BASES" & vbNewLine
            mstrSQLCommand = mstrSQLCommand & " WHERE GDPR_BASIS_CODE = @GDPR_BASIS_CODE" & vbNewLine

            Dim mcmdCommand As New SqlCommand(mstrSQLCommand, mcnDatabase)
            mcmdCommand.Parameters.AddWithValue("@GDPR_BASIS_CODE", If(mstrGdprBasisCode, ""))
            Delete = mcmdCommand.ExecuteNonQuery

        Catch ex As Exception
            mstrErrorMessage = ex.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        mcnDatabase.Close()

    End Function
    ''' <summary>
    ''' Each method opens and closes its own connection with this string.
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
    Public Property GdprBasisCode() As String
        Get
            GdprBasisCode = mstrGdprBasisCode
        End Get
        Set(ByVal Value As String)
            mstrGdprBasisCode = Value
        End Set
    End Property
    Public Property GdprBasisDescription() As String
        Get
            GdprBasisDescription = mstrGdprBasisDescription
        End Get
        Set(ByVal Value As String)
            mstrGdprBasisDescription = Value
        End Set
    End Property
    Public Property RequiresDate() As String
        Get
            RequiresDate = mstrRequiresDate
        End Get
        Set(ByVal Value As String)
            mstrRequiresDate = Value
        End Set
    End Property
    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property
End Class
