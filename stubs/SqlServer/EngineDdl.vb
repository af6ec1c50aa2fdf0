' Part of a stand-in for Microsoft SQL Server (not the real product): DDL (tables, indexes, schemas,
' databases, logins, users, roles), stored procedures (kept as T-SQL text in tsql.procs and interpreted),
' EXEC and the system procedures the library calls (sp_who2, sp_adduser, sp_addrolemember).
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Text
Imports Npgsql

Friend Class ProcParam
    Public Name As String
    Public Type As TsqlType
    Public DefaultToks As List(Of Tok)
    Public IsOutput As Boolean
End Class

Friend Class ProcDef
    Public Schema As String
    Public Name As String
    Public Params As New List(Of ProcParam)
    Public Body As List(Of Stmt)
End Class

Partial Public Class EngineSession

    Private _programName As String = ""
    ''' <summary>Client program name (shown by sp_who2 as ProgramName).</summary>
    Public Property ProgramName As String
        Get
            Return _programName
        End Get
        Set(value As String)
            _programName = If(value, "")
            Try
                ' The tag is cut to 63 characters and a failure to set it is ignored, so sp_who2
                ' can show a shortened program name or none at all. SQL Server keeps up to 128
                ' characters of program name.
                Exec("SET application_name = " & Translator.Lit(Left("tsql:" & userName & "|" & _programName, 63)))
            Catch ex As Exception
            End Try
        End Set
    End Property

    Private Shared Function Left(s As String, n As Integer) As String
        Return If(s.Length > n, s.Substring(0, n), s)
    End Function

    ' ------------------------------------------------------------------ names

    Private Shared Function NameParts(toks As List(Of Tok), ByRef i As Integer) As List(Of String)
        Dim parts As New List(Of String)
        While i < toks.Count
            If toks(i).Kind = TokKind.Ident OrElse toks(i).Kind = TokKind.QIdent Then
                parts.Add(toks(i).Text)
                i += 1
                If i < toks.Count AndAlso toks(i).IsOp(".") Then
                    i += 1
                    While i < toks.Count AndAlso toks(i).IsOp(".") : parts.Add("") : i += 1 : End While
                    Continue While
                End If
            End If
            Exit While
        End While
        Return parts
    End Function

    Private Shared Function SchemaOf(parts As List(Of String)) As String
        If parts.Count >= 2 AndAlso parts(parts.Count - 2) <> "" Then Return parts(parts.Count - 2).ToLowerInvariant()
        Return "dbo"
    End Function

    Private Shared Function QName(schema As String, name As String) As String
        Return Translator.Ident(schema) & "." & Translator.Ident(name)
    End Function

    Private Function NoVarTranslator() As Translator
        Dim tr As New Translator With {.UserName = userName, .DatabaseName = _database}
        tr.BindVar = Function(tk As Tok) As String
                         Throw New TSqlException("Variables are not allowed in this statement: " & tk.Text, 1050)
                     End Function
        Return tr
    End Function

    Private Function Scalar(sql As String, ParamArray args() As Object) As Object
        Using cmd As New NpgsqlCommand(sql, conn)
            For Each a In args
                cmd.Parameters.Add(New NpgsqlParameter With {.Value = If(a, DBNull.Value)})
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ' ------------------------------------------------------------------ DDL

    Private Sub RunDdl(toks As List(Of Tok), f As Frame)
        metaCache.Clear()
        tableCache.Clear()
        Dim verb = toks(0).Upper
        Dim i = 1
        Dim what = If(toks.Count > 1, toks(1).Upper, "")
        If verb = "CREATE" Then
            While toks(i).IsKw("UNIQUE", "CLUSTERED", "NONCLUSTERED") : i += 1 : End While
            what = toks(i).Upper
            Select Case what
                Case "TABLE" : CreateTable(toks)
                Case "INDEX" : CreateIndex(toks)
                Case "SCHEMA"
                    ' Creating a schema that already exists succeeds silently here and any
                    ' AUTHORIZATION clause is dropped; SQL Server raises an error for an existing
                    ' schema.
                    Exec("CREATE SCHEMA IF NOT EXISTS " & Translator.Ident(toks(i + 1).Text))
                Case "DATABASE" : CreateDatabase(toks(i + 1).Text)
                Case "LOGIN" : CreateLogin(toks, i + 1)
                Case "USER"
                    Dim nm = toks(i + 1).Text
                    Dim login As String = Nothing
                    If i + 3 < toks.Count AndAlso toks(i + 2).IsKw("FOR", "FROM") AndAlso toks(i + 3).IsKw("LOGIN") Then login = toks(i + 4).Text
                    AddPrincipal(nm, "S", login)
                Case "ROLE"
                    AddPrincipal(toks(i + 1).Text, "R", Nothing)
                ' These are accepted and create nothing, so a later statement that uses such a
                ' synonym or type fails here, though it would work in SQL Server.
                Case "STATISTICS", "SYNONYM", "TYPE"
                    ' not needed
                Case Else
                    Throw New TSqlException("CREATE " & what & " is not supported by the SQL Server stand-in.", 156)
            End Select
            Return
        End If
        If verb = "DROP" Then
            Dim ifExists = False
            i = 2
            If i + 1 < toks.Count AndAlso toks(i).IsKw("IF") AndAlso toks(i + 1).IsKw("EXISTS") Then ifExists = True : i += 2
            Select Case what
                Case "TABLE", "VIEW"
                    Do
                        Dim parts = NameParts(toks, i)
                        Dim sch = SchemaOf(parts), nm = parts.Last().ToLowerInvariant()
                        Try
                            Exec("DROP " & what & If(ifExists, " IF EXISTS ", " ") & QName(sch, nm))
                        Catch ex As PostgresException When ex.SqlState = "42P01"
                            Throw New TSqlException("Cannot drop the " & what.ToLowerInvariant() & " '" & String.Join(".", parts) & "', because it does not exist or you do not have permission.", 3701)
                        End Try
                        If what = "TABLE" Then
                            Using cmd As New NpgsqlCommand("DELETE FROM tsql.columns WHERE schema_name = $1 AND table_name = $2", conn)
                                cmd.Parameters.AddWithValue(sch) : cmd.Parameters.AddWithValue(nm)
                                cmd.ExecuteNonQuery()
                            End Using
                        End If
                        If i < toks.Count AndAlso toks(i).IsOp(",") Then i += 1 Else Exit Do
                    Loop
                Case "PROCEDURE", "PROC"
                    Do
                        Dim parts = NameParts(toks, i)
                        Dim sch = SchemaOf(parts), nm = parts.Last().ToLowerInvariant()
                        Dim n As Integer
                        Using cmd As New NpgsqlCommand("DELETE FROM tsql.procs WHERE schema_name = $1 AND proc_name = $2", conn)
                            cmd.Parameters.AddWithValue(sch) : cmd.Parameters.AddWithValue(nm)
                            n = cmd.ExecuteNonQuery()
                        End Using
                        If n = 0 AndAlso Not ifExists Then Throw New TSqlException("Cannot drop the procedure '" & String.Join(".", parts) & "', because it does not exist or you do not have permission.", 3701)
                        If i < toks.Count AndAlso toks(i).IsOp(",") Then i += 1 Else Exit Do
                    Loop
                Case "DATABASE"
                    DropDatabase(toks(i).Text, ifExists)
                Case "LOGIN"
                    ' A login that does not exist is not an error here, whereas SQL Server fails
                    ' DROP LOGIN for a missing login. DROP USER and DROP ROLE below likewise
                    ' delete nothing without complaint.
                    Exec("DROP ROLE IF EXISTS " & """" & toks(i).Text.Replace("""", """""") & """")
                Case "USER", "ROLE"
                    Using cmd As New NpgsqlCommand("DELETE FROM tsql.principals WHERE name = $1::citext", conn)
                        cmd.Parameters.AddWithValue(toks(i).Text)
                        cmd.ExecuteNonQuery()
                    End Using
                Case "SCHEMA"
                    Exec("DROP SCHEMA " & If(ifExists, "IF EXISTS ", "") & Translator.Ident(toks(i).Text))
                ' These succeed without removing anything, even when the object does not exist.
                ' SQL Server removes the index, function, trigger or type, and raises an error
                ' when it is missing.
                Case "INDEX", "STATISTICS", "SYNONYM", "FUNCTION", "TRIGGER", "TYPE"
                    ' indexes are created without their SQL Server names; nothing to drop
                Case Else
                    Throw New TSqlException("DROP " & what & " is not supported by the SQL Server stand-in.", 156)
            End Select
            Return
        End If
        ' ALTER
        Select Case what
            Case "TABLE" : AlterTable(toks)
            Case "ROLE"
                ' ALTER ROLE r ADD MEMBER u
                If toks.Count >= 6 AndAlso toks(3).IsKw("ADD") Then AddRoleMember(toks(2).Text, toks(5).Text)
            ' These have no effect here, so a password, default schema or database option changed
            ' this way is not applied as SQL Server would apply it.
            Case Else
                ' ALTER DATABASE / LOGIN / USER / AUTHORIZATION: accepted
        End Select
    End Sub

    Private Class ColDef
        Public Name As String
        Public TypeText As String
        Public Type As TsqlType
        Public PgDef As String
        Public IsPk As Boolean
        Public IsUnique As Boolean
    End Class

    Private Function ParseColumnDef(toks As List(Of Tok), a As Integer, b As Integer) As ColDef
        Dim cd As New ColDef With {.Name = toks(a).Text}
        Dim i = a + 1
        If i < b AndAlso toks(i).IsKw("AS") Then
            ' SQL Server accepts computed columns; here any column defined with AS fails the whole
            ' CREATE TABLE or ALTER TABLE ADD.
            Throw New TSqlException("Computed columns are not supported by the SQL Server stand-in ('" & cd.Name & "').", 156)
        End If
        Dim ts = i
        i += 1
        If i < b AndAlso toks(i).IsKw("VARYING", "PRECISION") Then i += 1
        If i < b AndAlso toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1
        Dim sbT As New StringBuilder()
        For k = ts To i - 1
            sbT.Append(toks(k).Text)
            If toks(k).Kind = TokKind.Ident AndAlso k + 1 < i AndAlso toks(k + 1).Kind = TokKind.Ident Then sbT.Append(" ")
        Next
        cd.TypeText = sbT.ToString()
        cd.Type = TsqlType.Parse(cd.TypeText)
        Dim sb As New StringBuilder()
        sb.Append(Translator.Ident(cd.Name)).Append(" ").Append(cd.Type.PgType())
        Dim notNull = False, identity As String = Nothing, def As String = Nothing
        While i < b
            Dim x = toks(i)
            If x.IsKw("IDENTITY") Then
                i += 1
                Dim seed = "1", inc = "1"
                If i < b AndAlso toks(i).IsOp("(") Then
                    Dim j = Translator.MatchParen(toks, i)
                    Dim args = Translator.SplitArgs(toks, i + 1, j)
                    If args.Count >= 1 Then seed = String.Join("", toks.GetRange(args(0).Item1, args(0).Item2 - args(0).Item1).Select(Function(q) q.Text))
                    If args.Count >= 2 Then inc = String.Join("", toks.GetRange(args(1).Item1, args(1).Item2 - args(1).Item1).Select(Function(q) q.Text))
                    i = j + 1
                End If
                ' GENERATED BY DEFAULT lets an INSERT put its own value in the identity column
                ' without SET IDENTITY_INSERT ON, which SQL Server refuses. Such a value does not
                ' advance the PostgreSQL sequence, so later generated values can repeat it.
                identity = " GENERATED BY DEFAULT AS IDENTITY (START WITH " & seed & " INCREMENT BY " & inc & ")"
            ElseIf x.IsKw("NOT") AndAlso i + 1 < b AndAlso toks(i + 1).IsKw("NULL") Then
                notNull = True : i += 2
            ElseIf x.IsKw("NULL") Then
                i += 1
            ElseIf x.IsKw("CONSTRAINT") Then
                ' The constraint's name is skipped, so PostgreSQL names the constraint itself and
                ' the SQL Server name cannot be used to find or drop it later.
                i += 2
            ElseIf x.IsKw("DEFAULT") Then
                i += 1
                Dim s = i
                If toks(i).IsOp("(") Then
                    i = Translator.MatchParen(toks, i) + 1
                Else
                    If toks(i).IsOp("-") OrElse toks(i).IsOp("+") Then i += 1
                    i += 1
                    If i < b AndAlso toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1
                End If
                def = NoVarTranslator().Translate(toks, s, i)
            ElseIf x.IsKw("PRIMARY") Then
                cd.IsPk = True : i += 2
                While i < b AndAlso toks(i).IsKw("CLUSTERED", "NONCLUSTERED") : i += 1 : End While
            ElseIf x.IsKw("UNIQUE") Then
                cd.IsUnique = True : i += 1
                While i < b AndAlso toks(i).IsKw("CLUSTERED", "NONCLUSTERED") : i += 1 : End While
            ElseIf x.IsKw("REFERENCES") Then
                ' Column-level REFERENCES and CHECK clauses are read past and never enforced,
                ' whereas SQL Server rejects rows that break a foreign key or a check.
                i += 1
                NameParts(toks, i)
                If i < b AndAlso toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1
                While i + 1 < b AndAlso toks(i).IsKw("ON") AndAlso toks(i + 1).IsKw("DELETE", "UPDATE")
                    i += 2
                    If toks(i).IsKw("NO", "SET") Then i += 2 Else i += 1
                End While
            ElseIf x.IsKw("CHECK") Then
                i += 1
                If i < b AndAlso toks(i).IsKw("NOT") Then i += 2
                If i < b AndAlso toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1
            ElseIf x.IsKw("COLLATE") Then
                i += 2
            Else
                ' ROWGUIDCOL, SPARSE, NOT FOR REPLICATION, ...
                i += 1
            End If
        End While
        If identity IsNot Nothing Then sb.Append(identity)
        If notNull OrElse cd.IsPk Then sb.Append(" NOT NULL")
        If def IsNot Nothing Then sb.Append(" DEFAULT ").Append(def)
        cd.PgDef = sb.ToString()
        Return cd
    End Function

    Private Shared Function ColumnList(toks As List(Of Tok), i As Integer, ByRef after As Integer) As String
        ' (a [ASC|DESC], b) -> a, b
        Dim j = Translator.MatchParen(toks, i)
        Dim names As New List(Of String)
        For Each rng In Translator.SplitArgs(toks, i + 1, j)
            names.Add(Translator.Ident(toks(rng.Item1).Text))
        Next
        after = j + 1
        Return String.Join(", ", names)
    End Function

    Private Function MetaInsert(sch As String, tbl As String, cd As ColDef) As String
        Dim t = cd.Type
        Return "INSERT INTO tsql.columns (schema_name, table_name, col_lower, column_name, decl_type, max_length, prec, scale) VALUES (" &
            Translator.Lit(sch) & "," & Translator.Lit(tbl) & "," & Translator.Lit(cd.Name.ToLowerInvariant()) & "," & Translator.Lit(cd.Name) & "," &
            Translator.Lit(cd.TypeText) & "," & t.Length & "," & t.Precision & "," & t.Scale & ") ON CONFLICT (schema_name, table_name, col_lower) DO UPDATE SET " &
            "column_name = EXCLUDED.column_name, decl_type = EXCLUDED.decl_type, max_length = EXCLUDED.max_length, prec = EXCLUDED.prec, scale = EXCLUDED.scale;"
    End Function

    Private Sub CreateTable(toks As List(Of Tok))
        Dim i = 2
        Dim parts = NameParts(toks, i)
        Dim sch = SchemaOf(parts), tbl = parts.Last().ToLowerInvariant()
        If Not toks(i).IsOp("(") Then Throw New TSqlException("Incorrect syntax near '" & toks(i).Text & "'.", 102)
        Dim j = Translator.MatchParen(toks, i)
        Dim defs As New List(Of String)
        Dim meta As New StringBuilder()
        Dim pk As New List(Of String)
        For Each rng In Translator.SplitArgs(toks, i + 1, j)
            Dim a = rng.Item1, b = rng.Item2
            If a >= b Then Continue For
            If toks(a).IsKw("CONSTRAINT") Then a += 2
            If toks(a).IsKw("PRIMARY") Then
                Dim k = a + 2
                While toks(k).IsKw("CLUSTERED", "NONCLUSTERED") : k += 1 : End While
                Dim aft As Integer
                defs.Add("PRIMARY KEY (" & ColumnList(toks, k, aft) & ")")
            ElseIf toks(a).IsKw("UNIQUE") Then
                Dim k = a + 1
                While toks(k).IsKw("CLUSTERED", "NONCLUSTERED") : k += 1 : End While
                Dim aft As Integer
                defs.Add("UNIQUE (" & ColumnList(toks, k, aft) & ")")
            ElseIf toks(a).IsKw("FOREIGN", "CHECK", "INDEX") Then
                ' not enforced by the stand-in
            Else
                Dim cd = ParseColumnDef(toks, a, b)
                defs.Add(cd.PgDef)
                If cd.IsPk Then pk.Add(Translator.Ident(cd.Name))
                If cd.IsUnique Then defs.Add("UNIQUE (" & Translator.Ident(cd.Name) & ")")
                meta.Append(MetaInsert(sch, tbl, cd))
            End If
        Next
        If pk.Count > 0 Then defs.Add("PRIMARY KEY (" & String.Join(", ", pk) & ")")
        ' Creating the schema first lets CREATE TABLE succeed in a schema that was never created,
        ' where SQL Server fails. An inline INDEX clause skipped above also builds no index here.
        Dim sql = "CREATE SCHEMA IF NOT EXISTS " & Translator.Ident(sch) & "; CREATE TABLE " & QName(sch, tbl) & " (" & String.Join(", ", defs) & "); " &
                  "DELETE FROM tsql.columns WHERE schema_name = " & Translator.Lit(sch) & " AND table_name = " & Translator.Lit(tbl) & "; " & meta.ToString()
        Try
            Exec(sql)
        Catch ex As PostgresException When ex.SqlState = "42P07"
            Throw New TSqlException("There is already an object named '" & parts.Last() & "' in the database.", 2714)
        Catch ex As PostgresException
            Throw MapError(ex)
        End Try
    End Sub

    Private Sub CreateIndex(toks As List(Of Tok))
        Dim unique = toks.Take(4).Any(Function(x) x.IsKw("UNIQUE"))
        Dim i = 0
        While Not toks(i).IsKw("ON") : i += 1 : End While
        i += 1
        Dim parts = NameParts(toks, i)
        Dim aft As Integer
        Dim cols = ColumnList(toks, i, aft)
        ' The index name, ASC/DESC, INCLUDE columns and any WHERE filter are dropped. PostgreSQL
        ' names the index itself, every key column is ascending, and the index covers all rows,
        ' unlike SQL Server's CREATE INDEX.
        Exec("CREATE " & If(unique, "UNIQUE ", "") & "INDEX ON " & QName(SchemaOf(parts), parts.Last()) & " (" & cols & ")")
    End Sub

    Private Sub AlterTable(toks As List(Of Tok))
        Dim i = 2
        Dim parts = NameParts(toks, i)
        Dim sch = SchemaOf(parts), tbl = parts.Last().ToLowerInvariant()
        Dim q = QName(sch, tbl)
        If i < toks.Count AndAlso toks(i).IsKw("WITH") Then i += 2 ' WITH CHECK / NOCHECK
        Dim action = toks(i).Upper
        i += 1
        Select Case action
            Case "ADD"
                For Each rng In Translator.SplitArgs(toks, i, toks.Count)
                    Dim a = rng.Item1, b = rng.Item2
                    If toks(a).IsKw("COLUMN") Then a += 1
                    If toks(a).IsKw("CONSTRAINT") Then a += 2
                    If toks(a).IsKw("PRIMARY") Then
                        Dim k = a + 2
                        While toks(k).IsKw("CLUSTERED", "NONCLUSTERED") : k += 1 : End While
                        Dim aft As Integer
                        Exec("ALTER TABLE " & q & " ADD PRIMARY KEY (" & ColumnList(toks, k, aft) & ")")
                    ElseIf toks(a).IsKw("UNIQUE") Then
                        Dim k = a + 1
                        While toks(k).IsKw("CLUSTERED", "NONCLUSTERED") : k += 1 : End While
                        Dim aft As Integer
                        Exec("ALTER TABLE " & q & " ADD UNIQUE (" & ColumnList(toks, k, aft) & ")")
                    ElseIf toks(a).IsKw("DEFAULT") Then
                        ' DEFAULT expr FOR col
                        Dim forAt = a + 1
                        While Not toks(forAt).IsKw("FOR") : forAt += 1 : End While
                        Dim def = NoVarTranslator().Translate(toks, a + 1, forAt)
                        Exec("ALTER TABLE " & q & " ALTER COLUMN " & Translator.Ident(toks(forAt + 1).Text) & " SET DEFAULT " & def)
                    ElseIf toks(a).IsKw("FOREIGN", "CHECK") Then
                    Else
                        Dim cd = ParseColumnDef(toks, a, b)
                        Exec("ALTER TABLE " & q & " ADD COLUMN " & cd.PgDef & "; " & MetaInsert(sch, tbl, cd))
                        If cd.IsPk Then Exec("ALTER TABLE " & q & " ADD PRIMARY KEY (" & Translator.Ident(cd.Name) & ")")
                    End If
                Next
            Case "ALTER"
                If toks(i).IsKw("COLUMN") Then i += 1
                Dim cd = ParseColumnDef(toks, i, toks.Count)
                Dim c = Translator.Ident(cd.Name)
                Dim notNull = toks.Skip(i).Any(Function(x) x.IsKw("NOT"))
                Exec("ALTER TABLE " & q & " ALTER COLUMN " & c & " TYPE " & cd.Type.PgType() & " USING " & c & "::text::" & cd.Type.PgType() &
                     ", ALTER COLUMN " & c & If(notNull, " SET NOT NULL", " DROP NOT NULL") & "; " & MetaInsert(sch, tbl, cd))
            Case "DROP"
                ' DROP CONSTRAINT changes nothing, so a primary key, a unique constraint or a
                ' default added earlier stays in force; SQL Server removes the constraint.
                If toks(i).IsKw("CONSTRAINT") Then Return
                If toks(i).IsKw("COLUMN") Then i += 1
                For Each rng In Translator.SplitArgs(toks, i, toks.Count)
                    Dim cn = toks(rng.Item1).Text
                    Exec("ALTER TABLE " & q & " DROP COLUMN " & Translator.Ident(cn) & "; DELETE FROM tsql.columns WHERE schema_name = " & Translator.Lit(sch) &
                         " AND table_name = " & Translator.Lit(tbl) & " AND col_lower = " & Translator.Lit(cn.ToLowerInvariant()))
                Next
            Case Else
                ' NOCHECK CONSTRAINT, ENABLE/DISABLE TRIGGER, ...: accepted
        End Select
    End Sub

    ' ------------------------------------------------------------------ databases, logins, users

    Private Sub CreateDatabase(name As String)
        Dim pg = PgName(name)
        Using m = Maintenance()
            Using cmd As New NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = $1", m)
                cmd.Parameters.AddWithValue(pg)
                If cmd.ExecuteScalar() IsNot Nothing Then
                    Throw New TSqlException("Database '" & name & "' already exists. Choose a different database name.", 1801)
                End If
            End Using
        End Using
        SyncLock setupLock
            setupDone.Remove(pg)
        End SyncLock
        EnsureDatabase(pg, name, True)
    End Sub

    Private Sub DropDatabase(name As String, ifExists As Boolean)
        Dim pg = PgName(name)
        If pg = "postgres" Then Throw New TSqlException("Cannot drop the database '" & name & "' because it is a system database.", 3708)
        ' Dropping the session's own database first moves the session to master, and WITH (FORCE)
        ' below ends other sessions on it. SQL Server refuses to drop a database that is in use.
        If PgName(_database) = pg Then OpenDatabase("master", False)
        SyncLock setupLock
            setupDone.Remove(pg)
        End SyncLock
        Using m = Maintenance()
            Using cmd As New NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = $1", m)
                cmd.Parameters.AddWithValue(pg)
                If cmd.ExecuteScalar() Is Nothing Then
                    If ifExists Then Return
                    Throw New TSqlException("Cannot drop the database '" & name & "', because it does not exist or you do not have permission.", 3701)
                End If
            End Using
            NpgsqlConnection.ClearAllPools()
            Using cmd As New NpgsqlCommand("DROP DATABASE IF EXISTS " & Translator.Ident(pg) & " WITH (FORCE)", m)
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Private Sub CreateLogin(toks As List(Of Tok), i As Integer)
        Dim nm = toks(i).Text
        Dim pw As String = Nothing
        For k = i + 1 To toks.Count - 2
            If toks(k).IsKw("PASSWORD") AndAlso toks(k + 1).IsOp("=") Then pw = toks(k + 2).Text
        Next
        Dim exists = Scalar("SELECT 1 FROM pg_roles WHERE lower(rolname) = lower($1)", nm)
        If exists IsNot Nothing OrElse nm.Equals("sa", StringComparison.OrdinalIgnoreCase) Then
            Throw New TSqlException("The server principal '" & nm & "' already exists.", 15025)
        End If
        Exec("CREATE ROLE """ & nm.Replace("""", """""") & """ LOGIN" & If(pw IsNot Nothing, " PASSWORD " & Translator.Lit(pw), ""))
    End Sub

    Private Shared ReadOnly FixedRoles As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "db_owner", "db_datareader", "db_datawriter", "db_ddladmin", "db_securityadmin", "db_accessadmin", "db_backupoperator",
        "db_denydatareader", "db_denydatawriter", "public"}

    Private Sub AddPrincipal(name As String, kind As String, login As String)
        If FixedRoles.Contains(name) OrElse name.Equals("dbo", StringComparison.OrdinalIgnoreCase) OrElse name.Equals("guest", StringComparison.OrdinalIgnoreCase) OrElse
           Scalar("SELECT 1 FROM tsql.principals WHERE name = $1::citext", name) IsNot Nothing Then
            Throw New TSqlException("User, group, or role '" & name & "' already exists in the current database.", 15023)
        End If
        Using cmd As New NpgsqlCommand("INSERT INTO tsql.principals (name, kind, login_name) VALUES ($1::citext, $2, $3::citext)", conn)
            cmd.Parameters.AddWithValue(name)
            cmd.Parameters.AddWithValue(kind)
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = If(CObj(login), DBNull.Value), .NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Text})
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub AddRoleMember(role As String, member As String)
        If Not FixedRoles.Contains(role) AndAlso Scalar("SELECT 1 FROM tsql.principals WHERE name = $1::citext AND kind = 'R'", role) Is Nothing Then
            Throw New TSqlException("User or role '" & role & "' does not exist in this database.", 15410)
        End If
        If Scalar("SELECT 1 FROM tsql.principals WHERE name = $1::citext", member) Is Nothing AndAlso Not member.Equals("dbo", StringComparison.OrdinalIgnoreCase) Then
            Throw New TSqlException("User or role '" & member & "' does not exist in this database.", 15410)
        End If
        Using cmd As New NpgsqlCommand("INSERT INTO tsql.role_members (role_name, member_name) VALUES ($1::citext, $2::citext) ON CONFLICT DO NOTHING", conn)
            cmd.Parameters.AddWithValue(role)
            cmd.Parameters.AddWithValue(member)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ' ------------------------------------------------------------------ procedures

    Private Sub RunCreateModule(st As CreateModuleStmt, f As Frame)
        metaCache.Clear()
        tableCache.Clear()
        Dim toks = st.Toks
        Dim i = 1
        Dim isAlter = toks(0).IsKw("ALTER")
        Dim orAlter = False
        If toks(i).IsKw("OR") Then orAlter = True : i += 2
        Dim kind = toks(i).Upper
        i += 1
        Dim parts = NameParts(toks, i)
        Dim sch = SchemaOf(parts), nm = parts.Last().ToLowerInvariant()
        Select Case kind
            Case "PROCEDURE", "PROC"
                Dim def = ParseProc(st.Text)   ' syntax check now
                Dim exists = Scalar("SELECT 1 FROM tsql.procs WHERE schema_name = $1 AND proc_name = $2", sch, nm) IsNot Nothing
                If exists AndAlso Not isAlter AndAlso Not orAlter Then
                    Throw New TSqlException("There is already an object named '" & parts.Last() & "' in the database.", 2714)
                End If
                If Not exists AndAlso isAlter Then
                    Throw New TSqlException("Could not find stored procedure '" & String.Join(".", parts) & "'.", 2812)
                End If
                Using cmd As New NpgsqlCommand("INSERT INTO tsql.procs (schema_name, proc_name, definition) VALUES ($1, $2, $3) " &
                                               "ON CONFLICT (schema_name, proc_name) DO UPDATE SET definition = EXCLUDED.definition, create_date = LOCALTIMESTAMP", conn)
                    cmd.Parameters.AddWithValue(sch)
                    cmd.Parameters.AddWithValue(nm)
                    cmd.Parameters.AddWithValue(st.Text)
                    cmd.ExecuteNonQuery()
                End Using
            Case "VIEW"
                While Not toks(i).IsKw("AS") : i += 1 : End While
                Dim sel = NoVarTranslator().Translate(toks, i + 1, toks.Count)
                ' A plain CREATE VIEW replaces an existing view and ALTER VIEW creates a missing
                ' one, whereas SQL Server fails both. PostgreSQL's replace also fails when the new
                ' select removes or retypes an existing column.
                Exec("CREATE OR REPLACE VIEW " & QName(sch, nm) & " AS " & sel)
            Case Else
                Throw New TSqlException("CREATE " & kind & " is not supported by the SQL Server stand-in.", 156)
        End Select
    End Sub

    Private Shared Function ParseProc(text As String) As ProcDef
        SyncLock procCache
            Dim cached As ProcDef = Nothing
            If procCache.TryGetValue(text, cached) Then Return cached
        End SyncLock
        Dim toks = Lexer.Tokenize(text)
        Dim i = 1
        If toks(i).IsKw("OR") Then i += 2
        i += 1 ' PROCEDURE
        Dim parts = NameParts(toks, i)
        Dim def As New ProcDef With {.Schema = SchemaOf(parts), .Name = parts.Last()}
        If i < toks.Count AndAlso toks(i).IsOp(";") Then i += 2
        Dim paren = i < toks.Count AndAlso toks(i).IsOp("(")
        If paren Then i += 1
        While i < toks.Count AndAlso toks(i).Kind = TokKind.Var
            Dim p As New ProcParam With {.Name = toks(i).Text}
            i += 1
            If toks(i).IsKw("AS") Then i += 1
            Dim ts = i
            i += 1
            If i < toks.Count AndAlso toks(i).IsKw("VARYING", "PRECISION") Then i += 1
            If i < toks.Count AndAlso toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1
            p.Type = TsqlType.Parse(String.Join(" ", toks.GetRange(ts, i - ts).Select(Function(x) x.Text)).Replace(" (", "(").Replace("( ", "(").Replace(" )", ")").Replace(" , ", ","))
            If i < toks.Count AndAlso toks(i).IsKw("VARYING") Then i += 1
            If i < toks.Count AndAlso toks(i).IsOp("=") Then
                i += 1
                Dim s = i
                If toks(i).IsOp("-") OrElse toks(i).IsOp("+") Then i += 1
                i += 1
                p.DefaultToks = toks.GetRange(s, i - s)
            End If
            While i < toks.Count AndAlso toks(i).IsKw("OUTPUT", "OUT", "READONLY")
                If Not toks(i).IsKw("READONLY") Then p.IsOutput = True
                i += 1
            End While
            def.Params.Add(p)
            If i < toks.Count AndAlso toks(i).IsOp(",") Then i += 1 Else Exit While
        End While
        If paren AndAlso i < toks.Count AndAlso toks(i).IsOp(")") Then i += 1
        ' Options such as RECOMPILE or EXECUTE AS are read past and have no effect, unlike SQL
        ' Server, which applies them.
        If i < toks.Count AndAlso toks(i).IsKw("WITH") Then
            i += 1
            While i < toks.Count AndAlso Not toks(i).IsKw("AS") : i += 1 : End While
        End If
        If i >= toks.Count OrElse Not toks(i).IsKw("AS") Then Throw New TSqlException("Incorrect syntax near '" & If(i < toks.Count, toks(i).Text, "end of batch") & "'. Expecting AS.", 102)
        Dim bodyText = text.Substring(toks(i).EndPos)
        def.Body = New Parser(bodyText).ParseAll()
        SyncLock procCache
            procCache(text) = def
        End SyncLock
        Return def
    End Function

    Private Sub RunExec(st As ExecStmt, f As Frame)
        If st.DynamicSql IsNot Nothing Then
            Dim text = EvalScalar(st.DynamicSql, f)
            Dim inner As New Frame With {.Result = f.Result}
            RunList(New Parser(Convert.ToString(text)).ParseAll(), inner)
            Return
        End If
        Dim args As New List(Of (String, Object, Boolean))
        For Each a In st.Args
            Dim v As Object
            If a.Value.Count = 1 AndAlso a.Value(0).Kind = TokKind.Var AndAlso Not a.Value(0).Text.StartsWith("@@") Then
                v = GetVar(f, a.Value(0).Text).Value
            ElseIf a.Value.Count = 1 AndAlso a.Value(0).Kind = TokKind.Ident AndAlso Not a.Value(0).IsKw("NULL", "DEFAULT") Then
                v = a.Value(0).Text
            ElseIf a.Value.Count = 1 AndAlso a.Value(0).IsKw("DEFAULT") Then
                Continue For
            ElseIf a.Value.Count = 0 Then
                Continue For
            Else
                v = EvalScalar(a.Value, f)
            End If
            args.Add((a.Name, v, a.IsOutput))
        Next
        Dim r = CallProcedureCore(st.ProcName, args, f.Result)
        ' copy OUTPUT values back into the caller's variables
        Dim outs = r.Item1
        For k = 0 To st.Args.Count - 1
            Dim a = st.Args(k)
            If a.IsOutput AndAlso a.Value.Count = 1 AndAlso a.Value(0).Kind = TokKind.Var Then
                Dim key = If(a.Name, "#" & k.ToString())
                Dim v As Object = Nothing
                If outs.TryGetValue(key, v) Then
                    Dim slot = GetVar(f, a.Value(0).Text)
                    slot.Value = Coerce(v, slot.Type)
                End If
            End If
        Next
        If st.ReturnVar IsNot Nothing Then GetVar(f, st.ReturnVar).Value = r.Item2
    End Sub

    Private Function CallProcedure(name As String, args As List(Of (String, Object, Boolean)), result As ExecResult) As Dictionary(Of String, Object)
        Dim r = CallProcedureCore(name, args, result)
        result.ReturnValue = r.Item2
        ' output values by parameter name only
        Dim outs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each kv In r.Item1
            If Not kv.Key.StartsWith("#") Then outs(kv.Key) = kv.Value
        Next
        Return outs
    End Function

    ''' <summary>Runs a procedure; returns its OUTPUT values (by @name and by "#position") and its RETURN value.</summary>
    Private Function CallProcedureCore(name As String, args As List(Of (String, Object, Boolean)), result As ExecResult) As (Dictionary(Of String, Object), Integer)
        Dim outs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        Dim nameToks = Lexer.Tokenize(name)
        Dim ni = 0
        Dim parts = NameParts(nameToks, ni)
        If parts.Count = 0 Then parts.Add(name)
        Dim baseName = parts.Last()
        Dim sys = CallSystemProcedure(baseName.ToLowerInvariant(), args, result)
        If sys.HasValue Then Return (outs, sys.Value)

        Dim schema As String = If(parts.Count >= 2 AndAlso parts(parts.Count - 2) <> "", parts(parts.Count - 2).ToLowerInvariant(), Nothing)
        Dim text As String = Nothing
        Using cmd As New NpgsqlCommand("SELECT definition FROM tsql.procs WHERE proc_name = $1 AND ($2::text IS NULL OR schema_name = $2::text) " &
                                       "ORDER BY CASE schema_name WHEN 'dbo' THEN 0 ELSE 1 END LIMIT 1", conn)
            cmd.Parameters.AddWithValue(baseName.ToLowerInvariant())
            cmd.Parameters.Add(New NpgsqlParameter With {.Value = If(CObj(schema), DBNull.Value), .NpgsqlDbType = NpgsqlTypes.NpgsqlDbType.Text})
            Dim o = cmd.ExecuteScalar()
            If o IsNot Nothing AndAlso o IsNot DBNull.Value Then text = CStr(o)
        End Using
        If text Is Nothing Then Throw New TSqlException("Could not find stored procedure '" & name & "'.", 2812)
        Dim def = ParseProc(text)
        Dim fr As New Frame With {.Result = result}
        Dim bound As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase)
        Dim pos = 0
        For k = 0 To args.Count - 1
            Dim a = args(k)
            Dim p As ProcParam
            ' Positional arguments fill parameters in declared order whether or not named ones
            ' came before them, so EXEC p @b = 1, 2 binds 2 to the first parameter. SQL Server
            ' rejects positional arguments after named ones.
            If a.Item1 IsNot Nothing Then
                p = def.Params.FirstOrDefault(Function(x) String.Equals(x.Name, a.Item1, StringComparison.OrdinalIgnoreCase))
                If p Is Nothing Then Throw New TSqlException("@" & a.Item1.TrimStart("@"c) & " is not a parameter for procedure " & def.Name & ".", 8145)
            Else
                If pos >= def.Params.Count Then Throw New TSqlException("Procedure or function " & def.Name & " has too many arguments specified.", 8144)
                p = def.Params(pos)
                pos += 1
            End If
            fr.Vars(p.Name) = New VarSlot With {.Name = p.Name, .Type = p.Type, .Value = Coerce(a.Item2, p.Type)}
            bound(p.Name) = k
        Next
        For Each p In def.Params
            If fr.Vars.ContainsKey(p.Name) Then Continue For
            If p.DefaultToks Is Nothing Then
                Throw New TSqlException("Procedure or function '" & def.Name & "' expects parameter '" & p.Name & "', which was not supplied.", 201)
            End If
            Dim v As Object
            If p.DefaultToks.Count = 1 AndAlso p.DefaultToks(0).Kind = TokKind.Ident AndAlso Not p.DefaultToks(0).IsKw("NULL") Then
                v = p.DefaultToks(0).Text
            Else
                v = EvalScalar(p.DefaultToks, New Frame With {.Result = result})
            End If
            fr.Vars(p.Name) = New VarSlot With {.Name = p.Name, .Type = p.Type, .Value = Coerce(v, p.Type)}
        Next
        Dim savedNoCount = _noCount
        Try
            RunList(def.Body, fr)
        Finally
            _noCount = savedNoCount
        End Try
        For Each p In def.Params
            If p.IsOutput Then
                outs(p.Name) = fr.Vars(p.Name).Value
                Dim k As Integer
                If bound.TryGetValue(p.Name, k) Then outs("#" & k.ToString()) = fr.Vars(p.Name).Value
            End If
        Next
        Return (outs, If(fr.ReturnValue, 0))
    End Function

    Private Function ArgValue(args As List(Of (String, Object, Boolean)), index As Integer, ParamArray names() As String) As String
        For Each a In args
            If a.Item1 IsNot Nothing AndAlso names.Any(Function(n) String.Equals(n, a.Item1, StringComparison.OrdinalIgnoreCase)) Then
                Return If(a.Item2 Is DBNull.Value, Nothing, Convert.ToString(a.Item2))
            End If
        Next
        Dim positional = args.Where(Function(a) a.Item1 Is Nothing).ToList()
        If index < positional.Count Then Return If(positional(index).Item2 Is DBNull.Value, Nothing, Convert.ToString(positional(index).Item2))
        Return Nothing
    End Function

    Private Function CallSystemProcedure(name As String, args As List(Of (String, Object, Boolean)), result As ExecResult) As Integer?
        Select Case name
            Case "sp_who2", "sp_who"
                ' CPUTime, DiskIO and BlkBy are fixed values, and Command is only SELECT or
                ' AWAITING COMMAND, whereas SQL Server reports each session's real CPU, I/O,
                ' blocking session and command.
                Dim sql = "SELECT lpad(a.pid::text, 5) AS ""SPID"", (CASE WHEN a.state = 'active' THEN 'RUNNABLE' ELSE 'sleeping' END)::text AS ""Status"", " &
                    "(CASE WHEN a.application_name LIKE 'tsql:%' THEN split_part(substr(a.application_name, 6), '|', 1) ELSE a.usename::text END) AS ""Login"", " &
                    "COALESCE(host(a.client_addr), '.') AS ""HostName"", '  .'::text AS ""BlkBy"", " &
                    "(CASE WHEN a.datname = 'postgres' THEN 'master' ELSE COALESCE(shobj_description(d.oid, 'pg_database'), a.datname::text) END) AS ""DBName"", " &
                    "(CASE WHEN a.state = 'active' THEN 'SELECT' ELSE 'AWAITING COMMAND' END)::text AS ""Command"", 0 AS ""CPUTime"", 0 AS ""DiskIO"", " &
                    "to_char(COALESCE(a.query_start, a.backend_start), 'MM/DD HH24:MI:SS') AS ""LastBatch"", " &
                    "(CASE WHEN a.application_name LIKE 'tsql:%|%' THEN split_part(a.application_name, '|', 2) WHEN a.application_name LIKE 'tsql:%' THEN '' ELSE a.application_name END) AS ""ProgramName"", " &
                    "lpad(a.pid::text, 5) AS ""SPID"", 0 AS ""REQUESTID"" " &
                    "FROM pg_stat_activity a LEFT JOIN pg_database d ON d.datname = a.datname WHERE a.backend_type = 'client backend' ORDER BY a.pid"
                Using cmd As New NpgsqlCommand(sql, conn)
                    result.Results.Add(ReadResult(cmd, False, Nothing))
                End Using
                Return 0
            Case "sp_adduser", "sp_grantdbaccess"
                Dim login = ArgValue(args, 0, "@loginame")
                Dim user = If(ArgValue(args, 1, "@name_in_db"), login)
                AddPrincipal(user, "S", login)
                Dim grp = ArgValue(args, 2, "@grpname")
                If Not String.IsNullOrEmpty(grp) Then AddRoleMember(grp, user)
                Return 0
            Case "sp_addrolemember"
                AddRoleMember(ArgValue(args, 0, "@rolename"), ArgValue(args, 1, "@membername"))
                Return 0
            Case "sp_droprolemember"
                Using cmd As New NpgsqlCommand("DELETE FROM tsql.role_members WHERE role_name = $1::citext AND member_name = $2::citext", conn)
                    cmd.Parameters.AddWithValue(If(ArgValue(args, 0, "@rolename"), ""))
                    cmd.Parameters.AddWithValue(If(ArgValue(args, 1, "@membername"), ""))
                    cmd.ExecuteNonQuery()
                End Using
                Return 0
            Case "sp_addlogin"
                Dim nm = ArgValue(args, 0, "@loginame")
                Dim pw = ArgValue(args, 1, "@passwd")
                Dim toks = Lexer.Tokenize("CREATE LOGIN [" & nm.Replace("]", "]]") & "] WITH PASSWORD = " & Translator.Lit(If(pw, "")))
                CreateLogin(toks, 2)
                Return 0
            Case "sp_executesql"
                Dim sqlText = ArgValue(args, 0, "@stmt")
                Dim fr As New Frame With {.Result = result}
                Dim rest = args.Skip(1).ToList()
                ' The @params declaration is not read, so the bound values keep no declared type,
                ' and OUTPUT values are never returned to the caller. SQL Server types each
                ' parameter by that declaration and hands OUTPUT values back.
                If rest.Count > 0 AndAlso rest(0).Item1 Is Nothing Then rest = rest.Skip(1).ToList() ' parameter declaration text
                For Each a In rest
                    If a.Item1 IsNot Nothing AndAlso Not a.Item1.Equals("@params", StringComparison.OrdinalIgnoreCase) Then
                        fr.Vars(a.Item1) = New VarSlot With {.Name = a.Item1, .Value = a.Item2}
                    End If
                Next
                RunList(New Parser(sqlText).ParseAll(), fr)
                Return 0
        End Select
        Return Nothing
    End Function
End Class
