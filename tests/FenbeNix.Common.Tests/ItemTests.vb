' Items: configurable (dynamic) items and their rules, generic types, item-type data and
' special prices, special BOMs, stock items and substitutes, and posting options.

Public Class ItemTests

    ''' <summary>
    ''' xUnit builds a new instance of the class for each test, so Logon() runs once per test. Its
    ''' connect string goes to every business object, and the object itself goes to the shared
    ''' helpers that take it directly.
    ''' </summary>
    Private ReadOnly dl As clsDatabaseLogon = Logon()

    ' A stock item (module ST) with its own stock unit of measure.
    Private Sub MakeStockItem(item As String, description As String, total As Double, onOrder As Double, averagePrice As Double, mass As Double)
        ' Deleting the item's rows first lets a test run again without duplicate keys. Clearing
        ' STOCK_BALANCE means a test sees only the balances it inserts itself.
        Exec("DELETE FROM DSDBA.ITEMS WHERE COMPANY = @p0 AND ITEM_ID = @p1", Company, item)
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID = @p1", Company, item)
        Exec("DELETE FROM DSDBA.STOCK_BALANCE WHERE COMPANY = @p0 AND ITEM_ID = @p1", Company, item)
        ' The TKG unit is dropped and recreated on every call. Its symbol 'kg' is what the stock
        ' test expects back as UOMsymbolST.
        Exec("DELETE FROM DSDBA.UNITS_OF_MEASURE WHERE UOM_CODE = 'TKG'")
        Exec("INSERT INTO DSDBA.UNITS_OF_MEASURE (UOM_CODE, SYMBOL, DESCRIPTION, CONV_FACTOR) VALUES ('TKG', 'kg', 'Kilogram', 1)")
        ' Free-on-site figures in the tests below come from TOTAL_STOCK minus
        ' ON_ORDER_FROM_CUSTOMER. For example, MakeStockItem("TSPC1", ..., 40, 10, ...) is
        ' expected to give 30 free.
        Exec("INSERT INTO DSDBA.ITEMS (COMPANY, ITEM_ID, STATUS, SKU_UNITS, STOCK_ITEM, TOTAL_STOCK, ON_ORDER_FROM_CUSTOMER, AVERAGE_PRICE, MASS_PER_BASE_UNIT, TEXT_FIELD_5) " &
             "VALUES (@p0, @p1, 'A', 'TKG', 'Y', @p2, @p3, @p4, @p5, '3')", Company, item, total, onOrder, averagePrice, mass)
        ' The item's description lives on its module 'ST' row. The tests read it back as
        ' ITEM_DESC, Description and the Name properties.
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION) VALUES (@p0, @p1, 'ST', @p2)", Company, item, description)
    End Sub

    ' A quarantine location "TQUAR" and a group location "TMAIN" (the one GetItemComponents lists).
    Private Sub MakeLocations()
        ' Both locations are recreated each time, so a repeated call never hits a duplicate key.
        Exec("DELETE FROM DSDBA.STOCK_LOCATIONS WHERE STOCK_LOCATION IN ('TQUAR', 'TMAIN')")
        ' TQUAR is flagged as a quarantine location and is not a group. The stock test expects its
        ' balance to appear as StockInQuarantine.
        Exec("INSERT INTO DSDBA.STOCK_LOCATIONS (STOCK_LOCATION, DESCRIPTION, COMPANY, GROUP_ITEM, PARENT_LOCATION, STATUS, QUARANTINE_LOCATION) VALUES ('TQUAR', 'Quarantine', @p0, 'N', NULL, 'A', 'Y')", Company)
        Exec("INSERT INTO DSDBA.STOCK_LOCATIONS (STOCK_LOCATION, DESCRIPTION, COMPANY, GROUP_ITEM, PARENT_LOCATION, STATUS, QUARANTINE_LOCATION) VALUES ('TMAIN', 'Main', @p0, 'Y', 'SITE', 'A', 'N')", Company)
    End Sub

    <Fact>
    Public Sub GenerationRule_PickedByMatchItemToRule()
        ' Every rule, condition and component for the company is cleared, so only TR1 and TR2
        ' compete when the item is matched.
        Exec("DELETE FROM DSDBA.GENERATION_RULES WHERE COMPANY = @p0", Company)
        Exec("DELETE FROM DSDBA.GENRULE_CONDITIONS WHERE COMPANY = @p0", Company)
        Exec("DELETE FROM DSDBA.GENRULE_COMPONENTS WHERE COMPANY = @p0", Company)
        ' Special BOM rows for TGR ids are removed. The special-BOM test shows that such rows make
        ' an item report rule "0" instead of a matched rule.
        Exec("DELETE FROM DSDBA.SPECIAL_ITEMS WHERE COMPANY = @p0 AND DYNAMIC_ITEM_ID LIKE 'TGR%'", Company)
        ' Anonymous objects pair each rule with its sequence number and the generic type its
        ' condition tests. TR1 (seq 1) wants TGX and TR2 (seq 2) wants TGR.
        For Each r In {New With {.Id = "TR1", .Seq = 1, .Type = "TGX"}, New With {.Id = "TR2", .Seq = 2, .Type = "TGR"}}
            Dim rule As New clsGenerationRule With {.ConnectString = dl.ConnectString, .RuleId = r.Id, .Company = Company, .RuleSeq = r.Seq, .Description = "Rule " & r.Id, .Status = "A"}
            Assert.True(rule.Save(), rule.ErrorMessage)
            ' Condition type "G" with "=" is expected to compare against the part of the dynamic
            ' ID before SeparatorItem. "TGR-X" is matched against "TGR".
            Dim c As New clsGenerationRuleCondition With {.ConnectString = dl.ConnectString, .RuleId = r.Id, .ConditionId = "1", .Company = Company, .ConditionSeq = 1,
                .ConditionType = "G", .ConditionOperator = "=", .Condition = r.Type, .Logical = "A"}
            Assert.True(c.Save(), c.ErrorMessage)
        Next
        ' Only TR2 gets a component section. TR1 has conditions but nothing to build.
        Dim s As New clsGenerationRuleComponent With {.ConnectString = dl.ConnectString, .RuleId = "TR2", .ComponentId = "1", .Company = Company, .SectionSeq = 1, .SectionType = "S"}
        Assert.True(s.Save(), s.ErrorMessage)
        ' A fresh object keyed only by RuleId and ConditionId reads the row back, confirming that
        ' Save stored the condition value.
        Dim rc As New clsGenerationRuleCondition With {.ConnectString = dl.ConnectString, .RuleId = "TR2", .ConditionId = "1"}
        Assert.True(rc.Retrieve())
        Assert.Equal("TGR", rc.Condition)

        Dim item As New clsDynamicItem("N") With {.ConnectString = dl.ConnectString, .Company = Company, .SeparatorItem = "-", .SeparatorDesc = " "}
        ' "TGR-X" fails TR1's condition because TGR differs from TGX. It then matches TR2, even
        ' though TR2 has the higher sequence.
        Assert.True(item.InitialiseFromDynamicID("TGR-X"))
        Assert.Equal("TR2", item.RuleID)
        Assert.Equal("Rule TR2", item.RuleName)
        ' No rule tests for TGZ, so initialisation is expected to return False rather than fall
        ' back to some rule.
        Assert.False(New clsDynamicItem("N") With {.ConnectString = dl.ConnectString, .Company = Company, .SeparatorItem = "-", .SeparatorDesc = " "}.InitialiseFromDynamicID("TGZ-X"))
    End Sub

    <Fact>
    Public Sub GenericItem_CopyWithComponents()
        ' The target type TGEN2 is cleared too. Otherwise the copies below would collide with rows
        ' left by an earlier run.
        Exec("DELETE FROM DSDBA.GENERIC_ITEMS WHERE COMPANY = @p0 AND ITEM_TYPE IN ('TGEN1', 'TGEN2')", Company)
        Exec("DELETE FROM DSDBA.ITEM_COMPONENTS WHERE COMPANY = @p0 AND ITEM_TYPE IN ('TGEN1', 'TGEN2')", Company)
        Dim g As New clsGenericItem With {.ConnectString = dl.ConnectString, .Company = Company, .ItemType = "TGEN1", .Description = "Door", .DescFromMaster = "N", .Status = "A", .UomCode = "EA", .UomGroup = "U", .TaxCode = "S", .NominalMask = "N4000"}
        Assert.True(g.Save(), g.ErrorMessage)
        ' Both components share Seqno 1 and are told apart by ComponentId.
        For Each comp In {"HINGE", "HANDLE"}
            Dim c As New clsDynamicItemComponent With {.ConnectString = dl.ConnectString, .ItemType = "TGEN1", .ComponentId = comp, .Seqno = 1, .Company = Company, .StemValue = "ST", .Quantity = 2}
            Assert.True(c.Save(), c.ErrorMessage)
        Next
        ' Copy and CopyItems are both called on the source object with the target type. Copy
        ' produces the header, CopyItems produces the component rows, and each reports failure
        ' through ErrorMessage.
        Assert.True(g.Copy("TGEN2"), g.ErrorMessage)
        Assert.True(g.CopyItems("TGEN2"), g.ErrorMessage)
        Dim r As New clsGenericItem With {.ConnectString = dl.ConnectString, .Company = Company, .ItemType = "TGEN2"}
        Assert.True(r.Retrieve())
        Assert.Equal("Door", r.Description)
        ' A count of 2 shows that CopyItems carried over both HINGE and HANDLE.
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM DSDBA.ITEM_COMPONENTS WHERE COMPANY = @p0 AND ITEM_TYPE = 'TGEN2'", Company)))
        Dim rc As New clsDynamicItemComponent With {.ConnectString = dl.ConnectString, .ItemType = "TGEN2", .ComponentId = "HINGE", .Seqno = 1, .Company = Company}
        Assert.True(rc.Retrieve())
        Assert.Equal(2.0, rc.Quantity, 2)
        ' Delete returns the number of rows it removed, so 1 confirms that exactly the keyed row
        ' went.
        Assert.Equal(1, rc.Delete())
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub DynamicItem_SpecialBomAndRuleBuiltComponents()
        MakeLocations()
        MakeStockItem("TSPC1", "Steel hinge", 40, 10, 2.5, 0.2)
        Exec("DELETE FROM DSDBA.COMPONENT_TYPES WHERE COMPONENT_ID = 'TCH'")
        Exec("INSERT INTO DSDBA.COMPONENT_TYPES (COMPONENT_ID, COMPANY, DESCRIPTION, STATUS, DISPLAY_SEQ) VALUES ('TCH', @p0, 'Hinges', 'A', 1)", Company)
        Exec("DELETE FROM DSDBA.SPECIAL_ITEMS WHERE COMPANY = @p0 AND DYNAMIC_ITEM_ID = 'TDK-X'", Company)
        ' This special BOM row ties dynamic ID TDK-X directly to stock item TSPC1 (quantity 3)
        ' under component type TCH, with no generation rule involved.
        Exec("INSERT INTO DSDBA.SPECIAL_ITEMS (COMPANY, DYNAMIC_ITEM_ID, COMPONENT_ID, SEQNO, ITEM_ID, QUANTITY) VALUES (@p0, 'TDK-X', 'TCH', 1, 'TSPC1', 3)", Company)
        Dim item As New clsDynamicItem("N") With {.ConnectString = dl.ConnectString, .Company = Company, .SeparatorItem = "-", .SeparatorDesc = " "}
        Assert.True(item.InitialiseFromDynamicID("TDK-X"))
        ' With a special BOM present, the item resolves to rule "0" rather than any generation
        ' rule.
        Assert.Equal("0", item.RuleID)
        ' GetItemComponents is expected to read the special BOM here (UsesSpecialBOM) and to
        ' report ComponentStatus 0 when every component resolves to an existing item.
        Assert.True(item.GetItemComponents())
        Assert.True(item.UsesSpecialBOM)
        Assert.Equal(0, item.ComponentStatus)
        Assert.Equal(1, item.ItemComponents.Rows.Count)
        Dim row = item.ItemComponents.Rows(0)
        Assert.Equal("TSPC1", row("ITEM_ID"))
        Assert.Equal("Steel hinge", row("ITEM_DESC"))
        ' COMP_DESC comes from the COMPONENT_TYPES row for TCH.
        Assert.Equal("Hinges", row("COMP_DESC"))
        ' TSPC1 has 40 total and 10 on order from customers, so 40 − 10 = 30 free on site.
        Assert.Equal(30.0, CDbl(row("FREE_ON_SITE")), 2)

        ' Built by rule TR3: component 91 is its static stem plus element 3, component 92 the type's extra value plus element 3.
        For Each t In {"GENERATION_RULES", "GENRULE_CONDITIONS", "GENRULE_COMPONENTS"}
            ' The table name is concatenated from the fixed list above. Each table is cleared of
            ' TR3 rows so the rule can be reinserted.
            Exec("DELETE FROM DSDBA." & t & " WHERE RULE_ID = 'TR3'")
        Next
        Exec("DELETE FROM DSDBA.ITEM_COMPONENTS WHERE COMPANY = @p0 AND ITEM_TYPE = 'TGE'", Company)
        Exec("DELETE FROM DSDBA.COMPONENT_TYPES WHERE COMPONENT_ID IN ('91', '92')")
        Exec("DELETE FROM DSDBA.EXTRA_VALUES WHERE EXTRA_VALUE_TYPE = 'TEV'")
        Exec("DELETE FROM DSDBA.EXTRA_VALUE_TYPES WHERE EXTRA_VALUE_TYPE = 'TEV'")
        Exec("INSERT INTO DSDBA.GENERATION_RULES (RULE_ID, COMPANY, RULE_SEQ, STATUS, DESCRIPTION) VALUES ('TR3', @p0, 3, 'A', 'Rule TR3')", Company)
        Exec("INSERT INTO DSDBA.GENRULE_CONDITIONS (RULE_ID, CONDITION_ID, COMPANY, CONDITION_SEQ, CONDITION_TYPE, OPERATOR, CONDITION, LOGICAL) VALUES ('TR3', '1', @p0, 1, 'G', '=', 'TGE', 'A')", Company)
        ' Component 91 has a static-stem section (S) followed by an element section (E, type 3).
        ' Component 92 has an extra-value section (X, type TEV) followed by the same element
        ' section. SECTION_SEQ gives their order.
        Exec("INSERT INTO DSDBA.GENRULE_COMPONENTS (RULE_ID, COMPONENT_ID, SECTION_SEQ, SECTION_TYPE, ELEMENT_TYPE, EXTRA_VALUE_TYPE, COMPANY) VALUES " &
             "('TR3', '91', 1, 'S', NULL, NULL, @p0), ('TR3', '91', 2, 'E', '3', NULL, @p0), ('TR3', '92', 1, 'X', NULL, 'TEV', @p0), ('TR3', '92', 2, 'E', '3', NULL, @p0)", Company)
        ' The stem for 91 is 'TST'. Component 92 has an empty stem because its first section takes
        ' the extra value instead.
        Exec("INSERT INTO DSDBA.ITEM_COMPONENTS (COMPANY, ITEM_TYPE, COMPONENT_ID, SEQNO, STEM_VALUE, QUANTITY) VALUES (@p0, 'TGE', '91', 1, 'TST', 2), (@p0, 'TGE', '92', 1, '', 1)", Company)
        Exec("INSERT INTO DSDBA.COMPONENT_TYPES (COMPONENT_ID, COMPANY, DESCRIPTION, STATUS, DISPLAY_SEQ) VALUES ('91', @p0, 'Stems', 'A', 2), ('92', @p0, 'Sizes', 'A', 3)", Company)
        Exec("INSERT INTO DSDBA.EXTRA_VALUE_TYPES (ELEMENT_TYPE, EXTRA_VALUE_TYPE, COMPANY, STATUS) VALUES (0, 'TEV', @p0, 'A')", Company)
        ' Extra value type TEV maps element value TGE to TSV. This is what makes component 92
        ' start with TSV for generic type TGE.
        Exec("INSERT INTO DSDBA.EXTRA_VALUES (ELEMENT_TYPE, EXTRA_VALUE_TYPE, ELEMENT_VALUE, COMPANY, EXTRA_VALUE) VALUES (0, 'TEV', 'TGE', @p0, 'TSV')", Company)
        ' These are the item IDs the rule is expected to build: TST-X from the stem and TSV-X from
        ' the extra value. They must exist as stock items for the components to resolve.
        MakeStockItem("TST-X", "Stem X", 20, 5, 1, 0.1)
        MakeStockItem("TSV-X", "Size X", 8, 0, 1, 0.1)
        Dim ruleItem As New clsDynamicItem("N") With {.ConnectString = dl.ConnectString, .Company = Company, .SeparatorItem = "-", .SeparatorDesc = " "}
        Assert.True(ruleItem.InitialiseFromDynamicID("TGE-X"))
        Assert.Equal("TR3", ruleItem.RuleID)
        Assert.True(ruleItem.GetItemComponents())
        Assert.Equal(0, ruleItem.ComponentStatus)
        ' Free-on-site values follow the same subtraction: TST-X gives 20 − 5 = 15, and TSV-X
        ' gives 8 − 0 = 8. Each row is expected to have status A.
        Assert.Equal({"TST-X|15|A", "TSV-X|8|A"}, ruleItem.ItemComponents.Rows.Cast(Of DataRow).Select(Function(x) x("ITEM_ID") & "|" & x("FREE_ON_SITE") & "|" & x("STATUS")).ToArray())
    End Sub

    <Fact>
    Public Sub OpenKitOrderLines_AndOutstandingComponents()
        Exec("DELETE FROM DSDBA.DOCUMENTS WHERE DOCUMENT_NO IN ('TKSO1', 'TKSO2')")
        Exec("DELETE FROM DSDBA.DOCUMENT_ITEMS WHERE DOCUMENT_NO IN ('TKSO1', 'TKSO2')")
        Exec("DELETE FROM DSDBA.DOC_ITEM_COMPS WHERE DOCUMENT_NO = 'TKSO1'")
        Exec("DELETE FROM DSDBA.MODULE_ITEMS WHERE COMPANY = @p0 AND ITEM_ID IN ('TKIT-A', 'TKC1')", Company)
        Exec("INSERT INTO DSDBA.MODULE_ITEMS (COMPANY, ITEM_ID, MODULE, DESCRIPTION) VALUES (@p0, 'TKIT-A', 'SA', 'Kit A'), (@p0, 'TKC1', 'ST', 'Kit part')", Company)
        ' TKSO1 is an active sales order. TKSO2 has status ZZ.
        Exec("INSERT INTO DSDBA.DOCUMENTS (COMPANY, DOCUMENT_NO, DOCUMENT_TYPE, STATUS) VALUES (@p0, 'TKSO1', 'SO', 'A'), (@p0, 'TKSO2', 'SO', 'ZZ')", Company)
        ' Both lines are dynamic kit lines of generic type TKIT for 5 units. TKSO1 has 2 delivered
        ' and TKSO2 has none.
        Exec("INSERT INTO DSDBA.DOCUMENT_ITEMS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, GENERIC_ITEM_TYPE, QUANTITY, DELIVERED_QUANTITY, STATUS, DYN_KIT_ITEM) " &
             "VALUES (@p0, 'TKSO1', 'TKIT-A', 1, 'TKIT', 5, 2, 'A', 'Y'), (@p0, 'TKSO2', 'TKIT-A', 1, 'TKIT', 5, 0, 'A', 'Y')", Company)
        ' Only TKSO1's line has a stored component: 4 of TKC1 per kit.
        Exec("INSERT INTO DSDBA.DOC_ITEM_COMPS (COMPANY, DOCUMENT_NO, ITEM_ID, REPLICA_ITEM_SEQ, COMPONENT_ID, SEQNO, SOURCE_ITEM_ID, UNIT_QUANTITY) VALUES (@p0, 'TKSO1', 'TKIT-A', 1, 'TCH', 1, 'TKC1', 4)", Company)
        ' GetOpenDynamicOrderLines is a shared method keyed by generic type and company. Only
        ' TKSO1 is expected back, and TKSO2 (status ZZ, nothing delivered) is left out.
        Dim open = clsDynamicItem.GetOpenDynamicOrderLines("TKIT", dl.ConnectString, Company)
        Assert.Equal(1, open.Tables(0).Rows.Count)
        Assert.Equal("TKSO1", open.Tables(0).Rows(0)("DOCUMENT_NO"))
        ' Two rows come back although only one component row was stored. The first is TKC1 at 4
        ' per kit × (5 − 2) outstanding = 12. The second row's QTY is expected to be 3, the line's
        ' outstanding quantity.
        Dim comps = clsDynamicItem.GetComponentsForOrderLine(dl, "TKSO1", "TKIT-A", 1, False).Tables(0)
        Assert.Equal(2, comps.Rows.Count)
        Assert.Equal("TKC1", comps.Rows(0)("SOURCE_ITEM_ID"))
        Assert.Equal(12.0, CDbl(comps.Rows(0)("QTY")), 2)
        Assert.Equal(3.0, CDbl(comps.Rows(1)("QTY")), 2)
    End Sub

    <Fact>
    Public Sub ItemTypeData_MatchesCodeByWildcard()
        ' All item-type data for the company is cleared, so only rows created here can match.
        Exec("DELETE FROM PCSDBA.M_ITEM_TYPE_DATA WHERE COMPANY = @p0", Company)
        ' ItemType "TB?" is meant as a pattern, and Element1 "10,12" as a list of accepted values.
        Dim d As New clsItemTypeData With {.ConnectString = dl.ConnectString, .Company = Company, .DKI = "N", .ItemType = "TB?", .Element1 = "10,12", .TestSeq = 1, .BagType = "B1", .PerCarton = 20}
        ' Save returns the new ITEM_TYPE_GROUP_ID, and a value of 0 or less signals failure.
        Dim id = d.Save()
        Assert.True(id > 0, d.ErrorMessage)
        ' {"TBX", "12"} is expected to match: "?" covers X and 12 is in the list. The returned row
        ' carries the group id.
        Dim hit = clsItemTypeData.MatchItemTypeToGroup(dl, "N", {"TBX", "12"}, False, True, False)
        Assert.NotNull(hit)
        Assert.Equal(id, CInt(hit("ITEM_TYPE_GROUP_ID")))
        ' "11" is not in "10,12", so there is no match and Nothing is returned.
        Assert.Null(clsItemTypeData.MatchItemTypeToGroup(dl, "N", {"TBX", "11"}, False, True, False))
        ' The same codes with the fourth argument False find nothing, so that flag has to be True
        ' for this row to match.
        Assert.Null(clsItemTypeData.MatchItemTypeToGroup(dl, "N", {"TBX", "12"}, False, False, False))
        ' With the first-character filter a row of another dynamic-item kind must not match.
        Dim y As New clsItemTypeData With {.ConnectString = dl.ConnectString, .Company = Company, .DKI = "Y", .ItemType = "TBX", .Element1 = "12"}
        ' A second row with DKI "Y" uses an exact type and a single element value.
        Dim yid = y.Save()
        Assert.Equal(yid, CInt(clsItemTypeData.MatchItemTypeToGroup(dl, "Y", {"TBX", "12"}, True, True, False)("ITEM_TYPE_GROUP_ID")))
        Assert.Null(clsItemTypeData.MatchItemTypeToGroup(dl, "N", {"TBX", "12"}, True, True, False))
        ' Retrieve needs only ItemTypeGroupId, without Company.
        Dim r As New clsItemTypeData With {.ConnectString = dl.ConnectString, .ItemTypeGroupId = id}
        Assert.True(r.Retrieve())
        Assert.Equal(20, r.PerCarton)
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub GooeyReplacement_ComparesWithSubstitute()
        MakeStockItem("TGO1", "Original", 0, 0, 1, 1)
        ' The substitute has 50 in stock, 5 on order, an average price of 3.14159 and a mass of
        ' 0.5.
        MakeStockItem("TGO2", "Substitute", 50, 5, 3.14159, 0.5)
        Dim g As New clsGooeyReplacement With {.ConnectString = dl.ConnectString, .Company = Company, .OriginalItem = "TGO1", .SubstituteItem = "TGO2"}
        Assert.True(g.Retrieve())
        Assert.Equal("Original", g.OriginalName)
        Assert.Equal(3.0, g.OriginalAmount, 2)
        Assert.Equal("Substitute", g.SubstituteName)
        ' The cost is compared to 4 decimal places, so 3.14159 is checked as 3.1416.
        Assert.Equal(3.1416, g.SubstituteCost, 4)
        Assert.Equal(0.5, g.SubstituteMass, 4)
        Assert.Equal(50.0, g.TotalStock, 2)
        ' 50 − 5 = 45 free on site for the substitute.
        Assert.Equal(45.0, g.FreeOnSite, 2)
        ' Retrieve returns False when the substitute item does not exist.
        g.SubstituteItem = "TGO-NONE"
        Assert.False(g.Retrieve())
    End Sub

    <Fact>
    Public Sub SpecialPrice_GetDynamicItemPrice()
        Exec("DELETE FROM PCSDBA.M_ITEM_TYPE_SPECIAL_PRICING WHERE COMPANY = @p0 AND DYNAMIC_ITEM_ID = 'TSP-1-2-3'", Company)
        Dim p As New clsItemTypeSpecialPrice With {.ConnectString = dl.ConnectString, .Company = Company, .PriceListId = 3, .DynamicItemId = "TSP-1-2-3", .BasePrice = 42.5}
        Dim id = p.Save()
        Assert.True(id > 0, p.ErrorMessage)
        ' Price list 3 holds the row, so its base price of 42.5 is returned.
        Assert.Equal(42.5, clsItemTypeSpecialPrice.GetDynamicItemPrice(dl, 3, "TSP-1-2-3"), 4)
        ' Price list 4 has no row for this ID, and the result is 0 rather than an error.
        Assert.Equal(0.0, clsItemTypeSpecialPrice.GetDynamicItemPrice(dl, 4, "TSP-1-2-3"), 4)
        Dim r As New clsItemTypeSpecialPrice With {.ConnectString = dl.ConnectString, .ItemTypeGroupId = id}
        Assert.True(r.Retrieve())
        Assert.Equal(1, r.Delete())
    End Sub

    <Fact>
    Public Sub SpecialItem_CopyWholeBom()
        Exec("DELETE FROM DSDBA.SPECIAL_ITEMS WHERE COMPANY = @p0 AND DYNAMIC_ITEM_ID IN ('TSI-A', 'TSI-B')", Company)
        Dim s As New clsSpecialItem With {.ConnectString = dl.ConnectString, .Company = Company, .DynamicItemId = "TSI-A"}
        ' BOMExists is False until at least one component row is saved for the dynamic ID.
        Assert.False(s.BOMExists())
        For seq = 1 To 2
            ' Items P1 and P2 get quantities 1 and 2, equal to their sequence numbers.
            Dim c As New clsSpecialItem With {.ConnectString = dl.ConnectString, .Company = Company, .DynamicItemId = "TSI-A", .ComponentId = "TCH", .Seqno = seq, .ItemId = "P" & seq, .Quantity = seq}
            Assert.True(c.SaveComponent(), c.ErrorMessage)
        Next
        Assert.True(s.BOMExists())
        ' CopyWholeBOM copies every component row of TSI-A to the TSI-B ID passed in. It stamps
        ' the given description on each copied row.
        Assert.True(s.CopyWholeBOM("TSI-B", "Copied"), s.ErrorMessage)
        ' Ordering by SEQNO makes row 1 the sequence-2 component, P2.
        Dim copied = Table("SELECT ITEM_ID, QUANTITY, DESCRIPTION FROM DSDBA.SPECIAL_ITEMS WHERE COMPANY = @p0 AND DYNAMIC_ITEM_ID = 'TSI-B' ORDER BY SEQNO", Company)
        Assert.Equal(2, copied.Rows.Count)
        Assert.Equal("P2", copied.Rows(1)("ITEM_ID"))
        Assert.Equal("Copied", copied.Rows(0)("DESCRIPTION"))
        Dim r As New clsSpecialItem With {.ConnectString = dl.ConnectString, .Company = Company, .DynamicItemId = "TSI-B", .ComponentId = "TCH", .Seqno = 2}
        Assert.True(r.RetrieveComponent())
        Assert.Equal(2.0, r.Quantity, 2)
    End Sub

    <Fact>
    Public Sub StockItem_RetrieveWithQuarantine()
        MakeLocations()
        MakeStockItem("TSTK1", "Bolt", 100, 20, 0.75, 0.01)
        ' The two balances, 7 + 93, add up to the item's TOTAL_STOCK of 100.
        Exec("INSERT INTO DSDBA.STOCK_BALANCE (COMPANY, ITEM_ID, STOCK_LOCATION, QUANTITY) VALUES (@p0, 'TSTK1', 'TQUAR', 7), (@p0, 'TSTK1', 'TMAIN', 93)", Company)
        Dim s As New clsStockItem With {.ConnectString = dl.ConnectString, .Company = Company, .ItemID = "TSTK1"}
        Assert.True(s.Retrieve())
        Assert.Equal("Bolt", s.Description)
        Assert.Equal(100.0, s.TotalStock, 2)
        ' Free on site is 100 − 20 on order = 80. The 7 in quarantine is reported separately and
        ' not subtracted.
        Assert.Equal(80.0, s.FreeOnSite, 2)
        Assert.Equal(7.0, s.StockInQuarantine, 2)
        Assert.Equal("kg", s.UOMsymbolST)
        ' MakeStockItem sets only SKU_UNITS, and the other symbol is expected to read "NA".
        Assert.Equal("NA", s.UOMsymbolPU)
        Assert.Equal(0.75, s.AveragePrice, 4)
        ' AlreadyExists checks the ID passed as its argument, not the object's ItemID.
        Assert.True(s.AlreadyExists("TSTK1"))
        Assert.False(s.AlreadyExists("TSTKNONE"))
    End Sub

    <Fact>
    Public Sub PostingOptions_RoundTripThroughRegistry()
        Dim before As New clsPostingOptions
        ' The machine's current posting options are captured so they can be put back afterwards.
        before.GetFromRegistry()
        Try
            Dim o As New clsPostingOptions With {.AllowClosedPeriods = True, .PostRefs123 = True, .AllowAfterToday = False, .SLLines = 3, .AltHeaderNom = "N9",
                .InputSignReversalSource = "Logic"}
            o.SaveToRegistry()
            Dim r As New clsPostingOptions
            ' A fresh instance reads the values back, proving that they went through the registry
            ' rather than staying in memory.
            r.GetFromRegistry()
            Assert.True(r.AllowClosedPeriods)
            Assert.True(r.PostRefs123)
            Assert.False(r.AllowAfterToday)
            Assert.Equal(3, r.SLLines)
            Assert.Equal("N9", r.AltHeaderNom)
            Assert.Equal("Logic", r.InputSignReversalSource)
        Finally
            ' Restoring in Finally puts back the original settings even when an assertion above
            ' fails.
            before.SaveToRegistry()
        End Try
    End Sub
End Class
