''' <summary>
''' Fills the about dialog with credits, caller-supplied extra text, system details and a support
''' web page when it loads. Callers should set DatabaseLogon and ExtraInfo before showing the form,
''' because Load reads both values only once. With no logon, the server version shows "Not
''' connected". The web panel first tries a remote page; if that navigation fails, NavigateError
''' switches it to a local fallback page.
''' </summary>
Public Class frmAbout
    Inherits FenbeNix.Net.frmMasterMessage
    Private mdl As clsDatabaseLogon
    Private mstrExtraInfo As String

    Private Sub frmAbout_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = Me.FormCaption

        Dim strCredits As String = "Designed by Melviza Ltd." & vbNewLine
        strCredits &= "Supported by:" & vbNewLine
        strCredits &= "Melviza Ltd" & vbNewLine
        strCredits &= "https://www.melviza.example" & vbNewLine
        strCredits &= "E: helpdesk@melviza.example" & vbNewLine
        strCredits &= "T: 01632 960000" & vbNewLine

        lblCredits.Text = strCredits
        ' If ExtraInfo was never assigned, this label is left without text.
        lblExtraInfo.Text = mstrExtraInfo

        Call PopulateSysInfo()

        Try
            ' Only exceptions thrown by this call are shown to the user; network failures arrive
            ' later through NavigateError.
            WebBrowserEx1.Navigate(New Uri("http://www2.melviza.example/support/latestSS.htm"))
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub


    Private Sub WebBrowserEx1_NavigateError(sender As Object, e As Kleinma.Controls.WebBrowserNavigateErrorEventArgs) Handles WebBrowserEx1.NavigateError
        ' Load a local page if connection to website fails.
        Try
            ' The fallback page is found relative to the application folder, so it loads without a
            ' network connection.
            WebBrowserEx1.Navigate(New Uri(My.Application.Info.DirectoryPath & "\Web Pages\sorry.htm"))
        Catch ex As Exception

        End Try

    End Sub

    Private Sub PopulateSysInfo()
        ' Populate the system information box at the bottom of the form.

        Try
            ' Only TypeLoadException is handled here; any other exception from GetUpdateInfo
            ' propagates out of Load.
            lblUpdateLocData.Text = clsSystemInfo.GetUpdateInfo
        Catch ex As TypeLoadException
            ' No ClickOnce (System.Deployment) on this runtime, so not network deployed.
            lblUpdateLocData.Text = "Can't do this in development mode."
        End Try
        lblWinVerData.Text = My.Computer.Info.OSFullName & " (" & My.Computer.Info.OSVersion & " for " & My.Computer.Info.OSPlatform & ")"

        ' The logon is checked only during load, so setting DatabaseLogon later does not refresh
        ' this label.
        If mdl Is Nothing Then
            lblSQLVerData.Text = "Not connected"
        Else
            Dim VERSIONqry As String = "SELECT @@VERSION"
            Dim strVer As String = ""

            lblSQLVerData.Text = ssMSSQL.GetServerVersion(mdl)


        End If

    End Sub

#Region " Properties "

    Property DatabaseLogon() As clsDatabaseLogon
        Set(value As clsDatabaseLogon)
            mdl = value
        End Set
        Get
            Return mdl
        End Get
    End Property

    Property ExtraInfo() As String
        Set(value As String)
            mstrExtraInfo = value
        End Set
        Get
            Return mstrExtraInfo
        End Get
    End Property

#End Region

End Class
