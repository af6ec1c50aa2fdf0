' Other business classes, each run as a calling program runs it against the SQL
' Server stand-in (and, for SFTP, Debian's OpenSSH server on 127.0.0.1).
Imports System.IO

''' <summary>
''' Each fact runs on its own, building the rows it needs and then driving one business class
''' through the calls a calling program would make. Where a fact first deletes rows by its fixed
''' test keys, that delete lets it run again on a database that still holds rows from an earlier
''' run.
''' </summary>
Public Class BusinessClassTests

    ''' <summary>
    ''' The logon is made once for each test-class instance. Its ConnectString goes to each business
    ''' object, and GetItemTypePrice and the clsQuotation constructor take the logon object itself.
    ''' </summary>
    Private ReadOnly dl As clsDatabaseLogon = Logon()

    ''' <summary>
    ''' Replaces item `item` with a fresh row in ITEMS and one in MODULE_ITEMS for module 'SA'. Both
    ''' rows are deleted before they are inserted, so a rerun never fails on a duplicate key. Only
    ''' status and sales UOM vary between calls; SKU units 'TEA' and stock item 'Y' are fixed.
    ''' </summary>
    Private Sub MakeItem(item As String, status As String, salesUom As String)
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = @p1", Company, item)
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = @p1", Company, item)
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS, SALES_UOM, SKU_UNITS, STOCK_ITEM) VALUES (@p0, @p1, @p2, @p3, 'TEA', 'Y')", Company, item, status, salesUom)
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION) VALUES (@p0, @p1, 'SA', @p2)", Company, item, "Sales " & item)
    End Sub

    <Fact>
    Public Sub ElementTypeAndValue_SaveRetrieve()
        ' Element type 91 is cleared from both tables, so the Save calls below start from no
        ' existing type or value.
        Exec("DELETE FROM DSDBA.ELEMENT_TYPES WHERE ELEMENT_TYPE = 91")
        Exec("DELETE FROM DSDBA.ELEMENT_VALUES WHERE ELEMENT_TYPE = 91")
        ' ElementType is set as the string "91", while the cleanup deletes by the number 91. Save
        ' is expected to return True; if it does not, the assert shows ErrorMessage.
        Dim t As New clsDynamicElementType With {.ConnectString = dl.ConnectString, .ElementType = "91", .Company = Company, .ElementSeq = 1, .Description = "Colour",
            .Status = "A", .RequiredType = "M", .ItemDescFlag = "Y", .ItemPriceFlag = "N", .ItemIdFlag = "Y"}
        Assert.True(t.Save(), t.ErrorMessage)
        Dim v As New clsDynamicElementValue With {.ConnectString = dl.ConnectString, .ElementType = "91", .ElementValue = "RED", .Company = Company, .Description = "Red", .Status = "A", .DisplaySeq = 1}
        Assert.True(v.Save(), v.ErrorMessage)
        ' Only the key properties are set here, so the Description checked below can only have
        ' come from Retrieve reading the saved row.
        Dim r As New clsDynamicElementValue With {.ConnectString = dl.ConnectString, .ElementType = "91", .ElementValue = "RED", .Company = Company}
        Assert.True(r.Retrieve())
        Assert.Equal("Red", r.Description)
    End Sub

    <Fact>
    Public Sub CheckStandardItemStatus()
        ' The three items differ only in status and sales UOM, so each expected result below
        ' traces to one of these differences.
        MakeItem("TSTA", "A", "EA")
        MakeItem("TSTB", "A", "")
        MakeItem("TSTC", "I", "EA")
        ' An active item with a sales UOM gives 1, an active item with an empty sales UOM gives 3,
        ' an inactive item gives 0, and an item with no row gives -1. The results are Short
        ' values, hence the S suffix.
        Assert.Equal(1S, clsDynamicItem.CheckStandardItemStatus(dl.ConnectString, Company, "TSTA", "SA"))
        Assert.Equal(3S, clsDynamicItem.CheckStandardItemStatus(dl.ConnectString, Company, "TSTB", "SA"))
        Assert.Equal(0S, clsDynamicItem.CheckStandardItemStatus(dl.ConnectString, Company, "TSTC", "SA"))
        Assert.Equal(-1S, clsDynamicItem.CheckStandardItemStatus(dl.ConnectString, Company, "TSTNONE", "SA"))
    End Sub

    <Fact>
    Public Sub ItemTypePrice_WithPricingRule()
        ' Both the pricing rows and the rules for the company are cleared, so only the rows
        ' written by this fact take part in the lookups.
        Exec("DELETE FROM PCSDBA.M_ITEM_TYPE_PRICING WHERE COMPANY = @p0", Company)
        Exec("DELETE FROM PCSDBA.M_ITEM_TYPE_PRICING_RULES WHERE COMPANY = @p0", Company)
        ' This is the base row: item type 'AB%', material 'S', base price 100 on price list 1.
        Exec("INSERT INTO PCSDBA.M_ITEM_TYPE_PRICING (COMPANY, TEST_SEQ, ITEM_TYPE, MATERIAL, BASE_PRICE, PRICE_LIST_ID) VALUES (@p0, 1, 'AB%', 'S', 100, 1)", Company)
        ' The rule ties CodeFind "10" and an uplift of 10 to item type 'AB%' on price list 1. Save
        ' returns a number, and a value above zero counts as success.
        Dim rule As New clsItemTypePricingRule With {.ConnectString = dl.ConnectString, .Company = Company, .PriceListId = 1, .ItemType = "AB%", .AppliesTo = "2", .CodeFind = "10", .Uplift = 10}
        Assert.True(rule.Save() > 0, rule.ErrorMessage)
        ' Item "ABS-10-20-30", split on "-", carries the code 10, so the base price of 100 is
        ' lifted to 110. The final argument 4 is the number of decimal places compared.
        Assert.Equal(110.0, clsItemTypePrice.GetItemTypePrice(dl, 1, "ABS-10-20-30", "-", False), 4)
        ' This item differs from the one above only in "10" becoming "11". Its base price of 100
        ' comes back unchanged, which shows that the CodeFind match is what applies the uplift.
        Assert.Equal(100.0, clsItemTypePrice.GetItemTypePrice(dl, 1, "ABS-11-20-30", "-", False), 4)
        ' Price list 2 has no pricing row, and the result is 0.0 rather than an error.
        Assert.Equal(0.0, clsItemTypePrice.GetItemTypePrice(dl, 2, "ABS-10-20-30", "-", False), 4)
        ' A row saved without a material (NULL) does not stop the lookup.
        Exec("INSERT INTO PCSDBA.M_ITEM_TYPE_PRICING (COMPANY, TEST_SEQ, ITEM_TYPE, MATERIAL, BASE_PRICE, PRICE_LIST_ID) VALUES (@p0, 0, 'AB%', NULL, 50, 1)", Company)
        ' The TEST_SEQ 0 row has base price 50, yet the result stays 110, so the lookup still
        ' reaches the row with material 'S' and its rule.
        Assert.Equal(110.0, clsItemTypePrice.GetItemTypePrice(dl, 1, "ABS-10-20-30", "-", False), 4)
    End Sub

    <Fact>
    Public Sub BillOfMaterials_HeaderAndDetails()
        ' The header and detail rows for 'TBOM' are both deleted, so the counts below see only the
        ' two parts saved here.
        Exec("DELETE FROM DSDBA.BOM_HEADER WHERE ITEM_ID = 'TBOM'")
        Exec("DELETE FROM DSDBA.BOM_DETAILS WHERE ITEM_ID = 'TBOM'")
        Dim h As New clsBOMHeader With {.ConnectString = dl.ConnectString, .ItemId = "TBOM", .Company = Company, .BomSeq = 1, .EffectiveFrom = Date.Today}
        Assert.True(h.Save(), h.ErrorMessage)
        ' Two detail rows, each with quantity 2, are saved under the same item, company and BomSeq
        ' as the header.
        For Each part In {"TP1", "TP2"}
            Dim d As New clsBOMDetail With {.ConnectString = dl.ConnectString, .ItemId = "TBOM", .Company = Company, .BomSeq = 1, .MadeFromItemId = part, .Quantity = 2}
            Assert.True(d.Save(), d.ErrorMessage)
        Next
        Dim r As New clsBOMHeader With {.ConnectString = dl.ConnectString, .ItemId = "TBOM", .Company = Company, .BomSeq = 1}
        Assert.True(r.Retrieve())
        ' Retrieve fills only the header. The detail lines are read by this separate call before
        ' the counts are taken.
        r.LoadDetailsFromDatabase()
        ' Both counts are 2, one for each saved part.
        Assert.Equal(2, CInt(r.ItemCount()))
        Assert.Equal(2, CInt(r.SubItemCount))
    End Sub

    <Fact>
    Public Sub CsvExport_HeaderAndQuotedLines()
        ' Mapping 901 and its field ids, including 9014 which is added later in this fact, are
        ' removed so both file runs start from known mappings.
        Exec("DELETE FROM PCSDBA.D_CSV_MAPPING WHERE MAPPING_ID = 901")
        Exec("DELETE FROM PCSDBA.D_CSV_MAPPING_ELEMENTS WHERE MAPPING_ID = 901")
        Exec("DELETE FROM PCSDBA.D_CSV_MAPPING_FIELDS WHERE MAPPING_FIELD_ID IN (9011, 9012, 9013, 9014)")
        ' The mapping is found by its type 'E', account 'TCSV' and doctype 'SI', the same values
        ' set on the clsCSVMapping object below.
        Exec("INSERT INTO PCSDBA.D_CSV_MAPPING (MAPPING_ID, MAPPING_TYPE, MAPPING_ACCOUNT, MAPPING_DOCTYPE, STATUS, MAPPING_OWNER, MAPPING_NAME) VALUES (901, 'E', 'TCSV', 'SI', 'A', 'T', 'Test')")
        ' DOCUMENT_DATE is a header-level field, while OTHERS and QUANTITY are item-level fields.
        ' Their ids, 9011 to 9013, link them to the element rows on the next line.
        Exec("INSERT INTO PCSDBA.D_CSV_MAPPING_FIELDS (MAPPING_FIELD_NAME, MAPPING_FIELD_LEVEL, MAPPING_FIELD_ID, STATUS) VALUES ('DOCUMENT_DATE', 'H', 9011, 'A'), ('OTHERS', 'I', 9012, 'A'), ('QUANTITY', 'I', 9013, 'A')")
        ' FIELD_SEQUENCE fixes the column order, and YOUR_FIELD_NAME supplies the header text,
        ' giving Date, Spare and Qty.
        Exec("INSERT INTO PCSDBA.D_CSV_MAPPING_ELEMENTS (MAPPING_ID, YOUR_FIELD_NAME, OUR_FIELD_MAPPING_ID, FIELD_SEQUENCE) VALUES (901, 'Date', 9011, 1), (901, 'Spare', 9012, 2), (901, 'Qty', 9013, 3)")
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO = 'TCSV1'")
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO = 'TCSV1'")
        ' The unit 'TEA' is created because the document item written below refers to it.
        Exec("DELETE FROM DSDBA.UNITS_OF_MEASURE WHERE UOM_CODE = 'TEA'")
        Exec("INSERT INTO DSDBA.UNITS_OF_MEASURE (UOM_CODE, SYMBOL, DESCRIPTION, CONV_FACTOR) VALUES ('TEA', 'ea', 'Each', 1)")
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_DATE) VALUES (@p0, 'TCSV1', @p1)", Company, #3/4/2024#)
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, UOM_CODE, QUANTITY) VALUES (@p0, 'TCSV1', 'X1', 0, 'TEA', 5)", Company)
        ' A GUID in the name gives each run its own temporary file.
        Dim file = Path.Combine(Path.GetTempPath(), "fnx-csv-" & Guid.NewGuid().ToString("N") & ".csv")
        Dim m As New clsCSVMapping With {.ConnectString = dl.ConnectString, .MappingType = "E", .MappingAccount = "TCSV", .MappingDoctype = "SI", .DocumentNo = "TCSV1"}
        ' The calls follow the order RetrieveHeader, CreateFile, WriteHeaderRow, WriteDataRows and
        ' Closefile. The file is read only after Closefile.
        Assert.True(m.RetrieveHeader(), m.ErrorMessage)
        m.CreateFile(file)
        Assert.True(m.WriteHeaderRow(), m.ErrorMessage)
        Assert.True(m.WriteDataRows(), m.ErrorMessage)
        m.Closefile()
        Dim lines = IO.File.ReadAllLines(file)
        ' Every field is wrapped in double quotes, including the empty one.
        Assert.Equal("""Date"",""Spare"",""Qty""", lines(0))
        ' The date is written in year-month-day form. The unmapped OTHERS field comes out as an
        ' empty quoted field, and quantity 5 comes out as "5".
        Assert.Equal("""2024-03-04"","""",""5""", lines(1))
        ' A null column name or value is written as an empty field; a double quote in one is doubled
        Exec("UPDATE PCSDBA.D_CSV_MAPPING_ELEMENTS SET YOUR_FIELD_NAME = NULL WHERE MAPPING_ID = 901 AND FIELD_SEQUENCE = 3")
        Exec("UPDATE DSDBA.DOCUMENT_ITEMS SET QUANTITY = NULL WHERE DOCUMENT_NO = 'TCSV1'")
        Exec("UPDATE PCSDBA.D_CSV_MAPPING_ELEMENTS SET YOUR_FIELD_NAME = 'Size ""in""' WHERE MAPPING_ID = 901 AND FIELD_SEQUENCE = 2")
        ' Field 9012 is remapped to DESCRIPTION, so column 2 now takes the item description that
        ' is given a double quote on the next line.
        Exec("UPDATE PCSDBA.D_CSV_MAPPING_FIELDS SET MAPPING_FIELD_NAME = 'DESCRIPTION' WHERE MAPPING_FIELD_ID = 9012")
        Exec("UPDATE DSDBA.DOCUMENT_ITEMS SET DESCRIPTION = 'Bolt 3"" long' WHERE DOCUMENT_NO = 'TCSV1'")
        ' A number that reads as a date in its string form (1.5) is written as the number
        Exec("INSERT INTO PCSDBA.D_CSV_MAPPING_FIELDS (MAPPING_FIELD_NAME, MAPPING_FIELD_LEVEL, MAPPING_FIELD_ID, STATUS) VALUES ('TOTAL_NET', 'I', 9014, 'A')")
        Exec("INSERT INTO PCSDBA.D_CSV_MAPPING_ELEMENTS (MAPPING_ID, YOUR_FIELD_NAME, OUR_FIELD_MAPPING_ID, FIELD_SEQUENCE) VALUES (901, 'Net', 9014, 4)")
        Exec("UPDATE DSDBA.DOCUMENT_ITEMS SET HOME_NET_VALUE = 1.5 WHERE DOCUMENT_NO = 'TCSV1'")
        ' The same object and file path are reused, and CreateFile starts the file again, so
        ' lines(0) and lines(1) belong to the second run.
        m.CreateFile(file)
        Assert.True(m.WriteHeaderRow(), m.ErrorMessage)
        Assert.True(m.WriteDataRows(), m.ErrorMessage)
        m.Closefile()
        lines = IO.File.ReadAllLines(file)
        ' Column 3, whose name is now NULL, gives an empty field. The quotes in "Size "in"" are
        ' doubled inside the quoted field.
        Assert.Equal("""Date"",""Size """"in"""""","""",""Net""", lines(0))
        ' The NULL quantity gives an empty field, and HOME_NET_VALUE 1.5 is written as "1.5".
        Assert.Equal("""2024-03-04"",""Bolt 3"""" long"","""",""1.5""", lines(1))
    End Sub

    <Fact>
    Public Sub Prototype_TemplateFoundByLabel()
        Exec("DELETE FROM DSDBA.PROTOTYPES WHERE COMPANY = @p0 AND DOCUMENT_LABEL = 'TPL'", Company)
        ' This is a prototype row ('P') with the label TPL. The row on the next line shares the
        ' label but is a template ('T').
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE, AUTO_INCREMENT, GOODS_OR_SERVICE, START_RANGE, END_RANGE, AUTHORISED, COMMITMENTS) VALUES (@p0, 'SO', 'Sales order', 'TPL', 'P', 'Y', 'G', 1, 9, 'N', 'N')", Company)
        Exec("INSERT INTO DSDBA.PROTOTYPES (COMPANY, DOCUMENT_TYPE, DOCUMENT_TITLE, DOCUMENT_LABEL, TEMPLATE_PROTOTYPE, AUTO_INCREMENT, GOODS_OR_SERVICE, START_RANGE, END_RANGE, AUTHORISED, COMMITMENTS) VALUES (@p0, 'SO', 'Order template', 'TPL', 'T', 'Y', 'G', 1, 9, 'N', 'N')", Company)
        Dim p As New clsPrototype With {.ConnectString = dl.ConnectString, .Company = Company}
        ' Both rows share the label, so the expected title "Order template" shows that the
        ' template row was chosen.
        Assert.True(p.RetrieveTemplateFromLabel("TPL"))
        Assert.Equal("Order template", p.DocumentTitle)
        Assert.True(p.PrototypeNo > 0)
        ' A label with no row returns False.
        Assert.False(New clsPrototype With {.ConnectString = dl.ConnectString, .Company = Company}.RetrieveTemplateFromLabel("NONE"))
    End Sub

    <Fact>
    Public Sub PrwTask_SaveReturnsNewId()
        Dim t As New clsPRWTask With {.ConnectString = dl.ConnectString, .TaskName = "Check stock"}
        ' Save returns the new task id and also stores it in TaskId.
        Dim id = t.Save()
        Assert.True(id > 0, t.ErrorMessage)
        Assert.Equal(id, t.TaskId)
        t.TaskName = "Check stock again"
        ' A second Save on the same object returns the same id, and the name read back with Scalar
        ' shows that the row was updated rather than a new one inserted.
        Assert.Equal(id, t.Save())
        Assert.Equal("Check stock again", Scalar("SELECT TASK_NAME FROM DSDBA.PRW_TASKS WHERE TASK_ID = @p0", id))
    End Sub

    <Fact>
    Public Sub Sftp_UploadAndDownload()
        ' Each run gets its own work folder and a user named "fnx" plus 8 hex characters, so runs
        ' do not share a user or files.
        Dim work = Path.Combine(Path.GetTempPath(), "fnx-sftp-" & Guid.NewGuid().ToString("N"))
        Dim user = "fnx" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim folder = "/home/" & user
        Try
            ' StartSftpServer returns the port it picked, and the client is pointed at it.
            Dim port = StartSftpServer(user, work)
            Dim local = Path.Combine(work, "order.csv")
            File.WriteAllText(local, "a,b")
            Dim s As New clsSFTP With {.FTPSiteURL = "127.0.0.1", .FTPPort = port, .FTPUsername = user, .FTPPassword = SftpPassword}
            ' The server runs on this machine, so the uploaded file can be checked by reading the
            ' user's home directly.
            Assert.True(s.UploadViaRebexSFTP(local, folder & "/out"), s.ErrorMessage)
            Assert.Equal("a,b", File.ReadAllText(folder & "/out/order.csv"))
            ' With no folder given, the file lands in the user's home.
            Assert.True(s.UploadViaRebexSFTP(local), s.ErrorMessage)
            Assert.Equal("a,b", File.ReadAllText(folder & "/order.csv"))
            Dim incoming = Path.Combine(work, "in")
            Assert.True(s.DownloadViaRebexSFTP(incoming, folder & "/out"), s.ErrorMessage)
            Assert.Equal("a,b", File.ReadAllText(Path.Combine(incoming, "order.csv")))
            ' The relative folder "out" resolves against the home folder, so the same file is
            ' downloaded as with the full path.
            Assert.True(s.DownloadViaRebexSFTP(Path.Combine(work, "in2"), "out"), s.ErrorMessage)
            Assert.Equal("a,b", File.ReadAllText(Path.Combine(work, "in2", "order.csv")))
            ' A wrong password makes the upload return False.
            Assert.False(New clsSFTP With {.FTPSiteURL = "127.0.0.1", .FTPPort = port, .FTPUsername = user, .FTPPassword = "wrong"}.UploadViaRebexSFTP(local, folder))
        Finally
            ' This runs even when an assert fails, so the sshd process, the user and the work
            ' folder are not left behind.
            StopSftpServer(user, work)
        End Try
    End Sub

    <Fact>
    Public Sub WorksOrderAllocation_DeleteForDocument()
        Exec("DELETE FROM DSDBA.WORKS_ORDER_ALLOCS WHERE DOCUMENT_NO = 'TWO1'")
        Dim a As New clsWorksOrderAllocation With {.ConnectString = dl.ConnectString, .Authorised = True, .ItemId = "TC1", .Company = Company, .Description = "Component",
            .DocumentNo = "TWO1", .ParentItemId = "TP", .ParentItemSeq = 0, .Quantity = 3, .UomCode = "TEA", .QtyPerUnit = 1}
        Assert.True(a.Save(), a.ErrorMessage)
        Assert.True(a.Retrieve())
        Assert.True(a.DeleteForDocument())
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.WORKS_ORDER_ALLOCS WHERE DOCUMENT_NO = 'TWO1'")))
    End Sub

    <Fact>
    Public Sub WorksOrderUpdate_SaveRetrieveAndItems()
        Exec("DELETE FROM DSDBA.WRKS_ORD_UPDATES WHERE DOCUMENT_NO = 'TWO2'")
        Dim u As New clsWorksOrderUpdate With {.ConnectString = dl.ConnectString, .DocumentNo = "TWO2", .UpdateNo = 1, .DocumentDate = Date.Today,
            .Creator = "tester", .StartDate = Date.Today, .Status = "O"}
        Assert.True(u.Save(), u.ErrorMessage)
        u.AddItem(1)
        u.AddItem(2)
        Assert.Equal(2, CInt(u.ItemCount()))
        Assert.Equal("2", u(2).Row)
        Dim r As New clsWorksOrderUpdate With {.ConnectString = dl.ConnectString, .DocumentNo = "TWO2", .UpdateNo = 1}
        Assert.True(r.Retrieve())
        Assert.Equal("tester", r.Creator)
    End Sub

    <Fact>
    Public Sub Country_SaveAndFindByCode()
        Exec("DELETE FROM DSDBA.COUNTRIES WHERE SHORT_CODE = 'TQ'")
        Dim c As New clsCountry With {.ConnectString = dl.ConnectString, .ShortCode = "TQ", .Country = "Testland", .CountryType = "E", .Intrastat = "Y"}
        Dim id = c.Save()
        Assert.True(id > 0, c.ErrorMessage)
        Dim r As New clsCountry With {.ConnectString = dl.ConnectString, .ShortCode = "TQ"}
        Assert.True(r.RetrieveFromCode())
        Assert.Equal(id, r.CountryId)
        Assert.Equal("Testland", r.Country)

        ' Reused for a country without Intrastat, the object no longer holds the earlier "Y".
        Exec("DELETE FROM DSDBA.COUNTRIES WHERE SHORT_CODE = 'TQN'")
        Exec("INSERT INTO DSDBA.COUNTRIES (SHORT_CODE, COUNTRY, COUNTRY_TYPE) VALUES ('TQN', 'Nulland', 'E')")
        r.ShortCode = "TQN"
        Assert.True(r.RetrieveFromCode())
        Assert.True(String.IsNullOrEmpty(r.Intrastat))
    End Sub

    <Fact>
    Public Sub DeliveryMessage_FindByIntrastatCode()
        Exec("DELETE FROM DSDBA.DELIVERY_MSGS WHERE INTRASTAT_CODE = 'TQX'")
        Dim m As New clsDeliveryMessage With {.ConnectString = dl.ConnectString, .Message = "Ex works", .IntrastatCode = "TQX"}
        Dim code = m.Save()
        Assert.True(code > 0, m.ErrorMessage)
        Dim r As New clsDeliveryMessage With {.ConnectString = dl.ConnectString, .IntrastatCode = "TQX"}
        Assert.True(r.RetrieveFromCode())
        Assert.Equal(code, CInt(r.MessageCode))
        Assert.Equal("Ex works", r.Message)
    End Sub

    <Fact>
    Public Sub GdprBasis_SaveRetrieveDelete()
        Dim g As New clsGDPRBasis With {.ConnectString = dl.ConnectString, .GdprBasisCode = "TC", .GdprBasisDescription = "Consent", .RequiresDate = "Y", .Status = "A"}
        Assert.Equal("TC", g.Save())
        Dim r As New clsGDPRBasis With {.ConnectString = dl.ConnectString, .GdprBasisCode = "TC"}
        Assert.True(r.Retrieve())
        Assert.Equal("Consent", r.GdprBasisDescription)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub ItemBatch_SaveRetrieve()
        Exec("DELETE FROM DSDBA.ITEM_BATCHES WHERE ITEM_ID = 'TBAT'")
        Dim b As New clsItemBatch With {.ConnectString = dl.ConnectString, .ItemId = "TBAT", .Company = Company, .BatchNo = "B1", .Status = "A", .Comments = "first"}
        Assert.True(b.Save(), b.ErrorMessage)
        Dim r As New clsItemBatch With {.ConnectString = dl.ConnectString, .ItemId = "TBAT", .Company = Company, .BatchNo = "B1"}
        Assert.True(r.Retrieve())
        Assert.Equal("first", r.Comments)
    End Sub

    <Fact>
    Public Sub PackagingTypeAndFit_SaveRetrieve()
        Dim t As New clsPackagingType With {.ConnectString = dl.ConnectString, .PackagingCode = "TBOX", .Company = Company, .ItemId = "TBOXITEM", .Description = "Box", .Status = "A", .PackagingLevel = 1}
        Dim outer = t.Save()
        Assert.True(outer > 0, t.ErrorMessage)
        Dim f As New clsPackagingFit With {.ConnectString = dl.ConnectString, .OuterPackagingTypeId = outer, .InnerPackagingTypeId = outer, .MaxQuantity = 6}
        Dim id = f.Save()
        Assert.True(id > 0, f.ErrorMessage)
        Dim r As New clsPackagingFit With {.ConnectString = dl.ConnectString, .PackagingFitId = id}
        Assert.True(r.Retrieve())
        Assert.Equal(6.0, r.MaxQuantity, 2)
    End Sub

    <Fact>
    Public Sub SurchargeGroup_SaveRetrieve()
        Exec("DELETE FROM PCSDBA.M_SURCHARGE_GROUPS WHERE SURCHARGE_GROUP_CODE = 'TSG'")
        Dim g As New clsSurchargeGroup With {.ConnectString = dl.ConnectString, .Company = Company, .SurchargeGroupCode = "TSG", .SurchargeGroupName = "Fuel"}
        Assert.True(g.Save(), g.ErrorMessage)
        Dim r As New clsSurchargeGroup With {.ConnectString = dl.ConnectString, .Company = Company, .SurchargeGroupCode = "TSG"}
        Assert.True(r.Retrieve())
        Assert.Equal("Fuel", r.SurchargeGroupName)
    End Sub

    <Fact>
    Public Sub Timesheet_SaveRetrieve()
        Dim t As New clsTimesheet With {.ConnectString = dl.ConnectString, .FileName = "week1.xls", .Status = "N", .WeekCommencing = #1/1/2024#, .WeekEnding = #1/7/2024#, .DaysWorked = 5}
        Dim id = t.Save()
        Assert.True(id > 0, t.ErrorMessage)
        Dim r As New clsTimesheet With {.ConnectString = dl.ConnectString, .TimesheetId = id}
        Assert.True(r.Retrieve())
        Assert.Equal(5.0, r.DaysWorked, 2)
        ' Saved again after its row was deleted, the timesheet is inserted anew and gets the new id.
        Assert.Equal(1, r.Delete())
        Dim id2 = t.Save()
        Assert.NotEqual(id, id2)
        Assert.True(New clsTimesheet With {.ConnectString = dl.ConnectString, .TimesheetId = id2}.Retrieve())
    End Sub

    <Fact>
    Public Sub TransactionType_SaveRetrieveDelete()
        Dim t As New clsTransactionType With {.ConnectString = dl.ConnectString, .Code = "T9", .Title = "Test sale"}
        Assert.Equal("T9", t.Save())
        Dim r As New clsTransactionType With {.ConnectString = dl.ConnectString, .Code = "T9"}
        Assert.True(r.Retrieve())
        Assert.Equal("Test sale", r.Title)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub TransportMessage_FindByIntrastatCode()
        Exec("DELETE FROM DSDBA.TRANSPORT_MSGS WHERE INTRASTAT_CODE = 'TQ3'")
        Dim m As New clsTransportMessage With {.ConnectString = dl.ConnectString, .Message = "Road", .IntrastatCode = "TQ3"}
        Dim code = m.Save()
        Assert.True(code > 0, m.ErrorMessage)
        Dim r As New clsTransportMessage With {.ConnectString = dl.ConnectString, .IntrastatCode = "TQ3"}
        Assert.True(r.RetrieveFromCode())
        Assert.Equal("Road", r.Message)
    End Sub

    <Fact>
    Public Sub UnitOfMeasure_SaveRetrieveDelete()
        Dim u As New clsUnitOfMeasure With {.ConnectString = dl.ConnectString, .UomCode = "TBX", .Description = "Box of 10", .Status = "A", .ConvFactor = 10, .Symbol = "bx"}
        Assert.Equal("TBX", u.Save())
        Dim r As New clsUnitOfMeasure With {.ConnectString = dl.ConnectString, .UomCode = "TBX"}
        Assert.True(r.Retrieve())
        Assert.Equal(10.0, r.ConvFactor, 2)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub User_SaveRetrieveDelete()
        Dim u As New clsUser With {.ConnectString = dl.ConnectString, .Userid = "tuser", .Usergroup = "SALES", .Title = "Test User"}
        Assert.Equal("tuser", u.Save())
        Dim r As New clsUser With {.ConnectString = dl.ConnectString, .Userid = "tuser"}
        Assert.True(r.Retrieve())
        Assert.Equal("SALES", r.Usergroup)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub DebugFile_HoldsDebugText()
        Dim file = Path.Combine(Path.GetTempPath(), "fnx-debug-" & Guid.NewGuid().ToString("N") & ".txt")
        Dim m As New clsErrorMessage With {.DebugFile = file, .DebugText = "step 3 failed"}
        m.WriteDebugFile()
        Assert.Contains("step 3 failed", IO.File.ReadAllText(file))
    End Sub

    <Fact>
    Public Sub MessageTags_FilledFromQuotation()
        Dim q As New clsQuotation(False, dl, "TQ77")
        q.Reference1 = "PO-1"
        Assert.Equal("Quote TQ77" & vbCrLf & "ref PO-1", clsCommonUDO.ReplaceMessageTags("Quote <<QuotationNo>>|ref <<Reference1>>", "", q))
        Assert.Equal("a|b", clsCommonUDO.ReplaceMessageBars("a|b", "S"))
    End Sub

    <Fact>
    Public Sub ProductionUser_RetrieveFromBarcode()
        Exec("DELETE FROM SSDBA.M_PROD_SYSTEM_USER WHERE BARCODE = 'TBC1'")
        Dim u As New clsProductionSystemUser With {.ConnectString = dl.ConnectString, .PersonName = "Pat", .JobTitle = "Picker", .Barcode = "TBC1", .UserName = "pat",
            .Password = "pw", .DatabaseName = "FNXTEST", .ServerName = "127.0.0.1", .AccessLevel = 2, .Status = "A"}
        Assert.True(u.Save() > 0, u.ErrorMessage)
        Dim r As New clsProductionSystemUser With {.ConnectString = dl.ConnectString}
        Assert.True(r.RetrieveFromBarcode("TBC1"))
        Assert.Equal("Pat", r.PersonName)
        Assert.Equal(2, r.AccessLevel)
    End Sub

    <Fact>
    Public Sub UoMConversion_SaveRetrieve()
        Exec("DELETE FROM PCSDBA.M_ITEM_UOM_CONVERSIONS WHERE ITEM_ID = 'TUOM'")
        Dim c As New clsUoMConversion With {.ConnectString = dl.ConnectString, .Company = Company, .ItemID = "TUOM", .UoMConversion = "1 box = 12 each"}
        Assert.True(c.Save(), c.ErrorMessage)
        Dim r As New clsUoMConversion With {.ConnectString = dl.ConnectString, .Company = Company, .ItemID = "TUOM"}
        Assert.True(r.Retrieve())
        Assert.Equal("1 box = 12 each", r.UoMConversion)
    End Sub

    ''' <summary>
    ''' The same password is set for the user by chpasswd and given to the client. The failing login
    ''' above uses "wrong" instead.
    ''' </summary>
    Private Const SftpPassword As String = "Sftp-Test-1"

    ''' <summary>Makes an SFTP user with a folder "out" in its home and starts Debian's OpenSSH server for it on a
    ''' free port of 127.0.0.1 (host keys made when the machine has none), its config and pid file in work.</summary>
    Private Shared Function StartSftpServer(user As String, work As String) As Integer
        ' The work folder must exist before the script writes sshd_config and the pid file into
        ' it.
        Directory.CreateDirectory(work)
        ' Binding port 0 lets the system choose a free loopback port. The listener is stopped at
        ' once so that sshd can bind the same port.
        Dim free As New System.Net.Sockets.TcpListener(System.Net.IPAddress.Loopback, 0)
        free.Start()
        Dim port = CType(free.LocalEndpoint, System.Net.IPEndPoint).Port
        free.Stop()
        ' The steps are joined by &&, so a failed step stops the rest. The script makes the user
        ' and sets its password, creates the home "out" folder and /run/sshd, generates host keys
        ' only when the ed25519 key is missing, writes a config that allows only this user, and
        ' starts sshd. It then polls up to 50 times at 0.1 seconds for a non-empty pid file.
        RunBash("useradd -m -s /bin/bash " & user & " && echo '" & user & ":" & SftpPassword & "' | chpasswd && " &
                "mkdir -p /home/" & user & "/out /run/sshd && chown -R " & user & " /home/" & user & " && " &
                "{ [ -f /etc/ssh/ssh_host_ed25519_key ] || ssh-keygen -A >/dev/null; } && " &
                "printf 'Port " & port & "\nListenAddress 127.0.0.1\nHostKey /etc/ssh/ssh_host_ed25519_key\nPasswordAuthentication yes\nUsePAM yes\nAllowUsers " & user &
                "\nPidFile " & work & "/sshd.pid\nSubsystem sftp internal-sftp\n' > " & work & "/sshd_config && " &
                "/usr/sbin/sshd -f " & work & "/sshd_config && for i in $(seq 50); do [ -s " & work & "/sshd.pid ] && break; sleep 0.1; done")
        ' The port is returned only after the script has finished, which includes the wait for the
        ' pid file.
        Return port
    End Function

    ''' <summary>Stops that server (by its pid) and removes the user, its home and the work folder.</summary>
    Private Shared Sub StopSftpServer(user As String, work As String)
        ' The steps are separated by ; so userdel and rm run even when the pid file is missing or
        ' kill fails. The trailing true gives the script a zero exit status.
        RunBash("[ -s " & work & "/sshd.pid ] && kill $(cat " & work & "/sshd.pid); userdel -f -r " & user & " >/dev/null 2>&1; rm -rf " & work & "; true")
    End Sub

    ''' <summary>
    ''' The script is passed to bash -c as one double-quoted argument, so it cannot itself contain
    ''' double quotes. Its single quotes and $() reach bash as written.
    ''' </summary>
    Private Shared Sub RunBash(script As String)
        Using p = Process.Start(New ProcessStartInfo("bash", "-c """ & script & """") With {.UseShellExecute = False})
            ' Waiting for exit means the server is up, or the cleanup is done, before the caller
            ' goes on.
            p.WaitForExit()
        End Using
    End Sub
End Class
