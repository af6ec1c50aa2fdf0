' Quotations: each job run as a calling program runs it against the SQL Server stand-in.
Imports System.IO

Public Class QuotationTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so every test gets its own logon
    ''' from Logon(), and each one copies dl.ConnectString onto the objects it builds.
    ''' </summary>
    Private ReadOnly dl As clsDatabaseLogon = Logon()

    ' A quotation template (prototype) "TQ" with its own number range and the period and VAT ledger
    ' that Insert looks up.
    Private Function MakeTemplate(Optional seq As Integer = 0) As Integer
        ' Each delete runs before the matching insert, so reruns replace the TQ prototype, range,
        ' period and ledger rows instead of adding second copies.
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'TQ'", Company)
        ' The prototype carries the same 500 to 999 range as the DOCUMENT_RANGES row written
        ' below, and the tests show quotation numbers drawn from that row.
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE, AUTO_INCREMENT, GOODS_OR_SERVICE, START_RANGE, END_RANGE, AUTHORISED, COMMITMENTS, POST_VALUES) VALUES (@p0, 'QT', 'Quotation', 'TQ', 'T', 'Y', 'G', 500, 999, 'N', 'N', 'N')", Company)
        Exec("DELETE FROM DSDBA.DOCUMENT_RANGES WHERE DOCUMENT_LABEL = 'TQ'")
        ' seq is the last number handed out. With 0, the next quotation is TQ500 and
        ' DOCUMENT_NO_SEQ becomes 500. With 510, the next is TQ511. With 999, the range end, no
        ' number is left and Insert fails.
        Exec("INSERT INTO DSDBA.DOCUMENT_RANGES (DOCUMENT_LABEL, DOCUMENT_NO_SEQ, START_RANGE, END_RANGE) VALUES ('TQ', @p0, 500, 999)", seq)
        Exec("DELETE FROM DSDBA.PERIOD WHERE YEARCODE = 'TY'")
        ' The period ends a year from today, so a QuotationDate of today falls before PERIODEND.
        Exec("INSERT INTO DSDBA.PERIOD (YEARCODE, PERIOD, PERIODEND, COMPANY) VALUES ('TY', '01', @p0, @p1)", Date.Today.AddYears(1), Company)
        Exec("DELETE FROM DSDBA.LEDGERS WHERE LEDGER = 'TVX'")
        Exec("INSERT INTO DSDBA.LEDGERS (LEDGER, LEDGER_TYPE, TITLE, COMPANY) VALUES ('TVX', 'X', 'VAT', @p0)", Company)
        ' Leftover TQ quotations are cleared, so a new TQ500 or TQ511 can be inserted again and
        ' RangeUsedUp can expect a count of zero.
        Exec("DELETE FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO LIKE 'TQ%'")
        ' The insert does not supply PROTOTYPE_NO, so the number the database gave is read back by
        ' company and label.
        Return CInt(Scalar("SELECT PROTOTYPE_NO FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'TQ'", Company))
    End Function

    ''' <summary>
    ''' Builds an unsaved header for quotation number no: today's quotation and created dates,
    ''' delivery seven days later, status QD and prototype 1. Callers set anything else, such as
    ''' Account, before Save.
    ''' </summary>
    Private Function NewHeader(no As String) As clsQuotation
        Dim q As New clsQuotation(False, dl, no)
        q.ConnectString = dl.ConnectString
        q.Company = Company
        q.DocumentType = "QT"
        q.DocumentTitle = "Quotation"
        q.PrototypeNo = 1
        q.QuotationDate = Date.Today
        q.DeliveryDate = Date.Today.AddDays(7)
        q.GoodsOrService = "G"
        q.Status = "QD"
        q.CreatedDate = Date.Today
        q.CreatedBy = "tester"
        Return q
    End Function

    <Fact>
    Public Sub QuotationHeader_SaveRetrieveDelete()
        ' Clearing the number first means Save inserts a new TQH1 row rather than finding an old
        ' one.
        Exec("DELETE FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQH1'")
        Dim q = NewHeader("TQH1")
        q.Account = "C001"
        ' Save returns the new row's id. The assertion expects it above 0 and shows ErrorMessage
        ' otherwise.
        Dim id = q.Save()
        Assert.True(id > 0, q.ErrorMessage)

        Dim r As New clsQuotation(False, dl)
        ' Retrieve by company, number and 0 proves the row was written with Account C001.
        Assert.True(r.Retrieve(Company, "TQH1", 0))
        Assert.Equal("C001", r.Account)
        ' The parameterless Retrieve works from QuotationId and ConnectString, and r was built
        ' without either, so both are filled first.
        r.QuotationId = id
        r.ConnectString = dl.ConnectString
        Assert.True(r.Retrieve())
        ' Delete returns 1, the one row removed.
        Assert.Equal(1, r.Delete())
        ' Saved again after Delete, the object takes the new row's id, so a further Save updates it.
        Dim id2 = r.Save()
        ' The old row is gone, so the second Save inserts and hands back a different id.
        Assert.NotEqual(id, id2)
        Assert.Equal(id2, r.Save())
        ' A single TQH1 row after two Saves shows the last Save updated the reinserted row.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQH1'")))
    End Sub

    <Fact>
    Public Sub CreateFromTemplate_TakesNextNumber()
        ' With range sequence 0 nothing has been taken yet, and the first number issued is the
        ' range start, 500.
        MakeTemplate(0)
        Dim q As New clsQuotation(False, dl)
        q.ConnectString = dl.ConnectString
        q.QuotationDate = Date.Today
        q.Account = "C001"
        q.CreatedBy = "tester"
        ' SetUpQuotation reads the TQ template. ReturnCode 1000 marks success here, against 1010
        ' for an unknown label in the next test.
        q.SetUpQuotation(False, "TQ")
        Assert.Equal(1000, CInt(q.ReturnCode))
        ' Insert(False) takes the next number, TQ500, and saves the header with status QD.
        ' TakeNumberOnly passes True and gets status QN instead.
        q.Insert(False)
        Assert.Equal("OK", q.ImportStatus)
        Assert.Equal("TQ500", q.QuotationNo)
        Assert.True(q.Validate())
        Assert.Equal("QD", Scalar("SELECT STATUS FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQ500'"))
        ' DOCUMENT_NO_SEQ moves from 0 to 500, so the range row now holds the number just issued.
        Assert.Equal(500, CInt(Scalar("SELECT DOCUMENT_NO_SEQ FROM DSDBA.DOCUMENT_RANGES WHERE DOCUMENT_LABEL = 'TQ'")))
    End Sub

    <Fact>
    Public Sub UnknownTemplateLabel_Fails1010()
        MakeTemplate()
        Dim q As New clsQuotation(False, dl)
        ' No prototype carries label NOPE, so setup stops with ImportStatus Failed and ReturnCode
        ' 1010.
        q.SetUpQuotation(False, "NOPE")
        Assert.Equal("Failed", q.ImportStatus)
        Assert.Equal(1010, CInt(q.ReturnCode))
    End Sub

    <Fact>
    Public Sub TakeNumberOnly_StatusQN()
        ' Range sequence 510, so the next number is 511.
        MakeTemplate(510)
        Dim q As New clsQuotation(False, dl)
        q.ConnectString = dl.ConnectString
        q.QuotationDate = Date.Today
        q.CreatedBy = "tester"
        q.SetUpQuotation(False, "TQ")
        ' Insert(True) still takes a number and writes a header, but with status QN, and the range
        ' row moves to 511.
        q.Insert(True)
        Assert.Equal("OK", q.ImportStatus)
        Assert.Equal("QN", Scalar("SELECT STATUS FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQ511'"))
        Assert.Equal(511, CInt(Scalar("SELECT DOCUMENT_NO_SEQ FROM DSDBA.DOCUMENT_RANGES WHERE DOCUMENT_LABEL = 'TQ'")))
    End Sub

    <Fact>
    Public Sub RangeUsedUp_NothingSaved()
        ' 999 is the end of the 500 to 999 range, so no number is left to issue.
        MakeTemplate(999)
        Dim q As New clsQuotation(False, dl)
        q.ConnectString = dl.ConnectString
        q.QuotationDate = Date.Today
        q.SetUpQuotation(False, "TQ")
        ' Insert reports Failed with ReturnCode 1110, and the count below shows it wrote no TQ
        ' quotation at all.
        q.Insert(True)
        Assert.Equal("Failed", q.ImportStatus)
        Assert.Equal(1110, CInt(q.ReturnCode))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO LIKE 'TQ%'")))
    End Sub

    ''' <summary>
    ''' Writes one item row straight to the table. LINE_NO and REPLICA_ITEM_SEQ both take seq, home
    ''' and document net both take net, VAT value and document VAT both take vat, the tax code is TS
    ''' at rate 20, and every line gets AUTO_COST_OF_SALES 1.5 and MASS_PER_BASE_UNIT 0.25.
    ''' </summary>
    Private Sub AddLine(no As String, item As String, seq As Integer, qty As Double, net As Double, vat As Double)
        Exec("INSERT INTO PCSDBA.D_QUOTATION_ITEMS (COMPANY, QUOTATION_NO, REVISION_NO, LINE_NO, ITEM_ID, REPLICA_ITEM_SEQ, TAX_CODE, TAX_RATE, VAT_VALUE, QUANTITY, HOME_NET_VALUE, DOCUMENT_NET_VALUE, DOCUMENT_VAT_VALUE, AUTO_COST_OF_SALES, MASS_PER_BASE_UNIT) " &
             "VALUES (@p0, @p1, 0, @p2, @p3, @p2, 'TS', 20, @p4, @p5, @p6, @p6, @p4, 1.5, 0.25)", Company, no, seq, item, vat, qty, net)
    End Sub

    <Fact>
    Public Sub UpdateHeaderFromItems_SumsLines()
        Exec("DELETE FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQT1'")
        Exec("DELETE FROM PCSDBA.D_QUOTATION_ITEMS WHERE QUOTATION_NO = 'TQT1'")
        ' The TS rate and nominal rows are rebuilt fresh for the tax code that AddLine gives every
        ' line.
        Exec("DELETE FROM DSDBA.VAT_RATES WHERE TAX_CODE = 'TS'")
        Exec("DELETE FROM DSDBA.VAT_NOMINALS WHERE TAX_CODE = 'TS'")
        Exec("INSERT INTO DSDBA.VAT_RATES (TAX_CODE, TAX_RATE, EFFECTIVE_FROM) VALUES ('TS', 20, @p0)", #1/1/2000#)
        Exec("INSERT INTO DSDBA.VAT_NOMINALS (TAX_CODE, NOMINAL, INPUTS) VALUES ('TS', 'N2200', 'N')")
        Dim q = NewHeader("TQT1")
        Assert.True(q.Save() > 0, q.ErrorMessage)
        ' Two lines, both TS with net 10.004 and VAT 2, with quantities 2 and 4.
        AddLine("TQT1", "A1", 1, 2, 10.004, 2)
        AddLine("TQT1", "A2", 2, 4, 10.004, 2)
        ' UpdateHeaderFromItems sums the lines into the header. VAT_TOTAL_RATE1 is 2 + 2 = 4. Cost
        ' of sales is 1.5 × 2 + 1.5 × 4 = 9. Mass is 0.25 × 2 + 0.25 × 4 = 1.5, so both are
        ' per-unit values times quantity.
        q.UpdateHeaderFromItems(True)
        Dim row = Table("SELECT * FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQT1'").Rows(0)
        Assert.Equal("TS", row("VAT_CODE_RATE1"))
        Assert.Equal(4.0, CDbl(row("VAT_TOTAL_RATE1")), 2)
        ' Net is 10.004 + 10.004 = 20.008. Assert.Equal with precision 2 rounds both sides, so
        ' 20.008 matches 20.01.
        Assert.Equal(20.01, CDbl(row("HOME_NET_VALUE")), 2)
        Assert.Equal(9.0, CDbl(row("COST_OF_SALES")), 2)
        Assert.Equal(1.5, CDbl(row("MASS")), 2)
    End Sub

    <Fact>
    Public Sub LoadWithLines_CountsLines()
        Exec("DELETE FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQL1'")
        Exec("DELETE FROM PCSDBA.D_QUOTATION_ITEMS WHERE QUOTATION_NO = 'TQL1'")
        ' Status QD is given the description Draft, which LoadFromDatabase shows as DocStatusName.
        Exec("DELETE FROM PCSDBA.M_QUOTE_STATUS WHERE STATUS = 'QD'")
        Exec("INSERT INTO PCSDBA.M_QUOTE_STATUS (STATUS, DESCRIPTION, DISPLAY_SEQ) VALUES ('QD', 'Draft', 1)")
        Assert.True(NewHeader("TQL1").Save() > 0)
        AddLine("TQL1", "A1", 1, 1, 5, 1)
        AddLine("TQL1", "A2", 2, 1, 5, 1)
        Dim q As New clsQuotation(False, dl, "TQL1")
        q.ConnectString = dl.ConnectString
        ' LoadFromDatabase(0) reads the header named in the constructor, TQL1.
        Assert.True(q.LoadFromDatabase(0))
        Assert.Equal("Draft", q.DocStatusName)
        Assert.True(q.LoadItemsFromDatabase(False))
        Assert.Equal(2, CInt(q.ItemCount(False)))
        ' Item(2) returns A2, the second of two lines, so Item counts from 1.
        Assert.Equal("A2", q.Item(2).ItemId)
    End Sub

    <Fact>
    Public Sub Authorise_ReplacesMasksAndMarksAuthorised()
        Exec("DELETE FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQA1'")
        Exec("DELETE FROM PCSDBA.D_QUOTATION_ITEMS WHERE QUOTATION_NO = 'TQA1'")
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = 'TMASK1'", Company)
        ' The module item TMASK1 carries the nominal mask N4000.
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION, NOMINAL_MASK) VALUES (@p0, 'TMASK1', 'SA', 'Masked', 'N4000')", Company)
        Assert.True(NewHeader("TQA1").Save() > 0)
        AddLine("TQA1", "TMASK1", 1, 1, 5, 1)
        ' The line's nominal is set to ITEMS, so that a change to N4000 after authorising can only
        ' come from the item's mask.
        Exec("UPDATE PCSDBA.D_QUOTATION_ITEMS SET NOMINAL = 'ITEMS' WHERE QUOTATION_NO = 'TQA1'")
        Dim q As New clsQuotation(False, dl, "TQA1")
        q.ConnectString = dl.ConnectString
        q.Company = Company
        ' AuthoriseDocument replaces the line nominal with the item's NOMINAL_MASK and fills
        ' AUTHORISED_BY on the header, which reads back as sa.
        Assert.True(q.AuthoriseDocument())
        Assert.Equal("N4000", Scalar("SELECT NOMINAL FROM PCSDBA.D_QUOTATION_ITEMS WHERE QUOTATION_NO = 'TQA1'"))
        Assert.Equal("sa", Scalar("SELECT AUTHORISED_BY FROM PCSDBA.M_QUOTATIONS WHERE QUOTATION_NO = 'TQA1'"))
    End Sub

    <Fact>
    Public Sub QuotationAttachment_SaveRetrieveDelete()
        Dim a As New clsQuotationAttachment With {.ConnectString = dl.ConnectString, .QuotationId = 9001, .AttachmentId = 7, .FileNamePath = "/tmp/a.pdf"}
        ' Save returns the new QuotationAttachmentId, and the object below retrieves by that id
        ' alone.
        Dim id = a.Save()
        Assert.True(id > 0, a.ErrorMessage)
        Dim r As New clsQuotationAttachment With {.ConnectString = dl.ConnectString, .QuotationAttachmentId = id}
        Assert.True(r.Retrieve())
        Assert.Equal("/tmp/a.pdf", r.FileNamePath)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub QuotationClause_SaveRetrieveDelete()
        Dim c As New clsQuotationClause With {.ConnectString = dl.ConnectString, .QuotationId = 9001, .ClauseId = 3, .ClauseSeq = 1}
        Dim id = c.Save()
        Assert.True(id > 0, c.ErrorMessage)
        Dim r As New clsQuotationClause With {.ConnectString = dl.ConnectString, .QuotationClauseId = id}
        Assert.True(r.Retrieve())
        Assert.Equal(3, r.ClauseId)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub QuotationComment_SaveAndFindBySeq()
        ' Comments for quotation 9002 are cleared, so sequence 4 matches only the one saved here.
        Exec("DELETE FROM PCSDBA.D_QUOTATION_COMMENTS WHERE QUOTATION_ID = 9002")
        Dim c As New clsQuotationComment With {.ConnectString = dl.ConnectString, .QuotationId = 9002, .CommentSeq = 4, .CommentUser = "tester", .CommentDatetime = Now, .Comment = "Call back"}
        Assert.True(c.Save() > 0, c.ErrorMessage)
        Dim r As New clsQuotationComment With {.ConnectString = dl.ConnectString, .QuotationId = 9002, .CommentSeq = 4}
        ' RetrieveFromQuoteAndSeq finds the comment by QuotationId and CommentSeq instead of by
        ' its own id.
        Assert.True(r.RetrieveFromQuoteAndSeq())
        Assert.Equal("Call back", r.Comment)
    End Sub

    <Fact>
    Public Sub QuotationComment_NoUser_NotSaved()
        Dim c As New clsQuotationComment With {.ConnectString = dl.ConnectString, .QuotationId = 9002, .CommentSeq = 5, .CommentDatetime = Now, .Comment = "x"}
        ' Without CommentUser, Save returns 0 and names the missing property in ErrorMessage.
        Assert.Equal(0, c.Save())
        Assert.Contains("CommentUser", c.ErrorMessage)
    End Sub

    <Fact>
    Public Sub QuoteClause_SaveRetrieveDelete()
        Dim c As New clsQuoteClause With {.ConnectString = dl.ConnectString, .ClauseTitle = "Validity", .ClauseText = "30 days", .DisplaySeq = 1, .Status = "A"}
        Dim id = c.Save()
        Assert.True(id > 0, c.ErrorMessage)
        Dim r As New clsQuoteClause With {.ConnectString = dl.ConnectString, .ClauseId = id}
        Assert.True(r.Retrieve())
        Assert.Equal("30 days", r.ClauseText)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub QuoteCurrency_SaveRetrieve()
        Dim c As New clsQuoteCurrency With {.ConnectString = dl.ConnectString, .Currency = "TUS", .Currrate = 1.25}
        ' For this class, Save returns the currency key itself rather than a numeric id. Status
        ' and settings below return their keys the same way.
        Assert.Equal("TUS", c.Save())
        Dim r As New clsQuoteCurrency With {.ConnectString = dl.ConnectString, .Currency = "TUS"}
        Assert.True(r.Retrieve())
        Assert.Equal(1.25, r.Currrate, 4)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub QuoteStatus_SaveRetrieveDelete()
        Dim s As New clsQuoteStatus With {.ConnectString = dl.ConnectString, .Status = "TZ", .Description = "Test", .DisplaySeq = 9}
        Assert.Equal("TZ", s.Save())
        Dim r As New clsQuoteStatus With {.ConnectString = dl.ConnectString, .Status = "TZ"}
        Assert.True(r.Retrieve())
        Assert.Equal("Test", r.Description)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub QuoteSettings_SaveRetrieve()
        Dim s As New clsQuoteSettings With {.ConnectString = dl.ConnectString, .Company = "TS1", .ProspectLedger = "SL", .AreaKey = "AR", .HomeArea = "UK",
            .StandardVat = "S", .ZeroVat = "Z", .DefaultValidity = "30", .DefaultTemplate = 12, .QuotationSavePathRoot = "/tmp/q", .AllowSmtp = "N",
            .AttachmentFolder = "/tmp/att", .MinOrderChargeGbp = 25}
        ' Save returns the company key. The read-back checks a string, an integer and a money
        ' field: SL, 12 and 25.
        Assert.Equal("TS1", s.Save())
        Dim r As New clsQuoteSettings With {.ConnectString = dl.ConnectString, .Company = "TS1"}
        Assert.True(r.Retrieve())
        Assert.Equal("SL", r.ProspectLedger)
        Assert.Equal(12, r.DefaultTemplate)
        Assert.Equal(25.0, r.MinOrderChargeGbp, 2)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub RefreshAttachmentsFromFolder()
        ' A uniquely named folder under the temp path holds one subfolder, TGroupA, with one file,
        ' spec.pdf.
        Dim root = Path.Combine(Path.GetTempPath(), "fnx-att-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(Path.Combine(root, "TGroupA"))
        File.WriteAllText(Path.Combine(root, "TGroupA", "spec.pdf"), "x")
        Exec("DELETE FROM PCSDBA.M_ATTACHMENTS WHERE DESCRIPTION = 'spec'")
        Exec("DELETE FROM PCSDBA.M_ATTACHMENT_GROUPS WHERE DESCRIPTION = 'TGroupA'")
        Dim ok As Boolean
        ' The update runs inside CloseMessageBoxes, which takes a Sub, so its Boolean result is
        ' captured into ok.
        CloseMessageBoxes(Sub() ok = clsQuotingUpdates.UpdateQuotationAttachmentsFromFolder(dl, root))
        Assert.True(ok)
        ' The subfolder name became the group description and the file name without extension
        ' became an attachment with status A in that group.
        Assert.Equal("A", Scalar("SELECT A.STATUS FROM PCSDBA.M_ATTACHMENTS A, PCSDBA.M_ATTACHMENT_GROUPS G WHERE A.ATTACHMENT_GROUP_ID = G.ATTACHMENT_GROUP_ID AND G.DESCRIPTION = 'TGroupA' AND A.DESCRIPTION = 'spec'"))
        ' Only the folder is removed here. The database rows stay until the deletes at the start
        ' of the next run.
        Directory.Delete(root, True)
    End Sub

End Class
