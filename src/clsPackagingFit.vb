' Maps one row of PCSDBA.D_PACKAGING_FIT, keyed by PACKAGING_FIT_ID, which pairs an outer and an
' inner packaging type id with a maximum quantity. The caller sets ConnectString and
' PackagingFitId, then calls Retrieve to load the row, Save to insert or update it, or Delete to
' remove it. Each call opens its own connection and closes it before returning. Failures that
' happen after the connection opens are caught and reported through the return value and
' ErrorMessage.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Public Class clsPackagingFit

    ' Stores the connect string
    Private mstrConnection As String
    ' Set to True to enable testing output
    Private mblnTesting As Boolean
    ' Stores the last error encountered
    Private mstrErrorMessage As String

    ' Variables to store the properties
    Private mintPackagingFitId As Integer
    ''' <summary>
    ''' Save writes the outer and inner type ids without any check, so a 0 left in either field is
    ''' stored as 0.
    ''' </summary>
    Private mintOuterPackagingTypeId As Integer
    Private mintInnerPackagingTypeId As Integer
    ''' <summary>
    ''' MAX_QUANTITY is read and written through a Double, with no range check.
    ''' </summary>
    Private mdblMaxQuantity As Double

    ' Stores all the properties for the class
    Public Function Save() As Integer

        ' This Save has no field checks, so unless an exception occurs it always reaches Update.
        ' Returns the row's key, or 0 when an exception is caught.
        Dim iReturnCode As Integer
        Dim sSQL As String
        Dim cnDB As New SqlClient.SqlConnection
        iReturnCode = 0
        cnDB.ConnectionString = mstrConnection
        ' Open is outside the Try, so a connection failure throws to the caller and is not
        ' recorded in ErrorMessage.
        cnDB.Open()
        Try
            ' SQL string to get the record to save
            sSQL = "SELECT *" & vbCrLf
            sSQL = sSQL & " FROM PCSDBA.D_PACKAGING_FIT" & vbCrLf
            sSQL = sSQL & " WHERE PACKAGING_FIT_ID = " & mintPackagingFitId & vbCrLf
            Dim cmdSave As New SqlCommand(sSQL, cnDB)
            Dim daSave As New SqlDataAdapter
            Dim dsSave As New DataSet("dsInsert")
            Dim intResult As Integer
            Dim drSave As DataRow
            Dim blnInserted As Boolean = False

            daSave.SelectCommand = cmdSave
            daSave.Fill(dsSave, "Insert")
            ' Create the Command Builder
            Dim cmdBuild As New SqlCommandBuilder(daSave)
            ' Add a new row
            Using cnDB
                ' Zero rows means the key matched nothing, so a new row is added for insert;
                ' otherwise the first row is edited in place and PACKAGING_FIT_ID is left
                ' untouched.
                If dsSave.Tables(0).Rows.Count = 0 Then
                    drSave = dsSave.Tables(0).NewRow
                    ' This flag matters only for deciding whether to read back the generated id
                    ' after Update.
                    blnInserted = True
                    dsSave.Tables(0).Rows.Add(drSave)
                Else
                    drSave = dsSave.Tables(0).Rows(0)
                End If
                ' Set values in the table
                drSave.Item("OUTER_PACKAGING_TYPE_ID") = mintOuterPackagingTypeId
                drSave.Item("INNER_PACKAGING_TYPE_ID") = mintInnerPackagingTypeId
                ' All three data columns are overwritten on every save, including when the field
                ' values are unchanged.
                drSave.Item("MAX_QUANTITY") = mdblMaxQuantity
                ' Update the values in the database
                intResult = daSave.Update(dsSave, "Insert")
                ' Get any newly generated record ID
                If intResult = 1 Then
                    ' Any inserted row reads back the generated id. @@IDENTITY is per session, so
                    ' it must run on this connection before the Using block disposes it.
                    If blnInserted Then
                        Dim cmdNew As New SqlCommand
                        cmdNew.Connection = cnDB
                        cmdNew.CommandText = "SELECT @@IDENTITY"
                        ' Example: with PackagingFitId 0 and no row keyed 0, Update inserts one
                        ' row and returns 1; if the identity is 12, Save returns 12 and
                        ' PackagingFitId becomes 12.
                        mintPackagingFitId = Convert.ToInt32(cmdNew.ExecuteScalar())
                    End If
                End If
            End Using

            ' After an update this is the key the caller set; after an insert it is the generated
            ' id.
            iReturnCode = mintPackagingFitId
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
    ''' Returns True only when exactly one row matches; otherwise the fields keep their previous
    ''' values.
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
            sSQL = sSQL & " FROM PCSDBA.D_PACKAGING_FIT" & vbCrLf
            sSQL = sSQL & " WHERE PACKAGING_FIT_ID = " & mintPackagingFitId & vbCrLf

            Dim cmdLookup As New SqlCommand(sSQL, cnDB)
            Dim daLookup As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")

            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)
                ' Set values in the table
                mintPackagingFitId = drLookup.Item("PACKAGING_FIT_ID")
                ' A NULL column fails the implicit conversion; the exception is caught, Retrieve
                ' returns False, and fields set before it keep their new values.
                mintOuterPackagingTypeId = drLookup.Item("OUTER_PACKAGING_TYPE_ID")
                mintInnerPackagingTypeId = drLookup.Item("INNER_PACKAGING_TYPE_ID")
                mdblMaxQuantity = drLookup.Item("MAX_QUANTITY")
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
    ''' Returns the number of rows deleted: 1 when the key matches, and 0 when nothing matches or an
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
            sSQL = sSQL & " FROM PCSDBA.D_PACKAGING_FIT" & vbCrLf
            sSQL = sSQL & " WHERE PACKAGING_FIT_ID = " & mintPackagingFitId & vbCrLf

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
    ''' Every method opens a fresh connection from this string, so it has to be set first.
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
    ''' When True, caught exception messages are echoed to the console.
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
    ''' Never cleared by the methods, so a stale message can remain after a later successful call.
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
    ''' Used as the WHERE key by Save, Retrieve and Delete; Save overwrites it with the new id after
    ''' an insert.
    ''' </summary>
    Public Property PackagingFitId() As Integer
        Get
            PackagingFitId = mintPackagingFitId
        End Get
        Set(ByVal Value As Integer)
            mintPackagingFitId = Value
        End Set
    End Property

    Public Property OuterPackagingTypeId() As Integer
        Get
            OuterPackagingTypeId = mintOuterPackagingTypeId
        End Get
        Set(ByVal Value As Integer)
            mintOuterPackagingTypeId = Value
        End Set
    End Property

    Public Property InnerPackagingTypeId() As Integer
        Get
            InnerPackagingTypeId = mintInnerPackagingTypeId
        End Get
        Set(ByVal Value As Integer)
            mintInnerPackagingTypeId = Value
        End Set
    End Property

    Public Property MaxQuantity() As Double
        Get
            MaxQuantity = mdblMaxQuantity
        End Get
        Set(ByVal Value As Double)
            mdblMaxQuantity = Value
        End Set
    End Property

End Class
