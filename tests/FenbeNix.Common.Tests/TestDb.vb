' Shared test helpers: a logon to the SQL Server stand-in's test database, plain SQL for the rows that a
' test makes, and a way to drive a modal dialog from a test.
Imports System.Globalization
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Public Module TestDb
    Public ReadOnly Port As String = If(Environment.GetEnvironmentVariable("FNX_SQL_PORT"), "14330")
    Public ReadOnly DatabaseName As String = If(Environment.GetEnvironmentVariable("FNX_SQL_DATABASE"), "FNXTEST")
    Public Const Company As String = "T1"

    Public Function ConnectString() As String
        Return "Data Source=127.0.0.1," & Port & ";Initial Catalog=" & DatabaseName & ";User Id=sa;Password=standin;"
    End Function

    ''' <summary>A logon as a calling program holds it after Connect: pointed at the stand-in, company T1, home currency GBP.</summary>
    Public Function Logon(Optional dreamVersion As Short = 0) As clsDatabaseLogon
        UseBritishCulture()
        Dim dl As New clsDatabaseLogon(True)
        dl.Server = "127.0.0.1," & Port
        dl.Database = DatabaseName
        dl.UserName = "sa"
        dl.Password = "standin"
        dl.ConnectString = ConnectString()
        dl.CompanyCode = Company
        dl.CompanyName = "Test Company"
        dl.HomeCurrency = "GBP"
        dl.DreamVersion = dreamVersion
        dl.SystemDBMS = "MSSQL"
        Return dl
    End Function

    Public Sub UseBritishCulture()
        Dim gb As New CultureInfo("en-GB")
        CultureInfo.DefaultThreadCurrentCulture = gb
        Thread.CurrentThread.CurrentCulture = gb
    End Sub

    Private Function Command(cn As SqlConnection, sql As String, values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, cn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
        Next
        Return cmd
    End Function

    ''' <summary>Runs SQL with values as @p0, @p1, ...; returns the rows affected.</summary>
    Public Function Exec(sql As String, ParamArray values() As Object) As Integer
        Using cn As New SqlConnection(ConnectString())
            cn.Open()
            Return Command(cn, sql, values).ExecuteNonQuery()
        End Using
    End Function

    Public Function Scalar(sql As String, ParamArray values() As Object) As Object
        Using cn As New SqlConnection(ConnectString())
            cn.Open()
            Return Command(cn, sql, values).ExecuteScalar()
        End Using
    End Function

    Public Function Table(sql As String, ParamArray values() As Object) As DataTable
        Using cn As New SqlConnection(ConnectString())
            Dim dt As New DataTable
            Dim da As New SqlDataAdapter(Command(cn, sql, values))
            da.Fill(dt)
            Return dt
        End Using
    End Function

    ''' <summary>Shows a modal form; once it is up, runs act on it (set controls, click a button) and closes it if still open.</summary>
    Public Function ShowDialogWith(frm As Form, act As Action(Of Form)) As DialogResult
        Dim t As New Windows.Forms.Timer With {.Interval = 300}
        AddHandler t.Tick, Sub()
                               t.Stop()
                               Try
                                   act(frm)
                               Finally
                                   If frm.Visible Then frm.Close()
                               End Try
                           End Sub
        t.Start()
        Try
            Return frm.ShowDialog()
        Finally
            ' A dialog that closed before the tick must not leave its action to fire in a later test's dialog.
            t.Stop()
            t.Dispose()
        End Try
    End Function

    ''' <summary>Once a form of type T opens (a dialog the code under test makes itself), runs act on it and
    ''' closes it if still open; gives up after 20 seconds.</summary>
    Public Sub WhenFormOpens(Of T As Form)(act As Action(Of T))
        Dim tmr As New Windows.Forms.Timer With {.Interval = 200}
        Dim dtmEnd As Date = Date.Now.AddSeconds(20)
        AddHandler tmr.Tick, Sub()
                               Dim frm As T = Application.OpenForms.OfType(Of T)().FirstOrDefault()
                               If frm Is Nothing OrElse Not frm.Visible Then
                                   If Date.Now > dtmEnd Then tmr.Stop()
                                   Exit Sub
                               End If
                               tmr.Stop()
                               Try
                                   act(frm)
                               Finally
                                   If frm.Visible Then frm.Close()
                               End Try
                           End Sub
        tmr.Start()
    End Sub

    ''' <summary>From now until owner has been shown and closed, answers each message box that comes up (Yes to a
    ''' Yes/No question when the answer is OK) and keeps its texts in seen; may start before owner is shown.</summary>
    Public Sub AnswerMessageBoxes(owner As Form, Optional answer As DialogResult = DialogResult.OK, Optional seen As List(Of String) = Nothing)
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        Dim wasUp As Boolean = False
        AddHandler t.Tick, Sub()
                               AnswerOpenMessageBoxes(answer, seen)
                               If owner.Visible Then wasUp = True
                               If owner.IsDisposed OrElse (wasUp AndAlso Not owner.Visible) Then t.Stop()
                           End Sub
        t.Start()
    End Sub

    ''' <summary>Runs act while answering OK (or Yes) to each message box it shows; returns their texts.</summary>
    Public Function CloseMessageBoxes(act As Action) As List(Of String)
        Dim seen As New List(Of String)
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub() AnswerOpenMessageBoxes(DialogResult.OK, seen)
        t.Start()
        Try
            act()
        Finally
            t.Stop()
            t.Dispose()
        End Try
        Return seen
    End Function

    Private Sub AnswerOpenMessageBoxes(answer As DialogResult, seen As List(Of String))
        Dim flags = Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance
        For Each w As Form In Application.OpenForms.Cast(Of Form).ToList()
            If Not w.GetType().Name.Contains("MessageBox") Then Continue For
            Dim isYesNo As Boolean = False
            For Each fi In w.GetType().GetFields(flags)
                If fi.FieldType Is GetType(String) AndAlso CStr(fi.GetValue(w)) <> "" Then
                    Console.WriteLine("message box: " & CStr(fi.GetValue(w)))
                    If seen IsNot Nothing Then seen.Add(CStr(fi.GetValue(w)))
                End If
                If fi.FieldType Is GetType(MessageBoxButtons) AndAlso CType(fi.GetValue(w), MessageBoxButtons) = MessageBoxButtons.YesNo Then isYesNo = True
            Next
            w.DialogResult = If(isYesNo AndAlso answer = DialogResult.OK, DialogResult.Yes, answer)
            w.Close()
        Next
    End Sub

    ''' <summary>Clicks a button as the mouse does (raises Click even where PerformClick would not).</summary>
    Public Sub Click(btn As Button)
        GetType(Button).GetMethod("OnClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(btn, {EventArgs.Empty})
    End Sub

    ''' <summary>A control of a form or user control, found by name anywhere inside it.</summary>
    Public Function Ctl(Of T As Control)(parent As Control, name As String) As T
        Return CType(parent.Controls.Find(name, True)(0), T)
    End Function
End Module
