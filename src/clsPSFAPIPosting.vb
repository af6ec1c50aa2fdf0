' Posts trading documents from the local SQL tables into the MELRETIX ledger through the
' MELRETIXNetObjects API, and also deletes ledger documents, updates account addresses, and posts
' or edits journals. The constructor resolves the posting user's credentials, server and database
' once, and every public method then opens its own API session with them. Each method builds a
' header item with detail lines and userfields and submits it in one UpdateData call. The two
' document-posting methods read header and item rows with parameterised queries and reconcile
' rounding so the lines agree with the header; on success they mark the source document as posted.
' mblnSilent chooses between log-file entries and message boxes, although some paths show a
' message box regardless.
Imports FenbeNix.Net
Imports System.Data.SqlClient
Imports FenbeNix.Net.ssFileServices
Imports FenbeNix.Net.ssStrings
Imports FenbeNix.Net.ssDatesAndTimes
Imports System.Windows.Forms

Public Class clsPSFAPIPosting

    ''' <summary>
    ''' Logon object that supplies the connection string, company code, home currency, server,
    ''' database and the title used on message boxes. It is passed to every lookup helper, so
    ''' replacing it through Databaselogon changes where later queries go.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' System settings. MELRETIXRulesAbsent = "Y" switches on extra header UFs, description
    ''' userfields on lines, and the reverse-charge lines. LedgerForRef1 supplies the ledger used
    ''' for the surcharge account search.
    ''' </summary>
    Private mcPXSS As clsPXSystemSettings
    ''' <summary>
    ''' Workflow settings. Only PostWIPToNominal and PostWIPToAccount are read, and only when a WIP
    ''' posting is split over several monthly lines.
    ''' </summary>
    Private mcPXWF As clsPXWorkflowSettings
    ''' <summary>
    ''' When True, failures are logged instead of shown, and a closed VAT period is moved to the
    ''' next open one without asking. A failed logon in the posting methods still shows a message
    ''' box.
    ''' </summary>
    Private mblnSilent As Boolean
    ''' <summary>
    ''' Path of the log file. The constructor creates it when missing. Posting failures are appended
    ''' with a timestamp, and the test-mode line listing is appended without one.
    ''' </summary>
    Private mstrErrorLog As String
    ''' <summary>
    ''' Credentials and target for every API session, filled from the post-user lookup in the
    ''' constructor. When no post user is found, they stay unset.
    ''' </summary>
    Private mstrMELRETIXUserName As String
    Private mstrMELRETIXPassword As String
    Private mstrMELRETIXDatabase As String
    Private mstrMELRETIXServer As String
    ''' <summary>
    ''' Sign mode for the current commercial posting: "F", "O" or "DT". It is set near the start of
    ''' each commercial posting and read when each control, VAT, item and surcharge line is signed.
    ''' The stock posting never reads it.
    ''' </summary>
    Private mstrInputSignReversal As String
    Private mblnRegularPayment As Boolean
    Private mstrLedger As String
    Private mstrAccount As String
    Private mstrDocumentNo As String

    ''' <summary>
    ''' Stores the collaborators, makes sure the log file exists and looks up the posting user. A
    ''' lookup result of four empty strings means no user was found; this is logged or shown
    ''' depending on bSilent, and the credential fields are left unset. Otherwise the four values
    ''' are user name, password, database and server, in that order. A blank database or server
    ''' falls back to the logon's own, so the API then targets the same database the local queries
    ''' use.
    ''' </summary>
    Public Sub New(ByVal dl As clsDatabaseLogon, _
                   ByVal cPXSS As clsPXSystemSettings, _
                   ByVal cPXWF As clsPXWorkflowSettings, _
                   ByVal bSilent As Boolean, _
                   ByVal strErrorLog As String)

        mdl = dl
        mcPXSS = cPXSS
        mcPXWF = cPXWF
        mblnSilent = bSilent
        mstrErrorLog = strErrorLog
        ' The file is only created when missing, so an existing log keeps its earlier entries.
        If Not FenbeNix.Net.ssFileServices.ssFileExists(mstrErrorLog) Then
            FenbeNix.Net.ssFileServices.ssCreateFile(mstrErrorLog)
        End If

        'Get MELRETIX User credentials
        Dim arrPostUser() As String

        Dim strUserSearchCode As String = ""
        ' The search code is passed empty and is only echoed in the messages below. "PX" and False
        ' are passed through to the lookup as given.
        arrPostUser = clsTaltavelLookups.GetPostUser(mdl, strUserSearchCode, "PX", False)
        ' SequenceEqual compares element by element, so only a result of exactly four empty
        ' strings counts as not found. A result with any non-empty element is taken as a valid
        ' user.
        If arrPostUser.SequenceEqual(New String() {"", "", "", ""}) Then
            If bSilent Then
                FenbeNix.Net.ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, "Can't find post user: " & strUserSearchCode)
            Else
                MessageBox.Show("Can't find post user!" & vbCrLf & strUserSearchCode, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
        Else
            ' The array positions fix the meaning: 0 user name, 1 password, 2 database, 3 server.
            mstrMELRETIXUserName = arrPostUser(0)
            mstrMELRETIXPassword = arrPostUser(1)
            mstrMELRETIXDatabase = arrPostUser(2)
            mstrMELRETIXServer = arrPostUser(3)

            ' An empty database or server in the post-user record means "use the local logon's
            ' value".
            If mstrMELRETIXDatabase = "" Then
                mstrMELRETIXDatabase = mdl.Database
            End If
            If mstrMELRETIXServer = "" Then
                mstrMELRETIXServer = mdl.Server
            End If
        End If


    End Sub

    ''' <summary>
    ''' Builds one ledger document from a trading document. It adds header control lines, one VAT
    ''' line per rate and one line per item. Optional cost-of-sales pairs, reverse-charge lines and
    ''' surcharges follow. It then posts the document and marks the trading document as posted.
    ''' blnSuccess becomes True only after UpdateData succeeds. strNewMELRETIXDocumentNo is returned as
    ''' doctype "." docnum. The options object is changed along the way: doc type, year, period,
    ''' surcharges flag and userfields.
    ''' </summary>
    Public Function PostCommercialDocumentToMELRETIX(ByRef blnSuccess As Boolean, _
                                    ByRef strNewMELRETIXDocumentNo As String, _
                                    cPostingOptions As clsPostingOptions) As String

        ' This failure text is the default result. Early exits append a reason to it, and only a
        ' successful UpdateData replaces it with a success text.
        Dim strReturn As String = "Document " & cPostingOptions.DocumentNo & " failed to post"
        blnSuccess = False

        Dim strSQL As String
        Dim cnDN As New SqlClient.SqlConnection

        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow

        Dim cmdItems As SqlClient.SqlCommand
        Dim daItems As SqlClient.SqlDataAdapter
        Dim dsItems As DataSet
        Dim drItems As DataRow
        Dim intNumItems As Integer
        Dim intItemIndex As Integer
        Dim intVATRateIndex As Integer
        Dim dtVatRateInfo As DataTable
        Dim dblLineVatCurrValue() As Double
        Dim dblLineAccCurrValue() As Double
        Dim dblLineDocCurrValue() As Double
        Dim datPM As Date
        Dim strArrDesc() As String
        Dim intNumItemsBK As Integer
        Dim dblItemVatCoSTotal() As Double
        Dim dblVATTotal As Double
        Dim dblPrevVATTotal As Double
        Dim dblItemSplit As Double
        Dim dblItemDocSplit As Double
        Dim dblItemVatTotal As Double
        Dim strLedgerForCapex As String
        Dim intNumDocLines As Integer
        Dim intNonStockLines As Integer
        Dim strPsError As String
        Dim slPostingInfo As clsTaltavelDocumentPostingInformation
        Dim intDocDecs As Integer
        Dim intNomDecs As Integer
        Dim intAccDecs As Integer
        Dim intDocTypeForTrans As Integer
        Dim intSLLeg As Integer
        Dim dblNomConst As Double
        Dim dblAccConst As Double
        Dim datLegDueDate As Date = Nothing
        Dim strNomCostT As String = ""
        Dim strAccCostT As String = ""
        Dim strWhereIP As String = ""
        Dim strDocType As String
        Dim strPostSettingForCoS As String = ""
        Dim strCoSPostNominal As String = ""
        Dim strCoSPostAccount As String = ""
        Dim strLedgerForCoS As String
        Dim colSC As Collection = Nothing
        Dim scit As clsSurchargeItemInformation
        Dim dblDetailSurchargeDoc As Double
        Dim dblDetailSurchargeHome As Double
        Dim strDetailSurchargeNom As String
        Dim strDetailSurchargeAcc As String
        Dim strDetailSurchargeAcc2 As String
        Dim strNomSurc As String
        Dim strAccSurc As String
        Dim blnBreakPostCharLookup As Boolean = False
        Dim intPos As Integer
        Dim blnLookForward As Boolean = True
        Dim dblDocUserTotal As Double = 0
        Dim blnHKBookBalance As Boolean = False
        Dim dblHomeValue As Double
        Dim dblHeaderHomeNet As Double
        Dim dblDocValue As Double
        Dim dblHeaderDocNet As Double
        Dim dblNomValue As Double
        Dim dblAccValue As Double
        Dim dblHomeItemValue As Double
        Dim dblTotalItemHomeVal As Double
        Dim dblDocItemValue As Double
        Dim dblTotalItemDocVal As Double
        Dim dblNomItemValue As Double
        Dim dblAccItemValue As Double
        Dim dblLineCoSHomeItem As Double
        Dim dblTotalCoSHome As Double
        Dim dblLineCoSDocItem As Double
        Dim dblTotalCoSDoc As Double
        Dim strItemNom() As String = Nothing
        Dim strItemAcc() As String = Nothing
        Dim strCOSNominal() As String = Nothing
        Dim strCOSAccount() As String = Nothing
        Dim intIndex As Integer
        Dim strAccAcc2 As String
        Dim objUF As MELRETIXNetObjects.IPSFNetDataItem
        Dim objChildUF As MELRETIXNetObjects.IPSFNetDataItem = Nothing
        Dim blnReverseCharge As Boolean
        Dim blnSkipCoSTotal As Boolean = False

        ' Userfield IDs are looked up by title on every call. GetDAFID returns 0 when a title is
        ' missing or matches more than one row. Only the item-ID userfield is skipped when its ID
        ' is 0; the VAT, description and account2 userfields are written with whatever ID was
        ' returned.
        Dim intUF1ForVat As Integer = GetDAFID(mdl, "DAF_VAT Amount")
        Dim intUF3ForDescription As Integer = GetDAFID(mdl, "DAF_Description")
        Dim intItemUF1ForItemID As Integer = 0
        Dim intAcc2UF As Integer = GetDAFID(mdl, "DAF_Account2")
        intItemUF1ForItemID = GetDAFID(mdl, "DAF_ItemID")
        Dim strMiscItems As String = ""

        ' WIP postings never carry surcharges, so the flag is cleared on the caller's options
        ' object. The surcharge lookup and the surcharge lines below both test the flag after this
        ' point, and the change stays on the options after the call.
        If cPostingOptions.PostAsWIP Then
            cPostingOptions.IncSurcharges = False
        End If


        'DECLARE MELRETIX CONNECTION
        Dim oMELRETIXNet As MELRETIXNetObjects.IPSFNetAPI
        oMELRETIXNet = New MELRETIXNetObjects.MELRETIXNetAPI
        Dim blnLogon As Boolean
        ' Each posting opens its own API session with the credentials from the constructor,
        ' against the same company code as the local logon.
        blnLogon = oMELRETIXNet.Initialise(mstrMELRETIXServer, mstrMELRETIXDatabase, mdl.CompanyCode, mstrMELRETIXUserName, mstrMELRETIXPassword)
        If blnLogon Then
            'Logon to PS OK!
            oMELRETIXNet.DocPostingOptions.AllowAfterPeriodEnd = cPostingOptions.AllowAfterPeriodEnd
            oMELRETIXNet.DocPostingOptions.AllowBeforePeriodStart = cPostingOptions.AllowBeforePeriodStart
            oMELRETIXNet.DocPostingOptions.AllowBeforeOldDays = cPostingOptions.AllowBeforeOldDays
            oMELRETIXNet.DocPostingOptions.AllowAfterToday = cPostingOptions.AllowAfterToday
            oMELRETIXNet.AppMode = MELRETIXNetObjects.MELRETIXNetSystem.AppModes.AppMode_API
            oMELRETIXNet.DocPostingOptions.ComputeCurrencies = cPostingOptions.ComputeCurrencies
            ' "SC" and "DT" select the matching currency-source options. Any other value,
            ' including an empty one, falls to the logic option.
            If cPostingOptions.DocCurrencySourceOption = "SC" Then
                oMELRETIXNet.DocPostingOptions.DocCurrencySource = MELRETIXNetObjects.MELRETIXOpts_Documents.optDocCurrencySource.optDocCurrencySource_SupplierCustomer
            ElseIf cPostingOptions.DocCurrencySourceOption = "DT" Then
                oMELRETIXNet.DocPostingOptions.DocCurrencySource = MELRETIXNetObjects.MELRETIXOpts_Documents.optDocCurrencySource.optDocCurrencySource_DocType
            Else
                oMELRETIXNet.DocPostingOptions.DocCurrencySource = MELRETIXNetObjects.MELRETIXOpts_Documents.optDocCurrencySource.optDocCurrencySource_Logic
            End If

            ' AllowAfterToday was already set from AllowAfterToday above. This later assignment
            ' from PostToFutureAllowed is the value that stays in force.
            oMELRETIXNet.DocPostingOptions.AllowAfterToday = cPostingOptions.PostToFutureAllowed
            oMELRETIXNet.DocPostingOptions.IgnoreTaxDates = cPostingOptions.IgnoreTaxDates

            ' Missing mandatory userfields are only made an error when the option asks for it.
            ' Otherwise the API's default for that setting stays in force.
            If cPostingOptions.FailOnMissingMandatoryDAFs Then
                oMELRETIXNet.DocPostingOptions.MissingMandatoryUserfield = MELRETIXNetObjects.MELRETIXOpts_Documents.optMissingMandatoryUserfield.optMissingMandatoryUserfield_Error
            End If

        Else
            ' A failed logon shows a message box even in silent mode. It returns the API error
            ' text itself instead of strReturn, and blnSuccess stays False. Nothing has been
            ' opened yet, so there is nothing to close.
            strPsError = oMELRETIXNet.Errors.ToString
            MessageBox.Show("Failed to connect to MELRETIX:" & vbCrLf & strPsError, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strPsError
        End If

        'Get posting info
        If cPostingOptions.PXDocType = "" Then
            ' With no doc type supplied, posting info is found from the document number, and its
            ' doc type is written back to the options. Later steps and the returned number use
            ' that doc type. With a doc type supplied, the info is found from the doc type alone.
            slPostingInfo = clsTaltavelLookups.GetPostingInfo(mdl, cPostingOptions.DocumentNo, "")
            cPostingOptions.PXDocType = slPostingInfo.PostingDocType
        Else
            slPostingInfo = clsTaltavelLookups.GetPostingInfo(mdl, "", cPostingOptions.PXDocType)
        End If
        ' intDocTypeForTrans is only used for the duplicate check below. Auto ranges and ranges
        ' without forced matching skip that check, and the ledger then allocates or accepts the
        ' number through DOCNUM.
        If slPostingInfo.RangeType = "A" Then
            'don't force match if auto range
            intDocTypeForTrans = 0
        Else
            If slPostingInfo.ForceMatch = False Then
                intDocTypeForTrans = 0
            Else
                ' Under a forced match, the ledger number is the document number from its fifth
                ' character on. For example, "SI001234" gives 1234. Convert.ToInt32 throws when
                ' that part is not numeric, so the document number must follow this layout.
                intDocTypeForTrans = Convert.ToInt32(Mid$(cPostingOptions.DocumentNo, 5))

                'Check does this document no already exist? May have been posted without knowledge of Trader
                If clsDreamLookups.FinanceDocumentExists(mdl, cPostingOptions.PXDocType, intDocTypeForTrans) Then
                    strReturn = strReturn & " - document '" & cPostingOptions.DocumentNo & "' cannot be posted as the MELRETIX document already exists."
                    Return strReturn
                End If
            End If
        End If

        'set up decimal places for vat and net currency calcs
        intDocDecs = 2
        intNomDecs = 2
        intAccDecs = 2

        ' Both constants are 1, so nominal and account VAT values below equal the home VAT rounded
        ' to two places. Changing them would scale those values.
        dblNomConst = 1
        dblAccConst = 1

        ' Year and period are only looked up when both are blank. The lookup answers
        ' "year:period", which is split at the colon, and both parts are written back to the
        ' options. If only one of the two is blank, neither is changed.
        If cPostingOptions.YearCode = "" And cPostingOptions.Period = "" Then
            strWhereIP = clsTaltavelLookups.GetYearAndPeriod(mdl, cPostingOptions.PXDocDate)
            cPostingOptions.YearCode = ssLeftOfChar(strWhereIP, ":")
            cPostingOptions.Period = ssRightOfChar(strWhereIP, ":")
        End If


        'Lookup the document values
        cnDN.ConnectionString = mdl.ConnectString
        ' This connection is shared by the header and item queries and is closed at the end of the
        ' method.
        cnDN.Open()

        ' CheckNetHeaderValues uses its own connection and may rewrite the header's net values in
        ' the local table. Because it runs before the header query, the values read below are
        ' already the corrected ones.
        If CheckNetHeaderValues(cPostingOptions.DocumentNo) = False Then
            cnDN.Close()
            strReturn = strReturn & " - document '" & cPostingOptions.DocumentNo & "' cannot be posted as the home value rounding check failed."
            Return strReturn
        End If

        ' Reads the single header row. Nominal and account currencies come from left joins, and
        ' blank or missing currencies become the home currency, so ACC_CURRENCY can be compared
        ' with it directly. The three VAT rate column sets feed the VAT table built below, and
        ' DUE_DATE, REFERENCE_4, ORIGINATING_SCREEN and EVENT_ACCOUNT drive later choices.
        strSQL = "SELECT D.DOCUMENT_TYPE," & vbCrLf
        strSQL = strSQL & " D.PROTOTYPE_NO," & vbCrLf
        strSQL = strSQL & " D.NOMINAL," & vbCrLf
        strSQL = strSQL & " D.LEDGER," & vbCrLf
        strSQL = strSQL & " D.ACCOUNT," & vbCrLf
        strSQL = strSQL & " D.ACCOUNT_TITLE," & vbCrLf
        strSQL = strSQL & " D.REFERENCE," & vbCrLf
        strSQL = strSQL & " D.DOCUMENT_CURRENCY," & vbCrLf
        strSQL = strSQL & " ISNULL(NULLIF(N.CURRENCY,''),@HomeCurrency) AS NOM_CURRENCY," & vbCrLf
        strSQL = strSQL & " ISNULL(NULLIF(A.CURRENCY,''),@HomeCurrency) AS ACC_CURRENCY," & vbCrLf
        strSQL = strSQL & " D.VAT_NOMINAL_RATE1," & vbCrLf
        strSQL = strSQL & " D.VAT_ACCOUNT_RATE1," & vbCrLf
        strSQL = strSQL & " D.VAT_TOTAL_RATE1," & vbCrLf
        strSQL = strSQL & " D.VAT_CODE_RATE1," & vbCrLf
        strSQL = strSQL & " D.DOCUMENT_VAT_TOTAL_RATE1," & vbCrLf
        strSQL = strSQL & " D.VAT_NOMINAL_RATE2," & vbCrLf
        strSQL = strSQL & " D.VAT_ACCOUNT_RATE2," & vbCrLf
        strSQL = strSQL & " D.VAT_TOTAL_RATE2," & vbCrLf
        strSQL = strSQL & " D.VAT_CODE_RATE2," & vbCrLf
        strSQL = strSQL & " D.DOCUMENT_VAT_TOTAL_RATE2," & vbCrLf
        strSQL = strSQL & " D.VAT_NOMINAL_RATE3," & vbCrLf
        strSQL = strSQL & " D.VAT_ACCOUNT_RATE3," & vbCrLf
        strSQL = strSQL & " D.VAT_TOTAL_RATE3," & vbCrLf
        strSQL = strSQL & " D.VAT_CODE_RATE3," & vbCrLf
        strSQL = strSQL & " D.DOCUMENT_VAT_TOTAL_RATE3," & vbCrLf
        strSQL = strSQL & " D.DUE_DATE," & vbCrLf
        strSQL = strSQL & " D.HOME_NET_VALUE," & vbCrLf
        strSQL = strSQL & " D.DOCUMENT_NET_VALUE," & vbCrLf
        strSQL = strSQL & " D.NOMINAL_NET_VALUE," & vbCrLf
        strSQL = strSQL & " D.ACCOUNT_NET_VALUE," & vbCrLf
        strSQL = strSQL & " ISNULL(NA.TAXCTRYCODE,'') AS TAXCTRYCODE," & vbCrLf
        strSQL = strSQL & " D.REFERENCE_4," & vbCrLf
        strSQL = strSQL & " ISNULL(D.REFERENCE_1,'') AS REFERENCE_1," & vbCrLf
        strSQL = strSQL & " ISNULL(D.ORIGINATING_SCREEN,'') AS ORIGINATING_SCREEN," & vbCrLf
        strSQL = strSQL & " ISNULL(D.EVENT_ACCOUNT,'') AS EVENT_ACCOUNT," & vbCrLf
        strSQL = strSQL & " D.DEPARTMENT," & vbCrLf
        strSQL = strSQL & " D.DIVISION" & vbCrLf

        ' PostFromWhatToUF names a header column. Its name is placed into the query text as both
        ' column and alias, and its value is later copied into one of the PostToUF fields.
        If cPostingOptions.PostFromWhatToUF <> "" Then
            strSQL = strSQL & " ,D." & cPostingOptions.PostFromWhatToUF & " AS " & cPostingOptions.PostFromWhatToUF & vbCrLf
        End If

        strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
        strSQL = strSQL & " LEFT JOIN SQSDBA.M_NOMINAL N" & vbCrLf
        strSQL = strSQL & " ON N.NOMINAL = D.NOMINAL AND N.COMPANYCODE = D.COMPANY" & vbCrLf
        strSQL = strSQL & " LEFT JOIN SQSDBA.M_ACCOUNT A" & vbCrLf
        strSQL = strSQL & " ON A.LEDGER = D.LEDGER" & vbCrLf
        strSQL = strSQL & " AND A.ACCOUNT = D.ACCOUNT" & vbCrLf
        strSQL = strSQL & " LEFT JOIN SQSDBA.M_NAMEACCOUNT NA" & vbCrLf
        strSQL = strSQL & " ON NA.LEDGER = D.LEDGER" & vbCrLf
        strSQL = strSQL & " AND NA.ACCOUNT = D.ACCOUNT" & vbCrLf
        strSQL = strSQL & " WHERE D.COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND D.DOCUMENT_NO = @DocumentNo"
        cmd = New SqlClient.SqlCommand(strSQL, cnDN)
        AddParameter(cmd, "@HomeCurrency", mdl.HomeCurrency)
        AddParameter(cmd, "@Company", mdl.CompanyCode)
        AddParameter(cmd, "@DocumentNo", cPostingOptions.DocumentNo)
        da = New SqlClient.SqlDataAdapter
        ds = New DataSet("dsHeader")
        da.SelectCommand = cmd
        da.Fill(ds, "Header")
        ' The document row must exist. With no row, Rows(0) throws before anything is posted.
        dr = ds.Tables(0).Rows(0)

        strDocType = dr.Item("DOCUMENT_TYPE")

        ' Only doc types "SI" and "SC" read the cost-of-sales settings. For any other type,
        ' strPostSettingForCoS stays empty, and the cost-of-sales block after the items is
        ' skipped.
        If strDocType = "SI" OrElse strDocType = "SC" Then
            Dim slSettings As New clsSystemSettings
            slSettings.ConnectString = mdl.ConnectString
            slSettings.Company = mdl.CompanyCode
            If Not slSettings.Retrieve Then
                cnDN.Close()
                strReturn = strReturn & " - Could not retrieve system settings!"
                Return strReturn
            End If

            ' The system setting is the first of two switches for cost-of-sales lines.
            ' CosPostNominal and CosPostAccount name where the offsetting lines go.
            strPostSettingForCoS = slSettings.PostCostOfSales
            strCoSPostNominal = slSettings.CosPostNominal
            strCoSPostAccount = slSettings.CosPostAccount

            slSettings = Nothing

        End If

        ' "DT" is used when the options say to follow the doc type; otherwise PI and SC get "F"
        ' and every other type gets "O". Under "F" only the control lines are negated, and under
        ' "O" the VAT, item and surcharge lines are negated instead. In both modes, control and
        ' analysis lines carry opposite signs. Under "DT" none of them is negated.
        If cPostingOptions.InputSignReversalSource = "DocType" Then
            mstrInputSignReversal = "DT"
        ElseIf strDocType = "PI" OrElse strDocType = "SC" Then
            'These doc types need sign reversing by default
            mstrInputSignReversal = "F"
        Else
            mstrInputSignReversal = "O"
        End If


        'Get the prototype CoS ledger for lookup 
        Dim slPrototype As clsPrototype
        ' The prototype's PostCostOfSales is the second switch for cost-of-sales lines. If the
        ' prototype cannot be loaded, the posting stops here.
        slPrototype = New clsPrototype
        slPrototype.ConnectString = mdl.ConnectString
        slPrototype.Company = mdl.CompanyCode
        slPrototype.PrototypeNo = dr.Item("PROTOTYPE_NO")
        If Not slPrototype.Retrieve Then
            cnDN.Close()
            strReturn = strReturn & " - Could not retrieve prototype details!"
            Return strReturn
        Else
            strLedgerForCoS = slPrototype.PostCostOfSales
        End If
        slPrototype = Nothing

        If cPostingOptions.IncSurcharges Then
            ' ARRAY - GET SURCHARGE LINES
            colSC = clsSurchargeItemInformation.GetSurchargesForDocument(mdl, cPostingOptions.DocumentNo)

            ' The starting surcharge figure is the signed total of all surcharges: a non-zero
            ' bytIsNegative subtracts the value. For example, surcharges of 10.00 and 4.00, the
            ' second negative, give 6.00. This total is added to the control line; the loop near
            ' the end reuses the variable for each line's own value.
            dblDetailSurchargeDoc = 0
            For Each scit In colSC
                If scit.bytIsNegative = 0 Then
                    dblDetailSurchargeDoc = dblDetailSurchargeDoc + scit.dblValue
                Else
                    dblDetailSurchargeDoc = dblDetailSurchargeDoc - scit.dblValue
                End If
            Next

        End If


        ' ARRAY - GET DOCUMENT ANALYSIS LINES
        dtVatRateInfo = New DataTable
        'DECLARE COLUMNS FOR ARRAY
        Dim strVATLedger, strAddAcc As String
        ' These two values are only filled while rate 1 is processed. Rows for rates 2 and 3 reuse
        ' the rate-1 ledger and account.
        strVATLedger = ""
        strAddAcc = ""
        Dim col As DataColumn
        ' One row per VAT rate that is present on the header, added in rate order. Later loops
        ' index the table by row position, trying positions 0 to 2 and skipping, through empty
        ' Catch blocks, any positions that don't exist. So one, two or three rates all work.
        col = New DataColumn("RateNo", System.Type.GetType("System.Int16"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("Nominal", System.Type.GetType("System.String"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("Ledger", System.Type.GetType("System.String"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("Account", System.Type.GetType("System.String"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("VatCode", System.Type.GetType("System.String"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("VatValue", System.Type.GetType("System.Double"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("DocumentVatValue", System.Type.GetType("System.Double"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("NomCurrencyValue", System.Type.GetType("System.Double"))
        dtVatRateInfo.Columns.Add(col)
        col = New DataColumn("AccCurrencyValue", System.Type.GetType("System.Double"))
        dtVatRateInfo.Columns.Add(col)


        Dim drN As DataRow

        'check nominal for VAT accounts, check if account can be posted to according to Trader rules
        'if it can't post to it, give option to post anyway into the next open VAT period

        For intVATRateIndex = 1 To 3
            ' A null VAT nominal means the rate is unused, and no row is added for it.
            If dr.IsNull("VAT_NOMINAL_RATE" & intVATRateIndex.ToString) = False Then
                'there is a rate on this line


                drN = dtVatRateInfo.NewRow
                ' The row joins the table before its fields are set. If an early return happens
                ' below, the whole table is discarded along with it.
                dtVatRateInfo.Rows.Add(drN)

                ' The ledger and the posting-period check are only worked out for rate 1. The
                ' ledger is derived from the VAT nominal and the posting info's division and
                ' department.
                If intVATRateIndex = 1 Then
                    strVATLedger = clsDreamLookups.GetLedgerFromNominal(mdl, dr.Item("VAT_NOMINAL_RATE" & intVATRateIndex.ToString), slPostingInfo.Division, slPostingInfo.Department, False)
                    strAddAcc = dr.Item("VAT_ACCOUNT_RATE" & intVATRateIndex.ToString)


                    ' When the VAT account can't be posted to, GetNextVATPeriod is asked for a
                    ' later open period. It answers "" on failure and "NoFuturePeriods" when none
                    ' is open. Otherwise it answers with a value whose part before the colon
                    ' replaces the account and whose part after the colon is shown as the period
                    ' start.
                    If clsDreamLookups.CanPostToVATAccount(mdl, strVATLedger, strAddAcc) = False Then
                        'check if can post to next VAT period
                        strWhereIP = clsDreamLookups.GetNextVATPeriod(mdl, strVATLedger, strAddAcc, blnLookForward)
                        If strWhereIP <> "" Then
                            If strWhereIP = "NoFuturePeriods" Then
                                'no future periods open
                                strReturn = strReturn & " - the next VAT period set on the document cannot be posted to and there are no later open periods."
                                Return strReturn
                            Else
                                'future period is open
                                If mblnSilent = True Then
                                    ' In silent mode the later VAT period is taken without asking,
                                    ' by switching to the account returned by the lookup.
                                    strAddAcc = ssLeftOfChar(strWhereIP, ":")
                                    blnBreakPostCharLookup = True
                                Else
                                    ' Only Yes continues with the later period. No and Cancel both
                                    ' return with the failure text and post nothing.
                                    intPos = MessageBox.Show("The VAT period set on the document cannot be posted to." & vbCrLf & "Do you wish to post document '" & cPostingOptions.DocumentNo & "' into VAT period starting " & Format(ssRightOfChar(strWhereIP, ":"), "dd/MM/yyyy") & "?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                    If intPos = 7 Then 'no
                                        'this means the option to post to alternative VAT period has NOT been taken...
                                        strReturn = strReturn & " - option to post to alternative VAT period not taken."
                                        Return strReturn
                                    ElseIf intPos = 2 Then 'cancel
                                        'this means the option to post to alternative VAT period has NOT been taken...
                                        strReturn = strReturn & " - option to post to alternative VAT period not taken."
                                        Return strReturn
                                    Else
                                        strAddAcc = ssLeftOfChar(strWhereIP, ":")
                                        blnBreakPostCharLookup = True
                                    End If

                                End If
                            End If
                        Else
                            'error
                            strReturn = strReturn & " - the next VAT period lookup failed."
                            Return strReturn
                        End If

                    End If
                End If

                ' Values are copied from the header into the rate row. VatValue keeps the header's
                ' home VAT unrounded; the document, nominal and account values are rounded to two
                ' places, midpoints away from zero.
                drN("RateNo") = intVATRateIndex
                drN("Nominal") = dr.Item("VAT_NOMINAL_RATE" & intVATRateIndex.ToString)
                drN("Ledger") = strVATLedger
                drN("Account") = strAddAcc
                drN("VatCode") = dr.Item("VAT_CODE_RATE" & intVATRateIndex.ToString)
                drN("VatValue") = dr.Item("VAT_TOTAL_RATE" & intVATRateIndex.ToString)
                drN("DocumentVatValue") = Math.Round(dr.Item("DOCUMENT_VAT_TOTAL_RATE" & intVATRateIndex.ToString), intDocDecs, MidpointRounding.AwayFromZero)
                drN("NomCurrencyValue") = Math.Round(dr.Item("VAT_TOTAL_RATE" & intVATRateIndex.ToString) * dblNomConst, intNomDecs, MidpointRounding.AwayFromZero)
                drN("AccCurrencyValue") = Math.Round(dr.Item("VAT_TOTAL_RATE" & intVATRateIndex.ToString) * dblAccConst, intAccDecs, MidpointRounding.AwayFromZero)
            End If

        Next

        ' SET VARIABLES FROM ARRAY
        intSLLeg = 1
        ' With a null due date, datLegDueDate stays Nothing, which for a VB Date is its default
        ' value, and that is what DUEDATE receives on the control lines.
        If dr.IsNull("DUE_DATE") = False Then datLegDueDate = dr.Item("DUE_DATE")

        Dim docMain As MELRETIXNetObjects.IPSFNetDataItem
        ' This header item collects every detail line below in its DOCUMENT_DETAIL list, and one
        ' UpdateData call at the end posts them all together.
        docMain = oMELRETIXNet.NewDataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER)
        ' PostToDoctype overrides the ledger doc type. The same choice is repeated after posting
        ' to build the returned document number.
        If cPostingOptions.PostToDoctype <> "" Then
            docMain.SetValue("DOCTYPE", cPostingOptions.PostToDoctype)
        Else
            'default to doc type of posting type
            docMain.SetValue("DOCTYPE", cPostingOptions.PXDocType)
        End If

        ' With a DOCNUM of zero or less, the number is left unset and comes from the ledger side.
        ' The posted number is read back from DOCNUM after a successful post.
        If cPostingOptions.PXDocNum > 0 Then
            docMain.SetValue("DOCNUM", cPostingOptions.PXDocNum)
        End If
        docMain.SetValue("DOCDATE", cPostingOptions.PXDocDate)
        docMain.SetValue("YEARCODE", cPostingOptions.YearCode)
        docMain.SetValue("PERIOD", cPostingOptions.Period)
        docMain.SetValue("CURRENCY", dr.Item("DOCUMENT_CURRENCY"))

        '----------------------------------------------------------------------
        'agree the header values
        '----------------------------------------------------------------------
        dblHomeValue = dr.Item("HOME_NET_VALUE")
        dblDocValue = dr.Item("DOCUMENT_NET_VALUE")
        dblNomValue = dr.Item("NOMINAL_NET_VALUE")
        dblAccValue = dr.Item("ACCOUNT_NET_VALUE")
        ' dblDocUserTotal keeps the header home net before VAT; it is written as VALUE_USER on the
        ' VAT lines. The header home and document nets are also kept so the last item line can
        ' absorb rounding.
        dblDocUserTotal = dblHomeValue
        dblHeaderHomeNet = dblHomeValue
        dblHeaderDocNet = dblDocValue

        ' Except for WIP postings, each control value is net plus VAT for every rate row that
        ' exists; positions that don't exist throw inside the Try and are skipped. For example, a
        ' home net of 100.00 with a rate-1 VAT of 20.00 gives a control home value of 120.00.
        If cPostingOptions.PostAsWIP = False Then
            'item lines
            For intVATRateIndex = 1 To 3
                'first add the VAT line to the header figures
                '-------------------------------------------------
                Try
                    drN = dtVatRateInfo.Rows(intVATRateIndex - 1)

                    dblHomeValue = dblHomeValue + drN("VatValue")
                    dblDocValue = dblDocValue + drN("DocumentVatValue")

                    dblNomValue = dblNomValue + drN("NomCurrencyValue")
                    dblAccValue = dblAccValue + drN("AccCurrencyValue")
                Catch ex As Exception
                End Try
            Next
        End If

        'run a compare of totals
        dblHomeValue = Math.Round(dblHomeValue, 2, MidpointRounding.AwayFromZero)
        ' All four control values are rounded to two places, midpoints away from zero, before they
        ' are split or posted.
        dblDocValue = Math.Round(dblDocValue, 2, MidpointRounding.AwayFromZero)
        dblNomValue = Math.Round(dblNomValue, 2, MidpointRounding.AwayFromZero)
        dblAccValue = Math.Round(dblAccValue, 2, MidpointRounding.AwayFromZero)

        ' XLEDGER on each item line is the header ledger. When an alternative header account is
        ' given, it is instead the ledger found from the alternative header nominal.
        strLedgerForCapex = dr.Item("Ledger")

        'Post from Ledger Alternative
        If cPostingOptions.AltHeaderAcc <> "" Then
            strLedgerForCapex = clsDreamLookups.GetLedgerFromNominal(mdl, cPostingOptions.AltHeaderNom, slPostingInfo.Division, slPostingInfo.Department, False)
        End If

        ' UF3 records the control-line home value, with the same sign flip as the control line
        ' under "F". It is set before surcharges are added below, so it excludes them.
        If mcPXSS.MELRETIXRulesAbsent = "Y" Then
            'set other header UFs in this case
            If cPostingOptions.AltHeaderAcc <> "" Then
                ' The alternative header account, when given, replaces the header account in UF1.
                ' UF2 carries the account title.
                docMain.SetValue("UF1", cPostingOptions.AltHeaderAcc)
            Else
                docMain.SetValue("UF1", dr.Item("ACCOUNT"))
            End If
            docMain.SetValue("UF2", dr.Item("ACCOUNT_TITLE"))

            'This should be the value that was posted
            If mstrInputSignReversal = "F" Then
                docMain.SetValue("UF3", Format(dblHomeValue * -1, "0.00"))
            Else
                docMain.SetValue("UF3", Format(dblHomeValue, "0.00"))
            End If

        End If

        ' The extra header column's value goes into the UF chosen by PostToWhichUF. Only 1, 2 and
        ' 3 are handled. Any other number, or a null column value, leaves the UFs as they were.
        If cPostingOptions.PostFromWhatToUF <> "" Then
            If dr.IsNull(cPostingOptions.PostFromWhatToUF) = False Then
                strWhereIP = dr(cPostingOptions.PostFromWhatToUF)
                Select Case cPostingOptions.PostToWhichUF
                    Case 1
                        cPostingOptions.PostToUF1 = strWhereIP
                    Case 2
                        cPostingOptions.PostToUF2 = strWhereIP
                    Case 3
                        cPostingOptions.PostToUF3 = strWhereIP
                End Select
            End If
        End If


        ' Surcharges raise the control home and document values by the same signed total. No
        ' exchange rate is applied to the document side.
        If cPostingOptions.IncSurcharges Then
            dblHomeValue = dblHomeValue + dblDetailSurchargeDoc
            dblDocValue = dblDocValue + dblDetailSurchargeDoc

        End If

        ' Spreads the control value over SLLines monthly lines. A home value of 300.00 over 3
        ' lines gives 100.00 for each of the first two lines. The last line gets 300.00 minus
        ' the two rounded shares, so 100.00 over 3 gives 33.33, 33.33 and 33.34. Descriptions carry the month of the document date and of each
        ' following month. Arrays are sized SLLines + 1, but only 0 to SLLines - 1 are used.
        If cPostingOptions.SLLines > 1 Then
            'first build the splits and reallocate
            '--------------------------------------
            ReDim dblLineVatCurrValue(cPostingOptions.SLLines)
            ReDim dblLineAccCurrValue(cPostingOptions.SLLines)
            ReDim dblLineDocCurrValue(cPostingOptions.SLLines)

            ' Every share except the last uses the same rounded quotient. Because of that, the
            ' last share can be worked out from element 0 alone.
            For intVATRateIndex = 0 To cPostingOptions.SLLines - 2
                dblLineVatCurrValue(intVATRateIndex) = Math.Round(dblHomeValue / cPostingOptions.SLLines, intDocDecs, MidpointRounding.AwayFromZero)
                dblLineAccCurrValue(intVATRateIndex) = Math.Round(dblAccValue / cPostingOptions.SLLines, intDocDecs, MidpointRounding.AwayFromZero)
                dblLineDocCurrValue(intVATRateIndex) = Math.Round(dblDocValue / cPostingOptions.SLLines, intDocDecs, MidpointRounding.AwayFromZero)
            Next
            ' The last share takes the remainder, so the shares add back to the control value. The
            ' remainder is rounded with Math.Round's default mode, which rounds midpoints to even.
            dblLineVatCurrValue(cPostingOptions.SLLines - 1) = Math.Round(dblHomeValue - (dblLineVatCurrValue(0) * (cPostingOptions.SLLines - 1)), intDocDecs)
            dblLineAccCurrValue(cPostingOptions.SLLines - 1) = Math.Round(dblAccValue - (dblLineAccCurrValue(0) * (cPostingOptions.SLLines - 1)), intDocDecs)
            dblLineDocCurrValue(cPostingOptions.SLLines - 1) = Math.Round(dblDocValue - (dblLineDocCurrValue(0) * (cPostingOptions.SLLines - 1)), intDocDecs)

            'then reallocate

            ReDim strArrDesc(cPostingOptions.SLLines)

            ' Month labels start at the document date's month and step forward through
            ' first-of-next-month dates, so a split over three lines is labelled with months M,
            ' M+1 and M+2, rolling over the year end.
            datPM = cPostingOptions.PXDocDate
            strArrDesc(0) = Format(datPM, "MM/yyyy")
            For intVATRateIndex = 1 To cPostingOptions.SLLines - 1
                datPM = ssFirstOfNextMonth(datPM)
                strArrDesc(intVATRateIndex) = Format(datPM, "MM/yyyy")
            Next

            ' Split WIP lines go to the workflow's WIP nominal and account instead of the header
            ' ones. A nominal starting with "v" has that letter replaced by the header division.
            ' For example, a setting "v100" with division "AB" gives "AB100".
            If cPostingOptions.PostAsWIP Then
                strNomCostT = mcPXWF.PostWIPToNominal
                If Left(strNomCostT, 1) = "v" Then strNomCostT = dr.Item("division") & Mid$(strNomCostT, 2)
                strAccCostT = mcPXWF.PostWIPToAccount
            End If

            For intVATRateIndex = 0 To cPostingOptions.SLLines - 1

                ' AddNew appends a detail line to the header's list and returns it for filling.
                ' objChildUF always points at the most recently added line.
                objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew

                objChildUF.SetValue("DUEDATE", datLegDueDate)
                If cPostingOptions.PostAsWIP = False Then
                    'just the building blocks
                    If cPostingOptions.AltHeaderNom <> "" Then
                        objChildUF.SetValue("NOMINAL", cPostingOptions.AltHeaderNom)
                    Else
                        objChildUF.SetValue("NOMINAL", dr.Item("NOMINAL"))
                    End If

                    If cPostingOptions.AltHeaderAcc <> "" Then
                        objChildUF.SetValue("ACCOUNT", cPostingOptions.AltHeaderAcc)
                    Else
                        objChildUF.SetValue("ACCOUNT", dr.Item("ACCOUNT"))
                    End If

                Else

                    objChildUF.SetValue("NOMINAL", strNomCostT)
                    objChildUF.SetValue("ACCOUNT", strAccCostT)

                End If

                ' Under "F" the whole control line is negated in all three values. VALUE_ACC uses
                ' the account-currency share only when the account's currency differs from home;
                ' otherwise it repeats the home share.
                If mstrInputSignReversal = "F" Then
                    'negative
                    objChildUF.SetValue("VALUE_HOME", dblLineVatCurrValue(intVATRateIndex) * -1)
                Else
                    'positive again!
                    objChildUF.SetValue("VALUE_HOME", dblLineVatCurrValue(intVATRateIndex))
                End If


                'Do we need to post in acc curr as well?
                If dr.Item("ACC_CURRENCY") <> mdl.HomeCurrency Then
                    'yes
                    If mstrInputSignReversal = "F" Then
                        'negative
                        objChildUF.SetValue("VALUE_ACC", dblLineAccCurrValue(intVATRateIndex) * -1)
                    Else
                        'positive again!
                        objChildUF.SetValue("VALUE_ACC", dblLineAccCurrValue(intVATRateIndex))
                    End If
                Else
                    'no
                    If mstrInputSignReversal = "F" Then
                        'negative
                        objChildUF.SetValue("VALUE_ACC", dblLineVatCurrValue(intVATRateIndex) * -1)
                    Else
                        'positive again!
                        objChildUF.SetValue("VALUE_ACC", dblLineVatCurrValue(intVATRateIndex))
                    End If
                End If

                If mstrInputSignReversal = "F" Then
                    'negative
                    objChildUF.SetValue("VALUE_DOC", dblLineDocCurrValue(intVATRateIndex) * -1)
                Else
                    'positive again!
                    objChildUF.SetValue("VALUE_DOC", dblLineDocCurrValue(intVATRateIndex))
                End If

                ' Each split line's description is the header reference followed by its month
                ' label in brackets. The same three PostToUF values go on every split line.
                objChildUF.SetValue("DESCRIPTION", dr.Item("REFERENCE") & " (" & strArrDesc(intVATRateIndex) & ")")
                objChildUF.SetValue("UF1", cPostingOptions.PostToUF1)
                objChildUF.SetValue("UF2", cPostingOptions.PostToUF2)
                objChildUF.SetValue("UF3", cPostingOptions.PostToUF3)
            Next

        Else

            'if no SL then just put in one line
            objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew

            ' Without a split, one control line carries the whole control value. Its VALUE_ACC
            ' follows the same account-currency rule as the split lines, and its description is
            ' the plain header reference.
            objChildUF.SetValue("DUEDATE", datLegDueDate)
            If cPostingOptions.AltHeaderNom <> "" Then
                objChildUF.SetValue("NOMINAL", cPostingOptions.AltHeaderNom)
            Else
                objChildUF.SetValue("NOMINAL", dr.Item("NOMINAL"))
            End If

            If cPostingOptions.AltHeaderAcc <> "" Then
                objChildUF.SetValue("ACCOUNT", cPostingOptions.AltHeaderAcc)
            Else
                objChildUF.SetValue("ACCOUNT", dr.Item("ACCOUNT"))
            End If

            If mstrInputSignReversal = "F" Then
                'negative
                objChildUF.SetValue("VALUE_HOME", dblHomeValue * -1)
            Else
                'positive again!
                objChildUF.SetValue("VALUE_HOME", dblHomeValue)
            End If

            'Do we need to post in acc curr as well?
            If dr.Item("ACC_CURRENCY") <> mdl.HomeCurrency Then
                'yes
                If mstrInputSignReversal = "F" Then
                    'negative
                    objChildUF.SetValue("VALUE_ACC", dblAccValue * -1)
                Else
                    'positive again!
                    objChildUF.SetValue("VALUE_ACC", dblAccValue)
                End If
            Else
                'no
                If mstrInputSignReversal = "F" Then
                    'negative
                    objChildUF.SetValue("VALUE_ACC", dblHomeValue * -1)
                Else
                    'positive again!
                    objChildUF.SetValue("VALUE_ACC", dblHomeValue)
                End If
            End If

            If mstrInputSignReversal = "F" Then
                'negative
                objChildUF.SetValue("VALUE_DOC", dblDocValue * -1)
            Else
                'positive again!
                objChildUF.SetValue("VALUE_DOC", dblDocValue)
            End If

            ' strMiscItems collects a tab-separated listing of each line's values. It is written
            ' to the log in test mode and appended to the failure text when a non-home-currency
            ' document fails to post.
            strMiscItems = strMiscItems & "Doc Home" & vbTab & dblHomeValue.ToString & vbCrLf
            strMiscItems = strMiscItems & "Doc Document" & vbTab & vbTab & dblDocValue.ToString & vbCrLf
            objChildUF.SetValue("DESCRIPTION", dr.Item("REFERENCE"))

            objChildUF.SetValue("UF1", cPostingOptions.PostToUF1)
            objChildUF.SetValue("UF2", cPostingOptions.PostToUF2)
            objChildUF.SetValue("UF3", cPostingOptions.PostToUF3)

        End If

        ' dblVATTotal sums the unrounded home VAT from the rate rows and is compared later with
        ' the item VAT sum. dblPrevVATTotal sums the document-currency VAT lines for the last
        ' item's rounding.
        dblVATTotal = 0
        dblPrevVATTotal = 0

        If cPostingOptions.PostAsWIP = False Then
            For intVATRateIndex = 1 To 3
                Try
                    drN = dtVatRateInfo.Rows(intVATRateIndex - 1)
                    ' Each existing rate row becomes one VAT line on that row's nominal and
                    ' account, including an account moved to a later VAT period above. Positions
                    ' that don't exist throw at Rows() and are skipped by the empty Catch.
                    intSLLeg = intSLLeg + 1

                    dblVATTotal = dblVATTotal + drN("VatValue")

                    objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew

                    objChildUF.SetValue("NOMINAL", drN("Nominal"))
                    objChildUF.SetValue("ACCOUNT", drN("Account"))
                    dblItemSplit = drN("VatValue")
                    ' dblItemDocSplit holds the VAT in document currency, scaled by the header
                    ' document-to-home ratio. Home VAT of 20.00 with a document gross of 250.00
                    ' and a home gross of 125.00 gives 40.00. A home gross of zero keeps the home
                    ' VAT unchanged, which avoids dividing by zero.
                    If dblHomeValue = 0 Then
                        dblItemDocSplit = dblItemSplit
                    Else
                        dblItemDocSplit = Math.Round((dblItemSplit * dblDocValue / dblHomeValue), 2, MidpointRounding.AwayFromZero)
                    End If

                    ' Under "O" the VAT line is negated, opposite to the unnegated control line.
                    ' VALUE_USER carries the header home net with the same sign as the line.
                    If mstrInputSignReversal = "O" Then
                        objChildUF.SetValue("VALUE_HOME", -dblItemSplit)
                        objChildUF.SetValue("VALUE_DOC", -dblItemDocSplit)
                        objChildUF.SetValue("VALUE_USER", -dblDocUserTotal)
                    Else
                        objChildUF.SetValue("VALUE_HOME", dblItemSplit)
                        objChildUF.SetValue("VALUE_DOC", dblItemDocSplit)
                        objChildUF.SetValue("VALUE_USER", dblDocUserTotal)
                    End If

                    objChildUF.SetValue("DESCRIPTION", "VAT")

                    strMiscItems = strMiscItems & "VAT Home" & vbTab & dblItemSplit.ToString & vbCrLf
                    strMiscItems = strMiscItems & "VAT Document" & vbTab & vbTab & dblItemDocSplit.ToString & vbCrLf
                    dblPrevVATTotal = dblPrevVATTotal + dblItemDocSplit
                Catch ex As Exception
                End Try
            Next
        End If

        If blnHKBookBalance Then

            strSQL = "SELECT 'ITEM SUMMARY' AS ITEM_ID," & vbCrLf
            strSQL = strSQL & " DI.NOMINAL," & vbCrLf
            strSQL = strSQL & " DI.ACCOUNT," & vbCrLf
            strSQL = strSQL & " DI.L3_ACCOUNT," & vbCrLf
            strSQL = strSQL & " DI.COS_POST_NOMINAL," & vbCrLf
            strSQL = strSQL & " DI.COS_POST_ACCOUNT," & vbCrLf
            strSQL = strSQL & " 'ITEM SUMMARY' AS DESCRIPTION," & vbCrLf
            strSQL = strSQL & " SUM(DI.HOME_NET_VALUE) AS HOME_NET_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(DI.DOCUMENT_NET_VALUE) AS DOCUMENT_NET_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(DI.NOMINAL_NET_VALUE) AS NOMINAL_NET_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(DI.ACCOUNT_NET_VALUE) AS ACCOUNT_NET_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(DI.QUANTITY * ISNULL(DI.COST_OF_SALES,0)) AS COST_OF_SALES," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM," & vbCrLf
            strSQL = strSQL & " DI.TAX_CODE," & vbCrLf
            strSQL = strSQL & " SUM(DI.VAT_VALUE) AS VAT_VALUE," & vbCrLf
            strSQL = strSQL & " SUM(DI.DOCUMENT_VAT_VALUE) AS DOCUMENT_VAT_VALUE," & vbCrLf
            strSQL = strSQL & " COUNT(*) AS ITEMCOUNT," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM," & vbCrLf
            strSQL = strSQL & " DI.TAX_CODE," & vbCrLf
            strSQL = strSQL & " DI.VAT_VALUE," & vbCrLf
            strSQL = strSQL & " DI.DOCUMENT_VAT_VALUE," & vbCrLf
            strSQL = strSQL & " ISNULL(I.GOODS_OR_SERVICE,'G')" & vbCrLf

            If cPostingOptions.PostUFsFromDocItems Then
                strSQL = strSQL & ","
                strSQL = strSQL & "DI.USERFIELD1," & vbCrLf
                strSQL = strSQL & "DI.USERFIELD2," & vbCrLf
                strSQL = strSQL & "DI.USERFIELD3" & vbCrLf
            End If

            strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " WHERE DI.COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL = strSQL & " GROUP BY DI.NOMINAL," & vbCrLf
            strSQL = strSQL & " DI.ACCOUNT," & vbCrLf
            strSQL = strSQL & " DI.L3_ACCOUNT," & vbCrLf
            strSQL = strSQL & " DI.COS_POST_NOMINAL," & vbCrLf
            strSQL = strSQL & " DI.COS_POST_ACCOUNT," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM," & vbCrLf
            strSQL = strSQL & " DI.TAX_CODE," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM," & vbCrLf
            strSQL = strSQL & " DI.TAX_CODE," & vbCrLf
            strSQL = strSQL & " DI.VAT_VALUE," & vbCrLf
            strSQL = strSQL & " DI.DOCUMENT_VAT_VALUE," & vbCrLf
            strSQL = strSQL & " I.ISNULL(GOODS_OR_SERVICE,'G')" & vbCrLf

            If cPostingOptions.PostUFsFromDocItems Then
                strSQL = strSQL & ","
                strSQL = strSQL & "DI.USERFIELD1," & vbCrLf
                strSQL = strSQL & "DI.USERFIELD2," & vbCrLf
                strSQL = strSQL & "DI.USERFIELD3" & vbCrLf
            End If

            strSQL = strSQL & " ORDER BY DI.NOMINAL, DI.ACCOUNT, DI.L3_ACCOUNT"

        Else

            ' Reads one row per document item in line order, joined to the item master for the
            ' stock, kit and cost-of-sales flags. The inner join means items without a master row
            ' are not read at all. ITEMCOUNT is 1 per row, COST_OF_SALES is quantity times unit
            ' cost with a null cost taken as 0, and GOODS_OR_SERVICE defaults to "G".
            strSQL = "SELECT DI.ITEM_ID," & vbCrLf
            strSQL = strSQL & " DI.NOMINAL," & vbCrLf
            strSQL = strSQL & " DI.ACCOUNT," & vbCrLf
            strSQL = strSQL & " DI.L3_ACCOUNT," & vbCrLf
            strSQL = strSQL & " DI.COS_POST_NOMINAL," & vbCrLf
            strSQL = strSQL & " DI.COS_POST_ACCOUNT," & vbCrLf
            strSQL = strSQL & " LEFT(DI.DESCRIPTION,40) AS DESCRIPTION," & vbCrLf
            strSQL = strSQL & " DI.HOME_NET_VALUE AS HOME_NET_VALUE," & vbCrLf
            strSQL = strSQL & " DI.DOCUMENT_NET_VALUE AS DOCUMENT_NET_VALUE," & vbCrLf
            strSQL = strSQL & " DI.NOMINAL_NET_VALUE AS NOMINAL_NET_VALUE," & vbCrLf
            strSQL = strSQL & " DI.ACCOUNT_NET_VALUE AS ACCOUNT_NET_VALUE," & vbCrLf
            strSQL = strSQL & " QUANTITY * ISNULL(DI.COST_OF_SALES,0) AS COST_OF_SALES," & vbCrLf
            strSQL = strSQL & " 1 AS ITEMCOUNT," & vbCrLf
            'add these in to distinguish the items with CoS posting
            strSQL = strSQL & " I.STOCK_ITEM," & vbCrLf
            strSQL = strSQL & " I.POST_COST_OF_SALES," & vbCrLf
            strSQL = strSQL & " DI.DYN_KIT_ITEM," & vbCrLf
            strSQL = strSQL & " DI.TAX_CODE," & vbCrLf
            strSQL = strSQL & " DI.VAT_VALUE," & vbCrLf
            strSQL = strSQL & " DI.DOCUMENT_VAT_VALUE," & vbCrLf
            strSQL = strSQL & " ISNULL(I.GOODS_OR_SERVICE,'G') AS GOODS_OR_SERVICE" & vbCrLf

            ' Item UF columns are only selected when the option asks for them, and the loops below
            ' only read them under the same option.
            If cPostingOptions.PostUFsFromDocItems Then
                strSQL = strSQL & ","
                strSQL = strSQL & "DI.USERFIELD1," & vbCrLf
                strSQL = strSQL & "DI.USERFIELD2," & vbCrLf
                strSQL = strSQL & "DI.USERFIELD3" & vbCrLf
            End If

            strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
            strSQL = strSQL & " INNER JOIN DSDBA.ITEMS I" & vbCrLf
            strSQL = strSQL & " ON I.COMPANY = DI.COMPANY" & vbCrLf
            strSQL = strSQL & " AND I.ITEM_ID = DI.ITEM_ID" & vbCrLf
            strSQL = strSQL & " WHERE DI. COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DI.DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL = strSQL & " ORDER BY DI.LINE_NO, DI.ITEM_ID, DI.REPLICA_ITEM_SEQ"
        End If

        cmdItems = New SqlClient.SqlCommand(strSQL, cnDN)
        AddParameter(cmdItems, "@Company", mdl.CompanyCode)
        AddParameter(cmdItems, "@DocumentNo", cPostingOptions.DocumentNo)
        daItems = New SqlClient.SqlDataAdapter
        dsItems = New DataSet("dsItems")
        daItems.SelectCommand = cmdItems
        daItems.Fill(dsItems, "Items")


        ' The first pass over the items rounds each item's home VAT to two places, sums those
        ' values, counts the item rows, and counts goods rows separately from the rest. The goods
        ' count later chooses between the goods and services directive codes.
        intNumItems = 0
        intNumItemsBK = dsItems.Tables(0).Rows.Count
        ' Holds one rounded VAT value per item row, at the same index as its row. The adjustment
        ' below changes only the last element.
        ReDim dblItemVatCoSTotal(intNumItemsBK - 1)
        dblItemVatTotal = 0
        intNumDocLines = 0
        intNonStockLines = 0

        For intItemIndex = 0 To intNumItemsBK - 1

            drItems = dsItems.Tables(0).Rows(intItemIndex)
            dblItemVatCoSTotal(intItemIndex) = Math.Round(drItems.Item("VAT_VALUE"), 2, MidpointRounding.AwayFromZero)
            'add the same decimals to the VAT total to get a match
            dblItemVatTotal = dblItemVatTotal + dblItemVatCoSTotal(intItemIndex)
            intNumItems = intNumItems + drItems.Item("ItemCount")
            If drItems.Item("GOODS_OR_SERVICE") = "G" Then
                intNumDocLines = intNumDocLines + 1
            Else
                intNonStockLines = intNonStockLines + 1
            End If

        Next

        ' When the rounded item VAT sum differs from the header VAT sum, the last item absorbs the
        ' difference, so the VAT-amount userfields add up to the VAT lines. For example, three
        ' items with VAT of 3.333 each round to 3.33, a sum of 9.99. With a header VAT of 10.00,
        ' the last item's value becomes 3.34.
        If Not Math.Round(dblVATTotal, 2, MidpointRounding.AwayFromZero) = Math.Round(dblItemVatTotal, 2, MidpointRounding.AwayFromZero) Then
            'difference due to rounding
            dblItemVatCoSTotal(intNumItemsBK - 1) = dblItemVatCoSTotal(intNumItemsBK - 1) + dblVATTotal - dblItemVatTotal
        End If


        '---------------------------------------------------------------'
        'list the item build ups
        dblTotalItemHomeVal = 0
        ' The second pass builds one detail line per item. It keeps running totals of the rounded
        ' home and document nets so the last line can take up the rounding.
        dblTotalItemDocVal = 0

        For intItemIndex = 0 To dsItems.Tables(0).Rows.Count - 1

            intIndex = intItemIndex
            ' The nominal and account arrays grow by one slot per item and stay at the same index
            ' as the item rows.
            ReDim Preserve strItemNom(intIndex)
            ReDim Preserve strItemAcc(intIndex)

            drItems = dsItems.Tables(0).Rows(intItemIndex)
            dblHomeItemValue = Math.Round(drItems.Item("HOME_NET_VALUE"), 2, MidpointRounding.AwayFromZero)
            dblDocItemValue = Math.Round(drItems.Item("DOCUMENT_NET_VALUE"), intDocDecs, MidpointRounding.AwayFromZero)
            dblNomItemValue = Math.Round(drItems.Item("NOMINAL_NET_VALUE"), intNomDecs, MidpointRounding.AwayFromZero)
            dblAccItemValue = Math.Round(drItems.Item("ACCOUNT_NET_VALUE"), intAccDecs, MidpointRounding.AwayFromZero)

            ' When PostUFsToGoods is False, the PostToUF values are cleared on the caller's
            ' options object for each item. Item lines then carry blank UFs unless the item's own
            ' userfields replace them. The control lines were built earlier with the original
            ' values, and the cleared values stay on the options after the call.
            If cPostingOptions.PostUFsToGoods = False Then
                cPostingOptions.PostToUF1 = ""
                cPostingOptions.PostToUF2 = ""
                cPostingOptions.PostToUF3 = ""
            End If

            ' Non-null item userfields overwrite the UFs. When PostUFsToGoods is True, a null item
            ' userfield keeps whatever the previous item left on the options object.
            If cPostingOptions.PostUFsFromDocItems Then
                If drItems.IsNull("USERFIELD1") = False Then cPostingOptions.PostToUF1 = drItems.Item("USERFIELD1")
                If drItems.IsNull("USERFIELD2") = False Then cPostingOptions.PostToUF2 = drItems.Item("USERFIELD2")
                If drItems.IsNull("USERFIELD3") = False Then cPostingOptions.PostToUF3 = drItems.Item("USERFIELD3")
            End If

            strItemNom(intIndex) = drItems.Item("NOMINAL")
            ' If ACCOUNT can't be read as a string, for example when it is null, the item is
            ' treated as having no account, and ACCOUNT is then left unset on its line.
            Try
                strItemAcc(intIndex) = drItems.Item("ACCOUNT")
            Catch ex As Exception
                strItemAcc(intIndex) = ""
            End Try

            dblTotalItemHomeVal = dblTotalItemHomeVal + dblHomeItemValue
            dblTotalItemDocVal = dblTotalItemDocVal + dblDocItemValue

            ' The last item takes up two roundings on the document value. First it takes the gap
            ' between the header document net and the item sum. Then it takes the gap between the
            ' control document value, less the document VAT lines, and the corrected sum. The home
            ' value takes the gap between the header home net and the item sum. For example, a
            ' header home net of 100.00 with item nets of 33.33 each turns the last one into
            ' 33.34.
            If intItemIndex = dsItems.Tables(0).Rows.Count - 1 Then
                'last line takes up the rounding differences
                Dim dblDocRounding As Double = Math.Round(dblHeaderDocNet - dblTotalItemDocVal, 2, MidpointRounding.AwayFromZero)
                dblDocItemValue = dblDocItemValue + dblDocRounding
                dblTotalItemDocVal = dblTotalItemDocVal + dblDocRounding
                dblDocRounding = Math.Round(dblDocValue - dblPrevVATTotal - dblTotalItemDocVal, 2, MidpointRounding.AwayFromZero)
                dblDocItemValue = dblDocItemValue + dblDocRounding
                Dim dblHomeRounding As Double = Math.Round(dblHeaderHomeNet - dblTotalItemHomeVal, 2, MidpointRounding.AwayFromZero)
                dblHomeItemValue = dblHomeItemValue + dblHomeRounding
            End If

            objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew

            objChildUF.SetValue("NOMINAL", strItemNom(intIndex))

            If strItemAcc(intIndex) <> "" Then
                objChildUF.SetValue("ACCOUNT", strItemAcc(intIndex))
            End If

            ' Under "O" item lines are negated, like the VAT lines, so they stay opposite to the
            ' control line.
            If mstrInputSignReversal = "O" Then
                objChildUF.SetValue("VALUE_HOME", -dblHomeItemValue)
                objChildUF.SetValue("VALUE_DOC", -dblDocItemValue)
            Else
                objChildUF.SetValue("VALUE_HOME", dblHomeItemValue)
                objChildUF.SetValue("VALUE_DOC", dblDocItemValue)
            End If

            strMiscItems = strMiscItems & "Item Home" & vbTab & dblHomeItemValue.ToString & vbCrLf
            strMiscItems = strMiscItems & "Item Document" & vbTab & vbTab & dblDocItemValue.ToString & vbCrLf

            objChildUF.SetValue("DESCRIPTION", drItems.Item("DESCRIPTION"))
            objChildUF.SetValue("UF1", cPostingOptions.PostToUF1)
            objChildUF.SetValue("UF2", cPostingOptions.PostToUF2)
            objChildUF.SetValue("UF3", cPostingOptions.PostToUF3)
            ' XLEDGER and XACCOUNT name the header ledger and account, or their alternatives, on
            ' each item line.
            objChildUF.SetValue("XLEDGER", strLedgerForCapex)

            'use default from Ledger/Nominal lookup
            If cPostingOptions.AltHeaderAcc <> "" Then
                objChildUF.SetValue("XACCOUNT", cPostingOptions.AltHeaderAcc)
            Else
                objChildUF.SetValue("XACCOUNT", dr.Item("ACCOUNT"))
            End If

            ' Only items with a tax code get a TAX value and a VAT-amount userfield. The account2,
            ' description and item-ID userfields are also written only inside this block, so
            ' untaxed items get none of them.
            If drItems.Item("TAX_CODE") <> "" Then
                Dim strDefault As String = ""
                Dim strCode As String = ""
                blnReverseCharge = False

                'Set VAT code depending on licence/module - QMS0042145
                Select Case mdl.LicenceDetails.CompanyName
                    Case clsPeppersConstants.LicenceName
                        ' PI and PC documents whose REFERENCE_4 is "Yes" are marked reverse charge
                        ' and get "EUPG" when the document has any goods row, otherwise "EUPS". SI
                        ' and SC documents with the same flag get "EUSG" or "EUSS" but are not
                        ' marked. blnReverseCharge is reset for each taxed item, so after the loop
                        ' it reflects the last such item.
                        If (strDocType <> "SI" AndAlso strDocType <> "SC") AndAlso (strDocType = "PI" OrElse strDocType = "PC") Then
                            'Is it Reverse Charge VAT?
                            If Not dr.IsNull("REFERENCE_4") Then
                                If dr.Item("REFERENCE_4") = "Yes" Then
                                    blnReverseCharge = True
                                    'are there goods lines on the document?
                                    If intNumDocLines > 0 Then
                                        strCode = "EUPG"
                                    Else
                                        strCode = "EUPS"
                                    End If
                                End If
                            End If
                        ElseIf (strDocType = "SI" OrElse strDocType = "SC") Then
                            'Or is it the sales cross border transaction being posted
                            If Not dr.IsNull("REFERENCE_4") Then
                                If dr.Item("REFERENCE_4") = "Yes" Then
                                    'are there goods lines on the document?
                                    If intNumDocLines > 0 Then
                                        strCode = "EUSG"
                                    Else
                                        strCode = "EUSS"
                                    End If
                                End If
                            End If
                        Else
                            'do nothing default to below
                        End If

                    Case Else

                End Select

                ' Without a directive code, the item's own tax code is used, with "STD" folded to
                ' "S" and "ZERO" folded to "Z". Any other code passes through unchanged.
                If strCode = "" Then
                    'No VAT directive required, so use Trader tax code

                    strDefault = drItems.Item("TAX_CODE")

                    If strDefault = "STD" OrElse strDefault = "S" Then
                        strCode = "S"
                    ElseIf strDefault = "ZERO" OrElse strDefault = "Z" Then
                        strCode = "Z"
                    Else
                        strCode = strDefault
                    End If

                End If


                objChildUF.SetValue("TAX", strCode)

                ' The VAT-amount userfield carries the item's VAT after the last-item adjustment,
                ' with the same sign as the item line.
                objUF = objChildUF.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                objUF.SetValue("USERFIELD_ID", intUF1ForVat)

                If mstrInputSignReversal = "O" Then
                    objUF.SetValue("VALUE", -dblItemVatCoSTotal(intItemIndex))
                Else
                    objUF.SetValue("VALUE", dblItemVatCoSTotal(intItemIndex))
                End If

                'CR-15311
                If Not drItems.IsNull("L3_ACCOUNT") Then
                    ' A non-empty L3_ACCOUNT becomes the account2 userfield. "n" is replaced by
                    ' the header account, while "m" and any other value are written as they are.
                    If drItems.Item("L3_ACCOUNT") <> "" Then
                        strAccAcc2 = drItems.Item("L3_ACCOUNT")

                        Select Case strAccAcc2
                            Case "m"
                            Case "n"
                                strAccAcc2 = dr.Item("ACCOUNT")
                            Case Else
                        End Select

                        objUF = objChildUF.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                        objUF.SetValue("USERFIELD_ID", intAcc2UF)
                        objUF.SetValue("VALUE", strAccAcc2)
                    End If
                End If

                ' The description userfield is written only when MELRETIXRulesAbsent is "Y", and
                ' it repeats the item description.
                If mcPXSS.MELRETIXRulesAbsent = "Y" Then
                    'CR-15311
                    objUF = objChildUF.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                    objUF.SetValue("USERFIELD_ID", intUF3ForDescription)
                    objUF.SetValue("VALUE", drItems.Item("DESCRIPTION"))
                End If
                ' The item-ID userfield is written only when its title was found, which means its
                ' ID is above zero.
                If intItemUF1ForItemID > 0 Then
                    objUF = objChildUF.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                    objUF.SetValue("USERFIELD_ID", intItemUF1ForItemID)
                    objUF.SetValue("VALUE", drItems.Item("Item_ID"))
                End If
            End If

        Next intItemIndex

        'COS Code start
        '_________________________________________________________________________________________________________________
        If strDocType = "SI" OrElse strDocType = "SC" Then
            ' Cost-of-sales lines need three things: doc type SI or SC, the system setting "Y",
            ' and the prototype setting "Y". Each qualifying item gets a line on its own
            ' cost-of-sales nominal and a matching offset line on the system nominal, so each pair
            ' nets to zero.
            If strPostSettingForCoS = "Y" Then
                'Only do the rest if CoS is set on for the prototype
                If strLedgerForCoS = "Y" Then
                    '-----------------------------------------
                    'Post the cost of sales if required

                    dblTotalCoSHome = 0
                    dblTotalCoSDoc = 0

                    For intItemIndex = 0 To dsItems.Tables(0).Rows.Count - 1

                        intIndex = intItemIndex
                        ReDim Preserve strCOSNominal(intIndex)
                        ReDim Preserve strCOSAccount(intIndex)

                        drItems = dsItems.Tables(0).Rows(intItemIndex)

                        ' Only stock or dynamic-kit items whose master row says POST_COST_OF_SALES
                        ' = "Y" are included. Other items get no cost-of-sales lines.
                        If drItems.Item("STOCK_ITEM") = "Y" Or drItems.Item("DYN_KIT_ITEM") = "Y" Then
                            If drItems.Item("POST_COST_OF_SALES") = "Y" Then
                                ' The home cost is rounded to two places. The document cost scales
                                ' it by the control document-to-home ratio, as for VAT: a cost of
                                ' 50.00 with a control document value of 240.00 and a home value
                                ' of 120.00 gives 100.00. A zero home value keeps the home cost
                                ' unchanged, which avoids dividing by zero.
                                dblLineCoSHomeItem = Math.Round(drItems.Item("COST_OF_SALES"), 2, MidpointRounding.AwayFromZero)
                                dblTotalCoSHome = dblTotalCoSHome + dblLineCoSHomeItem
                                If dblHomeValue = 0 Then
                                    dblLineCoSDocItem = dblLineCoSHomeItem
                                Else
                                    dblLineCoSDocItem = Math.Round(dblLineCoSHomeItem * dblDocValue / dblHomeValue, 2, MidpointRounding.AwayFromZero)
                                End If
                                dblTotalCoSDoc = dblTotalCoSDoc + dblLineCoSDocItem

                                ' For SC the line values are negated, so the credit reverses the
                                ' cost instead of booking it.
                                If strDocType = "SC" Then
                                    'credits reverse the cost of sales
                                    dblLineCoSHomeItem = -dblLineCoSHomeItem
                                    dblTotalCoSHome = -dblTotalCoSHome
                                    dblLineCoSDocItem = -dblLineCoSDocItem
                                    dblTotalCoSDoc = -dblTotalCoSDoc
                                End If

                                Try
                                    strCOSNominal(intIndex) = drItems.Item("COS_POST_NOMINAL")
                                Catch ex As Exception
                                    strCOSNominal(intIndex) = ""
                                End Try

                                ' An item without a cost-of-sales nominal ends the whole loop.
                                ' Lines already added stay, and later items get no cost-of-sales
                                ' lines.
                                If strCOSNominal(intIndex) = "" Then
                                    'no CoS nominal, so stop posting cost of sales
                                    blnSkipCoSTotal = True
                                    Exit For
                                End If

                                Try
                                    ' A null cost-of-sales account falls back to the item's own
                                    ' account. Any read failure leaves the line without an
                                    ' account.
                                    If drItems.IsNull("COS_POST_ACCOUNT") Then
                                        strCOSAccount(intIndex) = drItems.Item("ACCOUNT")
                                    Else
                                        strCOSAccount(intIndex) = drItems.Item("COS_POST_ACCOUNT")
                                    End If
                                Catch ex As Exception
                                    strCOSAccount(intIndex) = ""
                                End Try

                                objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                                objChildUF.SetValue("NOMINAL", strCOSNominal(intIndex))
                                If strCOSAccount(intIndex) <> "" Then
                                    objChildUF.SetValue("ACCOUNT", strCOSAccount(intIndex))
                                End If
                                objChildUF.SetValue("VALUE_HOME", dblLineCoSHomeItem)
                                objChildUF.SetValue("VALUE_DOC", dblLineCoSDocItem)
                                strMiscItems = strMiscItems & "CoS Home" & vbTab & dblLineCoSHomeItem.ToString & vbCrLf
                                strMiscItems = strMiscItems & "CoS Document" & vbTab & vbTab & dblLineCoSDocItem.ToString & vbCrLf
                                objChildUF.SetValue("DESCRIPTION", drItems.Item("DESCRIPTION"))

                                ' The offset line goes to the system cost-of-sales nominal and
                                ' account with the opposite sign. The description below then lands
                                ' on the offset line.
                                If Not blnHKBookBalance Then
                                    'offset line for each item
                                    objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                                    objChildUF.SetValue("NOMINAL", strCoSPostNominal)
                                    If strCoSPostAccount <> "" Then
                                        objChildUF.SetValue("ACCOUNT", strCoSPostAccount)
                                    End If
                                    objChildUF.SetValue("VALUE_HOME", -dblLineCoSHomeItem)
                                    objChildUF.SetValue("VALUE_DOC", -dblLineCoSDocItem)
                                End If
                                objChildUF.SetValue("DESCRIPTION", drItems.Item("DESCRIPTION"))
                            End If
                        End If

                    Next intItemIndex

                    If blnHKBookBalance AndAlso Not blnSkipCoSTotal Then
                        'one offset line for the whole document
                        objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                        objChildUF.SetValue("NOMINAL", strCoSPostNominal)
                        If strCoSPostAccount <> "" Then
                            objChildUF.SetValue("ACCOUNT", strCoSPostAccount)
                        End If
                        objChildUF.SetValue("VALUE_HOME", -dblTotalCoSHome)
                        objChildUF.SetValue("VALUE_DOC", -dblTotalCoSDoc)
                        objChildUF.SetValue("DESCRIPTION", "Cost of Sales for " & cPostingOptions.DocumentNo)
                    End If
                End If
            End If
        End If
        '_________________________________________________________________________________________________________

        If mcPXSS.MELRETIXRulesAbsent = "Y" Then

            ' The reverse-charge lines are only built when MELRETIXRulesAbsent is "Y". They run
            ' when the options request reverse-charge VAT or the last taxed item was marked
            ' reverse charge.
            Dim strReverseChargeVAT As String = ""
            Dim strReverseChargeVATInput As String = ""
            Dim strVatAccNom As String = ""
            Dim strVatAccAcc As String = ""
            Dim strTraderProduct As String = ""

            'Reverse Charge VAT
            If cPostingOptions.ReverseChargeVAT Or blnReverseCharge Then
                ' For each VAT rate row, an input line with the VAT amount and a zero-value line
                ' carrying the VAT in the VAT-amount userfield are always added. When the options
                ' request reverse-charge VAT, a matching negated output pair is added first.
                ' Positions that don't exist are skipped by the empty Catch.
                For intVATRateIndex = 1 To 3

                    Try

                        drN = dtVatRateInfo.Rows(intVATRateIndex - 1)

                        dblItemSplit = drN("VatValue")

                        Select Case mdl.LicenceDetails.CompanyName

                            Case clsPeppersConstants.LicenceName
                                strTraderProduct = "STD"
                                strReverseChargeVAT = ""
                                strReverseChargeVATInput = ""

                                dblItemSplit = drN("VatValue")
                        End Select

                        ' Only the option, not the item-level flag, adds the output pair. So items
                        ' marked reverse charge by REFERENCE_4 alone produce only the input pair.
                        If cPostingOptions.ReverseChargeVAT Then
                            'OUTPUT VAT
                            objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                            objChildUF.SetValue("NOMINAL", strReverseChargeVAT)
                            objChildUF.SetValue("ACCOUNT", drN("Account"))
                            objChildUF.SetValue("VALUE_HOME", -dblItemSplit)
                            objChildUF.SetValue("VALUE_USER", -dblDocUserTotal)
                            objChildUF.SetValue("DESCRIPTION", "R/C VAT Outut")

                            'CR-15311
                            objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                            objChildUF.SetValue("NOMINAL", strVatAccNom)
                            objChildUF.SetValue("ACCOUNT", strVatAccAcc)
                            objChildUF.SetValue("VALUE_HOME", 0)
                            objChildUF.SetValue("VALUE_USER", 0)
                            objChildUF.SetValue("DESCRIPTION", "R/C VAT Outut")
                            objUF = objChildUF.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                            objUF.SetValue("USERFIELD_ID", intUF1ForVat)
                            objUF.SetValue("VALUE", -dblItemSplit)
                        Else
                            'Not ReverseChargeVAT so no output vat here
                        End If

                        'Input VAT
                        objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                        ' The input line uses the VAT row's account and carries the header home
                        ' net as VALUE_USER, unnegated.
                        objChildUF.SetValue("NOMINAL", strReverseChargeVATInput)
                        objChildUF.SetValue("ACCOUNT", drN("Account"))
                        objChildUF.SetValue("VALUE_HOME", dblItemSplit)
                        objChildUF.SetValue("VALUE_USER", dblDocUserTotal)
                        objChildUF.SetValue("DESCRIPTION", "R/C VAT Input")

                        'CR-15311
                        objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                        objChildUF.SetValue("NOMINAL", strVatAccNom)
                        objChildUF.SetValue("ACCOUNT", strVatAccAcc)
                        objChildUF.SetValue("VALUE_HOME", 0)
                        objChildUF.SetValue("VALUE_USER", 0)
                        objChildUF.SetValue("DESCRIPTION", "R/C VAT Input")
                        objUF = objChildUF.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                        objUF.SetValue("USERFIELD_ID", intUF1ForVat)
                        objUF.SetValue("VALUE", dblItemSplit)

                    Catch ex As Exception
                    End Try
                Next

            End If
        End If

        ' Surcharges add one line each, after the items and any reverse-charge lines. The account
        ' is taken from EVENT_ACCOUNT for documents from the "SET" screen, otherwise from
        ' REFERENCE_1.
        If cPostingOptions.IncSurcharges = True Then
            'items are stored in line no order
            strNomSurc = mcPXSS.LedgerForRef1
            If dr.Item("ORIGINATING_SCREEN") = "SET" Then
                strAccSurc = dr.Item("EVENT_ACCOUNT")
            Else
                strAccSurc = dr.Item("REFERENCE_1")
            End If
            ' When that account is blank, an account search is opened on the LedgerForRef1 ledger,
            ' whatever the silent setting.
            If strAccSurc = "" Then
                strAccSurc = clsTaltavelSearches.ShowAccountSearch(mdl, strNomSurc, "", "", False)
            End If

            For Each scit In colSC

                ' A surcharge nominal starting with "v" takes the header division in place of that
                ' letter, as WIP nominals do.
                strDetailSurchargeNom = scit.strNom
                If Left(strDetailSurchargeNom, 1) = "v" Then strDetailSurchargeNom = dr.Item("DIVISION") & Mid$(strDetailSurchargeNom, 2)
                strDetailSurchargeAcc = scit.strAcc


                ' A surcharge account of "n" is replaced by the header account, while "m" and any
                ' other value stay as given. The second account follows the same rule and goes
                ' into the account2 userfield when it is not empty.
                Select Case strDetailSurchargeAcc
                    Case "m"
                    Case "n"
                        strDetailSurchargeAcc = dr.Item("ACCOUNT")
                    Case Else
                        ' go with the default above
                End Select

                strDetailSurchargeAcc2 = scit.str2Acc

                Select Case strDetailSurchargeAcc2
                    Case "m"
                    Case "n"
                        strDetailSurchargeAcc2 = dr.Item("ACCOUNT")
                    Case Else
                End Select

                ' Each line posts its signed value in both home and document currency, so together
                ' they match the total added to the control line. Under "O" they are negated, like
                ' the item lines.
                If scit.bytIsNegative = 0 Then
                    dblDetailSurchargeHome = scit.dblValue
                Else
                    dblDetailSurchargeHome = -scit.dblValue
                End If
                dblDetailSurchargeDoc = dblDetailSurchargeHome

                objChildUF = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                objChildUF.SetValue("NOMINAL", strDetailSurchargeNom)

                If strDetailSurchargeAcc <> "" Then
                    objChildUF.SetValue("ACCOUNT", strDetailSurchargeAcc)
                End If

                'This should be the value that was posted
                If mstrInputSignReversal = "O" Then
                    objChildUF.SetValue("VALUE_HOME", dblDetailSurchargeHome * (-1))
                    objChildUF.SetValue("VALUE_DOC", dblDetailSurchargeDoc * (-1))
                Else
                    objChildUF.SetValue("VALUE_HOME", dblDetailSurchargeHome)
                    objChildUF.SetValue("VALUE_DOC", dblDetailSurchargeDoc)
                End If
                strMiscItems = strMiscItems & "SC Home" & vbTab & dblDetailSurchargeHome.ToString & vbCrLf
                strMiscItems = strMiscItems & "SC Document" & vbTab & vbTab & dblDetailSurchargeDoc.ToString & vbCrLf

                objChildUF.SetValue("DESCRIPTION", scit.strName)

                If strDetailSurchargeAcc2 <> "" Then
                    objUF = objChildUF.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                    objUF.SetValue("USERFIELD_ID", intAcc2UF)
                    objUF.SetValue("VALUE", strDetailSurchargeAcc2)
                End If

            Next scit

        End If

        'Write the debug info to the log if required
        If mdl.TestMode Then
            ' In test mode, the line listing is appended to the log without a timestamp, whether
            ' or not the posting then succeeds.
            ssLogFiles.AddToFile(mstrErrorLog, strMiscItems)
        End If

        'Post document to MELRETIX
        If (oMELRETIXNet.UpdateData(docMain) = MELRETIXNetObjects.MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success) Then

            'Document has posted into PS OK
            'Set the document no...
            Dim strPXDocType As String
            ' The returned number is the target doc type, PostToDoctype when set, joined by a dot
            ' to the DOCNUM the ledger now holds.
            If cPostingOptions.PostToDoctype <> "" Then
                strPXDocType = cPostingOptions.PostToDoctype
            Else
                strPXDocType = cPostingOptions.PXDocType
            End If
            strNewMELRETIXDocumentNo = strPXDocType & "." & docMain.Value("DOCNUM")

            If cPostingOptions.PostAsWIP Then
                ' The success text quotes PXDocNum from the options. When the ledger allocated the
                ' number, that differs from the posted number, which strNewMELRETIXDocumentNo
                ' carries. WIP postings quote PXDocType instead of the target doc type.
                strReturn = "Document " & cPostingOptions.PXDocType & "." & cPostingOptions.PXDocNum & " posted OK, as document " & strNewMELRETIXDocumentNo & ""
            Else
                strReturn = "Document " & strPXDocType & "." & cPostingOptions.PXDocNum & " posted OK, as document " & strNewMELRETIXDocumentNo & ""
            End If

            ' Silent mode only suppresses the message box; blnSuccess is set either way.
            If mblnSilent = False Then
                MessageBox.Show("Document " & strPXDocType & "." & docMain.Value("DOCNUM") & " posted OK.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
            blnSuccess = True

        Else
            ' On failure, the API error text is appended to the result, shown unless silent, and
            ' always logged with a timestamp.
            strPsError = oMELRETIXNet.Errors.ToString
            strReturn = strReturn & "with PS error: " & strPsError
            If mblnSilent = False Then
                MessageBox.Show("Document failed to post:" & vbCrLf & strPsError, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strPsError)
        End If

        ' The source document is marked as posted with the new ledger number. If that local update
        ' fails, the posting still counts as a success, and only the text says so.
        If blnSuccess Then
            'set the document as posted
            If clsTaltavelUpdates.SetDocumentAsPosted(mdl, cPostingOptions.DocumentNo, strNewMELRETIXDocumentNo, False) = False Then
                strReturn = strReturn & " (but failed to update posted status in Trader)"
            End If
        Else
            ' For non-home-currency documents, the failure text also carries the line listing, so
            ' the rejected values can be seen.
            If dr.Item("DOCUMENT_CURRENCY") <> mdl.HomeCurrency Then
                strReturn = strReturn & vbCrLf & strMiscItems
            End If
        End If

        ' objChildUF is the last line added. Errors while disposing it are ignored.
        Try
            objChildUF.Dispose()
        Catch ex As Exception
        End Try
        docMain.Dispose()
        oMELRETIXNet.Dispose()
        ' Results that reach this point end with a full stop; the early returns above don't get
        ' one.
        strReturn = strReturn & "."

        da = Nothing
        ds = Nothing
        daItems = Nothing
        dsItems = Nothing

        cnDN.Close()

        Return strReturn

    End Function

    ''' <summary>
    ''' Posts a stock document in home currency as pairs of lines. Each item gives one line on its
    ''' own nominal and account and one on its transfer-from nominal and account with the opposite
    ''' value. First it checks the item total against the header net, allowing one cent per item,
    ''' then it spreads any remaining cent differences across the item and transfer-from rows. Like
    ''' the commercial posting, it returns a message text, sets blnSuccess only after a successful
    ''' UpdateData, and marks the source document as posted.
    ''' </summary>
    Public Function PostStockDocumentToMELRETIX(ByRef blnSuccess As Boolean, _
                                    ByRef strNewMELRETIXDocumentNo As String, _
                                    cPostingOptions As clsPostingOptions) As String
        Dim strReturn As String = "Document " & cPostingOptions.DocumentNo & " failed to post"
        blnSuccess = False

        Dim strSQL As String
        Dim cnDN As New SqlClient.SqlConnection

        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow

        Dim cmdItems As SqlClient.SqlCommand
        Dim daItems As SqlClient.SqlDataAdapter
        Dim dsItems As DataSet
        Dim drItems As DataRow
        Dim intNumItems As Integer
        Dim intItemIndex As Integer
        Dim intNumItemsBK As Integer
        Dim strPsError As String
        Dim slPostingInfo As clsTaltavelDocumentPostingInformation
        Dim intNomDecs As Integer : Dim intAccDecs As Integer
        Dim intDocDecs As Integer
        Dim intDocTypeForTrans As Integer
        Dim dblNomConst As Double : Dim dblAccConst As Double
        Dim strWhereIP As String = ""
        Dim strDocType As String
        Dim strLedgerForCoS As String
        Dim dblHomeValue As Double
        Dim dblStockCheck As Double
        Dim dblItemNetTotal As Double
        Dim dblLineLimit As Double
        Dim dblDocCompare(3) As Double
        Dim intSide As Integer
        Dim strItemNom As String
        Dim strItemAcc As String
        Dim blnImbalance As Boolean = False
        Dim objLine As MELRETIXNetObjects.IPSFNetDataItem = Nothing
        Dim objUF As MELRETIXNetObjects.IPSFNetDataItem

        Dim intUF3ForDescription As Integer = GetDAFID(mdl, "DAF_Description")
        Dim intItemUF1ForItemID As Integer = GetDAFID(mdl, "DAF_ItemID")

        'DECLARE MELRETIX CONNECTION
        Dim oMELRETIXNet As MELRETIXNetObjects.IPSFNetAPI
        oMELRETIXNet = New MELRETIXNetObjects.MELRETIXNetAPI
        Dim blnLogon As Boolean

        ' Each call opens its own API session with the constructor's credentials. A failed logon
        ' shows a message box even in silent mode and returns the API error text.
        blnLogon = oMELRETIXNet.Initialise(mstrMELRETIXServer, mstrMELRETIXDatabase, mdl.CompanyCode, mstrMELRETIXUserName, mstrMELRETIXPassword)
        If blnLogon Then
            'Logon to PS OK!
            oMELRETIXNet.AppMode = MELRETIXNetObjects.MELRETIXNetSystem.AppModes.AppMode_API
            oMELRETIXNet.DocPostingOptions.AllowAfterPeriodEnd = cPostingOptions.AllowAfterPeriodEnd
            oMELRETIXNet.DocPostingOptions.AllowBeforePeriodStart = cPostingOptions.AllowBeforePeriodStart
            oMELRETIXNet.DocPostingOptions.AllowBeforeOldDays = cPostingOptions.AllowBeforeOldDays
            oMELRETIXNet.DocPostingOptions.AllowAfterToday = cPostingOptions.AllowAfterToday
            oMELRETIXNet.DocPostingOptions.ComputeCurrencies = cPostingOptions.ComputeCurrencies
            If cPostingOptions.DocCurrencySourceOption = "SC" Then
                oMELRETIXNet.DocPostingOptions.DocCurrencySource = MELRETIXNetObjects.MELRETIXOpts_Documents.optDocCurrencySource.optDocCurrencySource_SupplierCustomer
            ElseIf cPostingOptions.DocCurrencySourceOption = "DT" Then
                oMELRETIXNet.DocPostingOptions.DocCurrencySource = MELRETIXNetObjects.MELRETIXOpts_Documents.optDocCurrencySource.optDocCurrencySource_DocType
            Else
                oMELRETIXNet.DocPostingOptions.DocCurrencySource = MELRETIXNetObjects.MELRETIXOpts_Documents.optDocCurrencySource.optDocCurrencySource_Logic
            End If

            If cPostingOptions.FailOnMissingMandatoryDAFs Then
                oMELRETIXNet.DocPostingOptions.MissingMandatoryUserfield = MELRETIXNetObjects.MELRETIXOpts_Documents.optMissingMandatoryUserfield.optMissingMandatoryUserfield_Error
            End If

            ' AllowAfterToday was already set above, and this later value from PostToFutureAllowed
            ' is the one that stays.
            oMELRETIXNet.DocPostingOptions.AllowAfterToday = cPostingOptions.PostToFutureAllowed
            oMELRETIXNet.DocPostingOptions.IgnoreTaxDates = cPostingOptions.IgnoreTaxDates

        Else
            strPsError = oMELRETIXNet.Errors.ToString
            MessageBox.Show("Failed to connect to MELRETIX:" & vbCrLf & strPsError, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return strPsError
        End If

        'Get posting info
        If cPostingOptions.PXDocType = "" Then
            slPostingInfo = clsTaltavelLookups.GetPostingInfo(mdl, cPostingOptions.DocumentNo, "")
            cPostingOptions.PXDocType = slPostingInfo.PostingDocType
        Else
            slPostingInfo = clsTaltavelLookups.GetPostingInfo(mdl, "", cPostingOptions.PXDocType)
            ' Unlike the commercial posting, a supplied PXDocType whose posting info names a doc
            ' type writes that into PostToDoctype. The ledger doc type can then differ from
            ' PXDocType.
            If slPostingInfo.PostingDocType <> "" Then cPostingOptions.PostToDoctype = slPostingInfo.PostingDocType
        End If

        If slPostingInfo.RangeType = "A" Then
            'don't force match if auto range
            intDocTypeForTrans = 0
        Else
            If slPostingInfo.ForceMatch = False Then
                intDocTypeForTrans = 0
            Else
                ' Under a forced match, the characters from the fifth on must form an integer, and
                ' an existing ledger document with that number stops the posting before anything
                ' is read.
                intDocTypeForTrans = Convert.ToInt32(Mid$(cPostingOptions.DocumentNo, 5))

                'Check does this document no already exist? May have been posted without knowledge of Trader
                If clsDreamLookups.FinanceDocumentExists(mdl, cPostingOptions.PXDocType, intDocTypeForTrans) Then
                    strReturn = strReturn & " - document '" & cPostingOptions.DocumentNo & "' cannot be posted as the MELRETIX document already exists."
                    Return strReturn
                End If
            End If
        End If


        ' Year and period are only looked up when both are blank, and the "year:period" answer is
        ' split at the colon back into the options.
        If cPostingOptions.YearCode = "" And cPostingOptions.Period = "" Then
            strWhereIP = clsTaltavelLookups.GetYearAndPeriod(mdl, cPostingOptions.PXDocDate)
            cPostingOptions.YearCode = ssLeftOfChar(strWhereIP, ":")
            cPostingOptions.Period = ssRightOfChar(strWhereIP, ":")
        End If


        'set up decimal places for vat and net currency calcs
        intNomDecs = 2
        intAccDecs = 2
        intDocDecs = 2 'this has to be the default for comparing header totals
        dblNomConst = 1
        dblAccConst = 1


        'Lookup the document values
        cnDN.ConnectionString = mdl.ConnectString
        cnDN.Open()
        ' The header row supplies the doc type, the prototype number, the reference and the home
        ' net used for the balance check.
        strSQL = "SELECT D.DOCUMENT_TYPE," & vbCrLf
        strSQL = strSQL & " D.PROTOTYPE_NO," & vbCrLf
        strSQL = strSQL & " D.REFERENCE," & vbCrLf
        strSQL = strSQL & " D.HOME_NET_VALUE" & vbCrLf

        If cPostingOptions.PostFromWhatToUF <> "" Then
            strSQL = strSQL & " ,D." & cPostingOptions.PostFromWhatToUF & " AS " & cPostingOptions.PostFromWhatToUF & vbCrLf
        End If

        strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
        strSQL = strSQL & " LEFT JOIN SQSDBA.M_NOMINAL N" & vbCrLf
        strSQL = strSQL & " ON N.NOMINAL = D.NOMINAL AND N.COMPANYCODE = D.COMPANY" & vbCrLf
        strSQL = strSQL & " LEFT JOIN SQSDBA.M_ACCOUNT A" & vbCrLf
        strSQL = strSQL & " ON A.LEDGER = D.LEDGER" & vbCrLf
        strSQL = strSQL & " AND A.ACCOUNT = D.ACCOUNT" & vbCrLf
        strSQL = strSQL & " WHERE D.COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND D.DOCUMENT_NO = @DocumentNo"
        cmd = New SqlClient.SqlCommand(strSQL, cnDN)
        AddParameter(cmd, "@Company", mdl.CompanyCode)
        AddParameter(cmd, "@DocumentNo", cPostingOptions.DocumentNo)
        da = New SqlClient.SqlDataAdapter
        ds = New DataSet("dsHeader")
        da.SelectCommand = cmd
        da.Fill(ds, "Header")
        ' The document row must exist; with no row, Rows(0) throws.
        dr = ds.Tables(0).Rows(0)

        strDocType = dr.Item("DOCUMENT_TYPE")

        'Get the prototype CoS ledger for lookup 
        Dim slPrototype As clsPrototype
        slPrototype = New clsPrototype
        slPrototype.ConnectString = mdl.ConnectString
        slPrototype.Company = mdl.CompanyCode
        slPrototype.PrototypeNo = dr.Item("PROTOTYPE_NO")
        ' The prototype must load, or the posting stops with the connection closed.
        If Not slPrototype.Retrieve Then
            cnDN.Close()
            strReturn = strReturn & " - Could not retrieve prototype details!"
            Return strReturn
        Else
            strLedgerForCoS = slPrototype.PostCostOfSales
        End If
        slPrototype = Nothing

        Dim docMain As MELRETIXNetObjects.IPSFNetDataItem
        docMain = oMELRETIXNet.NewDataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER)
        If cPostingOptions.PostToDoctype <> "" Then
            docMain.SetValue("DOCTYPE", cPostingOptions.PostToDoctype)
        Else
            'default to doc type of posting type
            docMain.SetValue("DOCTYPE", cPostingOptions.PXDocType)
        End If

        If cPostingOptions.PXDocNum > 0 Then
            docMain.SetValue("DOCNUM", cPostingOptions.PXDocNum)
        End If
        docMain.SetValue("DOCDATE", cPostingOptions.PXDocDate)
        docMain.SetValue("YEARCODE", cPostingOptions.YearCode)
        docMain.SetValue("PERIOD", cPostingOptions.Period)
        ' The whole document is posted in the home currency, and only VALUE_HOME is set on its
        ' lines.
        docMain.SetValue("CURRENCY", mdl.HomeCurrency)

        '_____________________________________________________
        'Agree the header values, make corrections if necessary
        '_____________________________________________________

        dblHomeValue = dr.Item("HOME_NET_VALUE")

        'agree items total with the document total
        strSQL = "SELECT 2," & vbCrLf
        ' Two row sets are combined. Rows tagged 2 are the items on their own nominal and account.
        ' Rows tagged 1 are the same items on their transfer-from nominal and account, with the
        ' home value negated and a null taken as 0. Sorting by tag, line, item and replica puts
        ' all transfer-from rows first, then all item rows, each in the same item order.
        strSQL = strSQL & " LINE_NO," & vbCrLf
        strSQL = strSQL & " ITEM_ID," & vbCrLf
        strSQL = strSQL & " REPLICA_ITEM_SEQ," & vbCrLf
        strSQL = strSQL & " NOMINAL," & vbCrLf
        strSQL = strSQL & " ACCOUNT," & vbCrLf
        strSQL = strSQL & " L3_ACCOUNT," & vbCrLf
        strSQL = strSQL & " LEFT(DESCRIPTION,40) AS DESCRIPTION," & vbCrLf
        strSQL = strSQL & " ISNULL(HOME_NET_VALUE,0) AS HOME_NET_VALUE," & vbCrLf
        strSQL = strSQL & " 1 AS ITEMCOUNT" & vbCrLf
        If cPostingOptions.PostUFsFromDocItems Then
            strSQL = strSQL & ","
            strSQL = strSQL & "DI.USERFIELD1," & vbCrLf
            strSQL = strSQL & "DI.USERFIELD2," & vbCrLf
            strSQL = strSQL & "DI.USERFIELD3" & vbCrLf
        End If
        strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo" & vbCrLf

        'add UNION bit here
        strSQL = strSQL & " UNION" & vbCrLf
        strSQL = strSQL & " SELECT 1," & vbCrLf
        strSQL = strSQL & " LINE_NO," & vbCrLf
        strSQL = strSQL & " ITEM_ID," & vbCrLf
        strSQL = strSQL & " REPLICA_ITEM_SEQ," & vbCrLf
        strSQL = strSQL & " TRANSF_FROM_NOM," & vbCrLf
        strSQL = strSQL & " TRANSF_FROM_ACC," & vbCrLf
        strSQL = strSQL & " TRANSF_FROM_L3_ACC," & vbCrLf
        strSQL = strSQL & " LEFT(DESCRIPTION,40) AS DESCRIPTION," & vbCrLf
        strSQL = strSQL & " ISNULL(-HOME_NET_VALUE,0) AS HOME_NET_VALUE," & vbCrLf
        strSQL = strSQL & " 1 AS ITEMCOUNT" & vbCrLf
        If cPostingOptions.PostUFsFromDocItems Then
            strSQL = strSQL & ","
            strSQL = strSQL & "DI.USERFIELD1," & vbCrLf
            strSQL = strSQL & "DI.USERFIELD2," & vbCrLf
            strSQL = strSQL & "DI.USERFIELD3" & vbCrLf
        End If
        strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
        ' The column positions matter: column 1 is the tag that later code reads as Item(0) to
        ' tell the two row sets apart.
        strSQL = strSQL & " ORDER BY 1,2,3,4"

        cmdItems = New SqlClient.SqlCommand(strSQL, cnDN)
        AddParameter(cmdItems, "@Company", mdl.CompanyCode)
        AddParameter(cmdItems, "@DocumentNo", cPostingOptions.DocumentNo)
        daItems = New SqlClient.SqlDataAdapter
        dsItems = New DataSet("dsItems")
        daItems.SelectCommand = cmdItems
        daItems.Fill(dsItems, "Items")

        intNumItems = 0
        dblItemNetTotal = 0

        intNumItemsBK = dsItems.Tables(0).Rows.Count

        ' Only item rows count towards the total and the item count. The transfer-from rows are
        ' their negation and would cancel them out.
        For intItemIndex = 0 To intNumItemsBK - 1
            drItems = dsItems.Tables(0).Rows(intItemIndex)

            If drItems.Item(0) = 2 Then
                intNumItems = intNumItems + drItems.Item("ItemCount")
                dblItemNetTotal = dblItemNetTotal + drItems.Item("HOME_NET_VALUE")
            End If
        Next

        ' The tolerance is one cent per item. Items totalling 100.03 against a header of 100.00
        ' fail with two items, since 0.03 is more than 0.02. With four items they pass, and the
        ' difference is spread below.
        dblDocCompare(0) = dblItemNetTotal - dr.Item("HOME_NET_VALUE")
        dblLineLimit = intNumItems * 0.01

        'work out double for item difference from doc theoretically
        If Not dblDocCompare(0) = 0 Then
            If System.Math.Abs(dblDocCompare(0)) > dblLineLimit Then
                strReturn += " - home currency imbalance:" & vbCrLf & "Items total: " & dblItemNetTotal & vbCrLf & "Document header totals: " & dr.Item("HOME_NET_VALUE") & vbCrLf & "Cannot post this document."
                ' On imbalance nothing is built or posted. The text carries both totals, and the
                ' method goes straight to cleanup.
                blnImbalance = True
            End If

        End If

        If Not blnImbalance Then

            ' dblDocCompare(0) is the item rows' difference from the header, dblDocCompare(1) the
            ' transfer-from rows', which is its negation.
            dblDocCompare(1) = -dblDocCompare(0)
            For intItemIndex = 0 To dsItems.Tables(0).Rows.Count - 1
                drItems = dsItems.Tables(0).Rows(intItemIndex)

                'round to two decimal places
                dblStockCheck = Math.Round(drItems.Item("HOME_NET_VALUE"), 2)

                ' Any remaining difference is removed one cent per item row, in the sorted order,
                ' until it is within half a cent, and the transfer-from row of the same item takes
                ' the opposite cent, so each pair still nets to zero. Items summing to 100.02
                ' against a header of 100.00 take 0.01 off each of the first two item rows and add
                ' 0.01 to each of the first two transfer-from rows.
                intSide = 2 - drItems.Item(0)
                ' Item(0) is the tag, so intSide is 0 for item rows and 1 for transfer-from rows,
                ' and it picks which running difference is reduced. Each row's value is first
                ' rounded with Math.Round's default mode, which rounds midpoints to even.
                If dblDocCompare(intSide) > 0.005 Then
                    dblStockCheck = dblStockCheck - (0.01 * drItems.Item("ItemCount"))
                    dblDocCompare(intSide) = dblDocCompare(intSide) - (0.01 * drItems.Item("ItemCount"))
                ElseIf dblDocCompare(intSide) < -0.005 Then
                    dblStockCheck = dblStockCheck + (0.01 * drItems.Item("ItemCount"))
                    dblDocCompare(intSide) = dblDocCompare(intSide) + (0.01 * drItems.Item("ItemCount"))
                End If

                ' When PostUFsToGoods is False, the UFs are cleared on the caller's options object
                ' for every row, and item userfields can then replace them when requested.
                If cPostingOptions.PostUFsToGoods = False Then
                    cPostingOptions.PostToUF1 = ""
                    cPostingOptions.PostToUF2 = ""
                    cPostingOptions.PostToUF3 = ""
                End If

                If cPostingOptions.PostUFsFromDocItems Then
                    If drItems.IsNull("USERFIELD1") = False Then cPostingOptions.PostToUF1 = drItems.Item("USERFIELD1")
                    If drItems.IsNull("USERFIELD2") = False Then cPostingOptions.PostToUF2 = drItems.Item("USERFIELD2")
                    If drItems.IsNull("USERFIELD3") = False Then cPostingOptions.PostToUF3 = drItems.Item("USERFIELD3")
                End If

                ' The nominal and account come from the item columns for tag-2 rows and from the
                ' transfer-from columns for tag-1 rows. An unreadable account, such as a null one,
                ' leaves ACCOUNT unset on the line.
                strItemNom = drItems.Item("NOMINAL")
                Try
                    strItemAcc = drItems.Item("ACCOUNT")
                Catch ex As Exception
                    strItemAcc = ""
                End Try

                objLine = docMain.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                objLine.SetValue("NOMINAL", strItemNom)

                If strItemAcc <> "" Then
                    objLine.SetValue("ACCOUNT", strItemAcc)
                End If

                ' Only VALUE_HOME is set on stock lines, and it carries the adjusted cent value.
                objLine.SetValue("VALUE_HOME", dblStockCheck)
                objLine.SetValue("DESCRIPTION", drItems.Item("DESCRIPTION"))

                objLine.SetValue("UF1", cPostingOptions.PostToUF1)
                objLine.SetValue("UF2", cPostingOptions.PostToUF2)
                objLine.SetValue("UF3", cPostingOptions.PostToUF3)

                ' The description userfield is added only when MELRETIXRulesAbsent is "Y".
                If mcPXSS.MELRETIXRulesAbsent = "Y" Then
                    'set the description UF in this case
                    objUF = objLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                    objUF.SetValue("USERFIELD_ID", intUF3ForDescription)
                    objUF.SetValue("VALUE", drItems.Item("DESCRIPTION"))

                End If

                ' The item-ID userfield is added only when its title was found; both rows of a
                ' pair carry the same item ID.
                If intItemUF1ForItemID > 0 Then
                    objUF = objLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                    objUF.SetValue("USERFIELD_ID", intItemUF1ForItemID)
                    objUF.SetValue("VALUE", drItems.Item("Item_ID"))
                End If


            Next intItemIndex

            'Post document to MELRETIX
            If (oMELRETIXNet.UpdateData(docMain) = MELRETIXNetObjects.MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success) Then

                'Document has posted into PS OK
                'Set the document no...
                Dim strPXDocType As String
                ' The returned number uses PostToDoctype when set, which may have come from the
                ' posting info above.
                If cPostingOptions.PostToDoctype <> "" Then
                    strPXDocType = cPostingOptions.PostToDoctype
                Else
                    strPXDocType = cPostingOptions.PXDocType
                End If
                strNewMELRETIXDocumentNo = strPXDocType & "." & docMain.Value("DOCNUM")

                ' The message uses the caller's PXDocType and PXDocNum. When the ledger allocated
                ' the number, PXDocNum is not the posted number, while strNewMELRETIXDocumentNo is.
                strReturn = "Document " & cPostingOptions.PXDocType & "." & cPostingOptions.PXDocNum & " posted OK, as document " & strNewMELRETIXDocumentNo & ""

                If mblnSilent = False Then
                    ' The message joins PXDocType with the posted DOCNUM, even when the posting
                    ' used PostToDoctype.
                    MessageBox.Show("Document " & cPostingOptions.PXDocType & "." & docMain.Value("DOCNUM") & " posted OK.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
                End If
                blnSuccess = True
            Else
                ' The failure is shown unless silent and always logged with a timestamp, and the
                ' error text is appended to the result.
                strPsError = oMELRETIXNet.Errors.ToString
                strReturn = strReturn & "with PS error: " & strPsError
                If mblnSilent = False Then
                    MessageBox.Show("Document failed to post:" & vbCrLf & strPsError, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
                ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strPsError)
            End If

            ' The local document is marked as posted. A failed update only adds a note to the text
            ' and leaves blnSuccess True.
            If blnSuccess Then
                'set the document as posted
                If clsTaltavelUpdates.SetDocumentAsPosted(mdl, cPostingOptions.DocumentNo, strNewMELRETIXDocumentNo, False) = False Then
                    strReturn = strReturn & " (but failed to update posted status in Trader)"
                End If
            End If

        End If

        ' objLine stays Nothing when the imbalance check stopped the build. Errors while disposing
        ' it are ignored.
        Try
            objLine.Dispose()
        Catch ex As Exception
        End Try
        docMain.Dispose()
        oMELRETIXNet.Dispose()
        strReturn = strReturn & "."

        da = Nothing
        ds = Nothing
        daItems = Nothing
        dsItems = Nothing

        cnDN.Close()

        Return strReturn

    End Function

    ''' <summary>
    ''' Deletes a ledger document by doc type and number. It loads the header through the API, marks
    ''' it deleted and submits it. It returns True only when UpdateData succeeds; logon and update
    ''' failures are logged and, unless silent, shown. The local trading document is not touched.
    ''' </summary>
    Public Function DeleteDocument(ByVal strDocType As String, ByVal intDocNum As Integer) As Boolean

        Dim blnSuccess As Boolean = False

        'COMMERCIAL DOCUMENT EXISTS?
        Dim strErrorMsg As String
        Dim objMELRETIXRef As MELRETIXNetObjects.IPSFNetAPI
        objMELRETIXRef = New MELRETIXNetObjects.MELRETIXNetAPI
        Dim blnLogon As Boolean
        ' Logon uses the same credentials as the postings. On failure, nothing is loaded and False
        ' is returned.
        blnLogon = objMELRETIXRef.Initialise(mstrMELRETIXServer, mstrMELRETIXDatabase, mdl.CompanyCode, mstrMELRETIXUserName, mstrMELRETIXPassword)
        If blnLogon Then
            'Logon to PS OK!
            objMELRETIXRef.AppMode = MELRETIXNetObjects.MELRETIXNetSystem.AppModes.AppMode_API
        Else
            strErrorMsg = objMELRETIXRef.Errors.ToString
            If mblnSilent = False Then
                MessageBox.Show("Failed to connect to MELRETIX:" & vbCrLf & strErrorMsg, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strErrorMsg)
            Return blnSuccess
        End If

        Dim objDocRef As MELRETIXNetObjects.IPSFNetDataItem
        ' DataItem fetches the header by type and number, and MarkDeleted flags it so that the
        ' following UpdateData applies a delete.
        objDocRef = objMELRETIXRef.DataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER, strDocType, intDocNum, Nothing, Nothing)
        objDocRef.MarkDeleted()
        ' The API error text is prefixed with "PS error: " before it is shown and logged.
        If (objMELRETIXRef.UpdateData(objDocRef) = MELRETIXNetObjects.MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success) Then
            blnSuccess = True
        Else
            strErrorMsg = "PS error: " & objMELRETIXRef.Errors.ToString
            If mblnSilent = False Then
                MessageBox.Show("Failed to delete document:" & vbCrLf & strErrorMsg, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            End If
            ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strErrorMsg)
        End If

        objDocRef.Dispose()
        objMELRETIXRef.Dispose()

        Return blnSuccess

    End Function

    ''' <summary>
    ''' Copies the address fields from cAddress onto an existing ledger account and saves it. It
    ''' returns the account code on success and an error text starting "PS account update error: "
    ''' when the save fails. When logon fails or the account isn't in the loaded state, it returns
    ''' an empty string and changes nothing.
    ''' </summary>
    Public Function UpdateAccount(ByVal cAddress As clsAddress) As String


        Dim strReturn As String = ""

        'ERROR ON ACCOUNT POST
        Dim strErrorMsg As String
        'UPDATE ACCOUNT IN SF
        Dim objMELRETIXRef As MELRETIXNetObjects.IPSFNetAPI
        objMELRETIXRef = New MELRETIXNetObjects.MELRETIXNetAPI
        Dim blnLogon As Boolean
        blnLogon = objMELRETIXRef.Initialise(mstrMELRETIXServer, mstrMELRETIXDatabase, mdl.CompanyCode, mstrMELRETIXUserName, mstrMELRETIXPassword)
        If blnLogon Then
            'Logon to PS OK!
            objMELRETIXRef.AppMode = MELRETIXNetObjects.MELRETIXNetSystem.AppModes.AppMode_API

            Dim objAccount As MELRETIXNetObjects.IPSFNetDataItem
            ' The account is fetched by the address's ledger and account code.
            objAccount = objMELRETIXRef.DataItem(MELRETIXNetObjects.DataTypes.ACCOUNT, cAddress.Ledger, cAddress.Account, Nothing, Nothing)
            ' Only an account in the loaded state is updated. Any other state is left alone, so
            ' this method never creates an account.
            If objAccount.State = MELRETIXNetObjects.DataStates.DataState_Load Then
                'Account exists, so update address details
                objAccount.SetValue("TITLE", cAddress.Title)
                objAccount.SetValue("PRENAME", cAddress.Prename)
                objAccount.SetValue("ADDRESSNAME", cAddress.AddressName)
                objAccount.SetValue("ADDRESS1", cAddress.Address1)
                objAccount.SetValue("ADDRESS2", cAddress.Address2)
                objAccount.SetValue("ADDRESS3", cAddress.Address3)
                objAccount.SetValue("POSTTOWN", cAddress.PostTown)
                objAccount.SetValue("POSTCODE1", cAddress.PostCode1)
                objAccount.SetValue("POSTCODE2", cAddress.PostCode2)
                objAccount.SetValue("COUNTY", cAddress.County)
                objAccount.SetValue("COUNTRY", cAddress.Country)
                objAccount.SetValue("TELEPHONE", cAddress.Phone)
                objAccount.SetValue("FAXNO", cAddress.Fax)
                objAccount.SetValue("EMAILADDRESS", cAddress.Email)
                objAccount.SetValue("CONTACT", cAddress.Contact)
                objAccount.SetValue("SALUTATION", cAddress.Salutation)

                ' On failure, the error is shown unless silent and always logged with a timestamp.
                If (objMELRETIXRef.UpdateData(objAccount) = MELRETIXNetObjects.MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success) Then
                    strReturn = cAddress.Account
                Else
                    strErrorMsg = objMELRETIXRef.Errors.ToString
                    strReturn = strReturn & "PS account update error: " & strErrorMsg
                    If mblnSilent = False Then
                        MessageBox.Show("Account failed to update: " & vbCrLf & strErrorMsg, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    End If
                    ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strErrorMsg)
                End If
            End If

            objAccount.Dispose()
            objMELRETIXRef.Dispose()
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Posts the rows of dtLineData as a new ledger document in DocCurrencyCode, with the home and
    ''' document values both set from each row's Value. Rows need NomCat, Nominal, Account, Value,
    ''' UserValue, Description, VATCode, VATValue and UserField1 to UserField3. On success it
    ''' returns True and writes the new number into cPostingOptions.DocumentNo. Message boxes are
    ''' shown whatever the silent setting.
    ''' </summary>
    Public Function PostJournal(dtLineData As DataTable, blnReverse As Boolean, cPostingOptions As clsPostingOptions, Optional blnMakeRegular As Boolean = False) As Boolean
        'If blnMakeRegular, will overrule mblnRegularPayment.

        'COMMON UFs
        Dim intUF1ForVat As Integer = GetDAFID(mdl, "DAF_VAT Amount")
        Dim intUF3ForDescription As Integer = GetDAFID(mdl, "DAF_Description")
        Dim blnReverseCharge As Boolean = False

        Dim i As Int16
        Dim dr As DataRow
        ' Any row with NomCat "VAT" turns on the VAT-amount userfield for every row that has a VAT
        ' code, and the scan stops at the first such row.
        For i = 0 To dtLineData.Rows.Count - 1
            dr = dtLineData.Rows(i)
            If dr.Item("NomCat") = "VAT" Then
                blnReverseCharge = True
                Exit For
            End If
        Next

        Dim blnReturn As Boolean = False

        'DECLARE MELRETIX CONNECTION
        Dim strErrorMsg As String = ""
        Dim objMELRETIXRef As MELRETIXNetObjects.IPSFNetAPI
        objMELRETIXRef = New MELRETIXNetObjects.MELRETIXNetAPI
        Dim blnLogon As Boolean
        blnLogon = objMELRETIXRef.Initialise(mstrMELRETIXServer, mstrMELRETIXDatabase, mdl.CompanyCode, mstrMELRETIXUserName, mstrMELRETIXPassword)

        If blnLogon Then
            'Logon to PS OK!
            objMELRETIXRef.AppMode = MELRETIXNetObjects.MELRETIXNetSystem.AppModes.AppMode_API
            ' Currency computation is switched off and the currency source is fixed here, whatever
            ' the options hold.
            objMELRETIXRef.DocPostingOptions.ComputeCurrencies = False 'MASB-179, CR-14330
            objMELRETIXRef.DocPostingOptions.DocCurrencySource = MELRETIXNetObjects.MELRETIXOpts_Documents.optDocCurrencySource.optDocCurrencySource_SupplierCustomer 'MASB-179, CR-14330
            objMELRETIXRef.DocPostingOptions.AllowAfterToday = cPostingOptions.PostToFutureAllowed
            objMELRETIXRef.DocPostingOptions.IgnoreTaxDates = cPostingOptions.IgnoreTaxDates
        Else
            strErrorMsg = objMELRETIXRef.Errors.ToString
            MessageBox.Show("Failed to connect to MELRETIX:" & vbCrLf & strErrorMsg, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return blnReturn
        End If

        Dim objDoc As MELRETIXNetObjects.IPSFNetDataItem
        objDoc = objMELRETIXRef.NewDataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER)
        If cPostingOptions.PostToDoctype <> "" Then
            objDoc.SetValue("DOCTYPE", cPostingOptions.PostToDoctype)
        Else
            'default to doc type of posting type
            objDoc.SetValue("DOCTYPE", cPostingOptions.PXDocType)
        End If
        ' DOCNUM is only set when positive; otherwise the ledger supplies it.
        If cPostingOptions.PXDocNum > 0 Then
            objDoc.SetValue("DOCNUM", cPostingOptions.PXDocNum)
        End If

        'CR-13749
        objDoc.SetValue("DOCDATE", cPostingOptions.PXDocDate)
        objDoc.SetValue("CURRENCY", cPostingOptions.DocCurrencyCode)
        ' Year and period always come from the document date here, and YearCode and Period on the
        ' options are not used.
        Dim strWhereIP As String = clsTaltavelLookups.GetYearAndPeriod(mdl, cPostingOptions.PXDocDate)
        objDoc.SetValue("YEARCODE", ssLeftOfChar(strWhereIP, ":"))
        objDoc.SetValue("PERIOD", ssRightOfChar(strWhereIP, ":"))

        'LINE ITEM DETAIL
        Dim objLine As MELRETIXNetObjects.IPSFNetDataItem = Nothing
        For i = 0 To dtLineData.Rows.Count - 1
            objLine = objDoc.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
            dr = dtLineData.Rows(i)

            objLine.SetValue("NOMINAL", dr.Item("Nominal"))
            objLine.SetValue("ACCOUNT", dr.Item("Account"))

            'This should be the value that was posted
            If blnReverse Then
                'reverse posting (should be only usercharges/memocharges)
                objLine.SetValue("VALUE_HOME", -1 * dr.Item("Value"))
                ' Home and document values are always equal. With blnReverse, Value and UserValue
                ' are both negated.
                objLine.SetValue("VALUE_DOC", -1 * dr.Item("Value"))
                objLine.SetValue("VALUE_USER", -1 * dr.Item("UserValue"))
            Else
                'normal posting (should be only user/memo charges)
                objLine.SetValue("VALUE_HOME", dr.Item("Value"))
                objLine.SetValue("VALUE_DOC", dr.Item("Value"))
                objLine.SetValue("VALUE_USER", dr.Item("UserValue"))
            End If

            objLine.SetValue("DESCRIPTION", dr.Item("Description")) 'length of 60 in SOP and 30 in MELRETIX

            ' An empty VAT code leaves TAX unset on the line.
            If dr.Item("VATCode") <> "" Then
                objLine.SetValue("TAX", dr.Item("VATCode"))
            End If

            If cPostingOptions.IncUFs Then
                ' With IncUFs and a licence company name matching the Like pattern, only the first
                ' row gets special UF2 handling. Every other case writes the three userfields as
                ' given.
                If mdl.LicenceDetails.CompanyName Like "Melviza*" Then
                    If i = 0 Then
                        objLine.SetValue("UF1", dr.Item("UserField1"))
                        If mblnRegularPayment Then
                            objLine.SetValue("UF2", "Regular")
                        Else
                            objLine.SetValue("UF2", dr.Item("UserField2"))
                        End If
                        ' This second If decides UF2 for the first row, so the final value is
                        ' "Regular" only when blnMakeRegular is True.
                        If blnMakeRegular Then
                            objLine.SetValue("UF2", "Regular")
                        Else
                            objLine.SetValue("UF2", dr.Item("UserField2"))
                        End If
                        objLine.SetValue("UF3", dr.Item("UserField3"))
                    Else
                        objLine.SetValue("UF1", dr.Item("UserField1"))
                        objLine.SetValue("UF2", dr.Item("UserField2"))
                        objLine.SetValue("UF3", dr.Item("UserField3"))
                    End If

                Else
                    objLine.SetValue("UF1", dr.Item("UserField1"))
                    objLine.SetValue("UF2", dr.Item("UserField2"))
                    objLine.SetValue("UF3", dr.Item("UserField3"))
                End If
            Else
                objLine.SetValue("UF1", dr.Item("UserField1"))
                objLine.SetValue("UF2", dr.Item("UserField2"))
                objLine.SetValue("UF3", dr.Item("UserField3"))
            End If

            Dim objUF As MELRETIXNetObjects.IPSFNetDataItem
            ' The VAT-amount userfield is only added to rows with a VAT code, and only when some
            ' row has NomCat "VAT".
            If blnReverseCharge Then
                'might be a reverse charge VAT
                If dr.Item("VATCode") <> "" Then
                    objUF = objLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                    objUF.SetValue("USERFIELD_ID", intUF1ForVat)
                    objUF.SetValue("VALUE", dr.Item("VATValue"))
                End If
            End If

            ' The description userfield is added to every line when MELRETIXRulesAbsent is "Y".
            If mcPXSS.MELRETIXRulesAbsent = "Y" Then
                objUF = objLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                objUF.SetValue("USERFIELD_ID", intUF3ForDescription)
                objUF.SetValue("VALUE", dr.Item("Description"))
            End If

        Next

        ' On success, DocumentNo on the options becomes PXDocType, a dot and the posted DOCNUM,
        ' even when PostToDoctype chose another type.
        If objMELRETIXRef.UpdateData(objDoc) = MELRETIXNetObjects.MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success Then
            'Document has posted into PS OK
            cPostingOptions.DocumentNo = cPostingOptions.PXDocType & "." & objDoc.Value("DOCNUM")
            MessageBox.Show("Document " & cPostingOptions.PXDocType & "." & objDoc.Value("DOCNUM") & " posted OK.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
            blnReturn = True
        Else
            strErrorMsg = objMELRETIXRef.Errors.ToString
            MessageBox.Show("Document failed to post:" & vbCrLf & strErrorMsg, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        objLine.Dispose()
        objDoc.Dispose()
        objMELRETIXRef.Dispose()

        Return blnReturn

    End Function

    'MASB-1070
    Public Function UpdateJournal(dtLineData As DataTable, cPostingOptions As clsPostingOptions) As Boolean

        'COMMON UFs
        Dim intUF1ForVat As Integer = GetDAFID(mdl, "DAF_VAT Amount")
        ' Edits an existing ledger journal found by PXDocType and PXDocNum. It sets the date, year
        ' and period, rewrites each existing detail line whose ID matches a row's ID, then appends
        ' rows with ID 0 as new lines, and saves everything with one UpdateData. Rows with a
        ' non-zero ID that matches no line are ignored, and lines with no matching row keep their
        ' values. Success shows a plain "OK" box, and failure goes to the API's ShowLastError.
        Dim intUF3ForDescription As Integer = GetDAFID(mdl, "DAF_Description")
        Dim blnReverseCharge As Boolean = False

        Dim i As Int16
        Dim dr As DataRow
        ' As in PostJournal, one row with NomCat "VAT" enables the VAT-amount userfield for all
        ' rows with a VAT code.
        For i = 0 To dtLineData.Rows.Count - 1
            dr = dtLineData.Rows(i)
            If dr.Item("NomCat") = "VAT" Then
                blnReverseCharge = True
                Exit For
            End If
        Next

        Dim blnReturn As Boolean = False

        'DECLARE MELRETIX CONNECTION
        Dim strErrorMsg As String = ""
        Dim objMELRETIXRef As MELRETIXNetObjects.IPSFNetAPI
        objMELRETIXRef = New MELRETIXNetObjects.MELRETIXNetAPI
        Dim blnLogon As Boolean
        blnLogon = objMELRETIXRef.Initialise(mstrMELRETIXServer, mstrMELRETIXDatabase, mdl.CompanyCode, mstrMELRETIXUserName, mstrMELRETIXPassword)

        If blnLogon Then
            'Logon to PS OK!
            objMELRETIXRef.AppMode = MELRETIXNetObjects.MELRETIXNetSystem.AppModes.AppMode_API
            ' Only the future-date and tax-date switches are set here; the other posting options
            ' keep the API's values.
            objMELRETIXRef.DocPostingOptions.AllowAfterToday = cPostingOptions.PostToFutureAllowed
            objMELRETIXRef.DocPostingOptions.IgnoreTaxDates = cPostingOptions.IgnoreTaxDates

        Else
            strErrorMsg = objMELRETIXRef.Errors.ToString
            MessageBox.Show("Failed to connect to MELRETIX:" & vbCrLf & strErrorMsg, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Return blnReturn
        End If

        Dim objDoc As MELRETIXNetObjects.IPSFNetDataItem
        ' The header is loaded by type and number and then given the new date, with year and
        ' period derived from that date.
        objDoc = objMELRETIXRef.DataItem(MELRETIXNetObjects.DataTypes.DOCUMENT_HEADER, cPostingOptions.PXDocType, cPostingOptions.PXDocNum, Nothing, Nothing)
        objDoc.SetValue("DOCDATE", cPostingOptions.PXDocDate)
        Dim strWhereIP As String = clsTaltavelLookups.GetYearAndPeriod(mdl, cPostingOptions.PXDocDate)
        objDoc.SetValue("YEARCODE", ssLeftOfChar(strWhereIP, ":"))
        objDoc.SetValue("PERIOD", ssRightOfChar(strWhereIP, ":"))

        Dim dtl As MELRETIXNetObjects.IPSFNetDataList
        dtl = objDoc.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL)

        'update existing lines
        i = 0
        Dim objLine As MELRETIXNetObjects.IPSFNetDataItem
        ' The For Each only drives the count. Each line is re-fetched by its position i from the
        ' detail list, and i advances once per line.
        For Each objLine In dtl
            objLine = objDoc.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).Item(i)
            For j As Int16 = 0 To dtLineData.Rows.Count - 1
                dr = dtLineData.Rows(j)
                ' Each existing line is compared with every row by ID, and a matching row
                ' overwrites its nominal, account, description, values and UFs.
                If dr.Item("ID") = objLine.Value("ID") Then
                    objLine.SetValue("NOMINAL", dr.Item("Nominal"))
                    objLine.SetValue("ACCOUNT", dr.Item("Account"))
                    objLine.SetValue("DESCRIPTION", dr.Item("Description")) 'length of 60 in SOP and 30 in MELRETIX
                    If dr.Item("VATCode") <> "" Then objLine.SetValue("TAX", dr.Item("VATCode"))
                    objLine.SetValue("VALUE_HOME", dr.Item("Value"))
                    objLine.SetValue("VALUE_DOC", dr.Item("Value"))
                    objLine.SetValue("VALUE_USER", dr.Item("UserValue"))
                    objLine.SetValue("UF1", dr.Item("UserField1"))
                    objLine.SetValue("UF2", dr.Item("UserField2"))
                    objLine.SetValue("UF3", dr.Item("UserField3"))

                    'need to check if there is already a userfield "DAF_VAT Amount"
                    Dim ulv As MELRETIXNetObjects.IPSFNetDataList
                    ulv = objLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD)
                    ' Existing userfields are updated in place when OriginalValue(2) equals the
                    ' VAT-amount or description userfield ID, under the same conditions that would
                    ' have created them.
                    For Each udf As MELRETIXNetObjects.IPSFNetDataItem In ulv
                        If blnReverseCharge Then
                            'might be a reverse charge VAT
                            If udf.OriginalValue(2) = intUF1ForVat Then
                                If dr.Item("VATCode") <> "" Then
                                    udf.SetValue("USERFIELD_ID", intUF1ForVat)
                                    udf.SetValue("VALUE", dr.Item("VATValue"))
                                End If
                            End If
                        End If
                        If mcPXSS.MELRETIXRulesAbsent = "Y" Then
                            If udf.OriginalValue(2) = intUF3ForDescription Then
                                udf.SetValue("USERFIELD_ID", intUF3ForDescription)
                                udf.SetValue("VALUE", dr.Item("Description"))
                            End If

                        End If

                    Next

                    Dim objUF As MELRETIXNetObjects.IPSFNetDataItem
                    If blnReverseCharge Then
                        ' A new VAT-amount userfield is added only when DafDataPresent reports
                        ' none for this line ID and userfield ID.
                        If Not clsMELRETIXLookups.DafDataPresent(mdl, CLng(dr.Item("ID")), intUF1ForVat) Then
                            'no existing UF, so create a UF entry
                            If dr.Item("VATCode") <> "" Then
                                objUF = objLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                                objUF.SetValue("USERFIELD_ID", intUF1ForVat)
                                objUF.SetValue("VALUE", dr.Item("VATValue"))
                            End If
                        End If

                    End If

                    If mcPXSS.MELRETIXRulesAbsent = "Y" Then
                        ' The description userfield follows the same rule: it is added only when
                        ' DafDataPresent reports none for the line.
                        If Not clsMELRETIXLookups.DafDataPresent(mdl, CLng(dr.Item("ID")), intUF3ForDescription) Then
                            'no existing UF, so create a UF entry
                            objUF = objLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                            objUF.SetValue("USERFIELD_ID", intUF3ForDescription)
                            objUF.SetValue("VALUE", dr.Item("Description"))

                        End If
                    End If

                End If
            Next
            i = i + 1
        Next

        'add new items
        For j As Int16 = 0 To dtLineData.Rows.Count - 1
            dr = dtLineData.Rows(j)
            ' New lines are the rows with ID 0. They get the same fields and userfields as in
            ' PostJournal, without the reverse option.
            If dr.Item("ID") = 0 Then
                Dim objNewLine As MELRETIXNetObjects.IPSFNetDataItem = Nothing
                objNewLine = objDoc.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_DETAIL).AddNew
                objNewLine.SetValue("NOMINAL", dr.Item("Nominal"))
                objNewLine.SetValue("ACCOUNT", dr.Item("Account"))
                objNewLine.SetValue("VALUE_HOME", dr.Item("Value"))
                objNewLine.SetValue("VALUE_DOC", dr.Item("Value")) 'If missing the doc will disappear from doc currency view
                objNewLine.SetValue("VALUE_USER", dr.Item("UserValue"))
                objNewLine.SetValue("UF1", dr.Item("UserField1"))
                objNewLine.SetValue("UF2", dr.Item("UserField2"))
                objNewLine.SetValue("UF3", dr.Item("UserField3"))
                If dr.Item("VATCode") <> "" Then objNewLine.SetValue("TAX", dr.Item("VATCode"))

                Dim objNewUF As MELRETIXNetObjects.IPSFNetDataItem
                If blnReverseCharge Then
                    'might be a reverse charge VAT
                    If dr.Item("VATCode") <> "" Then
                        objNewUF = objNewLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                        objNewUF.SetValue("USERFIELD_ID", intUF1ForVat)
                        objNewUF.SetValue("VALUE", dr.Item("VATValue"))
                    End If
                End If

                If mcPXSS.MELRETIXRulesAbsent = "Y" Then
                    objNewUF = objNewLine.AssocList(MELRETIXNetObjects.DataTypes.DOCUMENT_USERFIELD).AddNew
                    objNewUF.SetValue("USERFIELD_ID", intUF3ForDescription)
                    objNewUF.SetValue("VALUE", dr.Item("Description"))
                End If

            End If
        Next

        ' One UpdateData saves both the edited and the appended lines together.
        If objMELRETIXRef.UpdateData(objDoc) = MELRETIXNetObjects.MELRETIXBusinessObjectBase.StatusUpdateResult.DataOperation_Success Then
            'Document has posted into PS OK
            MsgBox("OK")
            blnReturn = True
        Else
            objMELRETIXRef.ShowLastError("Document posting failed", True)
        End If

        dtl.Dispose()
        objDoc.Dispose()

        Return blnReturn

    End Function

    ''' <summary>
    ''' For foreign-currency documents, brings the header net values into line with the items. The
    ''' sum of item home nets, each rounded to two places, becomes the header home net, and also the
    ''' nominal and account nets when those currencies are home. For example, items of 33.333,
    ''' 33.333 and 33.334 round to 33.33 each, so the header home net becomes 99.99. Home-currency
    ''' documents are left unchanged. It returns False when the header isn't found or anything
    ''' throws, and the commercial posting then stops.
    ''' </summary>
    Private Function CheckNetHeaderValues(ByVal strTaltavelDoc As String) As Boolean

        Dim blnReturn As Boolean = False
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        cn.ConnectionString = mdl.ConnectString
        cn.Open()

        Try


            ' Rounding each item before summing makes the header match the item lines, which the
            ' commercial posting also rounds one by one.
            strSQL = "SELECT SUM(ROUND(HOME_NET_VALUE,2))" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
            strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"
            Dim slCmd As New SqlClient.SqlCommand(strSQL, cn)
            AddParameter(slCmd, "@Company", mdl.CompanyCode)
            AddParameter(slCmd, "@DocumentNo", strTaltavelDoc)
            Dim slDa As New SqlClient.SqlDataAdapter
            Dim slDs As New DataSet("dsLookup")
            slDa.SelectCommand = slCmd
            slDa.Fill(slDs, "Lookup")

            ' SUM always yields one row. With no items its value is NULL, so the conversion to
            ' Double throws and the Catch returns False.
            If slDs.Tables(0).Rows.Count = 1 Then
                Dim slDr As DataRow = slDs.Tables(0).Rows(0)
                Dim dblNetTruncated As Double = slDr.Item(0)

                strSQL = "SELECT D.HOME_NET_VALUE," & vbCrLf
                strSQL = strSQL & " D.DOCUMENT_NET_VALUE," & vbCrLf
                strSQL = strSQL & " D.NOMINAL_NET_VALUE," & vbCrLf
                strSQL = strSQL & " D.ACCOUNT_NET_VALUE," & vbCrLf
                strSQL = strSQL & " D.DOCUMENT_CURRENCY," & vbCrLf
                ' The subqueries return the nominal and account currency, treating blank or
                ' missing ones as the home currency.
                strSQL = strSQL & " (SELECT ISNULL(NULLIF(CURRENCY,''),@HomeCurrency)" & vbCrLf
                strSQL = strSQL & " FROM SQSDBA.M_NOMINAL" & vbCrLf
                strSQL = strSQL & " WHERE COMPANYCODE = D.COMPANY" & vbCrLf
                strSQL = strSQL & " AND NOMINAL = D.NOMINAL) AS NOMINAL_CURRENCY," & vbCrLf
                strSQL = strSQL & " (SELECT ISNULL(NULLIF(CURRENCY,''),@HomeCurrency)" & vbCrLf
                strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT" & vbCrLf
                strSQL = strSQL & " WHERE LEDGER = D.LEDGER" & vbCrLf
                strSQL = strSQL & " AND ACCOUNT = D.ACCOUNT) AS ACCOUNT_CURRENCY" & vbCrLf
                strSQL = strSQL & " FROM DSDBA.DOCUMENTS D" & vbCrLf
                strSQL = strSQL & " WHERE D.COMPANY = @Company" & vbCrLf
                strSQL = strSQL & " AND D.DOCUMENT_NO = @DocumentNo"
                slCmd = New SqlClient.SqlCommand(strSQL, cn)
                AddParameter(slCmd, "@HomeCurrency", mdl.HomeCurrency)
                AddParameter(slCmd, "@Company", mdl.CompanyCode)
                AddParameter(slCmd, "@DocumentNo", strTaltavelDoc)
                slDa = New SqlClient.SqlDataAdapter
                slDs = New DataSet("dsLookup")
                slDa.SelectCommand = slCmd
                slDa.Fill(slDs, "Lookup")

                If slDs.Tables(0).Rows.Count = 1 Then
                    slDr = slDs.Tables(0).Rows(0)

                    ' When the document currency is the home currency, the values are left as they
                    ' are and the check still passes.
                    If slDr.Item("DOCUMENT_CURRENCY") = mdl.HomeCurrency Then
                        'doc currency is home currency
                        'no need for this check
                    Else
                        ' The home net is rewritten whenever it differs from the item sum, which
                        ' is already in home currency.
                        If slDr.Item("HOME_NET_VALUE") <> dblNetTruncated Then
                            'must correct home net value in Trader
                            strSQL = "UPDATE DSDBA.DOCUMENTS"
                            strSQL = strSQL & " SET HOME_NET_VALUE = @NetValue" & vbCrLf
                            strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
                            strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"
                            slCmd = New SqlClient.SqlCommand(strSQL, cn)
                            AddParameter(slCmd, "@NetValue", dblNetTruncated)
                            AddParameter(slCmd, "@Company", mdl.CompanyCode)
                            AddParameter(slCmd, "@DocumentNo", strTaltavelDoc)
                            slCmd.ExecuteNonQuery()
                        End If

                        ' The nominal and account nets are only rewritten when their currency is
                        ' the home one, because only then are they in the same currency as the
                        ' sum.
                        If slDr.Item("NOMINAL_CURRENCY") = mdl.HomeCurrency Then
                            If slDr.Item("NOMINAL_NET_VALUE") <> dblNetTruncated Then
                                strSQL = "UPDATE DSDBA.DOCUMENTS"
                                strSQL = strSQL & " SET NOMINAL_NET_VALUE = @NetValue" & vbCrLf
                                strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
                                strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"
                                slCmd = New SqlClient.SqlCommand(strSQL, cn)
                                AddParameter(slCmd, "@NetValue", dblNetTruncated)
                                AddParameter(slCmd, "@Company", mdl.CompanyCode)
                                AddParameter(slCmd, "@DocumentNo", strTaltavelDoc)
                                slCmd.ExecuteNonQuery()
                            End If
                        End If

                        If slDr.Item("ACCOUNT_CURRENCY") = mdl.HomeCurrency Then
                            If slDr.Item("ACCOUNT_NET_VALUE") <> dblNetTruncated Then
                                strSQL = "UPDATE DSDBA.DOCUMENTS"
                                strSQL = strSQL & " SET ACCOUNT_NET_VALUE = @NetValue" & vbCrLf
                                strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
                                strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo"
                                slCmd = New SqlClient.SqlCommand(strSQL, cn)
                                AddParameter(slCmd, "@NetValue", dblNetTruncated)
                                AddParameter(slCmd, "@Company", mdl.CompanyCode)
                                AddParameter(slCmd, "@DocumentNo", strTaltavelDoc)
                                slCmd.ExecuteNonQuery()
                            End If
                        End If

                    End If

                    ' True is returned only when the header was found, whether or not anything was
                    ' rewritten.
                    blnReturn = True

                End If

            End If

            slDa = Nothing
            slDs = Nothing

        Catch ex As Exception
        Finally
            ' Any error gives False, and the Finally closes the connection either way.
            cn.Close()
        End Try

        Return blnReturn

    End Function

    'MASB-1095
    Public Shared Function GetDAFID(dl As clsDatabaseLogon, strDAFName As String) As Integer
        'Need this for the retention and advance transactions

        Dim intReturn As Integer = 0
        ' Finds a userfield's ID by its TITLE. It returns 0 when no row or more than one row
        ' matches, and callers only test for 0 on the item-ID userfield.
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()

        strSQL = "SELECT ID" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_USERFIELDS" & vbCrLf
        strSQL = strSQL & " WHERE TITLE = @Title"
        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
        AddParameter(cmd, "@Title", strDAFName)
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")

        ' Only a single match is accepted, so duplicate titles count as not found.
        If ds.Tables(0).Rows.Count = 1 Then
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            intReturn = dr.Item(0)
        End If

        da = Nothing
        ds = Nothing

        cn.Close()

        Return intReturn

    End Function

    ''' <summary>
    ''' Sums the home net of a document's items that have the given tax code, using the connection
    ''' and company from dl instead of the class's logon.
    ''' </summary>
    Public Function GetGoodsValueAtRate(dl As clsDatabaseLogon, strDocumentNo As String, strVATCode As String) As Double

        'Need this for the retention and advance transactions

        Dim dblReturn As Double = 0
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()

        ' SUM always returns one row. When no item matches, its value is NULL and the conversion
        ' to Double below throws, so callers need at least one matching item.
        strSQL = "SELECT SUM(HOME_NET_VALUE)" & vbCrLf
        strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbCrLf
        strSQL = strSQL & " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
        strSQL = strSQL & " AND TAX_CODE = @TaxCode"
        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
        AddParameter(cmd, "@Company", dl.CompanyCode)
        AddParameter(cmd, "@DocumentNo", strDocumentNo)
        AddParameter(cmd, "@TaxCode", strVATCode)
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")

        If ds.Tables(0).Rows.Count = 1 Then
            Dim dr As DataRow = ds.Tables(0).Rows(0)
            dblReturn = dr.Item(0)
        End If

        da = Nothing
        ds = Nothing

        cn.Close()

        Return dblReturn

    End Function

    ''' <summary>
    ''' Binds a parameter by value and turns Nothing into an empty string. AddWithValue infers the
    ''' SQL type from the .NET value, so a Double binds as float and a String as nvarchar.
    ''' </summary>
    Private Shared Sub AddParameter(ByVal cmd As SqlClient.SqlCommand, ByVal strName As String, ByVal objValue As Object)
        If objValue Is Nothing Then objValue = ""
        cmd.Parameters.AddWithValue(strName, objValue)
    End Sub

#Region " Get/Set "

    ''' <summary>
    ''' Replacing the logon affects later queries and sessions only. The post-user credentials found
    ''' in the constructor are kept.
    ''' </summary>
    Public Property Databaselogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    ''' <summary>
    ''' A value set here is overwritten at the start of each commercial posting, which derives the
    ''' mode from the options and the doc type.
    ''' </summary>
    Public Property InputSignReversal() As String
        Get
            Return mstrInputSignReversal
        End Get
        Set(ByVal Value As String)
            mstrInputSignReversal = Value
        End Set
    End Property

    Public Property RegularPayment() As Boolean
        Get
            Return mblnRegularPayment
        End Get
        Set(ByVal Value As Boolean)
            mblnRegularPayment = Value
        End Set
    End Property

    Public Property Ledger() As String
        'M_QMS00006396
        Get
            Return mstrLedger
        End Get
        Set(ByVal Value As String)
            mstrLedger = Value
        End Set
    End Property

    Public Property Account() As String
        'M_QMS00006396
        Get
            Return mstrAccount
        End Get
        Set(ByVal Value As String)
            mstrAccount = Value
        End Set
    End Property

    ''' <summary>
    ''' Changing the path doesn't create the file; only the constructor does that.
    ''' </summary>
    Public Property ErrorLogFile() As String
        Get
            Return mstrErrorLog
        End Get
        Set(ByVal Value As String)
            mstrErrorLog = Value
        End Set
    End Property

#End Region

End Class
