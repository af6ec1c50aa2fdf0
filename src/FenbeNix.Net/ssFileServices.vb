Imports System.IO

Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' File system helpers. Paths may use "\" as on Windows; elsewhere it is read as the
    ''' directory separator.
    ''' </summary>
    Public Module ssFileServices

        ''' <summary>
        ''' The file-system helpers below pass their paths through here first, so "data\in.txt"
        ''' becomes "data/in.txt" where the separator is "/". Nothing becomes "", so callers get an
        ''' empty path rather than an exception from Replace.
        ''' </summary>
        Friend Function ssNativePath(ByVal strPath As String) As String
            '-----------------------------------------------------------------------------
            ' Turns "\" into the local directory separator where that is not "\"
            '-----------------------------------------------------------------------------
            If strPath Is Nothing Then Return ""
            ' Only "\" is rewritten; "/" is left as given.
            If Path.DirectorySeparatorChar <> "\"c Then Return strPath.Replace("\"c, Path.DirectorySeparatorChar)
            Return strPath
        End Function

        Public Function ssFileExists(ByVal strFile As String) As Boolean
            ' Empty or Nothing gives False without touching the disk. A path that names a folder
            ' also gives False, because File.Exists only reports files.
            If String.IsNullOrEmpty(strFile) Then Return False
            Return File.Exists(ssNativePath(strFile))
        End Function

        Public Function ssFolderExists(ByVal strFolder As String) As Boolean
            If String.IsNullOrEmpty(strFolder) Then Return False
            Return Directory.Exists(ssNativePath(strFolder))
        End Function

        Public Function ssDeleteFile(ByVal strFile As String) As Boolean
            Try
                ' A missing file still returns True, so True means the file is gone, not that one
                ' was deleted. Any exception, such as a locked file or no permission, is swallowed
                ' and returned as False.
                If ssFileExists(strFile) Then File.Delete(ssNativePath(strFile))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function ssAddFolder(ByVal strFolder As String) As Boolean
            Try
                ' CreateDirectory also builds missing parent folders and does nothing when the
                ' folder already exists, so both cases return True. A Nothing path arrives as "",
                ' which CreateDirectory rejects, giving False.
                Directory.CreateDirectory(ssNativePath(strFolder))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function ssCreateFile(ByVal strFile As String) As Boolean
            '-----------------------------------------------------------------------------
            ' Creates an empty file (and its folder) unless it exists already
            '-----------------------------------------------------------------------------
            Try
                Dim strNative As String = ssNativePath(strFile)
                ' GetDirectoryName gives "" for a bare name such as "log.txt". The folder step is
                ' then skipped, and the file is created in the current folder.
                Dim strFolder As String = Path.GetDirectoryName(strNative)
                If Not String.IsNullOrEmpty(strFolder) AndAlso Not Directory.Exists(strFolder) Then Directory.CreateDirectory(strFolder)
                If Not File.Exists(strNative) Then
                    ' File.Create returns an open stream, and disposing it at once leaves a
                    ' zero-length file with its handle released. An existing file is never
                    ' truncated.
                    Using fs As FileStream = File.Create(strNative)
                    End Using
                End If
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function ssFileName(ByVal strPath As String, Optional ByVal blnWithExtension As Boolean = True) As String
            '-----------------------------------------------------------------------------
            ' Name part of a path, with or without its extension
            '-----------------------------------------------------------------------------
            If String.IsNullOrEmpty(strPath) Then Return ""
            ' Both "\" and "/" count as separators here, and the path is not converted. With no
            ' separator, intPos is -1, so Substring(0) keeps the whole string.
            Dim intPos As Integer = strPath.LastIndexOfAny(New Char() {"\"c, "/"c})
            Dim strName As String = strPath.Substring(intPos + 1)
            If Not blnWithExtension Then
                Dim intDot As Integer = strName.LastIndexOf("."c)
                ' Testing > 0 rather than >= 0 keeps names that start with a dot whole, so
                ' ".config" stays ".config". Only the last dot counts, so "report.tar.gz" becomes
                ' "report.tar".
                If intDot > 0 Then strName = strName.Substring(0, intDot)
            End If
            Return strName
        End Function

        Public Function ssFilePathFromPathString(ByVal strPath As String) As String
            '-----------------------------------------------------------------------------
            ' Folder part of a path, with its trailing separator ("" when there is none)
            '-----------------------------------------------------------------------------
            If String.IsNullOrEmpty(strPath) Then Return ""
            Dim intPos As Integer = strPath.LastIndexOfAny(New Char() {"\"c, "/"c})
            If intPos < 0 Then Return ""
            ' The separator is kept, so "C:\data\in.txt" gives "C:\data\", and
            ' ssFilePathFromPathString(p) & ssFileName(p) rebuilds p.
            Return strPath.Substring(0, intPos + 1)
        End Function

        Public Function ssGetCurrentFolder() As String
            Return Directory.GetCurrentDirectory()
        End Function

        Public Function ssSetCurrentFolder(ByVal strFolder As String) As Boolean
            Try
                ' Any exception, such as a missing folder, is returned as False.
                Directory.SetCurrentDirectory(ssNativePath(strFolder))
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Function ssLocateFile(ByVal strTitle As String,
                                     ByRef strFileCode As String,
                                     Optional ByVal blnMustExist As Boolean = True,
                                     Optional ByVal strStartPath As String = "",
                                     Optional ByVal strCurrentFile As String = "",
                                     Optional ByVal strFilter As String = "") As String
            '-----------------------------------------------------------------------------
            ' Open-file dialog. Returns the chosen file ("" when cancelled); strFileCode
            ' receives its name part ("" when cancelled).
            '-----------------------------------------------------------------------------
            strFileCode = ""
            ' Using disposes the dialog on every exit, including the Return inside the OK branch.
            Using dlg As New OpenFileDialog
                dlg.Title = strTitle
                dlg.CheckFileExists = blnMustExist
                ' A non-empty filter is used as given and must follow the "Description|pattern"
                ' form. A bad one makes the Filter setter throw, and nothing here catches it.
                dlg.Filter = If(strFilter = "", "All files (*.*)|*.*", strFilter)
                ' The start folder is used only if it exists; otherwise the dialog chooses its own
                ' starting place.
                If strStartPath <> "" AndAlso ssFolderExists(strStartPath) Then dlg.InitialDirectory = ssNativePath(strStartPath)
                ' Only the name part of strCurrentFile is preset, not its folder.
                If strCurrentFile <> "" Then dlg.FileName = ssFileName(strCurrentFile, True)
                If dlg.ShowDialog() = DialogResult.OK Then
                    ' The name keeps its extension, so "C:\data\in.txt" gives "in.txt".
                    strFileCode = ssFileName(dlg.FileName, True)
                    Return dlg.FileName
                End If
            End Using
            Return ""
        End Function

        Public Function ssStreamWriteTextFile(ByVal strFile As String,
                                              ByVal strText As String,
                                              Optional ByVal blnOverwrite As Boolean = True,
                                              Optional ByVal blnAppend As Boolean = False,
                                              Optional ByVal blnCreateFolder As Boolean = True,
                                              Optional ByVal blnShowErrors As Boolean = False,
                                              Optional ByVal strErrorTitle As String = "") As Boolean
            '-----------------------------------------------------------------------------
            ' Writes text to a file: appends when blnAppend, otherwise replaces it when
            ' blnOverwrite (an existing file is left alone when neither is set)
            '-----------------------------------------------------------------------------
            Try
                Dim strNative As String = ssNativePath(strFile)
                If blnCreateFolder Then
                    Dim strFolder As String = Path.GetDirectoryName(strNative)
                    If Not String.IsNullOrEmpty(strFolder) AndAlso Not Directory.Exists(strFolder) Then Directory.CreateDirectory(strFolder)
                End If
                ' With blnAppend set, the file is appended to, or created when missing. With only
                ' blnOverwrite set, its contents are replaced. With neither set, an existing file
                ' returns False and a missing one is created. If blnCreateFolder is False and the
                ' folder is missing, StreamWriter throws and the result is False.
                If File.Exists(strNative) AndAlso Not blnAppend AndAlso Not blnOverwrite Then Return False
                ' This constructor writes UTF-8 without a byte-order mark.
                Using sw As New StreamWriter(strNative, blnAppend)
                    sw.Write(strText)
                End Using
                Return True
            Catch ex As Exception
                ' The message shows the path as the caller gave it, not the converted one. The
                ' result is False whether or not the box is shown.
                If blnShowErrors Then MessageBox.Show("Unable to write " & strFile & ":" & vbCrLf & ex.Message, strErrorTitle, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return False
            End Try
        End Function

    End Module

End Namespace
