' Holds the settings one posting run needs. They fall into two groups: one stored per user under a
' current-user registry key, and one that callers fill in before each post. The constructor
' prepares the key and loads fixed defaults, GetFromRegistry then overlays the stored group, and
' SaveToRegistry writes that group back under the same value names. Everything else is plain
' properties over private fields with no validation, so callers own every value they assign.
' PostToMELRETIX is never stored and only picks one registry default, so it must be set before
' GetFromRegistry runs.
Imports FenbeNix.Net

''' <summary>
''' Each instance keeps its own in-memory copy of the options. Changes reach the registry only
''' through SaveToRegistry, and another instance sees them only after its own GetFromRegistry call.
''' </summary>
Public Class clsPostingOptions
    ''' <summary>
    ''' This subkey path is passed to every ss registry helper. Changing it leaves values saved
    ''' under the old path behind, so reads get their supplied defaults instead.
    ''' </summary>
    Private mstrMyRegistryKey As String = "Melviza\FenbeNix\Posting"
    ' Posting options
    ' FenbeNix.Net Posting options come from the Options dialog box and they are 
    ' specific to the user and are saved to registry.
    Private mcPXSS As clsPXSystemSettings      'System settings
    ' Local copies
    ' Values required before posting
    Private mblnPostToMELRETIX As Boolean

    ' Values saved to registry
    Private mblnAllowBeforePeriodStart As Boolean
    ''' <summary>
    ''' Neither the constructor nor PopulateDefaults assigns the flags in this block. They stay
    ''' False, and mstrInputSignReversalSource stays Nothing, until GetFromRegistry runs.
    ''' </summary>
    Private mblnAllowAfterPeriodEnd As Boolean
    Private mblnAllowAfterToday As Boolean
    Private mblnAllowBeforeOldDays As Boolean
    Private mblnIgnoreTaxDates As Boolean
    Private mblnAllowClosedPeriods As Boolean
    Private mblnAllowAnyDate As Boolean
    Private mblnSuppressXrefs As Boolean
    Private mblnPostDueDate As Boolean
    Private mblnPostRefs123 As Boolean
    Private mblnPostUFsToHeader As Boolean
    Private mblnPostXREFs As Boolean
    Private mblnPostToFutureAllowed As Boolean
    ''' <summary>
    ''' Stored and read as free text with no check against a known list. Only the default used when
    ''' nothing is stored varies with mblnPostToMELRETIX.
    ''' </summary>
    Private mstrInputSignReversalSource As String

    ' Values required before posting
    Private mblnSummaryPosting As Boolean
    Private mblnCurrenciesEntered As Boolean
    Private mblnSuppressDiscounts As Boolean
    Private mblnSuppressWarnings As Boolean
    Private mblnSuppressLists As Boolean
    Private mblnDateFormat As Boolean
    Private mblnL1PAnyValidDate As Boolean
    Private mblnFailOnMissingMandatoryDAFs As Boolean
    Private mblnComputeCurrencies As Boolean
    Private mstrDocCurrencySourceOption As String
    ''' <summary>
    ''' Held as Integer but read back through Convert.ToInt16. Only values from -32768 to 32767
    ''' survive a save followed by a load.
    ''' </summary>
    Private mintSLLines As Integer
    Private mstrAltHeaderNom As String
    Private mstrAltHeaderAcc As String
    Private mblnReverseChargeVAT As Boolean
    Private mstrAllocateToFinanceDoc As String
    ''' <summary>
    ''' PopulateDefaults never sets this, so it is Nothing until DocumentNo is assigned.
    ''' </summary>
    Private mstrDocumentNo As String
    Private mstrPXDocType As String
    Private mintPXDocNum As Integer
    ''' <summary>
    ''' The Nothing assigned in PopulateDefaults gives Date's default value, DateTime.MinValue, not
    ''' a null. Code testing for "no date" must compare against that value.
    ''' </summary>
    Private mdtPXDocDate As Date
    Private mblnRegularPayment As Boolean
    Private mstrPostToDoctype As String
    Private mstrYearCode As String
    Private mstrPeriod As String
    Private mstrPostFromWhatToUF As String
    ''' <summary>
    ''' Kept separately from the three PostToUF strings below, and no link between them is enforced
    ''' here.
    ''' </summary>
    Private mshtPostToWhichUF As Short
    Private mstrPostToUF1 As String
    Private mstrPostToUF2 As String
    Private mstrPostToUF3 As String
    Private mblnPostUFsToGoods As Boolean
    Private mblnPostUFsFromDocItems As Boolean
    ''' <summary>
    ''' PopulateDefaults leaves this untouched, so it keeps any value set earlier even after a
    ''' reset.
    ''' </summary>
    Private mblnUseFirstDreamFound As Boolean
    Private mblnIncSurcharges As Boolean
    Private mblnPostAsWIP As Boolean
    Private mblnPostHoldSA As Boolean
    Private mblnPostHoldPU As Boolean
    Private mstrDocCurrencyCode As String
    ''' <summary>
    ''' Persisted, unlike most fields in this block, so both PopulateDefaults and GetFromRegistry
    ''' assign it.
    ''' </summary>
    Private mblnIncUFs As Boolean

    ''' <summary>
    ''' Creates the key and applies defaults only. It does not read the registry, so callers must
    ''' call GetFromRegistry themselves, after setting PostToMELRETIX, to load stored choices.
    ''' </summary>
    Public Sub New()
        ' Runs before PopulateDefaults and before any read or write made through this instance.
        Call ssCreateKeyInHKCU(mstrMyRegistryKey)
        Call PopulateDefaults()
    End Sub

    ' Options that should not change
    Public Sub PopulateDefaults()
        ' Initialise values
        mblnSummaryPosting = False
        ' Resets the per-post group plus SLLines, AltHeaderNom, AltHeaderAcc, DocCurrencyCode and
        ' IncUFs. The thirteen stored flags, InputSignReversalSource, DocumentNo,
        ' UseFirstDreamFound and PostToMELRETIX keep what they held. Because five stored values
        ' are reset too, calling this after GetFromRegistry discards those loaded values.
        mblnCurrenciesEntered = True
        mblnSuppressDiscounts = True
        mblnSuppressWarnings = True
        mblnSuppressLists = True
        mblnDateFormat = True
        mblnL1PAnyValidDate = True
        mblnFailOnMissingMandatoryDAFs = True
        mblnComputeCurrencies = False
        mstrDocCurrencySourceOption = "SC"
        ' Keep in step with the SLLines default read in GetFromRegistry, so a user with no stored value sees
        ' the same number either way.
        mintSLLines = 1
        mstrAltHeaderNom = ""
        mstrAltHeaderAcc = ""
        mblnReverseChargeVAT = False
        mstrAllocateToFinanceDoc = ""
        mstrPXDocType = ""
        mintPXDocNum = 0
        ' With every UF target string empty and PostToWhichUF at 0, no UF destination is chosen by
        ' default.
        mdtPXDocDate = Nothing
        mblnRegularPayment = False
        mstrPostToDoctype = ""
        mstrYearCode = ""
        mstrPeriod = ""
        mstrPostFromWhatToUF = ""
        ' Zero here pairs with the three empty PostToUF strings assigned next.
        mshtPostToWhichUF = 0
        mstrPostToUF1 = ""
        mstrPostToUF2 = ""
        mstrPostToUF3 = ""
        mblnPostUFsToGoods = False
        mblnPostUFsFromDocItems = False
        mblnIncSurcharges = False
        mblnPostAsWIP = False
        mblnPostHoldSA = False
        mblnPostHoldPU = False
        ' Same default as the DocCurrencyCode read in GetFromRegistry. Change both together.
        mstrDocCurrencyCode = "GBP"
        mblnIncUFs = False
    End Sub
    ''' <summary>
    ''' Each read passes the subkey, the value name, the text to use when nothing is stored, and
    ''' False. Convert.ToBoolean accepts only "True" or "False" in any letter case, with surrounding
    ''' spaces allowed. Any other stored text throws FormatException, which propagates and leaves
    ''' the fields after that read unassigned.
    ''' </summary>
    Public Sub GetFromRegistry()
        ' Retrieve values from registry through ssRegistryServices
        mblnAllowBeforePeriodStart = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "AllowBeforePeriodStart", CStr(True), False))
        ' CStr(True) yields "True", the same text SaveToRegistry writes through CStr, so a saved
        ' flag parses back unchanged.
        mblnAllowAfterPeriodEnd = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "AllowAfterPeriodEnd", CStr(True), False))
        mblnAllowAfterToday = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "AllowAfterToday", CStr(True), False))
        mblnAllowBeforeOldDays = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "AllowBeforeOldDays", CStr(True), False))
        mblnIgnoreTaxDates = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "IgnoreTaxDates", CStr(True), False))
        ' Unlike most flags in this method, AllowClosedPeriods defaults to False, as do
        ' PostRefs123, PostUFsToHeader and PostXREFs below.
        mblnAllowClosedPeriods = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "AllowClosedPeriods", CStr(False), False))
        mblnAllowAnyDate = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "AllowAnyDate", CStr(True), False))
        mblnSuppressXrefs = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "SuppressXrefs", CStr(True), False))
        mblnPostDueDate = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "PostDueDate", CStr(True), False))
        mblnPostRefs123 = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "PostRefs123", CStr(False), False))
        mblnPostUFsToHeader = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "PostUFsToHeader", CStr(False), False))
        mblnPostXREFs = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "PostXREFs", CStr(False), False))
        mblnPostToFutureAllowed = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "PostToFutureAllowed", CStr(True), False))
        ' The registry default here depends on PostToMELRETIX, so set PostToMELRETIX before calling
        ' GetFromRegistry. Otherwise mblnPostToMELRETIX is still False and a missing value falls back
        ' to "FinDoc". A value already stored in the registry is used whatever PostToMELRETIX is.
        If mblnPostToMELRETIX Then
            mstrInputSignReversalSource = ssReadKeyInHKCU(mstrMyRegistryKey, "InputSignReversalSource", "Logic", False)
        Else
            mstrInputSignReversalSource = ssReadKeyInHKCU(mstrMyRegistryKey, "InputSignReversalSource", "FinDoc", False)
        End If
        ' Convert.ToInt16 turns text such as "3" into 3, widened to Integer. The text "1.5" throws
        ' FormatException and "40000" throws OverflowException.
        mintSLLines = Convert.ToInt16(ssReadKeyInHKCU(mstrMyRegistryKey, "SLLines", CStr(1), False))
        mstrAltHeaderNom = ssReadKeyInHKCU(mstrMyRegistryKey, "AltHeaderNom", "", False)
        mstrAltHeaderAcc = ssReadKeyInHKCU(mstrMyRegistryKey, "AltHeaderAcc", "", False)
        ' Whatever text is stored is taken as the currency code without checking it.
        mstrDocCurrencyCode = ssReadKeyInHKCU(mstrMyRegistryKey, "DocCurrencyCode", "GBP", False)
        ' The literal "False" is the same text CStr(False) gives, so this default reads the same
        ' way as the other Boolean defaults.
        mblnIncUFs = Convert.ToBoolean(ssReadKeyInHKCU(mstrMyRegistryKey, "IncUFs", "False", False))
    End Sub
    ''' <summary>
    ''' Writes the nineteen stored values: thirteen flags, InputSignReversalSource, SLLines, the two
    ''' AltHeader strings, DocCurrencyCode and IncUFs. Per-post values are never written. If
    ''' GetFromRegistry was not called first, the flags written are all False and
    ''' InputSignReversalSource is Nothing, replacing what the user had stored.
    ''' </summary>
    Public Sub SaveToRegistry()
        ' Write relevant values to the registry through ssRegistryServices
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AllowBeforePeriodStart", CStr(mblnAllowBeforePeriodStart))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AllowAfterPeriodEnd", CStr(mblnAllowAfterPeriodEnd))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AllowAfterToday", CStr(mblnAllowAfterToday))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AllowBeforeOldDays", CStr(mblnAllowBeforeOldDays))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "IgnoreTaxDates", CStr(mblnIgnoreTaxDates))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AllowClosedPeriods", CStr(mblnAllowClosedPeriods))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AllowAnyDate", CStr(mblnAllowAnyDate))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "SuppressXrefs", CStr(mblnSuppressXrefs))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "PostDueDate", CStr(mblnPostDueDate))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "PostRefs123", CStr(mblnPostRefs123))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "PostUFsToHeader", CStr(mblnPostUFsToHeader))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "PostXREFs", CStr(mblnPostXREFs))
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "PostToFutureAllowed", CStr(mblnPostToFutureAllowed))
        ' Value names must match those in GetFromRegistry exactly. Renaming one side makes the
        ' stored value unreachable and the read falls back to its default.
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "InputSignReversalSource", mstrInputSignReversalSource)
        ' Integer.ToString gives digits such as "1" that Convert.ToInt16 parses back, provided the
        ' value is within Int16 range.
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "SLLines", mintSLLines.ToString)
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AltHeaderNom", mstrAltHeaderNom)
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "AltHeaderAcc", mstrAltHeaderAcc)
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "DocCurrencyCode", mstrDocCurrencyCode)
        ' Boolean.ToString gives the same "True"/"False" text as CStr, which Convert.ToBoolean
        ' reads back.
        Call ssWriteKeyInHKCU(mstrMyRegistryKey, "IncUFs", mblnIncUFs.ToString)
    End Sub

    ' Properties
    Public Property PostToMELRETIX As Boolean
        Get
            ' Assigning to the property name sets the getter's return value.
            PostToMELRETIX = mblnPostToMELRETIX
        End Get
        Set(value As Boolean)
            mblnPostToMELRETIX = value
        End Set
    End Property
    ''' <summary>
    ''' From here through InputSignReversalSource the properties wrap the stored group. A set
    ''' changes memory only until SaveToRegistry writes it out.
    ''' </summary>
    Public Property AllowBeforePeriodStart As Boolean
        Get
            AllowBeforePeriodStart = mblnAllowBeforePeriodStart
        End Get
        Set(value As Boolean)
            mblnAllowBeforePeriodStart = value
        End Set
    End Property
    Public Property AllowAfterPeriodEnd As Boolean
        Get
            AllowAfterPeriodEnd = mblnAllowAfterPeriodEnd
        End Get
        Set(value As Boolean)
            mblnAllowAfterPeriodEnd = value
        End Set
    End Property
    Public Property AllowAfterToday As Boolean
        Get
            AllowAfterToday = mblnAllowAfterToday
        End Get
        Set(value As Boolean)
            mblnAllowAfterToday = value
        End Set
    End Property
    Public Property AllowBeforeOldDays As Boolean
        Get
            AllowBeforeOldDays = mblnAllowBeforeOldDays
        End Get
        Set(value As Boolean)
            mblnAllowBeforeOldDays = value
        End Set
    End Property
    Public Property IgnoreTaxDates As Boolean
        Get
            IgnoreTaxDates = mblnIgnoreTaxDates
        End Get
        Set(value As Boolean)
            mblnIgnoreTaxDates = value
        End Set
    End Property
    Public Property AllowClosedPeriods As Boolean
        Get
            AllowClosedPeriods = mblnAllowClosedPeriods
        End Get
        Set(value As Boolean)
            mblnAllowClosedPeriods = value
        End Set
    End Property
    Public Property AllowAnyDate As Boolean
        Get
            AllowAnyDate = mblnAllowAnyDate
        End Get
        Set(value As Boolean)
            mblnAllowAnyDate = value
        End Set
    End Property
    Public Property SuppressXrefs As Boolean
        Get
            SuppressXrefs = mblnSuppressXrefs
        End Get
        Set(value As Boolean)
            mblnSuppressXrefs = value
        End Set
    End Property
    Public Property PostDueDate As Boolean
        Get
            PostDueDate = mblnPostDueDate
        End Get
        Set(value As Boolean)
            mblnPostDueDate = value
        End Set
    End Property
    Public Property PostRefs123 As Boolean
        Get
            PostRefs123 = mblnPostRefs123
        End Get
        Set(value As Boolean)
            mblnPostRefs123 = value
        End Set
    End Property
    Public Property PostUFsToHeader As Boolean
        Get
            PostUFsToHeader = mblnPostUFsToHeader
        End Get
        Set(value As Boolean)
            mblnPostUFsToHeader = value
        End Set
    End Property
    Public Property PostXREFs As Boolean
        Get
            PostXREFs = mblnPostXREFs
        End Get
        Set(value As Boolean)
            mblnPostXREFs = value
        End Set
    End Property
    Public Property PostToFutureAllowed As Boolean
        Get
            PostToFutureAllowed = mblnPostToFutureAllowed
        End Get
        Set(value As Boolean)
            mblnPostToFutureAllowed = value
        End Set
    End Property
    ''' <summary>
    ''' Any string is accepted, including Nothing. It is written back unchanged by SaveToRegistry.
    ''' </summary>
    Public Property InputSignReversalSource As String
        Get
            InputSignReversalSource = mstrInputSignReversalSource
        End Get
        Set(value As String)
            mstrInputSignReversalSource = value
        End Set
    End Property
    ''' <summary>
    ''' From here on most properties are per-post values that are never saved, so they last only for
    ''' this instance's lifetime or until PopulateDefaults resets them.
    ''' </summary>
    Public Property SummaryPosting As Boolean
        Get
            SummaryPosting = mblnSummaryPosting
        End Get
        Set(value As Boolean)
            mblnSummaryPosting = value
        End Set
    End Property
    Public Property CurrenciesEntered As Boolean
        Get
            CurrenciesEntered = mblnCurrenciesEntered
        End Get
        Set(value As Boolean)
            mblnCurrenciesEntered = value
        End Set
    End Property
    Public Property SuppressDiscounts As Boolean
        Get
            SuppressDiscounts = mblnSuppressDiscounts
        End Get
        Set(value As Boolean)
            mblnSuppressDiscounts = value
        End Set
    End Property
    Public Property SuppressWarnings As Boolean
        Get
            SuppressWarnings = mblnSuppressWarnings
        End Get
        Set(value As Boolean)
            mblnSuppressWarnings = value
        End Set
    End Property
    Public Property SuppressLists As Boolean
        Get
            SuppressLists = mblnSuppressLists
        End Get
        Set(value As Boolean)
            mblnSuppressLists = value
        End Set
    End Property
    Public Property DateFormat As Boolean
        Get
            DateFormat = mblnDateFormat
        End Get
        Set(value As Boolean)
            mblnDateFormat = value
        End Set
    End Property
    Public Property L1PAnyValidDate As Boolean
        Get
            L1PAnyValidDate = mblnL1PAnyValidDate
        End Get
        Set(value As Boolean)
            mblnL1PAnyValidDate = value
        End Set
    End Property
    Public Property FailOnMissingMandatoryDAFs As Boolean
        Get
            FailOnMissingMandatoryDAFs = mblnFailOnMissingMandatoryDAFs
        End Get
        Set(value As Boolean)
            mblnFailOnMissingMandatoryDAFs = value
        End Set
    End Property
    ''' <summary>
    ''' Declared without an As clause, so callers see Object. The setter's argument is converted to
    ''' Boolean when stored, and a value that cannot convert throws InvalidCastException.
    ''' </summary>
    Public Property ComputeCurrencies()
        Get
            ComputeCurrencies = mblnComputeCurrencies
        End Get
        Set(value)
            mblnComputeCurrencies = value
        End Set
    End Property
    Public Property DocCurrencySourceOption As String
        Get
            DocCurrencySourceOption = mstrDocCurrencySourceOption
        End Get
        Set(value As String)
            mstrDocCurrencySourceOption = value
        End Set
    End Property
    ''' <summary>
    ''' Any Integer is accepted. A value outside Int16 range is saved but makes the next
    ''' GetFromRegistry throw.
    ''' </summary>
    Public Property SLLines As Integer
        Get
            SLLines = mintSLLines
        End Get
        Set(value As Integer)
            mintSLLines = value
        End Set
    End Property
    ''' <summary>
    ''' Persisted through SaveToRegistry even though it sits among the per-post properties.
    ''' </summary>
    Public Property AltHeaderNom As String
        Get
            AltHeaderNom = mstrAltHeaderNom
        End Get
        Set(value As String)
            mstrAltHeaderNom = value
        End Set
    End Property
    ''' <summary>
    ''' Persisted like AltHeaderNom, with an empty string as the default from both PopulateDefaults
    ''' and GetFromRegistry.
    ''' </summary>
    Public Property AltHeaderAcc As String
        Get
            AltHeaderAcc = mstrAltHeaderAcc
        End Get
        Set(value As String)
            mstrAltHeaderAcc = value
        End Set
    End Property
    Public Property ReverseChargeVAT As Boolean
        Get
            ReverseChargeVAT = mblnReverseChargeVAT
        End Get
        Set(value As Boolean)
            mblnReverseChargeVAT = value
        End Set
    End Property
    Public Property AllocateToFinanceDoc As String
        Get
            AllocateToFinanceDoc = mstrAllocateToFinanceDoc
        End Get
        Set(value As String)
            mstrAllocateToFinanceDoc = value
        End Set
    End Property
    ''' <summary>
    ''' Returns Nothing, not an empty string, until assigned, because PopulateDefaults does not set
    ''' it.
    ''' </summary>
    Public Property DocumentNo As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(value As String)
            mstrDocumentNo = value
        End Set
    End Property
    Public Property PXDocType As String
        Get
            PXDocType = mstrPXDocType
        End Get
        Set(value As String)
            mstrPXDocType = value
        End Set
    End Property
    Public Property PXDocNum As Integer
        Get
            PXDocNum = mintPXDocNum
        End Get
        Set(value As Integer)
            mintPXDocNum = value
        End Set
    End Property
    ''' <summary>
    ''' Reads DateTime.MinValue until a real date is assigned.
    ''' </summary>
    Public Property PXDocDate As Date
        Get
            PXDocDate = mdtPXDocDate
        End Get
        Set(value As Date)
            mdtPXDocDate = value
        End Set
    End Property
    Public Property RegularPayment As Boolean
        Get
            RegularPayment = mblnRegularPayment
        End Get
        Set(value As Boolean)
            mblnRegularPayment = value
        End Set
    End Property
    Public Property PostToDoctype As String
        Get
            PostToDoctype = mstrPostToDoctype
        End Get
        Set(value As String)
            mstrPostToDoctype = value
        End Set
    End Property
    Public Property YearCode As String
        Get
            YearCode = mstrYearCode
        End Get
        Set(value As String)
            mstrYearCode = value
        End Set
    End Property
    Public Property Period As String
        Get
            Period = mstrPeriod
        End Get
        Set(value As String)
            mstrPeriod = value
        End Set
    End Property
    Public Property PostFromWhatToUF As String
        Get
            PostFromWhatToUF = mstrPostFromWhatToUF
        End Get
        Set(value As String)
            mstrPostFromWhatToUF = value
        End Set
    End Property
    ''' <summary>
    ''' Short, unlike the Integer used for PXDocNum, so callers passing an Integer need an explicit
    ''' conversion under Option Strict On.
    ''' </summary>
    Public Property PostToWhichUF As Short
        Get
            PostToWhichUF = mshtPostToWhichUF
        End Get
        Set(value As Short)
            mshtPostToWhichUF = value
        End Set
    End Property
    Public Property PostToUF1 As String
        Get
            PostToUF1 = mstrPostToUF1
        End Get
        Set(value As String)
            mstrPostToUF1 = value
        End Set
    End Property
    Public Property PostToUF2 As String
        Get
            PostToUF2 = mstrPostToUF2
        End Get
        Set(value As String)
            mstrPostToUF2 = value
        End Set
    End Property
    Public Property PostToUF3 As String
        Get
            PostToUF3 = mstrPostToUF3
        End Get
        Set(value As String)
            mstrPostToUF3 = value
        End Set
    End Property
    Public Property PostUFsToGoods As Boolean
        Get
            PostUFsToGoods = mblnPostUFsToGoods
        End Get
        Set(value As Boolean)
            mblnPostUFsToGoods = value
        End Set
    End Property
    Public Property PostUFsFromDocItems As Boolean
        Get
            PostUFsFromDocItems = mblnPostUFsFromDocItems
        End Get
        Set(value As Boolean)
            mblnPostUFsFromDocItems = value
        End Set
    End Property
    ''' <summary>
    ''' Not reset by PopulateDefaults, so a True value carries over between posts that reuse this
    ''' instance.
    ''' </summary>
    Public Property UseFirstDreamFound As Boolean
        Get
            UseFirstDreamFound = mblnUseFirstDreamFound
        End Get
        Set(value As Boolean)
            mblnUseFirstDreamFound = value
        End Set
    End Property
    Public Property IncSurcharges As Boolean
        Get
            IncSurcharges = mblnIncSurcharges
        End Get
        Set(value As Boolean)
            mblnIncSurcharges = value
        End Set
    End Property
    Public Property PostAsWIP As Boolean
        Get
            PostAsWIP = mblnPostAsWIP
        End Get
        Set(value As Boolean)
            mblnPostAsWIP = value
        End Set
    End Property
    Public Property PostHoldSA As Boolean
        Get
            PostHoldSA = mblnPostHoldSA
        End Get
        Set(value As Boolean)
            mblnPostHoldSA = value
        End Set
    End Property
    Public Property PostHoldPU As Boolean
        Get
            PostHoldPU = mblnPostHoldPU
        End Get
        Set(value As Boolean)
            mblnPostHoldPU = value
        End Set
    End Property
    ''' <summary>
    ''' Persisted, so a value set here becomes the user's default after SaveToRegistry, and
    ''' PopulateDefaults sets it back to the same default GetFromRegistry uses.
    ''' </summary>
    Public Property DocCurrencyCode As String
        Get
            DocCurrencyCode = mstrDocCurrencyCode
        End Get
        Set(value As String)
            mstrDocCurrencyCode = value
        End Set
    End Property
    ''' <summary>
    ''' Persisted, like DocCurrencyCode, despite sitting among the per-post properties.
    ''' </summary>
    Public Property IncUFs As Boolean
        Get
            IncUFs = mblnIncUFs
        End Get
        Set(value As Boolean)
            mblnIncUFs = value
        End Set
    End Property
End Class
