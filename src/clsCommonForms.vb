''' <summary>
''' Shared helpers that set up and show the library's common dialogs and hand back what the user
''' chose. This part holds the search/pick lists; other parts add the other dialogs.
''' </summary>
Partial Public Class clsCommonForms

    ''' <summary>
    ''' Shows frmSearchListDouble over strQuery (two columns: code then description) or over
    ''' dtSupplied when that is not Nothing, and returns the chosen row, or Nothing when the user
    ''' cancels. blnSearchCode starts the search on the code column, strFilter is put in the search
    ''' box, and blnCentreScreen centres the dialog on the screen instead of on its owner.
    ''' </summary>
    Public Shared Function ShowSearchListDoubleForm(ByVal dl As clsDatabaseLogon, _
                                                    ByVal strCaption As String, _
                                                    ByVal strComment As String, _
                                                    ByVal strHeadings() As String, _
                                                    ByVal strQuery As String, _
                                                    ByVal blnSearchCode As Boolean, _
                                                    ByVal strFilter As String, _
                                                    ByVal blnCentreScreen As Boolean, _
                                                    ByVal dtSupplied As DataTable) As clsSearchResult

        Dim sr As clsSearchResult = Nothing

        Using frm As New frmSearchListDouble
            frm.DatabaseLogon = dl
            frm.FormCaption = strCaption
            frm.FormComment = strComment
            frm.ColumnHeadings = strHeadings
            frm.QueryString = strQuery
            frm.SearchCode = blnSearchCode
            frm.Filter = strFilter
            frm.SuppliedData = dtSupplied
            If blnCentreScreen Then
                frm.StartPosition = FormStartPosition.CenterScreen
            End If

            If frm.ShowDialog() = DialogResult.OK Then
                sr = frm.SearchResult
            End If
        End Using

        Return sr

    End Function

    ''' <summary>
    ''' Shows frmSearchListSingle over the given strings and returns the one chosen, or "" when the
    ''' user cancels.
    ''' </summary>
    Public Shared Function ShowSearchListSingleForm(ByVal strCaption As String, _
                                                    ByVal strComment As String, _
                                                    ByVal strHeadings() As String, _
                                                    ByVal strItems() As String) As String

        Dim strReturn As String = ""

        Using frm As New frmSearchListSingle
            frm.FormCaption = strCaption
            frm.FormComment = strComment
            frm.ColumnHeadings = strHeadings
            frm.SuppliedItems = strItems

            If frm.ShowDialog() = DialogResult.OK Then
                strReturn = frm.SearchResult
            End If
        End Using

        Return strReturn

    End Function

End Class
