' Stands in for Microsoft SQL Server: reads the T-SQL the program sends (tokens, statements,
' procedures) and translates each statement to SQLite's dialect.

Friend Enum TokKind
    Word  ' keyword or plain identifier
    Name  ' [bracketed] or "quoted" identifier
    Str   ' 'text' or N'text'; Text holds the value
    Num
    Var   ' @name or @@name
    Op
End Enum

Friend Class Tok
    Public Kind As TokKind
    Public Text As String
    Public Start As Integer

    Function [Is](word As String) As Boolean
        Return Kind = TokKind.Word AndAlso String.Equals(Text, word, StringComparison.OrdinalIgnoreCase)
    End Function

    Function IsOp(op As String) As Boolean
        Return Kind = TokKind.Op AndAlso Text = op
    End Function
End Class

''' <summary>A parsed statement. Kind is one of: sql, if, block, declare, set, option, return, exec,
''' proc.</summary>
Friend Class Stmt
    Public Kind As String
    ''' <summary>SQL text, IF condition, SET/RETURN expression or SET option words.</summary>
    Public Toks As New List(Of Tok)
    ''' <summary>Block body; for IF the THEN and optional ELSE statement; for a procedure its body.</summary>
    Public Items As New List(Of Stmt)
    ''' <summary>Variable or procedure name.</summary>
    Public Name As String
    ''' <summary>DECLARE variables, EXEC arguments or procedure parameters.</summary>
    Public Params As New List(Of SqlParam)
    Public Line As Integer
    Public OrAlter As Boolean
    ''' <summary>A procedure's whole CREATE text, kept to run it later.</summary>
    Public Source As String
End Class

Friend Class SqlParam
    ''' <summary>Name without '@' (Nothing for a positional EXEC argument).</summary>
    Public Name As String
    Public Type As String
    Public Value As List(Of Tok)
End Class

''' <summary>Splits a batch into statements. T-SQL needs no semicolons, so a statement ends where the
''' next one starts (a statement keyword outside parentheses and CASE).</summary>
Friend Class Parser
    Private Shared ReadOnly StartWords As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
        "SELECT", "INSERT", "UPDATE", "DELETE", "IF", "ELSE", "BEGIN", "END", "DECLARE", "SET", "RETURN",
        "EXEC", "EXECUTE", "CREATE", "ALTER", "DROP"}

    Private ReadOnly _src As String
    Private ReadOnly _t As List(Of Tok)
    Private _p As Integer

    Sub New(src As String)
        _src = src
        _t = Sql.Tokenize(src)
    End Sub

    Private ReadOnly Property AtEnd As Boolean
        Get
            Return _p >= _t.Count
        End Get
    End Property

    Private ReadOnly Property Cur As Tok
        Get
            Return If(_p < _t.Count, _t(_p), New Tok With {.Kind = TokKind.Op, .Text = "", .Start = _src.Length})
        End Get
    End Property

    Private Function Peek(offset As Integer) As Tok
        Return If(_p + offset < _t.Count, _t(_p + offset), New Tok With {.Kind = TokKind.Op, .Text = ""})
    End Function

    Private Function Syntax() As SqlError
        If AtEnd Then Return New SqlError(102, "Incorrect syntax near the end of the batch.")
        Return New SqlError(102, $"Incorrect syntax near '{Cur.Text}'.")
    End Function

    Private Function IsStart(t As Tok) As Boolean
        Return t.Kind = TokKind.Word AndAlso StartWords.Contains(t.Text)
    End Function

    Function ParseBatch() As List(Of Stmt)
        Dim list As New List(Of Stmt)
        Do
            While Cur.IsOp(";")
                _p += 1
            End While
            If AtEnd Then Return list
            list.Add(ParseStmt())
        Loop
    End Function

    Private Function ParseStmt() As Stmt
        While Cur.IsOp(";")
            _p += 1
        End While
        Dim t = Cur
        Dim s As New Stmt With {.Line = _src.Substring(0, Math.Min(t.Start, _src.Length)).Split(ChrW(10)).Length}
        If t.Is("IF") Then
            _p += 1
            s.Kind = "if"
            s.Toks = ReadExpr(False)
            s.Items.Add(ParseStmt())
            While Cur.IsOp(";")
                _p += 1
            End While
            If Cur.Is("ELSE") Then _p += 1 : s.Items.Add(ParseStmt())
        ElseIf t.Is("BEGIN") Then
            _p += 1
            s.Kind = "block"
            Do
                While Cur.IsOp(";")
                    _p += 1
                End While
                If AtEnd Then Throw Syntax()
                If Cur.Is("END") Then _p += 1 : Exit Do
                s.Items.Add(ParseStmt())
            Loop
        ElseIf t.Is("DECLARE") Then
            _p += 1
            s.Kind = "declare"
            Do
                If Cur.Kind <> TokKind.Var Then Throw Syntax()
                Dim v As New SqlParam With {.Name = Cur.Text.Substring(1)}
                _p += 1
                If Cur.Is("AS") Then _p += 1
                v.Type = ReadType()
                If Cur.IsOp("=") Then _p += 1 : v.Value = ReadExpr(True)
                s.Params.Add(v)
                If Not Cur.IsOp(",") Then Exit Do
                _p += 1
            Loop
        ElseIf t.Is("SET") AndAlso Peek(1).Kind = TokKind.Var Then
            s.Kind = "set"
            s.Name = Peek(1).Text.Substring(1)
            _p += 2
            If Not Cur.IsOp("=") Then Throw Syntax()
            _p += 1
            s.Toks = ReadExpr(False)
        ElseIf t.Is("SET") Then
            _p += 1
            s.Kind = "option"
            Do Until AtEnd OrElse Cur.IsOp(";") OrElse IsStart(Cur)
                s.Toks.Add(Cur)
                _p += 1
                If s.Toks.Last().Is("ON") OrElse s.Toks.Last().Is("OFF") Then Exit Do
            Loop
        ElseIf t.Is("RETURN") Then
            _p += 1
            s.Kind = "return"
            s.Toks = ReadExpr(False)
        ElseIf t.Is("EXEC") OrElse t.Is("EXECUTE") Then
            _p += 1
            s.Kind = "exec"
            s.Name = ReadObjectName()
            Do Until AtEnd OrElse Cur.IsOp(";") OrElse IsStart(Cur)
                Dim a As New SqlParam
                If Cur.Kind = TokKind.Var AndAlso Peek(1).IsOp("=") Then a.Name = Cur.Text.Substring(1) : _p += 2
                a.Value = ReadExpr(True)
                s.Params.Add(a)
                If Not Cur.IsOp(",") Then Exit Do
                _p += 1
            Loop
        ElseIf (t.Is("CREATE") OrElse t.Is("ALTER")) AndAlso (IsProcWord(Peek(1)) OrElse (Peek(1).Is("OR") AndAlso IsProcWord(Peek(3)))) Then
            ' A CREATE PROCEDURE that follows other statements in the batch is accepted here,
            ' while SQL Server rejects it with error 111 because it must be the first statement of
            ' its batch.
            ParseProcedure(s)
        ElseIf t.Is("SELECT") OrElse t.Is("INSERT") OrElse t.Is("UPDATE") OrElse t.Is("DELETE") OrElse
               t.Is("CREATE") OrElse t.Is("ALTER") OrElse t.Is("DROP") Then
            s.Kind = "sql"
            s.Toks = ReadSql()
        Else
            ' Only statements that start with a word in StartWords are read, so WHILE, PRINT or
            ' TRUNCATE TABLE end here with error 102 in this stub, while SQL Server runs them.
            Throw Syntax()
        End If
        Return s
    End Function

    Private Shared Function IsProcWord(t As Tok) As Boolean
        Return t.Is("PROC") OrElse t.Is("PROCEDURE")
    End Function

    ''' <summary>CREATE [OR ALTER] PROCEDURE name @p type [= default], ... AS body: the body is
    ''' the rest of the batch.</summary>
    Private Sub ParseProcedure(s As Stmt)
        s.Kind = "proc"
        s.Source = _src.Substring(Cur.Start)
        s.OrAlter = Cur.Is("ALTER") OrElse Peek(1).Is("OR")
        _p += If(Peek(1).Is("OR"), 4, 2)
        s.Name = ReadObjectName()
        Dim paren = Cur.IsOp("(")
        If paren Then _p += 1
        While Cur.Kind = TokKind.Var
            Dim p As New SqlParam With {.Name = Cur.Text.Substring(1)}
            _p += 1
            If Cur.Is("AS") Then _p += 1
            p.Type = ReadType()
            If Cur.IsOp("=") Then
                _p += 1
                p.Value = New List(Of Tok) From {Cur}
                If Cur.IsOp("-") Then _p += 1 : p.Value.Add(Cur)
                _p += 1
            End If
            s.Params.Add(p)
            If Not Cur.IsOp(",") Then Exit While
            _p += 1
        End While
        If paren Then
            If Not Cur.IsOp(")") Then Throw Syntax()
            _p += 1
        End If
        If Not Cur.Is("AS") Then Throw Syntax()
        _p += 1
        s.Items = ParseBatch()
    End Sub

    ''' <summary>A type name such as int or nvarchar(255), lower case.</summary>
    Private Function ReadType() As String
        If Cur.Kind <> TokKind.Word Then Throw Syntax()
        Dim sb As New StringBuilder(Cur.Text.ToLowerInvariant())
        _p += 1
        If Cur.IsOp("(") Then
            Do
                sb.Append(Cur.Text.ToLowerInvariant())
                _p += 1
            Loop Until AtEnd OrElse _t(_p - 1).IsOp(")")
        End If
        Return sb.ToString()
    End Function

    ''' <summary>An object name, [dbo]./dbo. prefix dropped.</summary>
    Private Function ReadObjectName() As String
        Dim name = Cur.Text
        If Cur.Kind <> TokKind.Word AndAlso Cur.Kind <> TokKind.Name Then Throw Syntax()
        _p += 1
        While Cur.IsOp(".") AndAlso (Peek(1).Kind = TokKind.Word OrElse Peek(1).Kind = TokKind.Name)
            ' Each dot replaces the name with the part after it, so any database or schema prefix
            ' is dropped, not only dbo; SQL Server keeps a.T and b.T apart, here they are one
            ' name.
            name = Peek(1).Text
            _p += 2
        End While
        Return name
    End Function

    ''' <summary>An expression: up to the next statement (or comma) outside parentheses and CASE.</summary>
    Private Function ReadExpr(stopAtComma As Boolean) As List(Of Tok)
        Dim list As New List(Of Tok)
        Dim depth = 0, caseDepth = 0
        Do Until AtEnd
            Dim t = Cur
            If depth = 0 AndAlso caseDepth = 0 AndAlso (t.IsOp(";") OrElse IsStart(t) OrElse (stopAtComma AndAlso t.IsOp(","))) Then Exit Do
            If t.IsOp(")") AndAlso depth = 0 Then Exit Do
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If t.Is("CASE") Then caseDepth += 1
            If t.Is("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            list.Add(t)
            _p += 1
        Loop
        Return list
    End Function

    ''' <summary>A SELECT/INSERT/UPDATE/DELETE/DDL statement. Statement words that belong to it
    ''' (UPDATE ... SET, INSERT ... SELECT, UNION SELECT, ON DELETE) don't end it.</summary>
    Private Function ReadSql() As List(Of Tok)
        Dim first = Cur
        Dim list As New List(Of Tok) From {first}
        _p += 1
        Dim depth = 0, caseDepth = 0, seenSet = False, seenValues = False
        Do Until AtEnd
            Dim t = Cur, prev = list.Last()
            If depth = 0 AndAlso t.IsOp(";") Then Exit Do
            If depth = 0 AndAlso caseDepth = 0 AndAlso IsStart(t) Then
                Dim belongs = prev.Is("ON") OrElse prev.Is("UNION") OrElse prev.Is("ALL") OrElse prev.Is("EXCEPT") OrElse prev.Is("INTERSECT") OrElse
                    (t.Is("SET") AndAlso first.Is("UPDATE") AndAlso Not seenSet) OrElse
                    (t.Is("SELECT") AndAlso first.Is("INSERT") AndAlso Not seenValues)
                If Not belongs Then Exit Do
                If t.Is("SET") Then seenSet = True
                If t.Is("SELECT") Then seenValues = True
            End If
            If t.IsOp("(") Then depth += 1
            If t.IsOp(")") Then depth -= 1
            If t.Is("CASE") Then caseDepth += 1
            If t.Is("END") AndAlso caseDepth > 0 Then caseDepth -= 1
            If t.Is("VALUES") Then seenValues = True
            list.Add(t)
            _p += 1
        Loop
        Return list
    End Function
End Class

''' <summary>Tokens, value formats and the translation of one statement to SQLite.</summary>
Friend Module Sql
    ''' <summary>Collation of text columns: case-insensitive like SQL Server's default.</summary>
    Public Const TextCollation As String = "CI_AS"
    ''' <summary>Dates are stored as text in this format, so they compare in order.</summary>
    Public Const DateFormat As String = "yyyy-MM-dd HH:mm:ss.fff"
    Private Const NowSql As String = "(strftime('%Y-%m-%d %H:%M:%f','now','localtime'))"
    Private ReadOnly GuidText As New Regex("^\{?[0-9a-fA-F]{8}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{4}-[0-9a-fA-F]{12}\}?$")
    Private ReadOnly TextTypes As New HashSet(Of String) From {"nvarchar", "varchar", "nchar", "char", "ntext", "text", "sysname"}

    Function FormatDate(d As DateTime) As String
        Return d.ToString(DateFormat, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Text in Guid form is a uniqueidentifier: stored and compared as the 16 bytes of
    ''' Guid.ToByteArray, as SQL Server converts it implicitly.</summary>
    Function IsGuidText(v As Object) As Boolean
        Return TypeOf v Is String AndAlso GuidText.IsMatch(DirectCast(v, String))
    End Function

    Function Tokenize(src As String) As List(Of Tok)
        Dim toks As New List(Of Tok)
        Dim i = 0
        While i < src.Length
            Dim c = src(i)
            Dim nxt = If(i + 1 < src.Length, src(i + 1), ChrW(0))
            If Char.IsWhiteSpace(c) Then
                i += 1
                Continue While
            End If
            If c = "-"c AndAlso nxt = "-"c Then
                While i < src.Length AndAlso src(i) <> ChrW(10)
                    i += 1
                End While
                Continue While
            End If
            If c = "/"c AndAlso nxt = "*"c Then
                Dim close = src.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(close < 0, src.Length, close + 2)
                Continue While
            End If
            Dim t As New Tok With {.Start = i}
            If (c = "N"c OrElse c = "n"c) AndAlso nxt = "'"c Then i += 1 : c = "'"c
            If c = "'"c Then
                Dim sb As New StringBuilder
                i += 1
                Do
                    If i >= src.Length Then Throw New SqlError(105, "Unclosed quotation mark after the character string '" & sb.ToString() & "'.")
                    If src(i) = "'"c Then
                        If i + 1 < src.Length AndAlso src(i + 1) = "'"c Then
                            sb.Append("'"c) : i += 2
                        Else
                            i += 1 : Exit Do
                        End If
                    Else
                        sb.Append(src(i)) : i += 1
                    End If
                Loop
                t.Kind = TokKind.Str : t.Text = sb.ToString()
            ElseIf c = "["c OrElse c = """"c Then
                ' The identifier ends at the first closing ] or " here, while SQL Server reads ]]
                ' inside brackets and "" inside quotes as one escaped character.
                Dim close = src.IndexOf(If(c = "["c, "]"c, """"c), i + 1)
                If close < 0 Then Throw New SqlError(105, "Unclosed quotation mark or bracket.")
                t.Kind = TokKind.Name : t.Text = src.Substring(i + 1, close - i - 1)
                i = close + 1
            ElseIf c = "@"c OrElse Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                Dim j = i + 1
                While j < src.Length AndAlso (Char.IsLetterOrDigit(src(j)) OrElse "_@#$".IndexOf(src(j)) >= 0)
                    j += 1
                End While
                t.Kind = If(c = "@"c, TokKind.Var, TokKind.Word) : t.Text = src.Substring(i, j - i)
                i = j
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso Char.IsDigit(nxt)) Then
                Dim m = Regex.Match(src.Substring(i), "^(\d*\.?\d*([eE][-+]?\d+)?)")
                t.Kind = TokKind.Num : t.Text = m.Value
                i += m.Length
            Else
                Dim two = If(i + 1 < src.Length, src.Substring(i, 2), "")
                t.Kind = TokKind.Op
                t.Text = If(two = "<=" OrElse two = ">=" OrElse two = "<>" OrElse two = "!=" OrElse two = "||", two, c.ToString())
                i += t.Text.Length
            End If
            toks.Add(t)
        End While
        Return toks
    End Function

    Private Function Quote(name As String) As String
        Return """" & name.Replace("""", """""") & """"
    End Function

    Private Function IsDbo(t As Tok) As Boolean
        Return (t.Kind = TokKind.Word OrElse t.Kind = TokKind.Name) AndAlso String.Equals(t.Text, "dbo", StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>A literal in SQLite syntax.</summary>
    Function Literal(value As String) As String
        If IsGuidText(value) Then
            Return "X'" & Convert.ToHexString(Guid.Parse(value).ToByteArray()) & "'"
        End If
        Return "'" & value.Replace("'", "''") & "'"
    End Function

    ''' <summary>Translates one statement or expression. isText tells whether an @variable holds text
    ''' (for + between strings, which SQLite writes ||).</summary>
    Function Translate(toks As List(Of Tok), Optional isText As Func(Of String, Boolean) = Nothing) As String
        Dim sb As New StringBuilder
        Dim depth = 0
        Dim limits As New List(Of KeyValuePair(Of Integer, String))
        Dim i = 0
        While i < toks.Count
            Dim t = toks(i)
            Dim prev = If(i > 0, toks(i - 1), Nothing)
            Dim nx = If(i + 1 < toks.Count, toks(i + 1), Nothing)
            Dim out = t.Text
            Select Case t.Kind
                Case TokKind.Name
                    If IsDbo(t) AndAlso nx IsNot Nothing AndAlso nx.IsOp(".") Then i += 2 : Continue While
                    out = Quote(t.Text)
                Case TokKind.Word
                    If IsDbo(t) AndAlso nx IsNot Nothing AndAlso nx.IsOp(".") Then i += 2 : Continue While
                    If t.Is("TOP") AndAlso prev IsNot Nothing AndAlso (prev.Is("SELECT") OrElse prev.Is("DISTINCT")) AndAlso nx IsNot Nothing Then
                        ' TOP n / TOP (n) becomes LIMIT n at the end of this SELECT
                        Dim n As String
                        If nx.IsOp("(") Then
                            Dim close = i + 2
                            While close < toks.Count AndAlso Not toks(close).IsOp(")")
                                close += 1
                            End While
                            n = Translate(toks.GetRange(i + 2, close - i - 2), isText)
                            i = close + 1
                        Else
                            n = Translate(toks.GetRange(i + 1, 1), isText)
                            i += 2
                        End If
                        limits.Add(New KeyValuePair(Of Integer, String)(depth, n))
                        Continue While
                    End If
                    If (t.Is("GETDATE") OrElse t.Is("NEWID")) AndAlso nx IsNot Nothing AndAlso nx.IsOp("(") Then
                        out = If(t.Is("NEWID"), "(randomblob(16))", NowSql)
                        i += 2
                    End If
                    ' OBJECT_ID becomes 1 when a name matches and NULL otherwise, instead of the
                    ' object's id as in SQL Server, so it only serves IS NULL tests; with a second
                    ' argument such as N'U' this form does not match and the call passes through
                    ' untranslated.
                    If t.Is("OBJECT_ID") AndAlso i + 3 < toks.Count AndAlso toks(i + 2).Kind = TokKind.Str AndAlso toks(i + 3).IsOp(")") Then
                        ' OBJECT_ID('[dbo].[name]') is not NULL when a table, index or procedure has that name
                        Dim name = Literal(toks(i + 2).Text.Split("."c).Last().Trim("["c, "]"c))
                        out = $"(SELECT 1 FROM sqlite_master WHERE name = {name} COLLATE NOCASE UNION ALL SELECT 1 FROM __procedures WHERE name = {name})"
                        i += 3
                    End If
                Case TokKind.Str
                    out = Literal(t.Text)
                Case TokKind.Var
                    If t.Text.Equals("@@ROWCOUNT", StringComparison.OrdinalIgnoreCase) Then out = "@__rowcount"
                Case TokKind.Op
                    If t.Text = "(" Then depth += 1
                    If t.Text = ")" Then
                        AppendLimits(sb, limits, depth)
                        depth -= 1
                    End If
                    ' Only a string literal or a text @variable next to + turns it into ||, so
                    ' text column + text column stays numeric addition in SQLite, while SQL Server
                    ' concatenates.
                    If t.Text = "+" AndAlso (IsTextOperand(prev, isText) OrElse IsTextOperand(nx, isText)) Then out = "||"
            End Select
            sb.Append(out).Append(" "c)
            i += 1
        End While
        AppendLimits(sb, limits, 0)
        Return sb.ToString()
    End Function

    Private Sub AppendLimits(sb As StringBuilder, limits As List(Of KeyValuePair(Of Integer, String)), depth As Integer)
        For Each l In limits.Where(Function(x) x.Key = depth).ToList()
            sb.Append("LIMIT ").Append(l.Value)
            limits.Remove(l)
        Next
    End Sub

    Private Function IsTextOperand(t As Tok, isText As Func(Of String, Boolean)) As Boolean
        If t Is Nothing Then Return False
        Return t.Kind = TokKind.Str OrElse (t.Kind = TokKind.Var AndAlso isText IsNot Nothing AndAlso isText(t.Text.Substring(1)))
    End Function

    ''' <summary>CREATE TABLE: SQL Server column types are kept as declared (they type the results);
    ''' (max) becomes (-1); an IDENTITY column becomes SQLite's integer row id; text columns compare
    ''' case-insensitively.</summary>
    Function TranslateCreateTable(toks As List(Of Tok)) As String
        Dim open = toks.FindIndex(Function(x) x.IsOp("("))
        If open < 0 Then Throw New SqlError(102, "Incorrect syntax near the end of the batch.")
        Dim sb As New StringBuilder(Translate(toks.GetRange(0, open)))
        sb.Append("("c)
        Dim depth = 0, partStart = open + 1
        Dim parts As New List(Of List(Of Tok))
        For i = open To toks.Count - 1
            If toks(i).IsOp("(") Then depth += 1
            If toks(i).IsOp(")") Then depth -= 1
            If (depth = 1 AndAlso toks(i).IsOp(",")) OrElse depth = 0 Then
                parts.Add(toks.GetRange(partStart, i - partStart))
                partStart = i + 1
            End If
            If depth = 0 Then Exit For
        Next
        For Each part In parts
            If part.Count = 0 Then Continue For
            If part IsNot parts(0) Then sb.Append(", ")
            Dim head = part(0)
            If head.Is("CONSTRAINT") OrElse head.Is("PRIMARY") OrElse head.Is("FOREIGN") OrElse head.Is("UNIQUE") OrElse head.Is("CHECK") Then
                sb.Append(Translate(part))
                Continue For
            End If
            ' column: name type[(args)] constraints
            Dim typeEnd = 2
            If part.Count > 2 AndAlso part(2).IsOp("(") Then
                typeEnd = part.FindIndex(2, Function(x) x.IsOp(")")) + 1
            End If
            Dim type = String.Concat(part.GetRange(1, typeEnd - 1).Select(Function(x) x.Text)).ToLowerInvariant().Replace("(max)", "(-1)")
            Dim rest = part.GetRange(typeEnd, part.Count - typeEnd)
            Dim identity = rest.FindIndex(Function(x) x.Is("IDENTITY"))
            If identity >= 0 Then
                Dim identityEnd = identity + 1
                ' IDENTITY(seed, increment) is removed whole, so numbering follows SQLite's row
                ' id, whatever seed and increment SQL Server would use.
                If identityEnd < rest.Count AndAlso rest(identityEnd).IsOp("(") Then identityEnd = rest.FindIndex(identityEnd, Function(x) x.IsOp(")")) + 1
                rest.RemoveRange(identity, identityEnd - identity)
                type = "integer"
            End If
            Dim constraints = Translate(rest)
            If identity >= 0 Then constraints = Regex.Replace(constraints, "\bKEY\b", "KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            sb.Append(Quote(head.Text)).Append(" "c).Append(type).Append(" "c).Append(constraints)
            If TextTypes.Contains(type.Split("("c)(0)) Then sb.Append(" COLLATE ").Append(TextCollation)
        Next
        sb.Append(")"c)
        Return sb.ToString()
    End Function

    ''' <summary>The wire type for a declared column type.</summary>
    Function KindOf(declared As String) As ColKind
        Select Case declared.Split("("c)(0).Trim().ToLowerInvariant()
            Case "uniqueidentifier" : Return ColKind.Guid
            Case "bit" : Return ColKind.Bit
            Case "tinyint" : Return ColKind.TinyInt
            Case "smallint" : Return ColKind.SmallInt
            Case "int", "integer" : Return ColKind.Int
            Case "bigint" : Return ColKind.BigInt
            Case "real" : Return ColKind.Real
            ' decimal, numeric and money columns are sent as float, so the client reads a Double
            ' where SQL Server would give a Decimal.
            Case "float", "decimal", "numeric", "money", "smallmoney" : Return ColKind.Float
            ' Every date and time type is sent as datetime: a time column reads as a DateTime
            ' instead of a TimeSpan, datetimeoffset loses its offset, and fractions finer than
            ' 1/300 second are rounded.
            Case "datetime", "datetime2", "smalldatetime", "date", "datetimeoffset", "time" : Return ColKind.DateTime
            Case "varbinary", "binary", "image" : Return ColKind.VarBinary
            Case Else : Return ColKind.NVarChar
        End Select
    End Function

    Private ReadOnly DateText As New Regex("^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}\.\d{3}$")

    ''' <summary>The wire type of an expression column, from its values: integers int (bigint when
    ''' out of range), reals float, text nvarchar (datetime when all are stored dates), 16-byte
    ''' blobs uniqueidentifier; int when all are NULL.</summary>
    Function InferKind(values As IEnumerable(Of Object)) As ColKind
        ' SQL Server types an expression column from the expression itself, but here the type
        ' comes from the rows returned, so one query can report int for one result and bigint or
        ' nvarchar for another.
        Dim present = values.Where(Function(v) v IsNot Nothing).ToList()
        If present.Count = 0 Then Return ColKind.Int
        If present.All(Function(v) TypeOf v Is String) Then
            Return If(present.All(Function(v) DateText.IsMatch(DirectCast(v, String))), ColKind.DateTime, ColKind.NVarChar)
        End If
        If present.Any(Function(v) TypeOf v Is String) Then Return ColKind.NVarChar
        If present.All(Function(v) TypeOf v Is Long) Then
            Return If(present.All(Function(v) CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue), ColKind.Int, ColKind.BigInt)
        End If
        If present.All(Function(v) TypeOf v Is Long OrElse TypeOf v Is Double) Then Return ColKind.Float
        If present.All(Function(v) TypeOf v Is Byte() AndAlso DirectCast(v, Byte()).Length = 16) Then Return ColKind.Guid
        Return ColKind.VarBinary
    End Function
End Module
