''' <summary>
''' Displays a message subject and body: callers set Subject and Body before showing the form, and
''' the Load handler copies them into the text boxes.
''' </summary>
Public Class frmMessagePreview

    Private mstrSubject As String
    Private mstrBody As String

#Region " Form Level Events"

    ''' <summary>
    ''' Runs once at load, so later property changes don't reach the boxes.
    ''' </summary>
    Private Sub frmMessagePreview_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        txtSubject.Text = mstrSubject
        txtBody.Text = mstrBody

    End Sub

#End Region

#Region " Properties "

    Public Property Subject As String
        Get
            Return mstrSubject
        End Get
        Set(ByVal Value As String)
            mstrSubject = Value
        End Set
    End Property

    Public Property Body As String
        Get
            Return mstrBody
        End Get
        Set(ByVal Value As String)
            mstrBody = Value
        End Set
    End Property

#End Region

End Class
