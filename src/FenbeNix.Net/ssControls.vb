Imports System.Globalization

Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Grid, combo, list box and text box helpers.
    ''' </summary>
    Public Module ssControls

        ''' <summary>
        ''' TryParseDate tries these in this order, all with the day before the month. The
        ''' short-year forms let "5/3/24" read as 5 March 2024, and the forms with a time keep it in
        ''' the result.
        ''' </summary>
        Private ReadOnly mcDateFormats() As String = {"dd/MM/yyyy", "d/M/yyyy", "dd/MM/yy", "d/M/yy", "dd-MM-yyyy", "yyyy-MM-dd", "dd/MM/yyyy HH:mm:ss", "dd/MM/yyyy HH:mm", "yyyy-MM-dd HH:mm:ss"}

#Region "Grids"

        Public Sub SetGridStyle(ByVal dgv As DataGridView,
                                ByVal intRowHeadersWidth As Integer,
                                ByVal intRowHeight As Integer,
                                ByVal intFrozenColumns As Integer,
                                ByVal blnAutoSizeColumns As Boolean,
                                ByVal blnWrapText As Boolean,
                                ByVal intAlternateRowColour As Integer,
                                ByVal intSelectionColour As Integer)
            '-----------------------------------------------------------------------------
            ' House style of a grid: narrow row headers, fixed row height, pale
            ' alternate rows. Colours are ARGB values (0 = house default).
            ' Leaves the AllowUserTo... and ReadOnly settings alone.
            '-----------------------------------------------------------------------------
            If dgv Is Nothing Then Return
            With dgv
                .BackgroundColor = SystemColors.Window
                .BorderStyle = BorderStyle.Fixed3D
                ' Visual styles are switched off for the headers; otherwise the header back colour
                ' set next would not show.
                .EnableHeadersVisualStyles = False
                .ColumnHeadersDefaultCellStyle.BackColor = SystemColors.Control
                ' The bold header font is built from the grid's own font, so it keeps the family
                ' and size already chosen.
                .ColumnHeadersDefaultCellStyle.Font = New Font(.Font, FontStyle.Bold)
                ' Widths below 4 are left alone, since the grid rejects a row header width under
                ' 4; pass 0 to keep the current width.
                If intRowHeadersWidth >= 4 Then .RowHeadersWidth = intRowHeadersWidth
                ' The row template only shapes rows added later, so rows already in the grid are
                ' resized one by one in the loop below.
                If intRowHeight > 0 Then .RowTemplate.Height = intRowHeight
                For Each dgvr As DataGridViewRow In .Rows
                    If intRowHeight > 0 Then dgvr.Height = intRowHeight
                Next
                ' Freezing a column also freezes every column to its left, so intFrozenColumns = 2
                ' fixes the first two columns. A value of 0, or a count beyond the columns, leaves
                ' them all scrolling.
                If intFrozenColumns > 0 AndAlso intFrozenColumns <= .Columns.Count Then .Columns(intFrozenColumns - 1).Frozen = True
                If blnAutoSizeColumns Then .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.DisplayedCells
                .DefaultCellStyle.WrapMode = If(blnWrapText, DataGridViewTriState.True, DataGridViewTriState.False)
                ' The colour integer is read as ARGB with alpha in the top byte; 0 picks the house
                ' pale blue, RGB 240, 245, 255.
                .AlternatingRowsDefaultCellStyle.BackColor = If(intAlternateRowColour = 0, Color.FromArgb(240, 245, 255), Color.FromArgb(intAlternateRowColour))
                ' 0 keeps the grid's current selection colour.
                If intSelectionColour <> 0 Then .DefaultCellStyle.SelectionBackColor = Color.FromArgb(intSelectionColour)
            End With
        End Sub

        Public Sub AddGridColumn(ByVal dgv As DataGridView,
                                 ByVal intIndex As Integer,
                                 ByVal strColumnType As String,
                                 ByVal strDataPropertyName As String,
                                 ByVal strHeaderText As String,
                                 ByVal dtSource As DataTable,
                                 ByVal strValueMember As String,
                                 ByVal strDisplayMember As String,
                                 ByVal intWidth As Integer,
                                 ByVal strFormat As String,
                                 ByVal blnReadOnly As Boolean,
                                 ByVal blnVisible As Boolean,
                                 ByVal blnFrozen As Boolean,
                                 ByVal blnSortable As Boolean,
                                 ByVal blnWrapText As Boolean,
                                 ByVal blnRightAlign As Boolean,
                                 ByVal blnAutoSize As Boolean)
            '-----------------------------------------------------------------------------
            ' Inserts a column bound to strDataPropertyName at intIndex (named after the
            ' data property). "Combobox" columns list dtSource (value member "CODE" and
            ' display member "DESCRIPTION" unless given); anything else is a text box.
            '-----------------------------------------------------------------------------
            If dgv Is Nothing Then Return
            Dim col As DataGridViewColumn
            ' The type name is compared ignoring case; Nothing or any unknown name gives a text
            ' box column.
            If String.Equals(strColumnType, "Combobox", StringComparison.OrdinalIgnoreCase) Then
                Dim cboCol As New DataGridViewComboBoxColumn
                cboCol.DataSource = dtSource
                ' Empty member names fall back to the CODE and DESCRIPTION columns that
                ' GetActiveInactiveDatatable and GetMessageTypeDatatable supply.
                cboCol.ValueMember = If(String.IsNullOrEmpty(strValueMember), "CODE", strValueMember)
                cboCol.DisplayMember = If(String.IsNullOrEmpty(strDisplayMember), "DESCRIPTION", strDisplayMember)
                cboCol.DisplayStyle = DataGridViewComboBoxDisplayStyle.DropDownButton
                cboCol.FlatStyle = FlatStyle.Flat
                col = cboCol
            ElseIf String.Equals(strColumnType, "Checkbox", StringComparison.OrdinalIgnoreCase) Then
                ' "Checkbox" in any case gives a check box column, bound like the others.
                col = New DataGridViewCheckBoxColumn
            Else
                col = New DataGridViewTextBoxColumn
            End If
            ' The column is named after its data property, so HideGridColumn and other lookups by
            ' name use the same string.
            col.Name = strDataPropertyName
            col.DataPropertyName = strDataPropertyName
            col.HeaderText = strHeaderText
            col.ReadOnly = blnReadOnly
            col.Visible = blnVisible
            If intWidth > 0 Then col.Width = intWidth
            If blnAutoSize Then col.AutoSizeMode = DataGridViewAutoSizeColumnMode.DisplayedCells
            If Not String.IsNullOrEmpty(strFormat) Then col.DefaultCellStyle.Format = strFormat
            If blnWrapText Then col.DefaultCellStyle.WrapMode = DataGridViewTriState.True
            If blnRightAlign Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            col.SortMode = If(blnSortable, DataGridViewColumnSortMode.Automatic, DataGridViewColumnSortMode.NotSortable)
            ' An index outside 0..Count appends: with 5 columns, -1 or 99 both insert at position
            ' 5.
            If intIndex < 0 OrElse intIndex > dgv.Columns.Count Then intIndex = dgv.Columns.Count
            dgv.Columns.Insert(intIndex, col)
            ' Frozen is set after insertion, and it freezes the columns to the left of this one as
            ' well.
            If blnFrozen Then col.Frozen = True
        End Sub

        Public Sub HideGridColumn(ByVal dgv As DataGridView, ByVal objColumn As Object)
            '-----------------------------------------------------------------------------
            ' Hides a column given by name or index (no error when it is absent)
            '-----------------------------------------------------------------------------
            If dgv Is Nothing OrElse objColumn Is Nothing Then Return
            If TypeOf objColumn Is String Then
                If dgv.Columns.Contains(CStr(objColumn)) Then dgv.Columns(CStr(objColumn)).Visible = False
            Else
                ' Any non-string is converted with CInt, so 2 or 2.0 hide column 2; an index
                ' outside the columns is ignored.
                Dim intCol As Integer = CInt(objColumn)
                If intCol >= 0 AndAlso intCol < dgv.Columns.Count Then dgv.Columns(intCol).Visible = False
            End If
        End Sub

        Public Function GetValueFromCellAsString(ByVal cell As DataGridViewCell) As String
            If cell Is Nothing OrElse cell.Value Is Nothing OrElse IsDBNull(cell.Value) Then Return ""
            ' Other values are converted with CStr, so numbers and dates come out in the current
            ' culture's format.
            Return CStr(cell.Value)
        End Function

        Public Function GetValueFromCellAsDateTime(ByVal cell As DataGridViewCell) As DateTime
            '-----------------------------------------------------------------------------
            ' Cell value as a date; text is read as dd/MM/yyyy. Date.MinValue when empty
            ' or not a date.
            '-----------------------------------------------------------------------------
            If cell Is Nothing OrElse cell.Value Is Nothing OrElse IsDBNull(cell.Value) Then Return Date.MinValue
            ' A real date in the cell is returned as it is; anything else is turned into text and
            ' parsed by TryParseDate.
            If TypeOf cell.Value Is DateTime Then Return CType(cell.Value, DateTime)
            Dim dtResult As DateTime
            If TryParseDate(CStr(cell.Value), dtResult) Then Return dtResult
            Return Date.MinValue
        End Function

        Public Function GetBalanceToFromColumns(ByVal dgv As DataGridView,
                                                ByVal intRow As Integer,
                                                ByVal intFromCol As Integer,
                                                ByVal intToCol As Integer) As Double
            '-----------------------------------------------------------------------------
            ' Sum of the numeric cells of a row from intFromCol to intToCol (inclusive);
            ' empty or non-numeric cells count as 0
            '-----------------------------------------------------------------------------
            Dim dblTotal As Double = 0
            If dgv Is Nothing OrElse intRow < 0 OrElse intRow >= dgv.Rows.Count Then Return 0
            ' The column range is clipped to the grid. From -3 to 99 on a 4-column grid sums
            ' columns 0 to 3, and a from greater than to sums nothing and returns 0.
            For intCol As Integer = Math.Max(0, intFromCol) To Math.Min(intToCol, dgv.Columns.Count - 1)
                Dim objValue As Object = dgv.Rows(intRow).Cells(intCol).Value
                ' IsNumeric accepts numeric text as well as numbers, so cells holding "10", "",
                ' "x" and 2.5 total 12.5.
                If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) AndAlso IsNumeric(objValue) Then dblTotal += CDbl(objValue)
            Next
            Return dblTotal
        End Function

        Public Function GetActiveInactiveDatatable(ByVal strInactiveWord As String,
                                                   ByVal blnIncludeBlank As Boolean,
                                                   ByVal blnShowCodes As Boolean) As DataTable
            '-----------------------------------------------------------------------------
            ' CODE/DESCRIPTION table: "A" Active and the inactive word with its first
            ' letter as code (e.g. "W" Withdrawn, "I" Inactive). Optionally a blank row
            ' first, and the code shown in front of the description.
            '-----------------------------------------------------------------------------
            If String.IsNullOrEmpty(strInactiveWord) Then strInactiveWord = "Inactive"
            Dim dt As New DataTable("ActiveInactive")
            dt.Columns.Add("CODE", GetType(String))
            dt.Columns.Add("DESCRIPTION", GetType(String))
            ' The blank row comes first, so a combo bound to this table shows no choice at index
            ' 0.
            If blnIncludeBlank Then dt.Rows.Add("", "")
            ' Only the first letter, upper-cased, becomes the code, while the description keeps
            ' the word as given: "withdrawn" gives code "W" with description "withdrawn".
            Dim strInactiveCode As String = strInactiveWord.Substring(0, 1).ToUpper()
            ' With blnShowCodes the descriptions read "A - Active" and, for Withdrawn, "W -
            ' Withdrawn".
            dt.Rows.Add("A", If(blnShowCodes, "A - Active", "Active"))
            dt.Rows.Add(strInactiveCode, If(blnShowCodes, strInactiveCode & " - " & strInactiveWord, strInactiveWord))
            Return dt
        End Function

        Public Function GetMessageTypeDatatable() As DataTable
            '-----------------------------------------------------------------------------
            ' CODE/DESCRIPTION table of the message types a message master can have
            '-----------------------------------------------------------------------------
            Dim dt As New DataTable("MessageTypes")
            dt.Columns.Add("CODE", GetType(String))
            dt.Columns.Add("DESCRIPTION", GetType(String))
            dt.Rows.Add("E", "Email")
            dt.Rows.Add("L", "Letter")
            dt.Rows.Add("S", "SMS")
            Return dt
        End Function

#End Region

#Region "Combos"

        Private Function ItemColumnText(ByVal objItem As Object, ByVal intColumn As Integer) As String
            '-----------------------------------------------------------------------------
            ' Text of a column of a list item: a field of a bound row, or the part of a
            ' "code : description" text
            '-----------------------------------------------------------------------------
            Dim objValue As Object = Nothing
            If TypeOf objItem Is DataRowView Then
                Dim drv As DataRowView = CType(objItem, DataRowView)
                ' Bound items are read by column position in their table; an index outside the
                ' table gives "".
                If intColumn >= 0 AndAlso intColumn < drv.Row.Table.Columns.Count Then objValue = drv.Row(intColumn)
            ElseIf TypeOf objItem Is DataRow Then
                Dim dr As DataRow = CType(objItem, DataRow)
                If intColumn >= 0 AndAlso intColumn < dr.Table.Columns.Count Then objValue = dr(intColumn)
            ElseIf objItem IsNot Nothing Then
                ' Any other item is split on every colon. "NL : Nominal ledger" gives "NL" for
                ' column 0 and "Nominal ledger" for column 1 after trimming, and each further
                ' colon adds a further part.
                Dim strParts() As String = objItem.ToString().Split(":"c)
                If intColumn >= 0 AndAlso intColumn < strParts.Length Then objValue = strParts(intColumn)
            End If
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
            ' Trimming lets " NL " and "NL" compare equal in the searches that use this.
            Return CStr(objValue).Trim()
        End Function

        Public Sub SetComboValueFromColumn(ByVal cbo As ComboBox,
                                           ByVal intColumn As Integer,
                                           ByVal objValue As Object,
                                           Optional ByVal blnSelectFirstIfNotFound As Boolean = False)
            '-----------------------------------------------------------------------------
            ' Selects the first item whose column intColumn equals objValue (ignoring
            ' case and outer spaces); otherwise no item (or the first when asked)
            '-----------------------------------------------------------------------------
            If cbo Is Nothing Then Return
            Dim strValue As String = ""
            ' Nothing and DBNull search for "", so they select an item whose column is empty, such
            ' as a leading blank row.
            If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) Then strValue = CStr(objValue).Trim()
            For intI As Integer = 0 To cbo.Items.Count - 1
                ' The first matching item wins, even if later items match too.
                If String.Equals(ItemColumnText(cbo.Items(intI), intColumn), strValue, StringComparison.OrdinalIgnoreCase) Then
                    cbo.SelectedIndex = intI
                    Return
                End If
            Next
            If blnSelectFirstIfNotFound AndAlso cbo.Items.Count > 0 Then
                cbo.SelectedIndex = 0
            Else
                ' Index -1 clears the selection, so a value not in the list leaves the combo
                ' showing nothing rather than its previous choice.
                cbo.SelectedIndex = -1
            End If
        End Sub

        Public Function SetComboText(ByVal cbo As ComboBox,
                                     ByVal strText As String,
                                     Optional ByVal blnPartialMatch As Boolean = False,
                                     Optional ByVal blnCaseSensitive As Boolean = False,
                                     Optional ByVal blnAddIfMissing As Boolean = False,
                                     Optional ByVal blnShowError As Boolean = False,
                                     Optional ByVal strErrorTitle As String = "") As Boolean
            '-----------------------------------------------------------------------------
            ' Selects the item shown as strText (or starting with it when blnPartialMatch).
            ' Returns False when no item matches.
            '-----------------------------------------------------------------------------
            If cbo Is Nothing Then Return False
            If strText Is Nothing Then strText = ""
            Dim cmp As StringComparison = If(blnCaseSensitive, StringComparison.Ordinal, StringComparison.OrdinalIgnoreCase)
            ' Pass 0 looks for an exact match over all items before pass 1 (only with
            ' blnPartialMatch) tries prefixes. With items "Sales ledger" and "Sales", the text
            ' "Sales" therefore selects the second item.
            For intPass As Integer = 0 To If(blnPartialMatch, 1, 0)
                For intI As Integer = 0 To cbo.Items.Count - 1
                    ' GetItemText gives what the combo shows, honouring DisplayMember for bound
                    ' items.
                    Dim strItem As String = cbo.GetItemText(cbo.Items(intI))
                    ' An empty text matches every item as a prefix, so with blnPartialMatch it
                    ' selects the first item unless some item is itself empty.
                    If (intPass = 0 AndAlso String.Equals(strItem, strText, cmp)) OrElse
                       (intPass = 1 AndAlso strItem.StartsWith(strText, cmp)) Then
                        cbo.SelectedIndex = intI
                        Return True
                    End If
                Next
            Next
            ' Text is added only to an unbound combo, since a combo with a DataSource does not
            ' allow its Items to be changed; empty text is never added. Items.Add returns the new
            ' index, which is then selected.
            If blnAddIfMissing AndAlso cbo.DataSource Is Nothing AndAlso strText <> "" Then
                cbo.SelectedIndex = cbo.Items.Add(strText)
                Return True
            End If
            ' Reached only when nothing matched and nothing was added.
            If blnShowError Then MessageBox.Show("'" & strText & "' is not in the list.", strErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            Return False
        End Function

        Public Function PartialMatchCombo(ByVal cbo As ComboBox,
                                          ByVal intColumn As Integer,
                                          ByVal strText As String,
                                          Optional ByVal blnSelectText As Boolean = True,
                                          Optional ByVal blnIgnoreCase As Boolean = True) As Boolean
            '-----------------------------------------------------------------------------
            ' Selects the first item whose display text (or, failing that, column
            ' intColumn) starts with strText, and highlights the part not typed.
            ' Returns False when nothing matches.
            '-----------------------------------------------------------------------------
            If cbo Is Nothing OrElse String.IsNullOrEmpty(strText) Then Return False
            ' Empty or Nothing text has already returned False before any search, so clearing the
            ' box does not change the selection.
            Dim cmp As StringComparison = If(blnIgnoreCase, StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
            Dim intFound As Integer = -1
            For intI As Integer = 0 To cbo.Items.Count - 1
                ' Display text is searched first over all items; column intColumn is tried only if
                ' no display text matches.
                If cbo.GetItemText(cbo.Items(intI)).StartsWith(strText, cmp) Then intFound = intI : Exit For
            Next
            If intFound < 0 Then
                For intI As Integer = 0 To cbo.Items.Count - 1
                    If ItemColumnText(cbo.Items(intI), intColumn).StartsWith(strText, cmp) Then intFound = intI : Exit For
                Next
            End If
            If intFound < 0 Then Return False
            cbo.SelectedIndex = intFound
            ' A DropDownList combo has no editable text to highlight, so only its selection
            ' changes.
            If blnSelectText AndAlso cbo.DropDownStyle <> ComboBoxStyle.DropDownList Then
                ' Typing "Sa" that selects "Sales" puts the caret after 2 characters and
                ' highlights "les", so the next keystroke replaces the suggested rest. Min guards
                ' against a display text shorter than the typed one, which a match by column can
                ' give.
                Dim intTyped As Integer = Math.Min(strText.Length, cbo.Text.Length)
                cbo.SelectionStart = intTyped
                cbo.SelectionLength = cbo.Text.Length - intTyped
            End If
            Return True
        End Function

#End Region

#Region "List boxes"

        Public Sub SelectAllOrNoneInListBox(ByVal lst As ListBox, ByVal blnSelectAll As Boolean)
            If lst Is Nothing Then Return
            ' Only the multi-select modes can hold several selections, so each item is set in
            ' turn, with BeginUpdate and EndUpdate around the loop so the list redraws once.
            If lst.SelectionMode = SelectionMode.MultiSimple OrElse lst.SelectionMode = SelectionMode.MultiExtended Then
                lst.BeginUpdate()
                For intI As Integer = 0 To lst.Items.Count - 1
                    lst.SetSelected(intI, blnSelectAll)
                Next
                lst.EndUpdate()
            ElseIf Not blnSelectAll Then
                lst.ClearSelected()
            ElseIf lst.Items.Count > 0 AndAlso lst.SelectionMode <> SelectionMode.None Then
                lst.SelectedIndex = 0
            End If
        End Sub

        Public Function GetListBoxSelectedValueAsString(ByVal lst As ListBox, Optional ByVal strColumn As String = "") As String
            '-----------------------------------------------------------------------------
            ' strColumn of the selected bound row, else SelectedValue, else the item text
            '-----------------------------------------------------------------------------
            If lst Is Nothing OrElse lst.SelectedIndex < 0 Then Return ""
            Dim objItem As Object = lst.SelectedItem
            Dim objValue As Object = Nothing
            ' A named column is read only from a bound row that has it. Otherwise the lookup falls
            ' through to SelectedValue, used only when ValueMember is set, and lastly to the
            ' displayed text.
            If strColumn <> "" AndAlso TypeOf objItem Is DataRowView Then
                Dim drv As DataRowView = CType(objItem, DataRowView)
                If drv.Row.Table.Columns.Contains(strColumn) Then objValue = drv(strColumn)
            End If
            If objValue Is Nothing AndAlso lst.ValueMember <> "" Then objValue = lst.SelectedValue
            If objValue Is Nothing Then objValue = lst.GetItemText(objItem)
            ' A DBNull value gives "" rather than reaching CStr.
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
            Return CStr(objValue)
        End Function

        Public Function SelectParticularItemInListBox(ByVal lst As ListBox, ByVal strText As String) As Boolean
            '-----------------------------------------------------------------------------
            ' Selects (only) the item shown as strText; False when there is none
            '-----------------------------------------------------------------------------
            If lst Is Nothing Then Return False
            For intI As Integer = 0 To lst.Items.Count - 1
                ' Comparison ignores case, and Nothing text matches no item, so the function
                ' returns False.
                If String.Equals(lst.GetItemText(lst.Items(intI)), strText, StringComparison.OrdinalIgnoreCase) Then
                    ' Multi-select lists are cleared first so that only this item stays selected;
                    ' in single mode, selecting replaces the old item by itself.
                    If lst.SelectionMode <> SelectionMode.One Then lst.ClearSelected()
                    lst.SetSelected(intI, True)
                    ' Scrolls so the found item is the first visible row, as far as the list
                    ' allows.
                    lst.TopIndex = intI
                    Return True
                End If
            Next
            Return False
        End Function

#End Region

#Region "Text boxes"

        Friend Function TryParseDate(ByVal strText As String, ByRef dtResult As DateTime) As Boolean
            ' Nothing or empty text returns False without touching dtResult, so the caller's
            ' previous value remains.
            If String.IsNullOrEmpty(strText) Then Return False
            strText = strText.Trim()
            ' Exact formats are tried first against the invariant culture, so day-first input in
            ' these forms does not depend on the machine's regional settings.
            If DateTime.TryParseExact(strText, mcDateFormats, CultureInfo.InvariantCulture, DateTimeStyles.None, dtResult) Then Return True
            ' Anything else goes to a general parse with British day-first rules, which also
            ' accepts forms such as "5 March 2024".
            Return DateTime.TryParse(strText, CultureInfo.GetCultureInfo("en-GB"), DateTimeStyles.None, dtResult)
        End Function

        Public Sub SelectTextBoxContents(ByVal txt As TextBox, Optional ByVal strTextIfEmpty As String = "")
            If txt Is Nothing Then Return
            ' The fallback text is put in only when the box is empty, and is then selected like
            ' any other contents.
            If txt.Text = "" AndAlso strTextIfEmpty <> "" Then txt.Text = strTextIfEmpty
            txt.SelectionStart = 0
            txt.SelectionLength = txt.Text.Length
        End Sub

        Public Function CheckValidNumberInTextBoxIfPresent(ByVal txt As TextBox,
                                                           ByVal strCaption As String,
                                                           ByVal strTitle As String,
                                                           Optional ByVal blnWholeNumberOnly As Boolean = False,
                                                           Optional ByVal blnNoNegatives As Boolean = False,
                                                           Optional ByVal blnNoZero As Boolean = False) As Boolean
            '-----------------------------------------------------------------------------
            ' An empty box passes; otherwise it must hold a number (whole, not negative,
            ' not zero when asked). Failures tell the user and focus the box.
            '-----------------------------------------------------------------------------
            If txt Is Nothing OrElse txt.Text.Trim() = "" Then Return True
            Dim strText As String = txt.Text.Trim()
            Dim strProblem As String = ""
            ' IsNumeric and CDbl follow the current culture, so separators are read according to
            ' the machine's settings.
            If Not IsNumeric(strText) Then
                strProblem = "must be a number"
            Else
                Dim dblValue As Double = CDbl(strText)
                ' Whole means no fractional part: 3.0 passes, 2.5 fails.
                If blnWholeNumberOnly AndAlso dblValue <> Math.Truncate(dblValue) Then strProblem = "must be a whole number"
                ' Each later check runs only if no earlier one failed, so the user sees one
                ' problem at a time: -2.5 with all options set reports only the whole-number
                ' problem.
                If strProblem = "" AndAlso blnNoNegatives AndAlso dblValue < 0 Then strProblem = "must not be negative"
                If strProblem = "" AndAlso blnNoZero AndAlso dblValue = 0 Then strProblem = "must not be zero"
            End If
            If strProblem = "" Then Return True
            ' Trailing colons and spaces are trimmed from the caption, so "Quantity: " with a
            ' negative value gives "Quantity must not be negative.".
            MessageBox.Show(strCaption.TrimEnd(":"c, " "c) & " " & strProblem & ".", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            ' Focus comes first, then the whole entry is selected so the user can type straight
            ' over it.
            txt.Focus()
            SelectTextBoxContents(txt, "")
            Return False
        End Function

        ''' <summary>
        ''' The checks run in order and stop at the first failure, which is shown to the user with
        ''' its box focused. The ByRef dates are filled as parsing proceeds, so after a False return
        ''' they may hold only part of the result.
        ''' </summary>
        Public Function CheckValidDateInTwoTextBoxes(ByVal txtFrom As TextBox,
                                                     ByVal txtTo As TextBox,
                                                     ByVal strFromCaption As String,
                                                     ByVal strToCaption As String,
                                                     ByRef dtFrom As DateTime,
                                                     ByRef dtTo As DateTime,
                                                     ByVal strTitle As String,
                                                     Optional ByVal objEarliest As Object = Nothing,
                                                     Optional ByVal objLatest As Object = Nothing) As Boolean
            '-----------------------------------------------------------------------------
            ' Both boxes must hold dates (dd/MM/yyyy), the first not after the second and,
            ' when given, within objEarliest..objLatest. Returns the dates ByRef.
            '-----------------------------------------------------------------------------
            If Not TryParseDate(txtFrom.Text, dtFrom) Then
                MessageBox.Show("Please enter a valid " & strFromCaption & ".", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtFrom.Focus()
                Return False
            End If
            If Not TryParseDate(txtTo.Text, dtTo) Then
                MessageBox.Show("Please enter a valid " & strToCaption & ".", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtTo.Focus()
                Return False
            End If
            ' Equal dates pass; only a start strictly later than the end fails, and any times
            ' parsed with the dates take part in the comparison.
            If dtFrom > dtTo Then
                MessageBox.Show("The " & strFromCaption & " must not be after the " & strToCaption & ".", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtFrom.Focus()
                Return False
            End If
            ' A bound is applied only when it is given and IsDate accepts it, so Nothing or a
            ' non-date value skips the check.
            If objEarliest IsNot Nothing AndAlso IsDate(objEarliest) AndAlso dtFrom < CDate(objEarliest) Then
                ' The bound is shown in day, month, year order, e.g. 01/04/2024.
                MessageBox.Show("The " & strFromCaption & " must not be before " & Format(CDate(objEarliest), "dd/MM/yyyy") & ".", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtFrom.Focus()
                Return False
            End If
            If objLatest IsNot Nothing AndAlso IsDate(objLatest) AndAlso dtTo > CDate(objLatest) Then
                MessageBox.Show("The " & strToCaption & " must not be after " & Format(CDate(objLatest), "dd/MM/yyyy") & ".", strTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                txtTo.Focus()
                Return False
            End If
            Return True
        End Function

#End Region

    End Module

End Namespace
