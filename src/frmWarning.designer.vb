<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmWarning
    Inherits FenbeNix.Net.frmMasterDialog

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblWarning = New System.Windows.Forms.Label
        Me.chkDontShowAgain = New System.Windows.Forms.CheckBox
        Me.SuspendLayout()
        '
        'lblWarning
        '
        Me.lblWarning.Location = New System.Drawing.Point(12, 50)
        Me.lblWarning.Name = "lblWarning"
        Me.lblWarning.Size = New System.Drawing.Size(450, 180)
        Me.lblWarning.TabIndex = 26
        Me.lblWarning.Text = "Label1"
        '
        'chkDontShowAgain
        '
        Me.chkDontShowAgain.AutoSize = True
        Me.chkDontShowAgain.Location = New System.Drawing.Point(283, 245)
        Me.chkDontShowAgain.Name = "chkDontShowAgain"
        Me.chkDontShowAgain.Size = New System.Drawing.Size(172, 17)
        Me.chkDontShowAgain.TabIndex = 27
        Me.chkDontShowAgain.Text = "Don't show this message again"
        Me.chkDontShowAgain.UseVisualStyleBackColor = True
        '
        'frmWarning
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 328)
        Me.Controls.Add(Me.lblWarning)
        Me.Controls.Add(Me.chkDontShowAgain)
        Me.Name = "frmWarning"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.chkDontShowAgain, 0)
        Me.Controls.SetChildIndex(Me.lblWarning, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblWarning As System.Windows.Forms.Label
    Friend WithEvents chkDontShowAgain As System.Windows.Forms.CheckBox
End Class
