Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsTaltavelPopulate

#Region "Departments"

    ''' <summary>
    ''' Returns datatable of existing Taltavel Departments
    ''' </summary>
    ''' <param name="dl"></param>
    ''' <param name="blnActiveOnly">(Optional) to return only Active Departments = Default(false) - Returns I and A)</param>
    ''' <param name="blnWithStatus">(Optional) to add Inactive to the description of Inactives = Default(False)</param>
    ''' <returns></returns>
    ''' <remarks>Returns CODE and DESCRIPTION</remarks>
    Public Shared Function GetDepartmentsDataTable(dl As clsDatabaseLogon, Optional ByVal blnActiveOnly As Boolean = False, Optional blnWithStatus As Boolean = False) As DataTable
        Dim dtaLookup As DataTable = Nothing

        Using conLookup As New SqlConnection   'database connection
        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        Dim sqlLookup As String
        ' Departments get sequence 2 and the prompt row gets 1, so ORDER BY 1, 3 puts the prompt
        ' first and then sorts departments by description.
        sqlLookup = "SELECT 2," & vbCrLf
        sqlLookup &= " DEPARTMENT AS CODE," & vbCrLf
        If blnWithStatus Then
            ' The marker is added only for status 'I', so "Sales" becomes "Sales (Inactive)". With
            ' blnActiveOnly set there are no 'I' rows left to mark.
            sqlLookup &= " DESCRIPTION + CASE WHEN STATUS = 'I' THEN ' (Inactive)' ELSE '' END AS DESCRIPTION" & vbCrLf
        Else
            sqlLookup &= " DESCRIPTION" & vbCrLf
        End If
        sqlLookup &= " FROM DSDBA.DEPARTMENTS" & vbCrLf
        sqlLookup &= " WHERE COMPANY = @COMPANY" & vbCrLf
        If blnActiveOnly Then sqlLookup &= " AND STATUS = 'A'" & vbCrLf
        sqlLookup &= " UNION" & vbCrLf
        sqlLookup &= " SELECT 1," & vbCrLf
        ' 'XXXX' is the value of the prompt row, not a department code.
        sqlLookup &= " 'XXXX'," & vbCrLf
        sqlLookup &= " '<Select Department>'" & vbCrLf
        sqlLookup &= " ORDER BY 1, 3"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        cmdLookup.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ' The prompt row is always unioned in, so this test passes whenever Fill succeeds.
        If dstLookup.Tables(0).Rows.Count > 0 Then
            dtaLookup = dstLookup.Tables(0)
        End If

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()
        End Using
        Return dtaLookup

    End Function

    ''' <summary>
    ''' Populated list-box with existing Taltavel Departments
    ''' </summary>
    ''' <param name="dl"></param>
    ''' <param name="ctlToPop">list-box Control</param>
    ''' <param name="blnBlank">to pre-add a blank Department</param>
    ''' <remarks>Populates with CODE + DESCRIPTION</remarks>
    Public Shared Sub PopulateDepartmentList(dl As clsDatabaseLogon, ctlToPop As ListBox, ByVal blnBlank As Boolean)
        Using conLookup As New SqlConnection   'database connection
        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        Dim sqlLookup As String
        ' Under SQL Server's default concatenation setting a NULL part makes the whole result
        ' NULL, so a department with no description gives an empty entry.
        sqlLookup = "SELECT DEPARTMENT + ' : ' + DESCRIPTION"
        sqlLookup &= " FROM DSDBA.DEPARTMENTS"
        sqlLookup &= " WHERE COMPANY = @COMPANY"
        ' Below this version no status filter is applied, so inactive departments are listed too.
        If dl.TaltavelVersion >= 282 Then sqlLookup &= " AND STATUS = 'A'"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        cmdLookup.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")
        Dim drwLookup As DataRow
        Dim intRowCounter As Integer

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ctlToPop.Items.Clear()
        If blnBlank Then
            ctlToPop.Items.Add("0000 : [Department Blank]")
        End If
        For intRowCounter = 0 To dstLookup.Tables(0).Rows.Count - 1

            'CODE + DESCRIPTION
            drwLookup = dstLookup.Tables(0).Rows(intRowCounter)
            ctlToPop.Items.Add(drwLookup(0))
        Next

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        ' Index 0 is selected only when there is at least one item, either the blank line or a
        ' department.
        If ctlToPop.Items.Count > 0 Then ctlToPop.SelectedIndex = 0

        End Using
    End Sub

    ''' <summary>
    ''' Populate dropdown with Departments  
    ''' </summary>
    ''' <param name="dl"></param>
    ''' <param name="ctlToPop">combo-box Control</param>
    ''' <param name="blnSelect">to include <Select Department> at first line</param>
    ''' <param name="strName">department caption to use with <Select </=name> when finished</param>
    ''' <param name="blnAll">to include <All Department/s> at first line</param>
    ''' <param name="blnTwoCbos">Optional to indicate that there are two combosto populate</param>
    ''' <param name="ctlToPop2">Optional combo-box Control-2</param>
    ''' <param name="strRestrictForMaskSuffix">Optional masking to apply to Departments, with suffix in masking = #</param>
    ''' <param name="blnSkipPreselect">Optional to indicate NOT to pre-select the first Dept in the list</param>
    ''' <remarks>
    ''' Populates with CODE + DESCRIPTION
    ''' ALL DEPARTMENTS - all active = "ALL", <All Departments>, order after all Dept codes
    ''' </remarks>
    Public Shared Sub PopulateDepartmentCombo(dl As clsDatabaseLogon,
                                              ctlToPop As ComboBox,
                                              blnSelect As Boolean,
                                              strName As String,
                                              blnAll As Boolean,
                                              Optional ByVal blnTwoCbos As Boolean = False,
                                              Optional ByVal ctlToPop2 As ComboBox = Nothing,
                                              Optional ByVal strRestrictForMaskSuffix As String = "",
                                              Optional blnSkipPreselect As Boolean = False)

        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        sqlLookup = "SELECT 3,"
        ' The UNION takes its column names from this first SELECT, so binding to DEPARTMENT and
        ' DESCRIPTION works only while this SELECT stays first.
        sqlLookup &= " D. DEPARTMENT,"
        sqlLookup &= " D. DESCRIPTION"
        sqlLookup &= " FROM DSDBA.DEPARTMENTS D"
        sqlLookup &= " WHERE D.COMPANY = @COMPANY"
        If dl.TaltavelVersion >= 282 Then sqlLookup &= " AND D.STATUS = 'A'"
        If strRestrictForMaskSuffix <> "" Then
            sqlLookup &= " AND EXISTS(SELECT 'x'" & vbCrLf
            sqlLookup &= " FROM SQSDBA.M_NOMINAL" & vbCrLf
            ' The department code is appended to the mask: 'aaa' is added and then replaced, so
            ' mask "1000" with department "D01" gives nominal "1000D01". Any 'aaa' already in the
            ' mask is replaced by the department code too. Only departments with a matching
            ' nominal are kept.
            sqlLookup &= " WHERE NOMINAL = REPLACE(@MASK + 'aaa', 'aaa', D. DEPARTMENT))"
        End If
        If blnSelect Then
            sqlLookup = sqlLookup & " UNION"
            sqlLookup = sqlLookup & " SELECT 1,"
            sqlLookup = sqlLookup & " 'XXXX',"
            ' With strName "Cost Centre" this gives "<Select Cost Centre>", and the all line below
            ' gives "<All Cost Centres>". A null name gives "<Select >".
            sqlLookup = sqlLookup & " '<Select ' + @NAME + '>'"
            intSeq += 1
        End If
        If blnAll Then
            sqlLookup = sqlLookup & " UNION"
            sqlLookup = sqlLookup & " SELECT 2,"
            sqlLookup = sqlLookup & " 'ALL',"
            sqlLookup = sqlLookup & " '<All ' + @NAME + 's>'"
            intSeq += 1
        End If
        sqlLookup = sqlLookup & " ORDER BY 1, 3"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        cmdLookup.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
        cmdLookup.Parameters.AddWithValue("@MASK", If(strRestrictForMaskSuffix, ""))
        cmdLookup.Parameters.AddWithValue("@NAME", If(strName, ""))
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ' True when there is exactly one real department besides the prompt lines. With both
        ' prompts intSeq is 2, so three rows means one department, and it sits at index 2 because
        ' the prompts sort first.
        If dstLookup.Tables(0).Rows.Count = intSeq + 1 Then
            blnOneOnList = True
        End If

        ctlToPop.DataSource = dstLookup.Tables(0)
        ctlToPop.ValueMember = "DEPARTMENT"
        ctlToPop.DisplayMember = "DESCRIPTION"

        If blnTwoCbos Then

            ctlToPop2.DataSource = Nothing
            ctlToPop2.DataSource = dstLookup.Tables(0)
            ctlToPop2.ValueMember = "DEPARTMENT"
            ctlToPop2.DisplayMember = "DESCRIPTION"

        End If

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        Try
            'preselect first in list if is one or more and select required
            If blnOneOnList Then
                If Not blnSkipPreselect Then
                    ' The prompts have sequence 1 and 2 and departments have 3, so index intSeq is
                    ' the lone department.
                    ctlToPop.SelectedIndex = intSeq
                Else
                    ctlToPop.SelectedIndex = 0
                End If
            Else
                ctlToPop.SelectedIndex = 0
            End If

            If blnTwoCbos Then
                If blnOneOnList Then
                    If Not blnSkipPreselect Then
                        ctlToPop2.SelectedIndex = intSeq
                    Else
                        ctlToPop2.SelectedIndex = 0
                    End If
                Else
                    ctlToPop2.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            ' Reached when setting the index fails, for example on an empty list. The control is
            ' then left with no selection.
            ctlToPop.SelectedIndex = -1
            If blnTwoCbos Then
                ctlToPop2.SelectedIndex = -1
            End If
        End Try

        End Using
    End Sub

#End Region
#Region "Divisions"

    ''' <summary>
    ''' Populate dropdown with Divisions
    ''' </summary>
    ''' <param name="dl"></param>
    ''' <param name="ctlToPop">combo-box Control</param>
    ''' <param name="blnSelect">to include <Select Division> at first line</param>
    ''' <param name="strName">division caption to use with <Select </=name> when finished</param>
    ''' <remarks>Populates with CODE + DESCRIPTION</remarks>
    Public Shared Sub PopulateDivisionCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox, blnSelect As Boolean, strName As String)
        Using conLookup As New SqlConnection   'database connection
        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        Dim sqlLookup As String
        sqlLookup = "SELECT DIVISION,"
        sqlLookup &= " DESCRIPTION"
        sqlLookup &= " FROM DSDBA.DIVISIONS"
        sqlLookup &= " WHERE COMPANY = @COMPANY"
        If blnSelect Then
            sqlLookup &= " UNION"
            sqlLookup &= " SELECT 'XXXX',"
            sqlLookup = sqlLookup & " '<Select ' + @NAME + '>'"
        End If
        ' There is no sequence column here, so the prompt row sorts by its description among the
        ' divisions and is not forced to the top. Index 0 selects whichever row sorts first.
        sqlLookup &= " ORDER BY 2"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        cmdLookup.Parameters.AddWithValue("@COMPANY", If(dl.CompanyCode, ""))
        cmdLookup.Parameters.AddWithValue("@NAME", If(strName, ""))
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ctlToPop.DataSource = dstLookup.Tables(0)
        ctlToPop.ValueMember = "DIVISION"
        ctlToPop.DisplayMember = "DESCRIPTION"

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        Try
            ctlToPop.SelectedIndex = 0
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        End Using
    End Sub

    ''' <summary>
    ''' Populate dropdown with Taltavel Budget Masters 
    ''' </summary>
    ''' <param name="dl"></param>
    ''' <param name="ctlToPop">combo-box Control</param>
    ''' <remarks>Populates with CODE + TITLE</remarks>
    Public Shared Sub PopulateTaltavelBudgetCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox)
        Using conLookup As New SqlConnection   'database connection
        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        Dim sqlLookup As String
        ' There is no company filter, so budget masters from every company are listed.
        sqlLookup = "SELECT BUDGETCODE, TITLE"
        sqlLookup &= " FROM DSDBA.BUDGETS_MASTERS"
        sqlLookup &= " ORDER BY BUDGETCODE"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")
        Dim drwLookup As DataRow
        Dim intRowCounter As Integer

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ctlToPop.Items.Clear()
        ' The prompt is added in code at index 0, so selecting index 0 below always finds an item.
        ctlToPop.Items.Add("<Select Budget>")
        For intRowCounter = 0 To dstLookup.Tables(0).Rows.Count - 1

            'CODE + TITLE
            drwLookup = dstLookup.Tables(0).Rows(intRowCounter)
            ctlToPop.Items.Add(drwLookup(0) & " : " & drwLookup(1))

        Next

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        Try
            ctlToPop.SelectedIndex = 0
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        End Using
    End Sub

#End Region
#Region "Currency"

    ''' <summary>
    ''' Returns datatable of existing Taltavel Currencies
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <returns>datatable</returns>
    ''' <remarks>Populates with CODE + DESCRIPTION</remarks>
    Public Shared Function GetCurrencyDatatable(dl As clsDatabaseLogon) As DataTable
        Dim dtaLookup As DataTable = Nothing

        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String = ""
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        sqlLookup = "SELECT 2," & vbCrLf
        sqlLookup &= " [CURRENCY] AS CODE," & vbCrLf
        sqlLookup &= " TITLE AS DESCRIPTION" & vbCrLf
        ' A non-zero DreamVersion reads currencies from SQSDBA.M_CURRENCY. Otherwise they come
        ' from DSDBA.[CURRENCY].
        If dl.DreamVersion > 0 Then
            sqlLookup &= " FROM SQSDBA.M_CURRENCY" & vbCrLf
        Else
            sqlLookup &= " FROM DSDBA.[CURRENCY]" & vbCrLf
        End If
        sqlLookup &= " UNION" & vbCrLf
        sqlLookup &= " SELECT 1," & vbCrLf
        sqlLookup &= " 'XXX' AS CODE," & vbCrLf
        sqlLookup &= " '<Select Currency>' as DESCRIPTION" & vbCrLf
        sqlLookup &= " ORDER BY 1, 3"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        If dstLookup.Tables(0).Rows.Count = 2 Then
            blnOneOnList = True '?necessary - not used
        End If

        dtaLookup = dstLookup.Tables(0)

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        End Using
        Return dtaLookup

    End Function


    ''' <summary>
    ''' Populate dropdown with Taltavel Currencies
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <param name="ctlToPop">Combo-box to populate</param>
    ''' <param name="blnCodeAndTitle">true to include code in title ie "CODE + : + TITLE"</param>
    ''' <param name="blnExcDNY">Ooptional to exclude Do Not Use titled</param>
    ''' <param name="intMaxLen">Optional max length</param>
    ''' <remarks>Populates with CODE + DESCRIPTION</remarks>
    Public Shared Sub PopulateCurrencyCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox, ByVal blnCodeAndTitle As Boolean, Optional ByVal blnExcDNY As Boolean = False, Optional ByVal intMaxLen As Short = 0)
        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String = ""
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        If dl.DreamVersion > 0 Then
            sqlLookup = "SELECT 2," & vbCrLf
            sqlLookup &= "[CURRENCY] AS CODE," & vbCrLf
            If blnCodeAndTitle Then
                sqlLookup &= " [CURRENCY] + ': ' + TITLE AS DESCRIPTION" & vbCrLf
            Else
                sqlLookup &= " TITLE AS DESCRIPTION" & vbCrLf
            End If
            sqlLookup &= " FROM SQSDBA.M_CURRENCY" & vbCrLf
        Else
            sqlLookup = "SELECT 2," & vbCrLf
            sqlLookup &= "[CURRENCY] AS CODE," & vbCrLf
            If blnCodeAndTitle Then
                sqlLookup &= " [CURRENCY] + ': ' + TITLE AS DESCRIPTION" & vbCrLf
            Else
                sqlLookup &= " TITLE AS DESCRIPTION" & vbCrLf
            End If
            sqlLookup &= " FROM DSDBA.[CURRENCY]" & vbCrLf
        End If
        ' Filters are appended before UNION, so they limit only the currency rows and never remove
        ' the prompt row.
        If blnExcDNY Then
            sqlLookup &= " WHERE TITLE <> 'DO NOT USE'" & vbCrLf
        End If
        ' WHERE is written once, by the title filter if it is present and otherwise here. Any
        ' further filter must follow the same rule.
        If intMaxLen > 0 Then
            If blnExcDNY Then
                sqlLookup &= " AND"
            Else
                sqlLookup &= " WHERE"
            End If
            ' This matches a maximum length: with intMaxLen 3, a 4-character code is left out.
            ' intMaxLen is a Short, so only an integer is written into the text.
            sqlLookup &= " LEN([CURRENCY]) <= " & intMaxLen & vbCrLf
        End If
        sqlLookup &= " UNION" & vbCrLf
        sqlLookup &= " SELECT 1," & vbCrLf
        sqlLookup &= " 'XXX' AS CODE," & vbCrLf
        sqlLookup &= " '<Select Currency>' as DESCRIPTION" & vbCrLf
        sqlLookup &= " ORDER BY 1, 3"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ' Two rows means the prompt plus one currency, which is then preselected at index 1.
        If dstLookup.Tables(0).Rows.Count = 2 Then
            blnOneOnList = True
        End If

        ' Clearing the binding first lets the control be rebound when it is repopulated.
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstLookup.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        Try
            If blnOneOnList Then
                ctlToPop.SelectedIndex = 1
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        End Using
    End Sub

    ''' <summary>
    ''' Populate list-box with Taltavel Currencies
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <param name="ctlToPop">List-box to populate</param>
    ''' <param name="blnCodeAndTitle">true to include code in title ie "CODE + : + TITLE"</param>
    ''' <param name="blnExcDNY">true to omit Currrencies with title of "DO NOT USE"</param>
    ''' <remarks>code + title</remarks>
    Public Shared Sub PopulateCurrencyList(dl As clsDatabaseLogon, ctlToPop As ListBox, ByVal blnCodeAndTitle As Boolean, Optional ByVal blnExcDNY As Boolean = False)
        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String = ""
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        If dl.DreamVersion > 0 Then
            sqlLookup = "SELECT [CURRENCY] AS CODE," & vbCrLf
            If blnCodeAndTitle Then
                sqlLookup &= " [CURRENCY] + ': ' + TITLE AS DESCRIPTION" & vbCrLf
            Else
                sqlLookup &= " TITLE AS DESCRIPTION" & vbCrLf
            End If
            sqlLookup &= " FROM SQSDBA.M_CURRENCY" & vbCrLf
            If blnExcDNY Then
                sqlLookup &= " WHERE TITLE <> 'DO NOT USE'" & vbCrLf
            End If
        Else
            sqlLookup = "SELECT [CURRENCY] AS CODE," & vbCrLf
            If blnCodeAndTitle Then
                sqlLookup &= " [CURRENCY] + ': ' + TITLE AS DESCRIPTION" & vbCrLf
            Else
                sqlLookup &= " TITLE AS DESCRIPTION" & vbCrLf
            End If
            sqlLookup &= " FROM DSDBA.[CURRENCY]" & vbCrLf
            If blnExcDNY Then
                sqlLookup &= " WHERE TITLE <> 'DO NOT USE'" & vbCrLf
            End If
        End If
        sqlLookup &= " ORDER BY 2"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        If dstLookup.Tables(0).Rows.Count = 2 Then
            blnOneOnList = True
        End If

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstLookup.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        ' A bound list box selects its first row on binding. Setting -1 clears that, so nothing
        ' starts selected.
        ctlToPop.SelectedIndex = -1

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        End Using
    End Sub

    ''' <summary>
    ''' Populate Listview with Taltavel Currencies
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <param name="ctlToPop">Listview to populate</param>
    ''' <remarks>code + title</remarks>
    Public Shared Sub PopulateCurrencyList(dl As clsDatabaseLogon, ctlToPop As ListView)
        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String = ""
        Dim intSeq As Short = 0

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        If dl.DreamVersion > 0 Then
            sqlLookup = "SELECT [CURRENCY] AS CODE," & vbCrLf
            sqlLookup &= " TITLE AS DESCRIPTION" & vbCrLf
            sqlLookup &= " FROM SQSDBA.M_CURRENCY" & vbCrLf
        Else
            sqlLookup = "SELECT [CURRENCY] AS CODE," & vbCrLf
            ' Only this table marks the home currency with " (*)". The SQSDBA branch shows plain
            ' titles.
            sqlLookup &= " TITLE + CASE WHEN HOMECURRENCY = 'Y' THEN ' (*)' ELSE '' END AS DESCRIPTION" & vbCrLf
            sqlLookup &= " FROM DSDBA.[CURRENCY]" & vbCrLf
        End If
        sqlLookup &= " ORDER BY 2"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")
        Dim intRowCounter As Integer

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ctlToPop.Items.Clear()
        For intRowCounter = 0 To dstLookup.Tables(0).Rows.Count - 1

            ctlToPop.Items.Add(dstLookup.Tables(0).Rows(intRowCounter)(0))
            ' Items(intRowCounter) is the item just added, because the list was cleared before the
            ' loop.
            ctlToPop.Items(intRowCounter).SubItems.Add(dstLookup.Tables(0).Rows(intRowCounter)(1))

        Next

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        End Using
    End Sub

#End Region
#Region "VAT"

    ''' <summary>
    ''' Populate dropdown with VAT Ledger details
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <param name="ctlToPop">Combo to populate</param>
    ''' <param name="blnTitle">to show code or code+title</param>
    ''' <remarks>
    ''' Code = ledger
    ''' Title = ledger + title
    ''' Stays on first title selected if not changed or restored
    ''' </remarks>
    Public Shared Sub PopulateVATLedgersCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox, ByVal blnTitle As Boolean)
        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        sqlLookup = "SELECT 0," & vbCrLf
        sqlLookup &= " 'XX' AS CODE," & vbCrLf
        sqlLookup &= " '<Select VAT Ledger>' AS DESCRIPTION" & vbCrLf
        sqlLookup &= " UNION" & vbCrLf
        sqlLookup &= " SELECT 1," & vbCrLf
        sqlLookup &= " LEDGER AS CODE," & vbCrLf
        sqlLookup &= " LEDGER + ' : ' + TITLE AS DESCRIPTION" & vbCrLf
        sqlLookup &= " FROM SQSDBA.M_LEDGER" & vbCrLf
        sqlLookup &= " WHERE TYPE = 'X'" & vbCrLf
        ' A null INPUTALLOWED counts as 'N', so only ledgers flagged 'Y' are offered.
        sqlLookup &= " AND ISNULL(INPUTALLOWED,'N') = 'Y'" & vbCrLf
        sqlLookup &= " ORDER BY 1, 2"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        If dstLookup.Tables(0).Rows.Count = 2 Then
            blnOneOnList = True
        End If

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstLookup.Tables(0)
        ctlToPop.ValueMember = "CODE"
        If blnTitle Then
            ctlToPop.DisplayMember = "DESCRIPTION"
        Else
            ' When only codes are shown, the prompt row displays as "XX".
            ctlToPop.DisplayMember = "CODE"
        End If

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        Try
            If blnOneOnList Then
                ctlToPop.SelectedIndex = 1
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        End Using
    End Sub

    ''' <summary>
    ''' Populate dropdown with VAT Account details
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <param name="ctlToPop">Combo to populate</param>
    ''' <param name="strLedger">Ledger associated with the accounts</param>
    ''' <param name="blnTitle">to show code or code+title</param>
    ''' <param name="blnSelect">to add select line</param>
    ''' <returns>number of VAT Periods found</returns>
    ''' <remarks>
    ''' Code = ACCOUNT + TAXSTATUS + AUTOMATIC + ENDDATE
    ''' Title = ACCOUNT + TITLE
    ''' Status (taxstatus) O = OPEN, C = CLOSED
    ''' Affects (ledgers) A = AUTOMATIC, M = MANUAL
    ''' Stays on highlighted line if not changed or restored
    ''' </remarks>
    Public Shared Function PopulateVATAccountsCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox, ByVal strLedger As String, ByVal blnTitle As Boolean, Optional blnSelect As Boolean = False) As Integer
        Dim intVATPeriods As Integer = 0
        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        If blnSelect Then
            ' The prompt row puts its text in CODE as well, so it still reads as a prompt when
            ' only codes are shown. The NULLs pad it to the data row's columns.
            sqlLookup = "SELECT 1, '<Select VAT Period>' AS CODE," & vbCrLf
            sqlLookup &= " '<Select VAT Period>' AS DESCRIPTION," & vbCrLf
            sqlLookup &= " NULL,NULL,NULL" & vbCrLf
            ' UNION drops duplicate rows, so identical period rows collapse into one only when
            ' blnSelect is set.
            sqlLookup &= " UNION SELECT 2, A.ACCOUNT AS CODE," & vbCrLf
        Else
            sqlLookup = "SELECT A.ACCOUNT AS CODE," & vbCrLf
        End If
        sqlLookup &= " A.ACCOUNT + ' : ' + A.TITLE AS DESCRIPTION," & vbCrLf
        ' Any TAXSTATUS other than 'O', including null, is reported as 'C'. Any AUTOMATIC other
        ' than 'Y' is reported as 'M'.
        sqlLookup &= " CASE TA.TAXSTATUS WHEN 'O' THEN 'O' ELSE 'C' END," & vbCrLf
        sqlLookup &= " CASE TA.AUTOMATIC WHEN 'Y' THEN 'A' ELSE 'M' END," & vbCrLf
        sqlLookup &= " TA.ENDDATE"
        sqlLookup &= " FROM SQSDBA.M_TAXACCOUNT TA" & vbCrLf
        sqlLookup &= " INNER JOIN SQSDBA.M_ACCOUNT A" & vbCrLf
        sqlLookup &= " ON TA.LEDGER = A.LEDGER" & vbCrLf
        sqlLookup &= " AND TA.ACCOUNT = A.ACCOUNT" & vbCrLf
        sqlLookup &= " WHERE A.LEDGER = @LEDGER" & vbCrLf
        If blnSelect Then
            ' With the sequence column present, column 6 is ENDDATE, so the newest period comes
            ' right under the prompt. Without it the columns shift, so ENDDATE is named instead.
            sqlLookup &= " ORDER BY 1, 6 DESC"
        Else
            sqlLookup &= " ORDER BY TA.ENDDATE DESC"
        End If

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        cmdLookup.Parameters.AddWithValue("@LEDGER", If(strLedger, ""))
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        ' The count excludes the prompt row when blnSelect is set: three periods return 3.
        intVATPeriods = dstLookup.Tables(0).Rows.Count
        If blnSelect Then intVATPeriods -= 1

        If intVATPeriods = intSeq + 1 Then
            blnOneOnList = True
        End If

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstLookup.Tables(0)
        ctlToPop.ValueMember = "CODE"
        If blnTitle Then
            ctlToPop.DisplayMember = "DESCRIPTION"
        Else
            ctlToPop.DisplayMember = "CODE"
        End If

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        Try
            'preselect first in list if is one or more and select required
            If blnOneOnList Then
                ctlToPop.SelectedIndex = intSeq
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        End Using
        Return intVATPeriods

    End Function

    ''' <summary>
    ''' Populate dropdown with Nominals in the Ledger
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <param name="ctlToPop">Combo to populate</param>
    ''' <param name="strLedger">Ledger associated with the accounts</param>
    ''' <remarks>
    ''' Code = NOMINAL
    ''' Title = NOMINAL + TITLE
    ''' Stays on highlighted line if not changed or restored
    ''' </remarks>
    Public Shared Sub PopulateVATNominalCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox, ByVal strLedger As String)

        Dim conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        Try
            sqlLookup = "SELECT NOMINAL AS CODE," & vbCrLf
            sqlLookup &= " NOMINAL + ' : ' + TITLE AS DESCRIPTION" & vbCrLf
            sqlLookup &= " FROM SQSDBA.M_NOMINAL" & vbCrLf
            sqlLookup &= " WHERE LEDGER = @LEDGER" & vbCrLf
            sqlLookup &= " ORDER BY NOMINAL"

            Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
            cmdLookup.Parameters.AddWithValue("@LEDGER", If(strLedger, ""))
            Dim adpLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")

            adpLookup.SelectCommand = cmdLookup
            adpLookup.Fill(dstLookup, "Lookup")

            If dstLookup.Tables(0).Rows.Count = intSeq + 1 Then
                blnOneOnList = True
            End If

            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = dstLookup.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"

            adpLookup = Nothing
            dstLookup = Nothing
        Finally
            conLookup.Close()
        End Try

        Try
            If blnOneOnList Then
                ctlToPop.SelectedIndex = intSeq
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Populate dropdown with Rates
    ''' </summary>
    ''' <param name="dl">Database Logon</param>
    ''' <param name="ctlToPop">Combo to populate</param>
    ''' <param name="strVATcode">Optional VAT Code</param>
    ''' <remarks>Populates with CODE = DESCRIPTION</remarks>
    Public Shared Sub PopulateVATRateCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox, Optional strVATcode As String = "")
        Dim conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        Try
            ' DISTINCT shows a rate once even when several tax codes share it. With no ORDER BY,
            ' the rates come in whatever order SQL Server returns.
            sqlLookup = "SELECT DISTINCT TAX_RATE AS CODE" & vbCrLf
            sqlLookup &= " FROM DSDBA.VAT_RATES" & vbCrLf
            If strVATcode <> "" Then sqlLookup &= " WHERE TAX_CODE = @TAXCODE" & vbCrLf

            Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
            ' The parameter is added even when no WHERE uses it. SQL Server accepts a declared
            ' parameter the text does not reference.
            cmdLookup.Parameters.AddWithValue("@TAXCODE", If(strVATcode, ""))
            Dim adpLookup As New SqlDataAdapter
            Dim dstLookup As New DataSet("dsLookup")

            adpLookup.SelectCommand = cmdLookup
            adpLookup.Fill(dstLookup, "Lookup")

            If dstLookup.Tables(0).Rows.Count = intSeq + 1 Then
                blnOneOnList = True
            End If

            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = dstLookup.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "CODE"

            adpLookup = Nothing
            dstLookup = Nothing
        Finally
            conLookup.Close()
        End Try

        Try
            If blnOneOnList Then
                ctlToPop.SelectedIndex = intSeq
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Populate dropdown with VAT codes
    ''' </summary>
    ''' <param name="dl"></param>
    ''' <param name="ctlToPop">Combo_box to populate</param>
    ''' <param name="blnIncNone">False not to add "None" line to beginning of list (default)</param>
    ''' <param name="blnIncSelect">False not to add "Select Tax code" line to beginning of list (default)</param>
    ''' <param name="strModule">Optional 2-char code of module to create VAT Code only applicable to that module</param>
    Public Shared Sub PopulateVATCodeCombo(dl As clsDatabaseLogon, ctlToPop As ComboBox, Optional ByVal blnIncNone As Boolean = False, Optional ByVal blnIncSelect As Boolean = False, Optional ByVal strModule As String = "")
        Using conLookup As New SqlConnection   'database connection
        Dim sqlLookup As String
        Dim intSeq As Short = 0
        Dim blnOneOnList As Boolean = False

        conLookup.ConnectionString = dl.ConnectString
        conLookup.Open()

        'sql to get lookup
        sqlLookup = "SELECT 2," & vbCrLf
        sqlLookup &= " V.TAX_CODE AS CODE," & vbCrLf
        sqlLookup &= " V.DESCRIPTION" & vbCrLf
        sqlLookup &= " FROM DSDBA.VAT V" & vbCrLf
        If strModule <> "" Then
            ' A tax code with several nominal rows can appear more than once here. Only the UNION
            ' added by a prompt line removes such duplicates.
            sqlLookup &= " INNER JOIN DSDBA.VAT_NOMINALS N" & vbCrLf
            sqlLookup &= " ON N.TAX_CODE = V.TAX_CODE" & vbCrLf
            ' "SA" keeps codes whose nominals have INPUTS 'N'. Every other non-empty module keeps
            ' INPUTS 'Y'.
            Select Case strModule
                Case "SA"
                    sqlLookup &= " WHERE N.INPUTS = 'N'" & vbCrLf
                Case Else
                    sqlLookup &= " WHERE N.INPUTS = 'Y'" & vbCrLf
            End Select
        End If
        If blnIncNone Then
            sqlLookup &= " UNION SELECT 1," & vbCrLf
            sqlLookup &= " 'XX' AS CODE," & vbCrLf
            sqlLookup &= " '<None>' AS DESCRIPTION" & vbCrLf
            ' The prompt is selected from DSDBA.VAT, so it repeats once per VAT row and UNION
            ' folds the copies into one. When DSDBA.VAT is empty no prompt line appears.
            sqlLookup &= " FROM DSDBA.VAT" & vbCrLf
        End If
        If blnIncSelect Then
            ' If both prompts are requested they share sequence 1 and code 'XX', so ORDER BY 1, 2
            ' does not fix their order relative to each other.
            sqlLookup &= " UNION SELECT 1," & vbCrLf
            sqlLookup &= " 'XX' AS CODE," & vbCrLf
            sqlLookup &= " '<Select VAT Rate>' AS DESCRIPTION" & vbCrLf
            sqlLookup &= " FROM DSDBA.VAT" & vbCrLf
        End If
        ' The prompts (1) sort before the codes (2), and the codes then follow in TAX_CODE order.
        sqlLookup &= " ORDER BY 1, 2"

        Dim cmdLookup As New SqlCommand(sqlLookup, conLookup)  'command object to run sql statement
        Dim adpLookup As New SqlDataAdapter
        Dim dstLookup As New DataSet("dsLookup")

        adpLookup.SelectCommand = cmdLookup
        adpLookup.Fill(dstLookup, "Lookup")

        If dstLookup.Tables(0).Rows.Count = intSeq + 1 Then
            blnOneOnList = True
        End If

        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = dstLookup.Tables(0)
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        adpLookup = Nothing
        dstLookup = Nothing

        conLookup.Close()

        Try
            'preselect first in list if is one or more and select required
            If blnOneOnList Then
                ctlToPop.SelectedIndex = intSeq
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        End Using
    End Sub

#End Region

End Class
