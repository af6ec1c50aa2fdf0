' Shows a dialog that lists template document prototypes for the current company and lets the user
' pick one. Six checkboxes filter the list by document kind. The caller sets DatabaseLogon and
' ProgramModule before showing the dialog. Load labels and ticks the boxes for purchase ("PU") or
' sales ("SA") and fills the list, and each checkbox change rebuilds the query and reloads the
' list view. Double-clicking a row, or closing with OK, copies the selected row into SearchResult,
' which the caller reads after the dialog closes.
Option Explicit On

Imports System.Windows.Forms

Public Class frmSelectDocTypeSelections
    Private mdl As clsDatabaseLogon
    Private mstrModule As String

    Private mblnLoading As Boolean
    Private mcSearchResult As clsSearchResult

    ''' <summary>
    ''' Reads mstrModule, so ProgramModule must be set before the form is shown. Setting Checked
    ''' below fires the shared CheckedChanged handler, so the list may reload several times here.
    ''' The final PopulateListView call makes sure one load happens even when no box changes.
    ''' </summary>
    Private Sub Me_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        mblnLoading = True

        Select Case mstrModule
            Case "PU"
                chkGoods.Text = "Goods Received Notes"
                chkReturns.Text = "Supplier Returns"
                chkOrders.Text = "Purchase Orders"
                chkInvoices.Text = "Purchase Invoices"
                chkCredits.Text = "Purchase Credit Notes"
                chkDebits.Text = "Debit Notes"
                chkGoods.Checked = True
                chkReturns.Checked = True
                chkOrders.Checked = True
                chkInvoices.Checked = True
                chkCredits.Checked = True
                chkDebits.Checked = True

            Case "SA"
                chkGoods.Text = "Despatch Notes"
                chkReturns.Text = "Customer Returns"
                chkOrders.Text = "Sales Orders"
                chkInvoices.Text = "Sales Invoices"
                chkCredits.Text = "Sales Credit Notes"
                chkDebits.Enabled = False
                chkGoods.Checked = True
                chkReturns.Checked = True
                chkOrders.Checked = True
                chkInvoices.Checked = True
                chkCredits.Checked = True
                chkDebits.Checked = False

            ' Any other module disables all six boxes, and PopulateListView then falls through to
            ' the sales codes.
            Case Else
                chkGoods.Enabled = False
                chkReturns.Enabled = False
                chkOrders.Enabled = False
                chkInvoices.Enabled = False
                chkCredits.Enabled = False
                chkDebits.Enabled = False
        End Select

        mblnLoading = False
        PopulateListView()
    End Sub

    ''' <summary>
    ''' SearchResult is cleared first, so any close other than OK leaves it Nothing.
    ''' </summary>
    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        mcSearchResult = Nothing

        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            If lvwSearch.SelectedItems.Count > 0 Then
                mcSearchResult = New clsSearchResult
                mcSearchResult.strCode = lvwSearch.SelectedItems(0).Text
                ' SubItems(2) is the third column, DOCUMENT_TITLE, while the item text is
                ' DOCUMENT_LABEL.
                mcSearchResult.strDescription = lvwSearch.SelectedItems(0).SubItems(2).Text
            Else
                ' OK with nothing selected cancels the close, keeping the dialog open until a row
                ' is chosen or it is closed another way.
                e.Cancel = True
                Exit Sub
            End If
        End If
    End Sub

#Region "Search TextBoxes"

    ''' <summary>
    ''' All six boxes share this handler, so any tick or untick requeries the list.
    ''' </summary>
    Private Sub chkCheckBox_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkCredits.CheckedChanged, chkDebits.CheckedChanged, chkGoods.CheckedChanged, chkInvoices.CheckedChanged, chkOrders.CheckedChanged, chkReturns.CheckedChanged
        PopulateListView()
    End Sub

#End Region ' Search TextBoxes 

#Region "List View"

    Private Sub lvwSearch_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwSearch.DoubleClick
        If lvwSearch.SelectedItems.Count > 0 Then
            DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Builds a SQL IN list from the ticked boxes, then reloads lvwSearch with the label,
    ''' description and title of each matching template prototype.
    ''' </summary>
    Private Sub PopulateListView(Optional ByVal strSearch As String = "")
        Dim ix As Integer
        Dim strError As String = ""
        Dim strSQL As String
        Dim dsData As DataSet
        Dim dr As DataRow
        Dim intRowCount As Integer = -1
        Dim strIn As String

        strIn = "("

        Select Case mstrModule
            Case "PU"
                If chkGoods.Checked Then strIn += "'GR',"
                If chkReturns.Checked Then strIn += "'SR',"
                If chkOrders.Checked Then strIn += "'PO',"
                If chkInvoices.Checked Then strIn += "'PI',"
                If chkCredits.Checked Then strIn += "'PC',"
                If chkDebits.Checked Then strIn += "'DB',"

            Case Else ' SA
                If chkGoods.Checked Then strIn += "'DS',"
                If chkReturns.Checked Then strIn += "'CR',"
                If chkOrders.Checked Then strIn += "'SO',"
                If chkInvoices.Checked Then strIn += "'SI',"
                If chkCredits.Checked Then strIn += "'SC',"

        End Select

        strIn += ")"

        ' Strips the trailing comma. With Goods and Orders ticked under PU, "('GR','PO',)" becomes
        ' "('GR','PO')".
        strIn = strIn.Replace(",)", ")")

        ' With no kind ticked there is nothing to match, so the list is left empty.
        If strIn = "()" Then
            lvwSearch.Items.Clear()
            Exit Sub
        End If

        strSQL = "SELECT PT.DOCUMENT_LABEL," & vbCrLf
        strSQL += " DT.DESCRIPTION," & vbCrLf
        strSQL += " PT.DOCUMENT_TITLE" & vbCrLf
        strSQL += " FROM DSDBA.PROTOTYPES PT" & vbCrLf
        strSQL += " INNER JOIN DSDBA.DOC_TYPES DT" & vbCrLf
        strSQL += " ON DT.DOCUMENT_TYPE = PT.DOCUMENT_TYPE" & vbCrLf
        ' Single quotes in the company code are doubled so the SQL literal stays well formed.
        strSQL += " WHERE PT.COMPANY = '" & Replace(mdl.CompanyCode, "'", "''") & "'" & vbCrLf
        strSQL += " AND TEMPLATE_PROTOTYPE = 'T'" & vbCrLf
        strSQL += " AND DT.DOCUMENT_TYPE IN " & strIn

        dsData = ssDatabaseServices.ssGetDataset(mdl, strError, strSQL, "", "", 0)

        ' Clearing before the loop keeps Items(ix) in step with the row index used below.
        lvwSearch.Items.Clear()

        ' When no dataset comes back, the list stays empty.
        If dsData IsNot Nothing Then
            For ix = 0 To dsData.Tables(0).Rows.Count - 1
                dr = dsData.Tables(0).Rows(ix)

                'Populate row
                lvwSearch.Items.Add(dr.Item(0))
                lvwSearch.Items(ix).SubItems.Add(dr.Item(1))
                lvwSearch.Items(ix).SubItems.Add(dr.Item(2))
            Next
        End If

        dsData = Nothing

    End Sub

#End Region ' List View 

#Region "Properties"

    ''' <summary>
    ''' Must be set before the form loads, because PopulateListView uses it for the connection and
    ''' the company code.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return Me.mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            Me.mdl = value
        End Set
    End Property

    Public Property ProgramModule() As String
        Get
            Return Me.mstrModule
        End Get
        Set(ByVal value As String)
            Me.mstrModule = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing unless the dialog closed with OK and a selected row.
    ''' </summary>
    Public ReadOnly Property SearchResult() As clsSearchResult
        Get
            Return Me.mcSearchResult
        End Get
    End Property

#End Region ' Properties 

End Class
