Imports System.Data.SqlClient

Partial Public Class clsTaltavelLookups
    ''' <summary>
    ''' Shared lookups, each opening and closing its own connection per call. This one returns True
    ''' unless the summed count reads 0. The default is True, so an error swallowed by the Catch
    ''' reports the nominal as in use. Open sits outside the Try, so a connection failure reaches
    ''' the caller instead.
    ''' </summary>
    Public Shared Function NominalInUse(ByVal dl As clsDatabaseLogon, ByVal strNominal As String) As Boolean
        ' Purpose : Check nominal is not used ANYWHERE on a document,
        '           either as IRIS or Taltavel. Physical or Stock ledgers
        '           (2 nominals on the document) will also need to be looked
        '           for. Nominals can also be on Orders, or Scratch files.
        '   Inputs: Logon, Nominal code.
        '  Returns: True if nominal is in use, False if not.
        Dim blnNominalInUse As Boolean = True

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            'First check IRIS Posting Nominals on Document's Items (DSDBA.DOCUMENT_ITEMS)
            strSQL = "SELECT" & vbNewLine
            ' The outer SELECT has no FROM, so it always returns one row holding the sum of the
            ' three counts. Example: 2 document items + 1 module item + 0 journal 'to' entries =
            ' 3, so the nominal is in use.
            strSQL += " (SELECT COUNT('x')" & vbNewLine
            strSQL += " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            strSQL += " AND NOMINAL = @Nominal" & vbNewLine
            ' Rows whose nominal column holds the literal 'ITEMS' never count, so a strNominal of
            ' "ITEMS" gives 0 and returns False.
            strSQL += " AND NOMINAL <> 'ITEMS')" & vbNewLine

            'Now check Taltavel Posting Nominals on Document in MODULE_ITEMS['to' and 'from' nominals?]

            'Nothing for Requisitioner posting nominal as only for ED 'Assets' Ledgers account

            'Next check Stock ledgers 'physical' nominal and  'work in progress' nominal, only for a document
            strSQL += " + (SELECT COUNT('x')" & vbNewLine
            strSQL += " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            strSQL += " AND NOMINAL_MASK = @Nominal" & vbNewLine
            strSQL += " AND NOMINAL_MASK <> 'ITEMS')" & vbNewLine

            'Next check 'to' nominals on a Journal
            strSQL += " + (SELECT COUNT('x')" & vbNewLine
            strSQL += " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            strSQL += " AND TO_NOMINAL_MASK = @Nominal" & vbNewLine
            strSQL += " AND TO_NOMINAL_MASK <> 'ITEMS')"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            ' Nothing becomes an empty string because a parameter whose Value is Nothing is not
            ' sent and the command fails. An empty code then matches only rows that hold an empty
            ' code. The same applies to every AddWithValue below.
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Nominal", If(strNominal, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' If the return code is 0 then nominal is OK to be used.
                If objDataRow(0) = 0 Then
                    blnNominalInUse = False
                End If
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Catch e As Exception

        End Try
        objSQLConnection.Close()
        Return blnNominalInUse

    End Function

    ''' <summary>
    ''' Returns "Normal", "External", "VAT" or "Control". It is blank when the nominal is not found
    ''' or the Catch swallows an error.
    ''' </summary>
    Public Shared Function GetNominalCategory(ByVal dl As clsDatabaseLogon, ByVal strNominal As String) As String
        ' Purpose : Read nominal category from the SQSDBA.M_NOMINAL table
        '   Inputs: Logon, Nominal code.
        '  Returns: Nominal category (Normal, External, VAT, or Control).
        Dim strNominalCategory As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow
        Dim strType As String

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            strSQL = "SELECT L.TYPE," & vbNewLine
            strSQL += " N.EXTERNALALLOC" & vbNewLine
            strSQL += " FROM SQSDBA.M_NOMINAL N" & vbNewLine
            ' The LEFT JOIN keeps a nominal whose ledger has no M_LEDGER row. L.TYPE is then null
            ' and the category comes from EXTERNALALLOC instead.
            strSQL += " LEFT JOIN SQSDBA.M_LEDGER L" & vbNewLine
            strSQL += " ON L.LEDGER = N.LEDGER" & vbNewLine
            strSQL += " WHERE N.COMPANYCODE = @Company" & vbNewLine
            strSQL += " AND N.NOMINAL = @Nominal"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Nominal", If(strNominal, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count > 0 Then
                ' Only the first row is read, so company and nominal are expected to pick out one
                ' nominal.
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' Work out the category of the nominal.
                ' VAT and Control accounts are held on the ledger.
                If objDataRow.IsNull(0) Then
                    ' Check for external nominal.
                    strType = If(objDataRow.IsNull(1), "", CStr(objDataRow(1)))

                    ' Only 'E' and 'Y' mark an external nominal; any other value is Normal. A null
                    ' EXTERNALALLOC is read as "" and so gives Normal.
                    If strType = "E" _
                    OrElse strType = "Y" Then
                        strNominalCategory = "External"
                    Else
                        strNominalCategory = "Normal"
                    End If
                Else
                    ' When the ledger has a type, EXTERNALALLOC is not looked at, so a nominal on
                    ' a typed ledger is never External.
                    strType = objDataRow(0)

                    ' If this is a ledger type then get
                    ' control accounts from the database.
                    Select Case strType
                        Case "X"
                            strNominalCategory = "VAT"
                        Case "S", "P"
                            strNominalCategory = "Control"
                        Case Else
                            strNominalCategory = "Normal"
                    End Select
                End If
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Catch e As Exception

        End Try

        'Tidy up
        objSQLConnection.Close()

        Return strNominalCategory

    End Function

    ''' <summary>
    ''' strCurrency is written only when a row is found. With no row it keeps the
    ''' caller's value, and a null currency becomes "".
    ''' </summary>
    Public Shared Function GetNominalForLedger(ByVal dl As clsDatabaseLogon, ByVal strLedger As String, ByVal strModule As String, ByRef strCurrency As String) As String
        ' Purpose : Return the nominal for the given module (Items, Fees, etc.)
        '           posted to the ledger in the current CF Ex Code.
        '   Inputs: Logon, Ledger code, Taltavel Module.
        '  Returns: Nominal code.
        Dim strNominal As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            strSQL = "SELECT 1, PN.NOMINAL, N.CURRENCY" & vbNewLine
            strSQL += " FROM DSDBA.POSTING_NOMINALS PN" & vbNewLine
            strSQL += " INNER JOIN SQSDBA.M_NOMINAL N" & vbNewLine
            strSQL += " ON PN.COMPANY = N.COMPANYCODE" & vbNewLine
            strSQL += " AND PN.NOMINAL = N.NOMINAL" & vbNewLine
            strSQL += " WHERE COMPANYCODE = @Company" & vbNewLine
            strSQL += " AND PN.LEDGER = @Ledger" & vbNewLine
            strSQL += " AND PN.MODULE = @Module" & vbNewLine

            ' The UNION ranks rows: rank 1 is the posting nominal set for this ledger and module,
            ' rank 2 is every nominal on the ledger. ORDER BY 1, 2 puts rank 1 first, so the
            ' module's posting nominal wins, and otherwise the first nominal on the ledger in
            ' NOMINAL sort order is used. Example: posting nominal 5000 and ledger nominals 4000
            ' and 5000 give rows (1,5000), (2,4000), (2,5000) and return 5000. With no posting row
            ' the result is 4000.
            strSQL += " UNION" & vbNewLine
            strSQL += " SELECT 2, N.NOMINAL, N.CURRENCY" & vbNewLine
            strSQL += " FROM SQSDBA.M_NOMINAL N" & vbNewLine
            strSQL += " WHERE COMPANYCODE = @Company" & vbNewLine
            strSQL += " AND N.LEDGER = @Ledger" & vbNewLine
            strSQL += " ORDER BY 1, 2"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            objSQLCommand.Parameters.AddWithValue("@Module", If(strModule, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count > 0 Then
                ' The first row is the ranked winner from the ORDER BY.
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' Read return values into the object variables.
                strNominal = objDataRow(1)

                If objDataRow.IsNull(2) Then
                    strCurrency = ""
                Else
                    strCurrency = objDataRow(2)
                End If

            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Finally
            'Tidy up
            objSQLConnection.Close()
        End Try

        Return strNominal

    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty array, when the ledger has no nominals, so callers must test
    ''' for Nothing before reading Length.
    ''' </summary>
    Public Shared Function GetNominalsForLedger(ByVal dl As clsDatabaseLogon, ByVal strLedger As String) As String()
        ' Purpose : Return all nominals for the given ledger in the current CF Ex Code.
        '   Inputs: Logon, Ledger code.
        '  Returns: Nominal code or Electronic Ledger Code.
        Dim strNominals() As String = Nothing

        ' Declare variables.
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim shtRow As Short

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            strSQL = "SELECT NOMINAL" & vbNewLine
            ' There is no ORDER BY, so the array order is whatever the server returns.
            strSQL += " FROM SQSDBA.M_NOMINAL N" & vbNewLine
            strSQL += " WHERE COMPANYCODE = @Company" & vbNewLine
            strSQL += " AND LEDGER = @Ledger"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Ledger", If(strLedger, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Read each result into the array.
            For shtRow = 0 To objDataSet.Tables(0).Rows.Count - 1
                ' The array grows by one element per row, copying its contents each time, and the
                ' index always equals the row index.
                ReDim Preserve strNominals(shtRow)
                strNominals(shtRow) = objDataSet.Tables(0).Rows(shtRow)(0)
            Next shtRow

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Finally
            'Tidy up
            objSQLConnection.Close()
        End Try

        Return strNominals

    End Function

    Public Shared Function NominalIsOnVATLedger(ByVal dl As clsDatabaseLogon, ByVal strNominal As String) As Boolean
        ' Purpose : Look up of a particular nominal on a VAT ledger
        '   Inputs: Logon, Nominal code.
        '  Returns: Boolean, True if VAT ledger has the code, False if not.
        Dim blnNominalInVATLedger As Boolean = False
        ' Declare variables.
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            strSQL = "SELECT 'x'" & vbNewLine
            strSQL += " FROM SQSDBA.M_NOMINAL" & vbNewLine
            ' The subquery takes every ledger of type 'X' in M_LEDGER. The company filter applies
            ' only to M_NOMINAL.
            strSQL += " WHERE LEDGER IN" & vbNewLine
            strSQL += " (SELECT LEDGER" & vbNewLine
            strSQL += " FROM SQSDBA.M_LEDGER" & vbNewLine
            strSQL += " WHERE TYPE = 'X')" & vbNewLine
            strSQL += " AND COMPANYCODE = @Company" & vbNewLine
            strSQL += " AND NOMINAL = @Nominal"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Nominal", If(strNominal, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                ' Exactly one matching row is required; none or several give False.
                blnNominalInVATLedger = True
            End If
            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Finally
            'Tidy up
            objSQLConnection.Close()
        End Try
        Return blnNominalInVATLedger

    End Function

    ''' <summary>
    ''' Returns "" when there is no row, more than one row, or an error.
    ''' </summary>
    Public Shared Function GetLedgerType(ByVal dl As clsDatabaseLogon, ByVal strLedger As String) As String
        ' Purpose : Read the type of the given ledger.
        '   Inputs: Logon, Ledger code.
        '  Returns: Ledger type, blank if not found.
        Dim strLedgerType As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            If dl.DreamVersion = 0 Then
                ' A DreamVersion of 0 reads DSDBA.LEDGERS; any other value reads M_LEDGER.
                strSQL = "SELECT LEDGER_TYPE" & vbNewLine
                strSQL += " FROM DSDBA.LEDGERS" & vbNewLine
            Else
                strSQL = "SELECT TYPE" & vbNewLine

                If dl.MELRETIXDatabase Then
                    ' With no schema given, M_LEDGER resolves against the login's default schema.
                    strSQL += " FROM M_LEDGER" & vbNewLine
                Else
                    strSQL += " FROM SQSDBA.M_LEDGER" & vbNewLine
                End If
            End If

            ' The ledger alone is matched; there is no company filter.
            strSQL += " WHERE LEDGER = @Ledger"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Ledger", If(strLedger, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                strLedgerType = objDataSet.Tables(0).Rows(0)(0)
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Catch e As Exception

        End Try

        'Tidy up
        objSQLConnection.Close()

        Return strLedgerType

    End Function

    Public Shared Function GetLedgerForNominal(ByVal dl As clsDatabaseLogon, ByVal strNominal As String, Optional ByVal blnSecondLedger As Boolean = False) As String
        ' Purpose : Read the ledger (or the second ledger) of the given nominal.
        '   Inputs: Logon, Nominal code, b/l for the second ledger.
        '  Returns: Ledger code, blank if not found.
        Dim strLedger As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            If blnSecondLedger Then
                ' L3LEDGER holds the second ledger. A null value cannot be assigned to the String
                ' result, so it ends in the Catch and "" is returned.
                strSQL = "SELECT L3LEDGER" & vbNewLine
            Else
                strSQL = "SELECT LEDGER" & vbNewLine
            End If

            strSQL += " FROM SQSDBA.M_NOMINAL" & vbNewLine
            strSQL += " WHERE COMPANYCODE = @Company" & vbNewLine
            strSQL += " AND NOMINAL = @Nominal"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Nominal", If(strNominal, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                ' Zero or several rows leave the result as "".
                strLedger = objDataSet.Tables(0).Rows(0)(0)
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Catch e As Exception

        End Try

        'Tidy up
        objSQLConnection.Close()

        Return strLedger

    End Function

    Public Shared Function CheckAccountExsts(ByVal dl As clsDatabaseLogon, ByVal strLedger As String, ByVal strAccount As String, ByVal blnForceFenbeNix As Boolean) As Boolean
        ' Purpose : Checks if a Ledger\Account exists
        '   Inputs: Logon, Ledger code, Account code, b/l to force Taltavel
        '  Returns: True if it's on the DB
        Dim blnLedgerAccountExists As Boolean = False

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            strSQL = "SELECT ACCOUNT" & vbNewLine

            ' A DreamVersion of 0, or blnForceFenbeNix, checks DSDBA.ACCOUNTS; otherwise
            ' SQSDBA.M_ACCOUNT is checked. There is no company filter in either case.
            If dl.DreamVersion = 0 Then
                strSQL += " FROM DSDBA.ACCOUNTS" & vbNewLine
            Else
                If blnForceFenbeNix = True Then
                    strSQL += " FROM DSDBA.ACCOUNTS" & vbNewLine
                Else
                    strSQL += " FROM SQSDBA.M_ACCOUNT" & vbNewLine
                End If
            End If

            strSQL += " WHERE LEDGER = @Ledger" & vbNewLine
            strSQL += " AND ACCOUNT = @Account"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            objSQLCommand.Parameters.AddWithValue("@Account", If(strAccount, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                ' Exactly one row is required; a duplicate ledger and account pair gives False.
                blnLedgerAccountExists = True
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Finally
            'Tidy up
            objSQLConnection.Close()
        End Try

        Return blnLedgerAccountExists

    End Function

    ''' <summary>
    ''' Like NominalInUse, the default is True, so a swallowed error reports the account as in use.
    ''' </summary>
    Public Shared Function AccountInUse(ByVal dl As clsDatabaseLogon, ByVal strAccount As String) As Boolean
        ' Purpose : Check account is not used ANYWHERE on a document,
        '           either as IRIS or Taltavel. Physical or Stock ledgers
        '           (2 accounts on the document) will also need to be looked
        '           for. Accounts can also be on Orders, or Scratch files.
        '   Inputs: Logon, Account code
        '  Returns: True if account is in use, False if not.
        Dim blnAccountInUse As Boolean = True

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Each count matches the account on both its main and L3 column with OR, so a row
            ' holding the code in both columns counts once. Only the account code is matched, not
            ' the ledger, so the same code on any ledger counts as in use. Example: 1 document
            ' item + 0 + 2 journal rows = 3, so the account is in use.
            strSQL = "SELECT" & vbNewLine
            'First check IRIS Posting Ledger\Account on Document's Items (DSDBA.DOCUMENT_ITEMS)
            strSQL += " (SELECT COUNT('x')" & vbNewLine
            strSQL += " FROM DSDBA.DOCUMENT_ITEMS" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            strSQL += " AND (ACCOUNT = @Account" & vbNewLine
            strSQL += " OR L3_ACCOUNT = @Account))" & vbNewLine

            'Now check Taltavel Posting Ledger\Account on Document in MODULE_ITEMS['to' and 'from' ledger\account?]
            strSQL += " + (SELECT COUNT('x')" & vbNewLine
            strSQL += " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            strSQL += " AND (ACCOUNT_MASK = @Account" & vbNewLine
            strSQL += " OR L3_ACCOUNT_MASK = @Account))" & vbNewLine

            'Next check 'to' Ledgers\Account on a Journal
            strSQL += " + (SELECT COUNT('x')" & vbNewLine
            strSQL += " FROM DSDBA.MODULE_ITEMS" & vbNewLine
            strSQL += " WHERE COMPANY = @Company" & vbNewLine
            ' This fragment has no line break; the leading space of the next fragment keeps " OR"
            ' separate.
            strSQL += " AND (TO_ACCOUNT_MASK = @Account"
            strSQL += " OR TO_L3_ACCOUNT_MASK = @Account))" & vbNewLine

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Account", If(strAccount, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' If the return code is 0 then account is OK to be used.
                If objDataRow(0) = 0 Then
                    blnAccountInUse = False
                End If
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Catch e As Exception

        End Try

        'Tidy up
        objSQLConnection.Close()

        Return blnAccountInUse

    End Function

    Public Shared Function GetAccountCodeFromTitle(ByVal dl As clsDatabaseLogon, ByVal strLedger As String, ByVal strAccountTitle As String) As String
        ' Purpose : Convert from a TITLE to the ACCOUNT code for that title.
        '   Inputs: Logon, Ledger Code and the account Title.
        '  Returns: Account code.
        Dim strAccount As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            strSQL = "SELECT ACCOUNT" & vbNewLine
            strSQL += " FROM SQSDBA.M_ACCOUNT" & vbNewLine
            strSQL += " WHERE LEDGER = @Ledger" & vbNewLine
            ' Exactly one account must carry the title. Two accounts with the same title on the
            ' ledger give "".
            strSQL += " AND TITLE = @Title"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            objSQLCommand.Parameters.AddWithValue("@Title", If(strAccountTitle, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' If a result is returned, send it back to the calling sub.
                strAccount = objDataRow(0)
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Catch e As Exception

        End Try

        'Tidy up
        objSQLConnection.Close()

        Return strAccount

    End Function

    Public Shared Function GetAccountCodeFromReferenceText(ByVal dl As clsDatabaseLogon, ByVal strLedger As String, ByVal strReferenceNo As String, ByVal strReferenceText As String) As String
        ' Purpose : Converts the account title & text into the account code.
        '   Inputs: Logon, Ledger code, refrence no & reference text
        '  Returns: Account code.
        Dim strAccount As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            ' Create the SQL query string.
            strSQL = "SELECT ACCOUNT" & vbNewLine
            strSQL += " FROM DSDBA.ACCOUNTS" & vbNewLine
            strSQL += " WHERE LEDGER = @Ledger" & vbNewLine
            ' A column name cannot be a parameter, so it is built from strReferenceNo and
            ' delimited by QuoteName; "2" gives [REFERENCE_2]. A number with no such column raises
            ' a SQL error that the Catch turns into "". There is no company filter.
            strSQL += " AND " & QuoteName("REFERENCE_" & strReferenceNo) & " = @ReferenceText"

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            objSQLCommand.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            objSQLCommand.Parameters.AddWithValue("@ReferenceText", If(strReferenceText, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count = 1 Then
                objDataRow = objDataSet.Tables(0).Rows(0)

                ' If a result is returned, send it back to the calling sub.
                strAccount = objDataRow(0)
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Catch e As Exception

        End Try

        'Tidy up
        objSQLConnection.Close()

        Return strAccount

    End Function

    ''' <summary>
    ''' strWhat is used as a column name through QuoteName, so "ADUT" reads A.[ADUT]. The returned
    ''' text is "", "[blank]" or the value, with numbers converted to text.
    ''' </summary>
    Public Shared Function GetAccountDataFromAccount(ByVal dl As clsDatabaseLogon, ByVal strLedger As String, ByVal strAccount As String, ByVal strWhat As String, Optional ByVal blnDreamNameAccount As Boolean = False, Optional ByVal blnForceTaltavelAccount As Boolean = False, Optional ByVal blnNumeric As Boolean = False, Optional ByVal strSeafoodCurrency As String = "") As String

        '   Inputs: Logon
        '  Returns: Data for the account. Optionally this is not just used for getting the text (didn't want to change the function name though)

        'strWhat should be one of:
        '  ADUT - Description
        '  AVTR - VAT Rate
        '  ARQC - Requisitions Auth Control
        '  V3AV - Blocked Account (NO = 0, YES = 1)
        '  V3AC - Blocked Document (NO = 0, YES = 1)

        'blnNumeric = True when a numeric item is requested

        Dim strAccountData As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        Try
            If blnNumeric = True Then
                ' ISNULL takes the type of its first argument, so a numeric column needs the 0
                ' replacement. A '[blank]' replacement would have to convert to that numeric type
                ' and would fail, so blnNumeric must match the type of the column named by
                ' strWhat.
                strSQL = "SELECT ISNULL(A." & QuoteName(strWhat) & ",0)" & vbNewLine
            Else
                ' A null text value comes back as the literal "[blank]", while no matching row
                ' gives "", so callers can tell the two apart.
                strSQL = "SELECT ISNULL(A." & QuoteName(strWhat) & ",'[blank]')" & vbNewLine
            End If

            If dl.DreamVersion > 0 Then

                ' blnForceTaltavelAccount overrides blnDreamNameAccount and strSeafoodCurrency.
                ' All three are ignored when DreamVersion is 0.
                If blnForceTaltavelAccount = True Then
                    strSQL += " FROM DSDBA.ACCOUNTS A" & vbNewLine
                    strSQL += " WHERE A.COMPANY = @Company"
                    strSQL += " AND A.LEDGER = @Ledger"
                    strSQL += " AND A.ACCOUNT = @Account"
                Else
                    If blnDreamNameAccount = True Then
                        If strSeafoodCurrency <> "" Then
                            ' A non-empty currency picks a per-currency table, so "USD" reads
                            ' SQSDBA.[M_NAMEACCOUNT_USD]. QuoteName wraps the whole table name,
                            ' not just the suffix.
                            strSQL += " FROM SQSDBA." & QuoteName("M_NAMEACCOUNT_" & strSeafoodCurrency) & " A" & vbNewLine
                        Else
                            strSQL += " FROM SQSDBA.M_NAMEACCOUNT A" & vbNewLine
                        End If
                    Else
                        If strSeafoodCurrency <> "" Then
                            strSQL += " FROM SQSDBA." & QuoteName("M_ACCOUNT_" & strSeafoodCurrency) & " A" & vbNewLine
                        Else
                            strSQL += " FROM SQSDBA.M_ACCOUNT A" & vbNewLine
                        End If
                    End If

                    ' The M_ tables are matched on ledger and account only; no company is applied.
                    strSQL += " WHERE A.LEDGER = @Ledger"
                    strSQL += " AND A.ACCOUNT = @Account"
                End If
            Else
                strSQL += " FROM DSDBA.ACCOUNTS A" & vbNewLine
                strSQL += " WHERE A.COMPANY = @Company"
                strSQL += " AND A.LEDGER = @Ledger"
                strSQL += " AND A.ACCOUNT = @Account"
            End If

            ' Create the SQL Command object.
            objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
            ' @Company is added for every branch. SqlCommand accepts a parameter that the text
            ' does not use.
            objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            objSQLCommand.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            objSQLCommand.Parameters.AddWithValue("@Account", If(strAccount, ""))

            ' Create new instances of the SQL Data Adapter
            ' and a Dataset object to hold the results.
            objSQLAdapter = New SqlDataAdapter
            objDataSet = New DataSet("dsLookup")

            ' Fill the Data Adapter with the SQL command object.
            ' Then fill the Dataset with the Data Adapter.
            objSQLAdapter.SelectCommand = objSQLCommand
            objSQLAdapter.Fill(objDataSet, "Lookup")

            ' Check that the Dataset contains the result.
            If objDataSet.Tables(0).Rows.Count > 0 Then
                objDataRow = objDataSet.Tables(0).Rows(0)
                ' Only the first row is read. Convert.ToString turns a numeric result into text,
                ' so 0 becomes "0".
                strAccountData = Convert.ToString(objDataRow(0))
            End If

            ' Close and destroy the Data Adapter and Dataset objects.
            objSQLAdapter = Nothing
            objDataSet = Nothing

        Finally
            'Tidy up
            objSQLConnection.Close()
        End Try

        Return strAccountData

    End Function

    ''' <summary>
    ''' Returns the chosen account column for the account held on the document, or "" when no row
    ''' matches. There is no Catch here, so a SQL error, for example a strWhat that names no column,
    ''' reaches the caller.
    ''' </summary>
    Public Shared Function GetAccountDataFromDocument(ByVal dl As clsDatabaseLogon, ByVal strDocument As String, ByVal strWhat As String, Optional ByVal blnDreamNameAccount As Boolean = False, Optional ByVal blnForceTaltavelAccount As Boolean = False, Optional ByVal strSeafoodCurrency As String = "") As String

        '   Inputs: Logon
        '  Returns: Description of the account for the given document

        'strWhat should be one of:
        '  ADUT - Description

        Dim strAccountData As String = ""

        ' Declare variables
        Dim objSQLConnection As SqlConnection
        Dim strSQL As String
        Dim objSQLCommand As SqlCommand
        Dim objSQLAdapter As SqlDataAdapter
        Dim objDataSet As DataSet
        Dim objDataRow As DataRow

        ' Create a new instance of an SQL Connection
        ' to open a connection to the database.
        objSQLConnection = New SqlConnection
        objSQLConnection.ConnectionString = dl.ConnectString
        objSQLConnection.Open()

        'Create the SQL query string
        strSQL = "SELECT ISNULL(A." & QuoteName(strWhat) & ",'[blank]')" & vbNewLine
        ' The '[blank]' replacement above has no numeric option here, so strWhat must name a
        ' character column. The comma join with its condition in WHERE acts as an inner join: a
        ' document whose ledger and account have no row in the chosen table returns "".
        strSQL += " FROM DSDBA.DOCUMENTS D," & vbNewLine

        If dl.DreamVersion > 0 Then

            If blnForceTaltavelAccount = True Then
                strSQL += " DSDBA.ACCOUNTS A" & vbNewLine
            Else
                If blnDreamNameAccount = True Then
                    If strSeafoodCurrency <> "" Then
                        strSQL += " SQSDBA." & QuoteName("M_NAMEACCOUNT_" & strSeafoodCurrency) & " A" & vbNewLine
                    Else
                        strSQL += " SQSDBA.M_NAMEACCOUNT A" & vbNewLine
                    End If
                Else
                    If strSeafoodCurrency <> "" Then
                        strSQL += " SQSDBA." & QuoteName("M_ACCOUNT_" & strSeafoodCurrency) & " A" & vbNewLine
                    Else
                        strSQL += " SQSDBA.M_ACCOUNT A" & vbNewLine
                    End If
                End If
            End If
        Else
            strSQL += " DSDBA.ACCOUNTS A" & vbNewLine
        End If

        strSQL += " WHERE D.LEDGER = A.LEDGER" & vbNewLine
        strSQL += " AND D.ACCOUNT = A.ACCOUNT" & vbNewLine

        strSQL += " AND D.COMPANY = @Company"
        strSQL += " AND D.DOCUMENT_NO = @Document"

        Try
        ' Create the SQL Command object.
        objSQLCommand = New SqlCommand(strSQL, objSQLConnection)
        objSQLCommand.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        objSQLCommand.Parameters.AddWithValue("@Document", If(strDocument, ""))

        ' Create new instances of the SQL Data Adapter
        ' and a Dataset object to hold the results.
        objSQLAdapter = New SqlDataAdapter
        objDataSet = New DataSet("dsLookup")

        ' Fill the Data Adapter with the SQL command object.
        ' Then fill the Dataset with the Data Adapter.
        objSQLAdapter.SelectCommand = objSQLCommand
        objSQLAdapter.Fill(objDataSet, "Lookup")

        ' Check that the Dataset contains the result.
        If objDataSet.Tables(0).Rows.Count > 0 Then
            objDataRow = objDataSet.Tables(0).Rows(0)
            strAccountData = Convert.ToString(objDataRow(0))
        Else
            'We should always have a document number so something has gone wrong here.
        End If

        ' Close and destroy the Data Adapter and Dataset objects.
        objSQLAdapter = Nothing
        objDataSet = Nothing
        Finally
        objSQLConnection.Close()
        End Try
        Return strAccountData

    End Function

    ''' <summary>
    ''' Wraps the name in brackets and doubles any ']', so "A]B" becomes "[A]]B]" and Nothing
    ''' becomes "[]". This keeps the supplied text as a single identifier in the SQL.
    ''' </summary>
    Private Shared Function QuoteName(ByVal strName As String) As String
        ' Delimits a column or table name for use in the SQL text.
        Return "[" & If(strName, "").Replace("]", "]]") & "]"
    End Function

End Class
