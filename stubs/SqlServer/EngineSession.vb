' Part of a stand-in for Microsoft SQL Server (not the real product): one client session. Runs T-SQL
' batches and stored procedures on PostgreSQL (one PostgreSQL database per SQL Server database), with a
' small interpreter for variables, IF/WHILE, cursors, EXEC and RETURN.
Option Strict On
Option Explicit On

Imports System.Data
Imports System.Text
Imports System.Linq
Imports Npgsql
Imports NpgsqlTypes

''' <summary>
''' A session keeps one open PostgreSQL connection and state that outlives batches. This state
''' covers transaction depth, last identity, row count, fetch status and SET options. Each
''' ExecuteBatch call parses the text and runs its statements against a fresh Frame. PostgreSQL
''' errors are turned into SQL Server error numbers.
''' </summary>
Friend Class VarSlot
    Public Name As String
    Public Type As TsqlType
    Public Value As Object = DBNull.Value
End Class

Friend Class CursorState
    Public Query As List(Of Tok)
    Public Rows As List(Of Object())
    Public Pos As Integer
End Class

Friend Class Frame
    Public Vars As New Dictionary(Of String, VarSlot)(StringComparer.OrdinalIgnoreCase)
    ''' <summary>
    ''' Cursors live in the Frame that one ExecuteBatch call creates, so a cursor declared in one
    ''' batch cannot be opened or fetched in a later one; SQL Server's default global cursors last
    ''' for the connection until they are deallocated.
    ''' </summary>
    Public Cursors As New Dictionary(Of String, CursorState)(StringComparer.OrdinalIgnoreCase)
    Public ReturnValue As Integer?
    Public Result As ExecResult
End Class

Friend Enum Flow
    Normal
    Break
    [Continue]
    [Return]
End Enum

Friend Class ColMeta
    Public Schema As String
    Public Table As String
    Public Column As String
    Public DeclName As String
    Public Decl As TsqlType
    Public NotNull As Boolean
    Public IsIdentity As Boolean
    Public IsKey As Boolean
    Public PgType As String
    Public AttNum As Integer
End Class

Partial Public Class EngineSession
    Implements IDisposable

    Private ReadOnly pgBase As String
    Private ReadOnly userName As String
    Private ReadOnly initialDatabase As String
    Private _database As String
    Private conn As NpgsqlConnection

    Private lastIdentity As Object = DBNull.Value
    Private lastRowCount As Integer
    Private fetchStatus As Integer = -1
    Private tranCount As Integer
    Private fmtOnly As Boolean
    Private _browse As Boolean
    Private _noCount As Boolean
    Private dateFirst As Integer = 7

    Private ReadOnly metaCache As New Dictionary(Of UInteger, Dictionary(Of Integer, ColMeta))
    Private ReadOnly tableCache As New Dictionary(Of String, List(Of ColMeta))(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly setupDone As New HashSet(Of String)
    Private Shared ReadOnly setupLock As New Object()
    Private Shared ReadOnly procCache As New Dictionary(Of String, ProcDef)

    ''' <summary>True while SET NO_BROWSETABLE ON (KeyInfo requests) is in force.</summary>
    Public ReadOnly Property BrowseMode As Boolean
        Get
            Return _browse
        End Get
    End Property
    Public ReadOnly Property NoCount As Boolean
        Get
            Return _noCount
        End Get
    End Property
    Public ReadOnly Property Database As String
        Get
            Return _database
        End Get
    End Property

    Public Sub New(pgConnectionString As String, database As String, userName As String)
        pgBase = pgConnectionString
        Me.userName = If(String.IsNullOrEmpty(userName), "sa", userName)
        If String.IsNullOrEmpty(database) Then database = "master"
        initialDatabase = database
        Try
            OpenDatabase(database, False)
        Catch ex As TSqlException When ex.Number = 911
            Throw New TSqlException("Cannot open database """ & database & """ requested by the login. The login failed.", 4060)
        End Try
    End Sub

    ' ------------------------------------------------------------------ connections

    Private Shared Function PgName(db As String) As String
        Dim l = db.Trim().Trim("["c, "]"c).ToLowerInvariant()
        If l = "master" OrElse l = "tempdb" OrElse l = "model" OrElse l = "msdb" Then Return "postgres"
        Return l
    End Function

    Private Function MakeConnString(pgDb As String) As String
        Dim b As New NpgsqlConnectionStringBuilder(pgBase)
        b.Database = pgDb
        b.ApplicationName = "tsql:" & userName
        b.Enlist = False
        b.SearchPath = Nothing
        Return b.ConnectionString
    End Function

    Private Function Maintenance() As NpgsqlConnection
        Dim c As New NpgsqlConnection(MakeConnString("postgres"))
        c.Open()
        Return c
    End Function

    Private Sub OpenDatabase(db As String, createIfMissing As Boolean)
        Dim pg = PgName(db)
        EnsureDatabase(pg, db, createIfMissing)
        Dim c As New NpgsqlConnection(MakeConnString(pg))
        Try
            c.Open()
        Catch ex As PostgresException When ex.SqlState = "3D000"
            Throw New TSqlException("Cannot open database """ & db & """ requested by the login. The login failed.", 4060)
        End Try
        Dim schemaUser = Translator.Ident(userName)
        Using cmd As New NpgsqlCommand("SET DateStyle = 'ISO, DMY'; SET search_path = " & schemaUser & ", dbo, public; SET tsql.datefirst = '" & dateFirst & "'; SET standard_conforming_strings = on", c)
            cmd.ExecuteNonQuery()
        End Using
        If conn IsNot Nothing Then conn.Dispose()
        conn = c
        _database = If(pg = "postgres", "master", db)
        metaCache.Clear()
        tableCache.Clear()
    End Sub

    Private Sub EnsureDatabase(pg As String, displayName As String, createIfMissing As Boolean)
        SyncLock setupLock
            If setupDone.Contains(pg) Then Return
            Using m = Maintenance()
                Dim exists As Boolean
                Using cmd As New NpgsqlCommand("SELECT 1 FROM pg_database WHERE datname = $1", m)
                    cmd.Parameters.AddWithValue(pg)
                    exists = cmd.ExecuteScalar() IsNot Nothing
                End Using
                If Not exists Then
                    If Not createIfMissing Then Throw New TSqlException("Database '" & displayName & "' does not exist. Make sure that the name is entered correctly.", 911)
                    Try
                        Using cmd As New NpgsqlCommand("CREATE DATABASE " & Translator.Ident(pg), m)
                            cmd.ExecuteNonQuery()
                        End Using
                    Catch ex As PostgresException When ex.SqlState = "42P04"
                    End Try
                    Using cmd As New NpgsqlCommand("COMMENT ON DATABASE " & Translator.Ident(pg) & " IS " & Translator.Lit(displayName), m)
                        cmd.ExecuteNonQuery()
                    End Using
                End If
            End Using
            Using c As New NpgsqlConnection(MakeConnString(pg))
                c.Open()
                Dim ver As Object
                Using cmd As New NpgsqlCommand("SELECT obj_description(to_regclass('tsql.columns'), 'pg_class')", c)
                    ver = cmd.ExecuteScalar()
                End Using
                If ver Is Nothing OrElse ver Is DBNull.Value OrElse CStr(ver) <> SetupVersion Then
                    Using cmd As New NpgsqlCommand("SELECT pg_advisory_lock(7261); " & EngineSetup.SetupSql & "; COMMENT ON TABLE tsql.columns IS '" & SetupVersion & "'; SELECT pg_advisory_unlock(7261);", c)
                        cmd.ExecuteNonQuery()
                    End Using
                    c.ReloadTypes()
                End If
            End Using
            NpgsqlConnection.ClearAllPools()
            setupDone.Add(pg)
        End SyncLock
    End Sub

    Public Sub ResetConnection()
        If tranCount > 0 Then
            tranCount = 0
            Try
                Exec("ROLLBACK")
            Catch ex As Exception
            End Try
        End If
        lastIdentity = DBNull.Value
        lastRowCount = 0
        fmtOnly = False
        _browse = False
        _noCount = False
        dateFirst = 7
        If Not String.Equals(_database, initialDatabase, StringComparison.OrdinalIgnoreCase) AndAlso
           Not (PgName(_database) = PgName(initialDatabase)) Then
            OpenDatabase(initialDatabase, False)
        Else
            Using cmd As New NpgsqlCommand("SET DateStyle = 'ISO, DMY'; SET tsql.datefirst = '7'", conn)
                cmd.ExecuteNonQuery()
            End Using
        End If
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If conn IsNot Nothing Then conn.Dispose() : conn = Nothing
    End Sub

    ' ------------------------------------------------------------------ public entry points

    Private Shared ReadOnly traceFile As String = Environment.GetEnvironmentVariable("FNX_SQL_TRACE")
    ''' <summary>Appends to the file named by FNX_SQL_TRACE (unset: no trace).</summary>
    Friend Shared Sub Trace(msg As String)
        If String.IsNullOrEmpty(traceFile) Then Return
        SyncLock setupLock
            IO.File.AppendAllText(traceFile, Date.Now.ToString("HH:mm:ss.fff") & " " & msg & Environment.NewLine)
        End SyncLock
    End Sub

    Public Function ExecuteBatch(sql As String, parameters As IList(Of SqlParam)) As ExecResult
        Trace("BATCH " & sql & If(parameters IsNot Nothing AndAlso parameters.Count > 0, "  PARAMS " & String.Join(", ", parameters.Select(Function(p) p.Name & "=" & Convert.ToString(p.Value) & If(p.IsOutput, " OUT", ""))), ""))
        Dim f As New Frame With {.Result = New ExecResult()}
        If parameters IsNot Nothing Then
            For Each p In parameters
                Dim nm = If(p.Name.StartsWith("@"), p.Name, "@" & p.Name)
                f.Vars(nm) = New VarSlot With {.Name = nm, .Type = If(String.IsNullOrEmpty(p.TypeName), Nothing, TsqlType.Parse(p.TypeName)), .Value = If(p.Value, DBNull.Value)}
            Next
        End If
        Dim stmts = New Parser(sql).ParseAll()
        Try
            RunList(stmts, f)
        Catch ex As PostgresException
            Throw RestoreCase(MapError(ex), sql)
        Catch ex As NpgsqlException
            Throw New TSqlException(ex.Message, 50000, ex)
        End Try
        If parameters IsNot Nothing Then
            For Each p In parameters
                If p.IsOutput Then
                    Dim nm = If(p.Name.StartsWith("@"), p.Name, "@" & p.Name)
                    f.Result.OutputValues(nm) = f.Vars(nm).Value
                End If
            Next
        End If
        Return f.Result
    End Function

    Public Function ExecuteProcedure(name As String, parameters As IList(Of SqlParam)) As ExecResult
        Trace("PROC " & name & If(parameters IsNot Nothing AndAlso parameters.Count > 0, "  PARAMS " & String.Join(", ", parameters.Select(Function(p) p.Name & "=" & Convert.ToString(p.Value) & If(p.IsOutput, " OUT", ""))), ""))
        Dim result As New ExecResult()
        Dim args As New List(Of (String, Object, Boolean))
        If parameters IsNot Nothing Then
            For Each p In parameters
                args.Add((If(String.IsNullOrEmpty(p.Name), Nothing, If(p.Name.StartsWith("@"), p.Name, "@" & p.Name)), If(p.Value, DBNull.Value), p.IsOutput))
            Next
        End If
        Try
            Dim outs = CallProcedure(name, args, result)
            For Each kv In outs
                result.OutputValues(kv.Key) = kv.Value
            Next
        Catch ex As PostgresException
            Throw MapError(ex)
        Catch ex As NpgsqlException
            Throw New TSqlException(ex.Message, 50000, ex)
        End Try
        Return result
    End Function

    ' ------------------------------------------------------------------ interpreter

    Private Function RunList(stmts As List(Of Stmt), f As Frame) As Flow
        For Each s In stmts
            Dim fl = Run(s, f)
            If fl <> Flow.Normal Then Return fl
        Next
        Return Flow.Normal
    End Function

    Private Function Run(s As Stmt, f As Frame) As Flow
        Select Case True
            Case TypeOf s Is SqlStmt
                RunSql(DirectCast(s, SqlStmt).Toks, f)
            Case TypeOf s Is BlockStmt
                Return RunList(DirectCast(s, BlockStmt).Body, f)
            Case TypeOf s Is IfStmt
                Dim st = DirectCast(s, IfStmt)
                If EvalCondition(st.Cond, f) Then
                    Return Run(st.ThenS, f)
                ElseIf st.ElseS IsNot Nothing Then
                    Return Run(st.ElseS, f)
                End If
            Case TypeOf s Is WhileStmt
                Dim st = DirectCast(s, WhileStmt)
                While EvalCondition(st.Cond, f)
                    Dim fl = Run(st.Body, f)
                    If fl = Flow.Break Then Exit While
                    If fl = Flow.Return Then Return fl
                End While
            Case TypeOf s Is FlowStmt
                Return If(DirectCast(s, FlowStmt).Word = "BREAK", Flow.Break, Flow.Continue)
            Case TypeOf s Is DeclareStmt
                For Each v In DirectCast(s, DeclareStmt).Vars
                    Dim slot As New VarSlot With {.Name = v.Name, .Type = TsqlType.Parse(v.TypeName)}
                    f.Vars(v.Name) = slot
                    If v.Init IsNot Nothing AndAlso v.Init.Count > 0 Then slot.Value = Coerce(EvalScalar(v.Init, f), slot.Type)
                Next
            Case TypeOf s Is SetVarStmt
                Dim st = DirectCast(s, SetVarStmt)
                Dim slot = GetVar(f, st.Name)
                Dim v = EvalScalar(st.Expr, f)
                If st.Op = "+=" Then
                    v = EvalScalarText("SELECT $1 + $2", f, {slot.Value, v})
                ElseIf st.Op = "-=" Then
                    v = EvalScalarText("SELECT $1 - $2", f, {slot.Value, v})
                End If
                slot.Value = Coerce(v, slot.Type)
            Case TypeOf s Is SetOptionStmt
                RunSetOption(DirectCast(s, SetOptionStmt).Toks)
            Case TypeOf s Is CursorDeclStmt
                Dim st = DirectCast(s, CursorDeclStmt)
                f.Cursors(st.Name) = New CursorState With {.Query = st.Query}
            Case TypeOf s Is CursorOpStmt
                RunCursorOp(DirectCast(s, CursorOpStmt), f)
            Case TypeOf s Is ReturnStmt
                Dim st = DirectCast(s, ReturnStmt)
                If st.Expr IsNot Nothing AndAlso st.Expr.Count > 0 Then
                    Dim v = EvalScalar(st.Expr, f)
                    f.ReturnValue = If(v Is DBNull.Value, 0, Convert.ToInt32(v))
                Else
                    f.ReturnValue = 0
                End If
                Return Flow.Return
            Case TypeOf s Is ExecStmt
                RunExec(DirectCast(s, ExecStmt), f)
            Case TypeOf s Is CreateModuleStmt
                RunCreateModule(DirectCast(s, CreateModuleStmt), f)
            Case TypeOf s Is TranStmt
                Select Case DirectCast(s, TranStmt).Word
                    Case "BEGIN"
                        If tranCount = 0 Then Exec("BEGIN")
                        tranCount += 1
                    Case "COMMIT"
                        If tranCount = 0 Then Throw New TSqlException("The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3902)
                        tranCount -= 1
                        If tranCount = 0 Then Exec("COMMIT")
                    Case "ROLLBACK"
                        If tranCount = 0 Then Throw New TSqlException("The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.", 3903)
                        tranCount = 0
                        Exec("ROLLBACK")
                End Select
            Case TypeOf s Is NoopStmt
        End Select
        Return Flow.Normal
    End Function

    Private Function GetVar(f As Frame, name As String) As VarSlot
        Dim slot As VarSlot = Nothing
        If Not f.Vars.TryGetValue(name, slot) Then
            Throw New TSqlException("Must declare the scalar variable """ & name & """.", 137)
        End If
        Return slot
    End Function

    Private Sub RunSetOption(toks As List(Of Tok))
        If toks.Count < 2 Then Return
        Dim opt = toks(1).Upper
        Dim onOff As String = If(toks.Count > 2, toks(toks.Count - 1).Upper, "")
        Select Case opt
            Case "FMTONLY" : fmtOnly = (onOff = "ON")
            Case "NO_BROWSETABLE" : _browse = (onOff = "ON")
            Case "NOCOUNT" : _noCount = (onOff = "ON")
            Case "DATEFIRST"
                dateFirst = CInt(toks(2).Text)
                Exec("SET tsql.datefirst = '" & dateFirst & "'")
            Case "DATEFORMAT"
                Dim fmt = toks(2).Text.ToLowerInvariant()
                ' Only the first letter of the format picks the order, so ydm acts as ymd, myd as
                ' mdy and dym as dmy; SQL Server keeps all six orders apart.
                Dim style = If(fmt.StartsWith("m"), "ISO, MDY", If(fmt.StartsWith("y"), "ISO, YMD", "ISO, DMY"))
                Exec("SET DateStyle = '" & style & "'")
            ' XACT_ABORT and LANGUAGE are ignored here too. A failed statement inside a
            ' transaction is still undone only to its savepoint, whereas SQL Server rolls back the
            ' whole transaction under XACT_ABORT ON. RunInsert never checks IDENTITY_INSERT.
            Case Else
                ' ANSI_NULLS, QUOTED_IDENTIFIER, TRANSACTION ISOLATION LEVEL, IDENTITY_INSERT, LANGUAGE, ...: accepted
        End Select
    End Sub

    Private Sub Exec(sql As String)
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Private Sub RunCursorOp(st As CursorOpStmt, f As Frame)
        Dim c As CursorState = Nothing
        If Not f.Cursors.TryGetValue(st.Name, c) Then
            Throw New TSqlException("A cursor with the name '" & st.Name & "' does not exist.", 16916)
        End If
        Select Case st.Op
            Case "OPEN"
                Dim res = RunQuery(c.Query, f, False)
                c.Rows = res.Rows
                c.Pos = 0
            Case "FETCH"
                If c.Rows Is Nothing Then Throw New TSqlException("The cursor is not open.", 16917)
                If c.Pos < c.Rows.Count Then
                    Dim row = c.Rows(c.Pos)
                    c.Pos += 1
                    For k = 0 To st.Into.Count - 1
                        Dim slot = GetVar(f, st.Into(k))
                        slot.Value = Coerce(If(k < row.Length, row(k), DBNull.Value), slot.Type)
                    Next
                    fetchStatus = 0
                Else
                    fetchStatus = -1
                End If
            Case "CLOSE"
                c.Rows = Nothing
            Case "DEALLOCATE"
                f.Cursors.Remove(st.Name)
        End Select
    End Sub

    Private Function EvalCondition(cond As List(Of Tok), f As Frame) As Boolean
        Dim tr = NewTranslator(f, Nothing)
        Dim ps As New List(Of NpgsqlParameter)
        tr.BindVar = MakeBinder(f, ps)
        Dim sql = "SELECT CASE WHEN " & tr.Translate(cond) & " THEN 1 ELSE 0 END"
        ' IF @v IS [NOT] NULL: PostgreSQL cannot type an untyped string parameter there, so send it as text
        For Each m As Text.RegularExpressions.Match In Text.RegularExpressions.Regex.Matches(sql, "\$(\d+)\s+IS\s+(NOT\s+)?NULL", Text.RegularExpressions.RegexOptions.IgnoreCase)
            Dim p = ps(CInt(m.Groups(1).Value) - 1)
            If p.NpgsqlDbType = NpgsqlDbType.Unknown Then p.NpgsqlDbType = NpgsqlDbType.Text
        Next
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.Parameters.AddRange(ps.ToArray())
            Return Convert.ToInt32(cmd.ExecuteScalar()) = 1
        End Using
    End Function

    Private Function EvalScalar(expr As List(Of Tok), f As Frame) As Object
        ' (SELECT ...) or an expression
        Dim tr = NewTranslator(f, Nothing)
        Dim ps As New List(Of NpgsqlParameter)
        tr.BindVar = MakeBinder(f, ps)
        Dim sql = "SELECT " & tr.Translate(expr)
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.Parameters.AddRange(ps.ToArray())
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return DBNull.Value
                Return ReadValue(r, 0)
            End Using
        End Using
    End Function

    Private Function EvalScalarText(sql As String, f As Frame, values() As Object) As Object
        Using cmd As New NpgsqlCommand(sql, conn)
            For Each v In values
                cmd.Parameters.Add(MakeParam(v, Nothing))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Function ReadValue(r As NpgsqlDataReader, i As Integer) As Object
        If r.IsDBNull(i) Then Return DBNull.Value
        Return r.GetValue(i)
    End Function

    ''' <summary>Converts a value to the variable's declared type, as SET @v = ... does.</summary>
    Private Shared Function Coerce(v As Object, ty As TsqlType) As Object
        If v Is Nothing OrElse v Is DBNull.Value OrElse ty Is Nothing Then Return If(v, DBNull.Value)
        Try
            Dim target = ty.ClrType()
            If target Is GetType(String) Then
                Dim s As String
                If TypeOf v Is Date Then
                    ' Day and hour are written without padding here; SQL Server's default style
                    ' pads a one-digit day or hour with a space to two characters.
                    s = DirectCast(v, Date).ToString("MMM d yyyy h:mmtt", Globalization.CultureInfo.InvariantCulture)
                ElseIf TypeOf v Is IFormattable Then
                    s = DirectCast(v, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture)
                Else
                    s = v.ToString()
                End If
                If ty.Length > 0 AndAlso s.Length > ty.Length Then s = s.Substring(0, ty.Length)
                Return s
            End If
            If target Is GetType(Boolean) Then
                If TypeOf v Is Boolean Then Return v
                If TypeOf v Is String Then
                    Dim sv = DirectCast(v, String).Trim()
                    If sv.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
                    If sv.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
                End If
                Return Convert.ToDecimal(v, Globalization.CultureInfo.InvariantCulture) <> 0
            End If
            If target Is GetType(Integer) OrElse target Is GetType(Short) OrElse target Is GetType(Long) OrElse target Is GetType(Byte) Then
                If TypeOf v Is Double OrElse TypeOf v Is Decimal OrElse TypeOf v Is Single Then v = Math.Truncate(Convert.ToDecimal(v))
                If TypeOf v Is String Then v = DirectCast(v, String).Trim()
                If TypeOf v Is Boolean Then v = If(CBool(v), 1, 0)
            End If
            If target Is GetType(Date) AndAlso TypeOf v Is String Then
                ' Strings become dates here in day-month-year order whatever SET DATEFORMAT chose;
                ' in SQL Server the session's date format decides.
                Return Date.Parse(DirectCast(v, String), Globalization.CultureInfo.GetCultureInfo("en-GB"))
            End If
            If target Is GetType(Decimal) AndAlso ty.Scale >= 0 AndAlso (ty.Name = "decimal" OrElse ty.Name = "numeric" OrElse ty.Name = "money") Then
                Return Math.Round(Convert.ToDecimal(v, Globalization.CultureInfo.InvariantCulture), ty.Scale, MidpointRounding.AwayFromZero)
            End If
            If target Is GetType(Guid) Then
                If TypeOf v Is Guid Then Return v
                Return Guid.Parse(v.ToString())
            End If
            If target Is GetType(Byte()) OrElse target Is GetType(TimeSpan) Then Return v
            Return Convert.ChangeType(v, target, Globalization.CultureInfo.InvariantCulture)
        Catch ex As Exception When TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException
            Throw New TSqlException("Conversion failed when converting the value '" & v.ToString() & "' to data type " & ty.Name & ".", 245)
        End Try
    End Function

    ' ------------------------------------------------------------------ parameters

    Private Function NewTranslator(f As Frame, ps As List(Of NpgsqlParameter)) As Translator
        Dim tr As New Translator With {.UserName = userName, .DatabaseName = _database}
        If ps IsNot Nothing Then tr.BindVar = MakeBinder(f, ps)
        Return tr
    End Function

    Private Function MakeBinder(f As Frame, ps As List(Of NpgsqlParameter)) As Func(Of Tok, String)
        Return Function(tk As Tok) As String
                   Dim nm = tk.Text
                   If nm.StartsWith("@@") Then
                       Select Case nm.ToUpperInvariant()
                           Case "@@IDENTITY"
                               If lastIdentity Is DBNull.Value Then Return "CAST(NULL AS numeric(38,0))"
                               Return "CAST(" & Convert.ToString(lastIdentity, Globalization.CultureInfo.InvariantCulture) & " AS numeric(38,0))"
                           ' Only SELECT, INSERT and the DML paths set lastRowCount, so SET,
                           ' DECLARE, IF, PRINT and transaction statements leave it unchanged. In
                           ' SQL Server, a simple assignment sets @@ROWCOUNT to 1 and such
                           ' statements reset it to 0.
                           Case "@@ROWCOUNT" : Return lastRowCount.ToString()
                           Case "@@FETCH_STATUS" : Return fetchStatus.ToString()
                           Case "@@TRANCOUNT" : Return tranCount.ToString()
                           ' Always 0 here; in SQL Server @@ERROR holds the last statement's error
                           ' number and @@NESTLEVEL counts procedure nesting.
                           Case "@@ERROR", "@@NESTLEVEL" : Return "0"
                           Case "@@SPID" : Return "pg_backend_pid()"
                           Case "@@VERSION" : Return "'Microsoft SQL Server 2019 (stand-in over PostgreSQL ' || current_setting('server_version') || ')'"
                           Case "@@SERVERNAME" : Return "'localhost'"
                           Case "@@DATEFIRST" : Return dateFirst.ToString()
                           ' A fixed value: SET LANGUAGE, which RunSetOption accepts and ignores,
                           ' does not change it, unlike in SQL Server.
                           Case "@@LANGUAGE" : Return "'British'"
                           Case "@@MAX_PRECISION" : Return "38"
                           ' Any other @@ name gives NULL here; SQL Server reports it as an
                           ' undeclared variable (error 137).
                           Case Else : Return "NULL"
                       End Select
                   End If
                   Dim slot = GetVar(f, nm)
                   If slot.Value Is Nothing OrElse slot.Value Is DBNull.Value Then
                       If slot.Type Is Nothing OrElse slot.Type.IsString Then Return "NULL"
                       Return "CAST(NULL AS " & PgTypeForParam(slot.Type) & ")"
                   End If
                   ps.Add(MakeParam(slot.Value, slot.Type))
                   Return "$" & ps.Count.ToString()
               End Function
    End Function

    Private Shared Function MakeParam(value As Object, ty As TsqlType) As NpgsqlParameter
        Dim p As New NpgsqlParameter()
        If value Is Nothing OrElse value Is DBNull.Value Then
            p.Value = DBNull.Value
            If ty IsNot Nothing AndAlso Not ty.IsString Then
                p.DataTypeName = PgTypeForParam(ty)
            Else
                p.NpgsqlDbType = NpgsqlDbType.Unknown
            End If
            Return p
        End If
        Select Case True
            Case TypeOf value Is String, TypeOf value Is Char
                p.NpgsqlDbType = NpgsqlDbType.Unknown : p.Value = value.ToString()
            Case TypeOf value Is Char()
                p.NpgsqlDbType = NpgsqlDbType.Unknown : p.Value = New String(DirectCast(value, Char()))
            Case TypeOf value Is Integer
                p.NpgsqlDbType = NpgsqlDbType.Integer : p.Value = value
            Case TypeOf value Is Short
                p.NpgsqlDbType = NpgsqlDbType.Smallint : p.Value = value
            Case TypeOf value Is Byte
                p.NpgsqlDbType = NpgsqlDbType.Smallint : p.Value = CShort(DirectCast(value, Byte))
            Case TypeOf value Is SByte, TypeOf value Is UShort
                p.NpgsqlDbType = NpgsqlDbType.Integer : p.Value = Convert.ToInt32(value)
            Case TypeOf value Is Long, TypeOf value Is UInteger
                p.NpgsqlDbType = NpgsqlDbType.Bigint : p.Value = Convert.ToInt64(value)
            Case TypeOf value Is ULong
                p.NpgsqlDbType = NpgsqlDbType.Numeric : p.Value = Convert.ToDecimal(value)
            Case TypeOf value Is Boolean
                p.NpgsqlDbType = NpgsqlDbType.Smallint : p.Value = If(CBool(value), CShort(1), CShort(0))
            Case TypeOf value Is Decimal
                p.NpgsqlDbType = NpgsqlDbType.Numeric : p.Value = value
            Case TypeOf value Is Double
                p.NpgsqlDbType = NpgsqlDbType.Double : p.Value = value
            Case TypeOf value Is Single
                p.NpgsqlDbType = NpgsqlDbType.Double : p.Value = CDbl(DirectCast(value, Single))
            Case TypeOf value Is Date
                p.NpgsqlDbType = NpgsqlDbType.Timestamp : p.Value = Date.SpecifyKind(DirectCast(value, Date), DateTimeKind.Unspecified)
            Case TypeOf value Is DateTimeOffset
                p.NpgsqlDbType = NpgsqlDbType.Timestamp : p.Value = DirectCast(value, DateTimeOffset).DateTime
            Case TypeOf value Is Guid
                p.NpgsqlDbType = NpgsqlDbType.Uuid : p.Value = value
            Case TypeOf value Is Byte()
                p.NpgsqlDbType = NpgsqlDbType.Bytea : p.Value = value
            Case TypeOf value Is TimeSpan
                p.NpgsqlDbType = NpgsqlDbType.Time : p.Value = value
            Case Else
                p.NpgsqlDbType = NpgsqlDbType.Unknown : p.Value = value.ToString()
        End Select
        Return p
    End Function

    Private Shared Function PgTypeForParam(ty As TsqlType) As String
        Select Case ty.Name
            Case "int" : Return "integer"
            Case "smallint", "tinyint", "bit" : Return "smallint"
            Case "bigint" : Return "bigint"
            Case "decimal", "numeric", "money", "smallmoney" : Return "numeric"
            Case "float" : Return "double precision"
            Case "real" : Return "real"
            Case "datetime", "datetime2", "smalldatetime" : Return "timestamp without time zone"
            Case "date" : Return "date"
            Case "uniqueidentifier" : Return "uuid"
            Case "binary", "varbinary", "image" : Return "bytea"
            Case Else : Return "text"
        End Select
    End Function

    ' ------------------------------------------------------------------ statements

    Private Sub AddResult(f As Frame, r As StatementResult)
        f.Result.Results.Add(r)
    End Sub

    Private Sub RunSql(toks As List(Of Tok), f As Frame)
        If tranCount = 0 Then
            RunSqlCore(toks, f)
            Return
        End If
        ' inside a transaction a failed statement must not abort the whole PostgreSQL transaction
        Exec("SAVEPOINT tsql_stmt")
        Try
            RunSqlCore(toks, f)
        Catch ex As Exception
            Try
                Exec("ROLLBACK TO SAVEPOINT tsql_stmt")
            Catch
            End Try
            Throw
        End Try
        Exec("RELEASE SAVEPOINT tsql_stmt")
    End Sub

    Private Sub RunSqlCore(toks As List(Of Tok), f As Frame)
        Dim verb = toks(0).Upper
        Select Case verb
            Case "SELECT", "WITH", "("
                If IsAssignmentSelect(toks) Then
                    RunAssignmentSelect(toks, f)
                Else
                    Dim r = RunQuery(toks, f, fmtOnly)
                    lastRowCount = r.Rows.Count
                    AddResult(f, r)
                End If
            Case "INSERT"
                RunInsert(toks, f)
            Case "UPDATE"
                RunDml(RewriteUpdate(toks), f)
            Case "DELETE"
                RunDml(RewriteDelete(toks), f)
            Case "TRUNCATE"
                RunDml(toks, f)
            Case "USE"
                Dim db = toks(1).Text
                OpenDatabase(db, False)
            Case "CREATE", "ALTER", "DROP"
                RunDdl(toks, f)
            Case Else
                RunDml(toks, f)
        End Select
    End Sub

    Private Shared Function SelectListStart(toks As List(Of Tok)) As Integer
        Dim i = 1
        If i < toks.Count AndAlso toks(i).IsKw("DISTINCT", "ALL") Then i += 1
        If i < toks.Count AndAlso toks(i).IsKw("TOP") Then
            i += 1
            If toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1 Else i += 1
        End If
        Return i
    End Function

    Private Shared Function IsAssignmentSelect(toks As List(Of Tok)) As Boolean
        If Not toks(0).IsKw("SELECT") Then Return False
        Dim i = SelectListStart(toks)
        Return i + 1 < toks.Count AndAlso toks(i).Kind = TokKind.Var AndAlso Not toks(i).Text.StartsWith("@@") AndAlso toks(i + 1).IsOp("=")
    End Function

    Private Sub RunAssignmentSelect(toks As List(Of Tok), f As Frame)
        ' SELECT [TOP n] @a = expr, @b = expr [FROM ...]
        Dim i = SelectListStart(toks)
        Dim d = 0, fromAt = toks.Count
        For j = i To toks.Count - 1
            If toks(j).IsOp("(") Then d += 1
            If toks(j).IsOp(")") Then d -= 1
            If d = 0 AndAlso toks(j).IsKw("FROM", "WHERE", "ORDER", "GROUP", "HAVING", "UNION") Then fromAt = j : Exit For
        Next
        Dim items = Translator.SplitArgs(toks, i, fromAt)
        Dim names As New List(Of String)
        Dim rebuilt As New List(Of Tok)(toks.GetRange(0, i))
        For k = 0 To items.Count - 1
            Dim a = items(k).Item1, b = items(k).Item2
            names.Add(toks(a).Text)
            If k > 0 Then rebuilt.Add(New Tok With {.Kind = TokKind.Op, .Text = ","})
            rebuilt.AddRange(toks.GetRange(a + 2, b - a - 2))
        Next
        rebuilt.AddRange(toks.GetRange(fromAt, toks.Count - fromAt))
        Dim r = RunQuery(rebuilt, f, False)
        lastRowCount = r.Rows.Count
        For Each row In r.Rows
            For k = 0 To names.Count - 1
                Dim slot = GetVar(f, names(k))
                slot.Value = Coerce(row(k), slot.Type)
            Next
        Next
    End Sub

    ''' <summary>Runs a SELECT and reads its rows and column metadata.</summary>
    Private Function RunQuery(toks As List(Of Tok), f As Frame, schemaOnly As Boolean) As StatementResult
        Dim ps As New List(Of NpgsqlParameter)
        Dim tr = NewTranslator(f, ps)
        Dim sql = tr.Translate(toks)
        Trace("  PG " & sql)
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.Parameters.AddRange(ps.ToArray())
            cmd.CommandTimeout = 0
            Return ReadResult(cmd, schemaOnly, tr.Aliases)
        End Using
    End Function

    Private Function ReadResult(cmd As NpgsqlCommand, schemaOnly As Boolean, aliases As Dictionary(Of String, String)) As StatementResult
        Dim res As New StatementResult()
        Dim fields As New List(Of (Name As String, TableOid As UInteger, AttNum As Integer, ClrType As Type, PgType As String, Prec As Integer?, Scale As Integer?))
        Dim behavior = If(schemaOnly, CommandBehavior.SchemaOnly, CommandBehavior.Default)
        Using r = cmd.ExecuteReader(behavior)
            If r.FieldCount = 0 Then
                res.RecordsAffected = r.RecordsAffected
                Return res
            End If
            Dim schema = r.GetColumnSchema()
            For i = 0 To r.FieldCount - 1
                Dim c = schema(i)
                fields.Add((r.GetName(i), c.TableOID, If(c.ColumnAttributeNumber, CShort(0)), r.GetFieldType(i), r.GetDataTypeName(i), c.NumericPrecision, c.NumericScale))
            Next
            If Not schemaOnly Then
                While r.Read()
                    Dim row(r.FieldCount - 1) As Object
                    For i = 0 To r.FieldCount - 1
                        If r.IsDBNull(i) Then
                            row(i) = DBNull.Value
                        Else
                            Try
                                row(i) = r.GetValue(i)
                            Catch ex As InvalidCastException
                                row(i) = r.GetFieldValue(Of String)(i)
                            Catch ex As OverflowException
                                row(i) = CDec(r.GetFieldValue(Of Double)(i))
                            End Try
                        End If
                    Next
                    res.Rows.Add(row)
                End While
            End If
        End Using
        res.Columns = New List(Of ColumnInfo)
        For i = 0 To fields.Count - 1
            Dim fd = fields(i)
            Dim m As ColMeta = Nothing
            If fd.TableOid <> 0 Then m = LookupColumn(fd.TableOid, fd.AttNum)
            Dim ci As New ColumnInfo()
            Dim nm = fd.Name
            If nm = "?column?" OrElse (m Is Nothing AndAlso ExprNames.Contains(nm) AndAlso (aliases Is Nothing OrElse Not aliases.ContainsKey(nm))) Then nm = ""
            If m IsNot Nothing AndAlso m.Column = nm AndAlso m.DeclName IsNot Nothing Then nm = m.DeclName
            Dim orig As String = Nothing
            If aliases IsNot Nothing AndAlso aliases.TryGetValue(nm.ToLowerInvariant(), orig) AndAlso (m Is Nothing OrElse m.Column <> fd.Name OrElse m.DeclName Is Nothing) Then nm = orig
            ci.Name = nm
            If m IsNot Nothing Then
                ci.BaseSchema = m.Schema
                ci.BaseTable = m.Table
                ci.BaseColumn = If(m.DeclName, m.Column)
                ci.IsKey = m.IsKey
                ci.IsIdentity = m.IsIdentity
                ci.AllowNull = Not m.NotNull
                ci.IsReadOnly = m.IsIdentity
            End If
            If m IsNot Nothing AndAlso m.Decl IsNot Nothing Then
                Dim d = m.Decl
                ci.DataType = d.ClrType()
                ci.MaxLength = If(d.IsString OrElse ci.DataType Is GetType(Byte()), d.Length, -1)
                ci.Precision = d.Precision
                ci.Scale = d.Scale
                ci.IsMoney = (d.Name = "money" OrElse d.Name = "smallmoney")
                ci.IsDateOnly = (d.Name = "date")
            Else
                ci.DataType = fd.ClrType
                If ci.DataType Is GetType(DateOnly) Then ci.DataType = GetType(Date) : ci.IsDateOnly = True
                If fd.PgType = "date" Then ci.IsDateOnly = True
                If ci.DataType Is GetType(Decimal) Then
                    If fd.Prec.HasValue AndAlso fd.Prec.Value > 0 Then
                        ci.Precision = fd.Prec.Value : ci.Scale = If(fd.Scale, 0)
                    Else
                        ci.Precision = 38
                        Dim maxScale = 0
                        For Each row In res.Rows
                            If TypeOf row(i) Is Decimal Then maxScale = Math.Max(maxScale, (Decimal.GetBits(DirectCast(row(i), Decimal))(3) >> 16) And &HFF)
                        Next
                        ci.Scale = Math.Min(maxScale, 20)
                    End If
                ElseIf ci.DataType Is GetType(Long) AndAlso m Is Nothing Then
                    ' COUNT(*)/SUM(int) are int in SQL Server
                    Dim fits = res.Rows.All(Function(rw) rw(i) Is DBNull.Value OrElse (CLng(rw(i)) >= Integer.MinValue AndAlso CLng(rw(i)) <= Integer.MaxValue))
                    If fits Then ci.DataType = GetType(Integer)
                ElseIf ci.DataType Is GetType(Integer) Then
                    ci.Precision = 10
                End If
                If ci.DataType Is GetType(String) Then ci.MaxLength = -1
            End If
            If ci.DataType Is Nothing OrElse ci.DataType Is GetType(Object) Then ci.DataType = GetType(String)
            res.Columns.Add(ci)
        Next
        ' convert values to the reported types
        For i = 0 To res.Columns.Count - 1
            Dim target = res.Columns(i).DataType
            For Each row In res.Rows
                Dim v = row(i)
                If v Is DBNull.Value OrElse v.GetType() Is target Then Continue For
                Try
                    If TypeOf v Is DateOnly Then
                        row(i) = DirectCast(v, DateOnly).ToDateTime(TimeOnly.MinValue)
                    ElseIf TypeOf v Is TimeOnly AndAlso target Is GetType(TimeSpan) Then
                        row(i) = DirectCast(v, TimeOnly).ToTimeSpan()
                    ElseIf target Is GetType(Boolean) Then
                        row(i) = Convert.ToDecimal(v) <> 0
                    ElseIf target Is GetType(String) Then
                        row(i) = If(TypeOf v Is IFormattable, DirectCast(v, IFormattable).ToString(Nothing, Globalization.CultureInfo.InvariantCulture), v.ToString())
                    ElseIf target Is GetType(Date) AndAlso TypeOf v Is DateTime Then
                        row(i) = v
                    ElseIf target Is GetType(Guid) OrElse target Is GetType(Byte()) OrElse target Is GetType(TimeSpan) Then
                        ' leave as read
                    Else
                        row(i) = Convert.ChangeType(v, target, Globalization.CultureInfo.InvariantCulture)
                    End If
                Catch ex As Exception
                End Try
            Next
        Next
        res.RecordsAffected = res.Rows.Count
        Return res
    End Function

    ''' <summary>Names PostgreSQL gives unnamed expressions; SQL Server leaves such columns unnamed.</summary>
    Private Shared ReadOnly ExprNames As New HashSet(Of String)(StringComparer.Ordinal) From {
        "count", "sum", "max", "min", "avg", "coalesce", "nullif", "case", "left", "right", "substring", "len", "charindex", "upper",
        "lower", "replace", "ltrim", "rtrim", "stuff", "to_int", "to_bigint", "to_datetime", "to_date", "to_bit", "fmt", "datepart",
        "dateadd", "datediff", "datename", "isnumeric", "isdate", "round", "numeric", "int4", "int2", "int8", "float8", "float4",
        "text", "citext", "varchar", "bpchar", "timestamp", "date", "abs", "repeat", "ceil", "floor", "power", "sqrt", "localtimestamp",
        "timezone", "gen_random_uuid", "octet_length", "str", "patindex", "object_id", "pg_backend_pid", "exists", "bool", "concat",
        "current_setting", "stdev", "uuid"}

    Private Function LookupColumn(tableOid As UInteger, attNum As Integer) As ColMeta
        Dim cols As Dictionary(Of Integer, ColMeta) = Nothing
        If Not metaCache.TryGetValue(tableOid, cols) Then
            cols = New Dictionary(Of Integer, ColMeta)
            For Each m In LoadTableMeta("c.oid = " & tableOid.ToString())
                cols(m.AttNum) = m
            Next
            metaCache(tableOid) = cols
        End If
        Dim r As ColMeta = Nothing
        cols.TryGetValue(attNum, r)
        Return r
    End Function

    Private Function LoadTableMeta(where As String, Optional param As String = Nothing) As List(Of ColMeta)
        Dim list As New List(Of ColMeta)
        Dim sql = "SELECT n.nspname, c.relname, a.attnum, a.attname, m.column_name, m.decl_type, a.attnotnull, a.attidentity <> '', " &
                  "EXISTS (SELECT 1 FROM pg_constraint k WHERE k.conrelid = c.oid AND k.contype = 'p' AND a.attnum = ANY (k.conkey)), " &
                  "format_type(a.atttypid, a.atttypmod) " &
                  "FROM pg_attribute a JOIN pg_class c ON c.oid = a.attrelid JOIN pg_namespace n ON n.oid = c.relnamespace " &
                  "LEFT JOIN tsql.columns m ON m.schema_name = n.nspname AND m.table_name = c.relname AND m.col_lower = a.attname " &
                  "WHERE a.attnum > 0 AND NOT a.attisdropped AND " & where & " ORDER BY a.attnum"
        Using cmd As New NpgsqlCommand(sql, conn)
            If param IsNot Nothing Then cmd.Parameters.AddWithValue(param)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim m As New ColMeta With {
                        .Schema = r.GetString(0), .Table = r.GetString(1), .AttNum = r.GetInt16(2), .Column = r.GetString(3),
                        .DeclName = If(r.IsDBNull(4), Nothing, r.GetString(4)),
                        .NotNull = r.GetBoolean(6), .IsIdentity = r.GetBoolean(7), .IsKey = r.GetBoolean(8), .PgType = r.GetString(9)}
                    If Not r.IsDBNull(5) Then m.Decl = TsqlType.Parse(r.GetString(5))
                    list.Add(m)
                End While
            End Using
        End Using
        Return list
    End Function

    ''' <summary>Columns of a table named in a statement (schema-qualified or found on the search path).</summary>
    Private Function TableColumns(nameToks As List(Of Tok)) As List(Of ColMeta)
        Dim parts = nameToks.Where(Function(x) x.Kind = TokKind.Ident OrElse x.Kind = TokKind.QIdent).Select(Function(x) x.Text.ToLowerInvariant()).ToList()
        If parts.Count > 2 Then parts = parts.Skip(parts.Count - 2).ToList()
        Dim key = String.Join(".", parts)
        Dim list As List(Of ColMeta) = Nothing
        If tableCache.TryGetValue(key, list) Then Return list
        Dim qualified = String.Join(".", parts.Select(Function(x) """" & x.Replace("""", """""") & """"))
        Using cmd As New NpgsqlCommand("SELECT to_regclass($1)::oid", conn)
            cmd.Parameters.AddWithValue(qualified)
            Dim o = cmd.ExecuteScalar()
            If o Is Nothing OrElse o Is DBNull.Value Then
                list = New List(Of ColMeta)
            Else
                list = LoadTableMeta("c.oid = " & Convert.ToUInt32(o).ToString())
            End If
        End Using
        tableCache(key) = list
        Return list
    End Function

    Private Shared Function Tk(kind As TokKind, text As String) As Tok
        Return New Tok With {.Kind = kind, .Text = text}
    End Function

    Private Sub RunInsert(toks As List(Of Tok), f As Frame)
        ' INSERT [INTO] name [(cols)] {VALUES | SELECT | DEFAULT VALUES}
        Dim i = 1
        If toks(i).IsKw("INTO") Then i += 1
        Dim nameStart = i
        While i < toks.Count AndAlso (toks(i).Kind = TokKind.Ident OrElse toks(i).Kind = TokKind.QIdent OrElse toks(i).IsOp(".")) AndAlso
              Not toks(i).IsKw("VALUES", "SELECT", "DEFAULT", "OUTPUT", "EXEC", "EXECUTE", "WITH")
            i += 1
        End While
        Dim nameToks = toks.GetRange(nameStart, i - nameStart)
        Dim cols = TableColumns(nameToks)
        Dim ident = cols.FirstOrDefault(Function(c) c.IsIdentity)
        Dim newToks As New List(Of Tok) From {toks(0), Tk(TokKind.Ident, "INTO")}
        newToks.AddRange(nameToks)
        Dim explicitIdentity As Boolean = False
        If i < toks.Count AndAlso toks(i).IsOp("(") Then
            Dim j = Translator.MatchParen(toks, i)
            If ident IsNot Nothing Then
                For k = i + 1 To j - 1
                    If (toks(k).Kind = TokKind.Ident OrElse toks(k).Kind = TokKind.QIdent) AndAlso toks(k).Text.ToLowerInvariant() = ident.Column Then explicitIdentity = True
                Next
            End If
            newToks.AddRange(toks.GetRange(i, toks.Count - i))
        ElseIf cols.Count > 0 AndAlso Not (i < toks.Count AndAlso toks(i).IsKw("DEFAULT")) Then
            ' no column list: SQL Server fills the non-identity columns in table order
            newToks.Add(Tk(TokKind.Op, "("))
            Dim first = True
            For Each c In cols
                If c.IsIdentity Then Continue For
                If Not first Then newToks.Add(Tk(TokKind.Op, ","))
                newToks.Add(Tk(TokKind.QIdent, c.Column))
                first = False
            Next
            newToks.Add(Tk(TokKind.Op, ")"))
            newToks.AddRange(toks.GetRange(i, toks.Count - i))
        Else
            newToks.AddRange(toks.GetRange(i, toks.Count - i))
        End If
        If fmtOnly Then Return
        Dim ps As New List(Of NpgsqlParameter)
        Dim tr = NewTranslator(f, ps)
        Dim sql = tr.Translate(newToks)
        If ident IsNot Nothing Then sql &= " RETURNING " & Translator.Ident(ident.Column)
        Trace("  PG " & sql)
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.Parameters.AddRange(ps.ToArray())
            cmd.CommandTimeout = 0
            If ident IsNot Nothing Then
                Dim n = 0
                Dim last As Object = Nothing
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        n += 1
                        last = r.GetValue(0)
                    End While
                End Using
                If last IsNot Nothing AndAlso last IsNot DBNull.Value Then lastIdentity = Convert.ToDecimal(last)
                lastRowCount = n
            Else
                lastRowCount = cmd.ExecuteNonQuery()
            End If
        End Using
        If explicitIdentity Then
            Dim q = String.Join(".", nameToks.Where(Function(x) x.Kind <> TokKind.Op).Select(Function(x) Translator.Ident(x.Text)))
            Exec("SELECT setval(pg_get_serial_sequence('" & q.Replace("'", "''") & "', '" & ident.Column & "'), GREATEST((SELECT max(" & Translator.Ident(ident.Column) & ") FROM " & q & "), 1))")
        End If
        AddResult(f, New StatementResult With {.RecordsAffected = If(_noCount, -1, lastRowCount)})
    End Sub

    Private Sub RunDml(toks As List(Of Tok), f As Frame)
        If fmtOnly Then Return
        Dim ps As New List(Of NpgsqlParameter)
        Dim tr = NewTranslator(f, ps)
        Dim sql = tr.Translate(toks)
        Trace("  PG " & sql)
        Using cmd As New NpgsqlCommand(sql, conn)
            cmd.Parameters.AddRange(ps.ToArray())
            cmd.CommandTimeout = 0
            lastRowCount = cmd.ExecuteNonQuery()
        End Using
        AddResult(f, New StatementResult With {.RecordsAffected = If(_noCount, -1, lastRowCount)})
    End Sub

    ''' <summary>Index of the first depth-0 keyword from start, or -1.</summary>
    Private Shared Function FindTop(toks As List(Of Tok), start As Integer, ParamArray words() As String) As Integer
        Dim d = 0
        For j = start To toks.Count - 1
            If toks(j).IsOp("(") Then d += 1
            If toks(j).IsOp(")") Then d -= 1
            If d = 0 AndAlso toks(j).IsKw(words) Then Return j
        Next
        Return -1
    End Function

    ''' <summary>UPDATE t SET ... FROM a JOIN t x ON ... WHERE ...: PostgreSQL's target is not part of FROM, so the
    ''' FROM item that is the target is taken out and the joins become WHERE conditions.</summary>
    Private Function RewriteUpdate(toks As List(Of Tok)) As List(Of Tok)
        Dim i = 1
        If toks(i).IsKw("TOP") Then
            ' UPDATE TOP (n) is rare here: drop the limit
            i += 1
            If toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1 Else i += 1
        End If
        Dim nameStart = i
        While i < toks.Count AndAlso Not toks(i).IsKw("SET") : i += 1 : End While
        Dim target = toks.GetRange(nameStart, i - nameStart)
        Dim setAt = i
        Dim fromAt = FindTop(toks, setAt + 1, "FROM")
        Dim whereAt = FindTop(toks, setAt + 1, "WHERE")
        ' strip alias qualifiers from SET targets: SET x.col = ...
        Dim setEnd = If(fromAt >= 0, fromAt, If(whereAt >= 0, whereAt, toks.Count))
        Dim setToks As New List(Of Tok)
        For Each rng In Translator.SplitArgs(toks, setAt + 1, setEnd)
            Dim a = rng.Item1
            If setToks.Count > 0 Then setToks.Add(Tk(TokKind.Op, ","))
            Dim eq = a
            While eq < rng.Item2 AndAlso Not toks(eq).IsOp("=") : eq += 1 : End While
            setToks.Add(toks(eq - 1))
            setToks.AddRange(toks.GetRange(eq, rng.Item2 - eq))
        Next
        If fromAt < 0 Then
            Dim res As New List(Of Tok)(toks.GetRange(0, setAt + 1))
            res.RemoveRange(1, nameStart - 1)
            res.AddRange(setToks)
            If whereAt >= 0 Then res.AddRange(toks.GetRange(whereAt, toks.Count - whereAt))
            Return res
        End If
        Dim fromEnd = If(whereAt > fromAt, whereAt, toks.Count)
        Dim items = ParseFromItems(toks, fromAt + 1, fromEnd)
        Dim targetName = target.Where(Function(x) x.Kind <> TokKind.Op).Select(Function(x) x.Text.ToLowerInvariant()).ToList()
        Dim tIdx = -1
        For k = 0 To items.Count - 1
            Dim it = items(k)
            If (targetName.Count = 1 AndAlso it.Alias IsNot Nothing AndAlso it.Alias = targetName(0)) OrElse
               (it.NameParts.Count >= 1 AndAlso EndsWithParts(it.NameParts, targetName)) Then
                tIdx = k : Exit For
            End If
        Next
        Dim outT As New List(Of Tok) From {toks(0)}
        Dim conds As New List(Of List(Of Tok))
        If tIdx < 0 Then
            outT.AddRange(target)
        Else
            Dim it = items(tIdx)
            outT.AddRange(it.NameToks)
            If it.Alias IsNot Nothing Then outT.Add(Tk(TokKind.Ident, it.Alias))
        End If
        outT.Add(toks(setAt))
        outT.AddRange(setToks)
        Dim rest = items.Where(Function(x, k) k <> tIdx).ToList()
        Dim simple = items.All(Function(x) x.JoinKind = "" OrElse x.JoinKind = "INNER" OrElse x.JoinKind = ",")
        If rest.Count > 0 Then
            outT.Add(Tk(TokKind.Ident, "FROM"))
            If simple Then
                For k = 0 To rest.Count - 1
                    If k > 0 Then outT.Add(Tk(TokKind.Op, ","))
                    outT.AddRange(rest(k).NameToks)
                    If rest(k).Alias IsNot Nothing Then outT.Add(Tk(TokKind.Ident, rest(k).Alias))
                Next
                For Each it In items
                    If it.OnCond IsNot Nothing Then conds.Add(it.OnCond)
                Next
            Else
                ' keep joins as written (target must not be inside them)
                For k = 0 To rest.Count - 1
                    If k > 0 Then outT.AddRange(rest(k).JoinToks)
                    outT.AddRange(rest(k).NameToks)
                    If rest(k).Alias IsNot Nothing Then outT.Add(Tk(TokKind.Ident, rest(k).Alias))
                    If k > 0 AndAlso rest(k).OnCond IsNot Nothing Then
                        outT.Add(Tk(TokKind.Ident, "ON"))
                        outT.AddRange(rest(k).OnCond)
                    End If
                Next
                If tIdx >= 0 AndAlso items(tIdx).OnCond IsNot Nothing Then conds.Add(items(tIdx).OnCond)
            End If
        ElseIf tIdx >= 0 AndAlso items(tIdx).OnCond IsNot Nothing Then
            conds.Add(items(tIdx).OnCond)
        End If
        If whereAt > fromAt Then
            Dim w = toks.GetRange(whereAt + 1, toks.Count - whereAt - 1)
            conds.Add(w)
        End If
        If conds.Count > 0 Then
            outT.Add(Tk(TokKind.Ident, "WHERE"))
            For k = 0 To conds.Count - 1
                If k > 0 Then outT.Add(Tk(TokKind.Ident, "AND"))
                outT.Add(Tk(TokKind.Op, "("))
                outT.AddRange(conds(k))
                outT.Add(Tk(TokKind.Op, ")"))
            Next
        End If
        Return outT
    End Function

    Private Shared Function EndsWithParts(parts As List(Of String), target As List(Of String)) As Boolean
        If target.Count = 0 Then Return False
        Dim a = parts.Skip(Math.Max(0, parts.Count - target.Count)).ToList()
        If a.Count <> target.Count Then
            ' target dsdba.t vs FROM t
            Return parts.Last() = target.Last()
        End If
        For k = 0 To a.Count - 1
            If a(k) <> target(k) Then Return False
        Next
        Return True
    End Function

    Private Class FromItem
        Public JoinKind As String = ""
        Public JoinToks As New List(Of Tok)
        Public NameToks As New List(Of Tok)
        Public NameParts As New List(Of String)
        Public [Alias] As String
        Public OnCond As List(Of Tok)
    End Class

    Private Shared Function ParseFromItems(toks As List(Of Tok), a As Integer, b As Integer) As List(Of FromItem)
        Dim items As New List(Of FromItem)
        Dim i = a
        Dim cur As New FromItem()
        While i < b
            ' join keywords
            Dim js = i
            While i < b AndAlso toks(i).IsKw("INNER", "LEFT", "RIGHT", "FULL", "OUTER", "CROSS", "JOIN")
                i += 1
            End While
            If i > js Then
                cur.JoinToks = toks.GetRange(js, i - js)
                cur.JoinKind = If(toks(js).IsKw("JOIN", "INNER"), "INNER", toks(js).Upper)
            End If
            ' table name or (subquery)
            If toks(i).IsOp("(") Then
                Dim j = Translator.MatchParen(toks, i)
                cur.NameToks = toks.GetRange(i, j - i + 1)
                i = j + 1
            Else
                While i < b AndAlso (toks(i).Kind = TokKind.QIdent OrElse toks(i).IsOp(".") OrElse (toks(i).Kind = TokKind.Ident AndAlso (cur.NameToks.Count = 0 OrElse toks(i - 1).IsOp("."))))
                    cur.NameToks.Add(toks(i))
                    If toks(i).Kind <> TokKind.Op Then cur.NameParts.Add(toks(i).Text.ToLowerInvariant())
                    i += 1
                End While
            End If
            If i < b AndAlso toks(i).IsKw("AS") Then i += 1
            If i < b AndAlso (toks(i).Kind = TokKind.Ident OrElse toks(i).Kind = TokKind.QIdent) AndAlso Not toks(i).IsKw("ON", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN", "WITH") Then
                cur.Alias = toks(i).Text.ToLowerInvariant()
                i += 1
            End If
            If i < b AndAlso toks(i).IsKw("WITH") AndAlso i + 1 < b AndAlso toks(i + 1).IsOp("(") Then i = Translator.MatchParen(toks, i + 1) + 1
            If i < b AndAlso toks(i).IsKw("ON") Then
                i += 1
                Dim s = i, d = 0
                While i < b
                    If toks(i).IsOp("(") Then d += 1
                    If toks(i).IsOp(")") Then d -= 1
                    If d = 0 AndAlso (toks(i).IsOp(",") OrElse toks(i).IsKw("INNER", "LEFT", "RIGHT", "FULL", "CROSS", "JOIN")) Then Exit While
                    i += 1
                End While
                cur.OnCond = toks.GetRange(s, i - s)
            End If
            items.Add(cur)
            cur = New FromItem()
            If i < b AndAlso toks(i).IsOp(",") Then
                cur.JoinKind = "," : cur.JoinToks = New List(Of Tok) From {toks(i)}
                i += 1
            End If
        End While
        Return items
    End Function

    Private Function RewriteDelete(toks As List(Of Tok)) As List(Of Tok)
        ' DELETE [FROM] t [WHERE ...]; DELETE [FROM] t FROM t a JOIN ... WHERE ...
        Dim i = 1
        ' TOP is skipped and not copied into the rewrite, so DELETE TOP (n) removes every matching
        ' row; SQL Server removes at most n.
        If toks(i).IsKw("TOP") Then
            i += 1
            If toks(i).IsOp("(") Then i = Translator.MatchParen(toks, i) + 1 Else i += 1
        End If
        If i < toks.Count AndAlso toks(i).IsKw("FROM") Then i += 1
        Dim nameStart = i
        While i < toks.Count AndAlso (toks(i).Kind = TokKind.QIdent OrElse toks(i).IsOp(".") OrElse (toks(i).Kind = TokKind.Ident AndAlso Not toks(i).IsKw("WHERE", "FROM")))
            i += 1
        End While
        Dim target = toks.GetRange(nameStart, i - nameStart)
        Dim res As New List(Of Tok) From {toks(0), Tk(TokKind.Ident, "FROM")}
        If i < toks.Count AndAlso toks(i).IsKw("FROM") Then
            ' second FROM: make it an UPDATE-like rewrite using USING
            Dim whereAt = FindTop(toks, i + 1, "WHERE")
            Dim fromEnd = If(whereAt >= 0, whereAt, toks.Count)
            Dim items = ParseFromItems(toks, i + 1, fromEnd)
            Dim targetName = target.Where(Function(x) x.Kind <> TokKind.Op).Select(Function(x) x.Text.ToLowerInvariant()).ToList()
            Dim tIdx = -1
            For k = 0 To items.Count - 1
                If (targetName.Count = 1 AndAlso items(k).Alias = targetName(0)) OrElse EndsWithParts(items(k).NameParts, targetName) Then tIdx = k : Exit For
            Next
            Dim conds As New List(Of List(Of Tok))
            If tIdx >= 0 Then
                res.AddRange(items(tIdx).NameToks)
                If items(tIdx).Alias IsNot Nothing Then res.Add(Tk(TokKind.Ident, items(tIdx).Alias))
            Else
                res.AddRange(target)
            End If
            Dim rest = items.Where(Function(x, k) k <> tIdx).ToList()
            If rest.Count > 0 Then
                res.Add(Tk(TokKind.Ident, "USING"))
                For k = 0 To rest.Count - 1
                    If k > 0 Then res.Add(Tk(TokKind.Op, ","))
                    res.AddRange(rest(k).NameToks)
                    If rest(k).Alias IsNot Nothing Then res.Add(Tk(TokKind.Ident, rest(k).Alias))
                Next
            End If
            For Each it In items
                If it.OnCond IsNot Nothing Then conds.Add(it.OnCond)
            Next
            If whereAt >= 0 Then conds.Add(toks.GetRange(whereAt + 1, toks.Count - whereAt - 1))
            If conds.Count > 0 Then
                res.Add(Tk(TokKind.Ident, "WHERE"))
                For k = 0 To conds.Count - 1
                    If k > 0 Then res.Add(Tk(TokKind.Ident, "AND"))
                    res.Add(Tk(TokKind.Op, "("))
                    res.AddRange(conds(k))
                    res.Add(Tk(TokKind.Op, ")"))
                Next
            End If
            Return res
        End If
        res.AddRange(target)
        res.AddRange(toks.GetRange(i, toks.Count - i))
        Return res
    End Function

    ' ------------------------------------------------------------------ errors

    ''' <summary>Gives a name in an error message the letter case it has in the batch text.</summary>
    Private Shared Function RestoreCase(e As TSqlException, sql As String) As TSqlException
        Dim m = Text.RegularExpressions.Regex.Match(e.Message, "^(Invalid (?:column|object) name ')([^']+)('.*)$")
        If Not m.Success Then Return e
        Dim name = m.Groups(2).Value
        Dim k = sql.IndexOf(name, StringComparison.OrdinalIgnoreCase)
        If k < 0 Then Return e
        Return New TSqlException(m.Groups(1).Value & sql.Substring(k, name.Length) & m.Groups(3).Value, e.Number, e.InnerException)
    End Function

    Friend Shared Function MapError(ex As PostgresException) As TSqlException
        Dim msg = ex.MessageText
        Select Case ex.SqlState
            Case "42703"
                Dim m = Text.RegularExpressions.Regex.Match(msg, "column ""([^""]+)""")
                Dim col = If(m.Success, m.Groups(1).Value, msg)
                If col.Contains(".") Then col = col.Substring(col.LastIndexOf("."c) + 1)
                Return New TSqlException("Invalid column name '" & col & "'.", 207, ex)
            Case "42P01"
                Dim m = Text.RegularExpressions.Regex.Match(msg, "relation ""([^""]+)"" does not exist")
                Return New TSqlException("Invalid object name '" & If(m.Success, m.Groups(1).Value, msg) & "'.", 208, ex)
            Case "23505"
                ' Every PostgreSQL unique violation is reported here as a PRIMARY KEY violation
                ' with number 2627. SQL Server names a UNIQUE KEY constraint for unique
                ' constraints and uses 2601 for unique indexes.
                Return New TSqlException("Violation of PRIMARY KEY constraint '" & ex.ConstraintName & "'. Cannot insert duplicate key in object '" & ex.SchemaName & "." & ex.TableName & "'. " & If(ex.Detail, ""), 2627, ex)
            Case "23502"
                Return New TSqlException("Cannot insert the value NULL into column '" & ex.ColumnName & "', table '" & ex.SchemaName & "." & ex.TableName & "'; column does not allow nulls. INSERT fails.", 515, ex)
            Case "22P02", "22007", "22008"
                Return New TSqlException("Conversion failed: " & msg, 245, ex)
            Case "22012"
                Return New TSqlException("Divide by zero error encountered.", 8134, ex)
            Case "22001"
                Return New TSqlException("String or binary data would be truncated.", 8152, ex)
            Case "22003"
                Return New TSqlException("Arithmetic overflow error converting expression to data type numeric.", 8115, ex)
            Case "42P07"
                Return New TSqlException("There is already an object named '" & msg & "' in the database.", 2714, ex)
            Case "42883"
                Return New TSqlException("Operand type clash or unknown function: " & msg, 206, ex)
            Case "42601"
                Return New TSqlException("Incorrect syntax: " & msg, 102, ex)
            Case "42702"
                Dim m = Text.RegularExpressions.Regex.Match(msg, "column reference ""([^""]+)"" is ambiguous")
                Return New TSqlException("Ambiguous column name '" & If(m.Success, m.Groups(1).Value, msg) & "'.", 209, ex)
            Case "23503"
                Return New TSqlException("The statement conflicted with a FOREIGN KEY constraint. " & msg, 547, ex)
            Case "21000"
                Return New TSqlException("Subquery returned more than 1 value. This is not permitted when the subquery follows =, !=, <, <= , >, >= or when the subquery is used as an expression.", 512, ex)
        End Select
        Return New TSqlException(msg, 50000, ex)
    End Function
End Class
