''' <summary>
''' The part of clsCommonForms used at logon: the company picker.
''' </summary>
Partial Public Class clsCommonForms

    ''' <summary>
    ''' Shows frmCompanies over the companies the user group may use and returns the one chosen
    ''' (CompanyCode "" when the user cancels). The choice is remembered for strDatabase under
    ''' "Default Company with Currency Details | &lt;database&gt;" (in HKCU strRegistryKeys(0) when
    ''' set, else the LogonProgram's "Connection" settings), where clsDatabaseLogon reads it at the
    ''' next logon, as "CODE|NAME:NAME(CURRENCY-TITLE-SYMBOL)". The logo flags are taken for the
    ''' callers' shape; the picker shows no logos.
    ''' </summary>
    Public Shared Function ShowCompaniesForm(ByVal strConnectString As String, _
                                             ByVal strLogonProgram As String, _
                                             ByVal strAppAndVersion As String, _
                                             ByVal strDatabase As String, _
                                             ByVal strUserGroup As String, _
                                             ByVal intDreamVersion As Integer, _
                                             ByVal strRegistryKeys() As String, _
                                             ByVal blnFenbenixLogoVisible As Boolean, _
                                             ByVal blnMelvizaLogoVisible As Boolean, _
                                             ByVal blnMELRETIXDatabase As Boolean, _
                                             ByVal intGroupId As Integer) As ssdlCompany

        Dim cCompany As New ssdlCompany

        Using frm As New frmCompanies
            frm.FormCaption = strAppAndVersion
            frm.FormComment = "Choose the company to work with"
            frm.ConnectString = strConnectString
            frm.UserGroup = strUserGroup
            frm.DreamVersion = intDreamVersion
            frm.MELRETIXDatabase = blnMELRETIXDatabase
            frm.GroupId = intGroupId

            If frm.ShowDialog() = DialogResult.OK Then
                cCompany = frm.SelectedCompany
            End If
        End Using

        If cCompany.CompanyCode <> "" Then
            Dim strValueName As String = "Default Company with Currency Details | " & strDatabase
            Dim strValue As String = cCompany.CompanyCode & "|" & cCompany.CompanyName & ":" & cCompany.CompanyName & _
                                     "(" & cCompany.HomeCurrency & "-" & cCompany.HomeCurrencyTitle & "-" & cCompany.HomeCurrencySymbol & ")"
            Try
                If strRegistryKeys IsNot Nothing AndAlso strRegistryKeys.Length > 0 AndAlso strRegistryKeys(0) <> "" Then
                    ssRegistryServices.ssWriteKeyInHKCU(strRegistryKeys(0), strValueName, strValue)
                ElseIf strLogonProgram <> "" Then
                    ssRegistryServices.ssSaveSetting(strLogonProgram, "Connection", strValueName, strValue)
                End If
            Catch ex As Exception
            End Try
        End If

        Return cCompany

    End Function

End Class
