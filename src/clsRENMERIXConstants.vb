''' <summary>
''' Fixed names of the customer RENMERIX: licence name, servers and accounts. The real values are
''' not part of this source; the placeholders below stand in for them.
''' </summary>
Public NotInheritable Class clsRENMERIXConstants

    ''' <summary>RENMERIX licensee name (DSDBA.Licence_Details).</summary>
    Public Const LicenceName As String = "<RENMERIX_LICENCE_NAME>"
    ''' <summary>RENMERIX SQL Server name, upper case: callers compare it with the upper-cased server.</summary>
    Public Const ServerName As String = "RENMERIX-SQL.EXAMPLE"
    ''' <summary>RENMERIX SQL Server address.</summary>
    Public Const ServerIP As String = "<RENMERIX_SERVER_IP>"
    ''' <summary>RENMERIX sa password.</summary>
    Public Const SaPassword As String = "<RENMERIX_SA_PASSWORD>"

End Class
