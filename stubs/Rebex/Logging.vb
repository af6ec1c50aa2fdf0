' Stand-in for Rebex's logging types (Rebex.LogLevel, Rebex.FileLogWriter), not the real product:
' only what FenbeNix.Common's clsSFTP uses. The log is a plain text file of timed lines.
Imports System.IO

Namespace Rebex

    Public Enum LogLevel
        Verbose = 0
        Debug = 10000
        Info = 20000
        [Error] = 30000
        Off = 100000
    End Enum

    ''' <summary>
    ''' Appends log lines at or above Level to a file.
    ''' </summary>
    Public Class FileLogWriter

        Private ReadOnly mstrPath As String
        Private ReadOnly menLevel As LogLevel

        Public Sub New(ByVal path As String, ByVal level As LogLevel)
            mstrPath = path
            menLevel = level
            ' Rebex opens the file at once, so a bad path fails here rather than on first use.
            File.AppendAllText(mstrPath, "")
        End Sub

        Public ReadOnly Property Level As LogLevel
            Get
                Return menLevel
            End Get
        End Property

        Friend Sub Write(ByVal level As LogLevel, ByVal area As String, ByVal message As String)
            If level < menLevel Then Return
            File.AppendAllText(mstrPath, Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " " & level.ToString() & " " & area & ": " & message & Environment.NewLine)
        End Sub

    End Class

End Namespace
