<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucIntrastat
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
        Me.cboCountryOfDestination = New System.Windows.Forms.ComboBox()
        Me.cboCountryOfOrigin = New System.Windows.Forms.ComboBox()
        Me.cboTransactionType = New System.Windows.Forms.ComboBox()
        Me.lblCountryOfDestination = New System.Windows.Forms.Label()
        Me.lblCountryOfOrigin = New System.Windows.Forms.Label()
        Me.lblTransactionType = New System.Windows.Forms.Label()
        Me.cboTransport = New System.Windows.Forms.ComboBox()
        Me.lblTransport = New System.Windows.Forms.Label()
        Me.cboTerms = New System.Windows.Forms.ComboBox()
        Me.lblTerms = New System.Windows.Forms.Label()
        Me.txtDeliveryReference = New System.Windows.Forms.TextBox()
        Me.lblDeliveryReference = New System.Windows.Forms.Label()
        Me.SuspendLayout
        '
        'cboCountryOfDestination
        '
        Me.cboCountryOfDestination.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCountryOfDestination.FormattingEnabled = true
        Me.cboCountryOfDestination.Location = New System.Drawing.Point(110, 121)
        Me.cboCountryOfDestination.Name = "cboCountryOfDestination"
        Me.cboCountryOfDestination.Size = New System.Drawing.Size(198, 21)
        Me.cboCountryOfDestination.TabIndex = 46
        '
        'cboCountryOfOrigin
        '
        Me.cboCountryOfOrigin.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCountryOfOrigin.FormattingEnabled = true
        Me.cboCountryOfOrigin.Location = New System.Drawing.Point(110, 92)
        Me.cboCountryOfOrigin.Name = "cboCountryOfOrigin"
        Me.cboCountryOfOrigin.Size = New System.Drawing.Size(198, 21)
        Me.cboCountryOfOrigin.TabIndex = 45
        '
        'cboTransactionType
        '
        Me.cboTransactionType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransactionType.FormattingEnabled = true
        Me.cboTransactionType.Location = New System.Drawing.Point(110, 63)
        Me.cboTransactionType.Name = "cboTransactionType"
        Me.cboTransactionType.Size = New System.Drawing.Size(198, 21)
        Me.cboTransactionType.TabIndex = 44
        '
        'lblCountryOfDestination
        '
        Me.lblCountryOfDestination.AutoSize = true
        Me.lblCountryOfDestination.Location = New System.Drawing.Point(10, 125)
        Me.lblCountryOfDestination.Name = "lblCountryOfDestination"
        Me.lblCountryOfDestination.Size = New System.Drawing.Size(88, 13)
        Me.lblCountryOfDestination.TabIndex = 51
        Me.lblCountryOfDestination.Text = "Country of Dest'n"
        '
        'lblCountryOfOrigin
        '
        Me.lblCountryOfOrigin.AutoSize = true
        Me.lblCountryOfOrigin.Location = New System.Drawing.Point(10, 96)
        Me.lblCountryOfOrigin.Name = "lblCountryOfOrigin"
        Me.lblCountryOfOrigin.Size = New System.Drawing.Size(85, 13)
        Me.lblCountryOfOrigin.TabIndex = 50
        Me.lblCountryOfOrigin.Text = "Country of Origin"
        '
        'lblTransactionType
        '
        Me.lblTransactionType.AutoSize = true
        Me.lblTransactionType.Location = New System.Drawing.Point(10, 67)
        Me.lblTransactionType.Name = "lblTransactionType"
        Me.lblTransactionType.Size = New System.Drawing.Size(90, 13)
        Me.lblTransactionType.TabIndex = 49
        Me.lblTransactionType.Text = "Transaction Type"
        '
        'cboTransport
        '
        Me.cboTransport.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTransport.FormattingEnabled = true
        Me.cboTransport.Location = New System.Drawing.Point(110, 34)
        Me.cboTransport.Name = "cboTransport"
        Me.cboTransport.Size = New System.Drawing.Size(198, 21)
        Me.cboTransport.TabIndex = 43
        '
        'lblTransport
        '
        Me.lblTransport.AutoSize = true
        Me.lblTransport.Location = New System.Drawing.Point(10, 38)
        Me.lblTransport.Name = "lblTransport"
        Me.lblTransport.Size = New System.Drawing.Size(52, 13)
        Me.lblTransport.TabIndex = 48
        Me.lblTransport.Text = "Transport"
        '
        'cboTerms
        '
        Me.cboTerms.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboTerms.FormattingEnabled = true
        Me.cboTerms.Location = New System.Drawing.Point(110, 6)
        Me.cboTerms.Name = "cboTerms"
        Me.cboTerms.Size = New System.Drawing.Size(198, 21)
        Me.cboTerms.TabIndex = 42
        '
        'lblTerms
        '
        Me.lblTerms.AutoSize = true
        Me.lblTerms.Location = New System.Drawing.Point(10, 10)
        Me.lblTerms.Name = "lblTerms"
        Me.lblTerms.Size = New System.Drawing.Size(36, 13)
        Me.lblTerms.TabIndex = 47
        Me.lblTerms.Text = "Terms"
        '
        'txtDeliveryReference
        '
        Me.txtDeliveryReference.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left)  _
            Or System.Windows.Forms.AnchorStyles.Right),System.Windows.Forms.AnchorStyles)
        Me.txtDeliveryReference.Location = New System.Drawing.Point(110, 148)
        Me.txtDeliveryReference.MaxLength = 50
        Me.txtDeliveryReference.Name = "txtDeliveryReference"
        Me.txtDeliveryReference.Size = New System.Drawing.Size(360, 20)
        Me.txtDeliveryReference.TabIndex = 52
        '
        'lblDeliveryReference
        '
        Me.lblDeliveryReference.AutoSize = true
        Me.lblDeliveryReference.Location = New System.Drawing.Point(10, 151)
        Me.lblDeliveryReference.Name = "lblDeliveryReference"
        Me.lblDeliveryReference.Size = New System.Drawing.Size(98, 13)
        Me.lblDeliveryReference.TabIndex = 53
        Me.lblDeliveryReference.Text = "Delivery Reference"
        '
        'ucIntrastat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6!, 13!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.txtDeliveryReference)
        Me.Controls.Add(Me.lblDeliveryReference)
        Me.Controls.Add(Me.cboCountryOfDestination)
        Me.Controls.Add(Me.cboCountryOfOrigin)
        Me.Controls.Add(Me.cboTransactionType)
        Me.Controls.Add(Me.lblCountryOfDestination)
        Me.Controls.Add(Me.lblCountryOfOrigin)
        Me.Controls.Add(Me.lblTransactionType)
        Me.Controls.Add(Me.cboTransport)
        Me.Controls.Add(Me.lblTransport)
        Me.Controls.Add(Me.cboTerms)
        Me.Controls.Add(Me.lblTerms)
        Me.Name = "ucIntrastat"
        Me.Size = New System.Drawing.Size(487, 180)
        Me.ResumeLayout(false)
        Me.PerformLayout

End Sub
    Friend WithEvents cboCountryOfDestination As System.Windows.Forms.ComboBox
    Friend WithEvents cboCountryOfOrigin As System.Windows.Forms.ComboBox
    Friend WithEvents cboTransactionType As System.Windows.Forms.ComboBox
    Friend WithEvents lblCountryOfDestination As System.Windows.Forms.Label
    Friend WithEvents lblCountryOfOrigin As System.Windows.Forms.Label
    Friend WithEvents lblTransactionType As System.Windows.Forms.Label
    Friend WithEvents cboTransport As System.Windows.Forms.ComboBox
    Friend WithEvents lblTransport As System.Windows.Forms.Label
    Friend WithEvents cboTerms As System.Windows.Forms.ComboBox
    Friend WithEvents lblTerms As System.Windows.Forms.Label
    Friend WithEvents txtDeliveryReference As System.Windows.Forms.TextBox
    Friend WithEvents lblDeliveryReference As System.Windows.Forms.Label
End Class
