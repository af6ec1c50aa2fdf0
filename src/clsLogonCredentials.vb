''' <summary>
''' The e-mail address and password typed into frmLogonCredentials (cloud logon).
''' </summary>
Public Class clsLogonCredentials

    Public strLogonEmail As String = ""
    Public strLogonPassword As String = ""

End Class
