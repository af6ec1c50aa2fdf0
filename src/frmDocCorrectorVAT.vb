' Shows the VAT breakdown of one stored document, in up to three rate rows, and lets the user
' correct its VAT accounts and VAT amounts. The caller sets DatabaseLogon, DocumentNo,
' MyRegistryKey and DreamIsMELRETIX before showing the form, because Load uses them to build and
' read the document object. Load restores the window placement from the registry, fills the rows
' and disables both update buttons. The buttons are enabled only after btnGetRate has looked up
' the account and rates for the entered date. Each update works through the shared document
' object, and closing the form writes the window placement back.
Option Explicit On

Imports FenbeNix.Net

Public Class frmDocCorrectorVAT

#Region " Member Variables "
	''' <summary>
	''' Gives the connection string and company code for the document, and the caption used on every
	''' message box, so it must be set before Load runs.
	''' </summary>
	Private mdl As clsDatabaseLogon

	''' <summary>
	''' HKCU key under which the window's maximised state and its position and size are kept between
	''' sessions.
	''' </summary>
	Private mstrMyRegistryKey As String

	Private mstrDocumentNo As String
	''' <summary>
	''' Only passed on to the VAT account lookup in btnGetRate.
	''' </summary>
	Private mblnDreamIsMELRETIX As Boolean

	''' <summary>
	''' Created in Load and shared by both update handlers, which change its values and call Save on
	''' it.
	''' </summary>
	Private mcDoc As clsTaltavelDocument

#End Region

#Region " Form Control Events "
	Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        'Read registry settings for the form as it was when last closed
        ssRegistryServices.ssCreateKeyInHKCU(mstrMyRegistryKey)
        'And retrieve the key that defines whether the screen should be max'd
        If ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Max", Convert.ToString(False), False) = "True" Then
            Me.WindowState = FormWindowState.Maximized
        Else
            ' On first use Top and Left default to 0, and Height and Width default to the form's
            ' designed size.
            Me.Top = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Top", "0", False))
            Me.Left = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Left", "0", False))

            Me.Height = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Height", Convert.ToString(Me.Size.Height), False))
            Me.Width = Convert.ToSingle(ssRegistryServices.ssReadKeyInHKCU(mstrMyRegistryKey, "Width", Convert.ToString(Me.Size.Width), False))
            Me.WindowState = FormWindowState.Normal
        End If

		' Built here rather than at declaration, because it needs the logon and document number
		' that the caller sets after construction.
		mcDoc = New clsTaltavelDocument
		mcDoc.ConnectString = mdl.ConnectString
		mcDoc.Company = mdl.CompanyCode
		mcDoc.DocumentNo = mstrDocumentNo

		' If the read fails, PopulateDocument only shows a message, and the form still opens with
		' empty fields.
		Me.PopulateDocument()

        ' Both buttons stay disabled until btnGetRate has read a valid date, so nothing can be
        ' written before new values have been looked up.
        btnUpdateAC.Enabled = False
        btnUpdateRates.Enabled = False

	End Sub

	Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
		'Write values to the registry
        ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Max", Convert.ToString(Me.WindowState = FormWindowState.Maximized))
        ' Position and size are stored only in the normal state, so closing while maximised or
        ' minimised keeps the last restored size.
        If Me.WindowState = FormWindowState.Normal Then
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Top", Convert.ToString(Me.Top))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Left", Convert.ToString(Me.Left))

            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Height", Convert.ToString(Me.Height))
            ssRegistryServices.ssWriteKeyInHKCU(mstrMyRegistryKey, "Width", Convert.ToString(Me.Width))
        End If

		If Me.DialogResult = DialogResult.OK Then

		Else
			'do nothing
		End If


	End Sub

	Private Sub btnGetRate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnGetRate.Click

		Dim dteTransDate As Date
		Dim strVATAccount As String, dblVATRate As Double

        ' The field is filled day/month/year, so that form is read first; any other entry is read
        ' in the machine's own date form.
        If Date.TryParseExact(txtDocDate.Text, "dd/MM/yyyy", Globalization.CultureInfo.CurrentCulture, Globalization.DateTimeStyles.None, dteTransDate) = False Then
            ' Used only when the exact day/month/year parse fails.
            If IsDate(txtDocDate.Text) = False Then
                MessageBox.Show("The date you have entered is not valid!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Exit Sub
            End If

            dteTransDate = CType(txtDocDate.Text, Date)
        End If

        ' One account is looked up for the date and copied to every row that has one. Rows with a
        ' blank account are skipped, so this never adds an account to an empty row.
        strVATAccount = clsTaltavelLookups.GetVATAccountForDate(mdl, dteTransDate, mblnDreamIsMELRETIX)

        If txtVATAccount1.Text <> "" Then
            txtVATAccount1.Text = strVATAccount
            dblVATRate = clsTaltavelLookups.GetVATRateForDate(mdl, txtVATCode1.Text, dteTransDate)
            ' The lookup returns a percentage figure. For example, 20 becomes 20 / 100 = 0.2,
            ' which is shown as "20.00%".
            txtNewVATRate1.Text = Format(dblVATRate / 100, "0.00%")
        End If

        If txtVATAccount2.Text <> "" Then
            txtVATAccount2.Text = strVATAccount
            dblVATRate = clsTaltavelLookups.GetVATRateForDate(mdl, txtVATCode2.Text, dteTransDate)
            txtNewVATRate2.Text = Format(dblVATRate / 100, "0.00%")
        End If

        If txtVATAccount3.Text <> "" Then
            txtVATAccount3.Text = strVATAccount
            dblVATRate = clsTaltavelLookups.GetVATRateForDate(mdl, txtVATCode3.Text, dteTransDate)
            txtNewVATRate3.Text = Format(dblVATRate / 100, "0.00%")
        End If

        ' Reached only once a valid date has been read.
        btnUpdateAC.Enabled = True
        btnUpdateRates.Enabled = True

	End Sub

	Private Sub btnUpdateAC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateAC.Click

		' update the AC for this document with the account shown in the txtVATAccount fields only

		If MessageBox.Show("This will update the VAT Accounts to the values under 'Account'. Continue?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then

			'Update the info held against the record 
			mcDoc.VatAccountRate1 = txtVATAccount1.Text
			' Blank boxes are written as blank, so a row with no account stays without one.
			mcDoc.VatAccountRate2 = txtVATAccount2.Text
			mcDoc.VatAccountRate3 = txtVATAccount3.Text

			' If Save fails, the new accounts stay on the object, and a later successful Save
			' would write them.
			If mcDoc.Save = False Then
				MessageBox.Show("Could not save new VAT account details for document " & mstrDocumentNo & ":" & vbNewLine & mcDoc.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If

			MessageBox.Show("VAT account details updated for document " & mstrDocumentNo & ".", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)

		End If

	End Sub

	Private Sub btnUpdateRates_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnUpdateRates.Click

		Dim dblExchRate As Double
		Dim dblNewVATRate As Double
		Dim dblNewVATAmount As Double

		' All three rows are checked before anything is written, so a blank or non-numeric new rate stops the
		' whole update rather than leaving it partly applied. Rows with no code are skipped.
		If txtVATCode1.Text <> "" Then
			If txtNewVATRate1.Text = "" Then
				MessageBox.Show("You can't leave the new rate blank for vat rate 1.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			ElseIf Double.TryParse(txtNewVATRate1.Text.Replace("%", ""), dblNewVATRate) = False Then
				MessageBox.Show("The new rate for vat rate 1 is not a valid number.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If
		End If

		If txtVATCode2.Text <> "" Then
			If txtNewVATRate2.Text = "" Then
				MessageBox.Show("You can't leave the new rate blank for vat rate 2.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			ElseIf Double.TryParse(txtNewVATRate2.Text.Replace("%", ""), dblNewVATRate) = False Then
				MessageBox.Show("The new rate for vat rate 2 is not a valid number.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If
		End If

		If txtVATCode3.Text <> "" Then
			If txtNewVATRate3.Text = "" Then
				MessageBox.Show("You can't leave the new rate blank for vat rate 3.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			ElseIf Double.TryParse(txtNewVATRate3.Text.Replace("%", ""), dblNewVATRate) = False Then
				MessageBox.Show("The new rate for vat rate 3 is not a valid number.", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If
		End If

		If MessageBox.Show("This will update the VAT values to the values under 'VAT'. Continue?", mdl.AppAndVersion(2), MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.Yes Then


			' get document exchange rate  from the document object
			dblExchRate = mcDoc.DocumentExchRate


			'update rate 1
			If txtVATCode1.Text <> "" Then
                ' Already checked by the TryParse above, so this conversion should not fail.
                dblNewVATRate = Convert.ToDouble(txtNewVATRate1.Text.Replace("%", ""))
				' The row number, 1 to 3, picks the VAT slot to change. The returned new VAT
				' amount is shown to two decimals.
				dblNewVATAmount = clsTaltavelUpdates.UpdateVatRateOnDocument(mdl, mstrDocumentNo, dblExchRate, 1, txtVATCode1.Text, dblNewVATRate)
				txtVATAmount1.Text = Format(dblNewVATAmount, "0.00")
			End If

			'update rate 2
			If txtVATCode2.Text <> "" Then
                dblNewVATRate = Convert.ToDouble(txtNewVATRate2.Text.Replace("%", ""))
				dblNewVATAmount = clsTaltavelUpdates.UpdateVatRateOnDocument(mdl, mstrDocumentNo, dblExchRate, 2, txtVATCode2.Text, dblNewVATRate)
				txtVATAmount2.Text = Format(dblNewVATAmount, "0.00")
			End If

			'update rate 3
			If txtVATCode3.Text <> "" Then
                dblNewVATRate = Convert.ToDouble(txtNewVATRate3.Text.Replace("%", ""))
				dblNewVATAmount = clsTaltavelUpdates.UpdateVatRateOnDocument(mdl, mstrDocumentNo, dblExchRate, 3, txtVATCode3.Text, dblNewVATRate)
				txtVATAmount3.Text = Format(dblNewVATAmount, "0.00")
			End If

			' Save runs only after every rate row has been sent for update.
			' Re-read first, so Save keeps the new VAT totals the updates wrote rather than the old ones held.
			mcDoc.Retrieve(False, "")
			' If Save fails here, the row updates above have already been sent and are not undone.
			If mcDoc.Save = False Then
				MessageBox.Show("Could not save new VAT values for document " & mstrDocumentNo & ":" & vbNewLine & mcDoc.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
				Exit Sub
			End If

			MessageBox.Show("VAT values updated for document " & mstrDocumentNo & ".", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)


		End If
	End Sub
#End Region

#Region " Form Population "

	''' <summary>
	''' Returns True only when the document was read. Every field is filled from that read.
	''' </summary>
	Private Function PopulateDocument() As Boolean

		Dim blnOK As Boolean = False

		If mcDoc.Retrieve(False, "") Then

			txtDocumentNo.Text = mstrDocumentNo
			txtAccountTitle.Text = mcDoc.AccountTitle
			' Written as day/month/year so that the exact parse in btnGetRate reads it back
			' without falling back to the machine's date form.
			txtDocDate.Text = Format(mcDoc.DocumentDate, "dd/MM/yyyy")

			'Populate VAT Account details
			txtVATAccount1.Text = mcDoc.VatAccountRate1
			txtVATAccount2.Text = mcDoc.VatAccountRate2
			txtVATAccount3.Text = mcDoc.VatAccountRate3

			txtVATCode1.Text = mcDoc.VatCodeRate1
			txtVATCode2.Text = mcDoc.VatCodeRate2
			txtVATCode3.Text = mcDoc.VatCodeRate3

			txtVATAmount1.Text = Format(mcDoc.VatTotalRate1, "0.00")
			txtVATAmount2.Text = Format(mcDoc.VatTotalRate2, "0.00")
			txtVATAmount3.Text = Format(mcDoc.VatTotalRate3, "0.00")

			' Goods value is fetched only for rows that have an account. The shown rate is the VAT
			' amount divided by the goods value. For example, 20.00 / 100.00 = 0.2 shows as
			' "20.00%". A goods value of zero or less shows "n/a" instead of dividing.
			If txtVATAccount1.Text <> "" Then
				txtGoodsValue1.Text = Format(clsTaltavelLookups.GetGoodsValueAtRate(mdl, mstrDocumentNo, txtVATCode1.Text), "0.00")
				' The formatted text is converted back to a number, so the division uses values
				' rounded to two decimals.
				If CType(txtGoodsValue1.Text, Double) > 0 Then
					lblVATRate1.Text = Format( _
						(CType(txtVATAmount1.Text, Double) / CType(txtGoodsValue1.Text, Double)) _
						, "0.00%")
				Else
					lblVATRate1.Text = "n/a"
				End If
			End If

			If txtVATAccount2.Text <> "" Then
				txtGoodsValue2.Text = Format(clsTaltavelLookups.GetGoodsValueAtRate(mdl, mstrDocumentNo, txtVATCode2.Text), "0.00")
				If CType(txtGoodsValue2.Text, Double) > 0 Then
					lblVATRate2.Text = Format( _
						(CType(txtVATAmount2.Text, Double) / CType(txtGoodsValue2.Text, Double)) _
						, "0.00%")
				Else
					lblVATRate2.Text = "n/a"
				End If
			End If

			If txtVATAccount3.Text <> "" Then
				txtGoodsValue3.Text = Format(clsTaltavelLookups.GetGoodsValueAtRate(mdl, mstrDocumentNo, txtVATCode3.Text), "0.00")
				If CType(txtGoodsValue3.Text, Double) > 0 Then
					lblVATRate3.Text = Format( _
						(CType(txtVATAmount3.Text, Double) / CType(txtGoodsValue3.Text, Double)) _
						, "0.00%")
				Else
					lblVATRate3.Text = "n/a"
				End If
			End If


			' Puts the user on the rate lookup, the step that enables the update buttons.
			btnGetRate.Focus()

			blnOK = True

		Else

			MessageBox.Show("Could Not retrieve details for document " & mstrDocumentNo & ": " & vbNewLine & _
			 mcDoc.ErrorMessage, mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)

		End If

		' Load does not check this result.
		Return blnOK

	End Function

	Private Function SanityCheck() As Boolean

		Return True

	End Function




#End Region

#Region " Public Properties "
	''' <summary>
	''' Must be set before the form loads, since Load reads its connection string and company code.
	''' </summary>
	Public Property DatabaseLogon() As clsDatabaseLogon
		Get
			DatabaseLogon = mdl
		End Get
		Set(ByVal Value As clsDatabaseLogon)
			mdl = Value
		End Set
	End Property

	''' <summary>
	''' Names the HKCU key used by Load and FormClosing for window placement.
	''' </summary>
	Public WriteOnly Property MyRegistryKey() As String
		Set(ByVal Value As String)
			mstrMyRegistryKey = Value
		End Set
	End Property

	''' <summary>
	''' Identifies the document that Load reads; it also appears in every message.
	''' </summary>
	Public Property DocumentNo() As String
		Get
			DocumentNo = mstrDocumentNo
		End Get
		Set(ByVal Value As String)
			mstrDocumentNo = Value
		End Set
	End Property

	''' <summary>
	''' Only affects which VAT account btnGetRate looks up.
	''' </summary>
	Public WriteOnly Property DreamIsMELRETIX() As Boolean
		Set(ByVal Value As Boolean)
			mblnDreamIsMELRETIX = Value
		End Set
	End Property


#End Region

End Class
