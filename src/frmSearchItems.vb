''' <summary>
''' Lets the user look up items that belong to one program module, either by item-ID prefix or by
''' description substring, and returns the chosen code and description. The caller sets
''' DatabaseLogon and ProgramModule before searching, since both feed the SQL built in
''' PopulateListView; the logon also supplies the company filter and the title of the warning box.
''' btnSearch runs the query into lvwSearch. Double-clicking a row, or closing with OK, turns the
''' first selected row into a clsSearchResult, which the caller reads afterwards through
''' SearchResult.
''' </summary>
Public Class frmSearchItems
    Inherits FenbeNix.Net.frmMasterDialog

    Private mdl As FenbeNix.Common.clsDatabaseLogon
    Private mstrItemID As String
    Private mstrDescription As String
    Private mstrModule As String
    Private mcSearchResult As clsSearchResult

#Region " PROPERTIES "

    Public Property DatabaseLogon() As FenbeNix.Common.clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal Value As FenbeNix.Common.clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public Property ItemID() As String
        Get
            ItemID = mstrItemID
        End Get
        Set(ByVal Value As String)
            mstrItemID = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Description = mstrDescription
        End Get
        Set(ByVal Value As String)
            mstrDescription = Value
        End Set
    End Property

    Public Property ProgramModule() As String
        Get
            ProgramModule = mstrModule
        End Get
        Set(ByVal Value As String)
            mstrModule = Value
        End Set
    End Property

    Public ReadOnly Property SearchResult() As clsSearchResult
        Get
            SearchResult = mcSearchResult
        End Get
    End Property

#End Region

#Region " FORM HANDLING "

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
      ' Checking the item option raises rbItem_CheckedChanged, which runs SetOptions so the
      ' criterion box starts in upper case.
      Me.rbItem.Checked = True
    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cleared first so that any close other than OK leaves SearchResult as Nothing.
        Me.mcSearchResult = Nothing
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            If Me.lvwSearch.SelectedItems.Count > 0 Then
                Me.mcSearchResult = New clsSearchResult
                With Me.mcSearchResult
                    ' Column 0 of the list view holds the item ID and sub-item 1 holds the
                    ' description, as PopulateListView fills them.
                    .strCode = Me.lvwSearch.SelectedItems(0).Text
                    .strDescription = Me.lvwSearch.SelectedItems(0).SubItems(1).Text
                End With
            Else
                ' Closing with OK and no row selected keeps the dialog open instead of returning
                ' an empty result.
                e.Cancel = True
            End If
        End If
    End Sub

#End Region

#Region " SEARCH CRITERIA SELECTION "

    ''' <summary>
    ''' Switching options changes both radio buttons, so SetOptions may run twice; it only sets
    ''' casing and focus, so the repeat changes nothing.
    ''' </summary>
    Private Sub rbItem_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbItem.CheckedChanged
        SetOptions()
    End Sub

    Private Sub rbDesc_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rbDesc.CheckedChanged
        SetOptions()
    End Sub

#End Region

#Region " LISTVIEW HANDLING "

    Private Sub lvwSearch_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSearch.DoubleClick
        If Me.lvwSearch.SelectedItems.Count > 0 Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        If Me.txtCriterion.Text = "" Then
            MessageBox.Show("You must enter a search criterion!", Me.mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        Else
            PopulateListView()
        End If
    End Sub

    Private Sub SetOptions()
        If Me.rbItem.Checked Then
            ' Item IDs are typed in upper case, while descriptions keep the casing as typed.
            Me.txtCriterion.CharacterCasing = CharacterCasing.Upper
        Else
            Me.txtCriterion.CharacterCasing = CharacterCasing.Normal
        End If
        Me.txtCriterion.Focus()
    End Sub

    Private Sub PopulateListView()
        Dim intRow As Integer
        Dim strErrorNo As String = ""
        Dim ds As DataSet
        Dim dr As DataRow
        ' Doubling single quotes keeps the typed text inside the SQL string literal, so A'B
        ' becomes A''B; % and _ in the text still act as LIKE wildcards.
        Dim strSearchCriterion As String = Replace(Me.txtCriterion.Text, "'", "''")
        Dim strSQL As String = "SELECT I.ITEM_ID,"
        strSQL &= vbCrLf & " MI.DESCRIPTION"
        strSQL &= vbCrLf & " FROM DSDBA.ITEMS I"
        strSQL &= vbCrLf & " INNER JOIN DSDBA.MODULE_ITEMS MI"
        strSQL &= vbCrLf & " ON MI.COMPANY = I.COMPANY"
        strSQL &= vbCrLf & " AND MI.ITEM_ID = I.ITEM_ID"
        strSQL &= vbCrLf & " WHERE I.COMPANY = '" & Replace(Me.mdl.CompanyCode, "'", "''") & "'"
        strSQL &= vbCrLf & " AND MI.MODULE = '" & Replace(mstrModule, "'", "''") & "'"
        ' Unless inactive items are requested, only rows with status 'A' are returned.
        If Me.chkIncInactive.Checked = False Then
            strSQL &= vbCrLf & " AND I.STATUS = 'A'"
        End If
        If Me.rbItem.Checked Then
            ' An item search is a prefix match ('AB%') ordered by ID; a description search matches
            ' anywhere in the text ('%AB%') and is ordered by description.
            strSQL &= vbCrLf & " AND I.ITEM_ID LIKE '" & strSearchCriterion & "%'"
            strSQL &= vbCrLf & " ORDER BY I.ITEM_ID"
        Else
            strSQL &= vbCrLf & " AND MI.DESCRIPTION LIKE '%" & strSearchCriterion & "%'"
            strSQL &= vbCrLf & " ORDER BY MI.DESCRIPTION"
        End If


        ds = ssDatabaseServices.ssGetDataset(mdl, strErrorNo, strSQL, "", "", 0)

        With Me.lvwSearch
            ' Cleared before filling so that table row intRow lines up with list item intRow; a
            ' Nothing dataset leaves the list empty.
            .Items.Clear()
            If Not (ds Is Nothing) Then
                For intRow = 0 To ds.Tables(0).Rows.Count - 1
                    dr = ds.Tables(0).Rows(intRow)
                    .Items.Add(dr(0))
                    .Items(intRow).SubItems.Add(dr(1))
                Next intRow
            End If
        End With

        ds = Nothing
    End Sub

#End Region

End Class
