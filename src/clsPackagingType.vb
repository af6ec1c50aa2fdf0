' Maps one row of PCSDBA.M_PACKAGING_TYPES, keyed by PACKAGING_TYPE_ID, that holds codes,
' descriptive text, dimensions, mass, a display sequence and a status. The caller sets
' ConnectString and PackagingTypeId, then calls Retrieve to load the row into the fields, Save to
' insert or update the row from them, or Delete to remove it. Each call opens and closes its own
' connection, so only the field values carry state between calls. Save refuses to write while any
' required string field is empty, and returns 0 in that case.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class clsPackagingType

    ' Stores the connect string
    Private mstrConnection As String
    ' Set to True to enable testing output
    Private mblnTesting As Boolean
    ' Stores the last error encountered
    Private mstrErrorMessage As String

    ' Variables to store the properties
    Private mintPackagingTypeId As Integer
    ''' <summary>
    ''' Save requires PackagingCode, Company, ItemId, Description and Status to be non-empty; in VB
    ''' a Nothing string compares equal to "", so an unset field also counts as empty.
    ''' </summary>
    Private mstrPackagingCode As String
    Private mstrCompany As String
    Private mstrItemId As String
    ''' <summary>
    ''' PACKAGING_LEVEL is stored without any check, so the default 0 is written if the field was
    ''' never set.
    ''' </summary>
    Private mintPackagingLevel As Integer
    Private mstrDescription As String
    ''' <summary>
    ''' Length, width, height and mass are written exactly as given, with no range or sign check.
    ''' </summary>
    Private mdblPackagingTypeLength As Double
    Private mdblPackagingTypeWidth As Double
    Private mdblPackagingTypeHeight As Double
    Private mdblMass As Double
    ''' <summary>
    ''' DISPLAY_SEQ is stored as given, with no check.
    ''' </summary>
    Private mintDisplaySeq As Integer
    Private mstrStatus As String

    ' Stores all the properties for the class
    Public Function Save() As Integer

        ' Returns the row's key, or 0 when a required string is empty or an exception is caught.
        Dim iReturnCode As Integer
        Dim sSQL As String
        Dim cnDB As New SqlClient.SqlConnection
        iReturnCode = 0
        cnDB.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a connection failure throws to the caller and leaves
        ' ErrorMessage unchanged.
        cnDB.Open()
        Try
            ' SQL string to get the record to save
            sSQL = "SELECT *" & vbCrLf
            sSQL = sSQL & " FROM PCSDBA.M_PACKAGING_TYPES" & vbCrLf
            ' The key comes from the caller or from an earlier Retrieve or Save; when nothing
            ' matches, the row is inserted instead.
            sSQL = sSQL & " WHERE PACKAGING_TYPE_ID = " & mintPackagingTypeId & vbCrLf
            Dim cmdSave As New SqlCommand(sSQL, cnDB)
            Dim daSave As New SqlDataAdapter
            Dim dsSave As New DataSet("dsInsert")
            Dim intResult As Integer
            Dim drSave As DataRow
            Dim blnNewRow As Boolean = False

            daSave.SelectCommand = cmdSave
            ' Fill gives the table the query's columns even when no row matches, so NewRow below
            ' has every named column.
            daSave.Fill(dsSave, "Insert")
            ' Create the Command Builder
            Dim cmdBuild As New SqlCommandBuilder(daSave)
            ' Add a new row
            Using cnDB
                ' Zero rows means insert; otherwise the first row is edited in place, and because
                ' PACKAGING_TYPE_ID is never assigned an update keeps its key.
                If dsSave.Tables(0).Rows.Count = 0 Then
                    drSave = dsSave.Tables(0).NewRow
                    dsSave.Tables(0).Rows.Add(drSave)
                    blnNewRow = True
                Else
                    drSave = dsSave.Tables(0).Rows(0)
                End If
                ' Set values in the table
                If mstrPackagingCode <> "" Then
                    drSave.Item("PACKAGING_CODE") = mstrPackagingCode
                Else
                    ' The five string checks run in column order, so the first empty field is the
                    ' one reported; for example, an empty Company with PackagingCode set gives the
                    ' Company message. Returning from inside Using disposes the connection and
                    ' skips Update, so nothing is written.
                    mstrErrorMessage = "The property for string field PackagingCode cannot be null."
                    Return iReturnCode
                End If
                If mstrCompany <> "" Then
                    drSave.Item("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return iReturnCode
                End If
                If mstrItemId <> "" Then
                    drSave.Item("ITEM_ID") = mstrItemId
                Else
                    mstrErrorMessage = "The property for string field ItemId cannot be null."
                    Return iReturnCode
                End If
                ' The numeric fields have no checks and simply overwrite whatever the row held.
                drSave.Item("PACKAGING_LEVEL") = mintPackagingLevel
                If mstrDescription <> "" Then
                    drSave.Item("DESCRIPTION") = mstrDescription
                Else
                    mstrErrorMessage = "The property for string field Description cannot be null."
                    Return iReturnCode
                End If
                drSave.Item("PACKAGING_TYPE_LENGTH") = mdblPackagingTypeLength
                drSave.Item("PACKAGING_TYPE_WIDTH") = mdblPackagingTypeWidth
                drSave.Item("PACKAGING_TYPE_HEIGHT") = mdblPackagingTypeHeight
                drSave.Item("MASS") = mdblMass
                drSave.Item("DISPLAY_SEQ") = mintDisplaySeq
                If mstrStatus <> "" Then
                    drSave.Item("STATUS") = mstrStatus
                Else
                    mstrErrorMessage = "The property for string field Status cannot be null."
                    Return iReturnCode
                End If
                ' Update the values in the database
                intResult = daSave.Update(dsSave, "Insert")
                ' Get any newly generated record ID
                If intResult = 1 Then
                    ' Only an inserted row reads back the generated id. @@IDENTITY is per
                    ' session, so it must run on this connection before the Using block disposes it.
                    If blnNewRow Then
                        Dim cmdNew As New SqlCommand
                        cmdNew.Connection = cnDB
                        cmdNew.CommandText = "SELECT @@IDENTITY"
                        ' Example: with PackagingTypeId 0 and no matching row, Update inserts one
                        ' row and returns 1; if the identity is 8, PackagingTypeId becomes 8 and
                        ' Save returns 8.
                        mintPackagingTypeId = Convert.ToInt32(cmdNew.ExecuteScalar())
                    End If
                End If
            End Using

            ' After an update this is the unchanged key; after an insert it is the generated one.
            iReturnCode = mintPackagingTypeId
            daSave = Nothing
            dsSave = Nothing
        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        cnDB.Close()
        Save = iReturnCode
    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches; when none match, every field keeps its
    ''' earlier value.
    ''' </summary>
    Public Function Retrieve() As Boolean
        Dim blnReturn As Boolean
        Dim sSQL As String
        Dim cnDB As New SqlClient.SqlConnection

        blnReturn = False
        cnDB.ConnectionString = mstrConnection
        cnDB.Open()

        Try
            ' SQL string to get the record to display
            sSQL = "SELECT *" & vbCrLf
            sSQL = sSQL & " FROM PCSDBA.M_PACKAGING_TYPES" & vbCrLf
            sSQL = sSQL & " WHERE PACKAGING_TYPE_ID = " & mintPackagingTypeId & vbCrLf

            Dim cmdLookup As New SqlCommand(sSQL, cnDB)
            Dim daLookup As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")

            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)
                ' Set values in the table
                mintPackagingTypeId = drLookup.Item("PACKAGING_TYPE_ID")
                ' A NULL in any column fails the implicit conversion; the exception is caught,
                ' Retrieve returns False, and fields assigned before that point keep their new
                ' values.
                mstrPackagingCode = drLookup.Item("PACKAGING_CODE")
                mstrCompany = drLookup.Item("COMPANY")
                mstrItemId = drLookup.Item("ITEM_ID")
                mintPackagingLevel = drLookup.Item("PACKAGING_LEVEL")
                mstrDescription = drLookup.Item("DESCRIPTION")
                mdblPackagingTypeLength = drLookup.Item("PACKAGING_TYPE_LENGTH")
                mdblPackagingTypeWidth = drLookup.Item("PACKAGING_TYPE_WIDTH")
                mdblPackagingTypeHeight = drLookup.Item("PACKAGING_TYPE_HEIGHT")
                mdblMass = drLookup.Item("MASS")
                mintDisplaySeq = drLookup.Item("DISPLAY_SEQ")
                mstrStatus = drLookup.Item("STATUS")
                blnReturn = True
            End If

            daLookup = Nothing
            dsLookup = Nothing
        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        cnDB.Close()
        Retrieve = blnReturn
    End Function

    ''' <summary>
    ''' Returns the rows removed by ExecuteNonQuery: 1 for a match, and 0 when nothing matches or an
    ''' exception is caught.
    ''' </summary>
    Public Function Delete() As Integer
        Dim iReturnCode As Integer
        Dim sSQL As String
        Dim cnDB As New SqlClient.SqlConnection

        iReturnCode = 0
        cnDB.ConnectionString = mstrConnection
        cnDB.Open()
        Try
            sSQL = "DELETE" & vbCrLf
            sSQL = sSQL & " FROM PCSDBA.M_PACKAGING_TYPES" & vbCrLf
            sSQL = sSQL & " WHERE PACKAGING_TYPE_ID = " & mintPackagingTypeId & vbCrLf

            Dim cmdSave As New SqlCommand(sSQL, cnDB)
            iReturnCode = cmdSave.ExecuteNonQuery()
        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                System.Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        cnDB.Close()
        Delete = iReturnCode
    End Function

    ''' <summary>
    ''' Each method builds a new connection from this string, so it has to be set before any call.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property

    ''' <summary>
    ''' When True, caught exception messages are also written to the console.
    ''' </summary>
    Public Property Testing() As Boolean
        Get
            Testing = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    ''' <summary>
    ''' Only assigned on failure and never cleared, so check it only right after a call that
    ''' reported failure.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property

    ''' <summary>
    ''' The WHERE key for Save, Retrieve and Delete; Save replaces it with the generated id after an
    ''' insert.
    ''' </summary>
    Public Property PackagingTypeId() As Integer
        Get
            PackagingTypeId = mintPackagingTypeId
        End Get
        Set(ByVal Value As Integer)
            mintPackagingTypeId = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be non-empty for Save to write; it is the first required field that Save checks.
    ''' </summary>
    Public Property PackagingCode() As String
        Get
            PackagingCode = mstrPackagingCode
        End Get
        Set(ByVal Value As String)
            mstrPackagingCode = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be non-empty for Save to write; Save checks it second.
    ''' </summary>
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be non-empty for Save to write; Save checks it third.
    ''' </summary>
    Public Property ItemId() As String
        Get
            ItemId = mstrItemId
        End Get
        Set(ByVal Value As String)
            mstrItemId = Value
        End Set
    End Property

    Public Property PackagingLevel() As Integer
        Get
            PackagingLevel = mintPackagingLevel
        End Get
        Set(ByVal Value As Integer)
            mintPackagingLevel = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be non-empty for Save to write; Save checks it fourth.
    ''' </summary>
    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Length, width and height are read and written through Doubles; Save applies no check to
    ''' them.
    ''' </summary>
    Public Property PackagingTypeLength() As Double
        Get
            PackagingTypeLength = mdblPackagingTypeLength
        End Get
        Set(ByVal Value As Double)
            mdblPackagingTypeLength = Value
        End Set
    End Property

    Public Property PackagingTypeWidth() As Double
        Get
            PackagingTypeWidth = mdblPackagingTypeWidth
        End Get
        Set(ByVal Value As Double)
            mdblPackagingTypeWidth = Value
        End Set
    End Property

    Public Property PackagingTypeHeight() As Double
        Get
            PackagingTypeHeight = mdblPackagingTypeHeight
        End Get
        Set(ByVal Value As Double)
            mdblPackagingTypeHeight = Value
        End Set
    End Property

    Public Property Mass() As Double
        Get
            Mass = mdblMass
        End Get
        Set(ByVal Value As Double)
            mdblMass = Value
        End Set
    End Property

    Public Property DisplaySeq() As Integer
        Get
            DisplaySeq = mintDisplaySeq
        End Get
        Set(ByVal Value As Integer)
            mintDisplaySeq = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be non-empty for Save to write; it is the last field Save checks, so an empty Status is
    ''' reported only when every other required string is set.
    ''' </summary>
    Public Property Status() As String
        Get
            Status = mstrStatus
        End Get
        Set(ByVal Value As String)
            mstrStatus = Value
        End Set
    End Property

End Class
