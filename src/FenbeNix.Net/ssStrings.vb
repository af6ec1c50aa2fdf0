Imports System.Security.Cryptography
Imports System.Text

Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' String helpers. The crypto members protect stored data (e.g. passwords) with this
    ''' installation's own key, read from the FENBENIX_ENCRYPTION_KEY environment variable.
    ''' </summary>
    Public Module ssStrings

        ''' <summary>Environment variable holding this installation's data encryption key.</summary>
        Public Const gcEncryptionKeyVariable As String = "FENBENIX_ENCRYPTION_KEY"

        Private Const mcUserCancelled As String = "<<~ssUserCancelled~>>"

        Public Function ssLeftOfChar(ByVal strText As String, ByVal strChar As String) As String
            '-----------------------------------------------------------------------------
            ' Text before the first occurrence of strChar (all of it when absent)
            '-----------------------------------------------------------------------------
            If strText Is Nothing Then Return ""
            If String.IsNullOrEmpty(strChar) Then Return strText
            Dim intPos As Integer = strText.IndexOf(strChar, StringComparison.Ordinal)
            If intPos < 0 Then Return strText
            Return strText.Substring(0, intPos)
        End Function

        Public Function ssRightOfChar(ByVal strText As String, ByVal strChar As String) As String
            '-----------------------------------------------------------------------------
            ' Text after the first occurrence of strChar ("" when absent)
            '-----------------------------------------------------------------------------
            If strText Is Nothing OrElse String.IsNullOrEmpty(strChar) Then Return ""
            Dim intPos As Integer = strText.IndexOf(strChar, StringComparison.Ordinal)
            If intPos < 0 Then Return ""
            Return strText.Substring(intPos + strChar.Length)
        End Function

        Public Function ssBetweenTwoChars(ByVal strText As String, ByVal strChar As String) As String
            '-----------------------------------------------------------------------------
            ' Text between the first and second occurrence of strChar
            ' (to the end when there is no second one, "" when there is no first one)
            '-----------------------------------------------------------------------------
            Dim strRight As String = ssRightOfChar(strText, strChar)
            Return ssLeftOfChar(strRight, strChar)
        End Function

        Public Function ssReverseString(ByVal strText As String) As String
            If strText Is Nothing Then Return ""
            Dim chrArray() As Char = strText.ToCharArray()
            Array.Reverse(chrArray)
            Return New String(chrArray)
        End Function

        Public Function ssSentenceCase(ByVal strText As String,
                                       Optional ByVal blnLowerCaseTheRest As Boolean = True,
                                       Optional ByVal blnCapitaliseEachWord As Boolean = False,
                                       Optional ByVal blnUnderscoresToSpaces As Boolean = False,
                                       Optional ByVal blnTrim As Boolean = False) As String
            '-----------------------------------------------------------------------------
            ' First letter upper case; optionally the rest lower case, every word
            ' capitalised, "_" shown as spaces and the result trimmed
            '-----------------------------------------------------------------------------
            If String.IsNullOrEmpty(strText) Then Return ""
            Dim strWork As String = strText
            If blnUnderscoresToSpaces Then strWork = strWork.Replace("_", " ")
            If blnTrim Then strWork = strWork.Trim()
            If blnLowerCaseTheRest Then strWork = strWork.ToLower()
            Dim chrArray() As Char = strWork.ToCharArray()
            Dim blnStartOfWord As Boolean = True
            Dim blnFirstDone As Boolean = False
            For intI As Integer = 0 To chrArray.Length - 1
                If Char.IsWhiteSpace(chrArray(intI)) Then
                    blnStartOfWord = True
                ElseIf blnStartOfWord Then
                    If Not blnFirstDone OrElse blnCapitaliseEachWord Then
                        chrArray(intI) = Char.ToUpper(chrArray(intI))
                    End If
                    blnFirstDone = True
                    blnStartOfWord = False
                End If
            Next
            Return New String(chrArray)
        End Function

        Public Function ssStartsWithVowel(ByVal strText As String) As Boolean
            If String.IsNullOrEmpty(strText) Then Return False
            Return "AEIOU".IndexOf(Char.ToUpper(strText.TrimStart()(0))) >= 0
        End Function

        Public Function ssUserCancelledString() As String
            '-----------------------------------------------------------------------------
            ' Sentinel that stands for "the user cancelled"; never a real value
            '-----------------------------------------------------------------------------
            Return mcUserCancelled
        End Function

        Public Function ssIsInStringArray(ByVal strFind As String, ByVal strArray() As String) As Boolean
            If strArray Is Nothing Then Return False
            For Each strItem As String In strArray
                If strItem = strFind Then Return True
            Next
            Return False
        End Function

        Public Function ssStackTraceLastEntry(ByVal strStackTrace As String) As String
            '-----------------------------------------------------------------------------
            ' Last non-blank line of a stack trace
            '-----------------------------------------------------------------------------
            If String.IsNullOrEmpty(strStackTrace) Then Return ""
            Dim strLines() As String = strStackTrace.Split(New String() {vbCrLf, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            For intI As Integer = strLines.Length - 1 To 0 Step -1
                If strLines(intI).Trim() <> "" Then Return strLines(intI).Trim()
            Next
            Return ""
        End Function

        Public Function ssStringMeetsDatabaseFieldCriteria(ByVal strValue As String,
                                                           ByVal strCriteria As String,
                                                           ByVal strDelimiter As String,
                                                           ByVal blnValueWithoutWildcards As Boolean) As Boolean
            '-----------------------------------------------------------------------------
            ' True when strValue matches one entry of strCriteria (a list split on
            ' strDelimiter, or one entry when strDelimiter is ""). When blnValueWithoutWildcards
            ' (the value is a plain code) the entries may hold the wildcards "?" (one
            ' character) and "*" (any run); otherwise they are compared as they stand.
            ' A blank criteria matches anything. Comparison ignores case.
            '-----------------------------------------------------------------------------
            If strValue Is Nothing Then strValue = ""
            If strCriteria Is Nothing OrElse strCriteria.Trim() = "" Then Return True
            Dim strEntries() As String
            If String.IsNullOrEmpty(strDelimiter) Then
                strEntries = New String() {strCriteria}
            Else
                strEntries = strCriteria.Split(New String() {strDelimiter}, StringSplitOptions.None)
            End If
            Dim strTest As String = strValue.Trim().ToUpper()
            For Each strEntry As String In strEntries
                Dim strPattern As String = strEntry.Trim().ToUpper()
                If Not blnValueWithoutWildcards Then
                    If strTest = strPattern Then Return True
                Else
                    Dim sb As New StringBuilder
                    For Each chr As Char In strPattern
                        Select Case chr
                            Case "?"c, "*"c
                                sb.Append(chr)
                            Case "["c, "#"c
                                sb.Append("[").Append(chr).Append("]")
                            Case Else
                                sb.Append(chr)
                        End Select
                    Next
                    If strTest Like sb.ToString() Then Return True
                End If
            Next
            Return False
        End Function

        Public Function ssEncryptionKey() As String
            '-----------------------------------------------------------------------------
            ' This installation's data encryption key ("" when not configured)
            '-----------------------------------------------------------------------------
            Dim strKey As String = Environment.GetEnvironmentVariable(gcEncryptionKeyVariable)
            If strKey Is Nothing Then Return ""
            Return strKey
        End Function

        Public Function ssNetEncrypt(ByVal strText As String, ByVal strKey As String) As String
            '-----------------------------------------------------------------------------
            ' AES encryption of strText with a key derived from strKey; Base64 result
            ' (random IV in front). "" when there is nothing to encrypt or no key.
            '-----------------------------------------------------------------------------
            If String.IsNullOrEmpty(strText) OrElse String.IsNullOrEmpty(strKey) Then Return ""
            Using aes As Aes = Aes.Create()
                aes.Key = DeriveKey(strKey)
                aes.GenerateIV()
                Using enc As ICryptoTransform = aes.CreateEncryptor()
                    Dim bytPlain() As Byte = Encoding.UTF8.GetBytes(strText)
                    Dim bytCipher() As Byte = enc.TransformFinalBlock(bytPlain, 0, bytPlain.Length)
                    Dim bytAll(aes.IV.Length + bytCipher.Length - 1) As Byte
                    Buffer.BlockCopy(aes.IV, 0, bytAll, 0, aes.IV.Length)
                    Buffer.BlockCopy(bytCipher, 0, bytAll, aes.IV.Length, bytCipher.Length)
                    Return Convert.ToBase64String(bytAll)
                End Using
            End Using
        End Function

        Public Function ssNetDecrypt(ByVal strText As String, ByVal strKey As String) As String
            '-----------------------------------------------------------------------------
            ' Reverse of ssNetEncrypt. "" when the text cannot be decrypted with strKey.
            '-----------------------------------------------------------------------------
            If String.IsNullOrEmpty(strText) OrElse String.IsNullOrEmpty(strKey) Then Return ""
            Try
                Dim bytAll() As Byte = Convert.FromBase64String(strText)
                Using aes As Aes = Aes.Create()
                    Dim intIV As Integer = aes.BlockSize \ 8
                    If bytAll.Length <= intIV Then Return ""
                    Dim bytIV(intIV - 1) As Byte
                    Buffer.BlockCopy(bytAll, 0, bytIV, 0, intIV)
                    aes.Key = DeriveKey(strKey)
                    aes.IV = bytIV
                    Using dec As ICryptoTransform = aes.CreateDecryptor()
                        Dim bytPlain() As Byte = dec.TransformFinalBlock(bytAll, intIV, bytAll.Length - intIV)
                        Return Encoding.UTF8.GetString(bytPlain)
                    End Using
                End Using
            Catch ex As Exception
                Return ""
            End Try
        End Function

        Public Function ssDecrypt(ByVal objValue As Object) As String
            '-----------------------------------------------------------------------------
            ' Decrypts a stored value (e.g. a database field) with this installation's key.
            ' Nothing/DBNull or an undecryptable value give "".
            '-----------------------------------------------------------------------------
            If objValue Is Nothing OrElse IsDBNull(objValue) Then Return ""
            Return ssNetDecrypt(CStr(objValue), ssEncryptionKey())
        End Function

        Private Function DeriveKey(ByVal strKey As String) As Byte()
            Using sha As SHA256 = SHA256.Create()
                Return sha.ComputeHash(Encoding.UTF8.GetBytes(strKey))
            End Using
        End Function

    End Module

End Namespace
