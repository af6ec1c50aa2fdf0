<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmSearchAndNext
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
        Me.txtFind = New System.Windows.Forms.TextBox()
        Me.lblHint = New System.Windows.Forms.Label()
        Me.btnFind = New System.Windows.Forms.Button()
        Me.btnFindNext = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'txtFind
        '
        Me.txtFind.Location = New System.Drawing.Point(10, 48)
        Me.txtFind.Name = "txtFind"
        Me.txtFind.Size = New System.Drawing.Size(300, 20)
        Me.txtFind.TabIndex = 0
        '
        'lblHint
        '
        Me.lblHint.Location = New System.Drawing.Point(12, 9)
        Me.lblHint.Name = "lblHint"
        Me.lblHint.Size = New System.Drawing.Size(298, 34)
        Me.lblHint.TabIndex = 30
        Me.lblHint.Text = "Hint"
        '
        'btnFind
        '
        Me.btnFind.Location = New System.Drawing.Point(326, 12)
        Me.btnFind.Name = "btnFind"
        Me.btnFind.Size = New System.Drawing.Size(75, 23)
        Me.btnFind.TabIndex = 1
        Me.btnFind.Text = "Find"
        Me.btnFind.UseVisualStyleBackColor = True
        '
        'btnFindNext
        '
        Me.btnFindNext.Location = New System.Drawing.Point(326, 45)
        Me.btnFindNext.Name = "btnFindNext"
        Me.btnFindNext.Size = New System.Drawing.Size(75, 23)
        Me.btnFindNext.TabIndex = 2
        Me.btnFindNext.Text = "Find First"
        Me.btnFindNext.UseVisualStyleBackColor = True
        '
        'frmSearchAndNext
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(413, 130)
        Me.Controls.Add(Me.btnFindNext)
        Me.Controls.Add(Me.btnFind)
        Me.Controls.Add(Me.lblHint)
        Me.Controls.Add(Me.txtFind)
        Me.Name = "frmSearchAndNext"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.txtFind, 0)
        Me.Controls.SetChildIndex(Me.lblHint, 0)
        Me.Controls.SetChildIndex(Me.btnFind, 0)
        Me.Controls.SetChildIndex(Me.btnFindNext, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents txtFind As System.Windows.Forms.TextBox
    Friend WithEvents lblHint As System.Windows.Forms.Label
    Friend WithEvents btnFind As System.Windows.Forms.Button
    Friend WithEvents btnFindNext As System.Windows.Forms.Button
End Class
