' Fills the document's account, delivery and invoice addresses and its nominal from SQL Server,
' and counts how often an item ID occurs on the document, either among the loaded items or in
' stored DOCUMENT_ITEMS rows. Each lookup opens its own connection from mdl.ConnectString and
' builds SQL whose tables depend on mdl.DreamVersion and an optional cleaned table suffix. It
' binds ledger, company and account as parameters, and copies only the first returned row into a
' new clsAddress kept on the class. The delivery and invoice lookups try the ADDRESSES table first
' and fall back to the account name record when it returns no row. Errors are reported through
' shared fields, not thrown: mstrImportStatus becomes "Failed", mintReturnCode gets a per-method
' code, and mstrErrorMessage holds the text, which is also shown in a message box when
' mdl.TestMode is set.
Imports System.Windows.Forms
Imports System.Math
Imports System.Data.SqlClient

Partial Public Class clsDocument

    'jec 10/07/14 PREX-119 workaround
    'jec 04/06/13 PREX158 Nominal from migrated sales order script

    Public Sub PopulateAccountAddress(Optional ByVal strSeafoodCurrency As String = "")

        'KR 07/11/2018 - populates the account address that must be passed into 
        'eStore as the end customer address, if available

        Dim strSQL As String
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim paAddress As clsAddress

        ' The connection is opened before the Try, so an error from Open reaches the caller
        ' without setting mstrImportStatus or mintReturnCode. Every later path closes the
        ' connection again: the early Exit Sub closes it first, and the normal and Catch paths
        ' close it after End Try.
        cnn = New SqlConnection
        mstrErrorMessage = ""
        cnn.ConnectionString = mdl.ConnectString
        cnn.Open()

        Try
            'Only letters, digits and underscores may form part of a table name
            If strSeafoodCurrency <> "" Then
                ' Strips every character that is not a letter, digit or underscore before the
                ' value is pasted into a table name. For example "EUR-1" becomes "EUR1", giving
                ' SQSDBA.M_ACCOUNT_EUR1. A value made only of stripped characters becomes "" and
                ' so falls through to the unsuffixed tables below.
                strSeafoodCurrency = New String(strSeafoodCurrency.Where(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c).ToArray())
            End If

            ' Any nonzero DreamVersion reads the SQSDBA account and name tables, and zero reads
            ' DSDBA.ACCOUNTS. Both branches return columns in the same order: 0 ledger nominal, 1
            ' company posting nominal, 2 to 9 the address lines, 10 title and 11 address ID. The
            ' reads after the query go by position only, so both branches and the reads must be
            ' changed together.
            If mdl.DreamVersion <> 0 Then
                strSQL = "SELECT (SELECT NOMINAL" & vbCrLf
                strSQL = strSQL & " FROM SQSDBA.M_LEDGER" & vbCrLf
                strSQL = strSQL & " WHERE LEDGER = @Ledger" & "),"
                strSQL = strSQL & vbCrLf & " (SELECT NOMINAL" & vbCrLf
                strSQL = strSQL & " FROM DSDBA.POSTING_NOMINALS" & vbCrLf
                strSQL = strSQL & " WHERE LEDGER = @Ledger" & vbCrLf
                strSQL = strSQL & " AND COMPANY = @Company" & "),"
                strSQL = strSQL & vbCrLf & " NA.ADDRESSNAME,"
                strSQL = strSQL & vbCrLf & " NA.ADDRESS1,"
                strSQL = strSQL & vbCrLf & " NA.ADDRESS2,"
                strSQL = strSQL & vbCrLf & " NA.ADDRESS3,"
                strSQL = strSQL & vbCrLf & " NA.POSTTOWN,"
                ' In SQL Server, a null in either postcode part normally makes the whole
                ' expression null, and the read below then stores "". Two present parts such as
                ' 'AB1' and '2CD' give 'AB1 2CD'.
                strSQL = strSQL & vbCrLf & " NA.POSTCODE1 + ' ' + NA.POSTCODE2,"
                strSQL = strSQL & vbCrLf & " NA.COUNTY,"
                strSQL = strSQL & vbCrLf & " NA.COUNTRY,"
                strSQL = strSQL & vbCrLf & " A.TITLE,"
                ' Picks one ADDRESSES row of type 'A' for this account, taking the highest
                ' DEFAULT_ADDRESS value first, so a 'Y' row is chosen ahead of an 'N' row. ISNULL
                ' turns "no such row" into 0.
                strSQL = strSQL & vbCrLf & " (SELECT ISNULL((SELECT TOP 1 ADDRESS_ID" & vbCrLf
                strSQL = strSQL & " FROM DSDBA.ADDRESSES" & vbCrLf
                strSQL = strSQL & " WHERE LEDGER = @Ledger" & vbCrLf
                strSQL = strSQL & " AND COMPANY = @Company" & vbCrLf
                strSQL = strSQL & " AND ACCOUNT = @Account" & vbCrLf
                strSQL = strSQL & " AND ADDRESS_TYPE = 'A'" & vbCrLf
                strSQL = strSQL & " ORDER BY DEFAULT_ADDRESS DESC),0))" & vbCrLf
                ' The currency suffix swaps both joined tables together, so the account and its
                ' name record always come from the same suffixed pair.
                If strSeafoodCurrency <> "" Then
                    'jec 04/02/08 PREX77
                    strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT_" & strSeafoodCurrency & " A" & vbCrLf
                    strSQL = strSQL & " INNER JOIN SQSDBA.M_NAMEACCOUNT_" & strSeafoodCurrency & " NA" & vbCrLf
                Else
                    strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT A" & vbCrLf
                    strSQL = strSQL & " INNER JOIN SQSDBA.M_NAMEACCOUNT NA" & vbCrLf
                End If
                strSQL = strSQL & " ON A.LEDGER = NA.LEDGER" & vbCrLf
                strSQL = strSQL & " AND A.ACCOUNT = NA.ACCOUNT" & vbCrLf
                strSQL = strSQL & " WHERE A.LEDGER = @Ledger" & vbCrLf
                strSQL = strSQL & " AND A.ACCOUNT = @Account"

            Else
                'KR 04/12/12 PCR307 - need to populate the Account address
                'Should also populate the mstrNominal variable on this class
                strSQL = "SELECT (SELECT NOMINAL" & vbCrLf
                strSQL = strSQL & " FROM DSDBA.LEDGERS" & vbCrLf
                strSQL = strSQL & " WHERE LEDGER = @Ledger" & "),"
                strSQL = strSQL & vbCrLf & " (SELECT NOMINAL" & vbCrLf
                strSQL = strSQL & " FROM DSDBA.POSTING_NOMINALS" & vbCrLf
                strSQL = strSQL & " WHERE LEDGER = @Ledger" & vbCrLf
                strSQL = strSQL & " AND COMPANY = @Company" & "),"
                strSQL = strSQL & vbCrLf & " A.ADDRESSNAME,"
                strSQL = strSQL & vbCrLf & " A.ADDRESS1,"
                strSQL = strSQL & vbCrLf & " A.ADDRESS2,"
                strSQL = strSQL & vbCrLf & " A.ADDRESS3,"
                strSQL = strSQL & vbCrLf & " A.POSTTOWN,"
                strSQL = strSQL & vbCrLf & " A.POSTCODE1 + ' ' + A.POSTCODE2,"
                strSQL = strSQL & vbCrLf & " A.COUNTY,"
                strSQL = strSQL & vbCrLf & " A.COUNTRY,"
                strSQL = strSQL & vbCrLf & " A.TITLE,"
                'KR 04/12/12 PCR307 - not yet sure how to populate this for the school version
                'placeholding it till we get some more information on this
                strSQL = strSQL & vbCrLf & " 0"
                ' In this branch the twelfth column is a literal 0, so the positional read of
                ' column 11 still succeeds and sets mintAccAddressID to 0.
                strSQL = strSQL & vbCrLf & " FROM DSDBA.ACCOUNTS A"
                strSQL = strSQL & vbCrLf & " WHERE A.LEDGER = @Ledger"
                strSQL = strSQL & vbCrLf & " AND A.ACCOUNT = @Account" & vbCrLf
            End If

            cmd = New SqlCommand(strSQL, cnn)
            ' If(x, "") sends an empty string instead of Nothing for an unset field, so the
            ' parameter always has a value and simply matches no row.
            cmd.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            cmd.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            adp = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            adp.SelectCommand = cmd
            adp.Fill(ds, "AccAddress")
            ' An RS document with no account row is not treated as a failure: nothing is assigned
            ' and the method ends normally. Every other document type is marked failed with code
            ' 1020 and returns after closing the connection.
            If ds.Tables(0).Rows.Count = 0 Then
                Select Case mstrDocType
                    Case "RS"
                    Case Else
                        mstrImportStatus = "Failed"
                        'jec 07/04/12 7450 C and D client
                        mintReturnCode = 1020
                        cnn.Close()
                        Exit Sub
                End Select
            Else
                ' Only the first row is used. The query filters on ledger and account, so any
                ' extra rows would come from duplicate name records.
                dr = ds.Tables(0).Rows(0)
                'jdm/kr 04/12/12 PCR307
                If dr.IsNull(0) = False Then
                    ' The ledger-level nominal wins whenever it is not null; otherwise the company
                    ' posting nominal is used. For example, ledger NULL with company 4000 gives
                    ' 4000.
                    mstrNominal = dr(0)
                Else
                    mstrNominal = dr(1)
                End If

                ' When mblnUseClientAccountAddress is True, only the nominal is set. The document
                ' address, account title and mintAccAddressID keep whatever values they already
                ' had.
                If mblnUseClientAccountAddress = False Then
                    paAddress = New clsAddress
                    ' Each database null becomes an empty string, so no field of the new
                    ' clsAddress is left holding DBNull.
                    If dr.IsNull(2) = False Then
                        paAddress.AddressName = dr(2)
                    Else
                        paAddress.AddressName = ""
                    End If
                    If dr.IsNull(3) = False Then
                        paAddress.Address1 = dr(3)
                    Else
                        paAddress.Address1 = ""
                    End If
                    If dr.IsNull(4) = False Then
                        paAddress.Address2 = dr(4)
                    Else
                        paAddress.Address2 = ""
                    End If
                    If dr.IsNull(5) = False Then
                        paAddress.Address3 = dr(5)
                    Else
                        paAddress.Address3 = ""
                    End If
                    If dr.IsNull(6) = False Then
                        paAddress.PostTown = dr(6)
                    Else
                        paAddress.PostTown = ""
                    End If
                    If dr.IsNull(7) = False Then
                        paAddress.Postcode = dr(7)
                    Else
                        paAddress.Postcode = ""
                    End If
                    If dr.IsNull(8) = False Then
                        paAddress.County = dr(8)
                    Else
                        paAddress.County = ""
                    End If
                    If dr.IsNull(9) = False Then
                        paAddress.Country = dr(9)
                    Else
                        paAddress.Country = ""
                    End If
                    'kr130213 account title passed to stANDARD DIMENSION
                    If dr.IsNull(10) = False Then
                        ' A null title leaves mstrAccountTitle unchanged rather than clearing it.
                        mstrAccountTitle = dr(10)
                    End If
                    mpaDocAddress = paAddress
                    ' Set after mpaDocAddress, from column 11. It is 0 when the account has no
                    ' type 'A' address, and also always 0 on the DreamVersion-zero branch.
                    mintAccAddressID = dr(11)
                End If
            End If
            adp = Nothing
            ds = Nothing
        Catch oExc As Exception
            ' Any error from building, running or reading the query lands here. The status and
            ' code 1020 are set, and the method carries on to close the connection.
            mstrImportStatus = "Failed"
            'jec 07/04/12 7450 C and D client
            mintReturnCode = 1020
            mstrErrorMessage = "(clsDocument.PopulateAccountAddress) " & oExc.Message
            If mdl.TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        cnn.Close()

    End Sub

    ''' <summary>
    ''' Builds mpaDelyAddress. It first tries an ADDRESSES row, either the default type/sub-type 'A'
    ''' address of the given delivery ledger and account, or the row whose ID is mintDelAddressID.
    ''' If that returns nothing, it uses the account's name record. strFAO replaces the address
    ''' name, and blnAddressNameOnly keeps every other field unassigned. With no row at all, non-RS
    ''' documents fail with code 1030.
    ''' </summary>
    Public Sub PopulateDeliveryAddress(Optional ByVal strDelLedger As String = "", Optional ByVal strDelAccount As String = "", Optional ByVal strSeafoodCurrency As String = "", Optional ByVal blnAddressNameOnly As Boolean = False, Optional ByVal strFAO As String = "")

        'Retrieve delivery address for use in the SD.

        Dim strSQL As String
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim paAddress As clsAddress

        'kr130213 integrate delivery account address
        cnn = New SqlConnection
        mstrErrorMessage = ""
        cnn.ConnectionString = mdl.ConnectString
        cnn.Open()

        Try
            'Only letters, digits and underscores may form part of a table name
            If strSeafoodCurrency <> "" Then
                ' Same cleaning as in the account lookup; here the suffix only affects the
                ' fallback name-account table.
                strSeafoodCurrency = New String(strSeafoodCurrency.Where(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c).ToArray())
            End If

            strSQL = "SELECT DA.ADDRESS_NAME,"
            strSQL = strSQL & " DA.ADDRESS1,"
            strSQL = strSQL & " DA.ADDRESS2,"
            strSQL = strSQL & " DA.ADDRESS3,"
            strSQL = strSQL & " DA.POST_TOWN,"
            strSQL = strSQL & " DA.POSTCODE,"
            strSQL = strSQL & " DA.COUNTY,"
            strSQL = strSQL & " DA.COUNTRY"
            strSQL = strSQL & " FROM DSDBA.ADDRESSES DA"

            ' Both the ledger and the account must be non-empty to search by account. If either is
            ' missing, the stored mintDelAddressID is used, and an ID of 0 finds a row only if
            ' ADDRESSES holds one with that ID.
            If strDelLedger <> "" And strDelAccount <> "" Then
                strSQL = strSQL & " WHERE DA.LEDGER = @DelLedger"
                strSQL = strSQL & " AND DA.ACCOUNT = @DelAccount"
                strSQL = strSQL & " AND DA.ADDRESS_TYPE = 'A'"
                strSQL = strSQL & " AND DA.SUB_TYPE = 'A'"
                strSQL = strSQL & " AND DA.DEFAULT_ADDRESS = 'Y'"
            Else
                'KR/CH 20/09/2016
                'Mantis 16814 - default address wasn't being used on the SO picking slip, so modified to use the default set up
                'against the client.
                strSQL = strSQL & " WHERE DA.ADDRESS_ID = " & mintDelAddressID
            End If

            cmd = New SqlCommand(strSQL, cnn)
            ' Both parameters are added even when the ID branch is taken; the SQL text then does
            ' not refer to them.
            cmd.Parameters.AddWithValue("@DelLedger", If(strDelLedger, ""))
            cmd.Parameters.AddWithValue("@DelAccount", If(strDelAccount, ""))
            adp = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            adp.SelectCommand = cmd
            adp.Fill(ds, "DelAddress")

            ' The fallback runs only when the first query found nothing. It replaces ds, so the
            ' row check below looks at the fallback result.
            If ds.Tables(0).Rows.Count = 0 Then
                strSQL = "SELECT NA.ADDRESSNAME,"
                strSQL = strSQL & " NA.ADDRESS1,"
                strSQL = strSQL & " NA.ADDRESS2,"
                strSQL = strSQL & " NA.ADDRESS3,"
                strSQL = strSQL & " NA.POSTTOWN,"
                strSQL = strSQL & " NA.POSTCODE1 + ' ' + NA.POSTCODE2,"
                strSQL = strSQL & " NA.COUNTY,"
                strSQL = strSQL & " NA.COUNTRY"
                ' A positive DreamVersion is required here, whereas the account lookup tests for
                ' any nonzero value. Zero or below uses DSDBA.ACCOUNTS with the company filter.
                If mdl.DreamVersion > 0 Then
                    If strSeafoodCurrency <> "" Then
                        'jec 04/02/08 PREX77
                        strSQL = strSQL & " FROM SQSDBA.M_NAMEACCOUNT_" & strSeafoodCurrency & " NA" & vbCrLf
                    Else
                        strSQL = strSQL & " FROM SQSDBA.M_NAMEACCOUNT NA" & vbCrLf
                    End If
                    strSQL = strSQL & " WHERE NA.LEDGER = @DelLedger"
                    strSQL = strSQL & " AND NA.ACCOUNT = @DelAccount"
                Else
                    ' If the first query used the address ID because the ledger or account was
                    ' empty, these filters compare against "" and usually return no row.
                    strSQL = strSQL & " FROM DSDBA.ACCOUNTS NA"
                    strSQL = strSQL & " WHERE NA.COMPANY = @Company"
                    strSQL = strSQL & " AND NA.LEDGER = @DelLedger"
                    strSQL = strSQL & " AND NA.ACCOUNT = @DelAccount"
                End If
                cmd = New SqlCommand(strSQL, cnn)
                cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                cmd.Parameters.AddWithValue("@DelLedger", If(strDelLedger, ""))
                cmd.Parameters.AddWithValue("@DelAccount", If(strDelAccount, ""))
                adp = New SqlDataAdapter
                ds = New DataSet("dsLookup")
                adp.SelectCommand = cmd
                adp.Fill(ds, "DelAddress")
            End If

            ' Same RS rule as the account lookup: an RS document with no delivery row ends quietly
            ' and leaves mpaDelyAddress untouched.
            If ds.Tables(0).Rows.Count = 0 Then
                Select Case mstrDocType
                    Case "RS"
                    Case Else
                        mstrImportStatus = "Failed"
                        'jec 07/04/12 7450 C and D client
                        mintReturnCode = 1030
                        cnn.Close()
                        Exit Sub
                End Select
            Else
                dr = ds.Tables(0).Rows(0)
                paAddress = New clsAddress
                ' A non-empty strFAO is used as the address name in place of the stored one,
                ' whatever the row holds.
                If strFAO <> "" Then
                    paAddress.AddressName = strFAO
                Else
                    If dr.IsNull(0) = False Then
                        paAddress.AddressName = dr(0)
                    Else
                        paAddress.AddressName = ""
                    End If
                End If
                ' When only the name is wanted, the other address fields are not assigned here and
                ' keep whatever clsAddress starts them with.
                If Not blnAddressNameOnly Then
                    If dr.IsNull(1) = False Then
                        paAddress.Address1 = dr(1)
                    Else
                        paAddress.Address1 = ""
                    End If
                    If dr.IsNull(2) = False Then
                        paAddress.Address2 = dr(2)
                    Else
                        paAddress.Address2 = ""
                    End If
                    If dr.IsNull(3) = False Then
                        paAddress.Address3 = dr(3)
                    Else
                        paAddress.Address3 = ""
                    End If
                    If dr.IsNull(4) = False Then
                        paAddress.PostTown = dr(4)
                    Else
                        paAddress.PostTown = ""
                    End If
                    If dr.IsNull(5) = False Then
                        paAddress.Postcode = dr(5)
                    Else
                        paAddress.Postcode = ""
                    End If
                    If dr.IsNull(6) = False Then
                        paAddress.County = dr(6)
                    Else
                        paAddress.County = ""
                    End If
                    If dr.IsNull(7) = False Then
                        paAddress.Country = dr(7)
                    Else
                        paAddress.Country = ""
                    End If
                End If
                ' A fresh clsAddress is always stored, so no earlier delivery address object is
                ' changed in place.
                mpaDelyAddress = paAddress
            End If
            adp = Nothing
            ds = Nothing

        Catch oExc As Exception
            mstrImportStatus = "Failed"
            'jec 07/04/12 7450 C and D client
            mintReturnCode = 1030
            mstrErrorMessage = "(clsDocument.PopulateDeliveryAddress) " & oExc.Message
            If mdl.TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        cnn.Close()

    End Sub

    ''' <summary>
    ''' Builds mpaInvAddress with the same two-step lookup as the delivery address, keyed by the
    ''' invoice ledger and account or by mintInvAddressID. There is no name override or name-only
    ''' mode. Non-RS documents with no row fail with code 1040.
    ''' </summary>
    Public Sub PopulateInvoiceAddress(Optional ByVal strInvLedger As String = "", Optional ByVal strInvAccount As String = "", Optional ByVal strSeafoodCurrency As String = "")

        'Populate the invoice address to be used in SI production.

        Dim strSQL As String
        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim paAddress As clsAddress

        cnn = New SqlConnection
        mstrErrorMessage = ""
        cnn.ConnectionString = mdl.ConnectString
        cnn.Open()

        Try
            'Only letters, digits and underscores may form part of a table name
            If strSeafoodCurrency <> "" Then
                strSeafoodCurrency = New String(strSeafoodCurrency.Where(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c).ToArray())
            End If

            strSQL = "SELECT IA.ADDRESS_NAME,"
            strSQL = strSQL & " IA.ADDRESS1,"
            strSQL = strSQL & " IA.ADDRESS2,"
            strSQL = strSQL & " IA.ADDRESS3,"
            strSQL = strSQL & " IA.POST_TOWN,"
            strSQL = strSQL & " IA.POSTCODE,"
            strSQL = strSQL & " IA.COUNTY,"
            strSQL = strSQL & " IA.COUNTRY"
            strSQL = strSQL & " FROM DSDBA.ADDRESSES IA"

            ' Both values must be non-empty; otherwise the stored mintInvAddressID picks the row.
            If strInvLedger <> "" And strInvAccount <> "" Then
                strSQL = strSQL & " WHERE IA.LEDGER = @InvLedger"
                strSQL = strSQL & " AND IA.ACCOUNT = @InvAccount"
                strSQL = strSQL & " AND IA.ADDRESS_TYPE = 'A'"
                strSQL = strSQL & " AND IA.SUB_TYPE = 'A'"
                strSQL = strSQL & " AND IA.DEFAULT_ADDRESS = 'Y'"
            Else
                strSQL = strSQL & " WHERE IA.ADDRESS_ID = " & mintInvAddressID
            End If

            cmd = New SqlCommand(strSQL, cnn)
            ' These parameters are bound even when the ID branch leaves them unreferenced.
            cmd.Parameters.AddWithValue("@InvLedger", If(strInvLedger, ""))
            cmd.Parameters.AddWithValue("@InvAccount", If(strInvAccount, ""))
            adp = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            adp.SelectCommand = cmd
            adp.Fill(ds, "InvAddress")

            ' Used only when the ADDRESSES lookup is empty. The table choice and filters match the
            ' delivery fallback, keyed on the invoice ledger and account.
            If ds.Tables(0).Rows.Count = 0 Then
                strSQL = "SELECT NA.ADDRESSNAME,"
                strSQL = strSQL & " NA.ADDRESS1,"
                strSQL = strSQL & " NA.ADDRESS2,"
                strSQL = strSQL & " NA.ADDRESS3,"
                strSQL = strSQL & " NA.POSTTOWN,"
                strSQL = strSQL & " NA.POSTCODE1 + ' ' + NA.POSTCODE2,"
                strSQL = strSQL & " NA.COUNTY,"
                strSQL = strSQL & " NA.COUNTRY"
                If mdl.DreamVersion > 0 Then
                    If strSeafoodCurrency <> "" Then
                        'jec 04/02/08 PREX77
                        strSQL = strSQL & " FROM SQSDBA.M_NAMEACCOUNT_" & strSeafoodCurrency & " NA" & vbCrLf
                    Else
                        strSQL = strSQL & " FROM SQSDBA.M_NAMEACCOUNT NA" & vbCrLf
                    End If
                    strSQL = strSQL & " WHERE NA.LEDGER = @InvLedger"
                    strSQL = strSQL & " AND NA.ACCOUNT = @InvAccount"
                Else
                    strSQL = strSQL & " FROM DSDBA.ACCOUNTS NA"
                    strSQL = strSQL & " WHERE NA.COMPANY = @Company"
                    strSQL = strSQL & " AND NA.LEDGER = @InvLedger"
                    strSQL = strSQL & " AND NA.ACCOUNT = @InvAccount"
                End If
                cmd = New SqlCommand(strSQL, cnn)
                cmd.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
                cmd.Parameters.AddWithValue("@InvLedger", If(strInvLedger, ""))
                cmd.Parameters.AddWithValue("@InvAccount", If(strInvAccount, ""))
                adp = New SqlDataAdapter
                ds = New DataSet("dsLookup")
                adp.SelectCommand = cmd
                adp.Fill(ds, "InvAddress")
            End If

            ' An RS document without an invoice row leaves mpaInvAddress as it was and returns
            ' normally.
            If ds.Tables(0).Rows.Count = 0 Then
                Select Case mstrDocType
                    Case "RS"
                    Case Else
                        mstrImportStatus = "Failed"
                        'jec 07/04/12 7450 C and D client
                        mintReturnCode = 1040
                        cnn.Close()
                        Exit Sub
                End Select
            Else
                dr = ds.Tables(0).Rows(0)
                paAddress = New clsAddress
                If dr.IsNull(0) = False Then
                    paAddress.AddressName = dr(0)
                Else
                    paAddress.AddressName = ""
                End If
                If dr.IsNull(1) = False Then
                    paAddress.Address1 = dr(1)
                Else
                    paAddress.Address1 = ""
                End If
                If dr.IsNull(2) = False Then
                    paAddress.Address2 = dr(2)
                Else
                    paAddress.Address2 = ""
                End If
                If dr.IsNull(3) = False Then
                    paAddress.Address3 = dr(3)
                Else
                    paAddress.Address3 = ""
                End If
                If dr.IsNull(4) = False Then
                    paAddress.PostTown = dr(4)
                Else
                    paAddress.PostTown = ""
                End If
                If dr.IsNull(5) = False Then
                    paAddress.Postcode = dr(5)
                Else
                    paAddress.Postcode = ""
                End If
                If dr.IsNull(6) = False Then
                    paAddress.County = dr(6)
                Else
                    paAddress.County = ""
                End If
                If dr.IsNull(7) = False Then
                    paAddress.Country = dr(7)
                Else
                    paAddress.Country = ""
                End If
                ' Replaced only after all eight fields are filled, so a failure partway leaves the
                ' previous invoice address in place.
                mpaInvAddress = paAddress
            End If

            adp = Nothing
            ds = Nothing

        Catch oExc As Exception
            mstrImportStatus = "Failed"
            'jec 07/04/12 7450 C and D client
            mintReturnCode = 1040
            mstrErrorMessage = "(clsDocument.PopulateInvoiceAddres) " & oExc.Message
            If mdl.TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        cnn.Close()

    End Sub

    ''' <summary>
    ''' Counts how many loaded items carry strItem and returns that count minus one. Three matches
    ''' give 2 and no match gives -1. On an error it returns 0 and sets code 1810.
    ''' </summary>
    Public Function GetItemSequence(ByVal strItem As String) As Short
        'Determines the sequence of this item on the document.

        Dim intCount As Short
        Dim intSequence As Short

        GetItemSequence = 0
        mstrErrorMessage = ""

        Try
            ' Starting at -1 makes the result zero-based, so the first matching item yields 0.
            intSequence = -1
            ' mclsItems is walked from index 1 to Count inclusive, which treats the collection as
            ' one-based. An empty collection skips the loop and leaves -1.
            For intCount = 1 To mclsItems.Count()
                If mclsItems(intCount).ItemID = strItem Then
                    intSequence = intSequence + 1
                End If
            Next

            ' Every matching item increments the count, so the result does not depend on where
            ' strItem sits in the list.
            GetItemSequence = intSequence
        Catch oExc As Exception
            mstrImportStatus = "Failed"
            'jec 07/04/12 7450 C and D client
            mintReturnCode = 1810
            mstrErrorMessage = "(clsDocument.GetItemSequence) " & oExc.Message
            If mdl.TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Counts DOCUMENT_ITEMS rows for mstrDocumentNo and strItem and returns the plain count, not
    ''' count minus one. Two stored rows give 2, whereas GetItemSequence with two matching loaded
    ''' items gives 1. Errors set code 1810 and leave the result at 0.
    ''' </summary>
    Public Function GetItemSequenceFromDatabase(ByVal strItem As String) As Short

        'Determines the sequence of this item on the document.

        Dim cnn As SqlConnection
        Dim cmd As SqlCommand
        Dim adp As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        Dim strSQL As String

        GetItemSequenceFromDatabase = 0
        cnn = New SqlConnection
        mstrErrorMessage = ""
        cnn.ConnectionString = mdl.ConnectString
        cnn.Open()

        Try

            ' COUNT(*) with no GROUP BY always yields exactly one row, even when nothing matches,
            ' in which case the value is 0.
            strSQL = "SELECT COUNT(*)" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.DOCUMENT_ITEMS" & vbCrLf
            strSQL = strSQL & " WHERE DOCUMENT_NO = @DocumentNo" & vbCrLf
            strSQL = strSQL & " AND ITEM_ID = @ItemID"

            cmd = New SqlCommand(strSQL, cnn)
            cmd.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            cmd.Parameters.AddWithValue("@ItemID", If(strItem, ""))
            adp = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            adp.SelectCommand = cmd
            adp.Fill(ds, "Lookup")

            ' This check therefore normally passes, and the result stays at its initial 0 only if
            ' the query returns no table rows.
            If ds.Tables(0).Rows.Count = 1 Then
                dr = ds.Tables(0).Rows(0)
                ' The count is converted to Short on assignment.
                GetItemSequenceFromDatabase = ds.Tables(0).Rows(0).Item(0)
            End If

            adp = Nothing
            ds = Nothing

        Catch oExc As Exception
            mstrImportStatus = "Failed"
            'jec 07/04/12 7450 C and D client
            mintReturnCode = 1810
            mstrErrorMessage = "(clsDocument.GetItemSequenceFromDatabase) " & oExc.Message
            If mdl.TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        ' Closed after both the normal and the Catch paths. An error from Open above the Try is
        ' not caught here.
        cnn.Close()

    End Function

End Class
