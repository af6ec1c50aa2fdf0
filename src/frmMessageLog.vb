' Shows logged outgoing messages for a chosen date range in a read-only grid and opens a message
' body in an external viewer on double-click. The caller must assign DatabaseLogon before the form
' loads, because both the load handler and the query read it. It should also set AdminMode and
' DunningMode before a search runs. The TakeActionNow handler checks the two date boxes, builds a
' parameterised query from the logon program and the two modes, and binds the results to the grid.
Imports FenbeNix.Net.ssFileServices
Imports FenbeNix.Net.ssOpSysServices
Imports FenbeNix.Net.ssControls
Imports FenbeNix.Net.ssDatesAndTimes
Imports FenbeNix.Net.ssApplicationSystemVariables
Imports System.Windows.Forms
Imports System.Diagnostics
Imports System.Data
Imports System.Data.SqlClient

Public Class frmMessageLog
    Inherits FenbeNix.Net.frmMasterWorkForm

#Region "Class variables"

    ''' <summary>
    ''' Supplies the logon program name, connection string, user name and application text. Nothing
    ''' here checks it for Nothing.
    ''' </summary>
    Private mdl As clsDatabaseLogon
    Private mblnAdminMode As Boolean
    Private mblnDunningMode As Boolean

#End Region
#Region "Form logic"

    Private Sub frmMessageLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' With the top section hidden, the grid moves up and grows by 40. The form shrinks by 40,
        ' and its minimum and maximum sizes are set equal, so the user cannot resize it.
        If Not Me.TopBitsVisible Then
            Me.dgvMessages.Top = 10
            With Me.dgvMessages
                .Height += 40
            End With
            Dim s As New Size
            s.Width = Me.Width
            s.Height = Me.Height - 40
            Me.MinimumSize = s
            Me.MaximumSize = s
            Me.Height -= 40
        End If

        Select Case mdl.LogonProgram
            Case Is = "Results Processor"
                Me.WebHelpURL = "http://help.example/Help/ResultsProcessor/MessageViewer.htm"
            Case Is = "Taltavel Extra", "FenbeNix"
                Me.WebHelpURL = "http://help.example/Help/TaltavelExtra/Messaging/MessageViewer.htm"
        End Select

        ' The range defaults to the first of the current month through today, so a first search
        ' shows this month's messages.
        Me.txtDateFrom.Text = Format(ssFirstOfThisMonth(DateTime.Today), "dd/MM/yyyy")
        Me.txtDateTo.Text = Format(DateTime.Today, "dd/MM/yyyy")
    End Sub

    Private Sub dgvMessages_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgvMessages.DoubleClick

        Dim lstrMessageBody As String = ""
        Dim lintGridRow As Integer
        lintGridRow = -1
        If Me.dgvMessages.CurrentRow IsNot Nothing Then lintGridRow = Me.dgvMessages.CurrentRow.Index

        If lintGridRow > -1 Then
            ' Column 3 is the message body, following the order of the SELECT list. Double-clicks
            ' on any other column are ignored.
            If Me.dgvMessages.CurrentCell.ColumnIndex = 3 Then

                lstrMessageBody = Me.dgvMessages.CurrentCell.Value.ToString
                Dim lstrTempFileName As String

                ' The check is case-sensitive and looks only at the first six characters. A body
                ' starting with "<html>" in lower case goes to the text viewer instead.
                If Strings.Left(lstrMessageBody, 6) = "<HTML>" Then
                    ' The temp file name is fixed, so each view overwrites the previous one.
                    lstrTempFileName = ssFolderUserTemp() & "SSCommonMsgLogTemp.html"

                    ssStreamWriteTextFile(lstrTempFileName, lstrMessageBody, True, False, True, False, "")

                    System.Diagnostics.Process.Start("iexplore.exe", lstrTempFileName)
                Else
                    lstrTempFileName = ssFolderUserTemp() & "SSCommonMsgLogTemp.log"

                    ssStreamWriteTextFile(lstrTempFileName, lstrMessageBody, True, False, True, False, "")

                    System.Diagnostics.Process.Start("notepad.exe", lstrTempFileName)
                End If

            End If
        End If

    End Sub

    Private Sub TextBox_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtDateFrom.GotFocus, txtDateTo.GotFocus
        SelectTextBoxContents(CType(sender, TextBox), "")
    End Sub

    Private Sub frmMessageLog_TakeActionNow() Handles Me.TakeActionNow

        Dim ldteDateFrom As DateTime
        Dim ldteDateTo As DateTime
        Dim lintColumnNumber As Integer
        Dim lstrSQL As String = ""

        ' If either date fails validation, the method exits before any connection is opened.
        If Not CheckValidDateInTwoTextBoxes(Me.txtDateFrom, Me.txtDateTo, "from date", "to date", ldteDateFrom, ldteDateTo, mdl.AppAndVersion(2), Nothing, Nothing) Then
            Exit Sub
        End If

        Dim sqlConnection1 As New SqlConnection
        sqlConnection1.ConnectionString = mdl.ConnectString
        sqlConnection1.Open()

        Select Case mdl.LogonProgram
            Case Is = "Results Processor", "Taltavel Extra", "FenbeNix"
                lstrSQL = "SELECT ML.MESSAGING_ID AS 'ID'," & vbCrLf
                lstrSQL &= " CASE ML.SEND_METHOD WHEN 'O' THEN 'Outlook' ELSE 'Direct' END AS 'Sent By'," & vbCrLf
                lstrSQL &= " ML.MESSAGE_SUBJECT AS 'Subject'," & vbCrLf
                lstrSQL &= " ML.MESSAGE_BODY AS 'Message (double-click to view)'," & vbCrLf
                lstrSQL &= " ML.MESSAGE_ATTACHMENT AS 'Attachment'," & vbCrLf
                lstrSQL &= " ML.SEND_USER AS 'User'," & vbCrLf
                lstrSQL &= " ML.SEND_DATE AS 'Date'," & vbCrLf
                lstrSQL &= " ML.RECIPIENT_TO AS 'Recipient'," & vbCrLf
                lstrSQL &= " ML.RECIPIENT_CC AS 'CC'," & vbCrLf
                lstrSQL &= " ML.RECIPIENT_BCC AS 'BCC'," & vbCrLf
                lstrSQL &= " ML.MESSAGE_RESULT AS 'Outcome'," & vbCrLf
                ' A log row with no matching master row gets owner '-' and private 'N'. Such rows
                ' therefore count as public and non-dunning.
                lstrSQL &= " ISNULL(MM.MESSAGE_OWNER,'-') AS 'Owner'," & vbCrLf
                lstrSQL &= " ISNULL(MM.MESSAGE_IS_PRIVATE,'N') AS 'Private'" & vbCrLf
                lstrSQL &= " FROM PCSDBA.D_MESSAGING_LOG ML" & vbCrLf
                lstrSQL &= " LEFT JOIN PCSDBA.M_MESSAGE_MASTERS MM" & vbCrLf
                lstrSQL &= " ON ML.MESSAGE_ID = MM.MESSAGE_ID" & vbCrLf
                lstrSQL &= " WHERE ML.SEND_DATE >= @DateFrom" & vbCrLf
                lstrSQL &= " AND ML.SEND_DATE <= @DateTo" & vbCrLf

                ' Dunning mode lists only messages flagged 'Y'. Otherwise it lists flagged 'N' or
                ' unmatched rows, so the two modes never overlap.
                If mblnDunningMode Then
                    lstrSQL &= " AND ISNULL(MM.MESSAGE_IS_DUNNING,'N') = 'Y'" & vbCrLf
                Else
                    lstrSQL &= " AND ISNULL(MM.MESSAGE_IS_DUNNING,'N') = 'N'" & vbCrLf
                End If

                ' A row passes if the user owns it or it is not private. For example, for user
                ' "abc", a row owned by "xyz" with private 'Y' is dropped, while an unmatched row
                ' ('-', 'N') is kept.
                If Not mblnAdminMode Then
                    'don't list other users' private messages
                    lstrSQL &= " AND (ISNULL(MM.MESSAGE_OWNER,'-') = @UserName" & vbCrLf
                    lstrSQL &= " OR (ISNULL(MM.MESSAGE_OWNER,'-') <> @UserName" & vbCrLf
                    lstrSQL &= " AND ISNULL(MM.MESSAGE_IS_PRIVATE,'N') = 'N'))" & vbCrLf
                End If

            Case Else
                'not known

        End Select

        Dim bdsMessages As New BindingSource
        Dim sqlCommand1 As New SqlCommand(lstrSQL, sqlConnection1)
        sqlCommand1.Parameters.AddWithValue("@DateFrom", ssSQLDateString(ldteDateFrom))
        sqlCommand1.Parameters.AddWithValue("@DateTo", ssSQLDateString2359(ldteDateTo))
        ' A missing user name becomes an empty string. All three parameters are added even when
        ' admin mode leaves @UserName out of the text.
        sqlCommand1.Parameters.AddWithValue("@UserName", If(mdl.UserName, ""))
        Dim sqlDataAdapter1 As New SqlDataAdapter
        Dim dsMessages As New DataSet("dsMessages")
        Dim objBuilder As SqlCommandBuilder = New SqlCommandBuilder(sqlDataAdapter1)

        sqlDataAdapter1.SelectCommand = sqlCommand1

        Try
            sqlDataAdapter1.Fill(dsMessages, "MessageLog")

            bdsMessages.DataSource = dsMessages.Tables("MessageLog")

            Me.dgvMessages.DataSource = bdsMessages
        Finally
            sqlConnection1.Close()
        End Try

        SetGridStyle(Me.dgvMessages, 12, 23, 0, False, False, 0, 0)

        'width of message body
        Me.dgvMessages.Columns(3).Width = 300
        If Me.dgvMessages.Columns(4).Width > 300 Then Me.dgvMessages.Columns(4).Width = 300

        ' Every column is made read-only after binding, so the grid is view-only.
        For lintColumnNumber = 0 To Me.dgvMessages.Columns.Count - 1
            Me.dgvMessages.Columns(lintColumnNumber).ReadOnly = True
        Next

    End Sub

#End Region
#Region "Class properties"

    ''' <summary>
    ''' Must be set before the form is shown, since the load handler reads its LogonProgram.
    ''' </summary>
    Public Property DatabaseLogon() As clsDatabaseLogon
        Get
            DatabaseLogon = mdl
        End Get
        Set(ByVal value As clsDatabaseLogon)
            mdl = value
        End Set
    End Property

    ''' <summary>
    ''' When True, the privacy filter is skipped and every user's private messages are listed.
    ''' </summary>
    Public Property AdminMode() As Boolean
        Get
            AdminMode = mblnAdminMode
        End Get
        Set(value As Boolean)
            mblnAdminMode = value
        End Set
    End Property

    ''' <summary>
    ''' Chooses between dunning and non-dunning messages. It is read each time a search runs.
    ''' </summary>
    Public Property DunningMode() As Boolean
        Get
            DunningMode = mblnDunningMode
        End Get
        Set(ByVal value As Boolean)
            mblnDunningMode = value
        End Set
    End Property

#End Region

End Class
