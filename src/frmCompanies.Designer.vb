<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmCompanies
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
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lvwCompanies = New System.Windows.Forms.ListView
        Me.colCode = New System.Windows.Forms.ColumnHeader
        Me.colName = New System.Windows.Forms.ColumnHeader
        Me.colCurrency = New System.Windows.Forms.ColumnHeader
        Me.SuspendLayout()
        '
        'lvwCompanies
        '
        Me.lvwCompanies.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lvwCompanies.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.colCode, Me.colName, Me.colCurrency})
        Me.lvwCompanies.FullRowSelect = True
        Me.lvwCompanies.HideSelection = False
        Me.lvwCompanies.Location = New System.Drawing.Point(12, 52)
        Me.lvwCompanies.MultiSelect = False
        Me.lvwCompanies.Name = "lvwCompanies"
        Me.lvwCompanies.Size = New System.Drawing.Size(356, 200)
        Me.lvwCompanies.TabIndex = 0
        Me.lvwCompanies.UseCompatibleStateImageBehavior = False
        Me.lvwCompanies.View = System.Windows.Forms.View.Details
        '
        'colCode
        '
        Me.colCode.Text = "Code"
        Me.colCode.Width = 80
        '
        'colName
        '
        Me.colName.Text = "Company"
        Me.colName.Width = 200
        '
        'colCurrency
        '
        Me.colCurrency.Text = "Currency"
        Me.colCurrency.Width = 70
        '
        'frmCompanies
        '
        Me.ClientSize = New System.Drawing.Size(380, 300)
        Me.Controls.Add(Me.lvwCompanies)
        Me.Name = "frmCompanies"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Companies"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents lvwCompanies As System.Windows.Forms.ListView
    Friend WithEvents colCode As System.Windows.Forms.ColumnHeader
    Friend WithEvents colName As System.Windows.Forms.ColumnHeader
    Friend WithEvents colCurrency As System.Windows.Forms.ColumnHeader
End Class
