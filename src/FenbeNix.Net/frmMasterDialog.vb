Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Base of the library's dialogs: a header (caption and comment) across the top and OK and
    ''' Cancel buttons along the bottom. Derived forms place their own controls between the two
    ''' (from about y = 46 down to 44 pixels above the bottom edge).
    ''' OK sets DialogResult OK and closes; Cancel sets DialogResult Cancel and closes, so
    ''' FormClosing can test DialogResult (and cancel the close to keep the dialog open).
    ''' When a derived form handles TakeActionNow, OK raises that event instead and the form
    ''' decides itself whether to close.
    ''' </summary>
    Public Class frmMasterDialog
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Raised by OK in place of the default close whenever at least one handler is attached. OK
        ''' then neither sets DialogResult nor closes, so the handler must do whichever it needs.
        ''' </summary>
        Public Event TakeActionNow()

        Private components As System.ComponentModel.IContainer

        Friend WithEvents pnlHeader As System.Windows.Forms.Panel
        Friend WithEvents lblFormCaption As System.Windows.Forms.Label
        Friend WithEvents lblFormComment As System.Windows.Forms.Label
        Friend WithEvents pnlButtons As System.Windows.Forms.Panel
        Friend WithEvents btnOK As System.Windows.Forms.Button
        Friend WithEvents btnCancel As System.Windows.Forms.Button

        ''' <summary>
        ''' The property setters store Nothing as an empty string, so the getters can be compared
        ''' with "" without a null check.
        ''' </summary>
        Private mstrFormCaption As String = ""
        Private mstrFormComment As String = ""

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
            Me.lblFormComment = New System.Windows.Forms.Label()
            Me.pnlButtons = New System.Windows.Forms.Panel()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.btnCancel = New System.Windows.Forms.Button()
            Me.pnlHeader.SuspendLayout()
            Me.pnlButtons.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblFormCaption
            '
            Me.lblFormCaption.AutoEllipsis = True
            Me.lblFormCaption.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
            Me.lblFormCaption.Location = New System.Drawing.Point(10, 5)
            Me.lblFormCaption.Name = "lblFormCaption"
            Me.lblFormCaption.Size = New System.Drawing.Size(360, 18)
            Me.lblFormCaption.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            '
            'lblFormComment
            '
            Me.lblFormComment.AutoEllipsis = True
            Me.lblFormComment.Location = New System.Drawing.Point(12, 24)
            Me.lblFormComment.Name = "lblFormComment"
            Me.lblFormComment.Size = New System.Drawing.Size(358, 16)
            Me.lblFormComment.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            '
            'pnlHeader
            '
            Me.pnlHeader.BackColor = System.Drawing.SystemColors.Window
            Me.pnlHeader.Controls.Add(Me.lblFormCaption)
            Me.pnlHeader.Controls.Add(Me.lblFormComment)
            Me.pnlHeader.Dock = System.Windows.Forms.DockStyle.Top
            Me.pnlHeader.Location = New System.Drawing.Point(0, 0)
            Me.pnlHeader.Name = "pnlHeader"
            Me.pnlHeader.Size = New System.Drawing.Size(380, 44)
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.btnOK.Location = New System.Drawing.Point(212, 9)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 0
            Me.btnOK.Text = "&OK"
            Me.btnOK.UseVisualStyleBackColor = True
            '
            'btnCancel
            '
            Me.btnCancel.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.btnCancel.Location = New System.Drawing.Point(293, 9)
            Me.btnCancel.Name = "btnCancel"
            Me.btnCancel.Size = New System.Drawing.Size(75, 23)
            Me.btnCancel.TabIndex = 1
            Me.btnCancel.Text = "&Cancel"
            Me.btnCancel.UseVisualStyleBackColor = True
            '
            'pnlButtons
            '
            Me.pnlButtons.Controls.Add(Me.btnOK)
            Me.pnlButtons.Controls.Add(Me.btnCancel)
            Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.pnlButtons.Location = New System.Drawing.Point(0, 156)
            Me.pnlButtons.Name = "pnlButtons"
            Me.pnlButtons.Size = New System.Drawing.Size(380, 40)
            Me.pnlButtons.TabIndex = 1000
            '
            'frmMasterDialog
            '
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.CancelButton = Me.btnCancel
            Me.ClientSize = New System.Drawing.Size(380, 196)
            Me.Controls.Add(Me.pnlButtons)
            Me.Controls.Add(Me.pnlHeader)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmMasterDialog"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.pnlHeader.ResumeLayout(False)
            Me.pnlButtons.ResumeLayout(False)
            Me.ResumeLayout(False)
        End Sub

        ''' <summary>
        ''' Bold header line; also the window title.
        ''' </summary>
        Public Property FormCaption() As String
            Get
                Return mstrFormCaption
            End Get
            Set(ByVal value As String)
                mstrFormCaption = If(value, "")
                lblFormCaption.Text = mstrFormCaption
                ' The caption also becomes the window title, so setting this one property updates
                ' both.
                Me.Text = mstrFormCaption
            End Set
        End Property

        ''' <summary>
        ''' Second header line under the caption.
        ''' </summary>
        Public Property FormComment() As String
            Get
                Return mstrFormComment
            End Get
            Set(ByVal value As String)
                mstrFormComment = If(value, "")
                lblFormComment.Text = mstrFormComment
            End Set
        End Property

        ''' <summary>
        ''' Leaves only Cancel usable (e.g. when there is nothing to confirm).
        ''' </summary>
        Public Sub DisableOKButton()
            btnOK.Enabled = False
        End Sub

        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
            ' TakeActionNowEvent is the hidden delegate field Visual Basic declares for the event.
            ' It is Nothing while no handler is attached, so such forms fall through to the
            ' ordinary OK behaviour below.
            If TakeActionNowEvent IsNot Nothing Then
                ' The derived form acts on OK itself and decides whether to close.
                RaiseEvent TakeActionNow()
                Return
            End If
            ' Under ShowDialog, assigning a DialogResult other than None closes the form by
            ' itself, so Close is needed only when the form was shown modelessly with Show.
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            If Not Me.Modal Then Me.Close()
        End Sub

        Private Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click
            ' Same pattern as OK. The Escape key reaches this button too, because it is the form's
            ' CancelButton.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            If Not Me.Modal Then Me.Close()
        End Sub

    End Class

End Namespace
