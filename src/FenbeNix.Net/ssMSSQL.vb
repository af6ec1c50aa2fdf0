Imports System.Data.SqlClient

Namespace Global.FenbeNix.Net

    Public Module ssMSSQL

        Public Function GetServerVersion(ByVal dl As Global.FenbeNix.Common.clsDatabaseLogon) As String
            '-----------------------------------------------------------------------------
            ' First line of the server's @@VERSION text ("" when it cannot be read)
            '-----------------------------------------------------------------------------
            Dim strVersion As String = ""
            ' A missing logon returns "" straight away, without trying to open a connection.
            If dl Is Nothing Then Return strVersion
            Try
                Using cn As New SqlConnection(dl.ConnectString)
                    cn.Open()
                    Using cm As New SqlCommand("SELECT @@VERSION", cn)
                        Dim objValue As Object = cm.ExecuteScalar()
                        ' ExecuteScalar gives Nothing when no row comes back and DBNull for a NULL
                        ' value, and both leave strVersion as "".
                        If objValue IsNot Nothing AndAlso Not IsDBNull(objValue) Then strVersion = CStr(objValue)
                    End Using
                End Using
            Catch ex As Exception
                ' Any failure to connect or run the query yields "" instead of an exception.
                Return ""
            End Try
            ' The @@VERSION text spans several lines. Splitting on both CR and LF with empty
            ' entries removed means a CRLF pair adds no blank entry, so index 0 is the first real
            ' line.
            Dim strLines() As String = strVersion.Split(New Char() {ChrW(10), ChrW(13)}, StringSplitOptions.RemoveEmptyEntries)
            ' This is reached when the query returned "" or only line breaks.
            If strLines.Length = 0 Then Return ""
            Return strLines(0).Trim()
        End Function

    End Module

End Namespace
