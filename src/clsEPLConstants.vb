''' <summary>
''' Fixed names of the customer EPL: licence name, servers and accounts. The real values are
''' not part of this source; the placeholders below stand in for them.
''' </summary>
Public NotInheritable Class clsEPLConstants

    ''' <summary>EPL licensee name (DSDBA.Licence_Details).</summary>
    Public Const LicenceName As String = "<EPL_LICENCE_NAME>"

End Class
