''' <summary>
''' What clsDreamLookups.GetDreamData reads for a logon on the Dream (or MELRETIX) ledger: the ledger
''' version, the default trantype, the user's record and user group with its access levels, and the
''' single company of that group with its home currency.
''' </summary>
Public Class ssdlDreamData

    Public Property Version As Integer = 0
    Public Property UserInTable As Boolean = False
    Public Property UserGroupName As String = ""
    Public Property UserTitle As String = ""
    Public Property UserEmail As String = ""
    Public Property UserGroupReadLevel As Integer = 0
    Public Property UserGroupWriteLevel As Integer = 0
    Public Property UserGroupCompanyCount As Integer = 0
    Public Property GroupID As Integer = 0
    Public Property CompanyCode As String = ""
    Public Property CompanyName As String = ""
    Public Property HomeCurrency As String = ""
    Public Property HomeCurrencyTitle As String = ""
    Public Property HomeCurrencySymbol As String = ""
    Public Property DefaultTrantype As String = "DEFAULT"
    Public Property DreamHasDUGCurrentUserTable As Boolean = False
    Public Property DreamPermissionDenied As Boolean = False

End Class
