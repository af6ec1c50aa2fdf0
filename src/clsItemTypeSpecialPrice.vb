' Maps one row of PCSDBA.M_ITEM_TYPE_SPECIAL_PRICING, keyed by ITEM_TYPE_GROUP_ID, onto private
' fields that are exposed as properties. A caller sets ConnectString and the key, then calls
' Retrieve to load the row, Save to insert or update it from the fields, or Delete to remove it.
' Each call opens its own connection and closes it before returning, so only the field values
' carry state from one call to the next. Once the connection is open, failures are caught and
' reported through return values and ErrorMessage. The shared GetDynamicItemPrice looks up a base
' price by company, price list and dynamic item id without needing an instance.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports FenbeNix

Public Class clsItemTypeSpecialPrice

    ' Stores the connect string
    Private mstrConnection As String
    ' Set to True to enable testing output
    Private mblnTesting As Boolean
    ' Stores the last error encountered
    Private mstrErrorMessage As String

    ' Variables to store the properties
    Private mintItemTypeGroupId As Integer
    ''' <summary>
    ''' Save refuses to write while Company is empty or unset, because in VB a Nothing string
    ''' compares equal to "".
    ''' </summary>
    Private mstrCompany As String
    ''' <summary>
    ''' PRICE_LIST_ID is written with no check, so a field left at 0 is stored as 0.
    ''' </summary>
    Private mintPriceListId As Integer
    ''' <summary>
    ''' Save applies the same non-empty rule to DynamicItemId as to Company.
    ''' </summary>
    Private mstrDynamicItemId As String
    Private mdblBasePrice As Double

    ' Stores all the properties for the class
    Public Function Save() As Integer

        ' Returns the key of the saved row, or 0 when a required string is empty or an exception
        ' is caught.
        Dim iReturnCode As Integer
        Dim sSQL As String
        Dim cnDB As New SqlClient.SqlConnection
        iReturnCode = 0
        cnDB.ConnectionString = mstrConnection
        ' Open sits outside the Try, so a bad connect string or an unreachable server throws to
        ' the caller instead of filling ErrorMessage.
        cnDB.Open()
        Try
            ' SQL string to get the record to save
            sSQL = "SELECT *" & vbCrLf
            sSQL = sSQL & " FROM PCSDBA.M_ITEM_TYPE_SPECIAL_PRICING" & vbCrLf
            ' The key comes from the caller, or from an earlier Retrieve or Save; if no row
            ' matches, the row is inserted instead of updated.
            sSQL = sSQL & " WHERE ITEM_TYPE_GROUP_ID = " & mintItemTypeGroupId & vbCrLf
            Dim cmdSave As New SqlCommand(sSQL, cnDB)
            Dim daSave As New SqlDataAdapter
            Dim dsSave As New DataSet("dsInsert")
            Dim intResult As Integer
            Dim drSave As DataRow
            Dim blnNewRow As Boolean = False

            daSave.SelectCommand = cmdSave
            ' Fill gives the "Insert" table the query's columns even when no row matches, which is
            ' what lets NewRow below hold every column.
            daSave.Fill(dsSave, "Insert")
            ' Create the Command Builder
            Dim cmdBuild As New SqlCommandBuilder(daSave)
            ' Add a new row
            Using cnDB
                ' Zero rows means a new row that Update will insert; otherwise the first row is
                ' edited in place, and because ITEM_TYPE_GROUP_ID is never assigned an update
                ' keeps its key.
                If dsSave.Tables(0).Rows.Count = 0 Then
                    drSave = dsSave.Tables(0).NewRow
                    dsSave.Tables(0).Rows.Add(drSave)
                    blnNewRow = True
                Else
                    drSave = dsSave.Tables(0).Rows(0)
                End If
                ' Set values in the table
                If mstrCompany <> "" Then
                    drSave.Item("COMPANY") = mstrCompany
                Else
                    ' The checks run after the row is added but before Update, so returning here
                    ' writes nothing: the Using block disposes the connection on the way out and
                    ' Save returns 0.
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return iReturnCode
                End If
                ' PRICE_LIST_ID and BASE_PRICE overwrite the row's values exactly as they are held
                ' in the fields.
                drSave.Item("PRICE_LIST_ID") = mintPriceListId
                If mstrDynamicItemId <> "" Then
                    drSave.Item("DYNAMIC_ITEM_ID") = mstrDynamicItemId
                Else
                    mstrErrorMessage = "The property for string field DynamicItemId cannot be null."
                    Return iReturnCode
                End If
                drSave.Item("BASE_PRICE") = mdblBasePrice
                ' Update the values in the database
                intResult = daSave.Update(dsSave, "Insert")
                ' Get any newly generated record ID
                If intResult = 1 Then
                    ' Only an inserted row reads back its id. @@IDENTITY is per session, so it
                    ' must run on this connection before the Using block disposes it.
                    If blnNewRow Then
                        ' Example: with ItemTypeGroupId 0 and no row keyed 0, Update inserts one
                        ' row and returns 1; if the new identity is 57, both the field and Save's
                        ' result become 57.
                        Dim cmdNew As New SqlCommand
                        cmdNew.Connection = cnDB
                        cmdNew.CommandText = "SELECT @@IDENTITY"
                        mintItemTypeGroupId = Convert.ToInt32(cmdNew.ExecuteScalar())
                    End If
                End If
            End Using

            ' After an update this is the unchanged key; after an insert it is the generated one.
            iReturnCode = mintItemTypeGroupId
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
    ''' Returns True only when exactly one row matches; with zero matches every field keeps its old
    ''' value and the result is False.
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
            sSQL = sSQL & " FROM PCSDBA.M_ITEM_TYPE_SPECIAL_PRICING" & vbCrLf
            sSQL = sSQL & " WHERE ITEM_TYPE_GROUP_ID = " & mintItemTypeGroupId & vbCrLf

            Dim cmdLookup As New SqlCommand(sSQL, cnDB)
            Dim daLookup As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")

            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)
                ' Set values in the table
                mintItemTypeGroupId = drLookup.Item("ITEM_TYPE_GROUP_ID")
                ' Option Strict Off converts each Object implicitly, so a NULL column throws here;
                ' the exception is caught below, Retrieve returns False, and fields already
                ' assigned keep their new values.
                mstrCompany = drLookup.Item("COMPANY")
                mintPriceListId = drLookup.Item("PRICE_LIST_ID")
                mstrDynamicItemId = drLookup.Item("DYNAMIC_ITEM_ID")
                mdblBasePrice = drLookup.Item("BASE_PRICE")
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
    ''' Returns the row count from ExecuteNonQuery: 1 when the key matches, and 0 when nothing
    ''' matches or an exception is caught.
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
            sSQL = sSQL & " FROM PCSDBA.M_ITEM_TYPE_SPECIAL_PRICING" & vbCrLf
            sSQL = sSQL & " WHERE ITEM_TYPE_GROUP_ID = " & mintItemTypeGroupId & vbCrLf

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
    ''' Save, Retrieve and Delete each build a new connection from this string, so it has to be set
    ''' before any of them is called.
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
    ''' The methods only assign this on failure and never clear it, so after a later success it
    ''' still holds the earlier message.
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
    ''' This is the key used by Save, Retrieve and Delete; Save replaces it with the identity value
    ''' after an insert.
    ''' </summary>
    Public Property ItemTypeGroupId() As Integer
        Get
            ItemTypeGroupId = mintItemTypeGroupId
        End Get
        Set(ByVal Value As Integer)
            mintItemTypeGroupId = Value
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

    Public Property PriceListId() As Integer
        Get
            PriceListId = mintPriceListId
        End Get
        Set(ByVal Value As Integer)
            mintPriceListId = Value
        End Set
    End Property

    Public Property DynamicItemId() As String
        Get
            DynamicItemId = mstrDynamicItemId
        End Get
        Set(ByVal Value As String)
            mstrDynamicItemId = Value
        End Set
    End Property

    Public Property BasePrice() As Double
        Get
            BasePrice = mdblBasePrice
        End Get
        Set(ByVal Value As Double)
            mdblBasePrice = Value
        End Set
    End Property

    ''' <summary>
    ''' Takes the connect string, company code and test flag from dl. Returns 0.0 unless exactly one
    ''' row matches, so a missing price, duplicate rows and a caught exception all give 0.0.
    ''' </summary>
    Public Shared Function GetDynamicItemPrice(ByVal dl As clsDatabaseLogon, ByVal intPriceListID As Integer, ByVal strFullItemID As String) As Double
        ' Returns the price for a dynamic item id at the price list

        GetDynamicItemPrice = 0.0#

        Dim sSQL As String
        Dim cnDB As New SqlClient.SqlConnection

        cnDB.ConnectionString = dl.ConnectString
        cnDB.Open()

        Try
            ' SQL string to get the record to display
            sSQL = "SELECT BASE_PRICE" & vbCrLf
            sSQL = sSQL & " FROM PCSDBA.M_ITEM_TYPE_SPECIAL_PRICING" & vbCrLf
            sSQL = sSQL & " WHERE COMPANY = @Company" & vbCrLf
            sSQL = sSQL & " AND PRICE_LIST_ID = @PriceListId" & vbCrLf
            sSQL = sSQL & " AND DYNAMIC_ITEM_ID = @DynamicItemId"

            Dim cmdLookup As New SqlCommand(sSQL, cnDB)
            ' A Nothing company code or item id is bound as an empty string, so every parameter is
            ' given a value.
            cmdLookup.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmdLookup.Parameters.AddWithValue("@PriceListId", intPriceListID)
            cmdLookup.Parameters.AddWithValue("@DynamicItemId", If(strFullItemID, ""))
            Dim daLookup As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")

            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)
                GetDynamicItemPrice = drLookup.Item("BASE_PRICE")
            End If

            daLookup = Nothing
            dsLookup = Nothing
        Catch e As Exception
            If dl.TestMode Then
                ' The error is shown only in test mode; otherwise nothing reports it and the
                ' caller just receives 0.0.
                MessageBox.Show("Testing Error:" & vbCrLf & e.Message, "clsItemTypeSpecialPrice:GetDynamicItemPrice", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try

        cnDB.Close()

    End Function


End Class
