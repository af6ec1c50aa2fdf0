<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucAttachmentTree
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim TreeNode1 As System.Windows.Forms.TreeNode = New System.Windows.Forms.TreeNode("Node0")
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucAttachmentTree))
        Me.tvItems = New System.Windows.Forms.TreeView()
        Me.cmsAttachments = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsAttachmentsAddThisAttachment = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsAttachmentsRemoveThisAttachment = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsAttachmentsCollapseAll = New System.Windows.Forms.ToolStripMenuItem()
        Me.ilstTree = New System.Windows.Forms.ImageList(Me.components)
        Me.cmsAttachments.SuspendLayout()
        Me.SuspendLayout()
        '
        'tvItems
        '
        Me.tvItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
        Me.tvItems.ContextMenuStrip = Me.cmsAttachments
        Me.tvItems.FullRowSelect = True
        Me.tvItems.ImageIndex = 0
        Me.tvItems.ImageList = Me.ilstTree
        Me.tvItems.Indent = 19
        Me.tvItems.Location = New System.Drawing.Point(0, 3)
        Me.tvItems.Name = "tvItems"
        TreeNode1.Name = "Node0"
        TreeNode1.Text = "Node0"
        Me.tvItems.Nodes.AddRange(New System.Windows.Forms.TreeNode() {TreeNode1})
        Me.tvItems.SelectedImageIndex = 0
        Me.tvItems.Size = New System.Drawing.Size(425, 274)
        Me.tvItems.TabIndex = 0
        '
        'cmsAttachments
        '
        Me.cmsAttachments.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsAttachmentsAddThisAttachment, Me.cmsAttachmentsRemoveThisAttachment, Me.cmsAttachmentsCollapseAll})
        Me.cmsAttachments.Name = "cmsAttachments"
        Me.cmsAttachments.Size = New System.Drawing.Size(204, 70)
        '
        'cmsAttachmentsAddThisAttachment
        '
        Me.cmsAttachmentsAddThisAttachment.Image = My.Resources.Resources.note_add16
        Me.cmsAttachmentsAddThisAttachment.Name = "cmsAttachmentsAddThisAttachment"
        Me.cmsAttachmentsAddThisAttachment.Size = New System.Drawing.Size(203, 22)
        Me.cmsAttachmentsAddThisAttachment.Text = "Add this attachment"
        '
        'cmsAttachmentsRemoveThisAttachment
        '
        Me.cmsAttachmentsRemoveThisAttachment.Image = My.Resources.Resources.note_delete16
        Me.cmsAttachmentsRemoveThisAttachment.Name = "cmsAttachmentsRemoveThisAttachment"
        Me.cmsAttachmentsRemoveThisAttachment.Size = New System.Drawing.Size(203, 22)
        Me.cmsAttachmentsRemoveThisAttachment.Text = "Remove this attachment"
        '
        'cmsAttachmentsCollapseAll
        '
        Me.cmsAttachmentsCollapseAll.Image = My.Resources.Resources.nav_left_yellow16
        Me.cmsAttachmentsCollapseAll.Name = "cmsAttachmentsCollapseAll"
        Me.cmsAttachmentsCollapseAll.Size = New System.Drawing.Size(203, 22)
        Me.cmsAttachmentsCollapseAll.Text = "Collapse all"
        '
        'ilstTree
        '
        Me.ilstTree.ImageStream = CType(resources.GetObject("ilstTree.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilstTree.TransparentColor = System.Drawing.Color.Transparent
        Me.ilstTree.Images.SetKeyName(0, "folders16.png")
        Me.ilstTree.Images.SetKeyName(1, "folder_closed16.png")
        Me.ilstTree.Images.SetKeyName(2, "folder16.png")
        Me.ilstTree.Images.SetKeyName(3, "document16.png")
        Me.ilstTree.Images.SetKeyName(4, "signal_flag_green16.png")
        Me.ilstTree.Images.SetKeyName(5, "documents16.png")
        Me.ilstTree.Images.SetKeyName(6, "signal_flag_yellow16.png")
        '
        'ucAttachmentTree
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tvItems)
        Me.Name = "ucAttachmentTree"
        Me.Size = New System.Drawing.Size(440, 280)
        Me.cmsAttachments.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tvItems As System.Windows.Forms.TreeView
    Friend WithEvents ilstTree As System.Windows.Forms.ImageList
    Friend WithEvents cmsAttachments As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsAttachmentsAddThisAttachment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsAttachmentsRemoveThisAttachment As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsAttachmentsCollapseAll As System.Windows.Forms.ToolStripMenuItem

End Class
