' Fills Windows Forms combo boxes and one list box with lookup rows from the ledger database, and
' also returns one such lookup as a DataTable. Each shared method builds a SELECT from its flags
' and the clsDatabaseLogon it is given, opens a new SqlConnection from that logon's connect string
' and fills a DataSet table named "Lookup". It then either binds the table through DataSource with
' CODE and DESCRIPTION members, or copies display strings into Items. Placeholder rows such as
' '<Select ...>' come either from a UNION with a low sort key or from items added in code, and
' most methods then set a default SelectedIndex, many with a Catch that falls back to -1. Table
' names, filters and columns switch on dl.DreamVersion and dl.MELRETIXDatabase, and no state is
' kept between calls.
Option Explicit On
Option Infer Off

Imports System.Data.SqlClient

''' <summary>
''' Holds only Shared members and no fields, so callers use it without an instance; the caller owns
''' the logon object and the control, and each method owns only the connection, command, adapter and
''' DataSet it creates.
''' </summary>
Public Class clsDreamPopulate

    ''' <summary>
    ''' Binds every company in M_COMPANY below a '&lt;Select Company&gt;' row. Open sits outside the
    ''' Try, so a connection failure reaches the caller, while failures in the query or binding are
    ''' swallowed and leave intRecCount at 0.
    ''' </summary>
    Public Shared Sub PopulateCompanyCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnUserLevelOnly As Boolean)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intRecCount As Integer

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()
        Try
            ' The literal first column is only a sort key, 0 for the placeholder and 1 for real
            ' rows, so ORDER BY 1 keeps '<Select Company>' at index 0; the order among companies
            ' is not fixed by this query. 'XXXX' is what SelectedValue returns while the
            ' placeholder is shown.
            strSQL = "SELECT 0," & vbNewLine
            strSQL = strSQL & " 'XXXX' AS 'CODE'," & vbNewLine
            strSQL = strSQL & " '<Select Company>' AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 1," & vbNewLine
            strSQL = strSQL & " COMPANYCODE AS 'CODE'," & vbNewLine
            strSQL = strSQL & " TITLE AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_COMPANY" & vbNewLine
            strSQL = strSQL & " ORDER BY 1"

            ' now set up command object
            SQLComm = New SqlCommand(strSQL, SQLConn)

            ' and data adaptor to run it
            SQLAdaptor = New SqlDataAdapter

            ' and a dataset which will hold the data
            SQLDS = New DataSet("dsLookup")

            ' set up adaptor then fill dataset with table
            SQLAdaptor.SelectCommand = SQLComm
            SQLAdaptor.Fill(SQLDS, "Lookup")

            ' check the number of records.
            intRecCount = SQLDS.Tables(0).Rows.Count()

            ' point ctltopop to table
            ctlToPop.DataSource = Nothing
            ' Resetting DataSource to Nothing first drops any earlier binding before the new table
            ' is attached; ValueMember and DisplayMember then name the CODE and DESCRIPTION
            ' aliases from the query.
            ctlToPop.DataSource = SQLDS.Tables(0)

            ' and set value/text members
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ' cleanup
            SQLAdaptor = Nothing
            SQLDS = Nothing
        Catch objError As Exception
        End Try

        ' Close runs whether or not the query failed, because the Catch above is empty and control
        ' always reaches this point once Open has succeeded.
        SQLConn.Close()

        ' select appropriate item ----
        ' if single company then select it, else select <Select>
        ' if no data in combobox(common on open dialogue with 'user' function
        ' then set to nothing
        Try
            ' Two rows means the placeholder plus exactly one company, so that company at index 1
            ' is selected and the combo disabled; this method never sets Enabled back to True.
            ' Otherwise, including zero rows after a failed query, index 0 is tried, and on an
            ' empty combo that setter throws and the Catch leaves nothing selected.
            If intRecCount = 2 Then
                ctlToPop.SelectedIndex = 1
                ctlToPop.Enabled = False
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Binds periods with PERIODEND as the value, so SelectedValue is the period end while the text
    ''' reads 'YEARCODE.PERIOD : TITLE'. Unlike the other combo methods here, it sets no
    ''' SelectedIndex itself after binding.
    ''' </summary>
    Public Shared Sub PopulateDreamPeriodEndCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnUserLevelOnly As Boolean, ByVal blnOpenOnly As Boolean, ByVal blnAllowAll As Boolean)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()
        Try
            ' The placeholder's CODE is the string '1/1/1970', and it carries '9999' and '00' in
            ' columns 4 and 5, the year and period columns sorted descending, so it comes ahead of
            ' periods whose year code sorts below '9999'. The leading 0/1 column is not part of
            ' this ORDER BY.
            strSQL = "SELECT 0," & vbNewLine
            strSQL = strSQL & " '1/1/1970' AS 'CODE'," & vbNewLine
            strSQL = strSQL & " '<Select Period>' AS DESCRIPTION," & vbNewLine
            strSQL = strSQL & " '9999'," & vbNewLine
            strSQL = strSQL & " '00'" & vbNewLine
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 1," & vbNewLine
            strSQL = strSQL & " PERIODEND AS 'CODE'," & vbNewLine
            strSQL = strSQL & " YEARCODE + '.' + PERIOD + ' : ' + TITLE AS DESCRIPTION," & vbNewLine
            strSQL = strSQL & " YEARCODE," & vbNewLine
            strSQL = strSQL & " PERIOD" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbNewLine
            strSQL = strSQL & " WHERE PERIODEND IS NOT NULL" & vbNewLine
            strSQL = strSQL & " AND PERIOD IS NOT NULL" & vbNewLine
            ' The listed PERIOD codes are kept out of the list; PopulateDreamPeriodCombo uses the
            ' same list unless it is asked for year-end periods.
            strSQL = strSQL & " AND PERIOD NOT IN ('R','00','13','14','15','98','99')" & vbNewLine
            ' The company filter text and its parameter are added under the same DreamVersion
            ' test; if one changed without the other, the command would reference an undeclared
            ' @CompanyCode or carry a parameter the text never uses.
            If dl.DreamVersion >= 300 Then
                strSQL = strSQL & " AND COMPANYCODE = @CompanyCode" & vbNewLine
            End If
            If blnUserLevelOnly = True Then
                ' Keeps only periods whose SQSACCESS does not exceed the logon's UserWriteLevel.
                strSQL = strSQL & " AND SQSACCESS <= " & dl.UserWriteLevel & vbNewLine
            End If
            ' Reco period can not be open.
            If blnOpenOnly = True Then
                strSQL = strSQL & " AND SQSACCESS = 0" & vbNewLine
            End If
            strSQL = strSQL & " ORDER BY 4 DESC,"
            strSQL = strSQL & " 5 DESC"

            '' now set up command object
            SQLComm = New SqlCommand(strSQL, SQLConn)
            If dl.DreamVersion >= 300 Then
                ' dl.CompanyCode & "" turns a Nothing CompanyCode into a string, so the parameter
                ' always gets a string value.
                SQLComm.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode & "")
            End If

            ' and data adaptor to run it
            SQLAdaptor = New SqlDataAdapter

            ' and a dataset which will hold the data
            SQLDS = New DataSet("dsLookup")

            ' set up adaptor then fill dataset with table
            SQLAdaptor.SelectCommand = SQLComm
            SQLAdaptor.Fill(SQLDS, "Lookup")

            ' point ctltopop to table
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = SQLDS.Tables(0)

            ' and set value/text members
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ' cleanup
            SQLAdaptor = Nothing
            SQLDS = Nothing
        Catch objError As Exception
        End Try

        SQLConn.Close()

    End Sub

    ''' <summary>
    ''' Fills the combo with plain text items rather than binding, so the items carry no period key
    ''' or end date. After the rows are added, the row whose period end falls in the current month
    ''' is located and selected, shifted by intPeriodOffset.
    ''' </summary>
    Public Shared Sub PopulateDreamPeriodCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnUserLevelOnly As Boolean, ByVal blnOpenOnly As Boolean, ByVal blnAllowAll As Boolean,
                                               Optional ByVal blnUserClosed As Boolean = False, Optional ByVal blnFutureOnly As Boolean = False, Optional ByVal intPeriodOffset As Integer = 1, Optional ByVal strYearCode As String = "", Optional ByVal blnHideYear As Boolean = False, Optional ByVal blnShowYearEndPeriods As Boolean = False, Optional ByVal blnSortAsc As Boolean = False, Optional ByVal blnOldDream As Boolean = False)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intLoop As Integer
        Dim drRow As DataRow
        Dim intSelect As Integer, intSelectFind As Integer

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        ' Column order matters: the loop below reads YEARCODE, PERIOD, TITLE and PERIODEND by
        ' position 0 to 3.
        strSQL = "SELECT YEARCODE," & vbNewLine
        strSQL = strSQL & " PERIOD," & vbNewLine
        strSQL = strSQL & " TITLE," & vbNewLine
        strSQL = strSQL & " PERIODEND" & vbNewLine
        ' MELRETIX databases use unqualified table names and the [ACCESS] column. They get neither the
        ' company filter nor the future-only filter.
        If dl.MELRETIXDatabase = True Then
            strSQL = strSQL & " FROM M_PERIOD" & vbNewLine
        Else
            strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbNewLine
        End If
        strSQL = strSQL & " WHERE PERIODEND IS NOT NULL" & vbNewLine
        strSQL = strSQL & " AND PERIOD IS NOT NULL" & vbNewLine
        ' blnShowYearEndPeriods admits the '00', '98' and '99' period codes that the default list
        ' leaves out.
        If blnShowYearEndPeriods = True Then
            strSQL = strSQL & " AND PERIOD NOT IN ('R','13','14','15')" & vbNewLine
        Else
            strSQL = strSQL & " AND PERIOD NOT IN ('R','00','13','14','15','98','99')" & vbNewLine
        End If

        If dl.MELRETIXDatabase = True Then
            If blnUserLevelOnly = True Then
                ' blnUserClosed flips the level test to keep only periods above the user's write
                ' level, the complement of the default rows.
                If blnUserClosed = True Then
                    strSQL = strSQL & " AND [ACCESS] > " & dl.UserWriteLevel & vbNewLine
                Else
                    strSQL = strSQL & " AND [ACCESS] <= " & dl.UserWriteLevel & vbNewLine
                End If
            End If
            If blnOpenOnly = True Then
                strSQL = strSQL & " AND [ACCESS] = 0" & vbNewLine
            End If
        Else
            If dl.DreamVersion >= 300 Then
                strSQL = strSQL & " AND COMPANYCODE = @CompanyCode" & vbNewLine
            End If
            If blnUserLevelOnly = True Then
                ' Same flip as on MELRETIX databases, here on the SQSACCESS column.
                If blnUserClosed = True Then
                    strSQL = strSQL & " AND SQSACCESS > " & dl.UserWriteLevel & vbNewLine
                Else
                    strSQL = strSQL & " AND SQSACCESS <= " & dl.UserWriteLevel & vbNewLine
                End If
            End If
            If blnOpenOnly = True Then
                ' blnOldDream switches the open-only test from SQSACCESS to the ACCESS column on
                ' non-MELRETIX databases.
                If blnOldDream Then
                    strSQL = strSQL & " AND ACCESS = 0" & vbNewLine
                Else
                    strSQL = strSQL & " AND SQSACCESS = 0" & vbNewLine
                End If
            End If
            If blnFutureOnly = True Then
                ' GETDATE() is evaluated on the server, so 'future' follows the server clock,
                ' while the month match in the loop below uses the client's Date.Today.
                strSQL = strSQL & " AND PERIODEND > GETDATE()" & vbNewLine
            End If
        End If

        ' The year filter applies on both kinds of database. Nothing compares equal to "" in VB,
        ' so a Nothing strYearCode also skips it.
        If strYearCode <> "" Then
            strSQL = strSQL & " AND YEARCODE = @YearCode" & vbNewLine
        End If
        strSQL = strSQL & " ORDER BY YEARCODE DESC,"
        ' Years always stay newest first; blnSortAsc only flips period order within a year, which
        ' changes which neighbour intPeriodOffset lands on.
        If blnSortAsc Then
            strSQL = strSQL & " PERIOD"
        Else
            strSQL = strSQL & " PERIOD DESC"
        End If

        '' now set up command object
        SQLComm = New SqlCommand(strSQL, SQLConn)
        ' Adding the parameter must follow the same condition that added @CompanyCode to the text
        ' above. MELRETIX databases never get the company filter.
        If dl.MELRETIXDatabase = False AndAlso dl.DreamVersion >= 300 Then
            SQLComm.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode & "")
        End If
        If strYearCode <> "" Then
            SQLComm.Parameters.AddWithValue("@YearCode", strYearCode)
        End If

        ' and data adaptor to run it
        SQLAdaptor = New SqlDataAdapter

        ' and a dataset which will hold the data
        SQLDS = New DataSet("dsLookup")

        ' set up adaptor then fill dataset with table
        SQLAdaptor.SelectCommand = SQLComm
        SQLAdaptor.Fill(SQLDS, "Lookup")

        ' Index layout: 0 is '<Select Period>', 1 is '<All Periods>' when blnAllowAll is set, and
        ' data rows follow, so row intLoop sits at item intLoop + 1, or intLoop + 2 with the All
        ' entry.
        ctlToPop.Items.Clear()
        ctlToPop.Items.Add("<Select Period>")
        If blnAllowAll = True Then
            ctlToPop.Items.Add("<All Periods>")
        End If
        For intLoop = 0 To SQLDS.Tables(0).Rows.Count - 1
            drRow = SQLDS.Tables(0).Rows(intLoop)
            If blnHideYear Then
                ctlToPop.Items.Add(drRow.Item(1) & " : " & drRow.Item(2))
            Else
                ctlToPop.Items.Add(drRow.Item(0) & ":" & drRow.Item(1) & " : " & drRow.Item(2))
            End If
            ' Formatting both sides as 'yyyyMM' compares year and month only, so a period ending
            ' on any day of the current month matches.
            If Format(drRow.Item(3), "yyyyMM") = Format(Date.Today, "yyyyMM") Then
                ' When several rows have their period end in the current month, the last of them
                ' is chosen.
                intSelectFind = intLoop
            End If
        Next
        ' This adds the shift for the '<All Periods>' entry; the shift for '<Select Period>' comes
        ' from the default intPeriodOffset of 1.
        If blnAllowAll = True Then
            intSelectFind = intSelectFind + 1
        End If
        ' cleanup
        SQLAdaptor = Nothing
        SQLDS = Nothing

        SQLConn.Close()

        Try
            ' Example without blnAllowAll: a match at row 3 gives intSelectFind 3, and offset 1
            ' selects item 4, the matching row itself; offset 2 selects the row listed after it.
            ' With no match intSelectFind stays 0, so the first data row is chosen. An index
            ' outside the list makes the setter throw and the Catch clears the selection.
            ctlToPop.SelectedIndex = intSelectFind + intPeriodOffset
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Lists year rows, which in M_PERIOD are those with a null PERIOD, as text items and
    ''' preselects the latest year already ended. blnSimple shows only the year code; otherwise
    ''' blnEnding chooses between the end date and the title.
    ''' </summary>
    Public Shared Sub PopulateDreamYearCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnUserLevelOnly As Boolean, ByVal blnOpenOnly As Boolean, ByVal blnAllowAll As Boolean,
                             Optional ByVal blnSimple As Boolean = False, Optional ByVal blnEnding As Boolean = False)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intLoop As Integer, intSelectFind As Integer
        Dim drRow As DataRow
        Dim strEntry As String

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        strSQL = "SELECT YEARCODE," & vbNewLine
        strSQL = strSQL & " TITLE," & vbNewLine
        strSQL = strSQL & " PERIODEND" & vbNewLine
        strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbNewLine
        strSQL = strSQL & " WHERE PERIOD IS NULL" & vbNewLine
        strSQL = strSQL & " AND PERIODEND IS NOT NULL" & vbNewLine
        If dl.DreamVersion >= 300 Then
            strSQL = strSQL & " AND COMPANYCODE = @CompanyCode" & vbNewLine
        End If
        If blnUserLevelOnly = True Then
            strSQL = strSQL & " AND SQSACCESS <= " & dl.UserWriteLevel & vbNewLine
        End If
        If blnOpenOnly = True Then
            strSQL = strSQL & " AND SQSACCESS = 0" & vbNewLine
        End If
        strSQL = strSQL & " ORDER BY YEARCODE DESC," & vbNewLine
        strSQL = strSQL & " PERIOD DESC"

        '' now set up command object
        SQLComm = New SqlCommand(strSQL, SQLConn)
        If dl.DreamVersion >= 300 Then
            SQLComm.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode & "")
        End If

        ' and data adaptor to run it
        SQLAdaptor = New SqlDataAdapter

        ' and a dataset which will hold the data
        SQLDS = New DataSet("dsLookup")

        ' set up adaptor then fill dataset with table
        SQLAdaptor.SelectCommand = SQLComm
        SQLAdaptor.Fill(SQLDS, "Lookup")

        ctlToPop.Items.Clear()
        ctlToPop.Items.Add("<Select Year>")

        ' maintain a numeric variable for checking for 'current' year
        intSelectFind = -1

        If blnAllowAll = True Then
            ctlToPop.Items.Add("<All Years>")
        End If
        For intLoop = 0 To SQLDS.Tables(0).Rows.Count - 1
            drRow = SQLDS.Tables(0).Rows(intLoop)
            If blnSimple Then
                strEntry = CStr(drRow.Item(0))
            Else
                If blnEnding Then
                    ' The custom format fixes the day/month/year order of the end date whatever
                    ' the client culture.
                    strEntry = drRow.Item(0) & ": ending " & Format(drRow.Item(2), "dd/MM/yyyy")
                Else
                    strEntry = drRow.Item(0) & ": " & drRow.Item(1)
                End If
            End If
            ctlToPop.Items.Add(strEntry)
            ' Rows come with the highest YEARCODE first. The -1 guard keeps the first row whose
            ' year end is on or before today, the latest year already ended, as its item index
            ' past '<Select Year>'. PERIODEND IS NOT NULL in the query keeps CDate from meeting DBNull.
            If CDate(drRow.Item(2)) <= Date.Today Then
                If intSelectFind = -1 Then
                    intSelectFind = intLoop + 1
                End If
            End If

        Next
        ' cleanup
        SQLAdaptor = Nothing
        SQLDS = Nothing

        SQLConn.Close()

        Try
            ' Example with codes Y3 (not yet ended) then Y2 and Y1 (ended): intSelectFind is 2,
            ' and item 2 is Y2; with '<All Years>' inserted at item 1, Y2 moves to item 3, hence
            ' the +1. If no year has ended, '<Select Year>' is selected.
            If intSelectFind = -1 Then
                ctlToPop.SelectedIndex = 0
            Else
                If blnAllowAll Then
                    ctlToPop.SelectedIndex = intSelectFind + 1
                Else
                    ctlToPop.SelectedIndex = intSelectFind
                End If
            End If
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Binds document types below up to three placeholder rows chosen by the flags. Nothing here
    ''' catches exceptions, so a failure at Open, Fill or binding reaches the caller.
    ''' </summary>
    Public Shared Sub PopulateDreamDocTypeCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, Optional ByVal blnUseDocTypeAsDescription As Boolean = False, Optional ByVal blnIncSelect As Boolean = False, Optional ByVal blnIncAll As Boolean = False, Optional ByVal blnIncNone As Boolean = False)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intRowCount As Short = 0
        Dim bBlank As Boolean = False

        ' Sort key 3 puts real types after the placeholders, which use 0 for Select, 1 for All and
        ' 2 for None, so the placeholders keep that fixed order at the top. The second sort key is
        ' CODE or DESCRIPTION, depending on blnUseDocTypeAsDescription.
        strSQL = "SELECT 3," & vbNewLine
        strSQL = strSQL & " DOCTYPE AS CODE," & vbNewLine
        If blnUseDocTypeAsDescription Then
            strSQL = strSQL & " DOCTYPE AS DESCRIPTION" & vbNewLine
        Else
            strSQL = strSQL & " TITLE AS DESCRIPTION" & vbNewLine
        End If
        ' On MELRETIX databases only input-allowed types are listed. That WHERE applies only to this
        ' first SELECT, not to the placeholders.
        If dl.MELRETIXDatabase = True Then
            strSQL = strSQL & " FROM M_DOCTYPE" & vbNewLine
            strSQL = strSQL & " WHERE INPUTALLOWED = 'Y'" & vbNewLine
        Else
            strSQL = strSQL & " FROM SQSDBA.M_DOCTYPE" & vbNewLine
        End If
        If blnIncSelect Then
            ' Each placeholder SELECT has no FROM, so it yields exactly one row whatever the table
            ' holds.
            strSQL = strSQL & " UNION"
            strSQL = strSQL & " SELECT 0,"
            strSQL = strSQL & " 'XXXX' AS CODE,"
            strSQL = strSQL & " '<Select Document Type>' AS DESCRIPTION"
        End If
        If blnIncAll Then
            strSQL = strSQL & " UNION"
            strSQL = strSQL & " SELECT 1,"
            strSQL = strSQL & " 'ALL' AS CODE,"
            strSQL = strSQL & " 'All Document Types' AS DESCRIPTION"
        End If
        If blnIncNone Then
            strSQL = strSQL & " UNION"
            strSQL = strSQL & " SELECT 2,"
            strSQL = strSQL & " 'NONE' AS CODE,"
            strSQL = strSQL & " 'None (unallocated)' AS DESCRIPTION"
        End If
        If blnUseDocTypeAsDescription Then
            strSQL = strSQL & " ORDER BY 1, 2"
        Else
            strSQL = strSQL & " ORDER BY 1, 3"
        End If

        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        '' now set up command object
        SQLComm = New SqlCommand(strSQL, SQLConn)

        ' and data adaptor to run it
        SQLAdaptor = New SqlDataAdapter

        ' and a dataset which will hold the data
        SQLDS = New DataSet("dsLookup")

        ' set up adaptor then fill dataset with table
        SQLAdaptor.SelectCommand = SQLComm
        SQLAdaptor.Fill(SQLDS, "Lookup")

        If SQLDS.Tables(0).Rows.Count = (intRowCount + 1) Then bBlank = True

        ' point ctltopop to table
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = SQLDS.Tables(0)

        ' and set value/text members
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"
        ' cleanup
        SQLAdaptor = Nothing
        SQLDS = Nothing

        SQLConn.Close()

        ' now select some default item....
        If blnIncSelect Then
            ' Index 0 is the '<Select Document Type>' row only when blnIncSelect is set; with only
            ' the All or None placeholders nothing is preselected, even though they sit at the
            ' top.
            ctlToPop.SelectedIndex = 0
        Else
            ctlToPop.SelectedIndex = -1
        End If

    End Sub

    ''' <summary>
    ''' Runs the document type query of PopulateDreamDocTypeCombo, always with a '&lt;Select
    ''' Type&gt;' row, and returns the filled table for the caller to bind. That placeholder SELECT
    ''' has no FROM, so a successful query returns at least one row; Nothing comes back only when
    ''' the query inside the Try throws, while a failure at Open propagates instead.
    ''' </summary>
    Public Shared Function GetDreamDocTypes(ByVal dl As clsDatabaseLogon, ByVal blnUseDocTypeAsDescription As Boolean) As System.Data.DataTable

        Dim SqlConn As SqlConnection = New SqlConnection
        Dim SqlComm As SqlCommand
        Dim SqlAdaptor As SqlDataAdapter
        Dim SqlDs As DataSet
        Dim strSql As String
        Dim intRowCount As Short = 0
        Dim blnBlank As Boolean = False
        Dim DT As DataTable = Nothing

        strSql = "SELECT 1," & vbNewLine
        strSql = strSql & " DOCTYPE AS CODE," & vbNewLine
        If blnUseDocTypeAsDescription Then
            strSql = strSql & " DOCTYPE AS DESCRIPTION" & vbNewLine
        Else
            strSql = strSql & " TITLE AS DESCRIPTION" & vbNewLine
        End If
        If dl.MELRETIXDatabase = True Then
            strSql = strSql & " FROM M_DOCTYPE" & vbNewLine
            strSql = strSql & " WHERE INPUTALLOWED = 'Y'" & vbNewLine
        Else
            strSql = strSql & " FROM SQSDBA.M_DOCTYPE" & vbNewLine
        End If
        strSql = strSql & " UNION"
        strSql = strSql & " SELECT 0,"
        strSql = strSql & " 'XXXX' AS CODE,"
        strSql = strSql & " '<Select Type>' AS DESCRIPTION"
        ' ORDER BY 1 only puts the placeholder (key 0) ahead of the types (key 1); the order among
        ' the types is not set by this query.
        strSql = strSql & " ORDER BY 1"

        SqlConn.ConnectionString = dl.ConnectString
        SqlConn.Open()

        Try

            SqlComm = New SqlCommand(strSql, SqlConn)
            SqlAdaptor = New SqlDataAdapter
            SqlDs = New DataSet("dsLookup")

            SqlAdaptor.SelectCommand = SqlComm
            SqlAdaptor.Fill(SqlDs, "Lookup")

            If SqlDs.Tables(0).Rows.Count > 0 Then
                DT = SqlDs.Tables(0)
            End If

            SqlAdaptor = Nothing
            SqlDs = Nothing

        Catch ex As Exception
        End Try

        SqlConn.Close()

        Return DT

    End Function

    ''' <summary>
    ''' Reads budget codes from M_BUDGET when dl.DreamVersion is below 301, and otherwise from
    ''' M_TRANTYPE rows of type 'D' with USAGE 'Y', both under a '&lt;Select Budget&gt;' row that is
    ''' preselected at index 0.
    ''' </summary>
    Public Shared Sub PopulateBudgetCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnTitle As Boolean)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intRowCount As Short = 0

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        strSQL = "SELECT 2," & vbNewLine

        If dl.DreamVersion < 301 Then
            strSQL = strSQL & " BUDGETCODE AS CODE," & vbNewLine
            If blnTitle Then
                strSQL = strSQL & " BUDGETCODE + ': ' + TITLE AS DESCRIPTION" & vbNewLine
            Else
                strSQL = strSQL & " BUDGETCODE AS DESCRIPTION" & vbNewLine
            End If
            strSQL = strSQL & " FROM SQSDBA.M_BUDGET" & vbNewLine
        Else
            strSQL = strSQL & " TRANTYPE AS CODE," & vbNewLine
            If blnTitle Then
                strSQL = strSQL & " TRANTYPE + ': ' + TITLE AS DESCRIPTION" & vbNewLine
            Else
                strSQL = strSQL & " TRANTYPE AS DESCRIPTION" & vbNewLine
            End If
            strSQL = strSQL & " FROM SQSDBA.M_TRANTYPE" & vbNewLine
            strSQL = strSQL & " WHERE TRANTYPETYPE = 'D'" & vbNewLine
            strSQL = strSQL & " AND USAGE = 'Y'" & vbNewLine
            ' note: no comp. code - as budgets are across all companies
        End If

        strSQL = strSQL & " UNION" & vbNewLine
        ' The placeholder columns have no aliases; UNION names its result columns after the first
        ' SELECT, so 'XXXX' and '<Select Budget>' still land under CODE and DESCRIPTION. Sort key
        ' 1 against 2 keeps the placeholder first.
        strSQL = strSQL & " SELECT 1," & vbNewLine
        strSQL = strSQL & " 'XXXX'," & vbNewLine
        strSQL = strSQL & " '<Select Budget>'" & vbNewLine
        strSQL = strSQL & " ORDER BY 1, 2"

        intRowCount = intRowCount + 1


        '' now set up command object
        SQLComm = New SqlCommand(strSQL, SQLConn)

        ' and data adaptor to run it
        SQLAdaptor = New SqlDataAdapter

        ' and a dataset which will hold the data
        SQLDS = New DataSet("dsLookup")

        ' set up adaptor then fill dataset with table
        SQLAdaptor.SelectCommand = SQLComm
        SQLAdaptor.Fill(SQLDS, "Lookup")


        ' point ctltopop to table
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = SQLDS.Tables(0)

        ' and set value/text members
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"
        ' cleanup
        SQLAdaptor = Nothing
        SQLDS = Nothing

        SQLConn.Close()

        ' select appropriate item ----
        Try
            ctlToPop.SelectedIndex = 0
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Same shape as the M_TRANTYPE branch of PopulateBudgetCombo but keeps USAGE 'N' rows, with no
    ''' DreamVersion switch, so the two methods split type 'D' transaction types between them by
    ''' USAGE.
    ''' </summary>
    Public Shared Sub PopulateNonBudgetTranTypeCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal blnTitle As Boolean)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intRowCount As Short = 0

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        strSQL = "SELECT 2," & vbNewLine

        strSQL = strSQL & " TRANTYPE AS CODE," & vbNewLine
        If blnTitle Then
            strSQL = strSQL & " TRANTYPE + ': ' + TITLE AS DESCRIPTION" & vbNewLine
        Else
            strSQL = strSQL & " TRANTYPE AS DESCRIPTION" & vbNewLine
        End If
        strSQL = strSQL & " FROM SQSDBA.M_TRANTYPE" & vbNewLine
        strSQL = strSQL & " WHERE TRANTYPETYPE = 'D'" & vbNewLine
        strSQL = strSQL & " AND USAGE = 'N'" & vbNewLine
        ' note: no comp. code - as budgets are across all companies

        strSQL = strSQL & " UNION" & vbNewLine
        strSQL = strSQL & " SELECT 1," & vbNewLine
        strSQL = strSQL & " 'XXXX'," & vbNewLine
        strSQL = strSQL & " '<Select Transaction Type>'" & vbNewLine
        strSQL = strSQL & " ORDER BY 1, 2"

        intRowCount = intRowCount + 1

        '' now set up command object
        SQLComm = New SqlCommand(strSQL, SQLConn)

        ' and data adaptor to run it
        SQLAdaptor = New SqlDataAdapter

        ' and a dataset which will hold the data
        SQLDS = New DataSet("dsLookup")

        ' set up adaptor then fill dataset with table
        SQLAdaptor.SelectCommand = SQLComm
        SQLAdaptor.Fill(SQLDS, "Lookup")


        ' point ctltopop to table
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = SQLDS.Tables(0)

        ' and set value/text members
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"
        ' cleanup
        SQLAdaptor = Nothing
        SQLDS = Nothing

        SQLConn.Close()

        ' select appropriate item ----
        Try
            ctlToPop.SelectedIndex = 0
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Binds key lists under a '&lt;Select Keylist&gt;' row whose code is 'XX', then selects it.
    ''' </summary>
    Public Shared Sub PopulateKeyListCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        Try
            strSQL = "SELECT 2," & vbNewLine
            strSQL = strSQL & " KEYLIST AS CODE," & vbNewLine
            strSQL = strSQL & " TITLE AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_KEYLIST" & vbNewLine
            strSQL = strSQL & " UNION" & vbNewLine
            ' This placeholder SELECT reads FROM M_KEYLIST, so it yields one identical row per key
            ' list and UNION collapses them to one. When M_KEYLIST is empty no placeholder appears
            ' either, the combo is empty, and setting index 0 below throws into the Catch, giving
            ' -1.
            strSQL = strSQL & " SELECT 1," & vbNewLine
            strSQL = strSQL & " 'XX' AS CODE," & vbNewLine
            strSQL = strSQL & " '<Select Keylist>' AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.M_KEYLIST" & vbNewLine
            strSQL = strSQL & " ORDER BY 1, 2"

            ' now set up command object
            SQLComm = New SqlCommand(strSQL, SQLConn)

            ' and data adaptor to run it
            SQLAdaptor = New SqlDataAdapter

            ' and a dataset which will hold the data
            SQLDS = New DataSet("dsLookup")

            ' set up adaptor then fill dataset with table
            SQLAdaptor.SelectCommand = SQLComm
            SQLAdaptor.Fill(SQLDS, "Lookup")

            ' point ctltopop to table
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = SQLDS.Tables(0)

            ' and set value/text members
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ' cleanup
            SQLAdaptor = Nothing
            SQLDS = Nothing
        Catch objError As Exception
        End Try

        SQLConn.Close()

        ' now select first item....
        Try
            ctlToPop.SelectedIndex = 0
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Binds the keys of the key list strKeyList, ordered by key.
    ''' </summary>
    Public Shared Sub PopulateKeyListKeyCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, ByVal strKeyList As String)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        Try
            strSQL = "SELECT KEYLISTKEY AS CODE," & vbNewLine
            strSQL = strSQL & " TITLE AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM SQSDBA.D_KEYLISTKEY" & vbNewLine
            strSQL = strSQL & " WHERE KEYLIST = @KeyList" & vbNewLine
            strSQL = strSQL & " ORDER BY KEYLISTKEY"

            ' now set up command object
            SQLComm = New SqlCommand(strSQL, SQLConn)
            ' If(strKeyList, "") sends an empty string when strKeyList is Nothing; an unknown or
            ' empty key list simply yields no rows.
            SQLComm.Parameters.AddWithValue("@KeyList", If(strKeyList, ""))

            ' and data adaptor to run it
            SQLAdaptor = New SqlDataAdapter

            ' and a dataset which will hold the data
            SQLDS = New DataSet("dsLookup")

            ' set up adaptor then fill dataset with table
            SQLAdaptor.SelectCommand = SQLComm
            SQLAdaptor.Fill(SQLDS, "Lookup")

            ' point ctltopop to table
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = SQLDS.Tables(0)

            ' and set value/text members
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ' cleanup
            SQLAdaptor = Nothing
            SQLDS = Nothing
        Catch objError As Exception
        End Try

        SQLConn.Close()

        ' now select first item....
        Try
            ' There is no placeholder here, so index 0 is the first key; with no keys the setter
            ' throws and the selection is cleared to -1.
            ctlToPop.SelectedIndex = 0
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Binds paylists under '&lt;Select Paylist&gt;' and returns how many real paylists were found.
    ''' No Try surrounds Open or Fill, so their exceptions reach the caller.
    ''' </summary>
    Public Shared Function PopulatePaylistCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox) As Integer

        Dim intRowCount As Integer = 0
        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim bSelected As Boolean = False

        strSQL = "SELECT 1," & vbNewLine
        strSQL = strSQL & " PAYLIST AS CODE," & vbNewLine
        strSQL = strSQL & " PAYLIST + ' : ' + TITLE AS DESCRIPTION" & vbNewLine
        strSQL = strSQL & " FROM SQSDBA.M_PAYLIST" & vbNewLine
        ' ISNULL makes a paylist with no COMPANYCODE compare equal to the current company, so
        ' paylists without a company appear alongside the company's own.
        strSQL = strSQL & " WHERE ISNULL(COMPANYCODE,@CompanyCode) ="
        strSQL = strSQL & " @CompanyCode" & vbNewLine
        strSQL = strSQL & " UNION" & vbNewLine
        strSQL = strSQL & " SELECT 0," & vbNewLine
        strSQL = strSQL & " 'XXXX' AS CODE," & vbNewLine
        strSQL = strSQL & " '<Select Paylist>' AS DESCRIPTION" & vbNewLine
        strSQL = strSQL & " ORDER BY 1, 2"

        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()
        '' now set up command object
        SQLComm = New SqlCommand(strSQL, SQLConn)
        SQLComm.Parameters.AddWithValue("@CompanyCode", dl.CompanyCode & "")

        ' and data adaptor to run it
        SQLAdaptor = New SqlDataAdapter

        ' and a dataset which will hold the data
        SQLDS = New DataSet("dsLookup")

        ' set up adaptor then fill dataset with table
        SQLAdaptor.SelectCommand = SQLComm
        SQLAdaptor.Fill(SQLDS, "Lookup")

        ' Subtracting 1 removes the placeholder from the count; for example 3 rows returned means
        ' 2 paylists and a return value of 2.
        intRowCount = SQLDS.Tables(0).Rows.Count - 1

        ' With exactly one paylist it is preselected at index 1; unlike PopulateCompanyCombo, the
        ' combo stays enabled.
        If intRowCount = 1 Then
            bSelected = True
        End If

        ' point ctltopop to table
        ctlToPop.DataSource = Nothing
        ctlToPop.DataSource = SQLDS.Tables(0)

        ' and set value/text members
        ctlToPop.ValueMember = "CODE"
        ctlToPop.DisplayMember = "DESCRIPTION"

        ' cleanup
        SQLAdaptor = Nothing
        SQLDS = Nothing

        SQLConn.Close()

        ' select the single paylist, otherwise the <Select> entry
        Try
            If bSelected = True Then
                ctlToPop.SelectedIndex = 1
            Else
                ctlToPop.SelectedIndex = 0
            End If
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        Return intRowCount

    End Function

    ''' <summary>
    ''' Lists index names as text items under a '&lt;Select Index&gt;' entry added in code, reading
    ''' M_INDICES when dl.DreamVersion is 305 or more and M_KEYS otherwise. The display text depends
    ''' on blnJustIndexName first, then blnKeyAndTitle, then the version, and the items carry no
    ''' separate value.
    ''' </summary>
    Public Shared Sub PopulateDreamAllIndexCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ComboBox, Optional ByVal blnRestrictToSPCN As Boolean = False, Optional ByVal strLedger As String = "", Optional ByVal strKeyLedger As String = "", Optional blnKeyAndTitle As Boolean = False, Optional blnJustIndexName As Boolean = False, Optional blnIncNone As Boolean = False, Optional ByVal strLedgerType As String = "")

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intLoop As Integer
        Dim drRow As DataRow

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        Try
            If dl.DreamVersion >= 305 Then
                ' here we grabbing the new style indexes from M_INDICES

                If blnIncNone Then
                    ' The '<None>' row uses sort key 1 against 2 for real rows, so it comes right
                    ' after '<Select Index>'. Its columns match the real SELECT in count and
                    ' order, as UNION needs.
                    strSQL = "SELECT 1," & vbNewLine
                    strSQL = strSQL & " 'XXXX' AS AMALGAMATION," & vbNewLine
                    strSQL = strSQL & " '' AS OBJECTNAME, '' AS FIELDVALUE," & vbNewLine
                    strSQL = strSQL & " '<None>' AS KEYNAME," & vbNewLine
                    strSQL = strSQL & " '' AS TITLE" & vbNewLine
                    strSQL = strSQL & "UNION" & vbNewLine
                    strSQL = strSQL & " SELECT 2," & vbNewLine
                Else
                    strSQL = "SELECT 2," & vbNewLine
                End If

                ' The CASE columns turn OBJECTID and FIELDID into the labels shown by the default
                ' display; codes the CASE does not list show as 'Unknown' or 'All'.
                strSQL = strSQL & " (SELECT CASE OBJECTID" & vbNewLine
                strSQL = strSQL & " WHEN 1031 THEN 'Nominals'" & vbNewLine
                strSQL = strSQL & " WHEN 1003 THEN 'Accounts'" & vbNewLine
                strSQL = strSQL & " ELSE 'Unknown' END)," & vbNewLine
                strSQL = strSQL & " (SELECT CASE FIELDID" & vbNewLine
                strSQL = strSQL & " WHEN 2829 then 'All Ledgers'" & vbNewLine
                strSQL = strSQL & " WHEN 2066 THEN 'Specific Ledger'" & vbNewLine
                strSQL = strSQL & " ELSE 'All' END)," & vbNewLine
                strSQL = strSQL & " FIELDVALUE," & vbNewLine
                strSQL = strSQL & " KEYNAME," & vbNewLine
                strSQL = strSQL & " TITLE" & vbNewLine
                strSQL = strSQL & " FROM SQSDBA.M_INDICES"

                ' blnRestrictToSPCN keeps only rows with the FIELDID the CASE labels 'All
                ' Ledgers', and strLedger then narrows on FIELDVALUE; without the restriction
                ' strLedger alone starts the WHERE.
                If blnRestrictToSPCN = True Then
                    strSQL = strSQL & " WHERE FIELDID = 2829" & vbNewLine
                    If strLedger <> "" Then
                        strSQL = strSQL & " AND FIELDVALUE = @Ledger" & vbNewLine
                    End If
                Else
                    If strLedger <> "" Then
                        strSQL = strSQL & " WHERE FIELDVALUE = @Ledger" & vbNewLine
                    End If
                End If

                strSQL = strSQL & " ORDER BY 1,2,3,4,5"
            Else
                ' here we are calling the old style keys from M_KEYS
                If blnIncNone Then
                    strSQL = "SELECT 1," & vbNewLine
                    strSQL = strSQL & " 'XXXX' AS AMALGAMATION," & vbNewLine
                    strSQL = strSQL & " '<None>' AS KEYNAME," & vbNewLine
                    strSQL = strSQL & " '' AS TITLE" & vbNewLine
                    strSQL = strSQL & " UNION" & vbNewLine
                    strSQL = strSQL & " SELECT 2," & vbNewLine
                Else
                    strSQL = "SELECT 2," & vbNewLine
                End If

                strSQL = strSQL & " (SELECT CASE KEYLEDGER"
                strSQL = strSQL & " WHEN 'N' THEN 'Nominals'"
                strSQL = strSQL & " WHEN 'Z' THEN 'All Accounts'"
                strSQL = strSQL & " WHEN 'L' THEN 'All Ledgers'"
                strSQL = strSQL & " WHEN 'C' THEN 'Specified Ledger'"
                strSQL = strSQL & " WHEN 'S' THEN 'Sales Ledgers'"
                strSQL = strSQL & " WHEN 'P' THEN 'Purchase Ledgers'"
                strSQL = strSQL & " WHEN 'L' THEN 'Analysis'"
                strSQL = strSQL & " ELSE 'Unknown' END + ' : ' + KEYNAME) AS AMALGAMATION," & vbNewLine
                strSQL = strSQL & " KEYNAME," & vbNewLine
                strSQL = strSQL & " TITLE" & vbNewLine
                If dl.MELRETIXDatabase = True Then
                    strSQL = strSQL & " FROM M_KEYS" & vbNewLine
                Else
                    strSQL = strSQL & " FROM SQSDBA.M_KEYS" & vbNewLine
                End If
                ' Rows with KEYLEDGER 'A' or 'X' are always left out; blnRestrictToSPCN narrows
                ' further to the codes 'S', 'P', 'C' and 'N'.
                strSQL = strSQL & " WHERE KEYLEDGER NOT IN ('A', 'X')" & vbNewLine
                If blnRestrictToSPCN = True Then
                    strSQL = strSQL & " AND KEYLEDGER IN ('S', 'P', 'C', 'N')" & vbNewLine
                End If
                If strLedger <> "" Then
                    strSQL = strSQL & " AND LEDGER = @Ledger" & vbNewLine
                End If
                If strKeyLedger <> "" Then
                    strSQL = strSQL & " AND KEYLEDGER = @KeyLedger" & vbNewLine
                End If
                If strLedgerType <> "" Then
                    ' strLedgerType keeps keys whose KEYLEDGER equals that type, plus 'C' keys
                    ' whose ledger has that TYPE in M_LEDGER; the one @LedgerType value serves
                    ' both tests.
                    strSQL = strSQL & " AND (KEYLEDGER = @LedgerType" & vbNewLine
                    strSQL = strSQL & " OR (KEYLEDGER = 'C'" & vbNewLine
                    strSQL = strSQL & " AND LEDGER IN (SELECT LEDGER"
                    strSQL = strSQL & " FROM SQSDBA.M_LEDGER"
                    strSQL = strSQL & " WHERE TYPE = @LedgerType)))" & vbNewLine
                End If
                ' Sorts by the placeholder key, then by KEYNAME in column 3.
                strSQL = strSQL & " ORDER BY 1, 3"
            End If

            '' now set up command object
            SQLComm = New SqlCommand(strSQL, SQLConn)
            ' Each parameter is added under the same non-empty test that put it in the text;
            ' strKeyLedger and strLedgerType appear only in the M_KEYS query.
            If strLedger <> "" Then
                SQLComm.Parameters.AddWithValue("@Ledger", strLedger)
            End If
            If strKeyLedger <> "" Then
                SQLComm.Parameters.AddWithValue("@KeyLedger", strKeyLedger)
            End If
            If strLedgerType <> "" Then
                SQLComm.Parameters.AddWithValue("@LedgerType", strLedgerType)
            End If

            ' and data adaptor to run it
            SQLAdaptor = New SqlDataAdapter

            ' and a dataset which will hold the data
            SQLDS = New DataSet("dsLookup")

            ' set up adaptor then fill dataset with table
            SQLAdaptor.SelectCommand = SQLComm
            SQLAdaptor.Fill(SQLDS, "Lookup")

            ctlToPop.Items.Clear()
            ' Added in code at item 0, ahead of any '<None>' row from the query.
            ctlToPop.Items.Add("<Select Index>")
            For intLoop = 0 To SQLDS.Tables(0).Rows.Count - 1
                drRow = SQLDS.Tables(0).Rows(intLoop)
                If blnJustIndexName Then
                    ctlToPop.Items.Add(drRow.Item("KEYNAME"))
                Else
                    If blnKeyAndTitle Then
                        ctlToPop.Items.Add(drRow.Item("KEYNAME") & " : " & drRow.Item("TITLE"))
                    Else
                        If dl.DreamVersion >= 305 Then
                            ' Reading by position keeps this working when no '<None>' row named
                            ' the CASE columns; for example an item shows as 'Nominals|All Ledgers
                            ' : ' followed by the key name.
                            ctlToPop.Items.Add(drRow.Item(1) & "|" & drRow.Item(2) & " : " & drRow.Item("KEYNAME"))
                        Else
                            ctlToPop.Items.Add(drRow.Item("AMALGAMATION"))
                        End If
                    End If
                End If
            Next
            ' cleanup
            SQLAdaptor = Nothing
            SQLDS = Nothing
        Catch objError As Exception
        End Try

        SQLConn.Close()

        ' now select first item....
        Try
            ' When the Try got past Clear, item 0 is '<Select Index>'; after an earlier failure
            ' the old items remain and index 0 of those is chosen.
            ctlToPop.SelectedIndex = 0
        Catch objError As Exception
            ctlToPop.SelectedIndex = -1
        End Try

    End Sub

    ''' <summary>
    ''' Fills a ListBox with 'KEYVALUE: TITLE' lines for the index strIndex, from D_INDEXITEMS on
    ''' version 305 or later and D_KEYVALUES before, and leaves nothing selected. The query has no
    ''' ORDER BY, so the list follows whatever order the server returns, and no Try catches
    ''' failures.
    ''' </summary>
    Public Shared Sub PopulateIndexItemList(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As System.Windows.Forms.ListBox, ByVal strIndex As String)

        Dim SQLConn As SqlConnection = New SqlConnection
        Dim SQLComm As SqlCommand
        Dim SQLAdaptor As SqlDataAdapter
        Dim SQLDS As DataSet
        Dim strSQL As String
        Dim intLoop As Integer
        Dim drRow As DataRow

        ' establish database connection
        SQLConn.ConnectionString = dl.ConnectString
        SQLConn.Open()

        strSQL = "SELECT KEYVALUE + ': ' + TITLE" & vbNewLine
        If dl.DreamVersion >= 305 Then
            strSQL = strSQL & " FROM SQSDBA.D_INDEXITEMS" & vbNewLine
        Else
            strSQL = strSQL & " FROM SQSDBA.D_KEYVALUES" & vbNewLine
        End If
        strSQL = strSQL & " WHERE KEYNAME = @KeyName"

        '' now set up command object
        SQLComm = New SqlCommand(strSQL, SQLConn)
        ' strIndex & "" turns a Nothing index name into a string for @KeyName.
        SQLComm.Parameters.AddWithValue("@KeyName", strIndex & "")

        ' and data adaptor to run it
        SQLAdaptor = New SqlDataAdapter

        ' and a dataset which will hold the data
        SQLDS = New DataSet("dsLookup")

        ' set up adaptor then fill dataset with table
        SQLAdaptor.SelectCommand = SQLComm
        SQLAdaptor.Fill(SQLDS, "Lookup")

        ctlToPop.Items.Clear()
        For intLoop = 0 To SQLDS.Tables(0).Rows.Count - 1
            drRow = SQLDS.Tables(0).Rows(intLoop)
            ' The query returns one column, the joined text, so each list item is that value
            ' exactly as read from the row.
            ctlToPop.Items.Add(drRow.Item(0))
        Next
        ' cleanup
        SQLAdaptor = Nothing
        SQLDS = Nothing

        SQLConn.Close()

        ' No placeholder is added here, so -1 leaves the list with no selection after every fill.
        ctlToPop.SelectedIndex = -1

    End Sub

End Class
