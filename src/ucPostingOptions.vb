''' <summary>
''' A user control that loads posting options into check boxes and radio buttons, writes the user's
''' choices back, and exposes the result to its host. Configure must run first. It reads the
''' company's system settings to decide which option groups are enabled, and it fixes the
''' reversal-sign source. It then creates the clsPostingOptions object and fills the controls from
''' it. ApplySettings copies the controls back into that same object and saves part of it through
''' SaveToRegistry. PostingOptions and CanPostAllToSelectedPeriod both read that shared object, so
''' neither can be used before Configure has run.
''' </summary>
Public Class ucPostingOptions

    Private mcSS As clsSystemSettings
    Private mcPXSS As clsPXSystemSettings
    Private mcPO As clsPostingOptions
    ''' <summary>
    ''' Set from the system settings record in Configure, and used to choose which option groups are
    ''' enabled.
    ''' </summary>
    Private mblnMELRETIX As Boolean
    Private mstrInputSignReversalSource As String

    Private mdl As clsDatabaseLogon
    ''' <summary>
    ''' Holds the flag passed into Configure, which can differ from mblnMELRETIX; only
    ''' CanPostAllToSelectedPeriod reads it.
    ''' </summary>
    Private mblnDreamIsMELRETIX As Boolean

    Public Overloads Sub Dispose()
        ' clean up our stuff
        mcSS = Nothing
        ' Only mcSS is cleared before the base dispose; the other fields keep their references.
        MyBase.Dispose()

    End Sub

    Public Sub Configure(ByVal dl As clsDatabaseLogon, blnDreamIsMELRETIX As Boolean)

        mdl = dl
        mblnDreamIsMELRETIX = blnDreamIsMELRETIX

        ' this routine retrieves the system settings record for the allowed values for these options
        mcSS = New clsSystemSettings
        With mcSS
            .ConnectString = mdl.ConnectString
            .SetDefaults()
            .Company = mdl.CompanyCode
            ' A failed Retrieve is ignored, so DreamIsMELRETIX below holds whatever SetDefaults
            ' left in place.
            If Not .Retrieve Then
                ' can't get setting record
            End If
            mblnMELRETIX = .DreamIsMELRETIX
        End With

        ' find out how the MELRETIX is configured re reversals
        If mblnMELRETIX Then
            mcPXSS = New clsPXSystemSettings
            With mcPXSS
                .DatabaseLogon = mdl
                If Not .Retrieve Then
                    ' can't find record - take the default
                End If
                ' Only an exact "Y" selects "FinDoc"; any other value, including one left after a
                ' failed Retrieve, selects "Logic".
                If (.ReadReversalsFromMELRETIX) = "Y" Then
                    mstrInputSignReversalSource = "FinDoc"
                Else
                    mstrInputSignReversalSource = "Logic"
                End If

            End With
            mcPXSS = Nothing
        Else
            ' for Dream, ALWAYS read from the input sign of the journal
            mstrInputSignReversalSource = "FinDoc"
        End If
        ' The settings objects are needed only to derive the two values above, so neither is kept.
        mcSS = Nothing

        mcPO = New clsPostingOptions

        With mcPO
            .PostToMELRETIX = mblnMELRETIX
            .InputSignReversalSource = mstrInputSignReversalSource
            ' PostToMELRETIX and InputSignReversalSource are assigned before the registry read,
            ' and the controls below show whatever values GetFromRegistry leaves.
            .GetFromRegistry()

            ' common options
            chkAllowBeforePeriodStart.Checked = .AllowBeforePeriodStart
            chkAllowAfterPeriodEnd.Checked = .AllowAfterPeriodEnd
            chkAllowAfterToday.Checked = .AllowAfterToday
            chkAllowBeforeOldDays.Checked = .AllowBeforeOldDays
            chkIgnoreTaxDates.Checked = .IgnoreTaxDates
            chkAllowClosedPeriods.Checked = .AllowClosedPeriods

            gbOptionsCommon.Enabled = True

            ' dream options
            chkAllowAnyDate.Checked = .AllowAnyDate
            chkSuppressXrefs.Checked = .SuppressXrefs
            chkPostDueDate.Checked = .PostDueDate

            gbOptionsDream.Enabled = Not mblnMELRETIX

            ' user fields
            chkPostRefs123.Checked = .PostRefs123
            chkPostUFsToHeader.Checked = .PostUFsToHeader

            gbUserFields.Enabled = Not mblnMELRETIX

            ' dream-only
            chkSummaryPosting.Checked = .SummaryPosting

            gbOptionsDreamOnly.Enabled = Not mblnMELRETIX


            chkCurrenciesEntered.Checked = .CurrenciesEntered
            chkSuppressDiscounts.Checked = .SuppressDiscounts
            chkSuppressWarnings.Checked = .SuppressWarnings
            chkSuppressLists.Checked = .SuppressLists
            chkDateFormat.Checked = .DateFormat
            chkL1PAnyValidDate.Checked = .L1PAnyValidDate

            gbDefaultsDream.Enabled = Not mblnMELRETIX
            ' MELRETIX-only options
            chkPostXRefs.Checked = .PostXREFs
            chkPostToFutureAllowed.Checked = .PostToFutureAllowed
            ' Any value other than "FinDoc" selects the logic button, so an empty or unknown value
            ' still checks one button.
            Select Case .InputSignReversalSource
                Case ("FinDoc")
                    rbRevFromDocType.Checked = True
                Case Else
                    rbRevFromTaltavelLogic.Checked = True
            End Select
            gbOptionsMELRETIX.Enabled = mblnMELRETIX

            ' MELRETIX-only defaults
            chkFailOnMissingMandatoryDAFs.Checked = .FailOnMissingMandatoryDAFs
            chkComputeCurrencies.Checked = .ComputeCurrencies
            ' ApplySettings stores "N" for the none button, and on reload "N" falls into Case
            ' Else, so the round trip ends on the same button.
            Select Case .DocCurrencySourceOption
                Case "SC"
                    rbDCSSetCurrency.Checked = True
                Case "DT"
                    rbDCSDocType.Checked = True
                Case Else
                    rbDCSNone.Checked = True
            End Select
            gbDefaultsMELRETIX.Enabled = mblnMELRETIX

            ' lined particular advanced options
            gbOptionsAdvanced.Enabled = (mdl.LicenceDetails.CompanyName Like "Melviza*")
        End With
    End Sub

    ''' <summary>
    ''' Requires Configure first, because it writes into mcPO and reads mdl. It copies every control
    ''' into mcPO, even ones in disabled groups.
    ''' </summary>
    Public Sub ApplySettings()
        With mcPO
            ' common options
            .AllowBeforePeriodStart = chkAllowBeforePeriodStart.Checked
            .AllowAfterPeriodEnd = chkAllowAfterPeriodEnd.Checked
            .AllowAfterToday = chkAllowAfterToday.Checked
            .AllowBeforeOldDays = chkAllowBeforeOldDays.Checked
            .IgnoreTaxDates = chkIgnoreTaxDates.Checked
            .AllowClosedPeriods = chkAllowClosedPeriods.Checked
            ' Dream options
            .AllowAnyDate = chkAllowAnyDate.Checked
            .SuppressXrefs = chkSuppressXrefs.Checked
            .PostDueDate = chkPostDueDate.Checked

            ' user fields
            .PostRefs123 = chkPostRefs123.Checked
            .PostUFsToHeader = chkPostUFsToHeader.Checked

            ' MELRETIX-only
            .PostXREFs = chkPostXRefs.Checked
            .PostToFutureAllowed = chkPostToFutureAllowed.Checked
            ' These are two independent Ifs, so if neither button is checked, the value read by
            ' Configure stays unchanged.
            If rbRevFromDocType.Checked Then
                .InputSignReversalSource = "FinDoc"
            End If
            If rbRevFromTaltavelLogic.Checked Then
                .InputSignReversalSource = "Logic"
            End If

            gbOptionsMELRETIX.Enabled = mblnMELRETIX

            ' Only the values set above this call are saved here, which matches the groups
            ' captioned "(saved)". The Dream defaults, MELRETIX defaults and advanced values set below
            ' reach mcPO for this run only.
            .SaveToRegistry()

            ' dream-only
            .SummaryPosting = chkSummaryPosting.Checked

            ' Dream Defaults
            .CurrenciesEntered = chkCurrenciesEntered.Checked
            .SuppressDiscounts = chkSuppressDiscounts.Checked
            .SuppressWarnings = chkSuppressWarnings.Checked
            .SuppressLists = chkSuppressLists.Checked
            .DateFormat = chkDateFormat.Checked
            .L1PAnyValidDate = chkL1PAnyValidDate.Checked


            ' MELRETIX only defaults
            .FailOnMissingMandatoryDAFs = chkFailOnMissingMandatoryDAFs.Checked
            .ComputeCurrencies = chkComputeCurrencies.Checked
            If rbDCSSetCurrency.Checked Then
                .DocCurrencySourceOption = "SC"
            End If
            If rbDCSDocType.Checked Then
                .DocCurrencySourceOption = "DT"
            End If
            If rbDCSNone.Checked Then
                .DocCurrencySourceOption = "N"
            End If

            ' Without a matching licence, the advanced values are forced to one line and blank
            ' alternative codes, whatever the controls hold.
            If mdl.LicenceDetails.CompanyName Like "Melviza*" Then
                .SLLines = nudSLLines.Value
                .AltHeaderNom = txtAlternativeNominal.Text
                .AltHeaderAcc = txtAlternativeAccount.Text
            Else
                .SLLines = 1
                .AltHeaderNom = ""
                .AltHeaderAcc = ""
            End If
        End With

    End Sub

    Public ReadOnly Property PostingOptions() As clsPostingOptions
        Get
            ' Each read applies and saves the controls again, then returns the same mcPO instance
            ' rather than a copy.
            ApplySettings()
            Return mcPO
        End Get
    End Property

    ''' <summary>
    ''' Declared without a type, so it returns Object. It reads mcPO without calling ApplySettings,
    ''' so it reflects the last Configure or ApplySettings, not edits made since then.
    ''' </summary>
    Public ReadOnly Property CanPostAllToSelectedPeriod()
        Get
            CanPostAllToSelectedPeriod = False
            ' This branch uses the flag passed to Configure, not the one read from the system
            ' settings. The MELRETIX branch does not require AllowAnyDate.
            If mblnDreamIsMELRETIX Then
                ' For example, if the four Allow flags are set but AllowAnyDate is off, this
                ' branch returns True, while the other branch returns False.
                If mcPO.AllowBeforePeriodStart And mcPO.AllowAfterPeriodEnd And mcPO.AllowAfterToday And mcPO.AllowClosedPeriods Then
                    CanPostAllToSelectedPeriod = True
                End If
            Else
                If mcPO.AllowBeforePeriodStart And mcPO.AllowAfterPeriodEnd And mcPO.AllowAfterToday And mcPO.AllowAnyDate And mcPO.AllowClosedPeriods Then
                    CanPostAllToSelectedPeriod = True
                End If
            End If

        End Get
    End Property

End Class
