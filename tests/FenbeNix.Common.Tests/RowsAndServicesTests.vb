' Row classes and database services (one short test a job, none for the ClickOnce check, which
' can't load under Mono, whose System.Deployment is empty), plus the rules mended in these files
' (GetUDOSeq value, nominal save result, text-field label test, next integer on an empty table, the
' MELRETIX connect string, the first matrix code on an empty table, a login that already exists).

Public Class RowsAndServicesTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own logon from Logon().
    ''' </summary>
    Private ReadOnly dl As clsDatabaseLogon = Logon()

    <Fact>
    Public Sub ElectronicTrading_GetUDOSeq_ReturnsTheSequence()
        Exec("DELETE FROM PCSDBA.D_ELECTRONIC_TRADING_UDO WHERE COMPANY = @p0 AND ACCOUNT = 'T8ACC'", Company)
        ' One UDO row for T8ACC, document type SI, with sequence 7.
        Exec("INSERT INTO PCSDBA.D_ELECTRONIC_TRADING_UDO (COMPANY, LEDGER, ACCOUNT, DOCTYPE, UDOSEQ) VALUES (@p0, 'SL', 'T8ACC', 'SI', 7)", Company)
        Dim et As New clsElectronicTradingDetails With {.DatabaseLogon = dl, .Company = Company, .Ledger = "SL", .Account = "T8ACC"}
        ' GetUDOSeq returns the UDOSEQ for the given document type: 7 for SI. For PO, which has no
        ' row, it returns 0.
        Assert.Equal(7, et.GetUDOSeq("SI"))
        Assert.Equal(0, et.GetUDOSeq("PO"))
    End Sub

    <Fact>
    Public Sub Nominal_SaveRetrieveDelete()
        Exec("DELETE FROM DSDBA.NOMINALS WHERE COMPANY = @p0 AND NOMINAL = 'T8NOM'", Company)
        Dim n As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = Company, .Nominal = "T8NOM", .Title = "P8 nominal",
            .NominalType = "B", .Inputallowed = "Y"}
        Assert.True(n.Save(), n.ErrorMessage)
        Dim r As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = Company, .Nominal = "T8NOM"}
        Assert.True(r.Retrieve())
        Assert.Equal("P8 nominal", r.Title)
        ' a required field missing: nothing saved, False
        Dim bad As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = Company, .Nominal = "T8NOM2", .Title = "x", .NominalType = "B"}
        ' bad differs from n only in leaving Inputallowed unset, and Save returns False for it.
        Assert.False(bad.Save())
        ' Delete's result is passed through CInt before the comparison with 1.
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub TextFieldLookup_LabelMustBeSet()
        Exec("DELETE FROM DSDBA.TEXT_FIELD_LOOKUPS WHERE TABLE_NAME = 'T8TABLE'")
        Dim l As New clsTextFieldLookup With {.ConnectString = dl.ConnectString, .TableName = "T8TABLE", .FieldName = "T8FIELD", .Seqno = 1, .Value = "Red"}
        ' DocumentLabel has not been assigned, so Save returns False.
        Assert.False(l.Save())
        l.DocumentLabel = ""
        ' Once DocumentLabel is assigned, Save succeeds, and the Retrieve below passes the same
        ' label as part of the key.
        Assert.True(l.Save(), l.ErrorMessage)
        Dim r As New clsTextFieldLookup With {.ConnectString = dl.ConnectString, .TableName = "T8TABLE", .FieldName = "T8FIELD", .Seqno = 1, .DocumentLabel = ""}
        Assert.True(r.Retrieve())
        Assert.Equal("Red", r.Value)
    End Sub

    <Fact>
    Public Sub Language_SaveRetrieveDelete()
        Exec("DELETE FROM PCSDBA.M_LANGUAGES WHERE LANGUAGE_CODE = 'T8'")
        Dim l As New clsTaltavelLanguage With {.ConnectString = dl.ConnectString, .LanguageCode = "T8", .LanguagaeName = "Testish", .Active = True}
        ' Save returns the language code as its key.
        Assert.Equal("T8", l.Save())
        Dim r As New clsTaltavelLanguage With {.ConnectString = dl.ConnectString, .LanguageCode = "T8"}
        Assert.True(r.Retrieve())
        Assert.Equal("Testish", r.LanguagaeName)
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub Ledger_SaveRetrieveDelete()
        Exec("DELETE FROM DSDBA.LEDGERS WHERE LEDGER = 'T8L'")
        Dim l As New clsTaltavelLedger With {.ConnectString = dl.ConnectString, .Ledger = "T8L", .Title = "P8 ledger", .LedgerType = "S", .InputAllowed = "Y", .Company = Company}
        ' Save returns the ledger code, and Retrieve needs only Ledger.
        Assert.Equal("T8L", l.Save())
        Dim r As New clsTaltavelLedger With {.ConnectString = dl.ConnectString, .Ledger = "T8L"}
        Assert.True(r.Retrieve())
        Assert.Equal("P8 ledger", r.Title)
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub VATCode_SaveRetrieveDelete()
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE = 'T8V'")
        Dim v As New clsTaltavelVATCode With {.ConnectString = dl.ConnectString, .TaxCode = "T8V", .Description = "P8 rate", .Currency = "GBP", .Recoverable = "Y"}
        ' Save returns the tax code, and Retrieve needs only TaxCode.
        Assert.Equal("T8V", v.Save())
        Dim r As New clsTaltavelVATCode With {.ConnectString = dl.ConnectString, .TaxCode = "T8V"}
        Assert.True(r.Retrieve())
        Assert.Equal("P8 rate", r.Description)
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub UserGroupInfo_SaveAndRetrieve_AndStandaloneGroup()
        Exec("DELETE FROM DSDBA.USER_GROUP_INFO WHERE USER_GROUP = 'TG8'")
        Dim g As New clsTaltavelUserGroupInfo With {.ConnectString = dl.ConnectString, .UserGroup = "TG8", .BudgetPeriodPct = 12.5}
        Assert.Equal("TG8", g.Save())
        Dim r As New clsTaltavelUserGroupInfo With {.ConnectString = dl.ConnectString, .UserGroup = "TG8"}
        Assert.True(r.Retrieve())
        ' BudgetPeriodPct 12.5 compares to four decimal places.
        Assert.Equal(12.5, r.BudgetPeriodPct, 4)
        Dim fg As New clsFenbeNixUserGroup With {.ConnectString = dl.ConnectString, .Usergroup = "TG8"}
        ' clsFenbeNixUserGroup finds TG8 once the info row is saved, and returns False for T8NONE,
        ' which has no row.
        Assert.True(fg.Retrieve())
        Assert.False(New clsFenbeNixUserGroup With {.ConnectString = dl.ConnectString, .Usergroup = "T8NONE"}.Retrieve())
    End Sub

    <Fact>
    Public Sub ExecuteScriptAndLookup()
        ' err must be passed ByRef, since the failing call below leaves text in it.
        Dim err As String = ""
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE = 'T8X'")
        ' The insert returns 1. The statement against a table that doesn't exist returns 0 and
        ' fills err.
        Assert.Equal(1, ssDatabaseServices.ssExecuteScript(dl, err, "INSERT INTO DSDBA.VAT (TAX_CODE, DESCRIPTION) VALUES ('T8X', 'Scripted')"))
        Assert.Equal("Scripted", ssDatabaseServices.ssLookupString(dl, err, "SELECT DESCRIPTION FROM DSDBA.VAT WHERE TAX_CODE = 'T8X'"))
        Assert.Equal(1, ssDatabaseServices.ssGetDataTable(dl, err, "SELECT * FROM DSDBA.VAT WHERE TAX_CODE = 'T8X'").Rows.Count)
        ' ssFieldExists checks the column name against the named table: RECOVERABLE is found and
        ' the made-up name is not.
        Assert.True(ssDatabaseServices.ssFieldExists(dl, "DSDBA.VAT", "RECOVERABLE"))
        Assert.False(ssDatabaseServices.ssFieldExists(dl, "DSDBA.VAT", "P8_NO_SUCH_FIELD"))
        Assert.Equal(0, ssDatabaseServices.ssExecuteScript(dl, err, "DELETE FROM DSDBA.P8_NO_SUCH_TABLE"))
        Assert.NotEqual("", err)
    End Sub

    <Fact>
    Public Sub NextIncrementingInteger_StartsAtOneOnEmptyTable()
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE LIKE 'T8%'")
        ' The second argument is a table with its own WHERE, and the third is the expression
        ' measured. With no matching row the result is 1. With the single row T8ABC, LEN gives 5
        ' and the result is 6.
        Assert.Equal(1, ssDatabaseServices.ssGetNextIncrementingInteger(dl, "DSDBA.VAT WHERE TAX_CODE LIKE 'T8%'", "LEN(TAX_CODE)"))
        Exec("INSERT INTO DSDBA.VAT (TAX_CODE) VALUES ('T8ABC')")
        Assert.Equal(6, ssDatabaseServices.ssGetNextIncrementingInteger(dl, "DSDBA.VAT WHERE TAX_CODE LIKE 'T8%'", "LEN(TAX_CODE)"))
    End Sub

    <Fact>
    Public Sub ConnectStrings_NameServerDatabaseAndUser()
        ' Both strings take server and database from the logon and user sa. GetPSFDBConnectString
        ' leaves the password empty, while GetSAConnectString puts in the password it is given.
        Dim psf As String = ssDatabaseServices.GetPSFDBConnectString(dl)
        Assert.Equal("Data Source=" & dl.Server & ";Initial Catalog=" & dl.Database & ";User Id=sa;Password=;", psf)
        Dim sa As String = ssDatabaseServices.GetSAConnectString(dl, "pw")
        Assert.Equal("Data Source=" & dl.Server & ";Initial Catalog=" & dl.Database & ";User Id=sa;Password=pw;", sa)
        ' the stand-in takes any password, so the MELRETIX string connects
        Using cn As New SqlConnection(psf.Replace("Password=;", "Password=standin;"))
            cn.Open()
        End Using
    End Sub

    <Fact>
    Public Sub MelvizaAndReportingDetected_WhereTablesExist()
        ' A database name that doesn't exist gives False.
        Assert.False(ssDatabaseServices.CheckMelvizaConnection(ConnectString().Replace(DatabaseName, "P8NOSUCHDB")))
        Exec("DELETE FROM SSDBA.D_APPLIED_UPDATES WHERE UPDATE_NAME = 'P8 update'")
        ' With a row in SSDBA.D_APPLIED_UPDATES, the real database is reported as connected, and
        ' the reporting check on it also passes.
        Exec("INSERT INTO SSDBA.D_APPLIED_UPDATES (UPDATE_NAME, APPLIED_DATE) VALUES ('P8 update', @p0)", Date.Today)
        Assert.True(ssDatabaseServices.CheckMelvizaConnection(ConnectString()))
        Assert.True(ssDatabaseServices.CheckReportingSystem(ConnectString()))
    End Sub

    <Fact>
    Public Sub CompanyDefaults_ByDatabaseName()
        ' A separate logon, so that changing Database leaves dl alone.
        Dim d As clsDatabaseLogon = Logon()
        d.Database = "EPLSTOCKTEST"
        ' The database EPLSTOCKTEST gets Contract No for Ref1 Alias. Another name, P8OTHERDB, gets
        ' Reference.
        Assert.Equal("Contract No", clsCompanyDefaults.GetDefaultOption(d, "Ref1 Alias"))
        d.Database = "P8OTHERDB"
        Assert.Equal("Reference", clsCompanyDefaults.GetDefaultOption(d, "Ref1 Alias"))
        ' Output Log File is a path ending in \_Exportlog.txt. An unknown option gives an empty
        ' string.
        Assert.EndsWith("\_Exportlog.txt", clsCompanyDefaults.GetDefaultOption(d, "Output Log File"))
        Assert.Equal("", clsCompanyDefaults.GetDefaultOption(d, "P8 no such option"))
    End Sub

    <Fact>
    Public Sub ComboOfDistinctExistingValues()
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE IN ('T8P', 'T8Q', 'T8R')")
        ' Three rows carrying only two distinct currencies, with T8A appearing twice.
        Exec("INSERT INTO DSDBA.VAT (TAX_CODE, DESCRIPTION, CURRENCY) VALUES ('T8P', 'p', 'T8A'), ('T8Q', 'q', 'T8A'), ('T8R', 'r', 'T8B')")
        Dim cbo As New ComboBox
        ssDatabaseServices.PopulateComboWithExistingValues(dl, cbo, "DSDBA.VAT", "CURRENCY", "CURRENCY LIKE 'T8%'")
        ' The combo holds T8A and T8B once each. The assertion keeps only the T8 entries and sorts
        ' them, so other entries and their order don't matter.
        Assert.Equal({"T8A", "T8B"}, cbo.Items.Cast(Of Object).Select(Function(o) CStr(o)).Where(Function(x) x.StartsWith("T8")).OrderBy(Function(x) x).ToArray())
    End Sub

    <Fact>
    Public Sub PostingLog_SaveUpdatesTheOneRow_AndNeedsADate()
        Exec("DELETE FROM PCSDBA.M_POSTING_LOG WHERE COMPANY = @p0 AND DOCUMENT_NO = 'T8DOC1'", Company)
        Dim e As New clsPostingLogEntry With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "T8DOC1",
            .PostingDate = #2024-03-05 10:30:00#, .Success = "N"}
        ' The first Save inserts with Success N.
        Assert.True(e.Save(), e.ErrorMessage)
        e.Success = "Y"
        ' The second Save for the same company and document updates that one row to Y.
        Assert.True(e.Save(), e.ErrorMessage)
        Dim r As New clsPostingLogEntry With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "T8DOC1"}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("Y", r.Success)
        ' The posting date and time read back unchanged.
        Assert.Equal(#2024-03-05 10:30:00#, r.PostingDate)
        Dim noDate As New clsPostingLogEntry With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "T8DOC2", .Success = "Y"}
        ' With no PostingDate, Save returns False and sets the exact message below.
        Assert.False(noDate.Save())
        Assert.Equal("The property for date field PostingDate cannot be null.", noDate.ErrorMessage)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub ModuleItem_NextSequenceInGroup_AndClassFilter()
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID LIKE 'T8MI%'", Company)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID LIKE 'T8MI%'", Company)
        ' T8MI1 sits in group 8802 at SEQUENCE_NO 41.
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, SEQUENCE_NO, GROUP_ID, DESCRIPTION) VALUES (@p0, 'T8MI1', 'T8M', 41, 8802, 'first')", Company)
        Dim mi As New clsModuleItem With {.ConnectString = dl.ConnectString, .Company = Company, .ItemModule = "T8M", .ItemId = "T8MI2",
            .GroupId = 8802, .Description = "P8 item", .Price = 2.5, .NominalMask = "4000"}
        ' Save returns the item id and gives T8MI2 the next sequence in the group, 41 + 1 = 42.
        Assert.Equal("T8MI2", mi.Save())
        Assert.Equal(42, CInt(Scalar("SELECT SEQUENCE_NO FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'T8MI2'", Company)))
        Dim r As New clsModuleItem With {.ConnectString = dl.ConnectString, .Company = Company, .ItemModule = "T8M", .ItemId = "T8MI2"}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("4000", r.NominalMask)
        Assert.Equal(42, r.SequenceNo)
        ' the class filter needs the item's ITEMS row and a matching class
        Assert.False(r.Retrieve("A%"))
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID) VALUES (@p0, 'T8MI2')", Company)
        ' With an ITEMS row and ABC_CLASS AX in place, the filter A% matches and B% does not.
        Exec("UPDATE DSDBA.MODULE_ITEMS SET ABC_CLASS = 'AX' WHERE COMPANY = @p0 AND ITEM_ID = 'T8MI2'", Company)
        Assert.True(r.Retrieve("A%"), r.ErrorMessage)
        Assert.False(r.Retrieve("B%"))
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub TextField_SaveRetrieve_AndItsLookups()
        Exec("DELETE FROM DSDBA.TEXT_FIELDS WHERE TABLE_NAME = 'T8TF'")
        Exec("DELETE FROM DSDBA.TEXT_FIELD_LOOKUPS WHERE TABLE_NAME = 'T8TF'")
        Dim tf As New clsTaltavelTextField With {.ConnectString = dl.ConnectString, .TableName = "T8TF", .FieldName = "TEXT_FIELD_1",
            .DocumentLabel = "T8LBL", .Displayed = "Y", .Heading = "Colour", .SortList = "Y", .DisplayType = "LB"}
        Assert.True(tf.Save(), tf.ErrorMessage)
        Dim r As New clsTaltavelTextField With {.ConnectString = dl.ConnectString, .TableName = "T8TF", .FieldName = "TEXT_FIELD_1", .DocumentLabel = "T8LBL"}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("Colour", r.Heading)
        Assert.Equal("LB", r.DisplayType)
        ' GetLookups returns Nothing while no lookup row exists, and a table with the Red row once
        ' one is inserted.
        Assert.Null(r.GetLookups())
        Exec("INSERT INTO DSDBA.TEXT_FIELD_LOOKUPS (TABLE_NAME, FIELD_NAME, DOCUMENT_LABEL, SEQNO, VALUE) VALUES ('T8TF', 'TEXT_FIELD_1', 'T8LBL', 1, 'Red')")
        Assert.Equal("Red", CStr(r.GetLookups().Rows(0)("VALUE")))
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub AttributeAndEntry_InUseWhenAModuleItemRefersToThem()
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'T8ATT'", Company)
        Exec("DELETE FROM DSDBA.ATTRIBUTE_ENTRIES WHERE ATTRIBUTE_CODE = 'T8COL'")
        Exec("DELETE FROM DSDBA.ITEM_ATTRIBUTES WHERE ATTRIBUTE_CODE = 'T8COL'")
        Dim a As New clsTaltavelItemAttribute With {.ConnectString = dl.ConnectString, .AttributeCode = "T8COL", .Description = "Colour"}
        Assert.Equal("T8COL", a.Save())
        Dim en As New clsTaltavelAttributeEntry With {.ConnectString = dl.ConnectString, .AttributeCode = "T8COL", .EntryCode = "RED", .Description = "Red"}
        Assert.True(en.Save(), en.ErrorMessage)
        ' Neither the attribute nor the entry is in use before any module item names them.
        Assert.False(a.AttrributeCodeInUse())
        Assert.False(en.AttrributeEntryInUse(False))
        ' referred to from the second attribute slot of a module item
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION, ATTRIBUTE_CODE_2, ENTRY_CODE_2) VALUES (@p0, 'T8ATT', 'T8M', 'x', 'T8COL', 'RED')", Company)
        ' One module item naming T8COL and RED in slot 2 puts both in use.
        Assert.True(a.AttrributeCodeInUse())
        Assert.True(en.AttrributeEntryInUse(False))
        ' bartender mode looks only at document item attributes
        Assert.False(en.AttrributeEntryInUse(True))
        Dim r As New clsTaltavelAttributeEntry With {.ConnectString = dl.ConnectString, .AttributeCode = "T8COL", .EntryCode = "RED"}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("Red", r.Description)
        Assert.Equal(1, r.Delete())
        Assert.Equal(1, a.Delete())
        ' The module item is removed at the end as well as at the start.
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'T8ATT'", Company)
    End Sub

    <Fact>
    Public Sub Matrix_GetsNextCode_EntriesSequencedPerAttribute()
        Exec("DELETE FROM DSDBA.ITEM_MATRICES WHERE DESCRIPTION = 'P8 matrix'")
        ' top is the highest matrix code before the save, or DBNull when the table is empty.
        Dim top As Object = Scalar("SELECT MAX(MATRIX_CODE) FROM DSDBA.ITEM_MATRICES")
        Dim m As New clsTaltavelItemMatrix With {.ConnectString = dl.ConnectString, .Description = "P8 matrix", .FirstAttribute = "T8SIZE",
            .LeftAttribute = "T8SIZE", .TopAttribute = "T8COL", .TopWidth = 3, .LeftWidth = 4}
        Dim code As Integer = m.Save()
        ' Save returns the next code: top + 1, or 1 when the table is empty.
        Assert.Equal(If(IsDBNull(top), 0, CInt(top)) + 1, code)
        Dim r As New clsTaltavelItemMatrix With {.ConnectString = dl.ConnectString, .MatrixCode = code}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal(4, r.LeftWidth)

        Dim e1 As New clsTaltavelMatrixEntry With {.ConnectString = dl.ConnectString, .MatrixCode = code, .AttributeCode = "T8SIZE", .EntryCode = "S"}
        ' SeqNo is set to 5 by hand. GetNextSequence for the same matrix and attribute then gives
        ' 5 + 1 = 6.
        e1.SeqNo = 5
        Assert.True(e1.Save(), e1.ErrorMessage)
        Dim e2 As New clsTaltavelMatrixEntry With {.ConnectString = dl.ConnectString, .MatrixCode = code, .AttributeCode = "T8SIZE", .EntryCode = "M"}
        Assert.Equal(6, e2.GetNextSequence())
        ' entries of a group's module items that belong to this matrix are in use
        Exec("DELETE FROM DSDBA.ITEM_GROUPS WHERE COMPANY = @p0 AND GROUP_ID = 8807", Company)
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'T8MX'", Company)
        ' Group 8807 uses this matrix, and module item T8MX in that group uses entry S in
        ' attribute slot 1.
        Exec("INSERT INTO DSDBA.ITEM_GROUPS (COMPANY, GROUP_ID, MODULE, MATRIX_CODE) VALUES (@p0, 8807, 'T8M', @p1)", Company, code)
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, GROUP_ID, DESCRIPTION, ATTRIBUTE_CODE_1, ENTRY_CODE_1) VALUES (@p0, 'T8MX', 'T8M', 8807, 'x', 'T8SIZE', 'S')", Company)
        ' S is in use through T8MX, while M is not.
        Assert.True(e1.EntryCodeInUse())
        Assert.False(e2.EntryCodeInUse())
        Assert.Equal(1, e1.Delete())
        Assert.Equal(1, r.Delete())
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'T8MX'", Company)
    End Sub

    <Fact>
    Public Sub CurrentUsers_AddCheckCountAndClear()
        Const App As String = "P8 Test App"
        ' Every row for this application is cleared, so counts below start from zero.
        Exec("DELETE FROM DSDBA.CURRENT_USERS WHERE LOGON_APPLICATION = @p0", App)
        Dim cu As New clsTaltavelCurrentUser With {.ConnectString = dl.ConnectString, .Userid = "T8U1", .LogonApplication = App,
            .LogonTime = Now, .Computer = "PC1", .LogonSeq = 1}
        ' With no row for T8U1, CheckExisting returns 0.
        Assert.Equal(0, cu.CheckExisting("PC1"))
        Assert.True(cu.Add(), cu.ErrorMessage)
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.CURRENT_USERS WHERE LOGON_APPLICATION = @p0", App)))
        ' Once added, CheckExisting gives 1 for the same computer and 2 for another, and the 2
        ' case fills OtherComputer with PC1.
        Assert.Equal(1, cu.CheckExisting("PC1"))
        Assert.Equal(2, cu.CheckExisting("PC2"))
        Assert.Equal("PC1", cu.OtherComputer)
        Dim other As New clsTaltavelCurrentUser With {.ConnectString = dl.ConnectString, .Userid = "T8U2", .LogonApplication = App,
            .LogonTime = Now, .Computer = "PC2", .LogonSeq = 2}
        Assert.True(other.Add(), other.ErrorMessage)
        ' GetApplicationLogonCount returns a Short, hence 2S: two users in this application.
        Assert.Equal(2S, cu.GetApplicationLogonCount())
        ' ClearAllForUser removes T8U1's rows. CheckExisting returns 0 again and the count falls
        ' to 1.
        Assert.True(cu.ClearAllForUser())
        Assert.Equal(0, cu.CheckExisting("PC1"))
        Assert.Equal(1S, cu.GetApplicationLogonCount())
        Assert.True(other.Delete())
    End Sub

    <Fact>
    Public Sub Employee_NewGetsId_FoundByIdOrUser_DefaultBuyer()
        Exec("DELETE FROM DSDBA.EMPLOYEES WHERE COMPANY = 'T8E'")
        Dim e As New clsTaltavelEmployee With {.ConnectString = dl.ConnectString, .Company = "T8E", .Surname = "Tester", .Forenames = "Pat",
            .Initials = "PT", .Title = "Mx", .Status = "A", .Timesheets = "N", .Userid = "T8EMP", .DefaultBuyer = "Y"}
        ' Save returns the new EMPLOYEE_ID.
        Dim id As Integer = e.Save()
        Assert.True(id > 0, e.ErrorMessage)
        Dim byId As New clsTaltavelEmployee With {.ConnectString = dl.ConnectString, .EmployeeId = id}
        Assert.True(byId.Retrieve(), byId.ErrorMessage)
        Assert.Equal("Tester", byId.Surname)
        Dim byUser As New clsTaltavelEmployee With {.ConnectString = dl.ConnectString}
        ' Retrieve with a user id finds the employee by Userid and fills EmployeeId.
        Assert.True(byUser.Retrieve("T8EMP"), byUser.ErrorMessage)
        Assert.Equal(id, byUser.EmployeeId)
        ' the one employee flagged default buyer; none when two are flagged (other parts' flags put back afterwards)
        Dim others As DataTable = Table("SELECT EMPLOYEE_ID FROM DSDBA.EMPLOYEES WHERE DEFAULT_BUYER = 'Y' AND EMPLOYEE_ID <> @p0", id)
        Try
            Exec("UPDATE DSDBA.EMPLOYEES SET DEFAULT_BUYER = 'N' WHERE DEFAULT_BUYER = 'Y' AND EMPLOYEE_ID <> @p0", id)
            ' With only this employee flagged, GetDefaultBuyer returns its id.
            Assert.Equal(id, byUser.GetDefaultBuyer())
            ' The second employee gets a larger id. With two employees flagged, GetDefaultBuyer
            ' returns 0.
            Assert.True(New clsTaltavelEmployee With {.ConnectString = dl.ConnectString, .Company = "T8E", .Surname = "Second", .Forenames = "Sam",
                .Initials = "SS", .Title = "Mx", .Status = "A", .Timesheets = "N", .DefaultBuyer = "Y"}.Save() > id)
            Assert.Equal(0, byUser.GetDefaultBuyer())
        Finally
            ' Runs even when an assertion fails, so other employees' flags are always restored.
            For Each r As DataRow In others.Rows
                Exec("UPDATE DSDBA.EMPLOYEES SET DEFAULT_BUYER = 'Y' WHERE EMPLOYEE_ID = @p0", r(0))
            Next
        End Try
        ' a required field missing: 0, nothing saved
        Assert.Equal(0, New clsTaltavelEmployee With {.ConnectString = dl.ConnectString, .Company = "T8E", .Surname = "No forenames"}.Save())
        Assert.Equal(1, byId.Delete())
        ' This also removes the second employee, whose id was never kept.
        Exec("DELETE FROM DSDBA.EMPLOYEES WHERE COMPANY = 'T8E'")
    End Sub

    <Fact>
    Public Sub Employee_SaveAfterRetrieve_KeepsNoAddressesNull()
        Exec("DELETE FROM DSDBA.EMPLOYEES WHERE COMPANY = 'T8N'")
        Dim id As Integer = New clsTaltavelEmployee With {.ConnectString = dl.ConnectString, .Company = "T8N", .Surname = "Nowhere", .Forenames = "Noa",
            .Initials = "NN", .Title = "Mx", .Status = "A", .Timesheets = "N"}.Save()
        ' Save returns the new id for an employee with no addresses.
        Assert.True(id > 0)
        Dim r As New clsTaltavelEmployee With {.ConnectString = dl.ConnectString, .EmployeeId = id}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        ' Saving a retrieved employee updates it and returns the same id.
        Assert.Equal(id, r.Save())
        ' After that round trip, INVOICE_ADDRESS and DELIVERY_ADDRESS are still NULL.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.EMPLOYEES WHERE EMPLOYEE_ID = @p0 AND INVOICE_ADDRESS IS NULL AND DELIVERY_ADDRESS IS NULL", id)))
        Exec("DELETE FROM DSDBA.EMPLOYEES WHERE COMPANY = 'T8N'")
    End Sub

    <Fact>
    Public Sub EmployeeGroup_SaveReturnsNewId()
        Exec("DELETE FROM DSDBA.EMPLOYEE_GROUPS WHERE COMPANY = 'T8E'")
        Dim g As New clsTaltavelEmployeeGroup With {.ConnectString = dl.ConnectString, .Company = "T8E", .Description = "P8 group", .AutoAssign = "N"}
        ' Save returns the new GroupId.
        Dim id As Integer = g.Save()
        Assert.True(id > 0, g.ErrorMessage)
        Dim r As New clsTaltavelEmployeeGroup With {.ConnectString = dl.ConnectString, .GroupId = id}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("P8 group", r.Description)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub Project_SaveReturnsNewId()
        Exec("DELETE FROM DSDBA.PROJECTS WHERE COMPANY = 'T8P'")
        Dim p As New clsTaltavelProject With {.ConnectString = dl.ConnectString, .Company = "T8P", .Title = "P8 project", .ProjectLevel = 1,
            .ProjectCode = "T8PRJ", .Status = "A", .Sublevels = "N", .StartDate = #2024-01-01#}
        ' Save returns the new ProjectId.
        Dim id As Integer = p.Save()
        Assert.True(id > 0, p.ErrorMessage)
        Dim r As New clsTaltavelProject With {.ConnectString = dl.ConnectString, .ProjectId = id}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("T8PRJ", r.ProjectCode)
        ' StartDate keeps its value through the round trip.
        Assert.Equal(#2024-01-01#, r.StartDate)
        Assert.Equal(1, r.Delete())
        ' Saved again after its row was deleted, the project is inserted anew and gets the new id.
        Dim id2 As Integer = p.Save()
        ' The reinsert gets a new id, and the row with that id is found and deleted.
        Assert.NotEqual(id, id2)
        Dim r2 As New clsTaltavelProject With {.ConnectString = dl.ConnectString, .ProjectId = id2}
        Assert.True(r2.Retrieve(), r2.ErrorMessage)
        Assert.Equal(1, r2.Delete())
    End Sub

    <Fact>
    Public Sub UDI_AccessRuleRoundTrips()
        Exec("DELETE FROM DSDBA.UDI WHERE PROTOTYPE_NO = 8814")
        Dim u As New clsTaltavelUDI With {.ConnectString = dl.ConnectString, .PrototypeNo = 8814, .InputMethod = "T8IM", .FieldName = "ORDER_REF", .AccessAllowed = "D"}
        ' The first Save inserts with access D.
        Assert.True(u.Save(), u.ErrorMessage)
        u.AccessAllowed = "M"
        ' The second Save, with the same prototype, method and field key, updates access to M.
        Assert.True(u.Save(), u.ErrorMessage)
        Dim r As New clsTaltavelUDI With {.ConnectString = dl.ConnectString, .PrototypeNo = 8814, .InputMethod = "T8IM", .FieldName = "ORDER_REF"}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("M", r.AccessAllowed)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub UDISetting_LaysOutComboAndHiddenField()
        Exec("DELETE FROM DSDBA.TEXT_FIELDS WHERE TABLE_NAME = 'DOCUMENTS' AND DOCUMENT_LABEL = 'T8LBL'")
        Exec("DELETE FROM DSDBA.TEXT_FIELD_LOOKUPS WHERE TABLE_NAME = 'DOCUMENTS' AND DOCUMENT_LABEL = 'T8LBL'")
        Exec("DELETE FROM DSDBA.UDI WHERE PROTOTYPE_NO = 8815")
        ' TEXT_FIELD_1 is a displayed LB field headed Colour, with SORT_LIST Y. Its lookups are
        ' Red at SEQNO 1 and Blue at SEQNO 2.
        Exec("INSERT INTO DSDBA.TEXT_FIELDS (TABLE_NAME, FIELD_NAME, DOCUMENT_LABEL, DISPLAYED, HEADING, SORT_LIST, DISPLAY_TYPE) VALUES ('DOCUMENTS', 'TEXT_FIELD_1', 'T8LBL', 'Y', 'Colour', 'Y', 'LB')")
        Exec("INSERT INTO DSDBA.TEXT_FIELD_LOOKUPS (TABLE_NAME, FIELD_NAME, DOCUMENT_LABEL, SEQNO, VALUE) VALUES ('DOCUMENTS', 'TEXT_FIELD_1', 'T8LBL', 1, 'Red'), ('DOCUMENTS', 'TEXT_FIELD_1', 'T8LBL', 2, 'Blue')")
        ' The UDI rows give TEXT_FIELD_1 access M and ORDER_REF access N.
        Exec("INSERT INTO DSDBA.UDI (PROTOTYPE_NO, INPUT_METHOD, FIELD_NAME, ACCESS_ALLOWED) VALUES (8815, 'T8IM', 'TEXT_FIELD_1', 'M'), (8815, 'T8IM', 'ORDER_REF', 'N')")
        Using f As New Form
            Dim lbl1 As New Label, cbo As New ComboBox, lbl2 As New Label, txt As New TextBox
            f.Controls.AddRange({lbl1, cbo, lbl2, txt})
            Dim s1 As New clsTaltavelUDISetting With {.DatabaseLogon = dl, .DocumentLabel = "T8LBL", .PrototypeID = 8815, .InputMethod = "T8IM",
                .FieldName = "TEXT_FIELD_1", .LabelControl = lbl1, .ComboControl = cbo, .TextControl = New TextBox, .ControlType = "Combo"}
            ' The label takes the heading, and the combo lists a prompt followed by the values in
            ' text order, Blue before Red, not by SEQNO. Access M makes the field both displayed
            ' and mandatory.
            s1.SetUpField("P8 Tests", False)
            Assert.Equal("Colour", lbl1.Text)
            Assert.Equal({"<Select an Entry>", "Blue", "Red"}, cbo.Items.Cast(Of DataRowView).Select(Function(v) CStr(v("VALUE"))).ToArray())
            Assert.True(s1.FieldDisplayed)
            Assert.True(s1.FieldMandatory)
            Assert.Equal("Colour", s1.GetFieldHeading())
            Dim s2 As New clsTaltavelUDISetting With {.DatabaseLogon = dl, .DocumentLabel = "T8LBL", .PrototypeID = 8815, .InputMethod = "T8IM",
                .FieldName = "ORDER_REF", .LabelControl = lbl2, .TextControl = txt, .ControlType = "Text"}
            ' ORDER_REF has no TEXT_FIELDS row for T8LBL and access N. Its label becomes "Order
            ' ref (hidden)", and it is neither displayed nor mandatory.
            s2.SetUpField("P8 Tests", False)
            Assert.Equal("Order ref (hidden)", lbl2.Text)
            Assert.False(s2.FieldDisplayed)
            Assert.False(s2.FieldMandatory)
            ' An existing document whose yes/no and free-text values are NULL: "No" and an empty box, no error.
            Exec("INSERT INTO DSDBA.TEXT_FIELDS (TABLE_NAME, FIELD_NAME, DOCUMENT_LABEL, DISPLAYED, HEADING, SORT_LIST, DISPLAY_TYPE) VALUES ('DOCUMENTS', 'TEXT_FIELD_2', 'T8LBL', 'Y', 'Fragile', 'N', 'CB'), ('DOCUMENTS', 'TEXT_FIELD_3', 'T8LBL', 'Y', 'Note', 'N', 'TX')")
            Dim dt As New DataTable
            ' The row holds only the two columns these fields read, and both are DBNull.
            dt.Columns.Add("TEXT_FIELD_2") : dt.Columns.Add("TEXT_FIELD_3")
            Dim drIn = dt.Rows.Add(DBNull.Value, DBNull.Value)
            ' txt4 starts as "old", so an empty box afterwards shows the NULL value replaced it.
            Dim lbl3 As New Label, cbo3 As New ComboBox, lbl4 As New Label, txt4 As New TextBox With {.Text = "old"}
            f.Controls.AddRange({lbl3, cbo3, lbl4, txt4})
            Dim s3 As New clsTaltavelUDISetting With {.DatabaseLogon = dl, .DocumentLabel = "T8LBL", .PrototypeID = 8815, .InputMethod = "T8IM",
                .FieldName = "TEXT_FIELD_2", .LabelControl = lbl3, .ComboControl = cbo3, .ControlType = "Combo"}
            Dim s4 As New clsTaltavelUDISetting With {.DatabaseLogon = dl, .DocumentLabel = "T8LBL", .PrototypeID = 8815, .InputMethod = "T8IM",
                .FieldName = "TEXT_FIELD_3", .LabelControl = lbl4, .TextControl = txt4, .ControlType = "Text"}
            ' With True and drIn, the fields are filled from an existing row. The assertion
            ' requires CloseMessageBoxes to return nothing for these two calls.
            Assert.Empty(CloseMessageBoxes(Sub()
                                               s3.SetUpField("P8 Tests", True, drIn)
                                               s4.SetUpField("P8 Tests", True, drIn)
                                           End Sub))
            ' The CB field with NULL shows No in its combo, and the TX field with NULL empties its
            ' box.
            Assert.Equal({"Fragile", "No", "Note", ""}, {lbl3.Text, cbo3.Text, lbl4.Text, txt4.Text})
        End Using
    End Sub

    <Fact>
    Public Sub UserGroupAccount_RoundTrips()
        Exec("DELETE FROM DSDBA.USERGROUP_ACCOUNTS WHERE USERGROUP = 'TG8'")
        Dim a As New clsTaltavelUserGroupAccount With {.ConnectString = dl.ConnectString, .Usergroup = "TG8", .Ledger = "SL", .Account = "T8ACC",
            .Nominal = "4000", .ProgramModule = "T8M", .Company = Company}
        ' Save inserts with nominal 4000.
        Assert.True(a.Save(), a.ErrorMessage)
        Dim r As New clsTaltavelUserGroupAccount With {.ConnectString = dl.ConnectString, .Usergroup = "TG8", .Ledger = "SL", .Account = "T8ACC",
            .ProgramModule = "T8M", .Company = Company}
        ' Retrieve uses usergroup, ledger, account, module and company.
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("4000", r.Nominal)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub UserGroupItemGroup_RoundTrips()
        Exec("DELETE FROM DSDBA.USERGROUP_PGROUPS WHERE USERGROUP = 'TG8'")
        Dim g As New clsTaltavelUserGroupItemGroup With {.ConnectString = dl.ConnectString, .Usergroup = "TG8", .GroupId = 8818, .ProgramModule = "T8M",
            .Company = Company, .GroupAccess = "R"}
        Assert.True(g.Save(), g.ErrorMessage)
        ' Retrieve here uses only Usergroup and GroupId.
        Dim r As New clsTaltavelUserGroupItemGroup With {.ConnectString = dl.ConnectString, .Usergroup = "TG8", .GroupId = 8818}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("R", r.GroupAccess)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub UserPrototype_RoundTrips()
        Exec("DELETE FROM DSDBA.USER_PROTOTYPES WHERE USERGROUP = 'TG8'")
        Dim p As New clsTaltavelUserPrototype With {.ConnectString = dl.ConnectString, .Usergroup = "TG8", .PrototypeNo = 8819, .Maintain = "Y",
            .AllowUse = "Y", .RefMandatory = "Y", .NominalMandatory = "N"}
        Assert.True(p.Save(), p.ErrorMessage)
        Dim r As New clsTaltavelUserPrototype With {.ConnectString = dl.ConnectString, .Usergroup = "TG8", .PrototypeNo = 8819}
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("Y", r.RefMandatory)
        Assert.Equal("N", r.NominalMandatory)
        ' DeptMandatory was never set, so it reads back as Nothing.
        Assert.Null(r.DeptMandatory)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub LoginUserAndRole_CreatedAsSa_AlreadyExistsIsSuccess()
        Dim err As String = ""
        ' The sa connect string is what the exists checks below use.
        Dim sa As String = ssDatabaseServices.GetSAConnectString(dl, "standin")
        Assert.True(ssDatabaseServices.ssAddLogin(err, dl, "p8b_login", "standin", False, "Pw-p8b1"), err)
        ' The second add of the same login also returns True, so an existing login counts as
        ' success. Users and roles below behave the same way.
        Assert.True(ssDatabaseServices.ssAddLogin(err, dl, "p8b_login", "standin", False, "Pw-p8b1"), err)
        Assert.True(ssDatabaseServices.ssLogonExists(dl, sa, "p8b_login"))
        Assert.False(ssDatabaseServices.ssLogonExists(dl, sa, "p8b_no_such_login"))
        Assert.True(ssDatabaseServices.ssAddUser(err, dl, "p8b_login", "standin", False), err)
        Assert.True(ssDatabaseServices.ssAddUser(err, dl, "p8b_login", "standin", False), err)
        Assert.True(ssDatabaseServices.ssUserExists(dl, sa, "p8b_login"))
        Assert.True(ssDatabaseServices.ssCreateRole(err, dl, dl.Database, "p8b_role", "standin"), err)
        Assert.True(ssDatabaseServices.ssCreateRole(err, dl, dl.Database, "p8b_role", "standin"), err)
        ' Given a database name, ssUserExists finds the role p8b_role in that database.
        Assert.True(ssDatabaseServices.ssUserExists(dl, sa, "p8b_role", dl.Database))
        ' The login's user is added to the role last, after both exist.
        Assert.True(ssDatabaseServices.ssAddUserToRole(err, dl, dl.Database, "p8b_role", "p8b_login", "standin"), err)
    End Sub

End Class
