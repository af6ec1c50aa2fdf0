Imports System.Data.SqlClient

Partial Public Class clsTaltavelLookups

#Region "Stock at Location Clauses (Sales)"

    ''' <summary>
    ''' Sales order twin of SubClauseOS_PO. Returns a string starting with " AND", so it must follow
    ''' a WHERE that already joins D (documents) to DI (document items).
    ''' </summary>
    Public Shared Function SubClauseOS_SO(ByVal blnIncSalesReturns As Boolean, ByVal blnIncUnAuth As Boolean) As String

        ' Common SubClause For All Sales Orders.
        Dim strTemp As String = " AND D.DOCUMENT_TYPE = 'SO'" & vbNewLine
        '1. Qty > Del Qty (or Del Qty - Ret Qty, if Sales Returns required).
        strTemp &= " AND DI.QUANTITY > (ISNULL(DI.DELIVERED_QUANTITY,0)" & vbNewLine
        ' Returned goods are owed to the customer again, so with sales returns they count against
        ' the delivered quantity, as in the outstanding sums of ClauseOOC.
        If blnIncSalesReturns = True Then
            strTemp &= " - ISNULL(DI.RETURNED_QUANTITY,0)" & vbNewLine
        End If
        strTemp &= " )" & vbNewLine
        '2. Sts = 'AO', 'PD', 'PS' (or = 'UO', if Unauth SO's required).
        If blnIncUnAuth = True Then
            strTemp &= " AND D.STATUS IN ('UO','AO','PD','PS')" & vbNewLine
        Else
            strTemp &= " AND D.STATUS IN ('AO','PD','PS')" & vbNewLine
        End If
        '3. Detail Sts not in ZZ or D, and Complete (isnull) = N.
        strTemp &= " AND DI.STATUS NOT IN ('ZZ','D')" & vbNewLine
        strTemp &= " AND ISNULL(DI.COMPLETE,'N') = 'N'"

        SubClauseOS_SO = strTemp

    End Function

#End Region

#Region "Settings, Items and Modules"

    ''' <summary>
    ''' Returns column strSetting of DSDBA.SYSTEM_SETTINGS for the logon's company, or "" when the
    ''' company has no row, the value is null or the column does not exist.
    ''' </summary>
    Public Shared Function GetTaltavelSystemSetting(ByVal dl As clsDatabaseLogon, ByVal strSetting As String) As String

        Dim strReturn As String = ""
        Dim strSQL As String
        Dim dt As DataTable

        ' Only a plain column name can be read; anything else would change the statement.
        If strSetting = "" OrElse Not System.Text.RegularExpressions.Regex.IsMatch(strSetting, "^[A-Za-z0-9_]+$") Then
            Return ""
        End If

        strSQL = "SELECT [" & strSetting & "]" & vbNewLine
        strSQL &= " FROM DSDBA.SYSTEM_SETTINGS" & vbNewLine
        strSQL &= " WHERE COMPANY = @Company"

        ' An unknown column reads as an unset setting (LookupTable gives no rows).
        dt = LookupTable(dl, strSQL, "@Company", If(dl.CompanyCode, ""))

        Try
            If dt.Rows.Count > 0 Then
                If Not dt.Rows(0).IsNull(0) Then
                    strReturn = CStr(dt.Rows(0)(0))
                End If
            End If
        Catch ex As Exception
            ' The column may be of any type; one that can't be read as text is unset too.
            strReturn = ""
        End Try

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns the default sub-location held in DSDBA.STOCKLOCATION_ITEM for the item at the main
    ''' location (see clsTaltavelUpdates.SetDefaultSubLocation), or "" when none is set. With
    ''' blnActiveOnly the default is returned only while that sub-location is active (STATUS 'A').
    ''' </summary>
    Public Shared Function GetDefaultSubLocation(ByVal dl As clsDatabaseLogon, ByVal strItemID As String, ByVal strLocation As String, ByVal blnActiveOnly As Boolean) As String

        Dim strReturn As String = ""
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT TOP 1 SI.SUBLOCATION" & vbNewLine
        strSQL &= " FROM DSDBA.STOCKLOCATION_ITEM SI" & vbNewLine
        If blnActiveOnly Then
            strSQL &= " INNER JOIN DSDBA.STOCK_LOCATIONS SL" & vbNewLine
            strSQL &= " ON SL.COMPANY = SI.COMPANY" & vbNewLine
            strSQL &= " AND SL.STOCK_LOCATION = SI.SUBLOCATION" & vbNewLine
            strSQL &= " AND SL.STATUS = 'A'" & vbNewLine
        End If
        strSQL &= " WHERE SI.COMPANY = @Company" & vbNewLine
        strSQL &= " AND SI.ITEM_ID = @ItemID" & vbNewLine
        strSQL &= " AND SI.STOCK_LOCATION = @Location" & vbNewLine
        strSQL &= " AND SI.SUBLOCATION IS NOT NULL"

        dt = LookupTable(dl, strSQL, "@Company", If(dl.CompanyCode, ""), _
                                     "@ItemID", If(strItemID, ""), _
                                     "@Location", If(strLocation, ""))

        If dt.Rows.Count > 0 Then
            strReturn = CStr(dt.Rows(0)(0))
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns the item that replaces strItemID outside kits (DSDBA.REPLACEMENT_ITEMS with
    ''' REPLACE_WHEN 'A' always or 'N' non-kit), or "" when it has none.
    ''' </summary>
    Public Shared Function GetReplacementNonDK(ByVal dl As clsDatabaseLogon, ByVal strItemID As String) As String

        Dim strReturn As String = ""
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT TOP 1 REPLACE_ITEM_ID" & vbNewLine
        strSQL &= " FROM DSDBA.REPLACEMENT_ITEMS" & vbNewLine
        strSQL &= " WHERE COMPANY = @Company" & vbNewLine
        strSQL &= " AND GENERATED_ITEM_ID = @ItemID" & vbNewLine
        strSQL &= " AND REPLACE_WHEN IN ('A','N')" & vbNewLine
        strSQL &= " AND REPLACE_ITEM_ID IS NOT NULL" & vbNewLine
        strSQL &= " ORDER BY REPLACE_WHEN"

        dt = LookupTable(dl, strSQL, "@Company", If(dl.CompanyCode, ""), _
                                     "@ItemID", If(strItemID, ""))

        If dt.Rows.Count > 0 Then
            strReturn = CStr(dt.Rows(0)(0))
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns DSDBA.ITEMS.AVERAGE_PRICE of the item for the logon's company; 0 when the item is
    ''' missing or has no average price.
    ''' </summary>
    Public Shared Function GetItemAveragePrice(ByVal dl As clsDatabaseLogon, ByVal strItemID As String) As Double

        Dim dblReturn As Double = 0
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT ISNULL(AVERAGE_PRICE,0)" & vbNewLine
        strSQL &= " FROM DSDBA.ITEMS" & vbNewLine
        strSQL &= " WHERE COMPANY = @Company" & vbNewLine
        strSQL &= " AND ITEM_ID = @ItemID"

        dt = LookupTable(dl, strSQL, "@Company", If(dl.CompanyCode, ""), _
                                     "@ItemID", If(strItemID, ""))

        If dt.Rows.Count > 0 Then
            dblReturn = CDbl(dt.Rows(0)(0))
        End If

        Return dblReturn

    End Function

    ''' <summary>
    ''' Returns the program module ("ST", "SA", "PU", ...) of a document type from DSDBA.DOC_TYPES,
    ''' or "" when the type is unknown.
    ''' </summary>
    Public Shared Function GetModuleFromDocType(ByVal dl As clsDatabaseLogon, ByVal strDocType As String) As String

        Dim strReturn As String = ""
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT MODULE" & vbNewLine
        strSQL &= " FROM DSDBA.DOC_TYPES" & vbNewLine
        strSQL &= " WHERE DOCUMENT_TYPE = @DocType"

        dt = LookupTable(dl, strSQL, "@DocType", If(strDocType, ""))

        If dt.Rows.Count > 0 Then
            If Not dt.Rows(0).IsNull(0) Then
                strReturn = Trim(CStr(dt.Rows(0)(0)))
            End If
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns "YEARCODE:PERIOD" for the first accounting period ending on or after dtWhen, as the
    ''' private copies in clsDocument and clsQuotation do: SQSDBA.M_PERIOD when the logon has a
    ''' Dream version (by company from version 300), DSDBA.PERIOD otherwise. "" when none matches.
    ''' </summary>
    Public Shared Function GetYearAndPeriod(ByVal dl As clsDatabaseLogon, ByVal dtWhen As Date) As String

        Dim strReturn As String = ""
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT TOP 1 YEARCODE + ':' + PERIOD" & vbNewLine
        If dl.DreamVersion <> 0 Then
            strSQL &= " FROM SQSDBA.M_PERIOD" & vbNewLine
        Else
            strSQL &= " FROM DSDBA.PERIOD" & vbNewLine
        End If
        strSQL &= " WHERE PERIODEND >= @When" & vbNewLine
        strSQL &= " AND PERIOD IS NOT NULL" & vbNewLine
        strSQL &= " AND PERIOD NOT IN ('R','00','13','14','15','98','99')" & vbNewLine
        If dl.DreamVersion >= 300 Then
            strSQL &= " AND COMPANYCODE = @Company" & vbNewLine
        ElseIf dl.DreamVersion = 0 Then
            strSQL &= " AND COMPANY = @Company" & vbNewLine
        End If
        strSQL &= " ORDER BY PERIODEND"

        dt = LookupTable(dl, strSQL, "@When", dtWhen.Date, _
                                     "@Company", If(dl.CompanyCode, ""))

        If dt.Rows.Count > 0 Then
            If Not dt.Rows(0).IsNull(0) Then
                strReturn = CStr(dt.Rows(0)(0))
            End If
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns the DSDBA.DOC_STATUS description of the document's status, provided the document has
    ''' a line at VAT code strVATCode; "" otherwise.
    ''' </summary>
    Public Shared Function GetTaltavelStatusDescription(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String, ByVal strVATCode As String) As String

        Dim strReturn As String = ""
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT DS.DESCRIPTION" & vbNewLine
        strSQL &= " FROM DSDBA.DOCUMENTS D" & vbNewLine
        strSQL &= " INNER JOIN DSDBA.DOC_STATUS DS" & vbNewLine
        strSQL &= " ON DS.STATUS = D.STATUS" & vbNewLine
        strSQL &= " WHERE D.COMPANY = @Company" & vbNewLine
        strSQL &= " AND D.DOCUMENT_NO = @DocumentNo" & vbNewLine
        strSQL &= " AND EXISTS (SELECT 'x'" & vbNewLine
        strSQL &= " FROM DSDBA.DOCUMENT_ITEMS DI" & vbNewLine
        strSQL &= " WHERE DI.COMPANY = D.COMPANY" & vbNewLine
        strSQL &= " AND DI.DOCUMENT_NO = D.DOCUMENT_NO" & vbNewLine
        strSQL &= " AND DI.TAX_CODE = @VATCode)"

        dt = LookupTable(dl, strSQL, "@Company", If(dl.CompanyCode, ""), _
                                     "@DocumentNo", If(strDocumentNo, ""), _
                                     "@VATCode", If(strVATCode, ""))

        If dt.Rows.Count > 0 Then
            If Not dt.Rows(0).IsNull(0) Then
                strReturn = CStr(dt.Rows(0)(0))
            End If
        End If

        Return strReturn

    End Function

    ''' <summary>
    ''' Returns the one-character division codes of the logon's company run together (for example
    ''' "ABC"), for a LIKE '[...]' pattern. Longer codes are skipped; "" when there are none.
    ''' </summary>
    Public Shared Function GetDivisionListAsString(ByVal dl As clsDatabaseLogon) As String

        Dim strReturn As String = ""
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT DIVISION" & vbNewLine
        strSQL &= " FROM DSDBA.DIVISIONS" & vbNewLine
        strSQL &= " WHERE COMPANY = @Company" & vbNewLine
        strSQL &= " AND LEN(DIVISION) = 1" & vbNewLine
        strSQL &= " ORDER BY DIVISION"

        dt = LookupTable(dl, strSQL, "@Company", If(dl.CompanyCode, ""))

        For Each dr As DataRow In dt.Rows
            ' Characters that have a meaning inside a LIKE set are left out.
            If InStr("[]^-%_'", CStr(dr(0))) = 0 Then
                strReturn &= CStr(dr(0))
            End If
        Next

        Return strReturn

    End Function

#End Region

#Region "Documents"

    ''' <summary>
    ''' Returns the DSDBA.DOCUMENTS row of the document (all columns) for reference and UDI set-up,
    ''' or Nothing when the document does not exist.
    ''' </summary>
    Public Shared Function GetDocumentReferencesAsDatarow(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String) As DataRow

        Dim drReturn As DataRow = Nothing
        Dim strSQL As String
        Dim dt As DataTable

        strSQL = "SELECT *" & vbNewLine
        strSQL &= " FROM DSDBA.DOCUMENTS" & vbNewLine
        strSQL &= " WHERE COMPANY = @Company" & vbNewLine
        strSQL &= " AND DOCUMENT_NO = @DocumentNo"

        dt = LookupTable(dl, strSQL, "@Company", If(dl.CompanyCode, ""), _
                                     "@DocumentNo", If(strDocumentNo, ""))

        If dt.Rows.Count > 0 Then
            drReturn = dt.Rows(0)
        End If

        Return drReturn

    End Function

    ''' <summary>
    ''' Returns the documents cross-referenced with strDocumentNo in DSDBA.DOCUMENT_XREF (any shared
    ''' MATCH_NO) whose type is in strDocTypes, a bracketed list such as "('DS')" or "('DS','SO')";
    ''' an empty list allows every type. Column DOCUMENT_NO, then DOCUMENT_TYPE. The table is empty,
    ''' never Nothing, when there are none.
    ''' </summary>
    Public Shared Function GetRelatedDocumentsAsDatatable(ByVal dl As clsDatabaseLogon, ByVal strDocumentNo As String, ByVal strDocTypes As String) As DataTable

        Dim dtReturn As DataTable
        Dim strSQL As String
        Dim strTypes() As String = Nothing
        Dim intType As Integer
        Dim objParams As New List(Of Object)

        ' The list is taken apart into single codes, each sent as a parameter.
        strDocTypes = Replace(Replace(Replace(If(strDocTypes, ""), "(", ""), ")", ""), "'", "")
        If Trim(strDocTypes) <> "" Then
            strTypes = Split(strDocTypes, ",")
        End If

        strSQL = "SELECT DISTINCT X1.DOCUMENT_NO," & vbNewLine
        strSQL &= " X1.DOCUMENT_TYPE" & vbNewLine
        strSQL &= " FROM DSDBA.DOCUMENT_XREF X1" & vbNewLine
        strSQL &= " INNER JOIN DSDBA.DOCUMENTS D" & vbNewLine
        strSQL &= " ON D.DOCUMENT_NO = X1.DOCUMENT_NO" & vbNewLine
        strSQL &= " WHERE X1.MATCH_NO IN (SELECT X2.MATCH_NO" & vbNewLine
        strSQL &= " FROM DSDBA.DOCUMENT_XREF X2" & vbNewLine
        strSQL &= " WHERE X2.DOCUMENT_NO = @DocumentNo)" & vbNewLine
        strSQL &= " AND X1.DOCUMENT_NO <> @DocumentNo" & vbNewLine
        strSQL &= " AND D.COMPANY = @Company" & vbNewLine
        If Not strTypes Is Nothing Then
            strSQL &= " AND X1.DOCUMENT_TYPE IN ("
            For intType = 0 To strTypes.Length - 1
                If intType > 0 Then strSQL &= ","
                strSQL &= "@Type" & intType
            Next
            strSQL &= ")" & vbNewLine
        End If
        strSQL &= " ORDER BY X1.DOCUMENT_NO"

        objParams.Add("@DocumentNo") : objParams.Add(If(strDocumentNo, ""))
        objParams.Add("@Company") : objParams.Add(If(dl.CompanyCode, ""))
        If Not strTypes Is Nothing Then
            For intType = 0 To strTypes.Length - 1
                objParams.Add("@Type" & intType) : objParams.Add(Trim(strTypes(intType)))
            Next
        End If

        dtReturn = LookupTable(dl, strSQL, objParams.ToArray())

        If dtReturn.Columns.Count = 0 Then
            ' The query failed: an empty table with the two columns.
            dtReturn.Columns.Add("DOCUMENT_NO")
            dtReturn.Columns.Add("DOCUMENT_TYPE")
        Else
            ' Handed out on its own, not inside the lookup's DataSet.
            dtReturn.DataSet.Tables.Remove(dtReturn)
        End If

        Return dtReturn

    End Function

#End Region

#Region "Lookup Helper"

    ''' <summary>
    ''' Runs strSQL on a new connection to dl.ConnectString and returns its rows, table "Lookup" of
    ''' a DataSet "dsLookup". objNameValues holds parameter names each followed by its value, sent
    ''' with AddWithValue. The connection is opened outside the Try, so a bad connection throws to
    ''' the caller; a failing query gives an empty table "Lookup" without columns.
    ''' </summary>
    Private Shared Function LookupTable(ByVal dl As clsDatabaseLogon, ByVal strSQL As String, ByVal ParamArray objNameValues() As Object) As DataTable

        Dim dtReturn As DataTable
        Dim cn As New SqlConnection
        Dim intParam As Integer

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Try
            Dim cmd As New SqlCommand(strSQL, cn)
            For intParam = 0 To objNameValues.Length - 2 Step 2
                cmd.Parameters.AddWithValue(CStr(objNameValues(intParam)), objNameValues(intParam + 1))
            Next
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")

            dtReturn = ds.Tables(0)

            da = Nothing
        Catch ex As Exception
            dtReturn = New DataTable("Lookup")
        End Try

        cn.Close()

        Return dtReturn

    End Function

#End Region

#Region "Taltavel Logon"

    ''' <summary>
    ''' Returns True only when the connection opens and DSDBA.SYSTEM_SETTINGS can be read (for
    ''' strCompany when one is given). Every failure gives False.
    ''' </summary>
    Public Shared Function TestTaltavelConnection(ByVal strConnectString As String, ByVal strCompany As String) As Boolean

        Dim blnCanConnect As Boolean = False

        Try
            Dim strSQL As String
            Dim cn As New SqlConnection
            cn.ConnectionString = strConnectString
            cn.Open()
            strSQL = "SELECT COUNT(*)" & vbNewLine
            strSQL &= " FROM DSDBA.SYSTEM_SETTINGS" & vbNewLine
            If strCompany <> "" Then
                strSQL &= " WHERE COMPANY = @Company"
            End If
            Dim cmd As New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Company", If(strCompany, ""))
            Dim intCount As Integer = CInt(cmd.ExecuteScalar())
            ' With a company named, that company must have its settings row.
            blnCanConnect = (strCompany = "" OrElse intCount > 0)
            cn.Close()
        Catch ex As Exception
            blnCanConnect = False
        End Try

        Return blnCanConnect

    End Function

    ''' <summary>
    ''' Fills an ssdlP2Data from the Taltavel tables: version, extra (PX) version and accounting
    ''' system (DSDBA.DB_VERSION), the user's title, group and e-mail (DSDBA.USERS), and the company
    ''' with its home currency when the user's group sees exactly one company (super-user groups
    ''' see every DSDBA.COMPANIES row, others those in DSDBA.USERGROUP_COMPANIES). cnOpen is an open
    ''' connection; when it is Nothing strConnectString is opened instead. A query failure keeps the
    ''' values read so far and the defaults. blnSeafood and blnPhoenix are taken for the callers'
    ''' shape; those installations read the same tables.
    ''' </summary>
    Public Shared Function GetTaltavelData(ByVal cnOpen As SqlConnection, _
                                           ByVal strUserName As String, _
                                           ByVal blnUseReqUser As Boolean, _
                                           ByVal strConnectString As String, _
                                           ByVal blnSeafood As Boolean, _
                                           ByVal blnPhoenix As Boolean) As ssdlP2Data

        Dim objP2 As New ssdlP2Data
        Dim cn As SqlConnection = cnOpen
        Dim blnOwnConnection As Boolean = False
        Dim strSQL As String
        Dim cmd As SqlCommand
        Dim da As SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow

        'initialise values
        objP2.Version = 0
        objP2.PXversion = 0
        objP2.AccSystem = ""
        objP2.UserInTable = False
        objP2.UserGroupName = ""
        objP2.UserTitle = ""
        objP2.UserEmail = ""
        objP2.UserGroupCompanyCount = 0
        objP2.CompanyCode = ""
        objP2.CompanyName = ""
        objP2.HomeCurrency = ""
        objP2.HomeCurrencyTitle = ""
        objP2.HomeCurrencySymbol = ""

        If cn Is Nothing Then
            cn = New SqlConnection
            cn.ConnectionString = strConnectString
            cn.Open()
            blnOwnConnection = True
        End If

        Try
            'get the versions and accounting system
            strSQL = "SELECT ISNULL(VERSION,0)," & vbNewLine
            strSQL &= " ISNULL(PX_VERSION,0)," & vbNewLine
            strSQL &= " ISNULL(ACC_SYSTEM,'')" & vbNewLine
            strSQL &= " FROM DSDBA.DB_VERSION"
            cmd = New SqlCommand(strSQL, cn)
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                objP2.Version = CShort(dr(0))
                objP2.PXversion = CShort(dr(1))
                objP2.AccSystem = Trim(CStr(dr(2)))
            End If

            'get user title, group and e-mail
            strSQL = "SELECT ISNULL(TITLE,'')," & vbNewLine
            strSQL &= " ISNULL(USER_GROUP,'')," & vbNewLine
            strSQL &= " ISNULL(EMAIL_ADDRESS,'')" & vbNewLine
            strSQL &= " FROM DSDBA.USERS" & vbNewLine
            strSQL &= " WHERE USERID = @UserName"
            cmd = New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@UserName", If(strUserName, ""))
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                dr = ds.Tables(0).Rows(0)
                objP2.UserInTable = True
                objP2.UserTitle = CStr(dr(0))
                objP2.UserGroupName = CStr(dr(1))
                objP2.UserEmail = CStr(dr(2))
            End If

            'get company and home currency if the group sees only 1 company
            strSQL = "SELECT C.COMPANY," & vbNewLine
            strSQL &= " ISNULL(C.NAME,'')," & vbNewLine
            strSQL &= " ISNULL(C.HOME_CURRENCY,'')," & vbNewLine
            strSQL &= " ISNULL(CU.TITLE,'')," & vbNewLine
            strSQL &= " ISNULL(CU.SYMBOL,'')" & vbNewLine
            strSQL &= " FROM DSDBA.COMPANIES C" & vbNewLine
            strSQL &= " LEFT JOIN DSDBA.CURRENCY CU" & vbNewLine
            strSQL &= " ON CU.CURRENCY = C.HOME_CURRENCY" & vbNewLine
            If Not UsergroupIsSuperUser(objP2.UserGroupName) Then
                strSQL &= " WHERE C.COMPANY IN (SELECT UC.COMPANY" & vbNewLine
                strSQL &= " FROM DSDBA.USERGROUP_COMPANIES UC" & vbNewLine
                strSQL &= " WHERE UC.USER_GROUP = @UserGroup)" & vbNewLine
            End If
            strSQL &= " ORDER BY C.COMPANY"
            cmd = New SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@UserGroup", If(objP2.UserGroupName, ""))
            da = New SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            objP2.UserGroupCompanyCount = ds.Tables(0).Rows.Count
            If objP2.UserGroupCompanyCount = 1 Then
                dr = ds.Tables(0).Rows(0)
                objP2.CompanyCode = CStr(dr(0))
                objP2.CompanyName = CStr(dr(1))
                objP2.HomeCurrency = CStr(dr(2))
                objP2.HomeCurrencyTitle = CStr(dr(3))
                objP2.HomeCurrencySymbol = CStr(dr(4))
            End If

            da = Nothing
            ds = Nothing
        Catch ex As Exception
            'no Taltavel user or company set up
        End Try

        If blnOwnConnection Then
            cn.Close()
        End If

        Return objP2

    End Function

#End Region

End Class

''' <summary>
''' Which alias GetTaltavelFieldAlias reads; the value is the column ordinal of its SELECT.
''' </summary>
Public Enum ssenTaltavelAliasField
    SHORT_DEPARTMENT = 0
    LONG_DEPARTMENT = 1
    DISPLAY_DEPARTMENT = 2
    SHORT_DIVISION = 3
    LONG_DIVISION = 4
    SHORT_NOMINAL = 5
    LONG_NOMINAL = 6
    SHORT_STOCK_LOCATION = 7
    LONG_STOCK_LOCATION = 8
    SHORT_SUB_LOCATION = 9
    LONG_SUB_LOCATION = 10
    BATCH_DESC_SHORT = 11
    BATCH_DESC_SH_PL = 12
    BATCH_DESC_LONG = 13
    BATCH_DESC_L_PL = 14
End Enum
