Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsTaltavelPopulate

#Region "Messages and Languages"

    ''' <summary>
    ''' Binds the list box to the message masters of PCSDBA.M_MESSAGE_MASTERS, sorted by name: the
    ''' value is MESSAGE_ID and the text is MESSAGE_NAME. A non-blank strMessageType lists only
    ''' messages of that type. Nothing is selected afterwards.
    ''' </summary>
    Public Shared Sub PopulateMessageList(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ListBox, ByVal strMessageType As String)

        Dim cn As New SqlConnection
        Dim strSQL As String

        strSQL = "SELECT MESSAGE_ID," & vbNewLine
        strSQL &= " MESSAGE_NAME" & vbNewLine
        strSQL &= " FROM PCSDBA.M_MESSAGE_MASTERS" & vbNewLine
        If strMessageType <> "" Then
            strSQL &= " WHERE MESSAGE_TYPE = @MessageType" & vbNewLine
        End If
        strSQL &= " ORDER BY MESSAGE_NAME"

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@MessageType", If(strMessageType, ""))
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")

        ctlToPop.DataSource = Nothing
        ctlToPop.Items.Clear()
        ctlToPop.DataSource = ds.Tables(0)
        ctlToPop.ValueMember = "MESSAGE_ID"
        ctlToPop.DisplayMember = "MESSAGE_NAME"
        ctlToPop.SelectedIndex = -1

        da = Nothing
        ds = Nothing
        cn.Close()

    End Sub

    ''' <summary>
    ''' Returns the languages of PCSDBA.M_LANGUAGES as CODE, DESCRIPTION sorted by name, with a
    ''' "&lt;Select Language&gt;" row of code "" first when blnIncSelect is set.
    ''' </summary>
    Public Shared Function GetLanguages(ByVal dl As clsDatabaseLogon, ByVal blnIncSelect As Boolean) As DataTable

        Dim cn As New SqlConnection
        Dim strSQL As String

        ' The constant first column keeps the placeholder ahead of the names.
        strSQL = "SELECT 2 AS SORTER," & vbNewLine
        strSQL &= " LANGUAGE_CODE AS CODE," & vbNewLine
        strSQL &= " LANGUAGAE_NAME AS DESCRIPTION" & vbNewLine
        strSQL &= " FROM PCSDBA.M_LANGUAGES" & vbNewLine
        If blnIncSelect Then
            strSQL &= " UNION" & vbNewLine
            strSQL &= " SELECT 1," & vbNewLine
            strSQL &= " ''," & vbNewLine
            strSQL &= " '<Select Language>'" & vbNewLine
        End If
        strSQL &= " ORDER BY 1, 3"

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Dim cmd As New SqlCommand(strSQL, cn)
        Dim da As New SqlDataAdapter
        Dim dt As New DataTable("Lookup")
        da.SelectCommand = cmd
        da.Fill(dt)
        ' The sort column is not part of the result the callers bind.
        dt.Columns.Remove("SORTER")

        da = Nothing
        cn.Close()

        Return dt

    End Function

#End Region

#Region "Periods"

    ''' <summary>
    ''' Fills the tree with one node per year code of DSDBA.PERIOD for the logon's company (node text
    ''' and key = YEARCODE), newest year first when blnNewestFirst is set (by its last period end),
    ''' oldest first otherwise. The tree is cleared first.
    ''' </summary>
    Public Shared Sub PopulateTaltavelYearTreeview(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As TreeView, ByVal blnNewestFirst As Boolean)

        Dim cn As New SqlConnection
        Dim strSQL As String

        strSQL = "SELECT YEARCODE," & vbNewLine
        strSQL &= " MAX(PERIODEND) AS YEAREND" & vbNewLine
        strSQL &= " FROM DSDBA.PERIOD" & vbNewLine
        strSQL &= " WHERE COMPANY = @Company" & vbNewLine
        strSQL &= " GROUP BY YEARCODE" & vbNewLine
        If blnNewestFirst Then
            strSQL &= " ORDER BY 2 DESC, 1 DESC"
        Else
            strSQL &= " ORDER BY 2, 1"
        End If

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        Dim da As New SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")

        ctlToPop.BeginUpdate()
        ctlToPop.Nodes.Clear()
        For Each dr As DataRow In ds.Tables(0).Rows
            ctlToPop.Nodes.Add(Trim(CStr(dr("YEARCODE"))), Trim(CStr(dr("YEARCODE"))))
        Next
        ctlToPop.EndUpdate()

        da = Nothing
        ds = Nothing
        cn.Close()

    End Sub

#End Region

#Region "Simple Lists"

    ''' <summary>
    ''' Fills the combo with the plain items "Active" and "Inactive"; callers read the first letter
    ''' of the text as the status code. Nothing is selected.
    ''' </summary>
    Public Shared Sub PopulateSimpleStatusCombo(ByVal ctlToPop As ComboBox)

        ctlToPop.DataSource = Nothing
        ctlToPop.Items.Clear()
        ctlToPop.Items.Add("Active")
        ctlToPop.Items.Add("Inactive")
        ctlToPop.SelectedIndex = -1

    End Sub

#End Region

End Class

''' <summary>
''' How PopulateLedgerCombo fills its combo: 1 code, 2 title, 3 code and title, bound to a table;
''' 11, 12 and 13 the same as plain items.
''' </summary>
Public Enum sseLedgerComboFillMethod
    Code = 1
    Title = 2
    CodeAndTitle = 3
    CodeItems = 11
    TitleItems = 12
    CodeAndTitleItems = 13
End Enum
