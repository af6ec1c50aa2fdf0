<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmTransfer
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.chkNewQuotation = New System.Windows.Forms.CheckBox()
        Me.chkNewRevision = New System.Windows.Forms.CheckBox()
        Me.chkNewQuote = New System.Windows.Forms.CheckBox()
        Me.chkKeepCustomer = New System.Windows.Forms.CheckBox()
        Me.gbCurrency = New System.Windows.Forms.GroupBox()
        Me.cboCurrency = New System.Windows.Forms.ComboBox()
        Me.lblCurrency = New System.Windows.Forms.Label()
        Me.lblFXRate = New System.Windows.Forms.Label()
        Me.txtFXRate = New System.Windows.Forms.TextBox()
        Me.lblAreaConfirmation = New System.Windows.Forms.Label()
        Me.cboVATOverride = New System.Windows.Forms.ComboBox()
        Me.lblVATOverride = New System.Windows.Forms.Label()
        Me.chkRememberDate = New System.Windows.Forms.CheckBox()
        Me.lblItemsCommon = New System.Windows.Forms.Label()
        Me.chkSuggestCommon = New System.Windows.Forms.CheckBox()
        Me.btnAddRowCommon = New System.Windows.Forms.Button()
        Me.dgvPlanDetailCommon = New System.Windows.Forms.DataGridView()
        Me.pdCommonID = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pdCommonGenerated = New System.Windows.Forms.DataGridViewCheckBoxColumn()
        Me.pdCommonDelay = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.pdCommonWorkType = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.pdCommonSeq = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pdCommonQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pdCommonBoQQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pdCommonDoneQty = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.pdCommonCommon = New System.Windows.Forms.DataGridViewComboBoxColumn()
        Me.gbReportOptions = New System.Windows.Forms.GroupBox()
        Me.chkOverwriteReports = New System.Windows.Forms.CheckBox()
        Me.chkSaveReports = New System.Windows.Forms.CheckBox()
        Me.btnBrowse = New System.Windows.Forms.Button()
        Me.txtDefSaveLoc = New System.Windows.Forms.TextBox()
        Me.lblDefSaveLoc = New System.Windows.Forms.Label()
        Me.chkNewWB = New System.Windows.Forms.CheckBox()
        Me.gbStyle = New System.Windows.Forms.GroupBox()
        Me.nudDPsOnQty = New System.Windows.Forms.NumericUpDown()
        Me.lblDPsOnQty = New System.Windows.Forms.Label()
        Me.txtZoomLand = New System.Windows.Forms.TextBox()
        Me.txtZoomPort = New System.Windows.Forms.TextBox()
        Me.lblZoomLand = New System.Windows.Forms.Label()
        Me.lblZoomPort = New System.Windows.Forms.Label()
        Me.lblMSSS = New System.Windows.Forms.Label()
        Me.nudFontSize = New System.Windows.Forms.NumericUpDown()
        Me.cboFontFace = New System.Windows.Forms.ComboBox()
        Me.lblFontSize = New System.Windows.Forms.Label()
        Me.lblFontFace = New System.Windows.Forms.Label()
        Me.chkTextField16 = New System.Windows.Forms.CheckBox()
        Me.chkTextField12 = New System.Windows.Forms.CheckBox()
        Me.chkTextField8 = New System.Windows.Forms.CheckBox()
        Me.chkTextField4 = New System.Windows.Forms.CheckBox()
        Me.chkTextField15 = New System.Windows.Forms.CheckBox()
        Me.chkTextField11 = New System.Windows.Forms.CheckBox()
        Me.chkTextField7 = New System.Windows.Forms.CheckBox()
        Me.chkTextField3 = New System.Windows.Forms.CheckBox()
        Me.chkTextField14 = New System.Windows.Forms.CheckBox()
        Me.chkTextField10 = New System.Windows.Forms.CheckBox()
        Me.chkTextField6 = New System.Windows.Forms.CheckBox()
        Me.chkTextField2 = New System.Windows.Forms.CheckBox()
        Me.chkTextField13 = New System.Windows.Forms.CheckBox()
        Me.chkTextField9 = New System.Windows.Forms.CheckBox()
        Me.chkTextField5 = New System.Windows.Forms.CheckBox()
        Me.chkTextField1 = New System.Windows.Forms.CheckBox()
        Me.cboTextField16 = New System.Windows.Forms.ComboBox()
        Me.cboTextField12 = New System.Windows.Forms.ComboBox()
        Me.cboTextField8 = New System.Windows.Forms.ComboBox()
        Me.cboTextField4 = New System.Windows.Forms.ComboBox()
        Me.cboTextField15 = New System.Windows.Forms.ComboBox()
        Me.cboTextField11 = New System.Windows.Forms.ComboBox()
        Me.cboTextField7 = New System.Windows.Forms.ComboBox()
        Me.cboTextField3 = New System.Windows.Forms.ComboBox()
        Me.cboTextField14 = New System.Windows.Forms.ComboBox()
        Me.cboTextField10 = New System.Windows.Forms.ComboBox()
        Me.cboTextField6 = New System.Windows.Forms.ComboBox()
        Me.cboTextField2 = New System.Windows.Forms.ComboBox()
        Me.cboTextField13 = New System.Windows.Forms.ComboBox()
        Me.cboTextField9 = New System.Windows.Forms.ComboBox()
        Me.cboTextField5 = New System.Windows.Forms.ComboBox()
        Me.cboTextField1 = New System.Windows.Forms.ComboBox()
        Me.txtTextField16 = New System.Windows.Forms.TextBox()
        Me.txtTextField12 = New System.Windows.Forms.TextBox()
        Me.txtTextField8 = New System.Windows.Forms.TextBox()
        Me.txtTextField4 = New System.Windows.Forms.TextBox()
        Me.txtTextField15 = New System.Windows.Forms.TextBox()
        Me.txtTextField11 = New System.Windows.Forms.TextBox()
        Me.txtTextField7 = New System.Windows.Forms.TextBox()
        Me.txtTextField3 = New System.Windows.Forms.TextBox()
        Me.txtTextField14 = New System.Windows.Forms.TextBox()
        Me.txtTextField10 = New System.Windows.Forms.TextBox()
        Me.txtTextField6 = New System.Windows.Forms.TextBox()
        Me.txtTextField2 = New System.Windows.Forms.TextBox()
        Me.txtTextField13 = New System.Windows.Forms.TextBox()
        Me.txtTextField9 = New System.Windows.Forms.TextBox()
        Me.txtTextField5 = New System.Windows.Forms.TextBox()
        Me.txtTextField1 = New System.Windows.Forms.TextBox()
        Me.lblTextField16 = New System.Windows.Forms.Label()
        Me.lblTextField12 = New System.Windows.Forms.Label()
        Me.lblTextField8 = New System.Windows.Forms.Label()
        Me.lblTextField4 = New System.Windows.Forms.Label()
        Me.lblTextField15 = New System.Windows.Forms.Label()
        Me.lblTextField11 = New System.Windows.Forms.Label()
        Me.lblTextField7 = New System.Windows.Forms.Label()
        Me.lblTextField3 = New System.Windows.Forms.Label()
        Me.lblTextField14 = New System.Windows.Forms.Label()
        Me.lblTextField10 = New System.Windows.Forms.Label()
        Me.lblTextField6 = New System.Windows.Forms.Label()
        Me.lblTextField2 = New System.Windows.Forms.Label()
        Me.lblTextField13 = New System.Windows.Forms.Label()
        Me.lblTextField9 = New System.Windows.Forms.Label()
        Me.lblTextField5 = New System.Windows.Forms.Label()
        Me.lblTextField1 = New System.Windows.Forms.Label()
        Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
        Me.ComboBox1 = New System.Windows.Forms.ComboBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.gbCurrency.SuspendLayout()
        CType(Me.dgvPlanDetailCommon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbReportOptions.SuspendLayout()
        Me.gbStyle.SuspendLayout()
        CType(Me.nudDPsOnQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.nudFontSize, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'chkNewQuotation
        '
        Me.chkNewQuotation.AutoSize = True
        Me.chkNewQuotation.Location = New System.Drawing.Point(12, 12)
        Me.chkNewQuotation.Name = "chkNewQuotation"
        Me.chkNewQuotation.Size = New System.Drawing.Size(184, 17)
        Me.chkNewQuotation.TabIndex = 9
        Me.chkNewQuotation.Text = "Save as a new Quotation (COPY)"
        Me.chkNewQuotation.UseVisualStyleBackColor = True
        '
        'chkNewRevision
        '
        Me.chkNewRevision.AutoSize = True
        Me.chkNewRevision.Location = New System.Drawing.Point(12, 61)
        Me.chkNewRevision.Name = "chkNewRevision"
        Me.chkNewRevision.Size = New System.Drawing.Size(141, 17)
        Me.chkNewRevision.TabIndex = 10
        Me.chkNewRevision.Text = "Save as a new Revision"
        Me.chkNewRevision.UseVisualStyleBackColor = True
        '
        'chkNewQuote
        '
        Me.chkNewQuote.AutoSize = True
        Me.chkNewQuote.Location = New System.Drawing.Point(12, 84)
        Me.chkNewQuote.Name = "chkNewQuote"
        Me.chkNewQuote.Size = New System.Drawing.Size(145, 17)
        Me.chkNewQuote.TabIndex = 12
        Me.chkNewQuote.Text = "New quotation after save"
        Me.chkNewQuote.UseVisualStyleBackColor = True
        '
        'chkKeepCustomer
        '
        Me.chkKeepCustomer.AutoSize = True
        Me.chkKeepCustomer.Location = New System.Drawing.Point(12, 35)
        Me.chkKeepCustomer.Name = "chkKeepCustomer"
        Me.chkKeepCustomer.Size = New System.Drawing.Size(147, 17)
        Me.chkKeepCustomer.TabIndex = 11
        Me.chkKeepCustomer.Text = "Keep customer on screen"
        Me.chkKeepCustomer.UseVisualStyleBackColor = True
        '
        'gbCurrency
        '
        Me.gbCurrency.Controls.Add(Me.cboCurrency)
        Me.gbCurrency.Controls.Add(Me.lblCurrency)
        Me.gbCurrency.Controls.Add(Me.lblFXRate)
        Me.gbCurrency.Controls.Add(Me.txtFXRate)
        Me.gbCurrency.Controls.Add(Me.lblAreaConfirmation)
        Me.gbCurrency.Controls.Add(Me.cboVATOverride)
        Me.gbCurrency.Controls.Add(Me.lblVATOverride)
        Me.gbCurrency.Location = New System.Drawing.Point(12, 142)
        Me.gbCurrency.Name = "gbCurrency"
        Me.gbCurrency.Size = New System.Drawing.Size(345, 91)
        Me.gbCurrency.TabIndex = 14
        Me.gbCurrency.TabStop = False
        Me.gbCurrency.Text = "Currency and VAT"
        '
        'cboCurrency
        '
        Me.cboCurrency.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCurrency.FormattingEnabled = True
        Me.cboCurrency.Location = New System.Drawing.Point(84, 19)
        Me.cboCurrency.Name = "cboCurrency"
        Me.cboCurrency.Size = New System.Drawing.Size(127, 21)
        Me.cboCurrency.TabIndex = 0
        '
        'lblCurrency
        '
        Me.lblCurrency.AutoSize = True
        Me.lblCurrency.Location = New System.Drawing.Point(11, 25)
        Me.lblCurrency.Name = "lblCurrency"
        Me.lblCurrency.Size = New System.Drawing.Size(49, 13)
        Me.lblCurrency.TabIndex = 56
        Me.lblCurrency.Text = "Currency"
        '
        'lblFXRate
        '
        Me.lblFXRate.AutoSize = True
        Me.lblFXRate.Location = New System.Drawing.Point(218, 25)
        Me.lblFXRate.Name = "lblFXRate"
        Me.lblFXRate.Size = New System.Drawing.Size(41, 13)
        Me.lblFXRate.TabIndex = 57
        Me.lblFXRate.Text = "FX rate"
        '
        'txtFXRate
        '
        Me.txtFXRate.Location = New System.Drawing.Point(260, 19)
        Me.txtFXRate.Name = "txtFXRate"
        Me.txtFXRate.Size = New System.Drawing.Size(57, 20)
        Me.txtFXRate.TabIndex = 1
        Me.txtFXRate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblAreaConfirmation
        '
        Me.lblAreaConfirmation.AutoSize = True
        Me.lblAreaConfirmation.Location = New System.Drawing.Point(220, 52)
        Me.lblAreaConfirmation.Name = "lblAreaConfirmation"
        Me.lblAreaConfirmation.Size = New System.Drawing.Size(91, 13)
        Me.lblAreaConfirmation.TabIndex = 58
        Me.lblAreaConfirmation.Text = "Area = [unknown]"
        '
        'cboVATOverride
        '
        Me.cboVATOverride.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboVATOverride.FormattingEnabled = True
        Me.cboVATOverride.Location = New System.Drawing.Point(84, 46)
        Me.cboVATOverride.Name = "cboVATOverride"
        Me.cboVATOverride.Size = New System.Drawing.Size(127, 21)
        Me.cboVATOverride.TabIndex = 2
        '
        'lblVATOverride
        '
        Me.lblVATOverride.AutoSize = True
        Me.lblVATOverride.Location = New System.Drawing.Point(11, 52)
        Me.lblVATOverride.Name = "lblVATOverride"
        Me.lblVATOverride.Size = New System.Drawing.Size(71, 13)
        Me.lblVATOverride.TabIndex = 10
        Me.lblVATOverride.Text = "Override VAT"
        '
        'chkRememberDate
        '
        Me.chkRememberDate.AutoSize = True
        Me.chkRememberDate.Location = New System.Drawing.Point(43, 408)
        Me.chkRememberDate.Name = "chkRememberDate"
        Me.chkRememberDate.Size = New System.Drawing.Size(101, 17)
        Me.chkRememberDate.TabIndex = 17
        Me.chkRememberDate.Text = "Remember date"
        Me.chkRememberDate.UseVisualStyleBackColor = True
        '
        'lblItemsCommon
        '
        Me.lblItemsCommon.AutoSize = True
        Me.lblItemsCommon.Location = New System.Drawing.Point(168, 258)
        Me.lblItemsCommon.Name = "lblItemsCommon"
        Me.lblItemsCommon.Size = New System.Drawing.Size(308, 13)
        Me.lblItemsCommon.TabIndex = 21
        Me.lblItemsCommon.Text = "This tab shows items in the 'XXXX' group which are on the BoQ."
        '
        'chkSuggestCommon
        '
        Me.chkSuggestCommon.AutoSize = True
        Me.chkSuggestCommon.Location = New System.Drawing.Point(43, 483)
        Me.chkSuggestCommon.Name = "chkSuggestCommon"
        Me.chkSuggestCommon.Size = New System.Drawing.Size(105, 17)
        Me.chkSuggestCommon.TabIndex = 20
        Me.chkSuggestCommon.Text = "Suggest quantity"
        Me.chkSuggestCommon.UseVisualStyleBackColor = True
        '
        'btnAddRowCommon
        '
        Me.btnAddRowCommon.Location = New System.Drawing.Point(43, 454)
        Me.btnAddRowCommon.Name = "btnAddRowCommon"
        Me.btnAddRowCommon.Size = New System.Drawing.Size(75, 23)
        Me.btnAddRowCommon.TabIndex = 19
        Me.btnAddRowCommon.Text = "Add item"
        Me.btnAddRowCommon.UseVisualStyleBackColor = True
        '
        'dgvPlanDetailCommon
        '
        Me.dgvPlanDetailCommon.AllowUserToAddRows = False
        Me.dgvPlanDetailCommon.AllowUserToDeleteRows = False
        Me.dgvPlanDetailCommon.AllowUserToResizeRows = False
        Me.dgvPlanDetailCommon.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPlanDetailCommon.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.pdCommonID, Me.pdCommonGenerated, Me.pdCommonDelay, Me.pdCommonWorkType, Me.pdCommonSeq, Me.pdCommonQty, Me.pdCommonBoQQty, Me.pdCommonDoneQty, Me.pdCommonCommon})
        Me.dgvPlanDetailCommon.Location = New System.Drawing.Point(168, 276)
        Me.dgvPlanDetailCommon.MultiSelect = False
        Me.dgvPlanDetailCommon.Name = "dgvPlanDetailCommon"
        Me.dgvPlanDetailCommon.RowHeadersWidth = 12
        Me.dgvPlanDetailCommon.Size = New System.Drawing.Size(308, 318)
        Me.dgvPlanDetailCommon.TabIndex = 18
        '
        'pdCommonID
        '
        Me.pdCommonID.HeaderText = "ID"
        Me.pdCommonID.Name = "pdCommonID"
        Me.pdCommonID.ReadOnly = True
        '
        'pdCommonGenerated
        '
        Me.pdCommonGenerated.HeaderText = "Generated"
        Me.pdCommonGenerated.Name = "pdCommonGenerated"
        Me.pdCommonGenerated.ReadOnly = True
        '
        'pdCommonDelay
        '
        Me.pdCommonDelay.HeaderText = "Delay"
        Me.pdCommonDelay.Name = "pdCommonDelay"
        '
        'pdCommonWorkType
        '
        Me.pdCommonWorkType.HeaderText = "Work Type"
        Me.pdCommonWorkType.Name = "pdCommonWorkType"
        '
        'pdCommonSeq
        '
        Me.pdCommonSeq.HeaderText = "Seq"
        Me.pdCommonSeq.MaxInputLength = 3
        Me.pdCommonSeq.Name = "pdCommonSeq"
        Me.pdCommonSeq.ReadOnly = True
        Me.pdCommonSeq.Width = 30
        '
        'pdCommonQty
        '
        Me.pdCommonQty.HeaderText = "Qty"
        Me.pdCommonQty.Name = "pdCommonQty"
        '
        'pdCommonBoQQty
        '
        Me.pdCommonBoQQty.HeaderText = "BoQ"
        Me.pdCommonBoQQty.Name = "pdCommonBoQQty"
        Me.pdCommonBoQQty.ReadOnly = True
        '
        'pdCommonDoneQty
        '
        Me.pdCommonDoneQty.HeaderText = "Done"
        Me.pdCommonDoneQty.Name = "pdCommonDoneQty"
        Me.pdCommonDoneQty.ReadOnly = True
        '
        'pdCommonCommon
        '
        Me.pdCommonCommon.HeaderText = "Common"
        Me.pdCommonCommon.Name = "pdCommonCommon"
        '
        'gbReportOptions
        '
        Me.gbReportOptions.Controls.Add(Me.chkOverwriteReports)
        Me.gbReportOptions.Controls.Add(Me.chkSaveReports)
        Me.gbReportOptions.Controls.Add(Me.btnBrowse)
        Me.gbReportOptions.Controls.Add(Me.txtDefSaveLoc)
        Me.gbReportOptions.Controls.Add(Me.lblDefSaveLoc)
        Me.gbReportOptions.Controls.Add(Me.chkNewWB)
        Me.gbReportOptions.Location = New System.Drawing.Point(368, 1)
        Me.gbReportOptions.Name = "gbReportOptions"
        Me.gbReportOptions.Size = New System.Drawing.Size(446, 112)
        Me.gbReportOptions.TabIndex = 22
        Me.gbReportOptions.TabStop = False
        Me.gbReportOptions.Text = "Report options"
        '
        'chkOverwriteReports
        '
        Me.chkOverwriteReports.AutoSize = True
        Me.chkOverwriteReports.Location = New System.Drawing.Point(112, 43)
        Me.chkOverwriteReports.Name = "chkOverwriteReports"
        Me.chkOverwriteReports.Size = New System.Drawing.Size(242, 17)
        Me.chkOverwriteReports.TabIndex = 2
        Me.chkOverwriteReports.Text = "Overwrite report tabs (i.e. don't add date/time)"
        Me.chkOverwriteReports.UseVisualStyleBackColor = True
        '
        'chkSaveReports
        '
        Me.chkSaveReports.AutoSize = True
        Me.chkSaveReports.Location = New System.Drawing.Point(12, 43)
        Me.chkSaveReports.Name = "chkSaveReports"
        Me.chkSaveReports.Size = New System.Drawing.Size(86, 17)
        Me.chkSaveReports.TabIndex = 1
        Me.chkSaveReports.Text = "Save reports"
        Me.chkSaveReports.UseVisualStyleBackColor = True
        '
        'btnBrowse
        '
        Me.btnBrowse.Location = New System.Drawing.Point(388, 81)
        Me.btnBrowse.Name = "btnBrowse"
        Me.btnBrowse.Size = New System.Drawing.Size(51, 23)
        Me.btnBrowse.TabIndex = 4
        Me.btnBrowse.Text = "..."
        Me.btnBrowse.UseVisualStyleBackColor = True
        '
        'txtDefSaveLoc
        '
        Me.txtDefSaveLoc.Location = New System.Drawing.Point(12, 83)
        Me.txtDefSaveLoc.Name = "txtDefSaveLoc"
        Me.txtDefSaveLoc.Size = New System.Drawing.Size(370, 20)
        Me.txtDefSaveLoc.TabIndex = 3
        '
        'lblDefSaveLoc
        '
        Me.lblDefSaveLoc.AutoSize = True
        Me.lblDefSaveLoc.Location = New System.Drawing.Point(9, 67)
        Me.lblDefSaveLoc.Name = "lblDefSaveLoc"
        Me.lblDefSaveLoc.Size = New System.Drawing.Size(335, 13)
        Me.lblDefSaveLoc.TabIndex = 0
        Me.lblDefSaveLoc.Text = "If saving reports, use this folder (or leave blank to use My Documents)"
        '
        'chkNewWB
        '
        Me.chkNewWB.AutoSize = True
        Me.chkNewWB.Location = New System.Drawing.Point(12, 20)
        Me.chkNewWB.Name = "chkNewWB"
        Me.chkNewWB.Size = New System.Drawing.Size(152, 17)
        Me.chkNewWB.TabIndex = 0
        Me.chkNewWB.Text = "Always use new workbook"
        Me.chkNewWB.UseVisualStyleBackColor = True
        '
        'gbStyle
        '
        Me.gbStyle.Controls.Add(Me.nudDPsOnQty)
        Me.gbStyle.Controls.Add(Me.lblDPsOnQty)
        Me.gbStyle.Controls.Add(Me.txtZoomLand)
        Me.gbStyle.Controls.Add(Me.txtZoomPort)
        Me.gbStyle.Controls.Add(Me.lblZoomLand)
        Me.gbStyle.Controls.Add(Me.lblZoomPort)
        Me.gbStyle.Controls.Add(Me.lblMSSS)
        Me.gbStyle.Controls.Add(Me.nudFontSize)
        Me.gbStyle.Controls.Add(Me.cboFontFace)
        Me.gbStyle.Controls.Add(Me.lblFontSize)
        Me.gbStyle.Controls.Add(Me.lblFontFace)
        Me.gbStyle.Location = New System.Drawing.Point(368, 119)
        Me.gbStyle.Name = "gbStyle"
        Me.gbStyle.Size = New System.Drawing.Size(446, 129)
        Me.gbStyle.TabIndex = 23
        Me.gbStyle.TabStop = False
        Me.gbStyle.Text = "Style"
        '
        'nudDPsOnQty
        '
        Me.nudDPsOnQty.Location = New System.Drawing.Point(160, 99)
        Me.nudDPsOnQty.Maximum = New Decimal(New Integer() {4, 0, 0, 0})
        Me.nudDPsOnQty.Name = "nudDPsOnQty"
        Me.nudDPsOnQty.Size = New System.Drawing.Size(41, 20)
        Me.nudDPsOnQty.TabIndex = 4
        '
        'lblDPsOnQty
        '
        Me.lblDPsOnQty.AutoSize = True
        Me.lblDPsOnQty.Location = New System.Drawing.Point(12, 101)
        Me.lblDPsOnQty.Name = "lblDPsOnQty"
        Me.lblDPsOnQty.Size = New System.Drawing.Size(142, 13)
        Me.lblDPsOnQty.TabIndex = 6
        Me.lblDPsOnQty.Text = "Decimal places on quantities"
        '
        'txtZoomLand
        '
        Me.txtZoomLand.Location = New System.Drawing.Point(248, 70)
        Me.txtZoomLand.Name = "txtZoomLand"
        Me.txtZoomLand.Size = New System.Drawing.Size(44, 20)
        Me.txtZoomLand.TabIndex = 3
        '
        'txtZoomPort
        '
        Me.txtZoomPort.Location = New System.Drawing.Point(100, 70)
        Me.txtZoomPort.Name = "txtZoomPort"
        Me.txtZoomPort.Size = New System.Drawing.Size(44, 20)
        Me.txtZoomPort.TabIndex = 2
        '
        'lblZoomLand
        '
        Me.lblZoomLand.AutoSize = True
        Me.lblZoomLand.Location = New System.Drawing.Point(150, 73)
        Me.lblZoomLand.Name = "lblZoomLand"
        Me.lblZoomLand.Size = New System.Drawing.Size(92, 13)
        Me.lblZoomLand.TabIndex = 5
        Me.lblZoomLand.Text = "Zoom (landscape)"
        '
        'lblZoomPort
        '
        Me.lblZoomPort.AutoSize = True
        Me.lblZoomPort.Location = New System.Drawing.Point(12, 73)
        Me.lblZoomPort.Name = "lblZoomPort"
        Me.lblZoomPort.Size = New System.Drawing.Size(75, 13)
        Me.lblZoomPort.TabIndex = 5
        Me.lblZoomPort.Text = "Zoom (portrait)"
        '
        'lblMSSS
        '
        Me.lblMSSS.AutoSize = True
        Me.lblMSSS.Location = New System.Drawing.Point(150, 46)
        Me.lblMSSS.Name = "lblMSSS"
        Me.lblMSSS.Size = New System.Drawing.Size(263, 13)
        Me.lblMSSS.TabIndex = 3
        Me.lblMSSS.Text = "Selecting 8 or 13 will use 8.5 or 13.5 for MS Sans Serif"
        '
        'nudFontSize
        '
        Me.nudFontSize.Location = New System.Drawing.Point(100, 44)
        Me.nudFontSize.Maximum = New Decimal(New Integer() {16, 0, 0, 0})
        Me.nudFontSize.Minimum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.nudFontSize.Name = "nudFontSize"
        Me.nudFontSize.Size = New System.Drawing.Size(44, 20)
        Me.nudFontSize.TabIndex = 1
        Me.nudFontSize.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'cboFontFace
        '
        Me.cboFontFace.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboFontFace.FormattingEnabled = True
        Me.cboFontFace.Location = New System.Drawing.Point(100, 17)
        Me.cboFontFace.Name = "cboFontFace"
        Me.cboFontFace.Size = New System.Drawing.Size(121, 21)
        Me.cboFontFace.TabIndex = 0
        '
        'lblFontSize
        '
        Me.lblFontSize.AutoSize = True
        Me.lblFontSize.Location = New System.Drawing.Point(12, 46)
        Me.lblFontSize.Name = "lblFontSize"
        Me.lblFontSize.Size = New System.Drawing.Size(51, 13)
        Me.lblFontSize.TabIndex = 0
        Me.lblFontSize.Text = "Font Size"
        '
        'lblFontFace
        '
        Me.lblFontFace.AutoSize = True
        Me.lblFontFace.Location = New System.Drawing.Point(12, 20)
        Me.lblFontFace.Name = "lblFontFace"
        Me.lblFontFace.Size = New System.Drawing.Size(74, 13)
        Me.lblFontFace.TabIndex = 0
        Me.lblFontFace.Text = "Standard Font"
        '
        'chkTextField16
        '
        Me.chkTextField16.AutoSize = True
        Me.chkTextField16.Location = New System.Drawing.Point(682, 673)
        Me.chkTextField16.Name = "chkTextField16"
        Me.chkTextField16.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField16.TabIndex = 109
        Me.chkTextField16.Text = "Tick = Yes"
        Me.chkTextField16.UseVisualStyleBackColor = True
        '
        'chkTextField12
        '
        Me.chkTextField12.AutoSize = True
        Me.chkTextField12.Location = New System.Drawing.Point(682, 585)
        Me.chkTextField12.Name = "chkTextField12"
        Me.chkTextField12.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField12.TabIndex = 97
        Me.chkTextField12.Text = "Tick = Yes"
        Me.chkTextField12.UseVisualStyleBackColor = True
        '
        'chkTextField8
        '
        Me.chkTextField8.AutoSize = True
        Me.chkTextField8.Location = New System.Drawing.Point(682, 497)
        Me.chkTextField8.Name = "chkTextField8"
        Me.chkTextField8.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField8.TabIndex = 85
        Me.chkTextField8.Text = "Tick = Yes"
        Me.chkTextField8.UseVisualStyleBackColor = True
        '
        'chkTextField4
        '
        Me.chkTextField4.AutoSize = True
        Me.chkTextField4.Location = New System.Drawing.Point(682, 409)
        Me.chkTextField4.Name = "chkTextField4"
        Me.chkTextField4.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField4.TabIndex = 73
        Me.chkTextField4.Text = "Tick = Yes"
        Me.chkTextField4.UseVisualStyleBackColor = True
        '
        'chkTextField15
        '
        Me.chkTextField15.AutoSize = True
        Me.chkTextField15.Location = New System.Drawing.Point(682, 651)
        Me.chkTextField15.Name = "chkTextField15"
        Me.chkTextField15.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField15.TabIndex = 106
        Me.chkTextField15.Text = "Tick = Yes"
        Me.chkTextField15.UseVisualStyleBackColor = True
        '
        'chkTextField11
        '
        Me.chkTextField11.AutoSize = True
        Me.chkTextField11.Location = New System.Drawing.Point(682, 563)
        Me.chkTextField11.Name = "chkTextField11"
        Me.chkTextField11.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField11.TabIndex = 94
        Me.chkTextField11.Text = "Tick = Yes"
        Me.chkTextField11.UseVisualStyleBackColor = True
        '
        'chkTextField7
        '
        Me.chkTextField7.AutoSize = True
        Me.chkTextField7.Location = New System.Drawing.Point(682, 475)
        Me.chkTextField7.Name = "chkTextField7"
        Me.chkTextField7.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField7.TabIndex = 82
        Me.chkTextField7.Text = "Tick = Yes"
        Me.chkTextField7.UseVisualStyleBackColor = True
        '
        'chkTextField3
        '
        Me.chkTextField3.AutoSize = True
        Me.chkTextField3.Location = New System.Drawing.Point(682, 387)
        Me.chkTextField3.Name = "chkTextField3"
        Me.chkTextField3.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField3.TabIndex = 70
        Me.chkTextField3.Text = "Tick = Yes"
        Me.chkTextField3.UseVisualStyleBackColor = True
        '
        'chkTextField14
        '
        Me.chkTextField14.AutoSize = True
        Me.chkTextField14.Location = New System.Drawing.Point(682, 629)
        Me.chkTextField14.Name = "chkTextField14"
        Me.chkTextField14.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField14.TabIndex = 103
        Me.chkTextField14.Text = "Tick = Yes"
        Me.chkTextField14.UseVisualStyleBackColor = True
        '
        'chkTextField10
        '
        Me.chkTextField10.AutoSize = True
        Me.chkTextField10.Location = New System.Drawing.Point(682, 541)
        Me.chkTextField10.Name = "chkTextField10"
        Me.chkTextField10.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField10.TabIndex = 91
        Me.chkTextField10.Text = "Tick = Yes"
        Me.chkTextField10.UseVisualStyleBackColor = True
        '
        'chkTextField6
        '
        Me.chkTextField6.AutoSize = True
        Me.chkTextField6.Location = New System.Drawing.Point(682, 453)
        Me.chkTextField6.Name = "chkTextField6"
        Me.chkTextField6.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField6.TabIndex = 79
        Me.chkTextField6.Text = "Tick = Yes"
        Me.chkTextField6.UseVisualStyleBackColor = True
        '
        'chkTextField2
        '
        Me.chkTextField2.AutoSize = True
        Me.chkTextField2.Location = New System.Drawing.Point(682, 365)
        Me.chkTextField2.Name = "chkTextField2"
        Me.chkTextField2.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField2.TabIndex = 67
        Me.chkTextField2.Text = "Tick = Yes"
        Me.chkTextField2.UseVisualStyleBackColor = True
        '
        'chkTextField13
        '
        Me.chkTextField13.AutoSize = True
        Me.chkTextField13.Location = New System.Drawing.Point(682, 607)
        Me.chkTextField13.Name = "chkTextField13"
        Me.chkTextField13.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField13.TabIndex = 100
        Me.chkTextField13.Text = "Tick = Yes"
        Me.chkTextField13.UseVisualStyleBackColor = True
        '
        'chkTextField9
        '
        Me.chkTextField9.AutoSize = True
        Me.chkTextField9.Location = New System.Drawing.Point(682, 519)
        Me.chkTextField9.Name = "chkTextField9"
        Me.chkTextField9.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField9.TabIndex = 88
        Me.chkTextField9.Text = "Tick = Yes"
        Me.chkTextField9.UseVisualStyleBackColor = True
        '
        'chkTextField5
        '
        Me.chkTextField5.AutoSize = True
        Me.chkTextField5.Location = New System.Drawing.Point(682, 431)
        Me.chkTextField5.Name = "chkTextField5"
        Me.chkTextField5.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField5.TabIndex = 76
        Me.chkTextField5.Text = "Tick = Yes"
        Me.chkTextField5.UseVisualStyleBackColor = True
        '
        'chkTextField1
        '
        Me.chkTextField1.AutoSize = True
        Me.chkTextField1.Location = New System.Drawing.Point(682, 343)
        Me.chkTextField1.Name = "chkTextField1"
        Me.chkTextField1.Size = New System.Drawing.Size(77, 17)
        Me.chkTextField1.TabIndex = 49
        Me.chkTextField1.Text = "Tick = Yes"
        Me.chkTextField1.UseVisualStyleBackColor = True
        '
        'cboTextField16
        '
        Me.cboTextField16.FormattingEnabled = True
        Me.cboTextField16.Location = New System.Drawing.Point(898, 671)
        Me.cboTextField16.Name = "cboTextField16"
        Me.cboTextField16.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField16.TabIndex = 111
        '
        'cboTextField12
        '
        Me.cboTextField12.FormattingEnabled = True
        Me.cboTextField12.Location = New System.Drawing.Point(898, 583)
        Me.cboTextField12.Name = "cboTextField12"
        Me.cboTextField12.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField12.TabIndex = 99
        '
        'cboTextField8
        '
        Me.cboTextField8.FormattingEnabled = True
        Me.cboTextField8.Location = New System.Drawing.Point(898, 495)
        Me.cboTextField8.Name = "cboTextField8"
        Me.cboTextField8.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField8.TabIndex = 87
        '
        'cboTextField4
        '
        Me.cboTextField4.FormattingEnabled = True
        Me.cboTextField4.Location = New System.Drawing.Point(898, 407)
        Me.cboTextField4.Name = "cboTextField4"
        Me.cboTextField4.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField4.TabIndex = 75
        '
        'cboTextField15
        '
        Me.cboTextField15.FormattingEnabled = True
        Me.cboTextField15.Location = New System.Drawing.Point(898, 649)
        Me.cboTextField15.Name = "cboTextField15"
        Me.cboTextField15.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField15.TabIndex = 108
        '
        'cboTextField11
        '
        Me.cboTextField11.FormattingEnabled = True
        Me.cboTextField11.Location = New System.Drawing.Point(898, 561)
        Me.cboTextField11.Name = "cboTextField11"
        Me.cboTextField11.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField11.TabIndex = 96
        '
        'cboTextField7
        '
        Me.cboTextField7.FormattingEnabled = True
        Me.cboTextField7.Location = New System.Drawing.Point(898, 473)
        Me.cboTextField7.Name = "cboTextField7"
        Me.cboTextField7.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField7.TabIndex = 84
        '
        'cboTextField3
        '
        Me.cboTextField3.FormattingEnabled = True
        Me.cboTextField3.Location = New System.Drawing.Point(898, 385)
        Me.cboTextField3.Name = "cboTextField3"
        Me.cboTextField3.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField3.TabIndex = 72
        '
        'cboTextField14
        '
        Me.cboTextField14.FormattingEnabled = True
        Me.cboTextField14.Location = New System.Drawing.Point(898, 627)
        Me.cboTextField14.Name = "cboTextField14"
        Me.cboTextField14.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField14.TabIndex = 105
        '
        'cboTextField10
        '
        Me.cboTextField10.FormattingEnabled = True
        Me.cboTextField10.Location = New System.Drawing.Point(898, 539)
        Me.cboTextField10.Name = "cboTextField10"
        Me.cboTextField10.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField10.TabIndex = 93
        '
        'cboTextField6
        '
        Me.cboTextField6.FormattingEnabled = True
        Me.cboTextField6.Location = New System.Drawing.Point(898, 451)
        Me.cboTextField6.Name = "cboTextField6"
        Me.cboTextField6.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField6.TabIndex = 81
        '
        'cboTextField2
        '
        Me.cboTextField2.FormattingEnabled = True
        Me.cboTextField2.Location = New System.Drawing.Point(898, 363)
        Me.cboTextField2.Name = "cboTextField2"
        Me.cboTextField2.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField2.TabIndex = 69
        '
        'cboTextField13
        '
        Me.cboTextField13.FormattingEnabled = True
        Me.cboTextField13.Location = New System.Drawing.Point(898, 605)
        Me.cboTextField13.Name = "cboTextField13"
        Me.cboTextField13.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField13.TabIndex = 102
        '
        'cboTextField9
        '
        Me.cboTextField9.FormattingEnabled = True
        Me.cboTextField9.Location = New System.Drawing.Point(898, 517)
        Me.cboTextField9.Name = "cboTextField9"
        Me.cboTextField9.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField9.TabIndex = 90
        '
        'cboTextField5
        '
        Me.cboTextField5.FormattingEnabled = True
        Me.cboTextField5.Location = New System.Drawing.Point(898, 429)
        Me.cboTextField5.Name = "cboTextField5"
        Me.cboTextField5.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField5.TabIndex = 78
        '
        'cboTextField1
        '
        Me.cboTextField1.FormattingEnabled = True
        Me.cboTextField1.Location = New System.Drawing.Point(898, 341)
        Me.cboTextField1.Name = "cboTextField1"
        Me.cboTextField1.Size = New System.Drawing.Size(121, 21)
        Me.cboTextField1.TabIndex = 66
        '
        'txtTextField16
        '
        Me.txtTextField16.Location = New System.Drawing.Point(779, 671)
        Me.txtTextField16.Name = "txtTextField16"
        Me.txtTextField16.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField16.TabIndex = 110
        '
        'txtTextField12
        '
        Me.txtTextField12.Location = New System.Drawing.Point(779, 583)
        Me.txtTextField12.Name = "txtTextField12"
        Me.txtTextField12.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField12.TabIndex = 98
        '
        'txtTextField8
        '
        Me.txtTextField8.Location = New System.Drawing.Point(779, 495)
        Me.txtTextField8.Name = "txtTextField8"
        Me.txtTextField8.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField8.TabIndex = 86
        '
        'txtTextField4
        '
        Me.txtTextField4.Location = New System.Drawing.Point(779, 407)
        Me.txtTextField4.Name = "txtTextField4"
        Me.txtTextField4.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField4.TabIndex = 74
        '
        'txtTextField15
        '
        Me.txtTextField15.Location = New System.Drawing.Point(779, 649)
        Me.txtTextField15.Name = "txtTextField15"
        Me.txtTextField15.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField15.TabIndex = 107
        '
        'txtTextField11
        '
        Me.txtTextField11.Location = New System.Drawing.Point(779, 561)
        Me.txtTextField11.Name = "txtTextField11"
        Me.txtTextField11.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField11.TabIndex = 95
        '
        'txtTextField7
        '
        Me.txtTextField7.Location = New System.Drawing.Point(779, 473)
        Me.txtTextField7.Name = "txtTextField7"
        Me.txtTextField7.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField7.TabIndex = 83
        '
        'txtTextField3
        '
        Me.txtTextField3.Location = New System.Drawing.Point(779, 385)
        Me.txtTextField3.Name = "txtTextField3"
        Me.txtTextField3.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField3.TabIndex = 71
        '
        'txtTextField14
        '
        Me.txtTextField14.Location = New System.Drawing.Point(779, 627)
        Me.txtTextField14.Name = "txtTextField14"
        Me.txtTextField14.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField14.TabIndex = 104
        '
        'txtTextField10
        '
        Me.txtTextField10.Location = New System.Drawing.Point(779, 539)
        Me.txtTextField10.Name = "txtTextField10"
        Me.txtTextField10.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField10.TabIndex = 92
        '
        'txtTextField6
        '
        Me.txtTextField6.Location = New System.Drawing.Point(779, 451)
        Me.txtTextField6.Name = "txtTextField6"
        Me.txtTextField6.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField6.TabIndex = 80
        '
        'txtTextField2
        '
        Me.txtTextField2.Location = New System.Drawing.Point(779, 363)
        Me.txtTextField2.Name = "txtTextField2"
        Me.txtTextField2.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField2.TabIndex = 68
        '
        'txtTextField13
        '
        Me.txtTextField13.Location = New System.Drawing.Point(779, 605)
        Me.txtTextField13.Name = "txtTextField13"
        Me.txtTextField13.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField13.TabIndex = 101
        '
        'txtTextField9
        '
        Me.txtTextField9.Location = New System.Drawing.Point(779, 517)
        Me.txtTextField9.Name = "txtTextField9"
        Me.txtTextField9.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField9.TabIndex = 89
        '
        'txtTextField5
        '
        Me.txtTextField5.Location = New System.Drawing.Point(779, 429)
        Me.txtTextField5.Name = "txtTextField5"
        Me.txtTextField5.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField5.TabIndex = 77
        '
        'txtTextField1
        '
        Me.txtTextField1.Location = New System.Drawing.Point(779, 341)
        Me.txtTextField1.Name = "txtTextField1"
        Me.txtTextField1.Size = New System.Drawing.Size(100, 20)
        Me.txtTextField1.TabIndex = 65
        '
        'lblTextField16
        '
        Me.lblTextField16.AutoSize = True
        Me.lblTextField16.Location = New System.Drawing.Point(613, 674)
        Me.lblTextField16.Name = "lblTextField16"
        Me.lblTextField16.Size = New System.Drawing.Size(68, 13)
        Me.lblTextField16.TabIndex = 50
        Me.lblTextField16.Text = "Text Field 16"
        '
        'lblTextField12
        '
        Me.lblTextField12.AutoSize = True
        Me.lblTextField12.Location = New System.Drawing.Point(613, 586)
        Me.lblTextField12.Name = "lblTextField12"
        Me.lblTextField12.Size = New System.Drawing.Size(68, 13)
        Me.lblTextField12.TabIndex = 51
        Me.lblTextField12.Text = "Text Field 12"
        '
        'lblTextField8
        '
        Me.lblTextField8.AutoSize = True
        Me.lblTextField8.Location = New System.Drawing.Point(613, 498)
        Me.lblTextField8.Name = "lblTextField8"
        Me.lblTextField8.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField8.TabIndex = 52
        Me.lblTextField8.Text = "Text Field 8"
        '
        'lblTextField4
        '
        Me.lblTextField4.AutoSize = True
        Me.lblTextField4.Location = New System.Drawing.Point(613, 410)
        Me.lblTextField4.Name = "lblTextField4"
        Me.lblTextField4.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField4.TabIndex = 53
        Me.lblTextField4.Text = "Text Field 4"
        '
        'lblTextField15
        '
        Me.lblTextField15.AutoSize = True
        Me.lblTextField15.Location = New System.Drawing.Point(613, 652)
        Me.lblTextField15.Name = "lblTextField15"
        Me.lblTextField15.Size = New System.Drawing.Size(68, 13)
        Me.lblTextField15.TabIndex = 54
        Me.lblTextField15.Text = "Text Field 15"
        '
        'lblTextField11
        '
        Me.lblTextField11.AutoSize = True
        Me.lblTextField11.Location = New System.Drawing.Point(613, 564)
        Me.lblTextField11.Name = "lblTextField11"
        Me.lblTextField11.Size = New System.Drawing.Size(68, 13)
        Me.lblTextField11.TabIndex = 55
        Me.lblTextField11.Text = "Text Field 11"
        '
        'lblTextField7
        '
        Me.lblTextField7.AutoSize = True
        Me.lblTextField7.Location = New System.Drawing.Point(613, 476)
        Me.lblTextField7.Name = "lblTextField7"
        Me.lblTextField7.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField7.TabIndex = 56
        Me.lblTextField7.Text = "Text Field 7"
        '
        'lblTextField3
        '
        Me.lblTextField3.AutoSize = True
        Me.lblTextField3.Location = New System.Drawing.Point(613, 388)
        Me.lblTextField3.Name = "lblTextField3"
        Me.lblTextField3.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField3.TabIndex = 57
        Me.lblTextField3.Text = "Text Field 3"
        '
        'lblTextField14
        '
        Me.lblTextField14.AutoSize = True
        Me.lblTextField14.Location = New System.Drawing.Point(613, 630)
        Me.lblTextField14.Name = "lblTextField14"
        Me.lblTextField14.Size = New System.Drawing.Size(68, 13)
        Me.lblTextField14.TabIndex = 58
        Me.lblTextField14.Text = "Text Field 14"
        '
        'lblTextField10
        '
        Me.lblTextField10.AutoSize = True
        Me.lblTextField10.Location = New System.Drawing.Point(613, 542)
        Me.lblTextField10.Name = "lblTextField10"
        Me.lblTextField10.Size = New System.Drawing.Size(68, 13)
        Me.lblTextField10.TabIndex = 59
        Me.lblTextField10.Text = "Text Field 10"
        '
        'lblTextField6
        '
        Me.lblTextField6.AutoSize = True
        Me.lblTextField6.Location = New System.Drawing.Point(613, 454)
        Me.lblTextField6.Name = "lblTextField6"
        Me.lblTextField6.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField6.TabIndex = 60
        Me.lblTextField6.Text = "Text Field 6"
        '
        'lblTextField2
        '
        Me.lblTextField2.AutoSize = True
        Me.lblTextField2.Location = New System.Drawing.Point(613, 366)
        Me.lblTextField2.Name = "lblTextField2"
        Me.lblTextField2.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField2.TabIndex = 61
        Me.lblTextField2.Text = "Text Field 2"
        '
        'lblTextField13
        '
        Me.lblTextField13.AutoSize = True
        Me.lblTextField13.Location = New System.Drawing.Point(613, 608)
        Me.lblTextField13.Name = "lblTextField13"
        Me.lblTextField13.Size = New System.Drawing.Size(68, 13)
        Me.lblTextField13.TabIndex = 62
        Me.lblTextField13.Text = "Text Field 13"
        '
        'lblTextField9
        '
        Me.lblTextField9.AutoSize = True
        Me.lblTextField9.Location = New System.Drawing.Point(613, 520)
        Me.lblTextField9.Name = "lblTextField9"
        Me.lblTextField9.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField9.TabIndex = 63
        Me.lblTextField9.Text = "Text Field 9"
        '
        'lblTextField5
        '
        Me.lblTextField5.AutoSize = True
        Me.lblTextField5.Location = New System.Drawing.Point(613, 432)
        Me.lblTextField5.Name = "lblTextField5"
        Me.lblTextField5.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField5.TabIndex = 64
        Me.lblTextField5.Text = "Text Field 5"
        '
        'lblTextField1
        '
        Me.lblTextField1.AutoSize = True
        Me.lblTextField1.Location = New System.Drawing.Point(613, 344)
        Me.lblTextField1.Name = "lblTextField1"
        Me.lblTextField1.Size = New System.Drawing.Size(62, 13)
        Me.lblTextField1.TabIndex = 48
        Me.lblTextField1.Text = "Text Field 1"
        '
        'NumericUpDown1
        '
        Me.NumericUpDown1.Location = New System.Drawing.Point(132, 651)
        Me.NumericUpDown1.Maximum = New Decimal(New Integer() {16, 0, 0, 0})
        Me.NumericUpDown1.Minimum = New Decimal(New Integer() {8, 0, 0, 0})
        Me.NumericUpDown1.Name = "NumericUpDown1"
        Me.NumericUpDown1.Size = New System.Drawing.Size(44, 20)
        Me.NumericUpDown1.TabIndex = 115
        Me.NumericUpDown1.Value = New Decimal(New Integer() {8, 0, 0, 0})
        '
        'ComboBox1
        '
        Me.ComboBox1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox1.FormattingEnabled = True
        Me.ComboBox1.Location = New System.Drawing.Point(132, 624)
        Me.ComboBox1.Name = "ComboBox1"
        Me.ComboBox1.Size = New System.Drawing.Size(121, 21)
        Me.ComboBox1.TabIndex = 112
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(44, 653)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(51, 13)
        Me.Label1.TabIndex = 113
        Me.Label1.Text = "Font Size"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(44, 627)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(74, 13)
        Me.Label2.TabIndex = 114
        Me.Label2.Text = "Standard Font"
        '
        'frmTransfer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1171, 743)
        Me.Controls.Add(Me.NumericUpDown1)
        Me.Controls.Add(Me.ComboBox1)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.chkTextField16)
        Me.Controls.Add(Me.chkTextField12)
        Me.Controls.Add(Me.chkTextField8)
        Me.Controls.Add(Me.chkTextField4)
        Me.Controls.Add(Me.chkTextField15)
        Me.Controls.Add(Me.chkTextField11)
        Me.Controls.Add(Me.chkTextField7)
        Me.Controls.Add(Me.chkTextField3)
        Me.Controls.Add(Me.chkTextField14)
        Me.Controls.Add(Me.chkTextField10)
        Me.Controls.Add(Me.chkTextField6)
        Me.Controls.Add(Me.chkTextField2)
        Me.Controls.Add(Me.chkTextField13)
        Me.Controls.Add(Me.chkTextField9)
        Me.Controls.Add(Me.chkTextField5)
        Me.Controls.Add(Me.chkTextField1)
        Me.Controls.Add(Me.cboTextField16)
        Me.Controls.Add(Me.cboTextField12)
        Me.Controls.Add(Me.cboTextField8)
        Me.Controls.Add(Me.cboTextField4)
        Me.Controls.Add(Me.cboTextField15)
        Me.Controls.Add(Me.cboTextField11)
        Me.Controls.Add(Me.cboTextField7)
        Me.Controls.Add(Me.cboTextField3)
        Me.Controls.Add(Me.cboTextField14)
        Me.Controls.Add(Me.cboTextField10)
        Me.Controls.Add(Me.cboTextField6)
        Me.Controls.Add(Me.cboTextField2)
        Me.Controls.Add(Me.cboTextField13)
        Me.Controls.Add(Me.cboTextField9)
        Me.Controls.Add(Me.cboTextField5)
        Me.Controls.Add(Me.cboTextField1)
        Me.Controls.Add(Me.txtTextField16)
        Me.Controls.Add(Me.txtTextField12)
        Me.Controls.Add(Me.txtTextField8)
        Me.Controls.Add(Me.txtTextField4)
        Me.Controls.Add(Me.txtTextField15)
        Me.Controls.Add(Me.txtTextField11)
        Me.Controls.Add(Me.txtTextField7)
        Me.Controls.Add(Me.txtTextField3)
        Me.Controls.Add(Me.txtTextField14)
        Me.Controls.Add(Me.txtTextField10)
        Me.Controls.Add(Me.txtTextField6)
        Me.Controls.Add(Me.txtTextField2)
        Me.Controls.Add(Me.txtTextField13)
        Me.Controls.Add(Me.txtTextField9)
        Me.Controls.Add(Me.txtTextField5)
        Me.Controls.Add(Me.txtTextField1)
        Me.Controls.Add(Me.lblTextField16)
        Me.Controls.Add(Me.lblTextField12)
        Me.Controls.Add(Me.lblTextField8)
        Me.Controls.Add(Me.lblTextField4)
        Me.Controls.Add(Me.lblTextField15)
        Me.Controls.Add(Me.lblTextField11)
        Me.Controls.Add(Me.lblTextField7)
        Me.Controls.Add(Me.lblTextField3)
        Me.Controls.Add(Me.lblTextField14)
        Me.Controls.Add(Me.lblTextField10)
        Me.Controls.Add(Me.lblTextField6)
        Me.Controls.Add(Me.lblTextField2)
        Me.Controls.Add(Me.lblTextField13)
        Me.Controls.Add(Me.lblTextField9)
        Me.Controls.Add(Me.lblTextField5)
        Me.Controls.Add(Me.lblTextField1)
        Me.Controls.Add(Me.gbReportOptions)
        Me.Controls.Add(Me.gbStyle)
        Me.Controls.Add(Me.lblItemsCommon)
        Me.Controls.Add(Me.chkSuggestCommon)
        Me.Controls.Add(Me.btnAddRowCommon)
        Me.Controls.Add(Me.dgvPlanDetailCommon)
        Me.Controls.Add(Me.chkRememberDate)
        Me.Controls.Add(Me.gbCurrency)
        Me.Controls.Add(Me.chkNewQuotation)
        Me.Controls.Add(Me.chkNewRevision)
        Me.Controls.Add(Me.chkNewQuote)
        Me.Controls.Add(Me.chkKeepCustomer)
        Me.Name = "frmTransfer"
        Me.Text = "frmTransfer"
        Me.gbCurrency.ResumeLayout(False)
        Me.gbCurrency.PerformLayout()
        CType(Me.dgvPlanDetailCommon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbReportOptions.ResumeLayout(False)
        Me.gbReportOptions.PerformLayout()
        Me.gbStyle.ResumeLayout(False)
        Me.gbStyle.PerformLayout()
        CType(Me.nudDPsOnQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.nudFontSize, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkNewQuotation As System.Windows.Forms.CheckBox
    Friend WithEvents chkNewRevision As System.Windows.Forms.CheckBox
    Friend WithEvents chkNewQuote As System.Windows.Forms.CheckBox
    Friend WithEvents chkKeepCustomer As System.Windows.Forms.CheckBox
    Friend WithEvents gbCurrency As System.Windows.Forms.GroupBox
    Friend WithEvents cboCurrency As System.Windows.Forms.ComboBox
    Friend WithEvents lblCurrency As System.Windows.Forms.Label
    Friend WithEvents lblFXRate As System.Windows.Forms.Label
    Friend WithEvents txtFXRate As System.Windows.Forms.TextBox
    Friend WithEvents lblAreaConfirmation As System.Windows.Forms.Label
    Friend WithEvents cboVATOverride As System.Windows.Forms.ComboBox
    Friend WithEvents lblVATOverride As System.Windows.Forms.Label
    Friend WithEvents chkRememberDate As System.Windows.Forms.CheckBox
    Friend WithEvents lblItemsCommon As System.Windows.Forms.Label
    Friend WithEvents chkSuggestCommon As System.Windows.Forms.CheckBox
    Friend WithEvents btnAddRowCommon As System.Windows.Forms.Button
    Friend WithEvents dgvPlanDetailCommon As System.Windows.Forms.DataGridView
    Friend WithEvents pdCommonID As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pdCommonGenerated As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents pdCommonDelay As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents pdCommonWorkType As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents pdCommonSeq As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pdCommonQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pdCommonBoQQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pdCommonDoneQty As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents pdCommonCommon As System.Windows.Forms.DataGridViewComboBoxColumn
    Friend WithEvents gbReportOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkOverwriteReports As System.Windows.Forms.CheckBox
    Friend WithEvents chkSaveReports As System.Windows.Forms.CheckBox
    Friend WithEvents btnBrowse As System.Windows.Forms.Button
    Friend WithEvents txtDefSaveLoc As System.Windows.Forms.TextBox
    Friend WithEvents lblDefSaveLoc As System.Windows.Forms.Label
    Friend WithEvents chkNewWB As System.Windows.Forms.CheckBox
    Friend WithEvents gbStyle As System.Windows.Forms.GroupBox
    Friend WithEvents nudDPsOnQty As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblDPsOnQty As System.Windows.Forms.Label
    Friend WithEvents txtZoomLand As System.Windows.Forms.TextBox
    Friend WithEvents txtZoomPort As System.Windows.Forms.TextBox
    Friend WithEvents lblZoomLand As System.Windows.Forms.Label
    Friend WithEvents lblZoomPort As System.Windows.Forms.Label
    Friend WithEvents lblMSSS As System.Windows.Forms.Label
    Friend WithEvents nudFontSize As System.Windows.Forms.NumericUpDown
    Friend WithEvents cboFontFace As System.Windows.Forms.ComboBox
    Friend WithEvents lblFontSize As System.Windows.Forms.Label
    Friend WithEvents lblFontFace As System.Windows.Forms.Label
    Friend WithEvents chkTextField16 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField12 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField8 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField4 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField15 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField11 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField7 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField3 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField14 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField10 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField6 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField2 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField13 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField9 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField5 As System.Windows.Forms.CheckBox
    Friend WithEvents chkTextField1 As System.Windows.Forms.CheckBox
    Friend WithEvents cboTextField16 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField12 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField8 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField4 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField15 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField11 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField7 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField3 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField14 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField10 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField6 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField2 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField13 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField9 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField5 As System.Windows.Forms.ComboBox
    Friend WithEvents cboTextField1 As System.Windows.Forms.ComboBox
    Friend WithEvents txtTextField16 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField12 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField8 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField4 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField15 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField11 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField7 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField3 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField14 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField10 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField6 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField2 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField13 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField9 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField5 As System.Windows.Forms.TextBox
    Friend WithEvents txtTextField1 As System.Windows.Forms.TextBox
    Friend WithEvents lblTextField16 As System.Windows.Forms.Label
    Friend WithEvents lblTextField12 As System.Windows.Forms.Label
    Friend WithEvents lblTextField8 As System.Windows.Forms.Label
    Friend WithEvents lblTextField4 As System.Windows.Forms.Label
    Friend WithEvents lblTextField15 As System.Windows.Forms.Label
    Friend WithEvents lblTextField11 As System.Windows.Forms.Label
    Friend WithEvents lblTextField7 As System.Windows.Forms.Label
    Friend WithEvents lblTextField3 As System.Windows.Forms.Label
    Friend WithEvents lblTextField14 As System.Windows.Forms.Label
    Friend WithEvents lblTextField10 As System.Windows.Forms.Label
    Friend WithEvents lblTextField6 As System.Windows.Forms.Label
    Friend WithEvents lblTextField2 As System.Windows.Forms.Label
    Friend WithEvents lblTextField13 As System.Windows.Forms.Label
    Friend WithEvents lblTextField9 As System.Windows.Forms.Label
    Friend WithEvents lblTextField5 As System.Windows.Forms.Label
    Friend WithEvents lblTextField1 As System.Windows.Forms.Label
    Friend WithEvents NumericUpDown1 As System.Windows.Forms.NumericUpDown
    Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
End Class
