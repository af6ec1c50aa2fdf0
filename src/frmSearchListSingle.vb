''' <summary>
''' One-column pick list over strings the caller supplies (no database query). SearchResult is the
''' chosen text after OK, "" otherwise.
''' </summary>
Public Class frmSearchListSingle
    ''' <summary>
    ''' Sized for one heading. Load uses only element 0, for the list view's first column, so the
    ''' list view must already have that column.
    ''' </summary>
    Private mstrColumnHeadings(0) As String
    Private mstrItems() As String
    Private mstrSearchResult As String = ""

#Region " Form Events "
    ''' <summary>
    ''' Headings and rows are read on each load, so ColumnHeadings and SuppliedItems must be set
    ''' before the form is shown. A Nothing entry becomes an empty row.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not mstrColumnHeadings Is Nothing AndAlso mstrColumnHeadings.Length > 0 Then
            lvwSearch.Columns(0).Text = mstrColumnHeadings(0)
        End If

        lvwSearch.Items.Clear()
        If Not mstrItems Is Nothing Then
            For Each strItem As String In mstrItems
                lvwSearch.Items.Add(If(strItem, ""))
            Next
        End If

        txtSearch.Focus()
    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Cleared first so SearchResult is "" after any close other than OK with a selection.
        mstrSearchResult = ""
        ' Cancel, the close box and any other result skip this block.
        If DialogResult = Windows.Forms.DialogResult.OK Then
            If lvwSearch.SelectedItems.Count > 0 Then
                ' When several rows are selected, only the first selected row's text is returned.
                mstrSearchResult = lvwSearch.SelectedItems(0).Text
            Else
                ' OK with no selected row keeps the dialog open.
                e.Cancel = True
            End If
        End If
    End Sub
#End Region

#Region " Other Controls' Events "
    Private Sub lvwSearch_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSearch.DoubleClick
        ' Double-click accepts only when a row is selected, and FormClosing then copies that row's
        ' text into SearchResult.
        If lvwSearch.SelectedItems.Count > 0 Then
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' Asterisks are dropped and case is ignored, so "ab*" finds "ABC". An empty box matches
        ' the first entry.
        Dim strSearch As String = txtSearch.Text.Replace("*", "").ToUpper

        ' Selects the first entry starting with the text.
        For Index As Integer = 0 To lvwSearch.Items.Count - 1
            If lvwSearch.Items(Index).Text.ToUpper.StartsWith(strSearch) Then
                lvwSearch.Items(Index).Selected = True
                lvwSearch.EnsureVisible(Index)
                Exit For
            End If
        Next
    End Sub
#End Region

#Region " Properties "
    Public Property ColumnHeadings() As Array
        Set(ByVal value As Array)
            ' The value assigned here replaces the heading array, and only its first element is
            ' read.
            mstrColumnHeadings = value
        End Set
        Get
            Return mstrColumnHeadings
        End Get
    End Property

    Public Property SuppliedItems() As String()
        Set(ByVal value As String())
            mstrItems = value
        End Set
        Get
            Return mstrItems
        End Get
    End Property

    Public ReadOnly Property SearchResult() As String
        Get
            Return mstrSearchResult
        End Get
    End Property
#End Region

End Class
