' Stand-in for Rebex.Net.Sftp and Rebex.Net.SftpItemCollection (not the real product): only the
' members that FenbeNix.Common's clsSFTP calls. The work is handed on to SSH.NET's SftpClient.
Imports System.Collections.Generic
Imports System.IO
Imports Renci.SshNet
Imports Renci.SshNet.Sftp

Namespace Rebex.Net

    ''' <summary>
    ''' One entry of a remote folder listing.
    ''' </summary>
    Public Class SftpItem

        Friend Sub New(ByVal file As ISftpFile)
            Name = file.Name
            IsDirectory = file.IsDirectory
            IsFile = file.IsRegularFile
            Length = file.Length
        End Sub

        Public ReadOnly Property Name As String
        Public ReadOnly Property IsDirectory As Boolean
        Public ReadOnly Property IsFile As Boolean
        Public ReadOnly Property Length As Long

    End Class

    ''' <summary>
    ''' A remote folder listing, without the "." and ".." entries.
    ''' </summary>
    Public Class SftpItemCollection
        Implements IEnumerable(Of SftpItem)

        Private ReadOnly mlstItems As New List(Of SftpItem)

        Friend Sub Add(ByVal item As SftpItem)
            mlstItems.Add(item)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return mlstItems.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As SftpItem
            Get
                Return mlstItems(index)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of SftpItem) Implements IEnumerable(Of SftpItem).GetEnumerator
            Return mlstItems.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mlstItems.GetEnumerator()
        End Function

    End Class

    ''' <summary>
    ''' An SFTP session: Connect names the server, Login opens the session with a user name and
    ''' password, then folder and transfer calls work on the server until Disconnect.
    ''' </summary>
    Public Class Sftp
        Implements IDisposable

        Private mstrHost As String
        Private mintPort As Integer = 22
        Private mclsClient As SftpClient

        Public Property LogWriter As Global.Rebex.FileLogWriter

        ''' <summary>
        ''' Connect here only records the server name and port and opens nothing, so an unreachable
        ''' server or a bad host name first fails in Login. In Rebex, Connect itself opens the
        ''' connection and fails there.
        ''' </summary>
        Public Sub Connect(ByVal serverName As String, ByVal serverPort As Integer)
            If String.IsNullOrEmpty(serverName) Then Throw New ArgumentException("No server name given.", NameOf(serverName))
            mstrHost = serverName
            If serverPort > 0 Then mintPort = serverPort
            Log("Connecting to " & mstrHost & ":" & mintPort & ".")
        End Sub

        Public Sub Login(ByVal userName As String, ByVal password As String)
            If mstrHost Is Nothing Then Throw New InvalidOperationException("Not connected.")
            mclsClient = New SftpClient(mstrHost, mintPort, userName, If(password, ""))
            mclsClient.Connect()
            Log("Logged in as " & userName & ".")
        End Sub

        Public Sub ChangeDirectory(ByVal remotePath As String)
            ' An empty path leaves the session in its current folder.
            If String.IsNullOrEmpty(remotePath) Then Return
            Client.ChangeDirectory(remotePath)
            Log("Current folder is " & Client.WorkingDirectory & ".")
        End Sub

        ''' <summary>
        ''' Uploads a local file to a remote file path, replacing any file there. Returns the bytes sent.
        ''' </summary>
        Public Function PutFile(ByVal localPath As String, ByVal remotePath As String) As Long
            Using fs As FileStream = File.OpenRead(localPath)
                Client.UploadFile(fs, remotePath, True)
                Log("Uploaded " & localPath & " to " & remotePath & " (" & fs.Length & " bytes).")
                Return fs.Length
            End Using
        End Function

        Public Function GetList(ByVal remotePath As String) As SftpItemCollection
            Dim colItems As New SftpItemCollection
            For Each sf As ISftpFile In Client.ListDirectory(If(String.IsNullOrEmpty(remotePath), ".", remotePath))
                If sf.Name <> "." AndAlso sf.Name <> ".." Then colItems.Add(New SftpItem(sf))
            Next
            Log("Listed " & remotePath & ": " & colItems.Count & " items.")
            Return colItems
        End Function

        ''' <summary>
        ''' Downloads the remote items matching remotePath ("folder/mask", mask with * and ?) into
        ''' localDirectoryPath. Recursive traversal takes matching folders with all they hold.
        ''' </summary>
        Public Sub Download(ByVal remotePath As String, ByVal localDirectoryPath As String, _
                            ByVal traversalMode As Global.Rebex.IO.TraversalMode, _
                            ByVal transferMethod As Global.Rebex.IO.TransferMethod, _
                            ByVal actionOnExistingFiles As Global.Rebex.IO.ActionOnExistingFiles)
            Dim strFolder As String = "."
            Dim strMask As String = remotePath
            Dim intSlash As Integer = remotePath.LastIndexOf("/"c)
            If intSlash >= 0 Then
                strFolder = If(intSlash = 0, "/", remotePath.Substring(0, intSlash))
                strMask = remotePath.Substring(intSlash + 1)
            End If
            If strMask = "" Then strMask = "*"
            Directory.CreateDirectory(localDirectoryPath)
            DownloadFolder(strFolder, strMask, localDirectoryPath, traversalMode, transferMethod, actionOnExistingFiles)
        End Sub

        Private Sub DownloadFolder(ByVal strFolder As String, ByVal strMask As String, ByVal strLocal As String, _
                                   ByVal enTraversal As Global.Rebex.IO.TraversalMode, _
                                   ByVal enMethod As Global.Rebex.IO.TransferMethod, _
                                   ByVal enAction As Global.Rebex.IO.ActionOnExistingFiles)
            For Each sf As ISftpFile In Client.ListDirectory(strFolder)
                If sf.Name = "." OrElse sf.Name = ".." Then Continue For
                If Not (sf.Name Like strMask) Then Continue For
                Dim strTarget As String = Path.Combine(strLocal, sf.Name)
                If sf.IsDirectory Then
                    ' Only Recursive descends into matching folders. MatchFilesDeep here looks
                    ' only in the given folder, whereas Rebex also searches its subfolders for
                    ' files that match the mask.
                    If enTraversal = Global.Rebex.IO.TraversalMode.Recursive Then
                        Directory.CreateDirectory(strTarget)
                        DownloadFolder(sf.FullName, "*", strTarget, enTraversal, enMethod, enAction)
                        If enMethod = Global.Rebex.IO.TransferMethod.Move Then Client.DeleteDirectory(sf.FullName)
                    End If
                ElseIf sf.IsRegularFile Then
                    If File.Exists(strTarget) Then
                        Select Case enAction
                            Case Global.Rebex.IO.ActionOnExistingFiles.SkipAll
                                Continue For
                            Case Global.Rebex.IO.ActionOnExistingFiles.ThrowException
                                Throw New IOException("Local file " & strTarget & " already exists.")
                            Case Global.Rebex.IO.ActionOnExistingFiles.OverwriteOlder
                                If File.GetLastWriteTimeUtc(strTarget) >= sf.LastWriteTimeUtc Then Continue For
                        End Select
                    End If
                    Using fs As FileStream = File.Create(strTarget)
                        Client.DownloadFile(sf.FullName, fs)
                    End Using
                    Log("Downloaded " & sf.FullName & " to " & strTarget & ".")
                    If enMethod = Global.Rebex.IO.TransferMethod.Move Then Client.DeleteFile(sf.FullName)
                End If
            Next
        End Sub

        Public Sub Disconnect()
            If mclsClient IsNot Nothing AndAlso mclsClient.IsConnected Then mclsClient.Disconnect()
            Log("Disconnected.")
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If mclsClient IsNot Nothing Then
                mclsClient.Dispose()
                mclsClient = Nothing
            End If
        End Sub

        Private ReadOnly Property Client As SftpClient
            Get
                If mclsClient Is Nothing OrElse Not mclsClient.IsConnected Then Throw New InvalidOperationException("Not logged in.")
                Return mclsClient
            End Get
        End Property

        Private Sub Log(ByVal strMessage As String)
            If LogWriter IsNot Nothing Then LogWriter.Write(Global.Rebex.LogLevel.Info, "SFTP", strMessage)
        End Sub

    End Class

End Namespace
