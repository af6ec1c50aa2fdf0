' Shows one document's items in a grid and, when the dialog closes with OK, writes a new item
' status, invoice status and completion flag for each ticked row, then a document-level status,
' straight to the database. Load restores the last chosen invoice-status radio button from the
' registry and fills the grid through PopulateScreen. FormClosing turns the radio choice into
' mstrNewInvStatus before calling UpdateDocument, which reads that field in both SQL helpers.
' DatabaseLogon and DocumentNo must be set before the form loads, and ActionTaken reports the
' outcome to the caller afterwards.
Imports FenbeNix.Net.ssRegistryServices
Imports FenbeNix.Net.ssControls
Imports System.Data.SqlClient

Public Class frmRepoenOrCloseOrder
    Private mdl As clsDatabaseLogon                 'access to database
    Private mstrDocumentNo As String
    Private mstrNewInvStatus As String
    Private mblnActionTaken As Boolean              'log if the user actually did something
    Private mstrMyRegistryKey As String

    ''' <summary>
    ''' Reloaded each time PopulateScreen runs, so it holds the document and items as they were
    ''' after the last update.
    ''' </summary>
    Private mcDoc As clsDocument
    ''' <summary>
    ''' Decides both the item status codes written (shipped versus delivered) and whether MATCHED is
    ''' set to NULL or 'N'.
    ''' </summary>
    Private mblnSO As Boolean       'set to true if document is a sales order
    Private mstrDocStatus As String

    '================================================================================
    ' Grid column constants
    '================================================================================
    Private Const mcgItemID As Int16 = 0
    ''' <summary>
    ''' These indices must match the column order set in the designer.
    ''' </summary>
    Private Const mcgSeq As Int16 = 1
    ''' <summary>
    ''' Every grid column index here is used both to fill cells in PopulateScreen and to read them
    ''' back in UpdateDocument.
    ''' </summary>
    Private Const mcgQty As Int16 = 2
    Private Const mcgDelQty As Int16 = 3
    Private Const mcgStatus As Int16 = 4
    Private Const mcgStatusName As Int16 = 5
    Private Const mcgComplete As Int16 = 6
    ''' <summary>
    ''' This column is the selection flag: PopulateScreen writes 0 and UpdateDocument only acts on
    ''' rows whose value is 1.
    ''' </summary>
    Private Const mcgUpdate As Int16 = 7


    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        mstrMyRegistryKey = "Melviza\FenbeNix\Forms\Close Order"

        'create an entry in the registry (if not already there)
        Call ssCreateKeyInHKCU(mstrMyRegistryKey)

        Dim intStatus As Int16
        ' "3" is passed as the default, so a first run selects the invoiced button; any stored
        ' value other than 1, 2 or 3 leaves all three buttons as they are.
        intStatus = CType(ssReadKeyInHKCU(mstrMyRegistryKey, "Inv Status", "3", False), Int16)
        If intStatus = 1 Then rbUI.Checked = True
        If intStatus = 2 Then rbPI.Checked = True
        If intStatus = 3 Then rbIV.Checked = True

        PopulateScreen()
    End Sub

    Private Sub Me_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' Reset on every close attempt, so it is True only when the latest OK close updated the
        ' document.
        mblnActionTaken = False

        ' Must run before UpdateDocument, because both SQL helpers read mstrNewInvStatus; if no
        ' button is checked the value from an earlier close attempt is kept.
        If rbUI.Checked = True Then mstrNewInvStatus = ""           'uninvoiced
        If rbPI.Checked = True Then mstrNewInvStatus = "PI"         'part invoiced
        If rbIV.Checked = True Then mstrNewInvStatus = "IV"         'invoiced

        If Me.DialogResult = System.Windows.Forms.DialogResult.OK Then
            If UpdateDocument() Then
                MessageBox.Show("Document updated successfully.", _
                    mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
                mblnActionTaken = True
            Else
                MessageBox.Show("Document not updated!", mdl.AppAndVersion(2), _
                    MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' Cancelling keeps the dialog open so the user can change the ticks, and the early
                ' exit skips the registry write.
                e.Cancel = True
                Exit Sub
            End If
        Else
            mblnActionTaken = False
        End If

        'first create all appropriate registry settings
        Dim intStatus As Int16
        If rbUI.Checked = True Then intStatus = 1
        If rbPI.Checked = True Then intStatus = 2
        If rbIV.Checked = True Then intStatus = 3
        ' A value of 0 is written if no button is checked, which Load then ignores.
        ssWriteKeyInHKCU(mstrMyRegistryKey, "Inv Status", intStatus.ToString)

    End Sub

    Private Sub PopulateScreen()
        Dim intRow As Int16
        Dim strDocStatusName As String = ""
        Dim strDocInvStatusName As String = ""
        Dim strColumn As String = ""

        'clear grid
        dgvItems.Rows.Clear()
        txtStatus.Text = ""

        ' mdl and mstrDocumentNo come from the public properties, so they must be set before the
        ' form is shown.
        mcDoc = New clsDocument(Nothing, "")
        mcDoc.DatabaseLogon = mdl
        mcDoc.Company = mdl.CompanyCode
        mcDoc.DocumentNumber = mstrDocumentNo

        'load up details for this document
        If mcDoc.LoadFromDatabase(False, "") Then
            'get the document type so that can control things like ability to close and the 
            'matched/fully produced fields
            If mcDoc.DocumentType = "SO" Then
                mblnSO = True
            Else
                mblnSO = False
            End If

            'Set form variables to allow correct updates to file
            mstrDocStatus = mcDoc.DocStatus

            strDocStatusName = mcDoc.DocStatusName
            txtStatus.Text = strDocStatusName
            strDocInvStatusName = mcDoc.InvStatusName
            txtInvStatus.Text = strDocInvStatusName

            'so now add the items
            mcDoc.LoadItemsFromDatabase(False, False, False)

            ' Rows are filled by index, so intRow must stay in step with the Rows.Add calls.
            With dgvItems
                'first clear grid of entries
                .Rows.Clear()

                'reset row counter
                intRow = 0
                For Each oDocItem As clsDocItem In mcDoc.DocumentItems
                    'first create a new row
                    .Rows.Add()

                    'now go back and put the data in
                    .Rows.Item(intRow).Cells(mcgItemID).Value = oDocItem.ItemID
                    .Rows.Item(intRow).Cells(mcgSeq).Value = oDocItem.ReplicaItemSeq
                    .Rows.Item(intRow).Cells(mcgQty).Value = oDocItem.Quantity
                    .Rows.Item(intRow).Cells(mcgDelQty).Value = oDocItem.DeliveredQty
                    .Rows.Item(intRow).Cells(mcgStatus).Value = oDocItem.Status
                    .Rows.Item(intRow).Cells(mcgStatusName).Value = oDocItem.StatusName
                    .Rows.Item(intRow).Cells(mcgComplete).Value = oDocItem.Complete
                    ' Every reload clears the ticks, including the reload done by UpdateDocument
                    ' after a successful write.
                    .Rows.Item(intRow).Cells(mcgUpdate).Value = 0

                    intRow = intRow + 1

                    'next line
                Next oDocItem

            End With
        Else
            MessageBox.Show("Could not retrieve details for document " & _
            mstrDocumentNo, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If

        Call SetGridStyle(Me.dgvItems, 12, 21, 0, False, False, 0, 0)

        ' Hiding columns does not remove their cell values from the grid rows.
        Me.colRIS.Visible = False
        Me.colStatus.Visible = False

    End Sub

    ''' <summary>
    ''' Returns True only when every ticked row was written and the document status update
    ''' succeeded; FormClosing relies on this to decide whether to close.
    ''' </summary>
    Private Function UpdateDocument() As Boolean
        Dim fSuccess As Boolean = False
        Dim iRow As Int16

        Dim intSelectedRecords As Int16 = 0
        Dim intUpdatedRecords As Int16 = 0
        Dim strStatus As String
        Dim strItemStatus As String

        Dim strDocStatus As String = ""
        Dim fPDRecordFound As Boolean = False       'tracks if any items were pending delivery
        Dim fDRecordFound As Boolean = False        'track if any items were fully delivered

        With Me.dgvItems
            For iRow = 0 To .Rows.Count - 1
                ' Rows that are not ticked are neither counted nor written.
                If .Rows(iRow).Cells(mcgUpdate).Value = 1 Then
                    intSelectedRecords = intSelectedRecords + 1

                    strStatus = CType(.Rows(iRow).Cells(mcgStatus).Value, String)

                    Select Case strStatus
                        ' Items already fully delivered or shipped are re-opened: set to a part
                        ' status with COMPLETE = 'N'.
                        Case "D", "DS"
                            If mblnSO Then
                                strItemStatus = "PS"        'part shipped
                            Else
                                strItemStatus = "PD"        'part delivered
                            End If
                            If UpdateDocumentItem(mstrDocumentNo, _
                                CType(.Rows(iRow).Cells(mcgItemID).Value, String), _
                                CType(.Rows(iRow).Cells(mcgSeq).Value, Int16), strItemStatus, "N") Then
                                intUpdatedRecords = intUpdatedRecords + 1
                                fPDRecordFound = True           'flag as part delivered
                            End If

                        ' Rows with these statuses are counted as selected but never written, so
                        ' ticking one always leads to the "Only x of y" message.
                        Case "ZZ", "IZ"
                            'do nothing

                        Case Else
                            'set to completely delivered
                            If mblnSO Then
                                strItemStatus = "DS"        'fully shipped
                            Else
                                strItemStatus = "D"         'fully delivered
                            End If
                            If UpdateDocumentItem(mstrDocumentNo, _
                                CType(.Rows(iRow).Cells(mcgItemID).Value, String), _
                                CType(.Rows(iRow).Cells(mcgSeq).Value, Int16), strItemStatus, "Y") Then
                                intUpdatedRecords = intUpdatedRecords + 1
                                fDRecordFound = True            'flag as fully delivered
                            End If

                    End Select

                End If

            Next

        End With

        ' A re-open takes precedence over a close. For example, ticking a D row, a ZZ row and one
        ' other row writes PD and D to the items, sets the document to PD, counts 2 of 3 updated
        ' and returns False.
        If fPDRecordFound Then
            strDocStatus = "PD"
        Else
            If fDRecordFound Then       'if any item fully delivered update document
                strDocStatus = "D"
            Else
                ' Zeroing the count when nothing was written ensures the document row is never
                ' updated with an empty status.
                intUpdatedRecords = 0
            End If
        End If

        If intUpdatedRecords > 0 Then
            ' Items already written are not rolled back if this update fails.
            Dim fStatusUpdated As Boolean = UpdateDocumentStatus(mstrDocumentNo, strDocStatus)
            ' Reloading after the writes shows the new statuses and clears every tick, whatever
            ' the later messages report.
            Call PopulateScreen()
            If Not fStatusUpdated Then
                MessageBox.Show("The document status could not be updated!", _
                    mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
            ElseIf intUpdatedRecords = intSelectedRecords Then
                MessageBox.Show("All selected items were re-opened or closed!", _
                    mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
                fSuccess = True
            Else
                MessageBox.Show("Only " & intUpdatedRecords & " of " & intSelectedRecords _
                    & "selected items we re-opened or closed. This may be because some items are cancelled", _
                    mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
            End If
        Else
            MessageBox.Show("No items were re-opened or closed!", _
                mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
        Return fSuccess

    End Function

    ''' <summary>
    ''' Returns False on any exception, including a failed connection, because the Catch block
    ''' discards the error; the Finally block disposes the connection either way.
    ''' </summary>
    Private Function UpdateDocumentStatus(ByVal strDocumentNo As String, ByVal strStatus As String) As Boolean

        Dim fSuccess As Boolean = False

        Dim sqlConn As New SqlConnection
        Dim sqlComm As SqlCommand

        Dim strCommand As String

        Try
            sqlConn.ConnectionString = mdl.ConnectString
            sqlConn.Open()

            strCommand = "UPDATE DSDBA.DOCUMENTS" & ControlChars.NewLine
            strCommand = strCommand & " SET STATUS = @Status," & ControlChars.NewLine
            ' The invoice status comes from the radio buttons through mstrNewInvStatus, not from a
            ' parameter, so the same value is written to the document and to each updated item.
            strCommand = strCommand & " INVOICE_STATUS = @InvStatus," & ControlChars.NewLine

            ' Only the MATCHED text differs between sales orders and other documents, and it is
            ' fixed text, not user input.
            If mblnSO Then          'if sales order...
                strCommand = strCommand & " MATCHED = NULL" & ControlChars.NewLine
            Else
                strCommand = strCommand & " MATCHED = 'N'" & ControlChars.NewLine
            End If

            strCommand = strCommand & " WHERE DOCUMENT_NO = @DocumentNo" & ControlChars.NewLine
            sqlComm = New SqlCommand(strCommand, sqlConn)
            ' If() swaps Nothing for an empty string because AddWithValue with a null value sends
            ' no usable parameter value.
            sqlComm.Parameters.AddWithValue("@Status", If(strStatus, ""))
            sqlComm.Parameters.AddWithValue("@InvStatus", If(mstrNewInvStatus, ""))
            sqlComm.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
            sqlComm.ExecuteNonQuery()

            sqlConn.Close()
            fSuccess = True

        Catch ex As Exception
            'nothing

        Finally
            sqlConn.Dispose()
        End Try

        Return fSuccess

    End Function

    ''' <summary>
    ''' Matches one item by document number, item ID and replica item sequence; as in
    ''' UpdateDocumentStatus, any exception gives False, and UpdateDocument then leaves that row out
    ''' of its count.
    ''' </summary>
    Private Function UpdateDocumentItem(ByVal strDocumentNo As String, ByVal strItemID As String, _
           ByVal intRIS As Int16, ByVal strStatus As String, ByVal strComplete As String) As Boolean

        Dim fSuccess As Boolean = False

        Dim sqlConn As New SqlConnection
        Dim sqlComm As SqlCommand

        Dim strCommand As String

        Try
            sqlConn.ConnectionString = mdl.ConnectString
            sqlConn.Open()

            strCommand = "UPDATE DSDBA.DOCUMENT_ITEMS" & ControlChars.NewLine
            strCommand = strCommand & " SET STATUS = @Status," & ControlChars.NewLine
            strCommand = strCommand & " INVOICE_STATUS = @InvStatus," & ControlChars.NewLine
            strCommand = strCommand & " COMPLETE = @Complete" & ControlChars.NewLine
            strCommand = strCommand & " WHERE DOCUMENT_NO = @DocumentNo" & ControlChars.NewLine
            strCommand = strCommand & " AND ITEM_ID = @ItemID" & ControlChars.NewLine
            ' The sequence comes from the grid's sequence column, which PopulateScreen filled from
            ' ReplicaItemSeq.
            strCommand = strCommand & " AND REPLICA_ITEM_SEQ = @RIS"
            sqlComm = New SqlCommand(strCommand, sqlConn)
            sqlComm.Parameters.AddWithValue("@Status", If(strStatus, ""))
            sqlComm.Parameters.AddWithValue("@InvStatus", If(mstrNewInvStatus, ""))
            sqlComm.Parameters.AddWithValue("@Complete", If(strComplete, ""))
            sqlComm.Parameters.AddWithValue("@DocumentNo", If(strDocumentNo, ""))
            sqlComm.Parameters.AddWithValue("@ItemID", If(strItemID, ""))
            ' The Int16 is widened so the parameter is sent as an int.
            sqlComm.Parameters.AddWithValue("@RIS", CInt(intRIS))
            sqlComm.ExecuteNonQuery()

            sqlConn.Close()
            ' True means the command ran without error, even if no row matched the WHERE clause.
            fSuccess = True

        Catch ex As Exception
            'nothing

        Finally
            sqlConn.Dispose()
        End Try

        Return fSuccess

    End Function

    ''' <summary>
    ''' Every database call and message caption in the form uses this logon, so it must be set
    ''' before Load runs.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal Value As clsDatabaseLogon)
            mdl = Value
        End Set
    End Property

    Public Property DocumentNo() As String
        Get
            DocumentNo = mstrDocumentNo
        End Get
        Set(ByVal Value As String)
            mstrDocumentNo = Value
        End Set
    End Property

    ''' <summary>
    ''' Only FormClosing sets this to True, after a successful update, so callers can check it after
    ''' the dialog closes to decide whether to refresh their own data.
    ''' </summary>
    Public Property ActionTaken() As Boolean
        Get
            ActionTaken = mblnActionTaken
        End Get
        Set(ByVal Value As Boolean)
            mblnActionTaken = Value
        End Set
    End Property

End Class
