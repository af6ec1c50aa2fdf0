' Manages one bill-of-materials header row in DSDBA.BOM_HEADER, keyed by item, company and
' sequence number, together with an in-memory list of its detail lines. Save, Retrieve and Delete
' work on the header row alone, each opening a fresh connection from ConnectString.
' GetLatestBOMSeq finds the sequence with the latest effective date for the item and company.
' LoadDetailsFromDatabase reads the detail keys for the current header, rebuilds the clsBOMDetails
' list and has each clsBOMDetail fetch its own row, so ItemId, Company and BomSeq must be set
' before it runs. Failures come back as False or 0 with ErrorMessage rather than as exceptions,
' except in LoadDetailsFromDatabase.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.Sql
Imports System.Data.SqlTypes
Imports System.Data.SqlClient

Public Class clsBOMHeader
  Private mstrConnection As String
  Private mstrErrorMessage As String
  ''' <summary>
  ''' The detail list lives as long as the header; AddItem appends to it, and
  ''' LoadDetailsFromDatabase clears and refills it.
  ''' </summary>
  Private mclsDetails As New clsBOMDetails
  Private mstrItemId As String
  Private mstrCompany As String
  ''' <summary>
  ''' Written into the SQL text as its Integer digits, while item and company go as parameters.
  ''' </summary>
  Private mintBomSeq As Integer
  ''' <summary>
  ''' A Date left unset equals Nothing, which Save refuses.
  ''' </summary>
  Private mdtEffectiveFrom As Date
  Private mdblFixedCost As Double
  Private mstrComments As String
  Private mstrTextField1 As String
  Private mstrTextField2 As String
  Private mstrTextField3 As String
  Private mstrTextField4 As String
  Private mshtItemCount As Short

  ''' <summary>
  ''' Inserts the header if its key is not found, otherwise overwrites the existing row's non-key
  ''' columns; returns True only when exactly one row is written, with the reason for a refusal or
  ''' exception in ErrorMessage.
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
      strSQL += " FROM DSDBA.BOM_HEADER" & vbNewLine
      strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
      strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
      strSQL = strSQL & " AND BOM_SEQ = " & mintBomSeq

      'Set up data access objects
      Dim cmInsert As New SqlCommand(strSQL, cnSave)
      cmInsert.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
      cmInsert.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
      Dim daInsert As New SqlDataAdapter
      Dim dsInsert As New DataSet("dsInsert")
      daInsert.SelectCommand = cmInsert
      daInsert.Fill(dsInsert, "Insert")

      Dim dtrNew As DataRow
      ' The builder derives INSERT and UPDATE commands from the SELECT * and must exist before
      ' Update is called.
      Dim cmdInsert As New SqlCommandBuilder(daInsert)
      Using cnSave

        ' A new key is checked before anything is written: the row is added to the local table
        ' first, but an early Return skips Update, so a missing ItemId or Company (Nothing counts
        ' as empty) or a BomSeq of 0 or less writes nothing.
        If dsInsert.Tables(0).Rows.Count = 0 Then
          'append the new row
          dtrNew = dsInsert.Tables(0).NewRow
          dsInsert.Tables(0).Rows.Add(dtrNew)
          'Populate non-nullable fields - must be populated!
          If mstrItemId <> "" Then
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
            dtrNew("bom_seq") = mintBomSeq
          Else
            mstrErrorMessage = "The property for integer field BomSeq cannot be zero."
            Return blnAns
          End If
        Else
          'update the existing row - key fields stay as they are
          dtrNew = dsInsert.Tables(0).Rows(0)
        End If

        'Always populate the nullable fields
        If mdtEffectiveFrom <> Nothing Then
          ' Checked on both branches: Nothing is a Date's default value, so a header whose
          ' EffectiveFrom was never set is refused on update as well as on insert.
          dtrNew("effective_from") = mdtEffectiveFrom
        Else
          mstrErrorMessage = "The property for date field EffectiveFrom cannot be null."
          Return blnAns
        End If
        If mdblFixedCost <> 0 Then
          ' An unset FixedCost is the Double default 0, so it is stored as 0 rather than NULL.
          dtrNew("fixed_cost") = mdblFixedCost
        Else
          dtrNew("fixed_cost") = 0
        End If
        If mstrComments <> "" Then
          ' Empty or Nothing text stores NULL; on update this clears the column, so Comments set
          ' to "" wipes any saved comment, and the same holds for the four text fields.
          dtrNew("comments") = mstrComments
        Else
          dtrNew("comments") = DBNull.Value
        End If
        If mstrTextField1 <> "" Then
          dtrNew("text_field_1") = mstrTextField1
        Else
          dtrNew("text_field_1") = DBNull.Value
        End If
        If mstrTextField2 <> "" Then
          dtrNew("text_field_2") = mstrTextField2
        Else
          dtrNew("text_field_2") = DBNull.Value
        End If
        If mstrTextField3 <> "" Then
          dtrNew("text_field_3") = mstrTextField3
        Else
          dtrNew("text_field_3") = DBNull.Value
        End If
        If mstrTextField4 <> "" Then
          dtrNew("text_field_4") = mstrTextField4
        Else
          dtrNew("text_field_4") = DBNull.Value
        End If

        'do the update and test the result
        Dim intResult As Integer
        ' Count of rows written; only 1 gives True, and 0 returns False with no message.
        intResult = daInsert.Update(dsInsert, "Insert")
        If intResult = 1 Then
          blnAns = True
        End If
      End Using

      daInsert = Nothing
      dsInsert = Nothing
      cnSave.Close()

    Catch Excep As Exception
      ' Catches exceptions from open, fill and update, replacing any earlier message.
      mstrErrorMessage = Excep.Message
    End Try

    Return blnAns

  End Function

  ''' <summary>
  ''' Loads the header row for ItemId, Company and BomSeq; returns True only when exactly one row
  ''' matches, otherwise the fields stay as they were.
  ''' </summary>
  Public Function Retrieve() As Boolean

    Dim blnOK As Boolean = False

    Try


      'Declare record
      Dim cnRetrieve As New SqlConnection
      cnRetrieve.ConnectionString = mstrConnection
      cnRetrieve.Open()   'open database connection
      Dim strSQL As String

      'Select the existing record
      strSQL = "SELECT *" & vbNewLine
      strSQL += " FROM DSDBA.BOM_HEADER" & vbNewLine
      strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
      strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
      strSQL = strSQL & " AND BOM_SEQ = " & mintBomSeq

      Dim cmLookup As New SqlCommand(strSQL, cnRetrieve)
      cmLookup.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
      cmLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
      Dim daLookup As New SqlDataAdapter
      Dim dsLookup As New DataSet("dsLookup")
      Dim drwItems As DataRow

      daLookup.SelectCommand = cmLookup
      daLookup.Fill(dsLookup, "Lookup")

      'Populate Fields from database
      If dsLookup.Tables(0).Rows.Count = 1 Then
        drwItems = dsLookup.Tables(0).Rows(0)
        mstrItemId = drwItems("item_id")
        mstrCompany = drwItems("company")
        mintBomSeq = drwItems("bom_seq")
        ' EffectiveFrom is read without a NULL check, so a NULL there throws and lands in the
        ' catch with ErrorMessage set.
        mdtEffectiveFrom = drwItems("effective_from")
        ' Optional columns are copied only when not NULL; a NULL leaves whatever the property
        ' already held, so an object reused for another header can keep values from the previous
        ' one.
        If Not drwItems.IsNull("fixed_cost") Then
          mdblFixedCost = drwItems("fixed_cost")
        End If
        If Not drwItems.IsNull("comments") Then
          mstrComments = drwItems("comments")
        End If
        If Not drwItems.IsNull("text_field_1") Then
          mstrTextField1 = drwItems("text_field_1")
        End If
        If Not drwItems.IsNull("text_field_2") Then
          mstrTextField2 = drwItems("text_field_2")
        End If
        If Not drwItems.IsNull("text_field_3") Then
          mstrTextField3 = drwItems("text_field_3")
        End If
        If Not drwItems.IsNull("text_field_4") Then
          mstrTextField4 = drwItems("text_field_4")
        End If


        blnOK = True
      End If

      daLookup = Nothing
      dsLookup = Nothing
      cnRetrieve.Close()

    Catch Excep As Exception
      mstrErrorMessage = Excep.Message
    End Try

    Return blnOK

  End Function

  ''' <summary>
  ''' Returns the BOM_SEQ of the header with the latest EFFECTIVE_FROM for ItemId and Company, which
  ''' need not be the highest sequence: sequence 2 with a later effective date beats sequence 5 with
  ''' an earlier one. Returns 0 when no header exists or the query fails, setting ErrorMessage only
  ''' on failure; rows tied on EFFECTIVE_FROM come back in no set order.
  ''' </summary>
  Public Function GetLatestBOMSeq() As Integer

    Dim intLatestSeq As Integer = 0

    Try

      'Declare record
      Dim cnRetrieve As New SqlConnection
      cnRetrieve.ConnectionString = mstrConnection
      cnRetrieve.Open()   'open database connection
      Dim strSQL As String

      'Select the existing record
      strSQL = "SELECT BOM_SEQ" & vbNewLine
      strSQL += " FROM DSDBA.BOM_HEADER" & vbNewLine
      strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
      strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
      strSQL += " ORDER BY EFFECTIVE_FROM DESC"

      Dim cmLookup As New SqlCommand(strSQL, cnRetrieve)
      cmLookup.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
      cmLookup.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
      Dim daLookup As New SqlDataAdapter
      Dim dsLookup As New DataSet("dsLookup")
      Dim drwItems As DataRow

      daLookup.SelectCommand = cmLookup
      daLookup.Fill(dsLookup, "Lookup")

      'Populate Fields from database
      If dsLookup.Tables(0).Rows.Count > 0 Then
        ' The descending sort puts the newest row first, and the other rows are ignored.
        drwItems = dsLookup.Tables(0).Rows(0)
        intLatestSeq = drwItems("BOM_SEQ")
      End If

      daLookup = Nothing
      dsLookup = Nothing
      cnRetrieve.Close()

    Catch Excep As Exception
      mstrErrorMessage = Excep.Message
    End Try

    Return intLatestSeq

  End Function

  ''' <summary>
  ''' Deletes only the BOM_HEADER row for the three key properties; this statement does not touch
  ''' BOM_DETAILS. Returns True once the statement runs, even if no row matched, and leaves
  ''' ErrorMessage unchanged on failure.
  ''' </summary>
  Public Function Delete() As Boolean

    Dim blnAns As Boolean = False

    Dim strSQL As String
    Dim cnDelete As New SqlConnection

    Try
      cnDelete.ConnectionString = mstrConnection
      cnDelete.Open()

      'Delete the specified BOM header
      strSQL = "DELETE" & vbNewLine
      strSQL += " FROM DSDBA.BOM_HEADER" & vbNewLine
      strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
      strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
      strSQL = strSQL & " AND BOM_SEQ = " & mintBomSeq

      Dim cmDelete As New SqlCommand(strSQL, cnDelete)
      cmDelete.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
      cmDelete.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
      cmDelete.ExecuteNonQuery()
      cnDelete.Close()
      blnAns = True

    Catch Excep As Exception

    End Try

    Return blnAns

  End Function

  ''' <summary>
  ''' Appends a new, empty clsBOMDetail to the list and stores introw as text in its Row; the With
  ''' block works through the Object that clsBOMDetails.Add returns, which Option Strict Off lets
  ''' bind late.
  ''' </summary>
  Public Sub AddItem(ByRef introw As Short)
    Dim clsBOMDetail As New clsBOMDetail

    With mclsDetails.Add(clsBOMDetail)
      .Row = Convert.ToString(introw)
    End With

  End Sub

  ''' <summary>
  ''' Returns the number of detail objects in the list, or 0 if the count throws.
  ''' </summary>
  Public Function ItemCount() As Short

    ItemCount = 0

    Try
      ItemCount = mclsDetails.Count()
    Catch Excep As Exception

    End Try

  End Function

  Public Sub LoadDetailsFromDatabase()

    'Purpose: Loads in BOM details from the database.

    Dim strSQL As String
    Dim cnRetrieve As New SqlConnection

    cnRetrieve.ConnectionString = mstrConnection
    ' There is no Try here, so a failed open or query raises to the caller instead of setting
    ' ErrorMessage.
    cnRetrieve.Open()

    strSQL = "SELECT *" & vbNewLine
    strSQL += " FROM DSDBA.BOM_DETAILS" & vbNewLine
    strSQL = strSQL & " WHERE ITEM_ID = @ItemId" & vbNewLine
    strSQL = strSQL & " AND COMPANY = @Company" & vbNewLine
    strSQL = strSQL & " AND BOM_SEQ = " & mintBomSeq & vbNewLine
    ' The sort by made-from item sets the order, and so the list positions, of the loaded details.
    strSQL += " ORDER BY MADE_FROM_ITEM_ID"

    Dim cmRetrieve As New SqlCommand(strSQL, cnRetrieve)
    cmRetrieve.Parameters.AddWithValue("@ItemId", If(mstrItemId, ""))
    cmRetrieve.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
    Dim daRetrieve As New SqlDataAdapter
    Dim dsRetrieve As New DataSet("dsLookup")
    Dim drwItems As DataRow

    daRetrieve.SelectCommand = cmRetrieve
    daRetrieve.Fill(dsRetrieve, "Documents")

    'Load all detail records into memory
    Dim intCount As Integer
    Dim introw As Integer
    Dim clsBOMDetail As clsBOMDetail
    ' Reset empties the collection but not the key counter in clsBOMDetails, so after loading two
    ' lines twice the keys are "3" and "4" while their positions are 1 and 2.
    mclsDetails.Reset()

    For intCount = 0 To (dsRetrieve.Tables(0).Rows.Count - 1)
      drwItems = dsRetrieve.Tables(0).Rows(intCount)

      ' introw is 1-based to match Collection positions.
      introw = intCount + 1
      AddItem(introw)

      clsBOMDetail = New clsBOMDetail
      ' BOMDetail with a numeric index reads by position; after Reset and appending in order, that
      ' position is the detail AddItem just added.
      clsBOMDetail = Me.BOMDetail(introw)
      ' Each detail gets the header's connection and key values plus its own made-from item, then
      ' fetches its quantity and item details over its own connection; a detail whose Retrieve
      ' finds no row stays in the list with only these values set.
      clsBOMDetail.ConnectString = mstrConnection
      clsBOMDetail.Company = mstrCompany
      clsBOMDetail.BomSeq = Me.BomSeq
      clsBOMDetail.ItemId = Me.ItemId
      clsBOMDetail.MadeFromItemId = drwItems("MADE_FROM_ITEM_ID")
      clsBOMDetail.Retrieve()
    Next

    daRetrieve = Nothing
    dsRetrieve = Nothing
    ' The header connection stays open until every detail has loaded.
    cnRetrieve.Close()

  End Sub

#Region "Property Declarations"
  Public Property ConnectString() As String
    Get
      ' Needed by every database method, and passed down to each detail in
      ' LoadDetailsFromDatabase.
      ConnectString = mstrConnection
    End Get
    Set(ByVal Value As String)
      mstrConnection = Value
    End Set
  End Property
  Public Property ErrorMessage() As String
    Get
      ' Last failure text; a successful call does not clear it.
      ErrorMessage = mstrErrorMessage
    End Get
    Set(ByVal Value As String)
      mstrErrorMessage = Value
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
      ' Changing BomSeq does not reload the details; LoadDetailsFromDatabase must run again for
      ' the list to match.
      BomSeq = mintBomSeq
    End Get
    Set(ByVal Value As Integer)
      mintBomSeq = Value
    End Set
  End Property

  Public Property EffectiveFrom() As Date
    Get
      EffectiveFrom = mdtEffectiveFrom
    End Get
    Set(ByVal Value As Date)
      mdtEffectiveFrom = Value
    End Set
  End Property

  Public Property FixedCost() As Double
    Get
      FixedCost = mdblFixedCost
    End Get
    Set(ByVal Value As Double)
      mdblFixedCost = Value
    End Set
  End Property

  Public Property Comments() As String
    Get
      Comments = mstrComments
    End Get
    Set(ByVal Value As String)
      mstrComments = Value
    End Set
  End Property

  Public Property TextField1() As String
    Get
      TextField1 = mstrTextField1
    End Get
    Set(ByVal Value As String)
      mstrTextField1 = Value
    End Set
  End Property

  Public Property TextField2() As String
    Get
      TextField2 = mstrTextField2
    End Get
    Set(ByVal Value As String)
      mstrTextField2 = Value
    End Set
  End Property

  Public Property TextField3() As String
    Get
      TextField3 = mstrTextField3
    End Get
    Set(ByVal Value As String)
      mstrTextField3 = Value
    End Set
  End Property

  Public Property TextField4() As String
    Get
      TextField4 = mstrTextField4
    End Get
    Set(ByVal Value As String)
      mstrTextField4 = Value
    End Set
  End Property


#End Region

#Region "Property Declarations - Data collection Related"
  Public ReadOnly Property SubItemCount()
    Get
      ' Gives the same count as ItemCount, but as an untyped Object and without its exception
      ' guard.
      SubItemCount = mclsDetails.Count()
    End Get
  End Property

  ''' <summary>
  ''' Returns the very Collection that the detail list holds, so adding or removing through it
  ''' changes this header's details directly.
  ''' </summary>
  Public ReadOnly Property BOMDetails() As Collection
    Get
      ' the BOMDetails property is used primaraly for setting the extract to collection
      BOMDetails = mclsDetails.mcolBOMDetails
    End Get
  End Property

  ''' <summary>
  ''' A numeric Index reads by 1-based position and a string reads by collection key, as with any
  ''' Visual Basic Collection; an index that matches nothing makes the Collection throw.
  ''' </summary>
  Default Public ReadOnly Property BOMDetail(ByVal Index As Object) As clsBOMDetail
    ' this is the property used as index for the SubItems.
    ' and is used to retieve details on the Subitem.
    Get

      BOMDetail = CType(mclsDetails.Item(Index), clsBOMDetail)
    End Get
  End Property

#End Region


End Class
