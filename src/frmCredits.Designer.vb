<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCredits
    Inherits FenbeNix.Net.frmMasterMessage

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmCredits))
        Me.lblCredits1 = New System.Windows.Forms.Label()
        Me.lblCredits2 = New System.Windows.Forms.Label()
        Me.lblLine2 = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'lblAppName
        '
        Me.lblAppName.Size = New System.Drawing.Size(0, 16)
        Me.lblAppName.Text = ""
        '
        'lblAppBuild
        '
        Me.lblAppBuild.Size = New System.Drawing.Size(0, 13)
        Me.lblAppBuild.Text = ""
        '
        'lblCredits1
        '
        Me.lblCredits1.AutoSize = True
        Me.lblCredits1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCredits1.Location = New System.Drawing.Point(6, 50)
        Me.lblCredits1.Name = "lblCredits1"
        Me.lblCredits1.Size = New System.Drawing.Size(66, 13)
        Me.lblCredits1.TabIndex = 34
        Me.lblCredits1.Text = "lblCredits1"
        '
        'lblCredits2
        '
        Me.lblCredits2.AutoSize = True
        Me.lblCredits2.Location = New System.Drawing.Point(6, 90)
        Me.lblCredits2.Name = "lblCredits2"
        Me.lblCredits2.Size = New System.Drawing.Size(55, 13)
        Me.lblCredits2.TabIndex = 35
        Me.lblCredits2.Text = "lblCredits2"
        '
        'lblLine2
        '
        Me.lblLine2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblLine2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblLine2.Location = New System.Drawing.Point(12, 122)
        Me.lblLine2.Name = "lblLine2"
        Me.lblLine2.Size = New System.Drawing.Size(334, 2)
        Me.lblLine2.TabIndex = 36
        Me.lblLine2.Text = "line"
        '
        'frmCredits
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(634, 368)
        Me.Controls.Add(Me.lblLine2)
        Me.Controls.Add(Me.lblCredits2)
        Me.Controls.Add(Me.lblCredits1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmCredits"
        Me.Controls.SetChildIndex(Me.lblAppBuild, 0)
        Me.Controls.SetChildIndex(Me.lblAppName, 0)
        Me.Controls.SetChildIndex(Me.lblCredits1, 0)
        Me.Controls.SetChildIndex(Me.lblCredits2, 0)
        Me.Controls.SetChildIndex(Me.lblLine2, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblCredits1 As System.Windows.Forms.Label
    Friend WithEvents lblCredits2 As System.Windows.Forms.Label
    Friend WithEvents lblLine2 As System.Windows.Forms.Label
End Class
