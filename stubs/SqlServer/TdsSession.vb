' SQL Server stand-in: one TDS 7.4 session (PRELOGIN, LOGIN7, SQLBatch, RPC, TM, attention) that hands each
' statement, translated, to MariaDB through a MySqlConnector session of its own, opened at the first request.
Imports System.Net.Sockets
Imports System.Text.RegularExpressions

Public Class TdsSession
    Public Shared Verbose As Boolean
    Shared lastSpid As Integer = 50
    ReadOnly ns As NetworkStream, cs As String, spid As Integer
    ReadOnly buf As New MemoryStream(), w As BinaryWriter
    ReadOnly procs As New Dictionary(Of String, List(Of String()))(StringComparer.OrdinalIgnoreCase)
    Dim pktSize As Integer = 4096, db As MySqlConnection, txn As Long
    Dim bigCols As HashSet(Of String)

    Public Sub New(s As Socket, mysql As String)
        ns = New NetworkStream(s, True) : cs = mysql
        spid = Threading.Interlocked.Increment(lastSpid)
        w = New BinaryWriter(buf)
    End Sub

    Sub Log(msg As String)
        Console.Error.WriteLine(DateTime.Now.ToString("HH:mm:ss.fff") & " [" & spid & "] " & msg)
    End Sub

    Public Sub Run()
        Try
            Do
                Dim typ As Byte, data = ReadMessage(typ)
                If data Is Nothing Then Exit Do
                buf.SetLength(0)
                Try
                    Select Case typ
                        ' This is a fixed reply whatever the client sent. Encryption is always
                        ' reported as not supported, so a client that requires encryption cannot
                        ' connect, unlike with SQL Server.
                        Case &H12 : w.Write(New Byte() {0, 0, 26, 0, 6, 1, 0, 32, 0, 1, 2, 0, 33, 0, 1, 3, 0, 34, 0, 0, 4, 0, 34, 0, 1, &HFF,
                                                         16, 0, &H10, &H7C, 0, 0, 2, 0, 0}) ' VERSION, ENCRYPTION=NOT_SUP, INSTOPT, THREADID, MARS
                        Case &H10 : Login(data)
                        Case &H1 : Batch(New TdsReader(data))
                        Case &H3 : Rpc(New TdsReader(data))
                        Case &HE : Tm(New TdsReader(data))
                        ' Attention gets its DONE with the attention flag only after the previous
                        ' request has been answered in full; nothing that was running is
                        ' cancelled.
                        Case &H6 : Done(&HFD, &H20, 0, 0)
                        Case Else : Throw New NotSupportedException("TDS packet type 0x" & typ.ToString("X2") & " is not handled")
                    End Select
                Catch ex As Exception When Not TypeOf ex Is IOException
                    Log(ex.ToString())
                    buf.SetLength(0)
                    ErrorTok(50000, ex.Message) : Done(&HFD, 2, 0, 0)
                End Try
                Send()
            Loop
        Catch ex As IOException
        Finally
            If db IsNot Nothing Then db.Dispose()
            ns.Dispose()
        End Try
    End Sub

#Region "Packets and tokens"
    Function ReadMessage(ByRef typ As Byte) As Byte()
        Dim ms As New MemoryStream(), h(7) As Byte
        Do
            If Not Fill(h) Then Return Nothing
            typ = h(0)
            Dim body(h(2) * 256 + h(3) - 9) As Byte
            If Not Fill(body) Then Return Nothing
            ms.Write(body, 0, body.Length)
            If (h(1) And 1) <> 0 Then Return ms.ToArray() ' end of message; the reset-connection flags are ignored
        Loop
    End Function

    Function Fill(b As Byte()) As Boolean
        Dim n = 0
        While n < b.Length
            Dim k = ns.Read(b, n, b.Length - n)
            If k <= 0 Then Return False
            n += k
        End While
        Return True
    End Function

    ''' <summary>Sends the reply built in buf as packets of the negotiated size.</summary>
    Sub Send()
        Dim data = buf.ToArray(), max = pktSize - 8, off = 0, id = 1, o As New MemoryStream()
        Do
            Dim n = Math.Min(max, data.Length - off)
            o.Write({4, CByte(If(off + n >= data.Length, 1, 0)), CByte((n + 8) >> 8), CByte((n + 8) And 255), CByte(spid >> 8), CByte(spid And 255), CByte(id And 255), 0}, 0, 8)
            o.Write(data, off, n)
            off += n : id += 1
        Loop Until off >= data.Length
        o.WriteTo(ns)
    End Sub

    Shared Function BVar(s As String) As Byte()
        Return New Byte() {CByte(s.Length)}.Concat(Encoding.Unicode.GetBytes(s)).ToArray()
    End Function

    Shared Function VarB(b As Byte()) As Byte()
        Return New Byte() {CByte(b.Length)}.Concat(b).ToArray()
    End Function

    Sub Tok(token As Byte, ParamArray parts As Byte()())
        Dim body = parts.SelectMany(Function(p) p).ToArray()
        w.Write(token) : w.Write(CUShort(body.Length)) : w.Write(body)
    End Sub

    Sub EnvChange(type As Byte, newV As Byte(), oldV As Byte())
        Tok(&HE3, {type}, newV, oldV)
    End Sub

    Sub ErrorTok(number As Integer, msg As String, Optional cls As Byte = 16, Optional token As Byte = &HAA)
        ' The error number is MariaDB's own (or 50000), not SQL Server's, the server name is
        ' MariaDB and the line number is always 1.
        Tok(token, BitConverter.GetBytes(number), {1, cls}, BitConverter.GetBytes(CUShort(msg.Length)), Encoding.Unicode.GetBytes(msg),
            BVar("MariaDB"), BVar(""), BitConverter.GetBytes(1))
    End Sub

    Sub Done(token As Byte, status As Integer, cmd As Integer, rows As Long)
        w.Write(token) : w.Write(CUShort(status)) : w.Write(CUShort(cmd)) : w.Write(rows)
    End Sub
#End Region

#Region "Requests"
    Sub Login(data As Byte())
        ' User name and password are never checked. The database named in LOGIN7 is only echoed in
        ' the ENVCHANGE; statements always run in the database of the MariaDB connection string.
        pktSize = BitConverter.ToInt32(data, 8)
        If pktSize < 512 OrElse pktSize > 32767 Then pktSize = 4096
        Dim off = BitConverter.ToUInt16(data, 68), n = BitConverter.ToUInt16(data, 70)
        Dim name = If(n > 0, Encoding.Unicode.GetString(data, off, n * 2), New MySqlConnectionStringBuilder(cs).Database)
        EnvChange(1, BVar(name), BVar("master"))
        ErrorTok(5701, "Changed database context to '" & name & "'.", 0, &HAB)
        EnvChange(7, VarB(TdsType.Collation), {0})
        EnvChange(2, BVar("us_english"), {0})
        ErrorTok(5703, "Changed language setting to us_english.", 0, &HAB)
        Tok(&HAD, {1, &H74, 0, 0, 4}, BVar("Microsoft SQL Server"), {16, 0, &H10, &H7C}) ' LOGINACK TDS 7.4, version 16.0.4220
        EnvChange(4, BVar(pktSize.ToString()), BVar("4096"))
        Done(&HFD, 0, 0, 0)
    End Sub

    Sub EnsureDb()
        If db IsNot Nothing AndAlso db.State = Data.ConnectionState.Open Then Return
        If db IsNot Nothing Then db.Dispose()
        db = New MySqlConnection(cs)
        db.Open()
        Cmd("SET SESSION sql_mode = 'MSSQL'", Nothing).ExecuteNonQuery()
        ' MariaDB BIGINTs named as a base table's BIGINT column stay bigint; the others (COUNT, CAST, sums of ints) are ints
        bigCols = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
        Using rd = Cmd("SELECT c.COLUMN_NAME FROM information_schema.COLUMNS c JOIN information_schema.TABLES t ON t.TABLE_SCHEMA = c.TABLE_SCHEMA " &
                       "AND t.TABLE_NAME = c.TABLE_NAME WHERE c.TABLE_SCHEMA = DATABASE() AND t.TABLE_TYPE = 'BASE TABLE' " &
                       "AND (c.DATA_TYPE = 'bigint' OR c.COLUMN_TYPE LIKE 'int%unsigned')", Nothing).ExecuteReader()
            While rd.Read() : bigCols.Add(rd.GetString(0)) : End While
        End Using
    End Sub

    Function Cmd(sql As String, prm As Dictionary(Of String, Object)) As MySqlCommand
        If Verbose Then Log(sql)
        Dim c As New MySqlCommand(sql, db)
        If prm IsNot Nothing Then
            For Each kv In prm : c.Parameters.AddWithValue(kv.Key, If(kv.Value, DBNull.Value)) : Next
        End If
        Return c
    End Function

    ''' <summary>Runs a; a failure becomes an ERROR token in place of what a had written.</summary>
    Function Guard(a As Action) As Boolean
        Dim mark = buf.Length
        Try
            a()
            Return True
        Catch ex As Exception
            buf.SetLength(mark)
            Log("error: " & ex.Message)
            Dim my = TryCast(ex, MySqlException)
            ErrorTok(If(my IsNot Nothing, my.Number, 50000), ex.Message)
            Return False
        End Try
    End Function

    Sub Batch(r As TdsReader)
        r.SkipAllHeaders()
        Dim sql = r.Str(r.Left \ 2)
        If Verbose Then Log("batch: " & sql)
        EnsureDb()
        If Not RunSql(sql, Nothing, Nothing, Nothing, False) Then Done(&HFD, 2, 0, 0)
    End Sub

    Sub Rpc(r As TdsReader)
        r.SkipAllHeaders()
        While r.Left > 0
            ' Of the procedure ids, only 10 (sp_executesql) is known. Others, such as those of
            ' sp_prepare or sp_execute, get the name ?, which then fails as an unknown procedure.
            Dim nl = r.U16(), name = If(nl = &HFFFF, If(r.U16() = 10, "sp_executesql", "?"), r.Str(nl))
            r.U16() ' option flags
            Dim ps As New List(Of (Name As String, Output As Boolean, Type As TdsType, Value As Object))
            While r.Left > 0 AndAlso r.Peek() <> &H80 AndAlso r.Peek() <> &HFF
                Dim pn = r.Str(r.U8()), st = r.U8(), v As Object = Nothing
                Dim ty = TdsType.Read(r, v)
                ps.Add((pn, (st And 1) <> 0, ty, v))
            End While
            If r.Left > 0 Then r.U8() ' batch separator
            If Verbose Then Log("rpc " & name & ": " & String.Join(", ", ps.Select(Function(p) p.Name & "=" & Convert.ToString(p.Value))))
            EnsureDb()
            Dim outs As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
            Dim prm As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase), ok As Boolean
            If name = "sp_executesql" Then
                Dim strs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each p In ps.Skip(2)
                    prm(p.Name) = p.Value
                    If p.Type.Code = &HE7 OrElse p.Type.Code = &HA7 Then strs.Add(p.Name)
                Next
                ok = RunSql(CStr(ps(0).Value), prm, outs, strs, True)
            Else
                Dim pc As New ProcCall With {.Name = Unq(Tokenize(name).Last(Function(x) Sig(x) AndAlso x <> "."))}
                For k = 0 To ps.Count - 1
                    prm("@a" & k) = ps(k).Value
                    pc.Args.Add(New ProcArg With {.Name = If(ps(k).Name = "", Nothing, ps(k).Name), .Sql = "@a" & k, .Target = If(ps(k).Output, ps(k).Name, Nothing)})
                Next
                ok = Guard(Sub() CallProc(pc, prm, outs))
            End If
            Dim more = If(r.Left > 0, 1, 0)
            If ok Then
                w.Write(CByte(&H79)) : w.Write(0) ' RETURNSTATUS: MariaDB procedures return none, so 0
                For k = 0 To ps.Count - 1
                    If Not ps(k).Output Then Continue For
                    Dim v As Object = Nothing
                    If Not outs.TryGetValue(ps(k).Name, v) Then v = ps(k).Value
                    w.Write(CByte(&HAC)) : w.Write(CUShort(k)) : w.Write(BVar(ps(k).Name)) : w.Write(CByte(1)) : w.Write(0) : w.Write(CUShort(1))
                    ps(k).Type.WriteInfo(w) : ps(k).Type.WriteValue(w, v)
                Next
                Done(&HFE, more, &HE0, 0)
            Else
                Done(&HFE, more Or 2, 0, 0)
            End If
        End While
    End Sub

    Sub Tm(r As TdsReader)
        r.SkipAllHeaders()
        ' Only begin (5), commit (7) and rollback (8) act; any other request just gets a DONE.
        ' Snapshot isolation (5) becomes REPEATABLE READ, and the begin-new-transaction option of
        ' commit and rollback is ignored.
        Dim req = r.U16(), iso = If(req = 5, r.U8(), 0)
        EnsureDb()
        Dim ok = Guard(Sub()
                           If req = 5 Then
                               Dim lvl = {"", "READ UNCOMMITTED", "READ COMMITTED", "REPEATABLE READ", "SERIALIZABLE", "REPEATABLE READ"}
                               If iso > 0 AndAlso iso < 6 Then Cmd("SET TRANSACTION ISOLATION LEVEL " & lvl(iso), Nothing).ExecuteNonQuery()
                               Cmd("START TRANSACTION", Nothing).ExecuteNonQuery()
                               txn += 1
                               EnvChange(8, VarB(BitConverter.GetBytes(txn)), {0})
                           ElseIf req = 7 OrElse req = 8 Then
                               Cmd(If(req = 7, "COMMIT", "ROLLBACK"), Nothing).ExecuteNonQuery()
                               EnvChange(CByte(If(req = 7, 9, 10)), {0}, VarB(BitConverter.GetBytes(txn)))
                           End If
                       End Sub)
        Done(&HFD, If(ok, 0, 2), 0, 0)
    End Sub
#End Region

#Region "Statements"
    ''' <summary>Runs each statement of a batch (rpc: inside sp_executesql); False after an error (ERROR token written).</summary>
    Function RunSql(sql As String, prm As Dictionary(Of String, Object), outs As Dictionary(Of String, Object), strs As ICollection(Of String), rpc As Boolean) As Boolean
        Dim stmts = Split(sql), tok As Byte = If(rpc, &HFF, &HFD)
        If stmts.Count = 0 AndAlso Not rpc Then Done(tok, 0, 0, 0)
        For k = 0 To stmts.Count - 1
            Dim st = stmts(k), more = If(rpc OrElse k < stmts.Count - 1, 1, 0)
            ' The first failing statement ends the batch, whereas SQL Server goes on with the
            ' following statements after most statement-level errors.
            If Not Guard(Sub() RunStatement(st, prm, outs, strs, tok, more)) Then Return False
        Next
        Return True
    End Function

    Sub RunStatement(st As Statement, prm As Dictionary(Of String, Object), outs As Dictionary(Of String, Object), strs As ICollection(Of String), tok As Byte, more As Integer)
        Dim kind = st.Kind, t = st.Tokens
        If kind = "EXEC" OrElse kind = "EXECUTE" Then
            Dim pc = ParseExec(t, strs)
            Dim n = CallProc(pc, prm, outs)
            ' The return value of EXEC @rv = ... is always 0.
            If pc.ReturnVar IsNot Nothing AndAlso outs IsNot Nothing Then outs(pc.ReturnVar) = 0
            Done(tok, more Or &H10, &HE0, n)
            Return
        End If
        Dim code = If(kind = "SELECT", &HC1, If(kind = "INSERT", &HC3, If(kind = "DELETE", &HC4, If(kind = "UPDATE", &HC5, 0))))
        Using c = Cmd(Translate(t, strs), prm), rd = c.ExecuteReader()
            Dim any = False
            Do
                If rd.FieldCount > 0 Then
                    Dim n = WriteResult(rd, Hints(t))
                    Done(tok, more Or &H10, &HC1, n)
                    any = True
                End If
            Loop While rd.NextResult()
            If Not any Then Done(tok, more Or If(code = 0, 0, &H10), code, Math.Max(0, rd.RecordsAffected))
        End Using
    End Sub

    ''' <summary>COLMETADATA and ROWs of the current result; returns the row count.</summary>
    Function WriteResult(rd As MySqlDataReader, hints As List(Of TdsType)) As Integer
        Dim cols = rd.GetColumnSchema()
        If hints IsNot Nothing AndAlso hints.Count <> cols.Count Then hints = Nothing
        Dim types(cols.Count - 1) As TdsType
        w.Write(CByte(&H81)) : w.Write(CUShort(cols.Count))
        For i = 0 To cols.Count - 1
            Dim c = DirectCast(cols(i), MySqlDbColumn)
            types(i) = TdsType.FromColumn(c, If(hints Is Nothing, Nothing, hints(i)), bigCols.Contains(c.ColumnName) OrElse bigCols.Contains(If(c.BaseColumnName, "")))
            w.Write(0) : w.Write(CUShort(9)) ' user type; nullable, updatable unknown
            types(i).WriteInfo(w) : w.Write(BVar(c.ColumnName))
        Next
        Dim n = 0
        While rd.Read()
            n += 1
            w.Write(CByte(&HD1))
            For i = 0 To types.Length - 1 : types(i).WriteValue(w, rd.GetValue(i)) : Next
        End While
        Return n
    End Function

    ''' <summary>CALL of a procedure, arguments placed by its own parameter order; OUTPUT values go to outs.</summary>
    Function CallProc(pc As ProcCall, prm As Dictionary(Of String, Object), outs As Dictionary(Of String, Object)) As Integer
        Dim pars = ProcParams(pc.Name)
        If pars.Count = 0 Then pars = pc.Args.Select(Function(a) {If(a.Name, "").TrimStart("@"c), "IN"}).ToList() ' unknown procedure: MariaDB will say so
        Dim slots(pars.Count - 1) As String, sets As New List(Of String), gets As New List(Of ProcArg)
        For k = 0 To pc.Args.Count - 1
            Dim a = pc.Args(k), idx = If(a.Name Is Nothing, k, FindParam(pars, a.Name))
            If idx < 0 OrElse idx >= pars.Count Then Throw New ArgumentException(String.Format("Procedure or function '{0}' has no parameter named '{1}' or too many arguments were specified.", pc.Name, a.Name))
            If a.Target Is Nothing Then
                slots(idx) = a.Sql
            Else
                slots(idx) = "@_o" & idx
                sets.Add(slots(idx) & " = " & a.Sql)
                gets.Add(New ProcArg With {.Sql = slots(idx), .Target = a.Target})
            End If
        Next
        For i = 0 To slots.Length - 1
            ' A parameter left out is passed as NULL, or as its @_o variable when it is OUT or
            ' INOUT, where SQL Server would use the procedure's declared default or raise an
            ' error.
            If slots(i) Is Nothing Then slots(i) = If(pars(i)(1) = "IN", "NULL", "@_o" & i)
        Next
        If sets.Count > 0 Then Cmd("SET " & String.Join(", ", sets), prm).ExecuteNonQuery()
        Dim n As Integer
        Using c = Cmd("CALL `" & pc.Name & "`(" & String.Join(", ", slots) & ")", prm), rd = c.ExecuteReader()
            Do
                If rd.FieldCount > 0 Then Done(&HFF, &H11, &HC1, WriteResult(rd, Nothing))
            Loop While rd.NextResult()
            n = Math.Max(0, rd.RecordsAffected)
        End Using
        If gets.Count > 0 AndAlso outs IsNot Nothing Then
            Using c = Cmd("SELECT " & String.Join(", ", gets.Select(Function(g) g.Sql)), Nothing), rd = c.ExecuteReader()
                rd.Read()
                For i = 0 To gets.Count - 1 : outs(gets(i).Target) = rd.GetValue(i) : Next
            End Using
        End If
        Return n
    End Function

    ''' <summary>The procedure's parameters (name, IN/OUT/INOUT) in their order, from information_schema.</summary>
    Function ProcParams(name As String) As List(Of String())
        Dim l As List(Of String()) = Nothing
        If procs.TryGetValue(name, l) Then Return l
        l = New List(Of String())
        Using rd = Cmd("SELECT PARAMETER_NAME, PARAMETER_MODE FROM information_schema.PARAMETERS WHERE SPECIFIC_SCHEMA = DATABASE() " &
                       "AND SPECIFIC_NAME = @n AND ROUTINE_TYPE = 'PROCEDURE' AND ORDINAL_POSITION > 0 ORDER BY ORDINAL_POSITION",
                       New Dictionary(Of String, Object) From {{"@n", name}}).ExecuteReader()
            While rd.Read() : l.Add({rd.GetString(0), rd.GetString(1)}) : End While
        End Using
        procs(name) = l
        Return l
    End Function

    ''' <summary>@idFact matches a parameter idFact, or p_idFact / in_idFact / out_idFact / _idFact.</summary>
    Shared Function FindParam(pars As List(Of String()), name As String) As Integer
        Dim n = name.TrimStart("@"c)
        Dim i = pars.FindIndex(Function(p) String.Equals(p(0), n, StringComparison.OrdinalIgnoreCase))
        ' This is looser than SQL Server, which accepts only the exact parameter name: a name that
        ' matches once one of these prefixes is stripped also counts.
        If i < 0 Then i = pars.FindIndex(Function(p) String.Equals(Regex.Replace(p(0), "^(p_|in_|out_|inout_|_)", "", RegexOptions.IgnoreCase), n, StringComparison.OrdinalIgnoreCase))
        Return i
    End Function
#End Region
End Class
