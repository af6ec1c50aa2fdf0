''' <summary>
''' Shows a two-column code and description pick list, filled either from a DataTable the caller
''' supplies or by running the caller's SQL query, and hands back the chosen row. The caller sets
''' the properties before showing the form. Load then checks the code or description radio button,
''' and that button's CheckedChanged handler calls PopulateListView to fill the list. Filter reloads
''' the list keeping only matching rows, while Search only selects the first matching row already
''' listed. A double-click, or an OK result with a row selected, builds SearchResult in FormClosing;
''' otherwise it stays Nothing.
''' </summary>
Public Class frmSearchListDouble
    Private mdl As clsDatabaseLogon
    Private mstrQueryString As String
    ''' <summary>
    ''' Two headings: entry 0 for the code column and entry 1 for the description column.
    ''' </summary>
    Private mstrColumnHeadings(1) As String
    Private mblnSearchCode As Boolean
    Private mstrFilter As String
    Private mdt As DataTable
    ''' <summary>
    ''' Read by the caller through SearchResult after the form closes.
    ''' </summary>
    Private mcSearchResult As clsSearchResult

#Region " Form Events "
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Headings are applied only in query mode, so with SuppliedData and no query the designer
        ' headings remain.
        If mstrQueryString <> "" Then
            lvwSearch.Columns(0).Text = mstrColumnHeadings(0)
            lvwSearch.Columns(1).Text = mstrColumnHeadings(1)
        End If
        If mstrColumnHeadings(0) = "Ledger/Account" Then
            colCode.Width = 160
        Else
            colCode.Width = 120
        End If

        ' Setting a radio button here raises its CheckedChanged handler when the state changes,
        ' and that handler loads the list. Code searches default to starts-with and description
        ' searches to contains.
        If mblnSearchCode Then
            rbCode.Checked = True
            rbStarts.Checked = True
        Else
            rbDescription.Checked = True
            rbContains.Checked = True
        End If

        ' The filter text is placed after the list has loaded, so the first load shows every row;
        ' it narrows the list only when Filter is clicked.
        If mstrFilter <> "" Then
            txtSearch.Text = mstrFilter
        End If

        txtSearch.Focus()
    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cleared first so that a cancelled close leaves the caller with Nothing.
        mcSearchResult = Nothing
        If DialogResult = Windows.Forms.DialogResult.OK Then
            If lvwSearch.SelectedItems.Count > 0 Then
                mcSearchResult = New clsSearchResult With {
                    .strCode = lvwSearch.SelectedItems(0).Text,
                    .strDescription = lvwSearch.SelectedItems(0).SubItems(1).Text
                }
            Else
                ' OK with no row selected keeps the form open instead of closing without a result.
                e.Cancel = True
            End If
        End If
    End Sub
#End Region

#Region " Other Controls' Events "
    Private Sub rbCode_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbCode.CheckedChanged
        If rbCode.Checked Then
            ' Switching the field resets the match mode and reloads, so a queried list is
            ' re-sorted on the chosen column.
            rbStarts.Checked = True
            PopulateListView()
        End If
    End Sub

    Private Sub rbDescription_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rbDescription.CheckedChanged
        If rbDescription.Checked Then
            rbContains.Checked = True
            PopulateListView()
        End If
    End Sub

    Private Sub lvwSearch_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSearch.DoubleClick
        If lvwSearch.SelectedItems.Count > 0 Then
            ' FormClosing reads this result and builds SearchResult from the selected row.
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnFilter_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFilter.Click
        PopulateListView(txtSearch.Text)
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        Dim Index As Integer
        Dim strItem As String
        Dim strSearch As String

        strSearch = txtSearch.Text
        If strSearch.Contains("*") Then
            MessageBox.Show("You don't need wildcards to search this list - these will be ignored.", "Search Criteria", MessageBoxButtons.OK, MessageBoxIcon.Information)
            strSearch = strSearch.Replace("*", "")
        End If

        ' The comparison ignores case and stops at the first hit. An empty search text matches in
        ' both modes, so it selects the first item.
        For Index = 0 To lvwSearch.Items.Count - 1
            If rbCode.Checked Then
                strItem = lvwSearch.Items(Index).Text
            Else
                strItem = lvwSearch.Items(Index).SubItems(1).Text
            End If

            If rbStarts.Checked Then
                If Strings.Left(strItem.ToUpper, strSearch.Length) = strSearch.ToUpper Then
                    lvwSearch.Items(Index).Selected = True
                    lvwSearch.EnsureVisible(Index)
                    Exit For
                End If
            Else
                If strItem.ToUpper.Contains(strSearch.ToUpper) Then
                    lvwSearch.Items(Index).Selected = True
                    lvwSearch.EnsureVisible(Index)
                    Exit For
                End If
            End If
        Next

    End Sub
#End Region

#Region " Routines "
    ''' <summary>
    ''' Rebuilds the list rows. A non-empty strSearch keeps only the rows whose searched column
    ''' matches it.
    ''' </summary>
    Private Sub PopulateListView(Optional ByVal strSearch As String = "")
        Dim Index As Integer
        Dim strErrorMessage As String = ""
        Dim strSql As String
        Dim intSearchField As Integer
        Dim blnMatch As Boolean
        Dim intIndex As Integer = -1
        Dim dtr As DataRow
        Dim ds As DataSet

        ' A supplied table is listed in its own order, and strSearch is not applied to it.
        If Not mdt Is Nothing Then
            lvwSearch.Items.Clear()
            For Index = 0 To mdt.Rows.Count - 1
                dtr = mdt.Rows(Index)
                lvwSearch.Items.Add(dtr(0))
                lvwSearch.Items(Index).SubItems.Add(dtr(1))
            Next
        Else
            If rbCode.Checked Then
                intSearchField = 0
                ' The column number matches the searched field, so the query must accept a
                ' trailing ORDER BY clause.
                strSql = mstrQueryString & vbNewLine & " ORDER BY 1"
            Else
                intSearchField = 1
                strSql = mstrQueryString & vbNewLine & " ORDER BY 2"
            End If

            ds = ssDatabaseServices.ssGetDataset(mdl, strErrorMessage, strSql, "", "", 0)
            ' An error is shown but loading goes on. The list is still cleared below and stays
            ' empty if no dataset came back.
            If strErrorMessage <> "" Then
                MessageBox.Show(strErrorMessage, "Search List", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If

            lvwSearch.Items.Clear()

            If Not ds Is Nothing Then
                For Index = 0 To ds.Tables(0).Rows.Count - 1
                    dtr = ds.Tables(0).Rows(Index)
                    If Not strSearch = "" Then
                        If rbStarts.Checked Then
                            ' This filtering is case-sensitive, unlike the search in
                            ' btnSearch_Click.
                            blnMatch = CStr(dtr(intSearchField)).StartsWith(strSearch, StringComparison.Ordinal)
                        Else
                            blnMatch = CStr(dtr(intSearchField)).Contains(strSearch)
                        End If
                        If blnMatch Then
                            ' Matches are numbered separately from the rows. For example, if rows
                            ' 1 and 3 of five match, intIndex goes from -1 to 0 and then to 1,
                            ' which fits the positions of the added items.
                            intIndex += 1
                            lvwSearch.Items.Add(dtr(0))
                            lvwSearch.Items(intIndex).SubItems.Add(dtr(1))
                        End If
                    Else
                        lvwSearch.Items.Add(dtr(0))
                        ' With no filter every row is added, so Index equals the list position.
                        lvwSearch.Items(Index).SubItems.Add(dtr(1))
                    End If
                Next
            End If
            ds = Nothing
        End If
    End Sub
#End Region

#Region " Properties "
    Public Property DatabaseLogon() As clsDatabaseLogon
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
        Get
            Return mdl
        End Get
    End Property

    Public Property QueryString() As String
        Set(ByVal value As String)
            mstrQueryString = value
        End Set
        Get
            Return mstrQueryString
        End Get
    End Property

    Public Property ColumnHeadings() As Array
        Set(ByVal value As Array)
            ' The value must be a String array because it is stored in mstrColumnHeadings. Load
            ' reads its first two entries.
            mstrColumnHeadings = value
        End Set
        Get
            Return mstrColumnHeadings
        End Get
    End Property

    Public Property SearchCode() As Boolean
        Set(ByVal value As Boolean)
            mblnSearchCode = value
        End Set
        Get
            Return mblnSearchCode
        End Get
    End Property

    Public Property Filter() As String
        Set(ByVal value As String)
            mstrFilter = value
        End Set
        Get
            Return mstrFilter
        End Get
    End Property

    Public Property SuppliedData() As DataTable
        Set(ByVal value As DataTable)
            mdt = value
        End Set
        Get
            Return mdt
        End Get
    End Property

    ''' <summary>
    ''' Nothing unless the form closed with OK and a row selected.
    ''' </summary>
    Public ReadOnly Property SearchResult() As clsSearchResult
        Get
            Return mcSearchResult
        End Get
    End Property

#End Region

End Class
