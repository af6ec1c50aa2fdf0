' Builds a yes/no confirmation question from a prefix, a repeat count and an action, then reports
' whether the user confirmed it. The caller sets the write-only properties before showing the form
' and reads AnswerYes after it closes.
Imports System.Windows.Forms

Public Class frmRUS

    Private mstrMessagePrefix As String
    Private mstrAction As String
    Private mintRepeats As Integer
    Private mblnAnswerYes As Boolean

#Region " Form Events "

    Private Sub Me_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If mstrMessagePrefix <> "" Then
            lblQuestion.Text = mstrMessagePrefix
            lblQuestion.Text &= " Are you"
        Else
            lblQuestion.Text = "Are you"
        End If

        ' The first repeat adds " really" and the loop adds ", really" for each further one. With
        ' Repeats = 3 and Action "delete", the question is "Are you really, really, really sure
        ' you want to delete?". With zero or a negative value, it is "Are you sure you want to
        ' delete?".
        If mintRepeats > 0 Then
            lblQuestion.Text &= " really"
        End If

        For intLoop As Integer = 2 To mintRepeats
            lblQuestion.Text &= ", really"
        Next

        lblQuestion.Text &= " sure you want to"
        lblQuestion.Text &= " " & mstrAction & "?"

    End Sub

    Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' Any way of closing other than an OK result, including the close box, counts as No.
        mblnAnswerYes = False

        If Me.DialogResult = DialogResult.OK Then
            mblnAnswerYes = True
        End If

    End Sub

#End Region

#Region " Properties "

    Public WriteOnly Property MessagePrefix() As String
        Set(ByVal Value As String)
            mstrMessagePrefix = Value
        End Set
    End Property

    Public WriteOnly Property Action() As String
        Set(ByVal Value As String)
            mstrAction = Value
        End Set
    End Property

    Public WriteOnly Property Repeats() As Integer
        Set(ByVal Value As Integer)
            mintRepeats = Value
        End Set
    End Property

    Public ReadOnly Property AnswerYes() As Boolean
        Get
            Return mblnAnswerYes
        End Get
    End Property

#End Region

End Class
