' Copies an existing document and its lines into a new document for the logged-on company. Header
' and item rows are read from DSDBA.DOCUMENTS and DSDBA.DOCUMENT_ITEMS over one open connection,
' and a clsDocument is created from a prototype or template and filled from those rows. The
' document and each of its items must validate before Insert writes the header. Each item is then
' added under the new number, and element and component rows are copied straight across in SQL.
' Afterwards the header is updated from its items, PO and RQ documents are registered with buyers,
' and item attributes are copied. Failures show a message box and jump to one exit label, which
' closes the connection and returns either the new document number or an empty string.
Option Strict Off
Option Explicit On

Imports FenbeNix.Net
Imports System.Data.SqlClient
Imports System.Windows.Forms

''' <summary>
''' Holds only a shared function, so callers use it without creating an instance.
''' </summary>
Public Class clsManageDocument
	
       ''' <summary>
       ''' Returns the new DocumentNumber, or "" when any step fails. intError is passed ByRef and
       ''' carries a return code back to the caller. A shtNewPrototype above zero wins over
       ''' strNewTemplate, and the source's own PROTOTYPE_NO is used only when neither is given.
       ''' intLeadTimeOnCopiedOrders is a count of days and is used only for SO and PO delivery
       ''' dates.
       ''' </summary>
       Public Shared Function CopyDocument(ByVal gdl As clsDatabaseLogon, ByRef intError As Short, _
                                    ByVal strTaltavelDoc As String, Optional ByVal shtNewPrototype As Short = 0, _
                                    Optional ByVal strNewTemplate As String = "", Optional ByVal blnSameDocDate As Boolean = False, _
                                    Optional ByVal blnUseReplacementItems As Boolean = False, Optional ByVal blnCreditingInvoice As Boolean = False, _
                                    Optional ByVal intLeadTimeOnCopiedOrders As Integer = 7) As String
           Dim strFunctionReturn As String = ""
           Dim strSQL As String
           Dim dbConnection As New SqlConnection
           Dim dcRetrieveDocument As New clsDocument(Nothing, "")
           Dim dcRetrieveItem As clsDocItem
           Dim dcRetrieveAccAdd As clsAddress
           Dim shtCount As Short
           Dim shtItemCount As Short
           Dim intDaysBeforeDueDate As Integer = 0
           Dim strDocType As String = ""
           Dim dblVatRate As Double = 0.0
           Dim blnOverrideVatCode As Boolean

           ' intError starts at 1000 and is overwritten with the document's ReturnCode only on
           ' some exit paths, so a caller cannot rely on it alone to tell success from failure.
           intError = 1000

           ' Every query and insert below shares this one connection, and it is closed at
           ' closeandexit.
           dbConnection.ConnectionString = gdl.ConnectString
           dbConnection.Open()

           strSQL = "SELECT * FROM DSDBA.DOCUMENTS"
           strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo"
           strSQL = strSQL & " AND COMPANY = @Company"
           Dim dcLookupDocument As New SqlCommand(strSQL, dbConnection)
           ' The If(x, "") form passes an empty string rather than Nothing, so the parameter
           ' always has a value.
           dcLookupDocument.Parameters.AddWithValue("@DocumentNo", If(strTaltavelDoc, ""))
           dcLookupDocument.Parameters.AddWithValue("@Company", If(gdl.CompanyCode, ""))
           Dim dscLookupDocumentAdapter As New SqlDataAdapter
           Dim dstLookupDocument As New DataSet("dsLookupDocument")
           dscLookupDocumentAdapter.SelectCommand = dcLookupDocument
           dscLookupDocumentAdapter.Fill(dstLookupDocument, "LookupDocument")
           Dim dscLookupItemsAdapter As New SqlDataAdapter
           Dim dstLookupItems As New DataSet("dsLookupItems")
           Dim myCmd As SqlCommand
           ' Rows(0) assumes the document number and company match a row, and all unqualified
           ' .Item and .IsNull calls below read this source header row.
           With dstLookupDocument.Tables(0).Rows(0)

               strDocType = .Item("DOCUMENT_TYPE")

               strSQL = "SELECT * FROM DSDBA.DOCUMENT_ITEMS"
               strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo"
               strSQL = strSQL & " AND COMPANY = @Company"
               ' The ordering fixes the sequence in which lines are added, and the loop index
               ' later becomes the new line number.
               strSQL = strSQL & " ORDER BY LINE_NO, ITEM_ID, REPLICA_ITEM_SEQ"
               Dim dcLookupItems As New SqlCommand(strSQL, dbConnection)
               dcLookupItems.Parameters.AddWithValue("@DocumentNo", If(strTaltavelDoc, ""))
               dcLookupItems.Parameters.AddWithValue("@Company", If(gdl.CompanyCode, ""))
               Dim drLookupItems As DataRow
               dscLookupItemsAdapter.SelectCommand = dcLookupItems
               dscLookupItemsAdapter.Fill(dstLookupItems, "LookupItems")

               dcRetrieveDocument.DatabaseLogon = gdl
               dcRetrieveDocument.CreateUser = gdl.UserName

               ' Prototype number first, then template name with -1 as the prototype, otherwise
               ' the source document's prototype.
               If shtNewPrototype > 0 Then
                   dcRetrieveDocument.CreateNew(blnUseReplacementItems, shtNewPrototype)
               ElseIf strNewTemplate <> "" Then
                   dcRetrieveDocument.CreateNew(blnUseReplacementItems, -1, strNewTemplate)
               Else
                   dcRetrieveDocument.CreateNew(blnUseReplacementItems, .Item("PROTOTYPE_NO"))
               End If
               ' 1000 is the success code for document operations throughout this function. At
               ' this point nothing has been written to the database yet.
               If dcRetrieveDocument.ReturnCode <> 1000 Then
                   MessageBox.Show("Failed to create a new " & gstrShortTitle & " document!" & vbNewLine & _
                                    "Please quote error code " & dcRetrieveDocument.ReturnCode & ".", _
                                    gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                   GoTo closeandexit
               End If

               dcRetrieveDocument.ImportingFromFile = False
               dcRetrieveDocument.InsertAsAuthorised = False
               dcRetrieveDocument.OriginatingProgram = gdl.AppAndVersion(4)
               dcRetrieveDocument.OriginatingScreen = "COPY"
               ' The source date is kept only when blnSameDocDate is set and ssDateIsInTheFuture
               ' accepts it. In every other case the copy is dated today.
               If blnSameDocDate = True Then
                   If ssDateIsInTheFuture(.Item("DOCUMENT_DATE")) Then
                       dcRetrieveDocument.DocumentDate = CDate(.Item("DOCUMENT_DATE"))
                   Else
                       dcRetrieveDocument.DocumentDate = Date.Today
                   End If
               Else
                   dcRetrieveDocument.DocumentDate = Date.Today
               End If

               If .IsNull("DUE_DATE") = False Then
                   ' The whole-day gap between the source document date and due date, kept from
                   ' the new document date. For example, 1 March to 31 March gives 30 days.
                   intDaysBeforeDueDate = DateDiff(DateInterval.Day, .Item("DOCUMENT_DATE"), .Item("DUE_DATE"))
                   ' The gap is applied to the new document date chosen above. A 30-day gap with a
                   ' new date of 10 June gives 10 July. When DUE_DATE is null, DueDate keeps
                   ' whatever CreateNew gave it.
                   dcRetrieveDocument.DueDate = DateAdd(DateInterval.Day, intDaysBeforeDueDate, dcRetrieveDocument.DocumentDate)
               End If

               ' Order types count the lead time from today rather than from the document date.
               ' With the default of 7 and today at 1 May, the delivery date is 8 May.
               If strDocType = "SO" OrElse strDocType = "PO" Then
                   dcRetrieveDocument.DeliveryDate = DateAdd(DateInterval.Day, intLeadTimeOnCopiedOrders, Date.Today)
               Else
                   dcRetrieveDocument.DeliveryDate = Date.Today

               End If

               ' These three columns, like DOCUMENT_CURRENCY below, are read without a null check,
               ' so the source row must hold values for them.
               dcRetrieveDocument.Ledger = .Item("LEDGER")
               dcRetrieveDocument.Account = .Item("ACCOUNT")
               dcRetrieveDocument.AccountTitle = .Item("ACCOUNT_TITLE")

               dcRetrieveAccAdd = New clsAddress
               ' This is called once Ledger and Account are set. DocAddress is then replaced with
               ' the address built here from the source row's own columns.
               dcRetrieveDocument.PopulateAccountAddress()
               ' A null column leaves that clsAddress property at its default rather than clearing
               ' it.
               If .IsNull("ADDRESS_NAME") = False Then dcRetrieveAccAdd.AddressName = .Item("ADDRESS_NAME")
               If .IsNull("ADDRESS1") = False Then dcRetrieveAccAdd.Address1 = .Item("ADDRESS1")
               If .IsNull("ADDRESS2") = False Then dcRetrieveAccAdd.Address2 = .Item("ADDRESS2")
               If .IsNull("ADDRESS3") = False Then dcRetrieveAccAdd.Address3 = .Item("ADDRESS3")
               If .IsNull("POST_TOWN") = False Then dcRetrieveAccAdd.PostTown = .Item("POST_TOWN")
               If .IsNull("POST_CODE") = False Then dcRetrieveAccAdd.Postcode = .Item("POST_CODE")
               If .IsNull("COUNTY") = False Then dcRetrieveAccAdd.County = .Item("COUNTY")
               If .IsNull("COUNTRY") = False Then dcRetrieveAccAdd.Country = .Item("COUNTRY")
               dcRetrieveDocument.DocAddress = dcRetrieveAccAdd
               ' A new clsAddress is made for each address, so the document, delivery and invoice
               ' addresses never share one object.
               dcRetrieveAccAdd = New clsAddress
               If .IsNull("DELY_ADDRESS_NAME") = False Then dcRetrieveAccAdd.AddressName = .Item("DELY_ADDRESS_NAME")
               If .IsNull("DELY_ADDRESS1") = False Then dcRetrieveAccAdd.Address1 = .Item("DELY_ADDRESS1")
               If .IsNull("DELY_ADDRESS2") = False Then dcRetrieveAccAdd.Address2 = .Item("DELY_ADDRESS2")
               If .IsNull("DELY_ADDRESS3") = False Then dcRetrieveAccAdd.Address3 = .Item("DELY_ADDRESS3")
               If .IsNull("DELY_POST_TOWN") = False Then dcRetrieveAccAdd.PostTown = .Item("DELY_POST_TOWN")
               If .IsNull("DELY_POST_CODE") = False Then dcRetrieveAccAdd.Postcode = .Item("DELY_POST_CODE")
               If .IsNull("DELY_COUNTY") = False Then dcRetrieveAccAdd.County = .Item("DELY_COUNTY")
               If .IsNull("DELY_COUNTRY") = False Then dcRetrieveAccAdd.Country = .Item("DELY_COUNTRY")
               dcRetrieveDocument.DelAddress = dcRetrieveAccAdd
               If .IsNull("DELY_ADDRESS_ID") = False Then dcRetrieveDocument.DelAddressID = .Item("DELY_ADDRESS_ID")

               dcRetrieveAccAdd = New clsAddress
               If .IsNull("INV_ADDRESS_NAME") = False Then dcRetrieveAccAdd.AddressName = .Item("INV_ADDRESS_NAME")
               If .IsNull("INV_ADDRESS1") = False Then dcRetrieveAccAdd.Address1 = .Item("INV_ADDRESS1")
               If .IsNull("INV_ADDRESS2") = False Then dcRetrieveAccAdd.Address2 = .Item("INV_ADDRESS2")
               If .IsNull("INV_ADDRESS3") = False Then dcRetrieveAccAdd.Address3 = .Item("INV_ADDRESS3")
               If .IsNull("INV_POST_TOWN") = False Then dcRetrieveAccAdd.PostTown = .Item("INV_POST_TOWN")
               If .IsNull("INV_POST_CODE") = False Then dcRetrieveAccAdd.Postcode = .Item("INV_POST_CODE")
               If .IsNull("INV_COUNTY") = False Then dcRetrieveAccAdd.County = .Item("INV_COUNTY")
               If .IsNull("INV_COUNTRY") = False Then dcRetrieveAccAdd.Country = .Item("INV_COUNTRY")
               dcRetrieveDocument.InvAddress = dcRetrieveAccAdd
               If .IsNull("INV_ADDRESS_ID") = False Then dcRetrieveDocument.InvAddressID = .Item("INV_ADDRESS_ID")

               dcRetrieveDocument.DocCurrencyCode = .Item("DOCUMENT_CURRENCY")

               If .IsNull("NOMINAL_CURRENCY") = False Then dcRetrieveDocument.NomCurrencyCode = .Item("NOMINAL_CURRENCY")
               If .IsNull("ACCOUNT_CURRENCY") = False Then dcRetrieveDocument.AccCurrencyCode = .Item("ACCOUNT_CURRENCY")
               If .IsNull("DOCUMENT_EXCH_RATE") = False Then dcRetrieveDocument.DocExchangeRate = .Item("DOCUMENT_EXCH_RATE")
               If .IsNull("NOMINAL_EXCH_RATE") = False Then dcRetrieveDocument.NomExchangeRate = .Item("NOMINAL_EXCH_RATE")
               If .IsNull("ACCOUNT_EXCH_RATE") = False Then dcRetrieveDocument.AccExchangeRate = .Item("ACCOUNT_EXCH_RATE")
               If .IsNull("DEPARTMENT") = False Then dcRetrieveDocument.Department = .Item("DEPARTMENT")
               If .IsNull("DIVISION") = False Then dcRetrieveDocument.Division = .Item("DIVISION")

               ' The document reference is blanked on PO and SO copies when the matching gcPXSS
               ' flag is set. For every other type it is copied whenever it is present.
               If strDocType = "PO" Then
                   If gcPXSS.ClearRefOnCopyPO = True Then
                       dcRetrieveDocument.DocumentReference = ""
                   Else
                       If .IsNull("REFERENCE") = False Then dcRetrieveDocument.DocumentReference = .Item("REFERENCE")
                   End If
               ElseIf strDocType = "SO" Then
                   If gcPXSS.ClearRefOnCopySO = True Then
                       dcRetrieveDocument.DocumentReference = ""
                   Else
                       If .IsNull("REFERENCE") = False Then dcRetrieveDocument.DocumentReference = .Item("REFERENCE")
                   End If
               Else
                   If .IsNull("REFERENCE") = False Then dcRetrieveDocument.DocumentReference = .Item("REFERENCE")
               End If
               If .IsNull("REFERENCE_1") = False Then dcRetrieveDocument.Reference1 = .Item("REFERENCE_1")
               If .IsNull("REFERENCE_2") = False Then dcRetrieveDocument.Reference2 = .Item("REFERENCE_2")
               If .IsNull("REFERENCE_3") = False Then dcRetrieveDocument.Reference3 = .Item("REFERENCE_3")
               If .IsNull("REFERENCE_4") = False Then dcRetrieveDocument.Reference4 = .Item("REFERENCE_4")
               If .IsNull("REFERENCE_5") = False Then dcRetrieveDocument.Reference5 = .Item("REFERENCE_5")
               If .IsNull("REFERENCE_6") = False Then dcRetrieveDocument.Reference6 = .Item("REFERENCE_6")
               If .IsNull("DELIVERY_REFERENCE") = False Then dcRetrieveDocument.DeliveryReference = .Item("DELIVERY_REFERENCE")
               If .IsNull("COMMENTS") = False Then dcRetrieveDocument.ExtComments = .Item("COMMENTS")
               If .IsNull("INTERNAL_COMMENTS") = False Then dcRetrieveDocument.IntComments = .Item("INTERNAL_COMMENTS")
               ' Any exception from these optional header fields is swallowed, so the copy
               ' continues without them.
               Try
                   If .IsNull("COLLECTION_REFERENCE") = False Then dcRetrieveDocument.CollectionReference = .Item("COLLECTION_REFERENCE")
                   If .IsNull("PARENT_ORDER_NO") = False Then dcRetrieveDocument.ParentOrderNo = .Item("PARENT_ORDER_NO")
               Catch ex As Exception

               End Try
               Try
                   ' The status fields are blanked rather than copied, and any failure to set them
                   ' is ignored.
                   dcRetrieveDocument.eStatusImport = ""
                   dcRetrieveDocument.eStatusReview = ""
               Catch ex As Exception

               End Try
               Try
                   If .IsNull("PAYMENT_TERM_CODE") = False Then dcRetrieveDocument.PaymentTermCode = .Item("PAYMENT_TERM_CODE")
               Catch ex As Exception

               End Try
               If .IsNull("TRANSACTION_TYPE") = False Then dcRetrieveDocument.TransactionType = .Item("TRANSACTION_TYPE")
               If .IsNull("COUNTRY_OF_ORIGIN") = False Then dcRetrieveDocument.CountryOfOrigin = .Item("COUNTRY_OF_ORIGIN")
               If .IsNull("EU_COUNTRY") = False Then dcRetrieveDocument.CountryOfDestination = .Item("EU_COUNTRY")
               If .IsNull("TRANSPORT") = False Then dcRetrieveDocument.Transport = .Item("TRANSPORT")
               If .IsNull("DELIVERY_TERMS") = False Then dcRetrieveDocument.Terms = .Item("DELIVERY_TERMS")
               ' A code of "XX" is stored but does not force a tax code onto the lines. Any other
               ' code does, at the rate looked up for the new DocumentDate, so this step must come
               ' after the date is set.
               blnOverrideVatCode = False
               If .IsNull("OVERRIDE_VAT_CODE") = False Then
                   dcRetrieveDocument.OverrideVatCode = .Item("OVERRIDE_VAT_CODE")
                   If .Item("OVERRIDE_VAT_CODE") <> "XX" Then
                       blnOverrideVatCode = True
                       dblVatRate = clsTaltavelLookups.GetVATRateForDate(gdl, dcRetrieveDocument.OverrideVatCode, dcRetrieveDocument.DocumentDate)
                   End If
               End If

               Try
                   ' A stored originating screen replaces the "COPY" set earlier. With none
                   ' stored, only an SO under the licence named in clsPeppersConstants gets
                   ' "SODK"; any other case keeps "COPY".
                   If .IsNull("ORIGINATING_SCREEN") = False Then
                       dcRetrieveDocument.OriginatingScreen = .Item("ORIGINATING_SCREEN")
                       dcRetrieveDocument.OriginatingProgram = gdl.AppAndVersion(4)
                   Else
                       If gdl.LicenceDetails.CompanyName = clsPeppersConstants.LicenceName Then
                           If strDocType = "SO" Then
                               dcRetrieveDocument.OriginatingScreen = "SODK"
                           End If
                       End If
                   End If
               Catch ex As Exception

               End Try


               ' Added this to save us having to keep track of what document was copied.
               Try
                   dcRetrieveDocument.CopiedFromDocumentNo = strTaltavelDoc
               Catch ex As Exception

               End Try

               ' The loop counter is 1-based for AddItem and DocumentItem, while DataTable rows
               ' are 0-based, hence the minus one.
               For shtCount = 1 To dstLookupItems.Tables(0).Rows.Count
                   drLookupItems = dstLookupItems.Tables(0).Rows(shtCount - 1)

                   ' AddItem creates the line at this index, and DocumentItem hands back that same
                   ' item to be filled.
                   dcRetrieveDocument.AddItem(shtCount)
                   dcRetrieveItem = dcRetrieveDocument.DocumentItem(shtCount)

                   dcRetrieveItem.ItemID = drLookupItems.Item("ITEM_ID")
                   dcRetrieveItem.ReplicaItemSeq = drLookupItems.Item("REPLICA_ITEM_SEQ")
                   If drLookupItems.IsNull("CUSTOMER_ITEM_ID") = False Then dcRetrieveItem.CustomerItemID = drLookupItems.Item("CUSTOMER_ITEM_ID")

                   ' QUANTITY, ORIGINAL_NET_PRICE, DESCRIPTION and UOM_CODE have no null check and
                   ' must be present on every source line.
                   dcRetrieveItem.Quantity = drLookupItems.Item("QUANTITY")
                   ' Overwrite Price and OriginalNetPrice with the original net price.
                   dcRetrieveItem.Price = drLookupItems.Item("ORIGINAL_NET_PRICE")
                   dcRetrieveItem.OriginalNetPrice = drLookupItems.Item("ORIGINAL_NET_PRICE")
                   dcRetrieveItem.Description = drLookupItems.Item("DESCRIPTION")
                   dcRetrieveItem.UoMCode = drLookupItems.Item("UOM_CODE")
                   If drLookupItems.IsNull("NOMINAL") = False Then dcRetrieveItem.ItemNominal = drLookupItems.Item("NOMINAL")
                   If drLookupItems.IsNull("ACCOUNT") = False Then dcRetrieveItem.ItemAccount = drLookupItems.Item("ACCOUNT")
                   If drLookupItems.IsNull("L3_ACCOUNT") = False Then dcRetrieveItem.Item2Account = drLookupItems.Item("L3_ACCOUNT")
                   If drLookupItems.IsNull("NOMINAL_CURRENCY") = False Then dcRetrieveItem.NomCurrencyCode = drLookupItems.Item("NOMINAL_CURRENCY")
                   If drLookupItems.IsNull("COMMENTS") = False Then dcRetrieveItem.ExtComments = drLookupItems.Item("COMMENTS")
                   If drLookupItems.IsNull("INTERNAL_COMMENTS") = False Then dcRetrieveItem.IntComments = drLookupItems.Item("INTERNAL_COMMENTS")
                   If drLookupItems.IsNull("REFERENCE") = False Then dcRetrieveItem.Reference = drLookupItems.Item("REFERENCE")
                   If drLookupItems.IsNull("DEPARTMENT") = False Then dcRetrieveItem.ItemDepartment = drLookupItems.Item("DEPARTMENT")
                   If drLookupItems.IsNull("DELIVERY_DATE") = False Then dcRetrieveItem.DeliveryDate = drLookupItems.Item("DELIVERY_DATE")

                   'Sub-location added in 53.00
                   If drLookupItems.IsNull("STOCK_SUBLOCATION") = False Then dcRetrieveItem.SubLocation = drLookupItems.Item("STOCK_SUBLOCATION")

                   If drLookupItems.IsNull("TRADE_DISCOUNT") = False Then dcRetrieveItem.TradeDiscount = drLookupItems.Item("TRADE_DISCOUNT")
                   If drLookupItems.IsNull("GENERIC_ITEM_TYPE") = False Then dcRetrieveItem.GenericItemType = drLookupItems.Item("GENERIC_ITEM_TYPE")
                   If drLookupItems.IsNull("MASS_PER_BASE_UNIT") = False Then dcRetrieveItem.MassPerBaseUnit = drLookupItems.Item("MASS_PER_BASE_UNIT")
                   'Cost of sales added in 4.4.4
                   If drLookupItems.IsNull("COST_OF_SALES") = False Then dcRetrieveItem.CostOfSales = drLookupItems.Item("COST_OF_SALES")
                   If drLookupItems.IsNull("COS_POST_NOMINAL") = False Then dcRetrieveItem.CosPostNominal = drLookupItems.Item("COS_POST_NOMINAL")
                   If drLookupItems.IsNull("COS_POST_ACCOUNT") = False Then dcRetrieveItem.CosPostAccount = drLookupItems.Item("COS_POST_ACCOUNT")

                   ' The source VAT value, code and rate are copied as they were. With an override
                   ' in force, the manual code and rate are also set from the header override.
                   dcRetrieveItem.VatValue = drLookupItems.Item("VAT_VALUE")
                   dcRetrieveItem.TaxCode = drLookupItems.Item("TAX_CODE")
                   dcRetrieveItem.TaxRate = drLookupItems.Item("TAX_RATE")
                   If blnOverrideVatCode = True Then
                       dcRetrieveItem.ManualTaxCode = dcRetrieveDocument.OverrideVatCode
                       dcRetrieveItem.ManualTaxRate = dblVatRate
                   End If

                   ' Added DynKitItem stuff in 3.2, but it'll fail if we haven't updated Taltavel.
                   Try
                       ' If DYN_KIT_ITEM cannot be read or assigned, the item is marked "N"
                       ' instead of failing the copy.
                       dcRetrieveItem.DynKitItem = drLookupItems.Item("DYN_KIT_ITEM")
                   Catch
                       dcRetrieveItem.DynKitItem = "N"
                   End Try
                   Try
                       If drLookupItems.IsNull("FULL_ITEM_ID") = False Then
                           dcRetrieveItem.FullItemID = drLookupItems.Item("FULL_ITEM_ID")
                       Else
                       End If
                   Catch
                   End Try
                   ' The three user fields are copied only when non-null, and any error here is
                   ' ignored.
                   Try
                       If drLookupItems.IsNull("USERFIELD1") = False Then
                           dcRetrieveItem.UserField1 = drLookupItems.Item("USERFIELD1")
                       End If
                       If drLookupItems.IsNull("USERFIELD2") = False Then
                           dcRetrieveItem.UserField2 = drLookupItems.Item("USERFIELD2")
                       End If
                       If drLookupItems.IsNull("USERFIELD3") = False Then
                           dcRetrieveItem.UserField3 = drLookupItems.Item("USERFIELD3")
                       End If
                   Catch ex As Exception
                   End Try


               Next shtCount

               ' A source document with no lines ends the copy without writing anything.
               If dcRetrieveDocument.ItemCount > 0 Then
                   If dcRetrieveDocument.Validate() = True Then
                       shtItemCount = 0
                       For shtCount = 1 To dcRetrieveDocument.ItemCount
                           dcRetrieveItem = dcRetrieveDocument.DocumentItem(shtCount)
                           ' Every item is validated, not just until the first failure. The count
                           ' is then compared with the total, so a single failing item stops the
                           ' copy.
                           If dcRetrieveItem.Validate(False, False) = True Then
                               shtItemCount = shtItemCount + 1
                           End If
                       Next shtCount
                       ' With 5 lines of which 4 validate, 4 is less than 5, so the copy stops
                       ' before Insert. intError is left as it was on this path.
                       If shtItemCount < dcRetrieveDocument.ItemCount Then
                           MessageBox.Show("Too few new items successfully validated!" & vbNewLine & _
                               "Please quote error code " & dcRetrieveDocument.ReturnCode & ".", _
                                gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                           GoTo closeandexit
                       End If
                   Else
                       MessageBox.Show("The new document did not validate!" & vbNewLine & _
                           "Please quote error code " & dcRetrieveDocument.ReturnCode & ".", _
                            gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                       intError = dcRetrieveDocument.ReturnCode
                       GoTo closeandexit
                   End If

                   ' Insert writes the header first. Items are only added in the next loop, once
                   ' the inserted document's number and identity can be copied onto them.
                   dcRetrieveDocument.Insert()
                   If dcRetrieveDocument.ReturnCode <> 1000 Then
                       MessageBox.Show("Failed to insert new document into " & gstrShortTitle & " !" & vbNewLine & _
                            "Please quote error code " & dcRetrieveDocument.ReturnCode & ".", _
                             gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                       GoTo closeandexit
                   End If

                   ' Second pass over the items: each one takes its logon, company, type, number,
                   ' currency and exchange rates from the inserted document before being added.
                   shtItemCount = dcRetrieveDocument.ItemCount()
                   For shtCount = 1 To shtItemCount

                       dcRetrieveItem = dcRetrieveDocument.DocumentItem(shtCount)
                       dcRetrieveItem.DatabaseLogon = dcRetrieveDocument.DatabaseLogon
                       ' Lines are renumbered from 1 in the loaded order, and the source LINE_NO
                       ' values are not carried over.
                       dcRetrieveItem.LineNumber = shtCount
                       dcRetrieveItem.Company = dcRetrieveDocument.Company
                       dcRetrieveItem.DocumentType = dcRetrieveDocument.DocumentType
                       dcRetrieveItem.DocumentNumber = dcRetrieveDocument.DocumentNumber
                       dcRetrieveItem.DocCurrencyCode = dcRetrieveDocument.DocCurrencyCode
                       dcRetrieveItem.DocExchangeRate = dcRetrieveDocument.DocExchangeRate
                       dcRetrieveItem.AccExchangeRate = dcRetrieveDocument.AccExchangeRate
                       ' Item values are rounded to 4 decimal places.
                       dcRetrieveItem.RoundValuesDP = 4
                       Dim TF As Boolean
                       If dcRetrieveDocument.DocumentType = "TF" Then
                           TF = True
                       Else
                           TF = False

                       End If

                       ' 2000 is the success code for an item add. A failure here leaves the
                       ' header and any earlier items already written, and the copy stops.
                       dcRetrieveItem.AddItemToTheDocument(dcRetrieveDocument.DocumentDate, False, False)
                       If dcRetrieveItem.ReturnCode <> 2000 Then
                           MessageBox.Show("The system couldn't add the item ." & vbNewLine & _
                               "Please quote error code " & dcRetrieveItem.ReturnCode & ".", _
                                gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                           GoTo closeandexit
                       End If
                   Next shtCount
               Else
                   ' With no lines nothing is inserted, so the copy stops here.
                   MessageBox.Show("The system tried to create a document with no items!" & vbNewLine & _
                        "Please quote error code " & dcRetrieveDocument.ReturnCode & ".", _
                         gdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                   GoTo closeandexit
               End If

               ' Element rows are copied in one set-based insert, keyed by ITEM_ID and
               ' REPLICA_ITEM_SEQ, which the copied items kept unchanged. The select list must
               ' stay in the target table's column order.
               myCmd = New SqlCommand
               strSQL = "INSERT DSDBA.DOC_ITEM_ELEMENTS" & vbNewLine
               strSQL = strSQL & " SELECT @NewDocumentNo," & vbNewLine
               strSQL = strSQL & " ITEM_ID," & vbNewLine
               strSQL = strSQL & " REPLICA_ITEM_SEQ," & vbNewLine
               strSQL = strSQL & " ELEMENT_TYPE," & vbNewLine
               strSQL = strSQL & " ELEMENT_VALUE," & vbNewLine
               strSQL = strSQL & " @Company" & vbNewLine
               strSQL = strSQL & " FROM DSDBA.DOC_ITEM_ELEMENTS" & vbNewLine
               strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
               strSQL = strSQL & " AND COMPANY = @Company"

               myCmd = New SqlCommand(strSQL, dbConnection)
               myCmd.Parameters.AddWithValue("@NewDocumentNo", If(dcRetrieveDocument.DocumentNumber, ""))
               myCmd.Parameters.AddWithValue("@DocumentNo", If(strTaltavelDoc, ""))
               myCmd.Parameters.AddWithValue("@Company", If(gdl.CompanyCode, ""))
               myCmd.ExecuteNonQuery()

               ' Component rows are copied the same way, with the new number and company swapped
               ' in. The select list again follows the table's column order.
               strSQL = "INSERT DSDBA.DOC_ITEM_COMPS" & vbNewLine
               strSQL = strSQL & " SELECT @NewDocumentNo," & vbNewLine
               strSQL = strSQL & " ITEM_ID," & vbNewLine
               strSQL = strSQL & " REPLICA_ITEM_SEQ," & vbNewLine
               strSQL = strSQL & " COMPONENT_ID," & vbNewLine
               strSQL = strSQL & " SEQNO," & vbNewLine
               strSQL = strSQL & " @Company," & vbNewLine
               strSQL = strSQL & " SOURCE_ITEM_ID," & vbNewLine
               strSQL = strSQL & " QUANTITY," & vbNewLine
               strSQL = strSQL & " UNIT_QUANTITY," & vbNewLine
               strSQL = strSQL & " SUBLOCATION," & vbNewLine
               strSQL = strSQL & " BATCH_NO" & vbNewLine
               strSQL = strSQL & " FROM DSDBA.DOC_ITEM_COMPS" & vbNewLine
               strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbNewLine
               strSQL = strSQL & " AND COMPANY = @Company"

               myCmd = New SqlCommand(strSQL, dbConnection)
               myCmd.Parameters.AddWithValue("@NewDocumentNo", If(dcRetrieveDocument.DocumentNumber, ""))
               myCmd.Parameters.AddWithValue("@DocumentNo", If(strTaltavelDoc, ""))
               myCmd.Parameters.AddWithValue("@Company", If(gdl.CompanyCode, ""))
               myCmd.ExecuteNonQuery()

               ' The header is refreshed only after all items, elements and components exist.
               dcRetrieveDocument.UpdateHeaderFromItems()

               ' Only purchase orders and requisitions are added to the buyers' documents. A
               ' failure there keeps its return code in intError and stops before attributes are
               ' copied.
               Select Case dcRetrieveDocument.DocumentType
                   Case "PO", "RQ"
                       dcRetrieveDocument.AddDocToBuyersDocs()
                       If dcRetrieveDocument.ReturnCode <> 1000 Then
                           intError = dcRetrieveDocument.ReturnCode
                           GoTo closeandexit
                       End If
               End Select
               ' The new number is returned only when CopyAttributes returns True and the
               ' document's ReturnCode is still 1000. Otherwise the return value stays "".
               If Not clsDocumentItemAttribute.CopyAttributes(gdl, strTaltavelDoc, dcRetrieveDocument.DocumentNumber) _
                   OrElse dcRetrieveDocument.ReturnCode <> 1000 Then
                   intError = dcRetrieveDocument.ReturnCode
               Else
                   strFunctionReturn = dcRetrieveDocument.DocumentNumber
                   intError = dcRetrieveDocument.ReturnCode
               End If
           End With
' Every GoTo and the normal end of the With block arrive here, and the shared connection is closed
' here.
closeandexit:
           dscLookupDocumentAdapter = Nothing
           dstLookupDocument = Nothing
           dscLookupItemsAdapter = Nothing
           dstLookupItems = Nothing
           myCmd = Nothing
           dbConnection.Close()
           dcRetrieveDocument = Nothing
           dcRetrieveItem = Nothing

           ' Holds the new document number only on the full success path, and "" otherwise.
           Return strFunctionReturn
       End Function
End Class
