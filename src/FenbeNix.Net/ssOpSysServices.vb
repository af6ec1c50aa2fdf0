Imports System.IO

Namespace Global.FenbeNix.Net

    Public Module ssOpSysServices

        ''' <summary>
        ''' Nothing becomes "" and every trailing \ or / is trimmed, then one platform separator is
        ''' added on request. So "C:\Temp\\" becomes "C:\Temp\" with True and "C:\Temp" with False,
        ''' and "" with True becomes just the separator.
        ''' </summary>
        Private Function WithSeparator(ByVal strFolder As String, ByVal blnTrailingSeparator As Boolean) As String
            If strFolder Is Nothing Then strFolder = ""
            strFolder = strFolder.TrimEnd("\"c, "/"c)
            If blnTrailingSeparator Then strFolder &= Path.DirectorySeparatorChar
            Return strFolder
        End Function

        Public Function ssFolderMyDocuments(Optional ByVal blnTrailingSeparator As Boolean = False) As String
            Return WithSeparator(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), blnTrailingSeparator)
        End Function

        ''' <summary>
        ''' Unlike ssFolderMyDocuments, this defaults to a trailing separator, so a file name can be
        ''' appended directly.
        ''' </summary>
        Public Function ssFolderMyLogFiles(Optional ByVal blnTrailingSeparator As Boolean = True) As String
            '-----------------------------------------------------------------------------
            ' The user's log file folder (created if needed)
            '-----------------------------------------------------------------------------
            Dim strFolder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "Melviza", "Logs")
            Try
                ' A failed create is ignored, and the path is returned whether or not the folder
                ' exists.
                If Not Directory.Exists(strFolder) Then Directory.CreateDirectory(strFolder)
            Catch ex As Exception
            End Try
            Return WithSeparator(strFolder, blnTrailingSeparator)
        End Function

        Public Function ssFolderUserTemp() As String
            ' Even if GetTempPath already ends in a separator, WithSeparator trims it and adds it
            ' back, so the result ends in exactly one.
            Return WithSeparator(Path.GetTempPath(), True)
        End Function

        Public Function GetDomainUserName() As String
            '-----------------------------------------------------------------------------
            ' DOMAIN\user of the current Windows user
            '-----------------------------------------------------------------------------
            Dim strDomain As String = ""
            ' If reading the domain name throws, strDomain stays "" and the bare user name is used
            ' below.
            Try
                strDomain = Environment.UserDomainName
            Catch ex As Exception
            End Try
            ' With no domain the result is just the user name, with no leading backslash.
            If String.IsNullOrEmpty(strDomain) Then Return Environment.UserName
            Return strDomain & "\" & Environment.UserName
        End Function

    End Module

End Namespace
