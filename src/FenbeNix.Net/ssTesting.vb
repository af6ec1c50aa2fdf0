Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Developer switches. Test mode is allowed only when the environment variable
    ''' FENBENIX_TEST_MODE (or FENBENIX_PSEUDO_TEST_MODE) is set to "1", "Y" or "True".
    ''' Both default to off.
    ''' </summary>
    Public Module ssTesting

        Public Const gcTestModeVariable As String = "FENBENIX_TEST_MODE"
        Public Const gcPseudoTestModeVariable As String = "FENBENIX_PSEUDO_TEST_MODE"

        Private Function SwitchIsOn(ByVal strVariable As String) As Boolean
            Dim strValue As String = Environment.GetEnvironmentVariable(strVariable)
            If String.IsNullOrEmpty(strValue) Then Return False
            Select Case strValue.Trim().ToUpper()
                Case "1", "Y", "YES", "TRUE"
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        Public Function AllowTestMode() As Boolean
            Return SwitchIsOn(gcTestModeVariable)
        End Function

        Public Function AllowPseudoTestMode() As Boolean
            Return SwitchIsOn(gcPseudoTestModeVariable)
        End Function

    End Module

End Namespace
