' Reads lookup values from the accounting database through SqlClient: connection tests, the
' signed-in user's profile, trantypes, period and year date ranges, nominals, ledgers, accounts,
' VAT periods, currency figures and creditor and paylist datasets. Each shared method opens its
' own SqlConnection, either from a connect string or from a clsDatabaseLogon. It builds SQL text
' whose tables and columns switch on DreamVersion or the MELRETIX flags, fills a one-table DataSet
' named Lookup and reads row 0 or returns the set. The only chained calls are the period helpers,
' which feed GetDreamPeriod's YEARCODE:PERIOD text into GetDreamPeriodRange, and GetDreamData,
' which calls IsTablePresent on its own open connection. A failure inside a Try is swallowed and
' the method returns the value it started with; an Open or query outside any Try throws to the
' caller.
Option Explicit On

Imports FenbeNix.Net
Imports FenbeNix.Net.ssStrings

''' <summary>
''' Holds only Shared functions and no fields, so nothing is kept between calls. Each call creates,
''' uses and closes its own connection, command, adapter and DataSet.
''' </summary>
Public Class clsDreamLookups
    ''' <summary>
    ''' Returns True only when the connection opens and a PARAMKEY 0 row comes back from
    ''' SQSDBA.M_PARAMNUMS. Any exception is swallowed and gives False, whether it comes from the
    ''' Open or from the query. GetDreamData reads the same row as the database version.
    ''' </summary>
    Public Shared Function TestDreamConnection(
                                               ByVal strConnectString As String
                                              ) As Boolean
        'test if we can connect to database
        Dim blnCanConnect As Boolean = False
        Try
            Dim strSQL As String = ""
            Dim cn As New SqlClient.SqlConnection
            cn.ConnectionString = strConnectString
            cn.Open()
            ' The query needs SQSDBA.M_PARAMNUMS to exist and be readable under these credentials.
            ' A wrong server, a refused login and a missing table therefore all report False
            ' alike.
            strSQL = "SELECT PARAMVALUE" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_PARAMNUMS" & vbCrLf
            strSQL = strSQL & " WHERE PARAMKEY = 0"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            ' One row is enough. Its value is never examined, so any PARAMVALUE, even a NULL one,
            ' counts as a working connection.
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow = ds.Tables(0).Rows(0)
                blnCanConnect = True
            End If

            da = Nothing
            ds = Nothing
            cn.Close()
        Catch ex As Exception
        End Try
        Return blnCanConnect
    End Function

    ''' <summary>
    ''' Fills an ssdlDreamData with the version, default trantype, user title, group and access
    ''' levels. It adds the company and home currency only when the group sees exactly one
    ''' company. The opens of cn and cnMELRETIX sit outside any Try, so a connection that cannot open
    ''' throws to the caller. A later query failure is caught and leaves the fields set so far
    ''' plus the defaults below.
    ''' </summary>
    Public Shared Function GetDreamData(
                                        ByVal strConnectString As String,
                                        ByVal strUserName As String,
                                        ByVal blnUseReqUser As Boolean,
                                        Optional ByVal strReqUserGroup As String = "",
                                        Optional ByVal blnMELRETIXDatabase As Boolean = False,
                                        Optional ByVal strMELRETIXConnectionString As String = "",
                                        Optional ByVal strMELRETIXDatabaseName As String = ""
                                       ) As ssdlDreamData
        'get version, UserID, User Group, Company, currency, Home Currency, Currency title and symbol

        'declare our return object
        Dim objDD As New ssdlDreamData
        'declare sql string
        Dim strSQL As String = ""
        'declare connection
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim dr As DataRow
        ' Stays False unless the MAIN settings row exists and its flag is exactly Y. Only this
        ' flag and blnMELRETIXDatabase decide whether the default trantype query runs.
        Dim blnSELVAFEN As Boolean = False
        ' Assigned and opened only when blnMELRETIXDatabase is set. It is closed at the end under
        ' the same test, so it is never touched when it was not assigned.
        Dim cnMELRETIX As SqlClient.SqlConnection

        'initialise values
        objDD.Version = 0
        objDD.UserInTable = False
        objDD.UserGroupName = ""
        objDD.UserTitle = ""
        objDD.UserGroupReadLevel = 0
        objDD.UserGroupWriteLevel = 0
        objDD.UserGroupCompanyCount = 0
        objDD.CompanyCode = ""
        objDD.CompanyName = ""
        objDD.HomeCurrency = ""
        objDD.HomeCurrencyTitle = ""
        objDD.HomeCurrencySymbol = ""
        objDD.DreamHasDUGCurrentUserTable = False
        objDD.DreamPermissionDenied = False
        objDD.DefaultTrantype = "DEFAULT"
        objDD.GroupID = 0

        'open the connection
        cn.ConnectionString = strConnectString
        cn.Open()

        'is this selvafen?
        Try
            ' ISNULL maps a NULL flag to N. If DSDBA.SYSTEM_SETTINGS is missing or has no MAIN
            ' row, the query or Rows(0) throws, the empty Catch swallows it and the database is
            ' treated as not SELVAFEN.
            strSQL = "SELECT ISNULL(DREAM_IS_MELRETIX,'N')" & vbCrLf
            strSQL = strSQL & " FROM DSDBA.SYSTEM_SETTINGS" & vbCrLf
            strSQL = strSQL & " WHERE COMPANY = 'MAIN'"
            cmd = New SqlClient.SqlCommand(strSQL, cn)
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            dr = ds.Tables(0).Rows(0)
            ' Only an exact Y sets the flag. N, blank or any other value leaves it False.
            blnSELVAFEN = (dr(0) = "Y")
            da = Nothing
            ds = Nothing
        Catch
        End Try

        ' The MELRETIX connection is used only for the user lookup. The version and company queries
        ' still run on cn, with unqualified table names when blnMELRETIXDatabase is set.
        If blnMELRETIXDatabase Then
            cnMELRETIX = New SqlClient.SqlConnection
            cnMELRETIX.ConnectionString = strMELRETIXConnectionString
            cnMELRETIX.Open()
        End If

        ' A single Try covers the version, trantype, user and company steps in that order, so a
        ' failure at any step skips every later step. The version is read first because the
        ' trantype, user-column and company-query choices all branch on objDD.Version.
        Try
            'get the version
            strSQL = "SELECT PARAMVALUE" & vbCrLf
            If blnMELRETIXDatabase Then
                strSQL = strSQL & " FROM M_PARAMNUMS" & vbCrLf
            Else
                strSQL = strSQL & " FROM SQSDBA.M_PARAMNUMS" & vbCrLf
            End If
            strSQL = strSQL & " WHERE PARAMKEY = 0"
            cmd = New SqlClient.SqlCommand(strSQL, cn)
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            ' Rows(0) throws when there is no PARAMKEY 0 row. The Catch then ends the lookup with
            ' Version still 0 and every later field at its initial value.
            dr = ds.Tables(0).Rows(0)
            ' CInt accepts a numeric PARAMVALUE or numeric text. Anything else throws into the
            ' same Catch, and the user and company steps are skipped.
            objDD.Version = CInt(dr(0))
            da = Nothing
            ds = Nothing

            If blnMELRETIXDatabase = False Then


                'get default trantype 
                If blnSELVAFEN = False Then
                    ' Below version 301 no query runs and DEFAULT stays. From 301 the
                    ' TRANTYPETYPE, USAGE and SQSACCESS filters apply, and from 320 POPSOP 0 is
                    ' also required. For example, version 310 runs the query without POPSOP and
                    ' 325 runs it with POPSOP. GetDefaultTranType uses 302 as its POPSOP threshold
                    ' instead.
                    If objDD.Version >= 301 Then
                        strSQL = "SELECT TRANTYPE" & vbCrLf
                        strSQL = strSQL & " FROM SQSDBA.M_TRANTYPE" & vbCrLf
                        strSQL = strSQL & " WHERE TRANTYPETYPE = 'D'" & vbCrLf
                        strSQL = strSQL & " AND USAGE = 'N'" & vbCrLf
                        strSQL = strSQL & " AND SQSACCESS = 0"
                        If objDD.Version >= 320 Then
                            strSQL = strSQL & " AND POPSOP = 0"
                        End If
                        cmd = New SqlClient.SqlCommand(strSQL, cn)
                        da = New SqlClient.SqlDataAdapter
                        ds = New DataSet("dsLookup")
                        da.SelectCommand = cmd
                        da.Fill(ds, "Lookup")
                        ' Only a single matching trantype is taken. Zero or several matches leave
                        ' DEFAULT in place, the same rule GetDefaultTranType follows.
                        If ds.Tables(0).Rows.Count = 1 Then
                            dr = ds.Tables(0).Rows(0)
                            objDD.DefaultTrantype = CStr(dr(0))
                        End If
                        da = Nothing
                        ds = Nothing
                    Else
                        objDD.DefaultTrantype = "DEFAULT"
                    End If
                Else
                    ' The version read above is overwritten with 300 for SELVAFEN and for MELRETIX
                    ' databases. So every later version test (<210, <=301, >=305) takes its
                    ' 300 branch there, whatever the stored value was.
                    objDD.Version = 300
                    objDD.DefaultTrantype = "DEFAULT"
                End If


            Else
                objDD.Version = 300
                objDD.DefaultTrantype = "DEFAULT"
            End If

            'get UserID, User Group and Access levels
            If blnUseReqUser = False Then
                ' The MELRETIX lookup always reads user SQSDBA and ignores strUserName. It is
                ' narrowed to the group's Accounting access on the named database.
                If blnMELRETIXDatabase Then
                    strSQL = "SELECT U.USERID," & vbCrLf
                    strSQL = strSQL & " ISNULL(U.TITLE,'') AS TITLE," & vbCrLf
                    strSQL = strSQL & " UG.USERGROUP," & vbCrLf
                    strSQL = strSQL & " DA.ACCESS_LEVEL," & vbCrLf
                    strSQL = strSQL & " ISNULL(U.EMAILADDR,'') AS EMAILADDRESS," & vbCrLf
                    strSQL = strSQL & " U.GROUP_ID" & vbCrLf
                    strSQL = strSQL & " FROM M_USER U" & vbCrLf
                    strSQL = strSQL & " INNER JOIN " & vbCrLf
                    strSQL = strSQL & " M_USERGROUP UG" & vbCrLf
                    strSQL = strSQL & " ON UG.ID = U.GROUP_ID " & vbCrLf
                    strSQL = strSQL & " INNER JOIN M_DATABASEACCESS DA" & vbCrLf
                    strSQL = strSQL & " ON DA.GROUP_ID = U.GROUP_ID " & vbCrLf
                    strSQL = strSQL & " INNER JOIN M_DATABASE D" & vbCrLf
                    strSQL = strSQL & " ON D.ID = DA.DATABASE_ID " & vbCrLf
                    strSQL = strSQL & " WHERE DA.[APPLICATION] = 'Accounting'" & vbCrLf
                    strSQL = strSQL & " AND U.USERID = 'SQSDBA'" & vbCrLf
                    ' @DatabaseName is the only parameter here. A Nothing name is bound as an
                    ' empty string, so the query then matches only a database whose NAME is empty.
                    strSQL = strSQL & " AND D.NAME = @DatabaseName"
                    ' This command runs on cnMELRETIX and not on cn, which is why that connection
                    ' is opened before the Try. The later company query goes back to cn.
                    cmd = New SqlClient.SqlCommand(strSQL, cnMELRETIX)
                    cmd.Parameters.AddWithValue("@DatabaseName", If(strMELRETIXDatabaseName, ""))
                Else
                    ' The column order differs between the two queries, and the reads below
                    ' depend on it. MELRETIX gives id, title, group, access level, email, group id.
                    ' Otherwise the order is id, title, group, read access, write access,
                    ' email.
                    strSQL = "SELECT U.USERNID," & vbCrLf
                    strSQL = strSQL & " ISNULL(U.TITLE,'') AS TITLE," & vbCrLf
                    strSQL = strSQL & " UG.SQSUSERGROUP," & vbCrLf
                    ' For example, a stored version of 205 on a plain database reads UG.ACCESS and
                    ' the literal '<None>' email. Version 310 reads UG.SQSACCESS and the real
                    ' EMAILADDRESS.
                    If objDD.Version < 210 Then
                        strSQL = strSQL & " UG.ACCESS," & vbCrLf
                    Else
                        strSQL = strSQL & " UG.SQSACCESS," & vbCrLf
                    End If
                    strSQL = strSQL & " UG.WRITEACCESS," & vbCrLf
                    ' Up to 301 the email column is the literal '<None>', so UserEmail holds that
                    ' text rather than an empty string. From 302 a NULL address becomes ''.
                    If objDD.Version <= 301 Then
                        strSQL = strSQL & " '<None>' AS EMAILADDRESS" & vbCrLf
                    Else
                        strSQL = strSQL & " ISNULL(U.EMAILADDRESS,'') AS EMAILADDRESS" & vbCrLf
                    End If
                    strSQL = strSQL & " FROM SQSDBA.M_USER U," & vbCrLf
                    strSQL = strSQL & " SQSDBA.M_USERGROUP UG" & vbCrLf
                    strSQL = strSQL & " WHERE U.SQSUSERGROUP = UG.SQSUSERGROUP" & vbCrLf
                    strSQL = strSQL & " AND U.USERNID = @UserName"
                    cmd = New SqlClient.SqlCommand(strSQL, cn)
                    ' A Nothing strUserName is bound as an empty string. Unless a user with an
                    ' empty id exists, no row matches, Rows(0) throws and the Catch ends the
                    ' lookup before the company step.
                    cmd.Parameters.AddWithValue("@UserName", If(strUserName, ""))
                End If
                da = New SqlClient.SqlDataAdapter
                ds = New DataSet("dsLookup")
                da.SelectCommand = cmd
                da.Fill(ds, "Lookup")
                ' Rows(0) throws when the user is not found. A missing user therefore ends in the
                ' Catch with UserInTable False and no company data. When a row does come back,
                ' UserInTable is True for any non-empty id.
                dr = ds.Tables(0).Rows(0)

                objDD.UserInTable = (dr(0) <> "")
                objDD.UserTitle = CStr(dr(1))
                objDD.UserGroupName = CStr(dr(2))
                If blnMELRETIXDatabase Then
                    objDD.UserGroupReadLevel = CInt(dr(3))
                    ' MELRETIX has a single access level, used for both read and write.
                    objDD.UserGroupWriteLevel = CInt(dr(3))
                    objDD.UserEmail = CStr(dr(4))
                    ' GroupID is filled only on MELRETIX and otherwise stays 0. Only the MELRETIX
                    ' company query reads it.
                    objDD.GroupID = CInt(dr(5))
                Else
                    objDD.UserGroupReadLevel = CInt(dr(3))
                    objDD.UserGroupWriteLevel = CInt(dr(4))
                    ' UserEmail is not among the fields reset at the start, so it is set only on
                    ' this path.
                    objDD.UserEmail = CStr(dr(5))
                End If

                da = Nothing
                ds = Nothing
            End If
            'get company (if there is only 1)
            'we will assume if the group has access to
            'ALL_COMPANIES, then it will have access
            'to every tranche. If not table access
            'in use, then user can access every tranche
            If blnUseReqUser = True Then
                ' With blnUseReqUser, the user and company queries are both skipped, and fixed
                ' MAIN company and currency values are returned with a company count of 1.
                ' IsTablePresent is not called on this path, so DreamHasDUGCurrentUserTable stays
                ' False. UserGroupName and the access levels keep their empty and zero starting
                ' values.
                objDD.CompanyCode = "MAIN"
                objDD.CompanyName = "SELVAFEN"
                objDD.HomeCurrency = "GBP"
                objDD.HomeCurrencyTitle = "Sterling"
                objDD.HomeCurrencySymbol = "£"
                objDD.UserGroupCompanyCount = 1
                objDD.DreamHasDUGCurrentUserTable = False
            Else
                'get company and currency and currency symbol for our reporting if there is
                'only 1 company for this group
                If blnMELRETIXDatabase Then
                    ' The company list is chosen by group name. SQSDBA and PSFADMIN see every
                    ' M_COMPANY row with no access filter, and every other group is limited by its
                    ' access rows. The matching is exact and case as stored.
                    Select Case objDD.UserGroupName
                        Case "SQSDBA", "PSFADMIN"
                            strSQL = "SELECT COMPANYCODE," & vbCrLf
                            strSQL = strSQL & " TITLE FROM M_COMPANY"
                        Case Else
                            strSQL = "SELECT M.COMPANYCODE," & vbCrLf
                            strSQL = strSQL & " M.TITLE" & vbCrLf
                            strSQL = strSQL & " FROM M_COMPANY M" & vbCrLf
                            strSQL = strSQL & " INNER JOIN SQSDBA.D_COMPANY D" & vbCrLf
                            strSQL = strSQL & " ON M.COMPANYCODE = D.COMPANYCODE" & vbCrLf
                            strSQL = strSQL & " WHERE D.[APPLICATION] = 'Accounting'" & vbCrLf
                            ' GroupID is written into the text as a quoted literal. For example, a
                            ' GroupID of 12 gives AND D.GROUP_ID = '12'.
                            strSQL = strSQL & " AND D.GROUP_ID = '" & CStr(objDD.GroupID) & "'"


                    End Select

                Else
                    Select Case objDD.UserGroupName
                        ' SQSDBA and PSFADMIN again see every company. The LEFT JOIN keeps a
                        ' company whose currency has no M_CURRENCY row, with NULL title and
                        ' symbol.
                        Case "SQSDBA", "PSFADMIN"
                            strSQL = "SELECT M.COMPANYCODE," & vbCrLf
                            strSQL = strSQL & " M.TITLE," & vbCrLf
                            strSQL = strSQL & " M.CURRENCY," & vbCrLf
                            strSQL = strSQL & " C.TITLE," & vbCrLf
                            strSQL = strSQL & " C.SYMBOL" & vbCrLf
                            strSQL = strSQL & " FROM SQSDBA.M_COMPANY M" & vbCrLf
                            strSQL = strSQL & " LEFT JOIN SQSDBA.M_CURRENCY C" & vbCrLf
                            strSQL = strSQL & " ON C.CURRENCY = M.CURRENCY"
                        Case Else
                            ' From version 305, a company counts when its ACCESSID has a
                            ' D_TABLEACCESS row with TABLEID '1074' and ACCESSID 100 or more for
                            ' the group. The M_USER join then ties that group to this USERNID, so
                            ' the user must belong to the group for any row to appear.
                            If objDD.Version >= 305 Then
                                strSQL = " SELECT M.COMPANYCODE," & vbCrLf
                                strSQL = strSQL & " M.TITLE," & vbCrLf
                                strSQL = strSQL & " M.CURRENCY," & vbCrLf
                                strSQL = strSQL & " C.TITLE," & vbCrLf
                                strSQL = strSQL & " C.SYMBOL" & vbCrLf
                                strSQL = strSQL & " FROM SQSDBA.M_COMPANY M" & vbCrLf
                                strSQL = strSQL & " INNER JOIN SQSDBA.D_TABLEACCESS TA" & vbCrLf
                                strSQL = strSQL & " ON TA.ACCESSID = M.ACCESSID" & vbCrLf
                                strSQL = strSQL & " INNER JOIN SQSDBA.M_USER U" & vbCrLf
                                strSQL = strSQL & " ON U.SQSUSERGROUP = TA.SQSUSERGROUP" & vbCrLf
                                strSQL = strSQL & " LEFT JOIN SQSDBA.M_CURRENCY C" & vbCrLf
                                strSQL = strSQL & " ON C.CURRENCY = M.CURRENCY" & vbCrLf
                                strSQL = strSQL & " WHERE TA.TABLEID = '1074'" & vbCrLf
                                strSQL = strSQL & " AND TA.ACCESSID >= 100" & vbCrLf
                                If blnUseReqUser Then
                                    strSQL = strSQL & " AND U.SQSUSERGROUP = @ReqUserGroup"
                                Else
                                    strSQL = strSQL & " AND U.SQSUSERGROUP = @UserGroupName"
                                End If
                                strSQL = strSQL & " AND U.USERNID = @UserName"
                            Else
                                ' Before 305, a group reaches a company either through its own
                                ' D_COMPANY row for that company or through an ALL_COMPANIES row,
                                ' which joins to every company. For example, a group with only an
                                ' ALL_COMPANIES row and three companies returns three rows, so no
                                ' single company is chosen.
                                strSQL = "SELECT M.COMPANYCODE," & vbCrLf
                                strSQL = strSQL & " M.TITLE," & vbCrLf
                                strSQL = strSQL & " M.CURRENCY," & vbCrLf
                                strSQL = strSQL & " C.TITLE," & vbCrLf
                                strSQL = strSQL & " C.SYMBOL" & vbCrLf
                                strSQL = strSQL & " FROM SQSDBA.M_COMPANY M" & vbCrLf
                                strSQL = strSQL & " INNER JOIN SQSDBA.D_COMPANY D" & vbCrLf
                                strSQL = strSQL & " ON (D.COMPANYCODE = M.COMPANYCODE" & vbCrLf
                                strSQL = strSQL & " OR D.COMPANYCODE = 'ALL_COMPANIES')" & vbCrLf
                                strSQL = strSQL & " LEFT JOIN SQSDBA.M_CURRENCY C" & vbCrLf
                                strSQL = strSQL & " ON C.CURRENCY = M.CURRENCY"
                                If blnUseReqUser Then
                                    strSQL = strSQL & " WHERE SQSUSERGROUP = @ReqUserGroup"
                                Else
                                    strSQL = strSQL & " WHERE SQSUSERGROUP = @UserGroupName"
                                End If
                            End If
                    End Select
                End If
                ' The command always runs on cn, including for MELRETIX, and all three parameters
                ' are bound every time. SqlClient declares each one, and a branch whose text does
                ' not reference a parameter is unaffected by it.
                cmd = New SqlClient.SqlCommand(strSQL, cn)
                cmd.Parameters.AddWithValue("@ReqUserGroup", If(strReqUserGroup, ""))
                cmd.Parameters.AddWithValue("@UserGroupName", If(objDD.UserGroupName, ""))
                cmd.Parameters.AddWithValue("@UserName", If(strUserName, ""))
                da = New SqlClient.SqlDataAdapter
                ds = New DataSet("dsLookup")
                da.SelectCommand = cmd
                da.Fill(ds, "Lookup")
                ' The row count is the number of companies visible to the group. A count of 0 or 3
                ' leaves CompanyCode and the currency fields empty, while exactly 1 fills them
                ' from that row.
                objDD.UserGroupCompanyCount = ds.Tables(0).Rows.Count
                If objDD.UserGroupCompanyCount = 1 Then
                    dr = ds.Tables(0).Rows(0)
                    ' CStr throws on DBNull. A company whose currency is missing from M_CURRENCY
                    ' gives NULL title and symbol, so the reads stop at the Catch after the
                    ' earlier fields are set, and the DUG_CURRENT_USERS check is skipped.
                    objDD.CompanyCode = CStr(dr(0))
                    objDD.CompanyName = CStr(dr(1))
                    objDD.HomeCurrency = CStr(dr(2))
                    objDD.HomeCurrencyTitle = CStr(dr(3))
                    objDD.HomeCurrencySymbol = CStr(dr(4))
                End If

                da = Nothing
                ds = Nothing
                ' Reached only when the company query succeeded. The check reuses the still-open
                ' cn. IsTablePresent swallows its own errors, so a missing or unreadable table
                ' just gives False.
                objDD.DreamHasDUGCurrentUserTable = IsTablePresent(cn, "SQSDBA.DUG_CURRENT_USERS")
            End If
        Catch ex As Exception
            ' The first 46 characters of the server message are compared with SQL Server's
            ' permission-denied text. Any other error leaves DreamPermissionDenied False,
            ' including a missing row, a cast failure or a missing table.
            If Left(ex.Message, 46) = "The SELECT permission was denied on the object" Then
                objDD.DreamPermissionDenied = True
            Else
                'simply no company set up
            End If
        End Try

        da = Nothing
        ds = Nothing
        cn.Close()

        ' cnMELRETIX is closed under the same flag that opened it. This is the only place it is
        ' closed.
        If blnMELRETIXDatabase Then
            cnMELRETIX.Close()
        End If

        Return objDD
    End Function

    ''' <summary>
    ''' Returns the EMAILADDRESS of the given USERNID, or '' when no user matches or the address is
    ''' NULL. When dl.DreamVersion is 301 or below it returns the literal '&lt;None&gt;', matching
    ''' the email column GetDreamData reads. The Open sits outside the Try, so a connection failure
    ''' throws.
    ''' </summary>
    Public Shared Function GetEmailForDreamUser(
                                                ByVal dl As clsDatabaseLogon,
                                                ByVal strUser As String
                                               ) As String

        GetEmailForDreamUser = ""

        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String = ""

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Try
            strSQL = "SELECT" & vbCrLf
            If dl.DreamVersion <= 301 Then
                strSQL = strSQL & " '<None>' AS EMAILADDRESS" & vbCrLf
            Else
                strSQL = strSQL & " ISNULL(U.EMAILADDRESS,'') AS EMAILADDRESS" & vbCrLf
            End If
            strSQL = strSQL & " FROM SQSDBA.M_USER U" & vbCrLf
            strSQL = strSQL & " WHERE U.USERNID = @User"
            cmd = New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@User", If(strUser, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            Dim dr As DataRow
            ' Rows(0) throws when no user matches, and the empty Catch turns that into the initial
            ' empty result.
            dr = ds.Tables(0).Rows(0)
            GetEmailForDreamUser = CStr(dr(0))
            da = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        da = Nothing
        ds = Nothing

        cn.Close()


    End Function

    ''' <summary>
    ''' Returns the SQSUSERGROUP stored on the given USERNID in SQSDBA.M_USER, or '' when no user
    ''' matches or the query fails. A failing Open is outside the Try and throws.
    ''' </summary>
    Public Shared Function GetUserGroupForDreamUser(
                                                ByVal dl As clsDatabaseLogon,
                                                ByVal strUser As String
                                               ) As String

        GetUserGroupForDreamUser = ""

        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String = ""

        cn.ConnectionString = dl.ConnectString
        cn.Open()

        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Try
            strSQL = "SELECT" & vbCrLf
            strSQL = strSQL & " U.SQSUSERGROUP" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_USER U" & vbCrLf
            strSQL = strSQL & " WHERE U.USERNID = @User"
            cmd = New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@User", If(strUser, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            Dim dr As DataRow
            dr = ds.Tables(0).Rows(0)
            ' CStr throws on a NULL group, and that case also ends as ''.
            GetUserGroupForDreamUser = CStr(dr(0))
            da = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        da = Nothing
        ds = Nothing

        cn.Close()


    End Function

    ''' <summary>
    ''' Tells whether strTable can be read over the passed connection, which must already be open
    ''' and stays open, since the caller keeps ownership of it. Any failure is swallowed and gives
    ''' False, such as a missing table or denied SELECT. strTable is placed into the SQL text as
    ''' given, so it must be a table name such as SQSDBA.DUG_CURRENT_USERS.
    ''' </summary>
    Public Shared Function IsTablePresent(
                                          ByVal cn As SqlClient.SqlConnection,
                                          ByVal strTable As String
                                         ) As Boolean

        'test if we can access a table
        Dim blnFound As Boolean = False
        Try
            Dim strSQL As String

            strSQL = "SELECT COUNT(*)" & vbCrLf
            strSQL = strSQL & " FROM " & strTable & vbCrLf
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            ' COUNT(*) without GROUP BY always returns exactly one row when the query runs, even
            ' for an empty table. An empty but readable table therefore counts as present.
            If ds.Tables(0).Rows.Count = 1 Then
                blnFound = True
            End If

            da = Nothing
            ds = Nothing
        Catch ex As Exception
            'no access
        End Try
        Return blnFound
    End Function

    ''' <summary>
    ''' Returns "DEFAULT" unless exactly one trantype matches; zero, several or an error all
    ''' give "DEFAULT". From version 302 rows must also have POPSOP 0.
    ''' </summary>
    Public Shared Function GetDefaultTranType(
                                              dl As clsDatabaseLogon
                                             ) As String
        GetDefaultTranType = "DEFAULT"
        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String
        Dim intLen As Short = 0
        cn.ConnectionString = dl.ConnectString
        ' The Open is outside the Try, so only a failing query falls back to DEFAULT. A connection
        ' that cannot open throws to the caller.
        cn.Open()
        Try
            strSQL = "SELECT TRANTYPE" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_TRANTYPE" & vbCrLf
            strSQL = strSQL & " WHERE TRANTYPETYPE = 'D'" & vbCrLf
            strSQL = strSQL & " AND USAGE = 'N'" & vbCrLf
            strSQL = strSQL & " AND SQSACCESS = 0"
            If dl.DreamVersion >= 302 Then
                strSQL = strSQL & " AND POPSOP = 0"
            End If
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                GetDefaultTranType = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns a DataSet whose Lookup table holds every trantype matching the same filters and 302
    ''' POPSOP rule as GetDefaultTranType, or Nothing when none match. No part of it is inside a
    ''' Try, so connection and query failures throw to the caller.
    ''' </summary>
    Public Shared Function GetDefaultTranTypes(dl As clsDatabaseLogon) As DataSet
        GetDefaultTranTypes = Nothing
        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String
        Dim intLen As Short = 0
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        strSQL = "SELECT TRANTYPE" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_TRANTYPE" & vbCrLf
        strSQL = strSQL & " WHERE TRANTYPETYPE = 'D'" & vbCrLf
        strSQL = strSQL & " AND USAGE = 'N'" & vbCrLf
        strSQL = strSQL & " AND SQSACCESS = 0"
        If dl.DreamVersion >= 302 Then
            strSQL = strSQL & " AND POPSOP = 0"
        End If
        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")

        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")
        If ds.Tables(0).Rows.Count > 0 Then
            ' The local ds is set to Nothing afterwards, but the function result already holds its
            ' own reference to the DataSet. The caller still receives the filled set.
            GetDefaultTranTypes = ds
        End If
        da = Nothing
        ds = Nothing

        cn.Close()

    End Function
    ''' <summary>
    ''' Returns the REVERSAL value of the given DOCTYPE from SQSDBA.M_DOCTYPE, or '' when no row
    ''' matches or the query fails. If several rows match, the first returned one is used. A NULL
    ''' REVERSAL makes CStr throw, which also yields ''.
    ''' </summary>
    Public Shared Function GetDocTypeReversal(
                                              dl As clsDatabaseLogon,
                                              strDocType As String
                                             ) As String
        GetDocTypeReversal = ""
        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String
        Dim intLen As Short = 0
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT REVERSAL" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_DOCTYPE" & vbCrLf
            strSQL = strSQL & " WHERE DOCTYPE = @DocType" & vbCrLf
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@DocType", If(strDocType, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                GetDocTypeReversal = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns the PERIODEND for one year code and period, or the default Date value when zero or
    ''' several rows match or anything fails. The Open here sits inside the Try, so a connection
    ''' failure also gives the default Date value.
    ''' </summary>
    Public Shared Function GetDreamPeriodEndDate(
                                                  dl As clsDatabaseLogon,
                                                  strCompany As String,
                                                  strYearCode As String,
                                                  strPeriod As String
                                                ) As Date
        GetDreamPeriodEndDate = Nothing
        Dim cn As New SqlClient.SqlConnection()
        Try
            Dim strSQL As String
            strSQL = "SELECT PERIODEND" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
            strSQL = strSQL & " WHERE YEARCODE = @YearCode" & vbCrLf
            strSQL = strSQL & " AND PERIOD = @Period" & vbCrLf
            ' Below version 300, periods are matched on year and period alone. The @Company value
            ' bound below then plays no part, and a period held by several companies returns
            ' several rows, which gives the default Date.
            If dl.DreamVersion >= 300 Then
                'changed in version 3
                strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
            End If
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@YearCode", If(strYearCode, ""))
            cmd.Parameters.AddWithValue("@Period", If(strPeriod, ""))
            cmd.Parameters.AddWithValue("@Company", If(strCompany, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                GetDreamPeriodEndDate = CDate(dr(0))
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
        Return GetDreamPeriodEndDate
    End Function

    ''' <summary>
    ''' Returns a date range for one period. The end date is that period's PERIODEND, and the start
    ''' date is one day after the latest earlier PERIODEND, leaving out the listed period codes and
    ''' rows with a NULL period or end. From version 300 both halves are limited to dl.CompanyCode.
    ''' No part of it is in a Try, so connection and query errors reach the caller.
    ''' </summary>
    Public Shared Function GetDreamPeriodRange(
                                                dl As clsDatabaseLogon,
                                                strYearCode As String,
                                                strPeriod As String
                                              ) As ssDateRange
        'get the start and end date for the passed period
        Dim datrange As New ssDateRange
        datrange.dtStartDate = Nothing
        datrange.dtEndDate = Nothing
        Dim cn As New SqlClient.SqlConnection()
        cn.ConnectionString = dl.ConnectString
        cn.Open()

        'get current period end date
        Dim strSQL As String
        strSQL = "SELECT PERIODEND" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
        strSQL = strSQL & " WHERE YEARCODE = @YearCode" & vbCrLf
        strSQL = strSQL & " AND PERIOD = @Period" & vbCrLf
        If dl.DreamVersion >= 300 Then
            'changed in version 3
            strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
        End If
        'end get current period end date
        'get previous period end date
        strSQL = strSQL & " UNION" & vbCrLf
        ' The outer SELECT wraps a scalar subquery, so the second half always yields exactly one
        ' row, with a NULL PERIODEND when no earlier period exists. The row count and IsDBNull
        ' tests below rely on that NULL row.
        strSQL = strSQL & " SELECT (SELECT TOP 1 PERIODEND" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
        strSQL = strSQL & " WHERE PERIODEND <" & vbCrLf
        ' The inner lookup must find at most one row. If the year code and period match several
        ' rows, for example across companies below version 300, the comparison subquery raises an
        ' error that reaches the caller.
        strSQL = strSQL & " (SELECT PERIODEND" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
        strSQL = strSQL & " WHERE YEARCODE = @YearCode" & vbCrLf
        strSQL = strSQL & " AND PERIOD = @Period" & vbCrLf
        If dl.DreamVersion >= 300 Then
            'changed in version 3
            strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
        End If
        strSQL = strSQL & ")"
        strSQL = strSQL & " AND PERIOD NOT IN ('R','00','13','14','15','98','99')" & vbCrLf
        strSQL = strSQL & " AND PERIOD IS NOT NULL" & vbCrLf
        strSQL = strSQL & " AND PERIODEND IS NOT NULL" & vbCrLf
        If dl.DreamVersion >= 300 Then strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
        strSQL = strSQL & " ORDER BY PERIODEND DESC)" & vbCrLf
        'end get previous period end date 
        'ensures all the current period end dates are next the previous period end date
        strSQL = strSQL & " ORDER BY PERIODEND DESC"

        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@YearCode", If(strYearCode, ""))
        cmd.Parameters.AddWithValue("@Period", If(strPeriod, ""))
        ' The company comes from dl.CompanyCode here. GetDreamPeriodEndDate instead takes it as an
        ' argument.
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")
        ' Exactly two rows means both dates were found, and UNION drops duplicate rows. When
        ' the period is missing, only the NULL row comes back and both dates stay Nothing.
        ' When the period exists but has no earlier one, DESC puts the NULL row second and
        ' the start date stays Nothing.
        If ds.Tables(0).Rows.Count = 2 Then

            'Period End Date
            Dim drRow As DataRow = ds.Tables(0).Rows(0)
            ' DESC order puts the later date first, so row 0 is the period's own end.
            datrange.dtEndDate = CDate(drRow(0))
            'start date is previous period end date
            drRow = ds.Tables(0).Rows(1)
            ' The start is the day after the previous end. For example, a previous period ending
            ' on the 31st gives a start on the 1st of the next month, so consecutive ranges do not
            ' overlap.
            If Not IsDBNull(drRow(0)) Then datrange.dtStartDate = DateAdd(DateInterval.Day, 1, CDate(drRow(0)))
        End If
        da = Nothing
        ds = Nothing
        cn.Close()
        Return datrange
    End Function

    ''' <summary>
    ''' Works like GetDreamPeriodRange, but for a whole year. The row with a NULL PERIOD is read as
    ''' a year end: the end date is that row for strYearCode, and the start date is one day after
    ''' the year-end row with the latest PERIODEND among lower year codes. No part of it is in a
    ''' Try, so errors reach the caller.
    ''' </summary>
    Public Shared Function GetDreamYearRange(
                                                dl As clsDatabaseLogon,
                                                strYearCode As String
                                            ) As ssDateRange
        'get the start and end date for the passed year

        Dim datrange As New ssDateRange
        datrange.dtStartDate = Nothing
        datrange.dtEndDate = Nothing
        Dim cn As New SqlClient.SqlConnection()
        cn.ConnectionString = dl.ConnectString
        cn.Open()

        'get current year end date
        Dim strSQL As String
        strSQL = "SELECT PERIODEND" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
        strSQL = strSQL & " WHERE YEARCODE = @YearCode" & vbCrLf
        strSQL = strSQL & " AND PERIOD IS NULL" & vbCrLf
        If dl.DreamVersion >= 300 Then
            'changed in version 3
            strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
        End If
        'end get current period end date
        'get previous period end date
        strSQL = strSQL & " UNION" & vbCrLf
        strSQL = strSQL & " SELECT (SELECT TOP 1 PERIODEND" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
        ' The earlier year is picked by the largest PERIODEND among codes below @YearCode, not by
        ' the nearest code. From version 300 both halves are limited to dl.CompanyCode.
        strSQL = strSQL & " WHERE YEARCODE < @YearCode" & vbCrLf
        strSQL = strSQL & " AND PERIOD IS NULL" & vbCrLf
        If dl.DreamVersion >= 300 Then
            'changed in version 3
            strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
        End If
        strSQL = strSQL & " ORDER BY PERIODEND DESC)" & vbCrLf
        'end get previous period end date 
        'ensures all the current period end dates are next the previous period end date
        strSQL = strSQL & " ORDER BY PERIODEND DESC"

        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@YearCode", If(strYearCode, ""))
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")
        ' Exactly two rows are needed. If strYearCode has no year-end row, only the earlier-year
        ' row comes back and both dates stay Nothing. With no earlier year, the NULL row sorts
        ' last under DESC and only the start date stays Nothing.
        If ds.Tables(0).Rows.Count = 2 Then

            'Period End Date
            Dim drRow As DataRow = ds.Tables(0).Rows(0)
            datrange.dtEndDate = CDate(drRow(0))
            'start date is previous period end date
            drRow = ds.Tables(0).Rows(1)
            If Not IsDBNull(drRow(0)) Then datrange.dtStartDate = DateAdd(DateInterval.Day, 1, CDate(drRow(0)))
        End If
        da = Nothing
        ds = Nothing
        cn.Close()
        Return datrange
    End Function


    ''' <summary>
    ''' Returns YEARCODE:PERIOD for the period that strWhich selects, or '' when too few rows come
    ''' back. The period range helpers split this text at the colon. Candidate rows exclude the
    ''' listed period codes and rows with a NULL period or end, and from version 300 they are
    ''' limited to dl.CompanyCode. No part of it is in a Try, so errors reach the caller.
    ''' </summary>
    Public Shared Function GetDreamPeriod(
                                           dl As clsDatabaseLogon,
                                           strWhich As String
                                         ) As String
        'get the next or the current period in dream	
        'check for current period
        GetDreamPeriod = ""
        Dim strSQL As String = ""
        Dim cn As SqlClient.SqlConnection = New SqlClient.SqlConnection()
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        ' Only the exact text Next takes two rows, and only Last uses the before-today test. Any
        ' other value, such as This, gives the current period: the first one ending today or
        ' later.
        If strWhich = "Next" Then
            strSQL = "SELECT TOP 2 YEARCODE," & vbCrLf
        Else
            strSQL = "SELECT TOP 1 YEARCODE," & vbCrLf
        End If
        strSQL = strSQL & " PERIOD" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_PERIOD" & vbCrLf
        strSQL = strSQL & " WHERE PERIOD NOT IN ('R','00','13','14','15','98','99') " & vbCrLf
        strSQL = strSQL & " AND PERIOD IS NOT NULL " & vbCrLf
        strSQL = strSQL & " AND PERIODEND IS NOT NULL " & vbCrLf
        If strWhich = "Last" Then
            ' Style 106 turns today's date into day-month-year text with no time, which is
            ' compared with PERIODEND. A period ending today therefore counts as current and not
            ' as last.
            strSQL = strSQL & " AND PERIODEND < (SELECT convert(varchar, getdate(), 106))" & vbCrLf
        Else
            strSQL = strSQL & " AND PERIODEND >= (SELECT convert(varchar, getdate(), 106))" & vbCrLf
        End If
        If dl.DreamVersion >= 300 Then
            'changed in version 3
            strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
        End If
        'ensures all the current period end dates are next the previous period end date
        If strWhich = "Last" Then
            strSQL = strSQL & " ORDER BY PERIODEND DESC"
        Else
            strSQL = strSQL & " ORDER BY PERIODEND"
        End If
        Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
        cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
        Dim da As New SqlClient.SqlDataAdapter
        Dim ds As New DataSet("dsLookup")
        da.SelectCommand = cmd
        da.Fill(ds, "Lookup")
        ' Next skips row 0, the current period, and returns row 1. With only one period ending
        ' today or later, it returns ''.
        If strWhich = "Next" Then
            If ds.Tables(0).Rows.Count = 2 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(1)
                ' The year code and period are joined with a colon. For example, year code Y1 and
                ' period 03 give Y1:03.
                GetDreamPeriod = dr(0) & ":" & dr(1)
            End If
        Else
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                GetDreamPeriod = dr(0) & ":" & dr(1)
            End If
        End If
        da = Nothing
        ds = Nothing
        cn.Close()
    End Function

    ''' <summary>
    ''' Splits the YEARCODE:PERIOD text from GetDreamPeriod with ssLeftOfChar and ssRightOfChar and
    ''' passes the two parts to GetDreamPeriodRange. The result is the range of the latest period
    ''' ending before today. Each of the two calls opens its own connection.
    ''' </summary>
    Public Shared Function GetLastDreamPeriodRange(dl As clsDatabaseLogon) As ssDateRange
        Dim strPeriodYear As String = GetDreamPeriod(dl, "Last")
        Return GetDreamPeriodRange(dl, ssLeftOfChar(strPeriodYear, ":"), ssRightOfChar(strPeriodYear, ":"))
    End Function

    ''' <summary>
    ''' Works the same way with This, which GetDreamPeriod treats as the first period ending today
    ''' or later.
    ''' </summary>
    Public Shared Function GetThisDreamPeriodRange(dl As clsDatabaseLogon) As ssDateRange
        Dim strPeriodYear As String = GetDreamPeriod(dl, "This")
        Return GetDreamPeriodRange(dl, ssLeftOfChar(strPeriodYear, ":"), ssRightOfChar(strPeriodYear, ":"))
    End Function

    ''' <summary>
    ''' Works the same way with Next, which gives the second period ending today or later, that is,
    ''' the range of the period after the current one.
    ''' </summary>
    Public Shared Function GetNextDreamPeriodRange(dl As clsDatabaseLogon) As ssDateRange
        Dim strPeriodYear As String = GetDreamPeriod(dl, "Next")
        Return GetDreamPeriodRange(dl, ssLeftOfChar(strPeriodYear, ":"), ssRightOfChar(strPeriodYear, ":"))
    End Function


    ''' <summary>
    ''' Returns True when the nominal exists for dl.CompanyCode. With blnIsIA, which is the default,
    ''' it also requires INPUTALLOWED Y, and a NULL value counts as N. Query errors give False,
    ''' while the Open sits outside the Try and throws.
    ''' </summary>
    Public Shared Function NominalExists(
                                          ByVal dl As clsDatabaseLogon,
                                          ByVal strNominal As String,
                                 Optional ByVal blnIsIA As Boolean = True
                                        ) As Boolean
        'check that the nominal/department leaf code or taltavel asset code exists
        NominalExists = False
        Dim cn As New SqlClient.SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            Dim strSQL As String = ""
            strSQL = "SELECT 'x' FROM SQSDBA.M_NOMINAL" & vbCrLf
            strSQL = strSQL & " WHERE NOMINAL = @Nominal" & vbCrLf
            strSQL = strSQL & " AND COMPANYCODE = @Company" & vbCrLf
            If blnIsIA Then
                strSQL = strSQL & " AND ISNULL(INPUTALLOWED,'N') = 'Y'"
            End If
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Nominal", If(strNominal, ""))
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                NominalExists = True
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns the TITLE of the nominal for dl.CompanyCode, or '' when nothing matches or the query
    ''' fails. With several matches the first returned row is used. A NULL title makes CStr throw,
    ''' which also gives ''.
    ''' </summary>
    Public Shared Function GetNominalTitle(
                                           ByVal dl As clsDatabaseLogon,
                                           ByVal strNom As String
                                          ) As String
        'get nominal title from source
        GetNominalTitle = ""
        Dim cn As New SqlClient.SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            Dim strSQL As String = ""
            strSQL = "SELECT TITLE" & vbCrLf
            ' MELRETIX databases use unqualified table names, resolved against the login's default
            ' schema.
            If dl.MELRETIXDatabase Then
                strSQL = strSQL & " FROM M_NOMINAL" & vbCrLf
            Else
                strSQL = strSQL & " FROM SQSDBA.M_NOMINAL" & vbCrLf
            End If
            strSQL = strSQL & " WHERE NOMINAL = @Nominal" & vbCrLf
            strSQL = strSQL & " AND COMPANYCODE = @Company"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Nominal", If(strNom, ""))
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                GetNominalTitle = CStr(ds.Tables(0).Rows(0)(0))
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Proposes the next account code. For the ABC123 format it uses a three-character prefix from
    ''' the company name and a three-digit number; for any other format, a bare number. It takes the
    ''' highest existing ACCOUNT in text order with that prefix on the ledger, reads the digits
    ''' after the prefix and adds one, or starts at 1 when none exists. Any failure, including the
    ''' Open inside the Try, returns ''.
    ''' </summary>
    Public Shared Function GetAccountNumber(
                                            ByVal dl As clsDatabaseLogon,
                                            ByVal strledger As String,
                                            ByVal strCompanyName As String,
                                            ByVal strCurrency As String,
                                            ByVal strFormat As String
                                           ) As String
        'generates the next account number
        GetAccountNumber = ""
        Dim strCheck As String
        Dim cn As New SqlClient.SqlConnection()
        Dim intLength As Integer 'length of the first part of the calculated account code
        Dim strNumberFormat As String 'the format of the second part of the calculated account code
        Select Case strFormat
            Case "ABC123"
                'account code is made up of the first 3 characters of the company followed by the next 3 digits 
                intLength = 3
                strNumberFormat = "000"
                ' The listed punctuation and spaces are removed before the prefix is taken. For
                ' example, A & B Foods becomes ABFoods, and the first three characters upper-cased
                ' give ABF.
                strCheck = strCompanyName.Replace("'", "")
                strCheck = strCheck.Replace("&", "")
                strCheck = strCheck.Replace("-", "")
                strCheck = strCheck.Replace("?", "")
                strCheck = strCheck.Replace(".", "")
                strCheck = strCheck.Replace(" ", "")
                strCheck = strCheck.Replace("*", "")
                strCheck = strCheck.Replace("%", "")
                strCheck = strCheck.Replace("_", "")
            Case Else
                'account code is not made up from the company name
                intLength = 0
                strNumberFormat = "0"
                strCheck = ""
        End Select

        strCheck = Left(strCheck, intLength)
        strCheck = strCheck.ToUpper

        Try
            Dim strSQL As String = ""
            strSQL = "SELECT TOP 1 ACCOUNT" & vbCrLf
            ' An empty strCurrency reads SQSDBA.M_ACCOUNT. Otherwise the currency becomes part of
            ' a bracketed table name such as M_ACCOUNT_USD, with any ] doubled so the name stays a
            ' single bracketed identifier.
            If strCurrency = "" Then
                'non-seafood tranche
                strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT" & vbCrLf
            Else
                'seafood tranche
                strSQL = strSQL & " FROM SQSDBA.[M_ACCOUNT_" & strCurrency.Replace("]", "]]") & "]" & vbCrLf
            End If
            strSQL = strSQL & " WHERE LEDGER = @Ledger" & vbCrLf
            ' intLength is written into the text as a number, so LEFT(ACCOUNT,3) and
            ' LEFT(ACCOUNT,0) are the only two forms built. The prefix itself is bound as @Check.
            strSQL = strSQL & " AND LEFT(ACCOUNT," & intLength & ") = @Check" & vbCrLf
            strSQL = strSQL & " ORDER BY ACCOUNT DESC"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strledger, ""))
            cmd.Parameters.AddWithValue("@Check", strCheck)
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            ' TOP 1 caps the result, so intCount is either 0 or 1.
            Dim intCount As Integer = ds.Tables(0).Rows.Count
            Dim intAccountNumber As Integer
            If intCount = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                ' For example, a top account of ABF007 with prefix length 3 leaves 007. CInt makes
                ' that 7, plus one gives 8, and Format with 000 yields ABF008. On the other path,
                ' format 0 adds no padding, so 41 is followed by 42.
                intAccountNumber = CInt(Right(CStr(dr(0)), Len(dr(0)) - intLength))
                intAccountNumber = intAccountNumber + 1
            Else
                intAccountNumber = 1
            End If
            ' The format 000 sets only a minimum width, so a number past 999 prints in full. For
            ' example, ABF999 is followed by ABF1000.
            GetAccountNumber = strCheck & Format(intAccountNumber, strNumberFormat)
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
    End Function

    ''' <summary>
    ''' Returns -3 when several rows match, -1 when the single row has INPUTALLOWED N, and otherwise
    ''' that row's access level as a Short. The result stays -2 when no row matches. With blnIsIA,
    ''' rows whose INPUTALLOWED is not Y are filtered out before counting, so -1 can only come back
    ''' when blnIsIA is False.
    ''' </summary>
    Public Shared Function DreamAccountExists(
                                              ByVal dl As clsDatabaseLogon,
                                              ByVal strledger As String,
                                              ByVal strAccount As String,
                                     Optional ByVal blnIsIA As Boolean = True,
                                     Optional ByVal strSeafoodCurrency As String = ""
                                             ) As Short
        'check that an account exists
        'for both leaf figures -2 is passed back if an error occurred
        DreamAccountExists = -2
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        Try
            ' SELECT * is needed because columns are read by name. The access column is ACCESS
            ' below version 210 and SQSACCESS from 210, and INPUTALLOWED is read as well.
            strSQL = "SELECT *" & vbCrLf
            If strSeafoodCurrency = "" Then
                'non-seafood tranche
                strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT" & vbCrLf
            Else
                strSQL = strSQL & " FROM SQSDBA.[M_ACCOUNT_" & strSeafoodCurrency.Replace("]", "]]") & "]" & vbCrLf
            End If
            strSQL = strSQL & " WHERE LEDGER = @Ledger" & vbCrLf
            strSQL = strSQL & " AND ACCOUNT = @Account" & vbCrLf
            If blnIsIA Then
                strSQL = strSQL & " AND ISNULL(INPUTALLOWED,'N') = 'Y'"
            End If
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strledger, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            Dim intCount As Integer = ds.Tables(0).Rows.Count
            If intCount > 1 Then
                DreamAccountExists = -3
            ElseIf intCount = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                If dl.DreamVersion < 210 Then
                    ' For example, version 205 reads ACCESS and version 300 reads SQSACCESS.
                    ' CShort throws on NULL or on a value outside the Short range, which ends in
                    ' the Catch with the result still -2.
                    DreamAccountExists = CShort(dr("ACCESS"))
                Else
                    DreamAccountExists = CShort(dr("SQSACCESS"))
                End If
                ' The N test runs after the access level is assigned, so an account that bars
                ' input reports -1 whatever its access level.
                If dr("INPUTALLOWED") = "N" Then
                    DreamAccountExists = -1
                End If
            End If

            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
    End Function

    ''' <summary>
    ''' Relies on a two-part UNION ALL. Part 1 gives one row when the nominal exists for
    ''' dl.CompanyCode, and part 2 gives one row for each account on the nominal's ledger that
    ''' matches strAccount. ORDER BY 1 sorts on the literal 1 or 2, so the nominal row comes first.
    ''' The tens come from the nominal's INPUTALLOWED and the units from the ledger and account
    ''' checks. The result is 0 when the nominal is missing and stays -1 when the query fails; a
    ''' failing Open throws.
    ''' </summary>
    Public Shared Function CheckAccountForNominal(
                                                   ByVal dl As clsDatabaseLogon,
                                                   ByVal strNominal As String,
                                                   ByVal strAccount As String
                                                 ) As Integer
        'check that the account passed can be edited within the domain of the passed nominal
        'used space pointing to text
        'Translation:
        'result > 20 - domain and account exist - n.b. if ledger on the nominal is blank, this suggests that any ledger is valid
        '         if ledger on the nominal is suggests a particular ledger type, only that ledger type in the system is valid
        'result >= 10 & result <= 20 domain is valid, but account is not - consider creating it
        'rewsult < 10 neither domain or account is valid

        'this check form reports the above result plus  the first 3 characters of the account which are used to create a provisional account code
        'if we decide to create one
        CheckAccountForNominal = -1
        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT 1," & vbCrLf
            strSQL = strSQL & " ISNULL(N.LEDGER,'') AS NOM_LEDGER," & vbCrLf
            strSQL = strSQL & " N.INPUTALLOWED AS NOM_ALLOWED," & vbCrLf
            strSQL = strSQL & " '' AS ACC_ALLOWED" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_NOMINAL N" & vbCrLf
            strSQL = strSQL & " WHERE N.COMPANYCODE = @Company" & vbCrLf
            strSQL = strSQL & " AND N.NOMINAL = @Nominal" & vbCrLf
            strSQL = strSQL & " UNION ALL" & vbCrLf
            strSQL = strSQL & " SELECT 2," & vbCrLf
            strSQL = strSQL & " ISNULL(N.LEDGER,'') AS NOM_LEDGER," & vbCrLf
            strSQL = strSQL & " N.INPUTALLOWED AS NOM_ALLOWED," & vbCrLf
            strSQL = strSQL & " ISNULL(A.INPUTALLOWED,'') AS ACC_ALLOWED" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_NOMINAL N" & vbCrLf
            strSQL = strSQL & " LEFT JOIN SQSDBA.M_ACCOUNT A" & vbCrLf
            strSQL = strSQL & " ON A.LEDGER = N.LEDGER" & vbCrLf
            strSQL = strSQL & " WHERE N.COMPANYCODE = @Company" & vbCrLf
            strSQL = strSQL & " AND N.NOMINAL = @Nominal" & vbCrLf
            ' ISNULL(A.ACCOUNT,'') lets a blank strAccount match the LEFT JOIN's NULL row. A blank
            ' account therefore produces a part 2 row when the nominal's ledger has no accounts or
            ' is NULL.
            strSQL = strSQL & " AND ISNULL(A.ACCOUNT,'') = @Account" & vbCrLf
            strSQL = strSQL & " ORDER BY 1"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@Nominal", If(strNominal, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow

                dr = ds.Tables(0).Rows(0)
                ' NOM_ALLOWED Y starts the score at 20, and any other value starts it at 10.
                If dr("NOM_ALLOWED") = "Y" Then
                    CheckAccountForNominal = 20
                Else
                    CheckAccountForNominal = 10
                End If
                ' A blank nominal ledger adds 3 when no account was passed and 1 otherwise. For
                ' example, an input-allowed nominal with no ledger and account X gives 21.
                If dr("NOM_LEDGER") = "" Then
                    If strAccount = "" Then
                        CheckAccountForNominal = CheckAccountForNominal + 3
                    Else
                        CheckAccountForNominal = CheckAccountForNominal + 1
                    End If
                Else
                    ' With a ledger set, a lone nominal row means the account was not found on
                    ' that ledger, which adds 1. A second row adds 3 when the account's
                    ' INPUTALLOWED is Y and 2 otherwise. For example, a nominal that bars input
                    ' with an allowed account gives 13.
                    If ds.Tables(0).Rows.Count = 1 Then
                        CheckAccountForNominal = CheckAccountForNominal + 1
                    Else
                        dr = ds.Tables(0).Rows(1)
                        If dr("ACC_ALLOWED") = "Y" Then
                            CheckAccountForNominal = CheckAccountForNominal + 3
                        Else
                            CheckAccountForNominal = CheckAccountForNominal + 2
                        End If
                    End If
                End If
            Else
                CheckAccountForNominal = 0
            End If

            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns the TITLE of the account on the ledger, reading the unqualified M_ACCOUNT on
    ''' MELRETIX databases. It returns '' when zero or several rows match or anything fails,
    ''' including the Open, which is inside the Try.
    ''' </summary>
    Public Shared Function GetAccountTitle(
                                           ByVal dl As clsDatabaseLogon,
                                           ByVal strledger As String,
                                           ByVal strAccount As String
                                          ) As String
        'get account title from source
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        Try
            strSQL = "SELECT TITLE" & vbCrLf
            If dl.MELRETIXDatabase Then
                strSQL = strSQL & " FROM M_ACCOUNT" & vbCrLf
            Else
                strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT" & vbCrLf
            End If
            strSQL = strSQL & " WHERE LEDGER = @Ledger" & vbCrLf
            strSQL = strSQL & " AND ACCOUNT = @Account"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strledger, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTemp = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
        Return strTemp
    End Function

    ''' <summary>
    ''' Looks up the account the other way round from GetAccountTitle: it returns the ACCOUNT whose
    ''' TITLE exactly equals strAccountName on the ledger. Two accounts with the same title give ''
    ''' rather than either code, and so do no match and any failure.
    ''' </summary>
    Public Shared Function GetAccountCode(
                                           ByVal dl As clsDatabaseLogon,
                                           ByVal strledger As String,
                                           ByVal strAccountName As String
                                          ) As String
        'get account code from source
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        Try
            strSQL = "SELECT ACCOUNT"
            strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT"
            strSQL = strSQL & " WHERE LEDGER = @Ledger"
            strSQL = strSQL & " AND TITLE = @Title"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strledger, ""))
            cmd.Parameters.AddWithValue("@Title", If(strAccountName, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTemp = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
        Return strTemp
    End Function

    ''' <summary>
    ''' Returns the single ledger of the given TYPE, excluding the one whose code is the literal in
    ''' the WHERE text. Zero or several ledgers of that type give '', so a type with two ledgers has
    ''' no answer. Failures, including the Open inside the Try, give '' too.
    ''' </summary>
    Public Shared Function GetDreamLedger(
                                           ByVal dl As clsDatabaseLogon,
                                           ByVal strType As String
                                          ) As String
        'get the ledger of the passed type
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        Try
            strSQL = "SELECT LEDGER"
            strSQL = strSQL & " FROM SQSDBA.M_LEDGER"
            strSQL = strSQL & " WHERE TYPE = @Type"
            strSQL = strSQL & " AND LEDGER <> '     COMPLED'"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Type", If(strType, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTemp = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
        Return strTemp
    End Function

    ''' <summary>
    ''' Returns the TYPE of the given ledger, or '' when zero or several rows match or the query
    ''' fails. The Open is outside the Try and throws. The returned codes are the same TYPE values
    ''' GetDreamLedger filters on.
    ''' </summary>
    Public Shared Function GetLedgerType(
                                         ByVal dl As clsDatabaseLogon,
                                         ByVal strLedger As String
                                        ) As String
        'get the type of the passed ledger
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT TYPE"
            strSQL = strSQL & " FROM SQSDBA.M_LEDGER"
            strSQL = strSQL & " WHERE LEDGER = @Ledger"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTemp = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
        Return strTemp
    End Function

    ''' <summary>
    ''' Resolves placeholder nominals before the lookup, then returns LEDGER, or L3LEDGER with
    ''' blnSecondLedger, from the first matching row with no company filter. The result is '' when
    ''' nothing matches, the column is empty or anything fails. A call with dl and two strings picks
    ''' the company overload below, while three strings pick this one.
    ''' </summary>
    Public Shared Function GetLedgerFromNominal(
                                                 ByVal dl As clsDatabaseLogon,
                                                 ByVal strNom As String,
                                                 ByVal strDiv As String,
                                                 ByVal strDept As String,
                                                Optional ByVal blnSecondLedger As Boolean = False
                                               ) As String
        'get the first ledger on the nominal - this will be the primary ledger
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        Try
            ' An exact m is swapped for strDept before the v test runs. A strDept that starts with
            ' v is therefore expanded in turn.
            If strNom = "m" Then
                strNom = strDept
            End If
            ' A leading v is replaced by the division text. For example, v4000 with strDiv 2
            ' becomes 24000.
            If Left(strNom, 1) = "v" Then
                strNom = strDiv & Mid(strNom, 2)
            End If
            If blnSecondLedger Then
                strSQL = "SELECT ISNULL(L3LEDGER,'')"
            Else
                strSQL = "SELECT ISNULL(LEDGER,'')"
            End If
            If dl.MELRETIXDatabase Then
                strSQL = strSQL & " FROM M_NOMINAL"
            Else
                strSQL = strSQL & " FROM SQSDBA.M_NOMINAL"
            End If
            strSQL = strSQL & " WHERE NOMINAL = @Nominal"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Nominal", If(strNom, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                If dr(0) <> "" Then
                    strTemp = CStr(dr(0))
                End If
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
        Return strTemp
    End Function

    ''' <summary>
    ''' Company-scoped lookup. A nominal that starts with v becomes a LIKE pattern whose first
    ''' character may be any one character of the list from
    ''' clsTaltavelLookups.GetDivisionListAsString. Other nominals must match exactly. The result is
    ''' '' on no match, an empty column or a failed query, while the Open sits outside the Try.
    ''' </summary>
    Public Shared Function GetLedgerFromNominal(
                                                 ByVal dl As clsDatabaseLogon,
                                                 ByVal strNom As String,
                                                 ByVal strCompany As String,
                                                Optional ByVal blnSecondLedger As Boolean = False
                                               ) As String
        'get the first ledger on the nominal - this will be the primary ledger
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            If blnSecondLedger Then
                strSQL = "SELECT ISNULL(L3LEDGER,'')" & vbCrLf
            Else
                strSQL = "SELECT ISNULL(LEDGER,'')" & vbCrLf
            End If
            If dl.MELRETIXDatabase Then
                strSQL = strSQL & " FROM M_NOMINAL" & vbCrLf
            Else
                strSQL = strSQL & " FROM SQSDBA.M_NOMINAL" & vbCrLf
            End If
            Dim strDivs As String = ""
            If Left(strNom, 1) = "v" Then
                strDivs = clsTaltavelLookups.GetDivisionListAsString(dl)
                ' STUFF drops the v and the list becomes a bracket set. For example, list text 123
                ' and nominal v4000 give the pattern [123]4000, which matches 14000, 24000 or
                ' 34000.
                strSQL = strSQL & " WHERE NOMINAL LIKE '[' + @Divs + ']' + STUFF(@Nominal, 1, 1, '')" & vbCrLf
            Else
                strSQL = strSQL & " WHERE NOMINAL = @Nominal" & vbCrLf
            End If
            strSQL = strSQL & " AND COMPANYCODE = @Company"

            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            ' @Divs is always bound. For a nominal that does not start with v it is '', and the
            ' text does not use it.
            cmd.Parameters.AddWithValue("@Divs", If(strDivs, ""))
            cmd.Parameters.AddWithValue("@Nominal", If(strNom, ""))
            cmd.Parameters.AddWithValue("@Company", If(strCompany, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                If dr(0) <> "" Then
                    strTemp = CStr(dr(0))
                End If
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
        Return strTemp
    End Function

    ''' <summary>
    ''' Returns LEDGER and L3LEDGER for the nominal and company joined by a pipe, with each NULL
    ''' turned into ''. For example, a nominal with only a first ledger SL gives SL|. The result is
    ''' '' only when no row matches or something fails.
    ''' </summary>
    Public Shared Function GetBothLedgersFromNominal(
                                                      ByVal dl As clsDatabaseLogon,
                                                      ByVal strNom As String,
                                                      ByVal strCompany As String
                                                     ) As String
        'get the first and second ledger on the nominal - this will be the secondary ledger
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        Try
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            strSQL = "SELECT ISNULL(LEDGER,'') + '|' + ISNULL(L3LEDGER,'')"
            strSQL = strSQL & " FROM SQSDBA.M_NOMINAL"
            strSQL = strSQL & " WHERE NOMINAL = @Nominal"
            strSQL = strSQL & " AND COMPANYCODE = @Company"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Nominal", If(strNom, ""))
            cmd.Parameters.AddWithValue("@Company", If(strCompany, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTemp = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
        Return strTemp
    End Function

    ''' <summary>
    ''' Looks up the other way round from the nominal-to-ledger calls: it returns the NOMINAL stored
    ''' on the ledger row. The result is '' when the ledger is missing, its NOMINAL is NULL or the
    ''' query fails.
    ''' </summary>
    Public Shared Function GetNominalFromLedger(
                                                 ByVal dl As clsDatabaseLogon,
                                                 ByVal strLedger As String
                                                ) As String
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTemp As String = ""
        Try
            strSQL = "SELECT ISNULL(NOMINAL,'')"
            If dl.MELRETIXDatabase Then
                strSQL = strSQL & " FROM M_LEDGER"
            Else
                strSQL = strSQL & " FROM SQSDBA.M_LEDGER"
            End If

            strSQL = strSQL & " WHERE LEDGER = @Ledger"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                If dr(0) <> "" Then
                    strTemp = CStr(dr(0))
                End If
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
        Return strTemp
    End Function


    ''' <summary>
    ''' Returns True only when the account joins to an M_TAXACCOUNT row with TAXSTATUS O and
    ''' AUTOMATIC Y, and the account's INPUTALLOWED is Y, checked on the first joined row. Missing
    ''' rows and query errors give False, while the Open sits outside the Try.
    ''' </summary>
    Public Shared Function CanPostToVATAccount(
                                               ByVal dl As clsDatabaseLogon,
                                               ByVal strLedger As String,
                                               ByVal strAccount As String
                                              ) As Boolean
        'check if we can post to an account

        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        Dim blnOK As Boolean = False
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT T.TAXSTATUS," & vbCrLf
            strSQL = strSQL & " A.INPUTALLOWED," & vbCrLf
            strSQL = strSQL & " T.AUTOMATIC"
            strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT A" & vbCrLf
            strSQL = strSQL & " INNER JOIN SQSDBA.M_TAXACCOUNT T" & vbCrLf
            strSQL = strSQL & " ON A.LEDGER = T.LEDGER" & vbCrLf
            strSQL = strSQL & " AND A.ACCOUNT = T.ACCOUNT" & vbCrLf
            strSQL = strSQL & " WHERE A.LEDGER = @Ledger" & vbCrLf
            strSQL = strSQL & " AND A.ACCOUNT = @Account"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                If dr(0) = "O" And dr(1) = "Y" And dr(2) = "Y" Then
                    blnOK = True
                End If
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
        Return blnOK
    End Function

    ''' <summary>
    ''' Finds, among open tax periods on the ledger, the earliest-starting one whose ENDDATE is on
    ''' or after the ENDDATE of the given account's own tax period. It returns that period's
    ''' ACCOUNT:STARTDATE, or NoFuturePeriods when none qualifies. With blnUseAuto only AUTOMATIC Y
    ''' periods count. Any failure, including the Open inside the Try, gives ''.
    ''' </summary>
    Public Shared Function GetNextVATPeriod(
                                            ByVal dl As clsDatabaseLogon,
                                            ByVal strLedger As String,
                                            ByVal strAccount As String,
                                            ByVal blnUseAuto As Boolean
                                           ) As String
        'run routine that gets the next vat period we can pay

        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        Dim strTemp As String = ""
        Try
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            strSQL = "SELECT TOP 1 T.ACCOUNT, T.STARTDATE" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT A" & vbCrLf
            strSQL = strSQL & " INNER JOIN SQSDBA.M_TAXACCOUNT T" & vbCrLf
            strSQL = strSQL & " ON A.LEDGER = T.LEDGER" & vbCrLf
            strSQL = strSQL & " AND A.ACCOUNT = T.ACCOUNT" & vbCrLf
            strSQL = strSQL & " WHERE A.LEDGER = @Ledger" & vbCrLf
            strSQL = strSQL & " AND T.TAXSTATUS = 'O'" & vbCrLf
            strSQL = strSQL & " AND A.INPUTALLOWED = 'Y'" & vbCrLf
            If blnUseAuto Then
                strSQL = strSQL & " AND T.AUTOMATIC = 'Y'" & vbCrLf
            End If
            strSQL = strSQL & " AND T.ENDDATE >= " & vbCrLf
            strSQL = strSQL & " (SELECT T1.ENDDATE " & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT A1" & vbCrLf
            strSQL = strSQL & " INNER JOIN SQSDBA.M_TAXACCOUNT T1" & vbCrLf
            strSQL = strSQL & " ON A1.LEDGER = T1.LEDGER" & vbCrLf
            strSQL = strSQL & " AND A1.ACCOUNT = T1.ACCOUNT" & vbCrLf
            strSQL = strSQL & " WHERE A1.LEDGER = @Ledger" & vbCrLf
            strSQL = strSQL & " AND A1.ACCOUNT = @Account)" & vbCrLf
            ' Because of the >= test, the given account's own period can be the answer. If the
            ' subquery finds several rows for the account, the server raises an error and the
            ' result is ''.
            strSQL = strSQL & " ORDER BY T.STARTDATE"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                ' The start date becomes text through & in the current culture's date format, so
                ' the part after the colon varies with the thread culture.
                strTemp = dr(0).ToString & ":" & dr(1)
            Else
                strTemp = "NoFuturePeriods"
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try

        Return strTemp
    End Function

    ''' <summary>
    ''' Returns the ACCOUNT of the earliest-starting open tax period whose ENDDATE is on or after
    ''' dtDocDate. It returns NoFuturePeriods when none exists and '' on a query error, while the
    ''' Open is outside the Try. The account table switches between unqualified MELRETIX names and
    ''' SQSDBA names, and to the bracketed per-currency table when strSeafoodCurrency is set.
    ''' </summary>
    Public Shared Function GetVATPeriodForDate(
                                               ByVal dl As clsDatabaseLogon,
                                               ByVal strLedger As String,
                                               ByVal dtDocDate As Date,
                                               ByVal blnUseAuto As Boolean,
                                               Optional ByVal strSeafoodCurrency As String = "",
                                               Optional ByVal blnDreamIsMELRETIX As Boolean = False
                                              ) As String
        'gets the vat account that has a period end date greater than or equal to the passed date
        'the ledger is a vat type ledger that may be posted to
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        Dim strTemp As String = ""
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT TOP 1 A.ACCOUNT" & vbCrLf
            If dl.MELRETIXDatabase Then
                If strSeafoodCurrency <> "" Then
                    'a seafood tranche
                    strSQL = strSQL & " FROM [M_ACCOUNT_" & strSeafoodCurrency.Replace("]", "]]") & "] A" & vbCrLf
                Else
                    strSQL = strSQL & " FROM M_ACCOUNT A" & vbCrLf
                End If
                strSQL = strSQL & " INNER JOIN M_TAXACCOUNT T" & vbCrLf
            Else
                If strSeafoodCurrency <> "" Then
                    'a seafood tranche
                    strSQL = strSQL & " FROM SQSDBA.[M_ACCOUNT_" & strSeafoodCurrency.Replace("]", "]]") & "] A" & vbCrLf
                Else
                    strSQL = strSQL & " FROM SQSDBA.M_ACCOUNT A" & vbCrLf
                End If
                strSQL = strSQL & " INNER JOIN SQSDBA.M_TAXACCOUNT T" & vbCrLf
            End If
            strSQL = strSQL & " ON A.LEDGER = T.LEDGER" & vbCrLf
            strSQL = strSQL & " AND A.ACCOUNT = T.ACCOUNT" & vbCrLf
            ' A blank strLedger searches the type X ledgers whose COMPANYCODE is NULL or equals
            ' dl.CompanyCode, so a NULL-company ledger serves every company. For example, ledgers
            ' for companies A, B and NULL give A and NULL when dl.CompanyCode is A.
            If strLedger = "" Then
                strSQL = strSQL & " WHERE A.LEDGER IN (SELECT LEDGER" & vbCrLf
                If dl.MELRETIXDatabase Then
                    strSQL = strSQL & " FROM M_LEDGER WHERE TYPE = 'X'" & vbCrLf
                Else
                    strSQL = strSQL & " FROM SQSDBA.M_LEDGER WHERE TYPE = 'X'" & vbCrLf
                End If
                strSQL = strSQL & " AND ISNULL(COMPANYCODE,@Company) = @Company" & vbCrLf
                ' blnDreamIsMELRETIX is a separate argument from dl.MELRETIXDatabase. This one
                ' only adds the empty-company clause, while dl.MELRETIXDatabase picks the table
                ' names.
                If blnDreamIsMELRETIX Then
                    strSQL = strSQL & " OR COMPANYCODE = ''" & vbCrLf
                End If
                strSQL = strSQL & ")" & vbCrLf
            Else
                strSQL = strSQL & " WHERE A.LEDGER = @Ledger" & vbCrLf
            End If
            strSQL = strSQL & " AND T.TAXSTATUS = 'O'" & vbCrLf
            If blnUseAuto Then
                strSQL = strSQL & " AND T.AUTOMATIC = 'Y'" & vbCrLf
            End If
            ' The date goes into the text as yyyyMMdd, whatever the thread's culture.
            strSQL = strSQL & " AND T.ENDDATE >= '" & ssDatesAndTimes.ssSQLDateString(dtDocDate) & "'" & vbCrLf
            strSQL = strSQL & " ORDER BY T.STARTDATE"
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            ' Both parameters are bound every time. @Company is referenced only in the
            ' blank-ledger text and @Ledger only in the other.
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTemp = dr(0).ToString
            Else
                strTemp = "NoFuturePeriods"
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
        Return strTemp
    End Function

    ''' <summary>
    ''' Returns the currency's NODP, or 2 when the currency is missing, matches several rows or the
    ''' query fails. NODP goes through ToString and then CInt, so a NULL becomes '' and throws,
    ''' which also leaves 2.
    ''' </summary>
    Public Shared Function GetDPsOnCurrency(dl As clsDatabaseLogon, strCurrency As String) As Integer
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim intDPs As Integer = 2
        Try
            strSQL = "SELECT NODP"
            strSQL = strSQL & " FROM SQSDBA.M_CURRENCY"
            strSQL = strSQL & " WHERE CURRENCY = @Currency"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Currency", If(strCurrency, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                intDPs = CInt(dr(0).ToString)
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try

        Return intDPs
    End Function

    ''' <summary>
    ''' Returns the currency's TITLE, or '' when none or several rows match or anything fails. A
    ''' NULL title also gives '', because ToString of DBNull is empty.
    ''' </summary>
    Public Shared Function GetCurrencyTitle(dl As clsDatabaseLogon, strCurrency As String) As String
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim strTitle As String = ""
        Try
            strSQL = "SELECT TITLE"
            strSQL = strSQL & " FROM SQSDBA.M_CURRENCY"
            strSQL = strSQL & " WHERE CURRENCY = @Currency"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Currency", If(strCurrency, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTitle = dr(0).ToString
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try

        Return strTitle
    End Function


    ''' <summary>
    ''' Returns True when at least one document row has the given DOCTYPE and DOCNUM for
    ''' dl.CompanyCode, reading the unqualified M_DOCUMENT on MELRETIX. Otherwise, including any
    ''' failure, it returns False.
    ''' </summary>
    Public Shared Function FinanceDocumentExists(
                                            dl As clsDatabaseLogon,
                                            strType As String,
                                            lngNum As Long
                                           ) As Boolean
        'checks to see if a finance document already exists
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection()
        Dim blnOK As Boolean = False
        Try
            strSQL = "SELECT 'X'"
            If dl.MELRETIXDatabase Then
                strSQL = strSQL & " FROM M_DOCUMENT"
            Else
                strSQL = strSQL & " FROM SQSDBA.M_DOCUMENT"
            End If
            strSQL = strSQL & " WHERE DOCTYPE = @Type"
            ' lngNum is a Long and is written into the text as its digits. For example, 1234 gives
            ' DOCNUM = 1234.
            strSQL = strSQL & " AND DOCNUM = " & lngNum
            strSQL = strSQL & " AND COMPANYCODE = @Company"
            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Type", If(strType, ""))
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                blnOK = True
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try

        Return blnOK
    End Function


    ''' <summary>
    ''' Returns one key value for an account, matching KEYNAME exactly. From version 305 it reads
    ''' D_INDEXMAP joined on the account's ACCOUNTID; below that it reads D_ACCTKEYS by ledger and
    ''' account, so version 304 uses D_ACCTKEYS. Zero or several rows, or a query error, give '',
    ''' while a failed Open throws.
    ''' </summary>
    Public Shared Function GetAccountKey(
                                           ByVal dl As clsDatabaseLogon,
                                           ByVal strLedger As String,
                                           ByVal strAccount As String,
                                           ByVal strKeyName As String
                                         ) As String
        'gets the account code or analysis code for an account
        Dim strSQL As String
        Dim cn As New SqlClient.SqlConnection
        Dim strTemp As String = ""
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            If dl.DreamVersion >= 305 Then
                strSQL = "SELECT IM.KEYVALUE" & vbCrLf
                strSQL = strSQL & " FROM SQSDBA.D_INDEXMAP IM" & vbCrLf
                strSQL = strSQL & " INNER JOIN SQSDBA.M_ACCOUNT A" & vbCrLf
                strSQL = strSQL & " ON A.ACCOUNTID = IM.SQSIDENTITY" & vbCrLf
                strSQL = strSQL & " WHERE A.LEDGER = @Ledger" & vbCrLf
                strSQL = strSQL & " AND A.ACCOUNT = @Account" & vbCrLf
                strSQL = strSQL & " AND IM.KEYNAME = @KeyName"
            Else
                strSQL = "SELECT KEYVALUE" & vbCrLf
                strSQL = strSQL & " FROM SQSDBA.D_ACCTKEYS" & vbCrLf
                strSQL = strSQL & " WHERE LEDGER = @Ledger" & vbCrLf
                strSQL = strSQL & " AND ACCOUNT = @Account" & vbCrLf
                strSQL = strSQL & " AND KEYNAME = @KeyName"
            End If

            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            cmd.Parameters.AddWithValue("@KeyName", If(strKeyName, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                strTemp = CStr(dr(0))
            End If
            da = Nothing
            ds = Nothing
        Catch

        End Try
        cn.Close()
        Return strTemp
    End Function

    ''' <summary>
    ''' Returns the M_ABAL amount for dl.CompanyCode rounded to 2 places: ACCCURRENCY with
    ''' blnAccCurrency, and BALANCE otherwise. The result is 0 when no row exists, on a NULL value
    ''' or on any failure, including the Open, which is inside the Try.
    ''' </summary>
    Public Shared Function GetAccountBalance(
                                              dl As clsDatabaseLogon,
                                              strledger As String,
                                              strAccount As String,
                                              blnAccCurrency As Boolean
                                            ) As Double
        GetAccountBalance = 0
        Dim strSQL As String = ""
        Dim cn As New SqlClient.SqlConnection

        Try
            ' TOP 1 caps the result at one row, so the count test below passes whenever any
            ' balance row exists.
            strSQL = "SELECT TOP 1 BALANCE," & vbCrLf
            strSQL = strSQL & " ACCCURRENCY" & vbCrLf
            strSQL = strSQL & " FROM SQSDBA.M_ABAL" & vbCrLf
            strSQL = strSQL & " WHERE COMPANYCODE = @Company" & vbCrLf
            strSQL = strSQL & " AND LEDGER = @Ledger" & vbCrLf
            strSQL = strSQL & " AND ACCOUNT = @Account" & vbCrLf

            cn.ConnectionString = dl.ConnectString
            cn.Open()
            Dim cmd As New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@Ledger", If(strledger, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            Dim da As New SqlClient.SqlDataAdapter
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")

            If ds.Tables(0).Rows.Count = 1 Then
                Dim dr As DataRow
                dr = ds.Tables(0).Rows(0)
                'OK test the ledger currency
                If blnAccCurrency Then
                    ' Math.Round defaults to rounding a midpoint to the even digit. The value
                    ' keeps its sign.
                    GetAccountBalance = Math.Round(dr(1), 2)
                Else
                    GetAccountBalance = Math.Round(dr(0), 2)
                End If
            End If
            da = Nothing
            ds = Nothing
            cn.Close()
        Catch

        End Try
    End Function


    ''' <summary>
    ''' Builds an aged-creditors dataset with one row for each detail line on the ledger for
    ''' dl.CompanyCode whose DETAILSTATUS is not P. Each row has an age bucket from the month
    ''' difference between DOCDATE and mstrDate, a credit-period date, the account's limit text and
    ''' the value, plus a PURCHASED column with blnIncPurchases. dl.SystemDBMS chooses an Oracle or
    ''' SQL Server dialect. The result is Nothing when no rows come back or the query fails, while
    ''' text building and the Open sit outside the Try.
    ''' </summary>
    Public Shared Function GetAgedCreditors(
                                            ByVal dl As clsDatabaseLogon,
                                            ByVal mstrLedger As String,
                                            ByVal mstrDate As String,
                                            ByVal mintAgeMonths As Integer,
                                            ByVal blnIncPurchases As Boolean,
                                   Optional ByVal strAccountCode As String = "",
                                   Optional ByVal strAccountTitle As String = "",
                                   Optional ByVal strTemplate As String = ""
                                           ) As DataSet
        'get aged creditors at the passed date
        'Input: dl              = database logon class
        '       mstrLedger      = the creditors ledger
        '       mstrDate        = the reference date for calculating aged creditors
        '                         date in either Oracle or Sql Server Format e.g. Sql 2004/12/02 for 2 December 2004 or Oracle 04-OCT-31
        '       mintAgeMonths   = the number of months to use for aged creditors
        GetAgedCreditors = Nothing
        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String
        strSQL = "SELECT A.ACCOUNT AS ACCOUNT,"
        strSQL = strSQL & " A.TITLE AS ACCOUNT_TITLE,"
        If dl.SystemDBMS = "Oracle" Then
            strSQL = strSQL & " DECODE(SUBSTR(D.DOCTYPE,1,1),'M',D.DESCRIPTION,'D',D.USERFIELD1,D.DESCRIPTION) AS DESCRIPTION,"
        Else
            ' On SQL Server, the DOCTYPE-dependent description is used only for a database named
            ' TBP in any letter case. Elsewhere DESCRIPTION is taken as it is.
            If UCase(dl.Database) = "TBP" Then
                strSQL = strSQL & " CASE LEFT(D.DOCTYPE,1) WHEN 'M' THEN D.DESCRIPTION WHEN 'D' THEN D.USERFIELD1 ELSE D.DESCRIPTION END AS DESCRIPTION,"
            Else
                strSQL = strSQL & " D.DESCRIPTION," & vbCrLf
            End If
        End If
        strSQL = strSQL & " D.DOCDATE," & vbCrLf
        If dl.SystemDBMS = "Oracle" Then
            ' The Oracle text builds the same buckets with DECODE. GREATEST clamps every value
            ' below -1 to -1, so all such values read as FUTURE.
            strSQL = strSQL & " DECODE (GREATEST(CAST(MONTHS_BETWEEN(D.DOCDATE,TO_DATE(@Date,'YYYY/MM/DD')) AS INTEGER),-1), -1, 'FUTURE:'" & vbCrLf
            strSQL = strSQL & " , 0, 'CURRENT:'" & vbCrLf
            strSQL = strSQL & " , 1, 'DUE NOW:'" & vbCrLf
            strSQL = strSQL & " , 2, '1M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " , 3, '2M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " , 4, '3M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " , NULL, '4M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " , '4M OVERDUE:') AS CREDIT_CATEGORY," & vbCrLf
            ' mintAgeMonths + 1 is worked out before it is concatenated, because + binds tighter
            ' than &. For example, 3 writes 4 into the text.
            strSQL = strSQL & " DECODE (GREATEST(CAST(MONTHS_BETWEEN(D.DOCDATE,TO_DATE(@Date,'YYYY/MM/DD')) AS INTEGER), " & mintAgeMonths + 1 & "), " & mintAgeMonths + 1 & ", " & vbCrLf
            strSQL = strSQL & " D.DOCDATE "
            strSQL = strSQL & " , TO_DATE(@Date,'YYYY/MM/DD') - " & mintAgeMonths + 1 & " * 30) AS CREDIT_PERIOD," & vbCrLf
        Else
            ' DATEDIFF(MONTH) counts month boundaries crossed from DOCDATE to @Date. A document
            ' from the previous calendar month gives 1, DUE NOW, whatever its day. A negative
            ' count is FUTURE, and 5 or more or a NULL date fall to 4M OVERDUE.
            strSQL = strSQL & " CASE WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) < 0 THEN 'FUTURE:'" & vbCrLf
            strSQL = strSQL & " WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) = 0 THEN 'CURRENT:'" & vbCrLf
            strSQL = strSQL & " WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) = 1 THEN 'DUE NOW:'" & vbCrLf
            strSQL = strSQL & " WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) = 2 THEN '1M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) = 3 THEN '2M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) = 4 THEN '3M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) IS NULL THEN '4M OVERDUE:'" & vbCrLf
            strSQL = strSQL & " ELSE '4M OVERDUE:' END AS CREDIT_CATEGORY," & vbCrLf
            ' CREDIT_PERIOD keeps DOCDATE when the month count is below mintAgeMonths + 1, and
            ' otherwise uses @Date minus (mintAgeMonths + 1) times 30 days. For example, with
            ' mintAgeMonths 3, documents 0 to 3 months old keep their date and older ones are
            ' dated 120 days before @Date.
            strSQL = strSQL & " CASE WHEN DATEDIFF(MONTH,D.DOCDATE,CONVERT(DATETIME,@Date)) < " & mintAgeMonths & " + 1 THEN " & vbCrLf
            strSQL = strSQL & " D.DOCDATE " & vbCrLf
            strSQL = strSQL & " ELSE CONVERT(DATETIME,@Date) - (" & mintAgeMonths & "  + 1) * 30 END AS CREDIT_PERIOD," & vbCrLf
        End If
        strSQL = strSQL & " D.DOCTYPE," & vbCrLf
        strSQL = strSQL & " D.DOCNUM," & vbCrLf
        If dl.SystemDBMS = "Oracle" Then
            strSQL = strSQL & " 'CR LIM = ' || CAST(N.CREDITLIMIT AS VARCHAR(12)) || '            ' || 'TR LIM = ' + CAST (N.TURNOVERLIMIT AS VARCHAR(12)) AS LIMITS," & vbCrLf
        Else
            ' From version 305 the limits come from M_ACCOUNT, and below that from M_NAMEACCOUNT.
            ' Under SQL Server's default concatenation setting, a NULL limit makes the whole
            ' LIMITS text NULL.
            If dl.DreamVersion >= 305 Then
                strSQL = strSQL & " 'CR LIM = ' + CONVERT(VARCHAR(12),A.CREDITLIMIT) + '            ' + 'TR LIM = ' + CONVERT(VARCHAR(12),A.TURNOVERLIMIT) AS LIMITS," & vbCrLf
            Else
                strSQL = strSQL & " 'CR LIM = ' + CONVERT(VARCHAR(12),N.CREDITLIMIT) + '            ' + 'TR LIM = ' + CONVERT(VARCHAR(12),N.TURNOVERLIMIT) AS LIMITS," & vbCrLf
            End If
        End If
        strSQL = strSQL & " D.VALUE AS CREDITOR" & vbCrLf
        If blnIncPurchases Then
            ' Len(strTemplate) sets how many leading DOCTYPE characters are compared with
            ' @Template. For example, template PI compares LEFT(D.DOCTYPE,2), so PI1 counts as
            ' purchased. An empty template compares '' with '' and counts every row.
            strSQL = strSQL & ", CASE LEFT(D.DOCTYPE," & Len(strTemplate) & ") WHEN @Template THEN D.VALUE" & vbCrLf
            strSQL = strSQL & " ELSE 0 END AS PURCHASED" & vbCrLf
        End If
        strSQL = strSQL & " FROM SQSDBA.D_DETAILS D," & vbCrLf
        strSQL = strSQL & " SQSDBA.M_ACCOUNT A," & vbCrLf
        strSQL = strSQL & " SQSDBA.M_NAMEACCOUNT N" & vbCrLf
        strSQL = strSQL & " WHERE D.LEDGER = @Ledger" & vbCrLf
        strSQL = strSQL & " AND D.COMPANYCODE = @Company" & vbCrLf
        strSQL = strSQL & " AND D.DETAILSTATUS <> 'P'" & vbCrLf
        strSQL = strSQL & " AND A.LEDGER = D.LEDGER" & vbCrLf
        strSQL = strSQL & " AND A.ACCOUNT = D.ACCOUNT" & vbCrLf
        strSQL = strSQL & " AND A.LEDGER = N.LEDGER" & vbCrLf
        strSQL = strSQL & " AND A.ACCOUNT = N.ACCOUNT" & vbCrLf
        ' From version 301, only lines of dl.DefaultTranType are included. Version 300 lists every
        ' trantype.
        If dl.DreamVersion > 300 Then
            'as of version 3.1
            strSQL = strSQL & " AND D.TRANTYPE = @TranType" & vbCrLf
        End If
        If strAccountCode <> "" Then
            ' The account code and title filters are prefix matches. Any LIKE wildcard inside the
            ' passed text keeps its meaning.
            strSQL = strSQL & " AND D.ACCOUNT LIKE @AccountCode + '%'" & vbCrLf
        End If
        If strAccountTitle <> "" Then
            strSQL = strSQL & " AND A.TITLE LIKE @AccountTitle + '%'" & vbCrLf
        End If
        strSQL = strSQL & " ORDER BY A.ACCOUNT, D.DOCDATE"
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Try
            cmd = New SqlClient.SqlCommand(strSQL, cn)
            ' @Date is passed as text and converted on the server by CONVERT(DATETIME,@Date) or
            ' TO_DATE. The format described in the header comment must therefore be one the server
            ' reads.
            cmd.Parameters.AddWithValue("@Date", If(mstrDate, ""))
            cmd.Parameters.AddWithValue("@Template", If(strTemplate, ""))
            cmd.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@TranType", If(dl.DefaultTranType, ""))
            cmd.Parameters.AddWithValue("@AccountCode", If(strAccountCode, ""))
            cmd.Parameters.AddWithValue("@AccountTitle", If(strAccountTitle, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                GetAgedCreditors = ds
            End If
        Catch ex As Exception
            'Return nothing - error condition
        End Try
        da = Nothing
        ds = Nothing
        cn.Close()
    End Function


    ''' <summary>
    ''' Lists the payable accounts on one paylist for dl.CompanyCode, on ledgers of type P or C,
    ''' optionally on one ledger. Each row has email, fax, contact, salutation and the factor's
    ''' email, with fixed marker text for NULLs. The result is Nothing when no rows come back or the
    ''' query fails, while text building and the Open sit outside the Try.
    ''' </summary>
    Public Shared Function GetPayListAccounts(
                                      ByVal dl As clsDatabaseLogon,
                                      ByVal strPaylist As String,
                                      ByVal blnDistEmailFromDream As Boolean,
                                      ByVal intDistEmailFromRef As Integer,
                             Optional ByVal strLedger As String = ""
                                     ) As DataSet
        'gets for the passed PayList a dataset of accounts
        GetPayListAccounts = Nothing
        Dim cn As New SqlClient.SqlConnection
        Dim strSQL As String
        ' DISTINCT makes an account with several paylist lines appear once, provided its joined
        ' columns agree.
        strSQL = "SELECT DISTINCT P.PAYLIST AS PAYLIST," & vbCrLf
        strSQL = strSQL & " A.LEDGER AS LEDGER," & vbCrLf
        strSQL = strSQL & " A.ACCOUNT AS ACCOUNT," & vbCrLf
        strSQL = strSQL & " A.TITLE AS ACCOUNT_TITLE," & vbCrLf
        'name from Dream
        If blnDistEmailFromDream Then
            ' The email comes from M_NAMEACCOUNT, with NO EMAIL IN DREAM for a NULL address.
            strSQL = strSQL & " ISNULL(N.EMAILADDRESS, 'NO EMAIL IN DREAM') AS EMAIL_ADDRESS," & vbCrLf
        Else
            ' intDistEmailFromRef picks the column by number, 3 giving DA.REFERENCE_3. DA is
            ' joined only when dl.TaltavelVersion is not 0, so this branch needs that, or the
            ' query fails and Nothing comes back.
            strSQL = strSQL & " ISNULL(DA.REFERENCE_" & intDistEmailFromRef & " , 'NO EMAIL IN TALTAVEL') AS EMAIL_ADDRESS," & vbCrLf
        End If
        strSQL = strSQL & " ISNULL(N.FAXNO,'NO FAX NO ON FILE') AS FAXNO," & vbCrLf
        strSQL = strSQL & " ISNULL(N.CONTACT, N.ADDRESSNAME) AS CONTACT," & vbCrLf
        strSQL = strSQL & " ISNULL(N.SALUTATION, 'SIRS') AS SALUTATION," & vbCrLf
        ' The factor-email subquery must return at most one row. The factor is found through
        ' D_NAMEBANKINFO from version 305 and through M_NAMEACCOUNT below that, and an account
        ' with no factor gets NOFACTOR.
        strSQL = strSQL & " ISNULL((SELECT EMAILADDRESS" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.M_NAMEACCOUNT" & vbCrLf
        If dl.DreamVersion >= 305 Then
            strSQL = strSQL & " WHERE LEDGER = NBI.FACTORLEDGER" & vbCrLf
            strSQL = strSQL & " AND ACCOUNT = NBI.FACTORACCOUNT),'NOFACTOR')" & vbCrLf
        Else
            strSQL = strSQL & " WHERE LEDGER = N.FACTORLEDGER" & vbCrLf
            strSQL = strSQL & " AND ACCOUNT = N.FACTORACCOUNT),'NOFACTOR')" & vbCrLf
        End If
        strSQL = strSQL & " AS FACTOR_EMAIL_ADDRESS" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.D_PAYLISTDET P" & vbCrLf
        strSQL = strSQL & " INNER JOIN SQSDBA.M_ACCOUNT A " & vbCrLf
        strSQL = strSQL & " ON P.LEDGER = A.LEDGER" & vbCrLf
        strSQL = strSQL & " AND P.ACCOUNT = A.ACCOUNT" & vbCrLf
        strSQL = strSQL & " INNER JOIN SQSDBA.M_NAMEACCOUNT N" & vbCrLf
        strSQL = strSQL & " ON A.LEDGER = N.LEDGER" & vbCrLf
        strSQL = strSQL & " AND A.ACCOUNT = N.ACCOUNT" & vbCrLf
        strSQL = strSQL & " INNER JOIN SQSDBA.M_LEDGER L" & vbCrLf
        strSQL = strSQL & " ON A.LEDGER = L.LEDGER" & vbCrLf
        If dl.DreamVersion >= 305 Then
            strSQL = strSQL & " LEFT JOIN SQSDBA.D_NAMEBANKINFO NBI" & vbCrLf
            strSQL = strSQL & " ON A.LEDGER = NBI.LEDGER" & vbCrLf
            strSQL = strSQL & " AND A.ACCOUNT = NBI.ACCOUNT" & vbCrLf
        End If
        If dl.TaltavelVersion <> 0 Then
            'database connected to Taltavel
            strSQL = strSQL & " LEFT JOIN DSDBA.ACCOUNTS DA" & vbCrLf
            strSQL = strSQL & " ON A.LEDGER = DA.LEDGER" & vbCrLf
            strSQL = strSQL & " AND A.ACCOUNT = DA.ACCOUNT" & vbCrLf
        End If
        strSQL = strSQL & " WHERE P.PAYLIST = @Paylist" & vbCrLf
        strSQL = strSQL & " AND P.COMPANYCODE = @Company" & vbCrLf
        ' Only ledger types P and C are listed. GetRemittanceDetails applies the same filter.
        strSQL = strSQL & " AND L.TYPE IN ('P','C')" & vbCrLf
        If strLedger <> "" Then
            strSQL = strSQL & " AND A.LEDGER = @Ledger" & vbCrLf
        End If
        strSQL = strSQL & " ORDER BY A.ACCOUNT" & vbCrLf
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Try
            cmd = New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Paylist", If(strPaylist, ""))
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                GetPayListAccounts = ds
            End If
        Catch ex As Exception
            'Return nothing - error condition
        End Try
        da = Nothing
        ds = Nothing
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns the detail lines that carry one paylist, with name and address columns for each
    ''' account, ordered by account and then date. From version 301, only lines of
    ''' dl.DefaultTranType are kept. The optional ledger and account filters are exact matches. The
    ''' result is Nothing when no rows come back or the query fails, while text building and the
    ''' Open sit outside the Try.
    ''' </summary>
    Public Shared Function GetRemittanceDetails(
                                      ByVal dl As clsDatabaseLogon,
                                      ByVal strPaylist As String,
                                      ByVal blnDistEmailFromDream As Boolean,
                                      ByVal intDistEmailFromRef As Integer,
                             Optional ByVal strLedger As String = "",
                             Optional ByVal strAccount As String = ""
                                     ) As DataSet

        'remittances only within 1 paylist
        'gets for the passed PayList a dataset of accounts
        GetRemittanceDetails = Nothing
        Dim cn As New SqlClient.SqlConnection
        Dim cmd As SqlClient.SqlCommand
        Dim da As SqlClient.SqlDataAdapter
        Dim ds As DataSet
        Dim strSQL As String
        Dim strDefaultTranType As String = dl.DefaultTranType
        strSQL = "SELECT A.ACCOUNT AS ACCOUNT," & vbCrLf
        strSQL = strSQL & " A.TITLE AS ACCOUNT_TITLE," & vbCrLf
        strSQL = strSQL & " ISNULL(N.FAXNO,'NO FAX NO ON SYSTEM') AS FAXNO," & vbCrLf
        strSQL = strSQL & " N.ADDRESSNAME," & vbCrLf
        strSQL = strSQL & " N.ADDRESS1," & vbCrLf
        strSQL = strSQL & " N.ADDRESS2," & vbCrLf
        strSQL = strSQL & " N.ADDRESS3," & vbCrLf
        strSQL = strSQL & " N.POSTTOWN," & vbCrLf
        strSQL = strSQL & " N.COUNTY," & vbCrLf
        strSQL = strSQL & " N.COUNTRY," & vbCrLf
        ' POSTCODE joins the two parts with a space. Under SQL Server's default setting, a NULL in
        ' either part makes the whole POSTCODE NULL.
        strSQL = strSQL & " N.POSTCODE1 + ' ' + N.POSTCODE2 AS POSTCODE," & vbCrLf
        strSQL = strSQL & " D.DOCDATE," & vbCrLf
        strSQL = strSQL & " D.DOCTYPE," & vbCrLf
        strSQL = strSQL & " D.DOCNUM," & vbCrLf
        strSQL = strSQL & " D.DESCRIPTION,"
        ' VALUE and ACCCURRENCY are negated, so a stored -100 comes back as 100.
        strSQL = strSQL & " -D.VALUE AS VALUE," & vbCrLf
        strSQL = strSQL & " -D.ACCCURRENCY AS ACCCURRENCY" & vbCrLf
        strSQL = strSQL & " FROM SQSDBA.D_DETAILS D" & vbCrLf
        strSQL = strSQL & " INNER JOIN SQSDBA.M_ACCOUNT A " & vbCrLf
        strSQL = strSQL & " ON D.LEDGER = A.LEDGER" & vbCrLf
        strSQL = strSQL & " AND D.ACCOUNT = A.ACCOUNT" & vbCrLf
        strSQL = strSQL & " INNER JOIN SQSDBA.M_NAMEACCOUNT N" & vbCrLf
        strSQL = strSQL & " ON A.LEDGER = N.LEDGER" & vbCrLf
        strSQL = strSQL & " AND A.ACCOUNT = N.ACCOUNT" & vbCrLf
        strSQL = strSQL & " INNER JOIN SQSDBA.M_LEDGER L" & vbCrLf
        strSQL = strSQL & " ON A.LEDGER = L.LEDGER" & vbCrLf
        If dl.TaltavelVersion <> 0 Then
            'database connected to Taltavel
            strSQL = strSQL & " LEFT JOIN DSDBA.ACCOUNTS DA" & vbCrLf
            strSQL = strSQL & " ON A.LEDGER = DA.LEDGER" & vbCrLf
            strSQL = strSQL & " AND A.ACCOUNT = DA.ACCOUNT" & vbCrLf
        End If
        strSQL = strSQL & " WHERE D.PAYLIST = @Paylist" & vbCrLf
        strSQL = strSQL & " AND D.COMPANYCODE = @Company" & vbCrLf
        strSQL = strSQL & " AND L.TYPE in ('P','C')" & vbCrLf
        ' The trantype filter is read from dl.DefaultTranType once at the start and bound as
        ' @TranType. For version 300 and below the bound value plays no part.
        If dl.DreamVersion > 300 Then
            'as of version 3.1
            strSQL = strSQL & " AND D.TRANTYPE = @TranType" & vbCrLf
        End If
        If strLedger <> "" Then
            strSQL = strSQL & " AND A.LEDGER = @Ledger" & vbCrLf
        End If
        If strAccount <> "" Then
            strSQL = strSQL & " AND A.ACCOUNT = @Account " & vbCrLf
        End If
        strSQL = strSQL & " ORDER BY A.ACCOUNT, D.DOCDATE"
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            cmd = New SqlClient.SqlCommand(strSQL, cn)
            cmd.Parameters.AddWithValue("@Paylist", If(strPaylist, ""))
            cmd.Parameters.AddWithValue("@Company", If(dl.CompanyCode, ""))
            cmd.Parameters.AddWithValue("@TranType", If(strDefaultTranType, ""))
            cmd.Parameters.AddWithValue("@Ledger", If(strLedger, ""))
            cmd.Parameters.AddWithValue("@Account", If(strAccount, ""))
            da = New SqlClient.SqlDataAdapter
            ds = New DataSet("dsLookup")
            da.SelectCommand = cmd
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                GetRemittanceDetails = ds
            End If
        Catch ex As Exception
            'Return nothing - error condition
        End Try
        da = Nothing
        ds = Nothing
        cn.Close()
    End Function

End Class
