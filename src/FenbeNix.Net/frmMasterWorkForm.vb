Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Base of the library's work windows: a header across the top (the window title, hidden
    ''' with TopBitsVisible = False) and a bar along the bottom holding a help link (shown when
    ''' WebHelpURL is set), the action button (raises TakeActionNow) and Close.
    ''' Derived forms place their controls from about y = 46 down to 50 pixels above the bottom
    ''' edge; without the header they move up 40 pixels themselves.
    ''' </summary>
    Public Class frmMasterWorkForm
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Raised by the action button. Unlike the dialog base, nothing else happens on that click,
        ''' so the handler decides whether to set a DialogResult or close.
        ''' </summary>
        Public Event TakeActionNow()

        Private components As System.ComponentModel.IContainer

        Friend WithEvents pnlHeader As System.Windows.Forms.Panel
        Friend WithEvents lblFormCaption As System.Windows.Forms.Label
        Friend WithEvents pnlButtons As System.Windows.Forms.Panel
        Friend WithEvents lnkHelp As System.Windows.Forms.LinkLabel
        Friend WithEvents btnAction As System.Windows.Forms.Button
        Friend WithEvents btnClose As System.Windows.Forms.Button

        Private mstrWebHelpURL As String = ""
        Private mblnTopBitsVisible As Boolean = True
        Private mblnActionButtonVisible As Boolean = True
        ''' <summary>
        ''' True once ActionButtonVisible has been assigned. OnLoad then leaves the caller's choice
        ''' alone instead of deriving visibility from the event handlers.
        ''' </summary>
        Private mblnActionButtonSet As Boolean = False

        Public Sub New()
            MyBase.New()
            InitializeComponent()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.pnlHeader = New System.Windows.Forms.Panel()
            Me.lblFormCaption = New System.Windows.Forms.Label()
            Me.pnlButtons = New System.Windows.Forms.Panel()
            Me.lnkHelp = New System.Windows.Forms.LinkLabel()
            Me.btnAction = New System.Windows.Forms.Button()
            Me.btnClose = New System.Windows.Forms.Button()
            Me.pnlHeader.SuspendLayout()
            Me.pnlButtons.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblFormCaption
            '
            Me.lblFormCaption.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.lblFormCaption.AutoEllipsis = True
            Me.lblFormCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
            Me.lblFormCaption.Location = New System.Drawing.Point(10, 12)
            Me.lblFormCaption.Name = "lblFormCaption"
            Me.lblFormCaption.Size = New System.Drawing.Size(580, 20)
            '
            'pnlHeader
            '
            Me.pnlHeader.BackColor = System.Drawing.SystemColors.Window
            Me.pnlHeader.Controls.Add(Me.lblFormCaption)
            Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
            Me.pnlHeader.Name = "pnlHeader"
            Me.pnlHeader.Size = New System.Drawing.Size(600, 44)
            '
            'lnkHelp
            '
            Me.lnkHelp.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
            Me.lnkHelp.AutoSize = True
            Me.lnkHelp.Location = New System.Drawing.Point(12, 19)
            Me.lnkHelp.Name = "lnkHelp"
            Me.lnkHelp.TabIndex = 2
            Me.lnkHelp.TabStop = True
            Me.lnkHelp.Text = "Help"
            Me.lnkHelp.Visible = False
            '
            'btnAction
            '
            Me.btnAction.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.btnAction.Location = New System.Drawing.Point(432, 14)
            Me.btnAction.Name = "btnAction"
            Me.btnAction.Size = New System.Drawing.Size(75, 23)
            Me.btnAction.TabIndex = 0
            Me.btnAction.Text = "&OK"
            Me.btnAction.UseVisualStyleBackColor = True
            '
            'btnClose
            '
            Me.btnClose.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.btnClose.Location = New System.Drawing.Point(513, 14)
            Me.btnClose.Name = "btnClose"
            Me.btnClose.Size = New System.Drawing.Size(75, 23)
            Me.btnClose.TabIndex = 1
            Me.btnClose.Text = "&Close"
            Me.btnClose.UseVisualStyleBackColor = True
            '
            'pnlButtons
            '
            Me.pnlButtons.Controls.Add(Me.lnkHelp)
            Me.pnlButtons.Controls.Add(Me.btnAction)
            Me.pnlButtons.Controls.Add(Me.btnClose)
            Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.pnlButtons.Location = New System.Drawing.Point(0, 350)
            Me.pnlButtons.Name = "pnlButtons"
            Me.pnlButtons.Size = New System.Drawing.Size(600, 50)
            Me.pnlButtons.TabIndex = 1000
            '
            'frmMasterWorkForm
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.ClientSize = New System.Drawing.Size(600, 400)
            Me.Controls.Add(Me.pnlButtons)
            Me.Controls.Add(Me.pnlHeader)
            Me.Name = "frmMasterWorkForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
            Me.pnlHeader.ResumeLayout(False)
            Me.pnlButtons.ResumeLayout(False)
            Me.pnlButtons.PerformLayout()
            Me.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Address of this window's help page; the Help link shows only when it is set.
        ''' </summary>
        Public Property WebHelpURL() As String
            Get
                Return mstrWebHelpURL
            End Get
            Set(ByVal value As String)
                mstrWebHelpURL = If(value, "")
                ' An empty or Nothing address hides the link, and the click handler also ignores a
                ' click while the address is empty.
                lnkHelp.Visible = (mstrWebHelpURL <> "")
            End Set
        End Property

        ''' <summary>
        ''' Whether the header across the top is shown (default True). Set it before the form
        ''' loads; derived forms read it in Load to move their controls up.
        ''' </summary>
        Public Property TopBitsVisible() As Boolean
            Get
                Return mblnTopBitsVisible
            End Get
            Set(ByVal value As Boolean)
                mblnTopBitsVisible = value
                pnlHeader.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' Whether the action button (which raises TakeActionNow) is shown. Unless set, it shows
        ''' only when the form handles TakeActionNow.
        ''' </summary>
        Public Property ActionButtonVisible() As Boolean
            Get
                Return mblnActionButtonVisible
            End Get
            Set(ByVal value As Boolean)
                mblnActionButtonSet = True
                mblnActionButtonVisible = value
                btnAction.Visible = value
            End Set
        End Property

        Protected Overrides Sub OnLoad(ByVal e As System.EventArgs)
            If Not mblnActionButtonSet Then
                ' The default is decided at Load rather than in the constructor. A handler
                ' attached by then shows the button; one attached later leaves it hidden unless
                ' ActionButtonVisible is set.
                mblnActionButtonVisible = (TakeActionNowEvent IsNot Nothing)
                btnAction.Visible = mblnActionButtonVisible
            End If
            MyBase.OnLoad(e)
        End Sub

        ''' <summary>
        ''' Keeps the header label equal to the window title on every change of Text, including the
        ''' first assignment by a derived form or caller.
        ''' </summary>
        Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)
            MyBase.OnTextChanged(e)
            lblFormCaption.Text = Me.Text
        End Sub

        Private Sub btnAction_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAction.Click
            RaiseEvent TakeActionNow()
        End Sub

        Private Sub btnClose_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnClose.Click
            ' Closing reports Cancel. Under ShowDialog the assignment alone closes the form, so
            ' Close is called only for a modeless window.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            If Not Me.Modal Then Me.Close()
        End Sub

        Private Sub lnkHelp_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lnkHelp.LinkClicked
            If mstrWebHelpURL = "" Then Return
            Try
                ' Process.Start opens the address with the program registered for it. Any failure
                ' is shown to the user with the exception's message instead of being thrown.
                Process.Start(mstrWebHelpURL)
            Catch ex As Exception
                MessageBox.Show("Unable to open the help page " & mstrWebHelpURL & ":" & vbCrLf & ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End Try
        End Sub

    End Class

End Namespace
