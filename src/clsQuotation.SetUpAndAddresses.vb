' Prepares a quotation for import. SetUpQuotation resets the status fields, deletes or keeps any
' existing quotation, and copies defaults from a template. The three Populate methods fill the
' account, delivery and invoice addresses, and GetNextDocumentNumber reads the next number for a
' document label. These four open their own SqlConnection from mdl.ConnectString, swallow
' exceptions raised after it opens, and report problems only by setting mstrImportStatus to
' "Failed" and a code in mintReturnCode. Of these methods only SetUpQuotation sets the status back
' to "OK" and 1000, so a failure recorded by another stays until it runs again; it also fills
' mstrCompany, which the address queries bind as @Company.
Option Strict Off
Option Explicit On

Imports System
Imports System.Data
Imports System.Data.SqlClient

Partial Public Class clsQuotation

    ''' <summary>
    ''' Returns the next number for strLabel from DSDBA.DOCUMENT_RANGES without writing it back, or
    ''' -1 when none can be given. Worked cases on the first row: DOCUMENT_NO_SEQ 0 with START_RANGE
    ''' 5000 gives 5000; SEQ 5012 with END_RANGE 5999 gives 5013; SEQ 5999 with END_RANGE 5999 gives
    ''' -1 and code 1110.
    ''' </summary>
    Public Function GetNextDocumentNumber(ByRef strLabel As String) As Integer

        ' Get the next number for the document in the sequence.
        Dim strSQL As String
        ' -1 survives every failure path, so a caller can test the result as well as
        ' mintReturnCode.
        Dim intNextDocumentNo As Integer = -1


        Dim cnDocumentNo As SqlConnection = New SqlConnection()

        cnDocumentNo.ConnectionString = mdl.ConnectString
        ' Opened outside the Try, so a failure to connect reaches the caller as an exception
        ' instead of setting a return code.
        cnDocumentNo.Open()

        Try

            strSQL = "SELECT DOCUMENT_NO_SEQ,"
            strSQL = strSQL & vbNewLine & " START_RANGE,"
            strSQL = strSQL & vbNewLine & " END_RANGE"
            strSQL = strSQL & vbNewLine & " FROM DSDBA.DOCUMENT_RANGES"
            strSQL = strSQL & vbNewLine & " WHERE DOCUMENT_LABEL = @DocumentLabel"
            ' The lowest open range first, as SetNextDocumentNumber writes back to it.
            strSQL = strSQL & vbNewLine & " ORDER BY CASE WHEN DOCUMENT_NO_SEQ < END_RANGE THEN 0 ELSE 1 END, START_RANGE"

            Dim cmdDocumentNo As SqlCommand = New SqlCommand(strSQL, cnDocumentNo)
            ' A Nothing label is sent as an empty string.
            cmdDocumentNo.Parameters.AddWithValue("@DocumentLabel", If(strLabel, ""))
            Dim daDocumentNo As SqlDataAdapter = New SqlDataAdapter()
            Dim dsDocumentNo As DataSet = New DataSet("dsLookup")

            daDocumentNo.SelectCommand = cmdDocumentNo
            daDocumentNo.Fill(dsDocumentNo, "NextSeq")

            ' Only the first row is used. With no range for the label, Rows(0) throws and the
            ' Catch records 1820 rather than 1110.
            Dim objrowDocumentNo As DataRow = dsDocumentNo.Tables(0).Rows(0)

            ' Columns by position: 0 is DOCUMENT_NO_SEQ, 1 START_RANGE, 2 END_RANGE. A range is
            ' usable only while the sequence is strictly below its end, so END_RANGE itself is the
            ' last number returned and a sequence equal to it counts as exhausted.
            If objrowDocumentNo(0) < objrowDocumentNo(2) Then

                ' A sequence of 0 is treated as unused: the result is START_RANGE itself, not 1.
                If objrowDocumentNo(0) = 0 Then

                    intNextDocumentNo = objrowDocumentNo(1)

                Else

                    intNextDocumentNo = objrowDocumentNo(0) + 1

                End If

            Else

                ' Because the ORDER BY puts rows with DOCUMENT_NO_SEQ below END_RANGE first,
                ' reaching this branch means no range for the label has that property.
                mstrImportStatus = "Failed"
                mintReturnCode = 1110

            End If

            daDocumentNo = Nothing
            dsDocumentNo = Nothing


        Catch objException As Exception
            ' Any database or conversion error ends here; the exception is swallowed, so the Close
            ' below still runs.
            mstrImportStatus = "Failed"
            mintReturnCode = 1820

        End Try

        cnDocumentNo.Close()

        Return intNextDocumentNo

    End Function

    ''' <summary>
    ''' Resets the status fields, deletes or keeps any existing quotation, then loads the template
    ''' that supplies document defaults. The template is found by mintPrototypeNo when it is
    ''' non-zero, otherwise by strTemplateLabel; with neither, it fails with 1090 before anything is
    ''' deleted. Code 1010 means the template was not found, 1070 any exception while loading or
    ''' copying it.
    ''' </summary>
    Public Sub SetUpQuotation(ByVal blnHasBoQs As Boolean, Optional ByRef strTemplateLabel As String = "")

        Dim pt As clsPrototype
        mstrImportStatus = "OK"
        mintReturnCode = 1000
        ' mstrPostValues is replaced only after a template loads, so every early exit leaves it at
        ' N.
        mstrPostValues = "N"

        ' Example: mintPrototypeNo 0 with label "" fails with 1090; mintPrototypeNo 0 with label
        ' "QUOTE" goes on to a lookup by label.
        If mintPrototypeNo = 0 And strTemplateLabel = "" Then

            mstrImportStatus = "Failed"
            mintReturnCode = 1090

            Exit Sub

        End If

        ' With mblnForceUpdateNotNew the quotation is deleted with a first argument of True;
        ' otherwise it is deleted with False unless a new revision is being created, in which case
        ' it is kept. DeleteQuotation runs outside the Try, so its exceptions reach the caller.
        If mstrQuotationNo <> "" Then

            If mblnForceUpdateNotNew = True Then

                ' Delete the quotation.

                DeleteQuotation(True, False, blnHasBoQs)

            Else


                If mblnCreatingNewRevision = True Then

                    ' Do nothing.

                Else

                    ' Delete the quotation.

                    DeleteQuotation(False, False, blnHasBoQs)

                End If

            End If

        End If

        ' Get the job template, which contains defaults.

        Try

            ' Deletion has already happened by now, so a 1010 or 1070 failure still leaves the old
            ' quotation deleted.
            pt = New clsPrototype

            pt.ConnectString = mdl.ConnectString
            pt.Company = mdl.CompanyCode


            ' A non-zero number takes precedence; the label is ignored whenever mintPrototypeNo is
            ' set.
            If mintPrototypeNo = 0 Then
                If Not pt.RetrieveTemplateFromLabel(strTemplateLabel) Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1010
                    Exit Sub
                End If
            Else
                pt.PrototypeNo = mintPrototypeNo
                If Not pt.Retrieve Then
                    mstrImportStatus = "Failed"
                    mintReturnCode = 1010
                    Exit Sub
                End If
            End If

            ' Module, company and document fields are always overwritten from the template; the
            ' fields below change only when the template holds a non-empty or positive value, so
            ' values set before this call survive a blank template field.
            mstrModule = "SA"

            mstrCompany = pt.Company
            mstrDocumentType = pt.DocumentType
            mstrDocLabel = pt.DocumentLabel
            mstrDocumentTitle = pt.DocumentTitle
            mstrPostValues = pt.PostValues

            If pt.TaxCode <> "" Then mstrOverrideVatCode = pt.TaxCode

            If pt.DeliveryTerms > 0 Then mintDeliveryTerms = pt.DeliveryTerms
            If pt.Transport > 0 Then mintTransport = pt.Transport
            If pt.TransactionType <> "" Then mstrTransactionType = pt.TransactionType
            If pt.CountryOfOrigin > 0 Then mintCountryOfOrigin = pt.CountryOfOrigin
            If pt.EuCountry > 0 Then mintEuCountry = pt.EuCountry

            ' Records the number of a template found by label, so a later call on this object
            ' looks it up by number.
            If mintPrototypeNo = 0 Then mintPrototypeNo = pt.PrototypeNo

            mblnUsingDK = GetUsingDK()

        Catch objException As Exception

            ' Fields copied before the exception keep their new values; nothing is rolled back.
            mstrImportStatus = "Failed"
            mintReturnCode = 1070

        End Try

    End Sub

    ''' <summary>
    ''' Reads the posting nominal and, unless mblnUseClientAccountAddress is set, the address, title
    ''' and address id of mstrLedger and mstrAccount. The query varies with mdl.DreamVersion and
    ''' blnForceDSDBA, but every variant returns twelve columns in one order that the reader below
    ''' relies on by position: 0 and 1 nominal candidates, 2 to 9 address, 10 title, 11 address id.
    ''' </summary>
    Public Sub PopulateAccountAddress(ByVal blnForceDSDBA As Boolean)

        Dim strSQL As String

        Dim paDocAddress As clsAddress

        Dim cn As SqlConnection = New SqlConnection()

        cn.ConnectionString = mdl.ConnectString
        cn.Open()

        Try

            ' DreamVersion 0 reads the DSDBA tables and ignores blnForceDSDBA; its address id
            ' column is a constant 0.
            If mdl.DreamVersion = 0 Then

                strSQL = "SELECT (SELECT NOMINAL FROM DSDBA.LEDGERS WHERE LEDGER = @Ledger),"
                strSQL = strSQL & vbNewLine & " (SELECT NOMINAL FROM DSDBA.POSTING_NOMINALS WHERE LEDGER = @Ledger AND COMPANY = @Company),"
                strSQL = strSQL & vbNewLine & " A.ADDRESSNAME,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS1,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS2,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS3,"
                strSQL = strSQL & vbNewLine & " A.POSTTOWN,"
                ' With SQL Server's default null handling, a null in either postcode part makes
                ' the whole column null, so Postcode is then left unset; otherwise "AB1" and "2CD"
                ' give "AB1 2CD".
                strSQL = strSQL & vbNewLine & " A.POSTCODE1 + ' ' + A.POSTCODE2,"
                strSQL = strSQL & vbNewLine & " A.COUNTY,"
                strSQL = strSQL & vbNewLine & " A.COUNTRY,"
                strSQL = strSQL & vbNewLine & " A.TITLE,"
                strSQL = strSQL & vbNewLine & " 0"
                strSQL = strSQL & vbNewLine & " FROM DSDBA.ACCOUNTS A"
                strSQL = strSQL & vbNewLine & " WHERE A.LEDGER = @Ledger"
                strSQL = strSQL & vbNewLine & " AND A.ACCOUNT = @Account" & vbNewLine

            Else

                If blnForceDSDBA = True Then


                    ' Here the two nominal columns are fixed literals, so column 0 is never null
                    ' and mstrNominal becomes 'SPOOFNOM1'.
                    strSQL = "SELECT 'SPOOFNOM1',"
                    strSQL = strSQL & vbNewLine & " 'SPOOFNOM2',"
                    strSQL = strSQL & vbNewLine & " A.ADDRESSNAME,"
                    strSQL = strSQL & vbNewLine & " A.ADDRESS1,"
                    strSQL = strSQL & vbNewLine & " A.ADDRESS2,"
                    strSQL = strSQL & vbNewLine & " A.ADDRESS3,"
                    strSQL = strSQL & vbNewLine & " A.POSTTOWN,"
                    strSQL = strSQL & vbNewLine & " A.POSTCODE1 + ' ' + A.POSTCODE2,"
                    strSQL = strSQL & vbNewLine & " A.COUNTY,"
                    strSQL = strSQL & vbNewLine & " A.COUNTRY,"
                    strSQL = strSQL & vbNewLine & " A.TITLE,"
                    strSQL = strSQL & vbNewLine & " 0 AS ADDRESS_ID"
                    strSQL = strSQL & vbNewLine & " FROM DSDBA.ACCOUNTS A"
                    strSQL = strSQL & vbNewLine & " WHERE A.LEDGER = @Ledger"
                    strSQL = strSQL & vbNewLine & " AND A.ACCOUNT = @Account" & vbNewLine


                Else

                    strSQL = "SELECT (SELECT NOMINAL FROM SQSDBA.M_LEDGER WHERE LEDGER = @Ledger),"
                    strSQL = strSQL & vbNewLine & " (SELECT NOMINAL FROM DSDBA.POSTING_NOMINALS WHERE LEDGER = @Ledger AND COMPANY = @Company),"
                    strSQL = strSQL & vbNewLine & " NA.ADDRESSNAME,"
                    strSQL = strSQL & vbNewLine & " NA.ADDRESS1,"
                    strSQL = strSQL & vbNewLine & " NA.ADDRESS2,"
                    strSQL = strSQL & vbNewLine & " NA.ADDRESS3,"
                    strSQL = strSQL & vbNewLine & " NA.POSTTOWN,"
                    strSQL = strSQL & vbNewLine & " NA.POSTCODE1 + ' ' + NA.POSTCODE2,"
                    strSQL = strSQL & vbNewLine & " NA.COUNTY,"
                    strSQL = strSQL & vbNewLine & " NA.COUNTRY,"
                    strSQL = strSQL & vbNewLine & " A.TITLE,"
                    ' Picks the account's type A address, taking first the one whose
                    ' DEFAULT_ADDRESS sorts highest, and gives 0 through ISNULL when the account
                    ' has none.
                    strSQL = strSQL & vbNewLine & " (SELECT ISNULL((SELECT TOP 1 ADDRESS_ID FROM DSDBA.ADDRESSES WHERE LEDGER = @Ledger"
                    strSQL = strSQL & vbNewLine & " AND COMPANY = @Company AND ACCOUNT = @Account AND ADDRESS_TYPE = 'A' ORDER BY DEFAULT_ADDRESS DESC),0))"
                    strSQL = strSQL & vbNewLine & " FROM SQSDBA.M_ACCOUNT A"
                    strSQL = strSQL & vbNewLine & " INNER JOIN SQSDBA.M_NAMEACCOUNT NA"
                    strSQL = strSQL & vbNewLine & " ON A.LEDGER = NA.LEDGER"
                    strSQL = strSQL & vbNewLine & " AND A.ACCOUNT = NA.ACCOUNT"
                    strSQL = strSQL & vbNewLine & " WHERE A.LEDGER = @Ledger"
                    strSQL = strSQL & vbNewLine & " AND A.ACCOUNT = @Account"


                End If

            End If

            Dim cmd As SqlCommand = New SqlCommand(strSQL, cn)
            ' Every parameter is added even when the chosen text does not use it, such as @Company
            ' in the forced variant; Nothing values are sent as empty strings.
            cmd.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            Dim da As SqlDataAdapter = New SqlDataAdapter()
            Dim ds As DataSet = New DataSet("dsLookup")

            da.SelectCommand = cmd
            ' Only the first returned row is read; further matches are ignored.
            da.Fill(ds, "AccAddress")

            ' Zero rows and exceptions both report 1020, so the code alone does not tell them
            ' apart.
            If ds.Tables(0).Rows.Count = 0 Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1020
            Else

                'populate the address data.

                Dim objrow As DataRow = ds.Tables(0).Rows(0)

                ' The ledger nominal wins; the company posting nominal in column 1 is used only
                ' when column 0 is null.
                If Not objrow.IsNull(0) Then
                    mstrNominal = objrow(0)
                Else
                    mstrNominal = objrow(1)
                End If

                ' When the client account address is in use, only the nominal changes;
                ' mpaDocAddress, mstrAccountTitle and mintAddressId keep their earlier values.
                If Not mblnUseClientAccountAddress Then

                    paDocAddress = New clsAddress

                    ' A null column leaves that property of the new clsAddress as constructed.
                    If Not objrow.IsNull(2) Then paDocAddress.AddressName = (objrow(2))
                    If Not objrow.IsNull(3) Then paDocAddress.Address1 = (objrow(3))
                    If Not objrow.IsNull(4) Then paDocAddress.Address2 = (objrow(4))
                    If Not objrow.IsNull(5) Then paDocAddress.Address3 = (objrow(5))
                    If Not objrow.IsNull(6) Then paDocAddress.PostTown = (objrow(6))
                    If Not objrow.IsNull(7) Then paDocAddress.Postcode = (objrow(7))
                    If Not objrow.IsNull(8) Then paDocAddress.County = (objrow(8))
                    If Not objrow.IsNull(9) Then paDocAddress.Country = (objrow(9))
                    If Not objrow.IsNull(10) Then mstrAccountTitle = (objrow(10))

                    mpaDocAddress = paDocAddress
                    mintAddressId = (objrow(11))

                End If

            End If


            da = Nothing
            ds = Nothing

        Catch objException As Exception

            mstrImportStatus = "Failed"
            mintReturnCode = 1020

        End Try

        ' Every exception inside the Try is caught, so the connection closes on each path where it
        ' opened.
        cn.Close()

    End Sub

    ''' <summary>
    ''' Fills mpaDelyAddress using up to two queries on one connection. The first reads either the
    ''' main account's address from DSDBA.ACCOUNTS (blnForceDSDBA) or a row of DSDBA.ADDRESSES; only
    ''' if it returns nothing does a second query read the name-and-address record of strDelLedger
    ''' and strDelAccount. Both return eight columns in the same order; no row from either, or any
    ''' exception, gives 1030.
    ''' </summary>
    Public Sub PopulateDeliveryAddress(ByVal blnForceDSDBA As Boolean, Optional ByVal strDelLedger As String = "",
                                       Optional ByVal strDelAccount As String = "")

        Dim strSQL As String
        Dim paDelyAddress As clsAddress

        Dim cn As SqlConnection = New SqlConnection()

        cn.ConnectionString = mdl.ConnectString
        cn.Open()

        Try

            ' The forced branch binds mstrLedger and mstrAccount and ignores the delivery
            ' arguments, though the fallback below still uses them.
            If blnForceDSDBA = True Then


                strSQL = "SELECT A.ADDRESSNAME,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS1,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS2,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS3,"
                strSQL = strSQL & vbNewLine & " A.POSTTOWN,"
                strSQL = strSQL & vbNewLine & " A.POSTCODE1 + ' ' + A.POSTCODE2,"
                strSQL = strSQL & vbNewLine & " A.COUNTY,"
                strSQL = strSQL & vbNewLine & " A.COUNTRY"
                strSQL = strSQL & vbNewLine & " FROM DSDBA.ACCOUNTS A"
                strSQL = strSQL & vbNewLine & " WHERE A.LEDGER = @Ledger"
                strSQL = strSQL & vbNewLine & " AND A.ACCOUNT = @Account" & vbNewLine


            Else

                strSQL = "SELECT DA.ADDRESS_NAME,"
                strSQL = strSQL & vbNewLine & " DA.ADDRESS1,"
                strSQL = strSQL & vbNewLine & " DA.ADDRESS2,"
                strSQL = strSQL & vbNewLine & " DA.ADDRESS3,"
                strSQL = strSQL & vbNewLine & " DA.POST_TOWN,"
                strSQL = strSQL & vbNewLine & " DA.POSTCODE,"
                strSQL = strSQL & vbNewLine & " DA.COUNTY,"
                strSQL = strSQL & vbNewLine & " DA.COUNTRY"
                strSQL = strSQL & vbNewLine & " FROM DSDBA.ADDRESSES DA"

                ' Both delivery arguments are needed to select the account's default address of
                ' type A and sub type A; if either is empty the row is chosen by
                ' mintDelyAddressId. Example: strDelLedger "SL" with strDelAccount "" uses the
                ' address id.
                If strDelLedger <> "" And strDelAccount <> "" Then

                    strSQL = strSQL & vbNewLine & " WHERE DA.LEDGER = @DelLedger"
                    strSQL = strSQL & vbNewLine & " AND DA.ACCOUNT = @DelAccount"
                    strSQL = strSQL & vbNewLine & " AND DA.ADDRESS_TYPE = 'A'"
                    strSQL = strSQL & vbNewLine & " AND DA.SUB_TYPE = 'A'"
                    strSQL = strSQL & vbNewLine & " AND DA.DEFAULT_ADDRESS = 'Y'" & vbNewLine

                Else

                    strSQL = strSQL & vbNewLine & " WHERE DA.ADDRESS_ID = " & mintDelyAddressId & vbNewLine

                End If

            End If

            ' All four parameters are bound whichever text was built; SqlCommand accepts
            ' parameters the text never references.
            Dim cmd As SqlCommand = New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            cmd.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            cmd.Parameters.AddWithValue("@DelLedger", If(strDelLedger, ""))
            cmd.Parameters.AddWithValue("@DelAccount", If(strDelAccount, ""))
            Dim da As SqlDataAdapter = New SqlDataAdapter()
            Dim ds As DataSet = New DataSet("dsLookup")

            da.SelectCommand = cmd
            da.Fill(ds, "DelAddress")

            ' The fallback runs only on an empty first result and replaces cmd, da and ds, so the
            ' check below tests the fallback's rows.
            If ds.Tables(0).Rows.Count = 0 Then

                strSQL = "SELECT NA.ADDRESSNAME,"
                strSQL = strSQL & vbNewLine & " NA.ADDRESS1,"
                strSQL = strSQL & vbNewLine & " NA.ADDRESS2,"
                strSQL = strSQL & vbNewLine & " NA.ADDRESS3,"
                strSQL = strSQL & vbNewLine & " NA.POSTTOWN,"
                strSQL = strSQL & vbNewLine & " NA.POSTCODE1 + ' ' + NA.POSTCODE2,"
                strSQL = strSQL & vbNewLine & " NA.COUNTY,"
                strSQL = strSQL & vbNewLine & " NA.COUNTRY"

                ' A non-zero DreamVersion reads SQSDBA.M_NAMEACCOUNT with no company filter;
                ' version 0 reads DSDBA.ACCOUNTS restricted to mstrCompany.
                If mdl.DreamVersion > 0 Then

                    strSQL = strSQL & vbNewLine & " FROM SQSDBA.M_NAMEACCOUNT NA"
                    strSQL = strSQL & vbNewLine & " WHERE NA.LEDGER = @DelLedger"
                    strSQL = strSQL & vbNewLine & " AND NA.ACCOUNT = @DelAccount" & vbNewLine

                Else

                    strSQL = strSQL & vbNewLine & " FROM DSDBA.ACCOUNTS NA"
                    strSQL = strSQL & vbNewLine & " WHERE NA.COMPANY = @Company"
                    strSQL = strSQL & vbNewLine & " AND NA.LEDGER = @DelLedger"
                    strSQL = strSQL & vbNewLine & " AND NA.ACCOUNT = @DelAccount" & vbNewLine

                End If

                cmd = New SqlCommand(strSQL, cn)
                cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                ' Omitted delivery arguments bind as empty strings, so the fallback then looks for
                ' an account with an empty ledger and account.
                cmd.Parameters.AddWithValue("@DelLedger", If(strDelLedger, ""))
                cmd.Parameters.AddWithValue("@DelAccount", If(strDelAccount, ""))
                da = New SqlDataAdapter()
                ds = New DataSet("dsLookup")

                da.SelectCommand = cmd
                da.Fill(ds, "DelAddress")

            End If

            If ds.Tables(0).Rows.Count = 0 Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1030
            Else

                Dim objrow As DataRow = ds.Tables(0).Rows(0)

                paDelyAddress = New clsAddress

                ' Columns 0 to 7 map to name, three address lines, town, postcode, county and
                ' country; a null column leaves that property unset.
                If Not objrow.IsNull(0) Then paDelyAddress.AddressName = (objrow(0))
                If Not objrow.IsNull(1) Then paDelyAddress.Address1 = (objrow(1))
                If Not objrow.IsNull(2) Then paDelyAddress.Address2 = (objrow(2))
                If Not objrow.IsNull(3) Then paDelyAddress.Address3 = (objrow(3))
                If Not objrow.IsNull(4) Then paDelyAddress.PostTown = (objrow(4))
                If Not objrow.IsNull(5) Then paDelyAddress.Postcode = (objrow(5))
                If Not objrow.IsNull(6) Then paDelyAddress.County = (objrow(6))
                If Not objrow.IsNull(7) Then paDelyAddress.Country = (objrow(7))

                ' Only a found row replaces mpaDelyAddress; on failure the previous object stays.
                mpaDelyAddress = paDelyAddress

            End If

            da = Nothing
            ds = Nothing

        Catch objException As Exception

            mstrImportStatus = "Failed"
            mintReturnCode = 1030

        End Try

        cn.Close()

    End Sub

    ''' <summary>
    ''' Mirrors PopulateDeliveryAddress for the invoice address, using strInvLedger, strInvAccount
    ''' or mintInvAddressId and filling mpaInvAddress, with 1040 for no row or any exception.
    ''' </summary>
    Public Sub PopulateInvoiceAddress(ByVal blnForceDSDBA As Boolean, Optional ByVal strInvLedger As String = "",
                                      Optional ByVal strInvAccount As String = "")

        Dim strSQL As String
        Dim paInvAddress As clsAddress

        Dim cn As SqlConnection = New SqlConnection()

        cn.ConnectionString = mdl.ConnectString
        cn.Open()

        Try

            ' As for delivery, the forced branch reads the main account by mstrLedger and
            ' mstrAccount.
            If blnForceDSDBA = True Then


                strSQL = "SELECT A.ADDRESSNAME,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS1,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS2,"
                strSQL = strSQL & vbNewLine & " A.ADDRESS3,"
                strSQL = strSQL & vbNewLine & " A.POSTTOWN,"
                strSQL = strSQL & vbNewLine & " A.POSTCODE1 + ' ' + A.POSTCODE2,"
                strSQL = strSQL & vbNewLine & " A.COUNTY,"
                strSQL = strSQL & vbNewLine & " A.COUNTRY"
                strSQL = strSQL & vbNewLine & " FROM DSDBA.ACCOUNTS A"
                strSQL = strSQL & vbNewLine & " WHERE A.LEDGER = @Ledger"
                strSQL = strSQL & vbNewLine & " AND A.ACCOUNT = @Account" & vbNewLine


            Else


                strSQL = "SELECT IA.ADDRESS_NAME,"
                strSQL = strSQL & vbNewLine & " IA.ADDRESS1,"
                strSQL = strSQL & vbNewLine & " IA.ADDRESS2,"
                strSQL = strSQL & vbNewLine & " IA.ADDRESS3,"
                strSQL = strSQL & vbNewLine & " IA.POST_TOWN,"
                strSQL = strSQL & vbNewLine & " IA.POSTCODE,"
                strSQL = strSQL & vbNewLine & " IA.COUNTY,"
                strSQL = strSQL & vbNewLine & " IA.COUNTRY"
                strSQL = strSQL & vbNewLine & " FROM DSDBA.ADDRESSES IA"

                ' Both invoice arguments must be non-empty to use the default-address filter;
                ' otherwise mintInvAddressId picks the row.
                If strInvLedger <> "" And strInvAccount <> "" Then

                    strSQL = strSQL & vbNewLine & " WHERE IA.LEDGER = @InvLedger"
                    strSQL = strSQL & vbNewLine & " AND IA.ACCOUNT = @InvAccount"
                    strSQL = strSQL & vbNewLine & " AND IA.ADDRESS_TYPE = 'A'"
                    strSQL = strSQL & vbNewLine & " AND IA.SUB_TYPE = 'A'"
                    strSQL = strSQL & vbNewLine & " AND IA.DEFAULT_ADDRESS = 'Y'" & vbNewLine

                Else

                    strSQL = strSQL & vbNewLine & " WHERE IA.ADDRESS_ID = " & mintInvAddressId & vbNewLine

                End If

            End If

            Dim cmd As SqlCommand = New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            cmd.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            cmd.Parameters.AddWithValue("@InvLedger", If(strInvLedger, ""))
            cmd.Parameters.AddWithValue("@InvAccount", If(strInvAccount, ""))
            Dim da As SqlDataAdapter = New SqlDataAdapter()
            Dim ds As DataSet = New DataSet("dsLookup")

            da.SelectCommand = cmd
            da.Fill(ds, "InvAddress")

            ' The fallback replaces ds, so the row count tested next is the fallback's.
            If ds.Tables(0).Rows.Count = 0 Then


                strSQL = "SELECT NA.ADDRESSNAME,"
                strSQL = strSQL & vbNewLine & " NA.ADDRESS1,"
                strSQL = strSQL & vbNewLine & " NA.ADDRESS2,"
                strSQL = strSQL & vbNewLine & " NA.ADDRESS3,"
                strSQL = strSQL & vbNewLine & " NA.POSTTOWN,"
                strSQL = strSQL & vbNewLine & " NA.POSTCODE1 + ' ' + NA.POSTCODE2,"
                strSQL = strSQL & vbNewLine & " NA.COUNTY,"
                strSQL = strSQL & vbNewLine & " NA.COUNTRY"

                ' The table choice follows mdl.DreamVersion exactly as in the delivery lookup,
                ' with the company filter only on version 0.
                If mdl.DreamVersion > 0 Then

                    strSQL = strSQL & vbNewLine & " FROM SQSDBA.M_NAMEACCOUNT NA"
                    strSQL = strSQL & vbNewLine & " WHERE NA.LEDGER = @InvLedger"
                    strSQL = strSQL & vbNewLine & " AND NA.ACCOUNT = @InvAccount" & vbNewLine

                Else

                    strSQL = strSQL & vbNewLine & " FROM DSDBA.ACCOUNTS NA"
                    strSQL = strSQL & vbNewLine & " WHERE NA.COMPANY = @Company"
                    strSQL = strSQL & vbNewLine & " AND NA.LEDGER = @InvLedger"
                    strSQL = strSQL & vbNewLine & " AND NA.ACCOUNT = @InvAccount" & vbNewLine

                End If

                cmd = New SqlCommand(strSQL, cn)
                cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                cmd.Parameters.AddWithValue("@InvLedger", If(strInvLedger, ""))
                cmd.Parameters.AddWithValue("@InvAccount", If(strInvAccount, ""))
                da = New SqlDataAdapter()
                ds = New DataSet("dsLookup")

                da.SelectCommand = cmd
                da.Fill(ds, "InvAddress")

            End If

            If ds.Tables(0).Rows.Count = 0 Then
                mstrImportStatus = "Failed"
                mintReturnCode = 1040
            Else

                Dim objrow As DataRow = ds.Tables(0).Rows(0)

                paInvAddress = New clsAddress

                If Not objrow.IsNull(0) Then paInvAddress.AddressName = (objrow(0))
                If Not objrow.IsNull(1) Then paInvAddress.Address1 = (objrow(1))
                If Not objrow.IsNull(2) Then paInvAddress.Address2 = (objrow(2))
                If Not objrow.IsNull(3) Then paInvAddress.Address3 = (objrow(3))
                If Not objrow.IsNull(4) Then paInvAddress.PostTown = (objrow(4))
                If Not objrow.IsNull(5) Then paInvAddress.Postcode = (objrow(5))
                If Not objrow.IsNull(6) Then paInvAddress.County = (objrow(6))
                If Not objrow.IsNull(7) Then paInvAddress.Country = (objrow(7))

                ' A failure leaves any earlier mpaInvAddress in place.
                mpaInvAddress = paInvAddress

            End If

            da = Nothing
            ds = Nothing

        Catch objException As Exception

            ' An empty result and an exception both report 1040.
            mstrImportStatus = "Failed"
            mintReturnCode = 1040

        End Try

        cn.Close()

    End Sub

    ''' <summary>
    ''' Returns True on every call; it reads no fields and sets no status or return code.
    ''' </summary>
    Public Function Validate() As Boolean

        Dim bReturn As Boolean

        bReturn = False

        bReturn = True

        Return bReturn

    End Function

End Class
