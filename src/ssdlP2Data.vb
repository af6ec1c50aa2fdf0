''' <summary>
''' What clsTaltavelLookups.GetTaltavelData reads for a logon: the database versions, the accounting
''' system, the user's record and user group, and the single company of that group.
''' </summary>
Public Class ssdlP2Data

    Public Property Version As Short = 0
    Public Property PXversion As Short = 0
    Public Property AccSystem As String = ""
    Public Property UserInTable As Boolean = False
    Public Property UserGroupName As String = ""
    Public Property UserTitle As String = ""
    Public Property UserEmail As String = ""
    Public Property UserGroupCompanyCount As Integer = 0
    Public Property CompanyCode As String = ""
    Public Property CompanyName As String = ""
    Public Property HomeCurrency As String = ""
    Public Property HomeCurrencyTitle As String = ""
    Public Property HomeCurrencySymbol As String = ""

End Class
