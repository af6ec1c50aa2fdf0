' Holds the extra header fields of a quotation, builds the object with its item lists and logon,
' and loads one revision of a quotation from PCSDBA.M_QUOTATIONS into those same fields. The
' constructor must run first. It always creates the goods item list, creates the BoQ list only
' when asked, and keeps the logon that Retrieve later uses for its connection string.
' GetItemSequence, AddItem and ItemCount pick the BoQ list or the goods list by their flag. They
' report failures through the shared fields mstrImportStatus, mstrErrorMessage and mintReturnCode,
' or a zero result, instead of raising them. Retrieve copies each column into its backing field,
' and the properties in the region above read and write those fields.
Imports System.Data.SqlClient

Partial Public Class clsQuotation

#Region "    Extended Properties"

    ''' <summary>
    ''' Each property in this region reads and writes its backing field with no checks, so a value
    ''' set here stays until Retrieve overwrites it from a non-null column.
    ''' </summary>
    Public Property PrintDocumentType As String
        Get
            Return mstrPrintDocumentType
        End Get
        Set(value As String)
            mstrPrintDocumentType = value
        End Set
    End Property

    ''' <summary>
    ''' Retrieve fills this from PRINT_TYPE_SEQNO only when that column is not null, so otherwise
    ''' the earlier value stays.
    ''' </summary>
    Public Property PrintTypeSeqno As Integer
        Get
            Return mintPrintTypeSeqno
        End Get
        Set(value As Integer)
            mintPrintTypeSeqno = value
        End Set
    End Property

    Public Property SentToContact As String
        Get
            Return mstrSentToContact
        End Get
        Set(value As String)
            mstrSentToContact = value
        End Set
    End Property

    Public Property SentToEmail As String
        Get
            Return mstrSentToEmail
        End Get
        Set(value As String)
            mstrSentToEmail = value
        End Set
    End Property

    Public Property Department As String
        Get
            Return mstrDepartment
        End Get
        Set(value As String)
            mstrDepartment = value
        End Set
    End Property

    Public Property Division As String
        Get
            Return mstrDivision
        End Get
        Set(value As String)
            mstrDivision = value
        End Set
    End Property

    ''' <summary>
    ''' Reference and Reference1 to Reference6 each map to their own column (REFERENCE, REFERENCE_1
    ''' … REFERENCE_6) in Retrieve, and each is loaded independently.
    ''' </summary>
    Public Property Reference As String
        Get
            Return mstrReference
        End Get
        Set(value As String)
            mstrReference = value
        End Set
    End Property

    Public Property Reference1 As String
        Get
            Return mstrReference1
        End Get
        Set(value As String)
            mstrReference1 = value
        End Set
    End Property

    Public Property Reference2 As String
        Get
            Return mstrReference2
        End Get
        Set(value As String)
            mstrReference2 = value
        End Set
    End Property

    Public Property Reference3 As String
        Get
            Return mstrReference3
        End Get
        Set(value As String)
            mstrReference3 = value
        End Set
    End Property

    Public Property Reference4 As String
        Get
            Return mstrReference4
        End Get
        Set(value As String)
            mstrReference4 = value
        End Set
    End Property

    Public Property Reference5 As String
        Get
            Return mstrReference5
        End Get
        Set(value As String)
            mstrReference5 = value
        End Set
    End Property

    Public Property Reference6 As String
        Get
            Return mstrReference6
        End Get
        Set(value As String)
            mstrReference6 = value
        End Set
    End Property

    ''' <summary>
    ''' Comments and InternalComments are separate columns, COMMENTS and INTERNAL_COMMENTS, and
    ''' neither is derived from the other.
    ''' </summary>
    Public Property Comments As String
        Get
            Return mstrComments
        End Get
        Set(value As String)
            mstrComments = value
        End Set
    End Property

    Public Property InternalComments As String
        Get
            Return mstrInternalComments
        End Get
        Set(value As String)
            mstrInternalComments = value
        End Set
    End Property

    Public Property DeliveryReference As String
        Get
            Return mstrDeliveryReference
        End Get
        Set(value As String)
            mstrDeliveryReference = value
        End Set
    End Property

    ''' <summary>
    ''' StartDate and EndDate are loaded independently and nothing here checks that EndDate falls
    ''' after StartDate.
    ''' </summary>
    Public Property StartDate As Date
        Get
            Return mdtStartDate
        End Get
        Set(value As Date)
            mdtStartDate = value
        End Set
    End Property

    Public Property EndDate As Date
        Get
            Return mdtEndDate
        End Get
        Set(value As Date)
            mdtEndDate = value
        End Set
    End Property

    ''' <summary>
    ''' Transport, DeliveryTerms, CountryOfOrigin and EuCountry are held as plain integers, and this
    ''' class does no lookup on them.
    ''' </summary>
    Public Property Transport As Integer
        Get
            Return mintTransport
        End Get
        Set(value As Integer)
            mintTransport = value
        End Set
    End Property

    Public Property DeliveryTerms As Integer
        Get
            Return mintDeliveryTerms
        End Get
        Set(value As Integer)
            mintDeliveryTerms = value
        End Set
    End Property

    Public Property TransactionType As String
        Get
            Return mstrTransactionType
        End Get
        Set(value As String)
            mstrTransactionType = value
        End Set
    End Property

    Public Property CountryOfOrigin As Integer
        Get
            Return mintCountryOfOrigin
        End Get
        Set(value As Integer)
            mintCountryOfOrigin = value
        End Set
    End Property

    Public Property EuCountry As Integer
        Get
            Return mintEuCountry
        End Get
        Set(value As Integer)
            mintEuCountry = value
        End Set
    End Property

    ''' <summary>
    ''' Retrieve converts MASS to Double with CType, so a decimal column value arrives as the
    ''' nearest Double.
    ''' </summary>
    Public Property Mass As Double
        Get
            Return mdblMass
        End Get
        Set(value As Double)
            mdblMass = value
        End Set
    End Property

    ''' <summary>
    ''' CREATED_DATE is read in Retrieve without an IsNull check, so this value is always present
    ''' after a successful load.
    ''' </summary>
    Public Property CreatedDate As Date
        Get
            Return mdtCreatedDate
        End Get
        Set(value As Date)
            mdtCreatedDate = value
        End Set
    End Property

    Public Property CreatedBy As String
        Get
            Return mstrCreatedBy
        End Get
        Set(value As String)
            mstrCreatedBy = value
        End Set
    End Property

    Public Property LastModifiedDate As Date
        Get
            Return mdtLastModifiedDate
        End Get
        Set(value As Date)
            mdtLastModifiedDate = value
        End Set
    End Property

    Public Property LastModifiedBy As String
        Get
            Return mstrLastModifiedBy
        End Get
        Set(value As String)
            mstrLastModifiedBy = value
        End Set
    End Property

    ''' <summary>
    ''' Each audit date and its matching "by" name, for authorisation, conversion and cancellation,
    ''' come from separate nullable columns, so one can be filled while the other keeps an earlier
    ''' value.
    ''' </summary>
    Public Property AuthorisationDate As Date
        Get
            Return mdtAuthorisationDate
        End Get
        Set(value As Date)
            mdtAuthorisationDate = value
        End Set
    End Property

    Public Property AuthorisedBy As String
        Get
            Return mstrAuthorisedBy
        End Get
        Set(value As String)
            mstrAuthorisedBy = value
        End Set
    End Property

    Public Property ConversionDate As Date
        Get
            Return mdtConversionDate
        End Get
        Set(value As Date)
            mdtConversionDate = value
        End Set
    End Property

    Public Property ConvertedBy As String
        Get
            Return mstrConvertedBy
        End Get
        Set(value As String)
            mstrConvertedBy = value
        End Set
    End Property

    Public Property CancellationDate As Date
        Get
            Return mdtCancellationDate
        End Get
        Set(value As Date)
            mdtCancellationDate = value
        End Set
    End Property

    Public Property CancelledBy As String
        Get
            Return mstrCancelledBy
        End Get
        Set(value As String)
            mstrCancelledBy = value
        End Set
    End Property

    Public Property CancelReason As String
        Get
            Return mstrCancelReason
        End Get
        Set(value As String)
            mstrCancelReason = value
        End Set
    End Property

    Public Property PaymentTermCode As String
        Get
            Return mstrPaymentTermCode
        End Get
        Set(value As String)
            mstrPaymentTermCode = value
        End Set
    End Property

    ''' <summary>
    ''' Filled from CONTACT_ID only when that column is not null.
    ''' </summary>
    Public Property ContactID As Integer
        Get
            Return mintContactID
        End Get
        Set(value As Integer)
            mintContactID = value
        End Set
    End Property

    ''' <summary>
    ''' OriginatingProgram and OriginatingScreen are plain text columns copied as they are by
    ''' Retrieve.
    ''' </summary>
    Public Property OriginatingProgram As String
        Get
            Return mstrOriginatingProgram
        End Get
        Set(value As String)
            mstrOriginatingProgram = value
        End Set
    End Property

    Public Property OriginatingScreen As String
        Get
            Return mstrOriginatingScreen
        End Get
        Set(value As String)
            mstrOriginatingScreen = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Sets up the object before any item or database call. blnHasBoQs decides whether the BoQ
    ''' collection exists at all, dl supplies the connection and company, and a non-empty
    ''' strQuotationNo presets the quotation number.
    ''' </summary>
    Public Sub New(blnHasBoQs As Boolean, Optional dl As clsDatabaseLogon = Nothing, Optional strQuotationNo As String = "")

        ' The goods item list is always created, so the non-BoQ branches of the item methods can
        ' rely on it.
        mclsQuotationItems = New clsQuotationItems
        ' Without this the BoQ collection stays unset. The BoQ branches of GetItemSequence and
        ' AddItem then fail inside their Try and report it, and ItemCount returns 0.
        If blnHasBoQs Then mclsQuotationBoQItems = New clsQuotationBoQItems

        mstrImportVersion = My.Application.Info.Version.Major & "." & My.Application.Info.Version.Minor & "." & My.Application.Info.Version.Revision

        ' If no logon is passed, mdl is not set here, and Retrieve needs it for mdl.ConnectString
        ' before its Try block.
        If dl IsNot Nothing Then
            mdl = dl
            ' The company code comes from the logon, and Retrieve later replaces it with the
            ' COMPANY column of the loaded row.
            mstrCompany = mdl.CompanyCode
        End If

        ' An empty string leaves mstrQuotationNo with whatever value it already had.
        If strQuotationNo <> "" Then mstrQuotationNo = strQuotationNo

    End Sub

    ' When passed an Item, find its line no (ItemCode = ItemId for Goods and CAT ID for Services) 
    Public Function GetItemSequence(strItem As String, blnIsBoQ As Boolean) As Int16

        ' The Int16 counters limit the loop. A collection of more than 32767 items overflows the
        ' conversion, which the Catch below turns into a failure.
        Dim intLoop As Int16
        Dim intSeqNo As Int16
        Dim intReturn As Int16 = 0

        ' Loop through the items 
        intSeqNo = -1
        ' Starts at -1 and adds one per matching line, so the result is the number of matches
        ' minus one. No match gives -1, one match gives 0, and three matches give 2.
        Try
            If blnIsBoQ = True Then
                ' The collections are indexed from 1 up to Count, and every line is checked, not
                ' just the first match.
                For intLoop = 1 To mclsQuotationBoQItems.Count()
                    ' Compares ItemId exactly as strings, so the match is case-sensitive under the
                    ' default Option Compare Binary.
                    If mclsQuotationBoQItems.Item(intLoop).ItemId = strItem Then
                        intSeqNo = intSeqNo + 1
                    End If
                Next intLoop
            Else
                For intLoop = 1 To mclsQuotationItems.Count()
                    If mclsQuotationItems.Item(intLoop).ItemId = strItem Then
                        intSeqNo = intSeqNo + 1
                    End If
                Next intLoop
            End If

            ' Copied only after the loop ends, so any exception leaves intReturn at its initial 0.
            intReturn = intSeqNo

        Catch excError As Exception

            ' On failure the return is 0, the same value as a single match, so callers must check
            ' mstrImportStatus or mintReturnCode to tell the two apart.
            mstrImportStatus = "Failed"
            mintReturnCode = 1810

        End Try

        Return intReturn

    End Function

    '** Exposed Methods ** 
    ' Create a new QuotationItem and assign the current Row 
    Public Sub AddItem(ByRef introw As Int16, blnIsBoQ As Boolean)

        ' Any exception sets mstrImportStatus to "Failed" and keeps the error text in
        ' mstrErrorMessage, so a caller can tell whether the line was added.
        Try
            ' A fresh line object is created on every call. The blnIsBoQ flag is passed to it as
            ' well as choosing the target collection below.
            Dim clsQuotationItem As New clsQuotationItem(2, blnIsBoQ)

            If blnIsBoQ = True Then
                ' The With block acts on the object returned by Add, so Row is set on the line
                ' just added to the BoQ list.
                With mclsQuotationBoQItems.Add(clsQuotationItem)
                    ' The row number is stored as text, so 5 becomes "5". introw is ByRef but is
                    ' not changed here.
                    .Row = Convert.ToString(introw)
                End With
            Else
                ' This is the same as the BoQ branch, but for the goods list, which the
                ' constructor always creates.
                With mclsQuotationItems.Add(clsQuotationItem)
                    .Row = Convert.ToString(introw)
                End With
            End If

        Catch excError As Exception
            mstrImportStatus = "Failed"
            mstrErrorMessage = excError.Message
        End Try

    End Sub

    ' Return the number of Quotation Items 
    Public Function ItemCount(blnIsBoQ As Boolean) As Int16

        ' Stays 0 when anything fails, so a missing BoQ collection reads as an empty one.
        Dim intReturn As Int16 = 0

        Try

            ' Count is converted to Int16. Above 32767 the conversion throws, the empty Catch
            ' swallows it, and 0 is returned.
            If blnIsBoQ = True Then
                intReturn = mclsQuotationBoQItems.Count()
            Else
                intReturn = mclsQuotationItems.Count()
            End If

        Catch excError As Exception
        End Try

        Return intReturn

    End Function

    ''' <summary>
    ''' Returns True only when exactly one row matches the company, quotation number and revision,
    ''' with every field then loaded. It returns False when no row or several rows match, or when an
    ''' error is caught. mdl must be set, as the constructor's dl argument does.
    ''' </summary>
    Public Function Retrieve(strCompany As String, strQuotationNo As String, intRevisionNo As Integer) As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQLSelect As String
        Dim cnCompany As SqlConnection
        Dim dr As DataRow
        Dim cmdSelect As SqlCommand
        Dim adpSelect As SqlDataAdapter
        Dim dsLookup As DataSet

        ' Open a database connection 
        cnCompany = New SqlConnection With {
            .ConnectionString = mdl.ConnectString
        }
        ' The connection opens before the Try, so a bad connection string or a missing mdl raises
        ' to the caller instead of returning False.
        cnCompany.Open()

        ' Everything from here to the Catch reports failure through mstrErrorMessage and a False
        ' result, and the connection is closed afterwards in either case.
        Try
            ' Build the SQL 
            strSQLSelect = "SELECT *" & vbNewLine
            strSQLSelect = strSQLSelect & " FROM PCSDBA.M_QUOTATIONS" & vbNewLine
            strSQLSelect = strSQLSelect & " WHERE COMPANY = @COMPANY" & vbNewLine
            strSQLSelect = strSQLSelect & " AND QUOTATION_NO = @QUOTATION_NO" & vbNewLine
            ' The revision is an Integer written straight into the text, so 2 gives "AND
            ' REVISION_NO = 2", while company and quotation number go in as parameters.
            strSQLSelect = strSQLSelect & " AND REVISION_NO = " & intRevisionNo & vbNewLine

            cmdSelect = New SqlCommand(strSQLSelect, cnCompany)
            ' If(x, "") turns a Nothing argument into an empty string, so AddWithValue always gets
            ' a value and the query then only matches rows whose column is empty.
            cmdSelect.Parameters.AddWithValue("@COMPANY", If(strCompany, ""))
            cmdSelect.Parameters.AddWithValue("@QUOTATION_NO", If(strQuotationNo, ""))
            adpSelect = New SqlDataAdapter
            dsLookup = New DataSet("dsLookup")

            adpSelect.SelectCommand = cmdSelect
            ' The new DataSet has no other tables, so the "Lookup" table filled here is Tables(0)
            ' below.
            adpSelect.Fill(dsLookup, "Lookup")

            ' Load the object with the retrieved data 
            If dsLookup.Tables(0).Rows.Count = 1 Then
                ' Only a single matching row loads. Zero or several rows leave every field
                ' unchanged, set no error message and return False.
                dr = dsLookup.Tables(0).Rows(0)
                ' QUOTATION_ID, COMPANY, QUOTATION_NO, REVISION_NO, DOCUMENT_TYPE, DOCUMENT_TITLE,
                ' QUOTATION_DATE, GOODS_OR_SERVICE, STATUS and CREATED_DATE are read without
                ' IsNull. A null in any of them throws a cast error, and the fields assigned
                ' before it keep their new values.
                mintQuotationId = CType(dr.Item("QUOTATION_ID"), Integer)
                mstrCompany = CType(dr.Item("COMPANY"), String)
                mstrQuotationNo = CType(dr.Item("QUOTATION_NO"), String)
                mintRevisionNo = CType(dr.Item("REVISION_NO"), Integer)
                ' The nullable columns follow this pattern: a null leaves the field as it was, so
                ' an object reused for a second Retrieve can keep values from the first quotation.
                If Not dr.IsNull("PROTOTYPE_NO") Then mintPrototypeNo = CType(dr.Item("PROTOTYPE_NO"), Integer)
                mstrDocumentType = CType(dr.Item("DOCUMENT_TYPE"), String)
                mstrDocumentTitle = CType(dr.Item("DOCUMENT_TITLE"), String)
                mdtQuotationDate = CType(dr.Item("QUOTATION_DATE"), Date)
                If Not dr.IsNull("DELIVERY_DATE") Then mdtDeliveryDate = CType(dr.Item("DELIVERY_DATE"), Date)
                mstrGoodsOrService = CType(dr.Item("GOODS_OR_SERVICE"), String)
                mstrStatus = CType(dr.Item("STATUS"), String)
                If Not dr.IsNull("COPIES_PRINTED") Then mintCopiesPrinted = CType(dr.Item("COPIES_PRINTED"), Integer)
                If Not dr.IsNull("HOME_CURRENCY") Then mstrHomeCurrency = CType(dr.Item("HOME_CURRENCY"), String)
                ' Money and rate columns are converted with CType to Double, whatever numeric type
                ' the column holds.
                If Not dr.IsNull("HOME_NET_VALUE") Then mdblHomeNetValue = CType(dr.Item("HOME_NET_VALUE"), Double)
                If Not dr.IsNull("COST_OF_SALES") Then mdblCostOfSales = CType(dr.Item("COST_OF_SALES"), Double)
                If Not dr.IsNull("DOCUMENT_CURRENCY") Then mstrDocumentCurrency = CType(dr.Item("DOCUMENT_CURRENCY"), String)
                If Not dr.IsNull("DOCUMENT_EXCH_RATE") Then mdblDocumentExchRate = CType(dr.Item("DOCUMENT_EXCH_RATE"), Double)
                If Not dr.IsNull("DOCUMENT_NET_VALUE") Then mdblDocumentNetValue = CType(dr.Item("DOCUMENT_NET_VALUE"), Double)
                If Not dr.IsNull("MIN_ORDER_VALUE") Then mdblMinOrderValue = CType(dr.Item("MIN_ORDER_VALUE"), Double)
                If Not dr.IsNull("CARRIAGE_VALUE") Then mdblCarriageValue = CType(dr.Item("CARRIAGE_VALUE"), Double)
                If Not dr.IsNull("LEAD_TIME_TEXT") Then mstrLeadTimeText = CType(dr.Item("LEAD_TIME_TEXT"), String)
                If Not dr.IsNull("OVERRIDE_VAT_CODE") Then mstrOverrideVatCode = CType(dr.Item("OVERRIDE_VAT_CODE"), String)
                If Not dr.IsNull("VAT_CODE_RATE1") Then mstrVatCodeRate1 = CType(dr.Item("VAT_CODE_RATE1"), String)
                If Not dr.IsNull("VAT_CODE_RATE2") Then mstrVatCodeRate2 = CType(dr.Item("VAT_CODE_RATE2"), String)
                If Not dr.IsNull("VAT_CODE_RATE3") Then mstrVatCodeRate3 = CType(dr.Item("VAT_CODE_RATE3"), String)
                If Not dr.IsNull("VAT_TOTAL_RATE1") Then mdblVatTotalRate1 = CType(dr.Item("VAT_TOTAL_RATE1"), Double)
                If Not dr.IsNull("VAT_TOTAL_RATE2") Then mdblVatTotalRate2 = CType(dr.Item("VAT_TOTAL_RATE2"), Double)
                If Not dr.IsNull("VAT_TOTAL_RATE3") Then mdblVatTotalRate3 = CType(dr.Item("VAT_TOTAL_RATE3"), Double)
                If Not dr.IsNull("DOCUMENT_VAT_TOTAL_RATE1") Then mdblDocumentVatTotalRate1 = CType(dr.Item("DOCUMENT_VAT_TOTAL_RATE1"), Double)
                If Not dr.IsNull("DOCUMENT_VAT_TOTAL_RATE2") Then mdblDocumentVatTotalRate2 = CType(dr.Item("DOCUMENT_VAT_TOTAL_RATE2"), Double)
                If Not dr.IsNull("DOCUMENT_VAT_TOTAL_RATE3") Then mdblDocumentVatTotalRate3 = CType(dr.Item("DOCUMENT_VAT_TOTAL_RATE3"), Double)
                If Not dr.IsNull("LEDGER") Then mstrLedger = CType(dr.Item("LEDGER"), String)
                If Not dr.IsNull("ACCOUNT") Then mstrAccount = CType(dr.Item("ACCOUNT"), String)
                If Not dr.IsNull("ACCOUNT_ID") Then mintAccountId = CType(dr.Item("ACCOUNT_ID"), Integer)
                If Not dr.IsNull("ACCOUNT_TITLE") Then mstrAccountTitle = CType(dr.Item("ACCOUNT_TITLE"), String)
                If Not dr.IsNull("ADDRESS_ID") Then mintAddressId = CType(dr.Item("ADDRESS_ID"), Integer)
                If Not dr.IsNull("ADDRESS_NAME") Then mstrAddressName = CType(dr.Item("ADDRESS_NAME"), String)
                If Not dr.IsNull("ADDRESS1") Then mstrAddress1 = CType(dr.Item("ADDRESS1"), String)
                If Not dr.IsNull("ADDRESS2") Then mstrAddress2 = CType(dr.Item("ADDRESS2"), String)
                If Not dr.IsNull("ADDRESS3") Then mstrAddress3 = CType(dr.Item("ADDRESS3"), String)
                If Not dr.IsNull("COUNTY") Then mstrCounty = CType(dr.Item("COUNTY"), String)
                If Not dr.IsNull("POST_TOWN") Then mstrPostTown = CType(dr.Item("POST_TOWN"), String)
                If Not dr.IsNull("POST_CODE") Then mstrPostCode = CType(dr.Item("POST_CODE"), String)
                If Not dr.IsNull("COUNTRY") Then mstrCountry = CType(dr.Item("COUNTRY"), String)
                ' The invoice address fields (INV_) and delivery address fields (DELY_) are loaded
                ' separately from the main address, and nothing here copies one into another when
                ' it is null.
                If Not dr.IsNull("INV_ADDRESS_ID") Then mintInvAddressId = CType(dr.Item("INV_ADDRESS_ID"), Integer)
                If Not dr.IsNull("INV_ADDRESS_NAME") Then mstrInvAddressName = CType(dr.Item("INV_ADDRESS_NAME"), String)
                If Not dr.IsNull("INV_ADDRESS1") Then mstrInvAddress1 = CType(dr.Item("INV_ADDRESS1"), String)
                If Not dr.IsNull("INV_ADDRESS2") Then mstrInvAddress2 = CType(dr.Item("INV_ADDRESS2"), String)
                If Not dr.IsNull("INV_ADDRESS3") Then mstrInvAddress3 = CType(dr.Item("INV_ADDRESS3"), String)
                If Not dr.IsNull("INV_COUNTY") Then mstrInvCounty = CType(dr.Item("INV_COUNTY"), String)
                If Not dr.IsNull("INV_POST_TOWN") Then mstrInvPostTown = CType(dr.Item("INV_POST_TOWN"), String)
                If Not dr.IsNull("INV_POST_CODE") Then mstrInvPostCode = CType(dr.Item("INV_POST_CODE"), String)
                If Not dr.IsNull("INV_COUNTRY") Then mstrInvCountry = CType(dr.Item("INV_COUNTRY"), String)
                If Not dr.IsNull("DELY_ADDRESS_ID") Then mintDelyAddressId = CType(dr.Item("DELY_ADDRESS_ID"), Integer)
                If Not dr.IsNull("DELY_ADDRESS_NAME") Then mstrDelyAddressName = CType(dr.Item("DELY_ADDRESS_NAME"), String)
                If Not dr.IsNull("DELY_ADDRESS1") Then mstrDelyAddress1 = CType(dr.Item("DELY_ADDRESS1"), String)
                If Not dr.IsNull("DELY_ADDRESS2") Then mstrDelyAddress2 = CType(dr.Item("DELY_ADDRESS2"), String)
                If Not dr.IsNull("DELY_ADDRESS3") Then mstrDelyAddress3 = CType(dr.Item("DELY_ADDRESS3"), String)
                If Not dr.IsNull("DELY_POST_TOWN") Then mstrDelyPostTown = CType(dr.Item("DELY_POST_TOWN"), String)
                If Not dr.IsNull("DELY_COUNTY") Then mstrDelyCounty = CType(dr.Item("DELY_COUNTY"), String)
                If Not dr.IsNull("DELY_POST_CODE") Then mstrDelyPostCode = CType(dr.Item("DELY_POST_CODE"), String)
                If Not dr.IsNull("DELY_COUNTRY") Then mstrDelyCountry = CType(dr.Item("DELY_COUNTRY"), String)
                If Not dr.IsNull("SALES_PERSON") Then mstrSalesPerson = CType(dr.Item("SALES_PERSON"), String)
                If Not dr.IsNull("VALIDITY_DAYS") Then mintValidityDays = CType(dr.Item("VALIDITY_DAYS"), Integer)
                If Not dr.IsNull("TRADE_DISCOUNT") Then mdblTradeDiscount = CType(dr.Item("TRADE_DISCOUNT"), Double)
                If Not dr.IsNull("PROJECT_ID") Then mintProjectId = CType(dr.Item("PROJECT_ID"), Integer)
                If Not dr.IsNull("SEND_FORMAT") Then mstrSendFormat = CType(dr.Item("SEND_FORMAT"), String)
                ' From here on the columns feed the backing fields of the extended properties
                ' defined at the top of this class.
                If Not dr.IsNull("PRINT_DOCUMENT_TYPE") Then mstrPrintDocumentType = CType(dr.Item("PRINT_DOCUMENT_TYPE"), String)
                If Not dr.IsNull("PRINT_TYPE_SEQNO") Then mintPrintTypeSeqno = CType(dr.Item("PRINT_TYPE_SEQNO"), Integer)
                If Not dr.IsNull("SENT_TO_CONTACT") Then mstrSentToContact = CType(dr.Item("SENT_TO_CONTACT"), String)
                If Not dr.IsNull("SENT_TO_EMAIL") Then mstrSentToEmail = CType(dr.Item("SENT_TO_EMAIL"), String)
                If Not dr.IsNull("DEPARTMENT") Then mstrDepartment = CType(dr.Item("DEPARTMENT"), String)
                If Not dr.IsNull("DIVISION") Then mstrDivision = CType(dr.Item("DIVISION"), String)
                If Not dr.IsNull("REFERENCE") Then mstrReference = CType(dr.Item("REFERENCE"), String)
                If Not dr.IsNull("REFERENCE_1") Then mstrReference1 = CType(dr.Item("REFERENCE_1"), String)
                If Not dr.IsNull("REFERENCE_2") Then mstrReference2 = CType(dr.Item("REFERENCE_2"), String)
                If Not dr.IsNull("REFERENCE_3") Then mstrReference3 = CType(dr.Item("REFERENCE_3"), String)
                If Not dr.IsNull("REFERENCE_4") Then mstrReference4 = CType(dr.Item("REFERENCE_4"), String)
                If Not dr.IsNull("REFERENCE_5") Then mstrReference5 = CType(dr.Item("REFERENCE_5"), String)
                If Not dr.IsNull("REFERENCE_6") Then mstrReference6 = CType(dr.Item("REFERENCE_6"), String)
                If Not dr.IsNull("COMMENTS") Then mstrComments = CType(dr.Item("COMMENTS"), String)
                If Not dr.IsNull("INTERNAL_COMMENTS") Then mstrInternalComments = CType(dr.Item("INTERNAL_COMMENTS"), String)
                If Not dr.IsNull("DELIVERY_REFERENCE") Then mstrDeliveryReference = CType(dr.Item("DELIVERY_REFERENCE"), String)
                If Not dr.IsNull("START_DATE") Then mdtStartDate = CType(dr.Item("START_DATE"), Date)
                If Not dr.IsNull("END_DATE") Then mdtEndDate = CType(dr.Item("END_DATE"), Date)
                If Not dr.IsNull("TRANSPORT") Then mintTransport = CType(dr.Item("TRANSPORT"), Integer)
                If Not dr.IsNull("DELIVERY_TERMS") Then mintDeliveryTerms = CType(dr.Item("DELIVERY_TERMS"), Integer)
                If Not dr.IsNull("TRANSACTION_TYPE") Then mstrTransactionType = CType(dr.Item("TRANSACTION_TYPE"), String)
                If Not dr.IsNull("COUNTRY_OF_ORIGIN") Then mintCountryOfOrigin = CType(dr.Item("COUNTRY_OF_ORIGIN"), Integer)
                If Not dr.IsNull("EU_COUNTRY") Then mintEuCountry = CType(dr.Item("EU_COUNTRY"), Integer)
                If Not dr.IsNull("MASS") Then mdblMass = CType(dr.Item("MASS"), Double)
                ' This is the only column in this audit group that is read without IsNull, so a
                ' null here aborts the load.
                mdtCreatedDate = CType(dr.Item("CREATED_DATE"), Date)
                If Not dr.IsNull("CREATED_BY") Then mstrCreatedBy = CType(dr.Item("CREATED_BY"), String)
                If Not dr.IsNull("LAST_MODIFIED_DATE") Then mdtLastModifiedDate = CType(dr.Item("LAST_MODIFIED_DATE"), Date)
                If Not dr.IsNull("LAST_MODIFIED_BY") Then mstrLastModifiedBy = CType(dr.Item("LAST_MODIFIED_BY"), String)
                If Not dr.IsNull("AUTHORISATION_DATE") Then mdtAuthorisationDate = CType(dr.Item("AUTHORISATION_DATE"), Date)
                If Not dr.IsNull("AUTHORISED_BY") Then mstrAuthorisedBy = CType(dr.Item("AUTHORISED_BY"), String)
                If Not dr.IsNull("CONVERSION_DATE") Then mdtConversionDate = CType(dr.Item("CONVERSION_DATE"), Date)
                If Not dr.IsNull("CONVERTED_BY") Then mstrConvertedBy = CType(dr.Item("CONVERTED_BY"), String)
                If Not dr.IsNull("CANCELLATION_DATE") Then mdtCancellationDate = CType(dr.Item("CANCELLATION_DATE"), Date)
                If Not dr.IsNull("CANCELLED_BY") Then mstrCancelledBy = CType(dr.Item("CANCELLED_BY"), String)
                If Not dr.IsNull("CANCEL_REASON") Then mstrCancelReason = CType(dr.Item("CANCEL_REASON"), String)
                If Not dr.IsNull("PAYMENT_TERM_CODE") Then mstrPaymentTermCode = CType(dr.Item("PAYMENT_TERM_CODE"), String)
                If Not dr.IsNull("CONTACT_ID") Then mintContactID = CType(dr.Item("CONTACT_ID"), Integer)
                If Not dr.IsNull("ORIGINATING_PROGRAM") Then mstrOriginatingProgram = CType(dr.Item("ORIGINATING_PROGRAM"), String)
                If Not dr.IsNull("ORIGINATING_SCREEN") Then mstrOriginatingScreen = CType(dr.Item("ORIGINATING_SCREEN"), String)
                ' This is set only after every assignment has succeeded, so any exception above
                ' leaves the result False.
                blnReturn = True
            End If

            ' Drops the references to the adapter and data set. The command is left as it is.
            adpSelect = Nothing
            dsLookup = Nothing

        Catch excError As Exception
            ' The message is kept for the caller, and it is also printed to the console only when
            ' mblnTesting is set.
            mstrErrorMessage = excError.Message
            If mblnTesting Then Console.WriteLine(mstrErrorMessage)
        End Try

        ' This runs after both success and a caught error, since the Catch returns nothing and
        ' lets execution fall through to it.
        cnCompany.Close()

        ' A False result with an empty mstrErrorMessage means no single row matched, while a False
        ' result with a message means an exception was caught.
        Return blnReturn

    End Function

End Class
