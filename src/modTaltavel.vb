' Maps single rows of three DSDBA tables (nominals, text field lookups and matrix entries) to
' properties, and reads, writes or deletes them on SQL Server. Every database method builds a
' fresh SqlConnection from ConnectString, so that property must be set first. The key properties
' must also be set before any call, because they make up each WHERE clause. Save selects the row
' by key, edits it or adds a new one in a DataSet, checks the required values and lets a
' SqlCommandBuilder write the change back. Errors raised after the connection opens are caught
' rather than thrown: they set ErrorMessage, are echoed to the console when Testing is on, and
' show up as a False or 0 return value.
Imports System.Data.SqlClient

''' <summary>
''' Holds one row of DSDBA.NOMINALS, keyed by Company plus Nominal; Retrieve, Save and Delete all
''' locate the row with those two values and nothing else.
''' </summary>
Public Class clsTaltavelNominal
  ''' <summary>
  ''' Each method opens and closes its own connection with this string, so no connection stays open
  ''' between calls.
  ''' </summary>
  Private mstrConnection As String
  Private mintMaintainerID As Integer
  Private mblnTesting As Boolean
  ''' <summary>
  ''' Set by a failed validation or a caught exception and never cleared by these methods, so it is
  ''' meaningful only after a False or zero result.
  ''' </summary>
  Private mstrErrorMessage As String
  Private mstrNominal As String
  Private mstrTitle As String
  ''' <summary>
  ''' Ledger, Currency and L3ledger are optional: Save writes a blank value as a database null,
  ''' while the other string fields must be non-blank for Save to go ahead.
  ''' </summary>
  Private mstrLedger As String
  Private mstrNominalType As String
  Private mstrCompany As String
  Private mstrCurrency As String
  Private mstrL3ledger As String
  Private mstrInputallowed As String

  ''' <summary>
  ''' Inserts or updates the row for Company and Nominal, and returns True only when the adapter
  ''' reports exactly one affected row. The row is looked up first, so one call covers both cases:
  ''' no match adds a new DataRow, and a match is edited in place.
  ''' </summary>
  Public Function Save() As Boolean
    Dim blnOK As Boolean = False
    'Firstly check "Not Null" fields are present

    Dim strSQL As String
    Dim objConnection As New SqlConnection
    Dim objInsertCommand As SqlCommand
    Dim objInsertAdapter As SqlDataAdapter
    Dim sdsInsert As DataSet
    Dim drInsert As DataRow
    Dim cmdInsert As SqlCommandBuilder
    Dim intCount As Integer

  objConnection.ConnectionString = mstrConnection
  ' Open sits outside the Try, so a bad connection string or an unreachable server raises an
  ' exception to the caller instead of setting ErrorMessage.
  objConnection.Open()

  Try

    ' Try a select
    strSQL = "SELECT *" & vbNewLine
    strSQL = strSQL & " FROM DSDBA.NOMINALS" & vbNewLine
    strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
    strSQL = strSQL & " AND NOMINAL = @NOMINAL" & vbNewLine

    objInsertCommand = New SqlCommand(strSQL, objConnection)
    ' Substituting an empty string for Nothing keeps the parameter supplied with a value; the
    ' lookup then just compares against empty text.
    objInsertCommand.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
    objInsertCommand.Parameters.AddWithValue("@NOMINAL", If(mstrNominal, ""))
    objInsertAdapter = New SqlDataAdapter
    sdsInsert = New DataSet("dsInsert")

    objInsertAdapter.SelectCommand = objInsertCommand
    ' The filled table takes its columns from SELECT *, so every column name assigned below must
    ' exist in the table or the DataRow indexer throws into the Catch.
    objInsertAdapter.Fill(sdsInsert, "Insert")


    ' The builder is never referenced again, but it must exist before Update: it attaches to the
    ' adapter and derives the INSERT and UPDATE statements from the SELECT, and for updates that
    ' needs key information in the result.
    cmdInsert = New SqlCommandBuilder(objInsertAdapter)

    Using objConnection
      ' Zero rows means a new record; otherwise the first returned row is edited.
      If sdsInsert.Tables(0).Rows.Count = 0 Then 'we are inserting
        drInsert = sdsInsert.Tables(0).NewRow()
        ' The row joins the table before validation runs; if a check below fails, the method
        ' returns before Update, so the added row is never written.
        sdsInsert.Tables(0).Rows.Add(drInsert)
      Else 'we are updating
        drInsert = sdsInsert.Tables(0).Rows(0)
      End If

      'fields with no defaults and no "Allow nulls"
      If mstrNominal <> "" Then
        ' Reached only when the property is neither Nothing nor empty, because a Visual Basic
        ' string comparison treats Nothing as equal to "".
        drInsert("nominal") = mstrNominal
      Else
        mstrErrorMessage = "The property for string field Nominal cannot be null."
        ' Returning False here skips Update, so nothing reaches the database; leaving the Using
        ' block still disposes the connection.
        Return blnOK
      End If
      If mstrTitle <> "" Then
        drInsert("title") = mstrTitle
      Else
        mstrErrorMessage = "The property for string field Title cannot be null."
        Return blnOK
      End If
      If mstrLedger <> "" Then
        drInsert("ledger") = mstrLedger
      Else
        ' A blank ledger becomes NULL, so saving over an existing row with Ledger unset clears the
        ' stored value.
        drInsert("ledger") = DBNull.Value
      End If
      If mstrNominalType <> "" Then
        drInsert("nominal_type") = mstrNominalType
      Else
        mstrErrorMessage = "The property for string field NominalType cannot be null."
        Return blnOK
      End If
      ' Company is part of the key, so a blank value is refused here even though the lookup has
      ' already run with an empty parameter.
      If mstrCompany <> "" Then
        drInsert("company") = mstrCompany
      Else
        mstrErrorMessage = "The property for string field Company cannot be null."
        Return blnOK
      End If
      If mstrCurrency <> "" Then
        drInsert("currency") = mstrCurrency
      Else
        drInsert("currency") = DBNull.Value
      End If
      If mstrL3ledger <> "" Then
        drInsert("l3ledger") = mstrL3ledger
      Else
        drInsert("l3ledger") = DBNull.Value
      End If
      If mstrInputallowed <> "" Then
        drInsert("inputallowed") = mstrInputallowed
      Else
        mstrErrorMessage = "The property for string field Inputallowed cannot be null."
        Return blnOK
      End If

      ' Update sends the builder's INSERT for an added row or its UPDATE for a modified one; a new
      ' nominal, for example, returns 1, which gives True.
      intCount = objInsertAdapter.Update(sdsInsert, "Insert")

      If intCount = 1 Then
        blnOK = True
      End If
    End Using

      objInsertAdapter = Nothing
      sdsInsert = Nothing

  Catch e As Exception
    ' Errors from the query, a column mismatch or the write all end up here, and the method then
    ' returns False.
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return blnOK
End Function

''' <summary>
''' Copies every column of the row matching Company and Nominal into the properties. Returns True
''' only when exactly one row comes back; when there is no match it returns False and leaves
''' ErrorMessage untouched.
''' </summary>
Public Function Retrieve() As Boolean
  Dim blnOK As Boolean = False
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objLookupCommand As SqlCommand
  Dim objLookupAdapter As SqlDataAdapter
  Dim sdsLookup As DataSet
  Dim drLookup As DataRow

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

  Try

    ' Try a select
    strSQL = "SELECT *" & vbNewLine
    strSQL = strSQL & " FROM DSDBA.NOMINALS" & vbNewLine
    strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
    strSQL = strSQL & " AND NOMINAL = @NOMINAL" & vbNewLine

    objLookupCommand = New SqlCommand(strSQL, objConnection)
    objLookupCommand.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
    objLookupCommand.Parameters.AddWithValue("@NOMINAL", If(mstrNominal, ""))
    objLookupAdapter = New SqlDataAdapter
    sdsLookup = New DataSet("dsLookup")

    objLookupAdapter.SelectCommand = objLookupCommand
    objLookupAdapter.Fill(sdsLookup, "Lookup")

    ' With no match, nothing is copied and every property keeps its current value.
    If sdsLookup.Tables(0).Rows.Count = 1 Then 'we have found the row
      drLookup = sdsLookup.Tables(0).Rows(0)

      ' Required columns are converted late-bound to String. A null in one of them raises an
      ' InvalidCastException, which the Catch turns into False after the fields before it have
      ' already been overwritten.
      mstrNominal = drLookup("nominal")
      mstrTitle = drLookup("title")
      ' Nullable columns are copied only when they hold a value; for a null column the property
      ' keeps whatever it held before this call.
      If Not drLookup.IsNull("ledger") Then
        mstrLedger = drLookup("ledger")
      End If
      mstrNominalType = drLookup("nominal_type")
      mstrCompany = drLookup("company")
      If Not drLookup.IsNull("currency") Then
        mstrCurrency = drLookup("currency")
      End If
      If Not drLookup.IsNull("l3ledger") Then
        mstrL3ledger = drLookup("l3ledger")
      End If
      mstrInputallowed = drLookup("inputallowed")
      blnOK = True
    End If

      objLookupAdapter = Nothing
      sdsLookup = Nothing

  Catch e As Exception
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return blnOK
End Function

''' <summary>
''' Removes the row matching Company and Nominal and returns the number of rows deleted. The result
''' is 0 both when no row matched and when the command failed, and only ErrorMessage tells the two
''' apart.
''' </summary>
Public Function Delete() As Integer
  Dim intDeleted As Integer = 0
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objDeleteCommand As SqlCommand

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.NOMINALS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbNewLine
            strSQL = strSQL & " AND NOMINAL = @NOMINAL" & vbNewLine

            objDeleteCommand = New SqlCommand(strSQL, objConnection)
            objDeleteCommand.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            objDeleteCommand.Parameters.AddWithValue("@NOMINAL", If(mstrNominal, ""))
            intDeleted = objDeleteCommand.ExecuteNonQuery()

        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        ' Close objConnection
        objConnection.Close()

        Return intDeleted
    End Function

    ''' <summary>
    ''' Must be set before any database method, since each one builds a new SqlConnection from it.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property


    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
        End Set
    End Property


    ''' <summary>
    ''' When True, caught exception messages are also written to the console.
    ''' </summary>
    Public Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property


    ''' <summary>
    ''' Callers can reset it before a call; the methods here only assign it on failure.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property


    ''' <summary>
    ''' One half of the key, together with Company, used by all three database methods.
    ''' </summary>
    Public Property Nominal() As String
        Get
            Return mstrNominal
        End Get
        Set(ByVal Value As String)
            mstrNominal = Value
        End Set
    End Property


    Public Property Title() As String
        Get
            Return mstrTitle
        End Get
        Set(ByVal Value As String)
            mstrTitle = Value
        End Set
    End Property


    Public Property Ledger() As String
        Get
            Return mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property


    Public Property NominalType() As String
        Get
            Return mstrNominalType
        End Get
        Set(ByVal Value As String)
            mstrNominalType = Value
        End Set
    End Property


    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property


    Public Property Currency() As String
        Get
            Return mstrCurrency
        End Get
        Set(ByVal Value As String)
            mstrCurrency = Value
        End Set
    End Property


    Public Property L3ledger() As String
        Get
            Return mstrL3ledger
        End Get
        Set(ByVal Value As String)
            mstrL3ledger = Value
        End Set
    End Property


    ''' <summary>
    ''' Required by Save and stored as text, not as a Boolean.
    ''' </summary>
    Public Property Inputallowed() As String
        Get
            Return mstrInputallowed
        End Get
        Set(ByVal Value As String)
            mstrInputallowed = Value
        End Set
    End Property


End Class


''' <summary>
''' Holds one row of DSDBA.TEXT_FIELD_LOOKUPS, keyed by TableName, FieldName, DocumentLabel and
''' Seqno. Several Seqno values can share the other three key parts, and DeleteAllForLabel removes
''' them together.
''' </summary>
Public Class clsTextFieldLookup
    ' Declarations
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    Private mstrTableName As String
    Private mstrFieldName As String
    ''' <summary>
    ''' This key part is written into the SQL text as digits rather than passed as a parameter; left
    ''' unset it is 0, so queries then look for SEQNO = 0.
    ''' </summary>
    Private mintSeqno As Integer
    Private mstrValue As String
    Private mstrDocumentLabel As String
    ''' <summary>
    ''' Save and Retrieve each handle this value inside its own inner Try, so a table without this
    ''' column still works for the other fields.
    ''' </summary>
    Private mstrDefaultValue As String

  ''' <summary>
  ''' Follows the same select-then-insert-or-update pattern as the nominal class, keyed on four
  ''' values, and returns True when exactly one row is written.
  ''' </summary>
  Public Function Save() As Boolean
    Dim blnOK As Boolean = False
    'Firstly check "Not Null" fields are present

    Dim strSQL As String
    Dim objConnection As New SqlConnection
    Dim objInsertCommand As SqlCommand
    Dim objInsertAdapter As SqlDataAdapter
    Dim sdsInsert As DataSet
    Dim drInsert As DataRow
    Dim cmdInsert As SqlCommandBuilder
    Dim intCount As Integer

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

  Try

    ' Try a select
    strSQL = "SELECT *" & vbNewLine
    strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
    strSQL = strSQL & " WHERE TABLE_NAME = @TABLE_NAME" & vbNewLine
    strSQL = strSQL & " AND FIELD_NAME = @FIELD_NAME" & vbNewLine
    strSQL = strSQL & " AND DOCUMENT_LABEL = @DOCUMENT_LABEL" & vbNewLine
    ' Seqno 3, for example, makes the clause AND SEQNO = 3, and a negative number keeps its minus
    ' sign, as in SEQNO = -3.
    strSQL = strSQL & " AND SEQNO = " & mintSeqno

    objInsertCommand = New SqlCommand(strSQL, objConnection)
    objInsertCommand.Parameters.AddWithValue("@TABLE_NAME", If(mstrTableName, ""))
    objInsertCommand.Parameters.AddWithValue("@FIELD_NAME", If(mstrFieldName, ""))
    objInsertCommand.Parameters.AddWithValue("@DOCUMENT_LABEL", If(mstrDocumentLabel, ""))
    objInsertAdapter = New SqlDataAdapter
    sdsInsert = New DataSet("dsInsert")

    objInsertAdapter.SelectCommand = objInsertCommand
    objInsertAdapter.Fill(sdsInsert, "Insert")


    ' Must be created before Update so that the adapter has generated insert and update commands
    ' to run.
    cmdInsert = New SqlCommandBuilder(objInsertAdapter)

    Using objConnection
      If sdsInsert.Tables(0).Rows.Count = 0 Then 'we are inserting
        drInsert = sdsInsert.Tables(0).NewRow()
        sdsInsert.Tables(0).Rows.Add(drInsert)
      Else 'we are updating
        drInsert = sdsInsert.Tables(0).Rows(0)
      End If

      'fields with no defaults and no "Allow nulls"
      If mstrTableName <> "" Then
        drInsert("table_name") = mstrTableName
      Else
        mstrErrorMessage = "The property for string field TableName cannot be null."
        Return blnOK
      End If
      If mstrFieldName <> "" Then
        drInsert("field_name") = mstrFieldName
      Else
        mstrErrorMessage = "The property for string field FieldName cannot be null."
        Return blnOK
      End If
      ' Seqno is written without any check, so 0 is accepted as a valid value.
      drInsert("seqno") = mintSeqno
      If mstrValue <> "" Then
        drInsert("value") = mstrValue
      Else
        mstrErrorMessage = "The property for string field Value cannot be null."
        Return blnOK
      End If
      If mstrDocumentLabel Is Nothing Then
        ' Unlike the fields above, this checks only for Nothing. An empty DocumentLabel passes and
        ' is saved as empty text, matching the empty string the query parameter uses in place of
        ' Nothing.
        mstrErrorMessage = "The property for string field DocumentLabel cannot be null."
        Return blnOK
      Else
        drInsert("DOCUMENT_LABEL") = mstrDocumentLabel
      End If

        'this field is not yet in prod so may produce an error
        'but it wont matter
        Try
          ' If the column is absent, the DataRow indexer throws and the empty Catch skips the
          ' value, so the save goes ahead with the other fields.
          drInsert("DEFAULT_VALUE") = mstrDefaultValue
        Catch ex As Exception

        End Try

      ' A count of 1 means the row was inserted or updated; any other count leaves the result
      ' False.
      intCount = objInsertAdapter.Update(sdsInsert, "Insert")

      If intCount = 1 Then
        blnOK = True
      End If
    End Using

      objInsertAdapter = Nothing
      sdsInsert = Nothing

  Catch e As Exception
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return blnOK
End Function

''' <summary>
''' Fills the properties from the row matching all four key values, and returns True only for
''' exactly one match.
''' </summary>
Public Function Retrieve() As Boolean
  Dim blnOK As Boolean = False
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objLookupCommand As SqlCommand
  Dim objLookupAdapter As SqlDataAdapter
  Dim sdsLookup As DataSet
  Dim drLookup As DataRow

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

  Try

    ' Try a select
    strSQL = "SELECT *" & vbNewLine
    strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
    strSQL = strSQL & " WHERE TABLE_NAME = @TABLE_NAME" & vbNewLine
    strSQL = strSQL & " AND FIELD_NAME = @FIELD_NAME" & vbNewLine
    strSQL = strSQL & " AND DOCUMENT_LABEL = @DOCUMENT_LABEL" & vbNewLine
    strSQL = strSQL & " AND SEQNO = " & mintSeqno

    objLookupCommand = New SqlCommand(strSQL, objConnection)
    objLookupCommand.Parameters.AddWithValue("@TABLE_NAME", If(mstrTableName, ""))
    objLookupCommand.Parameters.AddWithValue("@FIELD_NAME", If(mstrFieldName, ""))
    objLookupCommand.Parameters.AddWithValue("@DOCUMENT_LABEL", If(mstrDocumentLabel, ""))
    objLookupAdapter = New SqlDataAdapter
    sdsLookup = New DataSet("dsLookup")

    objLookupAdapter.SelectCommand = objLookupCommand
    objLookupAdapter.Fill(sdsLookup, "Lookup")

    If sdsLookup.Tables(0).Rows.Count = 1 Then 'we have found the row
      drLookup = sdsLookup.Tables(0).Rows(0)

      mstrTableName = drLookup("table_name")
      mstrFieldName = drLookup("field_name")
      ' Converted late-bound from the column value; a null in seqno, value or DOCUMENT_LABEL
      ' raises an exception that the outer Catch reports.
      mintSeqno = drLookup("seqno")
      mstrValue = drLookup("value")
      mstrDocumentLabel = drLookup("DOCUMENT_LABEL")

        'this field is not yet in prod so may produce an error
        'but it wont matter
        Try
          ' A missing column and a null value both throw here and are ignored, so DefaultValue
          ' keeps its earlier contents in either case.
          mstrDefaultValue = drLookup("DEFAULT_VALUE")
        Catch ex As Exception

        End Try

      blnOK = True
    End If

      objLookupAdapter = Nothing
      sdsLookup = Nothing

  Catch e As Exception
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return blnOK
End Function

''' <summary>
''' Deletes the single row identified by all four key values and returns the number removed: 0 on no
''' match or on a caught failure.
''' </summary>
Public Function Delete() As Integer
  Dim intDeleted As Integer = 0
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objDeleteCommand As SqlCommand

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
            strSQL = strSQL & " WHERE TABLE_NAME = @TABLE_NAME" & vbNewLine
            strSQL = strSQL & " AND FIELD_NAME = @FIELD_NAME" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_LABEL = @DOCUMENT_LABEL" & vbNewLine
            strSQL = strSQL & " AND SEQNO = " & mintSeqno

            objDeleteCommand = New SqlCommand(strSQL, objConnection)
            objDeleteCommand.Parameters.AddWithValue("@TABLE_NAME", If(mstrTableName, ""))
            objDeleteCommand.Parameters.AddWithValue("@FIELD_NAME", If(mstrFieldName, ""))
            objDeleteCommand.Parameters.AddWithValue("@DOCUMENT_LABEL", If(mstrDocumentLabel, ""))
            intDeleted = objDeleteCommand.ExecuteNonQuery()

        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        ' Close objConnection
        objConnection.Close()

        Return intDeleted
End Function

''' <summary>
''' Works like Delete but without the SEQNO condition, so every sequence number for the table, field
''' and label is removed. For example, entries with Seqno 1, 2 and 3 are all deleted and 3 is
''' returned.
''' </summary>
Public Function DeleteAllForLabel() As Integer
  Dim intDeleted As Integer = 0
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objDeleteCommand As SqlCommand

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.TEXT_FIELD_LOOKUPS" & vbNewLine
            strSQL = strSQL & " WHERE TABLE_NAME = @TABLE_NAME" & vbNewLine
            strSQL = strSQL & " AND FIELD_NAME = @FIELD_NAME" & vbNewLine
            strSQL = strSQL & " AND DOCUMENT_LABEL = @DOCUMENT_LABEL"

            objDeleteCommand = New SqlCommand(strSQL, objConnection)
            objDeleteCommand.Parameters.AddWithValue("@TABLE_NAME", If(mstrTableName, ""))
            objDeleteCommand.Parameters.AddWithValue("@FIELD_NAME", If(mstrFieldName, ""))
            objDeleteCommand.Parameters.AddWithValue("@DOCUMENT_LABEL", If(mstrDocumentLabel, ""))
            intDeleted = objDeleteCommand.ExecuteNonQuery()

        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        ' Close objConnection
        objConnection.Close()

        Return intDeleted
End Function

    ' Property Definitions
    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal Value As String)
            mstrConnection = Value
        End Set
    End Property


    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set(ByVal Value As Integer)
            mintMaintainerID = Value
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
        Set(ByVal Value As String)
            mstrErrorMessage = Value
        End Set
    End Property


    Public Property TableName() As String
        Get
            Return mstrTableName
        End Get
        Set(ByVal Value As String)
            mstrTableName = Value
        End Set
    End Property


    Public Property FieldName() As String
        Get
            Return mstrFieldName
        End Get
        Set(ByVal Value As String)
            mstrFieldName = Value
        End Set
    End Property


    ''' <summary>
    ''' Part of the key for Retrieve, Save and Delete, but DeleteAllForLabel ignores it.
    ''' </summary>
    Public Property Seqno() As Integer
        Get
            Return mintSeqno
        End Get
        Set(ByVal Value As Integer)
            mintSeqno = Value
        End Set
    End Property


    Public Property Value() As String
        Get
            Return mstrValue
        End Get
        Set(ByVal Value As String)
            mstrValue = Value
        End Set
    End Property

  ''' <summary>
  ''' Empty text is a legal label; Save refuses only Nothing.
  ''' </summary>
  Public Property DocumentLabel() As String
    Get
      Return mstrDocumentLabel
    End Get
    Set(ByVal Value As String)
      mstrDocumentLabel = Value
    End Set
  End Property

  Public Property DefaultValue() As String
    Get
      Return mstrDefaultValue
    End Get
    Set(ByVal Value As String)
      mstrDefaultValue = Value
    End Set
  End Property


End Class 'clsTextFieldLookup


''' <summary>
''' Holds one row of DSDBA.MATRIX_ENTRIES, keyed by MatrixCode, AttributeCode and EntryCode, with
''' SeqNo as an ordinary data column. It also answers sequence-number and usage questions for that
''' key.
''' </summary>
Public Class clsTaltavelMatrixEntry
' Declarations
Private mstrConnection As String
Private mintMaintainerID As Integer
Private mblnTesting As Boolean
Private mstrErrorMessage As String
''' <summary>
''' This integer key is spliced into every query as literal digits, like Seqno in the lookup class.
''' </summary>
Private mintMatrixCode As Integer
Private mstrAttributeCode As String
Private mstrEntryCode As String
''' <summary>
''' Not part of the key. GetNextSequence returns a candidate value for it, but that value lands here
''' only if the caller assigns it.
''' </summary>
Private mintSeqNo As Integer

''' <summary>
''' Inserts or updates the entry for the three key values. SeqNo is written whatever it holds, so
''' for a new entry it should be set first, for instance from GetNextSequence.
''' </summary>
Public Function Save() As Boolean
  Dim blnOK As Boolean = False
  'Firstly check "Not Null" fields are present

  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objInsertCommand As SqlCommand
  Dim objInsertAdapter As SqlDataAdapter
  Dim sdsInsert As DataSet
  Dim drInsert As DataRow
  Dim cmdInsert As SqlCommandBuilder
  Dim intCount As Integer

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

  Try

    ' Try a select
    strSQL = "SELECT *" & vbNewLine
    strSQL = strSQL & " FROM DSDBA.MATRIX_ENTRIES" & vbNewLine
    strSQL = strSQL & " WHERE MATRIX_CODE = " & mintMatrixCode & vbNewLine
    strSQL = strSQL & " AND ATTRIBUTE_CODE = @ATTRIBUTE_CODE" & vbNewLine
    strSQL = strSQL & " AND ENTRY_CODE = @ENTRY_CODE" & vbNewLine

    objInsertCommand = New SqlCommand(strSQL, objConnection)
    objInsertCommand.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
    objInsertCommand.Parameters.AddWithValue("@ENTRY_CODE", If(mstrEntryCode, ""))
    objInsertAdapter = New SqlDataAdapter
    sdsInsert = New DataSet("dsInsert")

    objInsertAdapter.SelectCommand = objInsertCommand
    objInsertAdapter.Fill(sdsInsert, "Insert")


    cmdInsert = New SqlCommandBuilder(objInsertAdapter)

    Using objConnection
      If sdsInsert.Tables(0).Rows.Count = 0 Then 'we are inserting
        drInsert = sdsInsert.Tables(0).NewRow()
        sdsInsert.Tables(0).Rows.Add(drInsert)
      Else 'we are updating
        drInsert = sdsInsert.Tables(0).Rows(0)
      End If

      'fields with no defaults and no "Allow nulls"
      drInsert("matrix_code") = mintMatrixCode
      ' MatrixCode and SeqNo are Integers with no blank state, so only the two string codes are
      ' validated, and a MatrixCode of 0 is saved as it is.
      If mstrAttributeCode <> "" Then
        drInsert("attribute_code") = mstrAttributeCode
      Else
        mstrErrorMessage = "The property for string field AttributeCode cannot be null."
        Return blnOK
      End If
      If mstrEntryCode <> "" Then
        drInsert("entry_code") = mstrEntryCode
      Else
        mstrErrorMessage = "The property for string field EntryCode cannot be null."
        Return blnOK
      End If
      drInsert("seq_no") = mintSeqNo

      intCount = objInsertAdapter.Update(sdsInsert, "Insert")

      If intCount = 1 Then
        blnOK = True
      End If
    End Using

    objInsertAdapter = Nothing
    sdsInsert = Nothing

  Catch e As Exception
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return blnOK
End Function

''' <summary>
''' Loads the entry for the three key values and returns True only when one row matches. A null in
''' any of the four columns raises an exception that the Catch reports.
''' </summary>
Public Function Retrieve() As Boolean
  Dim blnOK As Boolean = False
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objLookupCommand As SqlCommand
  Dim objLookupAdapter As SqlDataAdapter
  Dim sdsLookup As DataSet
  Dim drLookup As DataRow

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

  Try

    ' Try a select
    strSQL = "SELECT *" & vbNewLine
    strSQL = strSQL & " FROM DSDBA.MATRIX_ENTRIES" & vbNewLine
    strSQL = strSQL & " WHERE MATRIX_CODE = " & mintMatrixCode & vbNewLine
    strSQL = strSQL & " AND ATTRIBUTE_CODE = @ATTRIBUTE_CODE" & vbNewLine
    strSQL = strSQL & " AND ENTRY_CODE = @ENTRY_CODE" & vbNewLine

    objLookupCommand = New SqlCommand(strSQL, objConnection)
    objLookupCommand.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
    objLookupCommand.Parameters.AddWithValue("@ENTRY_CODE", If(mstrEntryCode, ""))
    objLookupAdapter = New SqlDataAdapter
    sdsLookup = New DataSet("dsLookup")

    objLookupAdapter.SelectCommand = objLookupCommand
    objLookupAdapter.Fill(sdsLookup, "Lookup")

    If sdsLookup.Tables(0).Rows.Count = 1 Then 'we have found the row
      drLookup = sdsLookup.Tables(0).Rows(0)

      mintMatrixCode = drLookup("matrix_code")
      mstrAttributeCode = drLookup("attribute_code")
      mstrEntryCode = drLookup("entry_code")
      mintSeqNo = drLookup("seq_no")
      blnOK = True
    End If

    objLookupAdapter = Nothing
    sdsLookup = Nothing

  Catch e As Exception
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return blnOK
End Function

''' <summary>
''' Returns one more than the highest SEQ_NO among entries with this MatrixCode and AttributeCode,
''' ignoring EntryCode; existing numbers 1, 2 and 5, for example, give 6. With no entries, or when
''' the query fails, the result is 0, so a first entry gets 0 and a failure shows only through
''' ErrorMessage.
''' </summary>
Public Function GetNextSequence() As Integer
  Dim intSeq As Integer = 0
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objLookupCommand As SqlCommand
  Dim objLookupAdapter As SqlDataAdapter
  Dim sdsLookup As DataSet
  Dim drLookup As DataRow

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

  Try

    ' Try a select
    strSQL = "SELECT TOP 1 SEQ_NO" & vbNewLine
    ' TOP 1 combined with the descending order returns just the largest existing number.
    strSQL = strSQL & " FROM DSDBA.MATRIX_ENTRIES" & vbNewLine
    strSQL = strSQL & " WHERE MATRIX_CODE = " & mintMatrixCode & vbNewLine
    strSQL = strSQL & " AND ATTRIBUTE_CODE = @ATTRIBUTE_CODE" & vbNewLine
    strSQL = strSQL & " ORDER BY SEQ_NO DESC" & vbNewLine

    objLookupCommand = New SqlCommand(strSQL, objConnection)
    objLookupCommand.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
    objLookupAdapter = New SqlDataAdapter
    sdsLookup = New DataSet("dsLookup")

    objLookupAdapter.SelectCommand = objLookupCommand
    objLookupAdapter.Fill(sdsLookup, "Lookup")

    If sdsLookup.Tables(0).Rows.Count = 1 Then 'we have found the row
      drLookup = sdsLookup.Tables(0).Rows(0)

      ' Adds 1 to the column value through late binding; a null SEQ_NO throws here and leaves the
      ' result at 0.
      intSeq = drLookup("seq_no") + 1

    End If

    objLookupAdapter = Nothing
    sdsLookup = Nothing

  Catch e As Exception
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return intSeq
End Function

''' <summary>
''' Reports whether any module item whose item group carries this MatrixCode uses the attribute and
''' entry code pair in either its first or its second attribute slot. Returns False when none does
''' or when the query fails.
''' </summary>
Public Function EntryCodeInUse() As Boolean
  Dim blnOK As Boolean = False
  Dim intCount As Integer = 0
  Dim strSQL As String
  Dim objConnection As New SqlConnection
  Dim objLookupCommand As SqlCommand
  Dim objLookupAdapter As SqlDataAdapter
  Dim sdsLookup As DataSet

  objConnection.ConnectionString = mstrConnection
  objConnection.Open()

  Try

    Dim thisdr As DataRow
    Dim thisr As Short
    ' Each half of the UNION yields a single COUNT row: one for slot 1 and one for slot 2.
    strSQL = "SELECT COUNT(*)" & vbNewLine
    strSQL += " FROM DSDBA.MODULE_ITEMS MI" & vbNewLine
    strSQL += " INNER JOIN DSDBA.ITEM_GROUPS IG" & vbNewLine
    strSQL += " ON IG.COMPANY = MI.COMPANY" & vbNewLine
    strSQL += " AND IG.GROUP_ID = MI.GROUP_ID" & vbNewLine
    strSQL += " WHERE MI.ATTRIBUTE_CODE_1 = @ATTRIBUTE_CODE" & vbNewLine
    strSQL += " AND MI.ENTRY_CODE_1 = @ENTRY_CODE" & vbNewLine
    strSQL += " AND IG.MATRIX_CODE = " & mintMatrixCode

    ' UNION drops duplicate rows, so equal counts collapse into one: counts 2 and 2 give a single
    ' row summing to 2, while counts 3 and 0 give two rows summing to 3. Only zero versus non-zero
    ' matters to the result, so the collapse does not change the answer.
    strSQL += " UNION SELECT COUNT(*)" & vbNewLine
    strSQL += " FROM DSDBA.MODULE_ITEMS MI" & vbNewLine
    strSQL += " INNER JOIN DSDBA.ITEM_GROUPS IG" & vbNewLine
    strSQL += " ON IG.COMPANY = MI.COMPANY" & vbNewLine
    strSQL += " AND IG.GROUP_ID = MI.GROUP_ID" & vbNewLine
    strSQL += " WHERE MI.ATTRIBUTE_CODE_2 = @ATTRIBUTE_CODE" & vbNewLine
    strSQL += " AND MI.ENTRY_CODE_2 = @ENTRY_CODE" & vbNewLine
    strSQL += " AND IG.MATRIX_CODE = " & mintMatrixCode

    objLookupCommand = New SqlCommand(strSQL, objConnection)
    objLookupCommand.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
    objLookupCommand.Parameters.AddWithValue("@ENTRY_CODE", If(mstrEntryCode, ""))
    objLookupAdapter = New SqlDataAdapter
    sdsLookup = New DataSet("dsLookup")

    objLookupAdapter.SelectCommand = objLookupCommand
    objLookupAdapter.Fill(sdsLookup, "Lookup")


    ' COUNT without GROUP BY always returns a row, so this holds whenever Fill succeeded.
    If sdsLookup.Tables(0).Rows.Count > 0 Then
      For thisr = 0 To sdsLookup.Tables(0).Rows.Count - 1
                thisdr = sdsLookup.Tables(0).Rows(thisr)
                intCount += thisdr(0)
            Next
            ' True as soon as either slot has at least one match.
            blnOK = intCount > 0
        End If

      objLookupAdapter = Nothing
      sdsLookup = Nothing

  Catch e As Exception
    mstrErrorMessage = e.Message
    If mblnTesting Then
      Console.WriteLine(mstrErrorMessage)
    End If
  End Try

  ' Close objConnection
  objConnection.Close()

  Return blnOK
End Function

    ''' <summary>
    ''' Deletes the entry for the three key values and returns the number of rows removed. It runs
    ''' no usage check of its own; EntryCodeInUse is a separate call.
    ''' </summary>
    Public Function Delete() As Integer
        Dim intDeleted As Integer = 0
        Dim strSQL As String
        Dim objConnection As New SqlConnection
        Dim objDeleteCommand As SqlCommand

        objConnection.ConnectionString = mstrConnection
        objConnection.Open()

        Try

            strSQL = "DELETE" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.MATRIX_ENTRIES" & vbNewLine
            strSQL = strSQL & " WHERE MATRIX_CODE = " & mintMatrixCode & vbNewLine
            strSQL = strSQL & " AND ATTRIBUTE_CODE = @ATTRIBUTE_CODE" & vbNewLine
            strSQL = strSQL & " AND ENTRY_CODE = @ENTRY_CODE" & vbNewLine

            objDeleteCommand = New SqlCommand(strSQL, objConnection)
            objDeleteCommand.Parameters.AddWithValue("@ATTRIBUTE_CODE", If(mstrAttributeCode, ""))
            objDeleteCommand.Parameters.AddWithValue("@ENTRY_CODE", If(mstrEntryCode, ""))
            intDeleted = objDeleteCommand.ExecuteNonQuery()

        Catch e As Exception
            mstrErrorMessage = e.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try

        ' Close objConnection
        objConnection.Close()

        Return intDeleted
    End Function

    ' Property Definitions
    Public Property ConnectString() As String
  Get
    Return mstrConnection
  End Get
  Set(ByVal Value As String)
    mstrConnection = Value
  End Set
End Property


Public Property MaintainerID() As Integer
  Get
    Return mintMaintainerID
  End Get
  Set(ByVal Value As Integer)
    mintMaintainerID = Value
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
  Set(ByVal Value As String)
    mstrErrorMessage = Value
  End Set
End Property


''' <summary>
''' Read by every query in this class, including GetNextSequence and EntryCodeInUse.
''' </summary>
Public Property MatrixCode() As Integer
  Get
    Return mintMatrixCode
  End Get
  Set(ByVal Value As Integer)
    mintMatrixCode = Value
  End Set
End Property


''' <summary>
''' GetNextSequence pairs it with MatrixCode alone; the other queries also pair it with EntryCode.
''' </summary>
Public Property AttributeCode() As String
  Get
    Return mstrAttributeCode
  End Get
  Set(ByVal Value As String)
    mstrAttributeCode = Value
  End Set
End Property


Public Property EntryCode() As String
  Get
    Return mstrEntryCode
  End Get
  Set(ByVal Value As String)
    mstrEntryCode = Value
  End Set
End Property


''' <summary>
''' An ordering value only; it never appears in a WHERE clause in this class.
''' </summary>
Public Property SeqNo() As Integer
  Get
    Return mintSeqNo
  End Get
  Set(ByVal Value As Integer)
    mintSeqNo = Value
  End Set
End Property


End Class 'clsTaltavelMatrixEntry
