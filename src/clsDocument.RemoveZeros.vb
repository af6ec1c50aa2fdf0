' Deletes the current document's item rows whose quantity is zero, and records any query failure
' in the shared error message rather than throwing.
Imports System.Data.SqlClient
Imports System.Windows.Forms

Partial Public Class clsDocument

    Public Sub RemoveZeros()
        Dim lstrSQL As String
        Dim lcnnSQL As SqlConnection = New SqlConnection
        Dim lcmdSQL As SqlCommand

        ' Cleared first, so callers can check it after the call.
        mstrErrorMessage = ""
        lcnnSQL.ConnectionString = mdl.ConnectString
        ' Opened outside the Try, so a connection failure reaches the caller uncaught.
        lcnnSQL.Open()

        Try

            lstrSQL = "DELETE FROM DSDBA.DOCUMENT_ITEMS"
            lstrSQL = lstrSQL & " WHERE DOCUMENT_NO = @DocumentNo"
            lstrSQL = lstrSQL & " AND QUANTITY = 0"

            lcmdSQL = New SqlCommand(lstrSQL, lcnnSQL)
            ' Nothing is bound as an empty string, not DBNull.
            lcmdSQL.Parameters.AddWithValue("@DocumentNo", If(mstrDocumentNo, ""))
            lcmdSQL.ExecuteNonQuery()

        Catch ex As Exception
            mstrErrorMessage = "(clsDocument.RemoveZeros) " & ex.Message
            If mdl.TestMode = True Then
                MessageBox.Show(mstrErrorMessage)
            End If
        End Try

        lcmdSQL = Nothing
        lcnnSQL.Close()
    End Sub

End Class
