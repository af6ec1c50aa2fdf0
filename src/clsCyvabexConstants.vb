''' <summary>
''' Fixed names of the customer Cyvabex: licence name, servers and accounts. The real values are
''' not part of this source; the placeholders below stand in for them.
''' </summary>
Public NotInheritable Class clsCyvabexConstants

    ''' <summary>Cyvabex licensee name (DSDBA.Licence_Details).</summary>
    Public Const LicenceName As String = "<CYVABEX_LICENCE_NAME>"
    ''' <summary>Cyvabex SQL Server name, upper case: callers compare it with the upper-cased server.</summary>
    Public Const ServerName As String = "CYVABEX-SQL.EXAMPLE"
    ''' <summary>Cyvabex SQL Server address.</summary>
    Public Const ServerIP As String = "<CYVABEX_SERVER_IP>"
    ''' <summary>Cyvabex sa password on the live server.</summary>
    Public Const SaPasswordLive As String = "<CYVABEX_SA_PASSWORD>"

End Class
