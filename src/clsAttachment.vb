Imports System.Data.SqlClient

''' --------------------------------------------------------------------------
''' <summary>
'''   Data Access Class for the table 'PCSDBA.M_ATTACHMENTS'.
''' </summary>
''' --------------------------------------------------------------------------
Public Class clsAttachment

#Region " Class Member Declarations "
	''' <summary>
	''' One object holds one M_ATTACHMENTS row in these fields. Retrieve fills them, Save writes
	''' them back, and ErrorMessage keeps only the most recent failure.
	''' </summary>
	Private mstrConnection, mstrErrorMessage, mstrDescription As String
  Private mstrFilePath, mstrStatus As String
	Private mintAttachmentId, mintAttachmentGroupId As Integer
	Private mblnTesting As Boolean
#End Region

  ''' <summary>
  ''' Inserts when no row has the current AttachmentId, otherwise updates that row. Description,
  ''' FilePath and Status must be non-empty. Nothing compares equal to "" in Visual Basic, so an
  ''' unset property is rejected as well.
  ''' </summary>
  Public Function Save() As Integer

    ' --------------------------------------------------------------
    ' Purpose: To save a row in PCSDBA.M_ATTACHMENT
    ' Returns: (Integer) AttachmentId of the saved row. If a row was
    '          inserted, the newly generated AttachmentId.
    '          Zero if an error occured.
    ' --------------------------------------------------------------
    Dim intReturn As Integer = 0
    Dim intRecordsAffected As Integer = 0

    Dim strSQL As String
    Dim objConnection As New SqlConnection
    objConnection.ConnectionString = mstrConnection
    ' The connection opens outside the Try, so a failure to open reaches the caller as an
    ' exception instead of a zero return.
    objConnection.Open()

    Try

      '# SQL String
      strSQL = "SELECT *" & vbNewLine
      strSQL &= " FROM PCSDBA.M_ATTACHMENTS" & vbNewLine
      ' An empty result here is what sends Save down the insert path below.
      strSQL &= " WHERE ATTACHMENT_ID = " & mintAttachmentId & vbNewLine

      '# Create a SqlDataAdapter and associated DataSet
      Dim objSQLCommand As New SqlCommand(strSQL, objConnection)
      Dim objDataAdapter As New SqlDataAdapter
      Dim objDataSet As New DataSet("dsInsert")

      objDataAdapter.SelectCommand = objSQLCommand
      ' The connection is already open, so Fill leaves it open for the Update and the identity
      ' query that follow.
      objDataAdapter.Fill(objDataSet, "Insert")

      Dim objDataRow As DataRow
      Dim blnInserted As Boolean = False

      '# Create an SqlCommandBuilder variable. Do not create
      '# any DataAdapter commands at run time. Create them
      '# automatically when the DataAdapter.Update method
      '# is invoked
      Dim objCB As SqlCommandBuilder = New SqlCommandBuilder(objDataAdapter)

      ' Leaving this block disposes the connection, including when one of the early Return
      ' statements below is taken.
      Using objConnection

        If objDataSet.Tables(0).Rows.Count = 0 Then
          '# Create a new record if needed
          objDataRow = objDataSet.Tables(0).NewRow()
          objDataSet.Tables(0).Rows.Add(objDataRow)
          blnInserted = True
        Else
          '# Or use the existing one.
          objDataRow = objDataSet.Tables(0).Rows(0)
        End If

        '# Set the data values into the newly created record
        objDataRow("ATTACHMENT_GROUP_ID") = mintAttachmentGroupId
        ' These checks run before Update, so a rejected field leaves the table untouched. The new
        ' row exists only in the discarded DataSet.
        If mstrDescription <> "" Then objDataRow("DESCRIPTION") = mstrDescription Else mstrErrorMessage = "The property for string field Description cannot be null." : Return 0
        If mstrFilePath <> "" Then objDataRow("FILE_PATH") = mstrFilePath Else mstrErrorMessage = "The property for string field FilePath cannot be null." : Return 0
        If mstrStatus <> "" Then objDataRow("STATUS") = mstrStatus Else mstrErrorMessage = "The property for string field Status cannot be null." : Return 0

        '# Insert that record and return the AttachmentId to the calling procedure.
        intRecordsAffected = objDataAdapter.Update(objDataSet, "Insert")

        If intRecordsAffected = 1 Then
          If blnInserted Then
            '# Retrieve the last generated ID if the record was added
            '#  on this connection (Note: Must be the same connection)
            Dim objCommandGetId As New SqlCommand
            objCommandGetId.Connection = objConnection
            objCommandGetId.CommandText = "SELECT @@IDENTITY"
            Dim objLastId As Object
            objLastId = objCommandGetId.ExecuteScalar()
            ' Keeping the new id means a second Save on this object updates the row just inserted
            ' instead of adding another.
            mintAttachmentId = Convert.ToInt32(objLastId)
          End If
        End If

      End Using 'objConnection (Ensures Dispose is called to close the connection)
      ' For an update this is the unchanged id. For an insert it stays zero when the update did
      ' not affect exactly one row.
      intReturn = mintAttachmentId

      objDataAdapter = Nothing
      objDataSet = Nothing
    Catch objException As Exception

      '# Return an Error Condition
			mstrErrorMessage = objException.Message
      If mblnTesting Then Console.WriteLine(mstrErrorMessage)

    End Try

    objConnection.Close()
    Return intReturn

  End Function

  ''' <summary>
  ''' Loads the row with the current AttachmentId into the properties. When no row matches, it
  ''' returns False and leaves the properties unchanged.
  ''' </summary>
  Public Function Retrieve() As Boolean

    ' --------------------------------------------------------------
    ' Purpose: To retrieve a row from PCSDBA.M_ATTACHMENT
    ' Returns: (Boolean) True or False
    ' --------------------------------------------------------------
    Dim blnKeysExist As Boolean = False

    Dim strSQL As String
    Dim objConnection As New SqlConnection
    objConnection.ConnectionString = mstrConnection
    objConnection.Open()

    Try

      '# SQL String
      strSQL = "SELECT *" & vbNewLine
      strSQL &= " FROM PCSDBA.M_ATTACHMENTS" & vbNewLine
      strSQL &= " WHERE ATTACHMENT_ID = " & mintAttachmentId & vbNewLine

      '# Create a SqlDataAdapter and associated DataSet
      Dim objSQLCommand As New SqlCommand(strSQL, objConnection)
      Dim objDataAdapter As New SqlDataAdapter
      Dim objDataSet As New DataSet("dsLookup")

      objDataAdapter.SelectCommand = objSQLCommand
      objDataAdapter.Fill(objDataSet, "Lookup")

      '# If we found a record, set all values into the properties
      If objDataSet.Tables(0).Rows.Count = 1 Then
        With objDataSet.Tables(0).Rows(0)
          ' A DBNull in any column fails the implicit conversion. The Catch below then returns
          ' False, and the fields assigned so far stay overwritten.
          mintAttachmentId = .Item("ATTACHMENT_ID")
					mintAttachmentGroupId = .Item("ATTACHMENT_GROUP_ID")
          mstrDescription = .Item("DESCRIPTION")
          mstrFilePath = .Item("FILE_PATH")
          mstrStatus = .Item("STATUS")
          blnKeysExist = True
        End With
      End If

      '# Cleanup
      objDataAdapter = Nothing
      objDataSet = Nothing
    Catch objException As Exception

      '# Return an Error Condition
			mstrErrorMessage = objException.Message
      If mblnTesting Then Console.WriteLine(mstrErrorMessage)

    End Try

    objConnection.Close()

    '# Return the result to the calling procedure.
    Return blnKeysExist

  End Function

  ''' <summary>
  ''' Removes the row with the current AttachmentId. Returns 0 when no row matches or the command
  ''' fails; the properties are left as they were.
  ''' </summary>
  Public Function Delete() As Integer

    ' ----------------------------------------------------------------------
    ' Purpose: To delete a row from the table PCSDBA.M_ATTACHMENTS 
    '          using the primary keys to identify the row.
    ' Returns: (Integer) Number of rows affected
    ' ----------------------------------------------------------------------

    '# Create Instance Variables
    Dim intRecordsAffected As Integer = 0
    Dim strSQL As String

    '# Attempt the Delete
    Dim objConnection As New SqlConnection
    objConnection.ConnectionString = mstrConnection
    objConnection.Open()
    Try

      '# Create a TSQL command
      strSQL = "DELETE" & vbNewLine
      strSQL &= " FROM PCSDBA.M_ATTACHMENTS" & vbNewLine
      strSQL &= " WHERE ATTACHMENT_ID = " & mintAttachmentId & vbNewLine

      '# Run the Delete 
      Dim objSQLCommand As New SqlCommand(strSQL, objConnection)
      intRecordsAffected = objSQLCommand.ExecuteNonQuery()

    Catch objException As Exception

      '# Return an Error Condition
			mstrErrorMessage = objException.Message
      If mblnTesting Then Console.WriteLine(mstrErrorMessage)

    End Try

    objConnection.Close()

    '# Return the result to the calling procedure.
    Return intRecordsAffected

  End Function

	Public Property ConnectString() As String
		Get
			Return mstrConnection
		End Get
		Set(ByVal Value As String)
			mstrConnection = Value
		End Set
	End Property
	
	Public Property Testing() As Boolean
		Get
			Return mblnTesting
		End Get
		Set(ByVal Value As Boolean)
			mblnTesting = Value
		End Set
	End Property

	Public Property ErrorMessage() As String
		Get
			Return mstrErrorMessage
		End Get
		Set(value As String)
			mstrErrorMessage = value
		End Set
	End Property

	Public Property AttachmentId() As Integer
		Get
			Return mintAttachmentId
		End Get
		Set(ByVal Value As Integer)
			mintAttachmentId = Value
		End Set
	End Property

	Public Property AttachmentGroupId() As Integer
		Get
			Return mintAttachmentGroupId
		End Get
		Set(ByVal Value As Integer)
			mintAttachmentGroupId = Value
		End Set
	End Property

  Public Property Description() As String
    Get
      Return mstrDescription
    End Get
    Set(ByVal Value As String)
      mstrDescription = Value
    End Set
  End Property
  Public Property FilePath() As String
    Get
      Return mstrFilePath
    End Get
    Set(ByVal Value As String)
      mstrFilePath = Value
    End Set
  End Property
  Public Property Status() As String
    Get
      Return mstrStatus
    End Get
    Set(ByVal Value As String)
      mstrStatus = Value
    End Set
  End Property

  ''' <summary>
  ''' Looks up a row by group and description, the pair the folder refresh uses to match files to
  ''' rows. A match loads AttachmentId, so a following Save updates instead of inserting.
  ''' </summary>
  Public Function RetrieveFromGroupAndDescription() As Boolean

    ' --------------------------------------------------------------
    ' Purpose: To retrieve a row from PCSDBA.M_ATTACHMENTS by key
    ' Returns: (Boolean) True or False
    ' --------------------------------------------------------------
    Dim blnKeysExist As Boolean = False

    Dim strSQL As String
    Dim objConnection As New SqlConnection
    objConnection.ConnectionString = mstrConnection
    objConnection.Open()

    Try

      '# SQL String
      strSQL = "SELECT *" & vbNewLine
      strSQL &= " FROM PCSDBA.M_ATTACHMENTS" & vbNewLine
      strSQL &= " WHERE ATTACHMENT_GROUP_ID = " & mintAttachmentGroupId & vbNewLine
      strSQL &= " AND DESCRIPTION = @DESCRIPTION" & vbNewLine

      '# Create a SqlDataAdapter and associated DataSet
      Dim objSQLCommand As New SqlCommand(strSQL, objConnection)
      ' Nothing is sent as an empty string, so the parameter always carries a value.
      objSQLCommand.Parameters.AddWithValue("@DESCRIPTION", If(mstrDescription, ""))
      Dim objDataAdapter As New SqlDataAdapter
      Dim objDataSet As New DataSet("dsLookup")

      objDataAdapter.SelectCommand = objSQLCommand
      objDataAdapter.Fill(objDataSet, "Lookup")

      '# If we found a record, set all values into the properties
      If objDataSet.Tables(0).Rows.Count = 1 Then
        With objDataSet.Tables(0).Rows(0)
          mintAttachmentId = .Item("ATTACHMENT_ID")
          mintAttachmentGroupId = .Item("ATTACHMENT_GROUP_ID")
          mstrDescription = .Item("DESCRIPTION")
          mstrFilePath = .Item("FILE_PATH")
          mstrStatus = .Item("STATUS")
          blnKeysExist = True
        End With
      End If

      '# Cleanup
      objDataAdapter = Nothing
      objDataSet = Nothing
    Catch objException As Exception

      '# Return an Error Condition
      mstrErrorMessage = objException.Message
      If mblnTesting Then Console.WriteLine(mstrErrorMessage)

    End Try

    objConnection.Close()

    '# Return the result to the calling procedure.
    Return blnKeysExist

  End Function


End Class
