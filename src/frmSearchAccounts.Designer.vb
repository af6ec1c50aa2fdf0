<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSearchAccounts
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
        Me.lvwSearch = New System.Windows.Forms.ListView()
        Me.colCode = New System.Windows.Forms.ColumnHeader()
        Me.colDescription = New System.Windows.Forms.ColumnHeader()
        Me.SuspendLayout()
        ' 
        ' lvwSearch
        ' 
        Me.lvwSearch.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwSearch.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colCode, Me.colDescription})
        Me.lvwSearch.FullRowSelect = True
        Me.lvwSearch.HideSelection = False
        Me.lvwSearch.Location = New System.Drawing.Point(12, 55)
        Me.lvwSearch.MultiSelect = False
        Me.lvwSearch.Name = "lvwSearch"
        Me.lvwSearch.ShowGroups = False
        Me.lvwSearch.Size = New System.Drawing.Size(450, 207)
        Me.lvwSearch.TabIndex = 0
        Me.lvwSearch.UseCompatibleStateImageBehavior = False
        Me.lvwSearch.View = System.Windows.Forms.View.Details
        ' 
        ' colCode
        ' 
        Me.colCode.Text = "Code"
        Me.colCode.Width = 120
        ' 
        ' colDescription
        ' 
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 320
        ' 
        ' frmSearchAccounts
        ' 
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 328)
        Me.Controls.Add(Me.lvwSearch)
        Me.Name = "frmSearchAccounts"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.lvwSearch, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lvwSearch As System.Windows.Forms.ListView
    Friend WithEvents colCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
End Class
