' Shows a picker dialog that lists documents filtered by company, document type or prototype
' number, statuses and up to two optional extra fields, and shows the items of the selected
' document in a second list. The caller sets the write-only properties before showing the form.
' Load restores the saved window geometry and fills the document list, then selects the first row,
' which fills the items list. Closing with OK, by double-click or the TakeActionNow event, lets
' FormClosing copy the selected document number into DocumentNo. Context menu entries open comment
' viewers for the selected item or document.
Imports FenbeNix.Net

Public Class frmSelectDocument
    Inherits FenbeNix.Net.frmMasterWorkForm

    ''' <summary>
    ''' Supplies the company code, test-mode flag and title text, and is passed to every query and
    ''' comment viewer, so it must be set before the form loads.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' HKCU subkey that holds the window geometry; Load reads it and FormClosing writes it.
    ''' </summary>
    Private mstrMyRegistryKey As String
    Private mstrDocumentType As String
    Private mintPrototypeNo As Integer
    ''' <summary>
    ''' Appended verbatim after "D.STATUS IN"; when empty, no status filter is added.
    ''' </summary>
    Private mstrStatusesBracketed As String
    Private mstrExtraField1 As String                   ' Name of field to be displayed as first extra field in doc list.
    Private mstrExtraField1Alias As String          ' Caption to be used for first extra field in doc list.
    ''' <summary>
    ''' Used only when ExtraField1 is also set, restricting rows to a case-insensitive match on that
    ''' field.
    ''' </summary>
    Private mstrExtraField1Filter As String
    Private mstrExtraField2 As String                   ' Name of field to be displayed as second extra field in doc list.
    Private mstrExtraField2Alias As String          ' Caption to be used for second extra field in doc list.
    Private mstrExtraField2Filter As String
    ''' <summary>
    ''' Result exposed through DocumentNo; it is assigned only in FormClosing.
    ''' </summary>
    Private mstrDocumentNo As String
    ''' <summary>
    ''' Passed unchanged to the separate-comments viewer.
    ''' </summary>
    Private mstrCommentType As String
    Private mblnLoading As Boolean


    Private Sub Me_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Purpose   : Form Load event.

        'Re-instate the size and position of the form.
        ssRegistryServices.ssCreateKeyInHKCU(mstrMyRegistryKey)
        ' The default converts False to "False", so a missing key means the form is not maximised.
        If ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Max", CType(False, String), False) = "True" Then
            Me.WindowState = FormWindowState.Maximized
        Else
            ' With nothing saved, the form opens at position zero with its designer size, because
            ' the current size is the default for Height and Width.
            Me.Top = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Top", "0", False))
            Me.Left = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Left", "0", False))
            Me.Height = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Height", CType(Me.Size.Height, String), False))
            Me.Width = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Width", CType(Me.Size.Width, String), False))
            Me.WindowState = FormWindowState.Normal
        End If

        ' At least one of type or prototype must be given; otherwise only the message appears and
        ' both lists stay empty.
        If mintPrototypeNo = 0 And mstrDocumentType = "" Then
            MessageBox.Show("System Error: Neither a  document type nor prototype number specified.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Else
            mblnLoading = True
            PopulateDocumentsList()
            mblnLoading = False
        End If

        ' Selecting the first row raises SelectedIndexChanged, which loads that document's items,
        ' so both lists are filled on open.
        If lvwDocuments.Items.Count > 0 Then
            lvwDocuments.Items(0).Selected = True
        End If

    End Sub

    Private Sub Me_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Purpose   : Form closing event.

        'Store the size and position of the form in the Registry.
        ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Max", CType(Me.WindowState = FormWindowState.Maximized, String))
        ' Geometry is stored only in the Normal state, so closing while maximised or minimised
        ' keeps the last normal bounds for the next restore.
        If Me.WindowState = FormWindowState.Normal Then
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Top", CType(Me.Top, String))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Left", CType(Me.Left, String))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Height", CType(Me.Height, String))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Width", CType(Me.Width, String))
        End If

        ' Cleared first so that any close other than OK, such as Cancel or the window close box,
        ' leaves DocumentNo empty.
        mstrDocumentNo = ""

        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then

            ' The item text is the DOCUMENT_NO column, the first column of the document query.
            If lvwDocuments.SelectedItems.Count = 1 Then
                mstrDocumentNo = lvwDocuments.SelectedItems(0).Text
            End If

        End If

    End Sub

    Private Sub lvwDocuments_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lvwDocuments.SelectedIndexChanged

        ' Purpose   : Document list item selected.

        Dim strDocumentNo As String

        If lvwDocuments.Items.Count = 0 Then Exit Sub
        ' The event also fires when the selection is cleared, for instance midway through moving
        ' from one row to another; with nothing selected the items list keeps its rows.
        If lvwDocuments.SelectedItems.Count = 0 Then Exit Sub

        strDocumentNo = lvwDocuments.SelectedItems(0).Text
        PopulateDocumentItemsList(strDocumentNo)

    End Sub

    Private Sub lvwDocuments_DoubleClick(sender As Object, e As EventArgs) Handles lvwDocuments.DoubleClick

        ' Purpose   : Document list item double-clicked - close the form.

        If lvwDocuments.Items.Count = 0 Then Exit Sub
        If lvwDocuments.SelectedItems.Count = 0 Then Exit Sub

        ' DialogResult must be set before Close, because FormClosing reads it to decide whether to
        ' capture the row.
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub Me_TakeActionNow() Handles Me.TakeActionNow

        ' Purpose   : OK button - close the form; FormClosing picks up the selected row, if any.

        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()

    End Sub

    Private Sub cmsItemsComments_Click(sender As Object, e As EventArgs) Handles cmsItemsComments.Click

        ' Purpose   : Context menu option allowing user to view comments for the selected item.

        Dim strDocumentNo As String
        Dim strItemID As String
        Dim intReplSeq As Integer

        ' Both lists need a selection; the first selected entry of each is used.
        If lvwDocuments.SelectedIndices.Count = 0 Then Exit Sub
        If lvwItems.SelectedIndices.Count = 0 Then Exit Sub

        strDocumentNo = lvwDocuments.SelectedItems(0).Text
        strItemID = lvwItems.SelectedItems(0).Text
        ' Column 1 of the items list holds REPLICA_ITEM_SEQ; its text is converted implicitly to
        ' Integer.
        intReplSeq = lvwItems.SelectedItems(0).SubItems(1).Text

        clsCommonForms.ShowItemCommentsForm(mdl, False, False, False,
                                            strItemID, strDocumentNo, 0,
                                            "", "", "", True, False, False, intReplSeq, True)

    End Sub

    Private Sub cmsDocumentsViewComments_Click(sender As Object, e As EventArgs) Handles cmsDocumentsViewComments.Click

        ' Purpose   : Context menu option allowing user to view item comments for whole document.

        Dim strDocumentNo As String

        If lvwDocuments.SelectedIndices.Count = 0 Then Exit Sub

        strDocumentNo = lvwDocuments.SelectedItems(0).Text

        ' Unlike the single-item call, this passes True as the third flag, an empty item ID and a
        ' zero sequence, so the viewer covers the whole document.
        clsCommonForms.ShowItemCommentsForm(mdl, False, False, True,
                                            "", strDocumentNo, 0,
                                            "", "", "", True, False, False, 0, True)

    End Sub

    Private Sub cmsDocumentsViewSeparateComments_Click(sender As Object, e As EventArgs) Handles cmsDocumentsViewSeparateComments.Click

        ' Purpose   : Context menu option allowing user to view separate comments for the document.

        Dim strDocumentNo As String

        If lvwDocuments.SelectedIndices.Count = 0 Then Exit Sub

        strDocumentNo = lvwDocuments.SelectedItems(0).Text

        clsCommonForms.ShowDocumentCommentsViewer(mdl, strDocumentNo, 0, False, True, mstrCommentType, True)

    End Sub

    Private Sub PopulateDocumentsList()

        ' Purpose   : Populate the document list to be displayed to user.

        Dim i As Integer
        Dim strSQLQuery As String
        Dim oDataset As DataSet
        Dim strError As String = ""
        Dim oRow As DataRow

        ' Get the data from the database.
        strSQLQuery = "SELECT D.DOCUMENT_NO," & vbCrLf
        strSQLQuery &= " D.DOCUMENT_DATE," & vbCrLf
        strSQLQuery &= " D.ACCOUNT_TITLE," & vbCrLf
        strSQLQuery &= " DS.DESCRIPTION" & vbCrLf

        ' The extra field names are inserted as column names, not as quoted values.
        If mstrExtraField1 <> "" Then
            strSQLQuery &= ", D." & mstrExtraField1 & vbCrLf
        End If

        If mstrExtraField2 <> "" Then
            strSQLQuery &= ", D." & mstrExtraField2 & vbCrLf
        End If

        strSQLQuery &= " FROM DSDBA.DOCUMENTS D" & vbCrLf
        strSQLQuery &= " INNER JOIN DSDBA.DOC_STATUS DS " & vbCrLf
        strSQLQuery &= " ON DS.STATUS = D.STATUS" & vbCrLf
        ' Single quotes are doubled so the values can sit inside SQL string literals.
        strSQLQuery &= " WHERE D.COMPANY = '" & Replace(mdl.CompanyCode, "'", "''") & "'" & vbCrLf

        If mstrDocumentType <> "" Then
            strSQLQuery &= " AND D.DOCUMENT_TYPE = '" & Replace(mstrDocumentType, "'", "''") & "'" & vbCrLf
        End If

        ' Zero means no prototype filter; when both type and prototype are set, both conditions
        ' apply.
        If mintPrototypeNo > 0 Then
            strSQLQuery &= " AND D.PROTOTYPE_NO = '" & mintPrototypeNo & "'" & vbCrLf
        End If

        If mstrStatusesBracketed <> "" Then
            strSQLQuery &= " AND D.STATUS IN " & mstrStatusesBracketed
        End If

        ' UPPER on the column and ToUpper on the value make the match case-insensitive; a filter
        ' is ignored when its field name is empty.
        If mstrExtraField1 <> "" And mstrExtraField1Filter <> "" Then
            strSQLQuery = strSQLQuery & " AND UPPER(D." & mstrExtraField1 & ") = '" & Replace(mstrExtraField1Filter.ToUpper, "'", "''") & "'" & vbCrLf
        End If

        If mstrExtraField2 <> "" And mstrExtraField2Filter <> "" Then
            strSQLQuery = strSQLQuery & " AND UPPER(D." & mstrExtraField2 & ") = '" & Replace(mstrExtraField2Filter.ToUpper, "'", "''") & "'" & vbCrLf
        End If

        ' Failures are reported through strError; a Nothing dataset is handled below.
        oDataset = ssDatabaseServices.ssGetDataset(mdl, strError, strSQLQuery, "", "", 0)

        ' The error text is shown only in test mode; otherwise the lists are cleared below and
        ' left empty.
        If mdl.TestMode Then
            If strError <> "" Then
                MessageBox.Show("Error populating document list:" & vbCrLf & strError)
            End If
        End If

        lvwDocuments.Items.Clear()
        ' The items list is cleared as well because its document may no longer be listed or
        ' selected.
        lvwItems.Items.Clear()

        ' Populate the list with the data obtained from the database
        If Not oDataset Is Nothing Then

            For i = 0 To oDataset.Tables(0).Rows.Count - 1
                oRow = oDataset.Tables(0).Rows(i)
                ' Items(i) matches row i only because the list was just cleared and rows are added
                ' in order.
                lvwDocuments.Items.Add(oRow.Item(0))
                lvwDocuments.Items(i).SubItems.Add(oRow.Item(1))
                lvwDocuments.Items(i).SubItems.Add(oRow.Item(2))
                lvwDocuments.Items(i).SubItems.Add(oRow.Item(3))
                ' The extra columns are compacted. For example, with ExtraField1 empty and
                ' ExtraField2 set, the query has five columns, and the value at index 4 goes into
                ' the first extra column.
                If mstrExtraField1 <> "" Then
                    lvwDocuments.Items(i).SubItems.Add(oRow.Item(4))
                    If mstrExtraField2 <> "" Then
                        lvwDocuments.Items(i).SubItems.Add(oRow.Item(5))
                    End If
                Else
                    If mstrExtraField2 <> "" Then
                        lvwDocuments.Items(i).SubItems.Add(oRow.Item(4))
                    End If
                End If
            Next

        End If

        oDataset = Nothing

        ' Headers follow the same compaction: a lone ExtraField2 is captioned in colExtraField1
        ' with its alias, and colExtraField2 is blanked.
        If mstrExtraField1 <> "" Then
            colExtraField1.Text = mstrExtraField1Alias
            If mstrExtraField2 <> "" Then
                colExtraField2.Text = mstrExtraField2Alias
            Else
                colExtraField2.Text = ""
            End If
        Else
            If mstrExtraField2 <> "" Then
                colExtraField1.Text = mstrExtraField2Alias
            Else
                colExtraField1.Text = ""
            End If
            colExtraField2.Text = ""
        End If

    End Sub

    Private Sub PopulateDocumentItemsList(strDocumentNo As String)

        ' Purpose   : Populate the document item list to be displayed to user.

        Dim i As Integer
        Dim strSQLQuery As String
        Dim oDataset As DataSet
        Dim strError As String = ""
        Dim oRow As DataRow

        strSQLQuery = "SELECT DI.ITEM_ID," & vbCrLf
        strSQLQuery &= " DI.REPLICA_ITEM_SEQ," & vbCrLf
        strSQLQuery &= " DI.DESCRIPTION," & vbCrLf
        strSQLQuery &= " DI.QUANTITY," & vbCrLf
        strSQLQuery &= " U.SYMBOL" & vbCrLf
        strSQLQuery &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbCrLf
        strSQLQuery &= " INNER JOIN DSDBA.UNITS_OF_MEASURE U" & vbCrLf
        ' The inner join leaves out items whose UOM_CODE has no matching unit of measure.
        strSQLQuery &= " ON U.UOM_CODE = DI.UOM_CODE" & vbCrLf
        strSQLQuery = strSQLQuery & " WHERE DI.DOCUMENT_NO = '" & Replace(strDocumentNo, "'", "''") & "'"

        oDataset = ssDatabaseServices.ssGetDataset(mdl, strError, strSQLQuery, "", "", 0)

        If mdl.TestMode Then
            If strError <> "" Then
                MessageBox.Show("Error populating document items list:" & vbCrLf & strError)
            End If
        End If

        ' Cleared even when the query failed, so stale items from the previous document are never
        ' shown.
        lvwItems.Items.Clear()

        ' Populate the list with the data obtained from the database
        If Not oDataset Is Nothing Then

            For i = 0 To oDataset.Tables(0).Rows.Count - 1
                oRow = oDataset.Tables(0).Rows(i)
                ' Column order is item ID, replica sequence, description, quantity, unit symbol;
                ' cmsItemsComments reads the sequence from SubItems(1).
                lvwItems.Items.Add(oRow.Item(0))
                lvwItems.Items(i).SubItems.Add(oRow.Item(1))
                lvwItems.Items(i).SubItems.Add(oRow.Item(2))
                lvwItems.Items(i).SubItems.Add(oRow.Item(3))
                lvwItems.Items(i).SubItems.Add(oRow.Item(4))
            Next

        End If

        oDataset = Nothing

    End Sub

    ''' <summary>
    ''' The write-only settings here configure the query and must be set before the form is shown,
    ''' because Load uses them at once.
    ''' </summary>
    Public WriteOnly Property DatabaseLogon() As clsDatabaseLogon
        Set(value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    Public WriteOnly Property MyRegistryKey() As String
        Set(value As String)
            mstrMyRegistryKey = value
        End Set
    End Property

    Public WriteOnly Property DocumentType() As String
        Set(value As String)
            mstrDocumentType = value
        End Set
    End Property


    Public WriteOnly Property PrototypeNo() As Integer
        Set(value As Integer)
            mintPrototypeNo = value
        End Set
    End Property

    ''' <summary>
    ''' The caller supplies the parentheses and quoting, for example ('A','B').
    ''' </summary>
    Public WriteOnly Property StatusesBracketed() As String
        Set(value As String)
            mstrStatusesBracketed = value
        End Set
    End Property

    Public WriteOnly Property ExtraField1() As String
        Set(value As String)
            mstrExtraField1 = value
        End Set
    End Property

    Public WriteOnly Property ExtraField1Alias() As String
        Set(value As String)
            mstrExtraField1Alias = value
        End Set
    End Property

    Public WriteOnly Property ExtraField1Filter() As String
        Set(value As String)
            mstrExtraField1Filter = value
        End Set
    End Property

    Public WriteOnly Property ExtraField2() As String
        Set(value As String)
            mstrExtraField2 = value
        End Set
    End Property

    Public WriteOnly Property ExtraField2Alias() As String
        Set(value As String)
            mstrExtraField2Alias = value
        End Set
    End Property

    Public WriteOnly Property ExtraField2Filter() As String
        Set(value As String)
            mstrExtraField2Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Empty unless the form closed with OK and exactly one document selected; it holds Nothing if
    ''' read before the form has closed.
    ''' </summary>
    Public ReadOnly Property DocumentNo() As String
        Get
            Return mstrDocumentNo
        End Get
    End Property

    Public WriteOnly Property CommentType As String
        Set(value As String)
            mstrCommentType = value
        End Set
    End Property

End Class
