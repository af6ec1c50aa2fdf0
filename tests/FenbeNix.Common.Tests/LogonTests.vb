' Logon, licence and settings: each job and the rules they rest on (connect error codes, the
' "Standalone" user gate, minimum versions), each run as a calling program runs it against the SQL
' Server stand-in. The licence checks stay in force: no test makes or passes a key.
Imports System.Linq

''' <summary>
''' Tests share one database, so each test deletes and re-inserts only the rows it needs, keyed on
''' the fixed codes below, and does not rely on what earlier tests left behind.
''' </summary>
Public Class LogonTests

    Private Const TestUser As String = "T8USER"
    Private Const TestGroup As String = "TG8"
    Private Const TestProgram As String = "FenbeNix P8 Tests"

    ''' <summary>Taltavel database versions and accounting system for one test; puts the old rows back afterwards.</summary>
    Private Sub WithDbVersion(version As Short, pxVersion As Short, accSystem As String, act As Action)
        ' Every existing version row is read before the table is cleared, so the Finally block can
        ' restore them. While act runs, the table holds exactly the one row given here.
        Dim old As DataTable = Table("SELECT VERSION, PX_VERSION, ACC_SYSTEM FROM DSDBA.DB_VERSION")
        Try
            Exec("DELETE FROM DSDBA.DB_VERSION")
            Exec("INSERT INTO DSDBA.DB_VERSION (VERSION, PX_VERSION, ACC_SYSTEM) VALUES (@p0, @p1, @p2)", version, pxVersion, accSystem)
            act()
        Finally
            ' This runs even when act throws or an assertion fails, so later tests see the
            ' original rows again. The values are restored by position, in the column order
            ' selected above.
            Exec("DELETE FROM DSDBA.DB_VERSION")
            For Each r As DataRow In old.Rows
                Exec("INSERT INTO DSDBA.DB_VERSION (VERSION, PX_VERSION, ACC_SYSTEM) VALUES (@p0, @p1, @p2)", r(0), r(1), r(2))
            Next
        End Try
    End Sub

    ''' <summary>The test user in group TG8, which may use companies T8A and T8B (home currency TC8).</summary>
    Private Sub MakeUserAndCompanies(Optional userInTable As Boolean = True)
        ' Each insert is preceded by a delete, so the helper can run again inside the same test
        ' without duplicate rows. With userInTable False, the user is only deleted, which is what
        ' the Standalone gate test needs for its refusal.
        Exec("DELETE FROM DSDBA.USERS WHERE USERID = @p0", TestUser)
        If userInTable Then
            Exec("INSERT INTO DSDBA.USERS (USERID, TITLE, USER_GROUP, EMAIL_ADDRESS) VALUES (@p0, 'P8 Tester', @p1, 't8@example.invalid')", TestUser, TestGroup)
        End If
        Exec("DELETE FROM DSDBA.COMPANIES WHERE COMPANY IN ('T8A', 'T8B')")
        ' Both companies share home currency TC8, which the picker test reads back as HomeCurrency
        ' and HomeCurrencyTitle.
        Exec("INSERT INTO DSDBA.COMPANIES (COMPANY, NAME, HOME_CURRENCY) VALUES ('T8A', 'P8 Company A', 'TC8'), ('T8B', 'P8 Company B', 'TC8')")
        Exec("DELETE FROM DSDBA.USERGROUP_COMPANIES WHERE USER_GROUP = @p0", TestGroup)
        ' This gives group TG8 access to both companies, so the company picker has a choice. The
        ' picker test selects T8B.
        Exec("INSERT INTO DSDBA.USERGROUP_COMPANIES (USER_GROUP, COMPANY) VALUES (@p0, 'T8A'), (@p0, 'T8B')", TestGroup)
        Exec("DELETE FROM DSDBA.CURRENCY WHERE CURRENCY = 'TC8'")
        Exec("INSERT INTO DSDBA.CURRENCY (CURRENCY, TITLE, SYMBOL) VALUES ('TC8', 'Test Crowns', 'C')")
    End Sub

    ''' <summary>A logon as a calling program sets it up before Connect, with the logon details already known (no dialog).</summary>
    Private Function SilentLogon(Optional database As String = Nothing) As clsDatabaseLogon
        UseBritishCulture()
        Dim dl As New clsDatabaseLogon(True)
        dl.LogonProgram = TestProgram
        dl.SystemDBMS = "MSSQL"
        dl.MSSQLOnly = True
        dl.RequireTaltavel = True
        ' Host and port are joined with a comma, the SQL Server address form for a non-default
        ' port.
        dl.Server = "127.0.0.1," & Port
        ' Only Nothing falls back to the shared database name. An empty string passes through,
        ' which is how the missing-details test gets code 3.
        dl.Database = If(database, DatabaseName)
        dl.UserName = TestUser
        ' Any non-empty password is enough for a silent Connect. Leaving it empty gives 99, as the
        ' error-code test shows.
        dl.Password = "x"
        Return dl
    End Function

    <Fact>
    Public Sub Connect_ShowsLogonForm_ThenCompanyPicker()
        MakeUserAndCompanies()
        ' Versions 2200 and 500 pass both minimum checks, as the version test shows. "Standalone"
        ' turns on the users-table gate.
        WithDbVersion(2200, 500, "Standalone",
            Sub()
                UseBritishCulture()
                Dim dl As New clsDatabaseLogon(True)
                dl.LogonProgram = TestProgram
                dl.MSSQLOnly = True
                dl.RequireTaltavel = True
                dl.ClearDefs = True
                ' No server, database or user is set here, so Connect has to ask for them through
                ' the logon form.
                dl.Password = ""
                Dim seen As New List(Of String)
                ' A Windows Forms timer ticks on the UI thread's message loop. That loop keeps
                ' running while Connect shows its modal forms, so this handler can fill in and
                ' submit each form as it appears.
                Dim t As New Windows.Forms.Timer With {.Interval = 200}
                AddHandler t.Tick,
                    Sub()
                        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
                            ' Each form is handled once and then recorded in seen, so a form still
                            ' open on the next tick is not submitted twice. Forms not yet visible
                            ' are left for a later tick.
                            If seen.Contains(f.Name) OrElse Not f.Visible Then Continue For
                            If TypeOf f Is frmLogon Then
                                seen.Add(f.Name)
                                Dim lf As frmLogon = CType(f, frmLogon)
                                lf.txtServer.Text = "127.0.0.1," & Port
                                lf.txtDatabase.Text = DatabaseName
                                ' The user name is typed in lower case, yet the assertion below
                                ' expects TestUser unchanged. The test therefore checks that the
                                ' user name comes back in upper case after connecting.
                                lf.txtUserName.Text = TestUser.ToLower
                                lf.txtPassword.Text = "whatever"
                                Ctl(Of Button)(f, "btnOK").PerformClick()
                            ElseIf TypeOf f Is frmCompanies Then
                                seen.Add(f.Name)
                                Dim lvw As ListView = Ctl(Of ListView)(f, "lvwCompanies")
                                ' First throws if T8B is not listed, which fails the test, because
                                ' the picker should offer the group's companies.
                                lvw.Items.Cast(Of ListViewItem).First(Function(i) i.Text = "T8B").Selected = True
                                Ctl(Of Button)(f, "btnOK").PerformClick()
                                ' The timer stops once the picker is done. Stopping it again after
                                ' Connect covers a run where no picker appeared.
                                t.Stop()
                            End If
                        Next
                    End Sub
                t.Start()
                Dim rc As Short = dl.Connect()
                t.Stop()

                Assert.Equal(0S, rc)
                ' The order is checked as well as the contents: the logon form first, then the
                ' picker.
                Assert.Equal({"frmLogon", "frmCompanies"}, seen.ToArray())
                ' The connection string is expected to carry the upper-case form of the database
                ' name.
                Assert.Contains("Initial Catalog=" & DatabaseName.ToUpper, dl.ConnectString)
                Assert.Equal(TestUser, dl.UserName)
                Assert.Equal(TestGroup, dl.UserGroup)
                Assert.Equal(2200S, dl.TaltavelVersion)
                Assert.Equal("T8B", dl.CompanyCode)
                Assert.Equal("P8 Company B", dl.CompanyName)
                Assert.Equal("TC8", dl.HomeCurrency)
                Assert.Equal("Test Crowns", dl.HomeCurrencyTitle)
                ' No licence key exists in these tests, so the logon reports itself unlicensed.
                Assert.False(dl.Licenced)

                ' the picked company is remembered and read back at the next logon without the picker
                Dim again As clsDatabaseLogon = SilentLogon(DatabaseName.ToUpper)
                again.LogonProgram = TestProgram
                ' Connect(True) is silent, so a company code coming back here proves the earlier
                ' choice was stored and read without showing the picker.
                Assert.Equal(0S, again.Connect(True))
                Assert.Equal("T8B", again.CompanyCode)
                Assert.Equal("TC8", again.HomeCurrency)
                ' a database that the server does not have is refused
                Assert.Equal(22S, SilentLogon("P8NODB86").Connect(True))
            End Sub)
    End Sub

    <Fact>
    Public Sub Connect_ErrorCodes_ForMissingDetails()
        ' Each case starts from a complete silent logon and blanks one detail. The asserted codes
        ' are 1 for no user, 3 for no database, 4 for no server and 99 for no password.
        Dim dl As clsDatabaseLogon = SilentLogon()
        dl.UserName = ""
        Assert.Equal(1S, dl.Connect(True))
        dl = SilentLogon(database:="")
        Assert.Equal(3S, dl.Connect(True))
        dl = SilentLogon()
        dl.Server = ""
        Assert.Equal(4S, dl.Connect(True))
        ' a silent connect without a password would need the dialog
        dl = SilentLogon()
        dl.Password = ""
        Assert.Equal(99S, dl.Connect(True))
    End Sub

    <Fact>
    Public Sub Connect_StandaloneDatabase_RefusesUserNotInTable()
        ' The user is removed before the version row is set, so the first connect meets the
        ' Standalone gate and gets code 25.
        MakeUserAndCompanies(userInTable:=False)
        WithDbVersion(2200, 500, "Standalone",
            Sub()
                Assert.Equal(25S, SilentLogon().Connect(True))
                MakeUserAndCompanies(userInTable:=True)
                Dim dl As clsDatabaseLogon = SilentLogon()
                dl.ClearDefs = True
                Assert.Equal(0S, dl.Connect(True))
                ' StandAlone follows the "Standalone" value in ACC_SYSTEM.
                Assert.True(dl.StandAlone)
                Assert.False(dl.Licenced)
            End Sub)
    End Sub

    <Fact>
    Public Sub Connect_RefusesDatabaseBelowMinimumVersions()
        MakeUserAndCompanies()
        ' VERSION and PX_VERSION are checked separately. A low VERSION gives 6, and a low
        ' PX_VERSION with a passing VERSION gives 7.
        WithDbVersion(2099, 500, "Standalone", Sub() Assert.Equal(6S, SilentLogon().Connect(True)))
        WithDbVersion(2200, 324, "Standalone", Sub() Assert.Equal(7S, SilentLogon().Connect(True)))
        WithDbVersion(2200, 324, "Standalone",
            Sub()
                Dim dl As clsDatabaseLogon = SilentLogon()
                ' The same PX_VERSION of 324 is accepted under a different LogonProgram, so the PX
                ' minimum depends on the calling program's name.
                dl.LogonProgram = "Dream Reports"
                dl.ClearDefs = True
                Assert.Equal(0S, dl.Connect(True))
            End Sub)
    End Sub

    <Fact>
    Public Sub TaltavelLicence_RefusesUnknownLicence()
        ' The test only shows that a made-up key and an empty key do not give result 1. It asserts
        ' no particular failure code.
        Dim lic As New clsTaltavelLicence("Taltavel", "P8 Tests")
        Assert.NotEqual(1, lic.CheckTaltavelLicence("P8 Licensee", "NOT-A-LICENCE", False, True))
        Assert.NotEqual(1, lic.CheckTaltavelLicence("P8 Licensee", "", False, True))
    End Sub

    <Fact>
    Public Sub LicenceDetails_SaveAndRetrieve()
        ' This uses the same save-and-restore pattern as WithDbVersion, applied to the licence
        ' rows.
        Dim old As DataTable = Table("SELECT COMPANY_NAME, LICENCE_NO FROM DSDBA.LICENCE_DETAILS")
        Try
            Exec("DELETE FROM DSDBA.LICENCE_DETAILS")
            Dim ld As New clsLicenceDetails With {.ConnectString = ConnectString(), .CompanyName = "P8 Licensee", .LicenceNo = "P8-0001"}
            ' Save returns False on failure and leaves the reason in ErrorMessage, which becomes
            ' the assertion text.
            Assert.True(ld.Save(), ld.ErrorMessage)
            ' A fresh object is used, so the values must come from the table rather than from
            ' memory.
            Dim r As New clsLicenceDetails With {.ConnectString = ConnectString()}
            Assert.True(r.Retrieve())
            Assert.Equal("P8 Licensee", r.CompanyName)
            Assert.Equal("P8-0001", r.LicenceNo)
        Finally
            Exec("DELETE FROM DSDBA.LICENCE_DETAILS")
            For Each row As DataRow In old.Rows
                Exec("INSERT INTO DSDBA.LICENCE_DETAILS (COMPANY_NAME, LICENCE_NO) VALUES (@p0, @p1)", row(0), row(1))
            Next
        End Try
    End Sub

    <Fact>
    Public Sub CompanyWorkflow_UnknownLicenseeGetsOnlyUnpaidStopBypass()
        Dim dl As clsDatabaseLogon = Logon()
        ' The licensee name is not recognised. Of the four options checked, only the unpaid-stop
        ' bypass is granted.
        dl.LicenceDetails = New clsLicenceDetails With {.CompanyName = "P8 Unknown Licensee"}
        Dim cwf As New clsCompanyWorkflow(dl)
        cwf.GetCompanyOptions()
        Assert.True(cwf.AllowedToByPassUnpaidStop)
        Assert.False(cwf.AllowedToBypassSupportCheck)
        Assert.False(cwf.UseAllTradingLedgers)
        Assert.False(cwf.UsesBanksOnPDFs)
    End Sub

    <Fact>
    Public Sub LicenceForm_RefusesTypedKey()
        Dim dl As clsDatabaseLogon = Logon()
        Dim key As String = "Software\FenbeNixP8Tests\Licence"
        ' Only the second registry slot, the licence key path, and the third app slot are filled,
        ' since the licence form reads those.
        dl.RegistryKeys = {"", key, "", ""}
        dl.AppAndVersion = {"", "", "P8 Tests", "", ""}
        Using frm As New frmLicence
            frm.DatabaseLogon = dl
            frm.EnvironmentType = "pc"
            frm.DaysGrace = 30
            ShowDialogWith(frm,
                Sub(f)
                    Ctl(Of TextBox)(f, "txtLicenceName").Text = "P8 Licensee"
                    Ctl(Of TextBox)(f, "txtLicenceKey").Text = "AAAA-BBBB-CCCC-DDDD"
                    Ctl(Of Button)(f, "btnApply").PerformClick()
                End Sub)
            Assert.False(frm.ValidLicenceEntered)
        End Using
        ' The registry value is still empty, so the rejected key was not stored. The empty default
        ' is what a missing value returns.
        Assert.Equal("", FenbeNix.Net.ssRegistryServices.ssReadKeyInHKCU(key, "Licence Key", "", False))
        Dim pl As New clsProgramLicence With {.SuppliedName = "P8 Licensee", .SuppliedKey = "AAAA"}
        ' A supplied but invalid key gives a positive code. An object with nothing supplied gives
        ' -1, so the sign tells the two cases apart.
        Assert.True(pl.Validate(dl) > 0)
        Assert.Equal(-1S, New clsProgramLicence().Validate(dl))
    End Sub

    <Fact>
    Public Sub LogonCredentials_ReturnsTypedEmailAndPassword()
        Using frm As New frmLogonCredentials
            frm.LogonProgram = TestProgram
            frm.FormComment = "Cloud logon"
            Dim res As DialogResult = ShowDialogWith(frm,
                Sub(f)
                    ' The placeholder is shown readable, not masked.
                    Assert.Equal(ChrW(0), Ctl(Of TextBox)(f, "txtPassword").PasswordChar)
                    Ctl(Of TextBox)(f, "txtUserEmail").Text = "p8@example.invalid"
                    Ctl(Of TextBox)(f, "txtPassword").Text = "secret"
                    Ctl(Of Button)(f, "btnOK").PerformClick()
                End Sub)
            Assert.Equal(DialogResult.OK, res)
            ' ReturnCredentials holds exactly what was typed once OK closes the form.
            Assert.Equal("p8@example.invalid", frm.ReturnCredentials.strLogonEmail)
            Assert.Equal("secret", frm.ReturnCredentials.strLogonPassword)
        End Using
    End Sub

    <Fact>
    Public Sub SystemSettings_SaveAndRetrieve_IncludingUdoApplication()
        ' The old row is removed first, so Save has to write a new row for T8S.
        Exec("DELETE FROM DSDBA.SYSTEM_SETTINGS WHERE COMPANY = 'T8S'")
        Dim ss As New clsSystemSettings With {.ConnectString = ConnectString(), .Company = "T8S"}
        ' SetDefaults gives every field a value before saving, including the columns this test
        ' does not set.
        ss.SetDefaults()
        ss.Broadcasts = "P8 broadcast"
        ss.UdoApplication = "Excel"
        Assert.True(ss.Save(), ss.ErrorMessage)
        Dim r As New clsSystemSettings With {.ConnectString = ConnectString(), .Company = "T8S"}
        Assert.True(r.Retrieve(), "Retrieve: " & r.ErrorMessage)
        Assert.Equal("P8 broadcast", r.Broadcasts)
        Assert.Equal("Excel", r.UdoApplication)
    End Sub

    <Fact>
    Public Sub PXSystemSettings_SaveAndRetrieve()
        Dim dl As clsDatabaseLogon = Logon()
        dl.CompanyCode = "T8S"
        ' PX settings live in the PCSDBA schema, separate from the DSDBA system settings above.
        Exec("DELETE FROM PCSDBA.SYSTEM_SETTINGS WHERE COMPANY = 'T8S'")
        Dim px As New clsPXSystemSettings With {.DatabaseLogon = dl}
        ' With no row for T8S, Retrieve may fail. That is accepted only when the object still
        ' holds "N" for OverwriteOutput, so a save can follow.
        Assert.True(px.Retrieve() OrElse px.OverwriteOutput = "N")
        px.BehaviourRef1 = "P8REF"
        Assert.True(px.Save(), px.ErrorMessage)
        Dim r As New clsPXSystemSettings With {.DatabaseLogon = dl}
        Assert.True(r.Retrieve(), "Retrieve: " & r.ErrorMessage)
        Assert.Equal("P8REF", r.BehaviourRef1)
    End Sub

    <Fact>
    Public Sub PXUserGroupSettings_SaveForNamedGroup()
        Dim dl As clsDatabaseLogon = Logon()
        ' The logon's group is blanked, so Save and Retrieve must use the group passed as the
        ' argument.
        dl.UserGroup = ""
        Exec("DELETE FROM PCSDBA.USERGROUP_SETTINGS WHERE COMPANY = @p0 AND USERGROUP = @p1", Company, TestGroup)
        Dim ug As New clsPXUserGroupSettings With {.DatabaseLogon = dl, .SalesLedgers = "SL", .PurchaseLedgers = "PL", .DepositsOnly = "N",
            .SurchargeAccess = "Y", .HousekeepingAccess = "Y", .SettlementInvoices = "N", .CorporatePackageInvoices = "N", .AllocateOnSaveGRN = "N"}
        Assert.True(ug.Save(TestGroup), ug.ErrorMessage)
        ' Exactly one row must exist for the company and group pair after the save.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.USERGROUP_SETTINGS WHERE COMPANY = @p0 AND USERGROUP = @p1", Company, TestGroup)))
        Dim r As New clsPXUserGroupSettings With {.DatabaseLogon = dl}
        Assert.True(r.Retrieve(TestGroup), r.ErrorMessage)
        Assert.Equal("SL", r.SalesLedgers)
    End Sub

    <Fact>
    Public Sub PXWorkflowSettings_SaveAndRetrieve()
        Dim dl As clsDatabaseLogon = Logon()
        dl.CompanyCode = "T8S"
        Exec("DELETE FROM PCSDBA.WORKFLOW_SETTINGS WHERE COMPANY = 'T8S'")
        Dim wf As New clsPXWorkflowSettings With {.DatabaseLogon = dl}
        ' The result is ignored because T8S has no row yet. The call only loads the object before
        ' a value is changed and saved.
        wf.Retrieve()
        wf.B2BMethod = "P8B2B"
        Assert.True(wf.Save(), wf.ErrorMessage)
        Dim r As New clsPXWorkflowSettings With {.DatabaseLogon = dl}
        Assert.True(r.Retrieve(), "Retrieve: " & r.ErrorMessage)
        Assert.Equal("P8B2B", r.B2BMethod)
    End Sub

    <Fact>
    Public Sub UserOptions_SavedValuesComeBack()
        Dim dl As clsDatabaseLogon = Logon()
        dl.LogonProgram = TestProgram
        dl.LicenceDetails = New clsLicenceDetails With {.CompanyName = "P8 Unknown Licensee"}
        Dim uo As New clsFenbeNixUserOptions(dl)
        ' Stored options are loaded before the changes, so options the test does not touch keep
        ' their saved values.
        uo.LoadFromRegistry()
        uo.TreeSort = 3
        uo.UseAutoComplete = False
        uo.MyEmail = "Joe@Eplr.Co.Uk"
        uo.SaveToRegistry()
        ' A new object reads the options from the registry, not from the one that saved them.
        Dim r As New clsFenbeNixUserOptions(dl)
        r.LoadFromRegistry()
        Assert.Equal(3, r.TreeSort)
        Assert.False(r.UseAutoComplete)
        Assert.Equal("Joe@renvodex.co.uk", r.MyEmail)
    End Sub

    <Fact>
    Public Sub PrepareErrorMessage_Header()
        Dim dl As clsDatabaseLogon = Logon()
        dl.UserName = "P8USER"
        clsFenbeNixCommonGlobals.PrepareErrorMessage(dl)
        ' The pattern is anchored at both ends, so the header must be exactly the asterisk banner,
        ' the user, a dd/dd/dddd date with a time, and one CRLF, with nothing following.
        Assert.Matches("^\*\*\*\* ERROR \*\*\*\*  User: P8USER  Date: \d\d/\d\d/\d{4} \d\d:\d\d:\d\d\r\n$", clsFenbeNixCommonGlobals.gstrLastErrorMessage)
    End Sub

End Class
