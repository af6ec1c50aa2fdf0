Public Class frmError

    ''' <summary>
    ''' Load runs inside ShowDialog, so FormCaption must already be set.
    ''' </summary>
    Private Sub frmError_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        
        'Fill the form's caption with an appropriate message
        Me.Text = Me.FormCaption
        
    End Sub


End Class
