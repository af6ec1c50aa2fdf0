''' <summary>
''' Fixed names of the customer Lorbetix: licence name, servers and accounts. The real values are
''' not part of this source; the placeholders below stand in for them.
''' </summary>
Public NotInheritable Class clsLorbetixConstants

    ''' <summary>Lorbetix licensee name (DSDBA.Licence_Details).</summary>
    Public Const LicenceName As String = "<LORBETIX_LICENCE_NAME>"

End Class
