Imports FenbeNix.Net
Imports System.Data.SqlClient

'================================================================================================
' clsDatabaseLogon
'================================================================================================
' Purpose:  Handles database logon for general use:
'           Public properties set logon parameters.
'           Connect method connects to supplied database as supplied user.
'           Will call logon form or use registry.
'================================================================================================

Public Class clsDatabaseLogon
    ''' <summary>
    ''' User name sent in SQL and Access connection strings. The caller or the logon form sets it.
    ''' TryConnect replaces it with the domain user name for integrated logons and with the fixed
    ''' requisitioner account name when the requisitioner logon is used. An empty or Nothing value
    ''' gives code 1, except on integrated logons.
    ''' </summary>
    Private mstrUserName As String
    ''' <summary>
    ''' Passed unchanged to the logon form so the form can offer a change of user. Nothing in this
    ''' class reads it back.
    ''' </summary>
    Private mstrChangeUserName As String
    ''' <summary>
    ''' Passed to the logon form together with the forced database and forced server values. This
    ''' class never uses it to build a connection itself.
    ''' </summary>
    Private mstrForceUsername As String
    Private mstrForceDatabase As String
    Private mstrForceServer As String
    Private mstrDatabase As String
    Private mstrServer As String
    Private mstrWorkgroupFile As String
    ''' <summary>
    ''' Database type that picks the connection path. TryConnect recognises "MSSQL", "Oracle" and
    ''' "Access". Any other value, including an empty one the form did not fill, ends the attempt
    ''' with code 5. The form's choice is copied in only while this is empty.
    ''' </summary>
    Private mstrSystemDBMS As String
    Private mblnMultipleDBMS As Boolean
    ''' <summary>
    ''' Password for the attempt. Nothing and "" act differently: Connect returns -1 at once for
    ''' Nothing, unless one of its skip flags applies. TryConnect treats both as empty when deciding
    ''' whether to show the form. Connect may leave it re-cased after retrying a failed login.
    ''' </summary>
    Private mstrPassword As String
    ''' <summary>
    ''' Connection string built by the last TryConnect call. ExecuteSQLCommand and the
    ''' company-selection form read it, so both need a previous call that reached the
    ''' string-building step.
    ''' </summary>
    Private mstrConnectString As String
    ''' <summary>
    ''' Stays 0 unless the Dream lookup ran. ChangeCompany and the company step in TryConnect take
    ''' company data from dloDD when it is non-zero and from dloP2V when it is 0.
    ''' </summary>
    Private mintDreamVersion As Short = 0
    ''' <summary>
    ''' Version returned by the Taltavel lookup. It is compared with TaltavelVersionRequired, and it
    ''' decides whether the system type comes from dloP2V. Because it is a field, it keeps an
    ''' earlier call's value when a later TryConnect skips the lookup.
    ''' </summary>
    Private mintTaltavelVersion As Short = 0
    ''' <summary>
    ''' Version compared with TaltavelExtraVersionRequired, which is chosen per logon program. A
    ''' lower value gives code 7 unless Dream-only use is allowed.
    ''' </summary>
    Private mintTaltavelExtraVersion As Short = 0
    Private mstrCompanyCode As String = ""
    Private mstrCompanyName As String = ""
    Private mstrCompanyShortName As String = ""
    Private mstrHomeCurrency As String = ""
    Private mstrHomeCurrencyTitle As String = ""
    Private mstrHomeCurrencySymbol As String = ""
    ''' <summary>
    ''' Read and write levels are copied from the Dream user group only for logons that do not use
    ''' the requisitioner account. Otherwise they keep their previous values.
    ''' </summary>
    Private mintUserReadLevel As Short
    Private mintUserWriteLevel As Short
    Private mstrUserTitle As String
    Private mstrUserEmail As String
    Private mstrUserGroup As String
    ''' <summary>
    ''' When True, TryConnect shows the logon form even if a password is already set. As a result,
    ''' every retry Connect makes shows the form again, and the typed password replaces the re-cased
    ''' one.
    ''' </summary>
    Private mblnUseLogonForm As Boolean
    Private mstrLogonComment As String
    Private mstrLogonProgram As String
    Private mstrLogonProgramVersion As String
    Private mblnAdminUser As Boolean
    Private mblnAdminUserGroup As Boolean
    ''' <summary>
    ''' Set to True by TryConnect only when the Taltavel data reports the "Standalone" system type.
    ''' It is reset to False whenever the Taltavel version is positive.
    ''' </summary>
    Private mblnStandAlone As Boolean
    Private mblnWorkGroupFileRequired As Boolean
    Private mblnSkipIntegratedCheck As Boolean
    Private mblnMSSQLOnly As Boolean
    Private mblnUseNamedPipes As Boolean
    Private mblnTesting As Boolean = False
    Private mblnDebugging As Boolean = False
    Private mblnDebuggingAllowed As Boolean
    ''' <summary>
    ''' Only passed to the logon form to enable its integrated-logon choice. The logon mode itself
    ''' is held in mblnIntegratedLogon.
    ''' </summary>
    Private mblnIntegratedLogonAllowed As Boolean
    ''' <summary>
    ''' When True, TryConnect takes the user name from the operating system and builds an Integrated
    ''' Security string. Connect's Nothing-password check and the empty-user and empty-password
    ''' checks are then skipped.
    ''' </summary>
    Private mblnIntegratedLogon As Boolean
    ''' <summary>
    ''' Either the form sets this or TryConnect forces it when a shortcut server name is expanded.
    ''' It selects the encrypted TCP connection string, keeps the user and database names in their
    ''' typed case, and suppresses the reporting-database probe.
    ''' </summary>
    Private mblnAzureDatabase As Boolean
    Private mblnAccessOnly As Boolean
    Private mblnAccess2010Only As Boolean
    ''' <summary>
    ''' Set only for the Access user names "Administrator", "SSDBA" and "adm". It is cleared at the
    ''' start of every Access logon.
    ''' </summary>
    Private mblnAccessAdminUser As Boolean
    Private mblnUserCanMaintAccessUsers As Boolean
    ''' <summary>
    ''' Filled from the third column of the Access user query: True when the status is "A". If the
    ''' query returns no row, it keeps its previous value.
    ''' </summary>
    Private mblnUserIsActive As Boolean
    Private mstrUserLoggedOnAt As String
    ''' <summary>
    ''' When True, the existing password is also handed to the logon form. This class has no other
    ''' branch on it.
    ''' </summary>
    Private mblnChangingDatabase As Boolean
    Private mstrExistingPassword As String
    Private mstrDefServer As String
    Private mstrDefDatabase As String
    Private mstrDefWorkGroupFile As String
    ''' <summary>
    ''' When True, TryConnect skips both version checks, so codes 6 and 7 cannot occur.
    ''' </summary>
    Private mblnAllowDreamOnly As Boolean
    ''' <summary>
    ''' Forces the Taltavel lookup even when the optional connection test is off or fails.
    ''' </summary>
    Private mblnRequireTaltavel As Boolean
    ''' <summary>
    ''' Makes TryConnect treat a database with no Taltavel version as "Dream" without testing it
    ''' first.
    ''' </summary>
    Private mblnRequireDream As Boolean
    Private mblnDreamHasDUGCurrentUserTable As Boolean = False
    Private mblnDreamPermissionDenied As Boolean
    Private mstrDefaultTranType As String
    Private mstrDefaultBudgetTranType As String
    ''' <summary>
    ''' Number of companies the user group can reach. TryConnect writes it during company selection
    ''' and ChangeCompany writes it again. Only 0, 1 and more than 1 are handled differently.
    ''' </summary>
    Private mintCompanyCount As Integer
    ''' <summary>
    ''' Result of the Taltavel lookup. It is only assigned when that lookup runs, so ChangeCompany
    ''' depends on a previous TryConnect having filled it when mintDreamVersion is 0.
    ''' </summary>
    Private dloP2V As ssdlP2Data
    ''' <summary>
    ''' Result of the Dream lookup. It is assigned only when the system type resolves to "Dream".
    ''' When it is Nothing, group ID 0 is passed to the companies form.
    ''' </summary>
    Private dloDD As ssdlDreamData
    Private mcLicenceDetails As clsLicenceDetails
    Private mcTaltavelLicence As clsTaltavelLicence
    ''' <summary>
    ''' Cleared before each licence check so that an earlier success cannot carry over. It becomes
    ''' True only when CheckTaltavelLicence returns 1.
    ''' </summary>
    Private mblnLicenced As Boolean
    Private mblnTaltavel2102SpoofAddresses As Boolean
    Private mstrExcelSuffix As String
    Private mintExcelSaveFormat As Integer
    Private mblnForceAccSysOther As Boolean
    Private mblnMelvizaLogoVisible As Boolean = False
    Private mblnMELRETIXLogoVisible As Boolean = False
    Private mblnFenbenixLogoVisible As Boolean = False
    ''' <summary>
    ''' Selects the shared requisitioner account. The real person's name is then kept in
    ''' mstrReqUserName and used for the Taltavel lookup, while the connection uses the fixed
    ''' account name and password.
    ''' </summary>
    Private mblnUseReqUser As Boolean
    Private mstrReqUserName As String
    ''' <summary>
    ''' When True, Connect skips its Nothing-password check, and the logon form offers the
    ''' requisitioner option.
    ''' </summary>
    Private mblnReqUserAllowed As Boolean
    Private mblnSavePasswordAllowed As Boolean
    ''' <summary>
    ''' Cleared at the start of each TryConnect. It is filled for the silent-form error, the
    ''' no-companies case, and unmapped exceptions, so callers can show detail for codes 98 and 99.
    ''' </summary>
    Private mstrMiscErrorMessage As String
    ''' <summary>
    ''' When True, TryConnect first tests for a Taltavel connection and runs the Taltavel lookup
    ''' only if that test succeeds or mblnRequireTaltavel is set.
    ''' </summary>
    Private mblnTaltavelOptional As Boolean
    ''' <summary>
    ''' Lets an empty password through the code-2 check. It also turns the form's placeholder text
    ''' "&lt;ENTER PASSWORD&gt;", in any case, into an empty password.
    ''' </summary>
    Private mblnAllowBlankPassword As Boolean
    ''' <summary>
    ''' When True, an empty password no longer brings up the logon form. mblnUseLogonForm still
    ''' forces the form.
    ''' </summary>
    Private mblnSkipLogonScreen As Boolean
    ''' <summary>
    ''' Reset to False by every TryConnect. It becomes True only when the user can reach more than
    ''' one company.
    ''' </summary>
    Private mblnMultiCompany As Boolean
    ''' <summary>
    ''' When True, TryConnect blanks the stored default company for this database (unless registry
    ''' writes are skipped) and then acts as if nothing was stored.
    ''' </summary>
    Private mblnClearDefs As Boolean
    ''' <summary>
    ''' Indexed by genSettingsKeys. Only the connection entry is read here. When it is non-empty,
    ''' that key under HKCU replaces the per-program settings store for the default company.
    ''' </summary>
    Private mstrRegistryKeys(3) As String
    ''' <summary>
    ''' Element 2 is used as the caption of every message box here and is passed to the forms, so
    ''' any array assigned must have at least three elements.
    ''' </summary>
    Private mstrAppAndVersion(4) As String
    Private mstrAppVersion(4) As String
    Private mstrErrorLogFile As String
    Private mstrDebugLogFile As String
    Private mstrProdUserBarcode As String
    Private mcFenbeNixUserGroup As clsFenbeNixUserGroup
    Private mblnMELRETIXDatabase As Boolean
    Private mblnSkipDatabase As Boolean
    Private mblnQuameliaDatabaseExists As Boolean = False
    Private mblnReportingSystemPresent As Boolean = False
    ''' <summary>
    ''' First word of the logon program name, worked out after the form step. It is used in the
    ''' texts for codes 6 and 25.
    ''' </summary>
    Private mstrLogonProgramShort As String
    ''' <summary>
    ''' Passed to CheckTaltavelLicence during TryConnect; it is supplied once through the
    ''' constructor.
    ''' </summary>
    Private mblnSilentLicenceCheck As Boolean

    ''' <summary>
    ''' Values 0, 1 and 2 index mstrRegistryKeys; only strKeyConnection is used in this class.
    ''' </summary>
    Private Enum genSettingsKeys
        strKeyConnection
        strKeySettings
        strKeyForms
    End Enum

    ''' <summary>
    ''' Parameterised constructor
    ''' </summary>
    Public Sub New(ByVal blnSilentLicenceCheck As Boolean)

        ' The silent-licence flag is the only value the constructor takes. Every other setting has
        ' to be assigned through properties before Connect is called.
        MyBase.New()

        mblnSilentLicenceCheck = blnSilentLicenceCheck

    End Sub

    ''' <summary>
    ''' Wraps TryConnect with two retries when the login is rejected (codes 21 and 24), so a
    ''' password typed in the wrong case can still succeed. It returns 0 on success, -1 when
    ''' cancelled or when no password was given, or the failure code of the last attempt;
    ''' ShowConnectError and ConnectionErrorMessage turn these codes into text.
    ''' </summary>
    Public Function Connect(Optional ByVal blnSilent As Boolean = False, Optional ByVal blnLogonAsSA As Boolean = False, Optional ByVal blnSkipReg As Boolean = False, Optional ByVal blnSeafood As Boolean = False, Optional ByVal blnPhoenix As Boolean = False) As Short

        'DESCRIPTION: Connect to specified database as specified user.
        'USED BY: Any program using a database.
        'RETURN TYPE:   Integer - value is 0 if connected, -1 if not connected, otherwise an error code
        'PARAMETERS:
        'blnSilent - Boolean - True to connect silently: define all object variables before call and do not show form for this call
        'CALLS FUNCTIONS: TryConnect() - uses parameters set in MemberVars
        'CALLED FROM PROGRAMS: - any program that needs to connect to a database
        'CALLED METHODS: clsDabaseLogon.Connect()

        Dim intConnect As Integer = 0

        ' This early exit applies only when requisitioner logons are not allowed, the integrated
        ' check is not skipped, and integrated logon is off. An empty string is not Nothing, so a
        ' password of "" reaches TryConnect, where it can bring up the logon form.
        If Not mblnReqUserAllowed Then
            If Not mblnSkipIntegratedCheck Then
                If Not mblnIntegratedLogon Then
                    If mstrPassword Is Nothing Then
                        intConnect = -1
                        Return intConnect
                    End If
                End If
            End If
        End If

        ' The first attempt uses the password exactly as supplied or typed.
        intConnect = Me.TryConnect(blnSilent, blnLogonAsSA, blnSkipReg, blnSeafood, blnPhoenix)

        If intConnect = -1 Then
            Return intConnect
        Else

            ' Only codes 21 (server login failed) and 24 (Access account or password rejected)
            ' lead to a retry. All other codes are returned unchanged.
            Select Case intConnect
                Case 21, 24
                    ' The If operator turns Nothing into "" before upper-casing. Example: "Secret"
                    ' is tried as "SECRET" and, if that also fails, as "secret". The re-cased
                    ' value stays in mstrPassword afterwards.
                    mstrPassword = If(mstrPassword, "").ToUpper
                    intConnect = Me.TryConnect(blnSilent, blnLogonAsSA, blnSkipReg, blnSeafood, blnPhoenix)
                    If intConnect = -1 Then
                        Return intConnect
                    Else

                        Select Case intConnect
                            Case 21, 24
                                ' No null guard is needed here, because the first retry has
                                ' already set a non-Nothing value.
                                mstrPassword = mstrPassword.ToLower
                                intConnect = Me.TryConnect(blnSilent, blnLogonAsSA, blnSkipReg, blnSeafood, blnPhoenix)
                        End Select

                    End If
            End Select

        End If

        ' Returns whichever code the last attempt produced, so a success on either retry comes
        ' back as 0.
        Return intConnect

    End Function
    ''' <summary>
    ''' Shows a message box for each known code from Connect, captioned with element 2 of
    ''' AppAndVersion. It returns True only for the version codes 6 and 7 when the user answers Yes
    ''' to trying another database. Codes it does not list, such as 0, -1 and 33, show nothing and
    ''' return False.
    ''' </summary>
    Public Function ShowConnectError(ByVal shtCode As Short, ByVal mstrAppTitle As String, ByVal strShortTitle As String) As Boolean
        'DESCRIPTION: Returns a meaningful message if the TryConnect return values is not zero.
        'Returns True if the error is that database version is different - asks if user wants to try again.
        'RETURN TYPE:   Boolean 
        'PARAMETERS: mstrAppTitle: string set to App.ProductName 
        '            shtCode: Long holding ConnectCode error from Connect()
        'USED BY: Any program using a database.
        'CALLS FUNCTIONS - none
        'CALLED FROM PROGRAMS: - any program that needs to connect to a database
        'CALLED METHODS: clsDabaseLogon.Connect()

        Dim blnTry As Boolean = False

        ' strShortTitle fills the text for codes 6 and 25, and mstrAppTitle fills the text for
        ' code 7. These texts therefore follow the caller's wording, not mstrLogonProgramShort.
        Select Case shtCode

            Case 1
                System.Windows.Forms.MessageBox.Show("Can't connect to specified database - no user name specified!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 2
                System.Windows.Forms.MessageBox.Show("Can't Connect - no password specified!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 3
                System.Windows.Forms.MessageBox.Show("Can't connect to specified database - no database specified!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 4
                System.Windows.Forms.MessageBox.Show("Can't connect to specified database - no server specified!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 5
                System.Windows.Forms.MessageBox.Show("Can't connect to specified database - no server type specified!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 6
                ' Yes sets blnTry so the caller can start a new logon against another database. No
                ' leaves it False.
                If System.Windows.Forms.MessageBox.Show("Can't connect to specified database - " & strShortTitle & " version is lower than the required version." & vbNewLine & "Do you want to try a different database?", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    blnTry = True
                End If

            Case 7
                If System.Windows.Forms.MessageBox.Show("Can't connect to specified database - " & mstrAppTitle & " version is lower than the required version." & vbNewLine & "Do you want to try a different database?", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.YesNo, Windows.Forms.MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes Then
                    blnTry = True
                End If

            ' Codes 21 to 24 come from the exception messages that TryConnect matches, after
            ' Connect has already retried codes 21 and 24 with the re-cased passwords.
            Case 21
                System.Windows.Forms.MessageBox.Show("Your login failed - please correct the username and password then try again.", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 22
                System.Windows.Forms.MessageBox.Show("Invalid database - please correct the database name then try again.", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 23
                System.Windows.Forms.MessageBox.Show("Invalid server - please correct the server name then try again.", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 24
                System.Windows.Forms.MessageBox.Show("Can't connect - Incorrect user name or password entered!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 25
                System.Windows.Forms.MessageBox.Show("You must be set up as a user of " & strShortTitle & " to use this program!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 26
                System.Windows.Forms.MessageBox.Show("You must be set up as a user of Dream to use this program!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            ' Codes 31 and 32 come from CheckTableBasedCredentials. The check returns 31 when no
            ' user row matches the name and 32 on a password mismatch or any error.
            Case 31
                System.Windows.Forms.MessageBox.Show("Can't connect - Incorrect database entered!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            Case 32
                System.Windows.Forms.MessageBox.Show("Can't connect - Incorrect server entered!", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

            ' TryConnect has already shown its own message box for this code, unless the call was
            ' silent, so showing a second box would duplicate it.
            Case 98
                ' Error dealt with elsewhere in calling code. Don't show message, don't retry.

            Case 99
                System.Windows.Forms.MessageBox.Show("Can't connect - Unexpected error.", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)

        End Select

        ' False unless the user asked to retry after a version failure.
        Return blnTry

    End Function
    ''' <summary>
    ''' Lets the user pick a company again after a successful connect. It uses the data object
    ''' chosen by mintDreamVersion, so dloDD or dloP2V must already have been filled by TryConnect.
    ''' It updates the company and currency fields and returns True only when the companies form
    ''' comes back with a non-empty company code.
    ''' </summary>
    Public Function ChangeCompany() As Boolean
        'DESCRIPTION: lets the user change the company in use.
        'RETURN TYPE:   bln - true if company is changed succesfully, false otherwise
        'PARAMETERS: None

        Dim blnCompanyChanged As Boolean = False
        Dim intCompanyCount As Short

        'Find out how many companies the user can access
        If mintDreamVersion <> 0 Then
            ' Dream data takes priority whenever a Dream version was found. This is the same
            ' choice TryConnect makes during company selection.
            intCompanyCount = dloDD.UserGroupCompanyCount
        Else
            intCompanyCount = dloP2V.UserGroupCompanyCount
        End If
        ' The count is stored before branching, so CompanyCount matches the latest check even when
        ' there are no companies.
        mintCompanyCount = intCompanyCount

        'If no company count - abort
        If intCompanyCount = 0 Then
            ' This branch only shows the message and returns False. Ending the application is left
            ' to the caller.
            System.Windows.Forms.MessageBox.Show("You haven't got access to any of the defined companies! Application will terminate.", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
            'If count is 1, default to that company
        ElseIf intCompanyCount = 1 Then

            ' With exactly one company, no form is shown and its values are copied straight in.
            ' blnCompanyChanged stays False in this branch even though the fields change.
            If mintDreamVersion <> 0 Then
                mstrCompanyCode = dloDD.CompanyCode
                mstrCompanyName = dloDD.CompanyName
                mstrHomeCurrency = dloDD.HomeCurrency
                mstrHomeCurrencyTitle = dloDD.HomeCurrencyTitle
                mstrHomeCurrencySymbol = dloDD.HomeCurrencySymbol
            Else
                mstrCompanyCode = dloP2V.CompanyCode
                mstrCompanyName = dloP2V.CompanyName
                mstrHomeCurrency = dloP2V.HomeCurrency
                mstrHomeCurrencyTitle = dloP2V.HomeCurrencyTitle
                mstrHomeCurrencySymbol = dloP2V.HomeCurrencySymbol
            End If
            ' A single company has no separate short name, so the full name is used.
            mstrCompanyShortName = mstrCompanyName

        Else
            ' If Company Count >1 then let user choose company to use 
            Dim cssdlCompany As ssdlCompany
            Dim intGroupId As Integer

            ' Group ID 0 is passed when no Dream lookup ran in this session.
            If dloDD Is Nothing Then
                intGroupId = 0
            Else
                intGroupId = dloDD.GroupID
            End If

            ' The form receives the live connection string and registry keys. Whatever it returns
            ' overwrites all six company fields, including with empty values.
            cssdlCompany = clsCommonForms.ShowCompaniesForm(mstrConnectString, mstrLogonProgram, mstrAppAndVersion(2), mstrDatabase, mstrUserGroup, mintDreamVersion, mstrRegistryKeys, mblnFenbenixLogoVisible, False, mblnMELRETIXDatabase, intGroupId)

            mstrCompanyCode = cssdlCompany.CompanyCode
            mstrCompanyName = cssdlCompany.CompanyName
            mstrCompanyShortName = cssdlCompany.CompanyShortName
            mstrHomeCurrency = cssdlCompany.HomeCurrency
            mstrHomeCurrencyTitle = cssdlCompany.HomeCurrencyTitle
            mstrHomeCurrencySymbol = cssdlCompany.HomeCurrencySymbol
            ' An empty company code from the form counts as no change.
            If Not mstrCompanyCode = "" Then
                blnCompanyChanged = True
            End If


        End If

        Return blnCompanyChanged

    End Function

    ''' <summary>
    ''' Checks a user against the TblSystemUsers table over an already open connection. It returns 0
    ''' when the decrypted stored password equals the supplied one, 31 when no row has that user
    ''' name, and 32 when the password differs or any error occurs. TryConnect uses it only for the
    ''' "Results Processor" program.
    ''' </summary>
    Private Function CheckTableBasedCredentials(ByVal cn As SqlConnection, ByVal strUserName As String, ByVal strPassword As String) As Integer
        Dim intCheck As Integer = 0
        Dim strSQL As String = ""

        Try
            strSQL = "SELECT * FROM TblSystemUsers" & vbNewLine
            strSQL = strSQL & " WHERE UserName = @UserName" & vbNewLine

            Dim command As SqlCommand = New SqlCommand(strSQL, cn)
            ' The user name is sent as a parameter, and Nothing is replaced by "" so the parameter
            ' always has a value.
            command.Parameters.AddWithValue("@UserName", If(strUserName, ""))

            Dim da As New SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            Dim dr As DataRow

            da.SelectCommand = command

            'Fill the DataSet.
            da.Fill(ds, "Lookup")

            ' Only the first row is checked. If the name appears more than once, later rows are
            ' ignored.
            If ds.Tables(0).Rows.Count = 0 Then
                intCheck = 31
            Else
                dr = ds.Tables(0).Rows(0)
                ' The stored UserPassword is decrypted with ssStrings.ssDecrypt and compared with
                ' the supplied password exactly as passed. Because Connect re-cases the password
                ' only for codes 21 and 24, a code-32 mismatch is not retried.
                Dim strDecrypt As String = ssStrings.ssDecrypt(dr.Item("UserPassword"))
                If Not strPassword = strDecrypt Then
                    intCheck = 32
                End If
            End If

            da = Nothing
            ds = Nothing

        Catch ex As Exception
            ' Any failure counts as a password mismatch, including a missing table or a failed
            ' decryption, so the caller cannot tell it apart from a wrong password.
            intCheck = 32
        End Try

        Return intCheck

    End Function

    ''' <summary>
    ''' Builds a separate SQL Server connection string for the same server and database as the
    ''' current logon, using a hidden password from ssDatabaseServices. It returns "" for any DBMS
    ''' other than "MSSQL", so callers need to check for an empty result.
    ''' </summary>
    Public Function GetDreamInternalConnectString() As String
        Dim strDreamConnect As String = ""
        Dim strUserId As String = ""

        If mstrSystemDBMS = "MSSQL" Then
            ' The "SQSUPD" user ID is set only for Dream versions 304 and above. Below 304, the
            ' string is still built with an empty User Id.
            If mintDreamVersion >= 304 Then
                strUserId = "SQSUPD"
            End If
            strDreamConnect = "Data Source=" & mstrServer & ";" & "Initial Catalog=" & mstrDatabase & ";" & "User Id=" & strUserId & ";" & "Password=" & ssDatabaseServices.ssGetDreamHiddenPassword() & ";"
        End If

        Return strDreamConnect

    End Function

    ''' <summary>
    ''' Runs one non-query command on a new connection opened from mstrConnectString and returns
    ''' True on success. It needs a previous successful connect for the connection string. Any
    ''' error, whether opening or executing, shows the command text and the error message in a box
    ''' and returns False.
    ''' </summary>
    Public Function ExecuteSQLCommand(ByVal strCommandText As String) As Boolean
        Dim blnOK As Boolean = False
        Dim mcnSQL As SqlConnection

        Try
            mcnSQL = New SqlConnection
            ' Each call opens its own connection. Nothing is shared with TryConnect's connection.
            mcnSQL.ConnectionString = mstrConnectString
            mcnSQL.Open()

            Dim sqlComm As New SqlCommand(strCommandText, mcnSQL)
            ' The affected-row count is discarded; success only means no exception was thrown.
            sqlComm.ExecuteNonQuery()
            mcnSQL.Close()
            blnOK = True

        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("An error occurred running a system-level update:" & vbNewLine & "'" & strCommandText & "'" & vbNewLine & ex.Message, mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
        End Try

        mcnSQL = Nothing

        Return blnOK

    End Function

    ''' <summary>
    ''' Does one logon attempt and returns a code. Steps: it may show the logon form; it checks
    ''' user, password, database and server (codes 1 to 5); it builds a connection string for the
    ''' DBMS and program; it opens the database and reads user rights or product data; it checks
    ''' versions (6, 7) and membership (25, 26, 33); it picks a company (98, or -1 if the form is
    ''' cancelled); it probes the reporting database; and it maps exceptions to codes 21 to 24, 98
    ''' or 99. 0 means success.
    ''' </summary>
    Private Function TryConnect(Optional ByVal blnSilent As Boolean = False, Optional ByVal blnLogonAsSA As Boolean = False, Optional ByVal blnSkipReg As Boolean = False, Optional ByVal blnSeafood As Boolean = False, Optional ByVal blnPhoenix As Boolean = False) As Short
        Dim blnTaltavelConnected As Boolean
        Dim blnReqUserAccepted As Boolean
        Dim intConnect As Integer = 0
        Dim strSQL As String = ""
        Dim intCount As Short
        Dim mcnSQL As SqlConnection
        Dim ocnAcc As OleDb.OleDbConnection
        Dim adpLogon As OleDb.OleDbDataAdapter
        Dim dtsLogon As DataSet
        Dim drwLogon As DataRow
        Dim strSystemType As String
        Dim ocmLogon As OleDb.OleDbCommand
        Dim strLookup As String = ""

        ' The result, the multi-company flag and the detail message are reset so nothing carries
        ' over from an earlier attempt.
        intConnect = 0
        mblnMultiCompany = False
        mstrMiscErrorMessage = ""

        Try

            'If no password show the form.
            If (mstrPassword = "" And Not mblnSkipLogonScreen) Or mblnUseLogonForm Then
                'set up a logonform object
                Dim frmLogonName As New frmLogon

                'Need to set new psuedo-properties here
                frmLogonName.LogonProgram = mstrLogonProgram
                frmLogonName.LogonProgramVersion = mstrLogonProgramVersion
                frmLogonName.FormComment = mstrLogonComment
                frmLogonName.WorkGroupFileRequired = mblnWorkGroupFileRequired
                frmLogonName.MultipleDBMS = mblnMultipleDBMS
                frmLogonName.MSSQLOnly = mblnMSSQLOnly
                frmLogonName.AccessOnly = mblnAccessOnly
                frmLogonName.Access2010Only = mblnAccess2010Only
                frmLogonName.MelvizaLogoVisible = mblnMelvizaLogoVisible
                frmLogonName.MELRETIXLogoVisible = mblnMELRETIXLogoVisible
                frmLogonName.FenbenixLogoVisible = mblnFenbenixLogoVisible
                frmLogonName.ChangingDatabase = mblnChangingDatabase
                ' The existing password is passed only when changing database, so the form sees it
                ' only in that mode.
                If mblnChangingDatabase Then
                    frmLogonName.ExistingPassword = mstrExistingPassword
                End If
                frmLogonName.ChangeUserName = mstrChangeUserName
                frmLogonName.ForceUsername = mstrForceUsername
                frmLogonName.ForceDatabase = mstrForceDatabase
                frmLogonName.ForceServer = mstrForceServer
                frmLogonName.DefServer = mstrDefServer
                frmLogonName.DefDatabase = mstrDefDatabase
                frmLogonName.DefWorkGroupFile = mstrDefWorkGroupFile
                frmLogonName.AppAndVersion = mstrAppAndVersion(2)
                frmLogonName.ReqUserAllowed = mblnReqUserAllowed
                frmLogonName.SavePasswordAllowed = mblnSavePasswordAllowed
                frmLogonName.IntegratedLogonAllowed = mblnIntegratedLogonAllowed
                frmLogonName.DebuggingAllowed = mblnDebuggingAllowed
                frmLogonName.MELRETIXLogonAllowed = mblnMELRETIXDatabase
                frmLogonName.SkipDatabaseAllowed = mblnSkipDatabase

                ' Silent mode cannot show a form. Such a call ends with code 99 and a detail
                ' message before any connection is tried.
                If blnSilent Then
                    ' Trying to invoke a form in Silent mode makes no sense!
                    mstrMiscErrorMessage = "Trying to invoke logon form in silent mode!"
                    TryConnect = 99
                    Exit Function
                Else
                    'Show the form
                    If frmLogonName.ShowDialog = System.Windows.Forms.DialogResult.OK Then
                        'The users properties are already set in the calling method so we only need to assign
                        'the protected ones here

                        'read the system type
                        If mstrSystemDBMS = "" Then
                            mstrSystemDBMS = frmLogonName.SystemDBMS
                        End If

                        ' Access logons keep the user name and file path exactly as typed, and
                        ' they skip the requisitioner, integrated and named-pipe choices.
                        If mstrSystemDBMS = "Access" Then
                            mstrUserName = frmLogonName.txtUserName.Text
                            mstrDatabase = frmLogonName.txtDatabase.Text
                        Else
                            mblnUseReqUser = frmLogonName.UseReqUser
                            mblnIntegratedLogon = frmLogonName.IntegratedLogon
                            mblnAzureDatabase = frmLogonName.AzureDatabase
                            mblnUseNamedPipes = frmLogonName.UseNamedPipes

                            ' The requisitioner option keeps the typed name, upper-cased, as the
                            ' requisitioner name and connects with the fixed account name.
                            ' blnReqUserAccepted stops the later requisitioner block from
                            ' overwriting that name with the account name.
                            If mblnUseReqUser Then
                                mstrUserName = "REQUISITIONER"
                                mstrReqUserName = frmLogonName.txtUserName.Text.ToUpper
                                blnReqUserAccepted = True
                            ElseIf mblnIntegratedLogon Then
                                ' With integrated logon, the form's user name box is ignored and
                                ' the Windows domain user name is used.
                                mstrUserName = ssOpSysServices.GetDomainUserName()
                            ElseIf mblnAzureDatabase Then
                                ' Cloud logons keep the user name and database in their typed
                                ' case, while other SQL logons upper-case them. Example: "jsmith"
                                ' becomes "JSMITH" for a local server.
                                mstrUserName = frmLogonName.txtUserName.Text
                            Else
                                mstrUserName = frmLogonName.txtUserName.Text.ToUpper
                            End If

                            If mblnAzureDatabase Then
                                mstrDatabase = frmLogonName.txtDatabase.Text
                            Else
                                mstrDatabase = frmLogonName.txtDatabase.Text.ToUpper
                            End If

                        End If

                        ' The server name is upper-cased on every form path, Access included. The
                        ' shortcut comparison below uses ToUpper as well.
                        mstrServer = frmLogonName.txtServer.Text.ToUpper
                        mstrPassword = frmLogonName.txtPassword.Text

                        ' Treats the form's prompt text as a deliberately empty password, but only
                        ' when blank passwords are allowed.
                        If mblnAllowBlankPassword Then
                            If mstrPassword.ToUpper = "<ENTER PASSWORD>" Then
                                mstrPassword = ""
                            End If
                        End If

                        mstrWorkgroupFile = frmLogonName.txtAccessMDW.Text
                        mblnTesting = frmLogonName.chkTestMode.Checked
                        mblnDebugging = frmLogonName.chkDebugMode.Checked
                    Else
                        ' Cancelling the form returns -1, which Connect passes straight back
                        ' without retrying.
                        TryConnect = -1
                        Exit Function
                    End If

                    frmLogonName = Nothing
                End If
            ElseIf mblnIntegratedLogon Then
                mstrUserName = ssOpSysServices.GetDomainUserName()
            End If

            'Get details
            If Not mblnIntegratedLogon Then
                If mstrUserName = "" Then
                    intConnect = 1
                    TryConnect = intConnect
                    Exit Function
                End If
            End If

            ' For these programs, the two shortcut server names are expanded to full server names
            ' and cloud mode is switched on. The comparison ignores case.
            Select Case mstrLogonProgram
                Case "Phoenix Trader",
                     "Phoenix Profit Calculator",
                     "FenbeNix",
                     "FenbeNix Data Mining",
                     "Taltavel Extra",
                     "Data Mining 3"
                    If mstrServer.ToUpper = clsPhoenixConstants.ServerNameShortcutLive.ToUpper Then
                        mstrServer = clsPhoenixConstants.ServerNameLive
                        mblnAzureDatabase = True
                    End If
                    If mstrServer.ToUpper = clsPhoenixConstants.ServerNameShortcutDev.ToUpper Then
                        mstrServer = clsPhoenixConstants.ServerNameDev
                        mblnAzureDatabase = True
                    End If
            End Select

            ' Worked out after the form step so it follows any change to the program name; only
            ' the code 6 and 25 messages use it.
            mstrLogonProgramShort = ssStrings.ssLeftOfChar(mstrLogonProgram, " ")

            'Check for password entered.
            If mstrSystemDBMS <> "Access" Then

                If Not mblnAllowBlankPassword Then
                    If Not mblnUseReqUser Then
                        If Not mblnIntegratedLogon Then
                            If mstrPassword = "" Then
                                intConnect = 2
                                TryConnect = intConnect
                                Exit Function
                            End If
                        End If
                    End If
                End If
            End If

            'Check for database entered.
            If mstrDatabase = "" Then
                intConnect = 3
                TryConnect = intConnect
                Exit Function
            End If
            'Check for server entered.
            If mstrSystemDBMS = "Access" Then
                If mblnWorkGroupFileRequired Then
                    If mstrWorkgroupFile = "" Then
                        intConnect = 4
                        TryConnect = intConnect
                        Exit Function
                    End If
                End If
            Else
                If mstrServer = "" Then
                    intConnect = 4
                    TryConnect = intConnect
                    Exit Function
                End If
            End If

            'Define the connection string
            If mstrSystemDBMS = "MSSQL" Then
                ' The "Results Processor" program connects through one of two fixed SQL accounts.
                ' The user name only chooses which one: "SSDBA" and "Administrator" get the admin
                ' account, and the exact name "Admin" leaves the string empty. The user's own
                ' password is checked later against TblSystemUsers.
                If mstrLogonProgram = "Results Processor" Then
                    Select Case mstrUserName
                        Case "SSDBA", "Administrator", "Admin"
                            If mstrUserName = "Admin" Then
                                mstrConnectString = ""
                            Else
                                mstrConnectString = "Data Source=" & _
                                                 mstrServer & _
                                                 ";Initial Catalog=" & _
                                                 mstrDatabase & _
                                                 ";User Id=" & _
                                                 "AWadmin" & _
                                                 ";Password=" & _
                                                 "<RESULTS_ADMIN_PASSWORD>" & _
                                                 ";"
                            End If
                        Case Else
                            mstrConnectString = "Data Source=" & _
                                             mstrServer & _
                                             ";Initial Catalog=" & _
                                             mstrDatabase & _
                                             ";User Id=" & _
                                             "AWuser" & _
                                             ";Password=" & _
                                             "<RESULTS_USER_PASSWORD>" & _
                                             ";"
                    End Select

                Else
                    ' This program uses a plain SQL login string with none of the named-pipe,
                    ' test-mode or application-name additions below.
                    If mstrLogonProgram = "F1 Management Reports" Then
                        mstrConnectString = "Data Source=" & _
                                            mstrServer & _
                                            ";Initial Catalog=" & _
                                            mstrDatabase & _
                                            ";User Id=" & _
                                            mstrUserName & _
                                            ";Password=" & _
                                            mstrPassword & _
                                            ";"

                    Else
                        ' A requisitioner flag set by the caller, with no form, moves the supplied
                        ' user name into the requisitioner name. The account password is chosen by
                        ' whether the database is in the cloud, and it replaces mstrPassword.
                        If mblnUseReqUser Then
                            If Not blnReqUserAccepted Then
                                mstrReqUserName = mstrUserName
                                mstrUserName = "REQUISITIONER"
                            End If

                            If mblnAzureDatabase Then
                                mstrPassword = "<REQUISITIONER_AZURE_PASSWORD>"
                            Else
                                mstrPassword = "<REQUISITIONER_PASSWORD>"
                            End If

                        End If

                        If mblnAzureDatabase Then
                            If mblnForceAccSysOther Then
                                mstrConnectString = "Server=tcp:" & mstrServer.ToLower & ".database.windows.net,1433;Database=" & mstrDatabase & ";User ID=" & mstrUserName & ";Password=" & mstrPassword & ";Trusted_Connection=False;Encrypt=True;"
                            Else
                                mstrConnectString = "Server=tcp:" & mstrServer.ToLower & ".database.windows.net,1433;Database=" & mstrDatabase & ";User ID=" & mstrUserName & "@" & mstrServer.ToLower & ".database.windows.net;Password=" & mstrPassword & ";Trusted_Connection=False;Encrypt=True;"
                            End If
                        Else
                            ' Integrated security sends no user name or password. The domain user
                            ' name set earlier is used only for the data lookups that follow.
                            If mblnIntegratedLogon Then
                                mstrConnectString = "Data Source=" & _
                                                    mstrServer & _
                                                    ";Initial Catalog=" & _
                                                    mstrDatabase & _
                                                    ";" & _
                                                    "Persist Security Info=False;Integrated Security=True;"
                            Else
                                mstrConnectString = "Data Source=" & _
                                                    mstrServer & _
                                                    ";Initial Catalog=" & _
                                                    mstrDatabase & _
                                                    ";User Id=" & _
                                                    mstrUserName & _
                                                    ";Password=" & _
                                                    mstrPassword & _
                                                    ";"
                            End If

                            ' "dbnmpntw" is the SQL Server named-pipes network library, so this
                            ' addition moves the connection off TCP.
                            If mblnUseNamedPipes Then
                                mstrConnectString &= "Network Library=dbnmpntw;"
                            End If

                            ' Transparent network IP resolution is turned off only when the
                            ' library reports that test or pseudo-test mode is allowed.
                            If FenbeNix.Net.ssTesting.AllowTestMode Or FenbeNix.Net.ssTesting.AllowPseudoTestMode Then
                                mstrConnectString &= "TransparentNetworkIPResolution=False;"
                            End If

                            ' The logon program name is added as the application name, so sessions
                            ' on the server can be traced to the program.
                            mstrConnectString &= "Application Name=" & mstrLogonProgram & ";"
                        End If
                    End If
                End If
            ElseIf mstrSystemDBMS = "Oracle" Then
                ' Oracle uses the same key-value layout as a plain SQL login string. It is still
                ' opened through SqlConnection below.
                mstrConnectString = "Data Source=" & _
                                    mstrServer & _
                                    ";Initial Catalog=" & _
                                    mstrDatabase & _
                                    ";User Id=" & _
                                    mstrUserName & _
                                    ";Password=" & _
                                    mstrPassword & _
                                    ";"
            ElseIf mstrSystemDBMS = "Access" Then
                ' Access2010Only selects the ACE provider and never adds a workgroup file.
                ' Otherwise the Jet provider is used, and the workgroup file is added when
                ' required. "SystemUser" always connects as Admin with an empty password.
                If mblnAccess2010Only Then
                    If mstrUserName = "SystemUser" Then
                        mstrConnectString = "Provider=" & _
                                            "Microsoft.ACE.OLEDB.12.0" & _
                                            ";Data Source=" & _
                                            mstrDatabase & _
                                            ";User Id=" & _
                                            "Admin" & _
                                            ";Password=" & _
                                            ";"
                    Else
                        mstrConnectString = "Provider=" & _
                                            "Microsoft.ACE.OLEDB.12.0" & _
                                            ";Data Source=" & _
                                            mstrDatabase & _
                                            ";User Id=" & _
                                            mstrUserName & _
                                            ";Password=" & _
                                            mstrPassword & _
                                            ";"
                    End If
                Else
                    If mstrUserName = "SystemUser" Then
                        mstrConnectString = "Provider=" & _
                                            "Microsoft.Jet.OLEDB.4.0" & _
                                            ";Data Source=" & _
                                            mstrDatabase & _
                                            ";User Id=" & _
                                            "Admin" & _
                                            ";Password=" & _
                                            ";"
                    Else
                        mstrConnectString = "Provider=" & _
                                            "Microsoft.Jet.OLEDB.4.0" & _
                                            ";Data Source=" & _
                                            mstrDatabase & _
                                            ";User Id=" & _
                                            mstrUserName & _
                                            ";Password=" & _
                                            mstrPassword & _
                                            ";"
                    End If
                    If mblnWorkGroupFileRequired Then
                        mstrConnectString = mstrConnectString & _
                                            "Jet OLEDB:System database=" & _
                                            mstrWorkgroupFile & _
                                            ";"
                    End If
                End If
            Else
                ' Reached for any DBMS other than "MSSQL", "Oracle" or "Access", including an
                ' empty value after a silent call.
                intConnect = 5
                TryConnect = intConnect
                Exit Function
            End If

            'Now try to connect using the specified details.
            'Get the users credentials from the dbase.
            If mstrSystemDBMS = "Access" Then
                ' Only the three admin names set the flag. The "SystemUser", "Admin" and other
                ' cases deliberately do nothing.
                mblnAccessAdminUser = False
                Select Case mstrUserName
                    Case "Administrator", "SSDBA", "adm"
                        mblnAccessAdminUser = True
                    Case "SystemUser"
                    Case "Admin"
                    Case Else

                End Select

                ' "SystemUser" skips the user-rights query, so the three Access rights fields keep
                ' their previous values.
                If mstrUserName <> "SystemUser" Then
                    'don't need to run this for root level sysmsgs

                    ocmLogon = New OleDb.OleDbCommand
                    ocnAcc = New OleDb.OleDbConnection
                    adpLogon = New OleDb.OleDbDataAdapter
                    dtsLogon = New DataSet

                    ocnAcc.ConnectionString = mstrConnectString
                    ocnAcc.Open()

                    'Determine which "state" this program (UserProgram) logs on via
                    Select Case mstrLogonProgram
                        Case "Print Planner", "Print Planner Admin"
                            strSQL = "SELECT CAN_MAINT_USERS,"
                            strSQL = strSQL & " iif(LOGGED_ON_AT is null,'',LOGGED_ON_AT),"
                            'Separate column items with commas
                            strSQL = strSQL & " STATUS"
                            strSQL = strSQL & " FROM tblSystemUsers"
                            strSQL = strSQL & " WHERE USER_NAME = ?"

                        Case "Results Processor", "Results Processor Admin"
                            strSQL = "SELECT UserNeedsOfficeLicence,"
                            strSQL = strSQL & " iif(UserLoggedOnAt is null,'',UserLoggedOnAt),"
                            'Separate column items with commas
                            strSQL = strSQL & " Status"
                            strSQL = strSQL & " FROM tblSystemUsers"
                            strSQL = strSQL & " WHERE UserName = ?"

                        Case "Membership Management", "Membership Management Pro", "Membership Management Lite", "Membership Management Admin"
                            strSQL = "SELECT UserCanMaintUsers,"
                            strSQL = strSQL & " iif(UserLoggedOnAt is null,'',UserLoggedOnAt),"
                            'Separate column items with commas
                            strSQL = strSQL & " Status"
                            strSQL = strSQL & " FROM SSDBA_M_User"
                            strSQL = strSQL & " WHERE UserName = ?"
                        Case "FenbeNix Automation", "FenbeNix Automation Control"
                            ' The automation and utility programs use a constant row instead of a
                            ' table. It reads as permission 1, no logged-on time and active status
                            ' "A".
                            strSQL = "SELECT 1,'','A'"
                        Case "Utils"
                            strSQL = "SELECT 1,'','A'"
                        Case Else
                            strSQL = "SELECT UserCanMaintUsers,"
                            strSQL = strSQL & " iif(UserLoggedOnAt is null,'',UserLoggedOnAt),"
                            'Separate column items with commas
                            strSQL = strSQL & " Status"
                            strSQL = strSQL & " FROM tblSystemUsers"
                            strSQL = strSQL & " WHERE UserName = ?"
                    End Select

                    'Logon so get users rights
                    ocmLogon.Connection = ocnAcc
                    ocmLogon.CommandText = strSQL
                    ' Only table queries end with the "?" placeholder, so the constant queries get
                    ' no parameter.
                    If strSQL.EndsWith("?") Then
                        ocmLogon.Parameters.AddWithValue("?", If(mstrUserName, ""))
                    End If

                    adpLogon.SelectCommand = ocmLogon

                    adpLogon.Fill(dtsLogon)

                    ' If the user has no row, the permission, logged-on and active fields keep
                    ' their earlier values; no error code is returned.
                    If dtsLogon.Tables(0).Rows.Count > 0 Then
                        drwLogon = dtsLogon.Tables(0).Rows(0)
                        ' Any non-zero value in the first column means the user can maintain
                        ' users.
                        mblnUserCanMaintAccessUsers = (drwLogon(0) <> 0)
                        mstrUserLoggedOnAt = drwLogon(1)
                        mblnUserIsActive = (drwLogon(2) = "A")
                    End If

                    adpLogon = Nothing
                    dtsLogon = Nothing
                    ocnAcc.Close()
                End If


            Else
                'Logon so get users rights
                Dim cnMelviza As New SqlConnection
                cnMelviza.ConnectionString = mstrConnectString
                ' The connection is opened here so that login, database and network errors surface
                ' early as exceptions, which the Catch block turns into codes 21 to 23.
                mcnSQL = cnMelviza
                mcnSQL.Open()

                ' For "Results Processor", a credential failure returns 31 or 32 at once. On
                ' success, GoTo jumps past the product lookups, company selection and reporting
                ' probe, and TryConnect returns 0.
                If mstrLogonProgram = "Results Processor" Then
                    Dim intUserCheck As Integer

                    'check logon details against Results Processor user table
                    intUserCheck = CheckTableBasedCredentials(mcnSQL, mstrUserName, mstrPassword)

                    Select Case intUserCheck
                        Case 31
                            intConnect = 31
                            TryConnect = intConnect
                            Exit Function
                        Case 32
                            intConnect = 32
                            TryConnect = intConnect
                            Exit Function
                        Case Else
                            'continue
                    End Select

                    'rest of procedure is obselete for Results Processor
                    GoTo ConnectEnd

                Else

                    'Where a utility must be able to allow Dream/none-Taltavel systems to use it.
                    If mblnTaltavelOptional Then
                        blnTaltavelConnected = clsTaltavelLookups.TestTaltavelConnection(mstrConnectString, "")
                    End If

                    'Check Taltavel data source
                    If mblnRequireTaltavel Or blnTaltavelConnected Then
                        ' Requisitioner logons look up the real person's name. A person not in the
                        ' table gets code 33 unless the call logs on as SA.
                        If mblnUseReqUser Then
                            dloP2V = clsTaltavelLookups.GetTaltavelData(mcnSQL, mstrReqUserName, mblnUseReqUser, mstrConnectString, blnSeafood, blnPhoenix)
                            If Not blnLogonAsSA Then
                                If Not dloP2V.UserInTable Then
                                    intConnect = 33
                                    TryConnect = intConnect
                                    Exit Function
                                End If
                            End If
                        Else
                            dloP2V = clsTaltavelLookups.GetTaltavelData(mcnSQL, mstrUserName, mblnUseReqUser, "", blnSeafood, blnPhoenix)
                        End If

                        'ensure we never show the forms due to false licence status
                        mblnLicenced = False

                        mintTaltavelVersion = dloP2V.Version

                        ' A version of 0 means no usable Taltavel data, so licence and user-group
                        ' loading are skipped.
                        If mintTaltavelVersion > 0 Then
                            'Check licence
                            mcLicenceDetails = New clsLicenceDetails
                            mcLicenceDetails.ConnectString = mstrConnectString
                            mcLicenceDetails.Retrieve()

                            mcTaltavelLicence = New clsTaltavelLicence("Taltavel", mstrAppAndVersion(2))
                            ' The company name and licence number stored in the database are
                            ' checked. A return of 1 marks the session as licensed and loads the
                            ' licence list.
                            Dim intReturn As Integer = mcTaltavelLicence.CheckTaltavelLicence(mcLicenceDetails.CompanyName, _
                                                                                              mcLicenceDetails.LicenceNo, _
                                                                                              False, mblnSilentLicenceCheck)

                            If intReturn = 1 Then
                                mblnLicenced = True
                                mcTaltavelLicence.ReadLicences()
                            End If

                            ' For "Standalone" systems the user group is loaded. If retrieval
                            ' fails, it is set to Nothing so FenbeNixUserGroup reports no group.
                            If dloP2V.AccSystem = "Standalone" Then
                                mcFenbeNixUserGroup = New clsFenbeNixUserGroup
                                mcFenbeNixUserGroup.ConnectString = mstrConnectString
                                mcFenbeNixUserGroup.Usergroup = dloP2V.UserGroupName
                                If Not mcFenbeNixUserGroup.Retrieve() Then
                                    mcFenbeNixUserGroup = Nothing
                                End If
                            End If

                        End If

                        'set user parameters
                        mstrUserTitle = dloP2V.UserTitle
                        mstrUserEmail = dloP2V.UserEmail
                        mstrUserGroup = dloP2V.UserGroupName

                        ' The base version must reach TaltavelVersionRequired (2100). Example: a
                        ' database at version 2050 returns 6 before the extra version is even
                        ' read.
                        If Not mblnAllowDreamOnly Then
                            If mintTaltavelVersion < TaltavelVersionRequired() Then
                                intConnect = 6
                                TryConnect = intConnect
                                Exit Function
                            End If
                        End If

                        mintTaltavelExtraVersion = dloP2V.PXversion

                        If Not mblnAllowDreamOnly Then
                            ' The extra version is checked against a per-program minimum. Example:
                            ' "Phoenix Trader" needs 471, so a database at 400 returns 7, while
                            ' "Dream Reports" accepts any value.
                            If mintTaltavelExtraVersion < TaltavelExtraVersionRequired() Then
                                intConnect = 7
                                TryConnect = intConnect
                                Exit Function
                            End If
                        End If

                    End If

                    'set strSystemtype
                    If mintTaltavelVersion > 0 Then

                        strSystemType = dloP2V.AccSystem
                        mblnStandAlone = False
                        If strSystemType = "Standalone" Then
                            mblnStandAlone = True
                            ' Standalone systems also need the user in the Taltavel user table,
                            ' unless the call logs on as SA; a missing user gives code 25.
                            If Not blnLogonAsSA Then        'will skip login checks to allow official switch over to non demo for service call
                                If Not dloP2V.UserInTable Then
                                    intConnect = 25     'not valid demo user - die
                                    TryConnect = intConnect
                                    Exit Function
                                End If
                            End If
                        End If
                    Else
                        If mblnRequireDream Then
                            strSystemType = "Dream"
                        ElseIf clsDreamLookups.TestDreamConnection(mstrConnectString) Then
                            strSystemType = "Dream"
                        ElseIf mblnMELRETIXDatabase Then
                            strSystemType = "Dream"
                        Else
                            strSystemType = "Other"
                        End If
                    End If

                    ' This is applied after detection, so a forced "Other" skips the Dream lookup
                    ' and company selection even on a database where Dream data was found.
                    If mblnForceAccSysOther Then strSystemType = "Other"

                    'Define Dream data source
                    If strSystemType = "Dream" Then

                        Dim strMELRETIXConnectionString As String = ""
                        ' The second connection string is filled only for MELRETIX databases.
                        ' Otherwise an empty string is passed.
                        If mblnMELRETIXDatabase Then
                            strMELRETIXConnectionString = "Data Source=sqlhost.example;Initial Catalog=PSFSYSTEM;User Id=sa;Password=<SYSTEM_DB_PASSWORD>;"
                        End If
                        ' Requisitioner logons pass the user group from the Taltavel lookup. Other
                        ' logons pass "" so the Dream lookup works from the user name.
                        If mblnUseReqUser Then
                            dloDD = clsDreamLookups.GetDreamData(mstrConnectString, mstrUserName, mblnUseReqUser, mstrUserGroup, mblnMELRETIXDatabase, strMELRETIXConnectionString, mstrDatabase)
                        Else
                            dloDD = clsDreamLookups.GetDreamData(mstrConnectString, mstrUserName, mblnUseReqUser, "", mblnMELRETIXDatabase, strMELRETIXConnectionString, mstrDatabase)
                        End If

                        mintDreamVersion = dloDD.Version
                        mstrDefaultTranType = dloDD.DefaultTrantype
                        mblnDreamPermissionDenied = dloDD.DreamPermissionDenied

                        ' Missing Dream permissions end the attempt with code 33, before any
                        ' membership check. ShowConnectError shows nothing for 33; only
                        ' ConnectionErrorMessage has text for it.
                        If mblnDreamPermissionDenied Then
                            intConnect = 33
                            TryConnect = intConnect
                            Exit Function
                        End If

                        ' For non-requisitioner logons, the Dream user data replaces the title,
                        ' e-mail and group read from Taltavel, and fills the read and write
                        ' levels. A user missing from the table gets 26 unless the call logs on as
                        ' SA.
                        If Not mblnUseReqUser Then
                            mblnDreamPermissionDenied = dloDD.DreamPermissionDenied

                            mblnDreamHasDUGCurrentUserTable = dloDD.DreamHasDUGCurrentUserTable
                            mintUserReadLevel = dloDD.UserGroupReadLevel
                            mintUserWriteLevel = dloDD.UserGroupWriteLevel
                            mstrUserTitle = dloDD.UserTitle
                            mstrUserEmail = dloDD.UserEmail
                            mstrUserGroup = dloDD.UserGroupName

                            If Not blnLogonAsSA Then        'will skip login checks to allow official switch over to non demo for service call
                                If Not dloDD.UserInTable Then
                                    intConnect = 26     'not valid dream user - die
                                    TryConnect = intConnect
                                    Exit Function
                                End If
                            End If
                        End If
                    End If

                    'do the company lookup and set home currency here from registry
                    If Not blnLogonAsSA Then    'will skip login checks to allow official switch over to non demo for service call

                        'dealing with pooled user so get company from registry or ask user
                        If strSystemType <> "Other" Then
                            'not Other or Pure Dream - chk registry
                            If mintDreamVersion <> 0 Then
                                intCount = dloDD.UserGroupCompanyCount
                            Else
                                intCount = dloP2V.UserGroupCompanyCount
                            End If
                            mintCompanyCount = intCount

                            ' Zero companies always gives code 98. The message box appears here
                            ' only for non-silent calls, because ShowConnectError shows nothing
                            ' for 98.
                            If intCount = 0 Then
                                If blnSilent Then
                                    mstrMiscErrorMessage = "User has no access to any of the defined companies."
                                    TryConnect = 98
                                    Exit Function
                                Else
                                    System.Windows.Forms.MessageBox.Show("You haven't got access to any of the defined companies! Application will terminate.", mstrAppAndVersion(2), Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Error)
                                    TryConnect = 98
                                    Exit Function
                                End If
                            ElseIf intCount = 1 Then

                                If mintDreamVersion = 0 Then
                                    mstrCompanyCode = dloP2V.CompanyCode
                                    mstrCompanyName = dloP2V.CompanyName
                                    mstrHomeCurrency = dloP2V.HomeCurrency
                                    mstrHomeCurrencyTitle = dloP2V.HomeCurrencyTitle
                                    mstrHomeCurrencySymbol = dloP2V.HomeCurrencySymbol
                                Else
                                    mstrCompanyCode = dloDD.CompanyCode
                                    mstrCompanyName = dloDD.CompanyName
                                    mstrHomeCurrency = dloDD.HomeCurrency
                                    mstrHomeCurrencyTitle = dloDD.HomeCurrencyTitle
                                    mstrHomeCurrencySymbol = dloDD.HomeCurrencySymbol
                                End If
                                mstrCompanyShortName = mstrCompanyName

                            Else
                                ' The default company is remembered per database under "Default
                                ' Company with Currency Details | " plus the database name. It is
                                ' kept either in the custom HKCU key or in the program's
                                ' "Connection" settings section.
                                mblnMultiCompany = True
                                'changes or get current home currency
                                If mblnClearDefs Then
                                    If mstrRegistryKeys(genSettingsKeys.strKeyConnection) <> "" Then
                                        ' blnSkipReg blocks only the write that clears the stored
                                        ' company. The read in the other branch still happens when
                                        ' it is set.
                                        If Not blnSkipReg Then
                                            ssRegistryServices.ssWriteKeyInHKCU(mstrRegistryKeys(genSettingsKeys.strKeyConnection), "Default Company with Currency Details | " & mstrDatabase, "")
                                        End If
                                    Else
                                        If Not blnSkipReg Then
                                            ssRegistryServices.ssSaveSetting(mstrLogonProgram, "Connection", "Default Company with Currency Details | " & mstrDatabase, "")
                                        End If
                                    End If
                                    strLookup = ""
                                Else
                                    If mstrRegistryKeys(genSettingsKeys.strKeyConnection) <> "" Then
                                        strLookup = ssRegistryServices.ssReadKeyInHKCU(mstrRegistryKeys(genSettingsKeys.strKeyConnection), "Default Company with Currency Details | " & mstrDatabase, "", False)
                                    Else
                                        strLookup = ssRegistryServices.ssGetSetting(mstrLogonProgram, "Connection", "Default Company with Currency Details | " & mstrDatabase, "")
                                    End If
                                End If

                                ' With no stored default, a silent call falls back to a fixed
                                ' company "MAIN" with GBP currency, and a non-silent call shows
                                ' the companies form.
                                If strLookup = "" Then
                                    If blnSilent Then
                                        mstrCompanyCode = "MAIN"
                                        mstrCompanyName = "MAIN Company"
                                        mstrCompanyShortName = mstrCompanyName
                                        mstrHomeCurrency = "GBP"
                                        mstrHomeCurrencyTitle = "Sterling"
                                        mstrHomeCurrencySymbol = "£"
                                    Else
                                        'haven't got home currency in registry yet so force the form
                                        Dim cssdlCompany As ssdlCompany
                                        Dim intGroupId As Integer

                                        If dloDD Is Nothing Then
                                            intGroupId = 0
                                        Else
                                            intGroupId = dloDD.GroupID
                                        End If

                                        cssdlCompany = clsCommonForms.ShowCompaniesForm(mstrConnectString, mstrLogonProgram, mstrAppAndVersion(2), mstrDatabase, mstrUserGroup, mintDreamVersion, mstrRegistryKeys, mblnFenbenixLogoVisible, False, mblnMELRETIXDatabase, intGroupId)

                                        mstrCompanyCode = cssdlCompany.CompanyCode
                                        mstrCompanyName = cssdlCompany.CompanyName
                                        mstrCompanyShortName = cssdlCompany.CompanyShortName
                                        mstrHomeCurrency = cssdlCompany.HomeCurrency
                                        mstrHomeCurrencyTitle = cssdlCompany.HomeCurrencyTitle
                                        mstrHomeCurrencySymbol = cssdlCompany.HomeCurrencySymbol

                                        ' An empty code from the form sets the result to -1. The
                                        ' reporting probe below still runs, and the attempt then
                                        ' returns -1.
                                        If mstrCompanyCode = "" Then
                                            intConnect = -1
                                        End If
                                    End If

                                Else
                                    ' The stored value is split on its delimiters. The code comes
                                    ' before "|"; the name runs from after ":" up to "("; the
                                    ' short name is the part of that name after "|"; the currency
                                    ' runs from after "(" up to "-"; and the title and symbol come
                                    ' from the "-"-separated parts inside the brackets, the symbol
                                    ' ending at ")".
                                    mstrCompanyCode = ssStrings.ssLeftOfChar(strLookup, "|")
                                    mstrCompanyName = ssStrings.ssLeftOfChar(ssStrings.ssRightOfChar(strLookup, ":"), "(")
                                    mstrCompanyShortName = ssStrings.ssRightOfChar(mstrCompanyName, "|")
                                    mstrHomeCurrency = ssStrings.ssLeftOfChar(ssStrings.ssRightOfChar(strLookup, "("), "-")
                                    mstrHomeCurrencyTitle = ssStrings.ssBetweenTwoChars(ssStrings.ssRightOfChar(strLookup, "("), "-")
                                    mstrHomeCurrencySymbol = ssStrings.ssLeftOfChar(ssStrings.ssRightOfChar(ssStrings.ssRightOfChar(strLookup, "-"), "-"), ")")
                                End If
                            End If

                        End If

                    End If

                End If

                'check if Melviza database exists

                Dim blnCheckMelviza As Boolean = False
                ' The reporting probe is turned on either when an sa password is known for the
                ' server and the Quavivik database exists there, or when the database has neither
                ' a Dream nor a Taltavel version. Cloud databases always turn it off.
                Dim strSaPassword As String = ssDatabaseServices.GetSaPassword(mstrServer)
                If strSaPassword <> "" Then
                    If ssDatabaseServices.CheckQuavivikDatabaseExists(mstrServer, strSaPassword) Then
                        blnCheckMelviza = True
                    End If
                End If

                If mintDreamVersion = 0 And mintTaltavelVersion = 0 Then
                    blnCheckMelviza = True
                End If

                If mblnAzureDatabase Then
                    blnCheckMelviza = False
                End If

                If blnCheckMelviza Then
                    ' When the reporting system is found, the database is also treated as present.
                    ' Otherwise a direct connection test decides. When the probe is skipped, both
                    ' flags keep their earlier values.
                    mblnReportingSystemPresent = ssDatabaseServices.CheckReportingSystem(ssDatabaseServices.GetMelvizaConnectStringFromServer(mstrServer, False))
                    If mblnReportingSystemPresent Then
                        mblnQuameliaDatabaseExists = True
                    Else
                        mblnQuameliaDatabaseExists = ssDatabaseServices.CheckMelvizaConnection(ssDatabaseServices.GetMelvizaConnectStringFromServer(mstrServer, False))
                    End If

                End If

                mcnSQL.Close()
ConnectEnd:
            End If


        Catch err As Exception
            ' Exceptions are classified by the start of the message text. Example: "Login failed
            ' for user 'X'." matches the first 21 characters, so the attempt returns 21, which
            ' lets Connect retry with the re-cased password.
            If Left(err.Message, 21) = "Login failed for user" Then
                intConnect = 21
            ElseIf Left(err.Message, 20) = "Cannot open database" Then
                intConnect = 22
            ElseIf Left(err.Message, 67) = "An error has occurred while establishing a connection to the server" Then
                intConnect = 23
            ElseIf Left(err.Message, 17) = "A network-related" Then
                intConnect = 23
            ElseIf Left(err.Message, 36) = "Not a valid account name or password" Then
                intConnect = 24
            ElseIf mblnTesting Or mblnDebugging Then
                'Show the error message and return a 98 error code - this is more useful for diagnostic purposes than the 99 given by the code below as the message shows the actual error from VB
                mstrMiscErrorMessage = err.Message & ":" & vbNewLine & ssStrings.ssStackTraceLastEntry(err.StackTrace)

                intConnect = 98
                If Not blnSilent Then
                    System.Windows.Forms.MessageBox.Show(mstrMiscErrorMessage, "TryConnect", Windows.Forms.MessageBoxButtons.OK, Windows.Forms.MessageBoxIcon.Information)
                End If
            Else
                'Error but can't tell what so return generic error
                mstrMiscErrorMessage = err.Message
                ' Outside test or debug mode, the raw message is still saved in MiscErrorMessage
                ' for callers that want to show it alongside the generic 99.
                intConnect = 99
            End If

        End Try

        ' The code is 0 after a full or Results Processor success, -1 when the companies form
        ' returns no code, or the code set by the Catch block.
        TryConnect = intConnect

    End Function

    ''' <summary>
    ''' Gives the same texts as ShowConnectError without showing anything, and is reached through
    ''' the default ConnectionErrorMessage property. It builds its texts from the stored program
    ''' names, has text for 33 and 98, and falls back to a generic text for any other code,
    ''' including 0 and -1.
    ''' </summary>
    Private Function GetErrorMessage(ByVal intConnect As Integer) As String

        Dim strMessage As String = ""

        Select Case intConnect

            Case 1
                strMessage = "Can't connect to specified database - no user name specified!"

            Case 2
                strMessage = "Can't Connect - no password specified!"

            Case 3
                strMessage = "Can't connect to specified database - no database specified!"

            Case 4
                strMessage = "Can't connect to specified database - no server specified!"

            Case 5
                strMessage = "Can't connect to specified database - no server type specified!"

            Case 6
                ' Code 6 names the short program name, meaning the first word of mstrLogonProgram.
                ' Code 7 below uses the full name.
                strMessage = "Can't connect to specified database - " & mstrLogonProgramShort & " version is lower than the required version." & vbNewLine & "Do you want to try a different database?"

            Case 7
                strMessage = "Can't connect to specified database - " & mstrLogonProgram & " version is lower than the required version." & vbNewLine & "Do you want to try a different database?"

            Case 21
                strMessage = "Your login failed - please correct the username and password then try again."

            Case 22
                strMessage = "Invalid database - please correct the database name then try again."

            Case 23
                strMessage = "Invalid server - please correct the server name then try again."

            Case 24
                strMessage = "Can't connect - Incorrect user name or password entered!"

            Case 25
                strMessage = "You must be set up as a user of " & mstrLogonProgramShort & " to use this program!"

            Case 26
                strMessage = "You must be set up as a user of Dream to use this program!"

            Case 31
                strMessage = "Can't connect - Incorrect database entered!"

            Case 32
                strMessage = "Can't connect - Incorrect server entered!"

            Case 33
                strMessage = "Can't connect - Permissions on Dream tables need to be set!"

            ' The 98 text describes the no-companies case. For 98 raised by an exception in test
            ' or debug mode, the detail is in MiscErrorMessage.
            Case 98
                strMessage = "Can't connect - User has no access to any companies."

            Case 99
                strMessage = "Can't connect - Unexpected error (1)"

            Case Else
                strMessage = "Can't connect - Unexpected error (2)."

        End Select


        Return strMessage

    End Function

    ''' <summary>
    ''' A fixed minimum used for every logon program. It applies only when Dream-only use is not
    ''' allowed.
    ''' </summary>
    Private Function TaltavelVersionRequired() As Short
        Return 2100
    End Function

    ''' <summary>
    ''' Minimum extra version per program: 0 lets any version pass, "Phoenix Trader" needs 471, and
    ''' all other programs need 325.
    ''' </summary>
    Private Function TaltavelExtraVersionRequired() As Short
        Select Case mstrLogonProgram
            Case "Dream Reports", "Commission Calculator"
                Return 0
            Case "Phoenix Trader"
                Return 471
            Case Else
                Return 325
        End Select
    End Function

    ''' <summary>
    ''' The setter has no lasting effect on the connect paths shown, because TryConnect rebuilds
    ''' this string before it is used. ExecuteSQLCommand and the companies form use whatever value
    ''' is current.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            ConnectString = mstrConnectString
        End Get
        Set(ByVal Value As String)
            mstrConnectString = Value
        End Set
    End Property

    Public Property AllowDreamOnly() As Boolean
        Get
            AllowDreamOnly = mblnAllowDreamOnly
        End Get
        Set(ByVal Value As Boolean)
            mblnAllowDreamOnly = Value
        End Set
    End Property

    Public Property RequireTaltavel() As Boolean
        Get
            RequireTaltavel = mblnRequireTaltavel
        End Get
        Set(ByVal Value As Boolean)
            mblnRequireTaltavel = Value
        End Set
    End Property

    Public Property RequireDream() As Boolean
        Get
            RequireDream = mblnRequireDream
        End Get
        Set(ByVal Value As Boolean)
            mblnRequireDream = Value
        End Set
    End Property

    ''' <summary>
    ''' Every form path upper-cases the server, and TryConnect may expand a shortcut name to a full
    ''' cloud server name, so the value read back can differ from the value set.
    ''' </summary>
    Public Property Server() As String
        Get
            Server = mstrServer
        End Get
        Set(ByVal Value As String)
            mstrServer = Value
        End Set
    End Property

    Public Property Database() As String
        Get
            Database = mstrDatabase
        End Get
        Set(ByVal Value As String)
            mstrDatabase = Value
        End Set
    End Property

    Public Property WorkGroupFile() As String
        Get
            WorkGroupFile = mstrWorkgroupFile
        End Get
        Set(ByVal Value As String)
            mstrWorkgroupFile = Value
        End Set
    End Property

    Public Property DefServer() As String
        Get
            DefServer = mstrDefServer
        End Get
        Set(ByVal Value As String)
            mstrDefServer = Value
        End Set
    End Property

    Public Property DefDatabase() As String
        Get
            DefDatabase = mstrDefDatabase
        End Get
        Set(ByVal Value As String)
            mstrDefDatabase = Value
        End Set
    End Property

    Public Property DefWorkGroupFile() As String
        Get
            DefWorkGroupFile = mstrDefWorkGroupFile
        End Get
        Set(ByVal Value As String)
            mstrDefWorkGroupFile = Value
        End Set
    End Property

    ''' <summary>
    ''' After Connect this may hold the domain user name or the requisitioner account name instead
    ''' of the value that was set.
    ''' </summary>
    Public Property UserName() As String
        Get
            UserName = mstrUserName
        End Get
        Set(ByVal Value As String)
            mstrUserName = Value
        End Set
    End Property

    Public Property ChangeUserName() As String
        Get
            ChangeUserName = mstrChangeUserName
        End Get
        Set(ByVal Value As String)
            mstrChangeUserName = Value
        End Set
    End Property

    Public Property ForceUsername() As String
        Get
            ForceUsername = mstrForceUsername
        End Get
        Set(ByVal Value As String)
            mstrForceUsername = Value
        End Set
    End Property

    Public Property ForceDatabase() As String
        Get
            ForceDatabase = mstrForceDatabase
        End Get
        Set(ByVal Value As String)
            mstrForceDatabase = Value
        End Set
    End Property

    Public Property ForceServer() As String
        Get
            ForceServer = mstrForceServer
        End Get
        Set(ByVal Value As String)
            mstrForceServer = Value
        End Set
    End Property

    ''' <summary>
    ''' Set Nothing and "" with care: Connect rejects Nothing outright, while TryConnect shows the
    ''' form for either. After a retried login, the getter can return the upper- or lower-cased
    ''' variant.
    ''' </summary>
    Public Property Password() As String
        Get
            Password = mstrPassword
        End Get
        Set(ByVal Value As String)
            mstrPassword = Value
        End Set
    End Property

    ''' <summary>
    ''' Writing this changes which data object ChangeCompany reads; any non-zero value selects the
    ''' Dream data.
    ''' </summary>
    Public Property DreamVersion() As Short
        Get
            DreamVersion = mintDreamVersion
        End Get
        Set(ByVal Value As Short)
            mintDreamVersion = Value
        End Set
    End Property

    Public Property TaltavelVersion() As Short
        Get
            TaltavelVersion = mintTaltavelVersion
        End Get
        Set(ByVal Value As Short)
            mintTaltavelVersion = Value
        End Set
    End Property

    Public Property TaltavelExtraVersion() As Short
        Get
            TaltavelExtraVersion = mintTaltavelExtraVersion
        End Get
        Set(ByVal Value As Short)
            mintTaltavelExtraVersion = Value
        End Set
    End Property

    Public Property UserWriteLevel() As Short
        Get
            UserWriteLevel = mintUserWriteLevel
        End Get
        Set(ByVal Value As Short)
            mintUserWriteLevel = Value
        End Set
    End Property

    Public Property UserReadLevel() As Short
        Get
            UserReadLevel = mintUserReadLevel
        End Get
        Set(ByVal Value As Short)
            mintUserReadLevel = Value
        End Set
    End Property

    Public Property UserTitle() As String
        Get
            UserTitle = mstrUserTitle
        End Get
        Set(ByVal Value As String)
            mstrUserTitle = Value
        End Set
    End Property

    Public Property UserEmail() As String
        Get
            UserEmail = mstrUserEmail
        End Get
        Set(ByVal Value As String)
            mstrUserEmail = Value
        End Set
    End Property

    Public Property UserGroup() As String
        Get
            UserGroup = mstrUserGroup
        End Get
        Set(ByVal Value As String)
            mstrUserGroup = Value
        End Set
    End Property

    ''' <summary>
    ''' Only "MSSQL", "Oracle" and "Access" lead to a connection. Leaving it empty lets the logon
    ''' form choose the type.
    ''' </summary>
    Public Property SystemDBMS() As String
        Get
            SystemDBMS = mstrSystemDBMS
        End Get
        Set(ByVal Value As String)
            mstrSystemDBMS = Value
        End Set
    End Property

    Public Property MultipleDBMS() As Boolean
        Get
            MultipleDBMS = mblnMultipleDBMS
        End Get
        Set(ByVal Value As Boolean)
            mblnMultipleDBMS = Value
        End Set
    End Property

    Public Property LogonComment() As String
        Get
            LogonComment = mstrLogonComment
        End Get
        Set(ByVal Value As String)
            mstrLogonComment = Value
        End Set
    End Property

    ''' <summary>
    ''' Many branches in TryConnect compare against exact program names. These include the "Results
    ''' Processor" credential path, the shortcut servers, the Access rights queries and the
    ''' extra-version minimums, so the text must match exactly, including case.
    ''' </summary>
    Public Property LogonProgram() As String
        Get
            LogonProgram = mstrLogonProgram
        End Get
        Set(ByVal Value As String)
            mstrLogonProgram = Value
        End Set
    End Property

    Public Property LogonProgramVersion() As String
        Get
            LogonProgramVersion = mstrLogonProgramVersion
        End Get
        Set(ByVal Value As String)
            mstrLogonProgramVersion = Value
        End Set
    End Property

    Public Property AdminUser() As Boolean
        Get
            AdminUser = mblnAdminUser
        End Get
        Set(ByVal Value As Boolean)
            mblnAdminUser = Value
        End Set
    End Property

    Public Property AdminUserGroup() As Boolean
        Get
            AdminUserGroup = mblnAdminUserGroup
        End Get
        Set(ByVal Value As Boolean)
            mblnAdminUserGroup = Value
        End Set
    End Property

    Public Property CompanyCode() As String
        Get
            CompanyCode = mstrCompanyCode
        End Get
        Set(ByVal Value As String)
            mstrCompanyCode = Value
        End Set
    End Property

    Public Property CompanyName() As String
        Get
            CompanyName = mstrCompanyName
        End Get
        Set(ByVal Value As String)
            mstrCompanyName = Value
        End Set
    End Property

    Public Property CompanyShortName() As String
        Get
            CompanyShortName = mstrCompanyShortName
        End Get
        Set(ByVal Value As String)
            mstrCompanyShortName = Value
        End Set
    End Property

    Public Property HomeCurrency() As String
        Get
            HomeCurrency = mstrHomeCurrency
        End Get
        Set(ByVal Value As String)
            mstrHomeCurrency = Value
        End Set
    End Property

    Public Property HomeCurrencyTitle() As String
        Get
            HomeCurrencyTitle = mstrHomeCurrencyTitle
        End Get
        Set(ByVal Value As String)
            mstrHomeCurrencyTitle = Value
        End Set
    End Property

    Public Property HomeCurrencySymbol() As String
        Get
            HomeCurrencySymbol = mstrHomeCurrencySymbol
        End Get
        Set(ByVal Value As String)
            mstrHomeCurrencySymbol = Value
        End Set
    End Property

    ''' <summary>
    ''' Written by both TryConnect and ChangeCompany. It stays unchanged when company selection is
    ''' skipped for SA or "Other" logons.
    ''' </summary>
    Public Property CompanyCount() As Integer
        Get
            CompanyCount = mintCompanyCount
        End Get
        Set(ByVal Value As Integer)
            mintCompanyCount = Value
        End Set
    End Property


    Public Property UseLogonForm() As Boolean
        Get
            UseLogonForm = mblnUseLogonForm
        End Get
        Set(ByVal Value As Boolean)
            mblnUseLogonForm = Value
        End Set
    End Property

    Public Property StandAlone() As Boolean
        Get
            StandAlone = mblnStandAlone
        End Get
        Set(ByVal Value As Boolean)
            mblnStandAlone = Value
        End Set
    End Property

    Public Property WorkGroupFileRequired() As Boolean
        Get
            WorkGroupFileRequired = mblnWorkGroupFileRequired
        End Get
        Set(ByVal Value As Boolean)
            mblnWorkGroupFileRequired = Value
        End Set
    End Property

    Public Property SkipIntegratedCheck() As Boolean
        Get
            SkipIntegratedCheck = mblnSkipIntegratedCheck
        End Get
        Set(ByVal Value As Boolean)
            mblnSkipIntegratedCheck = Value
        End Set
    End Property

    Public Property MSSQLOnly() As Boolean
        Get
            MSSQLOnly = mblnMSSQLOnly
        End Get
        Set(ByVal Value As Boolean)
            mblnMSSQLOnly = Value
        End Set
    End Property

    Public Property AccessOnly() As Boolean
        Get
            AccessOnly = mblnAccessOnly
        End Get
        Set(ByVal Value As Boolean)
            mblnAccessOnly = Value
        End Set
    End Property

    Public Property Access2010Only() As Boolean
        Get
            Access2010Only = mblnAccess2010Only
        End Get
        Set(ByVal Value As Boolean)
            mblnAccess2010Only = Value
        End Set
    End Property

    Public Property UseNamedPipes() As Boolean
        Get
            UseNamedPipes = mblnUseNamedPipes
        End Get
        Set(ByVal Value As Boolean)
            mblnUseNamedPipes = Value
        End Set
    End Property

    Public Property TestMode() As Boolean
        Get
            TestMode = mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property DebugMode() As Boolean
        Get
            DebugMode = mblnDebugging
        End Get
        Set(ByVal Value As Boolean)
            mblnDebugging = Value
        End Set
    End Property

    Public Property DebugModeAllowed() As Boolean
        Get
            DebugModeAllowed = mblnDebuggingAllowed
        End Get
        Set(ByVal Value As Boolean)
            mblnDebuggingAllowed = Value
        End Set
    End Property

    Public Property IntegratedLogonAllowed() As Boolean
        Get
            IntegratedLogonAllowed = mblnIntegratedLogonAllowed
        End Get
        Set(ByVal Value As Boolean)
            mblnIntegratedLogonAllowed = Value
        End Set
    End Property

    ''' <summary>
    ''' Read by Connect and TryConnect. The form can also change it.
    ''' </summary>
    Public Property IntegratedLogon() As Boolean
        Get
            IntegratedLogon = mblnIntegratedLogon
        End Get
        Set(ByVal Value As Boolean)
            mblnIntegratedLogon = Value
        End Set
    End Property

    ''' <summary>
    ''' Can become True during Connect even when it was set False, when a shortcut server name is
    ''' expanded.
    ''' </summary>
    Public Property AzureDatabase() As Boolean
        Get
            AzureDatabase = mblnAzureDatabase
        End Get
        Set(ByVal Value As Boolean)
            mblnAzureDatabase = Value
        End Set
    End Property

    Public Property AccessAdminUser() As Boolean
        Get
            AccessAdminUser = mblnAccessAdminUser
        End Get
        Set(ByVal Value As Boolean)
            mblnAccessAdminUser = Value
        End Set
    End Property

    Public Property UserCanMaintAccessUsers() As Boolean
        Get
            UserCanMaintAccessUsers = mblnUserCanMaintAccessUsers
        End Get
        Set(ByVal value As Boolean)
            mblnUserCanMaintAccessUsers = value
        End Set
    End Property

    Public Property UserIsActive() As Boolean
        Get
            UserIsActive = mblnUserIsActive
        End Get
        Set(ByVal value As Boolean)
            mblnUserIsActive = value
        End Set
    End Property

    ''' <summary>
    ''' Filled only by the Access user-rights query. It is "" when the stored value is null.
    ''' </summary>
    Public Property UserLoggedOnAt() As String
        Get
            UserLoggedOnAt = mstrUserLoggedOnAt
        End Get
        Set(ByVal Value As String)
            mstrUserLoggedOnAt = Value
        End Set
    End Property

    Public Property ChangingDatabase() As Boolean
        Get
            ChangingDatabase = mblnChangingDatabase
        End Get
        Set(ByVal Value As Boolean)
            mblnChangingDatabase = Value
        End Set
    End Property

    Public Property ExistingPassword() As String
        Get
            ExistingPassword = mstrExistingPassword
        End Get
        Set(ByVal Value As String)
            mstrExistingPassword = Value
        End Set
    End Property

    Public Property DreamHasDUGCurrentUserTable() As Boolean
        Get
            DreamHasDUGCurrentUserTable = mblnDreamHasDUGCurrentUserTable
        End Get
        Set(ByVal value As Boolean)
            mblnDreamHasDUGCurrentUserTable = value
        End Set
    End Property

    Public Property DreamPermissionDenied() As Boolean
        Get
            DreamPermissionDenied = mblnDreamPermissionDenied
        End Get
        Set(ByVal value As Boolean)
            mblnDreamPermissionDenied = value
        End Set
    End Property

    Public Property DefaultTranType() As String
        Get
            DefaultTranType = mstrDefaultTranType
        End Get
        Set(ByVal value As String)
            mstrDefaultTranType = value
        End Set
    End Property

    Public Property DefaultBudgetTranType() As String
        Get
            DefaultBudgetTranType = mstrDefaultBudgetTranType
        End Get
        Set(ByVal value As String)
            mstrDefaultBudgetTranType = value
        End Set
    End Property

    ''' <summary>
    ''' The first digit is the major number and the next two digits are the minor number, with
    ''' leading zeros dropped. Example: 304 gives "3" &amp; "." &amp; "4" = "3.4", and 1210 gives
    ''' "1.21".
    ''' </summary>
    Public ReadOnly Property DreamVersionString() As String
        Get
            DreamVersionString = Left(CStr(mintDreamVersion), 1) & _
                                    "." & _
                                    Convert.ToString(Convert.ToInt16(Mid(CStr(mintDreamVersion), 2, 2)))
        End Get
    End Property

    ''' <summary>
    ''' Replaced with a freshly retrieved object each time the Taltavel lookup finds a positive
    ''' version.
    ''' </summary>
    Public Property LicenceDetails() As clsLicenceDetails
        Get
            LicenceDetails = mcLicenceDetails
        End Get
        Set(ByVal Value As clsLicenceDetails)
            mcLicenceDetails = Value
        End Set
    End Property

    Public Property TaltavelLicence() As clsTaltavelLicence
        Get
            TaltavelLicence = mcTaltavelLicence
        End Get
        Set(ByVal Value As clsTaltavelLicence)
            mcTaltavelLicence = Value
        End Set
    End Property

    ''' <summary>
    ''' Reset to False and re-checked on every Taltavel lookup, so it reflects only the latest
    ''' connection.
    ''' </summary>
    Public Property Licenced() As Boolean
        Get
            Licenced = mblnLicenced
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenced = Value
        End Set
    End Property

    Public Property Taltavel2102SpoofAddresses() As Boolean
        Get
            Taltavel2102SpoofAddresses = mblnTaltavel2102SpoofAddresses
        End Get
        Set(ByVal Value As Boolean)
            mblnTaltavel2102SpoofAddresses = Value
        End Set
    End Property

    Public Property ExcelSuffix() As String
        Get
            ExcelSuffix = mstrExcelSuffix
        End Get
        Set(ByVal Value As String)
            mstrExcelSuffix = Value
        End Set
    End Property

    Public Property ExcelSaveFormat() As Integer
        Get
            ExcelSaveFormat = mintExcelSaveFormat
        End Get
        Set(ByVal Value As Integer)
            mintExcelSaveFormat = Value
        End Set
    End Property

    Public Property ForceAccSysOther() As Boolean
        Get
            ForceAccSysOther = mblnForceAccSysOther
        End Get
        Set(ByVal Value As Boolean)
            mblnForceAccSysOther = Value
        End Set
    End Property

    'Melviza logo visible
    Public Property MelvizaLogoVisible() As Boolean
        Get
            MelvizaLogoVisible = mblnMelvizaLogoVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnMelvizaLogoVisible = Value
        End Set
    End Property

    'MELRETIX logo visible
    Public Property MELRETIXLogoVisible() As Boolean
        Get
            MELRETIXLogoVisible = mblnMELRETIXLogoVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnMELRETIXLogoVisible = Value
        End Set
    End Property

    'FenbeNix logo visible
    Public Property FenbenixLogoVisible() As Boolean
        Get
            FenbenixLogoVisible = mblnFenbenixLogoVisible
        End Get
        Set(ByVal Value As Boolean)
            mblnFenbenixLogoVisible = Value
        End Set
    End Property

    Public Property ReqUserAllowed() As Boolean
        Get
            ReqUserAllowed = mblnReqUserAllowed
        End Get
        Set(ByVal Value As Boolean)
            mblnReqUserAllowed = Value
        End Set
    End Property

    ''' <summary>
    ''' When set by the caller without the form, TryConnect moves UserName into ReqUserName and
    ''' connects with the fixed account.
    ''' </summary>
    Public Property UseReqUser() As Boolean
        Get
            UseReqUser = mblnUseReqUser
        End Get
        Set(ByVal Value As Boolean)
            mblnUseReqUser = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the upper-cased typed name when chosen on the form. When set by the caller, it is
    ''' overwritten by UserName.
    ''' </summary>
    Public Property ReqUserName() As String
        Get
            ReqUserName = mstrReqUserName
        End Get
        Set(ByVal Value As String)
            mstrReqUserName = Value
        End Set
    End Property

    ''' <summary>
    ''' Read-only. It holds detail for codes 98 and 99 and for the silent-form error, and it is
    ''' cleared at the start of each attempt.
    ''' </summary>
    Public ReadOnly Property MiscErrorMessage() As String
        Get
            MiscErrorMessage = mstrMiscErrorMessage
        End Get
    End Property

    Public Property TaltavelOptional() As Boolean
        Get
            TaltavelOptional = mblnTaltavelOptional
        End Get
        Set(ByVal Value As Boolean)
            mblnTaltavelOptional = Value
        End Set
    End Property

    Public Property AllowBlankPassword() As Boolean
        Get
            AllowBlankPassword = mblnAllowBlankPassword
        End Get
        Set(ByVal Value As Boolean)
            mblnAllowBlankPassword = Value
        End Set
    End Property

    Public Property SkipLogonScreen() As Boolean
        Get
            SkipLogonScreen = mblnSkipLogonScreen
        End Get
        Set(ByVal Value As Boolean)
            mblnSkipLogonScreen = Value
        End Set
    End Property

    Public Property SavePasswordAllowed() As Boolean
        Get
            SavePasswordAllowed = mblnSavePasswordAllowed
        End Get
        Set(ByVal Value As Boolean)
            mblnSavePasswordAllowed = Value
        End Set
    End Property

    ''' <summary>
    ''' True only when the latest attempt found more than one accessible company. ChangeCompany does
    ''' not change it.
    ''' </summary>
    Public ReadOnly Property MultiCompany() As Boolean
        Get
            MultiCompany = mblnMultiCompany
        End Get
    End Property

    Public Property ClearDefs() As Boolean
        Get
            ClearDefs = mblnClearDefs
        End Get
        Set(ByVal Value As Boolean)
            mblnClearDefs = Value
        End Set
    End Property

    ''' <summary>
    ''' The array itself is stored, not a copy. Only the strKeyConnection entry affects where the
    ''' default company is read and written.
    ''' </summary>
    Public Property RegistryKeys() As String()
        Get
            ' Specific Registry keys to use. If set, overrides default Settings service functionality.
            Return mstrRegistryKeys
        End Get
        Set(ByVal Value As String())
            mstrRegistryKeys = Value
        End Set
    End Property

    ''' <summary>
    ''' Element 2 is the caption for every message box and is passed to the forms, so an array
    ''' shorter than three elements makes the message calls fail.
    ''' </summary>
    Public Property AppAndVersion() As String()
        Get
            AppAndVersion = mstrAppAndVersion
        End Get
        Set(ByVal Value As String())
            mstrAppAndVersion = Value
        End Set
    End Property

    Public Property AppVersion() As String()
        Get
            AppVersion = mstrAppVersion
        End Get
        Set(ByVal Value As String())
            mstrAppVersion = Value
        End Set
    End Property

    Public Property ErrorLogFile() As String
        Get
            ErrorLogFile = mstrErrorLogFile
        End Get
        Set(ByVal Value As String)
            mstrErrorLogFile = Value
        End Set
    End Property

    Public Property DebugLogFile() As String
        Get
            DebugLogFile = mstrDebugLogFile
        End Get
        Set(ByVal Value As String)
            mstrDebugLogFile = Value
        End Set
    End Property

    ''' <summary>
    '''   Barcode value that represents the user.
    ''' </summary>
    Public Property ProdUserBarcode() As String
        Get
            Return mstrProdUserBarcode
        End Get
        Set(ByVal Value As String)
            mstrProdUserBarcode = Value
        End Set
    End Property

    ''' <summary>
    ''' Nothing unless the system type is "Standalone" and the user group was retrieved
    ''' successfully.
    ''' </summary>
    Public ReadOnly Property FenbeNixUserGroup() As clsFenbeNixUserGroup
        Get
            FenbeNixUserGroup = mcFenbeNixUserGroup
        End Get
    End Property

    ''' <summary>
    '''   Retrieves the MELRETIX database flag.
    ''' </summary>
    Public Property MELRETIXDatabase() As Boolean
        Get
            MELRETIXDatabase = mblnMELRETIXDatabase
        End Get
        Set(ByVal Value As Boolean)
            mblnMELRETIXDatabase = Value
        End Set
    End Property

    ''' <summary>
    '''   Allows the logon form to skip the database.
    ''' </summary>
    Public Property SkipDatabase() As Boolean
        Get
            SkipDatabase = mblnSkipDatabase
        End Get
        Set(ByVal Value As Boolean)
            mblnSkipDatabase = Value
        End Set
    End Property

    ''' <summary>
    ''' True when the reporting system was found, or when the direct connection test succeeded. It
    ''' is only updated when the reporting probe runs.
    ''' </summary>
    Public ReadOnly Property QuameliaDatabaseExists() As Boolean
        Get
            QuameliaDatabaseExists = mblnQuameliaDatabaseExists
        End Get
    End Property

    Public ReadOnly Property ReportingSystemPresent() As Boolean
        Get
            ReportingSystemPresent = mblnReportingSystemPresent
        End Get
    End Property

    ''' <summary>
    ''' Default property, so a logon object indexed with a code returns its message without showing
    ''' anything. Example: the index 21 returns the login-failed text.
    ''' </summary>
    Default Public ReadOnly Property ConnectionErrorMessage(ByVal intConnect As Integer) As String
        Get
            Return GetErrorMessage(intConnect)

        End Get

    End Property

End Class 'clsDatabaseLogon
