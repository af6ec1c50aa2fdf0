' Row classes: accounts, attachments, logs, key lists, branches, PRW, print formats, reporting
' indexes, requirements, each saved and read back as a calling program does it.

Public Class RowClassTests

    ''' <summary>
    ''' xUnit builds a new instance for each test, so each test gets its own logon from Logon().
    ''' </summary>
    Private ReadOnly dl As clsDatabaseLogon = Logon()

    <Fact>
    Public Sub ExtraValueTypeAndValue_SaveRetrieve()
        ' Both tables are cleared for element type 92, so the saves below insert rather than meet
        ' old rows.
        Exec("DELETE FROM DSDBA.EXTRA_VALUE_TYPES WHERE ELEMENT_TYPE = 92")
        Exec("DELETE FROM DSDBA.EXTRA_VALUES WHERE ELEMENT_TYPE = 92")
        ' ElementType is set as the string "92" on the class, while the deletes above compare it
        ' to the number 92.
        Dim t As New clsDynamicExtraValueType With {.ConnectString = dl.ConnectString, .ElementType = "92", .ExtraValueType = "WT", .Company = Company, .Description = "Weight", .Status = "A"}
        Assert.True(t.Save(), t.ErrorMessage)
        Dim v As New clsDynamicExtraValue With {.ConnectString = dl.ConnectString, .ElementType = "92", .ExtraValueType = "WT", .ElementValue = "RED", .Company = Company, .ExtraValue = "1.5"}
        Assert.True(v.Save(), v.ErrorMessage)
        ' Retrieve uses four keys: element type, extra value type, element value and company.
        Dim r As New clsDynamicExtraValue With {.ConnectString = dl.ConnectString, .ElementType = "92", .ExtraValueType = "WT", .ElementValue = "RED", .Company = Company}
        Assert.True(r.Retrieve())
        Assert.Equal("1.5", r.ExtraValue)
        Dim rt As New clsDynamicExtraValueType With {.ConnectString = dl.ConnectString, .ElementType = "92", .ExtraValueType = "WT", .Company = Company}
        Assert.True(rt.Retrieve())
        Assert.Equal("Weight", rt.Description)
    End Sub

    <Fact>
    Public Sub ComponentType_SaveRetrieve()
        ' Clearing TCT1 first lets Save insert on every run.
        Exec("DELETE FROM DSDBA.COMPONENT_TYPES WHERE COMPONENT_ID = 'TCT1'")
        Dim c As New clsDynamicComponentType With {.ConnectString = dl.ConnectString, .ComponentId = "TCT1", .Company = Company, .Description = "Hinge", .Status = "A", .DisplaySeq = 3}
        Assert.True(c.Save(), c.ErrorMessage)
        Dim r As New clsDynamicComponentType With {.ConnectString = dl.ConnectString, .ComponentId = "TCT1", .Company = Company}
        Assert.True(r.Retrieve())
        Assert.Equal("Hinge", r.Description)
        ' DisplaySeq comes back as the number 3, not as text.
        Assert.Equal(3, r.DisplaySeq)
    End Sub

    <Fact>
    Public Sub Account_SaveRetrieveDelete()
        ' Clearing TACC1 first lets Save insert, and Delete at the end returns 1.
        Exec("DELETE FROM DSDBA.ACCOUNTS WHERE ACCOUNT = 'TACC1'")
        Dim a As New clsAccount With {.ConnectString = dl.ConnectString, .Company = Company, .Ledger = "SL", .Account = "TACC1", .Type = "C", .ItemCurrency = "GBP", .Title = "Test Customer",
            .Status = "A", .Address1 = "1 High Street", .Posttown = "Leeds", .Creditlimit = 5000}
        Assert.True(a.Save(), a.ErrorMessage)
        Dim r As New clsAccount With {.ConnectString = dl.ConnectString, .Company = Company, .Ledger = "SL", .Account = "TACC1"}
        ' Retrieve needs the full key of company, ledger and account.
        Assert.True(r.Retrieve(), r.ErrorMessage)
        Assert.Equal("Test Customer", r.Title)
        Assert.Equal("Leeds", r.Posttown)
        ' Creditlimit compares to two decimal places.
        Assert.Equal(5000.0, r.Creditlimit, 2)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub AccountComment_SaveAndFindByKey()
        Exec("DELETE FROM DSDBA.ACCOUNT_COMMENTS WHERE ACCOUNT = 'TACC2'")
        ' CommentDateTime is given as text. The same text, together with Userid and the account
        ' keys, finds the row again below.
        Dim c As New clsAccountComment With {.ConnectString = dl.ConnectString, .Company = Company, .Ledger = "SL", .Account = "TACC2",
            .CommentDateTime = "01/03/2024 10:15:00", .Userid = "tester", .Description = "Call", .Comments = "Rang about invoice"}
        Assert.True(c.Save(), c.ErrorMessage)
        Dim r As New clsAccountComment With {.ConnectString = dl.ConnectString, .Company = Company, .Ledger = "SL", .Account = "TACC2",
            .CommentDateTime = "01/03/2024 10:15:00", .Userid = "tester"}
        Assert.True(r.Retrieve())
        Assert.Equal("Rang about invoice", r.Comments)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub AccountComment_NoUser_NotSaved()
        ' No Userid is set here.
        Dim c As New clsAccountComment With {.ConnectString = dl.ConnectString, .Company = Company, .Ledger = "SL", .Account = "TACC2", .CommentDateTime = "02/03/2024 09:00:00"}
        Assert.False(c.Save())
        Assert.Contains("Userid", c.ErrorMessage)
        ' Save returns False with Userid named in ErrorMessage, and the count shows no TACC2 row
        ' without a USERID was written.
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.ACCOUNT_COMMENTS WHERE ACCOUNT = 'TACC2' AND USERID IS NULL")))
    End Sub

    <Fact>
    Public Sub AttachmentGroupAndAttachment_FoundByDescription()
        Exec("DELETE FROM PCSDBA.M_ATTACHMENTS WHERE DESCRIPTION = 'tdrawing'")
        Exec("DELETE FROM PCSDBA.M_ATTACHMENT_GROUPS WHERE DESCRIPTION = 'TDrawings'")
        Dim g As New clsAttachmentGroup With {.ConnectString = dl.ConnectString, .Description = "TDrawings", .DisplaySeq = 1, .Status = "A"}
        ' Save returns the new group id, which becomes the attachment's AttachmentGroupId below.
        Dim gid = g.Save()
        Assert.True(gid > 0, g.ErrorMessage)
        Dim a As New clsAttachment With {.ConnectString = dl.ConnectString, .AttachmentGroupId = gid, .Description = "tdrawing", .FilePath = "/tmp/d.pdf", .Status = "A"}
        Dim aid = a.Save()
        Assert.True(aid > 0, a.ErrorMessage)
        Dim rg As New clsAttachmentGroup With {.ConnectString = dl.ConnectString, .Description = "TDrawings"}
        ' RetrieveFromDescription finds the group by its description alone and fills
        ' AttachmentGroupId.
        Assert.True(rg.RetrieveFromDescription())
        Assert.Equal(gid, rg.AttachmentGroupId)
        Dim ra As New clsAttachment With {.ConnectString = dl.ConnectString, .AttachmentGroupId = gid, .Description = "tdrawing"}
        ' RetrieveFromGroupAndDescription needs both the group id and the description, and fills
        ' AttachmentId and FilePath.
        Assert.True(ra.RetrieveFromGroupAndDescription())
        Assert.Equal(aid, ra.AttachmentId)
        Assert.Equal("/tmp/d.pdf", ra.FilePath)

        ' Saved again after its row was deleted, the attachment returns the id of the row it inserted.
        Assert.Equal(1, a.Delete())
        Dim aid2 = a.Save()
        ' The count of 1 for aid2 shows the id returned after the delete names a row that really
        ' exists.
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM PCSDBA.M_ATTACHMENTS WHERE ATTACHMENT_ID = @p0", aid2)))
    End Sub

    <Fact>
    Public Sub ErrorLog_SaveReturnsNewId()
        ' The log classes take the whole DatabaseLogon instead of a ConnectString.
        Dim e As New clsErrorLog With {.DatabaseLogon = dl, .Company = Company, .ErrorType = "IMP", .ErrorDatetime = Now, .UserId = "tester", .ErrorNumber = 1710, .ErrorText = "No location"}
        Dim id = e.Save()
        Assert.True(id > 0, e.ErrorMessage)
        Dim r As New clsErrorLog With {.DatabaseLogon = dl, .ErrorId = id}
        Assert.True(r.Retrieve())
        Assert.Equal("No location", r.ErrorText)
        ' ErrorNumber is a Long, so the expected value is written as 1710L.
        Assert.Equal(1710L, r.ErrorNumber)
    End Sub

    <Fact>
    Public Sub ImportAndExportLogs_SaveRetrieve()
        Dim i As New clsImportLog With {.DatabaseLogon = dl, .Company = Company, .ImportType = "SO", .ImportDatetime = Now, .UserId = "tester",
            .ImportSuccess = True, .ImportMessage = "ok", .ImportedData = "SO1", .FileName = "orders.csv"}
        ' Save returns the new ImportId.
        Dim iid = i.Save()
        Assert.True(iid > 0, i.ErrorMessage)
        Dim ri As New clsImportLog With {.DatabaseLogon = dl, .ImportId = iid}
        Assert.True(ri.Retrieve())
        Assert.Equal("orders.csv", ri.FileName)
        ' ImportSuccess True survives the round trip, just as ExportSuccess False does below.
        Assert.True(ri.ImportSuccess)
        Dim x As New clsExportLog With {.DatabaseLogon = dl, .Company = Company, .ExportType = "SI", .ExportDatetime = Now, .UserId = "tester",
            .ExportSuccess = False, .ExportMessage = "refused", .ExportedData = "SI1", .FileName = "inv.csv"}
        Dim xid = x.Save()
        Assert.True(xid > 0, x.ErrorMessage)
        Dim rx As New clsExportLog With {.DatabaseLogon = dl, .ExportId = xid}
        Assert.True(rx.Retrieve())
        Assert.Equal("refused", rx.ExportMessage)
        Assert.False(rx.ExportSuccess)
    End Sub

    <Fact>
    Public Sub AdhocLogEntry_SaveTakesLogonCompany()
        ' No Company is set on the entry.
        Dim e As New clsAdhocLogEntry With {.DatabaseLogon = dl, .UserName = "tester", .EventDate = Now, .EventType = "PRINT", .EventScreen = "frmTest", .EventDetail = "printed", .DocumentNo = "TAD1"}
        Dim id = e.Save()
        Assert.True(id > 0, e.ErrorMessage)
        ' The stored COMPANY equals the test company, so Save filled it from the logon.
        Assert.Equal(Company, Scalar("SELECT COMPANY FROM PCSDBA.M_ADHOC_LOGGING WHERE EVENT_ID = @p0", id))
        Dim r As New clsAdhocLogEntry With {.DatabaseLogon = dl, .EventId = id}
        Assert.True(r.Retrieve())
        Assert.Equal("printed", r.EventDetail)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub ItemTypePricingRule_SaveRetrieveDelete()
        ' ItemType TZ% is stored as given, with the % kept.
        Dim p As New clsItemTypePricingRule With {.ConnectString = dl.ConnectString, .Company = Company, .PriceListId = 7, .ItemType = "TZ%", .AppliesTo = "2", .CodeFind = "10", .Uplift = 5}
        Dim id = p.Save()
        Assert.True(id > 0, p.ErrorMessage)
        Dim r As New clsItemTypePricingRule With {.ConnectString = dl.ConnectString, .ItemTypePricingRuleId = id}
        Assert.True(r.Retrieve())
        Assert.Equal("TZ%", r.ItemType)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub KeylistAndKey_IdFilledAndFoundByIdInMelretixMode()
        ' Keys are cleared before their list, so both saves start on empty tables.
        Exec("DELETE FROM SQSDBA.D_KEYLISTKEY WHERE KEYLIST = 'TKL'")
        Exec("DELETE FROM SQSDBA.M_KEYLIST WHERE KEYLIST = 'TKL'")
        Dim l As New clsKeylist With {.ConnectString = dl.ConnectString, .Keylist = "TKL", .Title = "Regions"}
        Assert.Equal("TKL", l.Save())
        ' In MELRETIX mode, Save returns the key text and also fills ID on the object.
        Dim k As New clsKeylistKey With {.ConnectString = dl.ConnectString, .MELRETIX = True, .Keylist = "TKL", .Keylistkey = "NORTH", .Title = "North"}
        Assert.Equal("NORTH", k.Save())
        Assert.True(k.ID > 0)
        Dim k2 As New clsKeylistKey With {.ConnectString = dl.ConnectString, .MELRETIX = True, .Keylist = "TKL", .Keylistkey = "SOUTH", .Title = "South"}
        Assert.Equal("SOUTH", k2.Save())
        ' In MELRETIX mode, Retrieve works from ID alone and fills Keylistkey with NORTH, not
        ' SOUTH.
        Dim byId As New clsKeylistKey With {.ConnectString = dl.ConnectString, .MELRETIX = True, .ID = k.ID}
        Assert.True(byId.Retrieve(), byId.ErrorMessage)
        Assert.Equal("NORTH", byId.Keylistkey)
        ' Without MELRETIX, Retrieve works from the Keylist and Keylistkey pair.
        Dim r As New clsKeylistKey With {.ConnectString = dl.ConnectString, .Keylist = "TKL", .Keylistkey = "NORTH"}
        Assert.True(r.Retrieve())
        Assert.Equal("North", r.Title)
        ' A fresh object carrying only ID deletes NORTH and returns 1. SOUTH stays until the next
        ' run's delete.
        Assert.Equal(1, New clsKeylistKey With {.ConnectString = dl.ConnectString, .MELRETIX = True, .ID = k.ID}.Delete())
        Dim rl As New clsKeylist With {.ConnectString = dl.ConnectString, .Keylist = "TKL"}
        Assert.True(rl.Retrieve())
        Assert.Equal("Regions", rl.Title)
    End Sub

    <Fact>
    Public Sub OrganisationBranch_AddressAsClass()
        Dim b As New clsOrganisationBranch With {.ConnectString = dl.ConnectString, .BranchName = "Leeds", .OrganisationId = 1, .Addressname = "Leeds branch",
            .Address1 = "2 Park Row", .Posttown = "Leeds", .Postcode = "LS1 1AA", .Country = "UK", .BranchCode = "TLDS", .BranchStatus = "A"}
        ' Save returns the new BranchId.
        Dim id = b.Save()
        Assert.True(id > 0, b.ErrorMessage)
        Dim r As New clsOrganisationBranch With {.ConnectString = dl.ConnectString, .BranchId = id}
        Assert.True(r.Retrieve())
        ' GetAddressAsClass returns the branch's address fields in one object.
        Dim a = r.GetAddressAsClass()
        Assert.Equal("2 Park Row", a.Address1)
        Assert.Equal("LS1 1AA", a.Postcode)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub PrwSettings_OneRowForCompany()
        ' Every PRW settings row for the company is removed, so the count below sees only this
        ' test's row.
        Exec("DELETE FROM DSDBA.PRW_SETTINGS WHERE COMPANY = @p0", Company)
        Dim s As New clsPRWSettings With {.DatabaseLogon = dl, .Company = Company, .Ledger = "PL", .DefaultAccount = "S001", .FdLimit = 250, .UseTasks = "Y", .ItemIncludes = "A", .UseBudget = "N"}
        Assert.True(s.Save(), s.ErrorMessage)
        ' The second Save, with FdLimit 300, updates the row: the count stays at 1.
        s.FdLimit = 300
        Assert.True(s.Save(), s.ErrorMessage)
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.PRW_SETTINGS WHERE COMPANY = @p0", Company)))
        ' Only DatabaseLogon is set, yet Retrieve finds the company's row with FdLimit 300 and
        ' account S001.
        Dim r As New clsPRWSettings With {.DatabaseLogon = dl}
        Assert.True(r.Retrieve())
        Assert.Equal(300, r.FdLimit)
        Assert.Equal("S001", r.DefaultAccount)
    End Sub

    <Fact>
    Public Sub PrwFix_RetrieveWhileMarked()
        Dim f As New clsPRWFix With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "TFIX1"}
        ' This first Delete clears any row left by an earlier run, and its result is not checked.
        f.Delete()
        Assert.False(f.Retrieve())
        Assert.True(f.Save(), f.ErrorMessage)
        ' A separate object with the same company and document number finds the saved row.
        Assert.True(New clsPRWFix With {.ConnectString = dl.ConnectString, .Company = Company, .DocumentNo = "TFIX1"}.Retrieve())
        Assert.Equal(1, f.Delete())
        ' After Delete returns 1, Retrieve on the same object returns False again.
        Assert.False(f.Retrieve())
    End Sub

    <Fact>
    Public Sub PrintTypeFormat_BothTables()
        ' px picks one of two tables. Each pass runs the full save, retrieve and delete cycle on
        ' one of them, with the same px passed to every call.
        For Each px In {True, False}
            Dim f As New clsPrintTypeFormat With {.ConnectString = dl.ConnectString, .FormatDescription = "Tagged text", .FormatExtension = "txt", .ShuffleBlanks = "Y", .Newline = "CRLF", .TagPrefix = "<<", .TagSuffix = ">>"}
            Dim id = f.Save(px)
            Assert.True(id > 0, f.ErrorMessage)
            Dim r As New clsPrintTypeFormat With {.ConnectString = dl.ConnectString, .FormatId = id}
            Assert.True(r.Retrieve(px))
            Assert.Equal("<<", r.TagPrefix)
            Assert.Equal(1, r.Delete(px))
        Next
    End Sub

    <Fact>
    Public Sub ReportIndex_ValueFoundByCode()
        ' Values by code and items by recid 9041 are cleared, so the lookups below find just one
        ' row each.
        Exec("DELETE FROM PCSDBA.D_REPORT_INDEX_VALUES WHERE REPORT_INDEX_VALUE_CODE = 'TRIV1'")
        Exec("DELETE FROM PCSDBA.D_REPORT_INDEX_ITEMS WHERE REPORT_INDEX_ITEM_RECID = 9041")
        Dim ix As New clsReportIndex With {.ConnectString = dl.ConnectString, .ReportIndexType = "N", .ReportIndexLevel = 1, .ReportIndexTitle = "Region", .ReportIndexLedger = "NL", .ReportIndexStatus = "A"}
        ' Save returns the new index id, which ties both the value and the item to this index.
        Dim ixId = ix.Save()
        Assert.True(ixId > 0, ix.ErrorMessage)
        Dim v As New clsReportIndexValue With {.ConnectString = dl.ConnectString, .ReportIndexId = ixId, .ReportIndexValueCode = "TRIV1", .ReportIndexValueTitle = "North", .ReportIndexValueSeq = 1, .ReportIndexValueStatus = "A"}
        Assert.True(v.Save() > 0, v.ErrorMessage)
        Dim rv As New clsReportIndexValue With {.ConnectString = dl.ConnectString, .ReportIndexValueCode = "TRIV1"}
        ' RetrieveFromCode finds the value by ReportIndexValueCode alone.
        Assert.True(rv.RetrieveFromCode())
        Assert.Equal("North", rv.ReportIndexValueTitle)
        Dim it As New clsReportIndexItem With {.ConnectString = dl.ConnectString, .ReportIndexId = ixId, .ReportIndexValueCode = "TRIV1", .ReportIndexItemType = "N", .ReportIndexItemRecid = 9041, .Company = Company}
        Assert.True(it.Save() > 0, it.ErrorMessage)
        Dim ri As New clsReportIndexItem With {.ConnectString = dl.ConnectString, .ReportIndexId = ixId, .ReportIndexItemRecid = 9041}
        ' RetrieveFromRecID needs the index id and the recid, and gives back the value code TRIV1.
        Assert.True(ri.RetrieveFromRecID())
        Assert.Equal("TRIV1", ri.ReportIndexValueCode)
    End Sub

    <Fact>
    Public Sub Requirement_UpThenProcessed()
        Dim req As New clsRequirement With {.DatabaseLogon = dl, .Company = Company, .ItemID = "TREQ", .Quantity = 4, .RequiredDate = Date.Today.AddDays(3),
            .CreateUser = "tester", .CreateDate = Date.Today, .RequirementType = "RQ"}
        ' Save(0) inserts and returns the new REQUIREMENT_ID.
        Dim id = req.Save(0)
        Assert.True(id > 0, req.ErrorMessage)
        ' A new requirement is stored with status UP.
        Assert.Equal("UP", Scalar("SELECT STATUS FROM PCSDBA.D_REQUIREMENTS WHERE REQUIREMENT_ID = @p0", id))
        req.DocumentNumber = "TPO1"
        req.ProcessUser = "buyer"
        req.ProcessDate = Date.Today
        ' With the process fields filled, Save(id) updates the same row and returns the same id.
        ' The status then reads back as P.
        Assert.Equal(id, req.Save(id))
        Dim r As New clsRequirement With {.DatabaseLogon = dl, .RequirementID = id}
        Assert.True(r.Retrieve())
        Assert.Equal("P", r.RequirementStatus)
        Assert.Equal("TPO1", r.DocumentNumber)
        ' Quantity keeps its value through the update: 4.
        Assert.Equal(4.0, r.Quantity, 2)
    End Sub

    <Fact>
    Public Sub Requirement_NoRequiredDate_NotSaved()
        Dim req As New clsRequirement With {.DatabaseLogon = dl, .Company = Company, .ItemID = "TREQ"}
        ' With no RequiredDate, Save(0) returns 0 and sets this exact message.
        Assert.Equal(0, req.Save(0))
        Assert.Equal("No Required Date specified", req.ErrorMessage)
    End Sub
End Class
