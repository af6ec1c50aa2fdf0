Namespace Global.FenbeNix.Net

    Public Module ssArrays

        Public Function ssSplitStringOnChar(ByVal strText As String,
                                            ByVal strChar As String,
                                            ByVal intIndex As Integer,
                                            ByVal blnAsSQLInList As Boolean) As String
            '-----------------------------------------------------------------------------
            ' blnAsSQLInList = False: field intIndex of strText split on strChar ("" when
            ' there is no such field).
            ' blnAsSQLInList = True: all fields as an SQL IN list, e.g. "('A','B')".
            '-----------------------------------------------------------------------------
            If strText Is Nothing Then strText = ""
            ' The separator is matched as a whole string and empty fields are kept. For example,
            ' "A,,B" split on "," gives three fields with "" in the middle, and Nothing text gives
            ' one empty field.
            Dim strFields() As String = strText.Split(New String() {strChar}, StringSplitOptions.None)
            If blnAsSQLInList Then
                Dim strQuoted(strFields.Length - 1) As String
                For intI As Integer = 0 To strFields.Length - 1
                    ' Single quotes inside a field are doubled so it stays one SQL string literal:
                    ' O'Neil becomes 'O''Neil'.
                    strQuoted(intI) = "'" & strFields(intI).Replace("'", "''") & "'"
                Next
                Return "(" & String.Join(",", strQuoted) & ")"
            End If
            ' A negative index, or one past the last field, gives "", e.g. index 3 of "A,B".
            If intIndex < 0 OrElse intIndex > strFields.Length - 1 Then Return ""
            Return strFields(intIndex)
        End Function

        Public Function ssConcatenateWithChar(ByVal strArray() As String, ByVal strChar As String) As String
            ' Nothing gives "". Otherwise any Nothing elements join as empty strings.
            If strArray Is Nothing Then Return ""
            Return String.Join(strChar, strArray)
        End Function

    End Module

End Namespace
