' Lists who is logged on in a grid, from one of two sources picked by radio buttons: the
' application's current-users dataset, or the server's sp_who2 sessions filtered to the logon's
' database. The DatabaseLogon property must be set before the form loads, because Load checks a
' radio button and that fills the grid. Clearing a logon deletes the selected row's record through
' clsTaltavelCurrentUser and then reloads the grid.
Imports FenbeNix.Net
Imports System.Data.SqlClient

Public Class frmCurrentUsers
  ''' <summary>
  ''' Supplies the connect string, server, database name and caption text for every load and for the
  ''' clear action.
  ''' </summary>
  Private mdl As clsDatabaseLogon

  Public Property DatabaseLogon() As clsDatabaseLogon
    Get
      Return mdl
    End Get
    Set(ByVal value As clsDatabaseLogon)
      mdl = value
    End Set
  End Property

  Private Sub Me_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    ' Checking this fires rbTaltavel_CheckedChanged, which does the first grid load, so
    ' DatabaseLogon must be set before the form loads.
    rbTaltavel.Checked = True
  End Sub

  Private Sub Me_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing

  End Sub

  Private Sub rbTaltavel_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbTaltavel.CheckedChanged
    ' CheckedChanged also fires when the button is unchecked, so the grid reloads only for the
    ' newly checked source.
    If rbTaltavel.Checked Then
      ' Only rows from the application dataset can be cleared, so the menu item is enabled in this
      ' view alone.
      ClearLogonToolStripMenuItem.Enabled = True
      PopulateScreen()
    End If
  End Sub

  Private Sub rbServer_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles rbServer.CheckedChanged
    If rbServer.Checked Then
      ClearLogonToolStripMenuItem.Enabled = False
      PopulateScreen()
    End If
  End Sub

  Private Sub ClearLogonToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearLogonToolStripMenuItem.Click
    'clear down the current logged on user.
    Dim clsTaltavelCurrentUser As clsTaltavelCurrentUser
    Try
      ' Column 0 holds the user id and column 1 the application, the order PopulateScreen writes
      ' in the application view.
      Dim userid As String = dgvUsers.CurrentRow.Cells(0).Value
      Dim application As String = dgvUsers.CurrentRow.Cells(1).Value
      clsTaltavelCurrentUser = New clsTaltavelCurrentUser
      clsTaltavelCurrentUser.ConnectString = mdl.ConnectString
      clsTaltavelCurrentUser.Userid = userid
      clsTaltavelCurrentUser.LogonApplication = application
      clsTaltavelCurrentUser.Computer = My.Computer.Name
      ' The message and reload happen only when Delete returns True.
      If clsTaltavelCurrentUser.Delete Then
        MessageBox.Show("Logon cleared for user " & userid & "!", mdl.AppAndVersion(2), MessageBoxButtons.OK, MessageBoxIcon.Information)
        PopulateScreen()
      End If
    Catch ex As Exception
    End Try
    clsTaltavelCurrentUser = Nothing
  End Sub

  Private Sub PopulateScreen()
    Dim i As Int16
    With dgvUsers
      ' The grid is emptied first because rows are then addressed by index starting at zero.
      dgvUsers.Rows.Clear()
      If rbTaltavel.Checked Then
        Dim dset As DataSet = clsTaltavelDatasets.GetCurrentUsers(mdl.ConnectString)
        If Not dset Is Nothing Then
          Dim drow As DataRow
          For i = 0 To dset.Tables(0).Rows.Count - 1
            drow = dset.Tables(0).Rows(i)
            dgvUsers.Rows.Add()
            dgvUsers.Rows(i).Cells(0).Value = drow.Item("USERID")
            dgvUsers.Rows(i).Cells(1).Value = drow.Item("LOGON_APPLICATION")

            dgvUsers.Rows(i).Cells(2).Value = Format(drow.Item("LOGON_TIME"), "dd/MM/yyyy HH:mm")
            dgvUsers.Rows(i).Cells(3).Value = drow.Item("COMPUTER")
            ' If the dataset has no LOGON_VERSION column, the exception is caught and cell 4 stays
            ' empty, so the load continues.
            Try
              dgvUsers.Rows(i).Cells(4).Value = drow.Item("LOGON_VERSION")
            Catch ex As Exception
            End Try
          Next
        End If
      Else
        Dim cmd As SqlCommand
        Dim readerSql As String = "sp_who2"
        Dim cnSa As New SqlConnection
        ' The server view runs sp_who2 over an sa connection built from the password stored for
        ' this server.
        Dim Password As String = ssDatabaseServices.GetSaPassword(mdl.Server)
        cnSa.ConnectionString = ssDatabaseServices.GetSAConnectString(mdl, Password)

        ' The connection is opened before Try so that Finally closes only a connection that was
        ' opened.
        cnSa.Open()
        Try
        Dim cmdWho As New SqlClient.SqlCommand
        cmdWho.CommandType = CommandType.StoredProcedure
        cmdWho.CommandText = readerSql
        cmdWho.Connection = cnSa
        cmd = cmdWho
        Dim dset As New DataSet
        Dim adp As SqlDataAdapter
        Dim strDateString As String
        Dim strEnteredDate As String
        Dim dtEnteredDate As DateTime
        Dim strProgName As String


        adp = New SqlDataAdapter(cmd)
        adp.Fill(dset)
        ' This counter is separate from i because rows for other databases are skipped: if source
        ' rows 1 and 3 match, they become grid rows 0 and 1.
        Dim iCounter As Int32 = 0
        If Not dset Is Nothing Then
          Dim drow As DataRow
          For i = 0 To dset.Tables(0).Rows.Count - 1
            drow = dset.Tables(0).Rows(i)
            If Not drow.IsNull("DBName") Then
              If drow.Item("DBName") = mdl.Database Then
                ' LastBatch has no year, so the current year is put in front and the slashes
                ' turned into dashes, for example "MM/dd hh:mm:ss" becomes "yyyy-MM-dd hh:mm:ss",
                ' which can then be converted.
                strDateString = Format(Date.Today, "yyyy")
                strDateString &= "-"
                strDateString += drow.Item("LastBatch")
                strEnteredDate = strDateString.Replace("/", "-")
                dtEnteredDate = Convert.ToDateTime(strEnteredDate)
                ' A program name that is null or blank is shown with a fixed placeholder.
                If drow.IsNull("ProgramName") Then
                  strProgName = "Unknown (probably Taltavel 2)"
                Else
                  If Trim(drow.Item("ProgramName")) = "" Then
                    strProgName = "Unknown (probably Taltavel 2)"
                  Else
                    strProgName = drow.Item("ProgramName")
                  End If
                End If
                dgvUsers.Rows.Add()
                dgvUsers.Rows(iCounter).Cells(0).Value = drow.Item("Login")
                dgvUsers.Rows(iCounter).Cells(1).Value = strProgName
                dgvUsers.Rows(iCounter).Cells(2).Value = Format(dtEnteredDate, "dd/MM/yyyy HH:mm")
                dgvUsers.Rows(iCounter).Cells(3).Value = drow.Item("HostName")
                ' sp_who2 gives no application version, so the version column shows N/A.
                dgvUsers.Rows(iCounter).Cells(4).Value = "N/A"
                iCounter += 1
              End If
            End If
          Next
        End If
        adp = Nothing
        dset = Nothing
        Finally
        cnSa.Close()
        End Try

      End If
    End With
    ' The grid style is applied after either source has loaded.
    FenbeNix.Net.ssControls.SetGridStyle(dgvUsers, 12, 21, 0, False, False, 0, 0)

  End Sub

End Class
