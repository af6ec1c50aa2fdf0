Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' One line of a clsDocument, a row of DSDBA.DOCUMENT_ITEMS keyed by company, document number,
''' item ID and replica item sequence. The line is loaded with LoadItemFromDatabase, can take its
''' values from the parent document's line (SetDataFromParentItem), is checked by Validate and is
''' written by AddItemToTheDocument. Results are reported in ReturnCode (2000 = OK) and
''' ErrorMessage rather than by exceptions: 2010 line loaded for enquiry only, 2110 no item,
''' 2120 no description, 2130 no price, 2140 item unknown, 2210 no parent document, 2220 parent
''' line not found, 2310 line not found, 2410 no document number, 2420 line not saved, 2x90 error.
''' </summary>
Public Class clsDocItem
    ''' <summary>
    ''' Together with the replica sequence, the item identifier picks one stored line of the
    ''' document. A stored load overwrites it, so after a load by line number it holds the item
    ''' actually found.
    ''' </summary>
    Private mstrItemID As String
    ''' <summary>
    ''' Tells apart several lines of the same item on one document. 0 when AddItemToTheDocument runs
    ''' makes it take the next free sequence for that item.
    ''' </summary>
    Private mintReplicaItemSeq As Integer
    Private mstrKey As String
    Private mstrDescription As String
    Private mdblQuantity As Double
    ''' <summary>
    ''' Price as entered, in document currency. AddItemToTheDocument divides it by the document rate
    ''' to get the stored home price.
    ''' </summary>
    Private mdblPrice As Double
    ''' <summary>
    ''' 0 means unset; the stored original net price then falls back to Price.
    ''' </summary>
    Private mdblOriginalNetPrice As Double
    Private mstrUoMCode As String
    Private mstrCustomerItemID As String
    Private mstrItemNominal As String
    Private mstrItemAccount As String
    Private mstrItem2Account As String
    Private mstrNomCurrencyCode As String
    Private mstrExtComments As String
    Private mstrIntComments As String
    Private mstrReference As String
    Private mstrItemDepartment As String
    ''' <summary>
    ''' Left at the default Date value, it counts as unset and AddItemToTheDocument replaces it with
    ''' the document date.
    ''' </summary>
    Private mdtDeliveryDate As Date
    Private mstrSubLocation As String
    ''' <summary>
    ''' A percentage: 10 takes 10% off quantity × price.
    ''' </summary>
    Private mdblTradeDiscount As Double
    Private mstrGenericItemType As String
    Private mdblMassPerBaseUnit As Double
    Private mdblCostOfSales As Double
    Private mstrCosPostNominal As String
    Private mstrCosPostAccount As String
    ''' <summary>
    ''' Tax in home currency, because it is worked out from the home net value. After a load it
    ''' stays 0 unless the VAT value was asked for.
    ''' </summary>
    Private mdblVatValue As Double
    Private mstrTaxCode As String
    ''' <summary>
    ''' A percentage, used for tax only when no manual tax code is set.
    ''' </summary>
    Private mdblTaxRate As Double
    ''' <summary>
    ''' When not empty, this code and ManualTaxRate replace TaxCode and TaxRate, and the line is
    ''' written with the manual VAT flag.
    ''' </summary>
    Private mstrManualTaxCode As String
    Private mdblManualTaxRate As Double
    Private mstrDynKitItem As String
    Private mstrFullItemID As String
    Private mstrUserField1 As String
    Private mstrUserField2 As String
    Private mstrUserField3 As String
    ''' <summary>
    ''' Gives the connect string and TestMode to every database method, so it must be set before any
    ''' load, lookup or write.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mintLineNumber As Integer
    ''' <summary>
    ''' Validate uses the logon's company code when this is Nothing.
    ''' </summary>
    Private mstrCompany As String
    Private mstrDocumentType As String
    Private mstrDocumentNumber As String
    Private mstrDocCurrencyCode As String
    ''' <summary>
    ''' Document currency per unit of home currency: net values and prices are divided by it.
    ''' AddItemToTheDocument treats 0 as 1.
    ''' </summary>
    Private mdblDocExchangeRate As Double
    ''' <summary>
    ''' Home to account currency: the home net value is multiplied by it. 0 is treated as 1.
    ''' </summary>
    Private mdblAccExchangeRate As Double
    ''' <summary>
    ''' Decimal places for net values and prices; 0 or less means 2. VAT is always rounded to 2
    ''' places whatever this holds.
    ''' </summary>
    Private mintRoundValuesDP As Integer
    ''' <summary>
    ''' Filled by a load and needed by SetDataFromParentItem, which fails with 2210 when it is
    ''' empty.
    ''' </summary>
    Private mstrParentDocumentNumber As String
    ''' <summary>
    ''' Each public method resets this to 2000 on entry, so it reports only the latest call.
    ''' </summary>
    Private mintReturnCode As Short
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Read-only to callers. It is filled by a load, or becomes "N" when still empty at write time.
    ''' </summary>
    Private mstrComplete As String
    ''' <summary>
    ''' Only LoadItemFromDatabase fills this; nothing here writes it back.
    ''' </summary>
    Private mdblDeliveredQty As Double
    Private mstrStatus As String
    ''' <summary>
    ''' Derived from mstrStatus by GetStatusName, and only during a load.
    ''' </summary>
    Private mstrStatusName As String
    ''' <summary>
    ''' The replica sequence of the parent line that SetDataFromParentItem matched; it is written
    ''' with the line.
    ''' </summary>
    Private mintParentItemSeq As Integer
    ''' <summary>
    ''' Set only by a successful load. While true, AddItemToTheDocument stops with 2010 before
    ''' computing anything.
    ''' </summary>
    Private mblnEnquiryOnly As Boolean

    ''' <summary>
    ''' Item status names as GetItemStatusCodeFromName knows them, for StatusName.
    ''' </summary>
    Private Shared ReadOnly mstrStatusNames() As String = {"Cancelled", "Complete", "Counted", "Credited", "Delivered", "Despatched",
        "In Progress", "Inv/Cancelled", "Invoiced", "Invoiced (Direct)", "Issued", "Ordered", "Out of Stock", "Part Credited",
        "Part Delivered", "Part Despatched", "Part Invoiced", "Part Issued", "Pt Inv (Direct)", "Received", "Requested",
        "Returned", "Scheduled", "Substituted", "Transferred"}

    ''' <summary>
    ''' Loads the stored line of DocumentNumber (Company and DatabaseLogon set first) by item and
    ''' replica sequence, or by line number when blnFromLineNo is set. VatValue is read only when
    ''' blnGetVATValue is set; otherwise it stays 0 to be worked out again. A line loaded with
    ''' blnEnquiryOnly cannot be written back by AddItemToTheDocument.
    ''' </summary>
    Public Function LoadItemFromDatabase(ByVal strItemID As String, ByVal intReplicaItemSeq As Integer,
                                         Optional ByVal blnEnquiryOnly As Boolean = False,
                                         Optional ByVal blnFromLineNo As Boolean = False,
                                         Optional ByVal intLineNo As Integer = 0,
                                         Optional ByVal blnGetVATValue As Boolean = False) As Boolean

        Dim objLine As clsTaltavelDocumentItem

        ' Both are cleared first, so a success after an earlier failure does not carry the old
        ' code or message.
        mstrErrorMessage = ""
        mintReturnCode = 2000

        Try
            ' The line object is keyed by company, document, item, replica sequence and line
            ' number. Which of these the lookup uses depends on blnFromLineNo in the Retrieve
            ' call.
            objLine = New clsTaltavelDocumentItem With {.ConnectString = mdl.ConnectString, .Company = mstrCompany,
                .DocumentNo = mstrDocumentNumber, .ItemId = strItemID, .ReplicaItemSeq = intReplicaItemSeq, .LineNo = intLineNo}

            ' The last argument switches the lookup to the line number. A miss gives 2310 with the
            ' line object's own message added.
            If Not objLine.Retrieve(False, 0, "", 0, blnFromLineNo) Then
                mintReturnCode = 2310
                mstrErrorMessage = "(clsDocItem.LoadItemFromDatabase) Line not found. " & objLine.ErrorMessage
                Return False
            End If

            With objLine
                mstrItemID = .ItemId
                mintReplicaItemSeq = .ReplicaItemSeq
                mintLineNumber = .LineNo
                ' Appending "" turns Nothing into "", so string fields are never Nothing after a
                ' load. The checks elsewhere compare with "".
                mstrDescription = .Description & ""
                mdblQuantity = .Quantity
                mdblPrice = .Price
                mdblOriginalNetPrice = .OriginalNetPrice
                mstrUoMCode = .UomCode & ""
                mstrCustomerItemID = .CustomerItemID & ""
                mstrItemNominal = .Nominal & ""
                mstrItemAccount = .Account & ""
                mstrItem2Account = .L3Account & ""
                mstrNomCurrencyCode = .NominalCurrency & ""
                mstrExtComments = .Comments & ""
                mstrIntComments = .InternalComments & ""
                mstrReference = .Reference & ""
                mstrItemDepartment = .Department & ""
                mdtDeliveryDate = .DeliveryDate
                mstrSubLocation = .StockSublocation & ""
                mdblTradeDiscount = .TradeDiscount
                mstrGenericItemType = .GenericItemType & ""
                mdblMassPerBaseUnit = .MassPerBaseUnit
                mdblCostOfSales = .CostOfSales
                mstrCosPostNominal = .CosPostNominal & ""
                mstrCosPostAccount = .CosPostAccount & ""
                mstrTaxCode = .TaxCode & ""
                mdblTaxRate = .TaxRate
                ' The manual code and rate are set only for lines flagged "Y". Otherwise they are
                ' left as they were. Both take the stored TaxRate, because the stored line keeps a
                ' single rate.
                If .ManualItemVAT = "Y" Then
                    mstrManualTaxCode = .OverrideVatCode & ""
                    mdblManualTaxRate = .TaxRate
                End If
                mstrDynKitItem = .DynKitItem & ""
                mstrFullItemID = .FullItemID & ""
                mstrUserField1 = .UserField1 & ""
                mstrUserField2 = .UserField2 & ""
                mstrUserField3 = .UserField3 & ""
                mstrParentDocumentNumber = .ParentDocumentNo & ""
                mintParentItemSeq = .ParentItemSeq
                mstrComplete = .Complete & ""
                mdblDeliveredQty = .DeliveredQuantity
                mstrStatus = .Status & ""
                ' Left at 0, the VAT is worked out again from the net value when the line is
                ' written, unless the caller keeps it.
                If blnGetVATValue Then mdblVatValue = .VatValue Else mdblVatValue = 0
            End With

            ' Turns the stored status code into a display name for StatusName.
            mstrStatusName = GetStatusName(mstrStatus)
            ' Set only after the copy succeeded, so a failed load does not lock the line against
            ' writing.
            mblnEnquiryOnly = blnEnquiryOnly
            Return True

        Catch ex As Exception
            ' Any exception becomes 2390. In test mode the message is also shown in a message box.
            mintReturnCode = 2390
            mstrErrorMessage = "(clsDocItem.LoadItemFromDatabase) " & ex.Message
            If mdl IsNot Nothing AndAlso mdl.TestMode Then MessageBox.Show(mstrErrorMessage)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Takes unit, tax, nominal, account, department and the other line settings from the line of
    ''' ParentDocumentNumber with the same item (the same replica sequence when there is one, else
    ''' the first). The parent line's sequence is kept as the parent item sequence.
    ''' blnUseOutstandingQty: the quantity becomes the parent's undelivered quantity.
    ''' blnKeepPriceAndDescription: the price and description already set are kept; otherwise the
    ''' parent's net price and description are taken. blnTakeComments and blnTakeSubLocation copy
    ''' those too. False (2210, 2220, 2290) when the parent line cannot be read.
    ''' </summary>
    Public Function SetDataFromParentItem(ByVal blnUseOutstandingQty As Boolean, ByVal blnKeepPriceAndDescription As Boolean,
                                          ByVal blnTakeComments As Boolean, ByVal blnTakeSubLocation As Boolean) As Boolean

        Dim strSQL As String
        Dim blnOK As Boolean = False

        mstrErrorMessage = ""
        mintReturnCode = 2000

        ' This is checked before any connection is opened, so a missing parent costs no database
        ' work.
        If mstrParentDocumentNumber = "" Then
            mintReturnCode = 2210
            mstrErrorMessage = "(clsDocItem.SetDataFromParentItem) No parent document number."
            Return False
        End If

        Dim cnParent As New SqlConnection
        cnParent.ConnectionString = mdl.ConnectString
        cnParent.Open()

        Try
            ' The ORDER BY puts the row with this line's replica sequence first, then the rest by
            ' sequence. With parent sequences 0, 1 and 2, a line at 1 gets row 1; a line at 5 gets
            ' row 0.
            strSQL = "SELECT * FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSQL = strSQL & " WHERE DOCUMENT_NO = @ParentDocumentNo" & vbNewLine
            strSQL = strSQL & " AND ITEM_ID = @ItemId" & vbNewLine
            strSQL = strSQL & " ORDER BY CASE WHEN REPLICA_ITEM_SEQ = @ReplicaItemSeq THEN 0 ELSE 1 END, REPLICA_ITEM_SEQ"

            Dim cmdParent As New SqlCommand(strSQL, cnParent)
            cmdParent.Parameters.AddWithValue("@ParentDocumentNo", mstrParentDocumentNumber)
            ' An item of Nothing is sent as "" rather than as a missing value.
            cmdParent.Parameters.AddWithValue("@ItemId", If(mstrItemID, ""))
            cmdParent.Parameters.AddWithValue("@ReplicaItemSeq", mintReplicaItemSeq)
            Dim daParent As New SqlDataAdapter
            Dim dsParent As New DataSet("dsLookup")
            daParent.SelectCommand = cmdParent
            daParent.Fill(dsParent, "Parent")

            ' No row for the item on the parent gives 2220. blnOK stays False, so the method
            ' returns False after the connection is closed.
            If dsParent.Tables(0).Rows.Count = 0 Then
                mintReturnCode = 2220
                mstrErrorMessage = "(clsDocItem.SetDataFromParentItem) Item " & mstrItemID & " is not on " & mstrParentDocumentNumber & "."
            Else
                With dsParent.Tables(0).Rows(0)
                    ' The sequence of whichever row came first, not necessarily this line's own
                    ' sequence.
                    mintParentItemSeq = .Item("REPLICA_ITEM_SEQ")
                    ' Each field is copied only when the parent column is not null, so a null
                    ' column leaves the value already on this line.
                    If Not .IsNull("UOM_CODE") Then mstrUoMCode = .Item("UOM_CODE")
                    If Not .IsNull("TAX_CODE") Then mstrTaxCode = .Item("TAX_CODE")
                    If Not .IsNull("TAX_RATE") Then mdblTaxRate = .Item("TAX_RATE")
                    If Not .IsNull("NOMINAL") Then mstrItemNominal = .Item("NOMINAL")
                    If Not .IsNull("ACCOUNT") Then mstrItemAccount = .Item("ACCOUNT")
                    If Not .IsNull("L3_ACCOUNT") Then mstrItem2Account = .Item("L3_ACCOUNT")
                    If Not .IsNull("NOMINAL_CURRENCY") Then mstrNomCurrencyCode = .Item("NOMINAL_CURRENCY")
                    If Not .IsNull("DEPARTMENT") Then mstrItemDepartment = .Item("DEPARTMENT")
                    If Not .IsNull("REFERENCE") Then mstrReference = .Item("REFERENCE")
                    If Not .IsNull("DELIVERY_DATE") Then mdtDeliveryDate = .Item("DELIVERY_DATE")
                    If Not .IsNull("TRADE_DISCOUNT") Then mdblTradeDiscount = .Item("TRADE_DISCOUNT")
                    If Not .IsNull("GENERIC_ITEM_TYPE") Then mstrGenericItemType = .Item("GENERIC_ITEM_TYPE")
                    If Not .IsNull("MASS_PER_BASE_UNIT") Then mdblMassPerBaseUnit = .Item("MASS_PER_BASE_UNIT")
                    If Not .IsNull("COST_OF_SALES") Then mdblCostOfSales = .Item("COST_OF_SALES")
                    If Not .IsNull("COS_POST_NOMINAL") Then mstrCosPostNominal = .Item("COS_POST_NOMINAL")
                    If Not .IsNull("COS_POST_ACCOUNT") Then mstrCosPostAccount = .Item("COS_POST_ACCOUNT")
                    If Not .IsNull("DYN_KIT_ITEM") Then mstrDynKitItem = .Item("DYN_KIT_ITEM")
                    ' The parent's original net price is preferred; PRICE is used only when that
                    ' column is null.
                    If Not blnKeepPriceAndDescription Then
                        If Not .IsNull("DESCRIPTION") Then mstrDescription = .Item("DESCRIPTION")
                        If Not .IsNull("ORIGINAL_NET_PRICE") Then
                            mdblPrice = .Item("ORIGINAL_NET_PRICE")
                        ElseIf Not .IsNull("PRICE") Then
                            mdblPrice = .Item("PRICE")
                        End If
                    End If
                    ' IIf evaluates both branches, but reading a null column just returns DBNull,
                    ' and nulls count as 0 in the subtraction.
                    If blnUseOutstandingQty Then
                        ' Undelivered quantity: ordered 10 with 4 delivered gives 6.
                        mdblQuantity = IIf(.IsNull("QUANTITY"), 0, .Item("QUANTITY")) - IIf(.IsNull("DELIVERED_QUANTITY"), 0, .Item("DELIVERED_QUANTITY"))
                    End If
                    If blnTakeComments Then
                        If Not .IsNull("COMMENTS") Then mstrExtComments = .Item("COMMENTS")
                        If Not .IsNull("INTERNAL_COMMENTS") Then mstrIntComments = .Item("INTERNAL_COMMENTS")
                    End If
                    If blnTakeSubLocation Then
                        If Not .IsNull("STOCK_SUBLOCATION") Then mstrSubLocation = .Item("STOCK_SUBLOCATION")
                    End If
                End With
                ' Reached only when a parent row was found and copied without an exception.
                blnOK = True
            End If

            daParent = Nothing
            dsParent = Nothing

        Catch ex As Exception
            ' An exception while querying or copying gives 2290. Fields copied before it stay
            ' changed.
            mintReturnCode = 2290
            mstrErrorMessage = "(clsDocItem.SetDataFromParentItem) " & ex.Message
            If mdl.TestMode Then MessageBox.Show(mstrErrorMessage)
        End Try

        ' The connection is closed both after success and after a handled exception.
        cnParent.Close()

        Return blnOK

    End Function

    ''' <summary>
    ''' Checks the line before it is added: an item and a description are needed (2110, 2120), a
    ''' price too when blnPriceRequired (2130), and with blnCheckItemExists the item must be on
    ''' DSDBA.ITEMS for the company (2140).
    ''' </summary>
    Public Function Validate(ByVal blnPriceRequired As Boolean, ByVal blnCheckItemExists As Boolean) As Boolean

        ' Results come from the return code alone: 2110 to 2140 leave ErrorMessage empty, and only
        ' 2190 fills it.
        mstrErrorMessage = ""
        mintReturnCode = 2000

        ' The checks run in order and stop at the first failure, so a line with neither item nor
        ' description reports only 2110.
        If mstrItemID = "" Then
            mintReturnCode = 2110
            Return False
        End If
        If mstrDescription = "" Then
            mintReturnCode = 2120
            Return False
        End If
        ' Only exactly 0 fails. A negative price passes.
        If blnPriceRequired And mdblPrice = 0 Then
            mintReturnCode = 2130
            Return False
        End If

        ' The database lookup runs only once the cheap field checks have passed.
        If blnCheckItemExists Then
            Dim cnItem As New SqlConnection
            cnItem.ConnectionString = mdl.ConnectString
            cnItem.Open()
            Try
                Dim cmdItem As New SqlCommand("SELECT COUNT(*) FROM DSDBA.ITEMS WHERE COMPANY = @Company AND ITEM_ID = @ItemId", cnItem)
                cmdItem.Parameters.AddWithValue("@Company", If(mstrCompany, mdl.CompanyCode & ""))
                cmdItem.Parameters.AddWithValue("@ItemId", mstrItemID)
                ' With Option Strict Off, the object returned by the count is compared with 0 by
                ' late binding.
                If cmdItem.ExecuteScalar() = 0 Then
                    mintReturnCode = 2140
                End If
            Catch ex As Exception
                ' A failed lookup gives 2190, which also makes Validate return False below.
                mintReturnCode = 2190
                mstrErrorMessage = "(clsDocItem.Validate) " & ex.Message
            End Try
            cnItem.Close()
            ' Both 2140 and 2190 end here with False.
            If mintReturnCode <> 2000 Then Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Writes the line to the document (Company, DocumentType, DocumentNumber and the currency
    ''' values set from the inserted header). Values are quantity × price less trade discount, in
    ''' document currency, converted to home currency by DocExchangeRate (1 when unset) and to
    ''' account currency by AccExchangeRate, rounded to RoundValuesDP places (2 when unset). VAT is
    ''' worked out at the manual tax rate when one is set, else at TaxRate; with blnNoVAT the line
    ''' carries no VAT, with blnKeepVATValue the VatValue already set is kept. An unset delivery
    ''' date becomes dtDocumentDate. A replica sequence of 0 takes the next free one for the item.
    ''' ReturnCode 2000 when written.
    ''' </summary>
    Public Sub AddItemToTheDocument(ByVal dtDocumentDate As Date, ByVal blnNoVAT As Boolean, ByVal blnKeepVATValue As Boolean)

        Dim objLine As clsTaltavelDocumentItem
        Dim intDP As Integer
        Dim dblDocRate As Double
        Dim dblAccRate As Double
        Dim dblDocNet As Double
        Dim dblHomeNet As Double
        Dim dblTaxRate As Double
        Dim dblDocVAT As Double

        mstrErrorMessage = ""
        mintReturnCode = 2000

        ' An enquiry-only line is refused before any value is computed or any field changed.
        If mblnEnquiryOnly Then
            mintReturnCode = 2010
            Exit Sub
        End If
        ' Without a document number there is nothing to attach the line to, so the method stops
        ' with 2410.
        If mstrDocumentNumber = "" Then
            mintReturnCode = 2410
            Exit Sub
        End If

        Try
            ' Option Strict Off lets the object returned by IIf go straight into the numeric
            ' locals.
            intDP = IIf(mintRoundValuesDP > 0, mintRoundValuesDP, 2)
            dblDocRate = IIf(mdblDocExchangeRate <> 0, mdblDocExchangeRate, 1)
            dblAccRate = IIf(mdblAccExchangeRate <> 0, mdblAccExchangeRate, 1)
            ' This rate drives both VAT figures below and is the rate written to the line.
            If mstrManualTaxCode <> "" Then dblTaxRate = mdblManualTaxRate Else dblTaxRate = mdblTaxRate

            ' For example 3 × 10.00 less 10% gives 27.00; at a rate of 1.5 that is 18.00 in home currency.
            dblDocNet = Math.Round(mdblQuantity * mdblPrice * (1 - mdblTradeDiscount / 100), intDP, MidpointRounding.AwayFromZero)
            dblHomeNet = Math.Round(dblDocNet / dblDocRate, intDP, MidpointRounding.AwayFromZero)

            ' With a 20% rate, a home net of 18.00 gives VatValue 3.60 and a document net of 27.00
            ' gives document VAT 5.40. Both are rounded to 2 places.
            If blnNoVAT Then
                mdblVatValue = 0
                dblDocVAT = 0
            ElseIf blnKeepVATValue Then
                ' The home VAT set by the caller is kept and turned into document currency: 3.60 ×
                ' 1.5 = 5.40.
                dblDocVAT = Math.Round(mdblVatValue * dblDocRate, 2, MidpointRounding.AwayFromZero)
            Else
                mdblVatValue = Math.Round(dblHomeNet * dblTaxRate / 100, 2, MidpointRounding.AwayFromZero)
                dblDocVAT = Math.Round(dblDocNet * dblTaxRate / 100, 2, MidpointRounding.AwayFromZero)
            End If

            ' The literal is the default Date value, so an unset delivery date takes the document
            ' date.
            If mdtDeliveryDate = #12:00:00 AM# Then mdtDeliveryDate = dtDocumentDate
            ' GetNextReplicaItemSeq reads the stored lines on its own connection before the save,
            ' so the new line sorts after the item's existing lines.
            If mintReplicaItemSeq = 0 Then mintReplicaItemSeq = GetNextReplicaItemSeq()
            ' These defaults fill only blanks, so a status and completion flag brought in by a
            ' load are written back unchanged.
            If mstrStatus = "" Then mstrStatus = "B"
            If mstrComplete = "" Then mstrComplete = "N"

            objLine = New clsTaltavelDocumentItem
            With objLine
                .ConnectString = mdl.ConnectString
                .Company = mstrCompany
                .DocumentNo = mstrDocumentNumber
                .ItemId = mstrItemID
                .ReplicaItemSeq = mintReplicaItemSeq
                .LineNo = mintLineNumber
                .Description = mstrDescription
                .Status = mstrStatus
                .Complete = mstrComplete
                .Quantity = mdblQuantity
                ' The outstanding quantity is written as the full quantity.
                .OutstandingQty = mdblQuantity
                ' The stored price is in home currency: 10.00 at a rate of 1.5 gives 6.67. The
                ' entered price goes into DocumentPrice unchanged.
                .Price = Math.Round(mdblPrice / dblDocRate, intDP, MidpointRounding.AwayFromZero)
                .DocumentPrice = mdblPrice
                .OriginalNetPrice = IIf(mdblOriginalNetPrice <> 0, mdblOriginalNetPrice, mdblPrice)
                .HomeNetValue = dblHomeNet
                .DocumentNetValue = dblDocNet
                ' Account value = home net × account rate, for example 18.00 × 2 = 36.00. The
                ' nominal value on the next line keeps the home net.
                .AccountNetValue = Math.Round(dblHomeNet * dblAccRate, intDP, MidpointRounding.AwayFromZero)
                .NominalNetValue = dblHomeNet
                .VatValue = mdblVatValue
                .DocumentVatValue = dblDocVAT
                ' The manual code fills both tax code fields and sets the "Y" flag, which is what
                ' LoadItemFromDatabase checks to restore it.
                If mstrManualTaxCode <> "" Then
                    .TaxCode = mstrManualTaxCode
                    .OverrideVatCode = mstrManualTaxCode
                    .ManualItemVAT = "Y"
                Else
                    .TaxCode = mstrTaxCode
                End If
                .TaxRate = dblTaxRate
                .UomCode = mstrUoMCode
                .CustomerItemID = mstrCustomerItemID
                .Nominal = mstrItemNominal
                .Account = mstrItemAccount
                .L3Account = mstrItem2Account
                .NominalCurrency = mstrNomCurrencyCode
                .Comments = mstrExtComments
                .InternalComments = mstrIntComments
                .Reference = mstrReference
                .Department = mstrItemDepartment
                .DeliveryDate = mdtDeliveryDate
                .StockSublocation = mstrSubLocation
                .TradeDiscount = mdblTradeDiscount
                .GenericItemType = mstrGenericItemType
                .MassPerBaseUnit = mdblMassPerBaseUnit
                ' Total mass for the line, for example 0.5 per unit × 3 = 1.5.
                .Mass = mdblMassPerBaseUnit * mdblQuantity
                .CostOfSales = mdblCostOfSales
                .CosPostNominal = mstrCosPostNominal
                .CosPostAccount = mstrCosPostAccount
                .DynKitItem = mstrDynKitItem
                .FullItemID = mstrFullItemID
                .UserField1 = mstrUserField1
                .UserField2 = mstrUserField2
                .UserField3 = mstrUserField3
                .ParentDocumentNo = mstrParentDocumentNumber
                .ParentItemSeq = mintParentItemSeq
            End With

            ' A refused save gives 2420 with the line object's message. An exception anywhere
            ' above gives 2490.
            If Not objLine.Save() Then
                mintReturnCode = 2420
                mstrErrorMessage = "(clsDocItem.AddItemToTheDocument) " & objLine.ErrorMessage
            End If

        Catch ex As Exception
            mintReturnCode = 2490
            mstrErrorMessage = "(clsDocItem.AddItemToTheDocument) " & ex.Message
            If mdl.TestMode Then MessageBox.Show(mstrErrorMessage)
        End Try

    End Sub

    ''' <summary>
    ''' 0 for the first line of an item on the document, then one more than the highest stored.
    ''' </summary>
    Private Function GetNextReplicaItemSeq() As Integer
        ' Kept as Object because MAX over no rows returns a database null rather than a number.
        Dim objSeq As Object
        Dim cnSeq As New SqlConnection
        cnSeq.ConnectionString = mdl.ConnectString
        cnSeq.Open()
        Try
            ' One more than the highest stored sequence: stored 0 and 3 give 4. Gaps below the
            ' highest are not reused.
            Dim cmdSeq As New SqlCommand("SELECT MAX(REPLICA_ITEM_SEQ) + 1 FROM DSDBA.DOCUMENT_ITEMS WHERE COMPANY = @Company AND DOCUMENT_NO = @DocumentNo AND ITEM_ID = @ItemId", cnSeq)
            cmdSeq.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmdSeq.Parameters.AddWithValue("@DocumentNo", mstrDocumentNumber)
            cmdSeq.Parameters.AddWithValue("@ItemId", If(mstrItemID, ""))
            objSeq = cmdSeq.ExecuteScalar()
        Finally
            cnSeq.Close()
        End Try
        ' No stored line for the item yields DBNull here.
        If objSeq Is Nothing OrElse IsDBNull(objSeq) Then Return 0
        Return CInt(objSeq)
    End Function

    ''' <summary>
    ''' Maps a code back to a name by asking the lookup for each known name's code and returning the
    ''' first name that matches. A code no name maps to is returned as it stands.
    ''' </summary>
    Private Function GetStatusName(ByVal strStatus As String) As String
        For Each strName As String In mstrStatusNames
            If clsTaltavelLookups.GetItemStatusCodeFromName(strName, True) = strStatus Then Return strName
        Next
        Return strStatus
    End Function

    Public Property ItemID() As String
        Get
            ItemID = mstrItemID
        End Get
        Set(ByVal Value As String)
            mstrItemID = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 at write time means the next free sequence for the item is taken.
    ''' </summary>
    Public Property ReplicaItemSeq() As Integer
        Get
            ReplicaItemSeq = mintReplicaItemSeq
        End Get
        Set(ByVal Value As Integer)
            mintReplicaItemSeq = Value
        End Set
    End Property

    Public Property Key() As String
        Get
            Key = mstrKey
        End Get
        Set(ByVal Value As String)
            mstrKey = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property Quantity() As Double
        Get
            Quantity = mdblQuantity
        End Get
        Set(ByVal Value As Double)
            mdblQuantity = Value
        End Set
    End Property

    ''' <summary>
    ''' Document currency. The home-currency price is worked out only when the line is written.
    ''' </summary>
    Public Property Price() As Double
        Get
            Price = mdblPrice
        End Get
        Set(ByVal Value As Double)
            mdblPrice = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 means the written value falls back to Price.
    ''' </summary>
    Public Property OriginalNetPrice() As Double
        Get
            OriginalNetPrice = mdblOriginalNetPrice
        End Get
        Set(ByVal Value As Double)
            mdblOriginalNetPrice = Value
        End Set
    End Property

    Public Property UoMCode() As String
        Get
            UoMCode = mstrUoMCode
        End Get
        Set(ByVal Value As String)
            mstrUoMCode = Value
        End Set
    End Property

    Public Property CustomerItemID() As String
        Get
            CustomerItemID = mstrCustomerItemID
        End Get
        Set(ByVal Value As String)
            mstrCustomerItemID = Value
        End Set
    End Property

    Public Property ItemNominal() As String
        Get
            ItemNominal = mstrItemNominal
        End Get
        Set(ByVal Value As String)
            mstrItemNominal = Value
        End Set
    End Property

    Public Property ItemAccount() As String
        Get
            ItemAccount = mstrItemAccount
        End Get
        Set(ByVal Value As String)
            mstrItemAccount = Value
        End Set
    End Property

    Public Property Item2Account() As String
        Get
            Item2Account = mstrItem2Account
        End Get
        Set(ByVal Value As String)
            mstrItem2Account = Value
        End Set
    End Property

    Public Property NomCurrencyCode() As String
        Get
            NomCurrencyCode = mstrNomCurrencyCode
        End Get
        Set(ByVal Value As String)
            mstrNomCurrencyCode = Value
        End Set
    End Property

    Public Property ExtComments() As String
        Get
            ExtComments = mstrExtComments
        End Get
        Set(ByVal Value As String)
            mstrExtComments = Value
        End Set
    End Property

    Public Property IntComments() As String
        Get
            IntComments = mstrIntComments
        End Get
        Set(ByVal Value As String)
            mstrIntComments = Value
        End Set
    End Property

    Public Property Reference() As String
        Get
            Reference = mstrReference
        End Get
        Set(ByVal Value As String)
            mstrReference = Value
        End Set
    End Property

    Public Property ItemDepartment() As String
        Get
            ItemDepartment = mstrItemDepartment
        End Get
        Set(ByVal Value As String)
            mstrItemDepartment = Value
        End Set
    End Property

    ''' <summary>
    ''' Leave unset to take the document date when written.
    ''' </summary>
    Public Property DeliveryDate() As Date
        Get
            DeliveryDate = mdtDeliveryDate
        End Get
        Set(ByVal Value As Date)
            mdtDeliveryDate = Value
        End Set
    End Property

    Public Property SubLocation() As String
        Get
            SubLocation = mstrSubLocation
        End Get
        Set(ByVal Value As String)
            mstrSubLocation = Value
        End Set
    End Property

    ''' <summary>
    ''' A percentage, applied before any currency conversion.
    ''' </summary>
    Public Property TradeDiscount() As Double
        Get
            TradeDiscount = mdblTradeDiscount
        End Get
        Set(ByVal Value As Double)
            mdblTradeDiscount = Value
        End Set
    End Property

    Public Property GenericItemType() As String
        Get
            GenericItemType = mstrGenericItemType
        End Get
        Set(ByVal Value As String)
            mstrGenericItemType = Value
        End Set
    End Property

    ''' <summary>
    ''' Multiplied by Quantity to give the line's mass when written.
    ''' </summary>
    Public Property MassPerBaseUnit() As Double
        Get
            MassPerBaseUnit = mdblMassPerBaseUnit
        End Get
        Set(ByVal Value As Double)
            mdblMassPerBaseUnit = Value
        End Set
    End Property

    Public Property CostOfSales() As Double
        Get
            CostOfSales = mdblCostOfSales
        End Get
        Set(ByVal Value As Double)
            mdblCostOfSales = Value
        End Set
    End Property

    Public Property CosPostNominal() As String
        Get
            CosPostNominal = mstrCosPostNominal
        End Get
        Set(ByVal Value As String)
            mstrCosPostNominal = Value
        End Set
    End Property

    Public Property CosPostAccount() As String
        Get
            CosPostAccount = mstrCosPostAccount
        End Get
        Set(ByVal Value As String)
            mstrCosPostAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Home-currency VAT. Set it before AddItemToTheDocument when the VAT value is to be kept. A
    ''' write that works the VAT out replaces it.
    ''' </summary>
    Public Property VatValue() As Double
        Get
            VatValue = mdblVatValue
        End Get
        Set(ByVal Value As Double)
            mdblVatValue = Value
        End Set
    End Property

    Public Property TaxCode() As String
        Get
            TaxCode = mstrTaxCode
        End Get
        Set(ByVal Value As String)
            mstrTaxCode = Value
        End Set
    End Property

    Public Property TaxRate() As Double
        Get
            TaxRate = mdblTaxRate
        End Get
        Set(ByVal Value As Double)
            mdblTaxRate = Value
        End Set
    End Property

    ''' <summary>
    ''' Setting a non-empty code makes ManualTaxRate the rate used on the next write.
    ''' </summary>
    Public Property ManualTaxCode() As String
        Get
            ManualTaxCode = mstrManualTaxCode
        End Get
        Set(ByVal Value As String)
            mstrManualTaxCode = Value
        End Set
    End Property

    Public Property ManualTaxRate() As Double
        Get
            ManualTaxRate = mdblManualTaxRate
        End Get
        Set(ByVal Value As Double)
            mdblManualTaxRate = Value
        End Set
    End Property

    Public Property DynKitItem() As String
        Get
            DynKitItem = mstrDynKitItem
        End Get
        Set(ByVal Value As String)
            mstrDynKitItem = Value
        End Set
    End Property

    Public Property FullItemID() As String
        Get
            FullItemID = mstrFullItemID
        End Get
        Set(ByVal Value As String)
            mstrFullItemID = Value
        End Set
    End Property

    Public Property UserField1() As String
        Get
            UserField1 = mstrUserField1
        End Get
        Set(ByVal Value As String)
            mstrUserField1 = Value
        End Set
    End Property

    Public Property UserField2() As String
        Get
            UserField2 = mstrUserField2
        End Get
        Set(ByVal Value As String)
            mstrUserField2 = Value
        End Set
    End Property

    Public Property UserField3() As String
        Get
            UserField3 = mstrUserField3
        End Get
        Set(ByVal Value As String)
            mstrUserField3 = Value
        End Set
    End Property

    ''' <summary>
    ''' Must be set before any method that touches the database.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    ''' <summary>
    ''' Filled by a load and written back as it stands. It does not choose the line for a load; the
    ''' line-number argument does.
    ''' </summary>
    Public Property LineNumber() As Integer
        Get
            LineNumber = mintLineNumber
        End Get
        Set(ByVal Value As Integer)
            mintLineNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' When Nothing, Validate looks the item up under the logon's company code.
    ''' </summary>
    Public Property Company() As String
        Get
            Company = mstrCompany
        End Get
        Set(ByVal Value As String)
            mstrCompany = Value
        End Set
    End Property

    Public Property DocumentType() As String
        Get
            DocumentType = mstrDocumentType
        End Get
        Set(ByVal Value As String)
            mstrDocumentType = Value
        End Set
    End Property

    ''' <summary>
    ''' AddItemToTheDocument refuses an empty value with 2410.
    ''' </summary>
    Public Property DocumentNumber() As String
        Get
            DocumentNumber = mstrDocumentNumber
        End Get
        Set(ByVal Value As String)
            mstrDocumentNumber = Value
        End Set
    End Property

    Public Property DocCurrencyCode() As String
        Get
            DocCurrencyCode = mstrDocCurrencyCode
        End Get
        Set(ByVal Value As String)
            mstrDocCurrencyCode = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 is treated as 1, so no rate means prices and values are written unconverted.
    ''' </summary>
    Public Property DocExchangeRate() As Double
        Get
            DocExchangeRate = mdblDocExchangeRate
        End Get
        Set(ByVal Value As Double)
            mdblDocExchangeRate = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 is treated as 1, so the account value then equals the home value.
    ''' </summary>
    Public Property AccExchangeRate() As Double
        Get
            AccExchangeRate = mdblAccExchangeRate
        End Get
        Set(ByVal Value As Double)
            mdblAccExchangeRate = Value
        End Set
    End Property

    ''' <summary>
    ''' 0 or less means 2 places when values are written.
    ''' </summary>
    Public Property RoundValuesDP() As Integer
        Get
            RoundValuesDP = mintRoundValuesDP
        End Get
        Set(ByVal Value As Integer)
            mintRoundValuesDP = Value
        End Set
    End Property

    ''' <summary>
    ''' Set this, or load a line that has one, before calling SetDataFromParentItem.
    ''' </summary>
    Public Property ParentDocumentNumber() As String
        Get
            ParentDocumentNumber = mstrParentDocumentNumber
        End Get
        Set(ByVal Value As String)
            mstrParentDocumentNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' 2000 means the last call succeeded. Codes follow the 2xxx scheme of the method that set
    ''' them.
    ''' </summary>
    Public ReadOnly Property ReturnCode() As Short
        Get
            ReturnCode = mintReturnCode
        End Get
    End Property

    Public ReadOnly Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
    End Property

    ''' <summary>
    ''' Comes from a load, or is defaulted to "N" by a write when empty.
    ''' </summary>
    Public ReadOnly Property Complete() As String
        Get
            Complete = mstrComplete
        End Get
    End Property

    ''' <summary>
    ''' Known only after a load; a new line keeps 0.
    ''' </summary>
    Public ReadOnly Property DeliveredQty() As Double
        Get
            DeliveredQty = mdblDeliveredQty
        End Get
    End Property

    ''' <summary>
    ''' The stored status code. An empty one is defaulted to "B" when the line is written.
    ''' </summary>
    Public ReadOnly Property Status() As String
        Get
            Status = mstrStatus
        End Get
    End Property

    ''' <summary>
    ''' Filled only by LoadItemFromDatabase. It is the raw code when no known name matches.
    ''' </summary>
    Public ReadOnly Property StatusName() As String
        Get
            StatusName = mstrStatusName
        End Get
    End Property
End Class
