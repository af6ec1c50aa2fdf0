''' <summary>
''' Presents a two-option dialog. The caller sets Choices and DatabaseLogon before showing it. On
''' Load, the first two choices label the radio buttons. When the dialog closes with OK, a selection
''' is required, and the matching choice string is stored for SelectedChoice.
''' </summary>
Public Class frmChooseOption

    Private mdl As FenbeNix.Common.clsDatabaseLogon
    Private mstrChoices() As String

    Private mstrSelectedChoice As String

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Choices must be set before the form loads and must hold at least two entries, or
        ' indexing fails here.
        rbChoice1.Text = mstrChoices(0)
        rbChoice2.Text = mstrChoices(1)

    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cleared first so that any close other than a valid OK leaves SelectedChoice empty.
        mstrSelectedChoice = ""
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            If rbChoice1.Checked = False And rbChoice2.Checked = False Then
                MessageBox.Show("You must select one option!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                ' Cancelling the close keeps the dialog open until the user picks an option or
                ' closes without OK.
                e.Cancel = True
                Return
            Else
                If rbChoice1.Checked Then mstrSelectedChoice = mstrChoices(0)
                If rbChoice2.Checked Then mstrSelectedChoice = mstrChoices(1)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Set the database logon information.
    ''' </summary>
    Public WriteOnly Property DatabaseLogon() As FenbeNix.Common.clsDatabaseLogon
        Set(ByVal value As FenbeNix.Common.clsDatabaseLogon)
            mdl = value
        End Set
    End Property


    Public WriteOnly Property Choices() As String()
        Set(ByVal value As String())
            mstrChoices = value
        End Set
    End Property

    ''' <summary>
    ''' Get the selected choice
    ''' </summary>
    Public ReadOnly Property SelectedChoice() As String
        Get
            Return mstrSelectedChoice
        End Get
    End Property

End Class
