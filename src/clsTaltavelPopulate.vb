' Builds a short list of status codes with descriptions and binds it to a listbox or, when no
' listbox is given, a combobox. The list is held in an in-memory DataTable, and the rows it gets
' depend on the document type and on whether document or invoice statuses are wanted. Once the
' table is bound, the listbox can have a per-document-type default set of rows selected. The
' invoice branch, and in some cases the preselect step, disable and grey the listbox instead of
' adding rows.
Imports System.Data.SqlClient

Partial Public Class clsTaltavelPopulate


#Region " Document Management Related "

    ''' <summary>
    ''' Populates a listbox or combobox with a constant list of statuses (but will disable a listbox entry based on the document type in some rare cases)
    ''' </summary>
    ''' <param name="strDocType">Document type, or * for all statuses</param>
    ''' <param name="blnInvStatus">True to list invoice statuses instead of document statuses</param>
    ''' <param name="lstToPop">Listbox to populate</param>
    ''' <param name="cboToPop">Combobox to populate (used when lstToPop is Nothing)</param>
    ''' <param name="blnPreselect">Preselect the default statuses in lstToPop</param>
    ''' <remarks></remarks>
    Public Shared Sub PopulateStatusControl(ByVal strDocType As String, _
                                            ByVal blnInvStatus As Boolean, _
                                            Optional ByVal lstToPop As System.Windows.Forms.ListBox = Nothing, _
                                            Optional ByVal cboToPop As System.Windows.Forms.ComboBox = Nothing, _
                                            Optional ByVal blnPreselect As Boolean = False)

        ' Note use of as little database interaction as possible.

        ' ZZ is here since it holds when a document is cancelled, and we have no stock / don't code doc types 
        ' which allow for us to deal with it (i.e. we don't use CO, CI or CN doc types)

        Dim arrDims(1) As String

        ' Two untyped columns, CODE and DESCRIPTION, which become the ValueMember and
        ' DisplayMember when the table is bound below.
        Dim dtbData As New DataTable

        With dtbData

            .Columns.Add("CODE")
            .Columns.Add("DESCRIPTION")

            ' Only the combobox path gets this placeholder row, so on that path index 0 is always
            ' "<Select Status>" and the real statuses start at index 1.
            If lstToPop Is Nothing Then

                arrDims(0) = "XX"
                arrDims(1) = "<Select Status>"

                ' Rows.Add copies the array's current values into a new row, which is why the same
                ' two-element arrDims can be overwritten and reused for every row below.
                .Rows.Add(arrDims)

            End If

            ' Document statuses: the case chosen adds its rows, then Cancelled is appended after
            ' the Select whatever the type was.
            If blnInvStatus = False Then

                ' Types that match no Case add nothing here, but they still get the Cancelled row
                ' below.
                Select Case strDocType

                    Case "*"

                        ' The "*" list holds all 15 document status codes; with Cancelled added it
                        ' has 16 rows.
                        arrDims(0) = "UO"
                        arrDims(1) = "Unauthorised Order"
                        .Rows.Add(arrDims)

                        arrDims(0) = "UA"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "AO"
                        arrDims(1) = "Authorised Order"
                        .Rows.Add(arrDims)

                        arrDims(0) = "A"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PO"
                        arrDims(1) = "Part Ordered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "O"
                        arrDims(1) = "Ordered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PD"
                        arrDims(1) = "Part Delivered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "D"
                        arrDims(1) = "Delivered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "ID"
                        arrDims(1) = "Invoiced Direct"
                        .Rows.Add(arrDims)

                        arrDims(0) = "P"
                        arrDims(1) = "Posted"
                        .Rows.Add(arrDims)

                        arrDims(0) = "RQ"
                        arrDims(1) = "Requested"
                        .Rows.Add(arrDims)

                        arrDims(0) = "I"
                        arrDims(1) = "Issued"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PU"
                        arrDims(1) = "Part Issued"
                        .Rows.Add(arrDims)

                        arrDims(0) = "IP"
                        arrDims(1) = "In Progress"
                        .Rows.Add(arrDims)

                        arrDims(0) = "C"
                        arrDims(1) = "Complete"
                        .Rows.Add(arrDims)

                    Case "PU"

                        ' PU gets the first ten codes of the "*" list, from UO through P, giving
                        ' 11 rows once Cancelled is added.
                        arrDims(0) = "UO"
                        arrDims(1) = "Unauthorised Order"
                        .Rows.Add(arrDims)

                        arrDims(0) = "UA"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "AO"
                        arrDims(1) = "Authorised Order"
                        .Rows.Add(arrDims)

                        arrDims(0) = "A"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PO"
                        arrDims(1) = "Part Ordered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "O"
                        arrDims(1) = "Ordered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PD"
                        arrDims(1) = "Part Delivered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "D"
                        arrDims(1) = "Delivered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "ID"
                        arrDims(1) = "Invoiced Direct"
                        .Rows.Add(arrDims)

                        arrDims(0) = "P"
                        arrDims(1) = "Posted"
                        .Rows.Add(arrDims)


                    ' These types list only Cancelled, plus the placeholder on the combobox path.
                    Case "AC", "AD", "RV", "CP", "CS", "PT", "QT", "RD"
                        ' Do nothing

                    Case "RQ"

                        arrDims(0) = "UA"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "A"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PO"
                        arrDims(1) = "Part Ordered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "O"
                        arrDims(1) = "Ordered"
                        .Rows.Add(arrDims)

                    Case "PO", "SO", "RS"

                        ' Same codes as the PU list, but UO and AO are shown here as plain
                        ' "Unauthorised" and "Authorised".
                        arrDims(0) = "UO"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "AO"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PD"
                        arrDims(1) = "Part Delivered"
                        .Rows.Add(arrDims)

                        arrDims(0) = "D"
                        arrDims(1) = "Delivered"
                        .Rows.Add(arrDims)

                    Case "PI", "PC", "DB", "SC", "SI", "IR", "II", "TF"

                        arrDims(0) = "UA"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "A"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "P"
                        arrDims(1) = "Posted"
                        .Rows.Add(arrDims)

                    Case "SP", "PP"

                        arrDims(0) = "UA"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "A"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "P"
                        arrDims(1) = "Posted"
                        .Rows.Add(arrDims)

                    Case "WO", "WU"

                        arrDims(0) = "UA"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "A"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "IP"
                        arrDims(1) = "In Progress"
                        .Rows.Add(arrDims)

                        arrDims(0) = "C"
                        arrDims(1) = "Complete"
                        .Rows.Add(arrDims)

                    Case "GR", "SR", "DS", "CR", "IS", "RE", "ST", "SQ"

                        arrDims(0) = "UA"
                        arrDims(1) = "Unauthorised"
                        .Rows.Add(arrDims)

                        arrDims(0) = "A"
                        arrDims(1) = "Authorised"
                        .Rows.Add(arrDims)

                End Select

                ' Every document-status list ends with ZZ, so the document-status table always has
                ' at least one row.
                arrDims(0) = "ZZ"
                arrDims(1) = "Cancelled"
                .Rows.Add(arrDims)

            Else

                ' Invoice Status
                lstToPop.Enabled = True
                ' The listbox is re-enabled and given the normal window colour before the Select,
                ' so a disabled state left by an earlier call for another type is cleared. The
                ' cases below may turn it off again. This branch uses lstToPop directly, so it
                ' expects a listbox to be passed.
                lstToPop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Window)

                ' Invoice statuses get no placeholder and no Cancelled row. Unlisted types add
                ' nothing and leave the listbox enabled.
                Select Case strDocType

                    Case "*"

                        arrDims(0) = "PI"
                        arrDims(1) = "Part Invoiced"
                        .Rows.Add(arrDims)

                        arrDims(0) = "IV"
                        arrDims(1) = "Invoiced"
                        .Rows.Add(arrDims)

                        arrDims(0) = "PC"
                        arrDims(1) = "Part Credited"
                        .Rows.Add(arrDims)

                        arrDims(0) = "CR"
                        arrDims(1) = "Credited"
                        .Rows.Add(arrDims)

                        arrDims(0) = "UI"
                        arrDims(1) = "Uninvoiced (or N/A)"
                        .Rows.Add(arrDims)

                    ' SQ appears here with no invoice statuses, although the document branch gives
                    ' it UA and A.
                    Case "AC", "AD", "RV", "CP", "CS", "PT", "QT", "RD", "SQ"
                        ' Do nothing

                    Case "PO", "SO", "GR", "DS", "RS"

                        arrDims(0) = "PI"
                        arrDims(1) = "Part Invoiced"
                        .Rows.Add(arrDims)

                        arrDims(0) = "IV"
                        arrDims(1) = "Invoiced"
                        .Rows.Add(arrDims)

                        arrDims(0) = "UI"
                        arrDims(1) = "Uninvoiced"
                        .Rows.Add(arrDims)

                    ' CR is used both as a document type and as the "Credited" invoice status
                    ' code.
                    Case "SR", "CR"

                        arrDims(0) = "PC"
                        arrDims(1) = "Part Credited"
                        .Rows.Add(arrDims)

                        arrDims(0) = "CR"
                        arrDims(1) = "Credited"
                        .Rows.Add(arrDims)

                        arrDims(0) = "UI"
                        arrDims(1) = "Uninvoiced"
                        .Rows.Add(arrDims)

                    Case "RQ", "PI", _
                        "PC", "DB", "SC", "SI", _
                        "IR", "II", "TF", "IS", "RE", "ST"

                        ' These types add no rows, so the listbox ends up empty, disabled and
                        ' shown in the control colour.
                        lstToPop.Enabled = False
                        lstToPop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                    Case "SP", "PP"

                        lstToPop.Enabled = False
                        lstToPop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)

                    Case "WO", "WU"

                        lstToPop.Enabled = False
                        lstToPop.BackColor = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.Control)


                End Select

            End If

        End With

        If lstToPop Is Nothing Then

            ' Setting DataSource to Nothing first makes the control drop the previous table before
            ' the new one is bound.
            cboToPop.DataSource = Nothing
            cboToPop.DataSource = dtbData
            cboToPop.ValueMember = "CODE"
            cboToPop.DisplayMember = "DESCRIPTION"
            ' Index 0 is the XX placeholder row, so the combobox always opens on "<Select
            ' Status>".
            cboToPop.SelectedIndex = 0

        Else

            lstToPop.DataSource = Nothing
            lstToPop.DataSource = dtbData
            lstToPop.ValueMember = "CODE"
            lstToPop.DisplayMember = "DESCRIPTION"
            ' Clears any selection the binding applied, so only the preselect step below can
            ' select rows.
            lstToPop.SelectedIndex = -1

        End If

        ' Preselection applies only to the listbox; a combobox call ends here.
        If Not blnPreselect Then Exit Sub

        If lstToPop Is Nothing Then Exit Sub

        ' Preselect option
        Dim intLoop As Short
        Dim drwRow As DataRow
        Dim strRowCode As String

        ' Document-status defaults: each bound row is checked against the codes chosen for
        ' strDocType.
        If blnInvStatus = False Then
            ' DOC STATUS

            For intLoop = 0 To lstToPop.Items.Count - 1

                'NB listitem.value=datarowview
                drwRow = CType(lstToPop.DataSource.rows(intLoop), DataRow)
                ' Item index intLoop matches the table row index because the table is bound in row
                ' order. DataSource is typed as Object, so .rows is resolved late.
                strRowCode = drwRow.Item("CODE")

                Select Case strDocType

                    ' Example for "*": 16 rows are bound and every one except ZZ is selected, so
                    ' 15 rows end up selected.
                    Case "*"

                        Select Case strRowCode

                            Case "ZZ"
                                lstToPop.SetSelected(intLoop, False)

                            Case Else
                                lstToPop.SetSelected(intLoop, True)

                        End Select

                    ' PU selects 8 of its 11 rows; only UO, UA and ZZ stay unselected.
                    Case "PU"

                        Select Case strRowCode

                            Case "AO"
                                lstToPop.SetSelected(intLoop, True)

                            Case "PD"
                                lstToPop.SetSelected(intLoop, True)

                            Case "D"
                                lstToPop.SetSelected(intLoop, True)

                            Case "A"
                                lstToPop.SetSelected(intLoop, True)

                            Case "P"
                                lstToPop.SetSelected(intLoop, True)

                            Case "PO"
                                lstToPop.SetSelected(intLoop, True)

                            Case "O"
                                lstToPop.SetSelected(intLoop, True)

                            Case "ID"
                                lstToPop.SetSelected(intLoop, True)

                        End Select

                    Case "PO", "SO", "RS"
                        Select Case strRowCode

                            ' UO and ZZ are the two rows left unselected for these types.
                            Case "AO", "PD", "D"
                                lstToPop.SetSelected(intLoop, True)

                        End Select

                    Case "PI", "PC", "DB", "SC", "SI", "IR", "II", "TF"
                        Select Case strRowCode

                            Case "A", "P"
                                lstToPop.SetSelected(intLoop, True)

                        End Select


                    ' PT, QT and RD list only ZZ in the build step, so no A row exists and nothing
                    ' gets selected for them.
                    Case "GR", "SR", "DS", "CR", "IS", "RE", "PT", "QT", "RD", "SQ", "ST"
                        Select Case strRowCode

                            Case "A"
                                lstToPop.SetSelected(intLoop, True)

                        End Select


                    Case "RQ"
                        Select Case strRowCode

                            ' For RQ, only UA and ZZ stay unselected.
                            Case "A", "PO", "O"
                                lstToPop.SetSelected(intLoop, True)

                        End Select


                    Case "WO", "WU"
                        Select Case strRowCode

                            ' For work types, UA, A and ZZ stay unselected.
                            Case "C", "IP"
                                lstToPop.SetSelected(intLoop, True)

                        End Select

                    ' Any other type disables the listbox, including SP and PP, whose UA, A and P
                    ' rows were listed above. Every document-status list has ZZ, so this loop
                    ' always runs at least once and the Else always takes effect for these types.
                    Case Else
                        lstToPop.Enabled = False

                End Select

            Next

        Else
            ' INV STATUS

            For intLoop = 0 To lstToPop.Items.Count - 1

                'NB listitem.value=datarowview
                drwRow = CType(lstToPop.DataSource.rows(intLoop), DataRow)
                ' Invoice-status defaults use the same row-to-item mapping as the document loop.
                strRowCode = drwRow.Item("CODE")

                Select Case strDocType

                    Case "*"
                        ' "*" selects all five invoice statuses.
                        lstToPop.SetSelected(intLoop, True)

                    Case "PO", "SO", "GR", "DS", "RS"

                        Select Case strRowCode

                            ' These codes are the only three rows built for this group, so every
                            ' row is selected.
                            Case "UI", "PI", "IV"
                                lstToPop.SetSelected(intLoop, True)

                        End Select

                    Case "SR", "CR"
                        Select Case strRowCode

                            ' These codes are the only three rows built for SR and CR, so every
                            ' row is selected.
                            Case "UI", "PC", "CR"
                                lstToPop.SetSelected(intLoop, True)

                        End Select

                    ' For types that built no rows, such as AC, Items.Count is 0 and the loop
                    ' never runs, so this Else is not reached and the listbox stays as the build
                    ' step left it.
                    Case Else
                        lstToPop.Enabled = False

                End Select

            Next

        End If

    End Sub


#End Region

End Class
