' Shows a warning with a "don't show again" check box. Every time the form closes, by any route,
' it saves the box's state as the string "True" or "False" through
' ssRegistryServices.ssSaveSetting. The setting's location is given by RegApplication, RegSection
' and RegKey, which the caller sets before showing the form.
Imports System.Windows.Forms

Public Class frmWarning

    Private mstrWarningText As String
    Private mstrRegApplication As String
    Private mstrRegSection As String
    Private mstrRegKey As String

#Region " Form Events "
    Private Sub frmWarning_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' The text is copied only at load, so setting WarningText after the form is shown does not
        ' change the label.
        lblWarning.Text = mstrWarningText

    End Sub

    Private Sub frmWarning_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' This runs without checking DialogResult, so closing the form by any route writes the
        ' setting.
        Call FenbeNix.Net.ssRegistryServices.ssSaveSetting(mstrRegApplication, _
                                                      mstrRegSection, _
                                                      mstrRegKey, _
                                                      chkDontShowAgain.Checked.ToString)


    End Sub

#End Region

#Region " Properties "

    Public Property WarningText() As String
        Get
            Return mstrWarningText
        End Get
        Set(ByVal Value As String)
            mstrWarningText = Value
        End Set
    End Property

    Public Property RegApplication() As String
        Get
            Return mstrRegApplication
        End Get
        Set(ByVal Value As String)
            mstrRegApplication = Value
        End Set
    End Property

    Public Property RegSection() As String
        Get
            Return mstrRegSection
        End Get
        Set(ByVal Value As String)
            mstrRegSection = Value
        End Set
    End Property

    Public Property RegKey() As String
        Get
            Return mstrRegKey
        End Get
        Set(ByVal Value As String)
            mstrRegKey = Value
        End Set
    End Property

#End Region

End Class
