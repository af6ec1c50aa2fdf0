''' <summary>
''' Wraps DrmExt.dll for V3.4 of Dream (DreamVersion 304). It keeps one handle for each kind of
''' session (connection, input, account, allocation, order) and exposes the ss methods that
''' clsDreamExternalConnection calls on those handles. From this version on the ledger also takes
''' account entities and orders. The methods catch library exceptions and return False, 0 or an
''' empty string instead of throwing.
''' </summary>
Public Class clsDream34

    ' This is the DRMEXTDLL.DLL interface to V3.4 of Dream
    '//////////////////////////////////////////////////////
    ' Only the entry points these wrappers call are declared. Declare passes String arguments as
    ' ANSI text, Boolean as a 4-byte Windows BOOL, Integer as 32 bits and Short as 16 bits.
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' DB functions
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Declare Function SqsInitDBProc Lib "DrmExt.dll" () As Boolean
    Declare Function SqsEndDBProc Lib "DrmExt.dll" () As Boolean
    Declare Function SqsConnectDB Lib "DrmExt.dll" (ByVal ServerName As String, ByVal DBName As String, ByVal UserName As String, ByVal UserPassword As String, ByVal UserCompany As String) As Integer
    Declare Function SqsDisconnectDB Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Boolean

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Input Manager functions
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Declare Function SqsOpenInput Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Declare Function SqsCloseInput Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean
    Declare Function SqsSetOption Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal mOption As Short, ByVal OptionValue As Short, ByVal OptionString As String) As Boolean
    Declare Function SqsGetDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocumentType As String, ByVal DocNum As Integer, ByVal ReverseValues As Boolean) As Boolean
    Declare Function SqsCopyDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DestDoctype As String, ByVal DestDocnum As Integer, ByVal SourceDoctype As String, ByVal SourceDocnum As Integer, ByVal ReverseValues As Boolean) As Boolean
    Declare Function SqsDeleteDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocumentType As String, ByVal DocNum As Integer) As Boolean
    Declare Function SqsStartDocumentType Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocumentType As String) As Boolean
    Declare Function SqsStartDocument Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal DocNum As Integer) As Boolean
    Declare Function SqsGetDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
    Declare Function SqsGetPostedDocumentNumber Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Integer
    Declare Function SqsSetItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Declare Function SqsSetRowItem Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal Row As Short, ByVal ItemID As Short, ByVal ItemValue As String) As Boolean
    Declare Function SqsValidate Lib "DrmExt.dll" (ByVal SqsInput As Integer, ByVal nOption As Short) As Boolean
    Declare Function SqsPost Lib "DrmExt.dll" (ByVal SqsInput As Integer) As Boolean
    Declare Function SqsGetVBErrorText Lib "DrmExt.dll" () As String
    Declare Function SqsGetErrorNumber Lib "DrmExt.dll" () As Short

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Account & Entity functions
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Declare Function SqsOpenAccount Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Declare Function SqsCloseAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Declare Function SqsGetAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Ledger As String, ByVal Account As String) As Boolean
    Declare Function SqsNewAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal Ledger As String, ByVal Account As String) As Boolean
    Declare Function SqsSetAccountItem Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal ItemID As Short, ByVal Value As String) As Boolean
    Declare Function SqsUpdateAccount Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Declare Function SqsSetAccountEntityItem Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal wItemID As Short, ByVal lpValue As String) As Boolean
    Declare Function SqsSetAccountEntityItemByName Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal lpItem As String, ByVal lpValue As String) As Boolean
    Declare Function SqsUpdateAccountEntity Lib "DrmExt.dll" (ByVal SqsAccount As Integer) As Boolean
    Declare Function SqsNewAccountEntity Lib "DrmExt.dll" (ByVal SqsAccount As Integer, ByVal lpEntity As String) As Boolean

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Allocation Functions
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Declare Function SqsAllocOpen Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Declare Function SqsAllocPost Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Declare Function SqsAllocClose Lib "DrmExt.dll" (ByVal SqsAlloc As Integer) As Boolean
    Declare Function SqsAllocSelectDetails Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Nominal As String, ByVal Account As String, ByVal WhereClause As String, ByVal OrderBy As String) As Short
    Declare Function SqsAllocateRow Lib "DrmExt.dll" (ByVal SqsAlloc As Integer, ByVal Row As Short, ByVal Allocate As Boolean) As Boolean

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Order Functions
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Declare Function SqsOpenOrder Lib "DrmExt.dll" (ByVal SqsDB As Integer) As Integer
    Declare Function SqsCloseOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean
    Declare Function SqsStartOrderType Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal DocumentType As String) As Boolean
    Declare Function SqsStartOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal lDocNum As Integer) As Boolean
    Declare Function SqsSetOrderOption Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iOption As Short, ByVal iOptionValue As Short, ByVal sOptionString As String) As Boolean
    Declare Function SqsSetOrderItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iItemID As Short, ByVal sItemValue As String) As Boolean
    Declare Function SqsSetOrderRowItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRow As Short, ByVal iItemID As Short, ByVal sItemValue As String) As Boolean
    Declare Function SqsGetVBOrderItem Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iItemID As Short) As String
    Declare Function SqsValidateOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iOption As Short) As Boolean
    Declare Function SqsValidateOrderRow Lib "DrmExt.dll" (ByVal SqsPOrder As Integer, ByVal iRow As Short, ByVal iOption As Short) As Boolean
    Declare Function SqsPostOrder Lib "DrmExt.dll" (ByVal SqsPOrder As Integer) As Boolean

    ''' <summary>
    ''' Each handle is 0 when nothing is open. One instance holds one handle of each kind.
    ''' </summary>
    Protected mintDBID As Integer
    Protected mintInputID As Integer
    Protected mintAccountID As Integer
    Protected mintAllocID As Integer
    Protected mintOrderID As Integer
    Protected mstrDocType As String = ""
    Protected mstrOrderType As String = ""
    Protected mstrNewOrderNumber As String = ""

#Region " Connection and input "

    Public Function ssConnect(strServerName As String, strDBName As String,
                              strUserName As String, strUserPassword As String,
                              strUserCompany As String) As Integer
        ' A failed or throwing connect (also a DrmExt.dll that cannot be loaded) leaves 0.
        mintDBID = 0
        Try
            SqsInitDBProc()
            mintDBID = SqsConnectDB(strServerName, strDBName, strUserName, strUserPassword, strUserCompany)
        Catch ex As Exception
        End Try
        Return mintDBID
    End Function

    Public Function ssDisConnect() As Boolean
        ssDisConnect = False
        Try
            ssDisConnect = SqsDisconnectDB(mintDBID)
            SqsEndDBProc()
            mintDBID = 0
        Catch ex As Exception
        End Try
    End Function

    Public Function ssStartInput() As Integer
        mintInputID = 0
        Try
            mintInputID = SqsOpenInput(mintDBID)
        Catch ex As Exception
        End Try
        Return mintInputID
    End Function

    Public Function ssStopInput() As Boolean
        ssStopInput = False
        Try
            ssStopInput = SqsCloseInput(mintInputID)
            mintInputID = 0
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Applies the fixed input options of a posting run (as V3.3), call it after ssStartInput.
    ''' The third argument accepts tax dates outside the tax period. True when every option was
    ''' taken; the first option the library rejects stops the method.
    ''' </summary>
    Public Function ssSetOptions(ByVal blnSuppressXrefs As Boolean, ByVal strCurrency As String, ByVal blnIgnoreTaxDates As Boolean) As Boolean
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

    Public Function ssOpenDocument(ByVal strDocumentType As String, ByVal strTranType As String,
                                   ByVal intDocumentNumber As Integer, ByVal blnReverseValues As Boolean) As Boolean
        ssOpenDocument = False
        If strDocumentType = "" Or strTranType = "" Then Exit Function
        mstrDocType = strDocumentType
        Try
            If Not SqsStartDocumentType(mintInputID, strDocumentType) Then Exit Function
            If Not SqsGetDocument(mintInputID, strDocumentType, intDocumentNumber, blnReverseValues) Then Exit Function
            ssOpenDocument = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The default Date leaves the due date alone; any other date goes to row 1.
    ''' </summary>
    Public Function ssUpdateDocument(Optional ByVal dtDueDate As Date = #12:00:00 AM#) As Boolean
        ssUpdateDocument = False
        Try
            If dtDueDate <> #12:00:00 AM# Then
                If Not SqsSetRowItem(mintInputID, 1, QC_DUEDATE, Format(dtDueDate, "dd.MM.yyyy")) Then Exit Function
            End If
            ssUpdateDocument = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Number 0 asks the library for the next document number. Empty types or a default date
    ''' return False before any library call.
    ''' </summary>
    Public Function ssStartDocument(ByVal strDocumentType As String, ByVal strTranType As String,
                                  ByVal dtDocumentDate As Date, ByVal intDocumentNumber As Integer,
                                  ByVal strYearCode As String, ByVal strPeriod As String) As Boolean
        ssStartDocument = False
        If strDocumentType = "" Or strTranType = "" Then Exit Function
        If dtDocumentDate = #12:00:00 AM# Then Exit Function
        mstrDocType = strDocumentType
        Try
            If intDocumentNumber = 0 Then intDocumentNumber = SqsGetDocumentNumber(mintInputID)
            If Not SqsStartDocumentType(mintInputID, strDocumentType) Then Exit Function
            If Not SqsStartDocument(mintInputID, intDocumentNumber) Then Exit Function
            If Not SqsSetItem(mintInputID, QC_DOCDATE, Format(dtDocumentDate, "dd.MM.yyyy")) Then Exit Function
            If strYearCode <> "" Then
                If Not SqsSetItem(mintInputID, QC_YEARCODE, strYearCode) Then Exit Function
            End If
            If strPeriod <> "" Then
                If Not SqsSetItem(mintInputID, QC_PERIOD, strPeriod) Then Exit Function
            End If
            ssStartDocument = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Writes one row of the open document. Empty codes, a zero user value and the default date
    ''' are not sent. A rate above 0 also sends the nominal and account currency values.
    ''' </summary>
    Public Function ssAddLine(ByVal intRowNumber As Integer,
                                ByVal strDescription As String,
                                ByVal dblValue As Double, ByVal intDPs As Integer,
                                ByVal dblDefaultFXrate As Double,
                                ByVal strNominalCode As String, ByVal strAccount1Code As String,
                                ByVal strAccount2Code As String, ByVal dblUserValue As Double,
                                ByVal strUF1 As String,
                                ByVal strUF2 As String, ByVal strUF3 As String,
                                ByVal dtDueDate As Date, ByVal strTranType As String) As Boolean
        ssAddLine = False
        Try
            If Not SqsSetRowItem(mintInputID, intRowNumber, QC_NOMINAL, strNominalCode) Then Exit Function
            If Not SqsSetRowItem(mintInputID, intRowNumber, QC_DESCRIPTION, strDescription) Then Exit Function
            If Not SqsSetRowItem(mintInputID, intRowNumber, QC_VALUE, Math.Round(dblValue, intDPs)) Then Exit Function
            If strAccount1Code <> "" Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_ACCOUNT, strAccount1Code) Then Exit Function
            End If
            If strAccount2Code <> "" Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_L3ACCOUNT, strAccount2Code) Then Exit Function
            End If
            If dblUserValue <> 0 Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_USERVALUE, Math.Round(dblUserValue, 2)) Then Exit Function
            End If
            If strUF1 <> "" Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD1, strUF1) Then Exit Function
            End If
            If strUF2 <> "" Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD2, strUF2) Then Exit Function
            End If
            If strUF3 <> "" Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_USERFIELD3, strUF3) Then Exit Function
            End If
            If dtDueDate <> #12:00:00 AM# Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_DUEDATE, Format(dtDueDate, "dd.MM.yyyy")) Then Exit Function
            End If
            If strTranType <> "" Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_TRANTYPE, strTranType) Then Exit Function
            End If
            If dblDefaultFXrate > 0 Then
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_NOMCURRENCY, Math.Round(dblValue * dblDefaultFXrate, intDPs)) Then Exit Function
                If Not SqsSetRowItem(mintInputID, intRowNumber, QC_ACCCURRENCY, Math.Round(dblValue * dblDefaultFXrate, intDPs)) Then Exit Function
            End If
            ssAddLine = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' "" when the document is valid; otherwise a message with the ledger's error number.
    ''' </summary>
    Public Function ssValidate() As String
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
    ''' "TYPE.N" for the posted document; "" when the post fails.
    ''' </summary>
    Public Function ssPost() As String
        ssPost = ""
        Try
            If SqsPost(mintInputID) Then
                Return mstrDocType & "." & SqsGetPostedDocumentNumber(mintInputID)
            End If
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Copies the document into strNewDocType under the same number with reversed values and
    ''' returns the new "TYPE.N", or "" when the copy fails.
    ''' </summary>
    Public Function ssReverseDocument(ByVal strDoctype As String, ByVal intDocNum As Integer, ByVal strNewDocType As String) As String
        ssReverseDocument = ""
        Try
            If SqsCopyDocument(mintInputID, strNewDocType, intDocNum, strDoctype, intDocNum, True) Then
                Return strNewDocType & "." & SqsGetPostedDocumentNumber(mintInputID)
            End If
        Catch ex As Exception
        End Try
    End Function

    Public Function ssDeleteDocument(ByVal strDoctype As String, ByVal intDocNum As Integer) As Boolean
        ssDeleteDocument = False
        Try
            ssDeleteDocument = SqsDeleteDocument(mintInputID, strDoctype, intDocNum)
        Catch ex As Exception
        End Try
    End Function

#End Region

#Region " Accounts and entities "

    Public Function ssOpenAccount() As Integer
        mintAccountID = 0
        Try
            mintAccountID = SqsOpenAccount(mintDBID)
        Catch ex As Exception
        End Try
        Return mintAccountID
    End Function

    Public Function ssGetAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        ssGetAccount = False
        Try
            ssGetAccount = SqsGetAccount(mintAccountID, strLedger, strAccount)
        Catch ex As Exception
        End Try
    End Function

    Public Function ssNewAccount(ByVal strLedger As String, ByVal strAccount As String) As Boolean
        ssNewAccount = False
        Try
            ssNewAccount = SqsNewAccount(mintAccountID, strLedger, strAccount)
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' The title is always written; an empty text or an access of 3 is not sent.
    ''' </summary>
    Public Function ssSetAccountBasicItems(ByVal strTitle As String, Optional ByVal strInputAllowed As String = "",
                                       Optional ByVal strCurrency As String = "",
                                       Optional ByVal shtAccess As Short = 3,
                                       Optional ByVal strDetailStatus As String = "O",
                                       Optional ByVal strExternalAlloc As String = "N") As Boolean
        ssSetAccountBasicItems = False
        Try
            If Not SqsSetAccountItem(mintAccountID, QC_TITLE, strTitle) Then Exit Function
            If strInputAllowed <> "" Then
                If Not SqsSetAccountItem(mintAccountID, QC_INPUTALLOWED, strInputAllowed) Then Exit Function
            End If
            If strCurrency <> "" Then
                If Not SqsSetAccountItem(mintAccountID, QC_CURRENCY, strCurrency) Then Exit Function
            End If
            If shtAccess <> 3 Then
                If Not SqsSetAccountItem(mintAccountID, QC_ACCESS, shtAccess.ToString) Then Exit Function
            End If
            If strDetailStatus <> "" Then
                If Not SqsSetAccountItem(mintAccountID, QC_DETAILSTATUS, strDetailStatus) Then Exit Function
            End If
            If strExternalAlloc <> "" Then
                If Not SqsSetAccountItem(mintAccountID, QC_EXTERNALALLOC, strExternalAlloc) Then Exit Function
            End If
            ssSetAccountBasicItems = True
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Every item is written, also when empty, except an empty address format; pass the current
    ''' value of each field that must survive.
    ''' </summary>
    Public Function ssSetAccountAddressItems(ByVal strAddressName As String, ByVal strAddress1 As String,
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

    Public Function ssUpdateAccount() As Boolean
        ssUpdateAccount = False
        Try
            ssUpdateAccount = SqsUpdateAccount(mintAccountID)
        Catch ex As Exception
        End Try
    End Function

    Public Function ssCloseAccount() As Boolean
        ssCloseAccount = False
        Try
            ssCloseAccount = SqsCloseAccount(mintAccountID)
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

#Region " Allocations "

    Public Function ssStartAlloc() As Integer
        mintAllocID = 0
        Try
            mintAllocID = SqsAllocOpen(mintDBID)
        Catch ex As Exception
        End Try
        Return mintAllocID
    End Function

    ''' <summary>
    ''' Number of open details selected, or -1. As in V3.3 the allocation calls let library
    ''' exceptions reach the caller.
    ''' </summary>
    Public Function ssAllocSelectDetails(ByVal strNom As String, ByVal strAcc As String, ByVal strCriteria As String) As Short
        Return SqsAllocSelectDetails(mintAllocID, strNom, strAcc, strCriteria, "")
    End Function

    Public Function ssAllocateRow(ByVal r As Short) As Boolean
        Return SqsAllocateRow(mintAllocID, r, True)
    End Function

    Public Function ssAllocPost() As Boolean
        Return SqsAllocPost(mintAllocID)
    End Function

    Public Function ssCloseAlloc() As Boolean
        Return SqsAllocClose(mintAllocID)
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
    Public Function ssGetVBErrorText() As String
        ssGetVBErrorText = ""
        Try
            If SqsGetErrorNumber() <> 0 Then ssGetVBErrorText = SqsGetVBErrorText()
        Catch ex As Exception
        End Try
    End Function

    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    ' Item and option codes used above (same codes as V3.3)
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Const QC_ACCCURRENCY As Short = 2001
    Public Const QC_ACCESS As Short = 2002
    Public Const QC_ACCOUNT As Short = 2003
    Public Const QC_ADDRESSNAME As Short = 2007
    Public Const QC_ADDRESS1 As Short = 2008
    Public Const QC_ADDRESS2 As Short = 2009
    Public Const QC_ADDRESS3 As Short = 2010
    Public Const QC_CONTACT As Short = 2033
    Public Const QC_COUNTRY As Short = 2034
    Public Const QC_COUNTY As Short = 2035
    Public Const QC_CURRENCY As Short = 2037
    Public Const QC_DESCRIPTION As Short = 2038
    Public Const QC_DETAILSTATUS As Short = 2039
    Public Const QC_DOCDATE As Short = 2044
    Public Const QC_DUEDATE As Short = 2047
    Public Const QC_EXTERNALALLOC As Short = 2049
    Public Const QC_FAXNO As Short = 2052
    Public Const QC_NOMCURRENCY As Short = 2074
    Public Const QC_NOMINAL As Short = 2076
    Public Const QC_PERIOD As Short = 2081
    Public Const QC_POSTCODE1 As Short = 2083
    Public Const QC_POSTCODE2 As Short = 2084
    Public Const QC_POSTTOWN As Short = 2085
    Public Const QC_PRENAME As Short = 2086
    Public Const QC_SALUTATION As Short = 2095
    Public Const QC_TAXCTRYCODE As Short = 2104
    Public Const QC_TAXNUMBER As Short = 2106
    Public Const QC_TELEPHONE As Short = 2109
    Public Const QC_TITLE As Short = 2115
    Public Const QC_USERVALUE As Short = 2124
    Public Const QC_VALUE As Short = 2125
    Public Const QC_YEARCODE As Short = 2128
    Public Const QC_ADDRESSFORMAT As Short = 2244
    Public Const QC_USERFIELD1 As Short = 2278
    Public Const QC_USERFIELD2 As Short = 2279
    Public Const QC_USERFIELD3 As Short = 2280
    Public Const QC_INPUTALLOWED As Short = 2281
    Public Const QC_L3ACCOUNT As Short = 2352
    Public Const QC_TELEPHONE2 As Short = 2379
    Public Const QC_ORDNUM As Short = 2399
    Public Const QC_ORDDATE As Short = 2400
    Public Const QC_ADDCODE As Short = 2401
    Public Const QC_DELADDCODE As Short = 2402
    Public Const QC_PRODUCT As Short = 2403
    Public Const QC_ORDQTY As Short = 2404
    Public Const QC_UNITPRICE As Short = 2406
    Public Const QC_TOTALPRICE As Short = 2407
    Public Const QC_FULLDESC As Short = 2410
    Public Const QC_ORDLEDGER As Short = 2411
    Public Const QC_ORDACCOUNT As Short = 2412
    Public Const QC_EMAILADDRESS As Short = 2475
    Public Const QC_INT1 As Short = 2654
    Public Const QC_FLOAT1 As Short = 2658
    Public Const QC_DATE1 As Short = 2662
    Public Const QC_CHAR1_1 As Short = 2666
    Public Const QC_CHAR16_1 As Short = 2674
    Public Const QC_CHAR80_1 As Short = 2682
    Public Const QC_CHAR254_1 As Short = 2684
    Public Const QC_TRANTYPE As Short = 2702

    Public Const SQSOP_WARNINGS As Short = 2
    Public Const SQSOP_SUPPRESSWARNINGS As Short = 1
    Public Const SQSOP_DISCOUNTS As Short = 3
    Public Const SQSOP_SUPPRESSDISCOUNTS As Short = 1
    Public Const SQSOP_CURRENCIES As Short = 4
    Public Const SQSOP_CURRENCIESENTERED As Short = 2
    Public Const SQSOP_DATE_FORMAT As Short = 6
    Public Const SQSOP_DATE_INI As Short = 0
    Public Const SQSOP_DATES As Short = 7
    Public Const SQSOP_AFTER_PERIOD_END As Short = 1
    Public Const SQSOP_AFTER_TODAY As Short = 2
    Public Const SQSOP_BEFORE_OLD_DAYS As Short = 4
    Public Const SQSOP_BEFORE_PERIOD_START As Short = 8
    Public Const SQSOP_LISTS As Short = 8
    Public Const SQSOP_SUPPRESSLISTS As Short = 1
    Public Const SQSOP_TAXDATES As Short = 10
    Public Const SQSOP_INVALIDTAXDATES As Short = 1
    Public Const SQSOP_DOCUMENTCURRENCY As Short = 12
    Public Const SQSOP_SETCURRENCY As Short = 2
    Public Const SQSOP_NOCURRENCY As Short = 3
    Public Const SQSOP_XREF As Short = 14
    Public Const SQSOP_SHOWXREF As Short = 0
    Public Const SQSOP_SUPPRESSXREF As Short = 1
    Public Const SQSOP_CLOSED_PERIODS As Short = 17
    Public Const SQSOP_ALLOW_CLOSED_PERIODS As Short = 0
    Public Const SQSOP_EMPTYDELIVERYDATES As Short = 25
    Public Const SQSOP_EDD_SETTOORDERDATE As Short = 0

    Public Const VALIDATE_ALL As Short = 0

End Class
