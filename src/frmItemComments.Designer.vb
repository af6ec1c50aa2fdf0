<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmItemComments
    Inherits FenbeNix.Net.frmMasterDialog

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmItemComments))
        Me.lblComments = New System.Windows.Forms.Label()
        Me.txtComments = New System.Windows.Forms.TextBox()
        Me.lblInternalComments = New System.Windows.Forms.Label()
        Me.txtInternalComments = New System.Windows.Forms.TextBox()
        Me.lblReference = New System.Windows.Forms.Label()
        Me.txtReference = New System.Windows.Forms.TextBox()
        Me.tabMain = New System.Windows.Forms.TabControl()
        Me.tpDocItem = New System.Windows.Forms.TabPage()
        Me.tpPackage = New System.Windows.Forms.TabPage()
        Me.lblAsStored = New System.Windows.Forms.Label()
        Me.lblPackage = New System.Windows.Forms.Label()
        Me.lblPerfDate = New System.Windows.Forms.Label()
        Me.lblPerfName = New System.Windows.Forms.Label()
        Me.lblPerfCode = New System.Windows.Forms.Label()
        Me.txtPackage = New System.Windows.Forms.TextBox()
        Me.txtPerfDate = New System.Windows.Forms.TextBox()
        Me.txtPerfName = New System.Windows.Forms.TextBox()
        Me.txtPerfCode = New System.Windows.Forms.TextBox()
        Me.tpForwardPostings = New System.Windows.Forms.TabPage()
        Me.lblTip = New System.Windows.Forms.Label()
        Me.lblStartPeriod = New System.Windows.Forms.Label()
        Me.lblPeriods = New System.Windows.Forms.Label()
        Me.lblDocumentNo = New System.Windows.Forms.Label()
        Me.txtStartPeriod = New System.Windows.Forms.TextBox()
        Me.txtPeriods = New System.Windows.Forms.TextBox()
        Me.txtDocumentNo = New System.Windows.Forms.TextBox()
        Me.tabMain.SuspendLayout()
        Me.tpDocItem.SuspendLayout()
        Me.tpPackage.SuspendLayout()
        Me.tpForwardPostings.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblComments
        '
        Me.lblComments.AutoSize = True
        Me.lblComments.Location = New System.Drawing.Point(10, 12)
        Me.lblComments.Name = "lblComments"
        Me.lblComments.Size = New System.Drawing.Size(56, 13)
        Me.lblComments.TabIndex = 25
        Me.lblComments.Text = "Comments"
        '
        'txtComments
        '
        Me.txtComments.Location = New System.Drawing.Point(73, 9)
        Me.txtComments.MaxLength = 250
        Me.txtComments.Multiline = True
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(365, 62)
        Me.txtComments.TabIndex = 1
        '
        'lblInternalComments
        '
        Me.lblInternalComments.Location = New System.Drawing.Point(10, 80)
        Me.lblInternalComments.Name = "lblInternalComments"
        Me.lblInternalComments.Size = New System.Drawing.Size(57, 31)
        Me.lblInternalComments.TabIndex = 27
        Me.lblInternalComments.Text = "Internal Comments"
        '
        'txtInternalComments
        '
        Me.txtInternalComments.Location = New System.Drawing.Point(73, 77)
        Me.txtInternalComments.MaxLength = 250
        Me.txtInternalComments.Multiline = True
        Me.txtInternalComments.Name = "txtInternalComments"
        Me.txtInternalComments.Size = New System.Drawing.Size(365, 62)
        Me.txtInternalComments.TabIndex = 2
        '
        'lblReference
        '
        Me.lblReference.AutoSize = True
        Me.lblReference.Location = New System.Drawing.Point(10, 148)
        Me.lblReference.Name = "lblReference"
        Me.lblReference.Size = New System.Drawing.Size(57, 13)
        Me.lblReference.TabIndex = 29
        Me.lblReference.Text = "Reference"
        '
        'txtReference
        '
        Me.txtReference.Location = New System.Drawing.Point(73, 145)
        Me.txtReference.MaxLength = 40
        Me.txtReference.Name = "txtReference"
        Me.txtReference.Size = New System.Drawing.Size(213, 20)
        Me.txtReference.TabIndex = 3
        '
        'tabMain
        '
        Me.tabMain.Controls.Add(Me.tpDocItem)
        Me.tabMain.Controls.Add(Me.tpPackage)
        Me.tabMain.Controls.Add(Me.tpForwardPostings)
        Me.tabMain.Location = New System.Drawing.Point(10, 50)
        Me.tabMain.Name = "tabMain"
        Me.tabMain.SelectedIndex = 0
        Me.tabMain.Size = New System.Drawing.Size(452, 222)
        Me.tabMain.TabIndex = 1
        '
        'tpDocItem
        '
        Me.tpDocItem.Controls.Add(Me.lblComments)
        Me.tpDocItem.Controls.Add(Me.lblReference)
        Me.tpDocItem.Controls.Add(Me.txtComments)
        Me.tpDocItem.Controls.Add(Me.txtReference)
        Me.tpDocItem.Controls.Add(Me.txtInternalComments)
        Me.tpDocItem.Controls.Add(Me.lblInternalComments)
        Me.tpDocItem.Location = New System.Drawing.Point(4, 22)
        Me.tpDocItem.Name = "tpDocItem"
        Me.tpDocItem.Padding = New System.Windows.Forms.Padding(3)
        Me.tpDocItem.Size = New System.Drawing.Size(444, 196)
        Me.tpDocItem.TabIndex = 0
        Me.tpDocItem.Text = "Item Comments"
        Me.tpDocItem.UseVisualStyleBackColor = True
        '
        'tpPackage
        '
        Me.tpPackage.Controls.Add(Me.lblAsStored)
        Me.tpPackage.Controls.Add(Me.lblPackage)
        Me.tpPackage.Controls.Add(Me.lblPerfDate)
        Me.tpPackage.Controls.Add(Me.lblPerfName)
        Me.tpPackage.Controls.Add(Me.lblPerfCode)
        Me.tpPackage.Controls.Add(Me.txtPackage)
        Me.tpPackage.Controls.Add(Me.txtPerfDate)
        Me.tpPackage.Controls.Add(Me.txtPerfName)
        Me.tpPackage.Controls.Add(Me.txtPerfCode)
        Me.tpPackage.Location = New System.Drawing.Point(4, 22)
        Me.tpPackage.Name = "tpPackage"
        Me.tpPackage.Padding = New System.Windows.Forms.Padding(3)
        Me.tpPackage.Size = New System.Drawing.Size(444, 196)
        Me.tpPackage.TabIndex = 1
        Me.tpPackage.Text = "Package Details"
        Me.tpPackage.UseVisualStyleBackColor = True
        '
        'lblAsStored
        '
        Me.lblAsStored.AutoSize = True
        Me.lblAsStored.Location = New System.Drawing.Point(186, 64)
        Me.lblAsStored.Name = "lblAsStored"
        Me.lblAsStored.Size = New System.Drawing.Size(246, 13)
        Me.lblAsStored.TabIndex = 32
        Me.lblAsStored.Text = "as stored in the package details record for this item"
        '
        'lblPackage
        '
        Me.lblPackage.AutoSize = True
        Me.lblPackage.Location = New System.Drawing.Point(10, 90)
        Me.lblPackage.Name = "lblPackage"
        Me.lblPackage.Size = New System.Drawing.Size(50, 13)
        Me.lblPackage.TabIndex = 31
        Me.lblPackage.Text = "Package"
        '
        'lblPerfDate
        '
        Me.lblPerfDate.AutoSize = True
        Me.lblPerfDate.Location = New System.Drawing.Point(10, 64)
        Me.lblPerfDate.Name = "lblPerfDate"
        Me.lblPerfDate.Size = New System.Drawing.Size(52, 13)
        Me.lblPerfDate.TabIndex = 31
        Me.lblPerfDate.Text = "Perf Date"
        '
        'lblPerfName
        '
        Me.lblPerfName.AutoSize = True
        Me.lblPerfName.Location = New System.Drawing.Point(10, 38)
        Me.lblPerfName.Name = "lblPerfName"
        Me.lblPerfName.Size = New System.Drawing.Size(57, 13)
        Me.lblPerfName.TabIndex = 31
        Me.lblPerfName.Text = "Perf Name"
        '
        'lblPerfCode
        '
        Me.lblPerfCode.AutoSize = True
        Me.lblPerfCode.Location = New System.Drawing.Point(10, 12)
        Me.lblPerfCode.Name = "lblPerfCode"
        Me.lblPerfCode.Size = New System.Drawing.Size(54, 13)
        Me.lblPerfCode.TabIndex = 31
        Me.lblPerfCode.Text = "Perf Code"
        '
        'txtPackage
        '
        Me.txtPackage.Location = New System.Drawing.Point(73, 87)
        Me.txtPackage.MaxLength = 40
        Me.txtPackage.Name = "txtPackage"
        Me.txtPackage.Size = New System.Drawing.Size(359, 20)
        Me.txtPackage.TabIndex = 3
        '
        'txtPerfDate
        '
        Me.txtPerfDate.Location = New System.Drawing.Point(73, 61)
        Me.txtPerfDate.MaxLength = 40
        Me.txtPerfDate.Name = "txtPerfDate"
        Me.txtPerfDate.Size = New System.Drawing.Size(107, 20)
        Me.txtPerfDate.TabIndex = 2
        '
        'txtPerfName
        '
        Me.txtPerfName.Location = New System.Drawing.Point(73, 35)
        Me.txtPerfName.MaxLength = 40
        Me.txtPerfName.Name = "txtPerfName"
        Me.txtPerfName.Size = New System.Drawing.Size(359, 20)
        Me.txtPerfName.TabIndex = 1
        '
        'txtPerfCode
        '
        Me.txtPerfCode.Location = New System.Drawing.Point(73, 9)
        Me.txtPerfCode.MaxLength = 40
        Me.txtPerfCode.Name = "txtPerfCode"
        Me.txtPerfCode.Size = New System.Drawing.Size(107, 20)
        Me.txtPerfCode.TabIndex = 0
        '
        'tpForwardPostings
        '
        Me.tpForwardPostings.Controls.Add(Me.lblTip)
        Me.tpForwardPostings.Controls.Add(Me.lblStartPeriod)
        Me.tpForwardPostings.Controls.Add(Me.lblPeriods)
        Me.tpForwardPostings.Controls.Add(Me.lblDocumentNo)
        Me.tpForwardPostings.Controls.Add(Me.txtStartPeriod)
        Me.tpForwardPostings.Controls.Add(Me.txtPeriods)
        Me.tpForwardPostings.Controls.Add(Me.txtDocumentNo)
        Me.tpForwardPostings.Location = New System.Drawing.Point(4, 22)
        Me.tpForwardPostings.Name = "tpForwardPostings"
        Me.tpForwardPostings.Padding = New System.Windows.Forms.Padding(3)
        Me.tpForwardPostings.Size = New System.Drawing.Size(444, 196)
        Me.tpForwardPostings.TabIndex = 2
        Me.tpForwardPostings.Text = "Forward Postings"
        Me.tpForwardPostings.UseVisualStyleBackColor = True
        '
        'lblTip
        '
        Me.lblTip.AutoSize = True
        Me.lblTip.Location = New System.Drawing.Point(193, 12)
        Me.lblTip.Name = "lblTip"
        Me.lblTip.Size = New System.Drawing.Size(167, 13)
        Me.lblTip.TabIndex = 38
        Me.lblTip.Text = "or result of attempt to forward post"
        '
        'lblStartPeriod
        '
        Me.lblStartPeriod.AutoSize = True
        Me.lblStartPeriod.Location = New System.Drawing.Point(10, 64)
        Me.lblStartPeriod.Name = "lblStartPeriod"
        Me.lblStartPeriod.Size = New System.Drawing.Size(62, 13)
        Me.lblStartPeriod.TabIndex = 35
        Me.lblStartPeriod.Text = "Start Period"
        '
        'lblPeriods
        '
        Me.lblPeriods.AutoSize = True
        Me.lblPeriods.Location = New System.Drawing.Point(10, 38)
        Me.lblPeriods.Name = "lblPeriods"
        Me.lblPeriods.Size = New System.Drawing.Size(59, 13)
        Me.lblPeriods.TabIndex = 36
        Me.lblPeriods.Text = "No Periods"
        '
        'lblDocumentNo
        '
        Me.lblDocumentNo.AutoSize = True
        Me.lblDocumentNo.Location = New System.Drawing.Point(10, 12)
        Me.lblDocumentNo.Name = "lblDocumentNo"
        Me.lblDocumentNo.Size = New System.Drawing.Size(56, 13)
        Me.lblDocumentNo.TabIndex = 37
        Me.lblDocumentNo.Text = "Document"
        '
        'txtStartPeriod
        '
        Me.txtStartPeriod.Location = New System.Drawing.Point(79, 61)
        Me.txtStartPeriod.MaxLength = 40
        Me.txtStartPeriod.Name = "txtStartPeriod"
        Me.txtStartPeriod.Size = New System.Drawing.Size(107, 20)
        Me.txtStartPeriod.TabIndex = 2
        '
        'txtPeriods
        '
        Me.txtPeriods.Location = New System.Drawing.Point(79, 35)
        Me.txtPeriods.MaxLength = 40
        Me.txtPeriods.Name = "txtPeriods"
        Me.txtPeriods.Size = New System.Drawing.Size(107, 20)
        Me.txtPeriods.TabIndex = 1
        '
        'txtDocumentNo
        '
        Me.txtDocumentNo.Location = New System.Drawing.Point(79, 9)
        Me.txtDocumentNo.MaxLength = 40
        Me.txtDocumentNo.Name = "txtDocumentNo"
        Me.txtDocumentNo.Size = New System.Drawing.Size(107, 20)
        Me.txtDocumentNo.TabIndex = 0
        '
        'frmStandardComments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(474, 328)
        Me.Controls.Add(Me.tabMain)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStandardComments"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.tabMain, 0)
        Me.tabMain.ResumeLayout(False)
        Me.tpDocItem.ResumeLayout(False)
        Me.tpDocItem.PerformLayout()
        Me.tpPackage.ResumeLayout(False)
        Me.tpPackage.PerformLayout()
        Me.tpForwardPostings.ResumeLayout(False)
        Me.tpForwardPostings.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents lblComments As System.Windows.Forms.Label
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents lblInternalComments As System.Windows.Forms.Label
    Friend WithEvents txtInternalComments As System.Windows.Forms.TextBox
    Friend WithEvents lblReference As System.Windows.Forms.Label
    Friend WithEvents txtReference As System.Windows.Forms.TextBox
    Friend WithEvents tabMain As System.Windows.Forms.TabControl
    Friend WithEvents tpDocItem As System.Windows.Forms.TabPage
    Friend WithEvents tpPackage As System.Windows.Forms.TabPage
    Friend WithEvents lblAsStored As System.Windows.Forms.Label
    Friend WithEvents lblPackage As System.Windows.Forms.Label
    Friend WithEvents lblPerfDate As System.Windows.Forms.Label
    Friend WithEvents lblPerfName As System.Windows.Forms.Label
    Friend WithEvents lblPerfCode As System.Windows.Forms.Label
    Friend WithEvents txtPackage As System.Windows.Forms.TextBox
    Friend WithEvents txtPerfDate As System.Windows.Forms.TextBox
    Friend WithEvents txtPerfName As System.Windows.Forms.TextBox
    Friend WithEvents txtPerfCode As System.Windows.Forms.TextBox
    Friend WithEvents tpForwardPostings As System.Windows.Forms.TabPage
    Friend WithEvents lblTip As System.Windows.Forms.Label
    Friend WithEvents lblStartPeriod As System.Windows.Forms.Label
    Friend WithEvents lblPeriods As System.Windows.Forms.Label
    Friend WithEvents lblDocumentNo As System.Windows.Forms.Label
    Friend WithEvents txtStartPeriod As System.Windows.Forms.TextBox
    Friend WithEvents txtPeriods As System.Windows.Forms.TextBox
    Friend WithEvents txtDocumentNo As System.Windows.Forms.TextBox
End Class
