Imports System.Data.SqlClient
Imports FenbeNix.Net

''' <summary>
''' Global variables used throughout the FenbeNix software.
''' </summary>
''' <remarks>
''' Used to hold constant global variables that are to be referred to throughout the life of the program run.
''' These values will be globally available.
''' Variables are usually initialised in the form Load.
''' </remarks>
Public Class clsFenbeNixCommonGlobals

    ' Enum to handle populating gstrSystemKeys.
    Public Enum genSettingsKeys
        ''' <summary>
        ''' Members run 0 to 7 in declaration order, so each one indexes a slot of
        ''' gstrSystemKeys, which has upper bound 7 (eight slots). Adding a member means
        ''' enlarging that array.
        ''' </summary>
        strKeyConnection
        strKeySettings
        strKeyForms
        strKeySystems
        strKeyDataMining
        strKeyDataMiningSettings
        strKeyPhoenixSettings
        strKeyHospitalitySettings
    End Enum

    ' Mitevex Services Objects.
    Public Shared gcSS As FenbeNix.Common.clsSystemSettings
    Public Shared gcPXSS As FenbeNix.Common.clsPXSystemSettings
    Public Shared gcPXWF As FenbeNix.Common.clsPXWorkflowSettings
    Public Shared gcPXUG As FenbeNix.Common.clsPXUserGroupSettings
    Public Shared gcPXNL As FenbeNix.Common.clsPXNetworkLocations

    Public Shared gcCWF As FenbeNix.Common.clsCompanyWorkflow
    Public Shared gcUO As FenbeNix.Common.clsFenbeNixUserOptions
    Public Shared gcCU As FenbeNix.Common.clsTaltavelCurrentUser

    Public Shared gcDMIO As clsFenbeNixDmInterfaceOptions
    Public Shared gcDMRO As clsFenbeNixDmReportingOptions

    ' DB Settings
    ' Client License Key, registered key value (used as part of Key calculation), 
    ' get version key value and check version key value.
    Public Shared gstrSystemKeys(7) As String
    Public Shared gblnCompanyNoLongerSupported As Boolean
    Public Shared gstrSupportStatus As String
    Public Shared gstrInstallationPath As String
    Public Shared gstrShortTitle As String
    Public Shared gblnForce1024x768 As Boolean
    Public Shared gblnCompanySetSubLocToNone As Boolean
    Public Shared gshtReportDefault As Short
    Public Shared gblnCompanyAlwaysAuthST As Boolean
    Public Shared gblnCompanyAccountComboIsDDL As Boolean
    Public Shared gblnCompanyDoesNotUseOutlook As Boolean

    Public Shared gstrLastErrorMessage As String

    ' UDI Quantity methods
    Public Shared gstrUDIMethodStandard As String = "STANDARD"
    Public Shared gstrUDIMethodSimple As String = "SIMPLE"
    Public Shared gstrUDIMethodGoodsManual As String = "GRN"
    Public Shared gstrUDIMethodGoodsDerived As String = "ORDERGRN"
    Public Shared gstrUDIMethodStock As String = "STOCK"

    ' Custom Field Types
    Public Shared gstrTextFieldsCustomers As String = "CUSTOMERS"
    Public Shared gstrTextFieldsSuppliers As String = "SUPPLIERS"

    ''' <summary>
    ''' These paths are built once, when the shared fields are first initialised. Each ends with
    ''' a backslash so callers can append a file name directly.
    ''' </summary>
    Public Shared gstrOutputFolderPrints As String = ssOpSysServices.ssFolderMyDocuments(True) & "FenbeNix Output\"
    Public Shared gstrOutputFolderReports As String = ssOpSysServices.ssFolderMyDocuments(True) & "FenbeNix Data Mining Output\"

    Public Shared gstrOutputFolderPhoenixPrints As String = ssOpSysServices.ssFolderMyDocuments(True) & "Phoenix Output\"
    Public Shared gstrOutputFolderPhoenixCalculations As String = ssOpSysServices.ssFolderMyDocuments(True) & "Phoenix Estimates\"

    ''' <summary>
    ''' Each call overwrites gstrLastErrorMessage with a fresh header. It does not append to the
    ''' previous one. dl must be set because its UserName is read.
    ''' </summary>
    Public Shared Sub PrepareErrorMessage(ByVal dl As FenbeNix.Common.clsDatabaseLogon)
        '
        ' Function for preparing the error message to be used when user needs
        '  to be notified of something.
        ' Params: dl - clsDatbaseLogon containing current UserName
        ' Returns: nothing
        '
        gstrLastErrorMessage = "**** ERROR ****"
        gstrLastErrorMessage = gstrLastErrorMessage & "  User: " & dl.UserName
        ' The date is day first on a 24-hour clock, so 2 pm reads as 14, not 02.
        gstrLastErrorMessage = gstrLastErrorMessage & "  Date: " & Format(Date.Now(), "dd/MM/yyyy HH:mm:ss")
        ' CR then LF ends the header line, so any text added afterwards starts on a new line.
        gstrLastErrorMessage = gstrLastErrorMessage & Convert.ToChar(13) & Convert.ToChar(10)
    End Sub

End Class
