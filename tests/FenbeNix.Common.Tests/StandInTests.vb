' The SQL Server stand-in as the library reaches it: through SqlClient under Mono and the library's own classes.
Public Class StandInTests

    <Fact>
    Public Sub ConnectionOpensWithTheLogonsConnectString()
        ' Opening a raw SqlConnection with the logon's connect string shows that the string works
        ' with SqlClient directly, apart from the library's own classes.
        Using cn As New SqlConnection(Logon().ConnectString)
            cn.Open()
            Assert.Equal(ConnectionState.Open, cn.State)
        End Using
    End Sub

    <Fact>
    Public Sub NominalSavesInsertsThenUpdatesAndRetrievesByKeyInOtherCase()
        ' The row is removed first so that the first Save finds nothing for the key and has to
        ' insert. This also lets the test run again on the same database.
        Exec("DELETE FROM DSDBA.NOMINALS WHERE COMPANY = @p0 AND NOMINAL = @p1", Company, "P3NOM")
        Dim nom As New clsTaltavelNominal With {.ConnectString = Logon().ConnectString, .Company = Company, .Nominal = "P3NOM",
                                                .Title = "First title", .NominalType = "P", .Inputallowed = "Y"}
        Assert.True(nom.Save(), nom.ErrorMessage)
        Dim read1 As New clsTaltavelNominal With {.ConnectString = Logon().ConnectString, .Company = Company, .Nominal = "P3NOM"}
        Assert.True(read1.Retrieve())
        Assert.Equal("First title", read1.Title)

        nom.Title = "Second title"
        Assert.True(nom.Save(), nom.ErrorMessage)
        ' The second Save on the same object must update the existing row. A count of exactly one
        ' shows it did not insert a duplicate key.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.NOMINALS WHERE COMPANY = @p0 AND NOMINAL = @p1", Company, "P3NOM")))
        ' A lower-case company and nominal still retrieve the upper-case row, so the key match
        ' here does not depend on letter case.
        Dim read2 As New clsTaltavelNominal With {.ConnectString = Logon().ConnectString, .Company = Company.ToLower(), .Nominal = "p3nom"}
        Assert.True(read2.Retrieve())
        Assert.Equal("Second title", read2.Title)
    End Sub

    <Fact>
    Public Sub TopIsNullAndConcatenationGiveTheText()
        Exec("DELETE FROM DSDBA.NOMINALS WHERE COMPANY = @p0 AND NOMINAL LIKE 'P3C%'", Company)
        Exec("INSERT INTO DSDBA.NOMINALS (COMPANY, NOMINAL, TITLE, LEDGER) VALUES (@p0, 'P3C1', 'Cash', NULL)", Company)
        Exec("INSERT INTO DSDBA.NOMINALS (COMPANY, NOMINAL, TITLE, LEDGER) VALUES (@p0, 'P3C2', 'Bank', 'NL')", Company)
        Dim strError As String = ""
        ' P3C1 sorts before P3C2, so TOP 1 takes the row whose LEDGER is NULL. ISNULL turns that
        ' NULL into 'none', and 'none' + ' ' + 'Cash' gives 'none Cash'.
        Dim strText As String = ssDatabaseServices.ssLookupString(Logon(), strError,
            "SELECT TOP 1 ISNULL(LEDGER, 'none') + ' ' + TITLE FROM DSDBA.NOMINALS WHERE COMPANY = '" & Company & "' AND NOMINAL LIKE 'P3C%' ORDER BY NOMINAL")
        Assert.Equal("", strError)
        Assert.Equal("none Cash", strText)
    End Sub

    <Fact>
    Public Sub IdentityOfABuilderInsertComesBack()
        ' The random eight-character suffix keeps the description distinct on every run, so the
        ' lookup by id below checks this row's own text.
        Dim grp As New clsAttachmentGroup With {.ConnectString = Logon().ConnectString, .Description = "P3 group " & Guid.NewGuid().ToString("N").Substring(0, 8), .DisplaySeq = 1, .Status = "A"}
        Dim intId As Integer = grp.Save()
        Assert.True(intId > 0, grp.ErrorMessage)
        ' Matching MAX(ATTACHMENT_GROUP_ID) shows that Save returned the identity of the row it
        ' just inserted, provided nothing else inserts into the table meanwhile.
        Assert.Equal(intId, CInt(Scalar("SELECT MAX(ATTACHMENT_GROUP_ID) FROM PCSDBA.M_ATTACHMENT_GROUPS")))
        Assert.Equal(grp.Description, CStr(Scalar("SELECT DESCRIPTION FROM PCSDBA.M_ATTACHMENT_GROUPS WHERE ATTACHMENT_GROUP_ID = @p0", intId)))
    End Sub

    <Fact>
    Public Sub MisspeltColumnComesBackAsSqlExceptionNamingIt()
        ' Queried directly, the bad column raises a SqlException whose message names it. Through
        ' ssGetDataTable the same error arrives as text in strError instead.
        Dim ex = Assert.Throws(Of SqlException)(Sub() Scalar("SELECT TITEL FROM DSDBA.NOMINALS"))
        Assert.Contains("TITEL", ex.Message, StringComparison.OrdinalIgnoreCase)
        Dim strError As String = ""
        ssDatabaseServices.ssGetDataTable(Logon(), strError, "SELECT NOMINALL FROM DSDBA.NOMINALS", True)
        Assert.Contains("NOMINALL", strError, StringComparison.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub RoleAndMemberWithoutADatabaseNameGoIntoTheLogonsDatabase()
        Dim dl As clsDatabaseLogon = Logon()
        Dim strError As String = ""
        ' Login, user, role and role membership are made in that order, each needing the one
        ' before. The empty database name makes the role calls use the logon's database, which
        ' ssUserExists then confirms.
        Assert.True(ssDatabaseServices.ssAddLogin(strError, dl, "g4_login", "standin", False, "Pw-g4a1"), strError)
        Assert.True(ssDatabaseServices.ssAddUser(strError, dl, "g4_login", "standin", False), strError)
        Assert.True(ssDatabaseServices.ssCreateRole(strError, dl, "", "g4_role", "standin"), strError)
        Assert.True(ssDatabaseServices.ssUserExists(dl, ConnectString(), "g4_role"))
        Assert.True(ssDatabaseServices.ssAddUserToRole(strError, dl, "", "g4_role", "g4_login", "standin"), strError)
    End Sub
End Class
