<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDocCorrector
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDocCorrector))
        Me.gbDocumentNo = New System.Windows.Forms.GroupBox()
        Me.txtDocNum = New System.Windows.Forms.TextBox()
        Me.lblDocNum = New System.Windows.Forms.Label()
        Me.txtDocType = New System.Windows.Forms.TextBox()
        Me.lblDocType = New System.Windows.Forms.Label()
        Me.gbDocumentNo.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbDocumentNo
        '
        Me.gbDocumentNo.Controls.Add(Me.txtDocNum)
        Me.gbDocumentNo.Controls.Add(Me.lblDocNum)
        Me.gbDocumentNo.Controls.Add(Me.txtDocType)
        Me.gbDocumentNo.Controls.Add(Me.lblDocType)
        Me.gbDocumentNo.Location = New System.Drawing.Point(12, 50)
        Me.gbDocumentNo.Name = "gbDocumentNo"
        Me.gbDocumentNo.Size = New System.Drawing.Size(349, 79)
        Me.gbDocumentNo.TabIndex = 0
        Me.gbDocumentNo.TabStop = False
        Me.gbDocumentNo.Text = "New posted document"
        '
        'txtDocNum
        '
        Me.txtDocNum.Location = New System.Drawing.Point(222, 29)
        Me.txtDocNum.Name = "txtDocNum"
        Me.txtDocNum.Size = New System.Drawing.Size(73, 20)
        Me.txtDocNum.TabIndex = 1
        '
        'lblDocNum
        '
        Me.lblDocNum.AutoSize = True
        Me.lblDocNum.Location = New System.Drawing.Point(151, 32)
        Me.lblDocNum.Name = "lblDocNum"
        Me.lblDocNum.Size = New System.Drawing.Size(65, 13)
        Me.lblDocNum.TabIndex = 0
        Me.lblDocNum.Text = "Doc number"
        '
        'txtDocType
        '
        Me.txtDocType.CharacterCasing = System.Windows.Forms.CharacterCasing.Upper
        Me.txtDocType.Location = New System.Drawing.Point(68, 29)
        Me.txtDocType.Name = "txtDocType"
        Me.txtDocType.Size = New System.Drawing.Size(73, 20)
        Me.txtDocType.TabIndex = 0
        '
        'lblDocType
        '
        Me.lblDocType.AutoSize = True
        Me.lblDocType.Location = New System.Drawing.Point(12, 32)
        Me.lblDocType.Name = "lblDocType"
        Me.lblDocType.Size = New System.Drawing.Size(50, 13)
        Me.lblDocType.TabIndex = 0
        Me.lblDocType.Text = "Doc type"
        '
        'frmDocCorrector
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(372, 191)
        Me.Controls.Add(Me.gbDocumentNo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDocCorrector"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.gbDocumentNo, 0)
        Me.gbDocumentNo.ResumeLayout(False)
        Me.gbDocumentNo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents gbDocumentNo As System.Windows.Forms.GroupBox
    Friend WithEvents txtDocNum As System.Windows.Forms.TextBox
    Friend WithEvents lblDocNum As System.Windows.Forms.Label
    Friend WithEvents txtDocType As System.Windows.Forms.TextBox
    Friend WithEvents lblDocType As System.Windows.Forms.Label
End Class
