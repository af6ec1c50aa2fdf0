' Stand-in for Microsoft SQL Server (not the real product): entry point.
'   SqlServerStandIn [serve] [--port N] [--pg "Host=...;Port=...;Username=...;Password=..."]
'   SqlServerStandIn setup [--port N] [--database NAME] [--scripts DIR]
'   SqlServerStandIn load [--port N] [--database NAME] --scripts FILE   (one more script into the database as it is)
' Settings not given on the command line come from FNX_SQL_PORT (14330), FNX_SQL_DATABASE (FNXTEST),
' FNX_PG_CONNECTION, or FNX_PG_HOST (127.0.0.1) / FNX_PG_PORT (55432) / FNX_PG_USER (postgres) / FNX_PG_PASSWORD.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text

''' <summary>
''' Parses a verb and --name value pairs, then either runs a TdsServer on the chosen port with a
''' connection string built from the FNX_PG settings, or acts as a SqlClient client of that server
''' to recreate a database and run .sql scripts. Each setting comes from the command line first,
''' then its environment variable, then a default.
''' </summary>
Public Module Program

    Public Function Main(args As String()) As Integer
        Dim verb = "serve"
        Dim opts As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        Dim i = 0
        If args.Length > 0 AndAlso Not args(0).StartsWith("--") Then verb = args(0).ToLowerInvariant() : i = 1
        Do While i < args.Length
            Dim a = args(i)
            If a.StartsWith("--") AndAlso i + 1 < args.Length Then
                opts(a.Substring(2)) = args(i + 1) : i += 2
            Else
                Console.Error.WriteLine("unexpected argument: " & a) : Return 2
            End If
        Loop
        Dim port = CInt(Setting(opts, "port", "FNX_SQL_PORT", "14330"))
        Select Case verb
            Case "serve"
                Dim pg = Setting(opts, "pg", "FNX_PG_CONNECTION", Nothing)
                If String.IsNullOrEmpty(pg) Then
                    pg = String.Format("Host={0};Port={1};Username={2};Password={3}",
                                       Env("FNX_PG_HOST", "127.0.0.1"), Env("FNX_PG_PORT", "55432"),
                                       Env("FNX_PG_USER", "postgres"), Env("FNX_PG_PASSWORD", "postgres"))
                End If
                Dim server As New TdsServer(port, pg)
                server.Run()
                Return 0
            Case "setup", "load"
                Return RunSetup(port, Setting(opts, "database", "FNX_SQL_DATABASE", "FNXTEST"), Setting(opts, "scripts", "FNX_SQL_SCRIPTS", Nothing), verb = "load")
            Case Else
                Console.Error.WriteLine("usage: SqlServerStandIn [serve|setup|load] [--port N] [--pg CONN] [--database NAME] [--scripts DIR]")
                Return 2
        End Select
    End Function

    Private Function Env(name As String, def As String) As String
        Dim v = Environment.GetEnvironmentVariable(name)
        Return If(String.IsNullOrEmpty(v), def, v)
    End Function

    Private Function Setting(opts As Dictionary(Of String, String), key As String, envName As String, def As String) As String
        If opts.ContainsKey(key) Then Return opts(key)
        Return Env(envName, def)
    End Function

    ''' <summary>As a SQL client: makes the database NAME empty (not when blnLoad), then runs db/*.sql (or the one file) in name order, batch by batch (GO lines).</summary>
    Private Function RunSetup(port As Integer, database As String, scripts As String, blnLoad As Boolean) As Integer
        Dim server = "Data Source=127.0.0.1," & port & ";User Id=sa;Password=x;Pooling=false;Connect Timeout=30"
        If Not blnLoad Then
            Try
                Using cn As New SqlConnection(server & ";Initial Catalog=master")
                    cn.Open()
                    Try
                        Exec(cn, "DROP DATABASE IF EXISTS [" & database & "]")
                    Catch ex As SqlException
                        Try
                            Exec(cn, "DROP DATABASE [" & database & "]")
                        Catch
                        End Try
                    End Try
                    Exec(cn, "CREATE DATABASE [" & database & "]")
                End Using
            Catch ex As Exception
                Console.Error.WriteLine("setup: cannot create database {0}: {1}", database, ex.Message)
                Return 1
            End Try
            Console.WriteLine("setup: database {0} created (empty)", database)
        End If
        If String.IsNullOrEmpty(scripts) OrElse Not (Directory.Exists(scripts) OrElse File.Exists(scripts)) Then
            Console.WriteLine("setup: no scripts folder{0}; nothing more to run", If(String.IsNullOrEmpty(scripts), "", " " & scripts))
            Return 0
        End If
        Dim files = If(File.Exists(scripts), {scripts}, Directory.GetFiles(scripts, "*.sql")).OrderBy(Function(f) Path.GetFileName(f), StringComparer.Ordinal).ToList()
        Using cn As New SqlConnection(server & ";Initial Catalog=" & database)
            cn.Open()
            For Each f In files
                Dim batches = SplitBatches(File.ReadAllText(f, Encoding.UTF8))
                For Each bt In batches
                    Try
                        Exec(cn, bt.Item2)
                    Catch ex As Exception
                        Console.Error.WriteLine("setup: FAILED in {0}, batch starting at line {1}: {2}", Path.GetFileName(f), bt.Item1, ex.Message)
                        Return 1
                    End Try
                Next
                Console.WriteLine("setup: ran {0} ({1} batches)", Path.GetFileName(f), batches.Count)
            Next
        End Using
        Console.WriteLine("setup: done, {0} script(s)", files.Count)
        Return 0
    End Function

    Private Sub Exec(cn As SqlConnection, sql As String)
        Using cmd As New SqlCommand(sql, cn)
            cmd.CommandTimeout = 0
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>Splits a script on lines that hold only GO; returns (first line number, text) of each non-empty batch.</summary>
    Public Function SplitBatches(text As String) As List(Of Tuple(Of Integer, String))
        Dim result As New List(Of Tuple(Of Integer, String))()
        Dim lines = text.Replace(vbCrLf, vbLf).Split(ChrW(10))
        Dim sb As New StringBuilder()
        Dim start = 1
        For n = 0 To lines.Length - 1
            ' Only a line holding GO alone ends a batch. A line such as GO 5, which the sqlcmd
            ' utility accepts as a repeat count, stays inside the batch text and is sent to the
            ' server.
            If lines(n).Trim().Equals("GO", StringComparison.OrdinalIgnoreCase) Then
                If sb.ToString().Trim().Length > 0 Then result.Add(Tuple.Create(start, sb.ToString()))
                sb.Clear()
                start = n + 2
            Else
                If sb.Length = 0 AndAlso lines(n).Trim().Length = 0 Then start = n + 2 : Continue For
                sb.Append(lines(n)).Append(vbLf)
            End If
        Next
        If sb.ToString().Trim().Length > 0 Then result.Add(Tuple.Create(start, sb.ToString()))
        Return result
    End Function
End Module
