' Stands in for Microsoft SQL Server: runs batches, sp_executesql and stored procedures (kept in the
' SQLite file) statement by statement, with variables, IF/ELSE, transactions and result sets.

''' <summary>Variables and state of one batch, sp_executesql call or procedure call.</summary>
Friend Class Scope
    Public ReadOnly Vars As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
    Public ReadOnly Types As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Public RowCount As Long
    Public NoCount As Boolean
    Public InProc As Boolean
    Public ProcName As String = ""
    Public ReturnValue As Integer
    Public Returned As Boolean

    Function IsText(name As String) As Boolean
        Dim v As Object = Nothing, t As String = Nothing
        If Vars.TryGetValue(name, v) AndAlso TypeOf v Is String Then Return True
        Return Types.TryGetValue(name, t) AndAlso Sql.KindOf(t) = ColKind.NVarChar
    End Function
End Class

''' <summary>One client connection's view of the database: its own SQLite connection (so its
''' transaction is its own), SET NOCOUNT and the reply being written.</summary>
Friend Class Engine
    Implements IDisposable

    Private ReadOnly _db As SqliteConnection
    Private _transactionId As Long
    Public Out As TdsWriter
    Public NoCount As Boolean

    Sub New(path As String)
        _db = New SqliteConnection($"Data Source={path};Foreign Keys=True;Pooling=False")
        _db.Open()
        ' A lock wait here ends with an error after 30 seconds, whereas SQL Server by default
        ' waits for a lock without any time limit.
        Exec("PRAGMA busy_timeout = 30000")
        _db.CreateCollation(TextCollation, Function(a, b) String.Compare(a, b, CultureInfo.InvariantCulture,
            CompareOptions.IgnoreCase Or CompareOptions.IgnoreKanaType Or CompareOptions.IgnoreWidth))
    End Sub

    ''' <summary>Once per database file: write-ahead log (readers don't wait for a writer) and the
    ''' table that keeps procedures.</summary>
    Shared Sub PrepareFile(path As String)
        Using e As New Engine(path)
            e.Exec("PRAGMA journal_mode=WAL")
            e.Exec("CREATE TABLE IF NOT EXISTS __procedures (name TEXT PRIMARY KEY COLLATE NOCASE, source TEXT NOT NULL)")
        End Using
    End Sub

    ''' <summary>Closing the SQLite connection rolls back a transaction the client left open.</summary>
    Sub Dispose() Implements IDisposable.Dispose
        _db.Dispose()
    End Sub

    Private Function Exec(sqlText As String, ParamArray values As Object()) As Object
        Using cmd = _db.CreateCommand()
            cmd.CommandText = sqlText
            For i = 0 To values.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, values(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ' ---- transactions (transaction-manager requests) ----

    ReadOnly Property InTransaction As Boolean
        Get
            Return raw.sqlite3_get_autocommit(_db.Handle) = 0
        End Get
    End Property

    ''' <summary>BEGIN IMMEDIATE: the transaction holds the write lock from the start, so its later
    ''' writes can't fail on another connection's commit.</summary>
    Sub Begin()
        ' SQLite lets only one connection of a file write at a time, so a second connection's
        ' Begin waits, up to the busy timeout, until this transaction ends; SQL Server would let
        ' both transactions start and run side by side.
        If Not InTransaction Then Exec("BEGIN IMMEDIATE")
        _transactionId += 1
        Out.EnvChangeBytes(8, BitConverter.GetBytes(_transactionId), {})
    End Sub

    Sub Commit()
        If InTransaction Then Exec("COMMIT")
        Out.EnvChangeBytes(9, {}, BitConverter.GetBytes(_transactionId))
    End Sub

    Sub Rollback()
        If InTransaction Then Exec("ROLLBACK")
        Out.EnvChangeBytes(10, {}, BitConverter.GetBytes(_transactionId))
    End Sub

    ''' <summary>A pooled connection's reset: open transaction rolled back, options back to default.</summary>
    Sub Reset()
        If InTransaction Then Exec("ROLLBACK")
        NoCount = False
    End Sub

    ' ---- requests ----

    Sub RunBatch(text As String)
        Dim scope As New Scope With {.NoCount = NoCount}
        Dim stmts As List(Of Stmt)
        Try
            stmts = New Parser(text).ParseBatch()
        Catch ex As SqlError
            WriteError(ex, scope, 1)
            Return
        End Try
        Run(stmts, scope)
        NoCount = scope.NoCount
    End Sub

    ''' <summary>sp_executesql: the statement text with its typed parameters.</summary>
    Sub ExecuteSql(text As String, params As List(Of KeyValuePair(Of String, Object)))
        Dim scope As New Scope With {.NoCount = NoCount, .InProc = True}
        For Each p In params
            scope.Vars(p.Key.TrimStart("@"c)) = p.Value
        Next
        Try
            Run(New Parser(text).ParseBatch(), scope)
        Catch ex As SqlError
            WriteError(ex, scope, 1)
        End Try
        Out.ReturnStatus(0)
        Out.Done(TdsWriter.TokDoneProc, TdsWriter.DoneMore, 0, 0)
    End Sub

    ''' <summary>A procedure called by name (CommandType.StoredProcedure).</summary>
    Sub ExecuteProcedure(name As String, params As List(Of KeyValuePair(Of String, Object)))
        Dim caller As New Scope With {.NoCount = NoCount}
        Dim args = params.Select(Function(p) New SqlParam With {.Name = p.Key.TrimStart("@"c)}).ToList()
        Dim result = 0
        Try
            result = CallProcedure(name, args, params.Select(Function(p) p.Value).ToList(), caller)
        Catch ex As SqlError
            WriteError(ex, caller, 1)
        End Try
        Out.ReturnStatus(result)
        Out.Done(TdsWriter.TokDoneProc, TdsWriter.DoneMore, 0, 0)
    End Sub

    Private Sub WriteError(ex As SqlError, scope As Scope, line As Integer)
        Out.Error(ex.Number, ex.Message, scope.ProcName, line)
        Out.Done(If(scope.InProc, TdsWriter.TokDoneInProc, TdsWriter.TokDone), TdsWriter.DoneError Or TdsWriter.DoneMore, 0, 0)
    End Sub

    ' ---- statements ----

    Private Sub Run(stmts As List(Of Stmt), scope As Scope)
        For Each s In stmts
            If scope.Returned Then Exit For
            Try
                RunStmt(s, scope)
            Catch ex As SqlError
                ' As in SQL Server, a failed statement is reported and the batch goes on.
                WriteError(ex, scope, s.Line)
            End Try
        Next
    End Sub

    Private Sub RunStmt(s As Stmt, scope As Scope)
        Select Case s.Kind
            Case "block"
                Run(s.Items, scope)
            Case "if"
                If CLng(Eval($"CASE WHEN {Sql.Translate(s.Toks, AddressOf scope.IsText)} THEN 1 ELSE 0 END", scope)) = 1 Then
                    Run(s.Items.Take(1).ToList(), scope)
                ElseIf s.Items.Count > 1 Then
                    Run(s.Items.Skip(1).ToList(), scope)
                End If
            Case "declare"
                For Each v In s.Params
                    scope.Types(v.Name) = v.Type
                    scope.Vars(v.Name) = If(v.Value Is Nothing, DBNull.Value, EvalToks(v.Value, scope))
                Next
            Case "set"
                ' SET neither checks that the variable was declared nor converts the value to the
                ' type DECLARE recorded, unlike SQL Server, which raises error 137 for an
                ' undeclared variable and converts the value on assignment.
                scope.Vars(s.Name) = EvalToks(s.Toks, scope)
            Case "option"
                ' Only SET NOCOUNT has an effect here; any other SET option is accepted and
                ' ignored, while SQL Server applies it.
                If s.Toks.Count = 2 AndAlso s.Toks(0).Is("NOCOUNT") Then scope.NoCount = s.Toks(1).Is("ON")
            Case "return"
                scope.ReturnValue = If(s.Toks.Count = 0, 0, CInt(EvalToks(s.Toks, scope)))
                scope.Returned = True
            Case "exec"
                Dim values = s.Params.Select(Function(a) If(a.Value.Count = 1 AndAlso a.Value(0).Is("DEFAULT"), Nothing, EvalToks(a.Value, scope))).ToList()
                Dim result = CallProcedure(s.Name, s.Params, values, scope)
                Out.ReturnStatus(result)
                Out.Done(TdsWriter.TokDoneProc, TdsWriter.DoneMore, 0, 0)
            Case "proc"
                CreateProcedure(s)
            Case "sql"
                RunSql(s.Toks, scope)
        End Select
    End Sub

    Private Function EvalToks(toks As List(Of Tok), scope As Scope) As Object
        Return Eval(Sql.Translate(toks, AddressOf scope.IsText), scope)
    End Function

    Private Function Eval(expression As String, scope As Scope) As Object
        Dim result = Query("SELECT " & expression, scope)
        Return If(result.Rows.Count > 0, If(result.Rows(0)(0), DBNull.Value), DBNull.Value)
    End Function

    ''' <summary>One SELECT/INSERT/UPDATE/DELETE/DDL statement; a SELECT's rows are sent as a result set.</summary>
    Private Sub RunSql(toks As List(Of Tok), scope As Scope)
        Dim first = toks(0)
        Dim text = If(first.Is("CREATE") AndAlso toks.Count > 1 AndAlso toks(1).Is("TABLE"),
                      Sql.TranslateCreateTable(toks), Sql.Translate(toks, AddressOf scope.IsText))
        Dim cmd = If(first.Is("SELECT"), TdsWriter.CmdSelect, If(first.Is("INSERT"), TdsWriter.CmdInsert,
                  If(first.Is("UPDATE"), TdsWriter.CmdUpdate, If(first.Is("DELETE"), TdsWriter.CmdDelete, 0))))
        Dim result = Query(text, scope)
        Dim count = If(cmd = TdsWriter.CmdSelect, result.Rows.Count, If(cmd = 0, 0, result.Changes))
        If result.Columns IsNot Nothing Then
            Out.ColMetadata(result.Columns)
            For Each row In result.Rows
                Out.Row(result.Columns, row)
            Next
        End If
        scope.RowCount = count
        Out.Done(If(scope.InProc, TdsWriter.TokDoneInProc, TdsWriter.TokDone),
                 TdsWriter.DoneMore Or If(scope.NoCount OrElse cmd = 0, 0, TdsWriter.DoneCount), cmd, count)
    End Sub

    Private Class Result
        Public Columns As List(Of ResultColumn)
        Public ReadOnly Rows As New List(Of Object())
        Public Changes As Integer
    End Class

    ''' <summary>Runs one SQLite statement with the scope's variables bound. Result columns are typed
    ''' from their declared types (or, for expressions, from the values).</summary>
    Private Function Query(text As String, scope As Scope) As Result
        Dim declared As New List(Of String)
        Dim names As New List(Of String)
        Dim stmt As sqlite3_stmt = Nothing
        If raw.sqlite3_prepare_v2(_db.Handle, text, stmt) <> 0 Then
            Dim message = raw.sqlite3_errmsg(_db.Handle).utf8_to_string()
            stmt?.Dispose()
            Throw Failure(message)
        End If
        Using stmt
            For i = 0 To raw.sqlite3_column_count(stmt) - 1
                declared.Add(raw.sqlite3_column_decltype(stmt, i).utf8_to_string())
            Next
            For i = 1 To raw.sqlite3_bind_parameter_count(stmt)
                names.Add(raw.sqlite3_bind_parameter_name(stmt, i).utf8_to_string())
            Next
        End Using
        Dim result As New Result
        Using cmd = _db.CreateCommand()
            cmd.CommandText = text
            For Each name In names
                Dim value As Object = Nothing
                If name = "@__rowcount" Then
                    value = scope.RowCount
                ElseIf Not scope.Vars.TryGetValue(name.Substring(1), value) Then
                    Throw New SqlError(137, $"Must declare the scalar variable ""{name}"".")
                End If
                cmd.Parameters.AddWithValue(name, If(Sql.IsGuidText(value), Guid.Parse(CStr(value)).ToByteArray(), If(value, DBNull.Value)))
            Next
            Try
                Using r = cmd.ExecuteReader()
                    While r.Read()
                        Dim row(r.FieldCount - 1) As Object
                        For i = 0 To r.FieldCount - 1
                            row(i) = If(r.IsDBNull(i), Nothing, r.GetValue(i))
                        Next
                        result.Rows.Add(row)
                    End While
                    If r.FieldCount > 0 Then
                        result.Columns = New List(Of ResultColumn)
                        For i = 0 To r.FieldCount - 1
                            Dim index = i
                            Dim column As New ResultColumn With {.Name = r.GetName(i),
                                .Kind = If(declared(i) IsNot Nothing, Sql.KindOf(declared(i)), Sql.InferKind(result.Rows.Select(Function(v) v(index))))}
                            ' A text column is sent as a max type only when some value in this
                            ' result is longer than 4000 characters; SQL Server decides this by
                            ' the column's declared type, whatever the values are.
                            If column.Kind = ColKind.NVarChar Then column.Plp = result.Rows.Any(Function(v) v(index) IsNot Nothing AndAlso TdsWriter.AsText(v(index)).Length > 4000)
                            If column.Kind = ColKind.VarBinary Then column.Plp = result.Rows.Any(Function(v) TypeOf v(index) Is Byte() AndAlso DirectCast(v(index), Byte()).Length > 8000)
                            result.Columns.Add(column)
                        Next
                    End If
                    result.Changes = r.RecordsAffected
                End Using
            Catch ex As SqliteException
                Throw Failure(raw.sqlite3_errmsg(_db.Handle).utf8_to_string())
            End Try
        End Using
        Return result
    End Function

    ''' <summary>A SQLite error with the number SQL Server gives the same fault.</summary>
    Private Shared Function Failure(message As String) As SqlError
        ' A message that matches none of the tests below keeps 50000, the number SQL Server gives
        ' user-defined RAISERROR messages, and keeps SQLite's own wording rather than SQL Server's
        ' text.
        Dim number = 50000
        If message.Contains("UNIQUE constraint") Then number = 2627
        If message.Contains("FOREIGN KEY constraint") OrElse message.Contains("CHECK constraint") Then number = 547
        If message.Contains("NOT NULL constraint") Then number = 515
        If message.StartsWith("no such table") Then number = 208
        If message.StartsWith("no such column") Then number = 207
        If message.Contains("syntax error") Then number = 102
        If message.Contains("already exists") Then number = 2714
        Return New SqlError(number, message)
    End Function

    ' ---- procedures ----

    Private Sub CreateProcedure(s As Stmt)
        Dim exists = Exec("SELECT COUNT(*) FROM __procedures WHERE name = @p0", s.Name)
        If Not s.OrAlter AndAlso CLng(exists) > 0 Then Throw New SqlError(2714, $"There is already an object named '{s.Name}' in the database.")
        Exec("INSERT OR REPLACE INTO __procedures (name, source) VALUES (@p0, @p1)", s.Name, s.Source)
        Out.Done(TdsWriter.TokDone, TdsWriter.DoneMore, 0, 0)
    End Sub

    ''' <summary>Calls a stored procedure: arguments by name or position, defaults for the rest.</summary>
    Private Function CallProcedure(name As String, args As List(Of SqlParam), values As List(Of Object), caller As Scope) As Integer
        Dim source = Exec("SELECT source FROM __procedures WHERE name = @p0", name)
        If source Is Nothing Then Throw New SqlError(2812, $"Could not find stored procedure '{name}'.")
        Dim proc = New Parser(CStr(source)).ParseBatch()(0)
        Dim scope As New Scope With {.InProc = True, .NoCount = caller.NoCount, .ProcName = proc.Name}
        For Each a In args.Where(Function(x) x.Name IsNot Nothing)
            If Not proc.Params.Any(Function(p) String.Equals(p.Name, a.Name, StringComparison.OrdinalIgnoreCase)) Then
                Throw New SqlError(8145, $"@{a.Name} is not a parameter for procedure {proc.Name}.")
            End If
        Next
        For i = 0 To proc.Params.Count - 1
            Dim p = proc.Params(i)
            Dim found = args.FindIndex(Function(a) String.Equals(a.Name, p.Name, StringComparison.OrdinalIgnoreCase))
            If found < 0 AndAlso i < args.Count AndAlso args(i).Name Is Nothing Then found = i
            scope.Types(p.Name) = p.Type
            If found >= 0 AndAlso values(found) IsNot Nothing Then
                scope.Vars(p.Name) = values(found)
            ElseIf p.Value IsNot Nothing Then
                scope.Vars(p.Name) = EvalToks(p.Value, scope)
            Else
                Throw New SqlError(201, $"Procedure or function '{proc.Name}' expects parameter '@{p.Name}', which was not supplied.")
            End If
        Next
        Run(proc.Items, scope)
        ' The procedure's scope is dropped when it returns, so nothing the procedure assigns to
        ' its parameters reaches the caller: OUTPUT parameters are not passed back, as SQL Server
        ' would pass them.
        Return scope.ReturnValue
    End Function
End Class
