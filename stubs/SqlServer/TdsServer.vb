' Stand-in for Microsoft SQL Server (not the real product): the TDS 7.4 listener and one handler per client
' connection (PRELOGIN, LOGIN7, SQL batch, RPC, ATTENTION, transaction manager requests), each with its own EngineSession.
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports System.Threading

Public Class TdsServer
    Private ReadOnly _port As Integer
    Private ReadOnly _pgConnectionString As String
    Private _nextSpid As Integer = 51

    Public Sub New(port As Integer, pgConnectionString As String)
        _port = port
        _pgConnectionString = pgConnectionString
    End Sub

    ''' <summary>Listens on 127.0.0.1 (and ::1 when there is one) and serves until the process ends.</summary>
    Public Sub Run()
        ' The stub listens only on the loopback addresses, so it accepts connections from the same
        ' machine alone; a real SQL Server can listen on every network interface.
        Dim v4 As New TcpListener(IPAddress.Loopback, _port)
        v4.Start()
        Dim v6 As TcpListener = Nothing
        Try
            v6 = New TcpListener(IPAddress.IPv6Loopback, _port)
            v6.Start()
        Catch
            v6 = Nothing
        End Try
        Console.WriteLine("SQL Server stand-in listening on 127.0.0.1:{0}", _port)
        If v6 IsNot Nothing Then
            Dim t6 As New Thread(Sub() AcceptLoop(v6)) With {.IsBackground = True}
            t6.Start()
        End If
        AcceptLoop(v4)
    End Sub

    Private Sub AcceptLoop(listener As TcpListener)
        Do
            Dim client = listener.AcceptTcpClient()
            Dim spid = Interlocked.Increment(_nextSpid)
            Dim t As New Thread(Sub()
                                    Dim conn As New TdsConnection(client, _pgConnectionString, spid)
                                    conn.Serve()
                                End Sub) With {.IsBackground = True, .Name = "tds-" & spid}
            t.Start()
        Loop
    End Sub
End Class

Friend Class TdsMessage
    Public Type As Integer
    Public Status As Integer
    Public Payload As Byte()
End Class

''' <summary>One client connection.</summary>
Friend Class TdsConnection
    ' Packet types
    Private Const PKT_SQLBATCH = 1, PKT_RPC = 3, PKT_REPLY = 4, PKT_ATTENTION = 6, PKT_TRANSMGR = 14, PKT_LOGIN7 = 16, PKT_PRELOGIN = 18
    ' Tokens
    Private Const TOK_COLMETADATA = &H81, TOK_TABNAME = &HA4, TOK_COLINFO = &HA5, TOK_ERROR = &HAA, TOK_INFO = &HAB
    Private Const TOK_RETURNVALUE = &HAC, TOK_LOGINACK = &HAD, TOK_ROW = &HD1, TOK_ENVCHANGE = &HE3
    Private Const TOK_RETURNSTATUS = &H79, TOK_DONE = &HFD, TOK_DONEPROC = &HFE, TOK_DONEINPROC = &HFF
    ' DONE status
    Private Const DONE_FINAL = 0, DONE_MORE = 1, DONE_ERROR = 2, DONE_INXACT = 4, DONE_COUNT = &H10, DONE_ATTN = &H20
    Private Const CMD_SELECT = &HC1
    Public Const ServerName As String = "FNXSQL"
    ''' <summary>FNX_TDS_TRACE=1 logs every request on standard error.</summary>
    Private Shared ReadOnly Trace As Boolean = Environment.GetEnvironmentVariable("FNX_TDS_TRACE") = "1"

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _pg As String
    Private ReadOnly _spid As Integer
    Private _packetSize As Integer = 4096
    Private _engine As EngineSession
    Private _loggedIn As Boolean
    Private _tranDepth As Integer
    Private _tranId As Long

    Public Sub New(client As TcpClient, pg As String, spid As Integer)
        _client = client
        _client.NoDelay = True
        _stream = client.GetStream()
        _pg = pg
        _spid = spid
    End Sub

    Public Sub Serve()
        Try
            Do
                Dim msg = ReadMessage()
                If msg Is Nothing Then Exit Do
                Select Case msg.Type
                    Case PKT_PRELOGIN : HandlePrelogin(msg)
                    Case PKT_LOGIN7
                        If Not HandleLogin(msg) Then Exit Do
                    Case PKT_SQLBATCH, PKT_RPC, PKT_TRANSMGR
                        If Not _loggedIn Then Exit Do
                        Dim b As New TdsBuffer()
                        ' Bits 0x08 (reset connection) and 0x10 (reset while keeping the
                        ' transaction) both lead to the same ResetConnection, which also sets
                        ' _tranDepth to 0. A real SQL Server keeps the open transaction when only
                        ' the second bit is set.
                        If (msg.Status And &H18) <> 0 Then ResetConnection(b)
                        If msg.Type = PKT_SQLBATCH Then
                            HandleBatch(msg, b)
                        ElseIf msg.Type = PKT_RPC Then
                            HandleRpc(msg, b)
                        Else
                            HandleTransactionManager(msg, b)
                        End If
                        Send(b)
                    Case PKT_ATTENTION
                        Dim b As New TdsBuffer()
                        ' The attention is answered at once with DONE_ATTN. Each request here runs
                        ' to completion before the next message is read, so there is nothing left
                        ' to cancel. On a real SQL Server, an attention interrupts the request
                        ' that is still running.
                        WriteDone(b, TOK_DONE, DONE_ATTN, 0, 0)
                        Send(b)
                    Case Else
                        Dim b As New TdsBuffer()
                        WriteError(b, 50000, "Unsupported TDS packet type " & msg.Type, "")
                        WriteDone(b, TOK_DONE, DONE_ERROR, 0, 0)
                        Send(b)
                End Select
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("[spid {0}] connection failed: {1}", _spid, ex)
        Finally
            Try
                If _engine IsNot Nothing Then _engine.Dispose()
            Catch
            End Try
            Try
                _client.Close()
            Catch
            End Try
        End Try
    End Sub

    ' ------------------------------------------------------------------ packets

    Private Function ReadExact(n As Integer) As Byte()
        Dim buf(n - 1) As Byte
        Dim got = 0
        Do While got < n
            Dim r = _stream.Read(buf, got, n - got)
            If r <= 0 Then Return Nothing
            got += r
        Loop
        Return buf
    End Function

    ''' <summary>Reads packets up to the one with END OF MESSAGE; Nothing when the client has gone.</summary>
    Private Function ReadMessage() As TdsMessage
        Dim msg As TdsMessage = Nothing
        Dim data As New MemoryStream()
        Do
            Dim h = ReadExact(8)
            If h Is Nothing Then Return Nothing
            Dim len = (CInt(h(2)) << 8) Or h(3)
            Dim body = If(len > 8, ReadExact(len - 8), New Byte() {})
            If body Is Nothing Then Return Nothing
            If msg Is Nothing Then msg = New TdsMessage With {.Type = h(0), .Status = h(1)}
            data.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Exit Do
        Loop
        msg.Payload = data.ToArray()
        Return msg
    End Function

    ''' <summary>Sends a reply message split into packets of the negotiated size.</summary>
    Private Sub Send(b As TdsBuffer)
        Dim data = b.ToArray()
        Dim maxBody = Math.Max(512, _packetSize) - 8
        Dim offset = 0
        Dim packetId = 1
        Dim output As New MemoryStream()
        Do
            Dim n = Math.Min(maxBody, data.Length - offset)
            Dim last = offset + n >= data.Length
            Dim total = n + 8
            output.WriteByte(PKT_REPLY)
            output.WriteByte(CByte(If(last, 1, 0)))
            output.WriteByte(CByte(total >> 8)) : output.WriteByte(CByte(total And &HFF))
            output.WriteByte(CByte((_spid >> 8) And &HFF)) : output.WriteByte(CByte(_spid And &HFF))
            output.WriteByte(CByte(packetId And &HFF)) : output.WriteByte(0)
            output.Write(data, offset, n)
            offset += n
            packetId += 1
            If last Then Exit Do
        Loop
        Dim bytes = output.ToArray()
        _stream.Write(bytes, 0, bytes.Length)
        _stream.Flush()
    End Sub

    ' ------------------------------------------------------------------ PRELOGIN and LOGIN7

    Private Sub HandlePrelogin(msg As TdsMessage)
        ' Options: VERSION, ENCRYPTION (ENCRYPT_NOT_SUP), INSTOPT, THREADID, MARS; then the option data.
        Dim b As New TdsBuffer()
        Dim dataStart = 5 * 5 + 1
        Dim opts = {New Integer() {0, 6}, New Integer() {1, 1}, New Integer() {2, 1}, New Integer() {3, 4}, New Integer() {4, 1}}
        Dim offset = dataStart
        For Each o In opts
            b.U8(o(0))
            b.U8(offset >> 8) : b.U8(offset And &HFF)
            b.U8(o(1) >> 8) : b.U8(o(1) And &HFF)
            offset += o(1)
        Next
        b.U8(&HFF)
        b.Bytes({15, 0, &H7, &HD0, 0, 0})   ' version 15.0.2000
        ' The client's PRELOGIN payload is never read, and ENCRYPT_NOT_SUP is sent whatever the
        ' client asked for, so no TLS handshake follows. A real SQL Server supports encryption
        ' and, by default, encrypts at least the login packet.
        b.U8(2)                               ' ENCRYPT_NOT_SUP
        b.U8(0)                               ' INSTOPT: instance matched
        b.Bytes({0, 0, 0, 0})                 ' THREADID
        b.U8(0)                               ' MARS off
        Send(b)
    End Sub

    Private Function HandleLogin(msg As TdsMessage) As Boolean
        Dim p = msg.Payload
        Dim r As New TdsReader(p)
        r.I32()                       ' length
        r.I32()                       ' TDS version
        Dim packetSize = r.I32()
        Dim getStr = Function(at As Integer) As String
                         Dim off = BitConverter.ToUInt16(p, at)
                         Dim cch = BitConverter.ToUInt16(p, at + 2)
                         If cch = 0 OrElse off + cch * 2 > p.Length Then Return ""
                         Return Encoding.Unicode.GetString(p, off, cch * 2)
                     End Function
        ' Only the user name, database and packet size are taken from LOGIN7, and no password is
        ' read or checked here. A real SQL Server authenticates the login before it accepts it.
        Dim userName = getStr(40)
        Dim database = getStr(68)
        If String.IsNullOrEmpty(database) Then database = "master"
        If packetSize >= 512 AndAlso packetSize <= 32767 Then _packetSize = packetSize

        Dim b As New TdsBuffer()
        Try
            _engine = New EngineSession(_pg, database, If(String.IsNullOrEmpty(userName), "sa", userName))
        Catch ex As Exception
            Dim number = If(TypeOf ex Is TSqlException, DirectCast(ex, TSqlException).Number, 4060)
            If number = 50000 Then number = 4060
            WriteError(b, number, If(number = 4060 AndAlso ex.Message.StartsWith("Cannot open database"), ex.Message, String.Format("Cannot open database ""{0}"" requested by the login. The login failed. ({1})", database, ex.Message)), "", 11)
            WriteDone(b, TOK_DONE, DONE_ERROR, 0, 0)
            Send(b)
            Console.Error.WriteLine("[spid {0}] login to {1} failed: {2}", _spid, database, ex.Message)
            Return False
        End Try
        Dim db = If(_engine.Database, database)
        WriteEnvChange(b, 1, db, "master")
        WriteInfo(b, 5701, "Changed database context to '" & db & "'.")
        WriteEnvChangeBytes(b, 7, TdsType.DefaultCollation, New Byte() {})
        WriteEnvChange(b, 2, "us_english", "")
        WriteInfo(b, 5703, "Changed language setting to us_english.")
        ' LOGINACK
        Dim ack As New TdsBuffer()
        ack.U8(1)                              ' interface: SQL_TSQL
        ack.Bytes({&H74, 0, 0, 4})             ' TDS 7.4
        ack.BVarChar("Microsoft SQL Server")
        ack.Bytes({15, 0, &H7, &HD0})          ' 15.0.2000
        Dim ackBytes = ack.ToArray()
        b.U8(TOK_LOGINACK) : b.U16(ackBytes.Length) : b.Bytes(ackBytes)
        WriteEnvChange(b, 4, _packetSize.ToString(), _packetSize.ToString())
        WriteDone(b, TOK_DONE, DONE_FINAL, 0, 0)
        Send(b)
        _loggedIn = True
        Return True
    End Function

    Private Sub ResetConnection(b As TdsBuffer)
        Dim before = _engine.Database
        Try
            _engine.ResetConnection()
        Catch ex As Exception
            Console.Error.WriteLine("[spid {0}] reset failed: {1}", _spid, ex.Message)
        End Try
        _tranDepth = 0
        If Not String.Equals(before, _engine.Database, StringComparison.OrdinalIgnoreCase) Then
            WriteEnvChange(b, 1, _engine.Database, before)
        End If
    End Sub

    ' ------------------------------------------------------------------ requests

    ''' <summary>Skips ALL_HEADERS (TDS 7.2+) and returns the offset after it.</summary>
    Private Shared Function SkipAllHeaders(p As Byte()) As Integer
        If p.Length >= 4 Then
            Dim total = BitConverter.ToInt32(p, 0)
            If total >= 4 AndAlso total <= p.Length AndAlso total < 1024 Then
                ' A header block: each header is length(4) type(2) data; check that the block adds up.
                Dim pos = 4
                Do While pos + 6 <= total
                    Dim hl = BitConverter.ToInt32(p, pos)
                    If hl < 6 Then Exit Do
                    pos += hl
                Loop
                If pos = total Then Return total
            End If
        End If
        Return 0
    End Function

    Private Sub HandleBatch(msg As TdsMessage, b As TdsBuffer)
        Dim start = SkipAllHeaders(msg.Payload)
        Dim sql = Encoding.Unicode.GetString(msg.Payload, start, msg.Payload.Length - start)
        Dim dbBefore = _engine.Database
        If Trace Then Console.Error.WriteLine("[spid {0}] batch{1}: {2}", _spid, If((msg.Status And &H18) <> 0, " (reset)", ""), sql)
        Try
            Dim res = _engine.ExecuteBatch(sql, New List(Of SqlParam)())
            WriteDatabaseChange(b, dbBefore)
            WriteResults(b, res, TOK_DONE, True)
        Catch ex As Exception
            WriteDatabaseChange(b, dbBefore)
            WriteFailure(b, ex, sql, TOK_DONE)
        End Try
    End Sub

    Private Sub HandleRpc(msg As TdsMessage, b As TdsBuffer)
        Dim r As New TdsReader(msg.Payload, SkipAllHeaders(msg.Payload))
        Do While r.Remaining > 0
            Dim nameLen = r.U16()
            Dim procName As String
            Dim procId = 0
            If nameLen = &HFFFF Then
                procId = r.U16()
                procName = ProcIdName(procId)
            Else
                procName = r.Ucs2(nameLen)
            End If
            r.U16()   ' option flags
            Dim params As New List(Of SqlParam)()
            Dim types As New List(Of TdsType)()
            Dim more = False
            Do While r.Remaining > 0
                Dim peek = msg.Payload(r.Pos)
                If peek = &HFF Then   ' batch separator (TDS 7.2+)
                    r.U8() : more = True : Exit Do
                End If
                Dim pname = r.BVarChar()
                Dim status = r.U8()
                Dim t = TdsType.Read(r)
                Dim v = t.ReadValue(r)
                If pname <> "" AndAlso Not pname.StartsWith("@") Then pname = "@" & pname
                params.Add(New SqlParam With {.Name = pname, .Value = v, .IsOutput = (status And 1) <> 0, .TypeName = t.SqlName()})
                types.Add(t)
            Loop
            ExecuteRpc(b, procName, params, types, more)
            If Not more Then Exit Do
        Loop
    End Sub

    Private Shared Function ProcIdName(id As Integer) As String
        Select Case id
            Case 1 : Return "sp_cursor"
            Case 2 : Return "sp_cursoropen"
            Case 3 : Return "sp_cursorprepare"
            Case 4 : Return "sp_cursorexecute"
            Case 5 : Return "sp_cursorprepexec"
            Case 6 : Return "sp_cursorunprepare"
            Case 7 : Return "sp_cursorfetch"
            Case 8 : Return "sp_cursoroption"
            Case 9 : Return "sp_cursorclose"
            Case 10 : Return "sp_executesql"
            Case 11 : Return "sp_prepare"
            Case 12 : Return "sp_execute"
            Case 13 : Return "sp_prepexec"
            Case 14 : Return "sp_prepexecrpc"
            Case 15 : Return "sp_unprepare"
            Case Else : Return "sp_procid_" & id
        End Select
    End Function

    Private Sub ExecuteRpc(b As TdsBuffer, procName As String, params As List(Of SqlParam), types As List(Of TdsType), more As Boolean)
        Dim dbBefore = _engine.Database
        Dim bare = procName.Trim().Replace("[", "").Replace("]", "")
        If bare.Contains(".") Then bare = bare.Substring(bare.LastIndexOf("."c) + 1)
        Dim sqlText = procName
        If Trace Then
            Console.Error.WriteLine("[spid {0}] rpc {1}: {2}", _spid, procName, String.Join(", ", params.Select(Function(p) p.Name & " " & p.TypeName & If(p.IsOutput, " OUT", "") & " = " & Shorten(Convert.ToString(p.Value)))))
        End If
        Try
            Dim res As ExecResult
            Dim firstUserParam = 0
            If bare.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                If params.Count = 0 Then Throw New TSqlException("Procedure expects parameter '@statement', which was not supplied.", 201)
                sqlText = Convert.ToString(If(TypeOf params(0).Value Is DBNull, "", params(0).Value))
                firstUserParam = Math.Min(params.Count, 2)
                Dim userParams = params.GetRange(firstUserParam, params.Count - firstUserParam)
                Try
                    res = _engine.ExecuteBatch(sqlText, userParams)
                Finally
                    ' SET options made inside sp_executesql end with it (SqlClient's SchemaOnly/KeyInfo wrapper
                    ' "SET FMTONLY ON;..." comes with no SET FMTONLY OFF when the command has parameters).
                    If sqlText.IndexOf("FMTONLY", StringComparison.OrdinalIgnoreCase) >= 0 OrElse
                       sqlText.IndexOf("NO_BROWSETABLE", StringComparison.OrdinalIgnoreCase) >= 0 Then
                        _engine.ExecuteBatch("SET FMTONLY OFF; SET NO_BROWSETABLE OFF;", New List(Of SqlParam)())
                    End If
                End Try
            Else
                res = _engine.ExecuteProcedure(procName, params)
            End If
            WriteDatabaseChange(b, dbBefore)
            WriteResults(b, res, TOK_DONEINPROC, False)
            b.U8(TOK_RETURNSTATUS) : b.I32(If(res.ReturnValue, 0))
            For i = firstUserParam To params.Count - 1
                Dim p = params(i)
                If Not p.IsOutput Then Continue For
                Dim v As Object = p.Value
                If p.Name IsNot Nothing AndAlso res.OutputValues.ContainsKey(p.Name) Then v = res.OutputValues(p.Name)
                WriteReturnValue(b, i, p.Name, types(i), v)
            Next
            WriteDone(b, TOK_DONEPROC, If(more, DONE_MORE, DONE_FINAL) Or If(_tranDepth > 0, DONE_INXACT, 0), 0, 0)
        Catch ex As Exception
            WriteDatabaseChange(b, dbBefore)
            WriteFailure(b, ex, sqlText, TOK_DONEPROC, procName, more)
        End Try
    End Sub

    Private Sub HandleTransactionManager(msg As TdsMessage, b As TdsBuffer)
        Dim r As New TdsReader(msg.Payload, SkipAllHeaders(msg.Payload))
        Dim kind = r.U16()
        Try
            Select Case kind
                Case 5   ' TM_BEGIN_XACT
                    _engine.ExecuteBatch("BEGIN TRANSACTION", New List(Of SqlParam)())
                    _tranDepth += 1
                    _tranId += 1
                    WriteEnvChangeBytes(b, 8, BitConverter.GetBytes(_tranId), New Byte() {})
                Case 7, 8   ' TM_COMMIT_XACT, TM_ROLLBACK_XACT
                    _engine.ExecuteBatch(If(kind = 7, "COMMIT TRANSACTION", "ROLLBACK TRANSACTION"), New List(Of SqlParam)())
                    _tranDepth = 0
                    WriteEnvChangeBytes(b, If(kind = 7, 9, 10), New Byte() {}, BitConverter.GetBytes(_tranId))
                Case 6   ' TM_PROMOTE_XACT is not supported; TM_GET_DTC_ADDRESS (0) answered empty
                    Throw New TSqlException("Distributed transactions are not supported by the stand-in.")
                Case Else
            End Select
            WriteDone(b, TOK_DONE, If(_tranDepth > 0, DONE_INXACT, 0), 0, 0)
        Catch ex As Exception
            WriteFailure(b, ex, "transaction request " & kind, TOK_DONE)
        End Try
    End Sub

    ' ------------------------------------------------------------------ replies

    Private Sub WriteDatabaseChange(b As TdsBuffer, before As String)
        Dim now = _engine.Database
        If now IsNot Nothing AndAlso Not String.Equals(before, now, StringComparison.OrdinalIgnoreCase) Then
            WriteEnvChange(b, 1, now, If(before, ""))
            WriteInfo(b, 5701, "Changed database context to '" & now & "'.")
        End If
    End Sub

    Private Sub WriteFailure(b As TdsBuffer, ex As Exception, sql As String, doneToken As Integer, Optional procName As String = "", Optional more As Boolean = False)
        Dim number = 50000
        Dim text = ex.Message
        If TypeOf ex Is TSqlException Then
            number = DirectCast(ex, TSqlException).Number
        Else
            Console.Error.WriteLine("[spid {0}] internal error on: {1}{2}{3}", _spid, Shorten(sql), Environment.NewLine, ex)
        End If
        WriteError(b, number, text, If(doneToken = TOK_DONEPROC AndAlso Not procName.ToLowerInvariant().Contains("sp_executesql"), procName, ""))
        WriteDone(b, doneToken, DONE_ERROR Or If(more, DONE_MORE, 0) Or If(_tranDepth > 0, DONE_INXACT, 0), 0, 0)
    End Sub

    Private Shared Function Shorten(s As String) As String
        s = If(s, "")
        Return If(s.Length > 400, s.Substring(0, 400) & "...", s)
    End Function

    Private Sub WriteResults(b As TdsBuffer, res As ExecResult, doneToken As Integer, isLastDoneFinal As Boolean)
        Dim results = If(res IsNot Nothing, res.Results, New List(Of StatementResult)())
        If results.Count = 0 AndAlso isLastDoneFinal Then
            WriteDone(b, doneToken, If(_tranDepth > 0, DONE_INXACT, 0), 0, 0)
            Return
        End If
        For i = 0 To results.Count - 1
            Dim sr = results(i)
            Dim status = If(i < results.Count - 1 OrElse Not isLastDoneFinal, DONE_MORE, DONE_FINAL)
            If _tranDepth > 0 Then status = status Or DONE_INXACT
            Dim curCmd = 0
            If sr.Columns IsNot Nothing Then
                WriteRowSet(b, sr)
                curCmd = CMD_SELECT
            End If
            If sr.RecordsAffected >= 0 Then status = status Or DONE_COUNT
            WriteDone(b, doneToken, status, curCmd, Math.Max(0, sr.RecordsAffected))
        Next
    End Sub

    Private Sub WriteRowSet(b As TdsBuffer, sr As StatementResult)
        Dim cols = sr.Columns
        Dim types As New List(Of TdsType)()
        b.U8(TOK_COLMETADATA)
        b.U16(cols.Count)
        For Each c In cols
            Dim t = TdsType.FromColumn(c)
            types.Add(t)
            b.I32(0)                                  ' user type
            Dim flags = 0
            If c.AllowNull Then flags = flags Or 1
            If c.IsIdentity Then flags = flags Or &H10
            If Not (c.IsIdentity OrElse c.IsReadOnly) Then flags = flags Or &H8   ' usUpdateable 2 (unknown), as SQL Server sends; 0 = read-only
            If c.BaseTable Is Nothing AndAlso c.IsReadOnly Then flags = flags Or &H20     ' computed
            b.U16(flags)
            t.Write(b)
            b.BVarChar(If(c.Name, ""))
        Next
        WriteKeyInfo(b, cols)
        For Each row In sr.Rows
            b.U8(TOK_ROW)
            For i = 0 To cols.Count - 1
                Dim v As Object = If(row IsNot Nothing AndAlso i < row.Length, row(i), Nothing)
                types(i).WriteValue(b, v)
            Next
        Next
    End Sub

    ''' <summary>TABNAME and COLINFO, when the engine gave base-table information (KeyInfo / browse mode).</summary>
    Private Sub WriteKeyInfo(b As TdsBuffer, cols As List(Of ColumnInfo))
        Dim tables As New List(Of String)()
        Dim tableParts As New List(Of String())()
        For Each c In cols
            If String.IsNullOrEmpty(c.BaseTable) Then Continue For
            Dim key = (If(c.BaseSchema, "") & "." & c.BaseTable).ToLowerInvariant()
            If Not tables.Contains(key) Then
                tables.Add(key)
                tableParts.Add(If(String.IsNullOrEmpty(c.BaseSchema), New String() {c.BaseTable}, New String() {c.BaseSchema, c.BaseTable}))
            End If
        Next
        If tables.Count = 0 Then Return
        Dim tn As New TdsBuffer()
        For Each parts In tableParts
            tn.U8(parts.Length)
            For Each part In parts
                tn.UsVarChar(part)
            Next
        Next
        Dim tnb = tn.ToArray()
        b.U8(TOK_TABNAME) : b.U16(tnb.Length) : b.Bytes(tnb)

        Dim ci As New TdsBuffer()
        For i = 0 To cols.Count - 1
            Dim c = cols(i)
            ci.U8(i + 1)
            Dim status = 0
            Dim tableNum = 0
            If String.IsNullOrEmpty(c.BaseTable) Then
                status = status Or &H4                                  ' EXPRESSION
            Else
                tableNum = tables.IndexOf((If(c.BaseSchema, "") & "." & c.BaseTable).ToLowerInvariant()) + 1
            End If
            If c.IsKey Then status = status Or &H8                      ' KEY
            Dim differentName = Not String.IsNullOrEmpty(c.BaseColumn) AndAlso Not String.Equals(c.BaseColumn, c.Name, StringComparison.Ordinal)
            If differentName Then status = status Or &H20               ' DIFFERENT_NAME
            ci.U8(tableNum)
            ci.U8(status)
            If differentName Then ci.BVarChar(c.BaseColumn)
        Next
        Dim cib = ci.ToArray()
        b.U8(TOK_COLINFO) : b.U16(cib.Length) : b.Bytes(cib)
    End Sub

    Private Sub WriteReturnValue(b As TdsBuffer, ordinal As Integer, name As String, t As TdsType, value As Object)
        b.U8(TOK_RETURNVALUE)
        b.U16(ordinal)
        b.BVarChar(name)
        b.U8(1)            ' output parameter
        b.I32(0)           ' user type
        b.U16(1)           ' flags: nullable
        Dim rt = t
        If t.Type = TdsType.NTEXT OrElse t.Type = TdsType.TEXT OrElse t.Type = TdsType.IMAGE Then
            rt = New TdsType With {.Type = If(t.Type = TdsType.IMAGE, TdsType.BIGVARBIN, If(t.Type = TdsType.TEXT, TdsType.BIGVARCHR, TdsType.NVARCHAR)), .MaxLen = &HFFFF}
        ElseIf t.Type = TdsType.NULLTYPE Then
            rt = New TdsType With {.Type = TdsType.NVARCHAR, .MaxLen = 8000}
        End If
        rt.Write(b)
        rt.WriteValue(b, value)
    End Sub

    Private Sub WriteDone(b As TdsBuffer, token As Integer, status As Integer, curCmd As Integer, count As Long)
        b.U8(token) : b.U16(status) : b.U16(curCmd) : b.I64(count)
    End Sub

    Private Sub WriteError(b As TdsBuffer, number As Integer, message As String, procName As String, Optional severity As Integer = 16)
        WriteMessage(b, TOK_ERROR, number, message, procName, severity)
    End Sub

    Private Sub WriteInfo(b As TdsBuffer, number As Integer, message As String)
        WriteMessage(b, TOK_INFO, number, message, "", 0)
    End Sub

    Private Sub WriteMessage(b As TdsBuffer, token As Integer, number As Integer, message As String, procName As String, severity As Integer)
        Dim m As New TdsBuffer()
        m.I32(number) : m.U8(1) : m.U8(severity)
        m.UsVarChar(message)
        m.BVarChar(ServerName)
        m.BVarChar(If(procName, ""))
        ' The line number is always sent as 1, whereas a real SQL Server reports the line of the
        ' batch where the message arose.
        m.I32(1)
        Dim mb = m.ToArray()
        b.U8(token) : b.U16(mb.Length) : b.Bytes(mb)
    End Sub

    Private Sub WriteEnvChange(b As TdsBuffer, type As Integer, newValue As String, oldValue As String)
        Dim e As New TdsBuffer()
        e.U8(type) : e.BVarChar(newValue) : e.BVarChar(oldValue)
        Dim eb = e.ToArray()
        b.U8(TOK_ENVCHANGE) : b.U16(eb.Length) : b.Bytes(eb)
    End Sub

    Private Sub WriteEnvChangeBytes(b As TdsBuffer, type As Integer, newValue As Byte(), oldValue As Byte())
        Dim e As New TdsBuffer()
        e.U8(type) : e.U8(newValue.Length) : e.Bytes(newValue) : e.U8(oldValue.Length) : e.Bytes(oldValue)
        Dim eb = e.ToArray()
        b.U8(TOK_ENVCHANGE) : b.U16(eb.Length) : b.Bytes(eb)
    End Sub
End Class
