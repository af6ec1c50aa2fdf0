Imports System.Windows.Forms

Public Class dlgSelectDate

    ''' <summary>
    ''' Holds the date given back to the caller and is filled from the picker only when the form
    ''' closes.
    ''' </summary>
    Private mdtReturnDate As Date

#Region " Form Events "

    Private Sub dlgSelectDate_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Assigning Nothing gives Date.MinValue, so ReturnDate keeps that value unless the dialog
        ' closes with OK.
        mdtReturnDate = Nothing
        dtpMain.Value = Date.Today
    End Sub

    Private Sub dlgSelectDate_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Whatever sets DialogResult to OK, the picked date is captured here; Cancel or the close
        ' box leave the value from Load.
        If Me.DialogResult = Windows.Forms.DialogResult.OK Then
            mdtReturnDate = dtpMain.Value
        End If
    End Sub

#End Region

#Region " Properties "

    ''' <summary>
    ''' Read this after ShowDialog returns, since it is only filled during closing.
    ''' </summary>
    Public ReadOnly Property ReturnDate() As Date
        Get
            Return mdtReturnDate
        End Get
    End Property

#End Region


End Class
