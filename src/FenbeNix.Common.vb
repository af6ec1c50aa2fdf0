' Reads and writes SQL Server rows and supplies per-database settings. clsElectronicTradingDetails
' and clsPostingLogEntry each map one table row onto private fields. The first is keyed by
' company, ledger and account, the second by company and document number. A caller sets the key
' properties and a connection source, then calls Retrieve to load the row, Save to insert or
' update it, or Delete to remove it. Each call opens and closes its own connection and reports
' failure through its return value and ErrorMessage. clsCompanyDefaults maps a database name and
' an option key to a folder, path or label, and clsSystemInfo reports the ClickOnce update
' location.
Imports System.Data.SqlClient
Imports FenbeNix.Net

''' <summary>
''' Mirrors one row of PCSDBA.D_ELECTRONIC_TRADING, identified by Company, Ledger and Account; the
''' connection string comes from the clsDatabaseLogon held in DatabaseLogon.
''' </summary>
Public Class clsElectronicTradingDetails

#Region "Class Variables"
    ''' <summary>
    ''' Read by every database method before its Try block, so a Nothing value here raises an
    ''' exception to the caller instead of setting ErrorMessage.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mintMaintainerID As Integer
    ''' <summary>
    ''' When True, each caught exception message is also written to the console after being stored
    ''' in mstrErrorMessage.
    ''' </summary>
    Private mblnTesting As Boolean
    ''' <summary>
    ''' Set by a failed validation or a caught exception and never cleared by the methods here, so
    ''' after a successful call it may still hold an earlier message.
    ''' </summary>
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Company, Ledger and Account together form the key used in the WHERE clause of every query in
    ''' this class.
    ''' </summary>
    Private mstrCompany As String
    Private mstrLedger As String
    Private mstrAccount As String
    ''' <summary>
    ''' The FTP fields are stored and loaded as given; Save requires each FTP string field to be
    ''' non-empty.
    ''' </summary>
    Private mstrFTPSiteURL As String
    Private mstrFTPUsername As String
    Private mstrFTPPassword As String
    Private mintFTPPort As Integer
    ''' <summary>
    ''' Shared by Save, which writes it to the UDOSeq column, and GetUDOSeq, which overwrites it
    ''' from the _UDO table on a single match.
    ''' </summary>
    Private mintUDOSeq As Integer
    Private mstrFTPPutFolder As String
    Private mstrFTPPollFolder As String
    Private mblnFtpUsePath As Boolean
#End Region

#Region " Class Methods"

    ''' <summary>
    ''' Insert-or-update: a SELECT on the key fills a DataSet, a new row is added when none matches,
    ''' the fields are copied in, and SqlCommandBuilder supplies the INSERT or UPDATE that the
    ''' adapter runs; returns True only when exactly one row is affected.
    ''' </summary>
    Public Function Save() As Boolean

        Dim blnSaved As Boolean = False
        Dim strSQL As String
        Dim sqlConn As New SqlConnection
        sqlConn.ConnectionString = mdl.ConnectString
        ' Opened before the Try, so a failure to connect propagates to the caller rather than
        ' landing in ErrorMessage.
        sqlConn.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL &= " FROM PCSDBA.D_ELECTRONIC_TRADING" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND LEDGER = @Ledger" & vbCrLf
            strSQL &= " AND ACCOUNT = @Account" & vbCrLf

            Dim sqlComm As New SqlCommand(strSQL, sqlConn)
            ' If(x, "") turns a Nothing key into an empty string, so the parameter is never null;
            ' an empty key matches only rows stored with empty keys.
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            sqlComm.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            Dim sqlDadp As New SqlDataAdapter
            Dim dsInsert As New DataSet("dsInsert")
            sqlDadp.SelectCommand = sqlComm
            ' After Fill the table carries the columns of the SELECT * result, which lets NewRow
            ' below and the command builder work without a hard-coded schema.
            sqlDadp.Fill(dsInsert, "Insert")
            Dim intRows As Integer

            ' The builder derives INSERT and UPDATE commands from the adapter's SELECT, and it can
            ' only derive an UPDATE when that SELECT returns a primary key or unique column.
            Dim sqlCBUpdate As New SqlCommandBuilder(sqlDadp)
            ' The Using block disposes the connection on every exit from it, including the early
            ' returns below.
            Using (sqlConn)

                Dim drInsert As DataRow
                ' Zero rows means a new record is added and will be inserted; otherwise the first
                ' matching row is edited in place and will be updated.
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    drInsert = dsInsert.Tables(0).NewRow()
                    dsInsert.Tables(0).Rows.Add(drInsert)
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' In Visual Basic a Nothing string equals "", so this check rejects both unset and
                ' empty values; the first failing field sets ErrorMessage and returns False before
                ' Update runs, so nothing is written and later fields are not checked.
                If mstrCompany <> "" Then
                    drInsert("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return blnSaved
                End If

                If mstrLedger <> "" Then
                    drInsert("LEDGER") = mstrLedger
                Else
                    mstrErrorMessage = "The property for string field Ledger cannot be null."
                    Return blnSaved
                End If

                If mstrAccount <> "" Then
                    drInsert("ACCOUNT") = mstrAccount
                Else
                    mstrErrorMessage = "The property for string field Account cannot be null."
                    Return blnSaved
                End If

                If mstrFTPSiteURL <> "" Then
                    drInsert("FTPSiteURL") = mstrFTPSiteURL
                Else
                    mstrErrorMessage = "The property for string field FTPSiteURL cannot be null."
                    Return blnSaved
                End If

                If mstrFTPUsername <> "" Then
                    drInsert("FTPUsername") = mstrFTPUsername
                Else
                    mstrErrorMessage = "The property for string field FTPUsername cannot be null."
                    Return blnSaved
                End If

                If mstrFTPPassword <> "" Then
                    drInsert("FTPPassword") = mstrFTPPassword
                Else
                    mstrErrorMessage = "The property for string field FTPPassword cannot be null."
                    Return blnSaved
                End If

                ' The integers and the Boolean are copied without checks, so an unset FTPPort or
                ' UDOSeq is saved as 0 and an unset FtpUsePath as False.
                drInsert("FTPPort") = mintFTPPort
                drInsert("UDOSeq") = mintUDOSeq

                ' Checked after the port and sequence, so a missing put or poll folder is reported
                ' only when every earlier string field is present.
                If mstrFTPPutFolder <> "" Then
                    drInsert("FTPPutFolder") = mstrFTPPutFolder
                Else
                    mstrErrorMessage = "The property for string field FTPPutFolder cannot be null."
                    Return blnSaved
                End If

                If mstrFTPPollFolder <> "" Then
                    drInsert("FTPPollFolder") = mstrFTPPollFolder
                Else
                    mstrErrorMessage = "The property for string field FTPPollFolder cannot be null."
                    Return blnSaved
                End If

                drInsert("FTPUsePath") = mblnFtpUsePath

                ' Update returns the number of rows affected, and only exactly 1 counts as saved.
                intRows = sqlDadp.Update(dsInsert, "Insert")
                If intRows = 1 Then
                    blnSaved = True
                End If

            End Using
            sqlDadp = Nothing
            dsInsert = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        ' On the normal path the Using has already disposed the connection; this Close covers
        ' exceptions thrown before the Using block, such as from Fill.
        sqlConn.Close()

        Return blnSaved

    End Function

    ''' <summary>
    ''' Loads every field from the row matching Company, Ledger and Account; returns True only when
    ''' exactly one row matches, and with zero or several matches the fields keep their values.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnFound As Boolean = False
        Dim strSQL As String
        Dim sqlConn As New SqlConnection
        sqlConn.ConnectionString = mdl.ConnectString
        sqlConn.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL &= " FROM PCSDBA.D_ELECTRONIC_TRADING" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND LEDGER = @Ledger" & vbCrLf
            strSQL &= " AND ACCOUNT = @Account" & vbCrLf

            Dim sqlComm As New SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            sqlComm.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            Dim sqlDadp As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            sqlDadp.SelectCommand = sqlComm
            sqlDadp.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

                ' Values are converted implicitly and fields are overwritten one by one, so if a
                ' conversion throws partway, for example on a DBNull column, the earlier fields
                ' already hold the new values while the method returns False.
                mstrCompany = drLookup("COMPANY")
                mstrLedger = drLookup("LEDGER")
                mstrAccount = drLookup("ACCOUNT")
                mstrFTPSiteURL = drLookup("FTPSiteURL")
                mstrFTPUsername = drLookup("FTPUsername")
                mstrFTPPassword = drLookup("FTPPassword")
                mintFTPPort = drLookup("FTPPort")
                mintUDOSeq = drLookup("UDOSeq")
                mstrFTPPutFolder = drLookup("FTPPutFolder")
                mstrFTPPollFolder = drLookup("FTPPollFolder")
                mblnFtpUsePath = drLookup("FTPUsePath")

                blnFound = True
            End If
            sqlDadp = Nothing
            dsLookup = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        sqlConn.Close()

        Return blnFound

    End Function

    ''' <summary>
    ''' Deletes by the three key fields and returns the number of rows removed; 0 covers both no
    ''' match and a caught exception, and ErrorMessage tells them apart.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intRows As Integer = 0
        Dim strSQL As String
        Dim sqlConn As New SqlConnection
        sqlConn.ConnectionString = mdl.ConnectString
        sqlConn.Open()

        Try

            strSQL = "DELETE" & vbCrLf
            strSQL &= " FROM PCSDBA.D_ELECTRONIC_TRADING" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND LEDGER = @Ledger" & vbCrLf
            strSQL &= " AND ACCOUNT = @Account" & vbCrLf

            Dim sqlComm As New SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            sqlComm.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            intRows = sqlComm.ExecuteNonQuery()
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        sqlConn.Close()

        Return intRows

    End Function

    ''' <summary>
    ''' Looks up the per-document-type sequence in PCSDBA.D_ELECTRONIC_TRADING_UDO for the current
    ''' key plus strDT.
    ''' </summary>
    Public Function GetUDOSeq(strDT As String) As Integer

        ' Returns the UDOSeq of the single matching row, and 0 otherwise, including on error.
        Dim blnFound As Boolean = False
        Dim strSQL As String
        Dim sqlConn As New SqlConnection
        sqlConn.ConnectionString = mdl.ConnectString
        sqlConn.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL &= " FROM PCSDBA.D_ELECTRONIC_TRADING_UDO" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND LEDGER = @Ledger" & vbCrLf
            strSQL &= " AND ACCOUNT = @Account" & vbCrLf
            strSQL &= " AND DocType = @DocType" & vbCrLf

            Dim sqlComm As New SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@Ledger", If(mstrLedger, ""))
            sqlComm.Parameters.AddWithValue("@Account", If(mstrAccount, ""))
            ' A Nothing document type becomes "", like the key fields.
            sqlComm.Parameters.AddWithValue("@DocType", If(strDT, ""))
            Dim sqlDadp As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            sqlDadp.SelectCommand = sqlComm
            sqlDadp.Fill(dsLookup, "Lookup")

            ' Zero matching rows and several matching rows both end with a result of 0.
            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

                ' The UDOSeq property changes too: if UDOSeq is 5 and one row holds 12, the call
                ' returns 12 and UDOSeq becomes 12; with no row it returns 0, UDOSeq stays 5, and
                ' a later Save writes 5.
                mintUDOSeq = drLookup("UDOSeq")

                blnFound = True
            End If
            sqlDadp = Nothing
            dsLookup = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        sqlConn.Close()

        Return If(blnFound, mintUDOSeq, 0)

    End Function

#End Region

#Region "Class Properties"

    ''' <summary>
    ''' Must be set before Save, Retrieve, Delete or GetUDOSeq, since each reads its ConnectString.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            Return mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set
            mintMaintainerID = Value
        End Set
    End Property

    Public Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal strMessage As String)
            mstrErrorMessage = strMessage
        End Set
    End Property

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal strCompany As String)
            mstrCompany = strCompany
        End Set
    End Property

    Public Property Ledger() As String
        Get
            Return mstrLedger
        End Get
        Set(ByVal strLedger As String)
            mstrLedger = strLedger
        End Set
    End Property

    Public Property Account() As String
        Get
            Return mstrAccount
        End Get
        Set(ByVal strAccount As String)
            mstrAccount = strAccount
        End Set
    End Property

    Public Property FTPSiteURL() As String
        Get
            Return mstrFTPSiteURL
        End Get
        Set(ByVal Value As String)
            mstrFTPSiteURL = Value
        End Set
    End Property

    Public Property FTPUsername() As String
        Get
            Return mstrFTPUsername
        End Get
        Set(ByVal Value As String)
            mstrFTPUsername = Value
        End Set
    End Property

    Public Property FTPPassword() As String
        Get
            Return mstrFTPPassword
        End Get
        Set(ByVal Value As String)
            mstrFTPPassword = Value
        End Set
    End Property

    Public Property FTPPort() As Integer
        Get
            Return mintFTPPort
        End Get
        Set(ByVal Value As Integer)
            mintFTPPort = Value
        End Set
    End Property

    Public Property UDOSeq() As Integer
        Get
            Return mintUDOSeq
        End Get
        Set(ByVal Value As Integer)
            mintUDOSeq = Value
        End Set
    End Property

    Public Property FTPPutFolder() As String
        Get
            Return mstrFTPPutFolder
        End Get
        Set(ByVal Value As String)
            mstrFTPPutFolder = Value
        End Set
    End Property

    Public Property FTPPollFolder() As String
        Get
            Return mstrFTPPollFolder
        End Get
        Set(ByVal Value As String)
            mstrFTPPollFolder = Value
        End Set
    End Property

    Public Property FtpUsePath() As Boolean
        Get
            Return mblnFtpUsePath
        End Get
        Set(ByVal Value As Boolean)
            mblnFtpUsePath = Value
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Same pattern as clsElectronicTradingDetails for one row of PCSDBA.M_POSTING_LOG keyed by Company
''' and DocumentNo, except that the connection string is set directly through ConnectString.
''' </summary>
Public Class clsPostingLogEntry

#Region "Class Variables"
    ''' <summary>
    ''' Must hold a usable connection string before Save, Retrieve or Delete, since each opens a
    ''' connection with it before its Try.
    ''' </summary>
    Private mstrConnection As String
    Private mintMaintainerID As Integer
    Private mblnTesting As Boolean
    Private mstrErrorMessage As String
    ''' <summary>
    ''' Company and DocumentNo form the key of every query in this class.
    ''' </summary>
    Private mstrCompany As String
    Private mstrDocumentNo As String
    ''' <summary>
    ''' A Date defaults to midnight of 1 January 0001, which Save treats as unset.
    ''' </summary>
    Private mdtPostingDate As Date
    Private mstrSuccess As String
#End Region

#Region " Class Methods"

    ''' <summary>
    ''' Insert-or-update of the log row by Company and DocumentNo; returns True only when the
    ''' adapter's Update affects exactly one row.
    ''' </summary>
    Public Function Save() As Boolean

        Dim blnSaved As Boolean = False
        Dim strSQL As String
        Dim sqlConn As New SqlConnection

        sqlConn.ConnectionString = mstrConnection
        sqlConn.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL &= " FROM PCSDBA.M_POSTING_LOG" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo"

            Dim sqlComm As New SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            Dim sqlDadp As New SqlDataAdapter
            Dim dsInsert As New DataSet("dsInsert")
            sqlDadp.SelectCommand = sqlComm
            sqlDadp.Fill(dsInsert, "Insert")
            Dim intRows As Integer

            Dim sqlCBUpdate As New SqlCommandBuilder(sqlDadp)
            Using (sqlConn)

                Dim drInsert As DataRow
                If dsInsert.Tables(0).Rows.Count = 0 Then
                    drInsert = dsInsert.Tables(0).NewRow()
                    dsInsert.Tables(0).Rows.Add(drInsert)
                Else
                    drInsert = dsInsert.Tables(0).Rows(0)
                End If

                ' As in the other Save, a Nothing string equals "", so an unset or empty field
                ' stops the save with ErrorMessage set and nothing written.
                If mstrCompany <> "" Then
                    drInsert("COMPANY") = mstrCompany
                Else
                    mstrErrorMessage = "The property for string field Company cannot be null."
                    Return blnSaved
                End If

                If mstrDocumentNo <> "" Then
                    drInsert("DOCUMENT_NO") = mstrDocumentNo
                Else
                    mstrErrorMessage = "The property for string field DocumentNo cannot be null."
                    Return blnSaved
                End If

                ' #12:00:00 AM# is a time-only literal that Visual Basic gives the default date,
                ' so this rejects a PostingDate never assigned; a posting at midnight on any real
                ' day still passes.
                If mdtPostingDate <> #12:00:00 AM# Then
                    drInsert("POSTING_DATE") = mdtPostingDate
                Else
                    mstrErrorMessage = "The property for date field PostingDate cannot be null."
                    Return blnSaved
                End If

                If mstrSuccess <> "" Then
                    drInsert("SUCCESS") = mstrSuccess
                Else
                    mstrErrorMessage = "The property for string field Success cannot be null."
                    Return blnSaved
                End If

                intRows = sqlDadp.Update(dsInsert, "Insert")
                If intRows = 1 Then
                    blnSaved = True
                End If

            End Using
            sqlDadp = Nothing
            dsInsert = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        sqlConn.Close()

        Return blnSaved

    End Function

    ''' <summary>
    ''' Loads the log row only when exactly one row has this Company and DocumentNo; otherwise the
    ''' fields are unchanged and False is returned.
    ''' </summary>
    Public Function Retrieve() As Boolean

        Dim blnFound As Boolean = False
        Dim strSQL As String
        Dim sqlConn As New SqlConnection

        sqlConn.ConnectionString = mstrConnection
        sqlConn.Open()

        Try

            strSQL = "SELECT *" & vbCrLf
            strSQL &= " FROM PCSDBA.M_POSTING_LOG" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo"

            Dim sqlComm As New SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            Dim sqlDadp As New SqlDataAdapter
            Dim dsLookup As New DataSet("dsLookup")
            sqlDadp.SelectCommand = sqlComm
            sqlDadp.Fill(dsLookup, "Lookup")

            If dsLookup.Tables(0).Rows.Count = 1 Then
                Dim drLookup As DataRow = dsLookup.Tables(0).Rows(0)

                mstrCompany = drLookup("COMPANY")
                mstrDocumentNo = drLookup("DOCUMENT_NO")
                ' A DBNull in POSTING_DATE or SUCCESS makes the implicit conversion throw, leaving
                ' Company and DocumentNo already overwritten.
                mdtPostingDate = drLookup("POSTING_DATE")
                mstrSuccess = drLookup("SUCCESS")

                blnFound = True
            End If
            sqlDadp = Nothing
            dsLookup = Nothing
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        sqlConn.Close()

        Return blnFound

    End Function

    ''' <summary>
    ''' Removes log rows for the Company and DocumentNo and returns the count, or 0 on no match or
    ''' on a caught exception.
    ''' </summary>
    Public Function Delete() As Integer

        Dim intRows As Integer = 0
        Dim strSQL As String
        Dim sqlConn As New SqlConnection
        sqlConn.ConnectionString = mstrConnection
        sqlConn.Open()

        Try

            strSQL = "DELETE" & vbCrLf
            strSQL &= " FROM PCSDBA.M_POSTING_LOG" & vbCrLf
            strSQL &= " WHERE COMPANY = @Company" & vbCrLf
            strSQL &= " AND DOCUMENT_NO = @DocumentNo"

            Dim sqlComm As New SqlCommand(strSQL, sqlConn)
            sqlComm.Parameters.AddWithValue("@Company", If(mstrCompany, ""))
            sqlComm.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            intRows = sqlComm.ExecuteNonQuery()
        Catch objException As Exception
            mstrErrorMessage = objException.Message
            If mblnTesting Then
                Console.WriteLine(mstrErrorMessage)
            End If
        End Try
        sqlConn.Close()

        Return intRows

    End Function

#End Region

#Region "Class Properties"

    ''' <summary>
    ''' Raw connection string used by every database method of this class.
    ''' </summary>
    Public Property ConnectString() As String
        Get
            Return mstrConnection
        End Get
        Set(ByVal strConnection As String)
            mstrConnection = strConnection
        End Set
    End Property

    Public Property MaintainerID() As Integer
        Get
            Return mintMaintainerID
        End Get
        Set
            mintMaintainerID = Value
        End Set
    End Property

    Public Property Testing() As Boolean
        Get
            Return mblnTesting
        End Get
        Set(ByVal Value As Boolean)
            mblnTesting = Value
        End Set
    End Property

    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal strMessage As String)
            mstrErrorMessage = strMessage
        End Set
    End Property

    Public Property Company() As String
        Get
            Return mstrCompany
        End Get
        Set(ByVal strCompany As String)
            mstrCompany = strCompany
        End Set
    End Property

    Public Property DocumentNo() As String
        Get
            Return mstrDocumentNo
        End Get
        Set(ByVal strDocumentNo As String)
            mstrDocumentNo = strDocumentNo
        End Set
    End Property

    Public Property PostingDate() As Date
        Get
            Return mdtPostingDate
        End Get
        Set(ByVal dtPostingDate As Date)
            mdtPostingDate = dtPostingDate
        End Set
    End Property

    Public Property Success() As String
        Get
            Return mstrSuccess
        End Get
        Set(ByVal strSuccess As String)
            mstrSuccess = strSuccess
        End Set
    End Property

#End Region

End Class

''' <summary>
''' Supplies per-database default folders, file paths and labels for a small set of option keys.
''' </summary>
Public Class clsCompanyDefaults

    ''' <summary>
    ''' Test mode needs both ssTesting.AllowTestMode() and dl.TestMode; And does not short-circuit,
    ''' so dl.TestMode is read even when test mode is not allowed, and dl must not be Nothing.
    ''' </summary>
    Public Shared Function GetDefaultOption(dl As clsDatabaseLogon, strWhich As String) As String

        If ssTesting.AllowTestMode() And dl.TestMode Then

            ' Only Case Else exists here, so in test mode every database gets the same answers,
            ' with empty save and log locations.
            Select Case UCase(dl.Database)

                Case Else
                    Select Case strWhich
                        Case "XML/HTML Save Loc"
                            Return ""
                        Case "Output Log File"
                            Return ""
                        Case "Data Mining Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Ref1 Alias"
                            Return "Reference"
                    End Select

            End Select

        Else

            ' The database name is upper-cased before matching, so it is compared regardless of
            ' the caller's casing.
            Select Case UCase(dl.Database)
                ' Each named group of databases returns its own locations; only the third group
                ' uses a different Ref1 Alias.
                Case "PEPPERS", "PCGLTEST", "PEPPERSTEST", "PEPPERSP2"
                    Select Case strWhich
                        Case "XML/HTML Save Loc"
                            Return "W:\ELVONEXDocs\Company\Sales\Jobfiles\Despatch Confirmations\"
                        Case "Output Log File"
                            Return "W:\ELVONEXDocs\Company\Sales\Jobfiles\Despatch Confirmations\_Exportlog.txt"
                        Case "Data Mining Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Ref1 Alias"
                            Return "Reference"
                    End Select
                Case "RAH", "RAHTEST", "RAHUPD", "RAHUPG"
                    Select Case strWhich
                        Case "XML/HTML Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Output Log File"
                            ' The file name is dl.LogonProgram with one leading space and two
                            ' trailing spaces before Log.txt; a program named Posting gives "
                            ' Posting  Log.txt" inside that folder.
                            Return "L:\FD\SHARED\INVOICES\ " & dl.LogonProgram & "  Log.txt"
                        Case "Data Mining Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Ref1 Alias"
                            Return "Reference"
                    End Select
                Case "EPLSTOCK", "EPLSTOCKTEST", "EPLSTOCK_TEMP"
                    Select Case strWhich
                        Case "XML/HTML Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Output Log File"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\_Exportlog.txt"
                        Case "Data Mining Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Ref1 Alias"
                            Return "Contract No"
                    End Select
                ' Databases not listed get folders and a log file built from
                ' ssFolderMyDocuments(False) with a trailing backslash.
                Case Else
                    Select Case strWhich
                        Case "XML/HTML Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Output Log File"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\_Exportlog.txt"
                        Case "Data Mining Save Loc"
                            Return ssOpSysServices.ssFolderMyDocuments(False) & "\"
                        Case "Ref1 Alias"
                            Return "Reference"
                    End Select
            End Select

        End If

        ' Reached when strWhich matches none of the keys in the selected branch.
        Return ""

    End Function

End Class

''' <summary>
''' Reports where a ClickOnce-deployed copy of the program looks for updates.
''' </summary>
Public Class clsSystemInfo

    ''' <summary>
    ''' Get ClickOnce re-update info.
    ''' </summary>
    Public Shared Function GetUpdateInfo() As String

        Dim strMsg As String = "Unknown deployment information."

        ' Retrieving application deployment, 
        ' and the update information for ClickOnce applications:
        If System.Deployment.Application.ApplicationDeployment.IsNetworkDeployed() Then
            Dim objInfo As System.Deployment.Application.UpdateCheckInfo = Nothing
            Dim ad As System.Deployment.Application.ApplicationDeployment
            ' CurrentDeployment is only valid for a network-deployed application, which the check
            ' above ensures.
            ad = System.Deployment.Application.ApplicationDeployment.CurrentDeployment()
            Dim strUpdateLoc As String = ad.UpdateLocation.ToString()
            ' The URL is reversed, cut with ssRightOfChar at "/", reversed back, and then given a
            ' "/" and two line breaks; this text starts every message returned from this branch.
            strUpdateLoc = ssStrings.ssReverseString(strUpdateLoc)
            strUpdateLoc = ssStrings.ssRightOfChar(strUpdateLoc, "/")
            strUpdateLoc = ssStrings.ssReverseString(strUpdateLoc) & "/" & vbCrLf & vbCrLf
            Try
                ' Only the two exception types below are caught here, so any other exception from
                ' the check reaches the caller.
                objInfo = ad.CheckForDetailedUpdate()
            Catch dde As System.Deployment.Application.DeploymentDownloadException
                strMsg = strUpdateLoc & "The new version of the application cannot be downloaded at the moment." & vbLf & vbLf & "Please check your network connection, or try again later. Error: " & dde.Message
                Return strMsg
            Catch ioe As InvalidOperationException
                strMsg = strUpdateLoc & "This application cannot be updated. It is likely not a ClickOnce application. Error: " & ioe.Message
                Return strMsg
            End Try
            ' A successful check returns just the update location text.
            strMsg = strUpdateLoc
        Else
            ' Any launch that is not a ClickOnce network deployment takes this branch.
            strMsg = "Can't do this in development mode."
        End If

        Return strMsg
    End Function

End Class
