Namespace Global.FenbeNix.Net

    ''' <summary>
    ''' Base of the library's message boxes (about, credits, error): the application name and
    ''' build at the top left, optional Melviza and FenbeNix logos at the top right, and an OK
    ''' button along the bottom. Derived forms place their controls from about y = 46 down to 44
    ''' pixels above the bottom edge. lblAppName and lblAppBuild sit directly on the form, so
    ''' derived designers can size and reorder them.
    ''' </summary>
    Public Class frmMasterMessage
        Inherits System.Windows.Forms.Form

        Private components As System.ComponentModel.IContainer

        ''' <summary>
        ''' AutoSize labels: their width follows the text assigned through FormAppName and
        ''' FormAppBuild instead of a fixed size.
        ''' </summary>
        Protected Friend WithEvents lblAppName As System.Windows.Forms.Label
        Protected Friend WithEvents lblAppBuild As System.Windows.Forms.Label
        Friend WithEvents picMelvizaLogo As System.Windows.Forms.PictureBox
        Friend WithEvents picFenbeNixLogo As System.Windows.Forms.PictureBox
        Friend WithEvents pnlButtons As System.Windows.Forms.Panel
        Friend WithEvents btnOK As System.Windows.Forms.Button

        ''' <summary>
        ''' Backing values of the properties below. The string setters store Nothing as "", and both
        ''' logo flags start False to match the hidden picture boxes.
        ''' </summary>
        Private mstrFormCaption As String = ""
        Private mstrFormAppName As String = ""
        Private mstrFormAppBuild As String = ""
        Private mblnMelvizaLogoVisible As Boolean = False
        Private mblnFenbeNixLogoVisible As Boolean = False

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
            Me.lblAppName = New System.Windows.Forms.Label()
            Me.lblAppBuild = New System.Windows.Forms.Label()
            Me.picMelvizaLogo = New System.Windows.Forms.PictureBox()
            Me.picFenbeNixLogo = New System.Windows.Forms.PictureBox()
            Me.pnlButtons = New System.Windows.Forms.Panel()
            Me.btnOK = New System.Windows.Forms.Button()
            Me.pnlButtons.SuspendLayout()
            Me.SuspendLayout()
            '
            'lblAppName
            '
            Me.lblAppName.AutoSize = True
            Me.lblAppName.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold)
            Me.lblAppName.Location = New System.Drawing.Point(10, 8)
            Me.lblAppName.Name = "lblAppName"
            '
            'lblAppBuild
            '
            Me.lblAppBuild.AutoSize = True
            Me.lblAppBuild.Location = New System.Drawing.Point(12, 27)
            Me.lblAppBuild.Name = "lblAppBuild"
            '
            'picMelvizaLogo
            '
            Me.picMelvizaLogo.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.picMelvizaLogo.Location = New System.Drawing.Point(300, 6)
            Me.picMelvizaLogo.Name = "picMelvizaLogo"
            Me.picMelvizaLogo.Size = New System.Drawing.Size(32, 32)
            Me.picMelvizaLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
            Me.picMelvizaLogo.Visible = False
            '
            'picFenbeNixLogo
            '
            Me.picFenbeNixLogo.Anchor = CType(System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.picFenbeNixLogo.Location = New System.Drawing.Point(338, 6)
            Me.picFenbeNixLogo.Name = "picFenbeNixLogo"
            Me.picFenbeNixLogo.Size = New System.Drawing.Size(32, 32)
            Me.picFenbeNixLogo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
            Me.picFenbeNixLogo.Visible = False
            '
            'btnOK
            '
            Me.btnOK.Anchor = CType(System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.btnOK.Location = New System.Drawing.Point(293, 9)
            Me.btnOK.Name = "btnOK"
            Me.btnOK.Size = New System.Drawing.Size(75, 23)
            Me.btnOK.TabIndex = 0
            Me.btnOK.Text = "&OK"
            Me.btnOK.UseVisualStyleBackColor = True
            '
            'pnlButtons
            '
            Me.pnlButtons.Controls.Add(Me.btnOK)
            Me.pnlButtons.Dock = System.Windows.Forms.DockStyle.Bottom
            Me.pnlButtons.Location = New System.Drawing.Point(0, 156)
            Me.pnlButtons.Name = "pnlButtons"
            Me.pnlButtons.Size = New System.Drawing.Size(380, 40)
            Me.pnlButtons.TabIndex = 1000
            '
            'frmMasterMessage
            '
            Me.AcceptButton = Me.btnOK
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
            Me.CancelButton = Me.btnOK
            Me.ClientSize = New System.Drawing.Size(380, 196)
            Me.Controls.Add(Me.pnlButtons)
            Me.Controls.Add(Me.picFenbeNixLogo)
            Me.Controls.Add(Me.picMelvizaLogo)
            Me.Controls.Add(Me.lblAppBuild)
            Me.Controls.Add(Me.lblAppName)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmMasterMessage"
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.pnlButtons.ResumeLayout(False)
            Me.ResumeLayout(False)
            Me.PerformLayout()
        End Sub

        ''' <summary>
        ''' Title of the message; also the window title.
        ''' </summary>
        Public Property FormCaption() As String
            Get
                Return mstrFormCaption
            End Get
            Set(ByVal value As String)
                mstrFormCaption = If(value, "")
                ' Unlike the dialog base, no label shows the caption here; it appears only in the
                ' window title.
                Me.Text = mstrFormCaption
            End Set
        End Property

        Public Property FormAppName() As String
            Get
                Return mstrFormAppName
            End Get
            Set(ByVal value As String)
                ' Shown in the bold label at the top left; Nothing becomes an empty string.
                mstrFormAppName = If(value, "")
                lblAppName.Text = mstrFormAppName
            End Set
        End Property

        Public Property FormAppBuild() As String
            Get
                Return mstrFormAppBuild
            End Get
            Set(ByVal value As String)
                mstrFormAppBuild = If(value, "")
                lblAppBuild.Text = mstrFormAppBuild
            End Set
        End Property

        ''' <summary>
        ''' Setting True shows the logo at the top right. Setting False only hides it and keeps any
        ''' loaded image for the next time.
        ''' </summary>
        Public Property MelvizaLogoVisible() As Boolean
            Get
                Return mblnMelvizaLogoVisible
            End Get
            Set(ByVal value As Boolean)
                mblnMelvizaLogoVisible = value
                ' The image is loaded from the shared resources only when the logo is shown while
                ' the box is still empty. A failed load is swallowed, leaving a blank box that is
                ' still made visible below.
                If value AndAlso picMelvizaLogo.Image Is Nothing Then
                    Try
                        picMelvizaLogo.Image = Global.FenbeNix.Common.My.Resources.Resources.MelvizaTiny
                    Catch ex As Exception
                    End Try
                End If
                picMelvizaLogo.Visible = value
            End Set
        End Property

        Public Property FenbeNixLogoVisible() As Boolean
            Get
                Return mblnFenbeNixLogoVisible
            End Get
            Set(ByVal value As Boolean)
                mblnFenbeNixLogoVisible = value
                ' Same lazy load and swallowed failure as the other logo, with its own image.
                If value AndAlso picFenbeNixLogo.Image Is Nothing Then
                    Try
                        picFenbeNixLogo.Image = Global.FenbeNix.Common.My.Resources.Resources.P_Ex_Logo_and_Icon_32x32
                    Catch ex As Exception
                    End Try
                End If
                picFenbeNixLogo.Visible = value
            End Set
        End Property

        ''' <summary>
        ''' OK is both AcceptButton and CancelButton and carries DialogResult OK, so Enter and
        ''' Escape also end the message with OK.
        ''' </summary>
        Private Sub btnOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnOK.Click
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            If Not Me.Modal Then Me.Close()
        End Sub

    End Class

End Namespace
