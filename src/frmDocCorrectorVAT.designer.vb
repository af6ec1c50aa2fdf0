<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmDocCorrectorVAT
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmDocCorrectorVAT))
        Me.gbDocumentNo = New System.Windows.Forms.GroupBox()
        Me.txtAccountTitle = New System.Windows.Forms.TextBox()
        Me.lblAccountTitle = New System.Windows.Forms.Label()
        Me.txtDocDate = New System.Windows.Forms.TextBox()
        Me.lblDocDate = New System.Windows.Forms.Label()
        Me.txtDocumentNo = New System.Windows.Forms.TextBox()
        Me.lblDocumentNo = New System.Windows.Forms.Label()
        Me.gbVATDetails = New System.Windows.Forms.GroupBox()
        Me.btnUpdateRates = New System.Windows.Forms.Button()
        Me.btnUpdateAC = New System.Windows.Forms.Button()
        Me.btnGetRate = New System.Windows.Forms.Button()
        Me.txtNewVATRate3 = New System.Windows.Forms.TextBox()
        Me.txtVATAmount3 = New System.Windows.Forms.TextBox()
        Me.txtGoodsValue3 = New System.Windows.Forms.TextBox()
        Me.txtVATCode3 = New System.Windows.Forms.TextBox()
        Me.txtVATAccount3 = New System.Windows.Forms.TextBox()
        Me.lblVATRate3 = New System.Windows.Forms.Label()
        Me.lblGetRate = New System.Windows.Forms.Label()
        Me.lblVATInfoRate3 = New System.Windows.Forms.Label()
        Me.txtNewVATRate2 = New System.Windows.Forms.TextBox()
        Me.txtVATAmount2 = New System.Windows.Forms.TextBox()
        Me.txtGoodsValue2 = New System.Windows.Forms.TextBox()
        Me.txtVATCode2 = New System.Windows.Forms.TextBox()
        Me.txtVATAccount2 = New System.Windows.Forms.TextBox()
        Me.lblVATRate2 = New System.Windows.Forms.Label()
        Me.lblVATInfoRate2 = New System.Windows.Forms.Label()
        Me.txtNewVATRate1 = New System.Windows.Forms.TextBox()
        Me.txtVATAmount1 = New System.Windows.Forms.TextBox()
        Me.txtGoodsValue1 = New System.Windows.Forms.TextBox()
        Me.txtVATCode1 = New System.Windows.Forms.TextBox()
        Me.txtVATAccount1 = New System.Windows.Forms.TextBox()
        Me.lblNewVATRate = New System.Windows.Forms.Label()
        Me.lblVATRate = New System.Windows.Forms.Label()
        Me.lblVATAmount = New System.Windows.Forms.Label()
        Me.lblGoodsValue = New System.Windows.Forms.Label()
        Me.lblVATCode = New System.Windows.Forms.Label()
        Me.lblVATRate1 = New System.Windows.Forms.Label()
        Me.lblVATInfoRate1 = New System.Windows.Forms.Label()
        Me.lblVATAccount = New System.Windows.Forms.Label()
        Me.gbDocumentNo.SuspendLayout()
        Me.gbVATDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'gbDocumentNo
        '
        Me.gbDocumentNo.Controls.Add(Me.txtAccountTitle)
        Me.gbDocumentNo.Controls.Add(Me.lblAccountTitle)
        Me.gbDocumentNo.Controls.Add(Me.txtDocDate)
        Me.gbDocumentNo.Controls.Add(Me.lblDocDate)
        Me.gbDocumentNo.Controls.Add(Me.txtDocumentNo)
        Me.gbDocumentNo.Controls.Add(Me.lblDocumentNo)
        Me.gbDocumentNo.Location = New System.Drawing.Point(12, 50)
        Me.gbDocumentNo.Name = "gbDocumentNo"
        Me.gbDocumentNo.Size = New System.Drawing.Size(528, 68)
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
        'txtDocDate
        '
        Me.txtDocDate.Location = New System.Drawing.Point(411, 36)
        Me.txtDocDate.Name = "txtDocDate"
        Me.txtDocDate.Size = New System.Drawing.Size(102, 20)
        Me.txtDocDate.TabIndex = 2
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
        'gbVATDetails
        '
        Me.gbVATDetails.Controls.Add(Me.btnUpdateRates)
        Me.gbVATDetails.Controls.Add(Me.btnUpdateAC)
        Me.gbVATDetails.Controls.Add(Me.btnGetRate)
        Me.gbVATDetails.Controls.Add(Me.txtNewVATRate3)
        Me.gbVATDetails.Controls.Add(Me.txtVATAmount3)
        Me.gbVATDetails.Controls.Add(Me.txtGoodsValue3)
        Me.gbVATDetails.Controls.Add(Me.txtVATCode3)
        Me.gbVATDetails.Controls.Add(Me.txtVATAccount3)
        Me.gbVATDetails.Controls.Add(Me.lblVATRate3)
        Me.gbVATDetails.Controls.Add(Me.lblGetRate)
        Me.gbVATDetails.Controls.Add(Me.lblVATInfoRate3)
        Me.gbVATDetails.Controls.Add(Me.txtNewVATRate2)
        Me.gbVATDetails.Controls.Add(Me.txtVATAmount2)
        Me.gbVATDetails.Controls.Add(Me.txtGoodsValue2)
        Me.gbVATDetails.Controls.Add(Me.txtVATCode2)
        Me.gbVATDetails.Controls.Add(Me.txtVATAccount2)
        Me.gbVATDetails.Controls.Add(Me.lblVATRate2)
        Me.gbVATDetails.Controls.Add(Me.lblVATInfoRate2)
        Me.gbVATDetails.Controls.Add(Me.txtNewVATRate1)
        Me.gbVATDetails.Controls.Add(Me.txtVATAmount1)
        Me.gbVATDetails.Controls.Add(Me.txtGoodsValue1)
        Me.gbVATDetails.Controls.Add(Me.txtVATCode1)
        Me.gbVATDetails.Controls.Add(Me.txtVATAccount1)
        Me.gbVATDetails.Controls.Add(Me.lblNewVATRate)
        Me.gbVATDetails.Controls.Add(Me.lblVATRate)
        Me.gbVATDetails.Controls.Add(Me.lblVATAmount)
        Me.gbVATDetails.Controls.Add(Me.lblGoodsValue)
        Me.gbVATDetails.Controls.Add(Me.lblVATCode)
        Me.gbVATDetails.Controls.Add(Me.lblVATRate1)
        Me.gbVATDetails.Controls.Add(Me.lblVATInfoRate1)
        Me.gbVATDetails.Controls.Add(Me.lblVATAccount)
        Me.gbVATDetails.Location = New System.Drawing.Point(15, 124)
        Me.gbVATDetails.Name = "gbVATDetails"
        Me.gbVATDetails.Size = New System.Drawing.Size(525, 160)
        Me.gbVATDetails.TabIndex = 0
        Me.gbVATDetails.TabStop = False
        Me.gbVATDetails.Text = "VAT details"
        '
        'btnUpdateRates
        '
        Me.btnUpdateRates.Location = New System.Drawing.Point(420, 123)
        Me.btnUpdateRates.Name = "btnUpdateRates"
        Me.btnUpdateRates.Size = New System.Drawing.Size(90, 23)
        Me.btnUpdateRates.TabIndex = 17
        Me.btnUpdateRates.Text = "Update Rates"
        Me.btnUpdateRates.UseVisualStyleBackColor = True
        '
        'btnUpdateAC
        '
        Me.btnUpdateAC.Location = New System.Drawing.Point(324, 123)
        Me.btnUpdateAC.Name = "btnUpdateAC"
        Me.btnUpdateAC.Size = New System.Drawing.Size(90, 23)
        Me.btnUpdateAC.TabIndex = 16
        Me.btnUpdateAC.Text = "Update A/C"
        Me.btnUpdateAC.UseVisualStyleBackColor = True
        '
        'btnGetRate
        '
        Me.btnGetRate.Location = New System.Drawing.Point(238, 123)
        Me.btnGetRate.Name = "btnGetRate"
        Me.btnGetRate.Size = New System.Drawing.Size(43, 23)
        Me.btnGetRate.TabIndex = 15
        Me.btnGetRate.Text = "Go"
        Me.btnGetRate.UseVisualStyleBackColor = True
        '
        'txtNewVATRate3
        '
        Me.txtNewVATRate3.Location = New System.Drawing.Point(453, 91)
        Me.txtNewVATRate3.Name = "txtNewVATRate3"
        Me.txtNewVATRate3.Size = New System.Drawing.Size(57, 20)
        Me.txtNewVATRate3.TabIndex = 14
        Me.txtNewVATRate3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVATAmount3
        '
        Me.txtVATAmount3.Location = New System.Drawing.Point(339, 91)
        Me.txtVATAmount3.Name = "txtVATAmount3"
        Me.txtVATAmount3.Size = New System.Drawing.Size(57, 20)
        Me.txtVATAmount3.TabIndex = 13
        Me.txtVATAmount3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtGoodsValue3
        '
        Me.txtGoodsValue3.Location = New System.Drawing.Point(238, 91)
        Me.txtGoodsValue3.Name = "txtGoodsValue3"
        Me.txtGoodsValue3.Size = New System.Drawing.Size(88, 20)
        Me.txtGoodsValue3.TabIndex = 12
        Me.txtGoodsValue3.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVATCode3
        '
        Me.txtVATCode3.Location = New System.Drawing.Point(170, 91)
        Me.txtVATCode3.Name = "txtVATCode3"
        Me.txtVATCode3.Size = New System.Drawing.Size(57, 20)
        Me.txtVATCode3.TabIndex = 11
        '
        'txtVATAccount3
        '
        Me.txtVATAccount3.Location = New System.Drawing.Point(87, 91)
        Me.txtVATAccount3.Name = "txtVATAccount3"
        Me.txtVATAccount3.Size = New System.Drawing.Size(73, 20)
        Me.txtVATAccount3.TabIndex = 10
        '
        'lblVATRate3
        '
        Me.lblVATRate3.AutoSize = True
        Me.lblVATRate3.Location = New System.Drawing.Point(408, 94)
        Me.lblVATRate3.Name = "lblVATRate3"
        Me.lblVATRate3.Size = New System.Drawing.Size(30, 13)
        Me.lblVATRate3.TabIndex = 16
        Me.lblVATRate3.Text = "0.0%"
        '
        'lblGetRate
        '
        Me.lblGetRate.AutoSize = True
        Me.lblGetRate.Location = New System.Drawing.Point(12, 128)
        Me.lblGetRate.Name = "lblGetRate"
        Me.lblGetRate.Size = New System.Drawing.Size(218, 13)
        Me.lblGetRate.TabIndex = 17
        Me.lblGetRate.Text = "Get correct VAT A/C and rates for document"
        '
        'lblVATInfoRate3
        '
        Me.lblVATInfoRate3.AutoSize = True
        Me.lblVATInfoRate3.Location = New System.Drawing.Point(12, 94)
        Me.lblVATInfoRate3.Name = "lblVATInfoRate3"
        Me.lblVATInfoRate3.Size = New System.Drawing.Size(66, 13)
        Me.lblVATInfoRate3.TabIndex = 17
        Me.lblVATInfoRate3.Text = "VAT Rate 3:"
        '
        'txtNewVATRate2
        '
        Me.txtNewVATRate2.Location = New System.Drawing.Point(453, 65)
        Me.txtNewVATRate2.Name = "txtNewVATRate2"
        Me.txtNewVATRate2.Size = New System.Drawing.Size(57, 20)
        Me.txtNewVATRate2.TabIndex = 9
        Me.txtNewVATRate2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVATAmount2
        '
        Me.txtVATAmount2.Location = New System.Drawing.Point(339, 65)
        Me.txtVATAmount2.Name = "txtVATAmount2"
        Me.txtVATAmount2.Size = New System.Drawing.Size(57, 20)
        Me.txtVATAmount2.TabIndex = 8
        Me.txtVATAmount2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtGoodsValue2
        '
        Me.txtGoodsValue2.Location = New System.Drawing.Point(238, 65)
        Me.txtGoodsValue2.Name = "txtGoodsValue2"
        Me.txtGoodsValue2.Size = New System.Drawing.Size(88, 20)
        Me.txtGoodsValue2.TabIndex = 7
        Me.txtGoodsValue2.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVATCode2
        '
        Me.txtVATCode2.Location = New System.Drawing.Point(170, 65)
        Me.txtVATCode2.Name = "txtVATCode2"
        Me.txtVATCode2.Size = New System.Drawing.Size(57, 20)
        Me.txtVATCode2.TabIndex = 6
        '
        'txtVATAccount2
        '
        Me.txtVATAccount2.Location = New System.Drawing.Point(87, 65)
        Me.txtVATAccount2.Name = "txtVATAccount2"
        Me.txtVATAccount2.Size = New System.Drawing.Size(73, 20)
        Me.txtVATAccount2.TabIndex = 5
        '
        'lblVATRate2
        '
        Me.lblVATRate2.AutoSize = True
        Me.lblVATRate2.Location = New System.Drawing.Point(408, 68)
        Me.lblVATRate2.Name = "lblVATRate2"
        Me.lblVATRate2.Size = New System.Drawing.Size(30, 13)
        Me.lblVATRate2.TabIndex = 9
        Me.lblVATRate2.Text = "0.0%"
        '
        'lblVATInfoRate2
        '
        Me.lblVATInfoRate2.AutoSize = True
        Me.lblVATInfoRate2.Location = New System.Drawing.Point(12, 68)
        Me.lblVATInfoRate2.Name = "lblVATInfoRate2"
        Me.lblVATInfoRate2.Size = New System.Drawing.Size(66, 13)
        Me.lblVATInfoRate2.TabIndex = 10
        Me.lblVATInfoRate2.Text = "VAT Rate 2:"
        '
        'txtNewVATRate1
        '
        Me.txtNewVATRate1.Location = New System.Drawing.Point(453, 39)
        Me.txtNewVATRate1.Name = "txtNewVATRate1"
        Me.txtNewVATRate1.Size = New System.Drawing.Size(57, 20)
        Me.txtNewVATRate1.TabIndex = 4
        Me.txtNewVATRate1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVATAmount1
        '
        Me.txtVATAmount1.Location = New System.Drawing.Point(339, 39)
        Me.txtVATAmount1.Name = "txtVATAmount1"
        Me.txtVATAmount1.Size = New System.Drawing.Size(57, 20)
        Me.txtVATAmount1.TabIndex = 3
        Me.txtVATAmount1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtGoodsValue1
        '
        Me.txtGoodsValue1.Location = New System.Drawing.Point(238, 39)
        Me.txtGoodsValue1.Name = "txtGoodsValue1"
        Me.txtGoodsValue1.Size = New System.Drawing.Size(88, 20)
        Me.txtGoodsValue1.TabIndex = 2
        Me.txtGoodsValue1.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'txtVATCode1
        '
        Me.txtVATCode1.Location = New System.Drawing.Point(170, 39)
        Me.txtVATCode1.Name = "txtVATCode1"
        Me.txtVATCode1.Size = New System.Drawing.Size(57, 20)
        Me.txtVATCode1.TabIndex = 1
        '
        'txtVATAccount1
        '
        Me.txtVATAccount1.Location = New System.Drawing.Point(87, 39)
        Me.txtVATAccount1.Name = "txtVATAccount1"
        Me.txtVATAccount1.Size = New System.Drawing.Size(73, 20)
        Me.txtVATAccount1.TabIndex = 0
        '
        'lblNewVATRate
        '
        Me.lblNewVATRate.AutoSize = True
        Me.lblNewVATRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblNewVATRate.Location = New System.Drawing.Point(455, 21)
        Me.lblNewVATRate.Name = "lblNewVATRate"
        Me.lblNewVATRate.Size = New System.Drawing.Size(55, 13)
        Me.lblNewVATRate.TabIndex = 0
        Me.lblNewVATRate.Text = "New Rate"
        '
        'lblVATRate
        '
        Me.lblVATRate.AutoSize = True
        Me.lblVATRate.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVATRate.Location = New System.Drawing.Point(408, 21)
        Me.lblVATRate.Name = "lblVATRate"
        Me.lblVATRate.Size = New System.Drawing.Size(30, 13)
        Me.lblVATRate.TabIndex = 0
        Me.lblVATRate.Text = "Rate"
        '
        'lblVATAmount
        '
        Me.lblVATAmount.AutoSize = True
        Me.lblVATAmount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVATAmount.Location = New System.Drawing.Point(368, 21)
        Me.lblVATAmount.Name = "lblVATAmount"
        Me.lblVATAmount.Size = New System.Drawing.Size(28, 13)
        Me.lblVATAmount.TabIndex = 0
        Me.lblVATAmount.Text = "VAT"
        '
        'lblGoodsValue
        '
        Me.lblGoodsValue.AutoSize = True
        Me.lblGoodsValue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblGoodsValue.Location = New System.Drawing.Point(288, 21)
        Me.lblGoodsValue.Name = "lblGoodsValue"
        Me.lblGoodsValue.Size = New System.Drawing.Size(38, 13)
        Me.lblGoodsValue.TabIndex = 0
        Me.lblGoodsValue.Text = "Goods"
        '
        'lblVATCode
        '
        Me.lblVATCode.AutoSize = True
        Me.lblVATCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVATCode.Location = New System.Drawing.Point(167, 21)
        Me.lblVATCode.Name = "lblVATCode"
        Me.lblVATCode.Size = New System.Drawing.Size(32, 13)
        Me.lblVATCode.TabIndex = 0
        Me.lblVATCode.Text = "Code"
        '
        'lblVATRate1
        '
        Me.lblVATRate1.AutoSize = True
        Me.lblVATRate1.Location = New System.Drawing.Point(408, 42)
        Me.lblVATRate1.Name = "lblVATRate1"
        Me.lblVATRate1.Size = New System.Drawing.Size(30, 13)
        Me.lblVATRate1.TabIndex = 0
        Me.lblVATRate1.Text = "0.0%"
        '
        'lblVATInfoRate1
        '
        Me.lblVATInfoRate1.AutoSize = True
        Me.lblVATInfoRate1.Location = New System.Drawing.Point(12, 42)
        Me.lblVATInfoRate1.Name = "lblVATInfoRate1"
        Me.lblVATInfoRate1.Size = New System.Drawing.Size(66, 13)
        Me.lblVATInfoRate1.TabIndex = 0
        Me.lblVATInfoRate1.Text = "VAT Rate 1:"
        '
        'lblVATAccount
        '
        Me.lblVATAccount.AutoSize = True
        Me.lblVATAccount.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Underline, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblVATAccount.Location = New System.Drawing.Point(84, 21)
        Me.lblVATAccount.Name = "lblVATAccount"
        Me.lblVATAccount.Size = New System.Drawing.Size(47, 13)
        Me.lblVATAccount.TabIndex = 0
        Me.lblVATAccount.Text = "Account"
        '
        'frmDocCorrectorVAT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(551, 340)
        Me.Controls.Add(Me.gbVATDetails)
        Me.Controls.Add(Me.gbDocumentNo)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmDocCorrectorVAT"
        Me.Text = ""
        Me.Controls.SetChildIndex(Me.gbDocumentNo, 0)
        Me.Controls.SetChildIndex(Me.gbVATDetails, 0)
        Me.gbDocumentNo.ResumeLayout(False)
        Me.gbDocumentNo.PerformLayout()
        Me.gbVATDetails.ResumeLayout(False)
        Me.gbVATDetails.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents gbDocumentNo As System.Windows.Forms.GroupBox
    Friend WithEvents txtDocumentNo As System.Windows.Forms.TextBox
    Friend WithEvents lblDocumentNo As System.Windows.Forms.Label
    Friend WithEvents txtAccountTitle As System.Windows.Forms.TextBox
    Friend WithEvents lblAccountTitle As System.Windows.Forms.Label
    Friend WithEvents txtDocDate As System.Windows.Forms.TextBox
    Friend WithEvents lblDocDate As System.Windows.Forms.Label
    Friend WithEvents gbVATDetails As System.Windows.Forms.GroupBox
    Friend WithEvents txtNewVATRate1 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATAmount1 As System.Windows.Forms.TextBox
    Friend WithEvents txtGoodsValue1 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATCode1 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATAccount1 As System.Windows.Forms.TextBox
    Friend WithEvents lblNewVATRate As System.Windows.Forms.Label
    Friend WithEvents lblVATRate As System.Windows.Forms.Label
    Friend WithEvents lblVATAmount As System.Windows.Forms.Label
    Friend WithEvents lblGoodsValue As System.Windows.Forms.Label
    Friend WithEvents lblVATCode As System.Windows.Forms.Label
    Friend WithEvents lblVATRate1 As System.Windows.Forms.Label
    Friend WithEvents lblVATInfoRate1 As System.Windows.Forms.Label
    Friend WithEvents lblVATAccount As System.Windows.Forms.Label
    Friend WithEvents txtNewVATRate2 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATAmount2 As System.Windows.Forms.TextBox
    Friend WithEvents txtGoodsValue2 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATCode2 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATAccount2 As System.Windows.Forms.TextBox
    Friend WithEvents lblVATRate2 As System.Windows.Forms.Label
    Friend WithEvents lblVATInfoRate2 As System.Windows.Forms.Label
    Friend WithEvents txtNewVATRate3 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATAmount3 As System.Windows.Forms.TextBox
    Friend WithEvents txtGoodsValue3 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATCode3 As System.Windows.Forms.TextBox
    Friend WithEvents txtVATAccount3 As System.Windows.Forms.TextBox
    Friend WithEvents lblVATRate3 As System.Windows.Forms.Label
    Friend WithEvents lblVATInfoRate3 As System.Windows.Forms.Label
    Friend WithEvents btnGetRate As System.Windows.Forms.Button
    Friend WithEvents lblGetRate As System.Windows.Forms.Label
    Friend WithEvents btnUpdateRates As System.Windows.Forms.Button
    Friend WithEvents btnUpdateAC As System.Windows.Forms.Button
End Class
