' Loads document prototypes, templates and stock locations from SQL Server into WinForms
' ComboBoxes, ListBoxes and DataGridView combo cells, or returns them as a DataTable. Each routine
' opens its own connection from dl.ConnectString and builds a SELECT by string concatenation,
' passing @Company and other values as parameters. It then fills a DataSet and binds or copies the
' first table into the control, or returns that table. Most combo routines UNION in placeholder
' rows whose values sort ahead of real rows and count them in intRecNum. They select index
' intRecNum when exactly one real row came back, and index 0 otherwise. The routines share no
' state, so each call stands alone.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Math
Imports System.ComponentModel
Imports System.Windows.Forms


Partial Public Class clsTaltavelPopulate

    ''' <summary>
    ''' Binds the combo to the company's template prototypes (TEMPLATE_PROTOTYPE 'T'), showing
    ''' DOCUMENT_TITLE with DOCUMENT_LABEL as the value. No placeholder row is added, so index 0 is
    ''' a real template whenever any exist.
    ''' </summary>
    Public Shared Sub PopulateTaltavelDocTypeCombo(ByVal dl As clsDatabaseLogon, _
     ByVal ctlToPop As ComboBox, Optional ByVal strDoctype As String = "")
        '-------------------------------------------------------------------
        ' populates drop-down list box with templates for company
        ' N/A documents
        '-------------------------------------------------------------------

        Dim cn As New SqlConnection
        Dim strSQL As String
        Dim intRecNum As Short = 0
        Dim blnIsTemplate As Boolean = False

        cn.ConnectionString = dl.ConnectString
        ' The connection is opened outside the Try, so a connection failure reaches the caller
        ' with the control untouched.
        cn.Open()

        ' A failing query is swallowed and the control's previous list is cleared.
        Try
            ' The aliases CODE and DESCRIPTION are the column names that ValueMember and
            ' DisplayMember refer to below.
            strSQL = "SELECT DOCUMENT_LABEL AS CODE,"
            strSQL = strSQL & vbNewLine
            strSQL = strSQL & " DOCUMENT_TITLE AS DESCRIPTION" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.PROTOTYPES" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND TEMPLATE_PROTOTYPE = 'T'" & vbNewLine
            ' An empty strDoctype leaves out the document type filter, listing templates of every
            ' type.
            If strDoctype <> "" Then
                strSQL = strSQL & " AND DOCUMENT_TYPE = @DocType" & vbNewLine
            End If
            strSQL = strSQL & " ORDER BY DOCUMENT_TITLE" & vbNewLine

            Dim cmd As New SqlCommand(strSQL, cn)
            ' If(..., "") turns a Nothing CompanyCode into an empty string, because a parameter
            ' whose value is Nothing is treated as not supplied when the command runs.
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@DocType", If(strDoctype, ""))
            Dim sda As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")

            sda.SelectCommand = cmd
            sda.Fill(ds, "Lookup")

            ' No placeholder is added, so intRecNum stays 0. A single template and the general
            ' case both select index 0.
            If ds.Tables(0).Rows.Count = intRecNum + 1 Then
                blnIsTemplate = True
            End If

            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = ds.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"

            sda = Nothing
            ds = Nothing

        Catch ex As Exception
            ctlToPop.DataSource = Nothing
        End Try

        ' Close runs whether or not the query failed, because the Catch above swallows the
        ' exception.
        cn.Close()

        Try
            If blnIsTemplate = True Then
                'An existing template should be selected
                ctlToPop.SelectedIndex = intRecNum
            Else
                ' On an empty list, setting SelectedIndex to 0 throws ArgumentOutOfRangeException,
                ' and the Catch below turns that into no selection (-1); the same happens after a
                ' failed query left DataSource as Nothing.
                ctlToPop.SelectedIndex = 0

            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try
    End Sub

    ''' <summary>
    ''' Binds ctlToPop, and ctlToPop2 when blnTwoCbos is True, to the prototypes the logged-on user
    ''' group may use, with a '&lt;Select Document Type&gt;' row first and PROTOTYPE_NO as value,
    ''' and returns how many real documents were found.
    ''' </summary>
    Public Shared Function PopulateUserPrototypesCombo(ByVal dl As clsDatabaseLogon, _
     ByVal ctlToPop As ComboBox, ByVal strModule As String, ByVal strDocType As String, _
     ByVal strTP As String, ByVal blnTwoCbos As Boolean, Optional ByVal ctlToPop2 As ComboBox = Nothing, _
     Optional ByVal strExcludelabel As String = "", Optional ByVal strDKStatusList As String = "", _
     Optional ByVal strIncDocType As String = "", Optional ByVal blnAllowNonUse As Boolean = False, _
     Optional ByVal blnNoPreselect As Boolean = False, Optional ByVal blnWithValues As Boolean = False, _
     Optional ByVal blnAllReqs As Boolean = False) As Object
        '-------------------------------------------------------------------
        ' populates drop-down box with all documents and their labels
        ' for the documents
        '-------------------------------------------------------------------

        Dim lngLineCount As Integer = 0
        Dim cn As New SqlConnection
        Dim strSQL As String
        Dim intRecNum As Short = 0
        Dim blnIsTemplate As Boolean = False

        ' Disabling and unbinding first means that, if the query throws, the combo is left empty
        ' and unusable rather than showing the previous rows.
        ctlToPop.Enabled = False
        ctlToPop.DataSource = Nothing
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        ' This Try has only a Finally: the connection is always closed, but any query or binding
        ' exception still reaches the caller.
        Try

        strSQL = "SELECT P.PROTOTYPE_NO," & vbNewLine
        strSQL = strSQL & " P.DOCUMENT_LABEL," & vbNewLine
        strSQL = strSQL & " P.DOCUMENT_LABEL + ' (' + P.DOCUMENT_TITLE + ')' AS DOCUMENT_CHOICE" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.USER_PROTOTYPES UP," & vbNewLine
        strSQL = strSQL & " DSDBA.PROTOTYPES P" & vbNewLine
        strSQL = strSQL & " WHERE UP.USERGROUP = @UserGroup" & vbNewLine
        ' blnAllowNonUse lifts the ALLOW_USE = 'Y' restriction, listing every prototype linked to
        ' the user group.
        If blnAllowNonUse = False Then
            strSQL = strSQL & " AND UP.ALLOW_USE = 'Y'" & vbNewLine
        End If
        strSQL = strSQL & " AND UP.PROTOTYPE_NO = P.PROTOTYPE_NO" & vbNewLine
        ' Any other strTP, such as an empty string, applies no template/prototype filter, so both
        ' kinds are listed.
        Select Case strTP
            Case "T", "P"
                strSQL = strSQL & " AND P.TEMPLATE_PROTOTYPE = @TP" & vbNewLine
        End Select
        If strExcludelabel <> "" Then
            strSQL = strSQL & " AND P.DOCUMENT_LABEL <> @ExcludeLabel" & vbNewLine
        End If
        strSQL = strSQL & " AND P.COMPANY = @Company" & vbNewLine
        ' strIncDocType widens the filter to a second document type through IN (@DocType,
        ' @IncDocType).
        If strIncDocType <> "" Then
            strSQL = strSQL & " AND P.DOCUMENT_TYPE IN (@DocType, @IncDocType)" & vbNewLine
        Else
            strSQL = strSQL & " AND P.DOCUMENT_TYPE = @DocType" & vbNewLine
        End If
        strSQL = strSQL & " AND P.AUTO_INCREMENT = 'Y'" & vbNewLine
        ' strDKStatusList is appended straight after IN, so it must already be a complete
        ' parenthesised SQL list; a NULL DYNAMIC_KITTING is compared as 'N'.
        If strDKStatusList <> "" Then
            strSQL = strSQL & " AND ISNULL(P.DYNAMIC_KITTING,'N') IN " & strDKStatusList & vbNewLine
        End If
        ' Only requisitions (strDocType "RQ") are split by REQNS_WITH_VALUES: blnAllReqs keeps
        ' both kinds, otherwise blnWithValues picks 'Y' rows, and its absence picks rows that are
        ' NULL or 'N'.
        If strDocType = "RQ" Then
            If blnAllReqs = True Then
                'No additional condition
            Else
                If blnWithValues = True Then
                    'We want requisition templates with values
                    strSQL = strSQL & " AND P.REQNS_WITH_VALUES = 'Y'" & vbNewLine
                Else
                    strSQL = strSQL & " AND ISNULL(P.REQNS_WITH_VALUES,'N') = 'N'" & vbNewLine
                End If
            End If
        End If

        ' The placeholder row has PROTOTYPE_NO 0 and an empty label, so ORDER BY 1, 2 puts it
        ' first while real prototype numbers are above zero. intRecNum becomes 1, the index of
        ' the first real document.
        strSQL = strSQL & " UNION"
        ' UNION, not UNION ALL, also drops exact duplicate rows from the joined result.
        strSQL = strSQL & " SELECT 0,"
        strSQL = strSQL & " '',"
        strSQL = strSQL & vbNewLine
        strSQL = strSQL & " '<Select Document Type>' AS DOCUMENT_CHOICE"
        intRecNum = intRecNum + 1

        strSQL = strSQL & " ORDER BY 1, 2"

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@UserGroup", If(dl.UserGroup, ""))
        cmd.Parameters.AddWithValue("@TP", If(strTP, ""))
        cmd.Parameters.AddWithValue("@ExcludeLabel", If(strExcludelabel, ""))
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))
        cmd.Parameters.AddWithValue("@IncDocType", If(strIncDocType, ""))
        Dim sda As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")

        sda.SelectCommand = cmd
        sda.Fill(ds, "Lookup")

        ' A row count of intRecNum + 1 means exactly one real document beside the placeholder. For
        ' example, two rows set blnIsTemplate, and index 1 is preselected below.
        If ds.Tables(0).Rows.Count = intRecNum + 1 Then
            blnIsTemplate = True
        End If
        'lngLineCount gives the number of lines where there are
        '  valid entries in the table
        lngLineCount = ds.Tables(0).Rows.Count - intRecNum

        ctlToPop.DataSource = ds.Tables(0)
        ctlToPop.ValueMember = "PROTOTYPE_NO"
        ctlToPop.DisplayMember = "DOCUMENT_CHOICE"

        ' ctlToPop2 must be supplied when blnTwoCbos is True; both combos are bound to the same
        ' DataTable instance.
        If blnTwoCbos = True Then
            'Second combo must be populated with same data
            ctlToPop2.DataSource = Nothing
            ctlToPop2.Items.Clear()
            ctlToPop2.DataSource = ds.Tables(0)
            ctlToPop2.ValueMember = "PROTOTYPE_NO"
            ctlToPop2.DisplayMember = "DOCUMENT_CHOICE"
        End If

        sda = Nothing
        ds = Nothing
        Finally
            cn.Close()
        End Try
        ' Index 0 is the placeholder, which the UNION puts in the table whenever the query
        ' succeeds.
        ctlToPop.SelectedIndex = 0
        If blnTwoCbos = True Then
            ctlToPop2.SelectedIndex = 0
        End If

        Try
            ' With blnNoPreselect the placeholder stays selected and the combo is enabled, even if
            ' only one document exists.
            If blnNoPreselect = True Then
                ctlToPop.SelectedIndex = 0
                ctlToPop.Enabled = True
            Else
                ' With exactly one real document, it is selected and the combo stays disabled from
                ' the start of the method; otherwise the placeholder is shown and the combo
                ' enabled.
                If blnIsTemplate = True Then
                    'An existing template should be selected
                    ctlToPop.SelectedIndex = intRecNum
                Else
                    ctlToPop.SelectedIndex = 0
                    ctlToPop.Enabled = True
                End If
            End If
        Catch ex As Exception
            ctlToPop.SelectedIndex = -1
        End Try

        ' lngLineCount excludes the placeholder, so 0 means the user group has no matching
        ' documents; the Integer is returned boxed as Object.
        Return lngLineCount
    End Function

    ''' <summary>
    ''' Like PopulateUserPrototypesCombo but reads PROTOTYPES for the company and one document type.
    ''' blnForMaint restricts the list to prototypes the user group may use, and blnLabelOnly shows
    ''' only DOCUMENT_LABEL. No count is returned.
    ''' </summary>
    Public Shared Sub PopulatePrototypesCombo(ByVal dl As clsDatabaseLogon, _
     ByVal ctlToPop As ComboBox, ByVal strModule As String, ByVal strDocType As String, _
     ByVal strTP As String, ByVal blnTwoCbos As Boolean, Optional ByVal ctlToPop2 As ComboBox = Nothing, _
     Optional ByVal strExcludeThisLabel As String = "", Optional ByVal strDKStatusList As String = "", _
     Optional ByVal blnLabelOnly As Boolean = False, Optional ByVal blnNoPreselect As Boolean = False, _
     Optional ByVal blnForMaint As Boolean = False)

        '-------------------------------------------------------------------
        ' populates drop-down box with all documents and their labels
        ' for the documents
        '-------------------------------------------------------------------

        Dim cn As New SqlConnection
        Dim strSQL As String
        Dim intRecNum As Short = 0
        Dim blnIsTemplate As Boolean = False

        ' The combo starts enabled only when no preselection will happen; otherwise the selection
        ' step below decides.
        ctlToPop.Enabled = blnNoPreselect
        ctlToPop.DataSource = Nothing

        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try

        strSQL = "SELECT P.PROTOTYPE_NO," & vbNewLine
        strSQL = strSQL & " P.DOCUMENT_LABEL," & vbNewLine
        strSQL = strSQL & " P.DOCUMENT_LABEL + ' (' + P.DOCUMENT_TITLE + ')' AS DOCUMENT_CHOICE" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.PROTOTYPES P" & vbNewLine
        ' The join is added only for blnForMaint, matching the USERGROUP and ALLOW_USE filters
        ' added further down, which need the UP alias it defines.
        If blnForMaint = True Then
            strSQL = strSQL & " INNER JOIN DSDBA.USER_PROTOTYPES UP" & vbNewLine
            strSQL = strSQL & " ON UP.PROTOTYPE_NO = P.PROTOTYPE_NO" & vbNewLine
        End If
        strSQL = strSQL & " WHERE P.COMPANY = @Company" & vbNewLine
        strSQL = strSQL & " AND P.DOCUMENT_TYPE = @DocType" & vbNewLine
        Select Case strTP
            Case "T", "P"
                'Need to filter on requisition type (P or T)
                strSQL = strSQL & " AND P.TEMPLATE_PROTOTYPE = @TP" & vbNewLine
        End Select
        If strExcludeThisLabel <> "" Then
            strSQL = strSQL & " AND P.DOCUMENT_LABEL <> @ExcludeLabel" & vbNewLine
        End If
        ' As in PopulateUserPrototypesCombo, strDKStatusList must be a ready-made parenthesised
        ' list, because it is spliced after IN.
        If strDKStatusList <> "" Then
            strSQL = strSQL & " AND ISNULL(P.DYNAMIC_KITTING,'N') IN " & strDKStatusList & vbNewLine
        End If
        ' Maintenance mode swaps the AUTO_INCREMENT = 'Y' filter for the user-group permission
        ' filters, so prototypes without auto increment can appear.
        If blnForMaint = True Then
            strSQL = strSQL & " AND UP.USERGROUP = @UserGroup" & vbNewLine
            strSQL = strSQL & " AND UP.ALLOW_USE = 'Y'" & vbNewLine
        Else
            strSQL = strSQL & " AND P.AUTO_INCREMENT = 'Y'" & vbNewLine
        End If

        strSQL = strSQL & " UNION"
        ' The placeholder has PROTOTYPE_NO 0, so ORDER BY 1 puts it first. Its DOCUMENT_LABEL
        ' '<Select Template>' is what shows when blnLabelOnly selects that column.
        strSQL = strSQL & " SELECT 0,"
        strSQL = strSQL & " '<Select Template>',"
        strSQL = strSQL & vbNewLine
        strSQL = strSQL & " '<Select Document Type>' AS DOCUMENT_CHOICE"
        intRecNum = intRecNum + 1

        strSQL = strSQL & " ORDER BY 1, 2"

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))
        cmd.Parameters.AddWithValue("@TP", If(strTP, ""))
        cmd.Parameters.AddWithValue("@ExcludeLabel", If(strExcludeThisLabel, ""))
        cmd.Parameters.AddWithValue("@UserGroup", If(dl.UserGroup, ""))
        Dim sda As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")

        sda.SelectCommand = cmd
        sda.Fill(ds, "Lookup")

        ' Two rows (placeholder plus one prototype) mark the single-prototype case that is
        ' preselected below.
        If ds.Tables(0).Rows.Count = intRecNum + 1 Then
            blnIsTemplate = True
        End If

        ctlToPop.DataSource = ds.Tables(0)
        ctlToPop.ValueMember = "PROTOTYPE_NO"
        ' One DataTable serves both display modes, since it carries both DOCUMENT_LABEL and
        ' DOCUMENT_CHOICE.
        If blnLabelOnly = True Then
            ctlToPop.DisplayMember = "DOCUMENT_LABEL"
        Else
            ctlToPop.DisplayMember = "DOCUMENT_CHOICE"
        End If

        If blnTwoCbos = True Then
            'Second combo must be populated with same data
            ctlToPop2.DataSource = Nothing
            ctlToPop2.Items.Clear()
            ctlToPop2.DataSource = ds.Tables(0)
            ctlToPop2.ValueMember = "PROTOTYPE_NO"
            If blnLabelOnly = True Then
                ctlToPop2.DisplayMember = "DOCUMENT_LABEL"
            Else
                ctlToPop2.DisplayMember = "DOCUMENT_CHOICE"
            End If
        End If

        sda = Nothing
        ds = Nothing
        Finally
            cn.Close()
        End Try
        ' Runs after the connection has closed; index 0 is the placeholder row.
        ctlToPop.SelectedIndex = 0
        ' With blnNoPreselect, the second combo's selection is left as the binding set it.
        If blnNoPreselect = False Then
            If blnTwoCbos = True Then
                ctlToPop2.SelectedIndex = 0
            End If
        End If

        Try
            ' When blnNoPreselect is True nothing more happens here: the placeholder stays
            ' selected and the combo was already enabled at the start.
            If blnNoPreselect = False Then
                If blnIsTemplate = True Then
                    'An existing template should be selected
                    ctlToPop.SelectedIndex = intRecNum
                Else
                    ctlToPop.SelectedIndex = 0
                    ctlToPop.Enabled = True
                End If
            End If
        Catch ex As Exception
            ' Unlike the other routines here, a selection failure is shown to the user in a
            ' message box before the selection is cleared.
            MessageBox.Show(ex.Message)
            ctlToPop.SelectedIndex = -1
        End Try
    End Sub

    ''' <summary>
    ''' Fills a ListBox with the company's prototypes of one TEMPLATE_PROTOTYPE value (strType) and
    ''' one or several document types. It either binds a CODE/DESCRIPTION table or adds one item per
    ''' row.
    ''' </summary>
    Public Shared Sub PopulateTemplateList(ByVal dl As clsDatabaseLogon, _
     ByVal ctlList As ListBox, ByVal strDocType As String, ByVal strType As String, _
     Optional ByVal blnMultipleTypes As Boolean = False, Optional ByVal blnJustTitle As Boolean = False, _
     Optional ByVal blnDatasource As Boolean = False)
        '-------------------------------------------------------------------
        ' populates list box with templates for company
        '-------------------------------------------------------------------

        Dim cn As New SqlConnection
        Dim intRecNum As Short
        Dim dsrLineIn As DataRow
        Dim strSQL As String

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        ' Only the bound mode clears the list beforehand; in item mode, rows are added after
        ' whatever the list already holds.
        If blnDatasource = True Then
            ctlList.DataSource = Nothing
        End If

        Try
            ' blnJustTitle yields two columns (PROTOTYPE_NO as CODE, title as DESCRIPTION);
            ' otherwise a single unnamed 'label : title' column is returned, which only the
            ' item-adding loop can use.
            If blnJustTitle = True Then
                strSQL = "SELECT PROTOTYPE_NO AS CODE,"
                strSQL = strSQL & vbNewLine
                strSQL = strSQL & " DOCUMENT_TITLE AS DESCRIPTION" & vbNewLine
            Else
                strSQL = "SELECT DOCUMENT_LABEL + ' : '+ DOCUMENT_TITLE" & vbNewLine
            End If
            strSQL = strSQL & " FROM DSDBA.PROTOTYPES" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND TEMPLATE_PROTOTYPE = @Type" & vbNewLine
            ' With blnMultipleTypes, strDocType is spliced after IN, so it must be a complete
            ' parenthesised list of quoted types.
            If blnMultipleTypes = True Then
                strSQL = strSQL & " AND DOCUMENT_TYPE IN " & strDocType & vbNewLine
            Else
                strSQL = strSQL & " AND DOCUMENT_TYPE = @DocType" & vbNewLine
            End If
            ' ORDER BY 2 sorts the two-column form by title; ORDER BY 1 sorts the single column,
            ' which begins with the label, by label.
            If blnJustTitle = True Then
                strSQL = strSQL & "ORDER BY 2"
            Else
                strSQL = strSQL & "ORDER BY 1"
            End If

            Dim cmd As New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@Type", If(strType, ""))
            cmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))
            Dim sda As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")

            sda.SelectCommand = cmd
            sda.Fill(ds, "Lookup")

            ' The bound mode relies on the CODE and DESCRIPTION columns, so it expects
            ' blnJustTitle to be True.
            If blnDatasource = True Then
                ctlList.DataSource = ds.Tables(0)
                ctlList.ValueMember = "CODE"
                ctlList.DisplayMember = "DESCRIPTION"
            Else
                ' Item(0) is PROTOTYPE_NO when blnJustTitle is True, or the combined label and
                ' title otherwise.
                For intRecNum = 0 To ds.Tables(0).Rows.Count - 1
                    dsrLineIn = ds.Tables(0).Rows(intRecNum)
                    ctlList.Items.Add(dsrLineIn.Item(0))
                Next intRecNum
            End If

            sda = Nothing
            ds = Nothing

        Catch ex As Exception
        End Try

        ' Any failure in building, running or loading the query is swallowed above, so the list
        ' may be left as it was or partly filled; the connection is still closed here.
        cn.Close()
    End Sub


    ''' <summary>
    ''' Lists the company's group-item locations that have a parent location, one string per row,
    ''' sorted by STOCK_LOCATION code.
    ''' </summary>
    Public Shared Sub PopulateLocationsList(ByVal dl As clsDatabaseLogon, _
     ByVal ctlToPop As ListBox, Optional ByVal blnActiveOnly As Boolean = False, _
     Optional ByVal blnDescriptionOnly As Boolean = False)
        '-------------------------------------------------------------------
        ' populates list box with stock locations for company
        '-------------------------------------------------------------------

        Dim cn As New SqlConnection
        Dim strSQL As String

        strSQL = "SELECT STOCK_LOCATION," & vbNewLine
        strSQL = strSQL & " DESCRIPTION" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.STOCK_LOCATIONS" & vbNewLine
        strSQL = strSQL & " WHERE COMPANY= @Company" & vbNewLine
        strSQL = strSQL & " AND GROUP_ITEM = 'Y'" & vbNewLine
        strSQL = strSQL & " AND PARENT_LOCATION IS NOT NULL" & vbNewLine
        ' blnActiveOnly keeps only STATUS 'A'; otherwise locations of every status are listed.
        If blnActiveOnly = True Then
            strSQL = strSQL & " AND STATUS = 'A'" & vbNewLine
        End If
        strSQL = strSQL & " ORDER BY STOCK_LOCATION"

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Dim intRecord As Integer
        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        Dim sda As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")

        sda.SelectCommand = cmd
        sda.Fill(ds, "Lookup")

        ' The list is cleared on each call, so repeated calls replace its contents rather than
        ' append.
        ctlToPop.Items.Clear()
        Dim dsrLineIn As DataRow
        For intRecord = 0 To ds.Tables(0).Rows.Count - 1
            dsrLineIn = ds.Tables(0).Rows(intRecord)
            ' Item(1) is DESCRIPTION. The default text joins code and description, e.g. 'A1 :
            ' Stores'.
            If blnDescriptionOnly = True Then
                ctlToPop.Items.Add(dsrLineIn.Item(1))
            Else
                ctlToPop.Items.Add(dsrLineIn.Item(0) & " : " & dsrLineIn.Item(1))
            End If
        Next intRecord
        sda = Nothing
        ds = Nothing
        cn.Close()
    End Sub


    ''' <summary>
    ''' Binds a ComboBox, or a DataGridViewComboBoxCell when dgvCtlToPop is given, to the locations
    ''' PopulateLocationsList reads. The list starts with a '&lt;Select Location&gt;' placeholder
    ''' and optional '&lt;None&gt;' and '&lt;All Locations&gt;' rows, with the location code as
    ''' value.
    ''' </summary>
    Public Shared Sub PopulateLocationCombo(ByVal dl As clsDatabaseLogon, ByVal ctlToPop As ComboBox, _
     ByVal blnIncAll As Boolean, Optional ByVal blnActiveOnly As Boolean = False, _
     Optional ByVal dgvCtlToPop As DataGridViewComboBoxCell = Nothing, _
     Optional ByVal blnAllowNone As Boolean = False, Optional ByVal blnForceAll As Boolean = False)

        '-------------------------------------------------------------------
        ' populates drop-down box with parent stock locations for company
        '-------------------------------------------------------------------

        Dim cn As New SqlConnection
        Dim strSQL As String
        Dim intRecNum As Short = 0
        Dim blnIsTemplate As Boolean = False

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        ' The leading constant is a sort key: 1 placeholder, 2 '<None>', 3 '<All Locations>', 4
        ' real locations. ORDER BY 1, 3 keeps that order and sorts real locations by description.
        strSQL = "SELECT 4," & vbNewLine
        ' CODE and DESCRIPTION, the members bound below, come from this first SELECT; the UNIONed
        ' rows take their column names from it.
        strSQL = strSQL & " STOCK_LOCATION AS CODE," & vbNewLine
        strSQL = strSQL & " DESCRIPTION" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.STOCK_LOCATIONS" & vbNewLine
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
        strSQL = strSQL & " AND GROUP_ITEM = 'Y'" & vbNewLine
        strSQL = strSQL & " AND PARENT_LOCATION IS NOT NULL" & vbNewLine
        If blnActiveOnly = True Then
            strSQL = strSQL & " AND STATUS = 'A'" & vbNewLine
        End If
        If blnIncAll = True Then
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 3," & vbNewLine
            strSQL = strSQL & " 'ALL'," & vbNewLine
            strSQL = strSQL & " '<All Locations>'" & vbNewLine
            intRecNum = intRecNum + 1
        End If
        If blnAllowNone = True Then
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 2," & vbNewLine
            strSQL = strSQL & " 'NONE'," & vbNewLine
            strSQL = strSQL & " '<None>'" & vbNewLine
            intRecNum = intRecNum + 1
        End If
        strSQL = strSQL & " UNION" & vbNewLine
        strSQL = strSQL & " SELECT 1," & vbNewLine
        strSQL = strSQL & " 'XXXX'," & vbNewLine
        strSQL = strSQL & " '<Select Location>'" & vbNewLine
        ' intRecNum now counts the placeholder rows, so it is the index of the first real
        ' location. Example: with blnIncAll and blnAllowNone it is 3, and a four-row table means
        ' exactly one real location, which is then selected.
        intRecNum = intRecNum + 1

        strSQL = strSQL & " ORDER BY 1, 3"

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        Dim sda As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")

        sda.SelectCommand = cmd
        sda.Fill(ds, "Lookup")

        ' For example, with only blnIncAll, intRecNum is 2, and three rows means one real
        ' location, which sits at index 2.
        If ds.Tables(0).Rows.Count = intRecNum + 1 Then
            blnIsTemplate = True
        End If

        ' When a grid cell is supplied it takes precedence, and ctlToPop is neither bound nor
        ' selected.
        If dgvCtlToPop Is Nothing = True Then
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = ds.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
        Else
            dgvCtlToPop.DataSource = Nothing
            dgvCtlToPop.DataSource = ds.Tables(0)
            dgvCtlToPop.ValueMember = "CODE"
            dgvCtlToPop.DisplayMember = "DESCRIPTION"
        End If

        sda = Nothing
        ds = Nothing
        cn.Close()

        Try
            ' A grid cell gets no selection here; its value is left to the caller.
            If dgvCtlToPop Is Nothing = True Then
                ' With blnForceAll, '<All Locations>' (code 'ALL') is selected by its value, since
                ' '<None>' sorts ahead of it when present.
                If blnIsTemplate = True Then
                    'An existing template should be selected
                    If blnIncAll = True And blnForceAll = True Then
                        'This form forces the first value in the list
                        ctlToPop.SelectedValue = "ALL"
                    Else
                        ctlToPop.SelectedIndex = intRecNum
                    End If
                Else
                    ' Several real locations, or none, leave the '<Select Location>' placeholder
                    ' selected, whatever blnForceAll says.
                    ctlToPop.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            If dgvCtlToPop Is Nothing = True Then
                ctlToPop.SelectedIndex = -1
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Binds a ComboBox, or a DataGridViewComboBoxCell when ctlToPop is Nothing, to the
    ''' sublocations of one parent location, or of every group-item parent with blnAllCoMainLocs.
    ''' Placeholder and optional rows come first, and an initial selection or cell value is then
    ''' set.
    ''' </summary>
    Public Shared Sub PopulateSubLocationsCombo(ByVal dl As clsDatabaseLogon, _
     ByVal blnAllCoMainLocs As Boolean, ByVal strLoc As String, ByVal blnAllowAllSubLocs As Boolean, _
     Optional ByVal ctlToPop As ComboBox = Nothing, Optional ByVal dgvCtlToPop As DataGridViewComboBoxCell = Nothing, _
     Optional ByVal blnAllowNone As Boolean = False, Optional ByVal blnActiveOnly As Boolean = False, _
     Optional ByVal blnUseFirstSubLoc As Boolean = False, Optional ByVal blnIncZA As Boolean = False, _
     Optional ByVal blnIncDefLoc As Boolean = False)

        '-------------------------------------------------------------------
        ' populates drop-down box with sublocations for location
        '-------------------------------------------------------------------

        Dim cn As New SqlConnection
        Dim strSQL As String
        Dim intRecNum As Short = 0
        Dim blnIsTemplate As Boolean = False
        Dim strFirstLoc As String = ""

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        ' Sort keys: 1 '<Select Sublocation>', 2 '<None>', 3 '<All Sublocations>', 4 '<Item
        ' Default>', 5 real sublocations. ORDER BY 1, 3 then sorts the real sublocations by
        ' description.
        strSQL = "SELECT 5," & vbNewLine
        strSQL = strSQL & " STOCK_LOCATION AS CODE," & vbNewLine
        strSQL = strSQL & " DESCRIPTION" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.STOCK_LOCATIONS" & vbNewLine
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
        ' blnAllCoMainLocs widens the parent test to every company location that is a group item
        ' with a parent, the same set PopulateLocationCombo lists.
        If blnAllCoMainLocs = True Then
            strSQL = strSQL & " AND PARENT_LOCATION IN" & vbNewLine
            strSQL = strSQL & " (SELECT STOCK_LOCATION" & vbNewLine
            strSQL = strSQL & " FROM DSDBA.STOCK_LOCATIONS" & vbNewLine
            strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
            strSQL = strSQL & " AND GROUP_ITEM = 'Y'" & vbNewLine
            strSQL = strSQL & " AND PARENT_LOCATION IS NOT NULL)" & vbNewLine
        Else
            strSQL = strSQL & " AND PARENT_LOCATION = @Location" & vbNewLine
        End If
        If blnActiveOnly = True Then
            ' blnIncZA keeps a row described 'ZAnywhere' even if it is not active; the parentheses
            ' keep the OR inside the active-only test.
            If blnIncZA = True Then
                strSQL = strSQL & " AND (STATUS = 'A'" & vbNewLine
                strSQL = strSQL & " OR DESCRIPTION = 'ZAnywhere')" & vbNewLine
            Else
                strSQL = strSQL & " AND STATUS = 'A'" & vbNewLine
            End If
        End If
        strSQL = strSQL & " UNION" & vbNewLine
        strSQL = strSQL & " SELECT 1," & vbNewLine
        strSQL = strSQL & " 'XXXX'," & vbNewLine
        strSQL = strSQL & " '<Select Sublocation>'" & vbNewLine
        ' intRecNum ends as the index of the first real sublocation. Example: with blnAllowNone
        ' and blnIncDefLoc it is 3, so a four-row table means exactly one real sublocation.
        intRecNum = intRecNum + 1
        If blnAllowNone = True Then
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 2," & vbNewLine
            strSQL = strSQL & " 'NONE'," & vbNewLine
            strSQL = strSQL & " '<None>'" & vbNewLine
            intRecNum = intRecNum + 1
        End If
        If blnAllowAllSubLocs = True Then
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 3," & vbNewLine
            strSQL = strSQL & " 'ALL'," & vbNewLine
            strSQL = strSQL & " '<All Sublocations>'" & vbNewLine
            intRecNum = intRecNum + 1
        End If
        If blnIncDefLoc = True Then
            strSQL = strSQL & " UNION" & vbNewLine
            strSQL = strSQL & " SELECT 4," & vbNewLine
            strSQL = strSQL & " 'DEF'," & vbNewLine
            strSQL = strSQL & " '<Item Default>'" & vbNewLine
            intRecNum = intRecNum + 1
        End If

        strSQL = strSQL & " ORDER BY 1, 3"

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmd.Parameters.AddWithValue("@Location", If(strLoc, ""))
        Dim sda As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")

        sda.SelectCommand = cmd
        sda.Fill(ds, "Lookup")

        ' Only the grid-cell path, with blnUseFirstSubLoc and a non-empty strLoc, looks up the
        ' first real sublocation, the one with the lowest description. For example, with only
        ' blnAllowNone, intRecNum is 2, so Rows(2) is read if at least three rows came back.
        If ctlToPop Is Nothing = True Then
            If blnUseFirstSubLoc = True Then
                If strLoc <> "" Then
                    'First subloc required
                    If ds.Tables(0).Rows.Count > intRecNum Then
                        With ds.Tables(0).Rows(intRecNum)
                            strFirstLoc = .Item("CODE")
                        End With
                    End If
                End If
            End If
        End If

        If ds.Tables(0).Rows.Count = intRecNum + 1 Then
            blnIsTemplate = True
        End If

        ' A Nothing ctlToPop selects the grid path, so dgvCtlToPop must then be supplied.
        If ctlToPop Is Nothing = True Then
            dgvCtlToPop.DataSource = Nothing
            dgvCtlToPop.DataSource = ds.Tables(0)
            dgvCtlToPop.ValueMember = "CODE"
            dgvCtlToPop.DisplayMember = "DESCRIPTION"
        Else
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = ds.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
        End If

        sda = Nothing
        ds = Nothing
        cn.Close()

        Try
            ' The grid cell receives a value rather than an index: the first real sublocation's
            ' code, "" if none was found, or the placeholder code 'XXXX'.
            If ctlToPop Is Nothing = True Then
                If blnUseFirstSubLoc = True Then
                    dgvCtlToPop.Value = strFirstLoc
                Else
                    dgvCtlToPop.Value = "XXXX"
                End If
            Else
                If blnIsTemplate = True Then
                    'An existing template should be selected
                    ctlToPop.SelectedIndex = intRecNum
                Else
                    ctlToPop.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            ' On failure a combo loses its selection, while a grid cell is set to an empty value.
            If dgvCtlToPop Is Nothing = True Then
                ctlToPop.SelectedIndex = -1
            Else
                dgvCtlToPop.Value = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Binds a combo or grid cell to the sublocations under strLocation that hold a balance row for
    ''' strItem, after a '&lt;Select Sublocation&gt;' placeholder. Balances come from batch balances
    ''' when strBatchedItem is "Y", and from stock balances otherwise.
    ''' </summary>
    Public Shared Sub PopulateSubLocsWithStockCombo(ByVal dl As clsDatabaseLogon, _
     ByVal strItem As String, ByVal strLocation As String, _
     Optional ByVal ctlToPop As ComboBox = Nothing, Optional ByVal dgvCtlToPop As DataGridViewComboBoxCell = Nothing, _
     Optional ByVal strBatchedItem As String = "", Optional ByVal blnWithQty As Boolean = False, _
     Optional ByVal blnUseFirstSubLoc As Boolean = False)

        '-------------------------------------------------------------------
        ' populates drop-down box with sublocations for location
        '-------------------------------------------------------------------

        Dim cn As New SqlConnection
        Dim strSQL As String
        Dim intRecNum As Short = 0
        Dim blnIsTemplate As Boolean = False
        Dim strFirstLoc As String = ""

        strSQL = "SELECT 2," & vbNewLine
        strSQL = strSQL & " SL.STOCK_LOCATION AS CODE," & vbNewLine
        strSQL = strSQL & " SL.DESCRIPTION AS DESCRIPTION" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.STOCK_LOCATIONS SL" & vbNewLine
        ' Both tables are aliased BSB, so the join condition and filters below serve either one.
        Select Case strBatchedItem
            Case "Y"
                'Batched item
                strSQL = strSQL & " INNER JOIN DSDBA.BATCH_STOCK_BAL BSB" & vbNewLine
            Case "O"
                strSQL = strSQL & " INNER JOIN DSDBA.STOCK_BALANCE BSB" & vbNewLine
            Case Else
                'Nonbatched items with or without stock
                strSQL = strSQL & " INNER JOIN DSDBA.STOCK_BALANCE BSB" & vbNewLine
        End Select
        strSQL = strSQL & " ON SL.COMPANY = BSB.COMPANY"
        strSQL = strSQL & " AND SL.STOCK_LOCATION = BSB.STOCK_LOCATION"
        strSQL = strSQL & " WHERE SL.COMPANY = @Company" & vbNewLine
        strSQL = strSQL & " AND BSB.ITEM_ID = @Item" & vbNewLine
        strSQL = strSQL & " AND SL.PARENT_LOCATION = @Location" & vbNewLine
        ' blnWithQty keeps only balance rows with QUANTITY above zero; a batched item's
        ' sublocation qualifies if any one of its batch rows does.
        If blnWithQty = True Then
            strSQL = strSQL & " AND BSB.QUANTITY > 0 " & vbNewLine
        End If
        ' Only the sort key, code and description are selected, so UNION collapses several balance
        ' rows for one sublocation, such as multiple batches, into a single row.
        strSQL = strSQL & " UNION" & vbNewLine
        strSQL = strSQL & " SELECT 1," & vbNewLine
        strSQL = strSQL & " 'XXXX'," & vbNewLine
        strSQL = strSQL & " '<Select Sublocation>'" & vbNewLine
        ' intRecNum is 1, so two rows means exactly one sublocation holds the item.
        intRecNum = intRecNum + 1

        strSQL = strSQL & " ORDER BY 1, 3" & vbNewLine

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmd.Parameters.AddWithValue("@Item", If(strItem, ""))
        cmd.Parameters.AddWithValue("@Location", If(strLocation, ""))
        Dim sda As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")

        sda.SelectCommand = cmd
        sda.Fill(ds, "Lookup")

        ' For the grid path with blnUseFirstSubLoc, the first real sublocation's code is read from
        ' Rows(1) whenever at least one sublocation came back.
        If ctlToPop Is Nothing = True Then
            If blnUseFirstSubLoc = True Then
                If ds.Tables(0).Rows.Count > intRecNum Then
                    With ds.Tables(0).Rows(intRecNum)
                        strFirstLoc = .Item("CODE")
                    End With
                End If
            End If
        End If

        If ds.Tables(0).Rows.Count = intRecNum + 1 Then
            blnIsTemplate = True
        End If

        ' Binding picks its target by whether dgvCtlToPop is Nothing, while selection below picks
        ' it by whether ctlToPop is Nothing, so callers pass exactly one of the two.
        If dgvCtlToPop Is Nothing = True Then
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = ds.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
        Else
            dgvCtlToPop.DataSource = Nothing
            dgvCtlToPop.DataSource = ds.Tables(0)
            dgvCtlToPop.ValueMember = "CODE"
            dgvCtlToPop.DisplayMember = "DESCRIPTION"
        End If

        sda = Nothing
        ds = Nothing
        cn.Close()

        Try
            ' The grid cell gets the first sublocation's code, "" when none holds the item, or the
            ' placeholder 'XXXX'.
            If ctlToPop Is Nothing = True Then
                If blnUseFirstSubLoc = True Then
                    dgvCtlToPop.Value = strFirstLoc
                Else
                    dgvCtlToPop.Value = "XXXX"
                End If
            Else
                If blnIsTemplate = True Then
                    'An existing template should be selected
                    ctlToPop.SelectedIndex = intRecNum
                Else
                    ctlToPop.SelectedIndex = 0
                End If
            End If
        Catch ex As Exception
            If dgvCtlToPop Is Nothing = True Then
                ctlToPop.SelectedIndex = -1
            Else
                dgvCtlToPop.Value = ""
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Returns one parent location's sublocations as a table of sort key, CODE and DESCRIPTION, for
    ''' callers that bind it themselves. The '&lt;Select Sublocation&gt;' placeholder comes first
    ''' and the rest are sorted by description.
    ''' </summary>
    Public Shared Function GetSublocationsDataTable(ByVal dl As clsDatabaseLogon, _
     ByVal strLocation As String, Optional ByVal blnActiveOnly As Boolean = False) As DataTable
        '-------------------------------------------------------------------
        ' returns datatable with sublocations for particular location
        '-------------------------------------------------------------------
        Dim dt As DataTable = Nothing
        Dim cn As New SqlConnection
        Dim strSQL As String

        cn.ConnectionString = dl.ConnectString
        ' No Try surrounds the query, so a connection or query failure is thrown to the caller.
        cn.Open()

        strSQL = "SELECT 2," & vbNewLine
        strSQL = strSQL & " STOCK_LOCATION AS CODE," & vbNewLine
        strSQL = strSQL & " DESCRIPTION" & vbNewLine
        strSQL = strSQL & " FROM DSDBA.STOCK_LOCATIONS" & vbNewLine
        strSQL = strSQL & " WHERE COMPANY = @Company" & vbNewLine
        strSQL = strSQL & " AND PARENT_LOCATION = @Location" & vbNewLine
        If blnActiveOnly = True Then
            strSQL = strSQL & " AND STATUS = 'A'" & vbNewLine
        End If
        strSQL = strSQL & " UNION" & vbNewLine
        strSQL = strSQL & " SELECT 1," & vbNewLine
        strSQL = strSQL & " 'XXXX'," & vbNewLine
        strSQL = strSQL & " '<Select Sublocation>'" & vbNewLine

        ' Uses the same sort-key scheme as PopulateSubLocationsCombo, with 2 for real rows, since
        ' there are no optional rows.
        strSQL = strSQL & " ORDER BY 1, 3"

        Dim cmd As New SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        cmd.Parameters.AddWithValue("@Location", If(strLocation, ""))
        Dim sda As New SqlDataAdapter()
        Dim ds As New DataSet("dsLookup")

        sda.SelectCommand = cmd
        sda.Fill(ds, "Lookup")

        ' The unioned placeholder means a successful query returns at least one row, with 'XXXX'
        ' at index 0, and that table is what callers receive as dt.
        If ds.Tables(0).Rows.Count > 0 Then
            'Table with data to return
            dt = ds.Tables(0)
        End If

        sda = Nothing
        ds = Nothing
        cn.Close()

        Return dt

    End Function


End Class
