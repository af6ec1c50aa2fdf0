' Holds one user's option values in memory and moves them to and from an "Options" settings
' section through ssGetSetting and ssSaveSetting. The clsDatabaseLogon given to the constructor
' supplies three things: the program name that roots every key, the company code that keys the
' skin setting, and the licence company name that picks some defaults. Callers construct the
' object, call LoadFromRegistry, read or change values through the properties, then call
' SaveToRegistry. The properties only touch the fields, so a change reaches storage only at the
' save. Until the load runs, each field holds its type's default value.
Imports FenbeNix.Net

Public Class clsFenbeNixUserOptions

    ''' <summary>
    ''' Logon shared by the load and the save. Both methods dereference it on their first line, so
    ''' it must be set before either is called.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' Text code for the toolbar position, defaulting to "L" on load.
    ''' </summary>
    Private mstrToolstripPos As String
    ''' <summary>
    ''' Yes/no flag kept as text, defaulting to "Y", rather than as a Boolean.
    ''' </summary>
    Private mstrShowScreenTips As String
    Private mblnForce1024x768 As Boolean
    Private mblnItemTreeUsesDescriptions As Boolean
    Private mblnUseDocRefOnVD As Boolean
    ''' <summary>
    ''' Tree sort choice, defaulting to 2. It is read back through implicit conversion, so the
    ''' stored value must be numeric text.
    ''' </summary>
    Private mintTreeSort As Integer
    Private mblnUseAutoComplete As Boolean
    Private mstrSaveLocXMLHTML As String
    Private mstrExportLogFile As String
    Private mstrMyEmail As String
    Private mstrRef1Alias As String
    Private mblnDefaultSubLocsToNone As Boolean
    Private mblnUseFirstSubLoc As Boolean
    Private mblnIssuePosBals As Boolean
    Private mblnAlwaysAuthST As Boolean
    Private mblnAccountComboIsDDL As Boolean
    Private mshtReportDefault As Short
    Private mstrMyDepartment As String
    Private mstrMyDivision As String
    Private mstrMyLocation As String
    Private mstrMySublocation As String
    Private mblnAlwaysUseNewWorkbookOnDump As Boolean
    ''' <summary>
    ''' Loaded from and saved to a key that embeds the company code, so each company keeps its own
    ''' value.
    ''' </summary>
    Private mshtCompanySkinID As Short
    Private mstrBudgetDataLocation As String
    Private mblnEnableMobileStock As Boolean
    Private mstrUDIShowHiddenAsHidden As String
    Private mstrShowSetItemVAT As String
    ''' <summary>
    ''' Rate held as text, not as a number. Nothing in this class parses it.
    ''' </summary>
    Private mstrSetItemVATRate As String
    Private mstrSecondaryBatchName As String
    ''' <summary>
    ''' Persisted under the key "Delivery On Copied Orders", not under a key matching the field
    ''' name.
    ''' </summary>
    Private mintLeadTimeOnCopiedOrders As Integer
    Private mblnShowBarcode As Boolean
    ''' <summary>
    ''' Declared Integer, but the load converts it with Convert.ToInt16, so only values in the Short
    ''' range survive a save and reload.
    ''' </summary>
    Private mintAgeingSummary As Integer

    Private mstrMainFormIconSize As String
    Private mintDPsOnMass As String
    Private mstrSendOutlookMailVia As String
    Private mblnEnableElectronicTrading As Boolean
    Private mblnUseQuantityAndPriceAsEntered As Boolean
    Private mintDisplayDPs As Integer
    Private mblnShowACinAccountCombos As Boolean
    Private mblnUseBartender As Boolean
    Private mblnKeepOpenOM As Boolean
    Private mblnKeepOpenIM As Boolean
    Private mblnSuppressRefreshVD As Boolean
    Private mblnSuppressSavedMessages As Boolean
    ''' <summary>
    ''' These four settings are read and written together near the end of each method. Version
    ''' defaults to 0, save format to -1, and the other two to empty text.
    ''' </summary>
    Private mintOfficeVersion As Integer
    Private mstrFileOpenOptions As String
    Private mintSaveFormat As Integer
    Private mstrSuffix As String

    ''' <summary>
    ''' Only keeps the logon reference and reads no settings. Every option stays at its type default
    ''' until LoadFromRegistry runs.
    ''' </summary>
    Sub New(dl As clsDatabaseLogon)

        mdl = dl

    End Sub
    ''' <summary>
    ''' Overwrites every field from storage, using the supplied default whenever a key is absent.
    ''' Calling it again therefore discards any property changes not yet saved. Some defaults come
    ''' from company-wide globals or from the licence company name, so a user with no stored value
    ''' inherits them. A user with a stored value keeps their own. The method can also write: the
    ''' e-mail rewrite near the end saves straight back to storage.
    ''' </summary>
    Public Sub LoadFromRegistry()

        ' Arguments are program root, section, key, then the default returned when the key is
        ' missing. Text codes such as "L" are stored and returned as-is.
        mstrToolstripPos = ssGetSetting(mdl.LogonProgram, "Options", "Toolbar Dock", "L")
        mstrShowScreenTips = ssGetSetting(mdl.LogonProgram, "Options", "Screen Tips", "Y")
        ' No Convert call here, so the result goes to Boolean by implicit conversion. The default
        ' is the company global, so the company setting applies until the user saves their own.
        mblnForce1024x768 = ssGetSetting(mdl.LogonProgram, "Options", "Force 1024x768", clsFenbeNixCommonGlobals.gblnForce1024x768)
        ' Convert.ToBoolean accepts only "True" or "False" text, in any case and with surrounding
        ' spaces. Any other stored text, such as "Y", raises FormatException and stops the rest of
        ' the load.
        mblnItemTreeUsesDescriptions = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Item Tree Descriptions", "False"))
        mblnUseDocRefOnVD = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Use Doc Ref on VD", "True"))
        ' The text default "2" and any stored value are converted implicitly to Integer.
        ' Non-numeric stored text would throw here.
        mintTreeSort = ssGetSetting(mdl.LogonProgram, "Options", "Tree Sort Option", "2")
        mblnUseAutoComplete = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Use Auto Complete", "True"))
        ' Both fields are reset to empty on every load and never read from storage. SaveToRegistry
        ' writes empty text under other key names, so values set through these properties last
        ' only for this object's life.
        mstrSaveLocXMLHTML = ""
        mstrExportLogFile = ""
        mstrMyEmail = ssGetSetting(mdl.LogonProgram, "Options", "My Email Address", "")
        ' GetDefaultOption is called on every load, even when a stored alias exists. The argument
        ' is evaluated before ssGetSetting runs.
        mstrRef1Alias = ssGetSetting(mdl.LogonProgram, "Options", "Ref1 Alias", clsCompanyDefaults.GetDefaultOption(mdl, "Ref1 Alias"))
        ' Default Subloc To None takes its default from a company-wide global. Use First Subloc
        ' defaults to off, so a new user never gets both enabled.
        mblnDefaultSubLocsToNone = ssGetSetting(mdl.LogonProgram, "Options", "Default Subloc To None", clsFenbeNixCommonGlobals.gblnCompanySetSubLocToNone)
        mblnUseFirstSubLoc = ssGetSetting(mdl.LogonProgram, "Options", "Use First Subloc", False)
        ' The default is the Boolean True rather than text. The result still passes through
        ' Convert.ToBoolean, as the neighbouring lines do.
        mblnIssuePosBals = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Restrict Issues to Positive Bals", True))
        mblnAlwaysAuthST = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Always Authorise Stock Docs", clsFenbeNixCommonGlobals.gblnCompanyAlwaysAuthST))
        mblnAccountComboIsDDL = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Account Combo Is DDL", clsFenbeNixCommonGlobals.gblnCompanyAccountComboIsDDL))
        ' Narrowed implicitly to Short, so a stored number outside -32768 to 32767 would overflow.
        mshtReportDefault = ssGetSetting(mdl.LogonProgram, "Options", "Default Report Option", clsFenbeNixCommonGlobals.gshtReportDefault)
        ' "XXXX" is the value a user gets until they save their own. The same holds for the three
        ' lines below.
        mstrMyDepartment = ssGetSetting(mdl.LogonProgram, "Options", "My Department", "XXXX")
        mstrMyDivision = ssGetSetting(mdl.LogonProgram, "Options", "My Division", "XXXX")
        mstrMyLocation = ssGetSetting(mdl.LogonProgram, "Options", "My Location", "XXXX")
        mstrMySublocation = ssGetSetting(mdl.LogonProgram, "Options", "My Sublocation", "XXXX")
        mblnAlwaysUseNewWorkbookOnDump = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Always Use New Workbook On Dump", "True"))
        ' The key embeds the company code. For example, company code "AB" reads "Company Skin -
        ' AB", which keeps skins per company. A missing key gives "0", which converts to skin 0.
        If mdl IsNot Nothing Then mshtCompanySkinID = Convert.ToInt16(ssGetSetting(mdl.LogonProgram, "Options", "Company Skin - " & mdl.CompanyCode, "0"))

        ' The default folder comes from ssFolderMyDocuments(False), evaluated on each load.
        mstrBudgetDataLocation = ssGetSetting(mdl.LogonProgram, "Options", "Budget Data Folder", ssFolderMyDocuments(False))
        ' Stored under "Enable SCM Menu" although the field name differs.
        mblnEnableMobileStock = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Enable SCM Menu", "False"))
        ' Only the default depends on the licence name ("N" for this licence constant, "Y"
        ' otherwise). A stored value wins for every licence.
        If mdl.LicenceDetails.CompanyName = clsLorbetixConstants.LicenceName Then
            mstrUDIShowHiddenAsHidden = ssGetSetting(mdl.LogonProgram, "Options", "UDI Show Hidden", "N")
        Else
            mstrUDIShowHiddenAsHidden = ssGetSetting(mdl.LogonProgram, "Options", "UDI Show Hidden", "Y")
        End If
        mstrShowSetItemVAT = ssGetSetting(mdl.LogonProgram, "Options", "Settlement Item VAT Visible", "Y")
        ' Default "20.0000" is kept as text and not validated. Any parsing happens wherever the
        ' value is used.
        mstrSetItemVATRate = ssGetSetting(mdl.LogonProgram, "Options", "Settlement Item VAT Rate", "20.0000")

        ' Default "Module Number" for one licence constant and "Secondary Batch" for all others. A
        ' stored value overrides both.
        If mdl.LicenceDetails.CompanyName = clsJALTEVIAConstants.LicenceName Then
            mstrSecondaryBatchName = ssGetSetting(mdl.LogonProgram, "Options", "Secondary Batch Name", "Module Number")
        Else
            mstrSecondaryBatchName = ssGetSetting(mdl.LogonProgram, "Options", "Secondary Batch Name", "Secondary Batch")
        End If
        ' Convert.ToInt32 turns the text into the number, with a default of 10. Non-numeric stored
        ' text throws.
        mintLeadTimeOnCopiedOrders = Convert.ToInt32(ssGetSetting(mdl.LogonProgram, "Options", "Delivery On Copied Orders", "10"))

        ' Only the default differs: "True" for this licence constant and "False" otherwise.
        Select Case mdl.LicenceDetails.CompanyName
            Case clsJALTEVIAConstants.LicenceName
                mblnShowBarcode = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Show Barcode", "True"))
            Case Else
                mblnShowBarcode = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Show Barcode", "False"))
        End Select

        ' The only branch is Case Else, so every licence gets the same default of "3".
        Select Case mdl.LicenceDetails.CompanyName
            Case Else
                mintAgeingSummary = Convert.ToInt16(ssGetSetting(mdl.LogonProgram, "Options", "Ageing Summary", "3"))
        End Select

        mstrMainFormIconSize = ssGetSetting(mdl.LogonProgram, "Options", "Main form icon size", "L")
        ' Default 2, converted with Convert.ToInt16 like the other numeric options near here.
        mintDPsOnMass = Convert.ToInt16(ssGetSetting(mdl.LogonProgram, "Options", "DPs on Mass", "2"))
        ' Single-letter mode code with a default of "O". No other letters are checked here.
        mstrSendOutlookMailVia = ssGetSetting(mdl.LogonProgram, "Options", "Send Email Via", "O")
        mblnEnableElectronicTrading = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Enable Electronic Trading", "False"))
        mblnUseQuantityAndPriceAsEntered = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Use Quantity And Price As Entered", "True"))
        mintOfficeVersion = Convert.ToInt16(ssGetSetting(mdl.LogonProgram, "Options", "Excel Version", "0"))
        mstrFileOpenOptions = ssGetSetting(mdl.LogonProgram, "Options", "Excel File Options", "")
        ' A missing key yields -1, which SaveToRegistry writes back as text.
        mintSaveFormat = Convert.ToInt16(ssGetSetting(mdl.LogonProgram, "Options", "Excel File Format", "-1"))
        mstrSuffix = ssGetSetting(mdl.LogonProgram, "Options", "Excel File Suffix", "")

        ' Addresses on either of the two older domains move to the current domain. The match
        ' ignores case, and so do the replacements.
        If mstrMyEmail.ToUpper.Contains("@EPLR.CO.UK") Then
            mstrMyEmail = Replace(mstrMyEmail, "@EPLR.CO.UK", "@renvodex.co.uk", 1, -1, CompareMethod.Text)
            ssSaveSetting(mdl.LogonProgram, "Options", "My Email Address", mstrMyEmail)
        End If

        If mstrMyEmail.ToUpper.Contains("@BRIBEZA.CO.UK") Then
            mstrMyEmail = Replace(mstrMyEmail, "@BRIBEZA.CO.UK", "@renvodex.co.uk", 1, -1, CompareMethod.Text)
            ssSaveSetting(mdl.LogonProgram, "Options", "My Email Address", mstrMyEmail)
        End If

        ' Stored under "Purchase Document DPs", with a default of 2.
        mintDisplayDPs = Convert.ToInt16(ssGetSetting(mdl.LogonProgram, "Options", "Purchase Document DPs", "2"))
        Select Case mdl.LicenceDetails.CompanyName
            ' This licence name is written inline rather than through a constant. Only an exact
            ' match gets the default "True".
            Case "Lorbetix Cable Glands Ltd"
                mblnShowACinAccountCombos = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Show AC in Account Combos", "True"))
            Case Else
                mblnShowACinAccountCombos = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Show AC in Account Combos", "False"))
        End Select

        ' These three flags all default to False and are read back with Convert.ToBoolean.
        mblnUseBartender = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Use Bartender", "False"))
        mblnKeepOpenOM = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Keep Open OM", "False"))
        mblnKeepOpenIM = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Keep Open IM", "False"))

        ' Both default to False. SaveToRegistry writes them with ToString, which yields "True" or
        ' "False" text that Convert.ToBoolean reads back.
        mblnSuppressRefreshVD = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Suppress Refresh VD", "False"))
        mblnSuppressSavedMessages = Convert.ToBoolean(ssGetSetting(mdl.LogonProgram, "Options", "Suppress Save Messages", "False"))
    End Sub
    ''' <summary>
    ''' Writes each field under the same key LoadFromRegistry reads, so a save followed by a load
    ''' returns the same values. There are two exceptions: the XML/HTML and log keys are always
    ''' written empty, and "Last Skin" is written here but never loaded. Nothing is validated before
    ''' writing.
    ''' </summary>
    Public Sub SaveToRegistry()

        ssSaveSetting(mdl.LogonProgram, "Options", "Toolbar Dock", mstrToolstripPos)
        ssSaveSetting(mdl.LogonProgram, "Options", "Screen Tips", mstrShowScreenTips)
        ssSaveSetting(mdl.LogonProgram, "Options", "Force 1024x768", mblnForce1024x768)
        ssSaveSetting(mdl.LogonProgram, "Options", "Item Tree Descriptions", mblnItemTreeUsesDescriptions)
        ssSaveSetting(mdl.LogonProgram, "Options", "Use Doc Ref on VD", mblnUseDocRefOnVD)
        ' Written as text so that the implicit conversion on load reads the same number back.
        ssSaveSetting(mdl.LogonProgram, "Options", "Tree Sort Option", mintTreeSort.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Use Auto Complete", mblnUseAutoComplete)
        ' Always empty, whatever the properties hold, and under key names the load does not read.
        ssSaveSetting(mdl.LogonProgram, "Options", "XML/HTML Save Loc", "")
        ssSaveSetting(mdl.LogonProgram, "Options", "Output Log File", "")
        ssSaveSetting(mdl.LogonProgram, "Options", "My Email Address", mstrMyEmail)
        ssSaveSetting(mdl.LogonProgram, "Options", "Ref1 Alias", mstrRef1Alias)
        ssSaveSetting(mdl.LogonProgram, "Options", "Default Subloc To None", mblnDefaultSubLocsToNone)
        ssSaveSetting(mdl.LogonProgram, "Options", "Use First Subloc", mblnUseFirstSubLoc)
        ssSaveSetting(mdl.LogonProgram, "Options", "Restrict Issues to Positive Bals", mblnIssuePosBals)
        ssSaveSetting(mdl.LogonProgram, "Options", "Always Authorise Stock Docs", mblnAlwaysAuthST)
        ssSaveSetting(mdl.LogonProgram, "Options", "Account Combo Is DDL", mblnAccountComboIsDDL)
        ssSaveSetting(mdl.LogonProgram, "Options", "Default Report Option", mshtReportDefault)
        ssSaveSetting(mdl.LogonProgram, "Options", "My Department", mstrMyDepartment)
        ssSaveSetting(mdl.LogonProgram, "Options", "My Division", mstrMyDivision)
        ssSaveSetting(mdl.LogonProgram, "Options", "My Location", mstrMyLocation)
        ssSaveSetting(mdl.LogonProgram, "Options", "My Sublocation", mstrMySublocation)
        ssSaveSetting(mdl.LogonProgram, "Options", "Always Use New Workbook On Dump", mblnAlwaysUseNewWorkbookOnDump)
        ' The per-company skin key is written only when a logon is present. The next line writes
        ' the same ID to "Last Skin" on every call.
        If mdl IsNot Nothing Then ssSaveSetting(mdl.LogonProgram, "Options", "Company Skin - " & mdl.CompanyCode, mshtCompanySkinID.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Last Skin", mshtCompanySkinID.ToString)

        ssSaveSetting(mdl.LogonProgram, "Options", "Budget Data Folder", mstrBudgetDataLocation)
        ssSaveSetting(mdl.LogonProgram, "Options", "Enable SCM Menu", mblnEnableMobileStock)
        ' The current value is written even when it came only from a licence-dependent default.
        ' After the first save it becomes a stored value, and it no longer follows that default if
        ' the licence changes. The same applies to the batch name, barcode and account-combo flags
        ' below.
        ssSaveSetting(mdl.LogonProgram, "Options", "UDI Show Hidden", mstrUDIShowHiddenAsHidden)
        ssSaveSetting(mdl.LogonProgram, "Options", "Settlement Item VAT Visible", mstrShowSetItemVAT)
        ssSaveSetting(mdl.LogonProgram, "Options", "Settlement Item VAT Rate", mstrSetItemVATRate)

        ssSaveSetting(mdl.LogonProgram, "Options", "Secondary Batch Name", mstrSecondaryBatchName)
        ' Passed as an Integer. The load reads it back with Convert.ToInt32.
        ssSaveSetting(mdl.LogonProgram, "Options", "Delivery On Copied Orders", mintLeadTimeOnCopiedOrders)
        ssSaveSetting(mdl.LogonProgram, "Options", "Show Barcode", mblnShowBarcode)
        ' The load reads this back with Convert.ToInt16, so keep the value within the Short range.
        ssSaveSetting(mdl.LogonProgram, "Options", "Ageing Summary", mintAgeingSummary)

        ssSaveSetting(mdl.LogonProgram, "Options", "Main form icon size", mstrMainFormIconSize)
        ssSaveSetting(mdl.LogonProgram, "Options", "DPs on Mass", mintDPsOnMass)
        ssSaveSetting(mdl.LogonProgram, "Options", "Send Email Via", mstrSendOutlookMailVia)
        ssSaveSetting(mdl.LogonProgram, "Options", "Enable Electronic Trading", mblnEnableElectronicTrading)
        ssSaveSetting(mdl.LogonProgram, "Options", "Use Quantity And Price As Entered", mblnUseQuantityAndPriceAsEntered)
        ' These four settings pair with the last four reads in the load. Only the save format is
        ' converted with ToString first.
        ssSaveSetting(mdl.LogonProgram, "Options", "Excel Version", mintOfficeVersion)
        ssSaveSetting(mdl.LogonProgram, "Options", "Excel File Options", mstrFileOpenOptions)
        ssSaveSetting(mdl.LogonProgram, "Options", "Excel File Format", mintSaveFormat.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Excel File Suffix", mstrSuffix)

        ' From here on, each value is written with ToString. Booleans become "True" or "False"
        ' text, which the Convert.ToBoolean calls in the load accept.
        ssSaveSetting(mdl.LogonProgram, "Options", "Purchase Document DPs", mintDisplayDPs.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Show AC in Account Combos", mblnShowACinAccountCombos.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Use Bartender", mblnUseBartender.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Keep Open OM", mblnKeepOpenOM.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Keep Open IM", mblnKeepOpenIM.ToString)

        ssSaveSetting(mdl.LogonProgram, "Options", "Suppress Refresh VD", mblnSuppressRefreshVD.ToString)
        ssSaveSetting(mdl.LogonProgram, "Options", "Suppress Save Messages", mblnSuppressSavedMessages.ToString)

    End Sub

    ''' <summary>
    ''' Text code for the toolbar position, such as the "L" default. It is not validated here.
    ''' </summary>
    Public Property ToolstripPos As String
        Get
            Return mstrToolstripPos
        End Get
        Set(value As String)
            mstrToolstripPos = value
        End Set
    End Property
    ''' <summary>
    ''' "Y"/"N"-style text flag, not a Boolean.
    ''' </summary>
    Public Property ShowScreenTips As String
        Get
            Return mstrShowScreenTips
        End Get
        Set(value As String)
            mstrShowScreenTips = value
        End Set
    End Property
    Public Property Force1024x768 As Boolean
        Get
            Return mblnForce1024x768
        End Get
        Set(value As Boolean)
            mblnForce1024x768 = value
        End Set
    End Property
    Public Property ItemTreeUsesDescriptions As Boolean
        Get
            Return mblnItemTreeUsesDescriptions
        End Get
        Set(value As Boolean)
            mblnItemTreeUsesDescriptions = value
        End Set
    End Property
    Public Property UseDocRefOnVD As Boolean
        Get
            Return mblnUseDocRefOnVD
        End Get
        Set(value As Boolean)
            mblnUseDocRefOnVD = value
        End Set
    End Property
    Public Property TreeSort As Integer
        Get
            Return mintTreeSort
        End Get
        Set(value As Integer)
            mintTreeSort = value
        End Set
    End Property
    Public Property UseAutoComplete As Boolean
        Get
            Return mblnUseAutoComplete
        End Get
        Set(value As Boolean)
            mblnUseAutoComplete = value
        End Set
    End Property
    ''' <summary>
    ''' Kept only in memory. The load resets it to empty and the save never writes it.
    ''' </summary>
    Public Property SaveLocXMLHTML As String
        Get
            Return mstrSaveLocXMLHTML
        End Get
        Set(value As String)
            mstrSaveLocXMLHTML = value
        End Set
    End Property
    ''' <summary>
    ''' Kept only in memory, like SaveLocXMLHTML. The load resets it to empty.
    ''' </summary>
    Public Property ExportLogFile As String
        Get
            Return mstrExportLogFile
        End Get
        Set(value As String)
            mstrExportLogFile = value
        End Set
    End Property
    ''' <summary>
    ''' LoadFromRegistry may have already rewritten and saved this address before a caller reads it.
    ''' </summary>
    Public Property MyEmail As String
        Get
            Return mstrMyEmail
        End Get
        Set(value As String)
            mstrMyEmail = value
        End Set
    End Property
    ''' <summary>
    ''' When the user has no stored value, the load fills this from the company default.
    ''' </summary>
    Public Property Ref1Alias As String
        Get
            Return mstrRef1Alias
        End Get
        Set(value As String)
            mstrRef1Alias = value
        End Set
    End Property
    Public Property DefaultSubLocsToNone As Boolean
        Get
            Return mblnDefaultSubLocsToNone
        End Get
        Set(value As Boolean)
            mblnDefaultSubLocsToNone = value
        End Set
    End Property
    Public Property UseFirstSubLoc As Boolean
        Get
            Return mblnUseFirstSubLoc
        End Get
        Set(value As Boolean)
            mblnUseFirstSubLoc = value
        End Set
    End Property
    Public Property IssuePosBals As Boolean
        Get
            Return mblnIssuePosBals
        End Get
        Set(value As Boolean)
            mblnIssuePosBals = value
        End Set
    End Property
    Public Property AlwaysAuthST As Boolean
        Get
            Return mblnAlwaysAuthST
        End Get
        Set(value As Boolean)
            mblnAlwaysAuthST = value
        End Set
    End Property
    Public Property AccountComboIsDDL As Boolean
        Get
            Return mblnAccountComboIsDDL
        End Get
        Set(value As Boolean)
            mblnAccountComboIsDDL = value
        End Set
    End Property
    ''' <summary>
    ''' Loaded with an implicit Short conversion. The company global gives the default.
    ''' </summary>
    Public Property ReportDefault As Short
        Get
            Return mshtReportDefault
        End Get
        Set(value As Short)
            mshtReportDefault = value
        End Set
    End Property
    ''' <summary>
    ''' "XXXX" means no department was ever saved. The division, location and sublocation properties
    ''' below use the same placeholder.
    ''' </summary>
    Public Property MyDepartment As String
        Get
            Return mstrMyDepartment
        End Get
        Set(value As String)
            mstrMyDepartment = value
        End Set
    End Property
    Public Property MyDivision As String
        Get
            Return mstrMyDivision
        End Get
        Set(value As String)
            mstrMyDivision = value
        End Set
    End Property
    Public Property MyLocation As String
        Get
            Return mstrMyLocation
        End Get
        Set(value As String)
            mstrMyLocation = value
        End Set
    End Property
    Public Property MySublocation As String
        Get
            Return mstrMySublocation
        End Get
        Set(value As String)
            mstrMySublocation = value
        End Set
    End Property
    Public Property AlwaysUseNewWorkbookOnDump As Boolean
        Get
            Return mblnAlwaysUseNewWorkbookOnDump
        End Get
        Set(value As Boolean)
            mblnAlwaysUseNewWorkbookOnDump = value
        End Set
    End Property
    ''' <summary>
    ''' Read and saved under a key that includes the logon's company code.
    ''' </summary>
    Public Property CompanySkinID As Short
        Get
            Return mshtCompanySkinID
        End Get
        Set(value As Short)
            mshtCompanySkinID = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to the folder given by ssFolderMyDocuments(False) when nothing is stored.
    ''' </summary>
    Public Property BudgetDataLocation As String
        Get
            Return mstrBudgetDataLocation
        End Get
        Set(value As String)
            mstrBudgetDataLocation = value
        End Set
    End Property
    Public Property EnableMobileStock As Boolean
        Get
            Return mblnEnableMobileStock
        End Get
        Set(value As Boolean)
            mblnEnableMobileStock = value
        End Set
    End Property
    Public Property UDIShowHiddenAsHidden As String
        Get
            Return mstrUDIShowHiddenAsHidden
        End Get
        Set(value As String)
            mstrUDIShowHiddenAsHidden = value
        End Set
    End Property
    Public Property ShowSetItemVAT As String
        Get
            Return mstrShowSetItemVAT
        End Get
        Set(value As String)
            mstrShowSetItemVAT = value
        End Set
    End Property
    ''' <summary>
    ''' Free text. The load defaults it to "20.0000", and the save writes it unchanged.
    ''' </summary>
    Public Property SetItemVATRate As String
        Get
            Return mstrSetItemVATRate
        End Get
        Set(value As String)
            mstrSetItemVATRate = value
        End Set
    End Property
    ''' <summary>
    ''' Default depends on the licence name until a value is saved.
    ''' </summary>
    Public Property SecondaryBatchName As String
        Get
            Return mstrSecondaryBatchName
        End Get
        Set(value As String)
            mstrSecondaryBatchName = value
        End Set
    End Property
    Public Property LeadTimeOnCopiedOrders As Integer
        Get
            Return mintLeadTimeOnCopiedOrders
        End Get
        Set(value As Integer)
            mintLeadTimeOnCopiedOrders = value
        End Set
    End Property
    Public Property ShowBarcode As Boolean
        Get
            Return mblnShowBarcode
        End Get
        Set(value As Boolean)
            mblnShowBarcode = value
        End Set
    End Property
    ''' <summary>
    ''' Keep within -32768 to 32767, because the next load converts it with Convert.ToInt16.
    ''' </summary>
    Public Property AgeingSummary As Integer
        Get
            Return mintAgeingSummary
        End Get
        Set(value As Integer)
            mintAgeingSummary = value
        End Set
    End Property
    Public Property DPsOnMass As Integer
        Get
            Return mintDPsOnMass
        End Get
        Set(value As Integer)
            mintDPsOnMass = value
        End Set
    End Property

    Public Property OfficeVersion As Integer
        Get
            Return mintOfficeVersion
        End Get
        Set(value As Integer)
            mintOfficeVersion = value
        End Set
    End Property
    Public Property FileOpenOptions As String
        Get
            Return mstrFileOpenOptions
        End Get
        Set(value As String)
            mstrFileOpenOptions = value
        End Set
    End Property

    ''' <summary>
    ''' -1 when nothing is stored. It is saved as text.
    ''' </summary>
    Public Property SaveFormat As Integer
        Get
            Return mintSaveFormat
        End Get
        Set(value As Integer)
            mintSaveFormat = value
        End Set
    End Property

    Public Property Suffix As String
        Get
            Return mstrSuffix
        End Get
        Set(value As String)
            mstrSuffix = value
        End Set
    End Property
    Public Property MainFormIconSize As String
        Get
            Return mstrMainFormIconSize
        End Get
        Set(value As String)
            mstrMainFormIconSize = value
        End Set
    End Property

    ''' <summary>
    ''' Single-letter mode code, defaulting to "O".
    ''' </summary>
    Public Property SendOutlookMailVia As String
        Get
            Return mstrSendOutlookMailVia
        End Get
        Set(value As String)
            mstrSendOutlookMailVia = value
        End Set
    End Property
    Public Property EnableElectronicTrading As Boolean
        Get
            Return mblnEnableElectronicTrading
        End Get
        Set(value As Boolean)
            mblnEnableElectronicTrading = value
        End Set
    End Property
    Public Property UseQuantityAndPriceAsEntered As Boolean
        Get
            Return mblnUseQuantityAndPriceAsEntered
        End Get
        Set(value As Boolean)
            mblnUseQuantityAndPriceAsEntered = value
        End Set
    End Property
    ''' <summary>
    ''' Persisted under "Purchase Document DPs", with a default of 2.
    ''' </summary>
    Public Property DisplayDPs As Integer
        Get
            Return mintDisplayDPs
        End Get
        Set(value As Integer)
            mintDisplayDPs = value
        End Set
    End Property
    ''' <summary>
    ''' Defaults to True for one licence name written inline in the load, and to False for all
    ''' others.
    ''' </summary>
    Public Property ShowACinACcountCombos As Boolean
        Get
            Return mblnShowACinAccountCombos
        End Get
        Set(value As Boolean)
            mblnShowACinAccountCombos = value
        End Set
    End Property
    Public Property UseBartender As Boolean
        Get
            Return mblnUseBartender
        End Get
        Set(value As Boolean)
            mblnUseBartender = value
        End Set
    End Property
    Public Property KeepOpenOM As Boolean
        Get
            Return mblnKeepOpenOM
        End Get
        Set(value As Boolean)
            mblnKeepOpenOM = value
        End Set
    End Property
    Public Property KeepOpenIM As Boolean
        Get
            Return mblnKeepOpenIM
        End Get
        Set(value As Boolean)
            mblnKeepOpenIM = value
        End Set
    End Property
    Public Property SuppressRefreshVD As Boolean
        Get
            Return mblnSuppressRefreshVD
        End Get
        Set(value As Boolean)
            mblnSuppressRefreshVD = value
        End Set
    End Property
    ''' <summary>
    ''' Persisted under "Suppress Save Messages", with a default of False.
    ''' </summary>
    Public Property SuppressSavedMessages As Boolean
        Get
            Return mblnSuppressSavedMessages
        End Get
        Set(value As Boolean)
            mblnSuppressSavedMessages = value
        End Set
    End Property

End Class
