''' <summary>
''' Holds per-licence feature switches for one database logon. The constructor stores the logon and
''' sets every switch to False and the test-file path to an empty string. GetCompanyOptions must be
''' called afterwards: it reads the licence company name and turns on the switches for that licence.
''' </summary>
Public Class clsCompanyWorkflow

    ''' <summary>
    ''' Supplies LicenceDetails.CompanyName, which is read only by GetCompanyOptions.
    ''' </summary>
    Private mdl As clsDatabaseLogon

    Public AllowAllocateOnPrint As Boolean
    Public AllowedStoresAdvanced As Boolean
    Public AllowedToBypassSupportCheck As Boolean
    Public AllowedToByPassUnpaidStop As Boolean
    Public AllowItemAudit As Boolean
    Public AllowItemMaintenance As Boolean
    Public Force1024x768 As Boolean
    Public HasUnlimitedUsers As Boolean
    Public NoLongerSupported As Boolean
    Public Taltavel2102SpoofAddresses As Boolean
    Public Taltavel2102SpoofSPs As Boolean
    Public UseAllTradingLedgers As Boolean
    Public UseBrowser As Boolean
    Public UseReplacementItems As Boolean
    Public UsesBanksOnPDFs As Boolean
    Public UseShortages As Boolean
    Public UsesPurchaseKits As Boolean
    Public UseReplenishment As Boolean
    Public UsesSimpleKits As Boolean
    Public UsesStandardBatches As Boolean
    ''' <summary>
    ''' Only the constructor assigns this, to an empty string; GetCompanyOptions never changes it.
    ''' </summary>
    Public QueryTessituraTestFile As String

    Public Sub New(ByVal dl As clsDatabaseLogon)

        mdl = dl
        AllowAllocateOnPrint = False
        AllowedStoresAdvanced = False
        AllowedToBypassSupportCheck = False
        AllowedToByPassUnpaidStop = False
        AllowItemAudit = False
        AllowItemMaintenance = False
        Force1024x768 = False
        HasUnlimitedUsers = False
        NoLongerSupported = False
        Taltavel2102SpoofAddresses = False
        Taltavel2102SpoofSPs = False
        UseAllTradingLedgers = False
        UseBrowser = False
        UseReplacementItems = False
        UsesBanksOnPDFs = False
        UseShortages = False
        UsesPurchaseKits = False
        UseReplenishment = False
        UsesSimpleKits = False
        UsesStandardBatches = False
        QueryTessituraTestFile = ""

    End Sub

    ''' <summary>
    ''' This method only ever sets switches to True, so repeated calls or earlier manual changes are
    ''' never undone.
    ''' </summary>
    Public Sub GetCompanyOptions()

        ' If reading mdl.LicenceDetails.CompanyName throws, for example because dl was Nothing,
        ' the empty Catch ends the method with every switch still at its constructor default.
        Try
            Select Case mdl.LicenceDetails.CompanyName
                Case clsPeppersConstants.LicenceName
                    AllowedToByPassUnpaidStop = True
                    UsesBanksOnPDFs = True
                    UseReplacementItems = True
                    UseShortages = True
                    Taltavel2102SpoofSPs = True
                    AllowAllocateOnPrint = True
                Case clsCyvabexConstants.LicenceName
                    AllowedToBypassSupportCheck = True
                Case clsEPLConstants.LicenceName
                    AllowItemMaintenance = True
                    UsesPurchaseKits = True
                Case clsRENMERIXConstants.LicenceName
                    UseAllTradingLedgers = True
                    AllowedToByPassUnpaidStop = True
                ' Names that match no constant still get AllowedToByPassUnpaidStop, so only the
                ' second and third cases leave it False.
                Case Else
                    AllowedToByPassUnpaidStop = True
            End Select
        Catch ex As Exception
        End Try

    End Sub

End Class
