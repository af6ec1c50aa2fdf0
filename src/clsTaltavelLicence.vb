Option Explicit On
Imports FenbeNix.Net

Public Class clsTaltavelLicence
    ''' <summary>
    ''' Backing fields for the public properties; they keep their defaults until ReadLicences copies
    ''' the decoded values in.
    ''' </summary>
    Private mdtExpiryDate As Date
    Private mintNumberOfUsers As Integer
    Private mblnLicencePO As Boolean
    Private mblnLicenceIM As Boolean
    Private mblnLicenceSO As Boolean
    Private mblnLicenceSI As Boolean
    Private mblnLicenceST As Boolean
    Private mblnLicenceDM As Boolean
    Private mblnLicenceWO As Boolean
    Private mblnLicenceDK As Boolean
    Private mblnLicenceWR As Boolean
    Private mblnLicenceIS As Boolean
    Private mblnLicenceXM As Boolean
    Private mblnLicenceAC As Boolean
    Private mblnLicencePA As Boolean
    Private mblnLicenceCM As Boolean
    Private mblnLicenceTS As Boolean
    Private mblnLicenceSR As Boolean
    Private mstrAccountingSystem As String
    ''' <summary>
    ''' Kept between calls, so a user-licence check can reuse the name and number stored by an
    ''' earlier company check.
    ''' </summary>
    Private is_company_name, is_licence_no As String
    Private ii_module_count As Integer
    Private ib_UserLicence As Boolean
    Private idt_expiry_date As Date
    Private ii_users As Integer
    ''' <summary>
    ''' Decoded module flags, written only by ValidateTaltavelLicence and read only by ReadLicences.
    ''' </summary>
    Private ib_purchase_ordering As Boolean
    Private ib_invoice_matching As Boolean
    Private ib_sales_ordering As Boolean
    Private ib_sales_invoicing As Boolean
    Private ib_stock As Boolean
    Private ib_data_mining As Boolean
    Private ib_works_orders As Boolean
    Private ib_dynamic_kitting As Boolean
    Private ib_web_reqs As Boolean
    Private ib_intrastat As Boolean
    Private ib_XML As Boolean
    Private ib_accruals As Boolean
    Private ib_project_accounting As Boolean
    Private ib_credit_management As Boolean
    Private ib_timesheets As Boolean
    Private ib_sourcing As Boolean
    Private ib_standalone As Boolean
    ''' <summary>
    ''' 2^32 with the largest signed 32-bit value, and 2^16 with the largest signed 16-bit value,
    ''' used by the unsigned conversion helpers below.
    ''' </summary>
    Private Const OFFSET_4 As Long = 4294967296
    Private Const MAXINT_4 As Long = 2147483647
    Private Const OFFSET_2 As Long = 65536
    Private Const MAXINT_2 As Long = 32767
    Private mstrShortTitle As String
    Private mstrAppAndVersion As String


    Public Sub New(ByVal strShortTitle As String, ByVal strAppAndVersion As String)
        MyBase.New()
        mstrShortTitle = strShortTitle
        mstrAppAndVersion = strAppAndVersion
    End Sub

    ''' <summary>
    ''' Copies the last decode into the public properties, so call it only after
    ''' CheckTaltavelLicence has returned a pass. Otherwise it copies defaults or stale values from
    ''' an earlier check.
    ''' </summary>
    Public Sub ReadLicences()
        mdtExpiryDate = idt_expiry_date
        mintNumberOfUsers = ii_users
        mblnLicenceDM = ib_data_mining
        mblnLicencePO = ib_purchase_ordering
        mblnLicenceIM = ib_invoice_matching
        mblnLicenceSO = ib_sales_ordering
        mblnLicenceSI = ib_sales_invoicing
        mblnLicenceST = ib_stock
        mblnLicencePA = ib_project_accounting
        mblnLicenceCM = ib_credit_management
        mblnLicenceTS = ib_timesheets
        mblnLicenceIS = ib_intrastat
        mblnLicenceXM = ib_XML
        mblnLicenceWR = ib_web_reqs
        mblnLicenceWO = ib_works_orders
        mblnLicenceDK = ib_dynamic_kitting
        mblnLicenceAC = ib_accruals
        mblnLicenceSR = ib_sourcing
        ' The leftmost module bit picks the accounting system; every other value gets the second
        ' name.
        If ib_standalone = True Then
            mstrAccountingSystem = "Standalone"
        Else
            mstrAccountingSystem = "Dream"
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 when the licence passes (the default set on the next line), -1 when a
    ''' message-worthy failure or expiry is found, and 0 when no licence number is held. blnSilent
    ''' suppresses every message box but does not change the result.
    ''' </summary>
    Public Function CheckTaltavelLicence(ByVal strLicenceName As String, ByVal strLicenceNumber As String, ByVal blnUserLicence As Boolean, Optional ByVal blnSilent As Boolean = False) As Integer
        CheckTaltavelLicence = 1

        Dim lstrValidateResult As String
        Dim lintDaysLeft As Integer

        ' For a user licence the parameters are ignored and the previously stored company name and
        ' number are checked again.
        If blnUserLicence Then
        Else
            is_company_name = strLicenceName
            is_licence_no = strLicenceNumber
        End If

        If is_licence_no = "" Then
            ' False converts to 0 in this Integer function.
            Return False
        End If

        lstrValidateResult = ""
        ' ValidateTaltavelLicence itself returns only -5, -1, 0 or 1, so cases -4 to -2 never
        ' match here; any value without a message falls through as a pass.
        Select Case ValidateTaltavelLicence(is_company_name, is_licence_no)
            Case -5 : lstrValidateResult = "Invalid " & mstrShortTitle & " licence number (checksum error)"
            Case -4 : ' Invalid - Site Number not correct
            Case -3 : ' Invalid - Client Name not correct
            Case -2 : ' Invalid - Machine ID not correct
            Case -1 : lstrValidateResult = "Invalid " & mstrShortTitle & " licence number (validation failure)"
            Case 0 : lstrValidateResult = "Your " & mstrShortTitle & " licence has expired"
            Case Else
        End Select
        If lstrValidateResult <> "" Then
            If Not blnSilent Then
                MessageBox.Show(lstrValidateResult & "!", mstrAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
            Return -1
        End If

        If IsDate(idt_expiry_date) Then
            ' Date.MinValue marks a licence with no expiry, so no warning applies.
            If idt_expiry_date = Date.MinValue Then
                Exit Function
            End If
            lintDaysLeft = DateDiff(DateInterval.Day, Date.Today, idt_expiry_date)
            If lintDaysLeft < 0 Then
                Exit Function
            End If
            ' Warns only in the last five days: 1 day gives "tomorrow", 3 days gives "in 3 days",
            ' and 6 or more days gives nothing.
            Select Case lintDaysLeft
                Case 1 : lstrValidateResult = "tomorrow"
                Case Is < 6 : lstrValidateResult = "in " & Convert.ToString(lintDaysLeft) & " days"
                Case Else : lstrValidateResult = ""
            End Select
            If lstrValidateResult <> "" Then
                If Not blnSilent Then
                    MessageBox.Show("Warning:  Your " & mstrShortTitle & " licence expires " & lstrValidateResult & "!", mstrAppAndVersion, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Decodes a licence number against a company name and fills the ib_/ii_/idt_ fields as a side
    ''' effect. It returns -5 for a checksum mismatch, 0 when the encoded expiry has passed, 1 on
    ''' success, and -1 for a wrong shape, a failed check or any exception, which the outer Catch
    ''' swallows. Fields may be partly updated even when it fails.
    ''' </summary>
    Private Function ValidateTaltavelLicence(ByVal as_company_name As String, ByVal as_licence_no As String) As Integer
        Dim ls_users As String
        Dim li_pos, li_cnt, li_len, li_cnt2, li_value, li_expiry_year, li_expiry_month, li_max As Integer
        Dim ll_company_id, ll_Accum As Long
        Dim ls_concat, ls_licence_no, ls_accum As String
        Dim li_pass As Integer = -1
        Dim ls_new_licence_no As String = ""
        Dim lbo_used_value(36) As Boolean
        Dim ls_char_list(36) As String
        Dim ll_base_36 As Object
        Dim ls_this_char, ls_bits, ls_string, ls_encrypted_licence As String
        Dim ls_modules, ls_field4, ls_company_id_short As String
        Dim ls_licence_no_array(36) As String

        Try
            Me.ib_UserLicence = False ' This one is for user licences

            ' Alphabet indexed 1 to 36: letters take 1 to 26 and digits 0 to 9 take 27 to 36. The
            ' same indexing is used when letters are mapped by Asc minus 64 and digits by value
            ' plus 27.
            ls_char_list(0) = ""
            ls_char_list(1) = "A"
            ls_char_list(2) = "B"
            ls_char_list(3) = "C"
            ls_char_list(4) = "D"
            ls_char_list(5) = "E"
            ls_char_list(6) = "F"
            ls_char_list(7) = "G"
            ls_char_list(8) = "H"
            ls_char_list(9) = "I"
            ls_char_list(10) = "J"
            ls_char_list(11) = "K"
            ls_char_list(12) = "L"
            ls_char_list(13) = "M"
            ls_char_list(14) = "N"
            ls_char_list(15) = "O"
            ls_char_list(16) = "P"
            ls_char_list(17) = "Q"
            ls_char_list(18) = "R"
            ls_char_list(19) = "S"
            ls_char_list(20) = "T"
            ls_char_list(21) = "U"
            ls_char_list(22) = "V"
            ls_char_list(23) = "W"
            ls_char_list(24) = "X"
            ls_char_list(25) = "Y"
            ls_char_list(26) = "Z"
            ls_char_list(27) = "0"
            ls_char_list(28) = "1"
            ls_char_list(29) = "2"
            ls_char_list(30) = "3"
            ls_char_list(31) = "4"
            ls_char_list(32) = "5"
            ls_char_list(33) = "6"
            ls_char_list(34) = "7"
            ls_char_list(35) = "8"
            ls_char_list(36) = "9"
            ll_base_36 = ls_char_list
            ' "ZZ" in base 36 is 35*36+35 = 1295, the largest two-character value; it bounds both
            ' the company id and the seed.
            li_max = BaseTo10(36, "ZZ")

            as_company_name = Trim(as_company_name)
            li_len = Len(as_company_name)
            ' Sums the character codes of the trimmed, original-case name, e.g. "Ab" gives 65+98 =
            ' 163. That is 163 mod 1295 = 163, which is "4J" in base 36, and the last character
            ' "J" is later compared with the payload.
            For li_cnt = 1 To li_len
                ll_company_id = ll_company_id + Asc(Mid(as_company_name, li_cnt, 1))
            Next li_cnt
            ls_company_id_short = Right("00" & BaseFrom10(36, ll_company_id Mod li_max), 2)
            as_company_name = UCase(as_company_name)
            li_len = Len(as_company_name)
            ls_concat = ""
            For li_cnt = 1 To li_len
                ls_this_char = Mid(as_company_name, li_cnt, 1)
                ' Keeps only A to Z and digits of the upper-cased name, so spaces and punctuation
                ' do not affect the alphabet.
                If IsNumeric(ls_this_char) Or (ls_this_char >= "A" And ls_this_char <= "Z") Then
                    ls_concat = ls_concat & ls_this_char
                End If
            Next li_cnt

            ' Names with fewer than ten usable characters are padded from a fixed string to
            ' exactly ten, so the slicing below always has enough characters.
            If Len(ls_concat) < 10 Then
                ls_concat = Left(ls_concat & "J39VVBSLG8", 10)
            End If

            ' Shape check: 24 characters, with hyphens at positions 9 and 17 and no third hyphen.
            If Len(as_licence_no) <> 24 Then Return li_pass
            li_pos = InStr(as_licence_no, "-")
            If li_pos <> 9 Then Return li_pass
            li_pos = InStr(li_pos + 1, as_licence_no, "-")
            If li_pos <> 17 Then Return li_pass
            If InStr(li_pos + 1, as_licence_no, "-") > 0 Then Return li_pass

            ' Rebuilds the two ten-digit decimal blocks by skipping the hyphens and the checksum
            ' digits at positions 8 and 13.
            ls_licence_no = Left(as_licence_no, 7) & Mid(as_licence_no, 10, 3)
            ls_field4 = Mid(as_licence_no, 14, 3) & Right(as_licence_no, 7)
            ls_accum = ls_licence_no & ls_field4
            ll_Accum = 100
            li_len = Len(ls_accum)
            ' Repeats the digit sum until it is at most 99, e.g. a sum of 137 becomes 1+3+7 = 11.
            ' Format pads single results to two digits, such as 5 to "05".
            Do While ll_Accum > 99
                ll_Accum = 0
                For li_cnt = 1 To li_len
                    Try
                        ' Non-digit characters are skipped by the empty Catch instead of failing
                        ' the sum.
                        ll_Accum = ll_Accum + Convert.ToInt32(Mid(ls_accum, li_cnt, 1))
                    Catch ex As Exception
                    End Try
                Next li_cnt
                ls_accum = Format(ll_Accum, "00")
            Loop
            ' Position 13 holds the tens digit and position 8 the units digit of the sum. A
            ' non-digit there throws and ends as -1.
            If Convert.ToInt32(ls_accum) <> (Convert.ToInt32(Mid(as_licence_no, 13, 1) & Mid(as_licence_no, 8, 1))) Then
                Return -5
            End If
            ' Each ten-digit block becomes six base-36 characters, giving twelve. The first and
            ' last characters carry the seed; the middle ten are the encoded payload.
            ls_string = Right("000000" & BaseFrom10(36, ls_licence_no), 6) & Right("000000" & BaseFrom10(36, ls_field4), 6)
            ' Generation puts the seed's low base-36 digit first and its high digit last, so
            ' reading last then first restores it.
            ls_bits = Right(ls_string, 1) & Left(ls_string, 1)
            If Left(ls_bits, 1) = "0" Then
                ls_bits = Right(ls_bits, 1)
            End If
            ls_string = Mid(ls_string, 2, Len(ls_string) - 2)
            ' The seed as four decimal digits, e.g. 345 becomes "0345".
            ls_bits = Format(BaseTo10(36, ls_bits), "0000")
            ' Splices seed digits 2 and 3 into the name string, exactly as GenerateLicence does;
            ' the shuffled alphabet depends on this result.
            ls_concat = Left(ls_concat, 3) & Mid(ls_bits, 2, 2) & Mid(ls_concat, 3, 4) & Right(ls_concat, 6)
            li_len = Len(ls_bits)
            ls_encrypted_licence = ""
            ' Starts the alphabet with the name characters at the positions named by the seed
            ' digits, with digit 0 meaning position 1. Each character is taken once, as tracked by
            ' lbo_used_value.
            For li_cnt = 1 To li_len
                li_pos = Convert.ToInt32(Mid(ls_bits, li_cnt, 1))
                If li_pos = 0 Then
                    li_pos = 1
                End If
                ls_this_char = Mid(ls_concat, li_pos, 1)
                If ls_this_char >= "A" And ls_this_char <= "Z" Then
                    li_value = Asc(ls_this_char) - 64
                Else
                    li_value = Convert.ToInt32(ls_this_char) + 27
                End If
                If lbo_used_value(li_value) = False Then
                    ls_encrypted_licence = ls_encrypted_licence & ls_this_char
                    lbo_used_value(li_value) = True
                End If
            Next li_cnt

            ' Appends the rest of the distinct name characters in order of appearance.
            li_len = Len(ls_concat)
            For li_cnt = 1 To li_len
                ls_this_char = Mid(ls_concat, li_cnt, 1)
                If ls_this_char >= "A" And ls_this_char <= "Z" Then
                    li_value = Asc(ls_this_char) - 64
                Else
                    li_value = Convert.ToInt32(ls_this_char) + 27
                End If
                If lbo_used_value(li_value) = False Then
                    ls_encrypted_licence = ls_encrypted_licence & ls_this_char
                    lbo_used_value(li_value) = True
                End If
            Next li_cnt

            li_len = Len(ls_encrypted_licence)
            For li_cnt = 1 To li_len
                ls_licence_no_array(li_cnt) = Mid(ls_encrypted_licence, li_cnt, 1)
            Next li_cnt

            ' li_cnt still holds the slot after the last filled one. This fills the remaining
            ' slots up to 36 with the unused alphabet characters in table order, so the result is
            ' a full permutation.
            li_cnt2 = 0
            Do
                Do
                    li_cnt2 = li_cnt2 + 1
                    If lbo_used_value(li_cnt2) = False Then
                        ls_licence_no_array(li_cnt) = ll_base_36(li_cnt2)
                    End If
                Loop While lbo_used_value(li_cnt2)
                li_cnt = li_cnt + 1
            Loop While (li_cnt < 37)

            ' Maps each payload character back to its value: slot n means value n-1, so slots 1 to
            ' 10 give digits 0 to 9 and slot 11 gives Chr(65) = "A".
            li_len = Len(ls_string)
            ls_new_licence_no = ""
            For li_cnt = 1 To li_len
                ls_this_char = Mid(ls_string, li_cnt, 1)
                For li_cnt2 = 1 To 36
                    If ls_licence_no_array(li_cnt2) = ls_this_char Then
                        Exit For
                    End If
                Next li_cnt2
                ' A character not found in the alphabet, such as a lower-case letter, rejects the
                ' number.
                If li_cnt2 > 36 Then
                    Return li_pass
                End If
                If li_cnt2 < 11 Then
                    ls_new_licence_no = ls_new_licence_no & Convert.ToString(li_cnt2 - 1)
                Else
                    ls_new_licence_no = ls_new_licence_no & Convert.ToString(Chr(li_cnt2 + 54))
                End If
            Next li_cnt

            ' Position in the name string equal to the whole part of the upper-cased name length
            ' divided by 3, e.g. 14 gives 4. GenerateLicence stores the character at this position
            ' as payload character 4.
            li_pos = Convert.ToInt32(ssStrings.ssLeftOfChar(Convert.ToString(Len(as_company_name) / 3), "."))
            ' Payload character 5 must equal the last character of the company id, which ties the
            ' number to the name.
            If Mid(ls_new_licence_no, 5, 1) <> Right(ls_company_id_short, 1) Then
                Return li_pass
            End If
            If Mid(ls_new_licence_no, 4, 1) <> Mid(ls_concat, li_pos, 1) Then
                Return li_pass
            End If

            ' Payload characters 8 and 3 form the expiry, counted in months from 1997.
            ls_modules = Mid(ls_new_licence_no, 8, 1) & Mid(ls_new_licence_no, 3, 1)
            li_value = BaseTo10(36, ls_modules)
            ' Zero means no expiry. Otherwise, e.g. 342 gives month 342 mod 12 = 6 and year
            ' 28+1997 = 2025, and the month is then moved on by one, giving 1 July 2025.
            If li_value > 0 Then
                li_expiry_month = li_value Mod 12
                li_expiry_year = ((((li_value - li_expiry_month) / 12) + 1997))
                li_expiry_month = li_expiry_month + 1
                If li_expiry_month = 13 Then
                    li_expiry_month = 1
                    li_expiry_year = li_expiry_year + 1
                End If
                idt_expiry_date = DateSerial(li_expiry_year, li_expiry_month, 1)
                ' A licence whose first-of-month date is today or earlier counts as expired, and
                ' decoding stops before the users and modules are read.
                If idt_expiry_date <= Date.Today Then
                    Return 0
                End If
            Else
                idt_expiry_date = Date.MinValue
            End If

            ' Payload characters 6 and 9 form the user count in base 36, from 0 to 1295.
            ls_users = Mid(ls_new_licence_no, 6, 1) & Mid(ls_new_licence_no, 9, 1)
            ii_users = BaseTo10(36, ls_users)

            ' Payload characters 2, 7, 1 and 10 form the four base-36 digits of the module bits,
            ' in that order.
            ls_modules = Mid(ls_new_licence_no, 2, 1) & Mid(ls_new_licence_no, 7, 1) & Left(ls_new_licence_no, 1) & Right(ls_new_licence_no, 1)
            ls_modules = BaseFrom10(2, BaseTo10(36, ls_modules))
            ' Pads the binary form to 20 digits so the fixed positions below line up. Position 20
            ' is the lowest bit.
            ls_modules = Right("00000000000000000000" & ls_modules, 20)
            ii_module_count = 0
            ' ii_module_count counts every set bit, including positions 2 to 5, which set no flag.
            For li_cnt = 20 To 1 Step -1
                ls_this_char = Mid(ls_modules, li_cnt, 1)
                If ls_this_char = "1" Then
                    ii_module_count = ii_module_count + 1
                End If
                Select Case li_cnt
                    Case 20 : ib_accruals = ls_this_char = "1"
                    Case 19 : ib_project_accounting = ls_this_char = "1"
                    Case 18 : ib_invoice_matching = ls_this_char = "1"
                    Case 17 : ib_purchase_ordering = ls_this_char = "1"
                    Case 16 : ib_sales_invoicing = ls_this_char = "1"
                    Case 15 : ib_sales_ordering = ls_this_char = "1"
                    Case 14 : ib_stock = ls_this_char = "1"
                    Case 13 : ib_credit_management = ls_this_char = "1"
                    Case 12 : ib_timesheets = ls_this_char = "1"
                    Case 11 : ib_works_orders = ls_this_char = "1"
                    Case 10 : ib_dynamic_kitting = ls_this_char = "1"
                    Case 9 : ib_intrastat = ls_this_char = "1"
                    Case 8 : ib_XML = ls_this_char = "1"
                    Case 7 : ib_data_mining = ls_this_char = "1" : ib_web_reqs = False
                    Case 6 : ib_sourcing = ls_this_char = "1"
                    Case 1 : ib_standalone = ls_this_char = "1"
                End Select
            Next

            ' Reached only when every check above has passed.
            li_pass = 1

        Catch ex As Exception
        End Try
        Return li_pass
    End Function

    ''' <summary>
    ''' Builds a licence number that ValidateTaltavelLicence accepts for the same name. as_modules
    ''' is a string of binary digits, as_accounting_system a prefix for it, and as_expiry_date is
    ''' MMYYYY or empty for no expiry. Any exception returns the literal "OOPS". A random seed makes
    ''' repeated calls give different numbers for the same data.
    ''' </summary>
    Public Function GenerateLicence(ByVal as_company_name As String, ByVal as_modules As String, ByVal as_accounting_system As String, ByVal as_expiry_date As String, ByVal ai_users As Integer) As String
        Dim li_pos, li_cnt, li_len, li_cnt2, li_value, li_max As Integer
        Dim ll_company_id, ll_Accum As Long
        Dim ls_concat, ls_licence_no, ls_accum As String
        Dim lbo_used_code(36) As Boolean
        Dim lbo_used_value(36) As Boolean
        Dim ls_char_list(36) As String
        Dim ll_base_36 As Object
        Dim ls_this_char, ls_encrypted_licence As String
        Dim ls_modules, ls_company_id_short As String
        Dim ls_expiry, ls_number_of_users As String
        Dim ls_licence_no_array(36) As String
        Dim lo_rnd As New Random
        Dim ls_new_licence, ls_company_id As String
        Dim ls_p1, ls_p2 As String

        ls_char_list(0) = ""
        ls_char_list(1) = "A"
        ls_char_list(2) = "B"
        ls_char_list(3) = "C"
        ls_char_list(4) = "D"
        ls_char_list(5) = "E"
        ls_char_list(6) = "F"
        ls_char_list(7) = "G"
        ls_char_list(8) = "H"
        ls_char_list(9) = "I"
        ls_char_list(10) = "J"
        ls_char_list(11) = "K"
        ls_char_list(12) = "L"
        ls_char_list(13) = "M"
        ls_char_list(14) = "N"
        ls_char_list(15) = "O"
        ls_char_list(16) = "P"
        ls_char_list(17) = "Q"
        ls_char_list(18) = "R"
        ls_char_list(19) = "S"
        ls_char_list(20) = "T"
        ls_char_list(21) = "U"
        ls_char_list(22) = "V"
        ls_char_list(23) = "W"
        ls_char_list(24) = "X"
        ls_char_list(25) = "Y"
        ls_char_list(26) = "Z"
        ls_char_list(27) = "0"
        ls_char_list(28) = "1"
        ls_char_list(29) = "2"
        ls_char_list(30) = "3"
        ls_char_list(31) = "4"
        ls_char_list(32) = "5"
        ls_char_list(33) = "6"
        ls_char_list(34) = "7"
        ls_char_list(35) = "8"
        ls_char_list(36) = "9"

        Try
            ll_base_36 = ls_char_list
            li_max = BaseTo10(36, "ZZ")

            ' This name hashing and cleaning must stay identical to ValidateTaltavelLicence, or
            ' the generated numbers will not validate.
            as_company_name = Trim(as_company_name)
            li_len = Len(as_company_name)
            For li_cnt = 1 To li_len
                ll_company_id = ll_company_id + Asc(Mid(as_company_name, li_cnt, 1))
            Next li_cnt
            ls_company_id_short = Right("00" & BaseFrom10(36, ll_company_id Mod li_max), 2)
            as_company_name = UCase(as_company_name)
            li_len = Len(as_company_name)
            ls_concat = ""
            For li_cnt = 1 To li_len
                ls_this_char = Mid(as_company_name, li_cnt, 1)
                If IsNumeric(ls_this_char) Or (ls_this_char >= "A" And ls_this_char <= "Z") Then
                    ls_concat = ls_concat & ls_this_char
                End If
            Next li_cnt

            If Len(ls_concat) < 10 Then
                ls_concat = Left(ls_concat & "J39VVBSLG8", 10)
            End If

            ' Pads the module bits to 18 and prefixes the accounting-system digit. It then
            ' converts the binary string to four base-36 characters, so the bits travel as payload
            ' characters 2, 7, 1 and 10.
            as_modules = f_lpad(as_modules, 18, "0")
            as_modules = as_accounting_system & as_modules
            as_modules = BaseFrom10(36, BaseTo10(2, as_modules))
            as_modules = f_lpad(as_modules, 4, "0")
            ' The seed starts as a random number from 1 to 32766. Only its distinct digits in
            ' first-seen order are kept, e.g. 12031 gives "1203".
            ls_company_id = Convert.ToString(lo_rnd.Next(1, 32767))
            li_len = Len(ls_company_id)
            For li_cnt = 1 To li_len
                ls_this_char = Mid(ls_company_id, li_cnt, 1)
                If InStr(ls_new_licence, ls_this_char) = 0 Then
                    ls_new_licence = ls_new_licence & ls_this_char
                End If
            Next li_cnt
            ' f_lpad pads to four and also cuts longer values from the left, e.g. "12345" becomes
            ' "2345".
            ls_new_licence = f_lpad(ls_new_licence, 4, "0")
            ' A seed above 1295 would not fit in two base-36 characters, so it is cut to its last
            ' three digits with a leading zero, e.g. 2345 becomes "0345".
            If Convert.ToInt32(ls_new_licence) > li_max Then
                ls_new_licence = "0" & f_lpad(ls_new_licence, 3, "0")
            End If
            ' Same splice and alphabet building as in ValidateTaltavelLicence, driven by the seed
            ' digits.
            ls_concat = Left(ls_concat, 3) & Mid(ls_new_licence, 2, 2) & Mid(ls_concat, 3, 4) & Right(ls_concat, 6)

            li_len = Len(ls_new_licence)
            For li_cnt = 1 To li_len
                li_pos = Convert.ToInt32(Mid(ls_new_licence, li_cnt, 1))
                If li_pos = 0 Then
                    li_pos = 1
                End If
                ls_this_char = Mid(ls_concat, li_pos, 1)
                If ls_this_char >= "A" And ls_this_char <= "Z" Then
                    li_value = Asc(ls_this_char) - 64
                Else
                    li_value = Convert.ToInt32(ls_this_char) + 27
                End If
                If lbo_used_value(li_value) = False Then
                    ls_encrypted_licence = ls_encrypted_licence & ls_this_char
                    lbo_used_value(li_value) = True
                End If
            Next li_cnt

            li_len = Len(ls_concat)
            For li_cnt = 1 To li_len
                ls_this_char = Mid(ls_concat, li_cnt, 1)
                If ls_this_char >= "A" And ls_this_char <= "Z" Then
                    li_value = Asc(ls_this_char) - 64
                Else
                    li_value = Convert.ToInt32(ls_this_char) + 27
                End If
                If lbo_used_value(li_value) = False Then
                    ls_encrypted_licence = ls_encrypted_licence & ls_this_char
                    lbo_used_value(li_value) = True
                End If
            Next li_cnt

            li_len = Len(ls_encrypted_licence)
            For li_cnt = 1 To li_len
                ls_licence_no_array(li_cnt) = Mid(ls_encrypted_licence, li_cnt, 1)
            Next li_cnt

            ' Fills the unused alphabet slots in table order, giving the same permutation that the
            ' validator rebuilds.
            li_cnt2 = 0
            Do
                Do
                    li_cnt2 = li_cnt2 + 1
                    If lbo_used_value(li_cnt2) = False Then
                        ls_licence_no_array(li_cnt) = ll_base_36(li_cnt2)
                    End If
                Loop While lbo_used_value(li_cnt2)
                li_cnt = li_cnt + 1
            Loop While (li_cnt < 37)

            ' Months since 1997 in base 36, e.g. "062025" gives 6+12*28 = 342, which is "9I". The
            ' validator turns this into 1 July 2025, the first day after the given month.
            If as_expiry_date = "" Then
                ls_expiry = "00"
            Else
                as_expiry_date = f_lpad(as_expiry_date, 6, "0")
                ls_expiry = BaseFrom10(36, Convert.ToInt32(Left(as_expiry_date, 2)) + (12 * (Convert.ToInt32(Right(as_expiry_date, 4)) - 1997)))
                ls_expiry = f_lpad(ls_expiry, 2, "0")
            End If

            ' The user count in two base-36 characters, so counts above 1295 cannot be
            ' represented.
            ls_number_of_users = f_lpad(BaseFrom10(36, ai_users), 2, "0")

            li_pos = Convert.ToInt32(ssStrings.ssLeftOfChar(Convert.ToString(Len(as_company_name) / 3), "."))
            ' Builds the ten payload characters. Positions 1, 2, 7 and 10 hold the modules, 3 and
            ' 8 the expiry, 4 the name check character, 5 the company id character, and 6 and 9
            ' the users.
            ls_modules = Mid(as_modules, 3, 1) & Left(as_modules, 1) & Right(ls_expiry, 1) & Mid(ls_concat, li_pos, 1) & Right(ls_company_id_short, 1) & Left(ls_number_of_users, 1) & Mid(as_modules, 2, 1) & Left(ls_expiry, 1) & Right(ls_number_of_users, 1) & Right(as_modules, 1)
            li_len = Len(ls_modules)

            ' Encodes each character by value: digit d goes to slot d+1, and letter L goes to slot
            ' Asc(L)-54, so "A" goes to slot 11.
            For li_cnt = 1 To li_len
                ls_this_char = Mid(ls_modules, li_cnt, 1)
                If IsNumeric(ls_this_char) Then
                    li_value = Convert.ToInt32(ls_this_char) + 1
                Else
                    li_value = Asc(ls_this_char) - 54
                End If
                ls_licence_no = ls_licence_no & ls_licence_no_array(li_value)
            Next li_cnt
            ' Writes the seed as two base-36 characters and wraps them around the payload, low
            ' digit first and high digit last, giving twelve characters.
            ls_new_licence = BaseFrom10(36, Convert.ToInt32(ls_new_licence))
            ls_new_licence = f_lpad(ls_new_licence, 2, "0")
            ls_licence_no = Right(ls_new_licence, 1) & ls_licence_no & Left(ls_new_licence, 1)
            ' Each six-character half becomes a decimal number padded to ten digits. The largest
            ' six-character value, 36^6-1, has exactly ten digits.
            ls_p1 = BaseTo10(36, Left(ls_licence_no, 6)).ToString.PadLeft(10, "0"c)
            ls_p2 = BaseTo10(36, Mid(ls_licence_no, 7, 6)).ToString.PadLeft(10, "0"c)
            ls_accum = ls_p1 & ls_p2
            ll_Accum = 100
            li_len = Len(ls_accum)
            ' Same repeated digit sum as the validator. Here every character is a digit, so no Try
            ' is needed.
            Do While ll_Accum > 99
                ll_Accum = 0
                For li_cnt = 1 To li_len
                    ll_Accum = ll_Accum + Convert.ToInt32(Mid(ls_accum, li_cnt, 1))
                Next li_cnt
                ls_accum = Format(ll_Accum, "00")
            Loop

            ' The units of the checksum go to position 8 and the tens to position 13, with hyphens
            ' at 9 and 17. This is the exact layout the validator checks.
            GenerateLicence = Left(ls_p1, 7) & Right(ls_accum, 1) & "-" & Right(ls_p1, 3) & Left(ls_accum, 1) & Left(ls_p2, 3) & "-" & Right(ls_p2, 7)

        Catch ex As Exception
            GenerateLicence = "OOPS"
        End Try
    End Function

    ''' <summary>
    ''' Reads digits 0 to 9 and letters from A = 10 upwards, from the right, e.g. "4J" gives 4*36+19
    ''' = 163. An empty string gives 0.
    ''' </summary>
    Private Function BaseTo10(ByVal ai_base As Integer, ByVal as_number As String) As Long
        Dim li_cnt, li_len As Integer
        Dim ll_return, ll_value As Long
        Dim ls_num As String

        as_number = UCase(as_number)
        li_len = Len(as_number)

        For li_cnt = li_len To 1 Step -1
            ls_num = Mid(as_number, li_cnt, 1)
            If IsNumeric(ls_num) Then
                ll_value = Convert.ToInt32(ls_num)
            Else
                ll_value = Asc(ls_num) - 55
            End If
            ' The power is computed as a Double and added back into a Long.
            ll_value = (ll_value * (ai_base ^ (li_len - li_cnt)))
            ll_return = ll_return + ll_value
        Next li_cnt

        BaseTo10 = ll_return

    End Function

    ''' <summary>
    ''' Builds digits by repeated Mod and integer division, e.g. 163 gives remainder 19 ("J"), then
    ''' 4, so "4J". Zero gives an empty string, which is why callers left-pad.
    ''' </summary>
    Private Function BaseFrom10(ByVal ai_base As Integer, ByVal al_number10 As Long) As String
        Dim ls_sub As String
        Dim ls_number36 As String = ""
        Dim lc_num As Char
        Dim li_div As Integer

        Do Until al_number10 = 0
            li_div = al_number10 Mod ai_base
            If li_div > 9 Then
                lc_num = Chr(55 + li_div)
                ls_sub = lc_num
            Else
                ls_sub = Convert.ToString(li_div)
            End If
            ls_number36 = ls_sub & ls_number36
            al_number10 = al_number10 \ ai_base
        Loop

        Return ls_number36

    End Function

    ''' <summary>
    ''' Maps 0 to 2^32-1 into the signed 32-bit range, e.g. 3000000000 minus 2^32 gives -1294967296.
    ''' Values outside that range raise overflow error 6.
    ''' </summary>
    Private Function UnsignedToLong(ByVal Value As Double) As Long

        If Value < 0 Or Value >= OFFSET_4 Then Error 6 ' Overflow

        If Value <= MAXINT_4 Then
            UnsignedToLong = Value
        Else
            UnsignedToLong = Value - OFFSET_4
        End If

    End Function

    ''' <summary>
    ''' Inverse of UnsignedToLong, e.g. -1 becomes 4294967295.
    ''' </summary>
    Private Function LongToUnsigned(ByVal Value As Long) As Double

        If Value < 0 Then
            LongToUnsigned = Value + OFFSET_4
        Else
            LongToUnsigned = Value
        End If

    End Function

    ''' <summary>
    ''' Same mapping for 16 bits, e.g. 40000 becomes -25536. Values outside 0 to 65535 raise error
    ''' 6.
    ''' </summary>
    Private Function UnsignedToInteger(ByVal Value As Long) As Integer

        If Value < 0 Or Value >= OFFSET_2 Then Error 6 ' Overflow

        If Value <= MAXINT_2 Then
            UnsignedToInteger = Value
        Else
            UnsignedToInteger = Value - OFFSET_2
        End If

    End Function

    ''' <summary>
    ''' Inverse of UnsignedToInteger, e.g. -1 becomes 65535.
    ''' </summary>
    Private Function IntegerToUnsigned(ByVal Value As Integer) As Long

        If Value < 0 Then
            IntegerToUnsigned = Value + OFFSET_2
        Else
            IntegerToUnsigned = Value
        End If

    End Function

    ''' <summary>
    ''' Prepends ai_length pad characters and keeps the rightmost ai_length. So "7" to 4 gives
    ''' "0007", and longer input is cut from the left.
    ''' </summary>
    Private Function f_lpad(ByVal as_string As String, ByVal ai_length As Short, ByVal as_pad_char As String) As String

        f_lpad = Right(Replace(Space(ai_length), " ", as_pad_char, , , CompareMethod.Binary) & as_string, ai_length)

    End Function

    ''' <summary>
    ''' Set by ReadLicences. Date.MinValue means the licence has no expiry.
    ''' </summary>
    Public Property ExpiryDate() As Date
        Get
            ExpiryDate = mdtExpiryDate
        End Get
        Set(ByVal Value As Date)
            mdtExpiryDate = Value
        End Set
    End Property

    Public Property NumberOfUsers() As Integer
        Get
            NumberOfUsers = mintNumberOfUsers
        End Get
        Set(ByVal Value As Integer)
            mintNumberOfUsers = Value
        End Set
    End Property

    Public Property LicenceDM() As Boolean
        Get
            LicenceDM = mblnLicenceDM
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceDM = Value
        End Set
    End Property

    Public Property LicencePO() As Boolean
        Get
            LicencePO = mblnLicencePO
        End Get
        Set(ByVal Value As Boolean)
            mblnLicencePO = Value
        End Set
    End Property

    Public Property LicenceIM() As Boolean
        Get
            LicenceIM = mblnLicenceIM
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceIM = Value
        End Set
    End Property

    Public Property LicenceSO() As Boolean
        Get
            LicenceSO = mblnLicenceSO
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceSO = Value
        End Set
    End Property

    Public Property LicenceSI() As Boolean
        Get
            LicenceSI = mblnLicenceSI
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceSI = Value
        End Set
    End Property

    Public Property LicenceST() As Boolean
        Get
            LicenceST = mblnLicenceST
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceST = Value
        End Set
    End Property

    Public Property LicencePA() As Boolean
        Get
            LicencePA = mblnLicencePA
        End Get
        Set(ByVal Value As Boolean)
            mblnLicencePA = Value
        End Set
    End Property

    Public Property LicenceCM() As Boolean
        Get
            LicenceCM = mblnLicenceCM
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceCM = Value
        End Set
    End Property

    Public Property LicenceTS() As Boolean
        Get
            LicenceTS = mblnLicenceTS
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceTS = Value
        End Set
    End Property

    Public Property LicenceIS() As Boolean
        Get
            LicenceIS = mblnLicenceIS
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceIS = Value
        End Set
    End Property

    Public Property LicenceXM() As Boolean
        Get
            LicenceXM = mblnLicenceXM
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceXM = Value
        End Set
    End Property

    Public Property LicenceWR() As Boolean
        Get
            LicenceWR = mblnLicenceWR
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceWR = Value
        End Set
    End Property

    Public Property LicenceWO() As Boolean
        Get
            LicenceWO = mblnLicenceWO
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceWO = Value
        End Set
    End Property

    Public Property LicenceDK() As Boolean
        Get
            LicenceDK = mblnLicenceDK
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceDK = Value
        End Set
    End Property

    Public Property LicenceAC() As Boolean
        Get
            LicenceAC = mblnLicenceAC
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceAC = Value
        End Set
    End Property

    Public Property LicenceSR() As Boolean
        Get
            LicenceSR = mblnLicenceSR
        End Get
        Set(ByVal Value As Boolean)
            mblnLicenceSR = Value
        End Set
    End Property

    ''' <summary>
    ''' "Standalone" or the other system name after ReadLicences, depending on the leftmost module
    ''' bit. It has no value before ReadLicences is called.
    ''' </summary>
    Public Property AccountingSystem() As String
        Get
            AccountingSystem = mstrAccountingSystem
        End Get
        Set(ByVal Value As String)
            mstrAccountingSystem = Value
        End Set
    End Property
End Class
