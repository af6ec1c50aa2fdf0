''' <summary>
''' Searches one column of a caller-supplied DataGridView for rows whose cell text starts with the
''' typed text, and selects the first match. GridToSearch and GridCol must be set before either
''' button is clicked, because both handlers read them without checks. btnFind always scans from row
''' 0. btnFindNext also scans from row 0 while its caption reads "Find First"; once a match changes
''' the caption to "Find Next", it resumes after the last row examined. mintGridRow carries that
''' position between clicks.
''' </summary>
Public Class frmSearchAndNext
    Inherits FenbeNix.Net.frmMasterDialog

    ''' <summary>
    ''' Index of the last row examined by either search; Find Next starts one row past it.
    ''' </summary>
    Private mintGridRow As Integer
    Private mstrCaption As String
    Private mstrHint As String

    Private mdgvGridToSearch As DataGridView
    Private mintGridCol As Integer

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = Me.FormCaption
        Me.lblHint.Text = Me.FormComment
    End Sub

    Private Sub btnFind_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFind.Click

        Dim intRow As Integer
        With mdgvGridToSearch
            For intRow = 0 To .Rows.Count - 1
                mintGridRow = intRow
                ' This is a prefix match: "AB" matches "AB" and "ABC" but not "XAB". Empty text
                ' matches the first row.
                If FenbeNix.Net.ssControls.GetValueFromCellAsString(.Rows(intRow).Cells(mintGridCol)).StartsWith(Me.txtFind.Text, StringComparison.Ordinal) Then
                    .Rows(intRow).Selected = True
                    btnFindNext.Text = "Find Next"
                    Exit Sub
                End If
            Next
            MessageBox.Show("The specified text was not found!", btnFindNext.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End With

    End Sub

    Private Sub btnFindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnFindNext.Click

        Dim intRow As Integer
        Dim strValue As String

        With mdgvGridToSearch

            ' The button caption doubles as the search mode: "Find First" restarts at row 0, and
            ' any other caption continues from mintGridRow.
            If Me.btnFindNext.Text = "Find First" Then

                For intRow = 0 To .Rows.Count - 1
                    mintGridRow = intRow
                    strValue = FenbeNix.Net.ssControls.GetValueFromCellAsString(.Rows(intRow).Cells(mintGridCol))
                    If FenbeNix.Net.ssControls.GetValueFromCellAsString(.Rows(intRow).Cells(mintGridCol)).StartsWith(Me.txtFind.Text, StringComparison.Ordinal) Then
                        .Rows(intRow).Selected = True
                        btnFindNext.Text = "Find Next"
                        Exit Sub
                    End If
                Next

                MessageBox.Show("The specified text was not found!", btnFindNext.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Exit Sub

            Else

                ' Steps past the current match. For example, with rows "AB", "XAB", "ABC" and text
                ' "AB", Find selects row 0; this then starts at row 1 and selects row 2; another
                ' click starts at row 3 and finds nothing.
                mintGridRow += 1
                For intRow = mintGridRow To .Rows.Count - 1
                    mintGridRow = intRow
                    If FenbeNix.Net.ssControls.GetValueFromCellAsString(.Rows(intRow).Cells(mintGridCol)).StartsWith(Me.txtFind.Text, StringComparison.Ordinal) Then
                        .Rows(intRow).Selected = True
                        Exit Sub
                    End If
                Next

                ' When nothing is found the caption stays "Find Next" and mintGridRow is left at
                ' or past the last row, so later clicks go straight to this message.
                MessageBox.Show("The specified text was not found!", btnFindNext.Text, MessageBoxButtons.OK, MessageBoxIcon.Warning)

                Exit Sub

            End If

        End With

    End Sub

    Public WriteOnly Property GridToSearch() As DataGridView
        Set(ByVal value As DataGridView)
            mdgvGridToSearch = value
        End Set
    End Property

    Public WriteOnly Property GridCol() As Integer
        Set(ByVal value As Integer)
            mintGridCol = value
        End Set
    End Property


End Class
