''' <summary>
''' Fixed names of the customer JALTEVIA: licence name, servers and accounts. The real values are
''' not part of this source; the placeholders below stand in for them.
''' </summary>
Public NotInheritable Class clsJALTEVIAConstants

    ''' <summary>JALTEVIA licensee name (DSDBA.Licence_Details).</summary>
    Public Const LicenceName As String = "<JALTEVIA_LICENCE_NAME>"
    ''' <summary>JALTEVIA SQL Server name.</summary>
    Public Const ServerName As String = "jaltevia-sql.example"
    ''' <summary>JALTEVIA SQL Server address.</summary>
    Public Const ServerIP As String = "<JALTEVIA_SERVER_IP>"
    ''' <summary>JALTEVIA sa password.</summary>
    Public Const SaPassword As String = "<JALTEVIA_SA_PASSWORD>"
    ''' <summary>JALTEVIA Janice database.</summary>
    Public Const DatabaseName As String = "Janice2"
    ''' <summary>JALTEVIA stock (trader) database.</summary>
    Public Const StockDatabaseName As String = "EPLSTOCK"

End Class
