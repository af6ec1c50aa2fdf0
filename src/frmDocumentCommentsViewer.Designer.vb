<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDocumentCommentsViewer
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
        Me.dgvComments = New System.Windows.Forms.DataGridView()
        Me.colType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colDate = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colUser = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.colComments = New System.Windows.Forms.DataGridViewTextBoxColumn()
        CType(Me.dgvComments, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'dgvComments
        '
        Me.dgvComments.AllowUserToAddRows = False
        Me.dgvComments.AllowUserToDeleteRows = False
        Me.dgvComments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvComments.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvComments.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.colType, Me.colDate, Me.colUser, Me.colComments})
        Me.dgvComments.Location = New System.Drawing.Point(12, 60)
        Me.dgvComments.Name = "dgvComments"
        Me.dgvComments.ReadOnly = True
        Me.dgvComments.RowHeadersVisible = False
        Me.dgvComments.Size = New System.Drawing.Size(600, 260)
        Me.dgvComments.TabIndex = 1
        '
        'colType
        '
        Me.colType.HeaderText = "Type"
        Me.colType.Name = "colType"
        Me.colType.ReadOnly = True
        Me.colType.Width = 110
        '
        'colDate
        '
        Me.colDate.HeaderText = "Date"
        Me.colDate.Name = "colDate"
        Me.colDate.ReadOnly = True
        Me.colDate.Width = 110
        '
        'colUser
        '
        Me.colUser.HeaderText = "User"
        Me.colUser.Name = "colUser"
        Me.colUser.ReadOnly = True
        Me.colUser.Width = 80
        '
        'colComments
        '
        Me.colComments.AutoSizeMode = System.Windows.Forms.DataGridViewAutoSizeColumnMode.Fill
        Me.colComments.HeaderText = "Comments"
        Me.colComments.Name = "colComments"
        Me.colComments.ReadOnly = True
        '
        'frmDocumentCommentsViewer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(624, 380)
        Me.Controls.Add(Me.dgvComments)
        Me.Name = "frmDocumentCommentsViewer"
        Me.Text = "Comments"
        Me.Controls.SetChildIndex(Me.dgvComments, 0)
        CType(Me.dgvComments, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents dgvComments As System.Windows.Forms.DataGridView
    Friend WithEvents colType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colDate As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colUser As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents colComments As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
