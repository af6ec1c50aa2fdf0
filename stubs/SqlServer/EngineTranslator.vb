' Part of a stand-in for Microsoft SQL Server (not the real product): rewrites T-SQL statement text
' (as this library sends it) into PostgreSQL text; helper functions live in schema tsql of each database.
Option Strict On
Option Explicit On

Imports System.Text

''' <summary>Declared SQL Server type of a column, as written in CREATE TABLE.</summary>
Friend Class TsqlType
    Public Name As String          ' lower-case base name: varchar, int, bit, ...
    Public Length As Integer = -1  ' for strings/binaries; -1 = MAX or none
    Public Precision As Integer
    Public Scale As Integer

    Public Shared Function Parse(text As String) As TsqlType
        Dim s = text.Trim()
        Dim r As New TsqlType()
        Dim k = s.IndexOf("("c)
        Dim baseName = If(k >= 0, s.Substring(0, k), s).Trim().ToLowerInvariant()
        baseName = baseName.Replace("[", "").Replace("]", "")
        If baseName.Contains(".") Then baseName = baseName.Substring(baseName.LastIndexOf("."c) + 1)
        If baseName = "character varying" OrElse baseName = "char varying" Then baseName = "varchar"
        If baseName = "double precision" Then baseName = "float"
        If baseName = "integer" Then baseName = "int"
        If baseName = "dec" Then baseName = "decimal"
        r.Name = baseName
        Dim args As String() = {}
        If k >= 0 Then
            Dim e = s.LastIndexOf(")"c)
            args = s.Substring(k + 1, If(e > k, e, s.Length) - k - 1).Split(","c)
        End If
        Select Case baseName
            Case "char", "varchar", "nchar", "nvarchar", "binary", "varbinary"
                If args.Length > 0 AndAlso args(0).Trim().ToLowerInvariant() <> "max" Then
                    r.Length = CInt(args(0).Trim())
                ElseIf args.Length = 0 Then
                    ' A string or binary type written without a length gets 30 for varchar,
                    ' nvarchar and varbinary, and 1 for char, nchar and binary, whatever the
                    ' context. SQL Server uses 1 in declarations such as CREATE TABLE and 30 in
                    ' CAST and CONVERT.
                    r.Length = If(baseName.EndsWith("char"), 30, 30)
                    If baseName = "char" OrElse baseName = "nchar" OrElse baseName = "binary" Then r.Length = 1
                End If
            Case "decimal", "numeric"
                r.Precision = 18 : r.Scale = 0
                If args.Length > 0 Then r.Precision = CInt(args(0).Trim())
                If args.Length > 1 Then r.Scale = CInt(args(1).Trim())
            Case "money" : r.Precision = 19 : r.Scale = 4
            Case "smallmoney" : r.Precision = 10 : r.Scale = 4
            Case "float"
                r.Precision = 53
                If args.Length > 0 AndAlso CInt(args(0).Trim()) <= 24 Then r.Name = "real" : r.Precision = 24
            Case "real" : r.Precision = 24
            Case "int" : r.Precision = 10
            Case "smallint" : r.Precision = 5
            Case "tinyint" : r.Precision = 3
            Case "bigint" : r.Precision = 19
            Case "datetime", "smalldatetime", "datetime2", "date", "time"
                r.Precision = 23 : r.Scale = 3
        End Select
        Return r
    End Function

    ''' <summary>PostgreSQL type used for this declared type.</summary>
    Public Function PgType() As String
        Select Case Name
            Case "int" : Return "integer"
            ' bit and tinyint both become smallint with no range check. SQL Server stores any
            ' nonzero bit as 1 and rejects a tinyint outside 0 to 255.
            Case "smallint", "tinyint", "bit" : Return "smallint"
            Case "bigint" : Return "bigint"
            Case "decimal", "numeric" : Return "numeric(" & Precision & "," & Scale & ")"
            Case "money" : Return "numeric(19,4)"
            Case "smallmoney" : Return "numeric(10,4)"
            Case "float" : Return "double precision"
            Case "real" : Return "real"
            ' datetime2 keeps only milliseconds here, where SQL Server keeps 100-nanosecond steps
            ' by default. smalldatetime keeps whole seconds, where SQL Server rounds to the
            ' minute.
            Case "datetime", "datetime2" : Return "timestamp(3)"
            Case "smalldatetime" : Return "timestamp(0)"
            Case "date" : Return "date"
            Case "time" : Return "time"
            ' The declared length is dropped, so a value longer than varchar(n) is stored whole;
            ' SQL Server raises a truncation error. citext compares case-insensitively, which
            ' matches SQL Server's default collation.
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext", "sysname", "xml", "sql_variant" : Return "citext"
            ' timestamp and rowversion become plain bytea, and nothing fills them in. SQL Server
            ' sets a new value on every insert and update.
            Case "binary", "varbinary", "image", "timestamp", "rowversion" : Return "bytea"
            Case "uniqueidentifier" : Return "uuid"
            Case Else
                Throw New TSqlException("Column, parameter, or variable #1: Cannot find data type " & Name & ".", 2715)
        End Select
    End Function

    Public Function ClrType() As Type
        Select Case Name
            Case "int" : Return GetType(Integer)
            Case "smallint" : Return GetType(Short)
            Case "tinyint" : Return GetType(Byte)
            Case "bit" : Return GetType(Boolean)
            Case "bigint" : Return GetType(Long)
            Case "decimal", "numeric", "money", "smallmoney" : Return GetType(Decimal)
            Case "float" : Return GetType(Double)
            Case "real" : Return GetType(Single)
            Case "datetime", "datetime2", "smalldatetime", "date" : Return GetType(Date)
            Case "time" : Return GetType(TimeSpan)
            Case "binary", "varbinary", "image", "timestamp", "rowversion" : Return GetType(Byte())
            Case "uniqueidentifier" : Return GetType(Guid)
            Case Else : Return GetType(String)
        End Select
    End Function

    Public ReadOnly Property IsString As Boolean
        Get
            Return ClrType() Is GetType(String)
        End Get
    End Property
End Class

Friend Class Translator
    ''' <summary>Returns the SQL text that stands for a @variable / @@function token.</summary>
    Public BindVar As Func(Of Tok, String)
    Public UserName As String = "sa"
    Public DatabaseName As String = "master"
    ''' <summary>Aliases as written (lower-case key), so result columns keep the letter case the query used.</summary>
    Public Aliases As New Dictionary(Of String, String)
    Private t As List(Of Tok)

    Private Shared ReadOnly PgReserved As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "analyse", "analyze", "array", "asymmetric", "symmetric", "do", "lateral", "limit", "offset", "only", "placing",
        "returning", "variadic", "window", "verbose", "similar", "freeze", "ilike", "isnull", "notnull", "overlaps",
        "collation", "concurrently", "current_catalog", "current_role", "current_schema", "fetch", "localtime",
        "localtimestamp", "leading", "trailing", "both", "authorization", "binary", "cross", "full", "inner", "join",
        "left", "natural", "outer", "right", "tablesample", "user", "end", "desc", "asc", "order", "group", "default",
        "check", "column", "constraint", "primary", "references", "unique", "foreign", "table", "to", "for", "from",
        "where", "having", "select", "distinct", "union", "intersect", "except", "case", "when", "then", "else", "and",
        "or", "not", "null", "true", "false", "in", "is", "as", "all", "any", "some", "on", "into", "grant", "create",
        "initially", "deferrable", "cast", "current_date", "current_time", "current_timestamp", "current_user",
        "session_user", "with", "using", "between", "like"}

    Private Shared ReadOnly NotAliasPrev As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "THEN", "ELSE", "WHEN", "LIKE", "AND", "OR", "NOT", "IN", "IS", "BY", "SELECT", "VALUES", "SET", "RETURN", "PRINT",
        "BETWEEN", "ON", "WHERE", "DISTINCT", "TOP", "AS", "HAVING", "UNION", "ALL", "CASE", "ESCAPE", "EXEC", "EXECUTE"}

    Public Function Translate(toks As List(Of Tok)) As String
        Return Translate(toks, 0, toks.Count)
    End Function

    Public Function Translate(toks As List(Of Tok), a As Integer, b As Integer) As String
        Dim saved = t
        t = toks
        Try
            Return Tr(a, b).Trim()
        Finally
            t = saved
        End Try
    End Function

    Public Shared Function MatchParen(toks As List(Of Tok), i As Integer) As Integer
        Dim d As Integer = 0
        For j = i To toks.Count - 1
            If toks(j).IsOp("(") Then d += 1
            If toks(j).IsOp(")") Then
                d -= 1
                If d = 0 Then Return j
            End If
        Next
        Throw New TSqlException("Incorrect syntax near '('.", 102)
    End Function

    ''' <summary>Splits (a, b) at depth-0 commas into [start, end) ranges.</summary>
    Public Shared Function SplitArgs(toks As List(Of Tok), a As Integer, b As Integer) As List(Of (Integer, Integer))
        Dim res As New List(Of (Integer, Integer))
        Dim d As Integer = 0, s As Integer = a
        For j = a To b - 1
            If toks(j).IsOp("(") Then d += 1
            If toks(j).IsOp(")") Then d -= 1
            If d = 0 AndAlso toks(j).IsOp(",") Then res.Add((s, j)) : s = j + 1
        Next
        If b > a Then res.Add((s, b))
        Return res
    End Function

    Public Shared Function Lit(s As String) As String
        Return "'" & s.Replace("'", "''") & "'"
    End Function

    Public Shared Function Ident(name As String) As String
        Dim l = name.ToLowerInvariant()
        If l.Length > 0 AndAlso (Char.IsLetter(l(0)) OrElse l(0) = "_"c) AndAlso l.All(Function(c) Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c) AndAlso Not PgReserved.Contains(l) Then
            Return l
        End If
        Return """" & l.Replace("""", """""") & """"
    End Function

    Private Function PrevTok(i As Integer, a As Integer) As Tok
        If i - 1 >= a Then Return t(i - 1)
        Return Nothing
    End Function

    Private Function TypeText(a As Integer, b As Integer) As String
        Dim sb As New StringBuilder()
        For j = a To b - 1
            If t(j).Kind = TokKind.QIdent Then sb.Append(t(j).Text) Else sb.Append(t(j).Text)
            If j < b - 1 AndAlso t(j).Kind = TokKind.Ident AndAlso t(j + 1).Kind = TokKind.Ident Then sb.Append(" ")
        Next
        Return sb.ToString()
    End Function

    Private Sub AddAlias(name As String)
        Dim l = name.ToLowerInvariant()
        If Not Aliases.ContainsKey(l) Then Aliases(l) = name
    End Sub

    Private Function Tr(a As Integer, b As Integer) As String
        Dim sb As New StringBuilder()
        Dim pendingLimit As String = Nothing
        Dim i As Integer = a
        While i < b
            Dim x = t(i)
            Dim prev = PrevTok(i, a)
            Dim nxt As Tok = If(i + 1 < b, t(i + 1), Nothing)
            Select Case x.Kind
                Case TokKind.Str
                    Dim isAlias = prev IsNot Nothing AndAlso prev.IsKw("AS")
                    If Not isAlias AndAlso prev IsNot Nothing AndAlso (prev.Kind = TokKind.QIdent OrElse prev.IsOp(")") OrElse
                            (prev.Kind = TokKind.Ident AndAlso Not NotAliasPrev.Contains(prev.Text))) AndAlso
                            (nxt Is Nothing OrElse nxt.IsOp(",") OrElse nxt.IsKw("FROM")) Then
                        isAlias = True
                    End If
                    If isAlias Then
                        AddAlias(x.Text)
                        sb.Append(" "c).Append(Ident(x.Text))
                    Else
                        sb.Append(" "c).Append(Lit(x.Text))
                    End If
                    i += 1
                Case TokKind.QIdent
                    If prev IsNot Nothing AndAlso prev.IsKw("AS") Then AddAlias(x.Text)
                    sb.Append(" "c).Append("""" & x.Text.ToLowerInvariant().Replace("""", """""") & """")
                    i += 1
                Case TokKind.Num
                    sb.Append(" "c).Append(x.Text)
                    i += 1
                Case TokKind.Var
                    sb.Append(" "c).Append(BindVar(x))
                    i += 1
                Case TokKind.Op
                    If x.Text = "(" Then
                        Dim j = MatchParen(t, i)
                        ' The lock hint in parentheses is dropped with no locking of any kind, so
                        ' NOLOCK and similar hints change nothing.
                        If nxt IsNot Nothing AndAlso nxt.IsKw("NOLOCK") Then
                            i = j + 1 : Continue While
                        End If
                        sb.Append(" (").Append(Tr(i + 1, j)).Append(" )")
                        i = j + 1
                    ElseIf x.Text = "!<" Then
                        sb.Append(" >=") : i += 1
                    ElseIf x.Text = "!>" Then
                        sb.Append(" <=") : i += 1
                    ElseIf x.Text = "." Then
                        sb.Append("."c) : i += 1
                        ' no space after a dot
                        If i < b Then
                            Dim y = t(i)
                            If y.Kind = TokKind.Ident Then
                                sb.Append(If(y.Text = "*", "*", Ident(y.Text))) : i += 1
                            ElseIf y.Kind = TokKind.QIdent Then
                                sb.Append("""" & y.Text.ToLowerInvariant() & """") : i += 1
                            ElseIf y.IsOp("*") Then
                                sb.Append("*") : i += 1
                            End If
                        End If
                    Else
                        sb.Append(" "c).Append(x.Text) : i += 1
                    End If
                Case TokKind.Ident
                    Dim u = x.Upper
                    If nxt IsNot Nothing AndAlso nxt.IsOp("(") AndAlso (prev Is Nothing OrElse Not prev.IsOp(".")) Then
                        Dim j = MatchParen(t, i + 1)
                        Dim f = TrFunction(u, i + 2, j)
                        If f IsNot Nothing Then
                            sb.Append(" "c).Append(f)
                            i = j + 1
                            Continue While
                        End If
                    End If
                    Select Case u
                        Case "SELECT"
                            sb.Append(" SELECT")
                            i += 1
                            If i < b AndAlso t(i).IsKw("DISTINCT", "ALL") Then sb.Append(" " & t(i).Upper) : i += 1
                            If i < b AndAlso t(i).IsKw("TOP") Then
                                i += 1
                                If t(i).IsOp("(") Then
                                    Dim j = MatchParen(t, i)
                                    pendingLimit = Tr(i + 1, j)
                                    i = j + 1
                                Else
                                    pendingLimit = Tr(i, i + 1)
                                    i += 1
                                End If
                                ' PERCENT is skipped, so TOP 10 PERCENT gives at most 10 rows
                                ' rather than ten percent of them. WITH TIES is dropped too, so
                                ' rows tied with the last one are not returned.
                                If i < b AndAlso t(i).IsKw("PERCENT") Then i += 1
                                If i < b AndAlso t(i).IsKw("WITH") AndAlso i + 1 < b AndAlso t(i + 1).IsKw("TIES") Then i += 2
                            End If
                        Case "GROUP"
                            If nxt Is Nothing OrElse Not nxt.IsKw("BY") Then sb.Append(" GROUP") : i += 1 : Continue While
                            ' GROUP BY ISNULL(col, x): SQL Server lets a subquery use the grouped expression; PostgreSQL
                            ' wants the column itself grouped, so it is added to the list as well
                            Dim e = i + 1, d = 0
                            While e < b AndAlso Not (d = 0 AndAlso t(e).IsKw("ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT", "OPTION"))
                                If t(e).IsOp("(") Then d += 1
                                If t(e).IsOp(")") Then d -= 1
                                e += 1
                            End While
                            sb.Append(" GROUP").Append(Tr(i + 1, e))
                            For q = i + 2 To e - 4
                                If t(q).Kind = TokKind.Ident AndAlso t(q).Upper = "ISNULL" AndAlso t(q + 1).IsOp("(") Then
                                    Dim c = q + 2
                                    While c < e AndAlso (t(c).Kind = TokKind.Ident OrElse t(c).Kind = TokKind.QIdent OrElse t(c).IsOp("."))
                                        c += 1
                                    End While
                                    If c > q + 2 AndAlso c < e AndAlso t(c).IsOp(",") Then sb.Append(" ,").Append(Tr(q + 2, c))
                                End If
                            Next
                            i = e
                        Case "UNION", "EXCEPT", "INTERSECT"
                            If pendingLimit IsNot Nothing Then sb.Append(" LIMIT ").Append(pendingLimit) : pendingLimit = Nothing
                            sb.Append(" " & u) : i += 1
                        Case "LIKE"
                            sb.Append(TrLike(i, b, False, i))
                        Case "NOT"
                            If nxt IsNot Nothing AndAlso nxt.IsKw("LIKE") Then
                                sb.Append(TrLike(i + 1, b, True, i))
                            Else
                                sb.Append(" NOT") : i += 1
                            End If
                        Case "WITH"
                            If nxt IsNot Nothing AndAlso nxt.IsOp("(") AndAlso i + 2 < b AndAlso t(i + 2).IsKw("NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READUNCOMMITTED", "NOWAIT", "TABLOCK", "TABLOCKX", "XLOCK", "READPAST", "PAGLOCK") Then
                                i = MatchParen(t, i + 1) + 1
                            Else
                                sb.Append(" WITH") : i += 1
                            End If
                        Case "SYSTEM_USER", "SESSION_USER", "CURRENT_USER"
                            sb.Append(" ").Append(Lit(UserName)) : i += 1
                        Case "CURRENT_TIMESTAMP"
                            ' LOCALTIMESTAMP in PostgreSQL is fixed at the start of the
                            ' transaction, so every statement in one transaction sees the same
                            ' time. SQL Server reads the clock again for each statement.
                            sb.Append(" LOCALTIMESTAMP(3)") : i += 1
                        Case "SYSOBJECTS", "SYSUSERS", "SYSDATABASES", "SYSCOLUMNS", "SYSLOGINS"
                            sb.Append(" tsql.").Append(x.Text.ToLowerInvariant()) : i += 1
                        Case "SYS", "MASTER", "DBO"
                            ' sys.x, master.sys.x, master.dbo.sysdatabases, master..sysdatabases, dbo.sysobjects
                            Dim q = i + 1
                            Dim lastName As String = Nothing
                            Dim n As Integer = 0
                            While q + 1 < b AndAlso t(q).IsOp(".")
                                If t(q + 1).IsOp(".") Then q += 1 : Continue While
                                If t(q + 1).Kind <> TokKind.Ident AndAlso t(q + 1).Kind <> TokKind.QIdent Then Exit While
                                lastName = t(q + 1).Text : n += 1 : q += 2
                            End While
                            If lastName IsNot Nothing AndAlso IsSysView(lastName) AndAlso (u <> "DBO" OrElse lastName.StartsWith("sys", StringComparison.OrdinalIgnoreCase)) Then
                                sb.Append(" tsql.").Append(SysViewName(lastName)) : i = q
                            Else
                                sb.Append(" ").Append(Ident(x.Text)) : i += 1
                            End If
                        Case "COLLATE"
                            ' The collation name is skipped along with COLLATE, so a
                            ' case-sensitive collation still compares case-insensitively through
                            ' citext.
                            i += 2
                        Case "AS"
                            sb.Append(" AS") : i += 1
                            If nxt IsNot Nothing AndAlso nxt.Kind = TokKind.Ident Then
                                AddAlias(nxt.Text)
                                sb.Append(" ").Append(Ident(nxt.Text)) : i += 1
                            End If
                        Case Else
                            ' Only DESC is changed. An ascending sort in PostgreSQL puts NULLs
                            ' last by default, while SQL Server puts them first.
                            If IsKeyword(u) Then
                                sb.Append(" ").Append(u)
                                ' SQL Server sorts NULL below every value, so a descending order puts it last
                                If u = "DESC" Then sb.Append(" NULLS LAST")
                            ElseIf x.Text = "*" Then
                                sb.Append(" *")
                            Else
                                If prev IsNot Nothing AndAlso (prev.IsOp(")") OrElse prev.Kind = TokKind.QIdent OrElse (prev.Kind = TokKind.Ident AndAlso Not IsKeyword(prev.Upper) AndAlso Not NotAliasPrev.Contains(prev.Text))) AndAlso
                                   (nxt Is Nothing OrElse nxt.IsOp(",") OrElse nxt.IsKw("FROM")) Then AddAlias(x.Text)
                                ' alias without AS after a select-list expression?
                                sb.Append(" ").Append(Ident(x.Text))
                            End If
                            i += 1
                    End Select
            End Select
        End While
        If pendingLimit IsNot Nothing Then sb.Append(" LIMIT ").Append(pendingLimit)
        Return sb.ToString()
    End Function

    Private Shared ReadOnly Keywords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "FROM", "WHERE", "AND", "OR", "NOT", "IN", "IS", "NULL", "AS", "ON", "JOIN", "INNER", "LEFT", "RIGHT",
        "OUTER", "FULL", "CROSS", "ORDER", "BY", "GROUP", "HAVING", "ASC", "DESC", "CASE", "WHEN", "THEN", "ELSE", "END",
        "INSERT", "INTO", "VALUES", "UPDATE", "SET", "DELETE", "DISTINCT", "ALL", "UNION", "EXISTS", "BETWEEN", "ANY",
        "SOME", "DEFAULT", "TRUNCATE", "TABLE", "ESCAPE", "COLLATE"}

    Private Shared Function IsKeyword(u As String) As Boolean
        Return Keywords.Contains(u)
    End Function

    Private Shared Function IsSysView(name As String) As Boolean
        Select Case name.ToLowerInvariant()
            Case "sysobjects", "sysusers", "sysdatabases", "syscolumns", "syslogins", "databases", "server_principals", "sql_logins", "objects", "tables", "schemas", "columns", "procedures", "database_principals"
                Return True
        End Select
        Return False
    End Function
    Private Shared Function SysViewName(name As String) As String
        Dim l = name.ToLowerInvariant()
        If l.StartsWith("sys") Then Return l
        Return "sys_" & l
    End Function

    ''' <summary>x LIKE pattern: ILIKE (case-insensitive like SQL Server's default collation); a literal pattern
    ''' with [set] brackets becomes a regular expression.</summary>
    Private Function TrLike(likeIdx As Integer, b As Integer, negate As Boolean, ByRef i As Integer) As String
        Dim pat = If(likeIdx + 1 < b, t(likeIdx + 1), Nothing)
        Dim after = If(likeIdx + 2 < b, t(likeIdx + 2), Nothing)
        If pat IsNot Nothing AndAlso pat.Kind = TokKind.Str AndAlso pat.Text.Contains("[") AndAlso
                (after Is Nothing OrElse Not (after.IsOp("+") OrElse after.IsKw("ESCAPE"))) Then
            i = likeIdx + 2
            Return If(negate, " !~* ", " ~* ") & Lit(LikeToRegex(pat.Text))
        End If
        i = likeIdx + 1
        ' ILIKE treats a backslash as the default escape character, which SQL Server LIKE does
        ' not. A pattern that is not a literal string keeps its brackets as plain characters
        ' instead of a character set.
        Return If(negate, " NOT ILIKE", " ILIKE")
    End Function

    Public Shared Function LikeToRegex(p As String) As String
        Dim sb As New StringBuilder("^")
        Dim k As Integer = 0
        While k < p.Length
            Dim c = p(k)
            Select Case c
                Case "%"c : sb.Append(".*")
                Case "_"c : sb.Append("."c)
                Case "["c
                    Dim e = p.IndexOf("]"c, k + 1)
                    If e < 0 Then
                        sb.Append("\[")
                    Else
                        Dim body = p.Substring(k + 1, e - k - 1)
                        sb.Append("["c)
                        If body.StartsWith("^") Then sb.Append("^"c) : body = body.Substring(1)
                        sb.Append(body.Replace("\", "\\").Replace("[", "\["))
                        sb.Append("]"c)
                        k = e
                    End If
                Case Else
                    If ".^$*+?(){}|\]".IndexOf(c) >= 0 Then sb.Append("\"c)
                    sb.Append(c)
            End Select
            k += 1
        End While
        sb.Append("$"c)
        Return sb.ToString()
    End Function

    ''' <summary>Function calls that differ from PostgreSQL; Nothing when the call is kept as it is.</summary>
    Private Function TrFunction(u As String, a As Integer, b As Integer) As String
        Dim args = SplitArgs(t, a, b)
        Dim A_ = Function(k As Integer) As String
                     Return Tr(args(k).Item1, args(k).Item2)
                 End Function
        Dim all = Function(prefix As String) As String
                      Dim parts As New List(Of String)
                      For k = 0 To args.Count - 1 : parts.Add(A_(k)) : Next
                      Return prefix & "(" & String.Join(",", parts) & ")"
                  End Function
        Select Case u
            Case "ISNULL"
                ' ISNULL(column, 0) takes the column's type (a text column gives '0'): the number goes as an untyped literal
                If args.Count = 2 AndAlso args(1).Item2 = args(1).Item1 + 1 AndAlso t(args(1).Item1).Kind = TokKind.Num AndAlso
                        Enumerable.Range(args(0).Item1, args(0).Item2 - args(0).Item1).All(Function(j) t(j).Kind = TokKind.Ident OrElse t(j).Kind = TokKind.QIdent OrElse t(j).IsOp(".")) Then
                    Return "COALESCE(" & A_(0) & "," & Lit(t(args(1).Item1).Text) & ")"
                End If
                Return all("COALESCE")
            Case "LEN" : Return all("tsql.len")
            ' This measures the bytes of the text form, so DATALENGTH of an int gives its digit
            ' count rather than 4. For nvarchar the count follows the database encoding rather
            ' than 2 bytes per character.
            Case "DATALENGTH" : Return "octet_length((" & A_(0) & ")::text)"
            Case "CHARINDEX" : Return all("tsql.charindex")
            Case "PATINDEX" : Return all("tsql.patindex")
            Case "STUFF" : Return all("tsql.stuff")
            Case "SUBSTRING" : Return all("tsql.substring")
            Case "LEFT" : Return all("tsql.left")
            Case "RIGHT" : Return all("tsql.right")
            Case "LTRIM" : Return all("tsql.ltrim")
            Case "RTRIM" : Return all("tsql.rtrim")
            Case "REPLACE" : Return all("tsql.replace")
            Case "UPPER" : Return all("tsql.upper")
            Case "LOWER" : Return all("tsql.lower")
            Case "ISNUMERIC" : Return all("tsql.isnumeric")
            Case "ISDATE" : Return all("tsql.isdate")
            Case "STR" : Return all("tsql.str")
            Case "SPACE" : Return "repeat(' ', " & A_(0) & ")"
            Case "REPLICATE" : Return "repeat(" & A_(0) & "," & A_(1) & ")"
            Case "CEILING" : Return all("ceil")
            Case "ROUND"
                If args.Count = 3 Then Return all("tsql.round")
                Return Nothing
            Case "SQUARE" : Return "power(" & A_(0) & ",2)"
            Case "NEWID" : Return "gen_random_uuid()"
            ' SYSDATETIME gets 3 fractional digits here, where SQL Server gives 7.
            Case "GETDATE", "SYSDATETIME" : Return "LOCALTIMESTAMP(3)"
            Case "GETUTCDATE", "SYSUTCDATETIME" : Return "(now() AT TIME ZONE 'utc')"
            ' Any argument is ignored, so DB_NAME(id) always gives the current DatabaseName rather
            ' than the name of the database with that id.
            Case "DB_NAME" : Return Lit(DatabaseName)
            ' Any argument, such as a login sid or user id, is ignored, and the current UserName
            ' is returned.
            Case "SUSER_SNAME", "SUSER_NAME", "USER_NAME", "CURRENT_USER" : Return Lit(UserName)
            Case "OBJECT_ID" : Return all("tsql.object_id")
            ' The table argument of IDENT_CURRENT is ignored, and SCOPE_IDENTITY is not limited to
            ' its scope. Both give whatever BindVar returns for @@IDENTITY.
            Case "SCOPE_IDENTITY", "IDENT_CURRENT" : Return BindVar(New Tok With {.Kind = TokKind.Var, .Text = "@@IDENTITY"})
            Case "COUNT", "COUNT_BIG"
                If args.Count = 1 AndAlso args(0).Item2 - args(0).Item1 = 1 AndAlso (t(args(0).Item1).Kind = TokKind.Str OrElse t(args(0).Item1).Kind = TokKind.Num) Then
                    Return "COUNT(*)"
                End If
                Return Nothing
            Case "DATEADD", "DATEDIFF", "DATEPART", "DATENAME"
                Dim parts As New List(Of String) From {Lit(t(args(0).Item1).Text.ToLowerInvariant())}
                For k = 1 To args.Count - 1 : parts.Add(A_(k)) : Next
                Return "tsql." & u.ToLowerInvariant() & "(" & String.Join(",", parts) & ")"
            Case "YEAR", "MONTH", "DAY"
                Return "tsql.datepart('" & u.ToLowerInvariant() & "'," & A_(0) & ")"
            Case "CAST", "TRY_CAST"
                ' CAST(expr AS type)
                Dim d As Integer = 0, asAt As Integer = -1
                For j = a To b - 1
                    If t(j).IsOp("(") Then d += 1
                    If t(j).IsOp(")") Then d -= 1
                    If d = 0 AndAlso t(j).IsKw("AS") Then asAt = j
                Next
                If asAt < 0 Then Return Nothing
                Dim ty = TsqlType.Parse(TypeText(asAt + 1, b))
                Return CastTo(Tr(a, asAt), ty, Nothing)
            Case "CONVERT", "TRY_CONVERT"
                Dim ty = TsqlType.Parse(TypeText(args(0).Item1, args(0).Item2))
                Return CastTo(A_(1), ty, If(args.Count > 2, A_(2), Nothing))
        End Select
        Return Nothing
    End Function

    Private Function CastTo(expr As String, ty As TsqlType, style As String) As String
        If ty.IsString Then
            Dim s = "tsql.fmt(" & expr & "," & If(style, "0") & ")"
            If ty.Length > 0 Then s = "tsql.left(" & s & "," & ty.Length & ")"
            Return s
        End If
        Select Case ty.Name
            Case "datetime", "smalldatetime", "datetime2", "date"
                If style IsNot Nothing Then
                    Dim s = "tsql.to_datetime((" & expr & ")::text," & style & ")"
                    If ty.Name = "date" Then s = "(" & s & ")::date"
                    Return s
                End If
                Return "tsql.to_" & If(ty.Name = "date", "date", "datetime") & "(" & expr & ")"
            Case "int", "smallint", "bigint", "tinyint"
                Return "tsql.to_" & If(ty.Name = "bigint", "bigint", "int") & "(" & expr & ")" & If(ty.Name = "smallint" OrElse ty.Name = "tinyint", "::smallint", "")
            Case "bit"
                Return "tsql.to_bit(" & expr & ")"
        End Select
        Return "CAST(" & expr & " AS " & ty.PgType() & ")"
    End Function
End Class
