<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectHierarchicalKLK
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectHierarchicalKLK))
        Me.tvKeyListKeys = New System.Windows.Forms.TreeView
        Me.ilstTree = New System.Windows.Forms.ImageList(Me.components)
        Me.SuspendLayout()
        '
        'tvKeyListKeys
        '
        Me.tvKeyListKeys.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tvKeyListKeys.BackColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer), CType(CType(255, Byte), Integer))
        Me.tvKeyListKeys.ForeColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.tvKeyListKeys.ImageIndex = 0
        Me.tvKeyListKeys.ImageList = Me.ilstTree
        Me.tvKeyListKeys.Location = New System.Drawing.Point(12, 50)
        Me.tvKeyListKeys.Name = "tvKeyListKeys"
        Me.tvKeyListKeys.SelectedImageIndex = 0
        Me.tvKeyListKeys.Size = New System.Drawing.Size(290, 296)
        Me.tvKeyListKeys.TabIndex = 29
        '
        'ilstTree
        '
        Me.ilstTree.ImageStream = CType(resources.GetObject("ilstTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilstTree.TransparentColor = System.Drawing.Color.Transparent
        Me.ilstTree.Images.SetKeyName(0, "folders.png")
        Me.ilstTree.Images.SetKeyName(1, "folder_closed.png")
        Me.ilstTree.Images.SetKeyName(2, "folder.png")
        Me.ilstTree.Images.SetKeyName(3, "signal_flag_yellow16.png")
        Me.ilstTree.Images.SetKeyName(4, "signal_flag_green16.png")
        '
        'frmSelectHierarchicalKLK
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(314, 408)
        Me.Controls.Add(Me.tvKeyListKeys)
        Me.Name = "frmSelectHierarchicalKLK"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.tvKeyListKeys, 0)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tvKeyListKeys As System.Windows.Forms.TreeView
    Friend WithEvents ilstTree As System.Windows.Forms.ImageList
End Class
