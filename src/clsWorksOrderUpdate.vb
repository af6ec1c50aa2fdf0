' Holds one row of DSDBA.wrks_ord_updates, keyed by document number and update number, plus an
' in-memory collection of item objects. The caller sets ConnectString and the two key properties,
' then calls Retrieve to load the other fields or Save to insert or update the row. Both methods
' open their own connection and select the row with the same WHERE clause. On failure they return
' False with the reason in ErrorMessage instead of throwing. Save and Retrieve never touch the
' items collection; the item methods work on it in memory only.
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient

Public Class clsWorksOrderUpdate

  Private mstrConnection As String
  Private mstrErrorMessage As String
  ''' <summary>
  ''' Created with the instance, so AddItem and ItemCount work without any setup call.
  ''' </summary>
  Private mclsItems As New clsWorksOrderUpdateItems

  Private mstrDocumentNo As String
  Private mintUpdateNo As Integer
  Private mdtDocumentDate As Date
  Private mstrCreator As String
  Private mdtStartDate As Date
  Private mstrStatus As String
  Private mdtEndDate As Date
  Private mstrComments As String


  ''' <summary>
  ''' The SqlCommandBuilder lets the adapter generate an INSERT for a row added to the empty result,
  ''' or an UPDATE for the row that was fetched. Each Exit Function leaves Save False with
  ''' ErrorMessage set, and nothing is written because Update is never reached.
  ''' </summary>
  Public Function Save() As Boolean

    ' NOTE the primary key fields must not be changed by this method, 
    ' as this will break the logic used by the data adaptor.
    ' To change a primary key value, create a new record, copying the 
    ' desired non-key fields

    Save = False
    Dim dbADO As SqlClient.SqlConnection
    Dim dsADO As DataSet
    Dim daADO As SqlDataAdapter
    Dim cbADO As SqlCommandBuilder
    Dim dtrADO As DataRow
    Dim strSQL As String
    Dim lngRows As Integer

    Try

      dbADO = New SqlClient.SqlConnection
      dbADO.ConnectionString = mstrConnection
      dbADO.Open()

      strSQL = "SELECT *" & vbNewLine
      strSQL = strSQL & " FROM DSDBA.wrks_ord_updates" & vbNewLine
      strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
      ' The update number is concatenated as an integer, while the document number goes in as a
      ' parameter; for example, UpdateNo 3 gives "AND UPDATE_NO = 3".
      strSQL = strSQL & " AND UPDATE_NO = " & mintUpdateNo
      ' The where clause ensures only one record is returned
      ' If Where condition is based on non-unique values, there is danger of 
      '   an insert having no effect
      ' If no record is created with Insert, lngRows = 0
      Dim dmdADO As New SqlClient.SqlCommand(strSQL, dbADO)
      ' A Nothing document number is queried as an empty string.
      dmdADO.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))

      ' Make a data set
      daADO = New SqlClient.SqlDataAdapter
      dsADO = New DataSet("dsInsert")
      daADO.SelectCommand = dmdADO
      ' After Fill the table holds zero rows (insert path) or the matching row (update path).
      daADO.Fill(dsADO, "Insert")

      ' Make the data adaptor insert the data
      cbADO = New SqlClient.SqlCommandBuilder(daADO)

      ' The Using block disposes the connection at End Using and on every Exit Function inside it.
      Using dbcADO As SqlClient.SqlConnection = dbADO
        ' Check to see whether record exists.
        If dsADO.Tables(0).Rows.Count = 0 Then
          ' Record doesn't exist. Add a new row, and populate it with table keys
          dtrADO = dsADO.Tables(0).NewRow
          ' The row is added before the keys are checked; on an early exit it is simply discarded
          ' with the dataset.
          dsADO.Tables(0).Rows.Add(dtrADO)

          ' Insert/Check the primary keys

          If mstrDocumentNo <> "" Then
            ' VB treats Nothing as equal to an empty string, so both Nothing and "" fall to the
            ' error branch.
            dtrADO("document_no") = mstrDocumentNo
          Else
            mstrErrorMessage = "The property for string field DocumentNo cannot be null."
            Exit Function
          End If

          If mintUpdateNo > 0 Then
            ' Zero and negative update numbers are rejected, so an unset UpdateNo cannot be
            ' inserted.
            dtrADO("update_no") = mintUpdateNo
          Else
            mstrErrorMessage = "The property for integer field UpdateNo cannot be zero."
            Exit Function
          End If

          ' Insert/Check the non-key, non-null fields

          If mdtDocumentDate <> Nothing Then
            ' Comparing with Nothing tests for the Date default, so an unset DocumentDate counts
            ' as missing.
            dtrADO("document_date") = mdtDocumentDate
          Else
            mstrErrorMessage = "The property for date field DocumentDate cannot be null."
            Exit Function
          End If

          If mstrCreator <> "" Then
            dtrADO("creator") = mstrCreator
          Else
            mstrErrorMessage = "The property for string field Creator cannot be null."
            Exit Function
          End If

        Else
          ' Record does exist, prepare to update it by picking it up off the dataset
          dtrADO = dsADO.Tables(0).Rows(0)

        End If

        ' Update/Check the non-key, non-null fields

        If mdtStartDate <> Nothing Then
          ' This applies to new and existing rows alike; on an existing row the keys,
          ' document_date and creator keep their fetched values.
          dtrADO("start_date") = mdtStartDate
        Else
          mstrErrorMessage = "The property for date field StartDate cannot be null."
          Exit Function
        End If

        If mstrStatus <> "" Then
          dtrADO("status") = mstrStatus
        Else
          mstrErrorMessage = "The property for string field Status cannot be null."
          Exit Function
        End If

        ' Update the non-key, nullable fields

        If mdtEndDate <> Nothing Then
          dtrADO("end_date") = mdtEndDate
        Else
          ' An unset EndDate writes NULL, so setting the property back to its default clears the
          ' column on save.
          dtrADO("end_date") = DBNull.Value
        End If

        If mstrComments <> "" Then
          dtrADO("comments") = mstrComments
        Else
          dtrADO("comments") = DBNull.Value
        End If

        ' Save the dataset
        lngRows = daADO.Update(dsADO, "Insert")

        ' Check to see whether record was inserted OK
        If lngRows = 1 Then
          ' Save succeeds only when exactly one row was affected.
          Save = True
        End If

      End Using

      daADO = Nothing
      dsADO = Nothing
      dbADO.Close()

    Catch excError As Exception
      ' Any exception, including SQL errors and missing columns, is kept as text and Save stays
      ' False.
      mstrErrorMessage = excError.Message
    Finally
      If dbADO IsNot Nothing Then dbADO.Dispose()
    End Try

  End Function


  ''' <summary>
  ''' Fields are loaded only when exactly one row matches. Zero rows returns False and leaves
  ''' ErrorMessage unchanged.
  ''' </summary>
  Public Function Retrieve() As Boolean

    Dim dbADO As SqlClient.SqlConnection
    Dim dsADO As DataSet
    Dim daADO As SqlDataAdapter
    Dim dtrADO As DataRow
    Dim strSQL As String

    Retrieve = False

    Try

      dbADO = New SqlClient.SqlConnection
      dbADO.ConnectionString = mstrConnection
      dbADO.Open()

      strSQL = "SELECT *" & vbNewLine
      strSQL = strSQL & " FROM DSDBA.wrks_ord_updates" & vbNewLine
      strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
      strSQL = strSQL & " AND UPDATE_NO = " & mintUpdateNo

      Dim dmdADO As New SqlClient.SqlCommand(strSQL, dbADO)
      dmdADO.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))

      daADO = New SqlClient.SqlDataAdapter
      dsADO = New DataSet("dsLookup")
      daADO.SelectCommand = dmdADO
      daADO.Fill(dsADO, "Lookup")

      If dsADO.Tables(0).Rows.Count = 1 Then

        dtrADO = dsADO.Tables(0).Rows(0)

        ' With Option Strict Off these assignments convert late; a NULL in any of these columns
        ' throws and ends up in ErrorMessage.
        mstrDocumentNo = dtrADO("document_no")
        mintUpdateNo = dtrADO("update_no")
        mdtDocumentDate = dtrADO("document_date")
        mstrCreator = dtrADO("creator")
        mdtStartDate = dtrADO("start_date")
        mstrStatus = dtrADO("status")

        If Not dtrADO.IsNull("end_date") Then
          ' When the column is NULL, the field keeps whatever value it held before the call.
          mdtEndDate = dtrADO("end_date")
        End If

        If Not dtrADO.IsNull("comments") Then
          mstrComments = dtrADO("comments")
        End If

        Retrieve = True

      End If

      daADO = Nothing
      dsADO = Nothing
      dbADO.Close()

    Catch excError As Exception
      mstrErrorMessage = excError.Message
    Finally
      If dbADO IsNot Nothing Then dbADO.Dispose()
    End Try

  End Function


  ''' <summary>
  ''' Starts at -1 and adds one per item whose ItemId matches, so no match gives -1, one match gives
  ''' 0 and three matches give 2. The collection is walked from index 1.
  ''' </summary>
  Public Function GetItemSequence(ByVal strItem As String) As Short

    Dim intRow As Short
    Dim sintItemCount As Short

    GetItemSequence = -1
    sintItemCount = mclsItems.Count()

    For intRow = 1 To sintItemCount
      If mclsItems(intRow).ItemId = strItem Then
        GetItemSequence = GetItemSequence + 1
      End If
    Next

  End Function


  Public Sub AddItem(ByRef introw As Short)
    ' Adds a new item and sets its Row to the text of introw, for example 5 becomes "5"; introw
    ' itself is not changed.
    mclsItems.Add(New clsWorksOrderUpdateItem).Row = Convert.ToString(introw)
  End Sub


  Public Function ItemCount() As Short
    ItemCount = 0
    Try
      ' If Count throws, the exception is swallowed and 0 is returned.
      ItemCount = mclsItems.Count()
    Catch excError As Exception
      ' do nothing
    End Try
  End Function


  Public Property ConnectString() As String
    Get
      ConnectString = mstrConnection
    End Get
    Set(ByVal Value As String)
      mstrConnection = Value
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


  Public ReadOnly Property UpdateItems() As Collection
    Get
      ' Returns the items object's own Collection, so changes made through it affect the same
      ' items the other members see.
      UpdateItems = mclsItems.mcolWorksOrderUpdateItems
    End Get
  End Property

  Default Public ReadOnly Property UpdateItem(ByVal Index As Object) As clsWorksOrderUpdateItem
    Get
      UpdateItem = mclsItems(Index)
    End Get
  End Property

  ''' <summary>
  ''' Together with UpdateNo, this selects the row that Save and Retrieve work on. Changing it
  ''' before Save targets a different row rather than renaming the existing one.
  ''' </summary>
  Public Property DocumentNo() As String
    Get
      DocumentNo = mstrDocumentNo
    End Get
    Set(ByVal Value As String)
      mstrDocumentNo = Value
    End Set
  End Property

  Public Property UpdateNo() As Integer
    Get
      UpdateNo = mintUpdateNo
    End Get
    Set(ByVal Value As Integer)
      mintUpdateNo = Value
    End Set
  End Property

  Public Property DocumentDate() As Date
    Get
      DocumentDate = mdtDocumentDate
    End Get
    Set(ByVal Value As Date)
      mdtDocumentDate = Value
    End Set
  End Property

  Public Property Creator() As String
    Get
      Creator = mstrCreator
    End Get
    Set(ByVal Value As String)
      mstrCreator = Value
    End Set
  End Property

  Public Property StartDate() As Date
    Get
      StartDate = mdtStartDate
    End Get
    Set(ByVal Value As Date)
      mdtStartDate = Value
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

  ''' <summary>
  ''' If left at the Date default, Save stores NULL instead of a date.
  ''' </summary>
  Public Property EndDate() As Date
    Get
      EndDate = mdtEndDate
    End Get
    Set(ByVal Value As Date)
      mdtEndDate = Value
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


End Class
