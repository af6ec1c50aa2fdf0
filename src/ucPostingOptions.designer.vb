<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucPostingOptions
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.chkAllowClosedPeriods = New System.Windows.Forms.CheckBox()
        Me.gbDefaultsDream = New System.Windows.Forms.GroupBox()
        Me.chkSuppressLists = New System.Windows.Forms.CheckBox()
        Me.chkSuppressWarnings = New System.Windows.Forms.CheckBox()
        Me.chkDateFormat = New System.Windows.Forms.CheckBox()
        Me.chkCurrenciesEntered = New System.Windows.Forms.CheckBox()
        Me.chkSuppressDiscounts = New System.Windows.Forms.CheckBox()
        Me.chkL1PAnyValidDate = New System.Windows.Forms.CheckBox()
        Me.chkAllowBeforePeriodStart = New System.Windows.Forms.CheckBox()
        Me.chkAllowAfterPeriodEnd = New System.Windows.Forms.CheckBox()
        Me.chkAllowAfterToday = New System.Windows.Forms.CheckBox()
        Me.chkAllowBeforeOldDays = New System.Windows.Forms.CheckBox()
        Me.chkAllowAnyDate = New System.Windows.Forms.CheckBox()
        Me.chkSuppressXrefs = New System.Windows.Forms.CheckBox()
        Me.gbOptionsDream = New System.Windows.Forms.GroupBox()
        Me.chkPostDueDate = New System.Windows.Forms.CheckBox()
        Me.gbOptionsMELRETIX = New System.Windows.Forms.GroupBox()
        Me.rbRevFromTaltavelLogic = New System.Windows.Forms.RadioButton()
        Me.rbRevFromDocType = New System.Windows.Forms.RadioButton()
        Me.chkPostToFutureAllowed = New System.Windows.Forms.CheckBox()
        Me.chkPostXRefs = New System.Windows.Forms.CheckBox()
        Me.lblReversal = New System.Windows.Forms.Label()
        Me.chkIgnoreTaxDates = New System.Windows.Forms.CheckBox()
        Me.gbOptionsDreamOnly = New System.Windows.Forms.GroupBox()
        Me.chkSummaryPosting = New System.Windows.Forms.CheckBox()
        Me.gbUserFields = New System.Windows.Forms.GroupBox()
        Me.chkPostRefs123 = New System.Windows.Forms.CheckBox()
        Me.chkPostUFsToHeader = New System.Windows.Forms.CheckBox()
        Me.chkFailOnMissingMandatoryDAFs = New System.Windows.Forms.CheckBox()
        Me.lblDocCurrencySource = New System.Windows.Forms.Label()
        Me.rbDCSSetCurrency = New System.Windows.Forms.RadioButton()
        Me.rbDCSDocType = New System.Windows.Forms.RadioButton()
        Me.gbOptionsAdvanced = New System.Windows.Forms.GroupBox()
        Me.nudSLLines = New System.Windows.Forms.NumericUpDown()
        Me.txtAlternativeAccount = New System.Windows.Forms.TextBox()
        Me.lblSLLines = New System.Windows.Forms.Label()
        Me.lblAlternativeAccount = New System.Windows.Forms.Label()
        Me.txtAlternativeNominal = New System.Windows.Forms.TextBox()
        Me.lblAlternativeNominal = New System.Windows.Forms.Label()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.lblDevelopment = New System.Windows.Forms.Label()
        Me.gbDefaultsMELRETIX = New System.Windows.Forms.GroupBox()
        Me.chkComputeCurrencies = New System.Windows.Forms.CheckBox()
        Me.rbDCSNone = New System.Windows.Forms.RadioButton()
        Me.gbOptionsCommon = New System.Windows.Forms.GroupBox()
        Me.gbDefaultsDream.SuspendLayout()
        Me.gbOptionsDream.SuspendLayout()
        Me.gbOptionsMELRETIX.SuspendLayout()
        Me.gbOptionsDreamOnly.SuspendLayout()
        Me.gbUserFields.SuspendLayout()
        Me.gbOptionsAdvanced.SuspendLayout()
        CType(Me.nudSLLines, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbDefaultsMELRETIX.SuspendLayout()
        Me.gbOptionsCommon.SuspendLayout()
        Me.SuspendLayout()
        '
        'chkAllowClosedPeriods
        '
        Me.chkAllowClosedPeriods.AutoSize = True
        Me.chkAllowClosedPeriods.Location = New System.Drawing.Point(12, 135)
        Me.chkAllowClosedPeriods.Name = "chkAllowClosedPeriods"
        Me.chkAllowClosedPeriods.Size = New System.Drawing.Size(122, 17)
        Me.chkAllowClosedPeriods.TabIndex = 5
        Me.chkAllowClosedPeriods.Text = "Allow closed periods"
        Me.chkAllowClosedPeriods.UseVisualStyleBackColor = True
        '
        'gbDefaultsDream
        '
        Me.gbDefaultsDream.Controls.Add(Me.chkSuppressLists)
        Me.gbDefaultsDream.Controls.Add(Me.chkSuppressWarnings)
        Me.gbDefaultsDream.Controls.Add(Me.chkDateFormat)
        Me.gbDefaultsDream.Controls.Add(Me.chkCurrenciesEntered)
        Me.gbDefaultsDream.Controls.Add(Me.chkSuppressDiscounts)
        Me.gbDefaultsDream.Controls.Add(Me.chkL1PAnyValidDate)
        Me.gbDefaultsDream.Location = New System.Drawing.Point(183, 73)
        Me.gbDefaultsDream.Name = "gbDefaultsDream"
        Me.gbDefaultsDream.Size = New System.Drawing.Size(184, 211)
        Me.gbDefaultsDream.TabIndex = 4
        Me.gbDefaultsDream.TabStop = False
        Me.gbDefaultsDream.Text = "System defaults for Dream"
        '
        'chkSuppressLists
        '
        Me.chkSuppressLists.AutoSize = True
        Me.chkSuppressLists.Location = New System.Drawing.Point(12, 89)
        Me.chkSuppressLists.Name = "chkSuppressLists"
        Me.chkSuppressLists.Size = New System.Drawing.Size(90, 17)
        Me.chkSuppressLists.TabIndex = 3
        Me.chkSuppressLists.Text = "Suppress lists"
        Me.chkSuppressLists.UseVisualStyleBackColor = True
        '
        'chkSuppressWarnings
        '
        Me.chkSuppressWarnings.AutoSize = True
        Me.chkSuppressWarnings.Location = New System.Drawing.Point(12, 66)
        Me.chkSuppressWarnings.Name = "chkSuppressWarnings"
        Me.chkSuppressWarnings.Size = New System.Drawing.Size(115, 17)
        Me.chkSuppressWarnings.TabIndex = 2
        Me.chkSuppressWarnings.Text = "Suppress warnings"
        Me.chkSuppressWarnings.UseVisualStyleBackColor = True
        '
        'chkDateFormat
        '
        Me.chkDateFormat.AutoSize = True
        Me.chkDateFormat.Location = New System.Drawing.Point(12, 112)
        Me.chkDateFormat.Name = "chkDateFormat"
        Me.chkDateFormat.Size = New System.Drawing.Size(81, 17)
        Me.chkDateFormat.TabIndex = 4
        Me.chkDateFormat.Text = "Date format"
        Me.chkDateFormat.UseVisualStyleBackColor = True
        '
        'chkCurrenciesEntered
        '
        Me.chkCurrenciesEntered.AutoSize = True
        Me.chkCurrenciesEntered.Location = New System.Drawing.Point(12, 20)
        Me.chkCurrenciesEntered.Name = "chkCurrenciesEntered"
        Me.chkCurrenciesEntered.Size = New System.Drawing.Size(115, 17)
        Me.chkCurrenciesEntered.TabIndex = 0
        Me.chkCurrenciesEntered.Text = "Currencies entered"
        Me.chkCurrenciesEntered.UseVisualStyleBackColor = True
        '
        'chkSuppressDiscounts
        '
        Me.chkSuppressDiscounts.AutoSize = True
        Me.chkSuppressDiscounts.Location = New System.Drawing.Point(12, 43)
        Me.chkSuppressDiscounts.Name = "chkSuppressDiscounts"
        Me.chkSuppressDiscounts.Size = New System.Drawing.Size(118, 17)
        Me.chkSuppressDiscounts.TabIndex = 1
        Me.chkSuppressDiscounts.Text = "Suppress discounts"
        Me.chkSuppressDiscounts.UseVisualStyleBackColor = True
        '
        'chkL1PAnyValidDate
        '
        Me.chkL1PAnyValidDate.AutoSize = True
        Me.chkL1PAnyValidDate.Location = New System.Drawing.Point(12, 133)
        Me.chkL1PAnyValidDate.Name = "chkL1PAnyValidDate"
        Me.chkL1PAnyValidDate.Size = New System.Drawing.Size(168, 17)
        Me.chkL1PAnyValidDate.TabIndex = 5
        Me.chkL1PAnyValidDate.Text = "Line 1 period to any valid date"
        Me.chkL1PAnyValidDate.UseVisualStyleBackColor = True
        '
        'chkAllowBeforePeriodStart
        '
        Me.chkAllowBeforePeriodStart.AutoSize = True
        Me.chkAllowBeforePeriodStart.Location = New System.Drawing.Point(12, 20)
        Me.chkAllowBeforePeriodStart.Name = "chkAllowBeforePeriodStart"
        Me.chkAllowBeforePeriodStart.Size = New System.Drawing.Size(139, 17)
        Me.chkAllowBeforePeriodStart.TabIndex = 0
        Me.chkAllowBeforePeriodStart.Text = "Allow before period start"
        Me.chkAllowBeforePeriodStart.UseVisualStyleBackColor = True
        '
        'chkAllowAfterPeriodEnd
        '
        Me.chkAllowAfterPeriodEnd.AutoSize = True
        Me.chkAllowAfterPeriodEnd.Location = New System.Drawing.Point(12, 43)
        Me.chkAllowAfterPeriodEnd.Name = "chkAllowAfterPeriodEnd"
        Me.chkAllowAfterPeriodEnd.Size = New System.Drawing.Size(128, 17)
        Me.chkAllowAfterPeriodEnd.TabIndex = 1
        Me.chkAllowAfterPeriodEnd.Text = "Allow after period end"
        Me.chkAllowAfterPeriodEnd.UseVisualStyleBackColor = True
        '
        'chkAllowAfterToday
        '
        Me.chkAllowAfterToday.AutoSize = True
        Me.chkAllowAfterToday.Location = New System.Drawing.Point(12, 66)
        Me.chkAllowAfterToday.Name = "chkAllowAfterToday"
        Me.chkAllowAfterToday.Size = New System.Drawing.Size(104, 17)
        Me.chkAllowAfterToday.TabIndex = 2
        Me.chkAllowAfterToday.Text = "Allow after today"
        Me.chkAllowAfterToday.UseVisualStyleBackColor = True
        '
        'chkAllowBeforeOldDays
        '
        Me.chkAllowBeforeOldDays.AutoSize = True
        Me.chkAllowBeforeOldDays.Location = New System.Drawing.Point(12, 89)
        Me.chkAllowBeforeOldDays.Name = "chkAllowBeforeOldDays"
        Me.chkAllowBeforeOldDays.Size = New System.Drawing.Size(130, 17)
        Me.chkAllowBeforeOldDays.TabIndex = 3
        Me.chkAllowBeforeOldDays.Text = "Allow before 'old days'"
        Me.chkAllowBeforeOldDays.UseVisualStyleBackColor = True
        '
        'chkAllowAnyDate
        '
        Me.chkAllowAnyDate.AutoSize = True
        Me.chkAllowAnyDate.Location = New System.Drawing.Point(12, 20)
        Me.chkAllowAnyDate.Name = "chkAllowAnyDate"
        Me.chkAllowAnyDate.Size = New System.Drawing.Size(95, 17)
        Me.chkAllowAnyDate.TabIndex = 0
        Me.chkAllowAnyDate.Text = "Allow any date"
        Me.chkAllowAnyDate.UseVisualStyleBackColor = True
        '
        'chkSuppressXrefs
        '
        Me.chkSuppressXrefs.AutoSize = True
        Me.chkSuppressXrefs.Location = New System.Drawing.Point(12, 43)
        Me.chkSuppressXrefs.Name = "chkSuppressXrefs"
        Me.chkSuppressXrefs.Size = New System.Drawing.Size(151, 17)
        Me.chkSuppressXrefs.TabIndex = 1
        Me.chkSuppressXrefs.Text = "Suppress cross references"
        Me.chkSuppressXrefs.UseVisualStyleBackColor = True
        '
        'gbOptionsDream
        '
        Me.gbOptionsDream.Controls.Add(Me.chkPostDueDate)
        Me.gbOptionsDream.Controls.Add(Me.chkAllowAnyDate)
        Me.gbOptionsDream.Controls.Add(Me.chkSuppressXrefs)
        Me.gbOptionsDream.Location = New System.Drawing.Point(11, 189)
        Me.gbOptionsDream.Name = "gbOptionsDream"
        Me.gbOptionsDream.Size = New System.Drawing.Size(169, 95)
        Me.gbOptionsDream.TabIndex = 1
        Me.gbOptionsDream.TabStop = False
        Me.gbOptionsDream.Text = "Dream options (saved)"
        '
        'chkPostDueDate
        '
        Me.chkPostDueDate.AutoSize = True
        Me.chkPostDueDate.Location = New System.Drawing.Point(12, 66)
        Me.chkPostDueDate.Name = "chkPostDueDate"
        Me.chkPostDueDate.Size = New System.Drawing.Size(92, 17)
        Me.chkPostDueDate.TabIndex = 2
        Me.chkPostDueDate.Text = "Post due date"
        Me.chkPostDueDate.UseVisualStyleBackColor = True
        '
        'gbOptionsMELRETIX
        '
        Me.gbOptionsMELRETIX.Controls.Add(Me.rbRevFromTaltavelLogic)
        Me.gbOptionsMELRETIX.Controls.Add(Me.rbRevFromDocType)
        Me.gbOptionsMELRETIX.Controls.Add(Me.chkPostToFutureAllowed)
        Me.gbOptionsMELRETIX.Controls.Add(Me.chkPostXRefs)
        Me.gbOptionsMELRETIX.Controls.Add(Me.lblReversal)
        Me.gbOptionsMELRETIX.Location = New System.Drawing.Point(377, 21)
        Me.gbOptionsMELRETIX.Name = "gbOptionsMELRETIX"
        Me.gbOptionsMELRETIX.Size = New System.Drawing.Size(213, 135)
        Me.gbOptionsMELRETIX.TabIndex = 5
        Me.gbOptionsMELRETIX.TabStop = False
        Me.gbOptionsMELRETIX.Text = "MELRETIX-only options (saved)"
        '
        'rbRevFromTaltavelLogic
        '
        Me.rbRevFromTaltavelLogic.AutoSize = True
        Me.rbRevFromTaltavelLogic.Location = New System.Drawing.Point(37, 111)
        Me.rbRevFromTaltavelLogic.Name = "rbRevFromTaltavelLogic"
        Me.rbRevFromTaltavelLogic.Size = New System.Drawing.Size(156, 17)
        Me.rbRevFromTaltavelLogic.TabIndex = 3
        Me.rbRevFromTaltavelLogic.TabStop = True
        Me.rbRevFromTaltavelLogic.Text = "Reversal from Taltavel logic"
        Me.rbRevFromTaltavelLogic.UseVisualStyleBackColor = True
        '
        'rbRevFromDocType
        '
        Me.rbRevFromDocType.AutoSize = True
        Me.rbRevFromDocType.Location = New System.Drawing.Point(37, 89)
        Me.rbRevFromDocType.Name = "rbRevFromDocType"
        Me.rbRevFromDocType.Size = New System.Drawing.Size(131, 17)
        Me.rbRevFromDocType.TabIndex = 2
        Me.rbRevFromDocType.TabStop = True
        Me.rbRevFromDocType.Text = "Reversal from doctype"
        Me.rbRevFromDocType.UseVisualStyleBackColor = True
        '
        'chkPostToFutureAllowed
        '
        Me.chkPostToFutureAllowed.AutoSize = True
        Me.chkPostToFutureAllowed.Location = New System.Drawing.Point(12, 43)
        Me.chkPostToFutureAllowed.Name = "chkPostToFutureAllowed"
        Me.chkPostToFutureAllowed.Size = New System.Drawing.Size(128, 17)
        Me.chkPostToFutureAllowed.TabIndex = 1
        Me.chkPostToFutureAllowed.Text = "Post to future allowed"
        Me.chkPostToFutureAllowed.UseVisualStyleBackColor = True
        '
        'chkPostXRefs
        '
        Me.chkPostXRefs.AutoSize = True
        Me.chkPostXRefs.Location = New System.Drawing.Point(12, 20)
        Me.chkPostXRefs.Name = "chkPostXRefs"
        Me.chkPostXRefs.Size = New System.Drawing.Size(128, 17)
        Me.chkPostXRefs.TabIndex = 0
        Me.chkPostXRefs.Text = "Post cross references"
        Me.chkPostXRefs.UseVisualStyleBackColor = True
        '
        'lblReversal
        '
        Me.lblReversal.AutoSize = True
        Me.lblReversal.Location = New System.Drawing.Point(34, 68)
        Me.lblReversal.Name = "lblReversal"
        Me.lblReversal.Size = New System.Drawing.Size(113, 13)
        Me.lblReversal.TabIndex = 11
        Me.lblReversal.Text = "Journal reveresal from:"
        '
        'chkIgnoreTaxDates
        '
        Me.chkIgnoreTaxDates.AutoSize = True
        Me.chkIgnoreTaxDates.Location = New System.Drawing.Point(12, 112)
        Me.chkIgnoreTaxDates.Name = "chkIgnoreTaxDates"
        Me.chkIgnoreTaxDates.Size = New System.Drawing.Size(102, 17)
        Me.chkIgnoreTaxDates.TabIndex = 4
        Me.chkIgnoreTaxDates.Text = "Ignore tax dates"
        Me.chkIgnoreTaxDates.UseVisualStyleBackColor = True
        '
        'gbOptionsDreamOnly
        '
        Me.gbOptionsDreamOnly.Controls.Add(Me.chkSummaryPosting)
        Me.gbOptionsDreamOnly.Location = New System.Drawing.Point(183, 21)
        Me.gbOptionsDreamOnly.Name = "gbOptionsDreamOnly"
        Me.gbOptionsDreamOnly.Size = New System.Drawing.Size(184, 46)
        Me.gbOptionsDreamOnly.TabIndex = 3
        Me.gbOptionsDreamOnly.TabStop = False
        Me.gbOptionsDreamOnly.Text = "Dream-only options"
        '
        'chkSummaryPosting
        '
        Me.chkSummaryPosting.AutoSize = True
        Me.chkSummaryPosting.Location = New System.Drawing.Point(12, 20)
        Me.chkSummaryPosting.Name = "chkSummaryPosting"
        Me.chkSummaryPosting.Size = New System.Drawing.Size(106, 17)
        Me.chkSummaryPosting.TabIndex = 0
        Me.chkSummaryPosting.Text = "Summary posting"
        Me.chkSummaryPosting.UseVisualStyleBackColor = True
        '
        'gbUserFields
        '
        Me.gbUserFields.Controls.Add(Me.chkPostRefs123)
        Me.gbUserFields.Controls.Add(Me.chkPostUFsToHeader)
        Me.gbUserFields.Location = New System.Drawing.Point(11, 290)
        Me.gbUserFields.Name = "gbUserFields"
        Me.gbUserFields.Size = New System.Drawing.Size(356, 69)
        Me.gbUserFields.TabIndex = 2
        Me.gbUserFields.TabStop = False
        Me.gbUserFields.Text = "User fields"
        '
        'chkPostRefs123
        '
        Me.chkPostRefs123.AutoSize = True
        Me.chkPostRefs123.Location = New System.Drawing.Point(12, 20)
        Me.chkPostRefs123.Name = "chkPostRefs123"
        Me.chkPostRefs123.Size = New System.Drawing.Size(130, 17)
        Me.chkPostRefs123.TabIndex = 0
        Me.chkPostRefs123.Text = "Post references 1 to 3"
        Me.chkPostRefs123.UseVisualStyleBackColor = True
        '
        'chkPostUFsToHeader
        '
        Me.chkPostUFsToHeader.AutoSize = True
        Me.chkPostUFsToHeader.Location = New System.Drawing.Point(12, 45)
        Me.chkPostUFsToHeader.Name = "chkPostUFsToHeader"
        Me.chkPostUFsToHeader.Size = New System.Drawing.Size(235, 17)
        Me.chkPostUFsToHeader.TabIndex = 1
        Me.chkPostUFsToHeader.Text = "Post to document (not ledger line) - MELRETIX only"
        Me.chkPostUFsToHeader.UseVisualStyleBackColor = True
        '
        'chkFailOnMissingMandatoryDAFs
        '
        Me.chkFailOnMissingMandatoryDAFs.AutoSize = True
        Me.chkFailOnMissingMandatoryDAFs.Location = New System.Drawing.Point(12, 19)
        Me.chkFailOnMissingMandatoryDAFs.Name = "chkFailOnMissingMandatoryDAFs"
        Me.chkFailOnMissingMandatoryDAFs.Size = New System.Drawing.Size(175, 17)
        Me.chkFailOnMissingMandatoryDAFs.TabIndex = 0
        Me.chkFailOnMissingMandatoryDAFs.Text = "Fail on missing mandatory DAFs"
        Me.chkFailOnMissingMandatoryDAFs.UseVisualStyleBackColor = True
        '
        'lblDocCurrencySource
        '
        Me.lblDocCurrencySource.AutoSize = True
        Me.lblDocCurrencySource.Location = New System.Drawing.Point(33, 68)
        Me.lblDocCurrencySource.Name = "lblDocCurrencySource"
        Me.lblDocCurrencySource.Size = New System.Drawing.Size(135, 13)
        Me.lblDocCurrencySource.TabIndex = 11
        Me.lblDocCurrencySource.Text = "Document currency source"
        '
        'rbDCSSetCurrency
        '
        Me.rbDCSSetCurrency.AutoSize = True
        Me.rbDCSSetCurrency.Location = New System.Drawing.Point(42, 89)
        Me.rbDCSSetCurrency.Name = "rbDCSSetCurrency"
        Me.rbDCSSetCurrency.Size = New System.Drawing.Size(85, 17)
        Me.rbDCSSetCurrency.TabIndex = 2
        Me.rbDCSSetCurrency.TabStop = True
        Me.rbDCSSetCurrency.Text = "Set currency"
        Me.rbDCSSetCurrency.UseVisualStyleBackColor = True
        '
        'rbDCSDocType
        '
        Me.rbDCSDocType.AutoSize = True
        Me.rbDCSDocType.Location = New System.Drawing.Point(42, 112)
        Me.rbDCSDocType.Name = "rbDCSDocType"
        Me.rbDCSDocType.Size = New System.Drawing.Size(97, 17)
        Me.rbDCSDocType.TabIndex = 3
        Me.rbDCSDocType.TabStop = True
        Me.rbDCSDocType.Text = "Document type"
        Me.rbDCSDocType.UseVisualStyleBackColor = True
        '
        'gbOptionsAdvanced
        '
        Me.gbOptionsAdvanced.Controls.Add(Me.nudSLLines)
        Me.gbOptionsAdvanced.Controls.Add(Me.txtAlternativeAccount)
        Me.gbOptionsAdvanced.Controls.Add(Me.lblSLLines)
        Me.gbOptionsAdvanced.Controls.Add(Me.lblAlternativeAccount)
        Me.gbOptionsAdvanced.Controls.Add(Me.txtAlternativeNominal)
        Me.gbOptionsAdvanced.Controls.Add(Me.lblAlternativeNominal)
        Me.gbOptionsAdvanced.Location = New System.Drawing.Point(377, 329)
        Me.gbOptionsAdvanced.Name = "gbOptionsAdvanced"
        Me.gbOptionsAdvanced.Size = New System.Drawing.Size(213, 102)
        Me.gbOptionsAdvanced.TabIndex = 7
        Me.gbOptionsAdvanced.TabStop = False
        Me.gbOptionsAdvanced.Text = "Advanced options"
        '
        'nudSLLines
        '
        Me.nudSLLines.Location = New System.Drawing.Point(143, 73)
        Me.nudSLLines.Maximum = New Decimal(New Integer() {12, 0, 0, 0})
        Me.nudSLLines.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
        Me.nudSLLines.Name = "nudSLLines"
        Me.nudSLLines.Size = New System.Drawing.Size(44, 20)
        Me.nudSLLines.TabIndex = 2
        Me.nudSLLines.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'txtAlternativeAccount
        '
        Me.txtAlternativeAccount.Location = New System.Drawing.Point(114, 43)
        Me.txtAlternativeAccount.Name = "txtAlternativeAccount"
        Me.txtAlternativeAccount.Size = New System.Drawing.Size(73, 20)
        Me.txtAlternativeAccount.TabIndex = 1
        '
        'lblSLLines
        '
        Me.lblSLLines.AutoSize = True
        Me.lblSLLines.Location = New System.Drawing.Point(12, 75)
        Me.lblSLLines.Name = "lblSLLines"
        Me.lblSLLines.Size = New System.Drawing.Size(130, 13)
        Me.lblSLLines.TabIndex = 0
        Me.lblSLLines.Text = "Split into no of ledger lines"
        '
        'lblAlternativeAccount
        '
        Me.lblAlternativeAccount.AutoSize = True
        Me.lblAlternativeAccount.Location = New System.Drawing.Point(12, 46)
        Me.lblAlternativeAccount.Name = "lblAlternativeAccount"
        Me.lblAlternativeAccount.Size = New System.Drawing.Size(99, 13)
        Me.lblAlternativeAccount.TabIndex = 0
        Me.lblAlternativeAccount.Text = "Alternative account"
        '
        'txtAlternativeNominal
        '
        Me.txtAlternativeNominal.Location = New System.Drawing.Point(114, 17)
        Me.txtAlternativeNominal.Name = "txtAlternativeNominal"
        Me.txtAlternativeNominal.Size = New System.Drawing.Size(73, 20)
        Me.txtAlternativeNominal.TabIndex = 0
        '
        'lblAlternativeNominal
        '
        Me.lblAlternativeNominal.AutoSize = True
        Me.lblAlternativeNominal.Location = New System.Drawing.Point(12, 20)
        Me.lblAlternativeNominal.Name = "lblAlternativeNominal"
        Me.lblAlternativeNominal.Size = New System.Drawing.Size(96, 13)
        Me.lblAlternativeNominal.TabIndex = 0
        Me.lblAlternativeNominal.Text = "Alternative nominal"
        '
        'lblHint
        '
        Me.lblHint.AutoSize = True
        Me.lblHint.Location = New System.Drawing.Point(3, 3)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(346, 13)
        Me.lblHint.TabIndex = 13
        Me.lblHint.Text = "You are advised to post with all defaults as set unless advised otherwise"
        '
        'lblDevelopment
        '
        Me.lblDevelopment.Location = New System.Drawing.Point(8, 393)
        Me.lblDevelopment.Name = "lblDevelopment"
        Me.lblDevelopment.Size = New System.Drawing.Size(359, 38)
        Me.lblDevelopment.TabIndex = 14
        Me.lblDevelopment.Text = "Other options under development include: how to post EU VAT, old sales or purchase" & _
    " documents..."
        '
        'gbDefaultsMELRETIX
        '
        Me.gbDefaultsMELRETIX.Controls.Add(Me.chkComputeCurrencies)
        Me.gbDefaultsMELRETIX.Controls.Add(Me.rbDCSNone)
        Me.gbDefaultsMELRETIX.Controls.Add(Me.rbDCSDocType)
        Me.gbDefaultsMELRETIX.Controls.Add(Me.chkFailOnMissingMandatoryDAFs)
        Me.gbDefaultsMELRETIX.Controls.Add(Me.rbDCSSetCurrency)
        Me.gbDefaultsMELRETIX.Controls.Add(Me.lblDocCurrencySource)
        Me.gbDefaultsMELRETIX.Location = New System.Drawing.Point(377, 161)
        Me.gbDefaultsMELRETIX.Name = "gbDefaultsMELRETIX"
        Me.gbDefaultsMELRETIX.Size = New System.Drawing.Size(213, 162)
        Me.gbDefaultsMELRETIX.TabIndex = 6
        Me.gbDefaultsMELRETIX.TabStop = False
        Me.gbDefaultsMELRETIX.Text = "System defaults for MELRETIX"
        '
        'chkComputeCurrencies
        '
        Me.chkComputeCurrencies.AutoSize = True
        Me.chkComputeCurrencies.Location = New System.Drawing.Point(12, 43)
        Me.chkComputeCurrencies.Name = "chkComputeCurrencies"
        Me.chkComputeCurrencies.Size = New System.Drawing.Size(120, 17)
        Me.chkComputeCurrencies.TabIndex = 1
        Me.chkComputeCurrencies.Text = "Compute currencies"
        Me.chkComputeCurrencies.UseVisualStyleBackColor = True
        '
        'rbDCSNone
        '
        Me.rbDCSNone.AutoSize = True
        Me.rbDCSNone.Location = New System.Drawing.Point(42, 135)
        Me.rbDCSNone.Name = "rbDCSNone"
        Me.rbDCSNone.Size = New System.Drawing.Size(51, 17)
        Me.rbDCSNone.TabIndex = 4
        Me.rbDCSNone.TabStop = True
        Me.rbDCSNone.Text = "None"
        Me.rbDCSNone.UseVisualStyleBackColor = True
        '
        'gbOptionsCommon
        '
        Me.gbOptionsCommon.Controls.Add(Me.chkAllowClosedPeriods)
        Me.gbOptionsCommon.Controls.Add(Me.chkAllowBeforePeriodStart)
        Me.gbOptionsCommon.Controls.Add(Me.chkIgnoreTaxDates)
        Me.gbOptionsCommon.Controls.Add(Me.chkAllowBeforeOldDays)
        Me.gbOptionsCommon.Controls.Add(Me.chkAllowAfterPeriodEnd)
        Me.gbOptionsCommon.Controls.Add(Me.chkAllowAfterToday)
        Me.gbOptionsCommon.Location = New System.Drawing.Point(11, 21)
        Me.gbOptionsCommon.Name = "gbOptionsCommon"
        Me.gbOptionsCommon.Size = New System.Drawing.Size(169, 162)
        Me.gbOptionsCommon.TabIndex = 0
        Me.gbOptionsCommon.TabStop = False
        Me.gbOptionsCommon.Text = "Common options (saved)"
        '
        'ucPostingOptions
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.gbOptionsCommon)
        Me.Controls.Add(Me.gbDefaultsMELRETIX)
        Me.Controls.Add(Me.gbDefaultsDream)
        Me.Controls.Add(Me.gbOptionsDream)
        Me.Controls.Add(Me.lblDevelopment)
        Me.Controls.Add(Me.lblHint)
        Me.Controls.Add(Me.gbOptionsAdvanced)
        Me.Controls.Add(Me.gbUserFields)
        Me.Controls.Add(Me.gbOptionsDreamOnly)
        Me.Controls.Add(Me.gbOptionsMELRETIX)
        Me.Name = "ucPostingOptions"
        Me.Size = New System.Drawing.Size(598, 442)
        Me.gbDefaultsDream.ResumeLayout(False)
        Me.gbDefaultsDream.PerformLayout()
        Me.gbOptionsDream.ResumeLayout(False)
        Me.gbOptionsDream.PerformLayout()
        Me.gbOptionsMELRETIX.ResumeLayout(False)
        Me.gbOptionsMELRETIX.PerformLayout()
        Me.gbOptionsDreamOnly.ResumeLayout(False)
        Me.gbOptionsDreamOnly.PerformLayout()
        Me.gbUserFields.ResumeLayout(False)
        Me.gbUserFields.PerformLayout()
        Me.gbOptionsAdvanced.ResumeLayout(False)
        Me.gbOptionsAdvanced.PerformLayout()
        CType(Me.nudSLLines, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbDefaultsMELRETIX.ResumeLayout(False)
        Me.gbDefaultsMELRETIX.PerformLayout()
        Me.gbOptionsCommon.ResumeLayout(False)
        Me.gbOptionsCommon.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents chkAllowClosedPeriods As System.Windows.Forms.CheckBox
    Friend WithEvents gbDefaultsDream As System.Windows.Forms.GroupBox
    Friend WithEvents chkCurrenciesEntered As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuppressDiscounts As System.Windows.Forms.CheckBox
    Friend WithEvents chkDateFormat As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowBeforePeriodStart As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowAfterPeriodEnd As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowAfterToday As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowBeforeOldDays As System.Windows.Forms.CheckBox
    Friend WithEvents chkL1PAnyValidDate As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuppressLists As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuppressWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents chkAllowAnyDate As System.Windows.Forms.CheckBox
    Friend WithEvents chkSuppressXrefs As System.Windows.Forms.CheckBox
    Friend WithEvents gbOptionsDream As System.Windows.Forms.GroupBox
    Friend WithEvents gbOptionsMELRETIX As System.Windows.Forms.GroupBox
    Friend WithEvents gbOptionsDreamOnly As System.Windows.Forms.GroupBox
    Friend WithEvents gbUserFields As System.Windows.Forms.GroupBox
    Friend WithEvents chkPostDueDate As System.Windows.Forms.CheckBox
    Friend WithEvents chkSummaryPosting As System.Windows.Forms.CheckBox
    Friend WithEvents chkPostXRefs As System.Windows.Forms.CheckBox
    Friend WithEvents chkFailOnMissingMandatoryDAFs As System.Windows.Forms.CheckBox
    Friend WithEvents chkPostUFsToHeader As System.Windows.Forms.CheckBox
    Friend WithEvents rbRevFromTaltavelLogic As System.Windows.Forms.RadioButton
    Friend WithEvents rbRevFromDocType As System.Windows.Forms.RadioButton
    Friend WithEvents chkIgnoreTaxDates As System.Windows.Forms.CheckBox
    Friend WithEvents chkPostRefs123 As System.Windows.Forms.CheckBox
    Friend WithEvents rbDCSDocType As System.Windows.Forms.RadioButton
    Friend WithEvents rbDCSSetCurrency As System.Windows.Forms.RadioButton
    Friend WithEvents lblDocCurrencySource As System.Windows.Forms.Label
    Friend WithEvents gbOptionsAdvanced As System.Windows.Forms.GroupBox
    Friend WithEvents nudSLLines As System.Windows.Forms.NumericUpDown
    Friend WithEvents txtAlternativeAccount As System.Windows.Forms.TextBox
    Friend WithEvents lblSLLines As System.Windows.Forms.Label
    Friend WithEvents lblAlternativeAccount As System.Windows.Forms.Label
    Friend WithEvents txtAlternativeNominal As System.Windows.Forms.TextBox
    Friend WithEvents lblAlternativeNominal As System.Windows.Forms.Label
    Friend WithEvents lblHint As System.Windows.Forms.Label
    Friend WithEvents lblDevelopment As System.Windows.Forms.Label
    Friend WithEvents lblReversal As System.Windows.Forms.Label
    Friend WithEvents gbDefaultsMELRETIX As System.Windows.Forms.GroupBox
    Friend WithEvents chkPostToFutureAllowed As System.Windows.Forms.CheckBox
    Friend WithEvents rbDCSNone As System.Windows.Forms.RadioButton
    Friend WithEvents chkComputeCurrencies As System.Windows.Forms.CheckBox
    Friend WithEvents gbOptionsCommon As System.Windows.Forms.GroupBox

End Class
