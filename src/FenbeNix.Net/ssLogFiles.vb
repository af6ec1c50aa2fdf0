Imports System.IO

Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Log file writing. Failures to write are swallowed: logging must never stop the caller.
    ''' </summary>
    Public Module ssLogFiles

        Public Sub AddToFileWithTimestamp(ByVal strFile As String, ByVal strText As String)
            AddToFile(strFile, Format(Now, "dd/MM/yyyy HH:mm:ss") & " " & strText)
        End Sub

        Public Sub AddToFile(ByVal strFile As String, ByVal strText As String)
            '-----------------------------------------------------------------------------
            ' Appends a line to the file (created with its folder if needed)
            '-----------------------------------------------------------------------------
            ssFileServices.ssStreamWriteTextFile(strFile, strText & Environment.NewLine, True, True, True, False, "")
        End Sub

        Public Sub WriteToFile(ByVal strFile As String, ByVal strText As String)
            '-----------------------------------------------------------------------------
            ' Replaces the file's contents
            '-----------------------------------------------------------------------------
            ssFileServices.ssStreamWriteTextFile(strFile, strText, True, False, True, False, "")
        End Sub

    End Module

End Namespace
