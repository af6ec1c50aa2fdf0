''' <summary>
''' Wraps DrmExt.dll for V3.4 of Dream (DreamVersion 304). It takes the declarations, constants,
''' handles and ss methods of V3.3 from clsDream33 and adds what V3.4 brings: ssSetOptions with the
''' tax-date choice, account entities and orders. Where V3.4 behaves differently from V3.3
''' (ssValidate, ssReverseDocument, ssSetAccountAddressItems, ssGetVBErrorText) the method here
''' shadows the one of clsDream33. The methods catch library exceptions and return False, 0 or an
''' empty string instead of throwing.
''' </summary>
Public Class clsDream34
    Inherits clsDream33

    ' This is the DRMEXTDLL.DLL interface to V3.4 of Dream
    '//////////////////////////////////////////////////////
    ' The other entry points and all item and option codes are declared in clsDream33.
    Declare Function SqsCopyDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DestDoctype As String, ByVal DestDocnum As Integer, ByVal SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean

    ''' <summary>
    ''' The order handle is 0 when no order is open. The connection, input and account handles are
    ''' those of clsDream33.
    ''' </summary>
    Protected mintOrderID As Integer
    Protected mstrOrderType As String = ""
    Protected mstrNewOrderNumber As String = ""

#Region " Input options "

    ''' <summary>
    ''' Applies the fixed input options of a posting run (as V3.3), call it after ssStartInput.
    ''' The third argument accepts tax dates outside the tax period. True when every option was
    ''' taken; the first option the library rejects stops the method.
    ''' </summary>
    Public Overloads Function ssSetOptions(ByVal blnSuppressXrefs As Boolean, ByVal strCurrency As String, ByVal blnIgnoreTaxDates As Boolean) As Boolean
        Return SetInputOptions(blnSuppressXrefs, strCurrency, blnIgnoreTaxDates, True, True, True, True, True, True, True, True, True)
    End Function

    ''' <summary>
    ''' Sets the input options one by one; a False date or period flag leaves that check on.
    ''' </summary>
    Protected Function SetInputOptions(ByVal blnSuppressXrefs As Boolean, ByVal strCurrency As String, ByVal blnIgnoreTaxDates As Boolean,
                                       ByVal blnBeforePeriodStart As Boolean, ByVal blnAfterPeriodEnd As Boolean,
                                       ByVal blnAfterToday As Boolean, ByVal blnBeforeOldDays As Boolean,
                                       ByVal blnClosedPeriods As Boolean, ByVal blnCurrenciesEntered As Boolean,
                                       ByVal blnSuppressDiscounts As Boolean, ByVal blnSuppressWarnings As Boolean,
                                       ByVal blnSuppressLists As Boolean) As Boolean
        SetInputOptions = False
        Try
            If strCurrency = "" Then
                If Not SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_NOCURRENCY, "") Then Exit Function
            Else
                If Not SqsSetOption(mintInputID, SQSOP_DOCUMENTCURRENCY, SQSOP_SETCURRENCY, strCurrency) Then Exit Function
            End If
            If blnCurrenciesEntered Then
                If Not SqsSetOption(mintInputID, SQSOP_CURRENCIES, SQSOP_CURRENCIESENTERED, "") Then Exit Function
            End If
            If blnSuppressDiscounts Then
                If Not SqsSetOption(mintInputID, SQSOP_DISCOUNTS, SQSOP_SUPPRESSDISCOUNTS, "") Then Exit Function
            End If
            If Not SqsSetOption(mintInputID, SQSOP_DATE_FORMAT, SQSOP_DATE_INI, "") Then Exit Function
            If blnBeforePeriodStart Then
                If Not SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_BEFORE_PERIOD_START, "") Then Exit Function
            End If
            If blnAfterPeriodEnd Then
                If Not SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_AFTER_PERIOD_END, "") Then Exit Function
            End If
            If blnAfterToday Then
                If Not SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_AFTER_TODAY, "") Then Exit Function
            End If
            If blnBeforeOldDays Then
                If Not SqsSetOption(mintInputID, SQSOP_DATES, SQSOP_BEFORE_OLD_DAYS, "") Then Exit Function
            End If
            If blnClosedPeriods Then
                If Not SqsSetOption(mintInputID, SQSOP_CLOSED_PERIODS, SQSOP_ALLOW_CLOSED_PERIODS, "") Then Exit Function
            End If
            If blnIgnoreTaxDates Then
                If Not SqsSetOption(mintInputID, SQSOP_TAXDATES, SQSOP_INVALIDTAXDATES, "") Then Exit Function
            End If
            If Not SqsSetOption(mintInputID, SQSOP_XREF, If(blnSuppressXrefs, SQSOP_SUPPRESSXREF, SQSOP_SHOWXREF), "") Then Exit Function
            If blnSuppressWarnings Then
                If Not SqsSetOption(mintInputID, SQSOP_WARNINGS, SQSOP_SUPPRESSWARNINGS, "") Then Exit Function
            End If
            If blnSuppressLists Then
                If Not SqsSetOption(mintInputID, SQSOP_LISTS, SQSOP_SUPPRESSLISTS, "") Then Exit Function
            End If
            SetInputOptions = True
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region " Documents "

    ''' <summary>
    ''' "" when the document is valid; otherwise a message with the ledger's error number.
    ''' </summary>
    Public Shadows Function ssValidate() As String
        ssValidate = ""
        Try
            Dim intError As Integer
            If Not SqsValidate(mintInputID, VALIDATE_ALL) Then
                intError = SqsGetErrorNumber()
                Return "Dream validation error " & intError.ToString
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Copies the document into strNewDocType under the same number with reversed values and
    ''' returns the new "TYPE.N", or "" when the copy fails.
    ''' </summary>
    Public Shadows Function ssReverseDocument(ByVal strDoctype As String, ByVal intDocNum As Integer, ByVal strNewDocType As String) As String
        ssReverseDocument = ""
        Try
            If SqsCopyDocument(mintInputID, strNewDocType, intDocNum, strDoctype, intDocNum, True) Then
                Return strNewDocType & "." & SqsGetPostedDocumentNumber(mintInputID)
            End If
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region " Accounts and entities "

    ''' <summary>
    ''' Every item is written, also when empty, except an empty address format; pass the current
    ''' value of each field that must survive.
    ''' </summary>
    Public Shadows Function ssSetAccountAddressItems(ByVal strAddressName As String, ByVal strAddress1 As String,
                                                ByVal strPostTown As String, Optional ByVal strAddressFormat As String = "GB",
                                                Optional ByVal strPrename As String = "",
                                                Optional ByVal strAddress2 As String = "",
                                                Optional ByVal strAddress3 As String = "",
                                                Optional ByVal strCounty As String = "",
                                                Optional ByVal strCountry As String = "",
                                                Optional ByVal strPostCode1 As String = "",
                                                Optional ByVal strPostCode2 As String = "",
                                                Optional ByVal strContact As String = "",
                                                Optional ByVal strSalutation As String = "",
                                                Optional ByVal strTaxCtryCode As String = "GB",
                                                Optional ByVal strTaxNumber As String = "",
                                                Optional ByVal strPhone As String = "",
                                                Optional ByVal strEmail As String = "",
                                                Optional ByVal strFax As String = "",
                                                Optional ByVal strPhone2 As String = "") As Boolean
        ssSetAccountAddressItems = False
        Try
            If Not SqsSetAccountItem(mintAccountID, QC_ADDRESSNAME, strAddressName) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_ADDRESS1, strAddress1) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_POSTTOWN, UCase(strPostTown)) Then Exit Function
            If strAddressFormat <> "" Then
                If Not SqsSetAccountItem(mintAccountID, QC_ADDRESSFORMAT, strAddressFormat) Then Exit Function
            End If
            If Not SqsSetAccountItem(mintAccountID, QC_PRENAME, strPrename) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_ADDRESS2, strAddress2) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_ADDRESS3, strAddress3) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_COUNTY, strCounty) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_COUNTRY, strCountry) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_POSTCODE1, strPostCode1) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_POSTCODE2, strPostCode2) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_CONTACT, strContact) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_SALUTATION, strSalutation) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_TAXCTRYCODE, strTaxCtryCode) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_TAXNUMBER, strTaxNumber) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_TELEPHONE, strPhone) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_EMAILADDRESS, strEmail) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_FAXNO, strFax) Then Exit Function
            If Not SqsSetAccountItem(mintAccountID, QC_TELEPHONE2, strPhone2) Then Exit Function
            ssSetAccountAddressItems = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Adds an entity of the given name to the account held open by ssGetAccount/ssNewAccount.
    ''' </summary>
    Public Function ssAddNewEntity(ByVal strEntity As String) As Boolean
        ssAddNewEntity = False
        Try
            ssAddNewEntity = SqsNewAccountEntity(mintAccountID, strEntity)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes the standard entity items from the arrays: element i of each array goes to the i-th
    ''' item of its kind (4 integers, 4 floats, 4 dates, 8 one-character, 8 16-character, 2
    ''' 80-character and 2 254-character items). A missing array, an element beyond its kind's
    ''' items or a default date is not sent.
    ''' </summary>
    Public Function ssSetEntityStandardItems(ByVal intINT As Integer(), ByVal dblFLOAT As Double(), ByVal dtDATE As Date(),
                                             ByVal strCHAR1 As String(), ByVal strCHAR16 As String(),
                                             ByVal strCHAR80 As String(), ByVal strCHAR254 As String()) As Boolean
        ssSetEntityStandardItems = False
        Dim i As Integer
        Try
            If intINT IsNot Nothing Then
                For i = 0 To Math.Min(intINT.Length, 4) - 1
                    If Not SqsSetAccountEntityItem(mintAccountID, QC_INT1 + i, intINT(i).ToString) Then Exit Function
                Next
            End If
            If dblFLOAT IsNot Nothing Then
                For i = 0 To Math.Min(dblFLOAT.Length, 4) - 1
                    If Not SqsSetAccountEntityItem(mintAccountID, QC_FLOAT1 + i, dblFLOAT(i).ToString) Then Exit Function
                Next
            End If
            If dtDATE IsNot Nothing Then
                For i = 0 To Math.Min(dtDATE.Length, 4) - 1
                    If dtDATE(i) <> #12:00:00 AM# Then
                        If Not SqsSetAccountEntityItem(mintAccountID, QC_DATE1 + i, Format(dtDATE(i), "dd.MM.yyyy")) Then Exit Function
                    End If
                Next
            End If
            If Not SetEntityTexts(QC_CHAR1_1, 8, strCHAR1) Then Exit Function
            If Not SetEntityTexts(QC_CHAR16_1, 8, strCHAR16) Then Exit Function
            If Not SetEntityTexts(QC_CHAR80_1, 2, strCHAR80) Then Exit Function
            If Not SetEntityTexts(QC_CHAR254_1, 2, strCHAR254) Then Exit Function
            ssSetEntityStandardItems = True
        Catch ex As Exception
        End Try
    End Function

    Private Function SetEntityTexts(ByVal shtFirstItem As Short, ByVal intItems As Integer, ByVal strValues As String()) As Boolean
        If strValues Is Nothing Then Return True
        For i As Integer = 0 To Math.Min(strValues.Length, intItems) - 1
            If Not SqsSetAccountEntityItem(mintAccountID, shtFirstItem + i, If(strValues(i), "")) Then Return False
        Next
        Return True
    End Function

    Public Function ssSetEntityItemByName(ByVal strName As String, ByVal strValue As String) As Boolean
        ssSetEntityItemByName = False
        Try
            ssSetEntityItemByName = SqsSetAccountEntityItemByName(mintAccountID, strName, strValue)
        Catch ex As Exception
        End Try
    End Function

    Public Function ssUpdateAccountEntity() As Boolean
        ssUpdateAccountEntity = False
        Try
            ssUpdateAccountEntity = SqsUpdateAccountEntity(mintAccountID)
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region " Orders "

    Public Function ssOpenOrder() As Integer
        mintOrderID = 0
        Try
            mintOrderID = SqsOpenOrder(mintDBID)
        Catch ex As Exception
        End Try
        Return mintOrderID
    End Function

    ''' <summary>
    ''' Starts an order of the given type on the order handle; number 0 leaves the numbering to the
    ''' ledger. An empty trantype is not sent.
    ''' </summary>
    Public Function ssStartOrder(ByVal strOrderType As String, ByVal strTranType As String, ByVal intDocNum As Integer) As Boolean
        ssStartOrder = False
        If strOrderType = "" Then Exit Function
        mstrOrderType = strOrderType
        mstrNewOrderNumber = ""
        Try
            If Not SqsStartOrderType(mintOrderID, strOrderType) Then Exit Function
            If Not SqsStartOrder(mintOrderID, intDocNum) Then Exit Function
            If strTranType <> "" Then
                If Not SqsSetOrderItem(mintOrderID, QC_TRANTYPE, strTranType) Then Exit Function
            End If
            ssStartOrder = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The fixed order options of a posting run: no warnings or lists, dates as in the INI file,
    ''' empty delivery dates take the order date.
    ''' </summary>
    Public Function ssSetOrderOptions() As Boolean
        ssSetOrderOptions = False
        Try
            If Not SqsSetOrderOption(mintOrderID, SQSOP_WARNINGS, SQSOP_SUPPRESSWARNINGS, "") Then Exit Function
            If Not SqsSetOrderOption(mintOrderID, SQSOP_LISTS, SQSOP_SUPPRESSLISTS, "") Then Exit Function
            If Not SqsSetOrderOption(mintOrderID, SQSOP_DATE_FORMAT, SQSOP_DATE_INI, "") Then Exit Function
            If Not SqsSetOrderOption(mintOrderID, SQSOP_EMPTYDELIVERYDATES, SQSOP_EDD_SETTOORDERDATE, "") Then Exit Function
            ssSetOrderOptions = True
        Catch ex As Exception
        End Try
    End Function

    Public Function ssSetBasicOrderItems(ByVal strLedger As String, ByVal strAccount As String, ByVal dtOrderDate As Date,
                                         ByVal strInvAdd As String, ByVal strDelyAdd As String) As Boolean
        ssSetBasicOrderItems = False
        Try
            If Not SqsSetOrderItem(mintOrderID, QC_ORDLEDGER, strLedger) Then Exit Function
            If Not SqsSetOrderItem(mintOrderID, QC_ORDACCOUNT, strAccount) Then Exit Function
            If dtOrderDate <> #12:00:00 AM# Then
                If Not SqsSetOrderItem(mintOrderID, QC_ORDDATE, Format(dtOrderDate, "dd.MM.yyyy")) Then Exit Function
            End If
            If strInvAdd <> "" Then
                If Not SqsSetOrderItem(mintOrderID, QC_ADDCODE, strInvAdd) Then Exit Function
            End If
            If strDelyAdd <> "" Then
                If Not SqsSetOrderItem(mintOrderID, QC_DELADDCODE, strDelyAdd) Then Exit Function
            End If
            ssSetBasicOrderItems = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes one order row. Empty texts and the default due date are not sent.
    ''' </summary>
    Public Function ssAddOrderItem(ByVal intRowNumber As Integer, ByVal strLedger As String, ByVal strAccount As String,
                                   ByVal strProduct As String, ByVal strDescription As String, ByVal strFullDesc As String,
                                   ByVal dblPrice As Double, ByVal dblQuantity As Double, ByVal dblValue As Double,
                                   ByVal dtDueDate As Date, ByVal strNominalCode As String,
                                   ByVal strAccount1Code As String, ByVal strAccount2Code As String, ByVal strYearCode As String,
                                   ByVal strPeriod As String, ByVal strUF1 As String, ByVal strUF2 As String, ByVal strUF3 As String) As Boolean
        ssAddOrderItem = False
        Try
            Dim colItems As New List(Of KeyValuePair(Of Short, String)) From {
                New KeyValuePair(Of Short, String)(QC_ORDLEDGER, strLedger),
                New KeyValuePair(Of Short, String)(QC_ORDACCOUNT, strAccount),
                New KeyValuePair(Of Short, String)(QC_PRODUCT, strProduct),
                New KeyValuePair(Of Short, String)(QC_DESCRIPTION, strDescription),
                New KeyValuePair(Of Short, String)(QC_FULLDESC, strFullDesc),
                New KeyValuePair(Of Short, String)(QC_UNITPRICE, dblPrice.ToString),
                New KeyValuePair(Of Short, String)(QC_ORDQTY, dblQuantity.ToString),
                New KeyValuePair(Of Short, String)(QC_TOTALPRICE, dblValue.ToString),
                New KeyValuePair(Of Short, String)(QC_DUEDATE, If(dtDueDate = #12:00:00 AM#, "", Format(dtDueDate, "dd.MM.yyyy"))),
                New KeyValuePair(Of Short, String)(QC_NOMINAL, strNominalCode),
                New KeyValuePair(Of Short, String)(QC_ACCOUNT, strAccount1Code),
                New KeyValuePair(Of Short, String)(QC_L3ACCOUNT, strAccount2Code),
                New KeyValuePair(Of Short, String)(QC_YEARCODE, strYearCode),
                New KeyValuePair(Of Short, String)(QC_PERIOD, strPeriod),
                New KeyValuePair(Of Short, String)(QC_USERFIELD1, strUF1),
                New KeyValuePair(Of Short, String)(QC_USERFIELD2, strUF2),
                New KeyValuePair(Of Short, String)(QC_USERFIELD3, strUF3)}
            For Each kvItem In colItems
                If kvItem.Value <> "" Then
                    If Not SqsSetOrderRowItem(mintOrderID, intRowNumber, kvItem.Key, kvItem.Value) Then Exit Function
                End If
            Next
            ssAddOrderItem = True
        Catch ex As Exception
        End Try
    End Function

    Public Function ssValidateOrderRow(ByVal intRowNumber As Integer) As Boolean
        ssValidateOrderRow = False
        Try
            ssValidateOrderRow = SqsValidateOrderRow(mintOrderID, intRowNumber, VALIDATE_ALL)
        Catch ex As Exception
        End Try
    End Function

    Public Function ssValidateOrder() As Boolean
        ssValidateOrder = False
        Try
            ssValidateOrder = SqsValidateOrder(mintOrderID, VALIDATE_ALL)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Posts the order; on success ssNewOrderNumber holds "TYPE.N" of the posted order.
    ''' </summary>
    Public Function ssPostOrder() As Boolean
        ssPostOrder = False
        mstrNewOrderNumber = ""
        Try
            If SqsPostOrder(mintOrderID) Then
                mstrNewOrderNumber = mstrOrderType & "." & SqsGetVBOrderItem(mintOrderID, QC_ORDNUM)
                ssPostOrder = True
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' "TYPE.N" of the order posted last by ssPostOrder; "" before a post or after a failed one.
    ''' </summary>
    Public ReadOnly Property ssNewOrderNumber() As String
        Get
            Return mstrNewOrderNumber
        End Get
    End Property

    Public Function ssCloseOrder() As Boolean
        ssCloseOrder = False
        Try
            ssCloseOrder = SqsCloseOrder(mintOrderID)
        Catch ex As Exception
        End Try
    End Function

#End Region

    ''' <summary>
    ''' The ledger's text for the last error, or "" when no error number is set.
    ''' </summary>
    Public Shadows Function ssGetVBErrorText() As String
        ssGetVBErrorText = ""
        Try
            If SqsGetErrorNumber() <> 0 Then ssGetVBErrorText = SqsGetVBErrorText()
        Catch ex As Exception
        End Try
    End Function

End Class
