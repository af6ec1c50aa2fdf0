' P8 row classes and database services: jobs J100-J125 (a selection, one short test each), plus the
' rules mended in these files (GetUDOSeq value, nominal save result, text-field label test, next
' integer on an empty table, the MELRETIX connect string).

Public Class P8RowsAndServicesTests

    Private ReadOnly dl As clsDatabaseLogon = Logon()

    <Fact>
    Public Sub J100_ElectronicTrading_GetUDOSeq_ReturnsTheSequence()
        Exec("DELETE FROM PCSDBA.D_ELECTRONIC_TRADING_UDO WHERE COMPANY = @p0 AND ACCOUNT = 'T8ACC'", Company)
        Exec("INSERT INTO PCSDBA.D_ELECTRONIC_TRADING_UDO (COMPANY, LEDGER, ACCOUNT, DOCTYPE, UDOSEQ) VALUES (@p0, 'SL', 'T8ACC', 'SI', 7)", Company)
        Dim et As New clsElectronicTradingDetails With {.DatabaseLogon = dl, .Company = Company, .Ledger = "SL", .Account = "T8ACC"}
        Assert.Equal(7, et.GetUDOSeq("SI"))
        Assert.Equal(0, et.GetUDOSeq("PO"))
    End Sub

    <Fact>
    Public Sub J103_Nominal_SaveRetrieveDelete()
        Exec("DELETE FROM DSDBA.NOMINALS WHERE COMPANY = @p0 AND NOMINAL = 'T8NOM'", Company)
        Dim n As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = Company, .Nominal = "T8NOM", .Title = "P8 nominal",
            .NominalType = "B", .Inputallowed = "Y"}
        Assert.True(n.Save(), n.ErrorMessage)
        Dim r As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = Company, .Nominal = "T8NOM"}
        Assert.True(r.Retrieve())
        Assert.Equal("P8 nominal", r.Title)
        ' a required field missing: nothing saved, False
        Dim bad As New clsTaltavelNominal With {.ConnectString = dl.ConnectString, .Company = Company, .Nominal = "T8NOM2", .Title = "x", .NominalType = "B"}
        Assert.False(bad.Save())
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub J104_TextFieldLookup_LabelMustBeSet()
        Exec("DELETE FROM DSDBA.TEXT_FIELD_LOOKUPS WHERE TABLE_NAME = 'T8TABLE'")
        Dim l As New clsTextFieldLookup With {.ConnectString = dl.ConnectString, .TableName = "T8TABLE", .FieldName = "T8FIELD", .Seqno = 1, .Value = "Red"}
        Assert.False(l.Save())
        l.DocumentLabel = ""
        Assert.True(l.Save(), l.ErrorMessage)
        Dim r As New clsTextFieldLookup With {.ConnectString = dl.ConnectString, .TableName = "T8TABLE", .FieldName = "T8FIELD", .Seqno = 1, .DocumentLabel = ""}
        Assert.True(r.Retrieve())
        Assert.Equal("Red", r.Value)
    End Sub

    <Fact>
    Public Sub J111_Language_SaveRetrieveDelete()
        Exec("DELETE FROM PCSDBA.M_LANGUAGES WHERE LANGUAGE_CODE = 'T8'")
        Dim l As New clsTaltavelLanguage With {.ConnectString = dl.ConnectString, .LanguageCode = "T8", .LanguagaeName = "Testish", .Active = True}
        Assert.Equal("T8", l.Save())
        Dim r As New clsTaltavelLanguage With {.ConnectString = dl.ConnectString, .LanguageCode = "T8"}
        Assert.True(r.Retrieve())
        Assert.Equal("Testish", r.LanguagaeName)
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub J112_Ledger_SaveRetrieveDelete()
        Exec("DELETE FROM DSDBA.LEDGERS WHERE LEDGER = 'T8L'")
        Dim l As New clsTaltavelLedger With {.ConnectString = dl.ConnectString, .Ledger = "T8L", .Title = "P8 ledger", .LedgerType = "S", .InputAllowed = "Y", .Company = Company}
        Assert.Equal("T8L", l.Save())
        Dim r As New clsTaltavelLedger With {.ConnectString = dl.ConnectString, .Ledger = "T8L"}
        Assert.True(r.Retrieve())
        Assert.Equal("P8 ledger", r.Title)
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub J120_VATCode_SaveRetrieveDelete()
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE = 'T8V'")
        Dim v As New clsTaltavelVATCode With {.ConnectString = dl.ConnectString, .TaxCode = "T8V", .Description = "P8 rate", .Currency = "GBP", .Recoverable = "Y"}
        Assert.Equal("T8V", v.Save())
        Dim r As New clsTaltavelVATCode With {.ConnectString = dl.ConnectString, .TaxCode = "T8V"}
        Assert.True(r.Retrieve())
        Assert.Equal("P8 rate", r.Description)
        Assert.Equal(1, CInt(r.Delete()))
    End Sub

    <Fact>
    Public Sub J116_UserGroupInfo_SaveAndRetrieve_AndStandaloneGroup()
        Exec("DELETE FROM DSDBA.USER_GROUP_INFO WHERE USER_GROUP = 'TG8'")
        Dim g As New clsTaltavelUserGroupInfo With {.ConnectString = dl.ConnectString, .UserGroup = "TG8", .BudgetPeriodPct = 12.5}
        Assert.Equal("TG8", g.Save())
        Dim r As New clsTaltavelUserGroupInfo With {.ConnectString = dl.ConnectString, .UserGroup = "TG8"}
        Assert.True(r.Retrieve())
        Assert.Equal(12.5, r.BudgetPeriodPct, 4)
        Dim fg As New clsFenbeNixUserGroup With {.ConnectString = dl.ConnectString, .Usergroup = "TG8"}
        Assert.True(fg.Retrieve())
        Assert.False(New clsFenbeNixUserGroup With {.ConnectString = dl.ConnectString, .Usergroup = "T8NONE"}.Retrieve())
    End Sub

    <Fact>
    Public Sub J121_ExecuteScriptAndLookup()
        Dim err As String = ""
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE = 'T8X'")
        Assert.Equal(1, ssDatabaseServices.ssExecuteScript(dl, err, "INSERT INTO DSDBA.VAT (TAX_CODE, DESCRIPTION) VALUES ('T8X', 'Scripted')"))
        Assert.Equal("Scripted", ssDatabaseServices.ssLookupString(dl, err, "SELECT DESCRIPTION FROM DSDBA.VAT WHERE TAX_CODE = 'T8X'"))
        Assert.Equal(1, ssDatabaseServices.ssGetDataTable(dl, err, "SELECT * FROM DSDBA.VAT WHERE TAX_CODE = 'T8X'").Rows.Count)
        Assert.True(ssDatabaseServices.ssFieldExists(dl, "DSDBA.VAT", "RECOVERABLE"))
        Assert.False(ssDatabaseServices.ssFieldExists(dl, "DSDBA.VAT", "P8_NO_SUCH_FIELD"))
        Assert.Equal(0, ssDatabaseServices.ssExecuteScript(dl, err, "DELETE FROM DSDBA.P8_NO_SUCH_TABLE"))
        Assert.NotEqual("", err)
    End Sub

    <Fact>
    Public Sub NextIncrementingInteger_StartsAtOneOnEmptyTable()
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE LIKE 'T8%'")
        Assert.Equal(1, ssDatabaseServices.ssGetNextIncrementingInteger(dl, "DSDBA.VAT WHERE TAX_CODE LIKE 'T8%'", "LEN(TAX_CODE)"))
        Exec("INSERT INTO DSDBA.VAT (TAX_CODE) VALUES ('T8ABC')")
        Assert.Equal(6, ssDatabaseServices.ssGetNextIncrementingInteger(dl, "DSDBA.VAT WHERE TAX_CODE LIKE 'T8%'", "LEN(TAX_CODE)"))
    End Sub

    <Fact>
    Public Sub J123_ConnectStrings_NameServerDatabaseAndUser()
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
    Public Sub J125_MelvizaAndReportingDetected_WhereTablesExist()
        Assert.False(ssDatabaseServices.CheckMelvizaConnection(ConnectString().Replace(DatabaseName, "P8NOSUCHDB")))
        Exec("DELETE FROM SSDBA.D_APPLIED_UPDATES WHERE UPDATE_NAME = 'P8 update'")
        Exec("INSERT INTO SSDBA.D_APPLIED_UPDATES (UPDATE_NAME, APPLIED_DATE) VALUES ('P8 update', @p0)", Date.Today)
        Assert.True(ssDatabaseServices.CheckMelvizaConnection(ConnectString()))
        Assert.True(ssDatabaseServices.CheckReportingSystem(ConnectString()))
    End Sub

    <Fact>
    Public Sub J98_CompanyDefaults_ByDatabaseName()
        Dim d As clsDatabaseLogon = Logon()
        d.Database = "EPLSTOCKTEST"
        Assert.Equal("Contract No", clsCompanyDefaults.GetDefaultOption(d, "Ref1 Alias"))
        d.Database = "P8OTHERDB"
        Assert.Equal("Reference", clsCompanyDefaults.GetDefaultOption(d, "Ref1 Alias"))
        Assert.EndsWith("\_Exportlog.txt", clsCompanyDefaults.GetDefaultOption(d, "Output Log File"))
        Assert.Equal("", clsCompanyDefaults.GetDefaultOption(d, "P8 no such option"))
    End Sub

    <Fact>
    Public Sub J122_ComboOfDistinctExistingValues()
        Exec("DELETE FROM DSDBA.VAT WHERE TAX_CODE IN ('T8P', 'T8Q', 'T8R')")
        Exec("INSERT INTO DSDBA.VAT (TAX_CODE, DESCRIPTION, CURRENCY) VALUES ('T8P', 'p', 'T8A'), ('T8Q', 'q', 'T8A'), ('T8R', 'r', 'T8B')")
        Dim cbo As New ComboBox
        ssDatabaseServices.PopulateComboWithExistingValues(dl, cbo, "DSDBA.VAT", "CURRENCY", "CURRENCY LIKE 'T8%'")
        Assert.Equal({"T8A", "T8B"}, cbo.Items.Cast(Of Object).Select(Function(o) CStr(o)).Where(Function(x) x.StartsWith("T8")).OrderBy(Function(x) x).ToArray())
    End Sub

End Class
