<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgSelectDate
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
        Me.dtpMain = New System.Windows.Forms.DateTimePicker
        Me.SuspendLayout()
        '
        'dtpMain
        '
        Me.dtpMain.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dtpMain.Location = New System.Drawing.Point(15, 50)
        Me.dtpMain.Name = "dtpMain"
        Me.dtpMain.Size = New System.Drawing.Size(200, 20)
        Me.dtpMain.TabIndex = 0
        Me.dtpMain.Value = New Date(2012, 6, 1, 0, 0, 0, 0)
        '
        'dlgSelectDate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(234, 328)
        Me.Controls.Add(Me.dtpMain)
        Me.Name = "dlgSelectDate"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.dtpMain, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dtpMain As System.Windows.Forms.DateTimePicker
End Class
