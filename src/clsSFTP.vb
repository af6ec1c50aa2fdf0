' Uploads one local file to, or downloads a remote folder's contents from, an SFTP server using
' the Rebex client, with the server address, port and credentials taken from properties. Each
' transfer makes its own client and runs connect, login, change directory, transfer and disconnect
' in that order. The client is disposed in a Finally block. Both methods return True only when
' every step finished; otherwise the exception text goes to ErrorMessage. Optional logging writes
' a fresh log file in a fixed folder under the common application data folder.
Option Strict Off
Option Explicit On

Imports Rebex.Net
Imports FenbeNix.Net.ssFileServices
Public Class clsSFTP

    ''' <summary>
    ''' Holds the text of the last failed transfer and is not cleared when a later transfer
    ''' succeeds.
    ''' </summary>
    Private mstrErrorMessage As String
    Public Property ErrorMessage() As String
        Get
            ErrorMessage = mstrErrorMessage
        End Get
        Set(ByVal strErrorMessage As String)
            mstrErrorMessage = strErrorMessage
        End Set
    End Property

    ''' <summary>
    ''' Passed to Connect as the server address, together with FTPPort.
    ''' </summary>
    Private mstrFTPSiteURL As String
    Public Property FTPSiteURL() As String
        Get
            FTPSiteURL = mstrFTPSiteURL
        End Get
        Set(ByVal strFTPSiteURL As String)
            mstrFTPSiteURL = strFTPSiteURL
        End Set
    End Property


    Private mstrFTPUsername As String
    Public Property FTPUsername() As String
        Get
            FTPUsername = mstrFTPUsername
        End Get
        Set(ByVal strFTPUsername As String)
            mstrFTPUsername = strFTPUsername
        End Set
    End Property

    Private mstrFTPPassword As String
    Public Property FTPPassword() As String
        Get
            FTPPassword = mstrFTPPassword
        End Get
        Set(ByVal strFTPPassword As String)
            mstrFTPPassword = strFTPPassword
        End Set
    End Property

    Private mintFTPPort As Integer
    Public Property FTPPort() As Integer
        Get
            FTPPort = mintFTPPort
        End Get
        Set(ByVal intPort As Integer)
            mintFTPPort = intPort
        End Set
    End Property

    ''' <summary>
    ''' Uploads the file under the name returned by ssFileName into strRemoteFolder. It returns
    ''' False on any failure, with the reason in ErrorMessage.
    ''' </summary>
    Public Function UploadViaRebexSFTP(ByVal strLocalFileAndPath As String, Optional ByVal strRemoteFolder As String = "", Optional ByVal blnLogSFTP As Boolean = False) As Boolean

        Dim blnSuccess As Boolean = False
        Dim strItemName As String = ssFileName(strLocalFileAndPath, True)

        Dim cSFTP As New Sftp
        Try
            If blnLogSFTP Then
                If Not ssFolderExists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Melviza\") Then ssAddFolder(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Melviza\")
                Dim strLogFile As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Melviza\RebexUp.Log"
                ' An old log is deleted first, so each log file holds only the most recent upload.
                If ssFileExists(strLogFile) Then ssDeleteFile(strLogFile)
                cSFTP.LogWriter = New Rebex.FileLogWriter(strLogFile, Rebex.LogLevel.Info) ' need to set FTP logging on as client cannot get CoreFTP transfers to work
            End If
            cSFTP.Connect(mstrFTPSiteURL, mintFTPPort)
            cSFTP.Login(mstrFTPUsername, mstrFTPPassword)
            cSFTP.ChangeDirectory(strRemoteFolder)
            ' PutFile writes into the current remote directory, which ChangeDirectory set just
            ' above.
            cSFTP.PutFile(strLocalFileAndPath, strItemName)
            cSFTP.Disconnect()
            blnSuccess = True
        Catch erException As Exception
            mstrErrorMessage = erException.Message
        Finally
            ' Runs on both success and failure, so the client is released even when Connect or
            ' Login throws.
            cSFTP.Dispose()
        End Try
        Return blnSuccess
    End Function

    ''' <summary>
    ''' Copies everything in strRemoteFolder, including subfolders, into strIncomingFolder and
    ''' overwrites local files of the same name. It leaves the remote files in place. It returns
    ''' True even when the folder was empty and nothing was copied.
    ''' </summary>
    Public Function DownloadViaRebexSFTP(ByVal strIncomingFolder As String, Optional ByVal strRemoteFolder As String = "", Optional ByVal blnLogSFTP As Boolean = False) As Boolean
        Dim blnSuccess As Boolean = False
        Dim cSFTP As New Sftp
        Try
            If blnLogSFTP Then
                If Not ssFolderExists(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Melviza\") Then ssAddFolder(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Melviza\")
                Dim strLogFile As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & "\Melviza\RebexDown.Log"
                If ssFileExists(strLogFile) Then ssDeleteFile(strLogFile)
                cSFTP.LogWriter = New Rebex.FileLogWriter(strLogFile, Rebex.LogLevel.Info) ' need to set FTP logging on as client cannot get CoreFTP transfers to work
            End If
            cSFTP.Connect(mstrFTPSiteURL, mintFTPPort)
            cSFTP.Login(mstrFTPUsername, mstrFTPPassword)
            cSFTP.ChangeDirectory(strRemoteFolder)
            Dim cListing As Rebex.Net.SftpItemCollection = cSFTP.GetList(".")
            Dim intItems As Integer = cListing.Count
            ' The download runs only when the remote listing has at least one item.
            If intItems > 0 Then
                cSFTP.Download("*", strIncomingFolder, Rebex.IO.TraversalMode.Recursive, Rebex.IO.TransferMethod.Copy, Rebex.IO.ActionOnExistingFiles.OverwriteAll)
            End If
            cSFTP.Disconnect()
            cSFTP.Dispose()
            blnSuccess = True
        Catch erException As Exception
            mstrErrorMessage = erException.Message
        Finally
            cSFTP.Dispose()
        End Try
        Return blnSuccess
    End Function

End Class
