Imports Microsoft.Win32

Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' HKEY_CURRENT_USER access. Keys are given relative to HKCU\Software (e.g.
    ''' "Melviza\FenbeNix\Posting"); a key already starting with "Software\" is used as is.
    ''' ssGetSetting/ssSaveSetting keep the GetSetting/SaveSetting layout
    ''' (HKCU\Software\VB and VBA Program Settings\app\section).
    ''' </summary>
    Public Module ssRegistryServices

        Private Const mcSettingsRoot As String = "Software\VB and VBA Program Settings"

        Private Function FullKey(ByVal strKey As String) As String
            Dim strWork As String = If(strKey, "").Trim("\"c)
            Do While strWork.Contains("\\")
                strWork = strWork.Replace("\\", "\")
            Loop
            If strWork.StartsWith("Software\", StringComparison.OrdinalIgnoreCase) OrElse
               strWork.Equals("Software", StringComparison.OrdinalIgnoreCase) Then
                Return strWork
            End If
            Return "Software\" & strWork
        End Function

        Public Sub ssCreateKeyInHKCU(ByVal strKey As String)
            '-----------------------------------------------------------------------------
            ' Creates the key (and any missing parents)
            '-----------------------------------------------------------------------------
            Try
                Using rk As RegistryKey = Registry.CurrentUser.CreateSubKey(FullKey(strKey))
                End Using
            Catch ex As Exception
            End Try
        End Sub

        Public Function ssReadKeyInHKCU(ByVal strKey As String,
                                        ByVal strValueName As String,
                                        Optional ByVal strDefault As String = "",
                                        Optional ByVal blnShowErrors As Boolean = False) As String
            '-----------------------------------------------------------------------------
            ' Reads a value as text; strDefault when the key or value is absent
            '-----------------------------------------------------------------------------
            Try
                Using rk As RegistryKey = Registry.CurrentUser.OpenSubKey(FullKey(strKey), False)
                    If rk Is Nothing Then Return strDefault
                    Dim objValue As Object = rk.GetValue(strValueName, Nothing)
                    If objValue Is Nothing Then Return strDefault
                    Return CStr(objValue)
                End Using
            Catch ex As Exception
                If blnShowErrors Then MessageBox.Show("Unable to read registry value " & strValueName & ":" & vbCrLf & ex.Message, "Registry", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                Return strDefault
            End Try
        End Function

        Public Sub ssWriteKeyInHKCU(ByVal strKey As String, ByVal strValueName As String, ByVal objValue As Object)
            '-----------------------------------------------------------------------------
            ' Writes a value as text (Nothing is written as ""); creates the key if needed
            '-----------------------------------------------------------------------------
            Try
                Using rk As RegistryKey = Registry.CurrentUser.CreateSubKey(FullKey(strKey))
                    If objValue Is Nothing OrElse IsDBNull(objValue) Then
                        rk.SetValue(strValueName, "")
                    Else
                        rk.SetValue(strValueName, CStr(objValue))
                    End If
                End Using
            Catch ex As Exception
            End Try
        End Sub

        Public Function ssGetSetting(ByVal strAppName As String,
                                     ByVal strSection As String,
                                     ByVal strKey As String,
                                     Optional ByVal objDefault As Object = "") As String
            '-----------------------------------------------------------------------------
            ' GetSetting style read. The default may be a String, Boolean or number; it is
            ' returned as text ("True"/"False" for Booleans) when nothing is stored.
            '-----------------------------------------------------------------------------
            Dim strDefault As String = ""
            If objDefault IsNot Nothing AndAlso Not IsDBNull(objDefault) Then strDefault = CStr(objDefault)
            Return ssReadKeyInHKCU(mcSettingsRoot & "\" & strAppName & "\" & strSection, strKey, strDefault, False)
        End Function

        Public Sub ssSaveSetting(ByVal strAppName As String,
                                 ByVal strSection As String,
                                 ByVal strKey As String,
                                 ByVal objValue As Object)
            '-----------------------------------------------------------------------------
            ' SaveSetting style write; the value is stored as text
            '-----------------------------------------------------------------------------
            ssWriteKeyInHKCU(mcSettingsRoot & "\" & strAppName & "\" & strSection, strKey, objValue)
        End Sub

    End Module

End Namespace
