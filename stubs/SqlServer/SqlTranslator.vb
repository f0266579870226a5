' SQL Server stand-in: splits the T-SQL that SqlClient and LINQ to SQL send into statements and translates each
' into MariaDB SQL (the TDS 7.4 listener hands each statement, translated, to MariaDB). Only what is sent is
' translated: [dbo]. and brackets, TOP, CONVERT/CAST, SCOPE_IDENTITY(), getdate(), string +, EXEC.

''' <summary>One T-SQL statement: its tokens and its first keyword.</summary>
Public Class Statement
    Public Tokens As New List(Of String)
    Public ReadOnly Property Kind As String
        Get
            Dim i = SqlTranslator.NextSig(Tokens, -1)
            Return If(i < Tokens.Count, Tokens(i).ToUpperInvariant(), "")
        End Get
    End Property
End Class

''' <summary>A procedure call: EXEC in a batch, or an RPC by name.</summary>
Public Class ProcCall
    Public Name As String, ReturnVar As String
    Public Args As New List(Of ProcArg)
End Class

''' <summary>One argument: its @name (or Nothing = by position), its MariaDB SQL, and for OUTPUT the parameter that receives it.</summary>
Public Class ProcArg
    Public Name As String, Sql As String, Target As String
End Class

Public Module SqlTranslator
    ReadOnly Breaks As New HashSet(Of String)({"SELECT", "INSERT", "UPDATE", "DELETE", "EXEC", "EXECUTE", "SET"})
    ReadOnly NotFunctions As New HashSet(Of String)({"SELECT", "WHERE", "AND", "OR", "NOT", "IN", "VALUES", "ON", "WHEN", "THEN",
        "ELSE", "AS", "EXISTS", "FROM", "JOIN", "SET", "BY", "CASE", "IS", "LIKE", "RETURN"})
    ReadOnly SelectEnd As New HashSet(Of String)({"FROM", "WHERE", "INTO", "GROUP", "ORDER", "HAVING", "UNION", "EXCEPT", "INTERSECT"})

    Function IsWordChar(c As Char) As Boolean
        Return Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "@"c OrElse c = "#"c OrElse c = "$"c
    End Function

    ''' <summary>Tokens: words, quoted texts, single punctuation, whitespace runs. [x] becomes `x`, N'..' becomes '..'
    ''' with backslashes doubled (MariaDB escapes with them), comments become a space.</summary>
    Function Tokenize(sql As String) As List(Of String)
        Dim t As New List(Of String), i = 0
        While i < sql.Length
            Dim c = sql(i), j = i + 1
            If (c = "N"c OrElse c = "n"c) AndAlso j < sql.Length AndAlso sql(j) = "'"c AndAlso (i = 0 OrElse Not IsWordChar(sql(i - 1))) Then
                i += 1 : Continue While
            End If
            If Char.IsWhiteSpace(c) Then
                While j < sql.Length AndAlso Char.IsWhiteSpace(sql(j)) : j += 1 : End While
            ElseIf c = "-"c AndAlso j < sql.Length AndAlso sql(j) = "-"c Then
                j = sql.IndexOf(vbLf, i) : If j < 0 Then j = sql.Length
                t.Add(" ") : i = j : Continue While
            ElseIf c = "/"c AndAlso j < sql.Length AndAlso sql(j) = "*"c Then
                j = sql.IndexOf("*/", i + 2) : j = If(j < 0, sql.Length, j + 2)
                t.Add(" ") : i = j : Continue While
            ElseIf c = "'"c OrElse c = """"c OrElse c = "`"c OrElse c = "["c Then
                Dim q = If(c = "["c, "]"c, c)
                Do
                    Dim k = sql.IndexOf(q, j)
                    j = If(k < 0, sql.Length, k + 1)
                    If j < sql.Length AndAlso sql(j) = q Then j += 1 Else Exit Do
                Loop
                Dim s = sql.Substring(i, j - i)
                If c = "'"c Then s = s.Replace("\", "\\")
                If c = "["c Then s = "`" & s.Substring(1, s.Length - 2).Replace("]]", "]").Replace("`", "``") & "`"
                t.Add(s) : i = j : Continue While
            ElseIf IsWordChar(c) Then
                While j < sql.Length AndAlso IsWordChar(sql(j)) : j += 1 : End While
            End If
            t.Add(sql.Substring(i, j - i)) : i = j
        End While
        Return t
    End Function

    Function Sig(tok As String) As Boolean
        Return Not String.IsNullOrWhiteSpace(tok)
    End Function

    Function NextSig(t As List(Of String), i As Integer) As Integer
        i += 1
        While i < t.Count AndAlso Not Sig(t(i)) : i += 1 : End While
        Return i
    End Function

    Function PrevSig(t As List(Of String), i As Integer) As Integer
        i -= 1
        While i >= 0 AndAlso Not Sig(t(i)) : i -= 1 : End While
        Return i
    End Function

    Function TokAt(t As List(Of String), i As Integer) As String
        Return If(i >= 0 AndAlso i < t.Count, t(i).ToUpperInvariant(), "")
    End Function

    ''' <summary>Unquoted, upper-case name of an identifier token.</summary>
    Function Unq(tok As String) As String
        Return tok.Trim("`"c).ToUpperInvariant()
    End Function

    ''' <summary>Index of the parenthesis matching the one at i (forward for "(", backward for ")").</summary>
    Function Match(t As List(Of String), i As Integer) As Integer
        Dim st = If(t(i) = "(", 1, -1), d = 0
        Do
            If t(i) = "(" Then d += 1 Else If t(i) = ")" Then d -= 1
            If d = 0 Then Return i
            i += st
        Loop While i >= 0 AndAlso i < t.Count
        Return If(st > 0, t.Count - 1, 0)
    End Function

    Function Text(t As List(Of String), a As Integer, b As Integer) As String
        Return If(b < a, "", String.Concat(t.GetRange(a, b - a + 1)))
    End Function

    ''' <summary>Splits tokens a..b at top-level commas.</summary>
    Function SplitArgs(t As List(Of String), a As Integer, b As Integer) As List(Of List(Of String))
        Dim r As New List(Of List(Of String)) From {New List(Of String)}, d = 0
        For i = a To b
            If t(i) = "(" Then d += 1 Else If t(i) = ")" Then d -= 1
            If d = 0 AndAlso t(i) = "," Then r.Add(New List(Of String)) Else r(r.Count - 1).Add(t(i))
        Next
        Return r
    End Function

    ''' <summary>Splits a batch at ";" and where a top-level SELECT/INSERT/UPDATE/DELETE/EXEC/SET starts a new statement.</summary>
    Function Split(sql As String) As List(Of Statement)
        Dim res As New List(Of Statement), cur As New Statement, d = 0, prev = ""
        For Each tk In Tokenize(sql)
            Dim u = tk.ToUpperInvariant()
            If d = 0 AndAlso (tk = ";" OrElse (Breaks.Contains(u) AndAlso cur.Kind <> "" AndAlso Not Continues(cur, u, prev))) Then
                If cur.Kind <> "" Then res.Add(cur)
                cur = New Statement
                If tk = ";" Then Continue For
            End If
            If tk = "(" Then d += 1 Else If tk = ")" Then d -= 1
            cur.Tokens.Add(tk)
            If Sig(tk) Then prev = u
        Next
        If cur.Kind <> "" Then res.Add(cur)
        Return res
    End Function

    Function Continues(cur As Statement, u As String, prev As String) As Boolean
        If prev = "UNION" OrElse prev = "ALL" OrElse prev = "EXCEPT" OrElse prev = "INTERSECT" OrElse prev = "FOR" Then Return True
        If u = "SET" Then Return cur.Kind = "UPDATE"
        If u = "SELECT" AndAlso cur.Kind = "INSERT" Then Return Not cur.Tokens.Any(Function(x) x.ToUpperInvariant() = "VALUES")
        Return False
    End Function

    ''' <summary>The T-SQL types of the outer select list's items (Nothing where MariaDB's type stands), or Nothing.</summary>
    Function Hints(t As List(Of String)) As List(Of TdsType)
        Dim i = NextSig(t, -1)
        If TokAt(t, i) <> "SELECT" Then Return Nothing
        i = NextSig(t, i)
        If TokAt(t, i) = "DISTINCT" OrElse TokAt(t, i) = "ALL" Then i = NextSig(t, i)
        If TokAt(t, i) = "TOP" Then
            i = NextSig(t, i)
            If t(i) = "(" Then i = Match(t, i)
            i = NextSig(t, i)
        End If
        Dim e = i, dd = 0
        While e < t.Count AndAlso Not (dd = 0 AndAlso SelectEnd.Contains(TokAt(t, e)))
            If t(e) = "(" Then dd += 1 Else If t(e) = ")" Then dd -= 1
            e += 1
        End While
        Dim res As New List(Of TdsType)
        For Each it In SplitArgs(t, i, e - 1)
            Dim f = NextSig(it, -1), u = TokAt(it, f), h As TdsType = Nothing
            Dim o = NextSig(it, f)
            If o < it.Count AndAlso it(o) = "(" Then
                Dim c = Match(it, o)
                Select Case u
                    Case "COUNT", "SCOPE_IDENTITY" : h = TdsType.Int(4)
                    Case "COUNT_BIG" : h = TdsType.Int(8)
                    Case "SUM" : h = New TdsType(0, 0) With {.IsSum = True}
                    Case "CONVERT" : h = TdsType.FromName(String.Concat(SplitArgs(it, o + 1, c - 1)(0)))
                    Case "CAST"
                        Dim a = it.FindLastIndex(c, c - o, Function(x) x.ToUpperInvariant() = "AS")
                        If a > o Then h = TdsType.FromName(Text(it, a + 1, c - 1))
                End Select
            End If
            res.Add(h)
        Next
        Return res
    End Function

    ''' <summary>MariaDB SQL for one statement; strParams = names of the string parameters (for +).</summary>
    Function Translate(src As List(Of String), strParams As ICollection(Of String)) As String
        Dim t As New List(Of String)(src)
        For i = t.Count - 1 To 0 Step -1
            Dim u = Unq(t(i)), n = NextSig(t, i)
            If u = "DBO" AndAlso n < t.Count AndAlso t(n) = "." Then
                t.RemoveRange(i, NextSig(t, n) - i)
            ElseIf n < t.Count AndAlso t(n) = "(" AndAlso (u = "GETDATE" OrElse u = "SCOPE_IDENTITY") Then
                ' NOW() in MariaDB gives whole seconds, where GETDATE() keeps milliseconds. After
                ' a multi-row INSERT, LAST_INSERT_ID() gives the first generated id, while
                ' SCOPE_IDENTITY() gives the last one.
                t(i) = If(u = "GETDATE", "NOW", "LAST_INSERT_ID")
            End If
        Next
        ' TOP (n) -> LIMIT n at the end of its SELECT
        For i = t.Count - 1 To 0 Step -1
            ' TOP ... PERCENT and WITH TIES are not recognised: the number is always taken as a
            ' row count, and any keywords after it stay in the statement.
            If TokAt(t, i) <> "TOP" OrElse Not {"SELECT", "DISTINCT", "ALL", "DELETE", "UPDATE"}.Contains(TokAt(t, PrevSig(t, i))) Then Continue For
            Dim j = NextSig(t, i), e = If(t(j) = "(", Match(t, j), j)
            Dim n = If(t(j) = "(", Text(t, j + 1, e - 1), t(j))
            t.RemoveRange(i, e - i + 1)
            Dim k = i, d = 0
            While k < t.Count
                If t(k) = "(" Then d += 1 Else If t(k) = ")" Then d -= 1
                If d < 0 Then Exit While
                k += 1
            End While
            t.Insert(k, " LIMIT " & n & " ")
        Next
        ' CONVERT(type, x[, style]) and CAST(x AS type), innermost first
        For i = t.Count - 1 To 0 Step -1
            Dim u = TokAt(t, i), o = NextSig(t, i)
            If (u <> "CONVERT" AndAlso u <> "CAST") OrElse o >= t.Count OrElse t(o) <> "(" Then Continue For
            Dim c = Match(t, o), ty As String, ex As String, style = ""
            If u = "CONVERT" Then
                Dim args = SplitArgs(t, o + 1, c - 1)
                If args.Count < 2 Then Continue For
                Concat(args(1), strParams)
                ty = String.Concat(args(0)) : ex = String.Concat(args(1))
                If args.Count > 2 Then style = String.Concat(args(2)).Trim()
            Else
                Dim a = t.FindLastIndex(c, c - o, Function(x) x.ToUpperInvariant() = "AS")
                If a <= o Then Continue For
                Dim exT = t.GetRange(o + 1, a - o - 1)
                Concat(exT, strParams)
                ty = Text(t, a + 1, c - 1) : ex = String.Concat(exT)
            End If
            t.RemoveRange(i, c - i + 1)
            t.Insert(i, ConvertSql(ty.Trim(), ex.Trim(), style))
        Next
        Concat(t, strParams)
        Return String.Concat(t).Trim()
    End Function

    ''' <summary>String + -> CONCAT(...) where an operand is a string literal or a string parameter.</summary>
    Sub Concat(t As List(Of String), strParams As ICollection(Of String))
        Dim p = 0
        While p < t.Count
            ' Only a literal or a string parameter turns a chain into CONCAT. Two string columns
            ' joined with + stay a + that MariaDB evaluates as numeric addition, where SQL Server
            ' would join the texts.
            If t(p) <> "+" Then p += 1 : Continue While
            Dim a = PrimStart(t, PrevSig(t, p)), ops As New List(Of String) From {Text(t, a, PrevSig(t, p))}
            Dim isStr = IsStrOp(ops(0), strParams), plus = p, last = p
            Do
                Dim s = NextSig(t, plus), e = PrimEnd(t, s)
                ops.Add(Text(t, s, e)) : isStr = isStr OrElse IsStrOp(ops.Last(), strParams)
                last = e : plus = NextSig(t, e)
            Loop While plus < t.Count AndAlso t(plus) = "+"
            If isStr Then
                t.RemoveRange(a, last - a + 1) : t.Insert(a, "CONCAT(" & String.Join(", ", ops.Select(Function(x) x.Trim())) & ")")
                p = a + 1
            Else
                p = last + 1
            End If
        End While
    End Sub

    Function PrimStart(t As List(Of String), i As Integer) As Integer
        If i < 0 Then Return 0
        If t(i) = ")" Then
            i = Match(t, i)
            Dim f = PrevSig(t, i)
            If f >= 0 AndAlso IsWordChar(t(f)(0)) AndAlso Not NotFunctions.Contains(TokAt(t, f)) Then i = f
        End If
        While PrevSig(t, i) > 0 AndAlso t(PrevSig(t, i)) = "." : i = PrevSig(t, PrevSig(t, i)) : End While
        Return i
    End Function

    Function PrimEnd(t As List(Of String), i As Integer) As Integer
        If i >= t.Count Then Return t.Count - 1
        Dim n = NextSig(t, i)
        If t(i) = "(" Then Return Match(t, i)
        If n < t.Count AndAlso t(n) = "(" AndAlso IsWordChar(t(i)(0)) AndAlso Not NotFunctions.Contains(TokAt(t, i)) Then Return Match(t, n)
        While n + 1 < t.Count AndAlso t(n) = "." : i = NextSig(t, n) : n = NextSig(t, i) : End While
        Return i
    End Function

    Function IsStrOp(op As String, strParams As ICollection(Of String)) As Boolean
        op = op.Trim()
        Return op.StartsWith("'") OrElse (strParams IsNot Nothing AndAlso strParams.Contains(op))
    End Function

    ReadOnly Styles As New Dictionary(Of String, String) From {{"101", "%m/%d/%Y"}, {"103", "%d/%m/%Y"}, {"112", "%Y%m%d"}, {"120", "%Y-%m-%d %H:%i:%s"}}

    Function ConvertSql(ty As String, ex As String, style As String) As String
        Dim m = RegularExpressions.Regex.Match(ty, "^`?(\w+)`?\s*(\(.*\))?$")
        Dim b = m.Groups(1).Value.ToLowerInvariant(), size = m.Groups(2).Value.Replace(" ", "")
        ' Only styles 101, 103, 112 and 120 are mapped. Any other style is dropped, and the value
        ' goes through a plain CAST.
        If Styles.ContainsKey(style) Then
            If b.Contains("date") Then Return "STR_TO_DATE(" & ex & ", '" & Styles(style) & "')"
            If b.Contains("char") Then Return "DATE_FORMAT(" & ex & ", '" & Styles(style) & "')"
        End If
        Dim mt As String
        Select Case b
            ' Every integer type and bit become SIGNED, a 64-bit integer. So casting to int,
            ' smallint or tinyint raises no overflow at their limits, and bit keeps values other
            ' than 0 and 1, which SQL Server turns into 1.
            Case "int", "integer", "smallint", "tinyint", "bigint", "bit" : mt = "SIGNED"
            Case "float", "real" : mt = "DOUBLE"
            Case "decimal", "numeric" : mt = "DECIMAL" & If(size = "", "(18,0)", size)
            Case "datetime", "smalldatetime", "datetime2" : mt = "DATETIME"
            Case "date", "time" : mt = b.ToUpperInvariant()
            Case "char", "varchar", "nchar", "nvarchar", "text", "ntext"
                ' A char type without a length is cast with no size here, where SQL Server's CAST
                ' and CONVERT limit it to 30 characters.
                mt = "CHAR" & If(size = "" OrElse size.ToUpperInvariant() = "(MAX)", "", size)
            Case Else : mt = ty
        End Select
        Return "CAST(" & ex & " AS " & mt & ")"
    End Function

    ''' <summary>Parses EXEC [@rv =] proc [@name =] value [OUTPUT], ...; values are translated.</summary>
    Function ParseExec(t As List(Of String), strParams As ICollection(Of String)) As ProcCall
        Dim pc As New ProcCall, i = NextSig(t, NextSig(t, -1))
        If i < t.Count AndAlso t(i).StartsWith("@") AndAlso TokAt(t, NextSig(t, i)) = "=" Then
            pc.ReturnVar = t(i) : i = NextSig(t, NextSig(t, i))
        End If
        Dim nameEnd = i
        While TokAt(t, NextSig(t, nameEnd)) = "." : nameEnd = NextSig(t, NextSig(t, nameEnd)) : End While
        pc.Name = Unq(t(nameEnd))
        If NextSig(t, nameEnd) >= t.Count Then Return pc
        For Each a In SplitArgs(t, nameEnd + 1, t.Count - 1)
            Dim f = NextSig(a, -1), l = PrevSig(a, a.Count), arg As New ProcArg
            If f >= a.Count Then Continue For
            If TokAt(a, l) = "OUTPUT" OrElse TokAt(a, l) = "OUT" Then arg.Target = a(PrevSig(a, l)) : a.RemoveRange(l, a.Count - l)
            If a(f).StartsWith("@") AndAlso TokAt(a, NextSig(a, f)) = "=" Then
                arg.Name = a(f) : a.RemoveRange(0, NextSig(a, f) + 1)
            End If
            arg.Sql = Translate(a, strParams)
            pc.Args.Add(arg)
        Next
        Return pc
    End Function
End Module
