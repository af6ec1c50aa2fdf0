<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmChooseOption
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmChooseOption))
        Me.gbChoose = New System.Windows.Forms.GroupBox()
        Me.rbChoice2 = New System.Windows.Forms.RadioButton()
        Me.rbChoice1 = New System.Windows.Forms.RadioButton()
        Me.gbChoose.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbChoose
        '
        Me.gbChoose.Controls.Add(Me.rbChoice2)
        Me.gbChoose.Controls.Add(Me.rbChoice1)
        Me.gbChoose.Location = New System.Drawing.Point(12, 50)
        Me.gbChoose.Name = "gbChoose"
        Me.gbChoose.Size = New System.Drawing.Size(341, 58)
        Me.gbChoose.TabIndex = 0
        Me.gbChoose.TabStop = False
        Me.gbChoose.Text = "Choose one of the following options"
        '
        'rbChoice2
        '
        Me.rbChoice2.AutoSize = True
        Me.rbChoice2.Location = New System.Drawing.Point(174, 20)
        Me.rbChoice2.Name = "rbChoice2"
        Me.rbChoice2.Size = New System.Drawing.Size(64, 17)
        Me.rbChoice2.TabIndex = 1
        Me.rbChoice2.TabStop = True
        Me.rbChoice2.Text = "Choice2"
        Me.rbChoice2.UseVisualStyleBackColor = True
        '
        'rbChoice1
        '
        Me.rbChoice1.AutoSize = True
        Me.rbChoice1.Location = New System.Drawing.Point(12, 20)
        Me.rbChoice1.Name = "rbChoice1"
        Me.rbChoice1.Size = New System.Drawing.Size(64, 17)
        Me.rbChoice1.TabIndex = 0
        Me.rbChoice1.TabStop = True
        Me.rbChoice1.Text = "Choice1"
        Me.rbChoice1.UseVisualStyleBackColor = True
        '
        'frmChooseOption
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(365, 172)
        Me.Controls.Add(Me.gbChoose)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmChooseOption"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.gbChoose, 0)
        Me.gbChoose.ResumeLayout(False)
        Me.gbChoose.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbChoose As System.Windows.Forms.GroupBox
    Friend WithEvents rbChoice2 As System.Windows.Forms.RadioButton
    Friend WithEvents rbChoice1 As System.Windows.Forms.RadioButton
End Class
