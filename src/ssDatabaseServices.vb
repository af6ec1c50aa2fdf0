Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports FenbeNix.Net


''' <summary>
''' Shared helpers that build SQL Server connection strings and clsDatabaseLogon objects for
''' particular servers, and run single queries or security statements. Each query helper opens its
''' own SqlConnection, from dl.ConnectString or a passed string, runs one command and closes it, so
''' nothing is shared between calls. Many helpers call Open before their Try, so a failed Open
''' raises to the caller instead of being reported through strError or the return value. Assigning
''' to the function name sets the result and keeps running; Return leaves at once.
''' </summary>
Public Class ssDatabaseServices

    ''' <summary>
    ''' Builds a SQL-authentication string for dl.Server and dl.Database with a fixed user and
    ''' password. dl's own credentials and its AzureDatabase flag are not read, so the result is
    ''' always the plain Data Source form.
    ''' </summary>
    Public Shared Function GetSSUSERConnectString(dl As clsDatabaseLogon) As String
        '-----------------------------------------------------------------------------
        ' Return connect string
        '-----------------------------------------------------------------------------
        GetSSUSERConnectString = ""
        Dim strUser As String = "SSUSER"
        Dim strPW As String = "<SSUSER_PASSWORD>"
        GetSSUSERConnectString = "Data Source=" & dl.Server & _
                         ";Initial Catalog=" & dl.Database & _
                         ";User Id=" & strUser & _
                         ";Password=" & strPW & ";"
    End Function

    ''' <summary>
    ''' Builds a string that targets the master database, which ssAddLogin needs for CREATE LOGIN.
    ''' The user starts as "sa" and is replaced only when the server matches one of the two cases
    ''' below. The password is always the caller's strSApw.
    ''' </summary>
    Public Shared Function GetMasterDBConnectString(dl As clsDatabaseLogon, strSApw As String) As String
        '-----------------------------------------------------------------------------
        ' No resources should be protected at the initial logon point as permissions 
        ' have yet to be checked.
        '-----------------------------------------------------------------------------
        GetMasterDBConnectString = ""
        Dim strPW As String = strSApw
        Dim strUser As String = "sa"
        ' Both sides are upper-cased, so the match ignores case. Case Else keeps "sa".
        Select Case dl.Server.ToUpper
            Case "devsql.example".ToUpper
                strUser = "dev.user"
            Case clsPhoenixConstants.ServerNameLive.ToUpper
                strUser = clsPhoenixConstants.SaUserLive
            Case Else
        End Select
        ' Azure form: the server name is lower-cased and given the Azure SQL Database host suffix
        ' and port 1433, and the user is written as user@host, the form that service expects.
        ' Encrypt=True is set. For example, server "Prod" gives a host starting "prod" and a User
        ' ID of "sa@" followed by that host.
        If dl.AzureDatabase Then
            GetMasterDBConnectString = "Server=tcp:" & dl.Server.ToLower() & ".database.windows.net,1433;Database=master;User ID=" & strUser & "@" & dl.Server.ToLower() & ".database.windows.net;Password=" & strPW & ";Trusted_Connection=False;Encrypt=True;"
        Else
            GetMasterDBConnectString = "Data Source=" & dl.Server & _
                      ";Initial Catalog=master" & _
                      ";User Id=" & strUser & _
                      ";Password=" & strPW & ";"
        End If
    End Function
    ''' <summary>
    ''' Chooses the user the same way as GetMasterDBConnectString but targets dl.Database.
    ''' ssAddUser, ssCreateRole and ssAddUserToRole use it, so their statements run in the logon's
    ''' database unless a USE prefix switches it.
    ''' </summary>
    Public Shared Function GetSAConnectString(dl As clsDatabaseLogon, strSApw As String) As String
        '-----------------------------------------------------------------------------
        ' No resources should be protected at the initial logon point as permissions 
        ' have yet to be checked.
        '-----------------------------------------------------------------------------
        GetSAConnectString = ""
        Dim strPW As String = strSApw
        Dim strUser As String = "sa"
        Select Case dl.Server.ToUpper
            Case "devsql.example".ToUpper
                strUser = "dev.user"
            Case clsPhoenixConstants.ServerNameLive.ToUpper
                strUser = clsPhoenixConstants.SaUserLive
            Case Else
        End Select
        If dl.AzureDatabase Then
            GetSAConnectString = "Server=tcp:" & dl.Server.ToLower() & ".database.windows.net,1433;Database=" & dl.Database & ";User ID=" & strUser & "@" & dl.Server.ToLower() & ".database.windows.net;Password=" & strPW & ";Trusted_Connection=False;Encrypt=True;"
        Else
            GetSAConnectString = "Data Source=" & dl.Server & _
                     ";Initial Catalog=" & dl.Database & _
                     ";User Id=" & strUser & _
                     ";Password=" & strPW & ";"
        End If
    End Function
    ''' <summary>
    ''' Builds a string for the fixed "Melviza" database on the named server, using the fixed SSDBA
    ''' user and password. The Azure host form is used only when blnAzureConnection is True.
    ''' CheckQuavivikDatabaseExists(String) relies on the default False.
    ''' </summary>
    Public Shared Function GetMelvizaConnectStringFromServer(strServerForSSDB As String,
                                                                  Optional blnAzureConnection As Boolean = False) As String

        '-----------------------------------------------------------------------------
        ' Return Melviza connection string
        '-----------------------------------------------------------------------------
        GetMelvizaConnectStringFromServer = ""
        Dim strDB As String = "Melviza"
        Dim strUser As String = "SSDBA"
        Dim strPW As String = "<SSDBA_PASSWORD>"

        If blnAzureConnection Then
            GetMelvizaConnectStringFromServer = "Server=tcp:" & strServerForSSDB.ToLower() & ".database.windows.net,1433;Database=" & strDB & ";User ID=" & strUser & "@" & strServerForSSDB.ToLower() & ".database.windows.net;Password=" & strPW & ";Trusted_Connection=False;Encrypt=True;"
        Else
            GetMelvizaConnectStringFromServer = "Data Source=" & strServerForSSDB & _
                                ";Initial Catalog=" & strDB & _
                                ";User Id=" & strUser & _
                                ";Password=" & strPW & ";"
        End If
    End Function

    ''' <summary>
    ''' Picks a database from the Melviza family using the logon's server and database, then builds
    ''' the string. The Azure form is chosen by dl.AzureDatabase, not by which database was picked.
    ''' </summary>
    Public Shared Function GetMelvizaConnectStringFromDL(dl As clsDatabaseLogon) As String

        '-----------------------------------------------------------------------------
        ' Return Melviza connection string
        '-----------------------------------------------------------------------------
        GetMelvizaConnectStringFromDL = ""
        Dim strDB As String = "Melviza"
        Dim strUser As String = "SSDBA"
        Dim strPW As String = "<SSDBA_PASSWORD>"

        Dim blnAzure As Boolean
        Dim strDatabase As String
        Dim strServer As String
        ' These upper-cased copies are used only for comparison. The built string still uses
        ' dl.Server as given.
        blnAzure = dl.AzureDatabase
        strDatabase = dl.Database.ToUpper
        strServer = dl.Server.ToUpper
        'Check if we need to connect to another database
        If strServer = "OFFICE02" _
            OrElse strServer = "192.168.200.105" _
            OrElse strServer = "SSDEV05" _
            OrElse strServer = "SSDEV21" _
            OrElse strServer = "SSLAPTOPPIP" Then
            ' Applies only to servers in the list above. For example, database "Reporting" becomes
            ' "REPORTING" and selects "Melviza_F1". A database not listed here keeps "Melviza".
            Select Case strDatabase
                Case "EPLSTOCK", "JANICE", "JANICE2", "OPERATIONSDB", "EPLSTOCK_TEMP"
                    strDB = "Melviza_JALTEVIA"
                Case "PEPPERS", "PCGLTEST"
                    strDB = "Melviza_PCGL"
                Case "REPORTING", "F1MAM"
                    strDB = "Melviza_F1"
                Case "DREAM", "CYVABEX"
                    strDB = "Melviza_Cyvabex"
                Case Else
            End Select
        Else
            ' For servers outside the list, two specific server names get their own database. Any
            ' other server keeps "Melviza".
            If strServer = "devsql.example".ToUpper Then
                strDB = "Melviza-Azure"
            ElseIf strServer = clsPhoenixConstants.ServerNameLive.ToUpper Then
                strDB = "Melviza-Phoenix"
            Else
            End If
        End If

        If blnAzure Then
            GetMelvizaConnectStringFromDL = "Server=tcp:" & dl.Server.ToLower() & ".database.windows.net,1433;Database=" & strDB & ";User ID=" & strUser & "@" & dl.Server.ToLower() & ".database.windows.net;Password=" & strPW & ";Trusted_Connection=False;Encrypt=True;"
        Else
            GetMelvizaConnectStringFromDL = "Data Source=" & dl.Server & _
                                ";Initial Catalog=" & strDB & _
                                ";User Id=" & strUser & _
                                ";Password=" & strPW & ";"
        End If

    End Function

    ''' <summary>
    ''' Builds an sa-level string for the Melviza database. The Select compares strServerForSSDB as
    ''' given, with no ToUpper. A name whose case differs from the listed value or the constants
    ''' therefore falls to Case Else and keeps the default user, password and database.
    ''' </summary>
    Public Shared Function GetMelvizaConnectStringForSA(strServerForSSDB As String,
                                                            Optional blnAzureConnection As Boolean = False) As String

        '-----------------------------------------------------------------------------
        ' Return Melviza connection string
        '-----------------------------------------------------------------------------
        GetMelvizaConnectStringForSA = ""
        Dim strDB As String = "Melviza"
        Dim strUser As String = "sa"
        Dim strPW As String = "<DEFAULT_SA_PASSWORD>"

        Select Case strServerForSSDB
            Case "devsql.example"
                strUser = "dev.user"
                strPW = "<DEV_PASSWORD>"
                strDB = "Melviza-Azure"
            ' For the two constant server values, only the password changes. The user stays "sa"
            ' and the database stays "Melviza".
            Case clsJALTEVIAConstants.ServerIP, clsJALTEVIAConstants.ServerName
                strPW = clsJALTEVIAConstants.SaPassword
            Case Else
        End Select

        If blnAzureConnection Then
            GetMelvizaConnectStringForSA = "Server=tcp:" & strServerForSSDB.ToLower() & ".database.windows.net,1433;Database=" & strDB & ";User ID=" & strUser & "@" & strServerForSSDB.ToLower() & ".database.windows.net;Password=" & strPW & ";Trusted_Connection=False;Encrypt=True;"
        Else
            GetMelvizaConnectStringForSA = "Data Source=" & strServerForSSDB & _
                                ";Initial Catalog=" & strDB & _
                                ";User Id=" & strUser & _
                                ";Password=" & strPW & ";"
        End If

    End Function

    ''' <summary>
    ''' Returns True at once for two known servers, without any query. Otherwise it connects to the
    ''' Melviza database itself with the SSDBA credentials and counts sys.databases rows with that
    ''' name. Any failure in Open or in the query leaves False. A server without that database
    ''' therefore reports False just as an unreachable server does, because Open fails when the
    ''' Initial Catalog names a database that is not there.
    ''' </summary>
    Public Shared Function CheckQuavivikDatabaseExists(strServer As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Check Melviza database exists
        '-----------------------------------------------------------------------------
        CheckQuavivikDatabaseExists = False
        ' Return exits the function immediately. The comparison ignores case because both sides
        ' are upper-cased.
        Select Case strServer.ToUpper
            Case "devsql.example".ToUpper
                Return True
            Case clsPhoenixConstants.ServerNameLive.ToUpper
                Return True
        End Select


        Dim strSQL As String
        Dim strConnectString As String
        Dim cn As SqlConnection
        strConnectString = GetMelvizaConnectStringFromServer(strServer)
        cn = New SqlConnection
        cn.ConnectionString = strConnectString
        Try
            cn.Open()
            Try
                strSQL = "SELECT COUNT(*) FROM sys.databases WHERE [Name] = 'Melviza'"
                Dim sqlComm As SqlCommand = New SqlCommand(strSQL, cn)
                Dim sqlAdapt As SqlDataAdapter = New SqlDataAdapter
                Dim ds As DataSet = New DataSet("dsLookup")
                ' The two-second limit applies only to the query. Open is governed by the
                ' connection timeout.
                sqlComm.CommandTimeout = 2
                sqlAdapt.SelectCommand = sqlComm
                sqlAdapt.Fill(ds, "Lookup")
                ' COUNT(*) always comes back as one row. Comparing the Object item with 1 relies
                ' on late-bound conversion, and a count of 0 leaves False.
                If ds.Tables(0).Rows(0).Item(0) = 1 Then
                    CheckQuavivikDatabaseExists = True
                End If
                sqlAdapt = Nothing
                ds = Nothing
            Catch ex As Exception
            End Try
            cn.Close()
        Catch ex As Exception
        End Try

    End Function

    ''' <summary>
    ''' Same check, but it connects as "sa" to master with the caller's password. Because the
    ''' catalog is master, Open can succeed whether or not the Melviza database exists. The string
    ''' is always the plain Data Source form, whatever kind of server it is.
    ''' </summary>
    Public Shared Function CheckQuavivikDatabaseExists(strServer As String,
                                                          strSAPassword As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Check Melviza database exists
        '-----------------------------------------------------------------------------
        CheckQuavivikDatabaseExists = False
        Select Case strServer.ToUpper
            Case "devsql.example".ToUpper
                Return True
            Case clsPhoenixConstants.ServerNameLive.ToUpper
                Return True
        End Select

        Dim strSQL As String
        Dim strConnectString As String
        Dim cn As SqlConnection
        strConnectString = "Data Source=" & strServer & _
                                ";Initial Catalog=master" & _
                                ";User Id=" & "sa" & _
                                ";Password=" & strSAPassword & ";"
        cn = New SqlConnection
        cn.ConnectionString = strConnectString
        Try
            cn.Open()
            Try
                strSQL = "SELECT COUNT(*) FROM sys.databases WHERE [Name] = 'Melviza'"
                Dim sqlComm As SqlCommand = New SqlCommand(strSQL, cn)
                Dim sqlAdapt As SqlDataAdapter = New SqlDataAdapter
                Dim ds As DataSet = New DataSet("dsLookup")
                sqlComm.CommandTimeout = 2
                sqlAdapt.SelectCommand = sqlComm
                sqlAdapt.Fill(ds, "Lookup")
                If ds.Tables(0).Rows(0).Item(0) = 1 Then
                    CheckQuavivikDatabaseExists = True
                End If
                sqlAdapt = Nothing
                ds = Nothing
            Catch ex As Exception
            End Try
            cn.Close()
        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Returns True only when SSDBA.D_APPLIED_UPDATES can be read through the given connection and
    ''' has at least one row. An empty table, a missing table, a failed Open or a failed query all
    ''' give False, and none of them raises to the caller.
    ''' </summary>
    Public Shared Function CheckMelvizaConnection(strConnectionString As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Check Melviza connection
        '-----------------------------------------------------------------------------
        CheckMelvizaConnection = False
        Dim strSQL As String = ""
        Dim cn As New SqlConnection()
        cn.ConnectionString = strConnectionString
        Try
            cn.Open()
            Try
                strSQL = "SELECT 'x'" & vbCrLf
                strSQL &= " FROM SSDBA.D_APPLIED_UPDATES"
                Dim sqlComm As New SqlCommand(strSQL, cn)
                Dim sqlAdapt As New SqlDataAdapter()
                Dim ds As New DataSet("dsLookup")
                sqlAdapt.SelectCommand = sqlComm
                sqlAdapt.Fill(ds, "Lookup")
                If ds.Tables(0).Rows.Count > 0 Then
                    CheckMelvizaConnection = True
                End If
                sqlAdapt = Nothing
                ds = Nothing
            Catch ex As Exception
            End Try
            cn.Close()
        Catch ex As Exception
        End Try
        ' Exit Function only ends the method. The result was already set above.
        Exit Function
    End Function

    ''' <summary>
    ''' Checks that SSDBA.M_REPORT_DEFINITIONS can be queried. Open and query failures are caught
    ''' here, so the result is False rather than an exception.
    ''' </summary>
    Public Shared Function CheckReportingSystem(strConnectionString As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Check reporting system exists
        '-----------------------------------------------------------------------------
        CheckReportingSystem = False
        Dim strSQL As String = ""
        Dim cn As New SqlConnection()
        cn.ConnectionString = strConnectionString
        Try
            cn.Open()
            Try
                ' COUNT always returns exactly one row, so the Rows.Count > 0 test below holds
                ' whenever the query runs. True therefore means the table is reachable, even when
                ' it is empty. A missing table raises inside the Try and leaves False.
                strSQL = "SELECT COUNT('x')" & vbCrLf
                strSQL &= " FROM SSDBA.M_REPORT_DEFINITIONS"
                Dim sqlComm As New SqlCommand(strSQL, cn)
                Dim sqlAdapt As New SqlDataAdapter()
                Dim ds As New DataSet("dsLookup")
                sqlAdapt.SelectCommand = sqlComm
                sqlAdapt.Fill(ds, "Lookup")
                If ds.Tables(0).Rows.Count > 0 Then
                    CheckReportingSystem = True
                End If
                sqlAdapt = Nothing
                ds = Nothing
            Catch ex As Exception
            End Try
            cn.Close()
        Catch ex As Exception
        End Try
        Exit Function
    End Function

    ''' <summary>
    ''' Builds a SQL-authentication string with the fixed SSDBA user on dl.Server, using the
    ''' caller's database name. There is no Azure form.
    ''' </summary>
    Public Shared Function GetTrakWareConnectString(dl As clsDatabaseLogon, strDatabaseName As String) As String
        '-----------------------------------------------------------------------------
        ' Return TrakWare db connect string
        '-----------------------------------------------------------------------------
        GetTrakWareConnectString = ""
        Dim strUser As String = "SSDBA"
        Dim strPW As String = "<SSDBA_PASSWORD>"

        GetTrakWareConnectString = "Data Source=" & dl.Server & _
                                   ";Initial Catalog=" & strDatabaseName & _
                                   ";User Id=" & strUser & _
                                   ";Password=" & strPW & ";"
    End Function


    ''' <summary>
    ''' Returns one of two strings for a fixed database. When test or pseudo-test mode is allowed,
    ''' it targets dl.Server as "sa" with the password chosen below. Otherwise it ignores dl.Server
    ''' and that password, and targets the constant server address with Windows integrated security.
    ''' </summary>
    Public Shared Function GetJaniceDBConnectString(dl As clsDatabaseLogon) As String
        '-----------------------------------------------------------------------------
        ' Return Janice db connect string
        '-----------------------------------------------------------------------------
        GetJaniceDBConnectString = ""
        Dim strSvr As String = clsJALTEVIAConstants.ServerIP
        Dim strUser As String = "sa"
        Dim strPW As String
        Dim blnIntegrated As Boolean = False

        ' This is an exact-case match against the constants. Any other server gets the default sa
        ' password literal.
        Select Case dl.Server
            Case clsJALTEVIAConstants.ServerName, clsJALTEVIAConstants.ServerIP
                strPW = clsJALTEVIAConstants.SaPassword
            Case Else
                strPW = "<DEFAULT_SA_PASSWORD>"
        End Select
        ' Or, unlike OrElse, evaluates both properties before testing.
        If ssTesting.AllowTestMode Or ssTesting.AllowPseudoTestMode Then
            '-----------------------------------------------------------------
            ' Chaps live on germ3 so make it dev on devl03
            '-----------------------------------------------------------------
            GetJaniceDBConnectString = "Data Source=" & dl.Server & _
                                    ";Initial Catalog=Janice2" & _
                                    ";User Id=" & strUser & _
                                    ";Password=" & strPW & ";"
        Else
            GetJaniceDBConnectString = "Data Source=" & strSvr & _
                                  ";Initial Catalog=Janice2" & _
                                  ";Persist Security Info=False" & _
                                  ";Integrated Security=true;"
        End If
    End Function
    ''' <summary>
    ''' Builds and connects a new logon to the constants' database on the current server. It returns
    ''' the logon only when Connect returns 0; otherwise it returns Nothing, so callers must test
    ''' for Nothing.
    ''' </summary>
    Public Shared Function GetJaniceDBDatabaseLogon(dlCurrent As clsDatabaseLogon) As clsDatabaseLogon
        GetJaniceDBDatabaseLogon = Nothing
        Dim dl As New clsDatabaseLogon(True)
        dl.UserName = "sa"
        ' Only the constant server values keep the current logon's integrated setting. Any other
        ' server forces integrated logon off, so the sa password is used.
        Select Case dlCurrent.Server
            Case clsJALTEVIAConstants.ServerName, clsJALTEVIAConstants.ServerIP
                dl.Password = clsJALTEVIAConstants.SaPassword
                dl.IntegratedLogon = dlCurrent.IntegratedLogon
            Case Else
                dl.Password = "<DEFAULT_SA_PASSWORD>"
                dl.IntegratedLogon = False
        End Select
        dl.Database = clsJALTEVIAConstants.DatabaseName
        dl.Server = dlCurrent.Server
        dl.SystemDBMS = dlCurrent.SystemDBMS
        dl.LogonComment = dlCurrent.LogonComment
        dl.LogonProgram = dlCurrent.LogonProgram
        dl.LogonProgramVersion = dlCurrent.LogonProgramVersion
        dl.MSSQLOnly = True

        Dim lngError As Long
        ' Connect returns an error code, and 0 is the only value taken as success.
        lngError = dl.Connect(True, False, False, False, False)
        If lngError = 0 Then GetJaniceDBDatabaseLogon = dl
    End Function

    ''' <summary>
    ''' Builds a string for the logon's own server and database. With dl.IntegratedLogon, Windows
    ''' authentication is used and no password appears. Otherwise it uses "sa" with the unencrypted
    ''' password from GetSaPassword. That password is "" for servers GetSaPassword does not list,
    ''' which gives "Password=;".
    ''' </summary>
    Public Shared Function GetPSFDBConnectString(dl As clsDatabaseLogon) As String
        '-----------------------------------------------------------------------------
        ' Return MELRETIX db connect string
        '-----------------------------------------------------------------------------
        GetPSFDBConnectString = ""
        Dim strUser As String = "sa"
        Dim strPW As String
        Dim blnIntegrated As Boolean = False
        Dim strDatabase As String = dl.Database

        strPW = GetSaPassword(dl, False)
        blnIntegrated = dl.IntegratedLogon
        If blnIntegrated Then
            GetPSFDBConnectString = "Data Source=" & dl.Server & _
                                  ";Initial Catalog=" & strDatabase & _
                                  ";Persist Security Info=False" & _
                                  ";Integrated Security=true;"
        Else
            GetPSFDBConnectString = "Data Source=" & dl.Server & _
                                  ";Initial Catalog=" & strDatabase & _
                                  ";User Id=" & strUser & _
                                  ";Password=" & strPW & ";"
        End If

    End Function

    ''' <summary>
    ''' Only the two constant server values, matched with exact case, produce a string. Either of
    ''' them yields a string for the constant server address and a fixed database. Any other server
    ''' returns "", so callers must test for an empty result.
    ''' </summary>
    Public Shared Function GetBorisConnectString(dl As clsDatabaseLogon) As String
        '-----------------------------------------------------------------------------
        ' Return Boris(?) db connect string
        '-----------------------------------------------------------------------------
        GetBorisConnectString = ""
        Dim strSvr As String = clsJALTEVIAConstants.ServerIP
        Dim strUser As String = "sa"
        Dim strPW As String
        Select Case dl.Server
            Case clsJALTEVIAConstants.ServerName, clsJALTEVIAConstants.ServerIP
                strPW = clsJALTEVIAConstants.SaPassword
                GetBorisConnectString = "Data Source=" & strSvr & _
                                  ";Initial Catalog=ralrozo" & _
                                  ";User Id=" & strUser & _
                                  ";Password=" & strPW & ";"
            Case Else
                strPW = ""
                GetBorisConnectString = ""
        End Select
    End Function
    ''' <summary>
    ''' Builds a logon for a stock database and connects it. Only the one customer value handled
    ''' below sets the user, password, database and server. For any other strCustomer those stay as
    ''' the constructor leaves them, yet the shared fields are still copied and Connect is still
    ''' tried. The logon is returned only when Connect gives 0; otherwise the result is Nothing.
    ''' </summary>
    Public Shared Function GetTraderDatabaseLogon(dlCurrent As clsDatabaseLogon,
                                                  strCustomer As String,
                                                  blnSilentLicenceCheck As Boolean) As clsDatabaseLogon
        GetTraderDatabaseLogon = Nothing
        Dim dl As New clsDatabaseLogon(blnSilentLicenceCheck)
        Select Case strCustomer
            Case "JALTEVIA"
                dl.UserName = "DSDBA"
                ' On the constant server values, a fixed user password is used and the current
                ' integrated setting is kept. On any other server, the default sa password is used
                ' with integrated logon off.
                Select Case dlCurrent.Server
                    Case clsJALTEVIAConstants.ServerName, clsJALTEVIAConstants.ServerIP
                        dl.Password = "<DSDBA_PASSWORD>"
                        dl.IntegratedLogon = dlCurrent.IntegratedLogon
                    Case Else
                        dl.Password = "<DEFAULT_SA_PASSWORD>"
                        dl.IntegratedLogon = False
                End Select
                dl.Database = clsJALTEVIAConstants.StockDatabaseName
                dl.Server = dlCurrent.Server
            Case Else
        End Select
        dl.SystemDBMS = dlCurrent.SystemDBMS
        dl.LogonComment = dlCurrent.LogonComment
        dl.LogonProgram = dlCurrent.LogonProgram
        dl.LogonProgramVersion = dlCurrent.LogonProgramVersion
        dl.RequireTaltavel = True
        dl.MSSQLOnly = True

        Dim lngError As Long
        lngError = dl.Connect(True, False, False, False, False)
        If lngError = 0 Then GetTraderDatabaseLogon = dl
    End Function
    ''' <summary>
    ''' Works like GetTraderDatabaseLogon for a single handled customer. The password is strSA on
    ''' the two listed server names and the default literal elsewhere, and the database name is
    ''' fixed. Connect is called with True as its second argument, where the other helpers here pass
    ''' False. The result is Nothing unless Connect returns 0.
    ''' </summary>
    Public Shared Function GetHostCoDatabaseLogon(dlCurrent As clsDatabaseLogon,
                                                  strCustomer As String,
                                                  strSA As String) As clsDatabaseLogon
        GetHostCoDatabaseLogon = Nothing
        Dim dl As New clsDatabaseLogon(False)
        Select Case strCustomer
            Case "Galraria Sheffield"
                dl.UserName = "sa"
                Select Case dlCurrent.Server
                    Case "hostco-sql01.example", "10.29.2.9"
                        dl.Password = strSA
                    Case Else
                        dl.Password = "<DEFAULT_SA_PASSWORD>"
                End Select
                dl.Database = "P2Live"
                dl.Server = dlCurrent.Server
            Case Else
        End Select
        dl.SystemDBMS = dlCurrent.SystemDBMS
        dl.LogonComment = dlCurrent.LogonComment
        dl.LogonProgram = dlCurrent.LogonProgram
        dl.LogonProgramVersion = dlCurrent.LogonProgramVersion
        dl.RequireTaltavel = True
        dl.MSSQLOnly = True

        Dim lngError As Long
        lngError = dl.Connect(True, True, False, False, False)
        If lngError = 0 Then GetHostCoDatabaseLogon = dl
    End Function
    ''' <summary>
    ''' Builds the connection string counterpart of GetHostCoDatabaseLogon. strDatabase falls back
    ''' to the fixed database only when it is empty and the customer matches. For any other
    ''' customer, the user, password and server stay "". For example, strDatabase "X" then gives
    ''' "Data Source=;Initial Catalog=X;User Id=;Password=;".
    ''' </summary>
    Public Shared Function GetHostCoConnectionString(dlCurrent As clsDatabaseLogon,
                                                  strCustomer As String,
                                                  strSA As String,
                                                  Optional strDatabase As String = "") As String
        GetHostCoConnectionString = ""
        '-----------------------------------------------------------------------------
        ' Return Host company connection string for customer
        '-----------------------------------------------------------------------------
        Dim strUser As String = ""
        Dim strPW As String = ""
        Dim strSvr As String = ""
        Select Case strCustomer
            Case "Galraria Sheffield"
                strUser = "sa"
                Select Case dlCurrent.Server
                    Case "hostco-sql01.example", "10.29.2.9"
                        strPW = strSA
                    Case Else
                        strPW = "<DEFAULT_SA_PASSWORD>"
                End Select
                If strDatabase = "" Then strDatabase = "P2Live"
                strSvr = dlCurrent.Server
            Case Else
        End Select
        GetHostCoConnectionString = "Data Source=" & strSvr & _
                                    ";Initial Catalog=" & strDatabase & _
                                    ";User Id=" & strUser & _
                                    ";Password=" & strPW & ";"

    End Function
    ''' <summary>
    ''' Returns a new, unconnected logon preset for integrated logon to a fixed server and database,
    ''' with the logon screen skipped and blank passwords allowed. The caller must connect it.
    ''' strClient is stored only as LogonComment.
    ''' </summary>
    Public Shared Function GetDataManipulationLogon(strClient As String) As clsDatabaseLogon
        '-----------------------------------------------------------------------------
        ' Returns a FenbeNix DM3 database logon - 
        ' The intention is that we are able to treat customer data mining similarly but not identically
        ' to the way in which we normlly manipulate data and provide queries for customers.   This way,
        ' we have a degree of separations between the resources that we keep at our end as opposed to 
        ' the customer.   Both will invariably need access to the Melviza helper tables, but the 
        ' basic functions.   Helper tables will need to become stored procs - or functions - with there
        ' being writer procs.
        '-----------------------------------------------------------------------------
        GetDataManipulationLogon = New clsDatabaseLogon(False)
        GetDataManipulationLogon.LogonProgram = "SSXL"
        GetDataManipulationLogon.LogonComment = strClient
        GetDataManipulationLogon.MelvizaLogoVisible = True
        GetDataManipulationLogon.SystemDBMS = "MSSQL"
        GetDataManipulationLogon.MSSQLOnly = True
        GetDataManipulationLogon.SkipLogonScreen = True
        GetDataManipulationLogon.IntegratedLogonAllowed = True
        GetDataManipulationLogon.DebugModeAllowed = False
        GetDataManipulationLogon.AllowBlankPassword = True
        GetDataManipulationLogon.IntegratedLogon = True
        GetDataManipulationLogon.Server = "192.168.200.105"
        GetDataManipulationLogon.Database = "DataManipulation"
        ' Copies system keys 0 to 2 from the shared global array, so that array needs at least
        ' three entries.
        For sng As Int16 = 0 To 2
            GetDataManipulationLogon.RegistryKeys(sng) = clsFenbeNixCommonGlobals.gstrSystemKeys(sng)
        Next sng
        ' Slots 1 to 4 receive the same version and "SSXL V" plus that version, and slot 0 is left
        ' alone. The query helpers below use AppAndVersion(2) as the caption of their error
        ' dialogs.
        For sng As Int16 = 1 To 4
            GetDataManipulationLogon.AppVersion(sng) = "4.7.2"
            GetDataManipulationLogon.AppAndVersion(sng) = "SSXL" & " V" & GetDataManipulationLogon.AppVersion(sng)
        Next sng
        ' Both logs go in the user's log folder under DM3 file names. The folder is looked up
        ' again for each path.
        GetDataManipulationLogon.DebugLogFile = ssOpSysServices.ssFolderMyLogFiles() & "\" & "DM3DebugLog.txt"
        GetDataManipulationLogon.ErrorLogFile = ssOpSysServices.ssFolderMyLogFiles() & "\" & "DM3ErrorLog.txt"

    End Function

    ''' <summary>
    ''' Returns an unconnected logon with a fixed on-premises server, database and sa credentials,
    ''' and AzureDatabase False. The three factories below follow the same pattern but set
    ''' AzureDatabase True and differ only in comment, server, database and credentials.
    ''' </summary>
    Public Shared Function GetCdgLocalDL() As clsDatabaseLogon
        '-----------------------------------------------------------------------------
        ' Returns a clsDatabaseLogon for Norvirex local
        '-----------------------------------------------------------------------------
        GetCdgLocalDL = New clsDatabaseLogon(True)
        GetCdgLocalDL.LogonProgram = "FenbeNix-DataMining"
        GetCdgLocalDL.LogonComment = "Norvirex Local"
        GetCdgLocalDL.SystemDBMS = "MSSQL"
        GetCdgLocalDL.MSSQLOnly = True
        GetCdgLocalDL.SkipLogonScreen = True
        GetCdgLocalDL.RequireDream = True
        GetCdgLocalDL.Server = "OFFICE02"
        GetCdgLocalDL.Database = "DataManipulation"
        GetCdgLocalDL.UserName = "sa"
        GetCdgLocalDL.Password = "<DEFAULT_SA_PASSWORD>"
        GetCdgLocalDL.AzureDatabase = False
        GetCdgLocalDL.ForceAccSysOther = True

    End Function
    ''' <summary>
    ''' Uses the same test server and comment as GetCdgTestDreamDL, but a different database.
    ''' </summary>
    Public Shared Function GetCdgTestDL() As clsDatabaseLogon
        '-----------------------------------------------------------------------------
        ' Returns a clsDatabaseLogon for Norvirex test
        '-----------------------------------------------------------------------------
        GetCdgTestDL = New clsDatabaseLogon(True)
        GetCdgTestDL.LogonProgram = "FenbeNix-DataMining"
        GetCdgTestDL.LogonComment = "Norvirex Dream Test"
        GetCdgTestDL.SystemDBMS = "MSSQL"
        GetCdgTestDL.MSSQLOnly = True
        GetCdgTestDL.SkipLogonScreen = True
        GetCdgTestDL.RequireDream = True
        GetCdgTestDL.Server = "dreamtest.example"
        GetCdgTestDL.Database = "EnergyBilling_LM"
        GetCdgTestDL.UserName = "energybillingtest"
        GetCdgTestDL.Password = "<DREAM_TEST_PASSWORD>"
        GetCdgTestDL.AzureDatabase = True
        GetCdgTestDL.ForceAccSysOther = True

    End Function
    ''' <summary>
    ''' Uses the live server and database, with the non-test user.
    ''' </summary>
    Public Shared Function GetCdgDreamDL() As clsDatabaseLogon
        '-----------------------------------------------------------------------------
        ' Returns a clsDatabaseLogon for Norvirex Dream
        '-----------------------------------------------------------------------------
        GetCdgDreamDL = New clsDatabaseLogon(True)
        GetCdgDreamDL.LogonProgram = "FenbeNix-DataMining"
        GetCdgDreamDL.LogonComment = "Norvirex Dream"
        GetCdgDreamDL.SystemDBMS = "MSSQL"
        GetCdgDreamDL.MSSQLOnly = True
        GetCdgDreamDL.SkipLogonScreen = True
        GetCdgDreamDL.RequireDream = True
        GetCdgDreamDL.Server = "dreamsql.example"
        GetCdgDreamDL.Database = "EnergyBilling_DM"
        GetCdgDreamDL.UserName = "energybilling"
        GetCdgDreamDL.Password = "<DREAM_PASSWORD>"
        GetCdgDreamDL.AzureDatabase = True
        GetCdgDreamDL.ForceAccSysOther = True

    End Function

    ''' <summary>
    ''' Uses the test server with the same database name as GetCdgDreamDL.
    ''' </summary>
    Public Shared Function GetCdgTestDreamDL() As clsDatabaseLogon
        '-----------------------------------------------------------------------------
        ' Returns a clsDatabaseLogon for Norvirex Dream test
        '-----------------------------------------------------------------------------
        GetCdgTestDreamDL = New clsDatabaseLogon(True)
        GetCdgTestDreamDL.LogonProgram = "FenbeNix-DataMining"
        GetCdgTestDreamDL.LogonComment = "Norvirex Dream Test"
        GetCdgTestDreamDL.SystemDBMS = "MSSQL"
        GetCdgTestDreamDL.MSSQLOnly = True
        GetCdgTestDreamDL.SkipLogonScreen = True
        GetCdgTestDreamDL.RequireDream = True
        GetCdgTestDreamDL.Server = "dreamtest.example"
        GetCdgTestDreamDL.Database = "EnergyBilling_DM"
        GetCdgTestDreamDL.UserName = "energybillingtest"
        GetCdgTestDreamDL.Password = "<DREAM_TEST_PASSWORD>"
        GetCdgTestDreamDL.AzureDatabase = True
        GetCdgTestDreamDL.ForceAccSysOther = True

    End Function

    ''' <summary>
    ''' Runs a non-query batch over dl.ConnectString and returns ExecuteNonQuery's count. That count
    ''' covers rows affected by INSERT, UPDATE and DELETE, and is -1 when the batch has none of
    ''' these. A connection failure raises to the caller. A command failure returns 0, puts the
    ''' message in strError and shows a dialog only when dl.TestMode is set.
    ''' </summary>
    Public Shared Function ssExecuteScript(dl As clsDatabaseLogon,
                                           ByRef strError As String,
                                           strQuery As String,
                                           Optional intTimeout As Integer = 30) As Integer
        '-----------------------------------------------------------------------------
        ' Executes script
        '-----------------------------------------------------------------------------
        ssExecuteScript = 0
        Dim cn As New SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            ' intTimeout is in seconds, and 0 makes SqlCommand wait without limit.
            cm.CommandTimeout = intTimeout
            ssExecuteScript = cm.ExecuteNonQuery
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssExecuteScript:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns the first column of the first row. When there are no rows or the command fails, the
    ''' result is Nothing, and a database NULL comes back as DBNull. The command uses SqlCommand's
    ''' default timeout.
    ''' </summary>
    Public Shared Function ssExecuteScriptScalar(dl As clsDatabaseLogon,
                                                 ByRef strError As String,
                                                 strQuery As String) As Object
        '-----------------------------------------------------------------------------
        ' Executes Scalar script
        '-----------------------------------------------------------------------------
        ssExecuteScriptScalar = Nothing
        Dim cn As New SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            ssExecuteScriptScalar = cm.ExecuteScalar()
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssExecuteScript:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function


    ''' <summary>
    ''' Works like ssExecuteScript but takes an explicit connection string. dl supplies only
    ''' TestMode and the dialog caption, and the default command timeout applies.
    ''' </summary>
    Public Shared Function ssExecuteScriptUsingConnectstring(dl As clsDatabaseLogon,
                                                             ByRef strError As String,
                                                             strConnectionstring As String,
                                                             strQuery As String) As Integer
        '-----------------------------------------------------------------------------
        ' Executes script
        '-----------------------------------------------------------------------------
        ssExecuteScriptUsingConnectstring = 0
        Dim cn As New SqlConnection
        cn.ConnectionString = strConnectionstring
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            ssExecuteScriptUsingConnectstring = cm.ExecuteNonQuery
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssExecuteScriptUsingConnectstring:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Fills a DataSet and returns it only when its first table has at least one row. An empty
    ''' result and an error both return Nothing. strError is written only on error, so clear it
    ''' before the call to tell the two apart.
    ''' </summary>
    Public Shared Function ssGetDataset(dl As clsDatabaseLogon, ByRef strError As String,
                                        strQuery As String,
                                        Optional strConnectOtherDB As String = "",
                                        Optional strSeqField As String = "",
                                        Optional intTimeout As Integer = 0) As DataSet
        '-----------------------------------------------------------------------------
        ' Create and return dataset 
        '-----------------------------------------------------------------------------
        Dim cn As New SqlConnection
        Dim ds As DataSet = Nothing
        Dim intRow As Integer
        ' A non-empty strConnectOtherDB replaces dl.ConnectString. dl is still used for TestMode
        ' and the caption.
        If strConnectOtherDB <> "" Then
            cn.ConnectionString = strConnectOtherDB
        Else
            cn.ConnectionString = dl.ConnectString
        End If
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            Dim da As New SqlDataAdapter
            ds = New DataSet
            ' A value of 0 or less leaves the SqlCommand default timeout in place.
            If intTimeout > 0 Then cm.CommandTimeout = intTimeout
            da.SelectCommand = cm
            da.Fill(ds)
            ' Overwrites the named column with each row's 1-based position, so three rows get 1, 2
            ' and 3. The column must be in the result and accept integers; otherwise the exception
            ' lands in the Catch and the result is Nothing.
            If strSeqField <> "" Then
                For intRow = 0 To ds.Tables(0).Rows.Count - 1
                    ds.Tables(0).Rows(intRow).Item(strSeqField) = intRow + 1
                Next intRow
            End If
            ' Setting ds to Nothing below clears only the local variable. The function's own
            ' result still refers to the DataSet.
            If ds.Tables(0).Rows.Count > 0 Then ssGetDataset = ds
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssGetDataset:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns the first result table, or Nothing when it has no rows or the query fails. blnSilent
    ''' suppresses the test-mode dialog, but strError is still set.
    ''' </summary>
    Public Shared Function ssGetDataTable(dl As clsDatabaseLogon, ByRef strError As String, strQuery As String,
                                          Optional ByVal blnSilent As Boolean = False) As DataTable
        '-----------------------------------------------------------------------------
        ' Create and return data table
        '-----------------------------------------------------------------------------
        Dim cn As New SqlConnection
        Dim dt As DataTable = Nothing
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            Dim da As New SqlDataAdapter
            Dim ds As New DataSet
            da.SelectCommand = cm
            da.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then dt = ds.Tables(0)
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            strError = ex.Message
            If Not blnSilent Then
                If dl.TestMode Then MessageBox.Show("Error in ssGetDataTable:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
        cn.Close()
        Return dt

    End Function

    ''' <summary>
    ''' SYSTEM_USER is the login name of the current connection. The ID is returned only when
    ''' exactly one tblSystemUser row matches that login. No match, duplicate matches and query
    ''' errors all give 0, while a failed Open raises.
    ''' </summary>
    Public Shared Function ssGetSystemUserID(strConnection As String) As Integer
        '-----------------------------------------------------------------------------
        ' lookup system user code 
        '-----------------------------------------------------------------------------
        ssGetSystemUserID = 0
        Dim strSQL As String
        Dim cn As New SqlConnection()
        cn.ConnectionString = strConnection
        cn.Open()
        Try
            strSQL = "SELECT SystemUserID" & vbCrLf
            strSQL &= " FROM tblSystemUser" & vbCrLf
            strSQL &= " WHERE UserLogin = SYSTEM_USER"
            Dim sqlComm As New SqlCommand(strSQL, cn)
            Dim sqlAdapt As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")
            sqlAdapt.SelectCommand = sqlComm
            sqlAdapt.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then ssGetSystemUserID = ds.Tables(0).Rows(0).Item(0)
            sqlAdapt = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()
    End Function
    ''' <summary>
    ''' Returns the first column of the first row as a String. The result is "" when there are no
    ''' rows, when the query fails, or when the value cannot be converted, because the inner Try
    ''' catches the conversion. strConnectOtherDB overrides dl.ConnectString.
    ''' </summary>
    Public Shared Function ssLookupString(dl As clsDatabaseLogon, ByRef strError As String, strQuery As String,
                                          Optional strConnectOtherDB As String = "") As String
        '-----------------------------------------------------------------------------
        ' Create and return nothing 
        '-----------------------------------------------------------------------------
        ssLookupString = ""
        Dim cn As New SqlConnection
        If strConnectOtherDB <> "" Then
            cn.ConnectionString = strConnectOtherDB
        Else
            cn.ConnectionString = dl.ConnectString
        End If
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet
            da.SelectCommand = cm
            da.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then
                Try
                    ssLookupString = ds.Tables(0).Rows(0).Item(0)
                Catch ex As Exception
                End Try
            End If
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssLookupString:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Works like ssLookupString but returns an Integer. The default of 0 is kept when there are no
    ''' rows, on error, or when conversion fails.
    ''' </summary>
    Public Shared Function ssLookupInteger(dl As clsDatabaseLogon, ByRef strError As String, strQuery As String,
                                           Optional strConnectOtherDB As String = "") As Integer
        '-----------------------------------------------------------------------------
        ' Create and return nothing 
        '-----------------------------------------------------------------------------
        ssLookupInteger = 0
        Dim cn As New SqlConnection
        If strConnectOtherDB <> "" Then
            cn.ConnectionString = strConnectOtherDB
        Else
            cn.ConnectionString = dl.ConnectString
        End If
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet
            da.SelectCommand = cm
            da.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then
                Try
                    ssLookupInteger = ds.Tables(0).Rows(0).Item(0)
                Catch ex As Exception
                End Try
            End If
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssLookupInteger:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function


    ''' <summary>
    ''' Works like ssLookupString for dates. Nothing for a Date is Date.MinValue, so no rows, an
    ''' error or a value that is not a date all give Date.MinValue.
    ''' </summary>
    Public Shared Function ssLookupDate(dl As clsDatabaseLogon, ByRef strError As String,
                                        strQuery As String,
                                        Optional strConnectOtherDB As String = "") As Date
        '-----------------------------------------------------------------------------
        ' Create and return nothing
        '-----------------------------------------------------------------------------
        ssLookupDate = Nothing
        Dim cn As New SqlConnection
        If strConnectOtherDB <> "" Then
            cn.ConnectionString = strConnectOtherDB
        Else
            cn.ConnectionString = dl.ConnectString
        End If
        cn.Open()
        Try
            Dim cm As New SqlCommand(strQuery, cn)
            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet
            da.SelectCommand = cm
            da.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then
                Try
                    ssLookupDate = ds.Tables(0).Rows(0).Item(0)
                Catch ex As Exception
                End Try
            End If
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssLookupDate:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns 1 when any row of strTableName has strFieldName equal to strTest, and 0 otherwise.
    ''' The table and field names are placed into the SQL as given, while the value goes in as a
    ''' parameter, with Nothing sent as "". Errors leave 0, and because strError is local, the
    ''' message reaches the user only through the test-mode dialog.
    ''' </summary>
    Public Shared Function ssValueExists(dl As clsDatabaseLogon, strTableName As String, strFieldName As String,
                                         strTest As String) As Short
        '-----------------------------------------------------------------------------
        ' Test a specific value in a specific table 
        '-----------------------------------------------------------------------------
        ssValueExists = 0
        Dim strSQL As String
        Dim cn As New SqlConnection
        Dim strError As String = ""
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            ' The leading spaces keep the tokens apart, so the text becomes "... SELECT 1 ELSE
            ' SELECT 0". That batch always returns exactly one row, 1 or 0.
            strSQL = "IF EXISTS (SELECT 'x'" & vbCrLf
            strSQL &= " FROM " & strTableName & vbCrLf
            strSQL &= " WHERE " & strFieldName & " = @Test)" & vbCrLf
            strSQL &= " SELECT 1"
            strSQL &= " ELSE"
            strSQL &= " SELECT 0"
            Dim cm As New SqlCommand(strSQL, cn)
            cm.Parameters.AddWithValue("@Test", If(strTest, ""))
            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet
            da.SelectCommand = cm
            da.Fill(ds)
            If ds.Tables(0).Rows.Count > 0 Then ssValueExists = ds.Tables(0).Rows(0).Item(0)
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then MessageBox.Show("Error in ssValueExists:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Appends the distinct values of one column to the combo's Items after whatever is already
    ''' there, so clear Items first if repeats are unwanted. strFilter is raw condition text, placed
    ''' after WHERE. Fill runs before the loop, so a failed query adds nothing.
    ''' </summary>
    Public Shared Sub PopulateComboWithExistingValues(dl As clsDatabaseLogon, cboToPop As ComboBox,
                                                      strTableName As String, strFieldName As String,
                                                      Optional strFilter As String = "")
        '-----------------------------------------------------------------------------
        ' populate combo with distinct existing values
        '-----------------------------------------------------------------------------
        Dim strError As String
        Dim strSQL As String
        Dim cn As New SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT DISTINCT " & strFieldName & vbCrLf
            strSQL &= " FROM " & strTableName
            If strFilter <> "" Then strSQL &= " WHERE " & strFilter
            Dim cm As New SqlCommand(strSQL, cn)
            Dim da As SqlDataAdapter = New SqlDataAdapter
            Dim ds As DataSet = New DataSet
            Dim intRow As Integer
            da.SelectCommand = cm
            da.Fill(ds)
            For intRow = 0 To ds.Tables(0).Rows.Count - 1
                cboToPop.Items.Add(ds.Tables(0).Rows(intRow).Item(0))
            Next intRow
            da = Nothing
            ds = Nothing
        Catch ex As Exception
            strError = ex.Message
            If dl.TestMode Then
                MessageBox.Show("Error in PopulateComboWithExistingValues:" & vbCrLf & ex.Message, dl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End Try
        cn.Close()
    End Sub

    ''' <summary>
    ''' Binds the combo to a three-part union. Sort key 1 is "&lt;Choose&gt;" with code "", key 2 is
    ''' "ALL" with code "*", and key 3 is each distinct leading intChars characters of strField for
    ''' rows whose COMPANY equals strCompany. For example, intChars 2 with values "AB12", "AB34" and
    ''' "CD9" gives "AB" and "CD" after the two fixed rows. strTable must have a COMPANY column.
    ''' </summary>
    Public Shared Sub PopulateComboWithExistingValuesStarting(strConnectString As String, strCompany As String,
                                                ByVal ctlToPop As System.Windows.Forms.ComboBox,
                                               strTable As String, strField As String, intChars As Integer)
        '-----------------------------------------------------------------------------
        ' Fills a combo with existing values starting with 'strstarting'
        ' and adds a '<Choose>' option to the beginning of the combo
        ' and adds an 'All' option to the beginning of the combo
        '-----------------------------------------------------------------------------
        Dim objConnection As SqlConnection = New SqlConnection
        Dim strSQL As String = ""
        objConnection.ConnectionString = strConnectString
        objConnection.Open()
        Try
            strSQL = "SELECT 1, '' AS CODE," & vbCrLf
            strSQL &= " '<Choose>' AS DESCRIPTION" & vbCrLf
            strSQL &= " UNION" & vbCrLf
            strSQL &= " SELECT 2, '*' AS CODE," & vbCrLf
            strSQL &= " 'ALL' AS DESCRIPTION" & vbCrLf
            strSQL &= " UNION" & vbCrLf
            strSQL &= " SELECT DISTINCT 3, LEFT(" & strField & "," & intChars & ") AS CODE," & vbCrLf
            strSQL &= " LEFT(" & strField & "," & intChars & ") AS DESCRIPTION" & vbCrLf
            strSQL &= " FROM " & strTable & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            ' Ordering by the key column first keeps the two fixed rows on top, and ordering by
            ' code then sorts the prefixes. UNION also removes any duplicate rows.
            strSQL &= " ORDER BY 1, 2"
            Dim objCommand As SqlCommand = New SqlCommand(strSQL, objConnection)
            objCommand.Parameters.AddWithValue("@Company", If(strCompany, ""))
            Dim objDataAdapter As SqlDataAdapter = New SqlDataAdapter
            Dim objDataSet As DataSet = New DataSet("dsLookup")
            objDataAdapter.SelectCommand = objCommand
            objDataAdapter.Fill(objDataSet, "Lookup")
            ' Clearing DataSource first detaches the old binding before the new table is bound.
            ' SelectedIndex 0 then selects "<Choose>".
            ctlToPop.DataSource = Nothing
            ctlToPop.DataSource = objDataSet.Tables(0)
            ctlToPop.ValueMember = "CODE"
            ctlToPop.DisplayMember = "DESCRIPTION"
            ctlToPop.SelectedIndex = 0
            objDataAdapter = Nothing
            objDataSet = Nothing
        Catch ex As Exception

        End Try
        objConnection.Close()
    End Sub


    ''' <summary>
    ''' Sets True whenever SELECT TOP 1 runs, because a row count is never negative. An empty table
    ''' therefore counts as existing. A missing table, or one the login cannot read, raises inside
    ''' the Try and leaves False.
    ''' </summary>
    Public Shared Function ssTableExists(dl As clsDatabaseLogon, strTableName As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Check specific table exists 
        '-----------------------------------------------------------------------------
        ssTableExists = False
        Dim strSQL As String
        Dim cn As New SqlConnection()
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT TOP 1 * " & vbCrLf
            strSQL &= " FROM " & strTableName
            Dim sqlComm As New SqlCommand(strSQL, cn)
            Dim sqlAdapt As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")
            sqlAdapt.SelectCommand = sqlComm
            sqlAdapt.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count >= 0 Then ssTableExists = True
            sqlAdapt = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Uses the same approach as ssTableExists for one column. True means the column could be
    ''' selected, whether or not the table has rows.
    ''' </summary>
    Public Shared Function ssFieldExists(dl As clsDatabaseLogon, strTableName As String,
                                               strFieldName As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Check specific field exists 
        '-----------------------------------------------------------------------------
        ssFieldExists = False
        Dim strSQL As String
        Dim cn As New SqlConnection()
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT TOP 1 " & strFieldName & vbCrLf
            strSQL &= " FROM " & strTableName
            Dim sqlComm As New SqlCommand(strSQL, cn)
            Dim sqlAdapt As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")
            sqlAdapt.SelectCommand = sqlComm
            sqlAdapt.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count >= 0 Then ssFieldExists = True
            sqlAdapt = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()

    End Function
    ''' <summary>
    ''' COUNT(*) returns a single row, and True is set only when that count is above 0. Query errors
    ''' leave False.
    ''' </summary>
    Public Shared Function ssTableHasData(dl As clsDatabaseLogon, strTableName As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Check if table has data
        '------------------------------------------------------------------------------
        ssTableHasData = False
        Dim strSQL As String
        Dim cn As New SqlConnection()
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT COUNT(*) " & vbCrLf
            strSQL &= " FROM " & strTableName
            Dim sqlComm As New SqlCommand(strSQL, cn)
            Dim sqlAdapt As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")
            sqlAdapt.SelectCommand = sqlComm
            sqlAdapt.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then ssTableHasData = (ds.Tables(0).Rows(0).Item(0) > 0)
            sqlAdapt = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()
    End Function
    ''' <summary>
    ''' Returns the largest LEN of the non-NULL values in strFieldName. SQL Server's LEN ignores
    ''' trailing spaces, so "ab  " counts as 2. With no non-NULL rows, MAX yields NULL, the
    ''' conversion to Integer fails into the Catch, and 0 is returned.
    ''' </summary>
    Public Shared Function ssGetMaxDataSize(dl As clsDatabaseLogon, strTableName As String, strFieldName As String) As Integer
        '-----------------------------------------------------------------------------
        ' Returns the maximum data size of a given field
        '-----------------------------------------------------------------------------
        ssGetMaxDataSize = 0
        Dim strSQL As String
        Dim cn As New SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT MAX(LEN(" & strFieldName & "))" & vbCrLf
            strSQL &= "FROM " & strTableName & vbCrLf
            strSQL &= "WHERE " & strFieldName & " IS NOT NULL"
            Dim cm As New SqlCommand(strSQL, cn)
            ssGetMaxDataSize = cm.ExecuteScalar
        Catch ex As Exception
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Looks for any object with this name in sysobjects in the connection's database, whatever its
    ''' type or schema. One or more matching rows give True, and errors give False.
    ''' </summary>
    Public Shared Function ssSysObjectExistsExists(dl As clsDatabaseLogon, strObjectName As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Tests the existance of an object- table view trigger, proc or function
        '-----------------------------------------------------------------------------
        ssSysObjectExistsExists = False
        Dim strSQL As String
        Dim cn As SqlConnection = New SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT 'x'" & vbCrLf
            strSQL &= " FROM sysobjects" & vbCrLf
            strSQL &= " WHERE name = @ObjectName"
            Dim cm As New SqlCommand(strSQL, cn)
            cm.Parameters.AddWithValue("@ObjectName", If(strObjectName, ""))
            Dim da As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cm
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count > 0 Then
                ssSysObjectExistsExists = True
            End If
            da = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Returns the column's MAX plus 1, so a maximum of 41 gives 42. An empty table gives NULL,
    ''' which is skipped, so the result is 1. If the query fails, the increment is never reached and
    ''' the result stays 0. Nothing is written to the table.
    ''' </summary>
    Public Shared Function ssGetNextIncrementingInteger(dl As clsDatabaseLogon, strTableName As String, strFieldName As String) As Integer
        ssGetNextIncrementingInteger = 0
        Dim strSQL As String
        Dim cn As New SqlConnection
        cn.ConnectionString = dl.ConnectString
        cn.Open()
        Try
            strSQL = "SELECT MAX(" & strFieldName & ")" & vbCrLf
            strSQL &= "FROM " & strTableName
            Dim cm As New SqlCommand(strSQL, cn)
            Dim objMax As Object = cm.ExecuteScalar
            If Not IsDBNull(objMax) AndAlso objMax IsNot Nothing Then ssGetNextIncrementingInteger = objMax
            ssGetNextIncrementingInteger += 1
        Catch ex As Exception
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Checks for a server login through the caller's SA-level connection string. dl is used only
    ''' for its Azure flag. Both sides are upper-cased, so the comparison ignores case, and True
    ''' requires exactly one matching row.
    ''' </summary>
    Public Shared Function ssLogonExists(dl As clsDatabaseLogon, strConnectionSA As String, strLogon As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Tests if the login exists
        '-----------------------------------------------------------------------------
        ssLogonExists = False
        Dim strSQL As String
        Dim cn As SqlConnection = New SqlConnection
        cn.ConnectionString = strConnectionSA
        cn.Open()
        Try
            ' sys.sql_logins lists only SQL-authentication logins. The server_principals query
            ' below also takes types U, S and G, which are Windows users, SQL logins and Windows
            ' groups.
            If dl.AzureDatabase Then
                strSQL = "SELECT 'x'" & vbCrLf
                strSQL &= " FROM sys.sql_logins" & vbCrLf
                strSQL &= " WHERE UPPER([name]) = @Logon"
            Else
                strSQL = "SELECT 'x'" & vbCrLf
                strSQL &= " FROM sys.server_principals" & vbCrLf
                strSQL &= " WHERE TYPE IN ('U', 'S', 'G')" & vbCrLf
                strSQL &= " AND UPPER([name]) = @Logon"
            End If
            Dim cm As New SqlCommand(strSQL, cn)
            cm.Parameters.AddWithValue("@Logon", strLogon.ToUpper)
            Dim da As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cm
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then ssLogonExists = True
            da = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Checks for a database user in sysusers, ignoring case, and returns True only for exactly one
    ''' matching row. Off Azure, a non-empty strDatabaseExcWhenAzure first switches database with
    ''' USE. On Azure that name is ignored and the connection's own database is searched, because
    ''' Azure SQL Database does not allow USE to switch databases.
    ''' </summary>
    Public Shared Function ssUserExists(dl As clsDatabaseLogon, strConnectionSA As String, strUser As String,
                                         Optional strDatabaseExcWhenAzure As String = "") As Boolean
        '-----------------------------------------------------------------------------
        ' Tests if the user exists
        '-----------------------------------------------------------------------------
        ssUserExists = False
        Dim strSQL As String = ""
        Dim cn As SqlConnection = New SqlConnection
        cn.ConnectionString = strConnectionSA
        cn.Open()
        Try
            If dl.AzureDatabase Then

            Else
                If strDatabaseExcWhenAzure <> "" Then
                    ' QuoteIdentifier brackets the name, so it is read as a single identifier.
                    strSQL = "USE " & QuoteIdentifier(strDatabaseExcWhenAzure) & vbCrLf
                End If
            End If
            strSQL &= " SELECT 'x'" & vbCrLf
            strSQL &= " FROM sysusers" & vbCrLf
            strSQL &= " WHERE UPPER([name]) = @User"
            Dim cm As New SqlCommand(strSQL, cn)
            cm.Parameters.AddWithValue("@User", strUser.ToUpper)
            Dim da As New SqlDataAdapter()
            Dim ds As New DataSet("dsLookup")
            da.SelectCommand = cm
            da.Fill(ds, "Lookup")
            If ds.Tables(0).Rows.Count = 1 Then ssUserExists = True
            da = Nothing
            ds = Nothing
        Catch ex As Exception
        End Try
        cn.Close()

    End Function

    ''' <summary>
    ''' Creates a server login over the master connection from GetMasterDBConnectString, either from
    ''' Windows or with a SQL password. If the login already exists, the result is still True, and
    ''' strError keeps the server's message. A failed Open raises to the caller.
    ''' </summary>
    Public Shared Function ssAddLogin(ByRef strError As String, dl As clsDatabaseLogon,
                                      strUserLogin As String, strSApw As String,
                                      blnIntegrated As Boolean,
                                      Optional strUserPW As String = "") As Boolean

        '-----------------------------------------------------------------------------
        ' Add a login to SQL server
        '-----------------------------------------------------------------------------
        ssAddLogin = False
        Dim strSQL As String = ""
        Dim cn As SqlConnection = New SqlConnection
        cn.ConnectionString = GetMasterDBConnectString(dl, strSApw)
        cn.Open()
        strError = ""
        Try
            If blnIntegrated Then
                strSQL = "CREATE LOGIN " & QuoteIdentifier(strUserLogin) & " FROM WINDOWS"
            Else
                ' Single quotes are doubled inside the literal, so a password a'b is written as
                ' 'a''b'. CHECK_POLICY = OFF skips the Windows password policy checks.
                strSQL = "CREATE LOGIN " & QuoteIdentifier(strUserLogin) & " WITH PASSWORD = '" & If(strUserPW, "").Replace("'", "''") & "', CHECK_POLICY = OFF"
            End If
            Dim cm As New SqlCommand(strSQL, cn)
            cm.ExecuteNonQuery()
            cm = Nothing
            ssAddLogin = True
        Catch ex As Exception
            strError = ex.Message
            ' Like with a trailing * matches the start of the server's "already exists" message
            ' for this login. This depends on the server returning that English message text.
            If strError.ToUpper Like "THE SERVER PRINCIPAL '" & strUserLogin.ToUpper & "' ALREADY EXISTS.*" Then
                'compatible with earlier versions
                'no action
                ssAddLogin = True
            End If
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Creates a database user mapped to the login with the same name. The login must already
    ''' exist, for example through ssAddLogin. An existing user counts as success.
    ''' </summary>
    Public Shared Function ssAddUser(ByRef strError As String, dl As clsDatabaseLogon, strUserLogin As String,
                                     strSApw As String, blnUseSP As Boolean,
                                     Optional strDatabaseExcWhenAzure As String = "") As Boolean
        '-----------------------------------------------------------------------------
        ' Add a user to SQL server
        '-----------------------------------------------------------------------------
        ssAddUser = False
        Dim strSQL As String = ""
        Dim cn As SqlConnection = New SqlConnection
        cn.ConnectionString = GetSAConnectString(dl, strSApw)
        cn.Open()
        strError = ""
        Try
            ' On Azure, CREATE USER FOR LOGIN is always used, with no USE, and blnUseSP has no
            ' effect.
            If dl.AzureDatabase Then
                strSQL &= " CREATE USER " & QuoteIdentifier(strUserLogin) & " FOR LOGIN " & QuoteIdentifier(strUserLogin)
            Else
                If strDatabaseExcWhenAzure = "" Then
                Else
                    strSQL = "USE " & QuoteIdentifier(strDatabaseExcWhenAzure) & vbCrLf
                End If
                If blnUseSP Then
                    ' sp_adduser receives @Login as both the login name and the user name in the
                    ' database. The parameter is added on every path but is referenced only here.
                    strSQL &= " EXEC sp_adduser @Login," & vbCrLf
                    strSQL &= "@Login"
                Else
                    strSQL &= " CREATE USER " & QuoteIdentifier(strUserLogin) & " FOR LOGIN " & QuoteIdentifier(strUserLogin)
                End If
            End If
            Dim cm As New SqlCommand(strSQL, cn)
            cm.Parameters.AddWithValue("@Login", If(strUserLogin, ""))
            cm.ExecuteNonQuery()
            cm = Nothing
            ssAddUser = True
        Catch ex As Exception
            strError = ex.Message
            If strError.ToUpper Like "USER, GROUP, OR ROLE '" & strUserLogin.ToUpper & "' ALREADY EXISTS IN THE CURRENT DATABASE.*" Then
                'compatible with earlier versions
                'no action
                ssAddUser = True
            End If
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Creates a role owned by the principal SQSDBA in dl.Database, or in strDatabaseExcWhenAzure
    ''' when that is set and the server is not Azure. That owner must exist in the target database;
    ''' otherwise CREATE ROLE fails and False is returned. An existing role counts as success.
    ''' </summary>
    Public Shared Function ssCreateRole(ByRef strError As String, dl As clsDatabaseLogon, strDatabaseExcWhenAzure As String,
                                         strRoleName As String, strSApw As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Create role
        '-----------------------------------------------------------------------------
        ssCreateRole = False
        Dim strSQL As String = ""
        Dim cn As SqlConnection = New SqlConnection
        cn.ConnectionString = GetSAConnectString(dl, strSApw)
        cn.Open()
        strError = ""
        Try
            If dl.AzureDatabase Then

            Else
                If strDatabaseExcWhenAzure = "" Then
                Else
                    strSQL = "USE " & QuoteIdentifier(strDatabaseExcWhenAzure) & vbCrLf
                End If
            End If

            strSQL &= " CREATE ROLE " & QuoteIdentifier(strRoleName) & " AUTHORIZATION SQSDBA"
            Dim cm As New SqlCommand(strSQL, cn)
            cm.ExecuteNonQuery()
            cm = Nothing
            ssCreateRole = True
        Catch ex As Exception
            strError = ex.Message
            If strError.ToUpper Like "USER, GROUP, OR ROLE '" & strRoleName.ToUpper & "' ALREADY EXISTS IN THE CURRENT DATABASE.*" Then
                'compatible with earlier versions
                'no action
                ssCreateRole = True
            Else

            End If
        End Try
        cn.Close()
    End Function

    ''' <summary>
    ''' Adds a user to a role through sp_addrolemember with both names passed as parameters. The
    ''' user and role must already exist, from ssAddUser and ssCreateRole. Any error, including a
    ''' membership that already exists, returns False with the message in strError.
    ''' </summary>
    Public Shared Function ssAddUserToRole(ByRef strError As String, dl As clsDatabaseLogon, strDatabaseExcWhenAzure As String,
                                            strRoleName As String, strUserName As String, strSApw As String) As Boolean
        '-----------------------------------------------------------------------------
        ' Add a user to a role
        '-----------------------------------------------------------------------------
        ssAddUserToRole = False
        Dim strSQL As String = ""
        Dim cn As SqlConnection = New SqlConnection
        cn.ConnectionString = GetSAConnectString(dl, strSApw)
        cn.Open()
        strError = ""
        Try
            If dl.AzureDatabase Then

            Else
                If strDatabaseExcWhenAzure = "" Then
                Else
                    strSQL = "USE " & QuoteIdentifier(strDatabaseExcWhenAzure) & vbCrLf
                End If
            End If

            strSQL &= " EXEC sp_addrolemember @RoleName, @UserName"
            Dim cm As New SqlCommand(strSQL, cn)
            cm.Parameters.AddWithValue("@RoleName", If(strRoleName, ""))
            cm.Parameters.AddWithValue("@UserName", If(strUserName, ""))
            cm.ExecuteNonQuery()
            cm = Nothing
            ssAddUserToRole = True
        Catch ex As Exception
            strError = ex.Message
        End Try
        cn.Close()
    End Function
    ''' <summary>
    ''' Looks up the sa password for dlCurrent.Server. It encrypts the password with
    ''' ssStrings.ssNetEncrypt and the shared key only when asked and only when the password is not
    ''' empty, so an unlisted server gives "" either way.
    ''' </summary>
    Public Shared Function GetSaPassword(dlCurrent As clsDatabaseLogon, blnEncrypted As Boolean) As String
        '---------------------------------------------------------------------------------
        ' Set sa password
        '---------------------------------------------------------------------------------
        GetSaPassword = GetSaPassword(dlCurrent.Server)
        If blnEncrypted AndAlso GetSaPassword <> "" Then GetSaPassword = ssStrings.ssNetEncrypt(GetSaPassword, clsTaltavelCommon.gstrFenbeNixEncryptionKey)
    End Function

    ''' <summary>
    ''' Maps a server name to its sa password, and unlisted servers get "". The selector is
    ''' upper-cased, so a case without ToUpper matches only when its constant is already upper case
    ''' or has no letters, as an IP address does.
    ''' </summary>
    Public Shared Function GetSaPassword(strServer As String) As String
        '---------------------------------------------------------------------------------
        ' Set sa password
        '---------------------------------------------------------------------------------
        GetSaPassword = ""
        Select Case strServer.ToUpper
            Case clsJALTEVIAConstants.ServerIP, clsJALTEVIAConstants.ServerName.ToUpper
                GetSaPassword = clsJALTEVIAConstants.SaPassword
            Case clsPeppersConstants.ServerName.ToUpper, clsPeppersConstants.ServerIP
                GetSaPassword = clsPeppersConstants.SaPassword
            Case clsRENMERIXConstants.ServerIP, clsRENMERIXConstants.ServerName
                GetSaPassword = clsRENMERIXConstants.SaPassword
            Case clsPhoenixConstants.ServerNameLive.ToUpper
                GetSaPassword = clsPhoenixConstants.SaPasswordLive
            Case clsCyvabexConstants.ServerName, clsCyvabexConstants.ServerIP
                GetSaPassword = clsCyvabexConstants.SaPasswordLive
            ' All of these servers share the same default password literal.
            Case "192.168.200.105".ToUpper, "OFFICE02".ToUpper, "SSDEV01".ToUpper _
                , "SSDEVL03\SQLEXPRESS".ToUpper, "SSDEV05".ToUpper, "WEB11".ToUpper _
                , "SSDEVL03".ToUpper, "SSDEVL06".ToUpper, "SSLAPTOP2".ToUpper, "SSDEV21".ToUpper _
                , "SSLAPTOPPIP".ToUpper
                GetSaPassword = "<DEFAULT_SA_PASSWORD>"
            Case "WEB08".ToUpper, "192.168.200.108"
                GetSaPassword = "<WEB08_SA_PASSWORD>"
            Case "WEB10".ToUpper
                GetSaPassword = "<WEB10_SA_PASSWORD>"
            Case "devsql.example".ToUpper
                GetSaPassword = "<DEV_PASSWORD>"
            Case Else

        End Select
    End Function
    ''' <summary>
    ''' Returns a fixed literal; no lookup is done.
    ''' </summary>
    Public Shared Function ssGetDreamHiddenPassword() As String
        '---------------------------------------------------------------------------------
        ' Set Dream hidden password
        '---------------------------------------------------------------------------------
        Return "<DREAM_HIDDEN_PASSWORD>"
    End Function

    ''' <summary>
    ''' Returns a fixed literal; no lookup is done.
    ''' </summary>
    Public Shared Function ssGetPSFIFACEPassword() As String
        '---------------------------------------------------------------------------------
        ' Set MELRETIX interface hidden password
        '---------------------------------------------------------------------------------
        Return "<MELRETIX_INTERFACE_PASSWORD>"
    End Function

    ''' <summary>
    ''' Wraps the name in square brackets and doubles any "]", so a]b becomes [a]]b] and the whole
    ''' name stays one identifier. Nothing becomes [].
    ''' </summary>
    Private Shared Function QuoteIdentifier(strName As String) As String
        Return "[" & If(strName, "").Replace("]", "]]") & "]"
    End Function


End Class
