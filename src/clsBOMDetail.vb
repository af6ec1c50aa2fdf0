' Persists and loads one bill-of-materials line in DSDBA.BOM_DETAILS over SQL Server, identified
' by item, company, sequence number and made-from item. Callers set ConnectString and the four key
' properties first. Save then inserts the line or updates its quantity, Retrieve reads the
' quantity plus the made-from item's description, unit and prices, GetDataForOverride reads only
' those item details, and Delete removes the line. Each method opens its own connection and
' returns a Boolean instead of throwing; all but Delete put the exception text into ErrorMessage
' on failure. The read-only made-from properties hold values only after Retrieve or
' GetDataForOverride succeeds.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Public Class clsBOMDetail
    Private mstrConnection As String
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Row holds the text of the 1-based position given by clsBOMHeader.AddItem; no database method
    ''' here reads it.
    ''' </summary>
    Private mstrRow As String
    ''' <summary>
    ''' Key holds the collection key set by clsBOMDetails.Add; no method here reads it either.
    ''' </summary>
    Private mstrKey As String
    Private mstrItemId As String
    Private mstrCompany As String
    ''' <summary>
    ''' Part of the four-column key, and the only key value written into the SQL text as a number
    ''' rather than passed as a parameter.
    ''' </summary>
    Private mintBomSeq As Integer
    Private mstrMadeFromItemId As String
    Private mdblQuantity As Double
    ''' <summary>
    ''' The five made-from fields below come from ITEMS, MODULE_ITEMS and UNITS_OF_MEASURE, never
    ''' from BOM_DETAILS, and Save never writes them.
    ''' </summary>
    Private mstrMadeFromItemDesc As String
    Private mstrMadeFromItemUoMCode As String
    Private mstrMadeFromItemUoMSymbol As String
    Private mdblMadeFromItemStockPrice As Double
    Private mdblMadeFromItemAveragePrice As Double

    ''' <summary>
    ''' Inserts the line if its full key is not found, otherwise updates the existing row's
    ''' quantity. Returns True on success; on failure the reason is in ErrorMessage.
    ''' </summary>
    Public Function Save() As Boolean

      Dim blnAns As Boolean = False

      Try

        'Declare record
        Dim cnSave As New SqlConnection
        cnSave.ConnectionString = mstrConnection
        cnSave.Open()   'open database connection
        Dim strSQL As String

        'Select the existing record
        strSQL = "SELECT *" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.BOM_DETAILS" & vbNewLine
        strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
        strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
        ' BomSeq goes into the text as its Integer digits, so 3 gives BOM_SEQ = 3; the string keys
        ' travel as parameters, with Nothing sent as an empty string.
        strSQL = strSQL & " AND BOM_SEQ = " & mintBomSeq & vbNewLine
        strSQL = strSQL & " AND MADE_FROM_ITEM_ID = @MadeFromItemId"

        'Set up data access objects
        Dim cmInsert As New SqlCommand(strSQL, cnSave)
        cmInsert.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
        cmInsert.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
        cmInsert.Parameters.AddWithValue("@MadeFromItemId", If(mstrMadeFromItemId, ""))
        Dim daInsert As New SqlDataAdapter
        Dim dsInsert As New DataSet("dsInsert")
        daInsert.SelectCommand = cmInsert
        ' SELECT * brings back the whole row if the key matches, and the filled table's schema is
        ' what NewRow and the command builder work from.
        daInsert.Fill(dsInsert, "Insert")

        Dim dtrNew As DataRow
        ' The builder attaches INSERT and UPDATE commands, generated from the SELECT, to the
        ' adapter; it has to exist before Update is called, or the adapter has nothing to run for
        ' an added or changed row.
        Dim cmdInsert As New SqlCommandBuilder(daInsert)
        ' Disposes the connection at End Using, including on each early Return below, so those
        ' returns leave nothing open.
        Using cnSave

          ' No row means the key is new: the row is added to the local table before its columns
          ' are set, but nothing reaches the database until Update, so a failed check below writes
          ' nothing.
          If dsInsert.Tables(0).Rows.Count = 0 Then
            'append the new row
            dtrNew = dsInsert.Tables(0).NewRow
            dsInsert.Tables(0).Rows.Add(dtrNew)
            'Populate non-nullable fields - must be populated!
            If mstrItemId <> "" Then
              ' The <> "" test also rejects Nothing, because Visual Basic compares a Nothing
              ' string as empty; the same holds for the other string checks.
              dtrNew("item_id") = mstrItemId
            Else
              mstrErrorMessage = "The property for string field ItemId cannot be null."
              Return blnAns
            End If
            If mstrCompany <> "" Then
              dtrNew("company") = mstrCompany
            Else
              mstrErrorMessage = "The property for string field Company cannot be null."
              Return blnAns
            End If
            If mintBomSeq > 0 Then
              ' BomSeq must be 1 or more for a new line; 0, the default of an unset Integer, and
              ' negatives are refused.
              dtrNew("bom_seq") = mintBomSeq
            Else
              mstrErrorMessage = "The property for integer field BomSeq cannot be zero."
              Return blnAns
            End If
            If mstrMadeFromItemId <> "" Then
              dtrNew("made_from_item_id") = mstrMadeFromItemId
            Else
              mstrErrorMessage = "The property for string field MadeFromItemId cannot be null."
              Return blnAns
            End If
          Else
            'update the existing row - do nothing as all fields are keyfields
            dtrNew = dsInsert.Tables(0).Rows(0)
          End If

          'Always populate the nullable fields
          If mdblQuantity > 0 Then
            ' Quantity is checked on both branches, so an update with 0 or a negative value is
            ' refused just like an insert; 0.5 passes, since the field is a Double.
            dtrNew("quantity") = mdblQuantity
          Else
            mstrErrorMessage = "The property for integer field Quantity cannot be zero."
            Return blnAns
          End If

          'do the update and test the result
          Dim intResult As Integer
          ' Update returns the count of rows it wrote; only exactly 1 counts as success, so a
          ' count of 0 returns False with no message set.
          intResult = daInsert.Update(dsInsert, "Insert")
          If intResult = 1 Then
            blnAns = True
          End If
        End Using

        daInsert = Nothing
        dsInsert = Nothing
        cnSave.Close()

      Catch Excep As Exception
        ' Exceptions from opening, filling or updating end up here; the message replaces any
        ' earlier one and False is returned.
        mstrErrorMessage = Excep.Message
      End Try

      Return blnAns

    End Function

    ''' <summary>
    ''' Loads the stored line for the four key properties together with its made-from item's
    ''' details, returning True only when exactly one row comes back.
    ''' </summary>
    Public Function Retrieve() As Boolean

      Dim blnAns As Boolean = False

      Try

        'Declare record
        Dim cnRetrieve As New SqlConnection
        cnRetrieve.ConnectionString = mstrConnection
        cnRetrieve.Open()   'open database connection
        Dim strSQL As String

        'Select the existing record
        strSQL = "SELECT BD.*," & vbNewLine
        strSQL += " MI.DESCRIPTION AS MadeFromItemDesc," & vbNewLine
        strSQL += " I.SKU_UNITS AS MadeFromItemUoMCode," & vbNewLine
        ' The scalar subquery gives NULL when no unit row matches the item's SKU units.
        strSQL += " (SELECT SYMBOL FROM DSDBA.UNITS_OF_MEASURE WHERE UoM_CODE = I.SKU_UNITS) AS MadeFromItemUoMSymbol," & vbNewLine
        ' ISNULL turns a missing price into 0, so the two price columns are never NULL.
        strSQL += " ISNULL(MI.PRICE,0) AS MadeFromItemStockPrice," & vbNewLine
        strSQL += " ISNULL(I.AVERAGE_PRICE,0) AS MadeFromItemAveragePrice" & vbNewLine
        strSQL += " FROM DSDBA.BOM_DETAILS BD" & vbNewLine
        ' The inner joins drop the line unless the made-from item exists in ITEMS and in
        ' MODULE_ITEMS for the same company, and the WHERE clause further requires the
        ' MODULE_ITEMS row with module 'ST'; otherwise no row is found.
        strSQL += " INNER JOIN DSDBA.ITEMS I" & vbNewLine
        strSQL += " ON I.COMPANY = BD.COMPANY" & vbNewLine
        strSQL += " AND I.ITEM_ID = BD.MADE_FROM_ITEM_ID" & vbNewLine
        strSQL += " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbNewLine
        strSQL += " ON MI.COMPANY = BD.COMPANY" & vbNewLine
        strSQL += " AND MI.ITEM_ID = BD.MADE_FROM_ITEM_ID" & vbNewLine
        strSQL = strSQL & " WHERE BD.ITEM_ID = @ItemId" & vbNewLine
        strSQL = strSQL & " AND BD.COMPANY = @Company" & vbNewLine
        strSQL = strSQL & " AND BD.BOM_SEQ = " & mintBomSeq & vbNewLine
        strSQL = strSQL & " AND BD.MADE_FROM_ITEM_ID = @MadeFromItemId" & vbNewLine
        strSQL += " AND MI.MODULE = 'ST'"

        Dim cmLookup As New SqlCommand(strSQL, cnRetrieve)
        cmLookup.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
        cmLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
        cmLookup.Parameters.AddWithValue("@MadeFromItemId", If(mstrMadeFromItemId, ""))
        Dim daLookup As New SqlDataAdapter
        Dim dsLookup As New DataSet("dsLookup")
        Dim drwItems As DataRow

        daLookup.SelectCommand = cmLookup
        daLookup.Fill(dsLookup, "Lookup")

        'Populate Fields from database
        If dsLookup.Tables(0).Rows.Count = 1 Then
          drwItems = dsLookup.Tables(0).Rows(0)
          ' Option Strict Off lets each column convert implicitly; a NULL in a string column, such
          ' as the unit symbol, makes the conversion throw, so the catch records the message and
          ' returns False, keeping the fields already assigned.
          mstrItemId = drwItems("item_id")
          mstrCompany = drwItems("company")
          mintBomSeq = drwItems("bom_seq")
          mstrMadeFromItemId = drwItems("made_from_item_id")
          mdblQuantity = drwItems("quantity")
          mstrMadeFromItemDesc = drwItems("MadeFromItemDesc")
          mstrMadeFromItemUoMCode = drwItems("MadeFromItemUoMCode")
          mstrMadeFromItemUoMSymbol = drwItems("MadeFromItemUoMSymbol")
          mdblMadeFromItemStockPrice = drwItems("MadeFromItemStockPrice")
          mdblMadeFromItemAveragePrice = drwItems("MadeFromItemAveragePrice")
          blnAns = True
        End If

        daLookup = Nothing
        dsLookup = Nothing
        cnRetrieve.Close()

      Catch Excep As Exception
        mstrErrorMessage = Excep.Message
      End Try

      Return blnAns

    End Function

    ''' <summary>
    ''' Fills only the made-from item details from Company and MadeFromItemId, without needing a
    ''' BOM_DETAILS row; ItemId, BomSeq and Quantity are neither read nor changed.
    ''' </summary>
    Public Function GetDataForOverride() As Boolean

      Dim blnAns As Boolean = False

      Try

        'Declare record
        Dim cnRetrieve As New SqlConnection
        cnRetrieve.ConnectionString = mstrConnection
        cnRetrieve.Open()   'open database connection
        Dim strSQL As String

        'Select the existing record
        strSQL = "SELECT MI.DESCRIPTION AS MadeFromItemDesc," & vbNewLine
        strSQL += " I.SKU_UNITS AS MadeFromItemUoMCode," & vbNewLine
        strSQL += " (SELECT SYMBOL FROM DSDBA.UNITS_OF_MEASURE WHERE UoM_CODE = I.SKU_UNITS) AS MadeFromItemUoMSymbol," & vbNewLine
        strSQL += " ISNULL(MI.PRICE,0) AS MadeFromItemStockPrice," & vbNewLine
        strSQL += " ISNULL(I.AVERAGE_PRICE,0) AS MadeFromItemAveragePrice" & vbNewLine
        strSQL += " FROM DSDBA.ITEMS I" & vbNewLine
        strSQL += " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbNewLine
        strSQL += " ON MI.COMPANY = I.COMPANY" & vbNewLine
        strSQL += " AND MI.ITEM_ID = I.ITEM_ID"
        ' The joins and the 'ST' module filter match Retrieve's, so both methods give the same
        ' description, unit and prices for the same item.
        strSQL = strSQL & " WHERE I.COMPANY = @Company" & vbNewLine
        strSQL = strSQL & " AND I.ITEM_ID = @MadeFromItemId" & vbNewLine
        strSQL += " AND MI.MODULE = 'ST'"

        Dim cmLookup As New SqlCommand(strSQL, cnRetrieve)
        cmLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
        cmLookup.Parameters.AddWithValue("@MadeFromItemId", If(mstrMadeFromItemId, ""))
        Dim daLookup As New SqlDataAdapter
        Dim dsLookup As New DataSet("dsLookup")
        Dim drwItems As DataRow

        daLookup.SelectCommand = cmLookup
        daLookup.Fill(dsLookup, "Lookup")

        'Populate Fields from database
        If dsLookup.Tables(0).Rows.Count = 1 Then
          drwItems = dsLookup.Tables(0).Rows(0)
          mstrMadeFromItemDesc = drwItems("MadeFromItemDesc")
          mstrMadeFromItemUoMCode = drwItems("MadeFromItemUoMCode")
          mstrMadeFromItemUoMSymbol = drwItems("MadeFromItemUoMSymbol")
          mdblMadeFromItemStockPrice = drwItems("MadeFromItemStockPrice")
          mdblMadeFromItemAveragePrice = drwItems("MadeFromItemAveragePrice")
          blnAns = True
        End If

        daLookup = Nothing
        dsLookup = Nothing
        cnRetrieve.Close()

      Catch Excep As Exception
        mstrErrorMessage = Excep.Message
      End Try

      Return blnAns

    End Function

    ''' <summary>
    ''' Removes the line matching all four key properties; it returns True once the statement runs,
    ''' even if no row matched.
    ''' </summary>
    Public Function Delete() As Boolean

      Dim blnAns As Boolean = False

      Dim strSQL As String
      Dim cnDelete As New SqlConnection

      Try
        cnDelete.ConnectionString = mstrConnection
        cnDelete.Open()

        'Delete the specified BOM detail
        strSQL = "DELETE" & vbNewLine
        strSQL += " FROM DSDBA.BOM_DETAILS" & vbNewLine
        strSQL += " WHERE ITEM_ID = @ItemId" & vbNewLine
        strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
        strSQL = strSQL & " AND BOM_SEQ = " & mintBomSeq & vbNewLine
        strSQL = strSQL & " AND MADE_FROM_ITEM_ID = @MadeFromItemId"

        Dim cmDelete As New SqlCommand(strSQL, cnDelete)
        cmDelete.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
        cmDelete.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
        cmDelete.Parameters.AddWithValue("@MadeFromItemId", If(mstrMadeFromItemId, ""))
        cmDelete.ExecuteNonQuery()
        cnDelete.Close()
        blnAns = True

      Catch Excep As Exception

      End Try

      ' On any exception the result stays False and ErrorMessage is left as it was, unlike the
      ' other methods.
      Return blnAns

    End Function

#Region "Property Declarations"
    ' a property connection - much like earlier properties
    Public Property ConnectString() As String
      Get
        ' Must be set before any database method, since each opens a new connection from it.
        ConnectString = mstrConnection
      End Get
      Set(ByVal Value As String)
        mstrConnection = Value
      End Set
    End Property

    ' a property ErrorMessage - much like earlier properties
    Public Property ErrorMessage() As String
      Get
        ' Holds the text of the last failure from Save, Retrieve or GetDataForOverride; a
        ' successful call does not clear it, so it may describe an earlier call.
        ErrorMessage = mstrErrorMessage
      End Get
      Set(ByVal Value As String)
        mstrErrorMessage = Value
      End Set
    End Property

    Public Property Row() As String
      Get
        Row = mstrRow
      End Get
      Set(ByVal Value As String)
        mstrRow = Value
      End Set
    End Property

    Public Property Key() As String
      Get
        Key = mstrKey
      End Get
      Set(ByVal Value As String)
        mstrKey = Value
      End Set
    End Property

#End Region

#Region "Property Declarations - Table Fields"
    Public Property ItemId() As String
      Get
        ItemId = mstrItemId
      End Get
      Set(ByVal Value As String)
        mstrItemId = Value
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

    Public Property BomSeq() As Integer
      Get
        BomSeq = mintBomSeq
      End Get
      Set(ByVal Value As Integer)
        mintBomSeq = Value
      End Set
    End Property

    Public Property MadeFromItemId() As String
      Get
        MadeFromItemId = mstrMadeFromItemId
      End Get
      Set(ByVal Value As String)
        mstrMadeFromItemId = Value
      End Set
    End Property

    Public Property Quantity() As Double
      Get
        Quantity = mdblQuantity
      End Get
      Set(ByVal Value As Double)
        mdblQuantity = Value
      End Set
    End Property

    ''' <summary>
    ''' Set only by Retrieve or GetDataForOverride, as are the four read-only properties after it.
    ''' </summary>
    Public ReadOnly Property MadeFromItemDesc() As String
      Get
        MadeFromItemDesc = mstrMadeFromItemDesc
      End Get

    End Property

    Public ReadOnly Property MadeFromItemUoMCode() As String
      Get
        MadeFromItemUoMCode = mstrMadeFromItemUoMCode
      End Get

    End Property

    Public ReadOnly Property MadeFromItemUoMSymbol() As String
      Get
        MadeFromItemUoMSymbol = mstrMadeFromItemUoMSymbol
      End Get

    End Property

    Public ReadOnly Property MadeFromItemStockPrice() As Double
      Get
        MadeFromItemStockPrice = mdblMadeFromItemStockPrice
      End Get

    End Property

    Public ReadOnly Property MadeFromItemAveragePrice() As Double
      Get
        MadeFromItemAveragePrice = mdblMadeFromItemAveragePrice
      End Get

    End Property

#End Region

End Class
