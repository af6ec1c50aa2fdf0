''' <summary>
''' Fixed names of the customer Peppers: licence name, servers and accounts. The real values are
''' not part of this source; the placeholders below stand in for them.
''' </summary>
Public NotInheritable Class clsPeppersConstants

    ''' <summary>Peppers licensee name (DSDBA.Licence_Details).</summary>
    Public Const LicenceName As String = "<PEPPERS_LICENCE_NAME>"
    ''' <summary>Peppers SQL Server name.</summary>
    Public Const ServerName As String = "peppers-sql.example"
    ''' <summary>Peppers SQL Server address.</summary>
    Public Const ServerIP As String = "<PEPPERS_SERVER_IP>"
    ''' <summary>Peppers sa password.</summary>
    Public Const SaPassword As String = "<PEPPERS_SA_PASSWORD>"

End Class
