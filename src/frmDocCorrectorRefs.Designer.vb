<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDocCorrectorRefs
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDocCorrectorRefs))
        Me.gbDocumentNo = New System.Windows.Forms.GroupBox()
        Me.txtAccountTitle = New System.Windows.Forms.TextBox()
        Me.lblAccountTitle = New System.Windows.Forms.Label()
        Me.txtValue = New System.Windows.Forms.TextBox()
        Me.txtDocDate = New System.Windows.Forms.TextBox()
        Me.lblValue = New System.Windows.Forms.Label()
        Me.lblDocDate = New System.Windows.Forms.Label()
        Me.txtDocumentNo = New System.Windows.Forms.TextBox()
        Me.lblDocumentNo = New System.Windows.Forms.Label()
        Me.ucComments = New FenbeNix.Common.ucComments()
        Me.gbReferences = New System.Windows.Forms.GroupBox()
        Me.gbHeader = New System.Windows.Forms.GroupBox()
        Me.txtReference = New System.Windows.Forms.TextBox()
        Me.lblDivision = New System.Windows.Forms.Label()
        Me.lblDepartment = New System.Windows.Forms.Label()
        Me.lblReference = New System.Windows.Forms.Label()
        Me.cboDepartment = New System.Windows.Forms.ComboBox()
        Me.cboDivision = New System.Windows.Forms.ComboBox()
        Me.gbUpdateOptions = New System.Windows.Forms.GroupBox()
        Me.chkClose = New System.Windows.Forms.CheckBox()
        Me.chkGoods = New System.Windows.Forms.CheckBox()
        Me.chkHideWarnings = New System.Windows.Forms.CheckBox()
        Me.gbIntrastat = New System.Windows.Forms.GroupBox()
        Me.ucIntrastat = New FenbeNix.Common.ucIntrastat()
        Me.dtpDelyDate = New System.Windows.Forms.DateTimePicker()
        Me.lblDelyDate = New System.Windows.Forms.Label()
        Me.gbDocumentNo.SuspendLayout()
        Me.gbReferences.SuspendLayout()
        Me.gbHeader.SuspendLayout()
        Me.gbUpdateOptions.SuspendLayout()
        Me.gbIntrastat.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbDocumentNo
        '
        Me.gbDocumentNo.Controls.Add(Me.txtAccountTitle)
        Me.gbDocumentNo.Controls.Add(Me.lblAccountTitle)
        Me.gbDocumentNo.Controls.Add(Me.txtValue)
        Me.gbDocumentNo.Controls.Add(Me.txtDocDate)
        Me.gbDocumentNo.Controls.Add(Me.lblValue)
        Me.gbDocumentNo.Controls.Add(Me.lblDocDate)
        Me.gbDocumentNo.Controls.Add(Me.txtDocumentNo)
        Me.gbDocumentNo.Controls.Add(Me.lblDocumentNo)
        Me.gbDocumentNo.Location = New System.Drawing.Point(12, 50)
        Me.gbDocumentNo.Name = "gbDocumentNo"
        Me.gbDocumentNo.Size = New System.Drawing.Size(634, 68)
        Me.gbDocumentNo.TabIndex = 0
        Me.gbDocumentNo.TabStop = False
        Me.gbDocumentNo.Text = "Document information"
        '
        'txtAccountTitle
        '
        Me.txtAccountTitle.Location = New System.Drawing.Point(129, 36)
        Me.txtAccountTitle.Name = "txtAccountTitle"
        Me.txtAccountTitle.ReadOnly = True
        Me.txtAccountTitle.Size = New System.Drawing.Size(270, 20)
        Me.txtAccountTitle.TabIndex = 1
        '
        'lblAccountTitle
        '
        Me.lblAccountTitle.AutoSize = True
        Me.lblAccountTitle.Location = New System.Drawing.Point(126, 20)
        Me.lblAccountTitle.Name = "lblAccountTitle"
        Me.lblAccountTitle.Size = New System.Drawing.Size(66, 13)
        Me.lblAccountTitle.TabIndex = 0
        Me.lblAccountTitle.Text = "Account title"
        '
        'txtValue
        '
        Me.txtValue.Location = New System.Drawing.Point(526, 36)
        Me.txtValue.Name = "txtValue"
        Me.txtValue.ReadOnly = True
        Me.txtValue.Size = New System.Drawing.Size(102, 20)
        Me.txtValue.TabIndex = 2
        Me.txtValue.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtDocDate
        '
        Me.txtDocDate.Location = New System.Drawing.Point(411, 36)
        Me.txtDocDate.Name = "txtDocDate"
        Me.txtDocDate.ReadOnly = True
        Me.txtDocDate.Size = New System.Drawing.Size(102, 20)
        Me.txtDocDate.TabIndex = 2
        '
        'lblValue
        '
        Me.lblValue.AutoSize = True
        Me.lblValue.Location = New System.Drawing.Point(594, 20)
        Me.lblValue.Name = "lblValue"
        Me.lblValue.Size = New System.Drawing.Size(34, 13)
        Me.lblValue.TabIndex = 0
        Me.lblValue.Text = "Value"
        '
        'lblDocDate
        '
        Me.lblDocDate.AutoSize = True
        Me.lblDocDate.Location = New System.Drawing.Point(408, 20)
        Me.lblDocDate.Name = "lblDocDate"
        Me.lblDocDate.Size = New System.Drawing.Size(51, 13)
        Me.lblDocDate.TabIndex = 0
        Me.lblDocDate.Text = "Doc date"
        '
        'txtDocumentNo
        '
        Me.txtDocumentNo.Location = New System.Drawing.Point(15, 36)
        Me.txtDocumentNo.Name = "txtDocumentNo"
        Me.txtDocumentNo.ReadOnly = True
        Me.txtDocumentNo.Size = New System.Drawing.Size(102, 20)
        Me.txtDocumentNo.TabIndex = 0
        '
        'lblDocumentNo
        '
        Me.lblDocumentNo.AutoSize = True
        Me.lblDocumentNo.Location = New System.Drawing.Point(12, 20)
        Me.lblDocumentNo.Name = "lblDocumentNo"
        Me.lblDocumentNo.Size = New System.Drawing.Size(65, 13)
        Me.lblDocumentNo.TabIndex = 0
        Me.lblDocumentNo.Text = "Doc number"
        '
        'ucComments
        '
        Me.ucComments.CommentsCaption = Nothing
        Me.ucComments.CommentsMandatory = False
        Me.ucComments.DatabaseLogon = Nothing
        Me.ucComments.DeliveryReferenceCaption = Nothing
        Me.ucComments.DeliveryReferenceMandatory = False
        Me.ucComments.DespatchMode = False
        Me.ucComments.DocumentLabel = Nothing
        Me.ucComments.EndDateCaption = Nothing
        Me.ucComments.EndDateMandatory = False
        Me.ucComments.InternalCommentsCaption = Nothing
        Me.ucComments.InternalCommentsMandatory = False
        Me.ucComments.Location = New System.Drawing.Point(12, 20)
        Me.ucComments.Name = "ucComments"
        Me.ucComments.NarrowMode = False
        Me.ucComments.PrototypeID = CType(0, Short)
        Me.ucComments.QuotationMode = False
        Me.ucComments.Ref1Caption = Nothing
        Me.ucComments.Ref1Mandatory = False
        Me.ucComments.Ref2Caption = Nothing
        Me.ucComments.Ref2Mandatory = False
        Me.ucComments.Ref3Caption = Nothing
        Me.ucComments.Ref3Mandatory = False
        Me.ucComments.Ref4Caption = Nothing
        Me.ucComments.Ref4Mandatory = False
        Me.ucComments.Ref5Caption = Nothing
        Me.ucComments.Ref5Mandatory = False
        Me.ucComments.Ref6Caption = Nothing
        Me.ucComments.Ref6Mandatory = False
        Me.ucComments.RefsAndCommentsOnly = False
        Me.ucComments.SavePaymentTerms = False
        Me.ucComments.Size = New System.Drawing.Size(824, 200)
        Me.ucComments.SODKMode = False
        Me.ucComments.StartDateCaption = Nothing
        Me.ucComments.StartDateMandatory = False
        Me.ucComments.TabIndex = 0
        Me.ucComments.TruncateRight = False
        '
        'gbReferences
        '
        Me.gbReferences.Controls.Add(Me.ucComments)
        Me.gbReferences.Location = New System.Drawing.Point(12, 124)
        Me.gbReferences.Name = "gbReferences"
        Me.gbReferences.Size = New System.Drawing.Size(843, 233)
        Me.gbReferences.TabIndex = 1
        Me.gbReferences.TabStop = False
        Me.gbReferences.Text = "References"
        '
        'gbHeader
        '
        Me.gbHeader.Controls.Add(Me.dtpDelyDate)
        Me.gbHeader.Controls.Add(Me.txtReference)
        Me.gbHeader.Controls.Add(Me.lblDivision)
        Me.gbHeader.Controls.Add(Me.lblDepartment)
        Me.gbHeader.Controls.Add(Me.lblReference)
        Me.gbHeader.Controls.Add(Me.cboDepartment)
        Me.gbHeader.Controls.Add(Me.cboDivision)
        Me.gbHeader.Controls.Add(Me.lblDelyDate)
        Me.gbHeader.Location = New System.Drawing.Point(12, 363)
        Me.gbHeader.Name = "gbHeader"
        Me.gbHeader.Size = New System.Drawing.Size(291, 132)
        Me.gbHeader.TabIndex = 2
        Me.gbHeader.TabStop = False
        Me.gbHeader.Text = "Document header"
        '
        'txtReference
        '
        Me.txtReference.Location = New System.Drawing.Point(96, 17)
        Me.txtReference.Name = "txtReference"
        Me.txtReference.Size = New System.Drawing.Size(100, 20)
        Me.txtReference.TabIndex = 0
        '
        'lblDivision
        '
        Me.lblDivision.AutoSize = True
        Me.lblDivision.Location = New System.Drawing.Point(12, 75)
        Me.lblDivision.Name = "lblDivision"
        Me.lblDivision.Size = New System.Drawing.Size(44, 13)
        Me.lblDivision.TabIndex = 1
        Me.lblDivision.Text = "Division"
        '
        'lblDepartment
        '
        Me.lblDepartment.AutoSize = True
        Me.lblDepartment.Location = New System.Drawing.Point(12, 47)
        Me.lblDepartment.Name = "lblDepartment"
        Me.lblDepartment.Size = New System.Drawing.Size(62, 13)
        Me.lblDepartment.TabIndex = 1
        Me.lblDepartment.Text = "Department"
        '
        'lblReference
        '
        Me.lblReference.AutoSize = True
        Me.lblReference.Location = New System.Drawing.Point(12, 20)
        Me.lblReference.Name = "lblReference"
        Me.lblReference.Size = New System.Drawing.Size(57, 13)
        Me.lblReference.TabIndex = 1
        Me.lblReference.Text = "Reference"
        '
        'cboDepartment
        '
        Me.cboDepartment.FormattingEnabled = True
        Me.cboDepartment.Location = New System.Drawing.Point(96, 44)
        Me.cboDepartment.Name = "cboDepartment"
        Me.cboDepartment.Size = New System.Drawing.Size(185, 21)
        Me.cboDepartment.TabIndex = 1
        '
        'cboDivision
        '
        Me.cboDivision.FormattingEnabled = True
        Me.cboDivision.Location = New System.Drawing.Point(96, 72)
        Me.cboDivision.Name = "cboDivision"
        Me.cboDivision.Size = New System.Drawing.Size(185, 21)
        Me.cboDivision.TabIndex = 2
        '
        'gbUpdateOptions
        '
        Me.gbUpdateOptions.Controls.Add(Me.chkClose)
        Me.gbUpdateOptions.Controls.Add(Me.chkGoods)
        Me.gbUpdateOptions.Controls.Add(Me.chkHideWarnings)
        Me.gbUpdateOptions.Location = New System.Drawing.Point(657, 363)
        Me.gbUpdateOptions.Name = "gbUpdateOptions"
        Me.gbUpdateOptions.Size = New System.Drawing.Size(141, 100)
        Me.gbUpdateOptions.TabIndex = 4
        Me.gbUpdateOptions.TabStop = False
        Me.gbUpdateOptions.Text = "Update options"
        '
        'chkClose
        '
        Me.chkClose.AutoSize = True
        Me.chkClose.Location = New System.Drawing.Point(12, 66)
        Me.chkClose.Name = "chkClose"
        Me.chkClose.Size = New System.Drawing.Size(114, 17)
        Me.chkClose.TabIndex = 2
        Me.chkClose.Text = "Close after Update"
        Me.chkClose.UseVisualStyleBackColor = True
        '
        'chkGoods
        '
        Me.chkGoods.AutoSize = True
        Me.chkGoods.Location = New System.Drawing.Point(12, 43)
        Me.chkGoods.Name = "chkGoods"
        Me.chkGoods.Size = New System.Drawing.Size(123, 17)
        Me.chkGoods.TabIndex = 1
        Me.chkGoods.Text = "Update Goods Docs"
        Me.chkGoods.UseVisualStyleBackColor = True
        '
        'chkHideWarnings
        '
        Me.chkHideWarnings.AutoSize = True
        Me.chkHideWarnings.Location = New System.Drawing.Point(12, 20)
        Me.chkHideWarnings.Name = "chkHideWarnings"
        Me.chkHideWarnings.Size = New System.Drawing.Size(93, 17)
        Me.chkHideWarnings.TabIndex = 0
        Me.chkHideWarnings.Text = "Hide warnings"
        Me.chkHideWarnings.UseVisualStyleBackColor = True
        '
        'gbIntrastat
        '
        Me.gbIntrastat.Controls.Add(Me.ucIntrastat)
        Me.gbIntrastat.Location = New System.Drawing.Point(309, 363)
        Me.gbIntrastat.Name = "gbIntrastat"
        Me.gbIntrastat.Size = New System.Drawing.Size(340, 216)
        Me.gbIntrastat.TabIndex = 3
        Me.gbIntrastat.TabStop = False
        Me.gbIntrastat.Text = "Intrastat"
        '
        'ucIntrastat
        '
        Me.ucIntrastat.CountryOfDestinationCaption = Nothing
        Me.ucIntrastat.CountryOfDestinationMandatory = False
        Me.ucIntrastat.CountryOfOriginCaption = Nothing
        Me.ucIntrastat.CountryOfOriginMandatory = False
        Me.ucIntrastat.DatabaseLogon = Nothing
        Me.ucIntrastat.DocumentLabel = Nothing
        Me.ucIntrastat.Location = New System.Drawing.Point(15, 20)
        Me.ucIntrastat.Name = "ucIntrastat"
        Me.ucIntrastat.PrototypeID = CType(0, Short)
        Me.ucIntrastat.Size = New System.Drawing.Size(322, 180)
        Me.ucIntrastat.RALNONIXMode = False
        Me.ucIntrastat.TabIndex = 0
        Me.ucIntrastat.TermsCaption = Nothing
        Me.ucIntrastat.TermsMandatory = False
        Me.ucIntrastat.TransactionTypeCaption = Nothing
        Me.ucIntrastat.TransactionTypeMandatory = False
        Me.ucIntrastat.TransportCaption = Nothing
        Me.ucIntrastat.TransportMandatory = False
        '
        'dtpDelyDate
        '
        Me.dtpDelyDate.Location = New System.Drawing.Point(96, 99)
        Me.dtpDelyDate.Name = "dtpDelyDate"
        Me.dtpDelyDate.Size = New System.Drawing.Size(185, 20)
        Me.dtpDelyDate.TabIndex = 3
        '
        'lblDelyDate
        '
        Me.lblDelyDate.AutoSize = True
        Me.lblDelyDate.Location = New System.Drawing.Point(12, 102)
        Me.lblDelyDate.Name = "lblDelyDate"
        Me.lblDelyDate.Size = New System.Drawing.Size(69, 13)
        Me.lblDelyDate.TabIndex = 0
        Me.lblDelyDate.Text = "Delivery date"
        '
        'frmDocCorrectorRefs
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(866, 638)
        Me.Controls.Add(Me.gbIntrastat)
        Me.Controls.Add(Me.gbUpdateOptions)
        Me.Controls.Add(Me.gbHeader)
        Me.Controls.Add(Me.gbReferences)
        Me.Controls.Add(Me.gbDocumentNo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDocCorrectorRefs"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.gbDocumentNo, 0)
        Me.Controls.SetChildIndex(Me.gbReferences, 0)
        Me.Controls.SetChildIndex(Me.gbHeader, 0)
        Me.Controls.SetChildIndex(Me.gbUpdateOptions, 0)
        Me.Controls.SetChildIndex(Me.gbIntrastat, 0)
        Me.gbDocumentNo.ResumeLayout(False)
        Me.gbDocumentNo.PerformLayout()
        Me.gbReferences.ResumeLayout(False)
        Me.gbHeader.ResumeLayout(False)
        Me.gbHeader.PerformLayout()
        Me.gbUpdateOptions.ResumeLayout(False)
        Me.gbUpdateOptions.PerformLayout()
        Me.gbIntrastat.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents gbDocumentNo As System.Windows.Forms.GroupBox
    Friend WithEvents txtAccountTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblAccountTitle As System.Windows.Forms.Label
    Friend WithEvents txtDocDate As System.Windows.Forms.TextBox
    Friend WithEvents lblDocDate As System.Windows.Forms.Label
    Friend WithEvents txtDocumentNo As System.Windows.Forms.TextBox
    Friend WithEvents lblDocumentNo As System.Windows.Forms.Label
    Friend WithEvents txtValue As System.Windows.Forms.TextBox
    Friend WithEvents lblValue As System.Windows.Forms.Label
    Friend WithEvents ucComments As FenbeNix.Common.ucComments
    Friend WithEvents gbReferences As System.Windows.Forms.GroupBox
    Friend WithEvents gbHeader As System.Windows.Forms.GroupBox
    Friend WithEvents txtReference As System.Windows.Forms.TextBox
    Friend WithEvents lblDivision As System.Windows.Forms.Label
    Friend WithEvents lblDepartment As System.Windows.Forms.Label
    Friend WithEvents lblReference As System.Windows.Forms.Label
    Friend WithEvents cboDepartment As System.Windows.Forms.ComboBox
    Friend WithEvents cboDivision As System.Windows.Forms.ComboBox
    Friend WithEvents gbUpdateOptions As System.Windows.Forms.GroupBox
    Friend WithEvents chkClose As System.Windows.Forms.CheckBox
    Friend WithEvents chkGoods As System.Windows.Forms.CheckBox
    Friend WithEvents chkHideWarnings As System.Windows.Forms.CheckBox
    Friend WithEvents gbIntrastat As System.Windows.Forms.GroupBox
    Friend WithEvents ucIntrastat As FenbeNix.Common.ucIntrastat
    Friend WithEvents dtpDelyDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDelyDate As System.Windows.Forms.Label
End Class
