' Part of a stand-in for Microsoft SQL Server (not the real product): T-SQL tokenizer and the parser that
' splits a batch into statements (control flow for the small interpreter, DML/DDL passed to the translator).
Option Strict On
Option Explicit On

Imports System.Text

''' <summary>
''' Tokenize turns a whole batch into a flat list of Tok values with their offsets, and Parser walks
''' that list with one shared cursor p. Parser builds Stmt trees for control flow and cuts each SQL
''' statement at the next statement keyword that is not inside parentheses or CASE.
''' </summary>
Friend Enum TokKind
    Ident      ' plain identifier or keyword
    QIdent     ' [bracketed] or "quoted" identifier
    Str        ' 'string' or N'string'
    Num
    Var        ' @name or @@name
    Op         ' punctuation / operator
End Enum

Friend Class Tok
    Public Kind As TokKind
    Public Text As String      ' identifier/var name, unescaped string value, number text, operator text
    Public Pos As Integer      ' offset in the batch text
    Public EndPos As Integer
    Public Function IsKw(ParamArray words() As String) As Boolean
        If Kind <> TokKind.Ident Then Return False
        For Each w In words
            If String.Equals(Text, w, StringComparison.OrdinalIgnoreCase) Then Return True
        Next
        Return False
    End Function
    Public Function IsOp(s As String) As Boolean
        Return Kind = TokKind.Op AndAlso Text = s
    End Function
    Public ReadOnly Property Upper As String
        Get
            Return Text.ToUpperInvariant()
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Kind.ToString() & ":" & Text
    End Function
End Class

Friend Module Lexer
    Public Function Tokenize(sql As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i As Integer = 0
        Dim n As Integer = sql.Length
        While i < n
            Dim c As Char = sql(i)
            If Char.IsWhiteSpace(c) Then i += 1 : Continue While
            If c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> ControlChars.Lf : i += 1 : End While
                Continue While
            End If
            If c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim depth As Integer = 1 : i += 2
                While i < n AndAlso depth > 0
                    If sql(i) = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then depth += 1 : i += 2 : Continue While
                    If sql(i) = "*"c AndAlso i + 1 < n AndAlso sql(i + 1) = "/"c Then depth -= 1 : i += 2 : Continue While
                    i += 1
                End While
                Continue While
            End If
            Dim t As New Tok With {.Pos = i}
            If (c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c Then
                i += 1
                t.Kind = TokKind.Str : t.Text = ReadQuoted(sql, i, "'"c, "'"c)
            ElseIf c = "'"c Then
                t.Kind = TokKind.Str : t.Text = ReadQuoted(sql, i, "'"c, "'"c)
            ElseIf c = "["c Then
                t.Kind = TokKind.QIdent : t.Text = ReadQuoted(sql, i, "["c, "]"c)
            ElseIf c = """"c Then
                ' A double-quoted name is always an identifier here, whatever SET
                ' QUOTED_IDENTIFIER says; in SQL Server, with QUOTED_IDENTIFIER OFF, it is a
                ' string literal.
                t.Kind = TokKind.QIdent : t.Text = ReadQuoted(sql, i, """"c, """"c)
            ElseIf c = "@"c Then
                Dim s As Integer = i
                i += 1
                If i < n AndAlso sql(i) = "@"c Then i += 1
                While i < n AndAlso IsIdChar(sql(i)) : i += 1 : End While
                t.Kind = TokKind.Var : t.Text = sql.Substring(s, i - s)
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                Dim s As Integer = i
                While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                If i < n AndAlso sql(i) = "."c Then
                    i += 1
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse ((sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) AndAlso i + 2 < n AndAlso Char.IsDigit(sql(i + 2)))) Then
                    i += 2
                    While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                End If
                t.Kind = TokKind.Num : t.Text = sql.Substring(s, i - s)
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim s As Integer = i
                While i < n AndAlso (IsIdChar(sql(i)) OrElse sql(i) = "#"c) : i += 1 : End While
                t.Kind = TokKind.Ident : t.Text = sql.Substring(s, i - s)
            Else
                t.Kind = TokKind.Op
                Dim two As String = If(i + 1 < n, sql.Substring(i, 2), "")
                ' Only += and -= are compound assignments here; *=, /=, %=, &=, |= and ^=, which
                ' SQL Server accepts, split into two operator tokens.
                If two = "<>" OrElse two = "!=" OrElse two = ">=" OrElse two = "<=" OrElse two = "!<" OrElse two = "!>" OrElse two = "+=" OrElse two = "-=" OrElse two = "::" Then
                    t.Text = two : i += 2
                Else
                    t.Text = c.ToString() : i += 1
                End If
            End If
            t.EndPos = i
            toks.Add(t)
        End While
        Return toks
    End Function

    Private Function IsIdChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "$"c
    End Function

    Private Function ReadQuoted(sql As String, ByRef i As Integer, open As Char, close As Char) As String
        Dim sb As New StringBuilder()
        i += 1
        While i < sql.Length
            If sql(i) = close Then
                If i + 1 < sql.Length AndAlso sql(i + 1) = close Then
                    sb.Append(close) : i += 2 : Continue While
                End If
                i += 1
                Return sb.ToString()
            End If
            sb.Append(sql(i)) : i += 1
        End While
        Throw New TSqlException("Unclosed quotation mark after the character string '" & sb.ToString() & "'.", 105)
    End Function
End Module

' ---------------------------------------------------------------- statements

Friend MustInherit Class Stmt
End Class

''' <summary>SELECT/INSERT/UPDATE/DELETE/WITH or another statement passed on to the translator.</summary>
Friend Class SqlStmt : Inherits Stmt
    Public Toks As List(Of Tok)
    Public ReadOnly Property Verb As String
        Get
            Return Toks(0).Upper
        End Get
    End Property
End Class
Friend Class BlockStmt : Inherits Stmt
    Public Body As New List(Of Stmt)
End Class
Friend Class IfStmt : Inherits Stmt
    Public Cond As List(Of Tok)
    Public ThenS As Stmt
    Public ElseS As Stmt
End Class
Friend Class WhileStmt : Inherits Stmt
    Public Cond As List(Of Tok)
    Public Body As Stmt
End Class
Friend Class DeclVar
    Public Name As String
    Public TypeName As String
    Public Init As List(Of Tok)
End Class
Friend Class DeclareStmt : Inherits Stmt
    Public Vars As New List(Of DeclVar)
End Class
Friend Class SetVarStmt : Inherits Stmt
    Public Name As String
    Public Op As String
    Public Expr As List(Of Tok)
End Class
Friend Class SetOptionStmt : Inherits Stmt
    Public Toks As List(Of Tok)
End Class
Friend Class CursorDeclStmt : Inherits Stmt
    Public Name As String
    Public Query As List(Of Tok)
End Class
Friend Class CursorOpStmt : Inherits Stmt
    Public Op As String
    Public Name As String
    Public Into As New List(Of String)
End Class
Friend Class ReturnStmt : Inherits Stmt
    Public Expr As List(Of Tok)
End Class
Friend Class ExecArg
    Public Name As String          ' @param or Nothing (positional)
    Public Value As List(Of Tok)
    Public IsOutput As Boolean
End Class
Friend Class ExecStmt : Inherits Stmt
    Public ProcName As String
    Public Args As New List(Of ExecArg)
    Public ReturnVar As String     ' EXEC @rc = proc
    Public DynamicSql As List(Of Tok) ' EXEC('...')
End Class
Friend Class FlowStmt : Inherits Stmt
    Public Word As String          ' BREAK / CONTINUE
End Class
Friend Class NoopStmt : Inherits Stmt
End Class
Friend Class TranStmt : Inherits Stmt
    Public Word As String          ' BEGIN / COMMIT / ROLLBACK
End Class
''' <summary>CREATE/ALTER PROCEDURE or VIEW: the text up to the end of the batch.</summary>
Friend Class CreateModuleStmt : Inherits Stmt
    Public Toks As List(Of Tok)
    Public Text As String
End Class

Friend Class Parser
    Private ReadOnly t As List(Of Tok)
    Private ReadOnly src As String
    Private p As Integer

    Private Shared ReadOnly StartWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "DECLARE", "SET", "IF", "WHILE", "BEGIN", "END", "RETURN", "EXEC", "EXECUTE",
        "PRINT", "OPEN", "FETCH", "CLOSE", "DEALLOCATE", "BREAK", "CONTINUE", "CREATE", "DROP", "ALTER", "USE", "GRANT",
        "REVOKE", "DENY", "TRUNCATE", "COMMIT", "ROLLBACK", "ELSE", "RAISERROR", "GO"}

    Public Sub New(sql As String)
        src = sql
        t = Lexer.Tokenize(sql)
    End Sub

    Public Function ParseAll() As List(Of Stmt)
        Dim list As New List(Of Stmt)
        While p < t.Count
            Dim s = ParseStatement()
            If s IsNot Nothing Then list.Add(s)
        End While
        Return list
    End Function

    Private Function Peek(Optional k As Integer = 0) As Tok
        If p + k < t.Count Then Return t(p + k)
        Return Nothing
    End Function
    Private Function AtKw(ParamArray w() As String) As Boolean
        Dim x = Peek()
        Return x IsNot Nothing AndAlso x.IsKw(w)
    End Function
    Private Function Err(msg As String) As TSqlException
        Return New TSqlException(msg, 102)
    End Function
    Private Function NearText() As String
        Dim x = Peek()
        Return If(x Is Nothing, "end of batch", x.Text)
    End Function

    ''' <summary>Scans a statement's tokens up to the next statement start at nesting depth 0.</summary>
    Private Function TakeSql(verb As String) As List(Of Tok)
        Dim start As Integer = p
        Dim depth As Integer = 0, caseDepth As Integer = 0
        Dim seenSet As Boolean = False, seenSelect As Boolean = (verb = "SELECT")
        p += 1
        While p < t.Count
            Dim x = t(p)
            If x.IsOp("(") Then
                depth += 1
            ElseIf x.IsOp(")") Then
                If depth = 0 Then Exit While
                depth -= 1
            ElseIf x.IsOp(";") AndAlso depth = 0 Then
                Exit While
            ElseIf x.Kind = TokKind.Ident Then
                If depth = 0 AndAlso x.IsKw("VALUES") Then seenSelect = True
                If x.IsKw("CASE") Then
                    caseDepth += 1
                ElseIf x.IsKw("END") AndAlso caseDepth > 0 Then
                    caseDepth -= 1
                ElseIf depth = 0 AndAlso caseDepth = 0 AndAlso StartWords.Contains(x.Text) Then
                    Dim prev = t(p - 1)
                    Dim cont As Boolean = False
                    If x.IsKw("SELECT") Then
                        If prev.IsKw("UNION", "ALL", "EXCEPT", "INTERSECT") Then cont = True
                        If (verb = "INSERT" OrElse verb = "WITH") AndAlso Not seenSelect Then cont = True
                        If cont Then seenSelect = True
                    ElseIf x.IsKw("SET") Then
                        If verb = "UPDATE" AndAlso Not seenSet Then cont = True : seenSet = True
                    ElseIf x.IsKw("INSERT", "UPDATE", "DELETE") AndAlso verb = "WITH" AndAlso Not seenSelect Then
                        cont = True : seenSelect = True
                    End If
                    If verb = "DROP" AndAlso x.IsKw("IF") AndAlso p - start = 2 Then cont = True
                    If verb = "ALTER" AndAlso x.IsKw("DROP", "ALTER", "SET") AndAlso Not seenSet Then cont = True : seenSet = True
                    If Not cont Then Exit While
                End If
            End If
            p += 1
        End While
        Return t.GetRange(start, p - start)
    End Function

    Private Function TakeExpr() As List(Of Tok)
        ' an expression ends at a statement keyword at depth 0
        Dim start As Integer = p
        Dim depth As Integer = 0, caseDepth As Integer = 0
        While p < t.Count
            Dim x = t(p)
            If x.IsOp("(") Then
                depth += 1
            ElseIf x.IsOp(")") Then
                If depth = 0 Then Exit While
                depth -= 1
            ElseIf x.IsOp(";") AndAlso depth = 0 Then
                Exit While
            ElseIf x.IsOp(",") AndAlso depth = 0 Then
                Exit While
            ElseIf x.Kind = TokKind.Ident Then
                If x.IsKw("CASE") Then
                    caseDepth += 1
                ElseIf x.IsKw("END") AndAlso caseDepth > 0 Then
                    caseDepth -= 1
                ElseIf depth = 0 AndAlso caseDepth = 0 AndAlso StartWords.Contains(x.Text) Then
                    Exit While
                End If
            End If
            p += 1
        End While
        Return t.GetRange(start, p - start)
    End Function

    Private Function TakeCondition() As List(Of Tok)
        Dim c = TakeExprNoComma()
        If c.Count = 0 Then Throw Err("Incorrect syntax near '" & NearText() & "'.")
        Return c
    End Function

    Private Function TakeExprNoComma() As List(Of Tok)
        Dim start As Integer = p
        Dim depth As Integer = 0, caseDepth As Integer = 0
        While p < t.Count
            Dim x = t(p)
            If x.IsOp("(") Then
                depth += 1
            ElseIf x.IsOp(")") Then
                If depth = 0 Then Exit While
                depth -= 1
            ElseIf x.IsOp(";") AndAlso depth = 0 Then
                Exit While
            ElseIf x.Kind = TokKind.Ident Then
                If x.IsKw("CASE") Then
                    caseDepth += 1
                ElseIf x.IsKw("END") AndAlso caseDepth > 0 Then
                    caseDepth -= 1
                ElseIf depth = 0 AndAlso caseDepth = 0 AndAlso StartWords.Contains(x.Text) Then
                    Exit While
                End If
            End If
            p += 1
        End While
        Return t.GetRange(start, p - start)
    End Function

    Private Function ReadTypeName() As String
        Dim sb As New StringBuilder()
        Dim x = Peek()
        If x Is Nothing Then Throw Err("Incorrect syntax near 'end of batch'.")
        sb.Append(x.Text) : p += 1
        ' two-word types
        If AtKw("VARYING", "PRECISION") Then sb.Append(" " & Peek().Text) : p += 1
        If Peek() IsNot Nothing AndAlso Peek().IsOp("(") Then
            sb.Append("(")
            p += 1
            While p < t.Count AndAlso Not t(p).IsOp(")")
                sb.Append(t(p).Text)
                p += 1
            End While
            p += 1
            sb.Append(")")
        End If
        Return sb.ToString()
    End Function

    Private Function ParseStatement() As Stmt
        Dim x = Peek()
        If x.IsOp(";") Then p += 1 : Return Nothing
        If x.Kind <> TokKind.Ident Then
            If x.IsOp("(") Then
                ' ( SELECT ... ) UNION ...
                Return New SqlStmt With {.Toks = TakeSql("SELECT")}
            End If
            Throw Err("Incorrect syntax near '" & x.Text & "'.")
        End If
        Select Case x.Upper
            Case "SELECT", "INSERT", "UPDATE", "DELETE", "WITH", "TRUNCATE", "MERGE"
                Return New SqlStmt With {.Toks = TakeSql(x.Upper)}
            Case "BEGIN"
                p += 1
                If AtKw("TRAN", "TRANSACTION") Then
                    p += 1
                    If Peek() IsNot Nothing AndAlso (Peek().Kind = TokKind.Ident AndAlso Not StartWords.Contains(Peek().Text)) Then p += 1
                    Return New TranStmt With {.Word = "BEGIN"}
                End If
                ' BEGIN TRY and END TRY become no-ops here, so the statements between them run as
                ' ordinary statements and an error in them is not caught; in SQL Server such an
                ' error passes control to the CATCH block.
                If AtKw("TRY") Then p += 1 : Return New NoopStmt()
                Dim b As New BlockStmt()
                While p < t.Count AndAlso Not AtKw("END")
                    Dim s = ParseStatement()
                    If s IsNot Nothing Then b.Body.Add(s)
                End While
                If p >= t.Count Then Throw Err("Incorrect syntax near 'end of batch'. Expecting END.")
                p += 1 ' END
                Return b
            Case "END"
                p += 1
                If AtKw("TRY", "CATCH") Then p += 1
                Return New NoopStmt()
            Case "COMMIT", "ROLLBACK"
                p += 1
                If AtKw("TRAN", "TRANSACTION", "WORK") Then p += 1
                ' A transaction or savepoint name after COMMIT or ROLLBACK is skipped here, so
                ' ROLLBACK TRAN with a savepoint name still ends as a full rollback; in SQL Server
                ' it rolls back only to that savepoint.
                If Peek() IsNot Nothing AndAlso Peek().Kind = TokKind.Ident AndAlso Not StartWords.Contains(Peek().Text) Then p += 1
                Return New TranStmt With {.Word = x.Upper}
            Case "IF"
                p += 1
                Dim st As New IfStmt With {.Cond = TakeCondition()}
                st.ThenS = ParseStatementSkipping()
                If AtKw("ELSE") Then
                    p += 1
                    st.ElseS = ParseStatementSkipping()
                End If
                Return st
            Case "WHILE"
                p += 1
                Dim st As New WhileStmt With {.Cond = TakeCondition()}
                st.Body = ParseStatementSkipping()
                Return st
            Case "ELSE"
                Throw Err("Incorrect syntax near the keyword 'ELSE'.")
            Case "BREAK", "CONTINUE"
                p += 1
                Return New FlowStmt With {.Word = x.Upper}
            Case "DECLARE"
                p += 1
                If Peek() IsNot Nothing AndAlso Peek().Kind = TokKind.Ident AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsKw("CURSOR", "INSENSITIVE", "SCROLL") Then
                    Dim cd As New CursorDeclStmt With {.Name = Peek().Text.ToUpperInvariant()}
                    p += 1
                    While Not AtKw("FOR") : p += 1 : End While
                    p += 1
                    cd.Query = TakeSql("SELECT")
                    If AtKw("FOR") Then
                        ' FOR READ ONLY / FOR UPDATE [OF cols]
                        p += 1
                        If AtKw("READ") Then p += 2 Else If AtKw("UPDATE") Then p += 1
                    End If
                    Return cd
                End If
                Dim ds As New DeclareStmt()
                Do
                    Dim v = Peek()
                    If v Is Nothing OrElse v.Kind <> TokKind.Var Then Throw Err("Incorrect syntax near '" & NearText() & "'.")
                    p += 1
                    If AtKw("AS") Then p += 1
                    Dim dv As New DeclVar With {.Name = v.Text, .TypeName = ReadTypeName()}
                    If Peek() IsNot Nothing AndAlso Peek().IsOp("=") Then
                        p += 1
                        dv.Init = TakeExpr()
                    End If
                    ds.Vars.Add(dv)
                    If Peek() IsNot Nothing AndAlso Peek().IsOp(",") Then p += 1 Else Exit Do
                Loop
                Return ds
            Case "SET"
                Dim nx = Peek(1)
                If nx IsNot Nothing AndAlso nx.Kind = TokKind.Var AndAlso Peek(2) IsNot Nothing AndAlso Peek(2).Kind = TokKind.Op Then
                    p += 2
                    Dim op = Peek().Text
                    p += 1
                    Return New SetVarStmt With {.Name = nx.Text, .Op = op, .Expr = TakeExprNoComma()}
                End If
                Dim start = p
                p += 1
                While p < t.Count AndAlso Not t(p).IsOp(";") AndAlso Not (t(p).Kind = TokKind.Ident AndAlso StartWords.Contains(t(p).Text) AndAlso Not t(p).IsKw("SET")) AndAlso Not t(p).IsKw("SET")
                    p += 1
                End While
                Return New SetOptionStmt With {.Toks = t.GetRange(start, p - start)}
            Case "OPEN", "CLOSE", "DEALLOCATE"
                p += 1
                If AtKw("GLOBAL") Then p += 1
                Dim nm = Peek().Text.ToUpperInvariant()
                p += 1
                Return New CursorOpStmt With {.Op = x.Upper, .Name = nm}
            Case "FETCH"
                p += 1
                ' PRIOR, FIRST and LAST are skipped like NEXT, so every FETCH here reads the next
                ' row; in SQL Server they move a scroll cursor backwards or to either end.
                If AtKw("NEXT", "PRIOR", "FIRST", "LAST") Then p += 1
                If AtKw("FROM") Then p += 1
                Dim st As New CursorOpStmt With {.Op = "FETCH", .Name = Peek().Text.ToUpperInvariant()}
                p += 1
                If AtKw("INTO") Then
                    p += 1
                    Do
                        st.Into.Add(Peek().Text)
                        p += 1
                        If Peek() IsNot Nothing AndAlso Peek().IsOp(",") Then p += 1 Else Exit Do
                    Loop
                End If
                Return st
            Case "RETURN"
                p += 1
                Return New ReturnStmt With {.Expr = TakeExprNoComma()}
            Case "PRINT", "RAISERROR"
                p += 1
                If Peek() IsNot Nothing AndAlso Peek().IsOp("(") Then
                    Dim d = 0
                    Do
                        If t(p).IsOp("(") Then d += 1
                        If t(p).IsOp(")") Then d -= 1
                        p += 1
                    Loop While d > 0 AndAlso p < t.Count
                    If AtKw("WITH") Then p += 2
                Else
                    TakeExprNoComma()
                End If
                ' PRINT and RAISERROR give a no-op here: no message is sent and RAISERROR raises
                ' no error at any severity; in SQL Server a severity of 11 or more raises an error
                ' to the client.
                Return New NoopStmt()
            Case "EXEC", "EXECUTE"
                p += 1
                Return ParseExecBody()
            Case "USE"
                Dim start = p
                p += 2
                Return New SqlStmt With {.Toks = t.GetRange(start, p - start)}
            Case "GRANT", "REVOKE", "DENY"
                While p < t.Count AndAlso Not t(p).IsKw("TO", "FROM") : p += 1 : End While
                p += 1
                Do
                    p += 1
                    If p < t.Count AndAlso t(p).IsOp(",") Then Continue Do
                    Exit Do
                Loop
                If AtKw("WITH") Then p += 3
                ' GRANT, REVOKE and DENY are skipped here and change no permissions, unlike in SQL
                ' Server.
                Return New NoopStmt()
            Case "CREATE", "ALTER"
                Dim k = Peek(1)
                Dim k2 = Peek(2)
                Dim isModule = k IsNot Nothing AndAlso (k.IsKw("PROCEDURE", "PROC", "VIEW", "FUNCTION", "TRIGGER") OrElse
                    (k.IsKw("OR") AndAlso k2 IsNot Nothing))
                ' CREATE or ALTER of a procedure, view, function or trigger is accepted here after
                ' other statements in the batch; SQL Server requires it to be the first statement
                ' of the batch (error 111).
                If isModule Then
                    Dim st As New CreateModuleStmt With {.Toks = t.GetRange(p, t.Count - p), .Text = src.Substring(x.Pos)}
                    p = t.Count
                    Return st
                End If
                Return New SqlStmt With {.Toks = TakeSql(x.Upper)}
            Case "DROP"
                Return New SqlStmt With {.Toks = TakeSql("DROP")}
            Case "GO"
                p += 1
                ' GO is skipped here as an empty statement; to SQL Server it is only a client-tool
                ' separator, and the server rejects it with a syntax error.
                Return Nothing
            Case Else
                ' a bare procedure name starting the batch: EXEC implied
                If p = 0 Then Return ParseExecBody()
                Throw Err("Incorrect syntax near '" & x.Text & "'.")
        End Select
    End Function

    Private Function ParseStatementSkipping() As Stmt
        While p < t.Count AndAlso t(p).IsOp(";") : p += 1 : End While
        If p >= t.Count Then Throw Err("Incorrect syntax near 'end of batch'.")
        Dim s = ParseStatement()
        Return If(s, New NoopStmt())
    End Function

    Private Function ParseExecBody() As ExecStmt
        Dim st As New ExecStmt()
        If Peek() IsNot Nothing AndAlso Peek().IsOp("(") Then
            p += 1
            Dim start = p, d = 0
            While p < t.Count AndAlso Not (t(p).IsOp(")") AndAlso d = 0)
                If t(p).IsOp("(") Then d += 1
                If t(p).IsOp(")") Then d -= 1
                p += 1
            End While
            st.DynamicSql = t.GetRange(start, p - start)
            p += 1
            Return st
        End If
        If Peek() IsNot Nothing AndAlso Peek().Kind = TokKind.Var AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsOp("=") Then
            st.ReturnVar = Peek().Text
            p += 2
        End If
        ' dotted procedure name
        Dim name As New StringBuilder()
        Do
            Dim x = Peek()
            name.Append(x.Text)
            p += 1
            If Peek() IsNot Nothing AndAlso Peek().IsOp(".") Then
                name.Append(".") : p += 1
            Else
                Exit Do
            End If
        Loop
        st.ProcName = name.ToString()
        ' arguments up to the end of the statement
        While p < t.Count
            Dim x = Peek()
            If x.IsOp(";") Then Exit While
            If x.Kind = TokKind.Ident AndAlso StartWords.Contains(x.Text) Then Exit While
            Dim a As New ExecArg()
            If x.Kind = TokKind.Var AndAlso Peek(1) IsNot Nothing AndAlso Peek(1).IsOp("=") Then
                a.Name = x.Text
                p += 2
            End If
            Dim start = p, d = 0
            While p < t.Count
                Dim y = t(p)
                If y.IsOp("(") Then d += 1
                If y.IsOp(")") Then d -= 1
                If d = 0 AndAlso (y.IsOp(",") OrElse y.IsOp(";") OrElse y.IsKw("OUTPUT", "OUT") OrElse (y.Kind = TokKind.Ident AndAlso StartWords.Contains(y.Text))) Then Exit While
                p += 1
            End While
            a.Value = t.GetRange(start, p - start)
            If AtKw("OUTPUT", "OUT") Then a.IsOutput = True : p += 1
            st.Args.Add(a)
            If Peek() IsNot Nothing AndAlso Peek().IsOp(",") Then p += 1 Else Exit While
        End While
        Return st
    End Function
End Class
