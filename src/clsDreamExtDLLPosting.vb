' Posts local commercial and stock documents into an external ledger as journals through
' clsDreamExternalConnection, and can also delete ledger documents, change a posted document's due
' date, run query-driven allocations, and find the installed ledger program and its version. The
' posting and delete methods follow one sequence: save the current folder, switch to the folder
' GetDreamPath finds, connect (retrying with an uppercased password), call StartInput and
' SetOptions, do the work, then StopInput, DisconnectExternal and restore the folder. Posting
' reads the DOCUMENTS header row and the DOCUMENT_ITEMS rows with SqlClient. It rejects documents
' whose item total differs from the header by more than one hundredth per item, and spreads any
' smaller gap over the lines one cent at a time. It then adds lines with AddLine, calls Validate
' and Post, and marks the local document as posted.
Imports System.Data.SqlClient
Imports System.Configuration
Imports FenbeNix.Net
Imports FenbeNix.Net.ssFileServices
Imports FenbeNix.Net.ssStrings
Imports PE = FenbeNix.Net

''' <summary>
''' Instance methods use the logon and error-log path given to the constructor; the Shared methods
''' take their own clsDatabaseLogon argument and need no instance.
''' </summary>
Public Class clsDreamExtDLLPosting

#Region "Module level variables"

    ''' <summary>
    ''' Logon shared by the instance methods: it supplies the company, user, password, database,
    ''' server and version copied onto each ledger connection, plus the SQL connection string and
    ''' the default transaction type.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mblnSilent As Boolean
    ''' <summary>
    ''' Path of the text log that receives validation and delete failures through ssLogFiles.
    ''' </summary>
    Private mstrErrorLog As String

#End Region

#Region "Constructor"

    ''' <summary>
    ''' Stores the three arguments for the instance methods. ssCreateFile is called only when
    ''' ssFileExists reports the log missing, so an existing log path is never handed to
    ''' ssCreateFile.
    ''' </summary>
    Public Sub New(dl As clsDatabaseLogon,
                   bSilent As Boolean,
                   strErrorLog As String)
        mdl = dl
        mblnSilent = bSilent
        mstrErrorLog = strErrorLog
        If Not ssFileExists(mstrErrorLog) Then ssCreateFile(mstrErrorLog)
    End Sub

#End Region

#Region "Posting Functions"

    ''' <summary>
    ''' Returns a message for the user and reports the outcome through blnSuccess and
    ''' strNewDreamDocumentNo. The message starts as failure text, and each early exit appends its
    ''' reason. Only after Post returns a document number is the text replaced and blnSuccess set
    ''' True. The journal is one header line (net plus VAT plus surcharges, or a single WIP line),
    ''' up to three VAT lines, one line per item row, then surcharge lines. cPostingOptions is
    ''' changed in place: PostToDoctype, YearCode, Period, IncSurcharges and the three user field
    ''' slots can all be rewritten.
    ''' </summary>
    Public Function PostCommercialDocumentToDream(ByRef blnSuccess As Boolean,
                                                  ByRef strNewDreamDocumentNo As String,
                                                  cPostingOptions As clsPostingOptions) As String
        '------------------------------------------------------------------------------------------
        ' Purpose:-
        ' Post the passed Sales Invoice to Dream via the external dll.
        '------------------------------------------------------------------------------------------
        Dim strReturnMessage As String = "Document " & cPostingOptions.DocumentNo & " failed to post"
        blnSuccess = False ' Start off by assuming the worst...!

        Dim strSQL As String
        Dim sqlConn As New SqlClient.SqlConnection()
        Dim sqlComm As SqlClient.SqlCommand
        Dim adHeader As SqlClient.SqlDataAdapter
        Dim dtsHeader As DataSet
        Dim drwHeader As DataRow
        Dim sqlCommItems As SqlClient.SqlCommand
        Dim adItems As SqlClient.SqlDataAdapter
        Dim dtsItems As DataSet
        Dim drwItem As DataRow

        Dim shtBasisLastUsed As Short
        Dim intRateNum As Integer
        ' Rows 0 to 10 hold, for each VAT rate: nominal, ledger, account, total VAT, VAT code,
        ' account to post to, status description, document-currency VAT, VAT at the exchange rate,
        ' VAT at the conversion factor, and goods value at that rate. Columns 1 to 3 are the three
        ' header rates; column 0 is not filled.
        Dim arrVatRates(,) As Object = New Object(10, 4) {} ' Stops lines failing to calculate.
        Dim shtVatRateNum As Short 'Counters

        Dim sglVatRateRate As Single
        Dim intItemNum As Integer

        Dim strLogEntry As String
        Dim strDreamPath As String
        Dim strCurrFolder As String

        Dim cDreamExtConn As New clsDreamExternalConnection
        Dim strRtnValue As String
        Dim strTaltavelDocInfo As String
        Dim strTempFinanceDocNo As String
        Dim strPostToDoctype As String
        Dim cPXDocInfo As clsTaltavelDocumentPostingInformation
        Dim intPostingJournalNo As Integer
        Dim intVATDPs As Integer
        Dim intWIPDPs As Integer
        Dim intAccDPs As Integer
        Dim intLineNo As Integer
        Dim dblExchangeRate As Double
        Dim dblConversionFactor As Double
        Dim dteDueDate As Date = Nothing
        Dim strPostWIPToNominal As String = ""
        Dim strPostWIPToAccount As String = ""
        Dim strPostFromWhatToUF As String = ""
        Dim strPostToUF As String = ""
        Dim blnChangedPeriod As Boolean = False
        Dim blnChangePeriodTested As Boolean = True
        Dim strNewPeriod As String

        Dim intJeMessageResult As Integer
        Dim blnUsePosted As Boolean = True
        Dim WIPItemCount As Integer = 1

        Dim sngSurcharge As Double = 0
        Dim arrNoms(2) As String
        Dim blnPostingToList As Boolean = False

        Dim sngLineNet As Double
        Dim sngLineHome As Double
        Dim sngLineDoc As Double
        Dim sngLineNom As Double
        Dim sngLineAcc As Double
        Dim sngLineVat As Double

        ' Slots for the item-minus-header differences of home, document, nominal and account
        ' values, in that order.
        Dim dblDiffs(3) As Double
        Dim colSurchargeItems As Collection = Nothing
        Dim objSurchargeItem As clsSurchargeItemInformation

        Dim strDebitNominal As String
        Dim strDebitAccount As String
        Dim strCreditNominal As String
        Dim strCreditAccount As String
        Dim strZeroChar As String
        Dim strWhere As String
        Dim strVatNominals As String()
        Dim strVatAccounts As String()
        Dim intVatIndex As Integer
        Dim dblTotalItemCountForTolerances As Double = 0

        ' A WIP posting never carries surcharges. The flag is cleared on the caller's options
        ' object, so it also stays off for anything that reuses that object afterwards.
        If cPostingOptions.PostAsWIP Then cPostingOptions.IncSurcharges = False

        strCurrFolder = PE.ssFileServices.ssGetCurrentFolder
        ' Both branches make the same call. The folder is saved first so the normal exit path can
        ' switch back to it.
        If PE.ssTesting.AllowTestMode Then
            strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
        Else
            strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
        End If
        ' The ledger program folder must be the current folder before connecting. A False result
        ' ends the method before any connection exists, so nothing needs to be undone.
        If Not PE.ssFileServices.ssSetCurrentFolder(strDreamPath) Then
            strReturnMessage &= " - could not find Dream program folder!"
            Return strReturnMessage
        End If

        ' So we're testing and using the production Dream DLL or we're 
        ' running 'for real' (either Live or old Dream version).
        cDreamExtConn.DreamCompany = mdl.CompanyCode
        cDreamExtConn.DreamUserName = mdl.UserName
        cDreamExtConn.DreamPassword = mdl.Password
        cDreamExtConn.DreamDatabaseName = mdl.Database
        cDreamExtConn.DreamServerName = mdl.Server
        cDreamExtConn.DreamVersion = mdl.DreamVersion
        ' ConnectExternal returning 0 counts as a failure. The second attempt differs only in the
        ' uppercased password; if it also returns 0, the connection is disconnected and the
        ' failure text is returned.
        If cDreamExtConn.ConnectExternal = 0 Then
            ' First attempt with case of password as stored in Trader.
            ' Try again with uppercase pwd in case this is old v3 or prior.
            cDreamExtConn.DreamPassword = UCase(mdl.Password)
            If cDreamExtConn.ConnectExternal = 0 Then
                strReturnMessage &= " - could not connect to Dream!"
                cDreamExtConn.DisconnectExternal()
                Return strReturnMessage
            End If
        End If

        ' Every Return after this point calls StopInput and then DisconnectExternal before
        ' leaving.
        cDreamExtConn.StartInput()

        ' With no target doctype, the posting info is looked up from the document number, and the
        ' doctype it gives is written back into the options for StartDocument below. With a
        ' doctype given, the lookup is by doctype alone.
        If cPostingOptions.PostToDoctype = "" Then
            cPXDocInfo = clsTaltavelLookups.GetPostingInfo(mdl, cPostingOptions.DocumentNo, "")
            cPostingOptions.PostToDoctype = cPXDocInfo.PostingDocType
        Else
            cPXDocInfo = clsTaltavelLookups.GetPostingInfo(mdl, "", cPostingOptions.PostToDoctype)
        End If

        ' Set other posting object stuff
        If cPXDocInfo.RangeType = "A" Then
            intPostingJournalNo = 0 ' Autonumber
        Else
            If cPXDocInfo.ForceMatch Then
                intPostingJournalNo = CInt(Mid(cPostingOptions.DocumentNo, 5))
                If clsDreamLookups.FinanceDocumentExists(mdl, cPostingOptions.PostToDoctype, intPostingJournalNo) Then
                    strReturnMessage &= " - document '" & cPostingOptions.DocumentNo & "' cannot be posted as the Dream document already exists."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
                    Return strReturnMessage
                End If
            Else
            End If
        End If
        ' Every amount uses two decimal places, and the exchange rate and conversion factor are
        ' both 1. So rows 8 and 9 of arrVatRates both equal the rate's VAT total rounded to two
        ' places.
        intVATDPs = 2
        intWIPDPs = 2
        intAccDPs = 2
        dblExchangeRate = 1
        dblConversionFactor = 1

        ' Validate period and code by picking up the current if not specified.
        ' This avoids failure of any of the document posting functions on the
        ' basis of the period issue.
        If cPostingOptions.YearCode = "" And cPostingOptions.Period = "" Then
            ' The lookup happens only when both values are empty. GetYearAndPeriod returns
            ' 'year:period', which is split at the colon. A year given without a period, or the
            ' reverse, is passed on unchanged.
            strTaltavelDocInfo = clsTaltavelLookups.GetYearAndPeriod(mdl, cPostingOptions.PXDocDate)
            cPostingOptions.YearCode = ssLeftOfChar(strTaltavelDocInfo, ":")
            cPostingOptions.Period = ssRightOfChar(strTaltavelDocInfo, ":")
        End If

        ' This one connection serves both the header query and the item query; it is closed in the
        ' cleanup at the end of the method.
        sqlConn.ConnectionString = mdl.ConnectString
        sqlConn.Open()

        strSQL = "SELECT *" & vbCrLf
        strSQL &= " FROM DSDBA.DOCUMENTS" & vbCrLf
        strSQL &= " WHERE COMPANY = @Company" & vbCrLf
        strSQL &= " AND DOCUMENT_NO = @DocumentNo"
        sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
        sqlComm.Parameters.AddWithValue("@Company", mdl.CompanyCode)
        sqlComm.Parameters.AddWithValue("@DocumentNo", cPostingOptions.DocumentNo)
        adHeader = New SqlClient.SqlDataAdapter
        dtsHeader = New DataSet("dsHeader")
        adHeader.SelectCommand = sqlComm
        adHeader.Fill(dtsHeader, "Header")
        ' The first row of the header query is the document. If no DOCUMENTS row matches the
        ' company and number, Rows(0) throws and nothing in this method catches it.
        drwHeader = dtsHeader.Tables(0).Rows(0)

        ' Populate the surcharge info for this document if required.
        If cPostingOptions.IncSurcharges Then
            ' The surcharge total is a signed sum. An item with bytIsNegative 0 adds its value and
            ' any other item subtracts it; for example, 10.00 and a negative 2.50 give 7.50, which
            ' is later added to the header line amount.
            colSurchargeItems = clsSurchargeItemInformation.GetSurchargesForDocument(mdl, cPostingOptions.DocumentNo)
            sngSurcharge = 0
            For Each objSurchargeItem In colSurchargeItems
                If objSurchargeItem.bytIsNegative = 0 Then
                    sngSurcharge += objSurchargeItem.dblValue
                Else
                    sngSurcharge -= objSurchargeItem.dblValue
                End If
            Next
        End If

        ' Initialise the array used to store VAT rates - this helps
        ' prevent 'empty' VAT lines.
        For shtVatRateNum = 1 To 3
            ' Rows 7 and 8 start at zero for all three rates, so those rows hold a number even for
            ' a rate whose VAT nominal is null.
            arrVatRates(7, shtVatRateNum) = 0
            arrVatRates(8, shtVatRateNum) = 0
        Next

        ' Is the header VAT code the same as any other (before or after)?
        ' If so, this VAT line is suppressed and the VAT value added to
        ' that of the VAT line which is 'used' (which may be this one) 
        ' already . It follows therefore, that the VAT account used is that 
        ' which relates to that VAT line used to post the total VAT, not 
        ' that for this line.
        '
        ' Do we need to be able to 'move on' to other periods?
        ' If so:
        '   Check that the current VAT period is OK
        '       - if that fails:
        '           check that any future periods are OK (if param allows)
        '           if one is found:
        '               change the period of the document to the first open one
        ' If still no 'good' VAT period, report and exit as now.

        ' Add VAT lines if any.
        For shtVatRateNum = 1 To 3
            ' A rate is used only when its VAT nominal column is not null. For rate N the columns
            ' read are vat_nominal_rateN, vat_account_rateN, vat_total_rateN, vat_code_rateN and
            ' document_vat_total_rateN.
            If Not IsDBNull(drwHeader("vat_nominal_rate" & CStr(shtVatRateNum))) Then
                arrVatRates(0, shtVatRateNum) = drwHeader("vat_nominal_rate" & CStr(shtVatRateNum)) 'VAT nominal
                ' The ledger for the VAT nominal is looked up with the division and department
                ' from the posting info. Nominal and ledger together are the key for the duplicate
                ' test below.
                arrVatRates(1, shtVatRateNum) = clsDreamLookups.GetLedgerFromNominal(mdl, CStr(drwHeader("vat_nominal_rate" & CStr(shtVatRateNum))), cPXDocInfo.Division, cPXDocInfo.Department, False) 'VAT ledger
                arrVatRates(2, shtVatRateNum) = drwHeader("vat_account_rate" & CStr(shtVatRateNum)) 'VAT account
                arrVatRates(3, shtVatRateNum) = drwHeader("vat_total_rate" & CStr(shtVatRateNum)) 'Total VAT
                arrVatRates(4, shtVatRateNum) = drwHeader("vat_code_rate" & CStr(shtVatRateNum)) 'Taltavel VAT code per rate
                ' Rows 2 and 5 start as the same account. Row 2 is what the period check uses; row
                ' 5 is what the VAT line posts to. Row 5 may later be replaced by an earlier
                ' duplicate's account or by the period lookup result.
                arrVatRates(5, shtVatRateNum) = drwHeader("vat_account_rate" & CStr(shtVatRateNum)) 'VAT account passed for this rate
                arrVatRates(6, shtVatRateNum) = clsTaltavelLookups.GetTaltavelStatusDescription(mdl, cPostingOptions.DocumentNo, CStr(drwHeader("vat_code_rate" & CStr(shtVatRateNum))))
                ' Accumulate the VAT analysis totals for later use.
                arrVatRates(7, shtVatRateNum) = Math.Round(drwHeader("document_vat_total_rate" & CStr(shtVatRateNum)), intVATDPs)
                arrVatRates(8, shtVatRateNum) = Math.Round(drwHeader("vat_total_rate" & CStr(shtVatRateNum)) * dblExchangeRate, intWIPDPs)
                arrVatRates(9, shtVatRateNum) = Math.Round(drwHeader("vat_total_rate" & CStr(shtVatRateNum)) * dblConversionFactor, intAccDPs)
                ' The goods value at this VAT code is fetched only with surcharges on, and is
                ' passed with this rate's VAT line.
                If cPostingOptions.IncSurcharges Then arrVatRates(10, shtVatRateNum) = Math.Round(clsTaltavelLookups.GetGoodsValueAtRate(mdl, cPostingOptions.DocumentNo, CStr(drwHeader("vat_code_rate" & CStr(shtVatRateNum)))), intAccDPs)

                If Not IsDBNull(arrVatRates(0, shtVatRateNum)) Then ' That it's not a zero/missing VAT rate
                    ' The flag is reset for each rate and set True when this rate duplicates an
                    ' earlier one; a True flag skips the period check.
                    blnChangePeriodTested = False
                    ' That we haven't already considered this VAT code/nominal combination
                    For shtBasisLastUsed = 1 To shtVatRateNum - 1
                        ' If rates 1 and 3 share a nominal and ledger, rate 3 takes rate 1's row 5
                        ' and is not period-checked again. Both VAT lines then post against the
                        ' same account.
                        If arrVatRates(0, shtVatRateNum) = arrVatRates(0, shtBasisLastUsed) And
                           arrVatRates(1, shtVatRateNum) = arrVatRates(1, shtBasisLastUsed) Then
                            ' If so, ensure that the VAT account associated is the
                            ' same as the other instance.
                            arrVatRates(5, shtVatRateNum) = arrVatRates(5, shtBasisLastUsed)
                            blnChangePeriodTested = True
                            Exit For
                        End If
                    Next shtBasisLastUsed
                    ' Can we post to this VAT Group?
                    If Not blnChangePeriodTested Then ' We only test for a new period once!
                        ' CanPostToVATAccount is asked with the ledger and the original account
                        ' (row 2). On refusal, GetNextVATPeriod returns '' when the lookup failed,
                        ' 'NoFuturePeriods' when none is open, or otherwise colon-separated text.
                        ' The part after the colon is parsed as a date for the question; the part
                        ' before it replaces this rate's row 5.
                        If Not clsDreamLookups.CanPostToVATAccount(mdl, CStr(arrVatRates(1, shtVatRateNum)), CStr(arrVatRates(2, shtVatRateNum))) Then
                            strNewPeriod = clsDreamLookups.GetNextVATPeriod(mdl, CStr(arrVatRates(1, shtVatRateNum)), CStr(arrVatRates(2, shtVatRateNum)), blnUsePosted)
                            If strNewPeriod = "" Then
                                strReturnMessage &= " - the VAT period lookup failed."
                                cDreamExtConn.StopInput()
                                cDreamExtConn.DisconnectExternal()
                                Return strReturnMessage
                            ElseIf strNewPeriod = "NoFuturePeriods" Then
                                strReturnMessage &= " - the VAT period set on the document cannot be posted to and there are no later open periods."
                                cDreamExtConn.StopInput()
                                cDreamExtConn.DisconnectExternal()
                                Return strReturnMessage
                            Else
                                ' The date shown is the text after the colon formatted dd/MM/yyyy,
                                ' so CDate must be able to read that text or an error is raised.
                                ' Answering No abandons the whole document.
                                intJeMessageResult = MessageBox.Show("The VAT period set on the document cannot be posted to." & vbCrLf & _
                                                                     "Do you wish to post document '" & cPostingOptions.DocumentNo & _
                                                                     "' into VAT period starting " & Format(CDate(ssRightOfChar(strNewPeriod, ":")), "dd/MM/yyyy") & "?", _
                                                                     mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                                ' vbNo and DialogResult.No share the value 7, so comparing the
                                ' integer result with vbNo detects the No button.
                                If intJeMessageResult = vbNo Then
                                    strReturnMessage &= " - option to post to alternative VAT period not taken."
                                    cDreamExtConn.StopInput()
                                    cDreamExtConn.DisconnectExternal()
                                    Return strReturnMessage
                                ElseIf intJeMessageResult = DialogResult.Cancel Then
                                    strReturnMessage &= " - option to post to alternative VAT period not taken."
                                    cDreamExtConn.StopInput()
                                    cDreamExtConn.DisconnectExternal()
                                    Return strReturnMessage
                                End If
                                arrVatRates(5, shtVatRateNum) = ssLeftOfChar(strNewPeriod, ":")
                                blnChangedPeriod = True
                            End If
                        End If
                    End If
                End If
            End If
        Next shtVatRateNum

        intLineNo = 1
        ' A null DUE_DATE leaves dteDueDate at its default value, which the non-WIP header line
        ' then passes as the due date.
        If Not IsDBNull(drwHeader("DUE_DATE")) Then dteDueDate = CDate(drwHeader("DUE_DATE"))
        ' Versions below 306 get Nothing in place of the posting options; from 306 on, the options
        ' object itself goes to the connection. The delete methods use the same rule.
        If mdl.DreamVersion < 306 Then
            cDreamExtConn.SetOptions(True, "", Nothing)
        Else
            cDreamExtConn.SetOptions(True, "", cPostingOptions)
        End If
        ' StartDocument takes the doctype, default transaction type, header date, journal number
        ' (0 for autonumber), year and period. When it returns False, the empty Then branch runs.
        ' Nothing is added, blnSuccess stays False, and the method falls through to the cleanup
        ' with the original failure text plus a full stop.
        If Not cDreamExtConn.StartDocument(cPostingOptions.PostToDoctype,
                                           mdl.DefaultTranType,
                                           drwHeader("DOCUMENT_DATE"),
                                           intPostingJournalNo,
                                           cPostingOptions.YearCode,
                                           cPostingOptions.Period) Then
        Else ' Allow start of document as either Autonumber or as forced number
            '
            ' Carry on and process this document's items, totals and other sundry things.
            '

            ' sanity header value check
            sngLineHome = drwHeader("home_net_value")
            sngLineDoc = drwHeader("document_net_value")
            sngLineNom = drwHeader("nominal_net_value")
            sngLineAcc = drwHeader("account_net_value")

            ' sngLineHome starts as the header home net value. Unless posting as WIP, each rate's
            ' VAT total (row 3) is added, and the signed surcharge total follows when surcharges
            ' are on. For example, net 100.00 with 20.00 VAT on one rate and no surcharges gives a
            ' header line of 120.00.
            If Not cPostingOptions.PostAsWIP Then
                For intRateNum = 1 To 3
                    sngLineHome += arrVatRates(3, intRateNum)
                    sngLineDoc += arrVatRates(7, intRateNum)
                    sngLineNom += arrVatRates(8, intRateNum)
                    sngLineAcc += arrVatRates(9, intRateNum)
                Next
            End If

            If cPostingOptions.IncSurcharges Then
                sngLineHome += sngSurcharge
            End If
            '--------------
            ' Add JE lines
            If cPostingOptions.PostAsWIP Then
                ' For WIP the whole amount goes to the WIP nominal and account from the global
                ' settings. A nominal starting with a lowercase 'v' has that letter replaced by
                ' the header division, so 'v100' with division 'AB' becomes 'AB100'.
                strPostWIPToNominal = clsFenbeNixCommonGlobals.gcPXWF.PostWIPToNominal
                If Left(strPostWIPToNominal, 1) = "v" Then strPostWIPToNominal = drwHeader("division") & Mid(strPostWIPToNominal, 2)
                strPostWIPToAccount = clsFenbeNixCommonGlobals.gcPXWF.PostWIPToAccount

                cDreamExtConn.AddLine(intLineNo,
                                    CStr(drwHeader("REFERENCE")),
                                    sngLineHome,
                                    intVATDPs,
                                    0,
                                    strPostWIPToNominal,
                                    strPostWIPToAccount,
                                    "", 0, "", "", "", Date.MinValue, "")
            Else
                ' When PostFromWhatToUF names a header column that is not null, its value goes
                ' into user field slot 1, 2 or 3, as PostToWhichUF says. Any other slot number
                ' leaves all three slots as they were.
                If cPostingOptions.PostFromWhatToUF <> "" Then
                    If Not drwHeader.IsNull(cPostingOptions.PostFromWhatToUF) Then
                        strPostToUF = drwHeader(cPostingOptions.PostFromWhatToUF)
                        Select Case cPostingOptions.PostToWhichUF
                            Case 1
                                cPostingOptions.PostToUF1 = strPostToUF
                            Case 2
                                cPostingOptions.PostToUF2 = strPostToUF
                            Case 3
                                cPostingOptions.PostToUF3 = strPostToUF
                        End Select
                    End If
                End If

                ' The non-WIP header line posts to the header's NOMINAL and ACCOUNT with the three
                ' user field slots and the due date.
                cDreamExtConn.AddLine(intLineNo, _
                                    CStr(drwHeader("REFERENCE")), _
                                    sngLineHome, _
                                    intVATDPs, _
                                    0, _
                                    drwHeader("NOMINAL"), _
                                    drwHeader("ACCOUNT"),
                                    "", 0, cPostingOptions.PostToUF1, cPostingOptions.PostToUF2, cPostingOptions.PostToUF3, dteDueDate, "")

            End If

            If Not cPostingOptions.PostAsWIP Then
                For shtVatRateNum = 1 To 3
                    ' One VAT line follows for each rate with a non-empty nominal, with line
                    ' numbers continuing from 1. The account posted is row 5. With surcharges on,
                    ' the goods value at that rate (row 10) goes in the ninth argument; otherwise
                    ' 0 is sent.
                    If arrVatRates(0, shtVatRateNum) IsNot Nothing And
                       arrVatRates(0, shtVatRateNum) <> "" Then
                        WIPItemCount += 1
                        intLineNo += 1

                        If cPostingOptions.IncSurcharges Then
                            cDreamExtConn.AddLine(intLineNo,
                                                  "VAT",
                                                  CDbl(arrVatRates(3, shtVatRateNum)),
                                                  intVATDPs,
                                                  0,
                                                  CStr(arrVatRates(0, shtVatRateNum)),
                                                  CStr(arrVatRates(5, shtVatRateNum)),
                                                  "",
                                                  CDbl(arrVatRates(10, shtVatRateNum)),
                                                  "", "", "", Date.MinValue, "")
                        Else
                            cDreamExtConn.AddLine(intLineNo,
                                                  "VAT",
                                                  CDbl(arrVatRates(3, shtVatRateNum)),
                                                  intVATDPs,
                                                  0,
                                                  CStr(arrVatRates(0, shtVatRateNum)),
                                                  CStr(arrVatRates(5, shtVatRateNum)),
                                                  "", 0, "", "", "", Date.MinValue, "")
                        End If
                    End If
                Next shtVatRateNum
            End If

            ' blnPostingToList is set False at its declaration and not changed in this method, so
            ' the per-item query is the one that runs. The grouped query would give one row per
            ' nominal, account and L3 account, with ITEMCOUNT as the number of items folded into
            ' it.
            If blnPostingToList Then
                ' We only want to post a summary line per nominal combination for this document
                strSQL = "SELECT NOMINAL,"
                strSQL &= " ACCOUNT,"
                strSQL &= " L3_ACCOUNT,"
                strSQL &= " 'ITEM SUMMARY' AS DESCR," ' missing description else will pull off a debtor narrative....
                strSQL &= " SUM(HOME_NET_VALUE) AS HNV,"
                strSQL &= " SUM(DOCUMENT_NET_VALUE) AS DNV,"
                strSQL &= " SUM(NOMINAL_NET_VALUE) AS NNV,"
                strSQL &= " SUM(ACCOUNT_NET_VALUE) AS ANV,"
                strSQL &= " COUNT(*) AS ITEMCOUNT"
                ' The user field columns go into both the select list and the GROUP BY, so grouped
                ' rows would split by distinct user field values.
                If cPostingOptions.PostUFsFromDocItems Then
                    strSQL &= ","
                    strSQL &= "USERFIELD1,"
                    strSQL &= "USERFIELD2,"
                    strSQL &= "USERFIELD3"
                End If
                strSQL &= " FROM DSDBA.DOCUMENT_ITEMS"
                strSQL &= " WHERE COMPANY = @Company"
                strSQL &= " AND DOCUMENT_NO = @DocumentNo"
                strSQL &= " GROUP BY NOMINAL, ACCOUNT, L3_ACCOUNT"
                If cPostingOptions.PostUFsFromDocItems Then
                    strSQL &= ","
                    strSQL &= "USERFIELD1,"
                    strSQL &= "USERFIELD2,"
                    strSQL &= "USERFIELD3"
                End If
                strSQL &= " ORDER BY NOMINAL, ACCOUNT, L3_ACCOUNT"
            Else
                ' Everyline gets its own hit for this document.
                'Calculate separate home and foregin item value
                strSQL = "SELECT NOMINAL,"
                strSQL &= " ACCOUNT,"
                strSQL &= " L3_ACCOUNT,"
                strSQL &= " LEFT(DESCRIPTION,40) AS DESCR,"
                strSQL &= " HOME_NET_VALUE AS HNV,"
                strSQL &= " DOCUMENT_NET_VALUE AS DNV,"
                strSQL &= " NOMINAL_NET_VALUE AS NNV,"
                strSQL &= " ACCOUNT_NET_VALUE AS ANV,"
                strSQL &= " 1 AS ITEMCOUNT"
                If cPostingOptions.PostUFsFromDocItems Then
                    strSQL &= ","
                    strSQL &= "USERFIELD1,"
                    strSQL &= "USERFIELD2,"
                    strSQL &= "USERFIELD3"
                End If
                strSQL &= " FROM DSDBA.DOCUMENT_ITEMS"
                strSQL &= " WHERE COMPANY = @Company"
                strSQL &= " AND DOCUMENT_NO = @DocumentNo"
                ' Each item is its own row, with ITEMCOUNT 1 and the description cut to 40
                ' characters, in line, item and replica order. The USERFIELD columns are selected
                ' only when PostUFsFromDocItems is set, which is also the only case where the item
                ' loop reads them.
                strSQL &= " ORDER BY LINE_NO, ITEM_ID, REPLICA_ITEM_SEQ"
            End If
            sqlCommItems = New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlCommItems.Parameters.AddWithValue("@Company", mdl.CompanyCode)
            sqlCommItems.Parameters.AddWithValue("@DocumentNo", cPostingOptions.DocumentNo)
            adItems = New SqlClient.SqlDataAdapter
            dtsItems = New DataSet("dsItems")
            adItems.SelectCommand = sqlCommItems
            adItems.Fill(dtsItems, "Items")
            intItemNum = 0

            Dim indvWIPHomeRounding As Double = 0.0
            Dim indvWIPDocuRounding As Double = 0.0
            Dim indvWIPNominalRounding As Double = 0.0
            Dim indvWIPAccountRounding As Double = 0.0

            ' The first pass totals the four value columns and the item counts over all rows. With
            ' the per-item query each ITEMCOUNT is 1, so intItemNum ends as the row count.
            For dInt = 0 To dtsItems.Tables(0).Rows.Count - 1
                drwItem = dtsItems.Tables(0).Rows(dInt)
                intItemNum += CInt(drwItem("ItemCount"))
                indvWIPHomeRounding += CDbl(drwItem("HNV"))
                indvWIPDocuRounding += CDbl(drwItem("DNV"))
                indvWIPNominalRounding += CDbl(drwItem("NNV"))
                indvWIPAccountRounding += CDbl(drwItem("ANV"))
            Next

            ' check difference here and post to document if a difference is present
            dblDiffs(0) = indvWIPHomeRounding - CDbl(drwHeader("home_net_value"))
            ' we are only posting home header
            dblTotalItemCountForTolerances = intItemNum * 0.01
            ' The tolerance is one hundredth per item: with 5 items, a gap of up to 0.05 between
            ' the item total and the header home net value is accepted and spread over the lines,
            ' while a larger gap stops the posting. Only element 0 of dblDiffs is assigned in this
            ' method, so the other three branches see their initial zero.
            If dblDiffs(0) <> 0 Then
                If Math.Abs(dblDiffs(0)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - home currency imbalance:" & vbCrLf & _
                                "Items total: " & indvWIPHomeRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("home_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            ElseIf dblDiffs(1) <> 0 Then
                If Math.Abs(dblDiffs(1)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - document currency imbalance:" & vbCrLf & _
                                "Items total: " & indvWIPDocuRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("document_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            ElseIf dblDiffs(2) <> 0 Then
                If Math.Abs(dblDiffs(2)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - nominal currency imbalance:" & vbCrLf & _
                                "Items total: " & indvWIPNominalRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("nominal_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            ElseIf dblDiffs(3) <> 0 Then
                If Math.Abs(dblDiffs(3)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - account currency imbalance:" & vbCrLf & _
                                "Items total: " & indvWIPAccountRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("account_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            End If

            ' The second pass adds one journal line per item row. The For loop leaves intItemNum
            ' equal to the row count, which bounds the allocation loop below. The two arrays grow
            ' by one slot per row to record that row's nominal and account; a row without an
            ' account leaves its account slot as Nothing.
            For intItemNum = 0 To dtsItems.Tables(0).Rows.Count - 1
                WIPItemCount += 1
                intVatIndex = intItemNum
                ReDim Preserve strVatNominals(intVatIndex)
                ReDim Preserve strVatAccounts(intVatIndex)
                drwItem = dtsItems.Tables(0).Rows(intItemNum)
                sngLineNet = Math.Round(drwItem("HNV"), 2)

                ' Each line amount is the home net value rounded to two places, then moved one
                ' cent times ITEMCOUNT toward the header while more than half a cent of difference
                ' remains. For example, +0.03 over five items lowers the first three lines by 0.01
                ' each and leaves the last two alone. The 0.005 threshold stops floating-point
                ' leftovers from taking an extra cent.
                If dblDiffs(0) > 0.005 Then
                    sngLineNet -= (0.01 * drwItem("ItemCount"))
                    dblDiffs(0) -= (0.01 * drwItem("ItemCount"))
                ElseIf dblDiffs(0) < -0.005 Then
                    sngLineNet += (0.01 * drwItem("ItemCount"))
                    dblDiffs(0) += (0.01 * drwItem("ItemCount"))
                End If

                ' With PostUFsToGoods off, the slots are cleared before each item, so header user
                ' fields never reach goods lines. With item user fields on, a null item field
                ' keeps the slot's previous value: the header value for the first item when
                ' PostUFsToGoods is on, or the previous item's value.
                If Not cPostingOptions.PostUFsToGoods Then
                    cPostingOptions.PostToUF1 = ""
                    cPostingOptions.PostToUF2 = ""
                    cPostingOptions.PostToUF3 = ""
                End If

                If cPostingOptions.PostUFsFromDocItems Then
                    If Not drwItem.IsNull("USERFIELD1") Then
                        cPostingOptions.PostToUF1 = drwItem("USERFIELD1")
                    End If
                    If Not drwItem.IsNull("USERFIELD2") Then
                        cPostingOptions.PostToUF2 = drwItem("USERFIELD2")
                    End If
                    If Not drwItem.IsNull("USERFIELD3") Then
                        cPostingOptions.PostToUF3 = drwItem("USERFIELD3")
                    End If
                End If

                ' There are three line shapes: nominal, account and L3 account when both accounts
                ' are present; nominal and account; or nominal alone. A null or empty account
                ' means the L3 account is not read at all.
                strVatNominals(intVatIndex) = drwItem("nominal")
                If Not drwItem.IsNull("account") AndAlso
                   drwItem("account") <> "" Then
                    strVatAccounts(intVatIndex) = drwItem("account")
                    If Not drwItem.IsNull("L3_account") AndAlso
                       drwItem("L3_account") <> "" Then
                        intLineNo += 1
                        cDreamExtConn.AddLine(intLineNo,
                                              CStr(drwItem("Descr")),
                                              sngLineNet,
                                              intVATDPs,
                                              0,
                                              CStr(drwItem("nominal")),
                                              CStr(drwItem("account")),
                                              CStr(drwItem("L3_account")),
                                              0, cPostingOptions.PostToUF1, cPostingOptions.PostToUF2, cPostingOptions.PostToUF3, Date.MinValue, "")

                    Else
                        intLineNo += 1
                        cDreamExtConn.AddLine(intLineNo,
                                              CStr(drwItem("Descr")),
                                              sngLineNet,
                                              intVATDPs,
                                              0,
                                              CStr(drwItem("nominal")),
                                              CStr(drwItem("account")),
                                              "", 0, cPostingOptions.PostToUF1, cPostingOptions.PostToUF2, cPostingOptions.PostToUF3, Date.MinValue, "")
                    End If
                Else
                    intLineNo += 1
                    cDreamExtConn.AddLine(intLineNo,
                                          CStr(drwItem("Descr")),
                                          sngLineNet,
                                          intVATDPs,
                                          0,
                                          CStr(drwItem("nominal")),
                                          "", "", 0, cPostingOptions.PostToUF1, cPostingOptions.PostToUF2, cPostingOptions.PostToUF3, Date.MinValue, "")
                End If
            Next

            If cPostingOptions.IncSurcharges Then
                ' The surcharge debit account comes from the ledger in the global settings and the
                ' header REFERENCE_1. If none is found, the user picks one in the account search.
                ' The result is kept as strRef1Account for the 'm' code below.
                strDebitNominal = clsFenbeNixCommonGlobals.gcPXSS.LedgerForRef1 ''Get Ledger for account in ref 1
                strDebitAccount = clsDreamLookups.GetAccountCode(mdl, strDebitNominal, drwHeader("REFERENCE_1")) ''Get account Code from Ref 1 and Ledger
                If strDebitAccount = "" Then strDebitAccount = clsTaltavelSearches.ShowAccountSearch(mdl, strDebitNominal, "", "", False)
                Dim strRef1Account As String = strDebitAccount
                For Each objSurchargeItem In colSurchargeItems
                    ' Need other credit account from divison if v for nom as target account needs adding
                    strCreditNominal = objSurchargeItem.strNom
                    ' A credit nominal starting with 'v' takes the header DIVISION in place of the
                    ' 'v', as the WIP nominal does.
                    If Left(strCreditNominal, 1) = "v" Then strCreditNominal = drwHeader("DIVISION") & Mid(strCreditNominal, 2)
                    strCreditAccount = objSurchargeItem.strAcc
                    ' For the credit account, 'n' is replaced by the header ACCOUNT and 'm' stays
                    ' as the literal 'm'; any other code is used as the account itself.
                    Select Case strCreditAccount
                        Case "m"
                        Case "n"
                            strCreditAccount = drwHeader("ACCOUNT")
                    End Select
                    ' "m" is the debit account found from reference 1 above.
                    Select Case objSurchargeItem.str2Acc
                        ' 'n' takes the header ACCOUNT and any other code is used as the account
                        ' itself. strDebitAccount is set afresh for every surcharge item, so
                        ' nothing carries over between items.
                        Case "m"
                            strDebitAccount = strRef1Account
                        Case "n"
                            strDebitAccount = drwHeader("ACCOUNT")
                        Case Else
                            strDebitAccount = objSurchargeItem.str2Acc
                    End Select
                    ' The sign follows bytIsNegative exactly as in the surcharge total added to
                    ' the header line, so these lines and that total balance.
                    If objSurchargeItem.bytIsNegative = 0 Then
                        sngLineNet = objSurchargeItem.dblValue 'Debit Nominal+Credit Nominal 
                    Else
                        sngLineNet = -objSurchargeItem.dblValue 'Credit Nominal+Debit Nominal
                    End If
                    ' The debit account goes in the argument position that item lines use for the
                    ' L3 account. With no credit account, only the nominal is sent and the debit
                    ' account is dropped.
                    If strCreditAccount <> "" Then
                        If strDebitAccount <> "" Then
                            ' Line with both accounts
                            intLineNo += 1
                            cDreamExtConn.AddLine(intLineNo, objSurchargeItem.strName, sngLineNet, intVATDPs, 0, strCreditNominal, strCreditAccount, strDebitAccount, 0, "", "", "", Date.MinValue, "")
                        Else
                            intLineNo += 1
                            ' Line with credit account
                            cDreamExtConn.AddLine(intLineNo, objSurchargeItem.strName, sngLineNet, intVATDPs, 0, strCreditNominal, strCreditAccount, "", 0, "", "", "", Date.MinValue, "")
                        End If

                    Else
                        intLineNo += 1
                        ' Line with just nominal
                        cDreamExtConn.AddLine(intLineNo, objSurchargeItem.strName, sngLineNet, intVATDPs, 0, strCreditNominal, "", "", 0, "", "", "", Date.MinValue, "")
                    End If
                Next
            End If

            '---------------
            ' Validate posting
            strRtnValue = cDreamExtConn.Validate()
            ' Validate returns an empty string when the journal is acceptable. Any other text is
            ' the ledger's error: it is appended to the message and written to the error log as a
            ' dated entry, and the method exits without posting.
            If strRtnValue <> "" Then
                strReturnMessage &= " with validation error:" & vbCrLf & strRtnValue & "."
                ' Log to file
                strLogEntry = Format(Date.Today, "dd/MM/yy") & " *** Error posting to Dream for " & cPostingOptions.DocumentNo
                strLogEntry &= vbCrLf & "         --- Dream error was: " & strRtnValue
                ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strLogEntry)
                cDreamExtConn.StopInput()
                cDreamExtConn.DisconnectExternal()
                Return strReturnMessage
            End If

            ' Post it
            strNewDreamDocumentNo = cDreamExtConn.Post
            ' Post returns the new ledger document number as 'doctype.number', which the
            ' allocation step splits at the full stop. An empty result means nothing was posted.
            If strNewDreamDocumentNo = "" Then
                strReturnMessage &= "but failed to post."
                cDreamExtConn.StopInput()
                cDreamExtConn.DisconnectExternal()
                Return strReturnMessage
            End If

            ' From here the posting has happened, so blnSuccess stays True even if marking the
            ' local document as posted fails; that failure only adds a note to the message.
            strReturnMessage = "Document " & cPostingOptions.DocumentNo & " saved and posted OK"
            blnSuccess = True
            If Not clsTaltavelUpdates.SetDocumentAsPosted(mdl,
                                                          cPostingOptions.DocumentNo,
                                                          strNewDreamDocumentNo,
                                                          False) Then
                strReturnMessage &= " (but failed to update posted status in Trader)"
            End If

            ' Allocation runs only when AllocateToFinanceDoc names a finance document as a
            ' four-character doctype followed by its number; for example 'ABCD123' gives doctype
            ' 'ABCD' and number 123. For each recorded nominal and account, the open details of
            ' the new document and that document are summed. An allocation is created over the
            ' same filter and closed only when CheckAllocationByQueryBalance returns 0 and
            ' StartAllocation returns above 0.
            If cPostingOptions.AllocateToFinanceDoc <> "" Then
                ' Allocate
                ' ========
                ' Create allocation based on WIP account.  
                ' This joins up the Cr details/header of the purinv and the 
                ' Dr details/header of the WIP just posted.

                For intVatIndex = 0 To intItemNum - 1

                    ' Check balance 
                    strSQL = "SELECT round(isnull(sum(value),0),2)," & vbCrLf
                    strSQL &= " count(*)" & vbCrLf
                    strSQL &= " FROM sqsdba.d_details" & vbCrLf
                    ' Values put into the SQL text have their single quotes doubled. The document
                    ' numbers go through CInt, so a non-numeric number part raises a conversion
                    ' error.
                    strSQL &= " WHERE nominal = '" & Replace(strVatNominals(intVatIndex), "'", "''") & "'" & vbCrLf
                    ' A Nothing slot compares equal to "" in VB, so items posted without an
                    ' account are matched with account IS NULL.
                    If strVatAccounts(intVatIndex) <> "" Then
                        strSQL &= " and account = '" & Replace(strVatAccounts(intVatIndex), "'", "''") & "'" & vbCrLf
                    Else
                        strSQL &= " and account is NULL" & vbCrLf
                    End If

                    strSQL &= " and companycode = '" & Replace(mdl.CompanyCode, "'", "''") & "'" & vbCrLf
                    ' The document filter, limited to open details (status 'O'), is kept separate
                    ' from the SELECT so CreateAllocation receives exactly the filter the balance
                    ' check used.
                    strWhere = " and ((doctype = '" & Replace(ssLeftOfChar(strNewDreamDocumentNo, "."), "'", "''") & "'" & vbCrLf
                    strWhere &= " and docnum = " & CInt(ssRightOfChar(strNewDreamDocumentNo, ".")) & ")" & vbCrLf
                    strWhere &= " or (doctype = '" & Replace(Left(cPostingOptions.AllocateToFinanceDoc, 4), "'", "''") & "'" & vbCrLf
                    strWhere &= " and docnum = " & CInt(Mid(cPostingOptions.AllocateToFinanceDoc, 5)) & "))" & vbCrLf
                    strWhere &= " and detailstatus = 'O'"
                    If cDreamExtConn.CheckAllocationByQueryBalance(mdl.ConnectString, strSQL & strWhere) = 0 Then
                        If cDreamExtConn.StartAllocation > 0 Then
                            cDreamExtConn.CreateAllocation(strVatNominals(intVatIndex), strVatAccounts(intVatIndex), strWhere)
                            cDreamExtConn.CloseAllocation()
                        End If
                    End If
                Next
            End If
        End If
        strReturnMessage &= "."

        ' On the normal exit, input is stopped, the connection is closed and the folder saved at
        ' the start is restored. Setting the adapters and data sets to Nothing only drops these
        ' references.
        cDreamExtConn.StopInput()
        cDreamExtConn.DisconnectExternal()
        adHeader = Nothing
        dtsHeader = Nothing
        adItems = Nothing
        dtsItems = Nothing
        colSurchargeItems = Nothing
        sqlConn.Close()
        PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
        Return strReturnMessage
    End Function

    ''' <summary>
    ''' Posts a stock document as balanced transfer lines. Each item gives one line to its own
    ''' nominal for the home net value and one line to its transfer-from nominal for the negated
    ''' value, so no header or VAT line is added. Connection, doctype and journal-number handling
    ''' match PostCommercialDocumentToDream, but year and period go to StartDocument exactly as they
    ''' are in the options, with no defaulting and no VAT period check.
    ''' </summary>
    Public Function PostStockDocumentToDream(ByRef blnSuccess As Boolean,
                                             ByRef strNewDreamDocumentNo As String,
                                             cPostingOptions As clsPostingOptions) As String
        '------------------------------------------------------------------------------------------
        ' Post the passed Sales Invoice to Dream via the external dll (from a stream edit via the 
        ' clum viewer probably).  We also hit the Validate() function just before we post to catch 
        ' the period is closed situation and deal with it here before the post produces an error.

        ' Sorted to work in a Live environment...	06.07.05
        '
        ' No surcharges as we are only posting costs here...
        '------------------------------------------------------------------------------------------
        Dim strReturnMessage As String = "Document " & cPostingOptions.DocumentNo & " saved OK but failed to post"
        blnSuccess = False ' Start off by assuming the worst...!
        Dim strSQL As String
        Dim sqlConn As New SqlClient.SqlConnection()
        Dim sqlComm As SqlClient.SqlCommand
        Dim adHeader As SqlClient.SqlDataAdapter
        Dim dtsHeader As DataSet
        Dim drwHeader As DataRow
        Dim sqlCommItems As SqlClient.SqlCommand
        Dim adItems As SqlClient.SqlDataAdapter
        Dim dtsItems As DataSet
        Dim drwItem As DataRow
        Dim intItemNum As Integer
        Dim shtBasisLastUsed As Short
        Dim shtCurrSplit As Short
        Dim lngItemLoop As Integer
        Dim strLogEntry As String
        Dim strDreamPath As String
        Dim strCurrFolder As String
        Dim cDreamExtConn As New clsDreamExternalConnection
        Dim strRtnValue As String
        Dim strTaltavelDocInfo As String
        Dim strTempFinanceDocNo As String
        Dim strPostToDoctype As String
        Dim cPXDocInfo As clsTaltavelDocumentPostingInformation
        Dim intPostingJournalNo As Integer
        Dim intVATDPs As Integer
        Dim intWIPDPs As Integer
        Dim intAccDPs As Integer
        Dim intLineNo As Integer
        Dim dblExchangeRate As Double
        Dim dblConversionFactor As Double
        Dim dteDueDate As Date = Nothing
        Dim strPostWIPToNominal As String = ""
        Dim strPostWIPToAccount As String = ""
        Dim strPostFromWhatToUF As String = ""
        Dim strPostToUF As String = ""
        Dim blnUsePosted As Boolean = True
        Dim WIPItemCount As Integer = 1
        Dim blnPostingToList As Boolean = False
        Dim sngLineNet As Double
        Dim sngLineHome As Double
        Dim sngLineDoc As Double
        Dim sngLineNom As Double
        Dim sngLineAcc As Double
        Dim sngLineVat As Double

        Dim strVatNominals As String()
        Dim strVatAccounts As String()
        Dim intVatIndex As Integer
        Dim dblTotalItemCountForTolerances As Double = 0
        Dim dblDiffs(3) As Double
        Dim intSide As Integer

        strCurrFolder = PE.ssFileServices.ssGetCurrentFolder
        If PE.ssTesting.AllowTestMode Then
            strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
        Else
            strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
        End If
        If Not PE.ssFileServices.ssSetCurrentFolder(strDreamPath) Then
            strReturnMessage &= " - could not find Dream program folder!"
            Return strReturnMessage
        End If

        cDreamExtConn.DreamCompany = mdl.CompanyCode
        cDreamExtConn.DreamUserName = mdl.UserName
        cDreamExtConn.DreamPassword = mdl.Password
        cDreamExtConn.DreamDatabaseName = mdl.Database
        cDreamExtConn.DreamServerName = mdl.Server
        cDreamExtConn.DreamVersion = mdl.DreamVersion
        ' Same two connection attempts as the commercial posting: the stored password first, then
        ' the uppercased one.
        If cDreamExtConn.ConnectExternal = 0 Then
            ' First attempt with case of password as stored in Trader.
            ' Try again with uppercase pwd in case this is old v3 or prior.
            cDreamExtConn.DreamPassword = UCase(mdl.Password)
            If cDreamExtConn.ConnectExternal = 0 Then
                strReturnMessage &= " - could not connect to Dream!"
                cDreamExtConn.DisconnectExternal()
                Return strReturnMessage
            End If
        End If

        cDreamExtConn.StartInput()

        ' Doctype and journal number are resolved exactly as in the commercial posting, including
        ' writing a looked-up doctype back into the caller's options.
        If cPostingOptions.PostToDoctype = "" Then
            cPXDocInfo = clsTaltavelLookups.GetPostingInfo(mdl, cPostingOptions.DocumentNo, "")
            cPostingOptions.PostToDoctype = cPXDocInfo.PostingDocType
        Else
            cPXDocInfo = clsTaltavelLookups.GetPostingInfo(mdl, "", cPostingOptions.PostToDoctype)
        End If

        ' Set other posting object stuff
        If cPXDocInfo.RangeType = "A" Then
            intPostingJournalNo = 0 ' Autonumber
        Else
            If cPXDocInfo.ForceMatch Then
                intPostingJournalNo = CInt(Mid(cPostingOptions.DocumentNo, 5))
                If clsDreamLookups.FinanceDocumentExists(mdl, cPostingOptions.PostToDoctype, intPostingJournalNo) Then
                    strReturnMessage &= " - document '" & cPostingOptions.DocumentNo & "' cannot be posted as the Dream document already exists."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
                    Return strReturnMessage
                End If
            Else
            End If
        End If
        intVATDPs = 2
        intWIPDPs = 2
        intAccDPs = 2
        dblExchangeRate = 1
        dblConversionFactor = 1

        sqlConn.ConnectionString = mdl.ConnectString
        sqlConn.Open()

        ' Pick up the header data for this document, and hence back to 
        ' the stream editor fields for this contained record...
        strSQL = "SELECT *" & vbCrLf
        strSQL &= " FROM DSDBA.DOCUMENTS" & vbCrLf
        strSQL &= " WHERE COMPANY = @Company" & vbCrLf
        strSQL &= " AND DOCUMENT_NO = @DocumentNo"
        sqlComm = New SqlClient.SqlCommand(strSQL, sqlConn)
        sqlComm.Parameters.AddWithValue("@Company", mdl.CompanyCode)
        sqlComm.Parameters.AddWithValue("@DocumentNo", cPostingOptions.DocumentNo)
        adHeader = New SqlClient.SqlDataAdapter
        dtsHeader = New DataSet("dsHeader")
        adHeader.SelectCommand = sqlComm
        adHeader.Fill(dtsHeader, "Header")
        ' As in the commercial posting, a document with no DOCUMENTS row makes Rows(0) throw.
        drwHeader = dtsHeader.Tables(0).Rows(0)
        ' Line numbers are raised before each AddLine, so the first line added is still number 1.
        intLineNo = 0 ' We'll start with 0 and see how that works out...

        ' Do we need to be able to 'move on' to other periods?
        ' Not needed fo stock...

        If mdl.DreamVersion < 306 Then
            cDreamExtConn.SetOptions(True, "", Nothing)
        Else
            cDreamExtConn.SetOptions(True, "", cPostingOptions)
        End If

        ' When StartDocument returns False, nothing is added and the method goes to the cleanup
        ' with blnSuccess False and the initial failure text plus a full stop.
        If cDreamExtConn.StartDocument(cPostingOptions.PostToDoctype, _
                                       mdl.DefaultTranType, _
                                       drwHeader("DOCUMENT_DATE"), _
                                       intPostingJournalNo, _
                                       cPostingOptions.YearCode, _
                                       cPostingOptions.Period) = False Then
        Else

            ' Two SELECTs are joined by UNION, and the first column marks the side: 2 for the
            ' item's own nominal, account and L3 account with values as stored, 1 for the
            ' transfer-from columns with values negated. Null values become 0. Column names come
            ' from the first SELECT, so transfer-from rows are also read through NOMINAL, ACCOUNT
            ' and L3_ACCOUNT. ORDER BY 1,2,3,4 puts all side 1 rows first, each side in line, item
            ' and replica order. UNION drops rows identical in every column.
            strSQL = "SELECT 2" & "," & vbCrLf
            strSQL &= " LINE_NO," & vbCrLf
            strSQL &= " ITEM_ID," & vbCrLf
            strSQL &= " REPLICA_ITEM_SEQ," & vbCrLf
            strSQL &= " NOMINAL," & vbCrLf
            strSQL &= " ACCOUNT," & vbCrLf
            strSQL &= " L3_ACCOUNT," & vbCrLf
            strSQL &= " LEFT(DESCRIPTION,40) AS DESCR," & vbCrLf
            strSQL &= " ISNULL(HOME_NET_VALUE,0) AS HNV," & vbCrLf
            strSQL &= " ISNULL(DOCUMENT_NET_VALUE,0) AS DNV," & vbCrLf
            strSQL &= " ISNULL(NOMINAL_NET_VALUE,0) AS NNV," & vbCrLf
            strSQL &= " ISNULL(ACCOUNT_NET_VALUE,0) AS ANV," & vbCrLf
            strSQL &= " 1 AS ITEMCOUNT" & vbCrLf
            strSQL &= " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL &= " UNION" & vbCrLf
            strSQL &= " SELECT 1" & "," & vbCrLf
            strSQL &= " LINE_NO," & vbCrLf
            strSQL &= " ITEM_ID," & vbCrLf
            strSQL &= " REPLICA_ITEM_SEQ," & vbCrLf
            strSQL &= " TRANSF_FROM_NOM," & vbCrLf
            strSQL &= " TRANSF_FROM_ACC," & vbCrLf
            strSQL &= " TRANSF_FROM_L3_ACC," & vbCrLf
            strSQL &= " LEFT(DESCRIPTION,40) AS DESCR," & vbCrLf
            strSQL &= " ISNULL(-HOME_NET_VALUE,0) AS HNV," & vbCrLf
            strSQL &= " ISNULL(-DOCUMENT_NET_VALUE,0) AS DNV," & vbCrLf
            strSQL &= " ISNULL(-NOMINAL_NET_VALUE,0) AS NNV," & vbCrLf
            strSQL &= " ISNULL(-ACCOUNT_NET_VALUE,0) AS ANV," & vbCrLf
            strSQL &= " 1 AS ITEMCOUNT" & vbCrLf
            strSQL &= " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL &= " ORDER BY 1,2,3,4"
            sqlCommItems = New SqlClient.SqlCommand(strSQL, sqlConn)
            sqlCommItems.Parameters.AddWithValue("@Company", mdl.CompanyCode)
            sqlCommItems.Parameters.AddWithValue("@DocumentNo", cPostingOptions.DocumentNo)
            adItems = New SqlClient.SqlDataAdapter
            dtsItems = New DataSet("dsItems")
            adItems.SelectCommand = sqlCommItems
            adItems.Fill(dtsItems, "Items")

            ' check header against item totals (for info here only)...
            intItemNum = 0
            Dim indvHomeRounding As Double = 0.0
            Dim indvDocuRounding As Double = 0.0
            Dim indvNominalRounding As Double = 0.0
            Dim indvAccountRounding As Double = 0.0
            For dInt = 0 To dtsItems.Tables(0).Rows.Count - 1
                drwItem = dtsItems.Tables(0).Rows(dInt)
                ' Only side 2 rows are totalled, so the check compares the stored values with the
                ' header home net value; the negated side would cancel them out. The first column
                ' has no name, so it is read by position.
                If drwItem(0) = 2 Then
                    intItemNum += CInt(drwItem("ItemCount"))
                    indvHomeRounding += CDbl(drwItem("HNV"))
                    indvDocuRounding += CDbl(drwItem("DNV"))
                    indvNominalRounding += CDbl(drwItem("NNV"))
                    indvAccountRounding += CDbl(drwItem("ANV"))
                End If
            Next

            ' check difference here and post to document if a difference is present
            dblDiffs(0) = indvHomeRounding - CDbl(drwHeader("home_net_value"))
            ' we are not posting the header here (stock document)
            dblTotalItemCountForTolerances = intItemNum * 0.01
            ' Same tolerance rule as the commercial posting, one hundredth per side 2 item. As
            ' there, only element 0 of dblDiffs is assigned before these branches.
            If dblDiffs(0) <> 0 Then
                If Math.Abs(dblDiffs(0)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - home currency imbalance:" & vbCrLf & _
                                "Items total: " & indvHomeRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("home_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            ElseIf dblDiffs(1) <> 0 Then
                If Math.Abs(dblDiffs(1)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - document currency imbalance:" & vbCrLf & _
                                "Items total: " & indvDocuRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("document_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            ElseIf dblDiffs(2) <> 0 Then
                If Math.Abs(dblDiffs(2)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - nominal currency imbalance:" & vbCrLf & _
                                "Items total: " & indvNominalRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("nominal_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            ElseIf dblDiffs(3) <> 0 Then
                If Math.Abs(dblDiffs(3)) > dblTotalItemCountForTolerances Then
                    strReturnMessage &= " - account currency imbalance:" & vbCrLf & _
                                "Items total: " & indvAccountRounding & vbCrLf & _
                                "Document header totals: " & drwHeader("account_net_value") & vbCrLf & _
                                "Cannot post this document."
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return strReturnMessage
                End If
            End If

            '--------------
            ' Add JE lines
            ' dblDiffs(0) is the destination rows' difference from the header, dblDiffs(1) now the
            ' transfer-from rows', which is its negation.
            dblDiffs(1) = -dblDiffs(0)
            For intItemNum = 0 To dtsItems.Tables(0).Rows.Count - 1
                WIPItemCount += 1
                intVatIndex = intItemNum
                ReDim Preserve strVatNominals(intVatIndex)
                ReDim Preserve strVatAccounts(intVatIndex)
                drwItem = dtsItems.Tables(0).Rows(intItemNum)
                sngLineNet = Math.Round(drwItem("HNV"), 2)

                ' The difference is removed one cent per destination row, in the sorted order,
                ' and the transfer-from row of the same item takes the opposite cent, so each
                ' pair still nets to zero.
                intSide = 2 - drwItem(0)
                ' For example, take a difference of +0.02 with items of count 1. The side 1 rows
                ' come first, and the first two take +0.01 each from dblDiffs(1) = -0.02. Then the
                ' first two side 2 rows take -0.01 each from dblDiffs(0) = 0.02. Both sides share
                ' one ordering, so these are the same two items.
                If dblDiffs(intSide) > 0.005 Then
                    sngLineNet -= (0.01 * drwItem("ItemCount"))
                    dblDiffs(intSide) -= (0.01 * drwItem("ItemCount"))
                ElseIf dblDiffs(intSide) < -0.005 Then
                    sngLineNet += (0.01 * drwItem("ItemCount"))
                    dblDiffs(intSide) += (0.01 * drwItem("ItemCount"))
                End If

                ' The nominal and account arrays are filled as in the commercial posting, but this
                ' method has no allocation step that reads them.
                strVatNominals(intVatIndex) = drwItem("nominal")
                If Not drwItem.IsNull("account") AndAlso
                   drwItem("account") <> "" Then
                    strVatAccounts(intVatIndex) = drwItem("account")
                    If Not drwItem.IsNull("L3_account") AndAlso
                       drwItem("L3_account") <> "" Then
                        intLineNo += 1
                        ' Every stock line passes 1 as the fifth AddLine argument, where the
                        ' commercial posting passes 0. No user fields or due date are sent.
                        cDreamExtConn.AddLine(intLineNo,
                                              CStr(drwItem("Descr")),
                                              sngLineNet,
                                              intVATDPs,
                                              1,
                                              CStr(drwItem("nominal")),
                                              CStr(drwItem("account")),
                                              CStr(drwItem("L3_account")),
                                              0, "", "", "", Date.MinValue, "")
                    Else
                        intLineNo += 1
                        cDreamExtConn.AddLine(intLineNo,
                                              CStr(drwItem("Descr")),
                                              sngLineNet,
                                              intVATDPs,
                                              1,
                                              CStr(drwItem("nominal")),
                                              CStr(drwItem("account")),
                                              "", 0, "", "", "", Date.MinValue, "")
                    End If
                Else
                    intLineNo += 1
                    cDreamExtConn.AddLine(intLineNo, _
                                          CStr(drwItem("Descr")), _
                                          sngLineNet, _
                                          intVATDPs, _
                                          1, _
                                          CStr(drwItem("nominal")), _
                                          "", "", 0, "", "", "", Date.MinValue, "")
                End If
            Next

            '---------------
            ' Validate posting

            strRtnValue = cDreamExtConn.Validate()
            ' As in the commercial posting, any Validate text is logged with the date and ends the
            ' method before Post is called.
            If strRtnValue <> "" Then
                strReturnMessage &= " with validation error:" & vbCrLf & strRtnValue & "."
                ' Log to file
                strLogEntry = Format(Date.Today, "dd/MM/yy") & " *** Error posting to Dream for " & cPostingOptions.DocumentNo
                strLogEntry &= vbCrLf & "         --- Dream error was: " & strRtnValue
                ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strLogEntry)
                cDreamExtConn.StopInput()
                cDreamExtConn.DisconnectExternal()
                Return strReturnMessage
            End If

            ' Post it
            strNewDreamDocumentNo = cDreamExtConn.Post
            If strNewDreamDocumentNo = "" Then
                strReturnMessage &= "but failed to post."
                cDreamExtConn.StopInput()
                cDreamExtConn.DisconnectExternal()
                Return strReturnMessage
            End If

            strReturnMessage = "Document " & cPostingOptions.DocumentNo & " saved and posted OK"
            blnSuccess = True

            ' blnSuccess is already True at this point; a failed status update only adds a note to
            ' the message.
            If Not clsTaltavelUpdates.SetDocumentAsPosted(mdl, cPostingOptions.DocumentNo, strNewDreamDocumentNo, False) Then
                strReturnMessage &= " (but failed to update posted status in Trader)"
            End If

        End If
        strReturnMessage &= "."


        ' The normal exit closes the SQL connection and restores the folder saved at the start.
        cDreamExtConn.StopInput()
        cDreamExtConn.DisconnectExternal()
        adHeader = Nothing
        dtsHeader = Nothing
        adItems = Nothing
        dtsItems = Nothing
        sqlConn.Close()
        PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
        Return strReturnMessage
    End Function

    ''' <summary>
    ''' Looks up the ledger document recorded for a local document and deletes it through the
    ''' connection. Nothing is attempted unless the lookup gives a non-empty doctype and a number
    ''' above 0; otherwise the function returns its default of False. Folder and connection failures
    ''' are shown in a message box rather than returned as text, and a failed delete is written to
    ''' the error log.
    ''' </summary>
    Public Function DeleteDreamDocument(strTaltavelDoc As String,
                                         cPostingOptions As clsPostingOptions) As Boolean
        '---------------------------------------------------
        ' Delete a Dream document (when unposting from Streamedit
        ' for example) via the external dll.
        '---------------------------------------------------
        ' When deleting from clum or streamedit, only a temp Dream
        ' journal created by GUID reference is deleted, no matter
        ' what the document number passed is...
        Dim cDreamExtConn As New clsDreamExternalConnection
        Dim strLogEntry As String
        Dim strCurrFolder As String
        Dim strDreamPath As String
        ' The posted-number lookup runs before the folder or connection is touched, so a document
        ' with no ledger document never causes a connection.
        Dim ssd As ssDreamDocument = clsTaltavelLookups.GetPostedDocumentNumber(mdl, strTaltavelDoc)

        If ssd.strDocumentType <> "" And ssd.intDocumentNumber > 0 Then
            ' If we don't have a valid Dream doc type and doc number we
            ' can't delete one, eh?
            '-------------------------------------------------------------
            ' Delete the required Dream document using the routine that is
            ' designed for 'non-standard' document...
            ' tidy so works in Live	16.9.05
            strCurrFolder = PE.ssFileServices.ssGetCurrentFolder
            If PE.ssTesting.AllowTestMode Then
                strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
            Else
                strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
            End If
            If Not PE.ssFileServices.ssSetCurrentFolder(strDreamPath) Then
                MessageBox.Show("Sorry, could not set the Dream folder as your current Windows folder!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            ' So we're testing and using the production DLL in a test data set, 
            ' or maybe with a different drive/folder configuration but still using 
            ' the same eas name... or we ARE running 'for real' (whether Live or 
            ' old Dream version).
            cDreamExtConn.DreamCompany = mdl.CompanyCode
            cDreamExtConn.DreamUserName = mdl.UserName
            cDreamExtConn.DreamPassword = mdl.Password
            cDreamExtConn.DreamDatabaseName = mdl.Database
            cDreamExtConn.DreamServerName = mdl.Server
            cDreamExtConn.DreamVersion = mdl.DreamVersion
            If cDreamExtConn.ConnectExternal = 0 Then
                ' First attempt with case of password as stored in Trader.
                ' Try again with uppercase pwd in case this is old v3 or prior.
                cDreamExtConn.DreamPassword = UCase(mdl.Password)
                If cDreamExtConn.ConnectExternal = 0 Then
                    MessageBox.Show("Sorry, could not connect to Dream!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    cDreamExtConn.DisconnectExternal()
                    Return False
                End If
            End If

            cDreamExtConn.StartInput()
            If mdl.DreamVersion < 306 Then
                cDreamExtConn.SetOptions(True, "", Nothing)
            Else
                cDreamExtConn.SetOptions(True, "", cPostingOptions)
            End If

            ' The function's own name holds the DeleteDocument result, which the final Return also
            ' gives back.
            DeleteDreamDocument = cDreamExtConn.DeleteDocument(ssd.strDocumentType, ssd.intDocumentNumber)
            If Not DeleteDreamDocument Then
                ' Log to file
                strLogEntry = Format(Date.Today, "dd/MM/yy") & " *** Error posting to Dream for " & strTaltavelDoc
                ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strLogEntry)
            End If
            cDreamExtConn.StopInput()
            cDreamExtConn.DisconnectExternal()
            PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
            '-------------------------------------------------------------
        End If
        Return DeleteDreamDocument
    End Function

    ''' <summary>
    ''' Deletes a ledger journal given as 'doctype.number'; for example 'ABCD.42' gives doctype
    ''' 'ABCD' and number 42. It uses the same folder, connect, StartInput and SetOptions sequence
    ''' as DeleteDreamDocument. Folder and connection failures show a message box and return False;
    ''' a failed delete returns False and is logged.
    ''' </summary>
    Public Function DeleteDreamJournal(strDocTypeDotDocNum As String,
                                       cPostingOptions As clsPostingOptions) As Boolean
        '---------------------------------------------------
        ' Delete a Dream document (when unposting from clum viewer when 
        ' viewing a finance document) via the external dll.
        '---------------------------------------------------
        Dim cDreamExtConn As New clsDreamExternalConnection
        Dim strLogEntry As String
        Dim strCurrFolder As String
        Dim strDreamPath As String

        '-------------------------------------------------------------
        ' Delete the required Dream document using the routine that is
        ' designed for 'non-standard' document...
        strCurrFolder = PE.ssFileServices.ssGetCurrentFolder
        If PE.ssTesting.AllowTestMode Then
            strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
        Else
            strDreamPath = GetDreamPath(cPostingOptions.UseFirstDreamFound)
        End If
        If Not PE.ssFileServices.ssSetCurrentFolder(strDreamPath) Then
            MessageBox.Show("Sorry, could not set the Dream folder as your current Windows folder!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End If

        cDreamExtConn.DreamCompany = mdl.CompanyCode
        cDreamExtConn.DreamUserName = mdl.UserName
        cDreamExtConn.DreamPassword = mdl.Password
        cDreamExtConn.DreamDatabaseName = mdl.Database
        cDreamExtConn.DreamServerName = mdl.Server
        cDreamExtConn.DreamVersion = mdl.DreamVersion
        If cDreamExtConn.ConnectExternal = 0 Then
            ' First attempt with case of password as stored in Trader.
            ' Try again with uppercase pwd in case this is old v3 or prior.
            cDreamExtConn.DreamPassword = UCase(mdl.Password)
            If cDreamExtConn.ConnectExternal = 0 Then
                MessageBox.Show("Sorry, could not connect to Dream!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                cDreamExtConn.DisconnectExternal()
                Return False
            End If
        End If

        cDreamExtConn.StartInput()
        If mdl.DreamVersion < 306 Then
            cDreamExtConn.SetOptions(True, "", Nothing)
        Else
            cDreamExtConn.SetOptions(True, "", cPostingOptions)
        End If

        ' The part after the full stop goes through CInt, so a non-numeric number raises a
        ' conversion error that this method does not catch.
        DeleteDreamJournal = cDreamExtConn.DeleteDocument(ssLeftOfChar(strDocTypeDotDocNum, "."), CInt(ssRightOfChar(strDocTypeDotDocNum, ".")))
        If Not DeleteDreamJournal Then
            ' Log to file
            strLogEntry = Format(Date.Today, "dd/MM/yy") & " *** Error deleting Dream journal " & strDocTypeDotDocNum
            ssLogFiles.AddToFileWithTimestamp(mstrErrorLog, strLogEntry)
        End If
        cDreamExtConn.StopInput()
        cDreamExtConn.DisconnectExternal()
        PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
        '-------------------------------------------------------------

        Return DeleteDreamJournal
    End Function

    ''' <summary>
    ''' This changes the due date of a confirmed document. For status "P" it first updates,
    ''' validates and reposts the ledger document. In every case where the document can be
    ''' retrieved, it then saves the new due date locally; True when that save succeeds.
    ''' </summary>
    Public Shared Function ChangeDreamDocument(dl As clsDatabaseLogon,
                                               strDocumentNo As String,
                                               dtNewDueDate As Date,
                                               strLogToFile As String) As Boolean
        '------------------------------------------------------------------------------
        ' Called by clum when changing a confirmed document
        '------------------------------------------------------------------------------
        Dim cProDoc As New clsTaltavelDocument
        Dim strDreamDocType As String
        Dim intDreamDocNum As Integer
        Dim strLogEntry As String
        Dim strCurrFolder As String
        Dim strDreamPath As String
        Dim cDreamExtConn As New clsDreamExternalConnection
        Dim strRtnValue As String
        Dim strMessage As String = ""

        cProDoc = New clsTaltavelDocument With {
            .ConnectString = dl.ConnectString,
            .Company = dl.CompanyCode,
            .DocumentNo = strDocumentNo
        }

        ' Retrieve(False, "") loads the local document. If it fails, a message is shown and the
        ' function keeps its default of False.
        If cProDoc.Retrieve(False, "") Then
            ' It's a confirmed document that we're updating, so have to
            ' edit in Dream as well, and as such the due date can only 
            ' change if the 'original' document has already been posted
            ' out.
            If cProDoc.Status = "P" Then
                ' AccountingDocNum holds 'doctype.number', split at the full stop; the number part
                ' goes through CInt.
                strDreamDocType = ssLeftOfChar(cProDoc.AccountingDocNum, ".")
                intDreamDocNum = CInt(ssRightOfChar(cProDoc.AccountingDocNum, "."))
                strCurrFolder = PE.ssFileServices.ssGetCurrentFolder
                If PE.ssTesting.AllowTestMode Then
                    ' GetDreamPath(False) returns the last matching folder in its scan order
                    ' rather than the first.
                    strDreamPath = GetDreamPath(False)
                Else
                    strDreamPath = GetDreamPath(False)
                End If
                If Not PE.ssFileServices.ssSetCurrentFolder(strDreamPath) Then
                    MessageBox.Show("Sorry, could not set the Dream folder as your current Windows folder!", dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End If

                ' So we're testing and using the production DLL in a test data set, 
                ' or maybe with a different drive/folder configuration but still using 
                ' the same eas name... or we ARE running 'for real' (whether Live or 
                ' old Dream version).
                cDreamExtConn.DreamCompany = dl.CompanyCode
                cDreamExtConn.DreamUserName = dl.UserName
                cDreamExtConn.DreamPassword = dl.Password
                cDreamExtConn.DreamDatabaseName = dl.Database
                cDreamExtConn.DreamServerName = dl.Server
                cDreamExtConn.DreamVersion = dl.DreamVersion
                If cDreamExtConn.ConnectExternal = 0 Then
                    ' First attempt with case of password as stored in Trader.
                    ' Try again with uppercase pwd in case this is old v3 or prior.
                    cDreamExtConn.DreamPassword = UCase(dl.Password)
                    If cDreamExtConn.ConnectExternal = 0 Then
                        MessageBox.Show("Sorry, could not connect to Dream!", dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        cDreamExtConn.DisconnectExternal()
                        Return False
                    End If
                End If

                cDreamExtConn.StartInput()
                cDreamExtConn.SetOptions(True, "", Nothing)
                ' Open, update, validate and post run in this order, and each must succeed. Any
                ' failure shows a message, stops input, disconnects and returns False before the
                ' local due date is touched.
                If Not cDreamExtConn.OpenDocument(strDreamDocType, dl.DefaultTranType, intDreamDocNum, False) Then
                    strMessage = cDreamExtConn.GetVBErrorText
                    MessageBox.Show("Could not open the document in Dream:" & vbCrLf & strMessage, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return False
                End If
                If Not cDreamExtConn.UpdateDocument(dtNewDueDate) Then
                    strMessage = cDreamExtConn.GetVBErrorText
                    MessageBox.Show("Could not update the document in Dream:" & vbCrLf & strMessage, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return False
                End If
                ' Here a validation error is shown to the user rather than written to a log.
                strRtnValue = cDreamExtConn.Validate()
                If strRtnValue <> "" Then
                    MessageBox.Show("Posting failed with validation error:" & vbCrLf & strRtnValue & ".", dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    strMessage = cDreamExtConn.GetVBErrorText
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return False
                End If
                ' Post it
                strRtnValue = cDreamExtConn.Post
                If strRtnValue = "" Then
                    MessageBox.Show("Posting failed.", dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                    strMessage = cDreamExtConn.GetVBErrorText
                    cDreamExtConn.StopInput()
                    cDreamExtConn.DisconnectExternal()
                    Return False
                End If

                ' After a successful repost the result is that of the local save below.
                ChangeDreamDocument = True
                '-------------------
                ' Carry on and process the current document's header
                cDreamExtConn.StopInput()
                cDreamExtConn.DisconnectExternal()
                PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
                If strMessage <> "" Then
                    strLogEntry = Format(Date.Today, "dd/MM/yy") & " *** Error updating document " & strDocumentNo
                    strLogEntry &= vbCrLf & "         --- Dream error was: " & strMessage
                    ssLogFiles.AddToFile(strLogToFile, strLogEntry)
                End If
            End If
            '---------
            ' Have changed the header due date, so:
            cProDoc.DueDate = dtNewDueDate
            ' The local due date is saved for every retrieved document, posted or not, and the
            ' Save result replaces the True set after a repost.
            ChangeDreamDocument = cProDoc.Save
            If Not ChangeDreamDocument Then
                MessageBox.Show("Sorry, could not save the original document!", dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        Else
            MessageBox.Show("Sorry, could not retrieve the original document to alter!", dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If
        cProDoc = Nothing
    End Function

    ''' <summary>
    ''' For each nominal in the given ledger, tries to allocate the account's details in one step,
    ''' then returns a count of attempts, successes and failures. blnSuccess becomes True once the
    ''' loop finishes, even if every attempt failed. Only an exception leaves it False, and the
    ''' exception message is returned instead.
    ''' </summary>
    Public Shared Function CreateAllocationByQuery(ByRef blnSuccess As Boolean,
                                                   dl As clsDatabaseLogon,
                                                   strledger As String,
                                                   strAccount As String,
                                                   Optional strDocType As String = "") As String
        '==================================================================================================
        ' Purpose: Create allocation and checks that query returned only one
        ' document is srcoll through result of allocation query
        ' then check balance is zero if zero run post else report back to user.
        '==================================================================================================
        '
        Dim strReturnMessage As String = "Allocation failed"
        blnSuccess = False
        Dim shtNominal As Int16
        Dim strAllNoms() As String
        Dim strSql As String
        Dim strWhere As String
        Dim cDreamExtConnection As New clsDreamExternalConnection
        Dim shtAllocationsCorrect As Int16 = 0
        Dim shtAllocationsFailed As Int16 = 0
        Dim shtAllocationsAttempted As Int16 = 0

        Dim strCurrFolder = PE.ssFileServices.ssGetCurrentFolder()
        Dim strDreamPath As String
        If PE.ssTesting.AllowTestMode() Then
            strDreamPath = GetDreamPath(False)
        Else
            strDreamPath = GetDreamPath(False)
        End If
        If Not PE.ssFileServices.ssSetCurrentFolder(strDreamPath) Then
            strReturnMessage &= " - could not find Dream program folder!"
            Return strReturnMessage
        End If

        cDreamExtConnection.DreamCompany = dl.CompanyCode
        cDreamExtConnection.DreamUserName = dl.UserName
        cDreamExtConnection.DreamPassword = dl.Password
        cDreamExtConnection.DreamDatabaseName = dl.Database
        cDreamExtConnection.DreamServerName = dl.Server
        cDreamExtConnection.DreamVersion = dl.DreamVersion
        If cDreamExtConnection.ConnectExternal = 0 Then
            ' First attempt with case of password as stored in Trader.
            ' Try again with uppercase pwd in case this is old v3 or prior.
            cDreamExtConnection.DreamPassword = UCase(dl.Password)
            If cDreamExtConnection.ConnectExternal = 0 Then
                strReturnMessage &= " - could not connect to Dream!"
                cDreamExtConnection.DisconnectExternal()
                Return strReturnMessage
            End If
        End If

        Try
            ' The nominals to scan come from GetNominalsForLedger. If it returns Nothing,
            ' GetUpperBound throws and the Catch reports the error.
            strAllNoms = clsTaltavelLookups.GetNominalsForLedger(dl, strledger)

            ' shtNominal is an Int16, so the loop covers upper bounds up to 32767.
            For shtNominal = 0 To strAllNoms.GetUpperBound(0)

                strSql = "SELECT VALUE" & vbCrLf
                strSql &= " FROM SQSDBA.D_DETAILS" & vbCrLf
                strSql &= " WHERE NOMINAL = '" & Replace(strAllNoms(shtNominal), "'", "''") & "'" & vbCrLf
                strSql &= " AND ACCOUNT = '" & Replace(strAccount, "'", "''") & "'" & vbCrLf
                strSql &= " AND COMPANYCODE = '" & Replace(dl.CompanyCode, "'", "''") & "'" & vbCrLf
                ' Details with status 'P' are left out, and an optional doctype narrows the set
                ' further. strWhere is rebuilt for the balance query and then passed to
                ' CreateAllocation, so all three calls see the same rows.
                strWhere = " AND DETAILSTATUS <> 'P'"
                If strDocType <> "" Then
                    strWhere &= " AND DOCTYPE = '" & Replace(strDocType, "'", "''") & "'" & vbCrLf
                End If
                ' A nominal counts as attempted only when CountItemsToAllocate finds rows. It
                ' counts as a failure when CheckAllocationByQueryBalance does not return 0,
                ' StartAllocation does not return above 0, or CreateAllocation returns False. For
                ' example, three nominals with rows, one with a non-zero balance, give Attempted
                ' 3, Successes 2, Failures 1 if the other two allocate.
                If cDreamExtConnection.CountItemsToAllocate(dl.ConnectString, strSql & strWhere) > 0 Then
                    shtAllocationsAttempted += 1
                    ' The balance is the sum of UNALLOCATED rounded to two places, with an empty
                    ' set read as 0, returned together with the row count.
                    strSql = "SELECT ROUND(ISNULL(SUM(UNALLOCATED),0),2)," & vbCrLf
                    strSql &= " COUNT(*)" & vbCrLf
                    strSql &= " FROM SQSDBA.D_DETAILS" & vbCrLf
                    strSql &= " WHERE NOMINAL = '" & Replace(strAllNoms(shtNominal), "'", "''") & "'" & vbCrLf
                    strSql &= " AND ACCOUNT = '" & Replace(strAccount, "'", "''") & "'" & vbCrLf
                    strSql &= " AND COMPANYCODE = '" & Replace(dl.CompanyCode, "'", "''") & "'" & vbCrLf
                    strWhere = " AND DETAILSTATUS <> 'P'"
                    If strDocType <> "" Then
                        strWhere &= " AND DOCTYPE = '" & Replace(strDocType, "'", "''") & "'" & vbCrLf
                    End If

                    If cDreamExtConnection.CheckAllocationByQueryBalance(dl.ConnectString, strSql & strWhere) = 0 Then
                        If cDreamExtConnection.StartAllocation > 0 Then
                            If cDreamExtConnection.CreateAllocation(strAllNoms(shtNominal), strAccount, strWhere) Then
                                shtAllocationsCorrect += 1
                            Else
                                shtAllocationsFailed += 1
                            End If
                            cDreamExtConnection.CloseAllocation()
                        Else
                            shtAllocationsFailed += 1
                        End If
                    Else
                        shtAllocationsFailed += 1
                    End If
                End If
            Next
            ' The summary replaces the initial failure text.
            strReturnMessage = "Allocations created as follows for ledger '" & strledger & "' and account '" & strAccount & "':" & vbCrLf & vbCrLf
            strReturnMessage &= "Attempted: " & CStr(shtAllocationsAttempted) & vbCrLf
            strReturnMessage &= "Successes: " & CStr(shtAllocationsCorrect) & vbCrLf
            strReturnMessage &= "Failures: " & CStr(shtAllocationsFailed) & vbCrLf & vbCrLf
            strReturnMessage &= "Please check aged debt display."
            blnSuccess = True
        Catch ex As Exception
            strReturnMessage = "Allocation process failed with error:" & vbCrLf
            strReturnMessage &= ex.Message
        End Try
        ' The full stop ends both the summary and the error text before input is stopped, the
        ' connection closed and the folder restored.
        strReturnMessage &= "."
        cDreamExtConnection.StopInput()
        cDreamExtConnection.DisconnectExternal()
        PE.ssFileServices.ssSetCurrentFolder(strCurrFolder)
        Return strReturnMessage
    End Function

#End Region

#Region "Dream Version Options Functions"

    ''' <summary>
    ''' Returns True only when the version number is 300 to 306, a program folder is found,
    ''' DrmExt.dll is present in it if blnAndCheckDLL asks for that, and the folder's version text
    ''' matches the number's. Any exception is swallowed and the result so far is returned.
    ''' </summary>
    Public Shared Function CanUserPostToDream(intVersion As Integer,
                                              blnUseFirstFound As Boolean,
                                              blnAndCheckDLL As Boolean,
                                              strAppTitle As String,
                                              strAppAndVersion As String,
                                              blnSilent As Boolean) As Boolean
        '========================================================================================
        ' Purpose: Tests to see if dream can be posted to on the PC in use
        ' Called By Taltavel InvoiceWorkflow and Junk Eater in a batch run with passed dream
        ' version and path
        '========================================================================================
        '
        Dim blnSupported As Boolean = False
        Dim strDreamPath As String = ""
        Dim strPCDreamVersion As String = "0"
        Dim strDbDreamVersion As String = "0"
        Try

            ' The unsupported-version message is shown even when blnSilent is set; the warnings
            ' after it respect blnSilent.
            Select Case intVersion
                Case 300
                    blnSupported = True
                Case 301
                    blnSupported = True
                Case 302
                    blnSupported = True
                Case 303
                    blnSupported = True
                Case 304
                    blnSupported = True
                Case 305
                    blnSupported = True
                Case 306
                    blnSupported = True
                Case Else
                    MessageBox.Show("Sorry, but " & strAppTitle & " can't yet use Dream version " & GetDreamVersionStringFromNumber(intVersion) & ".", strAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Information)
                    Return False
            End Select

            ' Check also for Dream program
            If blnSupported Then
                strDreamPath = clsDreamExtDLLPosting.GetDreamPath(blnUseFirstFound)
                If strDreamPath = "" Then
                    If Not blnSilent Then MessageBox.Show("Dream was not found on this PC, so you won't be able to use any part of " & strAppTitle & vbCrLf & " which posts documents to Dream (or cancels Dream documents).", strAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
                Else
                    ' Found the program. Do we need to check for the Dream External DLL?
                    If blnAndCheckDLL Then
                        ' The DLL is looked for directly inside the program folder that
                        ' GetDreamPath returned.
                        If Not ssFileExists(strDreamPath & "\DrmExt.dll") Then
                            If Not blnSilent Then MessageBox.Show("The Dream External DLL was not found on this PC, so you won't be able to use any part of " & strAppTitle & vbCrLf & " which posts documents to Dream (or cancels Dream documents).", strAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                            Return False
                        End If
                    End If
                End If
            End If


            ' Get and compare Dream versions
            strPCDreamVersion = clsDreamExtDLLPosting.GetDreamVersionStringFromPath(strDreamPath)
            strDbDreamVersion = clsDreamExtDLLPosting.GetDreamVersionStringFromNumber(intVersion)
            ' Both versions are compared as text. 305 becomes '3.5' through
            ' GetDreamVersionStringFromNumber, and a folder ending 'Dream 3.5' also gives '3.5',
            ' so they match. A plain Program folder reads as '2.7' and matches none of the
            ' supported numbers.
            If strPCDreamVersion <> strDbDreamVersion Then
                If Not blnSilent Then MessageBox.Show("Your Dream program is version " & strPCDreamVersion & "," & vbCrLf & "but your database is version " & strDbDreamVersion & "...!" & vbCrLf & "Please seek some advice about this.", strAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                blnSupported = False
            End If
        Catch ex As Exception

        End Try
        Return blnSupported
    End Function

    ''' <summary>
    ''' Scans a fixed list of install folders. It returns the first existing one when
    ''' blnReturnFirstFound is True, otherwise the last one found in scan order; an empty string
    ''' means none exists. Passes 1 to 6 scan drive C, and passes 7 to 12 scan drive D only when
    ''' nothing was found on C.
    ''' </summary>
    Public Shared Function GetDreamPath(blnReturnFirstFound As Boolean) As String
        '==================================================================================================
        ' Purpose: Look for dream installations with known variations of naming
        ' called by all PX routines using dream 
        '==================================================================================================
        '
        Dim shtLoop1 As Integer
        Dim shtLoop2 As Integer
        Dim strTempPath As String = ""
        Dim strDrive As String = "C"
        Dim strExtend As String = ""
        Dim strFullPath As String = ""
        Dim shtMaxAttempts As Integer = 6

        For shtLoop1 = 1 To 12
            ' strTempPath can only be non-empty here when a C folder existed and
            ' blnReturnFirstFound was False, because the True case has already returned.
            If shtLoop1 > 6 Then
                If strTempPath <> "" Then
                    Exit For
                Else
                    strDrive = "D"
                End If
            End If

            ' Each pass picks one of six base folders: Program Files or Program Files (x86) under
            ' each of three vendor folder names. Pass n+6 repeats pass n on drive D.
            Select Case shtLoop1
                Case 1, 7
                    strExtend = strDrive & ":\Program Files\Squaresum\Dream"
                Case 2, 8
                    strExtend = strDrive & ":\Program Files (x86)\Squaresum\Dream"
                Case 3, 9
                    strExtend = strDrive & ":\Program Files\CODA Plc\Dream"
                Case 4, 10
                    strExtend = strDrive & ":\Program Files (x86)\CODA Plc\Dream"
                Case 5, 11
                    strExtend = strDrive & ":\Program Files\Unit4\Dream"
                Case 6, 12
                    strExtend = strDrive & ":\Program Files (x86)\Unit4\Dream"
            End Select

            ' Under each base folder the candidates are, in order, '\Program', then ' 2.8' to '
            ' 2.12', then ' 3.0' to ' 3.4', then '3.5' and '3.6', each appended to the base path.
            ' shtMaxAttempts sets 3.6 as the last one tried.
            strFullPath = strExtend & "\Program"
            If ssFolderExists(strFullPath) Then
                strTempPath = strFullPath
                If blnReturnFirstFound Then
                    Return strFullPath
                End If
            End If

            For shtLoop2 = 8 To 12
                strFullPath = strExtend & " 2." & shtLoop2.ToString
                If ssFolderExists(strFullPath) Then
                    strTempPath = strFullPath
                    If blnReturnFirstFound Then
                        Return strFullPath
                    End If
                End If
            Next shtLoop2

            ' From 3.5 on, the version is joined with no space, so the candidate is the base path
            ' plus '3.5' rather than plus ' 3.5'.
            For shtLoop2 = 0 To shtMaxAttempts
                If shtLoop2 > 4 Then
                    strFullPath = strExtend & "3." & shtLoop2.ToString
                Else
                    strFullPath = strExtend & " 3." & shtLoop2.ToString
                End If
                If ssFolderExists(strFullPath) Then
                    strTempPath = strFullPath
                    If blnReturnFirstFound Then
                        Return strFullPath
                    End If
                End If
            Next shtLoop2
        Next shtLoop1

        Return strTempPath
    End Function

    ''' <summary>
    ''' The version is the text after "Dream" in the last folder name, with or without a space
    ''' before it. For example, "...\Dream 3.4" gives "3.4" and "...\Dream3.5" gives "3.5". The
    ''' plain "Program" folder, with no version in its name, gives "2.7", and an empty path gives
    ''' "Not Found".
    ''' </summary>
    Public Shared Function GetDreamVersionStringFromPath(strPath As String) As String
        '==================================================================================================
        ' Purpose: Derive installed Dream version from path return message string to say if Dream not installed
        ' called by all PX routines using dream 
        ' Major error if trader 3 and Dream 2.7 installed on path c:\program files
        '==================================================================================================
        '
        Dim strRtnValue As String = ""

        Try
            ' The plain Unit4 "Program" folder has no version after "\Dream", so it is read as
            ' any other path below.
            If strPath.Contains("Unit4") AndAlso Not strPath.EndsWith("\Program") Then
                ' In this branch, the text after the '4' that ssRightOfChar picks has '\Dream'
                ' removed and is trimmed. For a path ending '\Dream 3.5' under that vendor folder,
                ' '\Dream 3.5' becomes '3.5'.
                strRtnValue = ssRightOfChar(strPath, "4")
                strRtnValue = Trim(strRtnValue.Replace("\Dream", ""))
            Else
                ' A Nothing path fails at Contains above, and the Catch leaves the result as "".
                If strPath = "" Then
                    strRtnValue = "Not Found"
                Else
                    ' Only the last folder name is read, with a space put after "Dream" so that
                    ' "Dream3.5" reads as "Dream 3.5". Reversing it makes the first space found
                    ' the last space in the original. The text before it, reversed back, is the
                    ' trailing version.
                    Dim strReversedPath As String = ssReverseString(Mid(strPath, InStrRev(strPath, "\") + 1).Replace("Dream", "Dream "))
                    Dim shtFoundIt As Int16
                    ' For a last folder of 'Dream 3.4', the replace gives 'Dream  3.4', which
                    ' reverses to '4.3  maerD'. The first space is at position 4, so the three
                    ' characters before it, '4.3', reverse back to '3.4'.
                    shtFoundIt = InStr(strReversedPath, " ")
                    If shtFoundIt = 0 Then
                        strRtnValue = "2.7"
                    Else
                        shtFoundIt -= 1
                        strReversedPath = Left(strReversedPath, shtFoundIt)
                        strReversedPath = ssReverseString(strReversedPath)
                        strRtnValue = strReversedPath
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
        Return strRtnValue
    End Function

    ''' <summary>
    ''' Turns the version text into a number for callers that compare versions numerically. Any
    ''' failure, including the 'Not Found' text, is caught and gives 0.
    ''' </summary>
    Public Shared Function GetDreamVersionNumberFromPath(strPath As String) As Integer
        '==================================================================================================
        ' Purpose: Derive installed Dream version numberfrom path return message string to say if Dream not installed
        ' called by all PX routines using dream 'intDLLNum</returns> for packing DLL
        ' Major error if trader 3 and Dream 2.7 installed on path c:\program files
        '==================================================================================================
        '
        Dim intRtnNum As Integer = 0
        Dim strRtnValue As String
        Dim strRtnNum As String

        Try
            strRtnValue = clsDreamExtDLLPosting.GetDreamVersionStringFromPath(strPath)
            ' Each full stop becomes '0': '3.5' gives 305 and '2.7' gives 207, while 'Not Found'
            ' fails CInt.
            strRtnNum = Replace(strRtnValue, ".", "0")
            intRtnNum = CInt(strRtnNum)
        Catch ex As Exception

        End Try
        Return intRtnNum
    End Function

    ''' <summary>
    ''' Turns a stored version number, passed as text, into the dotted form, for example 305 into
    ''' '3.5'. If anything fails, the Catch keeps the input text unchanged.
    ''' </summary>
    Public Shared Function GetDreamVersionStringFromNumber(intVer As String) As String
        '==================================================================================================
        ' Purpose: Convert installed Dream version numberfrom path to format used by clients in interaction with IT
        '==================================================================================================
        '
        Dim strRtnValue As String = ""
        Dim strVer As String = CStr(intVer)
        strRtnValue = strVer
        Try
            ' Get all version nums down to actual build used in SQsum.
            strVer = Replace(strVer, "0", "")
            ' After every '0' is removed, a full stop goes after the first remaining digit. 305
            ' gives '35', then '3.5'. 300 gives '3', then '3.', then '3.0'.
            strRtnValue = Left(strVer, 1) & "." & Mid(strVer, 2)
            If Right(strRtnValue, 1) = "." Then strRtnValue &= "0"
        Catch ex As Exception

        End Try
        Return strRtnValue
    End Function

    ''' <summary>
    ''' Returns True at once for user groups SQSDBA, PSFADMIN and SUDD_ADM, without touching the
    ''' database. Otherwise it follows the local document's ACCOUNTING_DOC_NUM to the ledger
    ''' document (matched against DOCTYPE + '.' + DOCNUM), takes that document's year and period,
    ''' and reads SQSACCESS for that period. Only a single row whose value is 0 gives True; no row,
    ''' several rows, or an error give False.
    ''' </summary>
    Public Shared Function PeriodSecurityIsZero(dl As clsDatabaseLogon,
                                                strDocumentNBo As String) As Boolean
        '--------------------------------------------------------------------------------------------
        ' Purpose: Get M_Period.SWSACCESS (period blocker) for the document being processed if SQSDBA
        '--------------------------------------------------------------------------------------------

        Dim blnOk As Boolean = False
        Select Case dl.UserGroup
            Case "SQSDBA", "PSFADMIN", "SUDD_ADM"
                Return True
        End Select

        Dim cn As New SqlClient.SqlConnection()
        cn.ConnectionString = dl.ConnectString
        ' Opening the connection happens outside the Try, so a connection failure reaches the
        ' caller instead of returning False.
        cn.Open()

        Dim strSql As String

        Try
            ' Get the security for the period
            strSql = "SELECT SQSACCESS" & vbCrLf
            strSql &= " FROM SQSDBA.M_PERIOD " & vbCrLf
            strSql &= " WHERE YEARCODE + PERIOD" & vbCrLf
            strSql &= " = (SELECT YEARCODE + PERIOD" & vbCrLf
            strSql &= " FROM SQSDBA.M_DOCUMENT" & vbCrLf
            strSql &= " WHERE DOCTYPE + '.' + CAST(DOCNUM AS VARCHAR)" & vbCrLf
            strSql &= " = (SELECT ACCOUNTING_DOC_NUM" & vbCrLf
            strSql &= " FROM DSDBA.DOCUMENTS" & vbCrLf
            strSql &= " WHERE COMPANY = @Company" & vbCrLf
            strSql &= " AND DOCUMENT_NO = @DocumentNo))"

            Dim sqlComm As New SqlClient.SqlCommand(strSql, cn)
            sqlComm.Parameters.AddWithValue("@Company", dl.CompanyCode)
            ' A Nothing document number is sent as an empty string rather than as a null parameter
            ' value.
            sqlComm.Parameters.AddWithValue("@DocumentNo", If(strDocumentNBo, ""))
            Dim adLookup As New SqlClient.SqlDataAdapter

            Dim dtsLookup As New DataSet("dsLookup")
            adLookup.SelectCommand = sqlComm
            adLookup.Fill(dtsLookup, "Lookup")

            ' The first column is compared with late binding, and any error in the lookup is
            ' swallowed by the Catch, which leaves blnOk False.
            If dtsLookup.Tables(0).Rows.Count = 1 Then
                Dim drwLookup As DataRow = dtsLookup.Tables(0).Rows(0)
                If drwLookup(0) = 0 Then blnOk = True
            End If
            adLookup = Nothing
            dtsLookup = Nothing
        Catch ex As Exception

        End Try

        cn.Close()
        Return blnOk
    End Function

#End Region

End Class
