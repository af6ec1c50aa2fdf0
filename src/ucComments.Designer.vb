<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucComments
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
        Me.lblRef1 = New System.Windows.Forms.Label()
        Me.txtRef1 = New System.Windows.Forms.TextBox()
        Me.cboRef1 = New System.Windows.Forms.ComboBox()
        Me.lblRef2 = New System.Windows.Forms.Label()
        Me.txtRef2 = New System.Windows.Forms.TextBox()
        Me.cboRef2 = New System.Windows.Forms.ComboBox()
        Me.lblRef3 = New System.Windows.Forms.Label()
        Me.txtRef3 = New System.Windows.Forms.TextBox()
        Me.cboRef3 = New System.Windows.Forms.ComboBox()
        Me.lblRef4 = New System.Windows.Forms.Label()
        Me.txtRef4 = New System.Windows.Forms.TextBox()
        Me.cboRef4 = New System.Windows.Forms.ComboBox()
        Me.lblRef5 = New System.Windows.Forms.Label()
        Me.txtRef5 = New System.Windows.Forms.TextBox()
        Me.cboRef5 = New System.Windows.Forms.ComboBox()
        Me.lblRef6 = New System.Windows.Forms.Label()
        Me.txtRef6 = New System.Windows.Forms.TextBox()
        Me.cboRef6 = New System.Windows.Forms.ComboBox()
        Me.lblDeliveryReference = New System.Windows.Forms.Label()
        Me.txtDeliveryReference = New System.Windows.Forms.TextBox()
        Me.lblCollectionReference = New System.Windows.Forms.Label()
        Me.txtCollectionReference = New System.Windows.Forms.TextBox()
        Me.lblStartDate = New System.Windows.Forms.Label()
        Me.dtpStartDate = New System.Windows.Forms.DateTimePicker()
        Me.lblEndDate = New System.Windows.Forms.Label()
        Me.dtpEndDate = New System.Windows.Forms.DateTimePicker()
        Me.lblPaymentTerms = New System.Windows.Forms.Label()
        Me.cboPaymentTerms = New System.Windows.Forms.ComboBox()
        Me.lblComments = New System.Windows.Forms.Label()
        Me.txtComments = New System.Windows.Forms.TextBox()
        Me.lblInternalComments = New System.Windows.Forms.Label()
        Me.txtInternalComments = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'lblRef1
        '
        Me.lblRef1.AutoSize = False
        Me.lblRef1.Text = "Reference 1"
        Me.lblRef1.Location = New System.Drawing.Point(3, 6)
        Me.lblRef1.Name = "lblRef1"
        Me.lblRef1.Size = New System.Drawing.Size(92, 13)
        Me.lblRef1.TabIndex = 0
        '
        'txtRef1
        '
        Me.txtRef1.Location = New System.Drawing.Point(98, 3)
        Me.txtRef1.Name = "txtRef1"
        Me.txtRef1.Size = New System.Drawing.Size(170, 20)
        Me.txtRef1.TabIndex = 1
        '
        'cboRef1
        '
        Me.cboRef1.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRef1.FormattingEnabled = True
        Me.cboRef1.Visible = False
        Me.cboRef1.Location = New System.Drawing.Point(98, 3)
        Me.cboRef1.Name = "cboRef1"
        Me.cboRef1.Size = New System.Drawing.Size(170, 21)
        Me.cboRef1.TabIndex = 2
        '
        'lblRef2
        '
        Me.lblRef2.AutoSize = False
        Me.lblRef2.Text = "Reference 2"
        Me.lblRef2.Location = New System.Drawing.Point(3, 33)
        Me.lblRef2.Name = "lblRef2"
        Me.lblRef2.Size = New System.Drawing.Size(92, 13)
        Me.lblRef2.TabIndex = 3
        '
        'txtRef2
        '
        Me.txtRef2.Location = New System.Drawing.Point(98, 30)
        Me.txtRef2.Name = "txtRef2"
        Me.txtRef2.Size = New System.Drawing.Size(170, 20)
        Me.txtRef2.TabIndex = 4
        '
        'cboRef2
        '
        Me.cboRef2.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRef2.FormattingEnabled = True
        Me.cboRef2.Visible = False
        Me.cboRef2.Location = New System.Drawing.Point(98, 30)
        Me.cboRef2.Name = "cboRef2"
        Me.cboRef2.Size = New System.Drawing.Size(170, 21)
        Me.cboRef2.TabIndex = 5
        '
        'lblRef3
        '
        Me.lblRef3.AutoSize = False
        Me.lblRef3.Text = "Reference 3"
        Me.lblRef3.Location = New System.Drawing.Point(3, 60)
        Me.lblRef3.Name = "lblRef3"
        Me.lblRef3.Size = New System.Drawing.Size(92, 13)
        Me.lblRef3.TabIndex = 6
        '
        'txtRef3
        '
        Me.txtRef3.Location = New System.Drawing.Point(98, 57)
        Me.txtRef3.Name = "txtRef3"
        Me.txtRef3.Size = New System.Drawing.Size(170, 20)
        Me.txtRef3.TabIndex = 7
        '
        'cboRef3
        '
        Me.cboRef3.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRef3.FormattingEnabled = True
        Me.cboRef3.Visible = False
        Me.cboRef3.Location = New System.Drawing.Point(98, 57)
        Me.cboRef3.Name = "cboRef3"
        Me.cboRef3.Size = New System.Drawing.Size(170, 21)
        Me.cboRef3.TabIndex = 8
        '
        'lblRef4
        '
        Me.lblRef4.AutoSize = False
        Me.lblRef4.Text = "Reference 4"
        Me.lblRef4.Location = New System.Drawing.Point(3, 87)
        Me.lblRef4.Name = "lblRef4"
        Me.lblRef4.Size = New System.Drawing.Size(92, 13)
        Me.lblRef4.TabIndex = 9
        '
        'txtRef4
        '
        Me.txtRef4.Location = New System.Drawing.Point(98, 84)
        Me.txtRef4.Name = "txtRef4"
        Me.txtRef4.Size = New System.Drawing.Size(170, 20)
        Me.txtRef4.TabIndex = 10
        '
        'cboRef4
        '
        Me.cboRef4.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRef4.FormattingEnabled = True
        Me.cboRef4.Visible = False
        Me.cboRef4.Location = New System.Drawing.Point(98, 84)
        Me.cboRef4.Name = "cboRef4"
        Me.cboRef4.Size = New System.Drawing.Size(170, 21)
        Me.cboRef4.TabIndex = 11
        '
        'lblRef5
        '
        Me.lblRef5.AutoSize = False
        Me.lblRef5.Text = "Reference 5"
        Me.lblRef5.Location = New System.Drawing.Point(3, 114)
        Me.lblRef5.Name = "lblRef5"
        Me.lblRef5.Size = New System.Drawing.Size(92, 13)
        Me.lblRef5.TabIndex = 12
        '
        'txtRef5
        '
        Me.txtRef5.Location = New System.Drawing.Point(98, 111)
        Me.txtRef5.Name = "txtRef5"
        Me.txtRef5.Size = New System.Drawing.Size(170, 20)
        Me.txtRef5.TabIndex = 13
        '
        'cboRef5
        '
        Me.cboRef5.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRef5.FormattingEnabled = True
        Me.cboRef5.Visible = False
        Me.cboRef5.Location = New System.Drawing.Point(98, 111)
        Me.cboRef5.Name = "cboRef5"
        Me.cboRef5.Size = New System.Drawing.Size(170, 21)
        Me.cboRef5.TabIndex = 14
        '
        'lblRef6
        '
        Me.lblRef6.AutoSize = False
        Me.lblRef6.Text = "Reference 6"
        Me.lblRef6.Location = New System.Drawing.Point(3, 141)
        Me.lblRef6.Name = "lblRef6"
        Me.lblRef6.Size = New System.Drawing.Size(92, 13)
        Me.lblRef6.TabIndex = 15
        '
        'txtRef6
        '
        Me.txtRef6.Location = New System.Drawing.Point(98, 138)
        Me.txtRef6.Name = "txtRef6"
        Me.txtRef6.Size = New System.Drawing.Size(170, 20)
        Me.txtRef6.TabIndex = 16
        '
        'cboRef6
        '
        Me.cboRef6.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRef6.FormattingEnabled = True
        Me.cboRef6.Visible = False
        Me.cboRef6.Location = New System.Drawing.Point(98, 138)
        Me.cboRef6.Name = "cboRef6"
        Me.cboRef6.Size = New System.Drawing.Size(170, 21)
        Me.cboRef6.TabIndex = 17
        '
        'lblDeliveryReference
        '
        Me.lblDeliveryReference.AutoSize = False
        Me.lblDeliveryReference.Text = "Delivery Ref"
        Me.lblDeliveryReference.Location = New System.Drawing.Point(278, 6)
        Me.lblDeliveryReference.Name = "lblDeliveryReference"
        Me.lblDeliveryReference.Size = New System.Drawing.Size(100, 13)
        Me.lblDeliveryReference.TabIndex = 18
        '
        'txtDeliveryReference
        '
        Me.txtDeliveryReference.Location = New System.Drawing.Point(381, 3)
        Me.txtDeliveryReference.Name = "txtDeliveryReference"
        Me.txtDeliveryReference.Size = New System.Drawing.Size(150, 20)
        Me.txtDeliveryReference.TabIndex = 19
        '
        'lblCollectionReference
        '
        Me.lblCollectionReference.AutoSize = False
        Me.lblCollectionReference.Text = "Collection Ref"
        Me.lblCollectionReference.Location = New System.Drawing.Point(278, 33)
        Me.lblCollectionReference.Name = "lblCollectionReference"
        Me.lblCollectionReference.Size = New System.Drawing.Size(100, 13)
        Me.lblCollectionReference.TabIndex = 20
        '
        'txtCollectionReference
        '
        Me.txtCollectionReference.Location = New System.Drawing.Point(381, 30)
        Me.txtCollectionReference.Name = "txtCollectionReference"
        Me.txtCollectionReference.Size = New System.Drawing.Size(150, 20)
        Me.txtCollectionReference.TabIndex = 21
        '
        'lblStartDate
        '
        Me.lblStartDate.AutoSize = False
        Me.lblStartDate.Text = "Start Date"
        Me.lblStartDate.Location = New System.Drawing.Point(278, 60)
        Me.lblStartDate.Name = "lblStartDate"
        Me.lblStartDate.Size = New System.Drawing.Size(100, 13)
        Me.lblStartDate.TabIndex = 22
        '
        'dtpStartDate
        '
        Me.dtpStartDate.CustomFormat = "dd/MM/yyyy"
        Me.dtpStartDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpStartDate.ShowCheckBox = True
        Me.dtpStartDate.Checked = False
        Me.dtpStartDate.Location = New System.Drawing.Point(381, 57)
        Me.dtpStartDate.Name = "dtpStartDate"
        Me.dtpStartDate.Size = New System.Drawing.Size(150, 21)
        Me.dtpStartDate.TabIndex = 23
        '
        'lblEndDate
        '
        Me.lblEndDate.AutoSize = False
        Me.lblEndDate.Text = "End Date"
        Me.lblEndDate.Location = New System.Drawing.Point(278, 87)
        Me.lblEndDate.Name = "lblEndDate"
        Me.lblEndDate.Size = New System.Drawing.Size(100, 13)
        Me.lblEndDate.TabIndex = 24
        '
        'dtpEndDate
        '
        Me.dtpEndDate.CustomFormat = "dd/MM/yyyy"
        Me.dtpEndDate.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.dtpEndDate.ShowCheckBox = True
        Me.dtpEndDate.Checked = False
        Me.dtpEndDate.Location = New System.Drawing.Point(381, 84)
        Me.dtpEndDate.Name = "dtpEndDate"
        Me.dtpEndDate.Size = New System.Drawing.Size(150, 21)
        Me.dtpEndDate.TabIndex = 25
        '
        'lblPaymentTerms
        '
        Me.lblPaymentTerms.AutoSize = False
        Me.lblPaymentTerms.Text = "Payment Terms"
        Me.lblPaymentTerms.Location = New System.Drawing.Point(278, 114)
        Me.lblPaymentTerms.Name = "lblPaymentTerms"
        Me.lblPaymentTerms.Size = New System.Drawing.Size(100, 13)
        Me.lblPaymentTerms.TabIndex = 26
        '
        'cboPaymentTerms
        '
        Me.cboPaymentTerms.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboPaymentTerms.FormattingEnabled = True
        Me.cboPaymentTerms.Location = New System.Drawing.Point(381, 111)
        Me.cboPaymentTerms.Name = "cboPaymentTerms"
        Me.cboPaymentTerms.Size = New System.Drawing.Size(150, 21)
        Me.cboPaymentTerms.TabIndex = 27
        '
        'lblComments
        '
        Me.lblComments.AutoSize = False
        Me.lblComments.Text = "Comments"
        Me.lblComments.Location = New System.Drawing.Point(541, 6)
        Me.lblComments.Name = "lblComments"
        Me.lblComments.Size = New System.Drawing.Size(280, 13)
        Me.lblComments.TabIndex = 28
        '
        'txtComments
        '
        Me.txtComments.Multiline = True
        Me.txtComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtComments.Location = New System.Drawing.Point(541, 19)
        Me.txtComments.Name = "txtComments"
        Me.txtComments.Size = New System.Drawing.Size(280, 76)
        Me.txtComments.TabIndex = 29
        '
        'lblInternalComments
        '
        Me.lblInternalComments.AutoSize = False
        Me.lblInternalComments.Text = "Internal Comments"
        Me.lblInternalComments.Location = New System.Drawing.Point(541, 101)
        Me.lblInternalComments.Name = "lblInternalComments"
        Me.lblInternalComments.Size = New System.Drawing.Size(280, 13)
        Me.lblInternalComments.TabIndex = 30
        '
        'txtInternalComments
        '
        Me.txtInternalComments.Multiline = True
        Me.txtInternalComments.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.txtInternalComments.Location = New System.Drawing.Point(541, 114)
        Me.txtInternalComments.Name = "txtInternalComments"
        Me.txtInternalComments.Size = New System.Drawing.Size(280, 76)
        Me.txtInternalComments.TabIndex = 31
        '
        'ucComments
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.lblRef1)
        Me.Controls.Add(Me.txtRef1)
        Me.Controls.Add(Me.cboRef1)
        Me.Controls.Add(Me.lblRef2)
        Me.Controls.Add(Me.txtRef2)
        Me.Controls.Add(Me.cboRef2)
        Me.Controls.Add(Me.lblRef3)
        Me.Controls.Add(Me.txtRef3)
        Me.Controls.Add(Me.cboRef3)
        Me.Controls.Add(Me.lblRef4)
        Me.Controls.Add(Me.txtRef4)
        Me.Controls.Add(Me.cboRef4)
        Me.Controls.Add(Me.lblRef5)
        Me.Controls.Add(Me.txtRef5)
        Me.Controls.Add(Me.cboRef5)
        Me.Controls.Add(Me.lblRef6)
        Me.Controls.Add(Me.txtRef6)
        Me.Controls.Add(Me.cboRef6)
        Me.Controls.Add(Me.lblDeliveryReference)
        Me.Controls.Add(Me.txtDeliveryReference)
        Me.Controls.Add(Me.lblCollectionReference)
        Me.Controls.Add(Me.txtCollectionReference)
        Me.Controls.Add(Me.lblStartDate)
        Me.Controls.Add(Me.dtpStartDate)
        Me.Controls.Add(Me.lblEndDate)
        Me.Controls.Add(Me.dtpEndDate)
        Me.Controls.Add(Me.lblPaymentTerms)
        Me.Controls.Add(Me.cboPaymentTerms)
        Me.Controls.Add(Me.lblComments)
        Me.Controls.Add(Me.txtComments)
        Me.Controls.Add(Me.lblInternalComments)
        Me.Controls.Add(Me.txtInternalComments)
        Me.Name = "ucComments"
        Me.Size = New System.Drawing.Size(824, 200)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblRef1 As System.Windows.Forms.Label
    Friend WithEvents txtRef1 As System.Windows.Forms.TextBox
    Friend WithEvents cboRef1 As System.Windows.Forms.ComboBox
    Friend WithEvents lblRef2 As System.Windows.Forms.Label
    Friend WithEvents txtRef2 As System.Windows.Forms.TextBox
    Friend WithEvents cboRef2 As System.Windows.Forms.ComboBox
    Friend WithEvents lblRef3 As System.Windows.Forms.Label
    Friend WithEvents txtRef3 As System.Windows.Forms.TextBox
    Friend WithEvents cboRef3 As System.Windows.Forms.ComboBox
    Friend WithEvents lblRef4 As System.Windows.Forms.Label
    Friend WithEvents txtRef4 As System.Windows.Forms.TextBox
    Friend WithEvents cboRef4 As System.Windows.Forms.ComboBox
    Friend WithEvents lblRef5 As System.Windows.Forms.Label
    Friend WithEvents txtRef5 As System.Windows.Forms.TextBox
    Friend WithEvents cboRef5 As System.Windows.Forms.ComboBox
    Friend WithEvents lblRef6 As System.Windows.Forms.Label
    Friend WithEvents txtRef6 As System.Windows.Forms.TextBox
    Friend WithEvents cboRef6 As System.Windows.Forms.ComboBox
    Friend WithEvents lblDeliveryReference As System.Windows.Forms.Label
    Friend WithEvents txtDeliveryReference As System.Windows.Forms.TextBox
    Friend WithEvents lblCollectionReference As System.Windows.Forms.Label
    Friend WithEvents txtCollectionReference As System.Windows.Forms.TextBox
    Friend WithEvents lblStartDate As System.Windows.Forms.Label
    Friend WithEvents dtpStartDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblEndDate As System.Windows.Forms.Label
    Friend WithEvents dtpEndDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblPaymentTerms As System.Windows.Forms.Label
    Friend WithEvents cboPaymentTerms As System.Windows.Forms.ComboBox
    Friend WithEvents lblComments As System.Windows.Forms.Label
    Friend WithEvents txtComments As System.Windows.Forms.TextBox
    Friend WithEvents lblInternalComments As System.Windows.Forms.Label
    Friend WithEvents txtInternalComments As System.Windows.Forms.TextBox
End Class
