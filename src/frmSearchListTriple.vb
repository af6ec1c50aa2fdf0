''' <summary>
''' Shows a three-column list of rows from a query the caller supplies, and lets the user pick one
''' row, returning its ID, code and description. The caller sets DatabaseLogon, QueryString,
''' ColumnHeadings and the flags before showing the form. Load then checks one of the field radio
''' buttons, and that button's CheckedChanged handler fills the list through PopulateListView.
''' Search selects the first matching row and leaves the list as it is, while Filter reloads the
''' list with only the matching rows. FormClosing turns the selected row into SearchResult when the
''' dialog ends with OK, and keeps the form open if OK is given with nothing selected.
''' </summary>
Public Class frmSearchListTriple

    Private mdl As clsDatabaseLogon
    Private mstrQueryString As String
    Private mstrColumnHeadings(2) As String
    Private mblnSearchCode As Boolean
    Private mblnIDisString As Boolean
    Private mblnHideID As Boolean
    Private mcSearchResult As clsSearchResult

    ''' <summary>
    ''' Checking rbCode or rbDescription below raises its CheckedChanged handler when the state
    ''' changes, and that handler fills the list. The match-mode radio is then set to the default
    ''' for that field.
    ''' </summary>
    Private Sub Me_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        ' Set Column fields if query string passed.
        If mstrQueryString <> "" Then
            ' Headings are applied only when a query is given, and ColumnHeadings must then hold
            ' at least three entries.
            Me.lvwSearch.Columns.Item(0).Text = Me.mstrColumnHeadings(0)
            Me.lvwSearch.Columns.Item(1).Text = Me.mstrColumnHeadings(1)
            Me.lvwSearch.Columns.Item(2).Text = Me.mstrColumnHeadings(2)
        End If
        If mblnSearchCode Then
            Me.rbCode.Checked = True
            Me.rbStarts.Checked = True
        Else
            Me.rbDescription.Checked = True
            Me.rbContains.Checked = True
        End If
        Me.txtSearch.Focus()
    End Sub

#Region "Result Form Closing Handler"
    ' At Final closure make sure that the result is set.
    Private Sub Me_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Cleared first so that any close without an OK selection leaves SearchResult as Nothing,
        ' even if the form was shown before.
        Me.mcSearchResult = Nothing
        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If Me.lvwSearch.SelectedItems.Count > 0 Then
                Me.mcSearchResult = New clsSearchResult
                ' Column 0 holds the ID. When IDisString is false, its text must convert with
                ' CInt, or the close throws.
                If mblnIDisString Then
                    Me.mcSearchResult.strID = Me.lvwSearch.SelectedItems.Item(0).Text
                Else
                    Me.mcSearchResult.intID = CInt(Me.lvwSearch.SelectedItems.Item(0).Text)
                End If
                Me.mcSearchResult.strCode = Me.lvwSearch.SelectedItems.Item(0).SubItems.Item(1).Text
                Me.mcSearchResult.strDescription = Me.lvwSearch.SelectedItems.Item(0).SubItems.Item(2).Text

            Else    ' If user clicks on OK button with no selection then...
                e.Cancel = True ' Prevent the dialog from closing.
            End If
        End If
    End Sub

#End Region

#Region "Search Fields Event Handlers"
    ''' <summary>
    ''' Choosing the code field forces starts-with matching and reloads the list sorted by code.
    ''' </summary>
    Private Sub rbCode_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles rbCode.CheckedChanged
        If Me.rbCode.Checked Then
            Me.rbStarts.Checked = True
            Call PopulateListView()
        End If
    End Sub


    ''' <summary>
    ''' Choosing the description field forces contains matching and reloads the list sorted by
    ''' description.
    ''' </summary>
    Private Sub rbDescription_CheckedChanged(sender As Object, e As System.EventArgs) Handles rbDescription.CheckedChanged
        If Me.rbDescription.Checked Then
            Me.rbContains.Checked = True
            Call PopulateListView()
        End If
    End Sub

    ''' <summary>
    ''' A double-click on a row acts like OK, and FormClosing then builds the result from the
    ''' selection.
    ''' </summary>
    Private Sub lvwSearch_DoubleClick(sender As Object, e As System.EventArgs) Handles lvwSearch.DoubleClick
        If Me.lvwSearch.SelectedItems.Count > 0 Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If

    End Sub

    ''' <summary>
    ''' Filter reloads the rows from the database and keeps only those whose code or description
    ''' matches the typed text.
    ''' </summary>
    Private Sub btnFilter_Click(sender As Object, e As System.EventArgs) Handles btnFilter.Click
        Call PopulateListView(Me.txtSearch.Text)
    End Sub

    ''' <summary>
    ''' Search leaves the list unchanged, selects the first row that matches while ignoring case,
    ''' and scrolls that row into view.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As System.EventArgs) Handles btnSearch.Click
        Dim strSearchItem As String
        Dim strSearch As String    ' String to search for

        Dim i As Integer    ' loop counter

        strSearch = Me.txtSearch.Text
        If strSearch.Contains("*") Then
            MessageBox.Show("You don't need wildcards to search this list - these will be ignored.", "Search Criteria", MessageBoxButtons.OK, MessageBoxIcon.Information)
            strSearch = strSearch.Replace("*", "")
        End If

        ' Rows are checked in list order, which is the query's sort order, and the loop stops at
        ' the first hit. An empty search string matches the first row in both modes, because
        ' Left(x, 0) and Contains("") both give a match.
        For i = 0 To Me.lvwSearch.Items.Count - 1
            If Me.rbCode.Checked Then
                strSearchItem = Me.lvwSearch.Items.Item(i).SubItems(1).Text
            Else
                strSearchItem = Me.lvwSearch.Items.Item(i).SubItems(2).Text
            End If
            If Me.rbStarts.Checked Then
                ' For example, searching "ab" against "ABC1" compares "AB" with "AB" and selects
                ' that row.
                If Strings.Left(strSearchItem.ToUpper, strSearch.Length) = strSearch.ToUpper Then
                    Me.lvwSearch.Items(i).Selected = True
                    Me.lvwSearch.EnsureVisible(i)
                    Exit For
                End If
            Else
                If strSearchItem.ToUpper.Contains(strSearch.ToUpper) Then
                    Me.lvwSearch.Items(i).Selected = True
                    Me.lvwSearch.EnsureVisible(i)
                    Exit For
                End If
            End If
        Next

    End Sub

#End Region


    ''' <summary>
    ''' Runs the stored query with an ORDER BY added for the chosen field, so the query string must
    ''' not already end in its own ORDER BY. With no search text every row is listed; otherwise only
    ''' rows whose chosen field matches strSearch are listed.
    ''' </summary>
    Private Sub PopulateListView(Optional strSearch As String = "")
        Dim i As Integer

        Dim ds As System.Data.DataSet
        Dim dr As System.Data.DataRow
        Dim intDatePos As Integer
        Dim intSearchPosition As Integer
        Dim intFoundPosition As Integer = -1
        Dim blnMatch As Boolean
        Dim strError As String = ""
        Dim strQuery As String

        ' intSearchPosition is the row column compared when filtering: 1 for code, 2 for
        ' description. When the ID is hidden, the code field sorts by column 2 instead of column
        ' 1.
        If Me.rbCode.Checked Then
            intSearchPosition = 1
            If Me.mblnHideID Then
                strQuery = Me.mstrQueryString & vbCrLf & " ORDER BY 2"
            Else
                strQuery = Me.mstrQueryString & vbCrLf & " ORDER BY 1"
            End If
        Else
            intSearchPosition = 2
            strQuery = Me.mstrQueryString & vbCrLf & " ORDER BY 3"
        End If

        ds = ssDatabaseServices.ssGetDataset(Me.mdl, strError, strQuery, "", "", 0)

        ' Only the first row is checked for dates, and a later date column overrides an earlier
        ' one. If the first and third columns both hold dates, intDatePos ends at 3 and only the
        ' third column is shown as dd/MM/yyyy.
        If Not ds Is Nothing AndAlso ds.Tables(0).Rows.Count > 0 Then
            dr = ds.Tables(0).Rows(0)
            If IsDate(dr(0)) Then intDatePos = 1
            If IsDate(dr(1)) Then intDatePos = 2
            If IsDate(dr(2)) Then intDatePos = 3
        End If

        ' First, clear ListView rows.
        Me.lvwSearch.Items.Clear()

        ' A dataset of Nothing leaves the list empty after the clear above.
        If Not ds Is Nothing Then


            For i = 0 To ds.Tables(0).Rows.Count - 1

                dr = ds.Tables(0).Rows(i)

                If strSearch <> "" Then

                    If Me.rbStarts.Checked Then
                        ' For example, with strSearch "ab", a code "abc" is kept and a code "ABC"
                        ' is dropped.
                        blnMatch = CStr(dr(intSearchPosition)).StartsWith(strSearch, StringComparison.Ordinal)
                    Else
                        blnMatch = CStr(dr(intSearchPosition)).Contains(strSearch)
                    End If

                    ' The match is case-sensitive.
                    If blnMatch Then
                        ' intFoundPosition starts at -1 and is increased before each add, so it
                        ' equals the index of the item just added. The row index i cannot be used
                        ' here, because skipped rows leave gaps.
                        intFoundPosition += 1

                        If intDatePos = 1 Then
                            Me.lvwSearch.Items.Add(Format(dr(0), "dd/MM/yyyy"))
                        Else
                            Me.lvwSearch.Items.Add(dr(0))
                        End If

                        If intDatePos = 2 Then
                            Me.lvwSearch.Items.Item(intFoundPosition).SubItems.Add(Format(dr(1), "dd/MM/yyyy"))
                        Else
                            Me.lvwSearch.Items.Item(intFoundPosition).SubItems.Add(dr(1))
                        End If

                        If intDatePos = 3 Then
                            Me.lvwSearch.Items.Item(intFoundPosition).SubItems.Add(Format(dr(2), "dd/MM/yyyy"))
                        Else
                            Me.lvwSearch.Items.Item(intFoundPosition).SubItems.Add(dr(2))
                        End If
                    End If
                Else
                    ' Without a filter every row is added, so i matches the new item's index,
                    ' since the list was cleared first.
                    If intDatePos = 1 Then
                        Me.lvwSearch.Items.Add(Format(dr(0), "dd/MM/yyyy"))
                    Else
                        Me.lvwSearch.Items.Add(dr(0))
                    End If

                    If intDatePos = 2 Then
                        Me.lvwSearch.Items.Item(i).SubItems.Add(Format(dr(1), "dd/MM/yyyy"))
                    Else
                        Me.lvwSearch.Items.Item(i).SubItems.Add(dr(1))
                    End If

                    If intDatePos = 3 Then
                        Me.lvwSearch.Items.Item(i).SubItems.Add(Format(dr(2), "dd/MM/yyyy"))
                    Else
                        Me.lvwSearch.Items.Item(i).SubItems.Add(dr(2))
                    End If
                End If

            Next

        End If

        ' HideID is applied after the string-ID width, so a hidden ID column stays at width 0 even
        ' when IDisString is true.
        If Me.IDisString Then Me.colID.Width = 80
        If mblnHideID Then Me.colID.Width = 0

        ds = Nothing

    End Sub

#Region "Methods"

    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    Public Property QueryString() As String
        Get
            Return mstrQueryString
        End Get
        Set(value As String)
            mstrQueryString = value
        End Set
    End Property

    ''' <summary>
    ''' The setter needs a String array; any other array type makes DirectCast throw.
    ''' </summary>
    Public Property ColumnHeadings() As Array
        Get
            Return mstrColumnHeadings
        End Get
        Set(value As Array)
            mstrColumnHeadings = DirectCast(value, String())
        End Set
    End Property

    Public Property SearchCode() As Boolean
        Get
            Return mblnSearchCode
        End Get
        Set(value As Boolean)
            mblnSearchCode = value
        End Set
    End Property

    Public Property IDisString() As Boolean
        Get
            Return mblnIDisString
        End Get
        Set(value As Boolean)
            mblnIDisString = value
        End Set
    End Property

    Public Property HideID() As Boolean
        Get
            Return mblnHideID
        End Get
        Set(value As Boolean)
            mblnHideID = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing unless the form closed with OK while a row was selected.
    ''' </summary>
    Public ReadOnly Property SearchResult() As clsSearchResult
        Get
            Return mcSearchResult
        End Get
    End Property

#End Region

End Class
