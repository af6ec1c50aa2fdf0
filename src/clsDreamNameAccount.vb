' Loads and saves one row of SQSDBA.M_NAMEACCOUNT, chosen by the Ledger and Account pair, through
' private fields that the public properties expose. A caller first sets DatabaseLogon, which
' supplies the connection string and the DreamVersion number. The caller then sets Ledger and
' Account before calling Retrieve or Save. Retrieve copies each non-NULL column into its field.
' Save selects the same key, then either adds a new row or edits the one it found, and writes it
' back through a command builder. Both methods catch exceptions, store the message in ErrorMessage
' and return False rather than throwing.
Imports System.Data.SqlClient


Public Class clsDreamNameAccount

    ''' <summary>
    ''' Save and Retrieve read ConnectString and DreamVersion from this logon object, so it must be
    ''' assigned through DatabaseLogon before either is called.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' Save and Retrieve only set this on failure and never clear it, so a message from an earlier
    ''' call can remain after a later success.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Ledger and Account together are the key used by both queries; Save will not insert a new row
    ''' when either is Nothing or empty.
    ''' </summary>
    Private mstrLedger As String
    Private mstrAccount As String
    Private mstrPrename As String
    Private mstrAddressname As String
    Private mstrAddress1 As String
    Private mstrAddress2 As String
    Private mstrAddress3 As String
    Private mstrPosttown As String
    Private mstrCounty As String
    Private mstrPostcode1 As String
    Private mstrPostcode2 As String
    Private mstrCountry As String
    Private mstrTelephone As String
    Private mstrFaxno As String
    Private mstrContact As String
    Private mstrSalutation As String
    Private mstrRscomment As String
    Private mstrAddressformat As String
    Private mstrUsernid As String
    ''' <summary>
    ''' Save treats the default Date value as unset and stores NULL for it.
    ''' </summary>
    Private mdtInputtime As Date
    Private mstrEmailaddress As String
    Private mstrUrl As String
    Private mstrTelephone2 As String
    Private mstrAddresstype As String
    Private mstrAddresscode As String
    Private mstrDefaultaddress As String
    ''' <summary>
    ''' Save treats zero as unset and writes 3 in its place.
    ''' </summary>
    Private mintSqsaccess As Integer
    ''' <summary>
    ''' The factor, tax and limit fields from here down are read and written only when DreamVersion
    ''' is below 305.
    ''' </summary>
    Private mstrFactorledger As String
    Private mstrFactoraccount As String
    Private mstrTaxctrycode As String
    Private mstrTaxnumber As String
    Private mdblCreditlimit As Double
    Private mdblTurnoverlimit As Double

    ''' <summary>
    ''' Writes the fields to the M_NAMEACCOUNT row keyed by Ledger and Account, inserting the row
    ''' when none exists. Returns True only when the adapter reports exactly one row affected. The
    ''' SELECT * fetch also gives SqlCommandBuilder its schema, and the builder derives the INSERT
    ''' or UPDATE from it. The table therefore needs a primary key or unique column before an UPDATE
    ''' can be generated.
    ''' </summary>
    Public Function Save() As Boolean

        ' False stays the result on every early exit, including the key checks below and any
        ' caught exception.
        Save = False
        ' The connection is declared outside the Try so that the Catch can dispose it.
        Dim cnUpdate As New SqlClient.SqlConnection
        Try
            Dim strSql As String
            cnUpdate.ConnectionString = mdl.ConnectString
            cnUpdate.Open()
            strSql = "SELECT *" & vbNewLine
            strSql = strSql & " FROM SQSDBA.M_NAMEACCOUNT" & vbNewLine
            strSql = strSql & " WHERE LEDGER = @LEDGER" & vbNewLine
            strSql = strSql & " AND ACCOUNT = @ACCOUNT"
            Dim cmInsert As New SqlClient.SqlCommand(strSql, cnUpdate)
            ' If() turns a Nothing key into an empty string so that the parameter always has a
            ' value; AddWithValue infers the SQL type from the .NET string.
            cmInsert.Parameters.AddWithValue("@LEDGER", If(mstrLedger, ""))
            cmInsert.Parameters.AddWithValue("@ACCOUNT", If(mstrAccount, ""))
            Dim daInsert As New SqlClient.SqlDataAdapter
            Dim dsInsert As New DataSet("dsInsert")
            daInsert.SelectCommand = cmInsert
            ' Fill loads zero or one rows into a table named Insert, and Update later writes
            ' changes from that same table name.
            daInsert.Fill(dsInsert, "Insert")
            Dim intResult As Integer
            Dim rwNew As DataRow
            ' The builder attaches itself to daInsert so that Update can generate INSERT and
            ' UPDATE statements from the SELECT's columns.
            Dim cbInsert As New SqlClient.SqlCommandBuilder(daInsert)
            ' The Using disposes the connection whenever this block is left, including the Exit
            ' Function paths below.
            Using cnUpdate
                ' No row for this key means an insert: the new row is added to the table first,
                ' and then its key columns are filled.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    rwNew = dsInsert.Tables(0).NewRow
                    dsInsert.Tables(0).Rows.Add(rwNew)
                    ' Primary key LEDGER
                    If mstrLedger <> "" Then
                        rwNew("LEDGER") = mstrLedger
                    Else
                        ' VB compares Nothing as equal to an empty string, so an unset Ledger also
                        ' ends Save here with False; Update is never reached, so nothing is sent.
                        mstrErrorMessage = "The property for string field Ledger cannot be null."
                        Exit Function
                    End If
                    ' Primary key ACCOUNT
                    If mstrAccount <> "" Then
                        rwNew("ACCOUNT") = mstrAccount
                    Else
                        ' Same rule for Account, which is checked only after Ledger has passed.
                        mstrErrorMessage = "The property for string field Account cannot be null."
                        Exit Function
                    End If
                Else
                    ' For an existing row, every field below overwrites its column. An empty
                    ' property on an update sets the column to NULL or to a fallback value rather
                    ' than keeping what was stored. Load the record with Retrieve first to
                    ' preserve it.
                    rwNew = dsInsert.Tables(0).Rows(0)
                End If
                ' Each optional text field follows one rule: a Nothing or empty property stores
                ' NULL, and anything else is stored as given.
                If mstrPrename <> "" Then
                    rwNew("PRENAME") = mstrPrename
                Else
                    rwNew("PRENAME") = System.DBNull.Value
                End If
                If mstrAddressname <> "" Then
                    rwNew("ADDRESSNAME") = mstrAddressname
                Else
                    rwNew("ADDRESSNAME") = System.DBNull.Value
                End If
                If mstrAddress1 <> "" Then
                    rwNew("ADDRESS1") = mstrAddress1
                Else
                    rwNew("ADDRESS1") = System.DBNull.Value
                End If
                If mstrAddress2 <> "" Then
                    rwNew("ADDRESS2") = mstrAddress2
                Else
                    rwNew("ADDRESS2") = System.DBNull.Value
                End If
                If mstrAddress3 <> "" Then
                    rwNew("ADDRESS3") = mstrAddress3
                Else
                    rwNew("ADDRESS3") = System.DBNull.Value
                End If
                If mstrPosttown <> "" Then
                    rwNew("POSTTOWN") = mstrPosttown
                Else
                    rwNew("POSTTOWN") = System.DBNull.Value
                End If
                If mstrCounty <> "" Then
                    rwNew("COUNTY") = mstrCounty
                Else
                    rwNew("COUNTY") = System.DBNull.Value
                End If
                If mstrPostcode1 <> "" Then
                    rwNew("POSTCODE1") = mstrPostcode1
                Else
                    rwNew("POSTCODE1") = System.DBNull.Value
                End If
                If mstrPostcode2 <> "" Then
                    rwNew("POSTCODE2") = mstrPostcode2
                Else
                    rwNew("POSTCODE2") = System.DBNull.Value
                End If
                If mstrCountry <> "" Then
                    rwNew("COUNTRY") = mstrCountry
                Else
                    rwNew("COUNTRY") = System.DBNull.Value
                End If
                If mstrTelephone <> "" Then
                    rwNew("TELEPHONE") = mstrTelephone
                Else
                    rwNew("TELEPHONE") = System.DBNull.Value
                End If
                If mstrFaxno <> "" Then
                    rwNew("FAXNO") = mstrFaxno
                Else
                    rwNew("FAXNO") = System.DBNull.Value
                End If
                If mstrContact <> "" Then
                    rwNew("CONTACT") = mstrContact
                Else
                    ' Some columns get a fixed fallback instead of NULL. For example, an empty
                    ' Contact is saved as The Accountant and an empty Salutation as Sirs.
                    rwNew("CONTACT") = "The Accountant"
                End If
                If mstrSalutation <> "" Then
                    rwNew("SALUTATION") = mstrSalutation
                Else
                    rwNew("SALUTATION") = "Sirs"
                End If
                If mstrRscomment <> "" Then
                    rwNew("RSCOMMENT") = mstrRscomment
                Else
                    rwNew("RSCOMMENT") = System.DBNull.Value
                End If
                ' Factor, tax and limit columns are touched only when DreamVersion is under 305.
                ' At 305 or above they are not assigned, so an update leaves their stored values
                ' as they were.
                If mdl.DreamVersion < 305 Then
                    If mstrFactorledger <> "" Then
                        rwNew("FACTORLEDGER") = mstrFactorledger
                    Else
                        rwNew("FACTORLEDGER") = System.DBNull.Value
                    End If
                    If mstrFactoraccount <> "" Then
                        rwNew("FACTORACCOUNT") = mstrFactoraccount
                    Else
                        rwNew("FACTORACCOUNT") = System.DBNull.Value
                    End If
                    If mstrTaxctrycode <> "" Then
                        rwNew("TAXCTRYCODE") = mstrTaxctrycode
                    Else
                        ' An empty tax country code is stored as the text No, not as NULL.
                        rwNew("TAXCTRYCODE") = "No"
                    End If
                    If mstrTaxnumber <> "" Then
                        rwNew("TAXNUMBER") = mstrTaxnumber
                    Else
                        rwNew("TAXNUMBER") = System.DBNull.Value
                    End If
                    ' A zero limit is written as 0, so Save never puts NULL into either limit
                    ' column.
                    If mdblCreditlimit <> 0 Then
                        rwNew("CREDITLIMIT") = mdblCreditlimit
                    Else
                        rwNew("CREDITLIMIT") = 0
                    End If
                    If mdblTurnoverlimit <> 0 Then
                        rwNew("TURNOVERLIMIT") = mdblTurnoverlimit
                    Else
                        rwNew("TURNOVERLIMIT") = 0
                    End If
                End If
                ' Address format, type, code and default flag each fall back to a fixed text, for
                ' example GB when Addressformat is empty.
                If mstrAddressformat <> "" Then
                    rwNew("ADDRESSFORMAT") = mstrAddressformat
                Else
                    rwNew("ADDRESSFORMAT") = "GB"
                End If
                If mstrUsernid <> "" Then
                    rwNew("USERNID") = mstrUsernid
                Else
                    rwNew("USERNID") = System.DBNull.Value
                End If
                ' Comparing a Date to Nothing tests for the default Date value, so an Inputtime
                ' that was never set is saved as NULL.
                If mdtInputtime <> Nothing Then
                    rwNew("INPUTTIME") = mdtInputtime
                Else
                    rwNew("INPUTTIME") = System.DBNull.Value
                End If
                If mstrEmailaddress <> "" Then
                    rwNew("EMAILADDRESS") = mstrEmailaddress
                Else
                    rwNew("EMAILADDRESS") = System.DBNull.Value
                End If
                If mstrUrl <> "" Then
                    rwNew("URL") = mstrUrl
                Else
                    rwNew("URL") = System.DBNull.Value
                End If
                If mstrTelephone2 <> "" Then
                    rwNew("TELEPHONE2") = mstrTelephone2
                Else
                    rwNew("TELEPHONE2") = System.DBNull.Value
                End If
                If mstrAddresstype <> "" Then
                    rwNew("ADDRESSTYPE") = mstrAddresstype
                Else
                    rwNew("ADDRESSTYPE") = "D"
                End If
                If mstrAddresscode <> "" Then
                    rwNew("ADDRESSCODE") = mstrAddresscode
                Else
                    rwNew("ADDRESSCODE") = "ADD1"
                End If
                If mstrDefaultaddress <> "" Then
                    rwNew("DEFAULTADDRESS") = mstrDefaultaddress
                Else
                    rwNew("DEFAULTADDRESS") = "Y"
                End If
                ' Zero counts as unset here, so Save cannot store 0 in SQSACCESS; the column
                ' receives 3 instead.
                If mintSqsaccess <> 0 Then
                    rwNew("SQSACCESS") = mintSqsaccess
                Else
                    rwNew("SQSACCESS") = 3
                End If
                ' Update runs the builder's INSERT for an added row or its UPDATE for a modified
                ' one and returns the number of rows affected; only exactly 1 counts as success.
                intResult = daInsert.Update(dsInsert, "Insert")
                If intResult = 1 Then
                    Save = True
                End If
            End Using
            daInsert = Nothing
            dsInsert = Nothing
            cnUpdate.Close()
        Catch ex As Exception
            ' Any exception, from opening the connection through to the update, ends here; its
            ' message is kept and Save returns False.
            mstrErrorMessage = ex.Message
            cnUpdate.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Loads the row keyed by Ledger and Account into the fields and returns True only when exactly
    ''' one row is found. Zero rows gives False and leaves ErrorMessage untouched. A NULL column
    ''' leaves its field unchanged, so reusing an instance can carry over values from an earlier
    ''' record. Passing True for blnUseP2View skips EMAILADDRESS, FACTORLEDGER and FACTORACCOUNT.
    ''' </summary>
    Public Function Retrieve(Optional blnUseP2View As Boolean = False) As Boolean

        Retrieve = False
        Dim cnLookup As New SqlClient.SqlConnection
        Try
            Dim strSQL As String
            cnLookup.ConnectionString = mdl.ConnectString
            cnLookup.Open()
            strSQL = "SELECT *" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_NAMEACCOUNT" & vbNewLine
            strSQL = strSQL & " WHERE LEDGER = @LEDGER" & vbNewLine
            strSQL = strSQL & " AND ACCOUNT = @ACCOUNT"
            Dim cm As New SqlClient.SqlCommand(strSQL, cnLookup)
            ' As in Save, a Nothing key is sent as an empty string.
            cm.Parameters.AddWithValue("@LEDGER", If(mstrLedger, ""))
            cm.Parameters.AddWithValue("@ACCOUNT", If(mstrAccount, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cm
            da.Fill(ds, "Lookup")
            ' Any row count other than 1 leaves every field as it was and returns False.
            If ds.Tables(0).Rows.Count = 1 Then
                Dim rw As DataRow = ds.Tables(0).Rows(0)
                ' The key columns are assigned without a NULL test, and the stored values replace
                ' the ones that were queried.
                mstrLedger = rw("LEDGER")
                mstrAccount = rw("ACCOUNT")
                ' Values reach the typed fields through implicit VB conversion. A column that will
                ' not convert throws into the outer Catch, and fields already assigned keep their
                ' new values.
                If Not rw.IsNull("PRENAME") Then
                    mstrPrename = rw("PRENAME")
                End If
                If Not rw.IsNull("ADDRESSNAME") Then
                    mstrAddressname = rw("ADDRESSNAME")
                End If
                If Not rw.IsNull("ADDRESS1") Then
                    mstrAddress1 = rw("ADDRESS1")
                End If
                If Not rw.IsNull("ADDRESS2") Then
                    mstrAddress2 = rw("ADDRESS2")
                End If
                If Not rw.IsNull("ADDRESS3") Then
                    mstrAddress3 = rw("ADDRESS3")
                End If
                If Not rw.IsNull("POSTTOWN") Then
                    mstrPosttown = rw("POSTTOWN")
                End If
                If Not rw.IsNull("COUNTY") Then
                    mstrCounty = rw("COUNTY")
                End If
                If Not rw.IsNull("POSTCODE1") Then
                    mstrPostcode1 = rw("POSTCODE1")
                End If
                If Not rw.IsNull("POSTCODE2") Then
                    mstrPostcode2 = rw("POSTCODE2")
                End If
                If Not rw.IsNull("COUNTRY") Then
                    mstrCountry = rw("COUNTRY")
                End If
                If Not rw.IsNull("TELEPHONE") Then
                    mstrTelephone = rw("TELEPHONE")
                End If
                If Not rw.IsNull("FAXNO") Then
                    mstrFaxno = rw("FAXNO")
                End If
                If Not rw.IsNull("CONTACT") Then
                    mstrContact = rw("CONTACT")
                End If
                If Not rw.IsNull("SALUTATION") Then
                    mstrSalutation = rw("SALUTATION")
                End If
                ' This is the same version gate as in Save: tax and limit columns are read only
                ' below 305.
                If mdl.DreamVersion < 305 Then
                    If Not rw.IsNull("TAXCTRYCODE") Then
                        mstrTaxctrycode = rw("TAXCTRYCODE")
                    End If
                    If Not rw.IsNull("TAXNUMBER") Then
                        mstrTaxnumber = rw("TAXNUMBER")
                    End If
                    If Not rw.IsNull("CREDITLIMIT") Then
                        mdblCreditlimit = rw("CREDITLIMIT")
                    End If
                    If Not rw.IsNull("TURNOVERLIMIT") Then
                        mdblTurnoverlimit = rw("TURNOVERLIMIT")
                    End If
                End If
                If Not rw.IsNull("DEFAULTADDRESS") Then
                    mstrDefaultaddress = rw("DEFAULTADDRESS")
                End If
                ' With blnUseP2View True, these fields keep their prior values even when the row
                ' holds data for them.
                If blnUseP2View = False Then
                    If Not rw.IsNull("EMAILADDRESS") Then
                        mstrEmailaddress = rw("EMAILADDRESS")
                    End If
                    If mdl.DreamVersion < 305 Then
                        If Not rw.IsNull("FACTORLEDGER") Then
                            mstrFactorledger = rw("FACTORLEDGER")
                        End If
                        If Not rw.IsNull("FACTORACCOUNT") Then
                            mstrFactoraccount = rw("FACTORACCOUNT")
                        End If
                    End If
                End If
                ' Exceptions in this inner block are discarded. Fields read before the failing
                ' column keep their new values, later ones keep their old values, and Retrieve
                ' still returns True.
                Try
                    If Not rw.IsNull("RSCOMMENT") Then
                        mstrRscomment = rw("RSCOMMENT")
                    End If
                    If Not rw.IsNull("USERNID") Then
                        mstrUsernid = rw("USERNID")
                    End If
                    If Not rw.IsNull("INPUTTIME") Then
                        mdtInputtime = rw("INPUTTIME")
                    End If
                    If Not rw.IsNull("URL") Then
                        mstrUrl = rw("URL")
                    End If
                    If Not rw.IsNull("TELEPHONE2") Then
                        mstrTelephone2 = rw("TELEPHONE2")
                    End If
                    If Not rw.IsNull("ADDRESSTYPE") Then
                        mstrAddresstype = rw("ADDRESSTYPE")
                    End If
                    If Not rw.IsNull("ADDRESSFORMAT") Then
                        mstrAddressformat = rw("ADDRESSFORMAT")
                    End If
                    mstrAddresscode = rw("ADDRESSCODE")
                    If Not rw.IsNull("SQSACCESS") Then
                        mintSqsaccess = rw("SQSACCESS")
                    End If
                Catch ex As Exception

                End Try
                Retrieve = True
            End If
            da = Nothing
            ds = Nothing
            ' Close runs only on the success path; after an exception the Catch disposes the
            ' connection instead.
            cnLookup.Close()
        Catch ex As Exception
            mstrErrorMessage = ex.Message
            cnLookup.Dispose()
        End Try

    End Function
    ''' <summary>
    ''' Must be assigned before Save or Retrieve; both methods read connection details and
    ''' DreamVersion from it.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property
    ''' <summary>
    ''' Written by Save and Retrieve when they fail; a caller can use the setter to clear it before
    ''' a call.
    ''' </summary>
    Public Property ErrorMessage() As String
        Get
            Return mstrErrorMessage
        End Get
        Set(ByVal value As String)
            mstrErrorMessage = value
        End Set
    End Property
    ''' <summary>
    ''' Set together with Account before Save or Retrieve; the pair selects the row.
    ''' </summary>
    Public Property Ledger() As String
        Get
            Return mstrLedger
        End Get
        Set(ByVal value As String)
            mstrLedger = value
        End Set
    End Property
    Public Property Account() As String
        Get
            Return mstrAccount
        End Get
        Set(ByVal value As String)
            mstrAccount = value
        End Set
    End Property
    Public Property Prename() As String
        Get
            Return mstrPrename
        End Get
        Set(ByVal value As String)
            mstrPrename = value
        End Set
    End Property
    Public Property Addressname() As String
        Get
            Return mstrAddressname
        End Get
        Set(ByVal value As String)
            mstrAddressname = value
        End Set
    End Property
    Public Property Address1() As String
        Get
            Return mstrAddress1
        End Get
        Set(ByVal value As String)
            mstrAddress1 = value
        End Set
    End Property
    Public Property Address2() As String
        Get
            Return mstrAddress2
        End Get
        Set(ByVal value As String)
            mstrAddress2 = value
        End Set
    End Property
    Public Property Address3() As String
        Get
            Return mstrAddress3
        End Get
        Set(ByVal value As String)
            mstrAddress3 = value
        End Set
    End Property
    Public Property Posttown() As String
        Get
            Return mstrPosttown
        End Get
        Set(ByVal value As String)
            mstrPosttown = value
        End Set
    End Property
    Public Property County() As String
        Get
            Return mstrCounty
        End Get
        Set(ByVal value As String)
            mstrCounty = value
        End Set
    End Property
    Public Property Postcode1() As String
        Get
            Return mstrPostcode1
        End Get
        Set(ByVal value As String)
            mstrPostcode1 = value
        End Set
    End Property
    Public Property Postcode2() As String
        Get
            Return mstrPostcode2
        End Get
        Set(ByVal value As String)
            mstrPostcode2 = value
        End Set
    End Property
    Public Property Country() As String
        Get
            Return mstrCountry
        End Get
        Set(ByVal value As String)
            mstrCountry = value
        End Set
    End Property
    Public Property Telephone() As String
        Get
            Return mstrTelephone
        End Get
        Set(ByVal value As String)
            mstrTelephone = value
        End Set
    End Property
    Public Property Faxno() As String
        Get
            Return mstrFaxno
        End Get
        Set(ByVal value As String)
            mstrFaxno = value
        End Set
    End Property
    ''' <summary>
    ''' Save stores an empty value as The Accountant.
    ''' </summary>
    Public Property Contact() As String
        Get
            Return mstrContact
        End Get
        Set(ByVal value As String)
            mstrContact = value
        End Set
    End Property
    ''' <summary>
    ''' Save stores an empty value as Sirs.
    ''' </summary>
    Public Property Salutation() As String
        Get
            Return mstrSalutation
        End Get
        Set(ByVal value As String)
            mstrSalutation = value
        End Set
    End Property
    Public Property Rscomment() As String
        Get
            Return mstrRscomment
        End Get
        Set(ByVal value As String)
            mstrRscomment = value
        End Set
    End Property
    ''' <summary>
    ''' Save stores an empty value as GB.
    ''' </summary>
    Public Property Addressformat() As String
        Get
            Return mstrAddressformat
        End Get
        Set(ByVal value As String)
            mstrAddressformat = value
        End Set
    End Property
    Public Property Usernid() As String
        Get
            Return mstrUsernid
        End Get
        Set(ByVal value As String)
            mstrUsernid = value
        End Set
    End Property
    ''' <summary>
    ''' Leave this at the default Date for Save to store NULL.
    ''' </summary>
    Public Property Inputtime() As Date
        Get
            Return mdtInputtime
        End Get
        Set(ByVal value As Date)
            mdtInputtime = value
        End Set
    End Property
    ''' <summary>
    ''' Retrieve does not load this when blnUseP2View is True.
    ''' </summary>
    Public Property Emailaddress() As String
        Get
            Return mstrEmailaddress
        End Get
        Set(ByVal value As String)
            mstrEmailaddress = value
        End Set
    End Property
    Public Property Url() As String
        Get
            Return mstrUrl
        End Get
        Set(ByVal value As String)
            mstrUrl = value
        End Set
    End Property
    Public Property Telephone2() As String
        Get
            Return mstrTelephone2
        End Get
        Set(ByVal value As String)
            mstrTelephone2 = value
        End Set
    End Property
    ''' <summary>
    ''' Save stores an empty value as D.
    ''' </summary>
    Public Property Addresstype() As String
        Get
            Return mstrAddresstype
        End Get
        Set(ByVal value As String)
            mstrAddresstype = value
        End Set
    End Property
    ''' <summary>
    ''' Save stores an empty value as ADD1.
    ''' </summary>
    Public Property Addresscode() As String
        Get
            Return mstrAddresscode
        End Get
        Set(ByVal value As String)
            mstrAddresscode = value
        End Set
    End Property
    ''' <summary>
    ''' Save stores an empty value as Y.
    ''' </summary>
    Public Property Defaultaddress() As String
        Get
            Return mstrDefaultaddress
        End Get
        Set(ByVal value As String)
            mstrDefaultaddress = value
        End Set
    End Property
    ''' <summary>
    ''' Save stores a value of 0 as 3.
    ''' </summary>
    Public Property Sqsaccess() As Integer
        Get
            Return mintSqsaccess
        End Get
        Set(ByVal value As Integer)
            mintSqsaccess = value
        End Set
    End Property
    ''' <summary>
    ''' Used only when DreamVersion is below 305, and Retrieve skips it when blnUseP2View is True.
    ''' </summary>
    Public Property Factorledger() As String
        Get
            Return mstrFactorledger
        End Get
        Set(ByVal value As String)
            mstrFactorledger = value
        End Set
    End Property
    Public Property Factoraccount() As String
        Get
            Return mstrFactoraccount
        End Get
        Set(ByVal value As String)
            mstrFactoraccount = value
        End Set
    End Property
    ''' <summary>
    ''' Stored only when DreamVersion is below 305; Save writes an empty value as No.
    ''' </summary>
    Public Property Taxctrycode() As String
        Get
            Return mstrTaxctrycode
        End Get
        Set(ByVal value As String)
            mstrTaxctrycode = value
        End Set
    End Property
    Public Property Taxnumber() As String
        Get
            Return mstrTaxnumber
        End Get
        Set(ByVal value As String)
            mstrTaxnumber = value
        End Set
    End Property
    ''' <summary>
    ''' Saved and loaded only when DreamVersion is below 305; Save writes zero as 0.
    ''' </summary>
    Public Property Creditlimit() As Double
        Get
            Return mdblCreditlimit
        End Get
        Set(ByVal value As Double)
            mdblCreditlimit = value
        End Set
    End Property
    Public Property Turnoverlimit() As Double
        Get
            Return mdblTurnoverlimit
        End Get
        Set(ByVal value As Double)
            mdblTurnoverlimit = value
        End Set
    End Property
End Class
