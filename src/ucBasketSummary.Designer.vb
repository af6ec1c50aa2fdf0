<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucBasketSummarySimple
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
        Me.lblGoodsValue = New System.Windows.Forms.Label
        Me.tlpFields = New System.Windows.Forms.TableLayoutPanel
        Me.lblVATValue = New System.Windows.Forms.Label
        Me.lblGrossValue = New System.Windows.Forms.Label
        Me.tlpFields.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblGoodsValue
        '
        Me.lblGoodsValue.AutoSize = True
        Me.lblGoodsValue.Location = New System.Drawing.Point(3, 0)
        Me.lblGoodsValue.Name = "lblGoodsValue"
        Me.lblGoodsValue.Size = New System.Drawing.Size(41, 13)
        Me.lblGoodsValue.TabIndex = 0
        Me.lblGoodsValue.Text = "Goods:"
        '
        'tlpFields
        '
        Me.tlpFields.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpFields.ColumnCount = 3
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 121.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.tlpFields.Controls.Add(Me.lblGoodsValue, 0, 0)
        Me.tlpFields.Controls.Add(Me.lblVATValue, 1, 0)
        Me.tlpFields.Controls.Add(Me.lblGrossValue, 2, 0)
        Me.tlpFields.Location = New System.Drawing.Point(0, 0)
        Me.tlpFields.Name = "tlpFields"
        Me.tlpFields.RowCount = 1
        Me.tlpFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 187.0!))
        Me.tlpFields.Size = New System.Drawing.Size(351, 21)
        Me.tlpFields.TabIndex = 6
        '
        'lblVATValue
        '
        Me.lblVATValue.AutoSize = True
        Me.lblVATValue.Location = New System.Drawing.Point(118, 0)
        Me.lblVATValue.Name = "lblVATValue"
        Me.lblVATValue.Size = New System.Drawing.Size(31, 13)
        Me.lblVATValue.TabIndex = 7
        Me.lblVATValue.Text = "VAT:"
        '
        'lblGrossValue
        '
        Me.lblGrossValue.AutoSize = True
        Me.lblGrossValue.Location = New System.Drawing.Point(233, 0)
        Me.lblGrossValue.Name = "lblGrossValue"
        Me.lblGrossValue.Size = New System.Drawing.Size(37, 13)
        Me.lblGrossValue.TabIndex = 8
        Me.lblGrossValue.Text = "Gross:"
        '
        'ucBasketSummarySimple
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpFields)
        Me.Name = "ucBasketSummarySimple"
        Me.Size = New System.Drawing.Size(354, 21)
        Me.tlpFields.ResumeLayout(False)
        Me.tlpFields.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblGoodsValue As System.Windows.Forms.Label
    Friend WithEvents tlpFields As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblVATValue As System.Windows.Forms.Label
    Friend WithEvents lblGrossValue As System.Windows.Forms.Label

End Class

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucBasketSummaryWithVAT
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
        Me.lblGoodsValue = New System.Windows.Forms.Label
        Me.lblCostValue = New System.Windows.Forms.Label
        Me.lblMargin = New System.Windows.Forms.Label
        Me.lblMass = New System.Windows.Forms.Label
        Me.tlpFields = New System.Windows.Forms.TableLayoutPanel
        Me.lblVATValue = New System.Windows.Forms.Label
        Me.lblGrossValue = New System.Windows.Forms.Label
        Me.tlpFields.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblGoodsValue
        '
        Me.lblGoodsValue.AutoSize = True
        Me.lblGoodsValue.Location = New System.Drawing.Point(3, 0)
        Me.lblGoodsValue.Name = "lblGoodsValue"
        Me.lblGoodsValue.Size = New System.Drawing.Size(41, 13)
        Me.lblGoodsValue.TabIndex = 0
        Me.lblGoodsValue.Text = "Goods:"
        '
        'lblCostValue
        '
        Me.lblCostValue.AutoSize = True
        Me.lblCostValue.Location = New System.Drawing.Point(348, 0)
        Me.lblCostValue.Name = "lblCostValue"
        Me.lblCostValue.Size = New System.Drawing.Size(31, 13)
        Me.lblCostValue.TabIndex = 2
        Me.lblCostValue.Text = "Cost:"
        '
        'lblMargin
        '
        Me.lblMargin.AutoSize = True
        Me.lblMargin.Location = New System.Drawing.Point(463, 0)
        Me.lblMargin.Name = "lblMargin"
        Me.lblMargin.Size = New System.Drawing.Size(42, 13)
        Me.lblMargin.TabIndex = 4
        Me.lblMargin.Text = "Margin:"
        '
        'lblMass
        '
        Me.lblMass.AutoSize = True
        Me.lblMass.Location = New System.Drawing.Point(613, 0)
        Me.lblMass.Name = "lblMass"
        Me.lblMass.Size = New System.Drawing.Size(35, 13)
        Me.lblMass.TabIndex = 4
        Me.lblMass.Text = "Mass:"
        '
        'tlpFields
        '
        Me.tlpFields.AutoSizeMode = System.Windows.Forms.AutoSizeMode.GrowAndShrink
        Me.tlpFields.ColumnCount = 6
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 115.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 150.0!))
        Me.tlpFields.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 130.0!))
        Me.tlpFields.Controls.Add(Me.lblGoodsValue, 0, 0)
        Me.tlpFields.Controls.Add(Me.lblMargin, 4, 0)
        Me.tlpFields.Controls.Add(Me.lblMass, 5, 0)
        Me.tlpFields.Controls.Add(Me.lblVATValue, 1, 0)
        Me.tlpFields.Controls.Add(Me.lblGrossValue, 2, 0)
        Me.tlpFields.Controls.Add(Me.lblCostValue, 3, 0)
        Me.tlpFields.Location = New System.Drawing.Point(0, 0)
        Me.tlpFields.Name = "tlpFields"
        Me.tlpFields.RowCount = 1
        Me.tlpFields.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 187.0!))
        Me.tlpFields.Size = New System.Drawing.Size(740, 21)
        Me.tlpFields.TabIndex = 6
        '
        'lblVATValue
        '
        Me.lblVATValue.AutoSize = True
        Me.lblVATValue.Location = New System.Drawing.Point(118, 0)
        Me.lblVATValue.Name = "lblVATValue"
        Me.lblVATValue.Size = New System.Drawing.Size(31, 13)
        Me.lblVATValue.TabIndex = 7
        Me.lblVATValue.Text = "VAT:"
        '
        'lblGrossValue
        '
        Me.lblGrossValue.AutoSize = True
        Me.lblGrossValue.Location = New System.Drawing.Point(233, 0)
        Me.lblGrossValue.Name = "lblGrossValue"
        Me.lblGrossValue.Size = New System.Drawing.Size(37, 13)
        Me.lblGrossValue.TabIndex = 8
        Me.lblGrossValue.Text = "Gross:"
        '
        'ucBasketSummaryWithVAT
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.tlpFields)
        Me.Name = "ucBasketSummaryWithVAT"
        Me.Size = New System.Drawing.Size(736, 21)
        Me.tlpFields.ResumeLayout(False)
        Me.tlpFields.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lblGoodsValue As System.Windows.Forms.Label
    Friend WithEvents lblCostValue As System.Windows.Forms.Label
    Friend WithEvents lblMargin As System.Windows.Forms.Label
    Friend WithEvents lblMass As System.Windows.Forms.Label
    Friend WithEvents tlpFields As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents lblVATValue As System.Windows.Forms.Label
    Friend WithEvents lblGrossValue As System.Windows.Forms.Label

End Class
