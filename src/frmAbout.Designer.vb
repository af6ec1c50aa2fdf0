<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAbout
    Inherits FenbeNix.Net.frmMasterMessage

    'Form overrides dispose to clean up the component list.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmAbout))
        Me.lblCredits = New System.Windows.Forms.Label()
        Me.lblExtraInfo = New System.Windows.Forms.Label()
        Me.llblURL = New System.Windows.Forms.LinkLabel()
        Me.gbSystemInfo = New System.Windows.Forms.GroupBox()
        Me.lblSQLVerData = New System.Windows.Forms.Label()
        Me.lblSQLVer = New System.Windows.Forms.Label()
        Me.lblUpdateLocData = New System.Windows.Forms.Label()
        Me.lblUpdateLoc = New System.Windows.Forms.Label()
        Me.lblWinVerData = New System.Windows.Forms.Label()
        Me.lblWinVer = New System.Windows.Forms.Label()
        Me.WebBrowserEx1 = New Kleinma.Controls.WebBrowserEx()
        Me.gbSystemInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblAppName
        '
        Me.lblAppName.Size = New System.Drawing.Size(0, 16)
        Me.lblAppName.Text = ""
        '
        'lblAppBuild
        '
        Me.lblAppBuild.Size = New System.Drawing.Size(0, 13)
        Me.lblAppBuild.Text = ""
        '
        'lblCredits
        '
        Me.lblCredits.BackColor = System.Drawing.SystemColors.Control
        Me.lblCredits.Cursor = System.Windows.Forms.Cursors.Default
        Me.lblCredits.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblCredits.ForeColor = System.Drawing.SystemColors.ControlText
        Me.lblCredits.Location = New System.Drawing.Point(15, 50)
        Me.lblCredits.Name = "lblCredits"
        Me.lblCredits.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.lblCredits.Size = New System.Drawing.Size(287, 89)
        Me.lblCredits.TabIndex = 7
        Me.lblCredits.Text = "Line 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 5" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 6"
        '
        'lblExtraInfo
        '
        Me.lblExtraInfo.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblExtraInfo.Location = New System.Drawing.Point(12, 169)
        Me.lblExtraInfo.Name = "lblExtraInfo"
        Me.lblExtraInfo.Size = New System.Drawing.Size(290, 148)
        Me.lblExtraInfo.TabIndex = 39
        Me.lblExtraInfo.Text = "Line 1" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 2" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 3" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 4" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 5" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 6" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 7" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 8" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line 9" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Line" & _
            " 10"
        '
        'llblURL
        '
        Me.llblURL.AutoSize = True
        Me.llblURL.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.llblURL.Location = New System.Drawing.Point(12, 147)
        Me.llblURL.Name = "llblURL"
        Me.llblURL.Size = New System.Drawing.Size(138, 14)
        Me.llblURL.TabIndex = 40
        Me.llblURL.TabStop = True
        Me.llblURL.Text = "www2.melviza.example"
        '
        'gbSystemInfo
        '
        Me.gbSystemInfo.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbSystemInfo.Controls.Add(Me.lblSQLVerData)
        Me.gbSystemInfo.Controls.Add(Me.lblSQLVer)
        Me.gbSystemInfo.Controls.Add(Me.lblUpdateLocData)
        Me.gbSystemInfo.Controls.Add(Me.lblUpdateLoc)
        Me.gbSystemInfo.Controls.Add(Me.lblWinVerData)
        Me.gbSystemInfo.Controls.Add(Me.lblWinVer)
        Me.gbSystemInfo.Location = New System.Drawing.Point(12, 324)
        Me.gbSystemInfo.Name = "gbSystemInfo"
        Me.gbSystemInfo.Size = New System.Drawing.Size(759, 202)
        Me.gbSystemInfo.TabIndex = 41
        Me.gbSystemInfo.TabStop = False
        Me.gbSystemInfo.Text = "System Info"
        '
        'lblSQLVerData
        '
        Me.lblSQLVerData.AutoSize = True
        Me.lblSQLVerData.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLVerData.Location = New System.Drawing.Point(118, 88)
        Me.lblSQLVerData.Name = "lblSQLVerData"
        Me.lblSQLVerData.Size = New System.Drawing.Size(122, 14)
        Me.lblSQLVerData.TabIndex = 0
        Me.lblSQLVerData.Text = "SQL Server 6.5 (ha ha)"
        '
        'lblSQLVer
        '
        Me.lblSQLVer.AutoSize = True
        Me.lblSQLVer.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblSQLVer.Location = New System.Drawing.Point(12, 88)
        Me.lblSQLVer.Name = "lblSQLVer"
        Me.lblSQLVer.Size = New System.Drawing.Size(108, 14)
        Me.lblSQLVer.TabIndex = 0
        Me.lblSQLVer.Text = "SQL Server version:"
        '
        'lblUpdateLocData
        '
        Me.lblUpdateLocData.AutoSize = True
        Me.lblUpdateLocData.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateLocData.Location = New System.Drawing.Point(118, 20)
        Me.lblUpdateLocData.Name = "lblUpdateLocData"
        Me.lblUpdateLocData.Size = New System.Drawing.Size(100, 14)
        Me.lblUpdateLocData.TabIndex = 0
        Me.lblUpdateLocData.Text = "A:\Install (ha ha)"
        '
        'lblUpdateLoc
        '
        Me.lblUpdateLoc.AutoSize = True
        Me.lblUpdateLoc.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblUpdateLoc.Location = New System.Drawing.Point(12, 20)
        Me.lblUpdateLoc.Name = "lblUpdateLoc"
        Me.lblUpdateLoc.Size = New System.Drawing.Size(93, 14)
        Me.lblUpdateLoc.TabIndex = 0
        Me.lblUpdateLoc.Text = "Install location:"
        '
        'lblWinVerData
        '
        Me.lblWinVerData.AutoSize = True
        Me.lblWinVerData.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWinVerData.Location = New System.Drawing.Point(118, 65)
        Me.lblWinVerData.Name = "lblWinVerData"
        Me.lblWinVerData.Size = New System.Drawing.Size(124, 14)
        Me.lblWinVerData.TabIndex = 0
        Me.lblWinVerData.Text = "Windows 3.11 (ha ha)"
        '
        'lblWinVer
        '
        Me.lblWinVer.AutoSize = True
        Me.lblWinVer.Font = New System.Drawing.Font("Calibri", 9.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblWinVer.Location = New System.Drawing.Point(12, 65)
        Me.lblWinVer.Name = "lblWinVer"
        Me.lblWinVer.Size = New System.Drawing.Size(104, 14)
        Me.lblWinVer.TabIndex = 0
        Me.lblWinVer.Text = "Windows version:"
        '
        'WebBrowserEx1
        '
        Me.WebBrowserEx1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.WebBrowserEx1.Location = New System.Drawing.Point(308, 49)
        Me.WebBrowserEx1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowserEx1.Name = "WebBrowserEx1"
        Me.WebBrowserEx1.ScrollBarsEnabled = False
        Me.WebBrowserEx1.Size = New System.Drawing.Size(463, 269)
        Me.WebBrowserEx1.TabIndex = 30
        '
        'frmAbout
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(783, 586)
        Me.Controls.Add(Me.gbSystemInfo)
        Me.Controls.Add(Me.llblURL)
        Me.Controls.Add(Me.lblExtraInfo)
        Me.Controls.Add(Me.WebBrowserEx1)
        Me.Controls.Add(Me.lblCredits)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmAbout"
        Me.Text = "About "
        Me.Controls.SetChildIndex(Me.lblAppBuild, 0)
        Me.Controls.SetChildIndex(Me.lblAppName, 0)
        Me.Controls.SetChildIndex(Me.lblCredits, 0)
        Me.Controls.SetChildIndex(Me.WebBrowserEx1, 0)
        Me.Controls.SetChildIndex(Me.lblExtraInfo, 0)
        Me.Controls.SetChildIndex(Me.llblURL, 0)
        Me.Controls.SetChildIndex(Me.gbSystemInfo, 0)
        Me.gbSystemInfo.ResumeLayout(False)
        Me.gbSystemInfo.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Public WithEvents lblCredits As System.Windows.Forms.Label
    Friend WithEvents WebBrowserEx1 As Kleinma.Controls.WebBrowserEx
    Friend WithEvents lblExtraInfo As System.Windows.Forms.Label
    Friend WithEvents llblURL As System.Windows.Forms.LinkLabel
    Friend WithEvents gbSystemInfo As System.Windows.Forms.GroupBox
    Friend WithEvents lblWinVerData As System.Windows.Forms.Label
    Friend WithEvents lblWinVer As System.Windows.Forms.Label
    Friend WithEvents lblSQLVerData As System.Windows.Forms.Label
    Friend WithEvents lblSQLVer As System.Windows.Forms.Label
    Friend WithEvents lblUpdateLocData As System.Windows.Forms.Label
    Friend WithEvents lblUpdateLoc As System.Windows.Forms.Label

End Class
