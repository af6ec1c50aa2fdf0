' Stand-in for Kleinma's WebBrowserEx (a WebBrowser that reports failed navigations): not the real control.
' Before handing a web address on to the framework's WebBrowser it asks the server for the page; when the
' server can't be reached or answers with an error status, NavigateError is raised on the control's thread.
Imports System.Net
Imports System.Threading

Namespace Kleinma.Controls

    Public Class WebBrowserNavigateErrorEventArgs
        Inherits EventArgs

        Public ReadOnly Property Url As String
        Public ReadOnly Property StatusCode As Integer

        Public Sub New(url As String, statusCode As Integer)
            Me.Url = url
            Me.StatusCode = statusCode
        End Sub
    End Class

    Public Class WebBrowserEx
        Inherits WebBrowser

        Public Event NavigateError(sender As Object, e As WebBrowserNavigateErrorEventArgs)

        Public Shadows Sub Navigate(url As Uri)
            If url.Scheme <> Uri.UriSchemeHttp AndAlso url.Scheme <> Uri.UriSchemeHttps Then
                MyBase.Navigate(url)
                Exit Sub
            End If
            ThreadPool.QueueUserWorkItem(Sub() CheckThenNavigate(url))
        End Sub

        Private Sub CheckThenNavigate(url As Uri)
            Dim intStatus As Integer = 0
            Try
                Dim req As HttpWebRequest = CType(WebRequest.Create(url), HttpWebRequest)
                req.Method = "HEAD"
                req.Timeout = 5000
                Using resp As HttpWebResponse = CType(req.GetResponse(), HttpWebResponse)
                    intStatus = CInt(resp.StatusCode)
                End Using
            Catch ex As WebException
                If TypeOf ex.Response Is HttpWebResponse Then intStatus = CInt(CType(ex.Response, HttpWebResponse).StatusCode) Else intStatus = -1
            Catch ex As Exception
                intStatus = -1
            End Try
            If Not IsHandleCreated OrElse IsDisposed Then Exit Sub
            Try
                If intStatus >= 200 AndAlso intStatus < 400 Then
                    BeginInvoke(New Action(Sub() MyBase.Navigate(url)))
                Else
                    BeginInvoke(New Action(Sub() RaiseEvent NavigateError(Me, New WebBrowserNavigateErrorEventArgs(url.ToString(), intStatus))))
                End If
            Catch ex As InvalidOperationException
                ' the control went away while the page was being checked
            End Try
        End Sub
    End Class

End Namespace
