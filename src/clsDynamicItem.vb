' Builds and evaluates generated stock items whose ID is a separator-delimited string: an item
' type followed by up to three element values. A caller sets ConnectString, Company and
' SeparatorItem (plus SeparatorDesc and Seafood where needed), then calls one of the Initialise
' functions. These expand the ID to a four-slot full form, collapse it back to a short ID, and
' pick the first active generation rule whose stored conditions the item satisfies.
' GetItemComponents then uses that rule and the split chunks to assemble a DataTable of component
' stock items, totalling cost and mass and appending matching accessories. The full-ID chunks in
' mstrChunks and the column indices in the gc fields are the state these steps share, while the
' shared functions are standalone lookups for order lines, locations and status codes.
Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' An instance holds one item at a time, and every Initialise or GetItemComponents call overwrites
''' the previous results. SeparatorItem has to be set before any ID is assigned, because the
''' DynamicItemFullID setter splits on it.
''' </summary>
Public Class clsDynamicItem

#Region "Class Level Variables"
    'Properties
    Private mstrConnectString As String
    Private mstrCompany As String
    ''' <summary>
    ''' Full ID in four-slot form: the type plus three element positions, with empty positions kept
    ''' as adjacent separators. Its property setter also refreshes mstrChunks.
    ''' </summary>
    Private mstrDynamicItemFullID As String
    Private mstrDynamicItemDescription As String
    ''' <summary>
    ''' Short ID: the full ID with repeated separators collapsed and a trailing one removed, rebuilt
    ''' by GetIDAndDescription.
    ''' </summary>
    Private mstrDynamicItemID As String
    ''' <summary>
    ''' Set to "0" when the item has its own special BOM, otherwise to the RULE_ID of the matching
    ''' rule, and left empty when none matched.
    ''' </summary>
    Private mstrRuleID As String
    Private mstrRuleName As String
    ''' <summary>
    ''' Result of the last successful GetItemComponents call; it is Nothing after a failed call,
    ''' because that method clears it first.
    ''' </summary>
    Private mdtItemComponents As DataTable
    ''' <summary>
    ''' Sum of the rounded per-unit stock costs of the special or rule-generated components;
    ''' accessory rows are not added in.
    ''' </summary>
    Private mdblCostOfSales As Double
    ''' <summary>
    ''' Summed component mass, accumulated only by the special-BOM path of GetItemComponents.
    ''' </summary>
    Private mdblmass As Double
    Private mblnDescriptionIsTruncated As Boolean
    Private mblnUsesSpecialBOM As Boolean
    Private mblnUsesReplacements As Boolean
    Private mstrNominalMask As String
    Private mstrAccountMask As String
    Private mstrCoSNominalMask As String
    Private mstrCoSAccountMask As String
    Private mstrPaNominalMask As String
    Private mstrPaAccountMask As String
    Private mstrTaxCode As String
    ''' <summary>
    ''' Delimiter between ID chunks. The trailing-separator trim in GetIDAndDescription compares one
    ''' character, so that trim only applies to a one-character separator.
    ''' </summary>
    Private mstrSeparatorItem As String
    ''' <summary>
    ''' Placed between the generic item description and each appended element description.
    ''' </summary>
    Private mstrSeparatorDesc As String
    Private mstrUnitOfMeasure As String
    ''' <summary>
    ''' Changes where the elements of a three-chunk ID without a leading plating code are placed;
    ''' see the Case 3 branch of GetDynamicFullIDFromDynamicID.
    ''' </summary>
    Private mblnSeafood As Boolean
    Private mstrItemType As String
    ''' <summary>
    ''' Element values by position 0 to 2, matching full-ID chunks 1 to 3, and exposed through the
    ''' default Element property.
    ''' </summary>
    Private mstrElement(2) As String
    ''' <summary>
    ''' 0 while every component found is usable, 1 once any has status "I", 2 once any cannot be
    ''' retrieved. A later inactive item never lowers 2 back to 1.
    ''' </summary>
    Private mintComponentStatus As Integer
    ''' <summary>
    ''' True when neither the special BOM nor the rule produced any row, even if accessories are
    ''' appended afterwards.
    ''' </summary>
    Private mblnNoComponentsPreAccessories As Boolean
    ''' <summary>
    ''' Only the value "Y" makes free-on-site figures subtract quarantined stock.
    ''' </summary>
    Private mstrUseQuarantineStock As String

    ''' <summary>
    ''' Chunks of the full ID: index 0 is the item type and 1 to 3 are the elements. Rule tests,
    ''' replacement checks and accessory lookups index up to 3, which holds when the full ID was
    ''' produced by GetDynamicFullIDFromDynamicID.
    ''' </summary>
    Private mstrChunks(3) As String
    ''' <summary>
    ''' Description length limit applied in GetIDAndDescription.
    ''' </summary>
    Private mintMaxLength As Integer = 100

    ' *** Arrays to store item components
    Private gcID As Integer
    ''' <summary>
    ''' These hold column positions, not data. GetItemComponents assigns them on each call before
    ''' building rows, and GetItemAccessories reuses them, so that method must only run after the
    ''' assignment.
    ''' </summary>
    Private gcSeqNo As Integer
    Private gcCompType As Integer
    Private gcCompItem As Integer
    Private gcItemDesc As Integer
    Private gcUnitQty As Integer
    Private gcQuantity As Integer
    Private gcUoM As Integer
    Private gcTotalStock As Integer
    Private gcFreeOnSite As Integer
    ''' <summary>
    ''' One entry per stock location, giving the column index for that location's figure.
    ''' </summary>
    Private gcStockLoc() As Integer
    Private gcAveragePrice As Integer
    Private gcMass As Integer
    Private gcStatus As Integer

#End Region

#Region "Constructors"
    ''' <summary>
    ''' The quarantine flag is fixed for the lifetime of the instance; see mstrUseQuarantineStock.
    ''' </summary>
    Public Sub New(strUseQuarantineStock As String)
        mstrUseQuarantineStock = strUseQuarantineStock
    End Sub
#End Region

#Region "Public Interface"

    ''' <summary>
    ''' Treats the argument as a short ID and expands it. It stores the full form, which splits
    ''' mstrChunks, then rebuilds the short ID and looks for a rule. Returns False when the rebuilt
    ''' ID or description is empty or no rule matches.
    ''' </summary>
    Public Function InitialiseFromDynamicID(strDynamicID As String) As Boolean
        Dim blnOK As Boolean

        mstrDynamicItemID = strDynamicID
        ' Assigning through the property rather than the field is what refreshes mstrChunks, which
        ' MatchItemToRule and GetItemComponents read.
        DynamicItemFullID = GetDynamicFullIDFromDynamicID(False)
        ' Passing Nothing skips the description lookups. The description gets a fixed placeholder
        ' so the check on ID and description can still succeed.
        If GetIDAndDescription(Nothing) Then
            blnOK = MatchItemToRule()
        End If
        Return blnOK

    End Function

    ''' <summary>
    ''' Same sequence as InitialiseFromDynamicID, but starts from a full ID. A short form given here
    ''' is re-expanded, so the stored value still ends up with four slots.
    ''' </summary>
    Public Function InitialiseFromDynamicFullID(strDynamicFullID As String) As Boolean
        Dim blnOK As Boolean

        mstrDynamicItemFullID = strDynamicFullID
        DynamicItemFullID = GetDynamicFullIDFromDynamicID(True)
        If GetIDAndDescription(Nothing) Then
            blnOK = MatchItemToRule()
        End If
        Return blnOK

    End Function

    ''' <summary>
    ''' Splits either the stored full ID or the short ID on the separator and rebuilds a four-slot
    ''' full ID, also setting mstrItemType and mstrElement. Where the element values land depends on
    ''' the chunk count, on whether the second chunk is an active plating value, and on the Seafood
    ''' flag. The examples below use "-" as the separator.
    ''' </summary>
    Public Function GetDynamicFullIDFromDynamicID(blnUseExistingFullID As Boolean) As String
        Dim strItemID As String = ""
        Dim strChunks() As String
        Dim inti As Short
        Dim intChunkCount As Integer
        Dim blnFirstChunkIsPlating As Boolean = False

        If blnUseExistingFullID Then
            strChunks = Split(mstrDynamicItemFullID, mstrSeparatorItem)
        Else
            strChunks = Split(mstrDynamicItemID, mstrSeparatorItem)
        End If
        ' Chunk count; for example, "AB-X" gives 2.
        intChunkCount = strChunks.GetUpperBound(0) + 1
        If intChunkCount > 1 Then
            ' The plating query runs only when there is a second chunk to test.
            blnFirstChunkIsPlating = IsElementPlating(strChunks(1))
        End If

        ' *** First chunk: ItemType
        strItemID = strChunks(0) & mstrSeparatorItem
        mstrItemType = strChunks(0)
        ' Cleared so that values from an earlier, longer ID do not survive into a shorter one.
        For inti = 0 To 2
            mstrElement(inti) = ""
        Next

        Select Case intChunkCount
            Case 1
                ' "AB" becomes "AB---": the type plus three empty element slots.
                strItemID = strItemID & mstrSeparatorItem & mstrSeparatorItem

            Case 2
                ' *** If just a plating code, then add ensure it's filed into the first element
                If blnFirstChunkIsPlating Then
                    ' "AB-P", where P is an active plating value, becomes "AB-P--".
                    mstrElement(0) = strChunks(1)
                    strItemID = strItemID & strChunks(1) & mstrSeparatorItem & mstrSeparatorItem
                Else
                    ' Any other single element goes to the last slot, so "AB-X" becomes "AB---X".
                    mstrElement(2) = strChunks(1)
                    strItemID = strItemID & mstrSeparatorItem & mstrSeparatorItem & strChunks(1)
                End If

            Case 3
                ' *** If first chunk is plating then add second element and plating
                If blnFirstChunkIsPlating Then
                    ' "AB-P-X" becomes "AB-P--X", leaving the middle slot empty.
                    mstrElement(0) = strChunks(1)
                    mstrElement(2) = strChunks(2)
                    strItemID = strItemID & strChunks(1) & mstrSeparatorItem & mstrSeparatorItem & strChunks(2)
                Else
                    If mblnSeafood Then
                        ' For seafood items "AB-X-Y" becomes "AB-X-Y-", filling the first two
                        ' slots.
                        mstrElement(0) = strChunks(1)
                        mstrElement(1) = strChunks(2)
                        strItemID = strItemID & strChunks(1) & mstrSeparatorItem & strChunks(2) & mstrSeparatorItem
                    Else
                        ' Otherwise "AB-X-Y" becomes "AB--X-Y", filling the last two slots.
                        mstrElement(1) = strChunks(1)
                        mstrElement(2) = strChunks(2)
                        strItemID = strItemID & mstrSeparatorItem & strChunks(1) & mstrSeparatorItem & strChunks(2)
                    End If
                End If

            Case 4
                ' *** do nothing last chunk is multi vale code?
                mstrElement(0) = strChunks(1)
                mstrElement(1) = strChunks(2)
                mstrElement(2) = strChunks(3)
                If blnUseExistingFullID Then
                    strItemID = mstrDynamicItemFullID
                Else
                    strItemID = mstrDynamicItemID
                End If

        End Select

        ' With more than four chunks no Case applies, and the result is just the type followed by
        ' one separator.
        Return strItemID

    End Function

    ''' <summary>
    ''' Rebuilds the short ID from the stored full ID. When a flags array is given, it also builds
    ''' the description: the generic item description first, then that of each element whose flag is
    ''' True. The generic item also supplies the mask, tax and unit-of-measure fields. The flags
    ''' array is indexed 0 to 2, so it needs at least three entries. Returns True only when both ID
    ''' and description end up non-empty.
    ''' </summary>
    Public Function GetIDAndDescription(Optional ByVal blnElementUpdatesDesc() As Boolean = Nothing) As Boolean
        Dim blnOK As Boolean = False
        Dim strText As String = ""
        Dim strChunk As String
        Dim inti As Short
        Dim objGenItem As clsGenericItem
        Dim objElementVal As clsDynamicElementValue

        ' Cleared first so that a failure further down cannot leave the previous item's values
        ' looking valid.
        mstrDynamicItemID = ""
        mstrDynamicItemDescription = ""
        mblnDescriptionIsTruncated = False

        Try

            ' *** Tidy up the full id, remove any double separators
            ' *** Usually we'd expect adjacent blocks (of the same element type) to be merged,
            ' *** but this isn't always required.
            If mstrDynamicItemFullID <> "" Then
                ' Collapsing repeats: "AB---X" becomes "AB--X" and then "AB-X", and "AB---"
                ' collapses to "AB-" before the trailing separator is dropped, giving "AB". The
                ' loop is needed because one Replace pass over three separators leaves two.
                strText = mstrDynamicItemFullID
                ' *** Tidy up the provided full id if anything ahs gone adrift with it
                While InStr(strText, mstrSeparatorItem & mstrSeparatorItem) <> 0
                    strText = Replace(strText, mstrSeparatorItem & mstrSeparatorItem, mstrSeparatorItem)
                End While
                ' After collapsing, at most one trailing separator can remain, so a single trim is
                ' enough.
                If Right(strText, 1) = mstrSeparatorItem Then
                    strText = Left(strText, Len(strText) - 1)
                End If
            End If
            mstrDynamicItemID = strText

            ' *** second parameter may be excluded when generating the item who would not want a fully desc'd item anyway
            If blnElementUpdatesDesc IsNot Nothing Then

                ' *** Chunk 0
                objGenItem = New clsGenericItem
                With objGenItem
                    .ConnectString = mstrConnectString
                    .Company = mstrCompany
                    .ItemType = mstrChunks(0)
                    ' If Retrieve fails, strText still holds the short ID, so the description
                    ' starts with the ID instead of a generic description.
                    If .Retrieve() Then
                        strText = .Description
                        mstrNominalMask = .NominalMask
                        mstrAccountMask = .AccountMask
                        mstrTaxCode = .TaxCode
                        mstrUnitOfMeasure = .UomCode
                        mstrCoSNominalMask = .CosNominalMask
                        mstrCoSAccountMask = .CosAccountMask
                        mstrPaNominalMask = .PaNominalMask
                        mstrPaAccountMask = .PaAccountMask
                    End If
                End With
                objGenItem = Nothing

                ' *** Chunks 1/2/3   ...   redone JIRA 29188
                For inti = 0 To 2
                    ' *** If the element description  updates the dynamic item description
                    If blnElementUpdatesDesc(inti) Then
                        ' ElementType is 1-based while the flags array is 0-based, so flag 0
                        ' controls element type 1 and chunk 1.
                        objElementVal = New clsDynamicElementValue
                        With objElementVal
                            .ConnectString = mstrConnectString
                            .Company = mstrCompany
                            .ElementType = inti + 1
                            .ElementValue = mstrChunks(inti + 1)
                            If .Retrieve() Then
                                ' An element whose Retrieve fails adds nothing, not even the
                                ' separator.
                                strText = strText & mstrSeparatorDesc
                                strText = strText & .Description
                            End If
                        End With
                        objElementVal = Nothing
                    End If
                Next

                ' handle here incase the size element is included in the full item desc
                If Len(strText) > mintMaxLength Then
                    ' Example: a 130-character description keeps its first 100 characters, and
                    ' DescriptionIsTruncated becomes True.
                    strText = Left(strText, mintMaxLength)
                    mblnDescriptionIsTruncated = True
                End If

                mstrDynamicItemDescription = strText
            Else
                ' Placeholder text only; it makes the final check depend on the ID alone.
                mstrDynamicItemDescription = "Boo"
            End If

        Catch ex As Exception

        End Try
        ' *** If we have a full dynamic id and a full description then were OK
        If mstrDynamicItemID <> "" And mstrDynamicItemDescription <> "" Then
            ' An exception inside the Try is swallowed, so the result reflects whatever had been
            ' assigned before it occurred.
            blnOK = True
        End If
        Return blnOK

    End Function

    ''' <summary>
    ''' An item with its own BOM, as reported by BOMExists, gets rule "0" without any rule being
    ''' checked. Otherwise the company's rules are read in RULE_SEQ order, and the first one with
    ''' status "A" whose conditions pass is taken, so rule order decides when several would match.
    ''' Returns False when none matches or on any exception.
    ''' </summary>
    Public Function MatchItemToRule() As Boolean
        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim conn As SqlConnection
        Dim dsRules As DataSet
        Dim dtLookup As DataTable
        Dim drLookup As DataRow
        Dim inti As Integer
        Dim strRuleID As String
        Dim objSpecialItem As clsSpecialItem

        mstrRuleID = ""
        mstrRuleName = ""

        Try

            ' *** Check to see if the the item has an existing BOM (exclude template code 0)
            objSpecialItem = New clsSpecialItem
            With objSpecialItem
                .ConnectString = mstrConnectString
                .Company = mstrCompany
                .DynamicItemId = mstrDynamicItemID
                ' A special BOM takes priority over every generation rule.
                If .BOMExists Then
                    mstrRuleID = "0"
                    mstrRuleName = "Special Item"
                    blnOK = True
                Else
                    conn = New SqlConnection
                    conn.ConnectionString = mstrConnectString
                    conn.Open()
                    strSQL = "SELECT *" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.GENERATION_RULES" & vbCrLf
                    strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
                    strSQL = strSQL & " ORDER BY RULE_SEQ"

                    Dim cmd As New SqlCommand(strSQL, conn)
                    ' A Nothing company is sent as an empty string, so the query still runs and
                    ' finds no rules.
                    cmd.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                    Dim da As New SqlDataAdapter
                    dsRules = New DataSet("dsLookup")
                    da.SelectCommand = cmd
                    da.Fill(dsRules, "Lookup")
                    ' *** Loop through all the general rules defined in the system
                    For inti = 0 To dsRules.Tables(0).Rows.Count - 1
                        dtLookup = dsRules.Tables(0)
                        drLookup = dtLookup.Rows(inti)
                        ' Rules with any other status are skipped, not evaluated.
                        If drLookup.Item("status") = "A" Then
                            strRuleID = drLookup.Item("rule_id")

                            ' Each call runs its own query for that rule's conditions, so the cost
                            ' grows with the number of rules tried before a match.
                            If DoesItemMeetRule(mstrConnectString, mstrCompany, strRuleID) Then
                                mstrRuleID = strRuleID
                                mstrRuleName = drLookup.Item("description")
                                blnOK = True
                                Exit For
                            End If
                        End If
                    Next

                    ' *** Tidy up
                    da = Nothing
                    dsRules = Nothing
                End If
            End With
            objSpecialItem = Nothing
        Catch ex As Exception

        Finally
            ' conn is only assigned on the rule path, hence the Nothing check.
            If conn IsNot Nothing Then conn.Close()

        End Try

        Return blnOK

    End Function

    ''' <summary>
    ''' Builds mdtItemComponents with one row per component: stock, price, mass and status columns,
    ''' plus one column per active stock location. Components come from the item's special BOM, or
    ''' failing that from the item type's ITEM_COMPONENTS rows. Those rows are turned into concrete
    ''' item IDs by the matched rule (AddItemElements) and by replacements (ProcessReplacements),
    ''' and accessories are appended last. The rule path needs mstrRuleID from MatchItemToRule.
    ''' Returns False on any exception, leaving mdtItemComponents as Nothing.
    ''' </summary>
    Public Function GetItemComponents(Optional blnOrderBySeq As Boolean = False) As Boolean
        Dim blnOK As Boolean = False
        Dim strLocationIDs() As String
        Dim dtResults As DataTable = Nothing
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim daLookup As SqlDataAdapter
        Dim drLookup As DataRow
        Dim conn As SqlConnection
        Dim strComponentItem As String
        Dim inti As Integer
        Dim intj As Short
        ' Sized from gcFreeOnSite's value on entry and grown below once the layout is known. The
        ' same array is reused for every row, so each slot is reset at the top of each loop.
        Dim strResult(gcFreeOnSite) As String
        Dim objSpecialItem As clsSpecialItem
        Dim objStockItem As clsStockItem
        Dim objPlatedItem As clsStockItem
        Dim dtSpecialComponents As DataTable
        Dim drComp As DataRow
        Dim strCompitem As String
        Dim strCompType As String
        Dim strItem As String

        ' All outputs are reset so that a failure leaves no figures from an earlier item.
        mdtItemComponents = Nothing
        mdblCostOfSales = 0
        mdblmass = 0
        mblnUsesSpecialBOM = False
        mblnUsesReplacements = False
        mintComponentStatus = 0
        mblnNoComponentsPreAccessories = False

        Try
            ' Active locations, IDs only. When none exist the function returns Nothing; UBound
            ' then throws, and the call ends in the Catch, returning False.
            strLocationIDs = PopulateLocationsArray(mstrConnectString, mstrCompany, True, False)

            ' *** Set up the array columns for the component details that'll apply for both stuff and special item
            gcID = 0
            gcSeqNo = 1
            gcCompType = 2
            gcCompItem = 3
            gcItemDesc = 4
            gcUnitQty = 5
            gcQuantity = 6
            gcUoM = 7
            gcTotalStock = 8
            gcFreeOnSite = 9
            inti = gcFreeOnSite
            For intj = 0 To UBound(strLocationIDs)
                inti = inti + 1
                ReDim Preserve gcStockLoc(intj)
                ReDim Preserve strResult(inti)
                gcStockLoc(intj) = inti
            Next
            inti = inti + 1
            ReDim Preserve strResult(inti)
            gcAveragePrice = inti
            inti = inti + 1
            ReDim Preserve strResult(inti)
            gcMass = inti
            inti = inti + 1
            ReDim Preserve strResult(inti)
            gcStatus = inti

            ' Columns must be added in exactly the index order above, because rows are added
            ' positionally from strResult.
            dtResults = New DataTable
            dtResults.Columns.Add("COMPONENT_ID")
            dtResults.Columns.Add("SEQNO")
            dtResults.Columns.Add("COMP_DESC")
            dtResults.Columns.Add("ITEM_ID")
            dtResults.Columns.Add("ITEM_DESC")
            dtResults.Columns.Add("ITEM_QTY")
            dtResults.Columns.Add("TOTAL_QTY")
            dtResults.Columns.Add("UOM_SYMBOL")
            dtResults.Columns.Add("TOTAL_STOCK")
            dtResults.Columns.Add("FREE_ON_SITE")
            For intj = 0 To UBound(strLocationIDs)
                ' Location IDs become column names in upper case. Each of these columns is filled
                ' with 0 and is not updated here.
                dtResults.Columns.Add(UCase(strLocationIDs(intj)))
            Next
            dtResults.Columns.Add("AVERAGE_PRICE")
            dtResults.Columns.Add("MASS")
            dtResults.Columns.Add("STATUS")

            ' *** First look to see if this item has a special BOM
            objSpecialItem = New clsSpecialItem
            With objSpecialItem
                .ConnectString = mstrConnectString
                .Company = mstrCompany
                .DynamicItemId = mstrDynamicItemID
                dtSpecialComponents = New DataTable
                ' A table that is not Nothing means the item has a special BOM, and the rule-based
                ' path is skipped entirely.
                dtSpecialComponents = .GetSpecialItemComponents(blnOrderBySeq)
                ' *** If so then process that way
                If dtSpecialComponents IsNot Nothing Then
                    mblnUsesSpecialBOM = True

                    ' *** Components will be grouped if order by type required
                    For inti = 0 To dtSpecialComponents.Rows.Count - 1
                        drComp = dtSpecialComponents.Rows(inti)
                        strResult(gcID) = drComp.Item("COMPONENT_ID") '  intID
                        strResult(gcSeqNo) = drComp.Item("SEQNO")
                        strResult(gcCompType) = drComp.Item("COMP_DESC")
                        ' Default text and blanks are written first so that a missing stock item
                        ' still yields a complete row.
                        strResult(gcItemDesc) = "Item Not Found"
                        strResult(gcUnitQty) = drComp.Item("QUANTITY")
                        strResult(gcQuantity) = ""
                        strResult(gcUoM) = ""
                        strResult(gcTotalStock) = ""
                        strResult(gcFreeOnSite) = ""
                        For intj = 0 To UBound(strLocationIDs)
                            strResult(gcStockLoc(intj)) = 0
                        Next
                        strResult(gcAveragePrice) = ""
                        strResult(gcMass) = ""
                        strResult(gcStatus) = ""

                        ' The special BOM's item ID is used as it stands; it does not go through
                        ' AddItemElements or ProcessReplacements.
                        strCompitem = drComp.Item("COMP_ITEM_ID")
                        strResult(gcCompItem) = strCompitem
                        objStockItem = New clsStockItem
                        With objStockItem
                            .ConnectString = mstrConnectString
                            .Company = mstrCompany
                            .ItemID = strCompitem
                            If .Retrieve Then
                                strResult(gcItemDesc) = .Description
                                strResult(gcUoM) = .UOMsymbolST
                                strResult(gcTotalStock) = .TotalStock
                                ' *** Free on site is = stock minus stock already attached to orders minus stock in quarantine if we use quarantine
                                Dim numFreeOnSite As Double = .FreeOnSite
                                If mstrUseQuarantineStock = "Y" Then numFreeOnSite = numFreeOnSite - .StockInQuarantine
                                strResult(gcFreeOnSite) = numFreeOnSite
                                ' *** In generated items the Stock Cost is calculated as:
                                ' ***                    Stock Average Price * Stock Conv Factor / Purch Conv Factor
                                strResult(gcAveragePrice) = System.Math.Round(.AveragePrice * .ConvFactorST / .ConvFactorPU, 4)

                                'If Cost and Mass are different for plated items then change here
                                strItem = strCompitem
                                ' IsItemPlated takes strItem by reference and strips a finishing
                                ' code from it, so "AB-P-X" becomes "AB-X". strItem is a copy, so
                                ' strCompitem stays intact for the row.
                                If IsItemPlated(strItem) Then
                                    objPlatedItem = New clsStockItem
                                    With objPlatedItem
                                        .ConnectString = mstrConnectString
                                        .Company = mstrCompany
                                        .ItemID = strItem
                                        If .Retrieve Then
                                            strResult(gcMass) = System.Math.Round(.Mass, 4)
                                        Else
                                            ' If the unplated item does not exist, the plated
                                            ' item's own mass is used. Cost always comes from the
                                            ' plated item.
                                            strResult(gcMass) = System.Math.Round(objStockItem.Mass, 4)
                                        End If
                                    End With
                                    objPlatedItem = Nothing
                                Else
                                    strResult(gcMass) = System.Math.Round(.Mass, 4)
                                End If

                                strResult(gcStatus) = .Status
                                ' Only status "I" raises the flag; any other status is shown but
                                ' leaves the flag alone.
                                If .Status = "I" Then
                                    If mintComponentStatus = 0 Then mintComponentStatus = 1
                                End If
                            Else
                                strResult(gcItemDesc) = "Item does not exist"
                                strResult(gcAveragePrice) = 0
                                strResult(gcMass) = 0
                                strResult(gcStatus) = "N"
                                ' A missing item forces 2 regardless of earlier rows.
                                mintComponentStatus = 2
                            End If
                            ' strResult holds strings, so the numeric values are converted back
                            ' here for the running totals.
                            mdblCostOfSales = mdblCostOfSales + strResult(gcAveragePrice)
                            mdblmass = mdblmass + strResult(gcMass)
                        End With
                        objStockItem = Nothing

                        ' Rows.Add copies the array's values into the new row, which is why
                        ' strResult can be reused for the next one.
                        dtResults.Rows.Add(strResult)

                    Next
                    dtSpecialComponents = Nothing
                Else
                    ' Rule path: the item type's component list, joined to active component types.
                    conn = New SqlConnection
                    conn.ConnectionString = mstrConnectString
                    conn.Open()
                    strSQL = "SELECT IC.COMPONENT_ID," & vbCrLf
                    strSQL = strSQL & " IC.SEQNO," & vbCrLf
                    strSQL = strSQL & " CT.DESCRIPTION AS COMP_DESC," & vbCrLf
                    strSQL = strSQL & " IC.STEM_VALUE," & vbCrLf
                    strSQL = strSQL & " IC.QUANTITY" & vbCrLf
                    strSQL = strSQL & " FROM DSDBA.ITEM_COMPONENTS IC" & vbCrLf
                    strSQL = strSQL & " INNER JOIN DSDBA.COMPONENT_TYPES CT" & vbCrLf
                    strSQL = strSQL & " ON IC.COMPANY = CT.COMPANY" & vbCrLf
                    strSQL = strSQL & " AND IC.COMPONENT_ID = CT.COMPONENT_ID" & vbCrLf
                    strSQL = strSQL & " WHERE IC.COMPANY = @COMPANY" & vbCrLf
                    strSQL = strSQL & " AND IC.ITEM_TYPE = @ITEM_TYPE" & vbCrLf
                    strSQL = strSQL & " AND CT.STATUS = 'A'" & vbCrLf
                    strSQL = strSQL & " ORDER BY CT.COMPONENT_ID"

                cmdLookup = New SqlCommand(strSQL, conn)
                cmdLookup.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
                ' Chunk 0 is the item type of the current item.
                cmdLookup.Parameters.AddWithValue("@ITEM_TYPE", If(mstrChunks(0), ""))
                Dim dsLookup As New DataSet("dsLookup")

                daLookup = New SqlDataAdapter
                daLookup.SelectCommand = cmdLookup
                daLookup.Fill(dsLookup, "Lookup")

                For inti = 0 To dsLookup.Tables(0).Rows.Count - 1
                    drLookup = dsLookup.Tables(0).Rows(inti)
                    strResult(gcID) = drLookup.Item("COMPONENT_ID")
                    strResult(gcSeqNo) = drLookup.Item("SEQNO")
                    strResult(gcCompType) = drLookup.Item("COMP_DESC")
                    ' Overwritten with the generated ID in both branches below.
                    strResult(gcCompItem) = drLookup.Item("STEM_VALUE")
                    strResult(gcItemDesc) = "Item Description"
                    strResult(gcUnitQty) = drLookup.Item("QUANTITY")
                    strResult(gcQuantity) = ""
                    strResult(gcUoM) = ""
                    strResult(gcTotalStock) = ""
                    strResult(gcFreeOnSite) = ""
                    For intj = 0 To UBound(strLocationIDs)
                        strResult(gcStockLoc(intj)) = 0
                    Next
                    strResult(gcAveragePrice) = ""
                    strResult(gcMass) = ""
                    strResult(gcStatus) = ""
                    ' *** Now to convert the item id's to the correct ones this function call
                    ' *** will modify the current stem component / size elements based on extra values
                    ' *** then put together the item according to elements defined for the compound stick
                    strComponentItem = AddItemElements(mstrRuleID, drLookup.Item("COMPONENT_ID"), drLookup.Item("STEM_VALUE"))
                    ' May swap the generated ID for a replacement item and set
                    ' mblnUsesReplacements.
                    strComponentItem = ProcessReplacements(strComponentItem)

                    objStockItem = New clsStockItem
                    With objStockItem
                        .ConnectString = mstrConnectString
                        .Company = mstrCompany
                        .ItemID = strComponentItem
                        If .Retrieve Then
                            strResult(gcCompItem) = strComponentItem
                            strResult(gcItemDesc) = .Description
                            strResult(gcUoM) = .UOMsymbolST
                            strResult(gcTotalStock) = .TotalStock
                            ' *** Free on site is = stock minus stock already attached to orders minus stock in quarantine if we use quarantine
                            Dim numFreeOnSite As Double = .FreeOnSite
                            If mstrUseQuarantineStock = "Y" Then numFreeOnSite = numFreeOnSite - .StockInQuarantine
                            strResult(gcFreeOnSite) = numFreeOnSite
                            ' *** In generated items the Stock Cost is calculated as:
                            ' ***                    Stock Average Price * Stock Conv Factor / Purch Conv Factor
                            strResult(gcAveragePrice) = System.Math.Round(.AveragePrice * .ConvFactorST / .ConvFactorPU, 4)

                            'If Cost and Mass are different for plated items then change here
                            strItem = strComponentItem
                            If IsItemPlated(strItem) Then
                                objPlatedItem = New clsStockItem
                                With objPlatedItem
                                    .ConnectString = mstrConnectString
                                    .Company = mstrCompany
                                    .ItemID = strItem
                                    If .Retrieve Then
                                        strResult(gcMass) = System.Math.Round(.Mass, 4)
                                    Else
                                        strResult(gcMass) = System.Math.Round(objStockItem.Mass, 4)
                                    End If
                                End With
                                objPlatedItem = Nothing
                            Else
                                strResult(gcMass) = System.Math.Round(.Mass, 4)
                            End If

                            strResult(gcStatus) = .Status
                            If .Status = "I" Then
                                If mintComponentStatus = 0 Then mintComponentStatus = 1
                            End If
                        Else
                            strResult(gcCompItem) = strComponentItem
                            strResult(gcItemDesc) = "Item does not exist"
                            strResult(gcAveragePrice) = 0
                            strResult(gcMass) = 0
                            strResult(gcStatus) = "N"
                            mintComponentStatus = 2
                        End If
                        ' This path adds cost only; mdblmass is not accumulated for rule-generated
                        ' components.
                        mdblCostOfSales = mdblCostOfSales + strResult(gcAveragePrice)
                    End With
                    objStockItem = Nothing

                    dtResults.Rows.Add(strResult)

                Next

                daLookup = Nothing
                dsLookup = Nothing
            End If   ' *** Special / stock
            End With   ' *** objSpecialItem

            ' *** Set this flag to true if there are no item components before the accessories are added
            mblnNoComponentsPreAccessories = (dtResults.Rows.Count = 0)

            ' *** Finally we'll need to look at the general rule defined accessories for the sheet size and stem and
            ' *** add items to list of item components only if accessories generated
            Dim dtTempTable As DataTable
            Dim dtAccsComps As DataTable
            ' A clone carries the column layout but no rows, giving GetItemAccessories an empty
            ' table of the same shape.
            dtTempTable = dtResults.Clone
            ' Accessories are matched on chunk 0, the item type, and on chunk 2.
            dtAccsComps = GetItemAccessories(dtTempTable, strLocationIDs, mstrChunks(0), mstrChunks(2))

            If dtAccsComps IsNot Nothing Then
                If dtAccsComps.Rows.Count > 0 Then
                    For inti = 0 To dtAccsComps.Rows.Count - 1
                        ' ItemArray copies values positionally, which works because both tables
                        ' share the same columns.
                        dtResults.Rows.Add(dtAccsComps.Rows(inti).ItemArray)
                    Next
                End If
            End If

            dtTempTable = Nothing
            dtAccsComps = Nothing
            objSpecialItem = Nothing
            ' Stored only after every step has succeeded.
            mdtItemComponents = dtResults
            blnOK = True

        Catch ex As Exception

        Finally
            ' conn is only opened on the rule path.
            If conn IsNot Nothing Then conn.Close()

        End Try

        Return blnOK

    End Function

#End Region

#Region "Public Shared Class Functions"

    ''' <summary>
    ''' For one order line, identified by document, item and replica sequence, returns two kinds of
    ''' rows. The first are the ST-module component items with their outstanding quantities; the
    ''' second is the SA-module line itself with any replacement item. Returns Nothing on error, and
    ''' the message is shown only when TestMode is set. The connection is opened before the Try, so
    ''' a failure to open is not caught here.
    ''' </summary>
    Public Shared Function GetComponentsForOrderLine(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String, ByVal strItemID As String, ByVal intRIS As Integer, ByVal blnAllowDeliveredOrders As Boolean) As DataSet
        ' ***
        ' *** Gets any open components for a particular BOM Master Line 
        ' ***
        Dim dsResult As DataSet = Nothing
        Dim conn As SqlConnection = New SqlConnection
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim daLookup As SqlDataAdapter
        Dim dsLookup2 As DataSet

        conn.ConnectionString = dl.ConnectString
        conn.Open()

        Try
            ' *** Get the components if any for this order line
            strSQL = "SELECT DIC.SOURCE_ITEM_ID," & vbCrLf                                          '' JIRA PE-472
            strSQL = strSQL & " MI.DESCRIPTION," & vbCrLf
            ' Outstanding component quantity: an ordered quantity of 10 with 4 delivered and a
            ' unit quantity of 2 gives (10 - 4) * 2 = 12, summed over the matching lines.
            strSQL = strSQL & " SUM((DI.QUANTITY - ISNULL(DI.DELIVERED_QUANTITY,0)) * DIC.UNIT_QUANTITY) AS QTY," & ""                             '' JIRA PE-472
            strSQL = strSQL & " DIC.ITEM_ID," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM," & vbCrLf
            ' The empty replacement columns keep both halves of the UNION the same shape.
            strSQL = strSQL & " '' AS REPLACEMENT_ITEM," & vbCrLf
            strSQL = strSQL & " '' AS REPLACEMENT_ITEM_DESC" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOC_ITEM_COMPS DIC" & vbCrLf          '' JIRA PE-696
            strSQL = strSQL & " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbCrLf
            strSQL = strSQL & " ON DIC.COMPANY = MI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND DIC.SOURCE_ITEM_ID = MI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " ON DIC.COMPANY = DI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND DIC.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DIC.ITEM_ID = DI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND DIC.REPLICA_ITEM_SEQ = DI.REPLICA_ITEM_SEQ" & vbCrLf
            strSQL = strSQL & " WHERE DIC.DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DIC.SOURCE_ITEM_ID = MI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND DIC.ITEM_ID = @ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND DIC.REPLICA_ITEM_SEQ = " & intRIS & vbCrLf
            strSQL = strSQL & " AND MI.MODULE = 'ST'" & vbCrLf
            ' Without this filter, fully delivered lines also appear, with zero or negative
            ' outstanding quantity. The filter applies to the component half only.
            If Not blnAllowDeliveredOrders Then strSQL = strSQL & " AND DI.QUANTITY > ISNULL(DI.DELIVERED_QUANTITY,0)" & vbCrLf       '' JIRA PE-472
            strSQL = strSQL & " GROUP BY DIC.SOURCE_ITEM_ID, MI.DESCRIPTION," & vbCrLf
            strSQL = strSQL & " DIC.ITEM_ID," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM" & vbCrLf
            strSQL = strSQL & " UNION" & vbCrLf
            ' Second half: the line's own item when it belongs to module SA, with its outstanding
            ' quantity and any replacement item and description, which are empty when there is
            ' none.
            strSQL = strSQL & " SELECT DI.ITEM_ID," & vbCrLf
            strSQL = strSQL & " MI.DESCRIPTION," & vbCrLf
            strSQL = strSQL & " SUM(DI.QUANTITY-ISNULL(DI.DELIVERED_QUANTITY,0)) AS QTY," & vbCrLf       '' JIRA PE-472
            strSQL = strSQL & " DI.ITEM_ID," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM," & vbCrLf
            strSQL = strSQL & " ISNULL(RI.REPLACE_ITEM_ID,'') AS REPLACEMENT_ITEM," & vbCrLf
            strSQL = strSQL & " (SELECT ISNULL((SELECT DESCRIPTION" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.MODULE_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = DI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = ISNULL(RI.REPLACE_ITEM_ID,'')" & vbCrLf
            strSQL = strSQL & " AND MODULE = 'ST'),'')) AS REPLACEMENT_ITEM_DESC" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.MODULE_ITEMS MI" & vbCrLf
            strSQL = strSQL & " ON DI.COMPANY = MI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND DI.ITEM_ID = MI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " LEFT JOIN DSDBA.REPLACEMENT_ITEMS RI" & vbCrLf
            strSQL = strSQL & " ON DI.COMPANY = RI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND DI.ITEM_ID = RI.GENERATED_ITEM_ID" & vbCrLf
            strSQL = strSQL & " WHERE D.DOCUMENT_NO = @DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " AND DI.ITEM_ID = @ITEM_ID" & vbCrLf
            strSQL = strSQL & " AND DI.REPLICA_ITEM_SEQ = " & intRIS & vbCrLf
            strSQL = strSQL & " AND MI.MODULE = 'SA'" & vbCrLf
            strSQL = strSQL & " GROUP BY DI.COMPANY, DI.ITEM_ID, MI.DESCRIPTION," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM, ISNULL(RI.REPLACE_ITEM_ID,'')" & vbCrLf
            ' Sorted by the first column, which holds the source item or the line item ID.
            strSQL = strSQL & " ORDER BY 1"

            cmdLookup = New SqlCommand(strSQL, conn)
            cmdLookup.Parameters.AddWithValue("@DOCUMENT_NO", If(strDocumentNo, ""))
            cmdLookup.Parameters.AddWithValue("@ITEM_ID", If(strItemID, ""))
            daLookup = New SqlDataAdapter
            dsLookup2 = New DataSet("dsLookup2")
            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup2, "Lookup2")
            If dsLookup2 IsNot Nothing Then
                dsResult = dsLookup2
            End If
        Catch ex As Exception
            If dl.TestMode Then
                MessageBox.Show("Error: " & ex.Message)
            End If

        End Try

        dsLookup2 = Nothing
        daLookup = Nothing
        conn.Close()

        ' Nothing when an exception occurred.
        Return dsResult

    End Function

    ''' <summary>
    ''' True only when the company has exactly one generic item type and it is named DEFAULT, in any
    ''' letter case.
    ''' </summary>
    Public Shared Function UsingDefaultGenericItem(ByVal strConnect As String, ByVal strCompany As String) As Boolean
        ' *** Rule and element idea override the default if applicable
        Dim blnDefault As Boolean = False
        Dim conn As SqlConnection = New SqlConnection
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet

        conn.ConnectionString = strConnect
        conn.Open()

        strSQL = "SELECT ITEM_TYPE" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.GENERIC_ITEMS" & vbCrLf
        strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
        strSQL = strSQL & " ORDER BY ITEM_TYPE"

        cmdLookup = New SqlCommand(strSQL, conn)
        cmdLookup.Parameters.AddWithValue("@COMPANY", If(strCompany, ""))
        daLookup = New SqlDataAdapter
        dsLookup = New DataSet("dsLookup")
        daLookup.SelectCommand = cmdLookup
        daLookup.Fill(dsLookup, "Lookup")
        If dsLookup.Tables(0).Rows.Count = 1 Then
            Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)
            If UCase(drLookup(0)) = "DEFAULT" Then
                blnDefault = True
            End If
        End If

        daLookup = Nothing
        dsLookup = Nothing
        conn.Close()

        Return blnDefault

    End Function

    Public Shared Function CheckStandardItemStatus(ByVal strConnect As String, ByVal strCompany As String,
                                                   ByVal strItemID As String, Optional strModule As String = "") As Short
        Dim intReturn As Short = -1

        ' *** Change to behave as Customer item codes
        Dim objStockItem As New clsItem

        With objStockItem
            .ConnectString = strConnect
            .Company = strCompany
            .ItemId = strItemID
            ' Any status other than "A", not only "I", goes to the replacement check. That check
            ' counts only replacements whose REPLACE_WHEN is "A" or "N".
            If .Retrieve() Then

                ' *** If we have an active item entered then great
                If .Status = "A" Then
                    ' *** But only if it makes sense
                    If strModule <> "" Then
                        If .SalesUom = "" Then
                            ' *** Bit of a fudge, but flags to the system that we have something
                            ' *** that can't be ordered
                            intReturn = 3
                        Else
                            intReturn = 1
                        End If
                    Else
                        intReturn = 1
                    End If   ' Sales 

                Else
                    ' *** Item exists, but has status of "I", see if there is a replacement item
                    If ItemHasReplacement(strConnect, strCompany, strItemID) Then intReturn = 2 Else intReturn = 0
                End If         'Item exists and is active
            End If       ' objStockItem.Retrieve
        End With

        objStockItem = Nothing

        Return intReturn   '-1 = Non-Existent,    0 = Inactive,    1 = Active,    2 = Replaced,  3 = not sold

    End Function

    ''' <summary>
    ''' True when at least one replacement row for the item has REPLACE_WHEN "A" or "N". Conditional
    ''' codes such as "K", "M", "O", "G" or "S" are not counted.
    ''' </summary>
    Public Shared Function ItemHasReplacement(ByVal strConnect As String, ByVal strCompany As String,
                                              ByVal strItemID As String) As Boolean

        Dim blnReturn As Boolean = False
        Dim conn As New SqlConnection

        Dim strSQL As String = "SELECT COUNT(*)" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.REPLACEMENT_ITEMS" & vbCrLf
        strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
        strSQL = strSQL & " AND GENERATED_ITEM_ID = @GENERATED_ITEM_ID" & vbCrLf
        strSQL = strSQL & " AND REPLACE_WHEN IN ('A','N')"

        conn.ConnectionString = strConnect
        conn.Open()

        Dim cmdLookup As New SqlCommand(strSQL, conn)
        cmdLookup.Parameters.AddWithValue("@COMPANY", If(strCompany, ""))
        cmdLookup.Parameters.AddWithValue("@GENERATED_ITEM_ID", If(strItemID, ""))
        Dim daLookup As New SqlDataAdapter
        Dim dsLookup As New DataSet("dsLookup")

        daLookup.SelectCommand = cmdLookup
        daLookup.Fill(dsLookup, "Lookup")

        ' COUNT(*) returns one row whenever the query runs, so this test passes and the count
        ' decides the result.
        If dsLookup.Tables(0).Rows.Count = 1 Then
            Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

            ' *** See if we have any "active" or "not [on request]" replacements active
            blnReturn = (drLookup.Item(0) > 0)

        End If       ' countrows = 1

        daLookup = Nothing
        dsLookup = Nothing
        conn.Close()

        Return blnReturn

    End Function

    ''' <summary>
    ''' Returns -1 when the item type is not found, 1 when its status is "A", and 0 for any other
    ''' status.
    ''' </summary>
    Public Shared Function CheckGenericItemStatus(ByVal strConnect As String, ByVal strCompany As String, ByVal strItemType As String) As Short

        Dim intReturn As Short = -1
        Dim objGenericItem As New clsGenericItem

        With objGenericItem
            .ConnectString = strConnect
            .Company = strCompany
            .ItemType = strItemType
            If .Retrieve() Then
                If .Status = "A" Then
                    intReturn = 1
                Else
                    intReturn = 0
                End If        ' *** item active
            End If      'Retrieve success
        End With       'Object

        objGenericItem = Nothing

        Return intReturn

    End Function

    ''' <summary>
    ''' Same codes as CheckGenericItemStatus, for one value of the numbered element type.
    ''' </summary>
    Public Shared Function CheckElementValueStatus(ByVal strConnect As String, ByVal strCompany As String,
                                                   ByVal intElement As Integer, ByVal strElementValue As String) As Short
        Dim intReturn As Short = -1

        Dim objDynElementVal As New clsDynamicElementValue

        With objDynElementVal
            .ConnectString = strConnect
            .Company = strCompany
            ' The element type is passed here as text, whereas the instance code assigns a number.
            .ElementType = Convert.ToString(intElement)
            .ElementValue = strElementValue
            If .Retrieve() Then
                If .Status = "A" Then
                    intReturn = 1
                Else
                    intReturn = 0
                End If        ' *** item active
            End If      'Retrieve success
        End With       'Object

        objDynElementVal = Nothing

        Return intReturn

    End Function

    ''' <summary>
    ''' Returns the company's grouped stock locations that have a parent, sorted by ID, optionally
    ''' limited to active ones and optionally formatted as "ID : description". Returns Nothing, not
    ''' an empty array, when none match.
    ''' </summary>
    Public Shared Function PopulateLocationsArray(ByVal strConnect As String,
                                                  ByVal strCompany As String,
                                                  Optional ByVal blnActiveOnly As Boolean = False,
                                                  Optional ByVal blnIncDescription As Boolean = False) As String()
        Dim strResult() As String = Nothing
        Dim conn As New SqlConnection
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLookup As DataRow
        Dim inti As Integer

        strSQL = "SELECT STOCK_LOCATION," & vbCrLf
        strSQL = strSQL & " DESCRIPTION" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.STOCK_LOCATIONS" & vbCrLf
        strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
        strSQL = strSQL & " AND GROUP_ITEM = 'Y'" & vbCrLf
        strSQL = strSQL & " AND PARENT_LOCATION IS NOT NULL" & vbCrLf
        If blnActiveOnly Then strSQL = strSQL & " AND STATUS = 'A'" & vbCrLf
        strSQL = strSQL & " ORDER BY STOCK_LOCATION"

        conn.ConnectionString = strConnect
        conn.Open()

        cmdLookup = New SqlCommand(strSQL, conn)
        cmdLookup.Parameters.AddWithValue("@COMPANY", If(strCompany, ""))
        daLookup = New SqlDataAdapter
        dsLookup = New DataSet("dsLookup")
        daLookup.SelectCommand = cmdLookup
        daLookup.Fill(dsLookup, "Lookup")
        For inti = 0 To dsLookup.Tables(0).Rows.Count - 1
            drLookup = dsLookup.Tables(0).Rows(inti)
            ' Grows by one slot per row read.
            ReDim Preserve strResult(inti)
            If blnIncDescription Then
                strResult(inti) = drLookup.Item(0) & " : " & drLookup.Item(1)
            Else
                strResult(inti) = drLookup.Item(0)
            End If
        Next

        daLookup = Nothing
        dsLookup = Nothing
        conn.Close()

        Return strResult

    End Function

    ''' <summary>
    ''' Returns sales order lines (document type SO) for dynamic kit items of the given generic item
    ''' type, excluding header and line statuses D and ZZ. Returns Nothing when there are none or an
    ''' error occurs.
    ''' </summary>
    Public Shared Function GetOpenDynamicOrderLines(ByVal strStem As String,
                                                    ByVal strConnect As String,
                                                    ByVal strCompany As String) As DataSet
        Dim dsResult As DataSet = Nothing
        Dim strSQL As String
        Dim conn As SqlConnection
        Dim da As SqlDataAdapter
        Dim cmd As SqlCommand
        Dim dsLookup As DataSet

        Try

            conn = New SqlConnection
            conn.ConnectionString = strConnect
            conn.Open()

            strSQL = "SELECT D.DOCUMENT_NO," & vbCrLf
            strSQL = strSQL & " DI.ITEM_ID," & vbCrLf
            strSQL = strSQL & " DI.REPLICA_ITEM_SEQ," & vbCrLf
            strSQL = strSQL & " DI.GENERIC_ITEM_TYPE," & vbCrLf
            strSQL = strSQL & " DI.QUANTITY" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " ON D.COMPANY = DI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_NO = DI.DOCUMENT_NO" & vbCrLf
            strSQL = strSQL & " WHERE D.COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND DI.GENERIC_ITEM_TYPE = @GENERIC_ITEM_TYPE" & vbCrLf
            strSQL = strSQL & " AND D.STATUS NOT IN ('D','ZZ')" & vbCrLf
            strSQL = strSQL & " AND DI.STATUS NOT IN ('D','ZZ')" & vbCrLf
            strSQL = strSQL & " AND D.DOCUMENT_TYPE = 'SO'" & vbCrLf
            strSQL = strSQL & " AND DI.DYN_KIT_ITEM = 'Y'"

            cmd = New SqlCommand(strSQL, conn)
            cmd.Parameters.AddWithValue("@COMPANY", If(strCompany, ""))
            cmd.Parameters.AddWithValue("@GENERIC_ITEM_TYPE", If(strStem, ""))
            da = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(dsLookup, "Lookup")
            ' An empty result is returned as Nothing, so callers only need to test for Nothing.
            If dsLookup.Tables(0).Rows.Count > 0 Then dsResult = dsLookup

            da = Nothing
            dsLookup = Nothing
            conn.Close()

        Catch ex As Exception

        End Try

        Return dsResult

    End Function

#End Region

#Region "Private Class Functions"

    ''' <summary>
    ''' Evaluates one rule's stored conditions against the current chunks, using the instance
    ''' connection string and company. Each condition yields True or False from EvaluateExpression.
    ''' The results are folded left to right into a running result using the previous row's LOGICAL,
    ''' with no precedence between And and Or. Bracketed groups get extra handling below. A rule
    ''' with no condition rows passes. Returns False on any exception.
    ''' </summary>
    Private Function DoesItemMeetRule(ByVal strConnect As String, ByVal strCompany As String, ByVal strRuleID As String) As Boolean
        Dim blnOK As Boolean = False
        Dim strSQL As String
        Dim conn As SqlConnection
        Dim strElementType As String
        Dim dsRules As DataSet
        Dim dtLookup As DataTable
        Dim drLookup As DataRow
        Dim inti As Integer
        Dim intRuleCount As Integer = -1
        Dim intOpenBrackets As Integer
        Dim intk As Integer
        Dim intl As Integer
        Dim intBracketCount As Integer = 0
        Dim strValueToTest As String = ""
        Dim strOperator As String
        Dim strCondition As String
        Dim strLogical As String
        Dim strPriorLogical As String = "A"
        ' Results for the conditions gathered since the last group evaluation. strPrevLog holds
        ' the logical that joined each of them to the one before.
        Dim blnLogicalResults(0) As Boolean
        Dim strPrevLog() As String
        Dim blnCurrentValue As Boolean
        Dim blnOverallResult As Boolean = True

        Try

            ' *** create the sql to extract from the general items tables
            conn = New SqlConnection
            conn.ConnectionString = mstrConnectString
            conn.Open()

            strSQL = "SELECT ISNULL(CONDITION_TYPE,'') AS CONDITION_TYPE," & vbCrLf
            strSQL = strSQL & " ISNULL(OPEN_BRACKETS,'') AS OPEN_BRACKETS," & vbCrLf
            strSQL = strSQL & " ISNULL(LOGICAL,'') AS LOGICAL," & vbCrLf
            strSQL = strSQL & " ISNULL(ELEMENT_TYPE,'0') AS ELEMENT_TYPE," & vbCrLf
            strSQL = strSQL & " ISNULL(OPERATOR,'') AS OPERATOR," & vbCrLf
            strSQL = strSQL & " ISNULL(CONDITION,'') AS CONDITION," & vbCrLf
            strSQL = strSQL & " ISNULL(CLOSE_BRACKETS,'') AS CLOSE_BRACKETS" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.GENRULE_CONDITIONS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @COMPANY" & vbCrLf
            strSQL = strSQL & " AND RULE_ID = @RULE_ID" & vbCrLf
            strSQL = strSQL & " ORDER BY CONDITION_SEQ"

            Dim cmd As New SqlCommand(strSQL, conn)
            cmd.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@RULE_ID", If(strRuleID, ""))
            Dim da As New SqlDataAdapter
            dsRules = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(dsRules, "Lookup")

            ' *** if the first condition to the last condition causes an error then something
            ' *** has been entered wrongly in the data or my query??

            ReDim blnLogicalResults(0)
            blnLogicalResults(0) = True
            ReDim strPrevLog(0)
            strPrevLog(0) = "A"
            intRuleCount = -1

            ' Worked example without brackets: T joined by "O" to F, then joined by "A" to F,
            ' gives ((True And T) Or F) And F = False.
            For inti = 0 To dsRules.Tables(0).Rows.Count - 1
                dtLookup = dsRules.Tables(0)
                drLookup = dtLookup.Rows(inti)
                intRuleCount = intRuleCount + 1
                ' Only a literal "(" or ")" counts, because the bracket columns are compared as
                ' whole values.
                If drLookup.Item("OPEN_BRACKETS") = "(" Then
                    intBracketCount += 1
                End If

                ' Depth is tested with Mod 2, so a depth of two is handled like no bracket at all.
                ' Outside a group, the result array is re-created without Preserve, discarding
                ' earlier entries.
                If intBracketCount Mod 2 = 0 Then
                    ReDim blnLogicalResults(intRuleCount)
                Else
                    ReDim Preserve blnLogicalResults(intRuleCount)
                    ReDim Preserve strPrevLog(intRuleCount)
                    ' Records how this condition joins the previous one, for the group evaluation
                    ' below.
                    strPrevLog(intRuleCount) = strPriorLogical
                End If

                ' *** when condition_type = 'G' then compare the stem to item type
                ' *** when condition_type = 'N' then compare the stem seq # element
                ' *** when condition_type = 'X' then the condition will give that actual item to generate
                '                                    this is used by mitre gaskets
                Select Case drLookup.Item("CONDITION_TYPE")
                    Case "G"
                        ' Condition type G tests the item type.
                        strValueToTest = mstrChunks(0)
                    Case Else
                        ' Element types 1 to 3 test that chunk. Any other element type leaves
                        ' strValueToTest as it was from the previous row, or as initialised on the
                        ' first row.
                        strElementType = drLookup.Item("ELEMENT_TYPE")
                        Select Case strElementType
                            Case "1", "2", "3"
                                strValueToTest = mstrChunks(Convert.ToInt16(strElementType))
                        End Select
                End Select

                strOperator = drLookup.Item("OPERATOR")
                strCondition = drLookup.Item("CONDITION")
                ' Unknown operators evaluate to False.
                blnLogicalResults(intRuleCount) = EvaluateExpression(strValueToTest, strOperator, strCondition)

                ' The first row is joined with "A", because strPriorLogical starts as "A" and the
                ' running result starts as True.
                If strPriorLogical = "O" Then
                    blnOverallResult = blnOverallResult Or blnLogicalResults(intRuleCount)
                Else        ' *** = "A"
                    blnOverallResult = blnOverallResult And blnLogicalResults(intRuleCount)
                End If

                ' ***
                ' *** Get the logical here
                strLogical = drLookup.Item("LOGICAL")

                ' ***
                ' *** found a problem the first time through the routine as the
                ' *** logical result array required at least a dimension of 1
                ' *** this is not allocated until beyond this point and then
                ' *** it errors as it is out of range.
                ' ***
                If drLookup.Item("CLOSE_BRACKETS") = ")" Then
                    ' The closing bracket is applied before the group check, so a row that closes
                    ' a one-level group is not folded as a group.
                    intBracketCount = intBracketCount - 1
                End If
                ' *** defects 04549, 06329, 07613, 08267
                ' *** new fudge
                If intBracketCount Mod 2 = 1 Then
                    ' *** handle the bit within the brackets
                    Dim blnBracketResult As Boolean
                    ' Reached after every row that leaves a bracket open. The collected results
                    ' are folded using strPrevLog and ANDed into the running result, and
                    ' collection then restarts. As a result, each row inside an open bracket is
                    ' folded on its own.
                    blnBracketResult = True

                    For intk = 0 To intRuleCount
                        If strPrevLog(intk) = "A" Then
                            blnBracketResult = blnBracketResult And blnLogicalResults(intk)
                        Else
                            blnBracketResult = blnBracketResult Or blnLogicalResults(intk)
                        End If
                    Next
                    intRuleCount = -1
                    ' **** every time we get to a set of conditions in brackets that combine to
                    ' **** true or false then * overall can either be true or false *. So even though
                    ' **** one set of conditions within brackets does not apply the overall may
                    ' **** still be true. So we need to and the bit within the brackets with all
                    ' **** lines outside the brackets in turn, building the overall result.
                    ' *** I'd be interested to know if any other set of logic works apart from this.
                    blnOverallResult = blnOverallResult And blnBracketResult
                End If
                ' *** up to here.

                ' *** we need the overall result to be true
                strPriorLogical = strLogical

            Next inti

            blnOK = blnOverallResult

            da = Nothing
            dsRules = Nothing


        Catch ex As Exception

        Finally
            If conn IsNot Nothing Then conn.Close()

        End Try

        Return blnOK

    End Function

    ''' <summary>
    ''' Builds the concrete stock item ID for one component from the matched rule's
    ''' GENRULE_COMPONENTS rows, taken in SECTION_SEQ order and joined with the item separator.
    ''' Section 1 contributes the component's stem value, or an extra value looked up from the item
    ''' type. Sections 2 to 4 contribute an element chunk, or an extra value looked up from that
    ''' chunk. Returns an empty string when the rule has no rows for the component.
    ''' </summary>
    Private Function AddItemElements(ByVal strRuleID As String, ByVal intComponentID As Short, ByVal strStem As String) As String
        ' *** As read the code will add extra values etc into the stem / size stem of the item 
        ' *** then add the other chucks in the order defined 
        Dim strResult As String = ""
        Dim conn As SqlConnection
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dtLookup As DataTable
        Dim drLookup As DataRow
        Dim ds As DataSet
        Dim intRows As Integer

        Dim intSectionSeq As Short
        Dim strSectionType As String
        Dim strElementType As String
        Dim intiElementType As Integer
        Dim strExtraValue As String
        Dim strExtraValueType As String

        conn = New SqlConnection
        conn.ConnectionString = mstrConnectString
        conn.Open()

        Try
        strSQL = "SELECT GRC.SECTION_SEQ," & vbCrLf
        strSQL = strSQL & " ISNULL(GRC.SECTION_TYPE,'') AS SECTION_TYPE," & vbCrLf
        strSQL = strSQL & " ISNULL(GRC.ELEMENT_TYPE,'') AS ELEMENT_TYPE," & vbCrLf
        strSQL = strSQL & " ISNULL(GRC.EXTRA_VALUE_TYPE,'') AS EXTRA_VALUE_TYPE" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.GENRULE_COMPONENTS GRC" & vbCrLf
        strSQL = strSQL & " WHERE GRC.COMPANY = @COMPANY" & vbCrLf
        strSQL = strSQL & " AND GRC.RULE_ID = @RULE_ID" & vbCrLf
        ' The component ID is a Short and is written straight into the query text.
        strSQL = strSQL & " AND GRC.COMPONENT_ID = " & intComponentID & vbCrLf
        strSQL = strSQL & " ORDER BY GRC.SECTION_SEQ"

        cmd = New SqlCommand(strSQL, conn)
        cmd.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
        cmd.Parameters.AddWithValue("@RULE_ID", If(strRuleID, ""))
        da = New SqlDataAdapter
        ds = New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")
        For intRows = 0 To ds.Tables(0).Rows.Count - 1
            dtLookup = ds.Tables(0)
            drLookup = dtLookup.Rows(intRows)
            intSectionSeq = drLookup.Item("SECTION_SEQ")
            strSectionType = drLookup.Item("SECTION_TYPE")
            strElementType = drLookup.Item("ELEMENT_TYPE")
            strExtraValueType = drLookup.Item("EXTRA_VALUE_TYPE")
            ' An empty element type maps to 0, which in sections 2 to 4 selects chunk 0, the item
            ' type.
            If strElementType = "" Then intiElementType = 0 Else intiElementType = Convert.ToInt16(strElementType)

            Select Case intSectionSeq

                Case 1      ' *** the stem
                    Select Case strSectionType
                        Case "S"      ' *** static text
                            ' Static text yields the stem only when neither an element nor an
                            ' extra value type is set; otherwise the row adds nothing.
                            If strElementType = "" And strExtraValueType = "" Then
                                strResult = AddNextElement(strResult, strStem)
                            End If

                        Case "E"

                        Case "X"      ' *** extra value 
                            ' The extra value is looked up with the item type as its element
                            ' value.
                            strExtraValue = GetExtraValue(strExtraValueType, mstrChunks(0))
                            strResult = AddNextElement(strResult, strExtraValue)
                    End Select

                Case 2, 3, 4      ' *** other component sections
                    Select Case strSectionType
                        Case "S"      ' *** static text
                            ' *** shouldn't get here!? incase eq unassigned element

                        Case "E"      ' *** add the element entered to the item generated
                            ' Example: stem "ST1", then section 2 of type E with element 2 where
                            ' chunk 2 is "B", gives "ST1-B" with "-" as the separator.
                            strResult = AddNextElement(strResult, mstrChunks(intiElementType))

                        Case "X"      ' *** extra value - need element type then to match against chunk
                            strExtraValue = GetExtraValue(strExtraValueType, mstrChunks(intiElementType))
                            strResult = AddNextElement(strResult, strExtraValue)
                    End Select


                Case Else
                    ' Any other section number replaces everything built so far with the stem.
                    strResult = strStem

            End Select

        Next intRows

        da = Nothing
        ds = Nothing
        Finally
            conn.Close()
        End Try

        Return strResult

    End Function

    ''' <summary>
    ''' Appends strAdd after a separator, or returns strAdd alone when strIn is empty, so the first
    ''' section gets no leading separator. An empty strAdd still adds a separator after existing
    ''' text.
    ''' </summary>
    Private Function AddNextElement(ByVal strIn As String, ByVal strAdd As String) As String
        Dim strResult As String
        strResult = strIn
        If strIn = "" Then
            strResult = strAdd
        Else
            strResult = strIn & mstrSeparatorItem & strAdd
        End If

        Return strResult

    End Function

    ''' <summary>
    ''' Looks up the extra value of the given type for an element value. One literal marker is
    ''' returned when there is not exactly one match, and another when the extra value type's status
    ''' is "I". Either marker then goes into the generated ID like a real value.
    ''' </summary>
    Private Function GetExtraValue(ByVal strExtraValueType As String, ByVal strElementValue As String) As String
        Dim strResult As String = "[ev_missing]"
        Dim conn As SqlConnection
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim drLookup As DataRow
        Dim ds As DataSet

        conn = New SqlConnection
        conn.ConnectionString = mstrConnectString
        conn.Open()

        strSQL = "SELECT EV.EXTRA_VALUE," & vbCrLf
        strSQL = strSQL & " EVT.STATUS" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.EXTRA_VALUE_TYPES EVT" & vbCrLf
        strSQL = strSQL & " INNER JOIN DSDBA.EXTRA_VALUES EV" & vbCrLf
        strSQL = strSQL & " ON EV.COMPANY = EVT.COMPANY" & vbCrLf
        strSQL = strSQL & " AND EV.ELEMENT_TYPE = EVT.ELEMENT_TYPE" & vbCrLf
        strSQL = strSQL & " AND EV.EXTRA_VALUE_TYPE = EVT.EXTRA_VALUE_TYPE" & vbCrLf
        strSQL = strSQL & " WHERE EV.COMPANY = @COMPANY" & vbCrLf
        strSQL = strSQL & " AND EV.EXTRA_VALUE_TYPE = @EXTRA_VALUE_TYPE" & vbCrLf
        strSQL = strSQL & " AND ELEMENT_VALUE = @ELEMENT_VALUE"

        cmd = New SqlCommand(strSQL, conn)
        cmd.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
        cmd.Parameters.AddWithValue("@EXTRA_VALUE_TYPE", If(strExtraValueType, ""))
        cmd.Parameters.AddWithValue("@ELEMENT_VALUE", If(strElementValue, ""))
        da = New SqlDataAdapter
        ds = New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")
        ' Zero matches and several matches both keep the missing marker.
        If ds.Tables(0).Rows.Count = 1 Then
            drLookup = ds.Tables(0).Rows(0)
            ' Status is checked on the extra value type, not on the individual extra value.
            If drLookup.Item(1) = "I" Then       ' inactive
                strResult = "[ev_wd]"          'withdrawn
            Else
                strResult = drLookup.Item(0)
            End If
        End If

        da = Nothing
        ds = Nothing
        conn.Close()

        Return strResult

    End Function

    ''' <summary>
    ''' Looks up the replacement rows for the generated ID. Returns a replacement when its
    ''' REPLACE_WHEN code applies to this item, and otherwise the ID unchanged. Rows come in
    ''' REPLACE_WHEN order and each applicable row overwrites the result, so the last applicable
    ''' code wins. Example: item type "K1", chunk 3 "M2", rows A to X1 and M to X2; both apply,
    ''' sorted A then M, so X2 is returned.
    ''' </summary>
    Private Function ProcessReplacements(ByVal strGeneratedItem As String) As String

        Dim intRows As Short
        Dim strReplaceItemID As String
        Dim strCriteria As String

        Dim strReturn As String = strGeneratedItem
        Dim conn As New SqlConnection
        conn.ConnectionString = mstrConnectString
        conn.Open()

        Try
        Dim strSQL As String = "SELECT REPLACE_ITEM_ID," & vbCrLf
        strSQL = strSQL & " REPLACE_WHEN" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.REPLACEMENT_ITEMS" & vbCrLf
        strSQL = strSQL & " WHERE GENERATED_ITEM_ID = @GENERATED_ITEM_ID" & vbCrLf
        strSQL = strSQL & " AND COMPANY =@COMPANY" & vbCrLf
        strSQL = strSQL & " ORDER BY REPLACE_WHEN"

        Dim cmd As New SqlCommand(strSQL, conn)
        cmd.Parameters.AddWithValue("@GENERATED_ITEM_ID", If(strGeneratedItem, ""))
        cmd.Parameters.AddWithValue("@COMPANY", If(mstrCompany, ""))
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")

        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")

        For intRows = 0 To (ds.Tables(0).Rows.Count - 1)
            With ds.Tables(0).Rows(intRows)
                strCriteria = .Item("REPLACE_WHEN")
                strReplaceItemID = .Item("REPLACE_ITEM_ID")

                Select Case strCriteria
                    ' *** if you ever set this, then do a replacement on every possible component
                    Case "A"
                        ' Code A applies to every item.
                        strReturn = strReplaceItemID
                        mblnUsesReplacements = True

                        'something with part # K in it?
                    Case Else
                        ' For item types containing K, code K always applies, and M or O applies
                        ' depending on whether chunk 3 starts with M.
                        If InStr(mstrChunks(0), "K") > 0 Then
                            ' It's a glass based generic item
                            If strCriteria = "K" Then
                                strReturn = strReplaceItemID
                                mblnUsesReplacements = True
                            End If
                            ' Attached to metal element?
                            If Left(mstrChunks(3), 1) = "M" Then
                                If strCriteria = "M" Then
                                    strReturn = strReplaceItemID
                                    mblnUsesReplacements = True
                                End If
                            Else
                                If strCriteria = "O" Then
                                    strReturn = strReplaceItemID
                                    mblnUsesReplacements = True
                                End If
                            End If
                        Else
                            ' For other item types, code N always applies, and G or S applies
                            ' depending on whether chunk 3 starts with M.
                            If strCriteria = "N" Then
                                strReturn = strReplaceItemID
                                mblnUsesReplacements = True
                            End If
                            If Left(mstrChunks(3), 1) = "M" Then
                                If strCriteria = "G" Then
                                    strReturn = strReplaceItemID
                                    mblnUsesReplacements = True
                                End If
                            Else
                                If strCriteria = "S" Then
                                    strReturn = strReplaceItemID
                                    mblnUsesReplacements = True
                                End If
                            End If
                        End If


                End Select

            End With
        Next

        da = Nothing
        ds = Nothing
        Finally
            conn.Close()
        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Compares the tested value with the condition using the named operator. Operators must match
    ''' these lowercase strings exactly; anything else returns False. These are string comparisons,
    ''' so numbers compare character by character: "10" &gt;= "9" is False because "1" sorts before
    ''' "9".
    ''' </summary>
    Private Function EvaluateExpression(ByVal strValueToTest As String,
                                        ByVal strOperator As String,
                                        ByVal strCondition As String) As Boolean
        Dim blnOK As Boolean = False

        Select Case strOperator
            ' Like uses Visual Basic patterns: "AB*" matches "AB12", and "#" matches one digit.
            Case "like"
                ' *** do a like comparison
                If strValueToTest Like strCondition Then blnOK = True

            Case "not like"
                ' *** do a not like comparison
                If Not strValueToTest Like strCondition Then blnOK = True

            ' The null tests ignore strCondition and only check whether the tested value is empty.
            Case "is null"
                ' *** do a is null check
                If strValueToTest = "" Then blnOK = True

            Case "is not null"
                ' *** do a is not null check
                If strValueToTest <> "" Then blnOK = True

            Case "="
                ' *** do an = check
                If strValueToTest = strCondition Then blnOK = True

            Case "<>"
                ' *** do an <> check
                If strValueToTest <> strCondition Then blnOK = True

            Case ">="
                ' *** do an >= check
                If strValueToTest >= strCondition Then blnOK = True

            Case ">"
                ' *** do an > check
                If strValueToTest > strCondition Then blnOK = True

            Case "<="
                ' *** do an <= check
                If strValueToTest <= strCondition Then blnOK = True

            Case "<"
                ' *** do an < check
                If strValueToTest < strCondition Then blnOK = True

        End Select

        Return blnOK

    End Function

    ''' <summary>
    ''' True when strTest matches, ignoring case, any active value of an element type whose
    ''' description is PLATING. The query has no company filter and runs on every call. Returns
    ''' False on any error.
    ''' </summary>
    Private Function IsElementPlating(ByVal strTest As String) As Boolean
        ' *** Checks to see if the code entered is a plating code or not (OP 27379)
        Dim blnOK As Boolean = False
        Dim conn As SqlConnection
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLookup As DataRow
        Dim inti As Integer

        Try
            conn = New SqlConnection
            conn.ConnectionString = mstrConnectString
            conn.Open()

            strSQL = "SELECT EV.ELEMENT_VALUE" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.ELEMENT_TYPES ET" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.ELEMENT_VALUES EV" & vbCrLf
            strSQL = strSQL & " ON ET.COMPANY = EV.COMPANY" & vbCrLf
            strSQL = strSQL & " AND ET.ELEMENT_TYPE = EV.ELEMENT_TYPE" & vbCrLf
            strSQL = strSQL & " WHERE UPPER(ET.DESCRIPTION) = 'PLATING'" & vbCrLf
            strSQL = strSQL & " AND EV.STATUS = 'A'"

            cmd = New SqlCommand(strSQL, conn)
            da = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(dsLookup, "Lookup")
            For inti = 0 To dsLookup.Tables(0).Rows.Count - 1
                drLookup = dsLookup.Tables(0).Rows(inti)
                If UCase(drLookup(0)) = UCase(strTest) Then blnOK = True
            Next

            da = Nothing
            dsLookup = Nothing
            conn.Close()

        Catch ex As Exception


        End Try

        Return blnOK

    End Function

    ''' <summary>
    ''' Fills dtAccs with the accessories defined for this item type and size and returns it, or
    ''' Nothing when none were found. An exact item-type match is tried first, then a prefix match.
    ''' It relies on the gc column indices, so it must run after GetItemComponents has set them.
    ''' Exceptions are not caught here and pass to the caller.
    ''' </summary>
    Private Function GetItemAccessories(ByVal dtAccs As DataTable, ByVal strLocations() As String, ByVal strStem As String, ByVal strSize As String) As DataTable
        ' ***
        ' *** Returns a datatable with any accessories, if attached that are required as standard
        ' *** for this stem / size combination
        ' ***
        Dim dt As DataTable = Nothing
        Dim conn As New SqlConnection
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLookup As DataRow
        Dim inti As Short
        Dim strAccItemID As String
        Dim objStockItem As clsStockItem
        Dim intj As Integer
        Dim dblFreeStock As Double
        ' Sized to gcStatus, the last column index, so it matches the table's column count.
        Dim strResult(gcStatus) As String

        conn.ConnectionString = mstrConnectString
        conn.Open()

        ' *** Reset the datatable
        dtAccs.Rows.Clear()

        Try
            strSQL = "SELECT M.ACCESSORY_ITEM_ID," & vbCrLf
            strSQL = strSQL & " D.ACCESSORY_QTY" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_ITEM_ACCESSORIES M" & vbCrLf
            strSQL = strSQL & " INNER JOIN PCSDBA.D_ITEM_ACCESSORIES D" & vbCrLf
            strSQL = strSQL & " ON M.ACCESSORY_SEQ = D.ACCESSORY_SEQ" & vbCrLf
            ' Stored size patterns use * as a wildcard, turned into SQL % here, so "12*" matches
            ' "120" and "12X".
            strSQL = strSQL & " WHERE @STEM = D.ITEM_TYPE_STARTS" & vbCrLf
            strSQL = strSQL & " AND @SIZE LIKE REPLACE(D.ITEM_SIZE,'*','%')"

            cmdLookup = New SqlCommand(strSQL, conn)
            cmdLookup.Parameters.AddWithValue("@STEM", If(strStem, ""))
            cmdLookup.Parameters.AddWithValue("@SIZE", If(strSize, ""))
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")
            ' Runs only when the exact query found nothing; the prefix results then replace the
            ' empty result entirely.
            If dsLookup.Tables(0).Rows.Count = 0 Then

                ' ***
                ' *** Currently set to look for an item type that has a match for the first letter i.e. 10521 is a match for 1052
                strSQL = "SELECT M.ACCESSORY_ITEM_ID," & vbCrLf
                strSQL = strSQL & " D.ACCESSORY_QTY" & vbCrLf
                strSQL = strSQL & " FROM PCSDBA.M_ITEM_ACCESSORIES M" & vbCrLf
                strSQL = strSQL & " INNER JOIN PCSDBA.D_ITEM_ACCESSORIES D" & vbCrLf
                strSQL = strSQL & " ON M.ACCESSORY_SEQ = D.ACCESSORY_SEQ" & vbCrLf
                strSQL = strSQL & " WHERE @STEM LIKE D.ITEM_TYPE_STARTS + '%'" & vbCrLf
                strSQL = strSQL & " AND @SIZE LIKE REPLACE(D.ITEM_SIZE,'*','%')"

                cmdLookup = New SqlCommand(strSQL, conn)
                cmdLookup.Parameters.AddWithValue("@STEM", If(strStem, ""))
                cmdLookup.Parameters.AddWithValue("@SIZE", If(strSize, ""))
                daLookup = New SqlDataAdapter
                dsLookup = New DataSet("dsLookup")
                daLookup.SelectCommand = cmdLookup
                daLookup.Fill(dsLookup, "Lookup")

            End If

            For inti = 0 To dsLookup.Tables(0).Rows.Count - 1

                drLookup = dsLookup.Tables(0).Rows(inti)

                strAccItemID = drLookup.Item("ACCESSORY_ITEM_ID")
                ' The component ID stays "0" unless the stock item is found, in which case the
                ' fixed value set below replaces it.
                strResult(gcID) = "0"
                ' Accessory sequence numbers start at 1 and are independent of the component rows'
                ' SEQNO values.
                strResult(gcSeqNo) = inti + 1
                strResult(gcCompType) = "Compound Stick"
                strResult(gcCompItem) = strAccItemID
                strResult(gcItemDesc) = "Item Not Found"
                strResult(gcUnitQty) = drLookup.Item("ACCESSORY_QTY")
                strResult(gcQuantity) = ""
                strResult(gcUoM) = ""
                strResult(gcTotalStock) = ""
                strResult(gcFreeOnSite) = ""
                For intj = 0 To UBound(strLocations)
                    strResult(gcStockLoc(intj)) = 0
                Next
                strResult(gcAveragePrice) = ""
                strResult(gcMass) = ""
                strResult(gcStatus) = ""

                objStockItem = New clsStockItem
                With objStockItem
                    .ConnectString = mstrConnectString
                    .Company = mstrCompany
                    .ItemID = strAccItemID
                    If .Retrieve Then
                        strResult(gcID) = "34"
                        strResult(gcItemDesc) = .Description
                        strResult(gcUoM) = .UOMsymbolST
                        strResult(gcTotalStock) = .TotalStock
                        dblFreeStock = .FreeOnSite
                        If mstrUseQuarantineStock = "Y" Then dblFreeStock = dblFreeStock - .StockInQuarantine
                        strResult(gcFreeOnSite) = dblFreeStock
                        strResult(gcAveragePrice) = System.Math.Round(.AveragePrice * .ConvFactorST / .ConvFactorPU, 4)
                        strResult(gcMass) = System.Math.Round(.Mass, 4)
                        strResult(gcStatus) = .Status
                        If .Status = "I" Then
                            If mintComponentStatus = 0 Then mintComponentStatus = 1
                        End If
                    Else
                        strResult(gcItemDesc) = "Item does not exist"
                        strResult(gcAveragePrice) = 0
                        strResult(gcMass) = 0
                        strResult(gcStatus) = "N"
                        mintComponentStatus = 2
                    End If
                End With
                objStockItem = Nothing

                dtAccs.Rows.Add(strResult)
            Next

            ' An empty result is returned as Nothing, not as an empty table.
            If dtAccs.Rows.Count > 0 Then dt = dtAccs

            daLookup = Nothing
            dsLookup = Nothing

        Finally
            conn.Close()

        End Try

        Return dt

    End Function

    ''' <summary>
    ''' Returns the accessory item ID for a sequence, or an empty string when other than exactly one
    ''' row matches or an error occurs.
    ''' </summary>
    Private Function GetAccessoryItemId(ByVal intItemSeq As Integer) As String
        ' *** function not used 13/6
        Dim strResult As String = ""
        Dim conn As New SqlConnection
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet

        conn.ConnectionString = mstrConnectString
        conn.Open()

        Try


            strSQL = "SELECT ACCESSORY_ITEM_ID" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_ITEM_ACCESSORIES" & vbCrLf
            strSQL = strSQL & " WHERE ACCESSORY_SEQ = " & intItemSeq

            cmdLookup = New SqlCommand(strSQL, conn)
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")
            If dsLookup.Tables(0).Rows.Count = 1 Then
                strResult = dsLookup.Tables(0).Rows(0)(0)
            End If

            daLookup = Nothing
            dsLookup = Nothing


        Catch ex As Exception


        End Try

        conn.Close()

        Return strResult

    End Function

    ''' <summary>
    ''' Removes a finishing element code found between two separators from strItemID, which is
    ''' passed by reference, and returns True; the scan stops at the first code found. A code at the
    ''' start or end of the ID has no separator on both sides and is not matched. Example: "AB-P-X"
    ''' with code P becomes "AB-X".
    ''' </summary>
    Private Function IsItemPlated(ByRef strItemID As String) As Boolean
        Dim blnRes As Boolean = False
        Dim conn As New SqlConnection
        Dim strSQL As String
        Dim cmdLookup As SqlCommand
        Dim daLookup As SqlDataAdapter
        Dim dsLookup As DataSet
        Dim drLookup As DataRow
        Dim intj As Short

        conn.ConnectionString = mstrConnectString
        conn.Open()

        Try

            strSQL = "SELECT DISTINCT ELEMENT_CODE" & vbCrLf
            strSQL = strSQL & " FROM PCSDBA.M_FINISHING_PROCESSES"

            cmdLookup = New SqlCommand(strSQL, conn)
            daLookup = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")
            daLookup.SelectCommand = cmdLookup
            daLookup.Fill(dsLookup, "Lookup")
            For intj = 0 To dsLookup.Tables(0).Rows.Count - 1
                drLookup = dsLookup.Tables(0).Rows(intj)
                If InStr(strItemID, mstrSeparatorItem & drLookup(0) & mstrSeparatorItem) > 0 Then
                    ' Replace removes every occurrence of that separator-wrapped code, not only
                    ' the first.
                    strItemID = Replace(strItemID, mstrSeparatorItem & drLookup(0) & mstrSeparatorItem, mstrSeparatorItem)
                    blnRes = True
                    Exit For
                End If
            Next

            daLookup = Nothing
            dsLookup = Nothing

        Catch ex As Exception


        End Try


        conn.Close()


        Return blnRes


    End Function
#End Region

#Region "Properties"
    Public Property ConnectString() As String
        Get
            Return mstrConnectString
        End Get
        Set(value As String)
            mstrConnectString = value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(value As String)
            mstrCompany = value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before DynamicItemFullID or either Initialise function is used, since all
    ''' splitting and joining rely on it.
    ''' </summary>
    Public WriteOnly Property SeparatorItem() As String
        Set(value As String)
            mstrSeparatorItem = value
        End Set
    End Property

    Public WriteOnly Property SeparatorDesc() As String
        Set(value As String)
            mstrSeparatorDesc = value
        End Set
    End Property

    Public Property DynamicItemFullID() As String
        Get
            Return mstrDynamicItemFullID
        End Get

        Set(value As String)
            mstrDynamicItemFullID = value
            ' Splitting here is what keeps mstrChunks in step with the full ID; assigning the
            ' field directly bypasses it.
            mstrChunks = Split(mstrDynamicItemFullID, mstrSeparatorItem)

        End Set
    End Property

    ''' <summary>
    ''' Setting this alone does not re-expand or re-split the ID; InitialiseFromDynamicID does both.
    ''' </summary>
    Public Property DynamicItemID() As String
        Get
            Return mstrDynamicItemID
        End Get
        Set(value As String)
            mstrDynamicItemID = value
        End Set
    End Property

    Public Property DynamicItemDescription() As String
        Get
            Return mstrDynamicItemDescription
        End Get
        Set(value As String)
            mstrDynamicItemDescription = value
        End Set
    End Property

    Public Property DescriptionIsTruncated() As Boolean
        Get
            Return mblnDescriptionIsTruncated
        End Get
        Set(value As Boolean)
            mblnDescriptionIsTruncated = value
        End Set
    End Property

    Public ReadOnly Property RuleID() As String
        Get
            Return mstrRuleID
        End Get
    End Property

    Public ReadOnly Property RuleName() As String
        Get
            Return mstrRuleName
        End Get
    End Property

    Public ReadOnly Property ItemComponents() As DataTable
        Get
            Return mdtItemComponents
        End Get
    End Property

    Public ReadOnly Property CostOfSales() As Double
        Get
            Return mdblCostOfSales
        End Get
    End Property

    ''' <summary>
    ''' Returns the Double total boxed as Object.
    ''' </summary>
    Public ReadOnly Property Mass() As Object
        Get
            Return mdblmass
        End Get
    End Property

    Public ReadOnly Property NominalMask() As String
        Get
            Return mstrNominalMask
        End Get
    End Property

    Public ReadOnly Property AccountMask() As String
        Get
            Return mstrAccountMask
        End Get
    End Property

    Public Property PaNominalMask() As String
        Get
            Return mstrPaNominalMask
        End Get

        Set(value As String)
            mstrPaNominalMask = value
        End Set
    End Property

    Public Property PaAccountMask() As String
        Get
            Return mstrPaAccountMask
        End Get

        Set(value As String)
            mstrPaAccountMask = value
        End Set
    End Property

    Public Property CosNominalMask() As String
        Get
            Return mstrCoSNominalMask
        End Get
        Set(value As String)
            mstrCoSNominalMask = value
        End Set
    End Property

    Public Property CosAccountMask() As String
        Get
            Return mstrCoSAccountMask
        End Get
        Set(value As String)
            mstrCoSAccountMask = value
        End Set
    End Property

    Public ReadOnly Property TaxCode() As String
        Get
            Return mstrTaxCode
        End Get
    End Property

    Public ReadOnly Property UsesSpecialBOM() As Boolean
        Get
            Return mblnUsesSpecialBOM
        End Get
    End Property

    Public ReadOnly Property UsesReplacements() As Boolean
        Get
            Return mblnUsesReplacements
        End Get
    End Property

    Public ReadOnly Property ItemType() As String
        Get
            Return mstrItemType
        End Get
    End Property

    Public ReadOnly Property UnitOfMeasure() As String
        Get
            Return mstrUnitOfMeasure
        End Get
    End Property

    ''' <summary>
    ''' Index 0 to 2 maps to full-ID chunks 1 to 3 as placed by GetDynamicFullIDFromDynamicID; any
    ''' other index throws.
    ''' </summary>
    Default Public ReadOnly Property Element(ByVal index As Short) As String
        Get
            Return mstrElement(index)
        End Get
    End Property

    ''' <summary>
    ''' Must be set before initialising, since it changes where a three-chunk ID's elements are
    ''' placed.
    ''' </summary>
    Public WriteOnly Property Seafood As Boolean
        Set(value As Boolean)
            mblnSeafood = value
        End Set
    End Property

    Public ReadOnly Property ComponentStatus As Integer
        Get
            Return mintComponentStatus
        End Get
    End Property

    Public ReadOnly Property NoComponentsPreAccessories As Boolean
        Get
            Return mblnNoComponentsPreAccessories
        End Get
    End Property

#End Region


End Class
