' Maps one row of the SSDBA.M_EMPLOYEE table onto private fields exposed through properties, and
' reads, writes and deletes that row by EmployeeId. Each of Save, Retrieve and Delete opens its
' own connection from ConnectString, so that property must be set first, and EmployeeId picks the
' row all three act on. Save loads the matching row or adds a new one, copies every field into it,
' lets a SqlCommandBuilder produce the write, and reads back the new identity after an insert.
' Failures are caught into ErrorMessage and are also printed to the console when Testing is on.
Option Strict On
Option Explicit On

Imports System.Data.SqlClient

''' <summary>
''' Represents a record in the SSDBA.M_EMPLOYEE table.
''' </summary>
Public Class clsMelviZaEmployee

#Region "Class-wide Declarations"
  ''' <summary>
  ''' Connection string used to open a fresh connection in each data method.
  ''' </summary>
  Private mstrConnection As String
  Private mblnTesting As Boolean

  ''' <summary>
  ''' Set by a caught exception or by Save's Status check; no method clears it, so it keeps the last
  ''' failure even after a later success.
  ''' </summary>
  Private mstrErrorMessage As String

  ''' <summary>
  ''' Key of the row that Save, Retrieve and Delete act on; Save replaces it with the new identity
  ''' after an insert.
  ''' </summary>
  Private mintEmployeeId As Int32
  Private mstrTraderLogon As String
  ''' <summary>
  ''' Zero is the unset value: Save writes 0 as NULL and Retrieve turns a NULL back into 0.
  ''' </summary>
  Private mintTraderEmployeeId As Int32
  Private mstrEmail As String
  Private mstrMobile As String
  Private mstrTitle As String
  Private mstrFirstName As String
  Private mstrMidInit As String
  Private mstrSurname As String
  Private mstrAddress1 As String
  Private mstrAddress2 As String
  Private mstrAddress3 As String
  Private mstrPosttown As String
  Private mstrCounty As String
  Private mstrPostcode As String
  Private mstrCountry As String
  Private mstrTelephone As String
  Private mstrSalutation As String
  ''' <summary>
  ''' The only column Save requires; when it is empty Save stops without writing.
  ''' </summary>
  Private mstrStatus As String

#End Region

#Region "Constructor and Destructor"


    Public Sub New()

    End Sub

#End Region

#Region "Public Methods"
  ''' <summary>
  ''' Returns the employee id after a save, or 0 when Status is empty or an exception is caught.
  ''' </summary>
  Public Function Save() As Integer

    Dim lngReturn As Integer = 0

    ''need to create a connection object
    Dim cnInsert As New SqlConnection
    ' The connection opens before the Try, so a bad connection string throws to the caller instead
    ' of being stored in ErrorMessage.
    With cnInsert
      .ConnectionString = mstrConnection
      .Open()
    End With

    Try

    ''setup the SQL code
    Dim strBuilder As String

    strBuilder = "SELECT *" & vbNewLine
    strBuilder &= " FROM SSDBA.M_EMPLOYEE" & vbNewLine
    ' The integer id is concatenated into the SQL, so the query matches at most the row with that
    ' key.
    strBuilder &= " WHERE EMPLOYEE_ID = " & mintEmployeeId & vbNewLine

    ''setup the command object
    Dim myCommand As New SqlCommand(strBuilder, cnInsert)

    ''setup a data adapter
    Dim daInsert As New SqlDataAdapter
    ' The filled table is named "Insert", and Update later writes back through that same name.
    Dim dsInsert As New DataSet("dsInsert")
    daInsert.SelectCommand = myCommand
    daInsert.Fill(dsInsert, "Insert")
    Dim drInsert As DataRow

    ' Gives the adapter generated insert and update commands based on the SELECT, which
    ' daInsert.Update needs.
    Dim cmdUpdate As New SqlCommandBuilder(daInsert)
    ' Disposes the connection when the block ends, including the early return when Status is
    ' empty.
    Using cnInsert

      ' An id that matches no row turns the save into an insert of a new row.
      Dim blnNew As Boolean = (dsInsert.Tables(0).Rows.Count = 0)
      If blnNew Then
        ''need to add a new blank dataset row
        drInsert = dsInsert.Tables(0).NewRow
        ' Adding the row before filling it marks it as Added, so Update issues an INSERT for it.
        dsInsert.Tables(0).Rows.Add(drInsert)

      Else
        ''editing an existing row
        drInsert = dsInsert.Tables(0).Rows(0)

      End If

      ''do the columns
      If mstrTraderLogon <> "" Then
        ' In VB a Nothing string compares equal to "", so both unset and empty properties are
        ' stored as NULL.
        drInsert("TRADER_LOGON") = mstrTraderLogon
      Else
        drInsert("TRADER_LOGON") = System.DBNull.Value
      End If
      ' For an Int32, Nothing is 0, so a trader employee id of 0 is stored as NULL.
      If mintTraderEmployeeId <> Nothing Then
        drInsert("TRADER_EMPLOYEE_ID") = mintTraderEmployeeId
      Else
        drInsert("TRADER_EMPLOYEE_ID") = System.DBNull.Value
      End If
      If mstrEmail <> "" Then
        drInsert("EMAIL") = mstrEmail
      Else
        drInsert("EMAIL") = System.DBNull.Value
      End If
      If mstrMobile <> "" Then
        drInsert("MOBILE") = mstrMobile
      Else
        drInsert("MOBILE") = System.DBNull.Value
      End If
      If mstrTitle <> "" Then
        drInsert("TITLE") = mstrTitle
      Else
        drInsert("TITLE") = System.DBNull.Value
      End If
      If mstrFirstName <> "" Then
        drInsert("FIRST_NAME") = mstrFirstName
      Else
        drInsert("FIRST_NAME") = System.DBNull.Value
      End If
      If mstrMidInit <> "" Then
        drInsert("MID_INIT") = mstrMidInit
      Else
        drInsert("MID_INIT") = System.DBNull.Value
      End If
      If mstrSurname <> "" Then
        drInsert("SURNAME") = mstrSurname
      Else
        drInsert("SURNAME") = System.DBNull.Value
      End If
      If mstrAddress1 <> "" Then
        drInsert("ADDRESS1") = mstrAddress1
      Else
        drInsert("ADDRESS1") = System.DBNull.Value
      End If
      If mstrAddress2 <> "" Then
        drInsert("ADDRESS2") = mstrAddress2
      Else
        drInsert("ADDRESS2") = System.DBNull.Value
      End If
      If mstrAddress3 <> "" Then
        drInsert("ADDRESS3") = mstrAddress3
      Else
        drInsert("ADDRESS3") = System.DBNull.Value
      End If
      If mstrPosttown <> "" Then
        drInsert("POSTTOWN") = mstrPosttown
      Else
        drInsert("POSTTOWN") = System.DBNull.Value
      End If
      If mstrCounty <> "" Then
        drInsert("COUNTY") = mstrCounty
      Else
        drInsert("COUNTY") = System.DBNull.Value
      End If
      If mstrPostcode <> "" Then
        drInsert("POSTCODE") = mstrPostcode
      Else
        drInsert("POSTCODE") = System.DBNull.Value
      End If
      If mstrCountry <> "" Then
        drInsert("COUNTRY") = mstrCountry
      Else
        drInsert("COUNTRY") = System.DBNull.Value
      End If
      If mstrTelephone <> "" Then
        drInsert("TELEPHONE") = mstrTelephone
      Else
        drInsert("TELEPHONE") = System.DBNull.Value
      End If
      If mstrSalutation <> "" Then
        drInsert("SALUTATION") = mstrSalutation
      Else
        drInsert("SALUTATION") = System.DBNull.Value
      End If
      If mstrStatus <> "" Then
        drInsert("STATUS") = mstrStatus
      Else
        ' Status is required: the method returns 0 with this message and the row is never written.
        mstrErrorMessage = "The property for string field Status cannot be null."
        Return lngReturn
      End If
      ''write the row
      Dim lngRows As Integer = daInsert.Update(dsInsert, "Insert")

      ''success
      ''now get the ID back
      If lngRows = 1 Then
        ' Only an inserted record needs its generated id; an update keeps the id it
        ' was loaded or set with.
        If blnNew Then
          ' Runs on the same open connection because @@IDENTITY reports the last identity value
          ' made in that session.
          Dim cmdNewID As New SqlCommand
          cmdNewID.Connection = cnInsert
          cmdNewID.CommandText = "SELECT @@IDENTITY"
          ' Stores the generated key so later Retrieve or Delete calls on this object act on the
          ' new row.
          mintEmployeeId = Convert.ToInt32(cmdNewID.ExecuteScalar)
        End If
      End If

    End Using
    ' For an update this is the id that was passed in; after an insert it is the
    ' new identity.
    lngReturn = mintEmployeeId
    daInsert = Nothing
    dsInsert = Nothing


    Catch ex As Exception
      ''an error occurred
      mstrErrorMessage = ex.Message
      ' Testing only echoes the message; the method still returns 0.
      If mblnTesting Then Console.WriteLine(mstrErrorMessage)
    End Try

    cnInsert.Close()

    ' Example: saving a loaded employee 42 returns 42, an insert that receives identity 57 returns
    ' 57, and a failure returns 0.
    Return lngReturn

  End Function

  ''' <summary>
  ''' Loads the row for EmployeeId into the fields and returns True only when exactly one row is
  ''' found.
  ''' </summary>
  Public Function Retrieve() As Boolean

    Dim blnReturn As Boolean = False

    ''need to create a connection object
    Dim cnRetrieve As New SqlConnection
    ' Opened outside the Try, so a failure to connect reaches the caller.
    With cnRetrieve
      .ConnectionString = mstrConnection
      .Open()
    End With

    Try

    ''setup the SQL code
    Dim strBuilder As String

    strBuilder = "SELECT *" & vbNewLine
    strBuilder &= " FROM SSDBA.M_EMPLOYEE" & vbNewLine
    ' EmployeeId must be set first, because it alone chooses the row.
    strBuilder &= " WHERE EMPLOYEE_ID = " & mintEmployeeId & vbNewLine

    ''setup the command object
    Dim myCommand As New SqlCommand(strBuilder, cnRetrieve)

    ''setup a data adapter
    Dim daRetrieve As New SqlDataAdapter
    Dim dsRetrieve As New DataSet("dsLookup")
    daRetrieve.SelectCommand = myCommand
    daRetrieve.Fill(dsRetrieve, "Lookup")

    ' With no matching row the fields keep their earlier values and the method returns False.
    If dsRetrieve.Tables(0).Rows.Count = 1 Then
      ''found it
      With dsRetrieve.Tables(0).Rows(0)
        mintEmployeeId = CType(.Item("EMPLOYEE_ID"), Int32)
        ' A NULL column clears the field, so an object used before keeps none of its earlier values.
        If Not .IsNull("TRADER_LOGON") Then mstrTraderLogon = CType(.Item("TRADER_LOGON"), String) Else mstrTraderLogon = Nothing
        ' Assigning Nothing to the Int32 field gives 0, which Save writes back as NULL.
        If Not .IsNull("TRADER_EMPLOYEE_ID") Then mintTraderEmployeeId = CType(.Item("TRADER_EMPLOYEE_ID"), Int32) Else mintTraderEmployeeId = Nothing
        If Not .IsNull("EMAIL") Then mstrEmail = CType(.Item("EMAIL"), String) Else mstrEmail = Nothing
        If Not .IsNull("MOBILE") Then mstrMobile = CType(.Item("MOBILE"), String) Else mstrMobile = Nothing
        If Not .IsNull("TITLE") Then mstrTitle = CType(.Item("TITLE"), String) Else mstrTitle = Nothing
        If Not .IsNull("FIRST_NAME") Then mstrFirstName = CType(.Item("FIRST_NAME"), String) Else mstrFirstName = Nothing
        If Not .IsNull("MID_INIT") Then mstrMidInit = CType(.Item("MID_INIT"), String) Else mstrMidInit = Nothing
        If Not .IsNull("SURNAME") Then mstrSurname = CType(.Item("SURNAME"), String) Else mstrSurname = Nothing
        If Not .IsNull("ADDRESS1") Then mstrAddress1 = CType(.Item("ADDRESS1"), String) Else mstrAddress1 = Nothing
        If Not .IsNull("ADDRESS2") Then mstrAddress2 = CType(.Item("ADDRESS2"), String) Else mstrAddress2 = Nothing
        If Not .IsNull("ADDRESS3") Then mstrAddress3 = CType(.Item("ADDRESS3"), String) Else mstrAddress3 = Nothing
        If Not .IsNull("POSTTOWN") Then mstrPosttown = CType(.Item("POSTTOWN"), String) Else mstrPosttown = Nothing
        If Not .IsNull("COUNTY") Then mstrCounty = CType(.Item("COUNTY"), String) Else mstrCounty = Nothing
        If Not .IsNull("POSTCODE") Then mstrPostcode = CType(.Item("POSTCODE"), String) Else mstrPostcode = Nothing
        If Not .IsNull("COUNTRY") Then mstrCountry = CType(.Item("COUNTRY"), String) Else mstrCountry = Nothing
        If Not .IsNull("TELEPHONE") Then mstrTelephone = CType(.Item("TELEPHONE"), String) Else mstrTelephone = Nothing
        If Not .IsNull("SALUTATION") Then mstrSalutation = CType(.Item("SALUTATION"), String) Else mstrSalutation = Nothing
        ' STATUS is read with no NULL check, in line with Save always requiring a value for it.
        mstrStatus = CType(.Item("STATUS"), String)
      End With
      ' True is set only after every field has been read, so an exception while reading a column
      ' leaves it False.
      blnReturn = True

    End If
    daRetrieve = Nothing
    dsRetrieve = Nothing


    Catch ex As Exception
      ''an error occurred
      mstrErrorMessage = ex.Message
      ' Errors are only echoed when Testing is set; the caller learns of them through the False
      ' return and ErrorMessage.
      If mblnTesting Then Console.WriteLine(mstrErrorMessage)
    End Try

    cnRetrieve.Close()

    Return blnReturn

  End Function

  ''' <summary>
  ''' Deletes the row for EmployeeId and returns the number of rows removed, which is 0 when nothing
  ''' matched or an error was caught.
  ''' </summary>
  Public Function Delete() As Integer

    Dim lngReturn As Integer = 0

    ''need to create a connection object
    Dim cnDelete As New SqlConnection
    ' Opened before the Try, so a connection failure is not caught here.
    With cnDelete
      .ConnectionString = mstrConnection
      .Open()
    End With

    Try

    ''setup the SQL code
    Dim strBuilder As String

    ' The fields keep their values after the delete, so a later Save with the same id finds no row
    ' and inserts a new one.
    strBuilder = "DELETE" & vbNewLine
    strBuilder &= " FROM SSDBA.M_EMPLOYEE" & vbNewLine
    strBuilder &= " WHERE EMPLOYEE_ID = " & mintEmployeeId & vbNewLine

    ''setup the command object
    Dim myCmd As New SqlCommand(strBuilder, cnDelete)

    ''perform delete
    lngReturn = myCmd.ExecuteNonQuery

    Catch ex As Exception
      ''an error occurred
      mstrErrorMessage = ex.Message
      If mblnTesting Then Console.WriteLine(mstrErrorMessage)
    End Try

    cnDelete.Close()

    Return lngReturn

  End Function

#End Region

#Region "Properties"

  ''' <summary>
  ''' Sets/gets the connection string.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  Public Property ConnectString() As String
    Get
      Return mstrConnection
    End Get
    Set(ByVal Value As String)
      mstrConnection = Value

    End Set
  End Property

  ''' <summary>
  ''' Sets/gets whether error information is written to the console during execution (for testing).
  ''' </summary>
  ''' <value>Boolean.  True indicates testing.  Default is False.</value>
  ''' <returns>Boolean.</returns>
  Public Property Testing() As Boolean
    Get
      Return mblnTesting
    End Get
    Set(ByVal Value As Boolean)
      mblnTesting = Value

    End Set
  End Property

  ''' <summary>
  ''' Sets/gets the last error message.
  ''' </summary>
  ''' <value>String.</value>
  ''' <returns>String.</returns>
  Public Property ErrorMessage() As String
    Get
      Return mstrErrorMessage
    End Get
    Set(ByVal Value As String)
      mstrErrorMessage = Value

    End Set
  End Property

  ''' <summary>
  ''' Key used by Save, Retrieve and Delete; set it before calling Retrieve or Delete.
  ''' </summary>
  Public Property EmployeeId() As Int32
    Get
      Return mintEmployeeId
    End Get
    Set(ByVal Value As Int32)
      mintEmployeeId = Value

    End Set
  End Property

  Public Property TraderLogon() As String
    Get
      Return mstrTraderLogon
    End Get
    Set(ByVal Value As String)
      mstrTraderLogon = Value

    End Set
  End Property

  ''' <summary>
  ''' A value of 0 is treated as no trader employee and saved as NULL.
  ''' </summary>
  Public Property TraderEmployeeId() As Int32
    Get
      Return mintTraderEmployeeId
    End Get
    Set(ByVal Value As Int32)
      mintTraderEmployeeId = Value

    End Set
  End Property

  Public Property Email() As String
    Get
      Return mstrEmail
    End Get
    Set(ByVal Value As String)
      mstrEmail = Value

    End Set
  End Property

  Public Property Mobile() As String
    Get
      Return mstrMobile
    End Get
    Set(ByVal Value As String)
      mstrMobile = Value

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

  Public Property FirstName() As String
    Get
      Return mstrFirstName
    End Get
    Set(ByVal Value As String)
      mstrFirstName = Value

    End Set
  End Property

  Public Property MidInit() As String
    Get
      Return mstrMidInit
    End Get
    Set(ByVal Value As String)
      mstrMidInit = Value

    End Set
  End Property

  Public Property Surname() As String
    Get
      Return mstrSurname
    End Get
    Set(ByVal Value As String)
      mstrSurname = Value

    End Set
  End Property

  Public Property Address1() As String
    Get
      Return mstrAddress1
    End Get
    Set(ByVal Value As String)
      mstrAddress1 = Value

    End Set
  End Property

  Public Property Address2() As String
    Get
      Return mstrAddress2
    End Get
    Set(ByVal Value As String)
      mstrAddress2 = Value

    End Set
  End Property

  Public Property Address3() As String
    Get
      Return mstrAddress3
    End Get
    Set(ByVal Value As String)
      mstrAddress3 = Value

    End Set
  End Property

  Public Property Posttown() As String
    Get
      Return mstrPosttown
    End Get
    Set(ByVal Value As String)
      mstrPosttown = Value

    End Set
  End Property

  Public Property County() As String
    Get
      Return mstrCounty
    End Get
    Set(ByVal Value As String)
      mstrCounty = Value

    End Set
  End Property

  Public Property Postcode() As String
    Get
      Return mstrPostcode
    End Get
    Set(ByVal Value As String)
      mstrPostcode = Value

    End Set
  End Property

  Public Property Country() As String
    Get
      Return mstrCountry
    End Get
    Set(ByVal Value As String)
      mstrCountry = Value

    End Set
  End Property

  Public Property Telephone() As String
    Get
      Return mstrTelephone
    End Get
    Set(ByVal Value As String)
      mstrTelephone = Value

    End Set
  End Property

  Public Property Salutation() As String
    Get
      Return mstrSalutation
    End Get
    Set(ByVal Value As String)
      mstrSalutation = Value

    End Set
  End Property

  ''' <summary>
  ''' Must be non-empty before Save, or the save is refused with an error message.
  ''' </summary>
  Public Property Status() As String
    Get
      Return mstrStatus
    End Get
    Set(ByVal Value As String)
      mstrStatus = Value

    End Set
  End Property

#End Region

End Class
