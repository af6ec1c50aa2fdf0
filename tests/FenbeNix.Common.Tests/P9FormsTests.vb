' P9: the library's dialogs and user controls, opened as a calling program opens them (jobs J126-J166).

Public Class P9FormsTests

    <Fact>
    Public Sub J134_MessagePreview_ShowsSubjectAndBodyReadOnly()
        Using frm As New frmMessagePreview
            frm.Subject = "P9 subject"
            frm.Body = "P9 body"
            ShowDialogWith(frm,
                Sub(f)
                    Assert.Equal("P9 subject", Ctl(Of TextBox)(f, "txtSubject").Text)
                    Assert.True(Ctl(Of TextBox)(f, "txtBody").ReadOnly)
                End Sub)
        End Using
    End Sub

End Class
