''' <summary>
''' The company picked in the companies form (clsCommonForms.ShowCompaniesForm): its code, names and
''' home currency. CompanyCode is "" when no company was picked.
''' </summary>
Public Class ssdlCompany

    Public Property CompanyCode As String = ""
    Public Property CompanyName As String = ""
    Public Property CompanyShortName As String = ""
    Public Property HomeCurrency As String = ""
    Public Property HomeCurrencyTitle As String = ""
    Public Property HomeCurrencySymbol As String = ""

End Class
