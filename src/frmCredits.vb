''' <summary>
''' The credits text is built at load time, so FormCaption and FenbeNixLogoVisible must be set
''' before the form is shown.
''' </summary>
Public Class frmCredits

    Private Sub frmCredits_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Dim strText As String = ""

        'Fill the form's caption with an appropriate message
        Me.Text = Me.FormCaption

        ''Fill the form's credits with the credits we've known and loved

        If Me.FenbeNixLogoVisible Then
            ' The ownership line appears only when FenbeNixLogoVisible is set; the icon credit
            ' below always appears.
            strText = strText & "P-2 (formerly Taltavel II) is the intellectual property of Melviza Ltd, http://www.melviza.example"
            strText = strText & vbCrLf
        End If

        strText = strText & "Program icons by IconExperience (http://www.iconexperience.com)."
        strText = strText & vbCrLf

        ' lblCredits1 is AutoSize, so its Height follows its line count. It must be filled before
        ' the divider and the second block are placed from that height.
        Me.lblCredits1.Text = strText

        ' e.g. a label at Top 50 with Height 39 puts the divider at 94.
        Me.lblLine2.Top = Me.lblCredits1.Top + Me.lblCredits1.Height + 5
        Me.lblLine2.Left = 12
        ' This leaves 12 pixels on each side, measured against the whole form width, borders
        ' included.
        Me.lblLine2.Width = Me.Width - 24

        strText = "We would like to thank the following websites for providing snippets of code which have enabled us to do the things"
        strText = strText & vbCrLf
        strText = strText & "which Microsoft's otherwise great dot net development system doesn't have the wherewithal to let us do:"
        strText = strText & vbCrLf
        strText = strText & vbCrLf
        strText = strText & "http://browsercontrolblog.example for a browser control which detects navigation errors."
        strText = strText & vbCrLf
        strText = strText & "http://articles.techrepublic.com.com/5100-3513-6117899.html (Jane Example's column) for help with reversing strings."
        strText = strText & vbCrLf
        strText = strText & "http://www.developer.com/net/vb/article.php/3292781 (and www.vbauthor.example) for some simple encryption code."
        strText = strText & vbCrLf
        strText = strText & "http://weblogs.asp.net/blogauthor/story/7536.aspx for a basic folder browser."
        strText = strText & vbCrLf
        strText = strText & "http://www.freevbcode.com/ShowCode.Asp?ID=2308 for some succinct code to log errors to a log file."
        strText = strText & vbCrLf
        strText = strText & "http://code.msdn.microsoft.com/opencsvsharp and John Sample for the CSV parser (ported to VB.net by yours truly)."
        strText = strText & vbCrLf
        strText = strText & "http://shortcutblog.example/2009/04/07/creating-a-desktop-shortcut-for-a-click-once-application/ for the desktop shortcut"
        strText = strText & vbCrLf
        strText = strText & "http://www.lyquidity.com/blog/?p=136 for a Vista/Win7 style folder browser"
        strText = strText & vbCrLf
        Me.lblCredits2.Text = strText
        ' The 2 pixel divider sits 5 below lblCredits1, so this leaves a 3 pixel gap under it.
        Me.lblCredits2.Top = Me.lblCredits1.Top + Me.lblCredits1.Height + 10

    End Sub

End Class
