''' <summary>
''' Fixed names of the customer Phoenix: licence name, servers and accounts. The real values are
''' not part of this source; the placeholders below stand in for them.
''' </summary>
Public NotInheritable Class clsPhoenixConstants

    ''' <summary>Phoenix live SQL Server.</summary>
    Public Const ServerNameLive As String = "phoenix-live.example"
    ''' <summary>Phoenix development SQL Server.</summary>
    Public Const ServerNameDev As String = "phoenix-dev.example"
    ''' <summary>Phoenix short name typed at logon for the live server.</summary>
    Public Const ServerNameShortcutLive As String = "PHOENIXLIVE"
    ''' <summary>Phoenix short name typed at logon for the development server.</summary>
    Public Const ServerNameShortcutDev As String = "PHOENIXDEV"
    ''' <summary>Phoenix administrator account on the live server.</summary>
    Public Const SaUserLive As String = "<PHOENIX_SA_USER>"
    ''' <summary>Phoenix administrator password on the live server.</summary>
    Public Const SaPasswordLive As String = "<PHOENIX_SA_PASSWORD>"

End Class
