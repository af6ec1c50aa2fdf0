Imports System.Data.SqlClient

''' <summary>
''' Company picker shown by clsCommonForms.ShowCompaniesForm: lists the companies the user group
''' may use (Taltavel: DSDBA.COMPANIES, all for super-user groups, else those in
''' DSDBA.USERGROUP_COMPANIES; Dream: SQSDBA.M_COMPANY by D_COMPANY user group; MELRETIX: M_COMPANY
''' by D_COMPANY group id) with their home currency. SelectedCompany holds the choice after OK; its
''' CompanyCode is "" after Cancel.
''' </summary>
Public Class frmCompanies

    ''' <summary>
    ''' Holds the connection string that GetCompanies opens its SqlConnection with; the setter
    ''' stores Nothing as "".
    ''' </summary>
    Private mstrConnectString As String = ""
    Private mstrUserGroup As String = ""
    ''' <summary>
    ''' Zero selects the DSDBA query in GetCompanies; any other value selects one of the two
    ''' M_COMPANY queries, and mblnMELRETIXDatabase decides which.
    ''' </summary>
    Private mintDreamVersion As Integer = 0
    Private mblnMELRETIXDatabase As Boolean = False
    ''' <summary>
    ''' Used only by the MELRETIX query for groups other than SQSDBA and PSFADMIN, where it is
    ''' passed as text, so 42 becomes "42".
    ''' </summary>
    Private mintGroupId As Integer = 0
    ''' <summary>
    ''' Starts as an empty ssdlCompany so SelectedCompany is never Nothing; only a successful
    ''' TakeActionNow replaces it.
    ''' </summary>
    Private mcSelectedCompany As New ssdlCompany

    Private Sub frmCompanies_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        lvwCompanies.Items.Clear()
        ' GetCompanies returns an empty table rather than Nothing when the read fails, so the loop
        ' runs zero times and OK is disabled.
        Dim dt As DataTable = GetCompanies()
        For Each dr As DataRow In dt.Rows
            Dim itm As New ListViewItem(CStr(dr(0)))
            itm.SubItems.Add(CStr(dr(1)))
            itm.SubItems.Add(CStr(dr(2)))
            ' The Tag keeps all five query columns as text in query order: code, name, currency
            ' code, currency title, symbol. TakeActionNow reads them back by these same indexes.
            ' ISNULL and the '' literals keep columns 1 to 4 as strings.
            itm.Tag = New String() {CStr(dr(0)), CStr(dr(1)), CStr(dr(2)), CStr(dr(3)), CStr(dr(4))}
            lvwCompanies.Items.Add(itm)
        Next
        If lvwCompanies.Items.Count > 0 Then
            ' Selecting the first row lets OK act at once without a click.
            lvwCompanies.Items(0).Selected = True
        Else
            Me.DisableOKButton()
        End If

    End Sub

    Private Function GetCompanies() As DataTable

        Dim dt As New DataTable
        Dim strSQL As String
        Dim cn As New SqlConnection(mstrConnectString)

        ' Each of the three queries returns five columns in the same order, because Load and
        ' TakeActionNow read them by position.
        If mintDreamVersion = 0 Then
            strSQL = "SELECT C.COMPANY," & vbNewLine
            strSQL &= " ISNULL(C.NAME,'')," & vbNewLine
            strSQL &= " ISNULL(C.HOME_CURRENCY,'')," & vbNewLine
            strSQL &= " ISNULL(CU.TITLE,'')," & vbNewLine
            strSQL &= " ISNULL(CU.SYMBOL,'')" & vbNewLine
            strSQL &= " FROM DSDBA.COMPANIES C" & vbNewLine
            strSQL &= " LEFT JOIN DSDBA.CURRENCY CU" & vbNewLine
            strSQL &= " ON CU.CURRENCY = C.HOME_CURRENCY" & vbNewLine
            ' Super-user groups get no WHERE and see every company. Other groups see only the
            ' companies linked to them in USERGROUP_COMPANIES.
            If Not clsTaltavelLookups.UsergroupIsSuperUser(mstrUserGroup) Then
                strSQL &= " WHERE C.COMPANY IN (SELECT UC.COMPANY" & vbNewLine
                strSQL &= " FROM DSDBA.USERGROUP_COMPANIES UC" & vbNewLine
                strSQL &= " WHERE UC.USER_GROUP = @UserGroup)" & vbNewLine
            End If
            strSQL &= " ORDER BY C.COMPANY"
        ElseIf mblnMELRETIXDatabase Then
            strSQL = "SELECT M.COMPANYCODE," & vbNewLine
            strSQL &= " ISNULL(M.TITLE,'')," & vbNewLine
            ' This database has no currency columns here, so three empty literals keep the
            ' five-column shape.
            strSQL &= " '', '', ''" & vbNewLine
            strSQL &= " FROM M_COMPANY M" & vbNewLine
            Select Case mstrUserGroup
                ' The empty case leaves out the WHERE, so these two groups list every company.
                Case "SQSDBA", "PSFADMIN"
                Case Else
                    strSQL &= " WHERE M.COMPANYCODE IN (SELECT D.COMPANYCODE" & vbNewLine
                    strSQL &= " FROM SQSDBA.D_COMPANY D" & vbNewLine
                    strSQL &= " WHERE D.[APPLICATION] = 'Accounting'" & vbNewLine
                    strSQL &= " AND D.GROUP_ID = @GroupId)" & vbNewLine
            End Select
            strSQL &= " ORDER BY M.COMPANYCODE"
        Else
            strSQL = "SELECT M.COMPANYCODE," & vbNewLine
            strSQL &= " ISNULL(M.TITLE,'')," & vbNewLine
            strSQL &= " ISNULL(M.CURRENCY,'')," & vbNewLine
            strSQL &= " ISNULL(C.TITLE,'')," & vbNewLine
            strSQL &= " ISNULL(C.SYMBOL,'')" & vbNewLine
            strSQL &= " FROM SQSDBA.M_COMPANY M" & vbNewLine
            strSQL &= " LEFT JOIN SQSDBA.M_CURRENCY C" & vbNewLine
            strSQL &= " ON C.CURRENCY = M.CURRENCY" & vbNewLine
            Select Case mstrUserGroup
                Case "SQSDBA", "PSFADMIN"
                Case Else
                    strSQL &= " WHERE EXISTS (SELECT 'x' FROM SQSDBA.D_COMPANY D" & vbNewLine
                    ' A D_COMPANY row for the group with the code 'ALL_COMPANIES' satisfies EXISTS
                    ' for every company row.
                    strSQL &= " WHERE (D.COMPANYCODE = M.COMPANYCODE OR D.COMPANYCODE = 'ALL_COMPANIES')" & vbNewLine
                    strSQL &= " AND D.SQSUSERGROUP = @UserGroup)" & vbNewLine
            End Select
            strSQL &= " ORDER BY M.COMPANYCODE"
        End If

        Try
            cn.Open()
            Dim cmd As New SqlCommand(strSQL, cn)
            ' A parameter is added only when its placeholder is in the text, since the unfiltered
            ' queries have none. For example, group "SQSDBA" on the Dream query builds no WHERE
            ' and adds no parameters.
            If strSQL.Contains("@UserGroup") Then cmd.Parameters.AddWithValue("@UserGroup", If(mstrUserGroup, ""))
            If strSQL.Contains("@GroupId") Then cmd.Parameters.AddWithValue("@GroupId", CStr(mintGroupId))
            Dim da As New SqlDataAdapter(cmd)
            ' If this fails, the message below is shown and dt is returned with no rows.
            da.Fill(dt)
        Catch ex As Exception
            MessageBox.Show("The companies could not be read:" & vbNewLine & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
        ' Closing sits after the Try, so it runs after both success and a caught failure.
        cn.Close()

        Return dt

    End Function

    Private Sub frmCompanies_TakeActionNow() Handles Me.TakeActionNow

        If lvwCompanies.SelectedItems.Count = 0 Then
            MessageBox.Show("You must choose a company!", Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' The indexes match the Tag array built in Load.
        Dim strValues() As String = CType(lvwCompanies.SelectedItems(0).Tag, String())
        mcSelectedCompany = New ssdlCompany
        mcSelectedCompany.CompanyCode = strValues(0)
        mcSelectedCompany.CompanyName = strValues(1)
        ' The query has no separate short name, so the full name fills both.
        mcSelectedCompany.CompanyShortName = strValues(1)
        mcSelectedCompany.HomeCurrency = strValues(2)
        mcSelectedCompany.HomeCurrencyTitle = strValues(3)
        mcSelectedCompany.HomeCurrencySymbol = strValues(4)

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        ' Setting DialogResult closes a modal form on its own; a modeless one must be closed here.
        If Not Me.Modal Then Me.Close()

    End Sub

    Private Sub lvwCompanies_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwCompanies.DoubleClick
        ' Double-clicking a row runs the same checks and selection as OK.
        frmCompanies_TakeActionNow()
    End Sub

    Public Property ConnectString() As String
        Get
            Return mstrConnectString
        End Get
        Set(ByVal value As String)
            mstrConnectString = If(value, "")
        End Set
    End Property

    Public Property UserGroup() As String
        Get
            Return mstrUserGroup
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as "", so the Select Case checks and the @UserGroup value never
            ' see Nothing.
            mstrUserGroup = If(value, "")
        End Set
    End Property

    Public Property DreamVersion() As Integer
        Get
            Return mintDreamVersion
        End Get
        Set(ByVal value As Integer)
            mintDreamVersion = value
        End Set
    End Property

    Public Property MELRETIXDatabase() As Boolean
        Get
            Return mblnMELRETIXDatabase
        End Get
        Set(ByVal value As Boolean)
            mblnMELRETIXDatabase = value
        End Set
    End Property

    Public Property GroupId() As Integer
        Get
            Return mintGroupId
        End Get
        Set(ByVal value As Integer)
            mintGroupId = value
        End Set
    End Property

    ''' <summary>
    ''' After Cancel this is still the empty instance made at construction, or the one chosen
    ''' earlier.
    ''' </summary>
    Public ReadOnly Property SelectedCompany() As ssdlCompany
        Get
            Return mcSelectedCompany
        End Get
    End Property

End Class
