<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmSelectDocument
    Inherits FenbeNix.Net.frmMasterWorkForm

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmSelectDocument))
        Me.lvwDocuments = New System.Windows.Forms.ListView()
        Me.colDocumentNo = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDocumentDate = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colAccount = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colStatus = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colExtraField1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colExtraField2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmsDocuments = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsDocumentsViewComments = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsDocumentsViewSeparateComments = New System.Windows.Forms.ToolStripMenuItem()
        Me.lvwItems = New System.Windows.Forms.ListView()
        Me.colItemID = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colRIS = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colDescription = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colQuantity = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.colUoM = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.cmsItems = New System.Windows.Forms.ContextMenuStrip(Me.components)
        Me.cmsItemsComments = New System.Windows.Forms.ToolStripMenuItem()
        Me.cmsDocuments.SuspendLayout()
        Me.cmsItems.SuspendLayout()
        Me.SuspendLayout()
        '
        'lvwDocuments
        '
        Me.lvwDocuments.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwDocuments.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colDocumentNo, Me.colDocumentDate, Me.colAccount, Me.colStatus, Me.colExtraField1, Me.colExtraField2})
        Me.lvwDocuments.ContextMenuStrip = Me.cmsDocuments
        Me.lvwDocuments.FullRowSelect = True
        Me.lvwDocuments.HideSelection = False
        Me.lvwDocuments.Location = New System.Drawing.Point(12, 54)
        Me.lvwDocuments.MultiSelect = False
        Me.lvwDocuments.Name = "lvwDocuments"
        Me.lvwDocuments.Size = New System.Drawing.Size(748, 152)
        Me.lvwDocuments.TabIndex = 29
        Me.lvwDocuments.UseCompatibleStateImageBehavior = False
        Me.lvwDocuments.View = System.Windows.Forms.View.Details
        '
        'colDocumentNo
        '
        Me.colDocumentNo.Text = "Document No"
        Me.colDocumentNo.Width = 110
        '
        'colDocumentDate
        '
        Me.colDocumentDate.Text = "Document Date"
        Me.colDocumentDate.Width = 90
        '
        'colAccount
        '
        Me.colAccount.Text = "Account"
        Me.colAccount.Width = 240
        '
        'colStatus
        '
        Me.colStatus.Text = "Status"
        Me.colStatus.Width = 100
        '
        'colExtraField1
        '
        Me.colExtraField1.Text = "ExtraField1"
        Me.colExtraField1.Width = 90
        '
        'colExtraField2
        '
        Me.colExtraField2.Text = "ExtraField2"
        Me.colExtraField2.Width = 90
        '
        'cmsDocuments
        '
        Me.cmsDocuments.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsDocumentsViewComments, Me.cmsDocumentsViewSeparateComments})
        Me.cmsDocuments.Name = "cmsDocuments"
        Me.cmsDocuments.Size = New System.Drawing.Size(218, 70)
        '
        'cmsDocumentsViewComments
        '
        Me.cmsDocumentsViewComments.Image = My.Resources.Resources.message16
        Me.cmsDocumentsViewComments.Name = "cmsDocumentsViewComments"
        Me.cmsDocumentsViewComments.Size = New System.Drawing.Size(217, 22)
        Me.cmsDocumentsViewComments.Text = "View document comments"
        '
        'cmsDocumentsViewSeparateComments
        '
        Me.cmsDocumentsViewSeparateComments.Image = My.Resources.Resources.messages16
        Me.cmsDocumentsViewSeparateComments.Name = "cmsDocumentsViewSeparateComments"
        Me.cmsDocumentsViewSeparateComments.Size = New System.Drawing.Size(217, 22)
        Me.cmsDocumentsViewSeparateComments.Text = "View separate comments"
        '
        'lvwItems
        '
        Me.lvwItems.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwItems.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colItemID, Me.colRIS, Me.colDescription, Me.colQuantity, Me.colUoM})
        Me.lvwItems.ContextMenuStrip = Me.cmsItems
        Me.lvwItems.FullRowSelect = True
        Me.lvwItems.HideSelection = False
        Me.lvwItems.Location = New System.Drawing.Point(12, 212)
        Me.lvwItems.MultiSelect = False
        Me.lvwItems.Name = "lvwItems"
        Me.lvwItems.Size = New System.Drawing.Size(748, 144)
        Me.lvwItems.TabIndex = 29
        Me.lvwItems.UseCompatibleStateImageBehavior = False
        Me.lvwItems.View = System.Windows.Forms.View.Details
        '
        'colItemID
        '
        Me.colItemID.Text = "ItemID"
        Me.colItemID.Width = 135
        '
        'colRIS
        '
        Me.colRIS.Text = "Seq"
        Me.colRIS.Width = 32
        '
        'colDescription
        '
        Me.colDescription.Text = "Description"
        Me.colDescription.Width = 250
        '
        'colQuantity
        '
        Me.colQuantity.Text = "Qty"
        Me.colQuantity.Width = 70
        '
        'colUoM
        '
        Me.colUoM.Text = "Units"
        Me.colUoM.Width = 80
        '
        'cmsItems
        '
        Me.cmsItems.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.cmsItemsComments})
        Me.cmsItems.Name = "cmsItems"
        Me.cmsItems.Size = New System.Drawing.Size(186, 26)
        '
        'cmsItemsComments
        '
        Me.cmsItemsComments.Image = My.Resources.Resources.message16
        Me.cmsItemsComments.Name = "cmsItemsComments"
        Me.cmsItemsComments.Size = New System.Drawing.Size(185, 22)
        Me.cmsItemsComments.Text = "Item item comments"
        '
        'frmSelectDocument
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(769, 414)
        Me.Controls.Add(Me.lvwItems)
        Me.Controls.Add(Me.lvwDocuments)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmSelectDocument"
        Me.Text = ""
        Me.WebHelpURL = ""
        Me.Controls.SetChildIndex(Me.lvwDocuments, 0)
        Me.Controls.SetChildIndex(Me.lvwItems, 0)
        Me.cmsDocuments.ResumeLayout(False)
        Me.cmsItems.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lvwDocuments As System.Windows.Forms.ListView
    Friend WithEvents colDocumentNo As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDocumentDate As System.Windows.Forms.ColumnHeader
    Friend WithEvents colAccount As System.Windows.Forms.ColumnHeader
    Friend WithEvents colStatus As System.Windows.Forms.ColumnHeader
    Friend WithEvents lvwItems As System.Windows.Forms.ListView
    Friend WithEvents colItemID As System.Windows.Forms.ColumnHeader
    Friend WithEvents colDescription As System.Windows.Forms.ColumnHeader
    Friend WithEvents colQuantity As System.Windows.Forms.ColumnHeader
    Friend WithEvents colUoM As System.Windows.Forms.ColumnHeader
    Friend WithEvents colExtraField1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents colExtraField2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents cmsItems As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsItemsComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsDocuments As System.Windows.Forms.ContextMenuStrip
    Friend WithEvents cmsDocumentsViewComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents cmsDocumentsViewSeparateComments As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents colRIS As ColumnHeader
End Class
