<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMaintainMessageMasters
    Inherits Net.frmMasterWorkForm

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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMaintainMessageMasters))
        Me.lstMessages = New System.Windows.Forms.ListBox()
        Me.gbMessages = New System.Windows.Forms.GroupBox()
        Me.btnDeleteMessage = New System.Windows.Forms.Button()
        Me.btnAddMessage = New System.Windows.Forms.Button()
        Me.txtAttachment = New System.Windows.Forms.TextBox()
        Me.txtSubject = New System.Windows.Forms.TextBox()
        Me.txtName = New System.Windows.Forms.TextBox()
        Me.btnViewFile = New System.Windows.Forms.Button()
        Me.btnAttachment = New System.Windows.Forms.Button()
        Me.chkDunning = New System.Windows.Forms.CheckBox()
        Me.chkPrivate = New System.Windows.Forms.CheckBox()
        Me.cboStatus = New System.Windows.Forms.ComboBox()
        Me.cboMessageType = New System.Windows.Forms.ComboBox()
        Me.lblDocStatus = New System.Windows.Forms.Label()
        Me.lblMessageType = New System.Windows.Forms.Label()
        Me.lblFileLocation = New System.Windows.Forms.Label()
        Me.lblSubject = New System.Windows.Forms.Label()
        Me.lblName = New System.Windows.Forms.Label()
        Me.gbDetails = New System.Windows.Forms.GroupBox()
        Me.txtOwner = New System.Windows.Forms.TextBox()
        Me.lblOwner = New System.Windows.Forms.Label()
        Me.lblFooter = New System.Windows.Forms.Label()
        Me.lblBody = New System.Windows.Forms.Label()
        Me.txtFooter = New System.Windows.Forms.TextBox()
        Me.txtBody = New System.Windows.Forms.TextBox()
        Me.chkQuoting = New System.Windows.Forms.CheckBox()
        Me.lblLanguage = New System.Windows.Forms.Label()
        Me.cboLanguage = New System.Windows.Forms.ComboBox()
        Me.gbMessages.SuspendLayout()
        Me.gbDetails.SuspendLayout()
        Me.SuspendLayout()
        '
        'lstMessages
        '
        Me.lstMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.lstMessages.FormattingEnabled = True
        Me.lstMessages.Location = New System.Drawing.Point(6, 22)
        Me.lstMessages.Name = "lstMessages"
        Me.lstMessages.Size = New System.Drawing.Size(171, 381)
        Me.lstMessages.TabIndex = 0
        '
        'gbMessages
        '
        Me.gbMessages.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbMessages.Controls.Add(Me.btnDeleteMessage)
        Me.gbMessages.Controls.Add(Me.btnAddMessage)
        Me.gbMessages.Controls.Add(Me.lstMessages)
        Me.gbMessages.Location = New System.Drawing.Point(12, 50)
        Me.gbMessages.Name = "gbMessages"
        Me.gbMessages.Size = New System.Drawing.Size(188, 479)
        Me.gbMessages.TabIndex = 0
        Me.gbMessages.TabStop = False
        Me.gbMessages.Text = "Print Types"
        '
        'btnDeleteMessage
        '
        Me.btnDeleteMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnDeleteMessage.Location = New System.Drawing.Point(6, 447)
        Me.btnDeleteMessage.Name = "btnDeleteMessage"
        Me.btnDeleteMessage.Size = New System.Drawing.Size(120, 23)
        Me.btnDeleteMessage.TabIndex = 2
        Me.btnDeleteMessage.Text = "Delete message"
        Me.btnDeleteMessage.UseVisualStyleBackColor = True
        '
        'btnAddMessage
        '
        Me.btnAddMessage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAddMessage.Location = New System.Drawing.Point(6, 418)
        Me.btnAddMessage.Name = "btnAddMessage"
        Me.btnAddMessage.Size = New System.Drawing.Size(120, 23)
        Me.btnAddMessage.TabIndex = 1
        Me.btnAddMessage.Text = "Add message"
        Me.btnAddMessage.UseVisualStyleBackColor = True
        '
        'txtAttachment
        '
        Me.txtAttachment.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtAttachment.Location = New System.Drawing.Point(97, 390)
        Me.txtAttachment.MaxLength = 255
        Me.txtAttachment.Name = "txtAttachment"
        Me.txtAttachment.Size = New System.Drawing.Size(443, 20)
        Me.txtAttachment.TabIndex = 9
        '
        'txtSubject
        '
        Me.txtSubject.Location = New System.Drawing.Point(97, 96)
        Me.txtSubject.MaxLength = 80
        Me.txtSubject.Name = "txtSubject"
        Me.txtSubject.Size = New System.Drawing.Size(442, 20)
        Me.txtSubject.TabIndex = 3
        '
        'txtName
        '
        Me.txtName.Location = New System.Drawing.Point(97, 17)
        Me.txtName.MaxLength = 50
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New System.Drawing.Size(272, 20)
        Me.txtName.TabIndex = 0
        '
        'btnViewFile
        '
        Me.btnViewFile.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnViewFile.Image = Global.FenbeNix.Common.My.Resources.Resources.find16
        Me.btnViewFile.Location = New System.Drawing.Point(575, 388)
        Me.btnViewFile.Name = "btnViewFile"
        Me.btnViewFile.Size = New System.Drawing.Size(26, 23)
        Me.btnViewFile.TabIndex = 11
        Me.btnViewFile.UseVisualStyleBackColor = True
        '
        'btnAttachment
        '
        Me.btnAttachment.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.btnAttachment.Image = Global.FenbeNix.Common.My.Resources.Resources.folder16
        Me.btnAttachment.Location = New System.Drawing.Point(546, 388)
        Me.btnAttachment.Name = "btnAttachment"
        Me.btnAttachment.Size = New System.Drawing.Size(26, 23)
        Me.btnAttachment.TabIndex = 10
        Me.btnAttachment.UseVisualStyleBackColor = True
        '
        'chkDunning
        '
        Me.chkDunning.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkDunning.AutoSize = True
        Me.chkDunning.Location = New System.Drawing.Point(97, 344)
        Me.chkDunning.Name = "chkDunning"
        Me.chkDunning.Size = New System.Drawing.Size(181, 17)
        Me.chkDunning.TabIndex = 7
        Me.chkDunning.Text = "Dunning (debt chasing) message"
        Me.chkDunning.UseVisualStyleBackColor = True
        '
        'chkPrivate
        '
        Me.chkPrivate.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkPrivate.AutoSize = True
        Me.chkPrivate.Location = New System.Drawing.Point(97, 321)
        Me.chkPrivate.Name = "chkPrivate"
        Me.chkPrivate.Size = New System.Drawing.Size(183, 17)
        Me.chkPrivate.TabIndex = 6
        Me.chkPrivate.Text = "Private message (for my use only)"
        Me.chkPrivate.UseVisualStyleBackColor = True
        '
        'cboStatus
        '
        Me.cboStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboStatus.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStatus.FormattingEnabled = True
        Me.cboStatus.Location = New System.Drawing.Point(97, 443)
        Me.cboStatus.Name = "cboStatus"
        Me.cboStatus.Size = New System.Drawing.Size(121, 21)
        Me.cboStatus.TabIndex = 13
        '
        'cboMessageType
        '
        Me.cboMessageType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboMessageType.FormattingEnabled = True
        Me.cboMessageType.Location = New System.Drawing.Point(97, 43)
        Me.cboMessageType.Name = "cboMessageType"
        Me.cboMessageType.Size = New System.Drawing.Size(121, 21)
        Me.cboMessageType.TabIndex = 1
        '
        'lblDocStatus
        '
        Me.lblDocStatus.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblDocStatus.AutoSize = True
        Me.lblDocStatus.Location = New System.Drawing.Point(12, 446)
        Me.lblDocStatus.Name = "lblDocStatus"
        Me.lblDocStatus.Size = New System.Drawing.Size(37, 13)
        Me.lblDocStatus.TabIndex = 0
        Me.lblDocStatus.Text = "Status"
        '
        'lblMessageType
        '
        Me.lblMessageType.AutoSize = True
        Me.lblMessageType.Location = New System.Drawing.Point(12, 46)
        Me.lblMessageType.Name = "lblMessageType"
        Me.lblMessageType.Size = New System.Drawing.Size(73, 13)
        Me.lblMessageType.TabIndex = 0
        Me.lblMessageType.Text = "Message type"
        '
        'lblFileLocation
        '
        Me.lblFileLocation.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFileLocation.AutoSize = True
        Me.lblFileLocation.Location = New System.Drawing.Point(12, 393)
        Me.lblFileLocation.Name = "lblFileLocation"
        Me.lblFileLocation.Size = New System.Drawing.Size(61, 13)
        Me.lblFileLocation.TabIndex = 0
        Me.lblFileLocation.Text = "Attachment"
        '
        'lblSubject
        '
        Me.lblSubject.AutoSize = True
        Me.lblSubject.Location = New System.Drawing.Point(12, 99)
        Me.lblSubject.Name = "lblSubject"
        Me.lblSubject.Size = New System.Drawing.Size(43, 13)
        Me.lblSubject.TabIndex = 0
        Me.lblSubject.Text = "Subject"
        '
        'lblName
        '
        Me.lblName.AutoSize = True
        Me.lblName.Location = New System.Drawing.Point(12, 20)
        Me.lblName.Name = "lblName"
        Me.lblName.Size = New System.Drawing.Size(79, 13)
        Me.lblName.TabIndex = 0
        Me.lblName.Text = "Message name"
        '
        'gbDetails
        '
        Me.gbDetails.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbDetails.Controls.Add(Me.cboLanguage)
        Me.gbDetails.Controls.Add(Me.lblLanguage)
        Me.gbDetails.Controls.Add(Me.txtOwner)
        Me.gbDetails.Controls.Add(Me.lblOwner)
        Me.gbDetails.Controls.Add(Me.txtName)
        Me.gbDetails.Controls.Add(Me.lblName)
        Me.gbDetails.Controls.Add(Me.lblFooter)
        Me.gbDetails.Controls.Add(Me.lblBody)
        Me.gbDetails.Controls.Add(Me.lblSubject)
        Me.gbDetails.Controls.Add(Me.lblFileLocation)
        Me.gbDetails.Controls.Add(Me.lblMessageType)
        Me.gbDetails.Controls.Add(Me.txtAttachment)
        Me.gbDetails.Controls.Add(Me.lblDocStatus)
        Me.gbDetails.Controls.Add(Me.txtFooter)
        Me.gbDetails.Controls.Add(Me.txtBody)
        Me.gbDetails.Controls.Add(Me.txtSubject)
        Me.gbDetails.Controls.Add(Me.cboMessageType)
        Me.gbDetails.Controls.Add(Me.cboStatus)
        Me.gbDetails.Controls.Add(Me.chkPrivate)
        Me.gbDetails.Controls.Add(Me.chkQuoting)
        Me.gbDetails.Controls.Add(Me.chkDunning)
        Me.gbDetails.Controls.Add(Me.btnAttachment)
        Me.gbDetails.Controls.Add(Me.btnViewFile)
        Me.gbDetails.Location = New System.Drawing.Point(210, 50)
        Me.gbDetails.Name = "gbDetails"
        Me.gbDetails.Size = New System.Drawing.Size(609, 479)
        Me.gbDetails.TabIndex = 1
        Me.gbDetails.TabStop = False
        Me.gbDetails.Text = "Details"
        '
        'txtOwner
        '
        Me.txtOwner.Location = New System.Drawing.Point(97, 70)
        Me.txtOwner.MaxLength = 20
        Me.txtOwner.Name = "txtOwner"
        Me.txtOwner.Size = New System.Drawing.Size(272, 20)
        Me.txtOwner.TabIndex = 2
        '
        'lblOwner
        '
        Me.lblOwner.AutoSize = True
        Me.lblOwner.Location = New System.Drawing.Point(12, 73)
        Me.lblOwner.Name = "lblOwner"
        Me.lblOwner.Size = New System.Drawing.Size(82, 13)
        Me.lblOwner.TabIndex = 17
        Me.lblOwner.Text = "Message owner"
        '
        'lblFooter
        '
        Me.lblFooter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.lblFooter.AutoSize = True
        Me.lblFooter.Location = New System.Drawing.Point(12, 298)
        Me.lblFooter.Name = "lblFooter"
        Me.lblFooter.Size = New System.Drawing.Size(37, 13)
        Me.lblFooter.TabIndex = 0
        Me.lblFooter.Text = "Footer"
        '
        'lblBody
        '
        Me.lblBody.AutoSize = True
        Me.lblBody.Location = New System.Drawing.Point(12, 125)
        Me.lblBody.Name = "lblBody"
        Me.lblBody.Size = New System.Drawing.Size(31, 13)
        Me.lblBody.TabIndex = 0
        Me.lblBody.Text = "Body"
        '
        'txtFooter
        '
        Me.txtFooter.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtFooter.Location = New System.Drawing.Point(97, 295)
        Me.txtFooter.MaxLength = 80
        Me.txtFooter.Name = "txtFooter"
        Me.txtFooter.Size = New System.Drawing.Size(442, 20)
        Me.txtFooter.TabIndex = 5
        '
        'txtBody
        '
        Me.txtBody.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.txtBody.Location = New System.Drawing.Point(97, 122)
        Me.txtBody.MaxLength = 8000
        Me.txtBody.Multiline = True
        Me.txtBody.Name = "txtBody"
        Me.txtBody.Size = New System.Drawing.Size(442, 167)
        Me.txtBody.TabIndex = 4
        '
        'chkQuoting
        '
        Me.chkQuoting.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.chkQuoting.AutoSize = True
        Me.chkQuoting.Location = New System.Drawing.Point(97, 367)
        Me.chkQuoting.Name = "chkQuoting"
        Me.chkQuoting.Size = New System.Drawing.Size(108, 17)
        Me.chkQuoting.TabIndex = 8
        Me.chkQuoting.Text = "Quoting message"
        Me.chkQuoting.UseVisualStyleBackColor = True
        '
        'lblLanguage
        '
        Me.lblLanguage.AutoSize = True
        Me.lblLanguage.Location = New System.Drawing.Point(12, 419)
        Me.lblLanguage.Name = "lblLanguage"
        Me.lblLanguage.Size = New System.Drawing.Size(55, 13)
        Me.lblLanguage.TabIndex = 18
        Me.lblLanguage.Text = "Language"
        '
        'cboLanguage
        '
        Me.cboLanguage.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.cboLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboLanguage.FormattingEnabled = True
        Me.cboLanguage.Location = New System.Drawing.Point(97, 416)
        Me.cboLanguage.Name = "cboLanguage"
        Me.cboLanguage.Size = New System.Drawing.Size(121, 21)
        Me.cboLanguage.TabIndex = 12
        '
        'frmMaintainMessageMasters
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.ClientSize = New System.Drawing.Size(828, 578)
        Me.Controls.Add(Me.gbDetails)
        Me.Controls.Add(Me.gbMessages)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(844, 492)
        Me.Name = "frmMaintainMessageMasters"
        Me.Text = ""
        Me.WebHelpURL = ""
        Me.Controls.SetChildIndex(Me.gbMessages, 0)
        Me.Controls.SetChildIndex(Me.gbDetails, 0)
        Me.gbMessages.ResumeLayout(False)
        Me.gbDetails.ResumeLayout(False)
        Me.gbDetails.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lstMessages As System.Windows.Forms.ListBox
    Friend WithEvents gbMessages As System.Windows.Forms.GroupBox
    Friend WithEvents btnDeleteMessage As System.Windows.Forms.Button
    Friend WithEvents btnAddMessage As System.Windows.Forms.Button
    Friend WithEvents txtAttachment As System.Windows.Forms.TextBox
    Friend WithEvents txtSubject As System.Windows.Forms.TextBox
    Friend WithEvents txtName As System.Windows.Forms.TextBox
    Friend WithEvents btnViewFile As System.Windows.Forms.Button
    Friend WithEvents btnAttachment As System.Windows.Forms.Button
    Friend WithEvents chkDunning As System.Windows.Forms.CheckBox
    Friend WithEvents chkPrivate As System.Windows.Forms.CheckBox
    Friend WithEvents cboStatus As System.Windows.Forms.ComboBox
    Friend WithEvents cboMessageType As System.Windows.Forms.ComboBox
    Friend WithEvents lblDocStatus As System.Windows.Forms.Label
    Friend WithEvents lblMessageType As System.Windows.Forms.Label
    Friend WithEvents lblFileLocation As System.Windows.Forms.Label
    Friend WithEvents lblSubject As System.Windows.Forms.Label
    Friend WithEvents lblName As System.Windows.Forms.Label
    Friend WithEvents gbDetails As System.Windows.Forms.GroupBox
    Friend WithEvents txtOwner As System.Windows.Forms.TextBox
    Friend WithEvents lblOwner As System.Windows.Forms.Label
    Friend WithEvents lblFooter As System.Windows.Forms.Label
    Friend WithEvents lblBody As System.Windows.Forms.Label
    Friend WithEvents txtFooter As System.Windows.Forms.TextBox
    Friend WithEvents txtBody As System.Windows.Forms.TextBox
    Friend WithEvents chkQuoting As System.Windows.Forms.CheckBox
    Friend WithEvents cboLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents lblLanguage As System.Windows.Forms.Label
End Class
