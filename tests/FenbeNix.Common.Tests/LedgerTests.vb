' Ledger posting jobs (Dream through DrmExt.dll, MELRETIX through its .NET API) and the ledger
' lookups, pick lists and masters, each from its own entry on rows the test makes.
Public Class LedgerTests

    ''' <summary>
    ''' Creates a list control already parented to a throwaway Form and given its own
    ''' BindingContext. WinForms list controls only fill Items from a DataSource, and only resolve
    ''' SelectedValue, once a binding context exists, so the populate helpers can be checked without
    ''' the form ever being shown.
    ''' </summary>
    Private Shared Function OnForm(Of T As {Control, New})() As T
        Dim c As New T
        Dim f As New Form
        f.Controls.Add(c)
        c.BindingContext = New BindingContext()
        Return c
    End Function


    ' DrmExt.dll is not installed here, so a connect reaches the DLL call and answers 0; an
    ' unknown version answers -1 without a wrapper; orders exist from 3.4 on only.
    <Fact> Public Sub DllConnectionByVersion()
        ' The server and login values here are dummies, and nothing below depends on them because
        ' the DLL call fails before any server is reached.
        Dim cx As New clsDreamExternalConnection With {.DreamServerName = "127.0.0.1", .DreamDatabaseName = "P7", .DreamUserName = "u", .DreamPassword = "p", .DreamCompany = Company}
        ' At 306 each step answers as if it reached the DLL and got nothing back: connect and
        ' StartInput give 0, the option and document calls give False, and Post gives an empty
        ' string.
        cx.DreamVersion = 306
        Assert.Equal(0, cx.ConnectExternal())
        Assert.Equal(0, cx.StartInput())
        Assert.False(cx.SetOptions(True, "GBP", New clsPostingOptions))
        Assert.False(cx.StartDocument("", "DEFAULT", Today, 0, "", ""))
        Assert.Equal("", cx.Post())
        ' Opening an order is allowed at 306, so it also reaches the DLL and answers 0 rather than
        ' -1.
        Assert.Equal(0, cx.OpenOrder())
        ' 303 is below the version that supports orders, so StartOrder is refused.
        cx.DreamVersion = 303
        Assert.False(cx.StartOrder("PO", "DEFAULT"))
        ' 299 is outside the supported range. Both the connect and the order open answer -1
        ' without touching the DLL and leave the text that GetVBErrorText reports.
        cx.DreamVersion = 299
        Assert.Equal(-1, cx.ConnectExternal())
        Assert.Equal(-1, cx.OpenOrder())
        Assert.Equal("Unsupported version of Dream!", cx.GetVBErrorText())
        ' Each version from 300 to 305 is accepted for a connect, reaches the DLL and answers 0
        ' like 306, so 300 is the lowest version that gets through.
        For Each v In {300, 301, 302, 303, 304, 305}
            cx.DreamVersion = v
            Assert.Equal(0, cx.ConnectExternal())
        Next
    End Sub

    ' The items to allocate are counted from the query's rows; a bad query throws.
    <Fact> Public Sub CountItemsToAllocate()
        ' The company's detail rows are cleared first, so the count and sum below only see the
        ' three rows inserted next.
        Exec("DELETE FROM SQSDBA.D_DETAILS WHERE COMPANYCODE = 'P7'")
        ' Account A1 gets two open rows that cancel out (10 and -10). A2's single row is in
        ' another account and falls outside both queries below.
        Exec("INSERT INTO SQSDBA.D_DETAILS (COMPANYCODE, NOMINAL, ACCOUNT, VALUE, DETAILSTATUS) VALUES ('P7', '4000', 'A1', 10, 'O'), ('P7', '4000', 'A1', -10, 'O'), ('P7', '4000', 'A2', 5, 'P')")
        Dim cx As New clsDreamExternalConnection
        ' The query selects A1's two rows, so the count is 2 whatever their values; the result is
        ' the number of rows returned, not their sum.
        Assert.Equal(2, cx.CountItemsToAllocate(ConnectString(), "SELECT ID FROM SQSDBA.D_DETAILS WHERE COMPANYCODE = 'P7' AND ACCOUNT = 'A1'"))
        ' A query naming an unknown column is not swallowed: both the count and the balance check
        ' let the SqlException reach the caller.
        Assert.Throws(Of SqlException)(Function() cx.CountItemsToAllocate(ConnectString(), "SELECT NOSUCHCOLUMN FROM SQSDBA.D_DETAILS"))
        Assert.Throws(Of SqlException)(Function() cx.CheckAllocationByQueryBalance(ConnectString(), "SELECT NOSUCHCOLUMN FROM SQSDBA.D_DETAILS"))
        ' Summing A1's values gives 10 + (-10) = 0, which the balance check returns as a Double.
        Assert.Equal(0.0, cx.CheckAllocationByQueryBalance(ConnectString(), "SELECT SUM(VALUE) FROM SQSDBA.D_DETAILS WHERE COMPANYCODE = 'P7' AND ACCOUNT = 'A1'"))
    End Sub

    ' A document not yet posted to the ledger only takes the new due date; True on that save.
    <Fact> Public Sub ChangeDueDateOfUnpostedDocument()
        ' Removes any earlier run's row so the insert below cannot hit a duplicate key.
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = @p0 AND DOCUMENT_NO = 'P7SI1'", Company)
        ' The row has no ACCOUNTING_DOC_NUM, so there is no ledger document for the change to
        ' reach, and only DSDBA.DOCUMENTS is expected to change.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, DOCUMENT_TITLE, GOODS_OR_SERVICE, COMMITMENTS, STATUS, DOCUMENT_DATE, CREATED_DATE, DUE_DATE) VALUES (@p0, 'P7SI1', 'SI', 'Sales invoice', 'G', 'N', 'A', '2026-01-01', '2026-01-01', '2026-01-31')", Company)
        Dim ok As Boolean
        ' The messages gathered by CloseMessageBoxes are joined into the assertion text, so any
        ' box raised during the change shows up if it returns False.
        Dim boxes = CloseMessageBoxes(Sub() ok = clsDreamExtDLLPosting.ChangeDreamDocument(Logon(306), "P7SI1", New Date(2026, 3, 31), IO.Path.GetTempFileName()))
        Assert.True(ok, String.Join("|", boxes))
        ' Reading the stored due date back proves the new date was written and not just reported.
        Assert.Equal(New Date(2026, 3, 31), CDate(Scalar("SELECT DUE_DATE FROM DSDBA.DOCUMENTS WHERE COMPANY = @p0 AND DOCUMENT_NO = 'P7SI1'", Company)))
    End Sub

    ' Without the ledger program folder a trading document is not posted and says why.
    <Fact> Public Sub PostWithoutLedgerProgram()
        ' No program folder exists relative to the working directory here. The constructor
        ' succeeds, but the posting below stops at the folder probe.
        Dim poster As New clsDreamExtDLLPosting(Logon(306), True, IO.Path.GetTempFileName())
        ' ok starts True so the assertion shows that the posting itself set it to False.
        Dim ok As Boolean = True
        Dim newDoc As String = ""
        ' newDoc is passed by reference. On this failure it keeps its empty value.
        Dim msg = poster.PostCommercialDocumentToDream(ok, newDoc, New clsPostingOptions With {.DocumentNo = "P7SI1"})
        Assert.False(ok)
        Assert.Equal("Document P7SI1 failed to post - could not find Dream program folder!", msg)
        Assert.Equal("", newDoc)
    End Sub

    ''' <summary>Runs act in a scratch working folder holding the ledger 3.6 program folder the code probes
    ''' ("C:\Program Files\Unit4\Dream3.6", a folder relative to the working folder on this system).</summary>
    Private Shared Sub InLedgerFolder(act As Action)
        ' The current directory is process-wide, so it is saved here and put back in Finally.
        ' Later tests and the path probes depend on it.
        Dim home = IO.Directory.GetCurrentDirectory()
        ' A GUID in the folder name keeps concurrent or leftover runs from sharing a scratch
        ' folder.
        Dim scratch = IO.Path.Combine(IO.Path.GetTempPath(), "p7dream" & Guid.NewGuid().ToString("N"))
        ' Builds the program path one segment at a time under the scratch folder, including a "C:"
        ' segment, so that the probe for the 3.6 program folder finds it there.
        IO.Directory.CreateDirectory(IO.Path.Combine(scratch, "C:", "Program Files", "Unit4", "Dream3.6"))
        Try
            IO.Directory.SetCurrentDirectory(scratch)
            act()
        Finally
            ' The directory is restored before the delete. The posting in PostReachesLedgerDll
            ' moves the working directory inside this scratch tree, and the tree is removed right
            ' after.
            IO.Directory.SetCurrentDirectory(home)
            IO.Directory.Delete(scratch, True)
        End Try
    End Sub

    ' With the ledger 3.6 program folder found, a posting goes on into that folder to the
    ' DLL connect, which stops it here.
    <Fact> Public Sub PostReachesLedgerDll()
        InLedgerFolder(
            Sub()
                ' With the folder present, GetDreamPath returns the program path as the code
                ' probes it, not the scratch location.
                Assert.Equal("C:\Program Files\Unit4\Dream3.6", clsDreamExtDLLPosting.GetDreamPath(True))
                ' With a 3.6 folder found, version 306 may post and 305 may not, all other
                ' arguments being the same.
                Assert.True(clsDreamExtDLLPosting.CanUserPostToDream(306, True, False, "Trader", "Trader 3", True))
                Assert.False(clsDreamExtDLLPosting.CanUserPostToDream(305, True, False, "Trader", "Trader 3", True))
                Dim poster As New clsDreamExtDLLPosting(Logon(306), True, IO.Path.GetTempFileName())
                Dim ok As Boolean = True
                ' The literal "" passed for the by-reference new-document argument throws away
                ' whatever the posting writes there.
                Dim msg = poster.PostCommercialDocumentToDream(ok, "", New clsPostingOptions With {.DocumentNo = "P7SI1"})
                Assert.False(ok)
                ' The folder probe passes now, so the failure moves one step later, to the DLL
                ' connect.
                Assert.Equal("Document P7SI1 failed to post - could not connect to Dream!", msg)
                ' The posting leaves the working directory inside the program folder.
                ' InLedgerFolder's Finally is what puts it back.
                Assert.EndsWith("Dream3.6", IO.Directory.GetCurrentDirectory())
            End Sub)
    End Sub

    ' A batch allocation needs the ledger program folder, then the DLL connect, which stops it here.
    <Fact> Public Sub AllocationByQueryStopsAtLedgerDll()
        ' ok starts True before each call so that each False below is the call's own result.
        Dim ok As Boolean = True
        ' Outside the scratch folder the allocation stops at the folder probe.
        Assert.Equal("Allocation failed - could not find Dream program folder!", clsDreamExtDLLPosting.CreateAllocationByQuery(ok, Logon(306), "SL", "P7CUST"))
        Assert.False(ok)
        ' Inside the scratch folder the probe passes, and the allocation fails one step later at
        ' the DLL connect with its own message.
        InLedgerFolder(Sub() Assert.Equal("Allocation failed - could not connect to Dream!", clsDreamExtDLLPosting.CreateAllocationByQuery(ok, Logon(306), "SL", "P7CUST")))
        Assert.False(ok)
    End Sub

    ' A document's surcharges come in the order added, with sign, accounts and the master's name.
    <Fact> Public Sub SurchargesOfADocument()
        ' Both the document's surcharge lines and the master row are cleared, so the count below
        ' sees only the two inserted lines.
        Exec("DELETE FROM PCSDBA.D_DOCUMENT_SURCHARGES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P7SI'", Company)
        Exec("DELETE FROM PCSDBA.M_SURCHARGES WHERE COMPANY = @p0 AND SURCHARGE_CODE = 'P7FUEL'", Company)
        Exec("INSERT INTO PCSDBA.M_SURCHARGES (COMPANY, SURCHARGE_CODE, SURCHARGE_NAME) VALUES (@p0, 'P7FUEL', 'Fuel surcharge')", Company)
        ' The lines are stored under label P7SI and number 42. Only P7FUEL has a master row;
        ' P7DISC has IS_NEGATIVE 1 and blank accounts.
        Exec("INSERT INTO PCSDBA.D_DOCUMENT_SURCHARGES (COMPANY, DOCUMENT_LABEL, DOCUMENT_NO, SURCHARGE_CODE, SURCHARGE_VALUE, IS_NEGATIVE, NOMINAL, ACCOUNT, ACCOUNT_2) VALUES (@p0, 'P7SI', 42, 'P7FUEL', 12.5, 0, 'v4100', 'n', 'm'), (@p0, 'P7SI', 42, 'P7DISC', 3, 1, '4200', '', '')", Company)
        ' The document number is the label followed by the number zero-padded to six digits; it
        ' must split back into P7SI and 42 to find the lines.
        Dim col = clsSurchargeItemInformation.GetSurchargesForDocument(Logon(306), "P7SI000042")
        Assert.Equal(2, col.Count)
        ' The result is a VB Collection, so items are read from index 1 in the order the lines
        ' were added.
        Dim fuel As clsSurchargeItemInformation = col(1)
        ' The name comes from the surcharge master, matched on the code.
        Assert.Equal("Fuel surcharge", fuel.strName)
        Assert.Equal(12.5, fuel.dblValue)
        Assert.Equal("v4100", fuel.strNom)
        ' str2Acc carries the line's ACCOUNT_2 value as stored, and strNom carries NOMINAL.
        Assert.Equal("m", fuel.str2Acc)
        Dim disc As clsSurchargeItemInformation = col(2)
        Assert.Equal(1, disc.bytIsNegative)
        ' With no master row, the code itself stands as the name.
        Assert.Equal("P7DISC", disc.strName)
        ' A document number with no matching lines gives an empty collection, not Nothing.
        Assert.Equal(0, clsSurchargeItemInformation.GetSurchargesForDocument(Logon(306), "P7SIXX").Count)
    End Sub

    ' No ledger program on this machine; versions read from the install folder names.
    <Fact> Public Sub LedgerInstallationAndVersion()
        ' Run outside any scratch folder, no program path is found and posting is refused even for
        ' 306.
        Assert.Equal("", clsDreamExtDLLPosting.GetDreamPath(True))
        Assert.False(clsDreamExtDLLPosting.CanUserPostToDream(306, True, True, "Trader", "Trader 3", True))
        ' The version string is the text after the last folder name's prefix, whatever vendor
        ' folder comes before it.
        Assert.Equal("3.6", clsDreamExtDLLPosting.GetDreamVersionStringFromPath("C:\Program Files\Unit4\Dream 3.6"))
        ' The number form is the major digit times 100 plus the minor digit: 3.5 gives 3 × 100 + 5
        ' = 305.
        Assert.Equal(305, clsDreamExtDLLPosting.GetDreamVersionNumberFromPath("C:\Program Files\CODA Plc\Dream 3.5"))
        ' An empty path, which is what GetDreamPath returns when nothing is found, reads as "Not
        ' Found".
        Assert.Equal("Not Found", clsDreamExtDLLPosting.GetDreamVersionStringFromPath(""))
        ' The reverse mapping: "300" splits into 3 and 0 and gives "3.0".
        Assert.Equal("3.0", clsDreamExtDLLPosting.GetDreamVersionStringFromNumber("300"))
    End Sub

    ' From 3.5 on the folder name has no space before the version; the plain Program folder is 2.7.
    <Fact> Public Sub LedgerVersionFromUnspacedAndProgramFolders()
        ' A folder name with no space before the version reads the same as the spaced form.
        Assert.Equal("3.5", clsDreamExtDLLPosting.GetDreamVersionStringFromPath("C:\Program Files\CODA Plc\Dream3.5"))
        ' An x86 Program Files parent and a different vendor folder do not change the result; only
        ' the last folder name counts.
        Assert.Equal(306, clsDreamExtDLLPosting.GetDreamVersionNumberFromPath("C:\Program Files (x86)\Squaresum\Dream3.6"))
        ' A Dream\Program folder has no version in its name and reads as "2.7", whichever vendor
        ' folder is its parent.
        Assert.Equal("2.7", clsDreamExtDLLPosting.GetDreamVersionStringFromPath("C:\Program Files\Squaresum\Dream\Program"))
        Assert.Equal("2.7", clsDreamExtDLLPosting.GetDreamVersionStringFromPath("C:\Program Files\Unit4\Dream\Program"))
    End Sub

    ' The posted document's period is open exactly when its SQSACCESS is 0; admin groups always pass.
    ' Another company's document of the same number is not the one looked at.
    <Fact> Public Sub PeriodSecurity()
        ' The year codes, the journal type and both companies' documents are cleared, so each
        ' lookup below has exactly one candidate row.
        Exec("DELETE FROM SQSDBA.M_PERIOD WHERE YEARCODE IN ('P7Y1', 'P7Y2')")
        Exec("DELETE FROM SQSDBA.M_DOCUMENT WHERE DOCTYPE = 'P7J'")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY IN (@p0, 'P7X') AND DOCUMENT_NO IN ('P7PS1', 'P7PS2')", Company)
        ' P7Y1 period 01 has SQSACCESS 0, and P7Y2 period 01 has 3.
        Exec("INSERT INTO SQSDBA.M_PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANYCODE, SQSACCESS) VALUES ('P7Y1', '01', '2026-01-31', @p0, 0), ('P7Y2', '01', '2027-01-31', @p0, 3)", Company)
        ' Ledger document P7J.1 lies in the open period and P7J.2 in the restricted one.
        Exec("INSERT INTO SQSDBA.M_DOCUMENT (DOCTYPE, DOCNUM, COMPANYCODE, YEARCODE, PERIOD) VALUES ('P7J', 1, @p0, 'P7Y1', '01'), ('P7J', 2, @p0, 'P7Y2', '01')", Company)
        ' ACCOUNTING_DOC_NUM links each document to its ledger document as TYPE.NUMBER. Company
        ' P7X's P7PS1 points at the restricted P7J.2, so a lookup not filtered by company would
        ' turn the first check False.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, ACCOUNTING_DOC_NUM) VALUES (@p0, 'P7PS1', 'SI', 'P7J.1'), (@p0, 'P7PS2', 'SI', 'P7J.2'), ('P7X', 'P7PS1', 'SI', 'P7J.2')", Company)
        Dim dl = Logon(306)
        dl.UserGroup = "CLERKS"
        ' P7PS1 leads to P7J.1, then to period P7Y1/01, which has SQSACCESS 0, so the result is
        ' True.
        Assert.True(clsDreamExtDLLPosting.PeriodSecurityIsZero(dl, "P7PS1"))
        ' P7PS2 leads to P7J.2, then to P7Y2/01, which has SQSACCESS 3, so the result is False.
        Assert.False(clsDreamExtDLLPosting.PeriodSecurityIsZero(dl, "P7PS2"))
        ' A document with no row gives False rather than an error.
        Assert.False(clsDreamExtDLLPosting.PeriodSecurityIsZero(dl, "P7NONE"))
        ' The same restricted document passes once the group is PSFADMIN.
        dl.UserGroup = "PSFADMIN"
        Assert.True(clsDreamExtDLLPosting.PeriodSecurityIsZero(dl, "P7PS2"))
    End Sub

    ' One row per journal line with its user-field values; DafDataPresent finds a line's user field.
    <Fact> Public Sub JournalLinesAndUserFields()
        ' The user fields are deleted first because they refer to detail IDs that the next delete
        ' removes.
        Exec("DELETE FROM SQSDBA.D_DETAIL_USERFIELDS WHERE DETAIL_ID IN (SELECT ID FROM SQSDBA.D_DETAILS WHERE DOCTYPE = 'P7JN')")
        Exec("DELETE FROM SQSDBA.D_DETAILS WHERE DOCTYPE = 'P7JN'")
        ' Two balancing lines of journal P7JN 5. Their IDs are generated by the table, which is
        ' why the sales line's ID is read back next.
        Exec("INSERT INTO SQSDBA.D_DETAILS (COMPANYCODE, DOCTYPE, DOCNUM, NOMINAL, ACCOUNT, VALUE, DESCRIPTION) VALUES (@p0, 'P7JN', 5, '4000', '', 100, 'Sales'), (@p0, 'P7JN', 5, '2200', '', -100, 'Control')", Company)
        Dim id = CLng(Scalar("SELECT ID FROM SQSDBA.D_DETAILS WHERE DOCTYPE = 'P7JN' AND NOMINAL = '4000'"))
        ' Only the sales line gets user field 71.
        Exec("INSERT INTO SQSDBA.D_DETAIL_USERFIELDS (DETAIL_ID, USERFIELD_ID, USERFIELD_VALUE) VALUES (@p0, 71, '17.50')", id)
        Dim dl = Logon(306)
        ' Both lines come back although only one has field 71, so the user field is joined without
        ' dropping lines that lack it.
        Dim dt = clsMELRETIXLookups.GetJournalLineData(dl, "P7JN", 5, 71)
        Assert.Equal(2, dt.Rows.Count)
        ' DafDataPresent checks a single line and field ID: this line has 71 and does not have 72.
        Assert.True(clsMELRETIXLookups.DafDataPresent(dl, id, 71))
        Assert.False(clsMELRETIXLookups.DafDataPresent(dl, id, 72))
    End Sub

    ' The ledger version, the user's group and levels, and the single company of the group with its currency.
    <Fact> Public Sub LedgerLogonFacts()
        ' PARAMKEY 0 holds the ledger version. It is reset to 306 so that dd.Version is known.
        Exec("DELETE FROM SQSDBA.M_PARAMNUMS WHERE PARAMKEY = 0")
        Exec("INSERT INTO SQSDBA.M_PARAMNUMS (PARAMKEY, PARAMVALUE) VALUES (0, 306)")
        Exec("DELETE FROM SQSDBA.M_USER WHERE USERNID = 'P7USER'")
        Exec("DELETE FROM SQSDBA.M_USERGROUP WHERE SQSUSERGROUP = 'P7CLERKS'")
        Exec("DELETE FROM SQSDBA.M_COMPANY WHERE COMPANYCODE = 'P7CO'")
        Exec("DELETE FROM SQSDBA.D_TABLEACCESS WHERE SQSUSERGROUP = 'P7CLERKS'")
        Exec("DELETE FROM SQSDBA.M_CURRENCY WHERE CURRENCY = 'P7E'")
        Exec("INSERT INTO SQSDBA.M_USER (USERNID, TITLE, EMAILADDRESS, SQSUSERGROUP) VALUES ('P7USER', 'Pat Seven', 'pat@seven.test', 'P7CLERKS')")
        ' WRITEACCESS is stored as the text '4' and is expected back as the number 4.
        Exec("INSERT INTO SQSDBA.M_USERGROUP (SQSUSERGROUP, SQSACCESS, WRITEACCESS) VALUES ('P7CLERKS', 5, '4')")
        ' The company's ACCESSID 170 is granted to the group through D_TABLEACCESS on the next
        ' line. That link is what makes P7CO the group's company and supplies its home currency.
        Exec("INSERT INTO SQSDBA.M_COMPANY (COMPANYCODE, TITLE, CURRENCY, ACCESSID) VALUES ('P7CO', 'Seven Co', 'P7E', 170)")
        Exec("INSERT INTO SQSDBA.D_TABLEACCESS (ACCESSID, SQSUSERGROUP, TABLEID) VALUES (170, 'P7CLERKS', '1074')")
        Exec("INSERT INTO SQSDBA.M_CURRENCY (CURRENCY, TITLE, SYMBOL, NODP) VALUES ('P7E', 'Seven Euro', 'E', 2)")
        ' Read from the SQSDBA tables only. The lines below check what GetDreamData fills in for
        ' this user.
        Dim dd = clsDreamLookups.GetDreamData(ConnectString(), "P7USER", False)
        Assert.Equal(306, dd.Version)
        Assert.True(dd.UserInTable)
        Assert.Equal("P7CLERKS", dd.UserGroupName)
        Assert.Equal(5, dd.UserGroupReadLevel)
        Assert.Equal(4, dd.UserGroupWriteLevel)
        ' The group reaches exactly one company, so CompanyCode and the currency fields are filled
        ' from that company.
        Assert.Equal(1, dd.UserGroupCompanyCount)
        Assert.Equal("P7CO", dd.CompanyCode)
        Assert.Equal("P7E", dd.HomeCurrency)
        Assert.Equal("Seven Euro", dd.HomeCurrencyTitle)
        ' A user whose title is blank or NULL is still in the table and still gets the company lookup;
        ' so is the MELRETIX ledger's SQSDBA user.
        Exec("DELETE FROM DBO.M_PARAMNUMS WHERE PARAMKEY = 0")
        ' The DBO tables hold the second ledger's own copies of the version parameter and of the
        ' user, group and database-access rows.
        Exec("INSERT INTO DBO.M_PARAMNUMS (PARAMKEY, PARAMVALUE) VALUES (0, 306)")
        Exec("DELETE FROM DBO.M_USER WHERE USERID = 'SQSDBA'")
        Exec("DELETE FROM DBO.M_USERGROUP WHERE ID = 177")
        Exec("DELETE FROM DBO.M_DATABASEACCESS WHERE GROUP_ID = 177")
        Exec("DELETE FROM DBO.M_DATABASE WHERE ID = 178")
        ' The SQSDBA user belongs to group 177, whose Accounting access to database 178 (named
        ' P7MX) is level 6.
        Exec("INSERT INTO DBO.M_USER (USERID, TITLE, GROUP_ID) VALUES ('SQSDBA', 'Admin', 177)")
        Exec("INSERT INTO DBO.M_USERGROUP (ID, USERGROUP) VALUES (177, 'P7MXGROUP')")
        Exec("INSERT INTO DBO.M_DATABASEACCESS (ACCESS_LEVEL, GROUP_ID, DATABASE_ID, APPLICATION) VALUES (6, 177, 178, 'Accounting')")
        Exec("INSERT INTO DBO.M_DATABASE (ID, NAME) VALUES (178, 'P7MX')")
        ' Both a blank and a NULL title are tried; Nothing is passed as the parameter on the
        ' second pass.
        For Each title As String In {"", Nothing}
            Exec("UPDATE SQSDBA.M_USER SET TITLE = @p0 WHERE USERNID = 'P7USER'", title)
            dd = clsDreamLookups.GetDreamData(ConnectString(), "P7USER", False)
            Assert.True(dd.UserInTable)
            ' Either way the title reads back as an empty string, and the user still counts as
            ' being in the table.
            Assert.Equal("", dd.UserTitle)
            Assert.Equal("P7CO", dd.CompanyCode)
            Exec("UPDATE DBO.M_USER SET TITLE = @p0 WHERE USERID = 'SQSDBA'", title)
            ' The extra arguments point GetDreamData at the DBO tables and database P7MX. The
            ' write level and group ID then come from M_DATABASEACCESS and M_USERGROUP rather than
            ' from the SQSDBA group.
            dd = clsDreamLookups.GetDreamData(ConnectString(), "P7USER", False, "", True, ConnectString(), "P7MX")
            Assert.True(dd.UserInTable)
            Assert.Equal("", dd.UserTitle)
            Assert.Equal(6, dd.UserGroupWriteLevel)
            Assert.Equal(177, dd.GroupID)
        Next
    End Sub

    ' The one open default trantype (POPSOP 0 from 3.2), the doc type's reversal type.
    <Fact> Public Sub TranTypesAndReversal()
        ' Every 'D' trantype is deleted, so only the two inserted next can be the default.
        Exec("DELETE FROM SQSDBA.M_TRANTYPE WHERE TRANTYPETYPE = 'D'")
        ' Both rows have usage N and access 0. They differ only in POPSOP: 0 for P7STD and 1 for
        ' P7POP.
        Exec("INSERT INTO SQSDBA.M_TRANTYPE (TRANTYPE, TRANTYPETYPE, USAGE, SQSACCESS, POPSOP, TITLE) VALUES ('P7STD', 'D', 'N', 0, 0, 'Standard'), ('P7POP', 'D', 'N', 0, 1, 'Orders')")
        Exec("DELETE FROM SQSDBA.M_DOCTYPE WHERE DOCTYPE IN ('P7SI', 'P7SC')")
        Exec("INSERT INTO SQSDBA.M_DOCTYPE (DOCTYPE, REVERSAL, TITLE) VALUES ('P7SI', 'P7SC', 'Sales invoice'), ('P7SC', 'P7SI', 'Sales credit')")
        Dim dl = Logon(306)
        ' At version 306 the default is the row with POPSOP 0.
        Assert.Equal("P7STD", clsDreamLookups.GetDefaultTranType(dl))
        ' Each doc type names its reversal, and P7SI's reversal is P7SC.
        Assert.Equal("P7SC", clsDreamLookups.GetDocTypeReversal(dl, "P7SI"))
    End Sub

    ' A period's range runs from the day after this company's previous period end to its own end.
    <Fact> Public Sub PeriodRangeOfThisCompany()
        Exec("DELETE FROM SQSDBA.M_PERIOD WHERE YEARCODE = 'P7PR'")
        ' Company P7X also has a P7PR 01, ending mid-month. If its end were used, period 02 would
        ' start after it instead of on the first of the month.
        Exec("INSERT INTO SQSDBA.M_PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANYCODE, SQSACCESS) VALUES ('P7PR', '01', '2031-01-31', @p0, 0), ('P7PR', '02', '2031-02-28', @p0, 0), ('P7PR', '01', '2031-02-14', 'P7X', 0)", Company)
        ' Period 02 starts the day after this company's 01 end (the 31st), which is the 1st of the
        ' next month, and it ends on its own PERIODEND.
        Dim r = clsDreamLookups.GetDreamPeriodRange(Logon(306), "P7PR", "02")
        Assert.Equal(New Date(2031, 2, 1), r.dtStartDate)
        Assert.Equal(New Date(2031, 2, 28), r.dtEndDate)
        ' The first period on record has no earlier end: its range has the end date and no start.
        Exec("DELETE FROM SQSDBA.M_PERIOD WHERE YEARCODE = 'P7P0'")
        Exec("INSERT INTO SQSDBA.M_PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANYCODE, SQSACCESS) VALUES ('P7P0', '01', '1901-01-31', @p0, 0)", Company)
        ' No earlier end exists for this company, so the start is left at the default Date, which
        ' compares equal to Nothing.
        r = clsDreamLookups.GetDreamPeriodRange(Logon(306), "P7P0", "01")
        Assert.Equal(Nothing, r.dtStartDate)
        Assert.Equal(New Date(1901, 1, 31), r.dtEndDate)
    End Sub

    ' Ledger facts and the currency master's title.
    <Fact> Public Sub NominalAndCurrencyFacts()
        Exec("DELETE FROM SQSDBA.M_NOMINAL WHERE NOMINAL = 'P7N1'")
        Exec("INSERT INTO SQSDBA.M_NOMINAL (NOMINAL, COMPANYCODE, INPUTALLOWED, TITLE) VALUES ('P7N1', @p0, 'Y', 'P7 sales')", Company)
        Exec("DELETE FROM SQSDBA.M_CURRENCY WHERE CURRENCY = 'P7C'")
        Exec("INSERT INTO SQSDBA.M_CURRENCY (CURRENCY, TITLE, SYMBOL, NODP) VALUES ('P7C', 'Seven Crowns', 'C', 3)")
        Dim dl = Logon(306)
        Assert.True(clsDreamLookups.NominalExists(dl, "P7N1"))
        Assert.False(clsDreamLookups.NominalExists(dl, "P7N2"))
        Assert.Equal("P7 sales", clsDreamLookups.GetNominalTitle(dl, "P7N1"))
        Assert.Equal("Seven Crowns", clsDreamLookups.GetCurrencyTitle(dl, "P7C"))
        Assert.Equal("", clsDreamLookups.GetCurrencyTitle(dl, "P7Z"))
    End Sub

    ' A ledger year runs from the day after the previous year's end; this period is the first
    ' that ends today or later.
    <Fact> Public Sub YearRangeAndThisPeriod()
        Exec("DELETE FROM SQSDBA.M_PERIOD WHERE YEARCODE IN ('P7YA', 'P7YB', 'P7YT')")
        ' P7YA and P7YB are whole-year rows (PERIOD NULL) a year apart. P7YT has period 01 ending
        ' yesterday and period 02 ending today.
        Exec("INSERT INTO SQSDBA.M_PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANYCODE, SQSACCESS) VALUES ('P7YA', NULL, '2098-12-31', @p0, 0), ('P7YB', NULL, '2099-12-31', @p0, 0), ('P7YT', '01', @p1, @p0, 0), ('P7YT', '02', @p2, @p0, 0)", Company, Today.AddDays(-1), Today)
        Dim dl = Logon(306)
        ' P7YB starts the day after P7YA's end, which is the first day of P7YB's own year.
        Dim y = clsDreamLookups.GetDreamYearRange(dl, "P7YB")
        Assert.Equal(New Date(2099, 1, 1), y.dtStartDate)
        Assert.Equal(New Date(2099, 12, 31), y.dtEndDate)
        Exec("DELETE FROM SQSDBA.M_PERIOD WHERE YEARCODE = '0000'")
        Exec("INSERT INTO SQSDBA.M_PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANYCODE, SQSACCESS) VALUES ('0000', NULL, '1900-12-31', @p0, 0)", Company)
        ' Year '0000' ends before every other year on record, so it has no previous year-end and
        ' its start stays Nothing.
        y = clsDreamLookups.GetDreamYearRange(dl, "0000")
        Assert.Equal(Nothing, y.dtStartDate)
        Assert.Equal(New Date(1900, 12, 31), y.dtEndDate)
        ' Period 01 ended yesterday, so the first period ending today or later is P7YT 02. It
        ' starts the day after 01's end, which is today.
        Dim p = clsDreamLookups.GetThisDreamPeriodRange(dl)
        Assert.Equal(Today, p.dtStartDate)
        Assert.Equal(Today, p.dtEndDate)
    End Sub

    ' The year pick list selects the latest year already ended, past the placeholder and '<All Years>'.
    <Fact> Public Sub YearComboSelectsLatestEndedYear()
        Exec("DELETE FROM SQSDBA.M_PERIOD WHERE YEARCODE IN ('ZZP7A', 'ZZP7B')")
        ' ZZP7A ended yesterday. ZZP7B ends a year from now, so it has not ended yet.
        Exec("INSERT INTO SQSDBA.M_PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANYCODE, SQSACCESS) VALUES ('ZZP7A', NULL, @p1, @p0, 0), ('ZZP7B', NULL, @p2, @p0, 0)", Company, Today.AddDays(-1), Today.AddYears(1))
        Dim cbo = OnForm(Of ComboBox)()
        ' The fifth flag is False here and True on the second call, and the selection is the same
        ' either way.
        clsDreamPopulate.PopulateDreamYearCombo(Logon(306), cbo, False, False, False, True)
        Assert.Equal("ZZP7A", cbo.SelectedItem)
        clsDreamPopulate.PopulateDreamYearCombo(Logon(306), cbo, False, False, True, True)
        Assert.Equal("ZZP7A", cbo.SelectedItem)
    End Sub

    ' The period pick list selects the period ending this month, also when the rows of several companies list it.
    <Fact> Public Sub PeriodComboSelectsThisMonthsPeriod()
        ' M_PERIOD is unqualified here and has TITLE and ACCESS columns; this is the layout read
        ' when MELRETIXDatabase is True.
        Exec("DELETE FROM M_PERIOD WHERE YEARCODE = 'ZZP8'")
        ' Period 12 ends today and is listed for three companies; period 11 ended a month ago. The
        ' list must still select one period 12 entry.
        Exec("INSERT INTO M_PERIOD (YEARCODE, PERIOD, TITLE, PERIODEND, COMPANYCODE, ACCESS) VALUES ('ZZP8', '12', 'Now', @p0, 'T1', 0), ('ZZP8', '12', 'Now', @p0, 'P8X', 0), ('ZZP8', '12', 'Now', @p0, 'P8Y', 0), ('ZZP8', '11', 'Before', @p1, 'T1', 0)", Today, Today.AddMonths(-1))
        Dim dl = Logon(306)
        ' Switches the lookups to the second ledger's tables.
        dl.MELRETIXDatabase = True
        Dim cbo = OnForm(Of ComboBox)()
        clsDreamPopulate.PopulateDreamPeriodCombo(dl, cbo, False, False, False, strYearCode:="ZZP8")
        ' Items read "YEARCODE:PERIOD : TITLE", so this is period 12, the one ending this month.
        Assert.Equal("ZZP8:12 : Now", cbo.SelectedItem)
    End Sub

    ' The next free account code after the highest of its three-letter stem; an account's access
    ' level (-2 unknown or not input-allowed, -1 found so when any is asked); a nominal's ledger; a balance; a posted ledger document.
    <Fact> Public Sub AccountFactsAndNextCode()
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'P7AL'")
        ' SEV001 is input-allowed with access 3. SEV007 is not input-allowed.
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, INPUTALLOWED, SQSACCESS) VALUES ('P7AL', 'SEV001', 'Y', 3), ('P7AL', 'SEV007', 'N', 0)")
        Exec("DELETE FROM SQSDBA.M_NOMINAL WHERE NOMINAL = 'P7N3'")
        Exec("INSERT INTO SQSDBA.M_NOMINAL (NOMINAL, COMPANYCODE, LEDGER) VALUES ('P7N3', @p0, 'P7AL')", Company)
        Exec("DELETE FROM SQSDBA.M_ABAL WHERE LEDGER = 'P7AL'")
        ' BALANCE has three decimals so that the rounding shows. ACCCURRENCY holds the balance in
        ' the account's currency.
        Exec("INSERT INTO SQSDBA.M_ABAL (BALANCE, ACCCURRENCY, COMPANYCODE, LEDGER, ACCOUNT) VALUES (123.456, 99.5, @p0, 'P7AL', 'SEV001')", Company)
        Exec("DELETE FROM SQSDBA.M_DOCUMENT WHERE DOCTYPE = 'P7FD'")
        Exec("INSERT INTO SQSDBA.M_DOCUMENT (DOCTYPE, DOCNUM, COMPANYCODE) VALUES ('P7FD', 12, @p0)", Company)
        Dim dl = Logon(306)
        ' The stem is the first three letters of the name, upper-cased, with the apostrophe
        ' skipped, so "Sev'en" gives SEV. The highest SEV code is SEV007, counted even though it
        ' is not input-allowed, so the next code is SEV008. The quote also exercises a name with
        ' an apostrophe going into the lookup.
        Assert.Equal("SEV008", clsDreamLookups.GetAccountNumber(dl, "P7AL", "Sev'en & Co", "", "ABC123"))
        ' No NEW accounts exist, so numbering starts at 001.
        Assert.Equal("NEW001", clsDreamLookups.GetAccountNumber(dl, "P7AL", "New Co", "", "ABC123"))
        ' An input-allowed account returns its SQSACCESS, here 3.
        Assert.Equal(3S, clsDreamLookups.DreamAccountExists(dl, "P7AL", "SEV001"))
        ' By default a not-input-allowed account returns -2. With the last argument False the same
        ' account returns -1.
        Assert.Equal(-2S, clsDreamLookups.DreamAccountExists(dl, "P7AL", "SEV007"))
        Assert.Equal(-1S, clsDreamLookups.DreamAccountExists(dl, "P7AL", "SEV007", False))
        ' P7AL is read from the nominal's LEDGER column; the two blank arguments do not change it
        ' here.
        Assert.Equal("P7AL", clsDreamLookups.GetLedgerFromNominal(dl, "P7N3", "", ""))
        ' 123.456 rounds to 123.46 for the balance. With True the account-currency value 99.5
        ' comes back instead.
        Assert.Equal(123.46, clsDreamLookups.GetAccountBalance(dl, "P7AL", "SEV001", False))
        Assert.Equal(99.5, clsDreamLookups.GetAccountBalance(dl, "P7AL", "SEV001", True))
        ' Existence is checked by doc type and number, and number 13 has no row.
        Assert.True(clsDreamLookups.FinanceDocumentExists(dl, "P7FD", 12))
        Assert.False(clsDreamLookups.FinanceDocumentExists(dl, "P7FD", 13))
    End Sub

    ' An open, input-allowed automatic VAT account can be posted to; a closed one moves to the
    ' next open one ("ACCOUNT:START"); a date finds the open VAT account covering it.
    <Fact> Public Sub VatPeriods()
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'P7VL'")
        Exec("DELETE FROM SQSDBA.M_TAXACCOUNT WHERE LEDGER = 'P7VL'")
        ' Each tax account is also an input-allowed account, so only the tax status and AUTOMATIC
        ' differ between them.
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, INPUTALLOWED) VALUES ('P7VL', 'Q1', 'Y'), ('P7VL', 'Q2', 'Y'), ('P7VL', 'Q3', 'Y')")
        ' Q1 is closed and automatic, Q2 is open and automatic, and Q3 is open but not automatic;
        ' they cover consecutive quarters.
        Exec("INSERT INTO SQSDBA.M_TAXACCOUNT (LEDGER, ACCOUNT, STARTDATE, ENDDATE, TAXSTATUS, AUTOMATIC) VALUES ('P7VL', 'Q1', '2026-01-01', '2026-03-31', 'C', 'Y'), ('P7VL', 'Q2', '2026-04-01', '2026-06-30', 'O', 'Y'), ('P7VL', 'Q3', '2026-07-01', '2026-09-30', 'O', 'N')")
        Dim dl = Logon(306)
        ' Closed Q1 fails, open automatic Q2 passes, and non-automatic Q3 fails.
        Assert.False(clsDreamLookups.CanPostToVATAccount(dl, "P7VL", "Q1"))
        Assert.True(clsDreamLookups.CanPostToVATAccount(dl, "P7VL", "Q2"))
        Assert.False(clsDreamLookups.CanPostToVATAccount(dl, "P7VL", "Q3"))
        ' From closed Q1 the next open account is Q2, returned with its start date after a colon
        ' in the current culture's short date form, as CStr gives it.
        Assert.Equal("Q2:" & CStr(New Date(2026, 4, 1)), clsDreamLookups.GetNextVATPeriod(dl, "P7VL", "Q1", True))
        ' No tax account starts after Q3, hence NoFuturePeriods.
        Assert.Equal("NoFuturePeriods", clsDreamLookups.GetNextVATPeriod(dl, "P7VL", "Q3", True))
        ' A date inside Q1's range moves on to Q2, because Q1 is closed.
        Assert.Equal("Q2", clsDreamLookups.GetVATPeriodForDate(dl, "P7VL", New Date(2026, 2, 10), False))
        Assert.Equal("Q3", clsDreamLookups.GetVATPeriodForDate(dl, "P7VL", New Date(2026, 8, 1), False))
        ' The same date with the last flag True gives NoFuturePeriods instead of Q3.
        Assert.Equal("NoFuturePeriods", clsDreamLookups.GetVATPeriodForDate(dl, "P7VL", New Date(2026, 8, 1), True))
    End Sub

    ' Open items of the default trantype aged against a date; the paylist's accounts once each
    ' with the factor's email; the paylist's lines as a remittance (values sign-flipped).
    <Fact> Public Sub AgedCreditorsPaylistAndRemittance()
        ' Clears every table the three lookups read, so they see only the rows inserted below.
        Exec("DELETE FROM SQSDBA.D_DETAILS WHERE LEDGER = 'P7CR'")
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'P7CR'")
        Exec("DELETE FROM SQSDBA.M_NAMEACCOUNT WHERE LEDGER = 'P7CR'")
        Exec("DELETE FROM SQSDBA.M_LEDGER WHERE LEDGER = 'P7CR'")
        Exec("DELETE FROM SQSDBA.D_PAYLISTDET WHERE PAYLIST = 'P7PAY'")
        Exec("DELETE FROM SQSDBA.D_NAMEBANKINFO WHERE LEDGER = 'P7CR'")
        Exec("INSERT INTO SQSDBA.M_LEDGER (LEDGER, TYPE) VALUES ('P7CR', 'P')")
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, TITLE) VALUES ('P7CR', 'P7S1', 'Supplier One'), ('P7CR', 'P7FAC', 'Factor')")
        Exec("INSERT INTO SQSDBA.M_NAMEACCOUNT (LEDGER, ACCOUNT, ADDRESSNAME, EMAILADDRESS) VALUES ('P7CR', 'P7S1', 'Supplier One Ltd', 's1@p7.test'), ('P7CR', 'P7FAC', 'Factor Ltd', 'fac@p7.test')")
        ' The supplier's bank info names P7FAC in the same ledger as its factor, and the factor's
        ' email is reached through this link.
        Exec("INSERT INTO SQSDBA.D_NAMEBANKINFO (LEDGER, ACCOUNT, FACTORLEDGER, FACTORACCOUNT) VALUES ('P7CR', 'P7S1', 'P7CR', 'P7FAC')")
        ' The paylist lists the supplier twice, but the accounts list must still give it once.
        Exec("INSERT INTO SQSDBA.D_PAYLISTDET (PAYLIST, LEDGER, ACCOUNT, COMPANYCODE) VALUES ('P7PAY', 'P7CR', 'P7S1', @p0), ('P7PAY', 'P7CR', 'P7S1', @p0)", Company)
        ' Four supplier items. Item 1 is open, has the default trantype and is on the paylist.
        ' Item 2 is open with the default trantype but not on it. Item 3 has status P and is on
        ' it. Item 4 has trantype OTHER and is on it.
        Exec("INSERT INTO SQSDBA.D_DETAILS (LEDGER, ACCOUNT, COMPANYCODE, TRANTYPE, DETAILSTATUS, DOCTYPE, DOCNUM, DOCDATE, VALUE, PAYLIST, DESCRIPTION) VALUES " &
             "('P7CR', 'P7S1', @p0, 'P7TT', 'O', 'P7PI', '1', '2026-03-05', -150, 'P7PAY', 'Inv 1'), ('P7CR', 'P7S1', @p0, 'P7TT', 'O', 'P7PI', '2', '2026-01-10', -40, NULL, 'Inv 2'), " &
             "('P7CR', 'P7S1', @p0, 'P7TT', 'P', 'P7PI', '3', '2026-02-01', -50, 'P7PAY', 'Inv 3'), ('P7CR', 'P7S1', @p0, 'OTHER', 'O', 'P7PI', '4', '2026-02-01', -9, 'P7PAY', 'Inv 4')", Company)
        Dim dl = Logon(306)
        ' Setting the default trantype to P7TT is what lets items 1 and 2 qualify; item 4 never
        ' does.
        dl.DefaultTranType = "P7TT"
        ' Only open P7TT items are aged: the older item 2 falls one month overdue and the recent
        ' item 1 is current, in that order. Item 3 is not open and does not appear.
        Dim aged = clsDreamLookups.GetAgedCreditors(dl, "P7CR", "2026/03/31", 3, False).Tables(0).Rows.Cast(Of DataRow)
        Assert.Equal({"1M OVERDUE:", "CURRENT:"}, aged.Select(Function(r) CStr(r("CREDIT_CATEGORY"))))
        Assert.Equal({-40.0, -150.0}, aged.Select(Function(r) CDbl(r("CREDITOR"))))
        Dim accounts = clsDreamLookups.GetPayListAccounts(dl, "P7PAY", True, 0).Tables(0)
        Assert.Equal(1, accounts.Rows.Count)
        ' The supplier's email comes from its own name-account row, and the factor's from P7FAC's,
        ' through the bank-info link.
        Assert.Equal("s1@p7.test", accounts.Rows(0)("EMAIL_ADDRESS"))
        Assert.Equal("fac@p7.test", accounts.Rows(0)("FACTOR_EMAIL_ADDRESS"))
        ' No salutation was stored, yet the column reads SIRS.
        Assert.Equal("SIRS", accounts.Rows(0)("SALUTATION"))
        ' The remittance takes items 3 and 1 from the paylist with their signs flipped (-50
        ' becomes 50, -150 becomes 150). Item 4 is on the paylist but left out, while item 3's
        ' status P does not exclude it.
        Dim remit = clsDreamLookups.GetRemittanceDetails(dl, "P7PAY", True, 0).Tables(0).Rows.Cast(Of DataRow)
        Assert.Equal({50.0, 150.0}, remit.Select(Function(r) CDbl(r("VALUE"))))
        ' An unknown paylist returns Nothing rather than an empty DataSet.
        Assert.Null(clsDreamLookups.GetRemittanceDetails(dl, "P7NOPAY", True, 0))
    End Sub

    ' The keys of the chosen key list only; the index list with its <None> row.
    <Fact> Public Sub KeyListKeysAndIndexList()
        Exec("DELETE FROM SQSDBA.D_KEYLISTKEY WHERE KEYLIST IN ('P7KL', 'P7KX')")
        ' The keys are inserted out of order, B before A, plus one key in another list.
        Exec("INSERT INTO SQSDBA.D_KEYLISTKEY (KEYLIST, KEYLISTKEY, TITLE) VALUES ('P7KL', 'B', 'Bee'), ('P7KL', 'A', 'Ay'), ('P7KX', 'C', 'Sea')")
        Dim cbo = OnForm(Of ComboBox)()
        clsDreamPopulate.PopulateKeyListKeyCombo(Logon(306), cbo, "P7KL")
        ' Only P7KL's two keys are listed.
        Assert.Equal(2, cbo.Items.Count)
        ' A ends up selected even though B was inserted first.
        Assert.Equal("A", cbo.SelectedValue)
        Exec("DELETE FROM SQSDBA.M_INDICES WHERE KEYNAME = 'P7IDX'")
        Exec("INSERT INTO SQSDBA.M_INDICES (OBJECTID, FIELDID, FIELDVALUE, KEYNAME, TITLE) VALUES (1003, 2829, '', 'P7IDX', 'P7 index')")
        Dim cboIdx = OnForm(Of ComboBox)()
        ' With blnIncNone, the list begins with the "<Select Index>" row and then "<None>", before
        ' the index names.
        clsDreamPopulate.PopulateDreamAllIndexCombo(Logon(306), cboIdx, blnJustIndexName:=True, blnIncNone:=True)
        Assert.Equal("<Select Index>", cboIdx.Items(0))
        Assert.Equal("<None>", cboIdx.Items(1))
        Assert.Contains("P7IDX", cboIdx.Items.Cast(Of Object).Select(Function(o) CStr(o)))
    End Sub

    ' A new name and address record takes the defaults for what is left blank.
    <Fact> Public Sub NameAndAddressRecord()
        Exec("DELETE FROM SQSDBA.M_NAMEACCOUNT WHERE LEDGER = 'P7L' AND ACCOUNT = 'P7A'")
        ' Only the name, first address line and post town are set; everything else is left for
        ' Save to fill in.
        Dim na As New clsDreamNameAccount With {.DatabaseLogon = Logon(306), .Ledger = "P7L", .Account = "P7A", .Addressname = "Seven Ltd", .Address1 = "1 High St", .Posttown = "LEEDS"}
        ' Save's error text becomes the assertion message if it fails.
        Assert.True(na.Save(), na.ErrorMessage)
        ' A fresh object keyed only by ledger and account reads the stored row, so the values
        ' checked below are what was written.
        Dim back As New clsDreamNameAccount With {.DatabaseLogon = Logon(306), .Ledger = "P7L", .Account = "P7A"}
        Assert.True(back.Retrieve())
        Assert.Equal("Seven Ltd", back.Addressname)
        ' The blank contact, salutation, address format and access were saved as these defaults.
        Assert.Equal("The Accountant", back.Contact)
        Assert.Equal("Sirs", back.Salutation)
        Assert.Equal("GB", back.Addressformat)
        Assert.Equal(3, back.Sqsaccess)
    End Sub

    ' A paylist header is read with its title, amount and currency.
    <Fact> Public Sub PaylistHeader()
        Exec("DELETE FROM SQSDBA.M_PAYLIST WHERE PAYLIST = 'P7PL'")
        Exec("INSERT INTO SQSDBA.M_PAYLIST (PAYLIST, TITLE, COMPANYCODE, DUEDATE, AMOUNT, CURRENCY, STATUS) VALUES ('P7PL', 'March run', @p0, '2026-03-31', 1234.5, 'GBP', 'O')", Company)
        ' The paylist object works from a connect string rather than a logon.
        Dim pl As New clsDreamPaylist With {.ConnectString = ConnectString(), .Paylist = "P7PL"}
        Assert.True(pl.Retrieve())
        Assert.Equal("March run", pl.Title)
        Assert.Equal(1234.5, pl.Amount)
        Assert.Equal("GBP", pl.Currency)
        Assert.Equal(New Date(2026, 3, 31), pl.Duedate)
        ' Retrieve answers False when no row has the key.
        Assert.False(New clsDreamPaylist With {.ConnectString = ConnectString(), .Paylist = "P7NONE"}.Retrieve())
    End Sub

    ' Both currency masters save (returning the code), read back and delete one row.
    <Fact> Public Sub CurrencyMasters()
        ' Removes P7D from both currency tables so that each Save below starts from no existing
        ' row.
        Exec("DELETE FROM dbo.M_CURRENCY WHERE CURRENCY = 'P7D'")
        Exec("DELETE FROM SQSDBA.M_CURRENCY WHERE CURRENCY = 'P7D'")
        Dim m As New clsMELRETIXCurrency With {.ConnectString = ConnectString(), .Currency = "P7D", .Title = "Seven Dollars", .Symbol = "$", .Displaydecimals = 2, .Ratedecimals = 6}
        ' Save returns the currency code on success.
        Assert.Equal("P7D", m.Save())
        Dim mb As New clsMELRETIXCurrency With {.ConnectString = ConnectString(), .Currency = "P7D"}
        Assert.True(mb.Retrieve())
        Assert.Equal("Seven Dollars", mb.Title)
        ' Delete returns the number of rows removed, here 1.
        Assert.Equal(1, mb.Delete())
        ' This class takes Nodp rather than separate display and rate decimals.
        Dim s As New clsSQSDBAonMELRETIXCurrency With {.ConnectString = ConnectString(), .Currency = "P7D", .Title = "Seven Dollars", .Symbol = "$", .Nodp = 2}
        Assert.Equal("P7D", s.Save())
        Dim sb As New clsSQSDBAonMELRETIXCurrency With {.ConnectString = ConnectString(), .Currency = "P7D"}
        Assert.True(sb.Retrieve())
        Assert.Equal(2, sb.Nodp)
        Assert.Equal(1, sb.Delete())
    End Sub

    ' A new employee gets its identity; the lists show employees and production users.
    <Fact> Public Sub EmployeesAndProductionUsers()
        Exec("DELETE FROM SSDBA.M_EMPLOYEE WHERE SURNAME = 'Sevenson'")
        ' The employee is saved with EmployeeId 0, and Save returns the identity the table
        ' generates.
        Dim e As New clsMelviZaEmployee With {.ConnectString = ConnectString(), .EmployeeId = 0, .FirstName = "Sam", .Surname = "Sevenson", .Status = "A"}
        Dim id = e.Save()
        ' Any positive ID passes; ErrorMessage is shown if Save returned 0 or less.
        Assert.True(id > 0, e.ErrorMessage)
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM SSDBA.M_EMPLOYEE WHERE EMPLOYEE_ID = @p0 AND SURNAME = 'Sevenson'", id)))
        Dim lst = OnForm(Of ListBox)()
        clsMelvizaPopulate.PopulateEmployeeList(ConnectString(), lst, True, False)
        ' Employee list items are DataRowViews whose DESCRIPTION is the first name followed by the
        ' surname.
        Assert.Contains("Sam Sevenson", lst.Items.Cast(Of DataRowView).Select(Function(r) CStr(r("DESCRIPTION"))))
        Exec("DELETE FROM SSDBA.M_PROD_SYSTEM_USER WHERE PERSON_NAME LIKE 'P7 %'")
        ' One user with status A and one with status X.
        Exec("INSERT INTO SSDBA.M_PROD_SYSTEM_USER (PERSON_NAME, STATUS) VALUES ('P7 Active', 'A'), ('P7 Gone', 'X')")
        Dim users = OnForm(Of ListBox)()
        clsMelvizaPopulate.PopulateProductionUsersList(ConnectString(), users, True)
        ' Production user items are read as plain strings, unlike the employee list's
        ' DataRowViews.
        Dim names = users.Items.Cast(Of Object).Select(Function(o) CStr(o)).ToList()
        Assert.Contains("P7 Active", names)
        ' The status X user is left out.
        Assert.DoesNotContain("P7 Gone", names)
    End Sub

    ' The MELRETIX ledger's post user is read from the PX system settings of the company.
    Private Shared Function MelretixPoster(dl As clsDatabaseLogon, Optional rulesAbsent As String = "N") As clsPSFAPIPosting
        ' Creates the company's settings row only if it is missing, so the update below always has
        ' a row to change.
        If CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.SYSTEM_SETTINGS WHERE COMPANY = @p0", Company)) = 0 Then
            Exec("INSERT INTO PCSDBA.SYSTEM_SETTINGS (COMPANY) VALUES (@p0)", Company)
        End If
        ' Points posting at the test server and database as user P7POST. OVERWRITE_OUTPUT keeps
        ' its value, but NULL becomes 'N'. MELRETIX_RULES_ABSENT is 'N' unless the caller passes
        ' 'Y'. The server is given in the "host,port" form used by SQL Server.
        Exec("UPDATE PCSDBA.SYSTEM_SETTINGS SET OVERWRITE_OUTPUT = ISNULL(OVERWRITE_OUTPUT, 'N'), POST_USER = 'P7POST', POST_DATABASE = @p1, POST_SERVER = @p2, MELRETIX_RULES_ABSENT = @p3 WHERE COMPANY = @p0", Company, DatabaseName, "127.0.0.1," & Port, rulesAbsent)
        Dim pxss As New clsPXSystemSettings With {.DatabaseLogon = dl}
        ' The settings are read back through clsPXSystemSettings, so the poster receives them in
        ' the same form the application loads them.
        Assert.True(pxss.Retrieve(), pxss.ErrorMessage)
        ' Each call builds a new poster with a new temp file path.
        Return New clsPSFAPIPosting(dl, pxss, Nothing, True, IO.Path.GetTempFileName())
    End Function

    Private Shared Function Ledger() As MELRETIXNetObjects.IPSFNetAPI
        ' Opens a separate API session as P7POST, the post user MelretixPoster configures, with an
        ' empty password. Posted documents are then read back independently of the poster that
        ' wrote them.
        Dim api As New MELRETIXNetObjects.MELRETIXNetAPI
        Assert.True(api.Initialise("127.0.0.1," & Port, DatabaseName, Company, "P7POST", ""))
        Return api
    End Function

    Private Shared Function JournalLines(ParamArray lines As Object()()) As DataTable
        Dim dt As New DataTable
        ' String columns come first and numeric ones after; the positional Rows.Add below relies
        ' on this order.
        For Each c In {"NomCat", "Nominal", "Account", "Description", "VATCode", "UserField1", "UserField2", "UserField3"}
            dt.Columns.Add(c, GetType(String))
        Next
        For Each c In {"Value", "UserValue", "VATValue"}
            dt.Columns.Add(c, GetType(Double))
        Next
        For Each l In lines
            ' Each line is {NomCat, Nominal, Account, Description, Value, [VATCode], [VATValue]}.
            ' A missing VATCode becomes "", a missing VATValue 0, the three user fields are blank
            ' and UserValue is 0. For example, {"", "4000", "", "Accrual", 125.0, "S", 25.0} gives
            ' Nominal 4000, VATCode S, Value 125 and VATValue 25.
            dt.Rows.Add(l(0), l(1), l(2), l(3), If(l.Length > 5, l(5), ""), "", "", "", l(4), 0, If(l.Length > 6, l(6), 0))
        Next
        Return dt
    End Function

    ' A purchase invoice in euros and a stock transfer go to the ledger as new documents of the
    ' given types and are marked posted; the invoice's home, nominal and account net values are first
    ' set to its items' rounded home total (home-currency nominal and account). A stock transfer whose
    ' items are a cent over its header takes the cent off an item line and its transfer-from line alike.
    <Fact> Public Sub PostTradingAndStockDocuments()
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = @p0 AND DOCUMENT_NO IN ('P7PI000001', 'P7PI000002', 'P7ST000001', 'P7ST000002')", Company)
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO IN ('P7PI000001', 'P7ST000001', 'P7ST000002')")
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P7PI'", Company)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P7WIDGET'", Company)
        Exec("DELETE FROM SQSDBA.M_NOMINAL WHERE NOMINAL = 'P7N2100'")
        Exec("DELETE FROM SQSDBA.M_ACCOUNT WHERE LEDGER = 'PL' AND ACCOUNT = 'P7SUPP'")
        ' An auto-increment purchase invoice prototype; its generated PROTOTYPE_NO ties the
        ' documents below to it.
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE, AUTO_INCREMENT, GOODS_OR_SERVICE, START_RANGE, END_RANGE, AUTHORISED, COMMITMENTS) VALUES (@p0, 'PI', 'Purchase invoice', 'P7PI', 'P', 'Y', 'G', 1, 9, 'N', 'N')", Company)
        Dim proto = CInt(Scalar("SELECT PROTOTYPE_NO FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P7PI'", Company))
        ' The nominal and the supplier account both have a blank currency, so both count as
        ' home-currency and their net values follow the home total.
        Exec("INSERT INTO SQSDBA.M_NOMINAL (NOMINAL, COMPANYCODE, CURRENCY) VALUES ('P7N2100', @p0, '')", Company)
        Exec("INSERT INTO SQSDBA.M_ACCOUNT (LEDGER, ACCOUNT, CURRENCY, TITLE) VALUES ('PL', 'P7SUPP', '', 'Supplier')")
        ' Status P is registered as Posted, the status the posting writes back.
        Exec("DELETE FROM DSDBA.DOC_STATUS WHERE STATUS = 'P'")
        Exec("INSERT INTO DSDBA.DOC_STATUS (STATUS, DESCRIPTION) VALUES ('P', 'Posted')")
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STOCK_ITEM) VALUES (@p0, 'P7WIDGET', 'Y')", Company)
        ' P7PI000001's header home, nominal and account net values are 100.01, against its one
        ' item's 100.00. P7PI000002 has no items. P7ST000001 has no nominal, ledger or account.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, PROTOTYPE_NO, NOMINAL, LEDGER, ACCOUNT, REFERENCE, DOCUMENT_CURRENCY, HOME_NET_VALUE, DOCUMENT_NET_VALUE, NOMINAL_NET_VALUE, ACCOUNT_NET_VALUE, STATUS) VALUES " &
             "(@p0, 'P7PI000001', 'PI', @p1, 'P7N2100', 'PL', 'P7SUPP', 'Widgets', 'EUR', 100.01, 120, 100.01, 100.01, 'A'), (@p0, 'P7PI000002', 'PI', @p1, 'P7N2100', 'PL', 'P7SUPP', 'No items', 'EUR', 0, 0, 0, 0, 'A'), (@p0, 'P7ST000001', 'ST', @p1, NULL, NULL, NULL, 'Move', 'GBP', 40, 40, 40, 40, 'A')", Company, proto)
        ' The stock line moves 40 to P7N1001 from P7N1002, the TRANSF_FROM_NOM.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, LINE_NO, NOMINAL, DESCRIPTION, TAX_CODE, HOME_NET_VALUE, DOCUMENT_NET_VALUE, NOMINAL_NET_VALUE, ACCOUNT_NET_VALUE, VAT_VALUE, TRANSF_FROM_NOM) VALUES " &
             "(@p0, 'P7PI000001', 'P7WIDGET', 0, 1, 'P7N5000', 'Widget', '', 100.0, 120, 100.0, 100.0, 0, NULL), (@p0, 'P7ST000001', 'P7WIDGET', 0, 1, 'P7N1001', 'Widget', '', 40, 40, 40, 40, 0, 'P7N1002')", Company)
        ' another company's documents of the same numbers, whose items are neither counted nor posted
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, LINE_NO, NOMINAL, DESCRIPTION, TAX_CODE, HOME_NET_VALUE, DOCUMENT_NET_VALUE, NOMINAL_NET_VALUE, ACCOUNT_NET_VALUE, VAT_VALUE, TRANSF_FROM_NOM) VALUES " &
             "('ZZ', 'P7PI000001', 'P7WIDGET', 0, 1, 'P7N5000', 'Other', '', 25, 25, 25, 25, 0, NULL), ('ZZ', 'P7ST000001', 'P7WIDGET', 0, 1, 'P7N1003', 'Other', '', 25, 25, 25, 25, 0, 'P7N1004')")
        ' a two-connection pool: the posting holds one, and the rounding check and each lookup hand the other back
        Dim dl = Logon(306)
        ' The pool is capped at two connections with a two-second timeout. A connection that is
        ' not handed back makes the next open time out, so the test fails fast instead of hanging.
        dl.ConnectString = ConnectString() & "Max Pool Size=2;Connect Timeout=2;"
        Dim poster = MelretixPoster(dl)
        Dim ok As Boolean
        Dim newDoc As String = ""
        ' an invoice with no items fails the rounding check and hands its connections back
        Dim msg = poster.PostCommercialDocumentToMELRETIX(ok, newDoc, New clsPostingOptions With {.DocumentNo = "P7PI000002", .PXDocType = "P7LI", .PXDocDate = New Date(2026, 2, 10), .YearCode = "2026", .Period = "02"})
        Assert.False(ok)
        Assert.EndsWith("the home value rounding check failed.", msg)
        ' The items total 100.00 against the header's 100.01. The home, nominal and account net
        ' values are reset to 100.00, and the posting goes through.
        msg = poster.PostCommercialDocumentToMELRETIX(ok, newDoc, New clsPostingOptions With {.DocumentNo = "P7PI000001", .PXDocType = "P7LI", .PXDocDate = New Date(2026, 2, 10), .YearCode = "2026", .Period = "02"})
        Assert.True(ok, msg)
        ' The new ledger document is named TYPE.NUMBER.
        Assert.StartsWith("P7LI.", newDoc)
        ' The first document named in the message is P7LI.0, and the new one follows "as
        ' document".
        Assert.Equal("Document P7LI.0 posted OK, as document " & newDoc & ".", msg)
        ' Mid from position 6 skips "P7LI." to leave the number.
        Dim doc = Ledger().DataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER, "P7LI", CInt(Mid(newDoc, 6)), Nothing, Nothing)
        Assert.Equal(MELRETIXNetObjects.DataStates.DataState_Load, doc.State)
        ' Two detail lines: the item line and the supplier line.
        Assert.Equal(2, doc.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).Cast(Of Object).Count())
        ' The year and period come straight from the posting options.
        Assert.Equal({"2026", "02"}, {doc.Value("YEARCODE"), doc.Value("PERIOD")})
        Dim posted = Table("SELECT STATUS, ACCOUNTING_DOC_NUM, HOME_NET_VALUE, NOMINAL_NET_VALUE, ACCOUNT_NET_VALUE FROM DSDBA.DOCUMENTS WHERE COMPANY = @p0 AND DOCUMENT_NO = 'P7PI000001'", Company).Rows(0)
        Assert.Equal("P", posted("STATUS"))
        Assert.Equal(newDoc, posted("ACCOUNTING_DOC_NUM"))
        ' All three net values now equal the items' total of 100.00.
        Assert.Equal({100.0, 100.0, 100.0}, {CDbl(posted("HOME_NET_VALUE")), CDbl(posted("NOMINAL_NET_VALUE")), CDbl(posted("ACCOUNT_NET_VALUE"))})
        ' the document list finds the invoice by its ledger document's period, and not by another
        Dim lv = OnForm(Of ListView)()
        ' Filtering by the ledger document's year and period "2026:02" finds the one posted
        ' invoice of this company.
        Assert.Equal(1, clsTaltavelPopulate.PopulateDocumentList(Logon(306), False, "PI", "P7PI", "P", False, False, Nothing, Nothing, "2026:02", False, False, False, lv))
        Assert.Equal("P7PI000001", lv.Items(0).Text)
        ' The same filter with another period finds none, so the period filter follows
        ' ACCOUNTING_DOC_NUM's ledger document.
        Assert.Equal(0, clsTaltavelPopulate.PopulateDocumentList(Logon(306), False, "PI", "P7PI", "P", False, False, Nothing, Nothing, "2026:01", False, False, False, lv))
        msg = poster.PostStockDocumentToMELRETIX(ok, newDoc, New clsPostingOptions With {.DocumentNo = "P7ST000001", .PXDocType = "P7LST", .PXDocDate = New Date(2026, 2, 10), .YearCode = "2026", .Period = "02"})
        Assert.True(ok, msg)
        Assert.Equal("Document P7LST.0 posted OK, as document " & newDoc & ".", msg)
        ' Mid from position 7 skips "P7LST.".
        Dim lines = Ledger().DataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER, "P7LST", CInt(Mid(newDoc, 7)), Nothing, Nothing).AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).Cast(Of MELRETIXNetObjects.IPSFNetDataItem).ToList()
        ' The transfer-from line comes first, then the destination nominal, and their home values
        ' cancel to 0.
        Assert.Equal({"P7N1002", "P7N1001"}, lines.Select(Function(l) CStr(l.Value("NOMINAL"))))
        Assert.Equal(0.0, lines.Sum(Function(l) CDbl(l.Value("VALUE_HOME"))))
        Assert.Equal(newDoc, Scalar("SELECT ACCOUNTING_DOC_NUM FROM DSDBA.DOCUMENTS WHERE COMPANY = @p0 AND DOCUMENT_NO = 'P7ST000001'", Company))
        ' A second stock transfer whose header says 40.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, PROTOTYPE_NO, REFERENCE, DOCUMENT_CURRENCY, HOME_NET_VALUE, STATUS) VALUES (@p0, 'P7ST000002', 'ST', @p1, 'Move', 'GBP', 40, 'A')", Company, proto)
        ' Its two items of 20.01 and 20 total 40.01, one cent over the header.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, LINE_NO, NOMINAL, DESCRIPTION, HOME_NET_VALUE, TRANSF_FROM_NOM) VALUES " &
             "(@p0, 'P7ST000002', 'P7WIDGET', 0, 1, 'P7N1001', 'Widget', 20.01, 'P7N1002'), (@p0, 'P7ST000002', 'P7WIDGET', 1, 2, 'P7N1001', 'Widget', 20, 'P7N1002')", Company)
        msg = poster.PostStockDocumentToMELRETIX(ok, newDoc, New clsPostingOptions With {.DocumentNo = "P7ST000002", .PXDocType = "P7LST", .PXDocDate = New Date(2026, 2, 10), .YearCode = "2026", .Period = "02"})
        Assert.True(ok, msg)
        lines = Ledger().DataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER, "P7LST", CInt(Mid(newDoc, 7)), Nothing, Nothing).AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).Cast(Of MELRETIXNetObjects.IPSFNetDataItem).ToList()
        ' The cent comes off the 20.01 item and its matching transfer-from line, giving two -20
        ' and two 20 lines. Rounding to 2 places hides floating-point noise.
        Assert.Equal({-20.0, -20.0, 20.0, 20.0}, lines.Select(Function(l) Math.Round(CDbl(l.Value("VALUE_HOME")), 2)))
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE PROTOTYPE_NO = @p0", proto)
    End Sub

    ' Each item's and surcharge's second account goes in the DAF_Account2 user field, "n" as the header account.
    ' A document with no originating screen and no reference 1 posts too.
    <Fact> Public Sub PostItemSecondAccounts()
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE COMPANY = @p0 AND DOCUMENT_NO = 'P7PJ000001'", Company)
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'P7PJ000001'")
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P7PJ'", Company)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'P7BOLT'", Company)
        Exec("DELETE FROM PCSDBA.D_DOCUMENT_SURCHARGES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P7PJ'", Company)
        ' The carriage surcharge's ACCOUNT_2 is "n".
        Exec("INSERT INTO PCSDBA.D_DOCUMENT_SURCHARGES (COMPANY, DOCUMENT_LABEL, DOCUMENT_NO, SURCHARGE_CODE, SURCHARGE_VALUE, IS_NEGATIVE, NOMINAL, ACCOUNT, ACCOUNT_2) VALUES (@p0, 'P7PJ', 1, 'P7CARR', 5, 0, '4300', '', 'n')", Company)
        Exec("DELETE FROM SQSDBA.M_USERFIELDS WHERE TITLE = 'DAF_Account2'")
        ' User field 74 is titled DAF_Account2, the field the second accounts are expected in.
        Exec("INSERT INTO SQSDBA.M_USERFIELDS (ID, TITLE) VALUES (74, 'DAF_Account2')")
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE, AUTO_INCREMENT, GOODS_OR_SERVICE, START_RANGE, END_RANGE, AUTHORISED, COMMITMENTS) VALUES (@p0, 'PI', 'Purchase invoice', 'P7PJ', 'P', 'Y', 'G', 1, 9, 'N', 'N')", Company)
        Dim proto = CInt(Scalar("SELECT PROTOTYPE_NO FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'P7PJ'", Company))
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STOCK_ITEM) VALUES (@p0, 'P7BOLT', 'Y')", Company)
        ' The first posting has ORIGINATING_SCREEN DOC and REFERENCE_1 P7SUPP set.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, PROTOTYPE_NO, NOMINAL, LEDGER, ACCOUNT, REFERENCE, REFERENCE_1, ORIGINATING_SCREEN, DOCUMENT_CURRENCY, HOME_NET_VALUE, DOCUMENT_NET_VALUE, NOMINAL_NET_VALUE, ACCOUNT_NET_VALUE, STATUS) VALUES (@p0, 'P7PJ000001', 'PI', @p1, 'P7N2100', 'PL', 'P7SUPP', 'Bolts', 'P7SUPP', 'DOC', 'GBP', 30, 30, 30, 30, 'A')", Company, proto)
        ' Item 1's L3_ACCOUNT is "n" and item 2's is P7JOB.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, LINE_NO, NOMINAL, DESCRIPTION, TAX_CODE, HOME_NET_VALUE, DOCUMENT_NET_VALUE, NOMINAL_NET_VALUE, ACCOUNT_NET_VALUE, VAT_VALUE, L3_ACCOUNT) VALUES " &
             "(@p0, 'P7PJ000001', 'P7BOLT', 0, 1, 'P7N5000', 'Bolt', 'Z', 10, 10, 10, 10, 0, 'n'), (@p0, 'P7PJ000001', 'P7BOLT', 1, 2, 'P7N5000', 'Bolt', 'Z', 20, 20, 20, 20, 0, 'P7JOB')", Company)
        Dim dl = Logon(306)
        dl.LicenceDetails = New clsLicenceDetails With {.CompanyName = "P7 Licensee"}
        Dim ok As Boolean
        Dim newDoc As String = ""
        Dim msg = MelretixPoster(dl).PostCommercialDocumentToMELRETIX(ok, newDoc, New clsPostingOptions With {.DocumentNo = "P7PJ000001", .IncSurcharges = True, .PXDocType = "P7LJ", .PXDocDate = New Date(2026, 2, 10), .YearCode = "2026", .Period = "02"})
        Assert.True(ok, msg)
        ' Reads only the P7SUPP and P7JOB values on the new document's lines, sorted by value in
        ' descending order.
        Dim acc2 = Table("SELECT USERFIELD_VALUE, USERFIELD_ID FROM SQSDBA.D_DETAIL_USERFIELDS WHERE USERFIELD_VALUE IN ('P7SUPP', 'P7JOB') AND DETAIL_ID IN (SELECT ID FROM SQSDBA.D_DETAILS WHERE DOCTYPE = 'P7LJ' AND DOCNUM = @p0) ORDER BY USERFIELD_VALUE DESC", Mid(newDoc, 6)).Rows.Cast(Of DataRow)
        ' The "n" on item 1 and the one on the surcharge both become the header account P7SUPP,
        ' and P7JOB is kept as is; all three are in field 74.
        Assert.Equal({"P7SUPP:74", "P7SUPP:74", "P7JOB:74"}, acc2.Select(Function(r) r(0) & ":" & r(1)))
        ' With no originating screen and no reference 1 the surcharge account is asked for.
        Exec("UPDATE DSDBA.DOCUMENTS SET ORIGINATING_SCREEN = NULL, REFERENCE_1 = NULL WHERE COMPANY = @p0 AND DOCUMENT_NO = 'P7PJ000001'", Company)
        Dim asked As Boolean = False
        ' Registers a handler for when frmSearchListDouble opens: it records that the prompt
        ' appeared and cancels it.
        WhenFormOpens(Of frmSearchListDouble)(Sub(f)
                                                  asked = True
                                                  f.DialogResult = DialogResult.Cancel
                                              End Sub)
        msg = MelretixPoster(dl).PostCommercialDocumentToMELRETIX(ok, newDoc, New clsPostingOptions With {.DocumentNo = "P7PJ000001", .IncSurcharges = True, .PXDocType = "P7LJ", .PXDocDate = New Date(2026, 2, 10), .YearCode = "2026", .Period = "02"})
        ' Cancelling the prompt still lets the posting succeed.
        Assert.True(ok, msg)
        Assert.True(asked)
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE PROTOTYPE_NO = @p0", proto)
    End Sub

    ' A journal is posted with its lines (reversed when asked) and their VAT and description
    ' user fields, numbered by the ledger and found by the ledger lookups; amended, its VAT user field changes
    ' in place and a new line is added; then deleted.
    <Fact> Public Sub PostAndDeleteJournal()
        Exec("DELETE FROM SQSDBA.M_USERFIELDS WHERE TITLE IN ('DAF_VAT Amount', 'DAF_Description')")
        Exec("INSERT INTO SQSDBA.M_USERFIELDS (ID, TITLE) VALUES (71, 'DAF_VAT Amount'), (72, 'DAF_Description')")
        Exec("DELETE FROM SQSDBA.M_PERIOD WHERE YEARCODE = '2026' AND COMPANYCODE = @p0", Company)
        ' Periods 01 to 03 of 2026 exist for the company, so the document date can be placed in
        ' one of them.
        Exec("INSERT INTO SQSDBA.M_PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANYCODE, SQSACCESS) VALUES ('2026', '01', '2026-01-31', @p0, 0), ('2026', '02', '2026-02-28', @p0, 0), ('2026', '03', '2026-03-31', @p0, 0)", Company)
        Dim dl = Logon(306)
        Dim poster = MelretixPoster(dl, "Y")
        ' The options carry no year or period, only the document date.
        Dim po As New clsPostingOptions With {.PXDocType = "P7JNL", .PXDocDate = New Date(2026, 2, 10)}
        Dim ok As Boolean
        ' The second argument True reverses the lines, so the 125 line posts as -125.
        CloseMessageBoxes(Sub() ok = poster.PostJournal(JournalLines({"", "4000", "", "Accrual", 125.0, "S", 25.0}, {"VAT", "2200", "", "Accrual", -125.0}), True, po))
        Assert.True(ok)
        Assert.StartsWith("P7JNL.", po.DocumentNo)
        Dim num = CInt(Mid(po.DocumentNo, 7))
        Dim doc = Ledger().DataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER, "P7JNL", num, Nothing, Nothing)
        Assert.Equal(MELRETIXNetObjects.DataStates.DataState_Load, doc.State)
        ' Period 02 is the one whose range holds the document date.
        Assert.Equal({"2026", "02"}, {doc.Value("YEARCODE"), doc.Value("PERIOD")})
        Dim lines = doc.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).Cast(Of MELRETIXNetObjects.IPSFNetDataItem).ToList()
        Assert.Equal(2, lines.Count)
        Assert.Equal(-125.0, CDbl(lines(0).Value("VALUE_HOME")))
        Assert.Equal("2200", lines(1).Value("NOMINAL"))
        Assert.True(clsDreamLookups.FinanceDocumentExists(dl, "P7JNL", num))
        ' the description user field stands as the event one; no line has the performance one (73)
        Dim dt = clsMELRETIXLookups.GetJournalLineData(dl, "P7JNL", num, 71, 72, 73)
        Dim sales = dt.Select("NOMINAL = '4000'")(0)
        ' The sales line's VAT user field is 25. The 2200 line has none and reads 0.
        Assert.Equal({25.0, 0.0}, {CDbl(sales("VATValue")), CDbl(dt.Select("NOMINAL = '2200'")(0)("VATValue"))})
        Assert.Equal({"Accrual", ""}, {CStr(sales("EventDAF")), CStr(sales("PerformanceDAF"))})

        ' Keeps the sales line's ID so the same row can be found after the update.
        Dim id = CInt(sales("ID"))
        sales("VATValue") = "30"
        ' A new row with no ID. After the update it is the 2210 line with VAT value 1.
        dt.Rows.Add("2210", "", "Extra", -5.0, "0", "S", "1", "", "", "", "", "", 0, "VAT")
        ' PXDocNum tells UpdateJournal which ledger document to amend.
        po.PXDocNum = num
        CloseMessageBoxes(Sub() ok = poster.UpdateJournal(dt, po))
        Assert.True(ok)
        Dim after = clsMELRETIXLookups.GetJournalLineData(dl, "P7JNL", num, 71)
        Assert.Equal(3, after.Rows.Count)
        ' The same ID now carries 30, so the value was changed in place.
        Assert.Equal(30.0, CDbl(after.Select("ID = " & id)(0)("VATValue")))
        Assert.Equal(1.0, CDbl(after.Select("NOMINAL = '2210'")(0)("VATValue")))
        ' The amended document stays in period 02.
        Assert.Equal("2026:02", Scalar("SELECT YEARCODE + ':' + PERIOD FROM SQSDBA.M_DOCUMENT WHERE DOCTYPE = 'P7JNL' AND DOCNUM = @p0", CStr(num)))
        ' No detail line has two rows for the same user field, so the update overwrote values
        ' rather than adding rows.
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM (SELECT DETAIL_ID FROM SQSDBA.D_DETAIL_USERFIELDS WHERE DETAIL_ID IN (SELECT ID FROM SQSDBA.D_DETAILS WHERE DOCTYPE = 'P7JNL' AND DOCNUM = @p0) GROUP BY DETAIL_ID, USERFIELD_ID HAVING COUNT(*) > 1) X", CStr(num))))

        ' True for the existing journal; afterwards the lookup no longer finds it.
        Assert.True(poster.DeleteDocument("P7JNL", num))
        Assert.False(clsDreamLookups.FinanceDocumentExists(dl, "P7JNL", num))
        ' A number with no document returns False.
        Assert.False(poster.DeleteDocument("P7JNL", 999999))
    End Sub

    ' An existing ledger account takes the given address; an unknown account is left alone.
    <Fact> Public Sub UpdateLedgerAccountAddress()
        Dim api = Ledger()
        ' Writes SL/P7CUST directly through the API with an old address, so the update below has
        ' something to replace.
        Dim acc = api.NewDataItem(MELRETIXNetObjects.DataTypes.ACCOUNT)
        acc.SetValue("LEDGER", "SL")
        acc.SetValue("ACCOUNT", "P7CUST")
        acc.SetValue("ADDRESS1", "Old Road")
        Assert.Equal(MELRETIXNetObjects.MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success, api.UpdateData(acc))
        Dim poster = MelretixPoster(Logon(306))
        Dim a As New clsAddress With {.Ledger = "SL", .Account = "P7CUST", .AddressName = "Seven Ltd", .Address1 = "7 New Street", .PostTown = "YORK", .PostCode1 = "YO1", .PostCode2 = "7AA", .Email = "a@seven.test"}
        ' UpdateAccount returns the account code when the account exists.
        Assert.Equal("P7CUST", poster.UpdateAccount(a))
        ' Read back through a fresh API session rather than the poster.
        Dim back = Ledger().DataItem(MELRETIXNetObjects.DataTypes.ACCOUNT, "SL", "P7CUST", Nothing, Nothing)
        Assert.Equal("7 New Street", back.Value("ADDRESS1"))
        Assert.Equal("a@seven.test", back.Value("EMAILADDRESS"))
        a.Account = "P7NOSUCH"
        ' An account the ledger does not hold gives an empty string.
        Assert.Equal("", poster.UpdateAccount(a))
    End Sub

End Class
