' Stand-in for Microsoft SQL Server (see Program.vb): runs T-SQL statements against the SQLite
' file of the current database (Mono.Data.Sqlite): variables and table variables, IF/WHILE, transactions, EXEC,
' stored procedures kept in the table __procedures of each database file, and SQL Server's
' errors for SQLite's.
Imports System.IO
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Friend Class Column
    Public Name As String
    Public Type As TdsType
    Public Nullable As Boolean = True
    Public Identity As Boolean
    Public IsExpression As Boolean
    Public IsKey As Boolean
    Public BaseTable As String
    Public BaseColumn As String
End Class

Friend Class ResultSet
    Public Columns As New List(Of Column)
    Public Rows As New List(Of Object())
End Class

Friend Class Variable
    Public Name As String
    Public Type As TdsType
    Public Value As Object = DBNull.Value
    Public Table As String ' a table variable: its SQLite temp table
End Class

Friend Class Scope
    Public Vars As New Dictionary(Of String, Variable)(StringComparer.OrdinalIgnoreCase)
    Public ReturnStatus As Integer
    Public Returned As Boolean
    Public InProc As Boolean
    Public ProcName As String
    Public BreakLoop As Boolean
    Public ContinueLoop As Boolean
    Public Depth As Integer
End Class

''' <summary>An error as SQL Server reports it (number, severity, state, text).</summary>
Friend Class SqlErr
    Inherits Exception
    Public Number As Integer
    Public Severity As Integer = 16
    Public State As Integer = 1

    Public Sub New(number As Integer, message As String, Optional severity As Integer = 16, Optional state As Integer = 1)
        MyBase.New(message)
        Me.Number = number : Me.Severity = severity : Me.State = state
    End Sub

    ''' <summary>SQL Server's error for an exception of the engine or of SQLite.</summary>
    Public Shared Function From(ex As Exception) As SqlErr
        If TypeOf ex Is SqlErr Then Return CType(ex, SqlErr)
        If TypeOf ex Is SqlSyntaxError Then Return New SqlErr(102, ex.Message, 15)
        Dim text = ex.Message.Trim()
        If TypeOf ex Is SqliteException Then
            Dim lines = text.Split({vbCr, vbLf}, StringSplitOptions.RemoveEmptyEntries)
            text = lines(lines.Length - 1).Trim()
        End If
        Dim m As Match
        m = Regex.Match(text, "no such table: (?:\w+\.)?(.+)$")
        If m.Success Then Return New SqlErr(208, "Invalid object name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(text, "no such column: (.+)$")
        If m.Success Then Return New SqlErr(207, "Invalid column name '" & m.Groups(1).Value & "'.")
        m = Regex.Match(text, "near ""(.*)"": syntax error")
        If m.Success Then Return New SqlErr(102, "Incorrect syntax near '" & m.Groups(1).Value & "'.", 15)
        m = Regex.Match(text, "(UNIQUE|PRIMARY KEY) constraint failed: (\w+)\.(\w+)")
        If m.Success Then Return New SqlErr(2627, "Violation of " & If(m.Groups(1).Value = "UNIQUE", "UNIQUE KEY", "PRIMARY KEY") & " constraint. Cannot insert duplicate key in object 'dbo." & m.Groups(2).Value & "'.", 14)
        m = Regex.Match(text, "NOT NULL constraint failed: (\w+)\.(\w+)")
        If m.Success Then Return New SqlErr(515, "Cannot insert the value NULL into column '" & m.Groups(2).Value & "', table '" & m.Groups(1).Value & "'; column does not allow nulls.")
        m = Regex.Match(text, "(?:table|view|index) (\S+) already exists")
        If m.Success Then Return New SqlErr(2714, "There is already an object named '" & m.Groups(1).Value & "' in the database.")
        If text.Contains("FOREIGN KEY constraint failed") Then Return New SqlErr(547, "The statement conflicted with a FOREIGN KEY constraint.")
        If text.Contains("database is locked") Then Return New SqlErr(1222, "Lock request time out period exceeded.")
        If TypeOf ex Is FormatException OrElse TypeOf ex Is InvalidCastException OrElse TypeOf ex Is OverflowException Then Return New SqlErr(245, "Conversion failed: " & text)
        Return New SqlErr(50000, text)
    End Function
End Class

Partial Friend Class Session
    Dim NoCount As Boolean
    Dim FmtOnly As Boolean
    Dim Browse As Boolean
    Dim TranCount As Integer
    Dim TranId As Long
    Dim LastRowCount As Long

#Region "Databases"
    Private Function DatabaseFile(name As String) As String
        ' Names are lower-cased, and any character other than a letter, digit, underscore or
        ' hyphen becomes an underscore. So "Sales Db" and "sales_db" open the same file here,
        ' while SQL Server keeps them as two databases.
        Dim safe = New String(name.Trim().ToLowerInvariant().Select(Function(c) If(Char.IsLetterOrDigit(c) OrElse c = "_"c OrElse c = "-"c, c, "_"c)).ToArray())
        Return Path.Combine(Folder, safe & ".db")
    End Function

    Private Function DatabaseExists(name As String) As Boolean
        Return File.Exists(DatabaseFile(name))
    End Function

    Public Shared Function OpenFile(file As String) As SqliteConnection
        Dim cn As New SqliteConnection("Data Source=" & file & ";Version=3;BinaryGUID=False;Default Timeout=30;Journal Mode=WAL")
        cn.Open()
        Using cmd = cn.CreateCommand()
            cmd.CommandText = "PRAGMA foreign_keys=ON; CREATE TABLE IF NOT EXISTS __procedures (name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT NOT NULL)"
            cmd.ExecuteNonQuery()
        End Using
        Return cn
    End Function

    Private Sub OpenDatabase(name As String)
        If Db IsNot Nothing Then Db.Close()
        Db = OpenFile(DatabaseFile(name))
        DbName = name
        TranCount = 0
    End Sub

    Private Sub Exec(sql As String)
        Using cmd = Db.CreateCommand()
            cmd.CommandText = sql
            cmd.ExecuteNonQuery()
        End Using
    End Sub
#End Region

#Region "Transactions"
    Private Sub BeginTran()
        If TranCount = 0 Then
            Exec("BEGIN")
            TranId += 1
            WriteEnvChangeBytes(8, BitConverter.GetBytes(TranId), New Byte() {})
        End If
        TranCount += 1
    End Sub

    Private Sub CommitTran(all As Boolean)
        If TranCount = 0 Then Throw New SqlErr(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        TranCount = If(all, 0, TranCount - 1)
        If TranCount = 0 Then
            Exec("COMMIT")
            WriteEnvChangeBytes(9, New Byte() {}, BitConverter.GetBytes(TranId))
        End If
    End Sub

    Private Sub RollbackTran()
        If TranCount = 0 Then Throw New SqlErr(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.")
        TranCount = 0
        Exec("ROLLBACK")
        WriteEnvChangeBytes(10, New Byte() {}, BitConverter.GetBytes(TranId))
    End Sub
#End Region

#Region "Statements"
    Private Sub ExecList(stmts As List(Of Stmt), scope As Scope)
        For Each s In stmts
            If scope.Returned OrElse scope.BreakLoop OrElse scope.ContinueLoop Then Exit For
            ExecStmt(s, scope)
        Next
    End Sub

    Private Sub ExecStmt(s As Stmt, scope As Scope)
        Dim t = s.Toks
        Select Case s.Kind
            Case "BLOCK"
                ExecList(s.Body, scope)
            Case "IF"
                If Truth(t, scope) Then
                    ExecList(s.Body, scope)
                ElseIf s.ElseBody IsNot Nothing Then
                    ExecList(s.ElseBody, scope)
                End If
            Case "WHILE"
                Dim guard = 0
                While Truth(t, scope)
                    guard += 1
                    ' SQL Server puts no cap on loop passes. Here the 1000001st pass throws error
                    ' 50000.
                    If guard > 1000000 Then Throw New SqlErr(50000, "WHILE loop ran more than 1000000 times.")
                    ExecList(s.Body, scope)
                    scope.ContinueLoop = False
                    If scope.BreakLoop Then scope.BreakLoop = False : Exit While
                    If scope.Returned Then Exit While
                End While
            Case "BREAK" : scope.BreakLoop = True
            Case "CONTINUE" : scope.ContinueLoop = True
            Case "DECLARE" : Declare_(t, scope)
            Case "SET" : Set_(t, scope)
            Case "SELECT"
                If Not AssignSelect(t, scope) Then Query(t, scope)
            Case "BEGIN" ' BEGIN TRAN[SACTION] [name]
                BeginTran()
            Case "COMMIT" : If Not FmtOnly Then CommitTran(False)
            Case "ROLLBACK" : If Not FmtOnly Then RollbackTran()
            ' SAVE TRANSACTION does nothing here, and ROLLBACK ignores any name after it and
            ' undoes the whole transaction. In SQL Server, ROLLBACK to a savepoint name undoes
            ' only the work done since that SAVE.
            Case "SAVE"
            Case "EXEC", "EXECUTE" : Exec_(t, scope)
            Case "RETURN"
                If t.Count > 1 Then scope.ReturnStatus = CInt(TdsType.ToLong(Scalar(t.GetRange(1, t.Count - 1), scope)))
                scope.Returned = True
            Case "PROCEDURE" : DefineProcedure(t)
            Case "CREATE"
                If t.Count > 2 AndAlso t(1).IsWord("DATABASE") Then CreateDatabase(t(2).Name) Else Query(t, scope)
            Case "DROP"
                If t.Count > 2 AndAlso t(1).IsWord("PROC", "PROCEDURE") Then
                    DropProcedure(t)
                ElseIf t.Count > 2 AndAlso t(1).IsWord("DATABASE") Then
                    DropDatabase(t(t.Count - 1).Name)
                Else
                    Query(t, scope)
                End If
            Case "USE" : Use(t(1).Name)
            Case "TRUNCATE"
                Dim del = New List(Of Tok) From {MakeTok(TokKind.Word, "DELETE"), MakeTok(TokKind.Word, "FROM")}
                del.AddRange(t.GetRange(2, t.Count - 2))
                Query(del, scope)
            Case "PRINT"
                WriteMessage(&HAB, 0, 0, TdsType.ToText(Scalar(t.GetRange(1, t.Count - 1), scope)), If(scope.InProc, scope.ProcName, ""))
            Case "RAISERROR"
                ' Only the message, severity and state are read. Substitution arguments after the
                ' state are not put into the message's %s or %d markers, as SQL Server does.
                Dim args = SplitTop(Inner(t, 1))
                Dim msg = TdsType.ToText(Scalar(args(0), scope))
                Dim sev = If(args.Count > 1, CInt(TdsType.ToLong(Scalar(args(1), scope))), 16)
                Dim st = If(args.Count > 2, CInt(TdsType.ToLong(Scalar(args(2), scope))), 1)
                If sev <= 10 Then
                    WriteMessage(&HAB, 50000, sev, msg)
                Else
                    Throw New SqlErr(50000, msg, sev, st)
                End If
            Case Else
                Query(t, scope)
        End Select
    End Sub

    ''' <summary>Tokens inside the parentheses that follow position at.</summary>
    Private Function Inner(t As List(Of Tok), at As Integer) As List(Of Tok)
        Dim level = 0
        For j = at To t.Count - 1
            If t(j).Is_("(") Then level += 1
            If t(j).Is_(")") Then
                level -= 1
                If level = 0 Then Return t.GetRange(at + 1, j - at - 1)
            End If
        Next
        Throw New SqlErr(102, "Incorrect syntax near '" & t(at).Text & "'.", 15)
    End Function

    Private Function Truth(cond As List(Of Tok), scope As Scope) As Boolean
        Dim q As New List(Of Tok) From {MakeTok(TokKind.Word, "CASE"), MakeTok(TokKind.Word, "WHEN")}
        q.AddRange(cond)
        q.AddRange(Words("THEN 1 ELSE 0 END"))
        Return TdsType.ToLong(Scalar(q, scope)) = 1
    End Function

    Private Sub Declare_(t As List(Of Tok), scope As Scope)
        For Each item In SplitTop(t.GetRange(1, t.Count - 1))
            If item.Count = 0 OrElse item(0).Kind <> TokKind.Var Then Throw New SqlErr(102, "Incorrect syntax near 'DECLARE'.", 15)
            Dim eq = item.FindIndex(Function(x) x.Is_("="))
            Dim typeToks = item.GetRange(1, If(eq < 0, item.Count, eq) - 1)
            If typeToks.Count > 0 AndAlso typeToks(0).IsWord("AS") Then typeToks.RemoveAt(0)
            ' SQL Server supports DECLARE ... CURSOR; here it always fails with error 50000.
            If typeToks.Count > 0 AndAlso typeToks(0).IsWord("CURSOR") Then Throw New SqlErr(50000, "Cursors are not supported by this server.")
            If typeToks.Count > 0 AndAlso typeToks(0).IsWord("TABLE") Then
                ' DECLARE @t TABLE (...) -> a temp table of this batch level, made anew at each DECLARE
                Dim tv As New Variable With {.Name = item(0).Text, .Table = """" & item(0).Text & "#" & scope.Depth & """"}
                ' Dropping and recreating the table empties it at each DECLARE, so a DECLARE
                ' inside a WHILE body starts each pass with no rows. In SQL Server the table
                ' variable keeps its rows across passes.
                Exec("DROP TABLE IF EXISTS temp." & tv.Table)
                Run(Words("CREATE TABLE temp." & tv.Table).Concat(typeToks.Skip(1)).ToList(), scope, Nothing)
                scope.Vars(tv.Name) = tv
                Continue For
            End If
            Dim v As New Variable With {.Name = item(0).Text, .Type = TdsType.FromDeclared(Join(typeToks))}
            ' A DECLARE that runs again, as in a loop body, replaces the variable with a new one
            ' holding NULL. SQL Server keeps the old value when the DECLARE has no initializer.
            scope.Vars(v.Name) = v
            If eq >= 0 Then Assign(v, Scalar(item.GetRange(eq + 1, item.Count - eq - 1), scope))
        Next
    End Sub

    Private Sub Assign(v As Variable, value As Object)
        v.Value = If(v.Type IsNot Nothing, v.Type.Coerce(value), If(value, DBNull.Value))
    End Sub

    Private Function GetVar(name As String, scope As Scope) As Variable
        Dim v As Variable = Nothing
        If Not scope.Vars.TryGetValue(name, v) Then Throw New SqlErr(137, "Must declare the scalar variable """ & name & """.", 15)
        Return v
    End Function

    Private Sub Set_(t As List(Of Tok), scope As Scope)
        If t.Count >= 3 AndAlso t(1).Kind = TokKind.Var Then
            Dim v = GetVar(t(1).Text, scope)
            Dim op = t(2).Text
            Dim expr = t.GetRange(3, t.Count - 3)
            If op.Length = 2 AndAlso op(1) = "="c Then
                ' @v += x  ->  @v + (x)
                Dim e As New List(Of Tok) From {t(1), MakeTok(TokKind.Punct, op.Substring(0, 1)), MakeTok(TokKind.Punct, "(")}
                e.AddRange(expr) : e.Add(MakeTok(TokKind.Punct, ")"))
                expr = e
            ElseIf op <> "=" Then
                Throw New SqlErr(102, "Incorrect syntax near '" & op & "'.", 15)
            End If
            Assign(v, Scalar(expr, scope))
            Return
        End If
        ' SET option ON|OFF
        Dim optionName = If(t.Count > 1, t(1).Upper, "")
        Dim onOff = t(t.Count - 1).IsWord("ON")
        ' Options other than these three, such as XACT_ABORT or ANSI_NULLS, are accepted here and
        ' have no effect, while SQL Server applies them to the session.
        Select Case optionName
            Case "NOCOUNT" : NoCount = onOff
            Case "FMTONLY" : FmtOnly = onOff
            Case "NO_BROWSETABLE" : Browse = onOff
        End Select
    End Sub

    ''' <summary>SELECT @a = expr, @b = expr [FROM ...]: the variables take the last row's values.</summary>
    Private Function AssignSelect(t As List(Of Tok), scope As Scope) As Boolean
        If t.Count < 3 OrElse t(1).Kind <> TokKind.Var OrElse t(1).Text.StartsWith("@@") OrElse Not t(2).Is_("=") Then Return False
        ' the select list ends at FROM (or the end) of the top level
        Dim level = 0
        Dim listEnd = t.Count
        For j = 1 To t.Count - 1
            If t(j).Is_("(") Then level += 1
            If t(j).Is_(")") Then level -= 1
            If level = 0 AndAlso t(j).IsWord("FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION") Then listEnd = j : Exit For
        Next
        Dim targets As New List(Of Variable)
        Dim q As New List(Of Tok) From {t(0)}
        For Each item In SplitTop(t.GetRange(1, listEnd - 1))
            If item.Count < 3 OrElse item(0).Kind <> TokKind.Var OrElse Not item(1).Is_("=") Then Throw New SqlErr(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.", 15)
            targets.Add(GetVar(item(0).Text, scope))
            If q.Count > 1 Then q.Add(MakeTok(TokKind.Punct, ","))
            q.AddRange(item.GetRange(2, item.Count - 2))
        Next
        q.AddRange(t.GetRange(listEnd, t.Count - listEnd))
        Dim rs = Run(q, scope, Nothing)
        If rs IsNot Nothing AndAlso rs.Rows.Count > 0 Then
            Dim last = rs.Rows(rs.Rows.Count - 1)
            For i = 0 To targets.Count - 1
                Assign(targets(i), last(i))
            Next
        End If
        LastRowCount = If(rs Is Nothing, 0, rs.Rows.Count)
        Return True
    End Function

    ''' <summary>The value of an expression (SELECT expr), DBNull when it gives no row.</summary>
    Private Function Scalar(expr As List(Of Tok), scope As Scope) As Object
        If expr.Count = 0 Then Throw New SqlErr(102, "Incorrect syntax: an expression is missing.", 15)
        If expr.Count = 1 AndAlso expr(0).Kind = TokKind.Var AndAlso Not expr(0).Text.StartsWith("@@") Then Return GetVar(expr(0).Text, scope).Value
        Dim q As New List(Of Tok) From {MakeTok(TokKind.Word, "SELECT")}
        q.AddRange(expr)
        Dim rs = Run(q, scope, Nothing)
        If rs Is Nothing OrElse rs.Rows.Count = 0 OrElse rs.Columns.Count = 0 Then Return DBNull.Value
        Return rs.Rows(0)(0)
    End Function

    ''' <summary>A statement whose result (rows or a row count) goes to the client.</summary>
    Private Sub Query(t As List(Of Tok), scope As Scope)
        Dim first = t(0).Upper
        If FmtOnly AndAlso first <> "SELECT" AndAlso first <> "WITH" Then Return
        Dim changes As Long
        Dim rs = Run(t, scope, changes)
        Dim doneToken = If(scope.InProc, TOKEN_DONEINPROC, TOKEN_DONE)
        Dim inTran = If(TranCount > 0, DONE_INXACT, 0)
        If rs IsNot Nothing Then
            WriteResult(rs, Not FmtOnly)
            LastRowCount = rs.Rows.Count
            WriteDone(doneToken, DONE_MORE Or inTran Or If(NoCount OrElse FmtOnly, 0, DONE_COUNT), &HC1, If(FmtOnly, 0, rs.Rows.Count))
        Else
            LastRowCount = Math.Max(changes, 0)
            Dim curCmd = 0
            Select Case first
                Case "INSERT" : curCmd = &HC3
                Case "UPDATE" : curCmd = &HC5
                Case "DELETE" : curCmd = &HC4
            End Select
            If curCmd <> 0 Then
                WriteDone(doneToken, DONE_MORE Or inTran Or If(NoCount, 0, DONE_COUNT), curCmd, LastRowCount)
            Else
                WriteDone(doneToken, DONE_MORE Or inTran, 0, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs one statement in SQLite with the variables it names bound as parameters. Returns its
    ''' rows (Nothing for a statement without a result) and the number of rows it changed.
    ''' </summary>
    Private Function Run(src As List(Of Tok), scope As Scope, ByRef changes As Long) As ResultSet
        Dim t = Translate(src, LastRowCount, TranCount)
        Using cmd = Db.CreateCommand()
            cmd.CommandTimeout = 30
            Dim bound As New HashSet(Of String)(StringComparer.Ordinal)
            For j = 0 To t.Count - 1
                If t(j).Kind = TokKind.Var AndAlso Not t(j).Text.StartsWith("@@") Then
                    Dim v = GetVar(t(j).Text, scope)
                    If v.Table IsNot Nothing Then
                        t(j) = MakeTok(TokKind.Quoted, v.Table)
                    ElseIf bound.Add(t(j).Text) Then
                        cmd.Parameters.Add(New SqliteParameter(t(j).Text, ForSqlite(v.Value)))
                    End If
                End If
            Next
            cmd.CommandText = Join(t)
            Using rdr = cmd.ExecuteReader()
                If rdr.FieldCount = 0 Then
                    changes = rdr.RecordsAffected
                    Return Nothing
                End If
                Dim rs As New ResultSet
                Dim schema As DataTable = Nothing
                Try
                    schema = rdr.GetSchemaTable()
                Catch
                End Try
                Dim declared As New List(Of String)
                For i = 0 To rdr.FieldCount - 1
                    Dim c As New Column With {.Name = rdr.GetName(i)}
                    declared.Add(rdr.GetDataTypeName(i))
                    If schema IsNot Nothing AndAlso i < schema.Rows.Count Then
                        Dim sr = schema.Rows(i)
                        c.BaseTable = TryCast(If(IsDBNull(sr("BaseTableName")), Nothing, sr("BaseTableName")), String)
                        c.BaseColumn = TryCast(If(IsDBNull(sr("BaseColumnName")), Nothing, sr("BaseColumnName")), String)
                        If String.IsNullOrEmpty(c.BaseTable) Then c.BaseTable = Nothing
                        If c.BaseTable IsNot Nothing Then
                            c.IsKey = Flag(sr, "IsKey")
                            c.Identity = Flag(sr, "IsAutoIncrement")
                            c.Nullable = Not schema.Columns.Contains("AllowDBNull") OrElse IsDBNull(sr("AllowDBNull")) OrElse CBool(sr("AllowDBNull"))
                        End If
                    End If
                    If c.BaseTable Is Nothing Then
                        c.IsExpression = True
                        ' SQL Server leaves an expression without alias unnamed
                        If Not Regex.IsMatch(c.Name, "^[\p{L}_#][\p{L}\p{N}_#$@]*$") Then c.Name = ""
                    End If
                    rs.Columns.Add(c)
                Next
                If Not FmtOnly Then
                    While rdr.Read()
                        Dim row(rdr.FieldCount - 1) As Object
                        For i = 0 To rdr.FieldCount - 1
                            row(i) = rdr.GetValue(i)
                        Next
                        rs.Rows.Add(row)
                    End While
                End If
                For i = 0 To rs.Columns.Count - 1
                    Dim col = rs.Columns(i)
                    Dim ix = i
                    col.Type = TdsType.FromDeclared(declared(i))
                    If col.Type Is Nothing Then col.Type = TdsType.FromValues(rs.Rows.Select(Function(r) r(ix)))
                Next
                ' the values must convert to the column types now, before anything is sent
                For Each row In rs.Rows
                    For i = 0 To rs.Columns.Count - 1
                        If Not IsDBNull(row(i)) Then row(i) = rs.Columns(i).Type.Coerce(row(i))
                    Next
                Next
                changes = 0
                Return rs
            End Using
        End Using
    End Function

    Private Shared Function Flag(row As DataRow, name As String) As Boolean
        Return row.Table.Columns.Contains(name) AndAlso Not IsDBNull(row(name)) AndAlso CBool(row(name))
    End Function

    Private Shared Function ForSqlite(v As Object) As Object
        If v Is Nothing Then Return DBNull.Value
        ' A DateTime goes to SQLite as text to the millisecond, so finer ticks are lost, while SQL
        ' Server's datetime2 keeps them.
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is DateTimeOffset OrElse TypeOf v Is TimeSpan OrElse TypeOf v Is Guid Then Return v.ToString()
        ' Decimal passes through Double here, so values beyond about 15 significant digits lose
        ' precision that SQL Server's decimal keeps.
        If TypeOf v Is Decimal Then Return CDbl(v)
        Return v
    End Function
#End Region

#Region "EXEC and procedures"
    ''' <summary>EXEC [@status =] name [args] | EXEC (string).</summary>
    Private Sub Exec_(t As List(Of Tok), scope As Scope)
        Dim i = 1
        If t.Count > 1 AndAlso t(1).Is_("(") Then
            Dim sql = TdsType.ToText(Scalar(Inner(t, 1), scope))
            Dim dynamicScope As New Scope With {.InProc = scope.InProc, .ProcName = scope.ProcName, .Depth = scope.Depth + 1}
            ExecList(TSql.Parse(sql), dynamicScope)
            Return
        End If
        Dim statusVar As Variable = Nothing
        If t.Count > 3 AndAlso t(1).Kind = TokKind.Var AndAlso t(2).Is_("=") Then statusVar = GetVar(t(1).Text, scope) : i = 3
        ' procedure name: parts joined by dots
        Dim nameParts As New List(Of String) From {t(i).Name}
        i += 1
        While i + 1 < t.Count AndAlso t(i).Is_(".")
            nameParts.Add(t(i + 1).Name) : i += 2
        End While
        Dim name = nameParts(nameParts.Count - 1)
        ' arguments: [@name =] value [OUTPUT]
        Dim params As New List(Of RpcParam)
        Dim outTargets As New Dictionary(Of RpcParam, Variable)
        If i < t.Count Then
            For Each arg In SplitTop(t.GetRange(i, t.Count - i))
                If arg.Count = 0 Then Continue For
                Dim p As New RpcParam With {.Name = ""}
                If arg.Count > 2 AndAlso arg(0).Kind = TokKind.Var AndAlso arg(1).Is_("=") Then
                    p.Name = arg(0).Text
                    arg = arg.GetRange(2, arg.Count - 2)
                End If
                If arg.Count > 1 AndAlso arg(arg.Count - 1).IsWord("OUTPUT", "OUT") Then
                    p.IsOutput = True
                    arg = arg.GetRange(0, arg.Count - 1)
                    If arg.Count = 1 AndAlso arg(0).Kind = TokKind.Var Then outTargets(p) = GetVar(arg(0).Text, scope)
                End If
                If arg.Count = 1 AndAlso arg(0).IsWord("DEFAULT") Then Continue For
                If arg.Count = 1 AndAlso arg(0).Kind = TokKind.Word AndAlso Not arg(0).IsWord("NULL") Then
                    p.Value = arg(0).Text ' a bare word is a string argument
                Else
                    p.Value = Scalar(arg, scope)
                End If
                p.Type = If(outTargets.ContainsKey(p) AndAlso outTargets(p).Type IsNot Nothing, outTargets(p).Type, Nothing)
                params.Add(p)
            Next
        End If
        Dim callScope As New Scope With {.InProc = True, .ProcName = name, .Depth = scope.Depth + 1}
        If callScope.Depth > 32 Then Throw New SqlErr(217, "Maximum stored procedure, function, trigger, or view nesting level exceeded (limit 32).")
        If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) Then
            ExecuteSql(params, callScope)
        Else
            CallProcedure(name, params, callScope)
        End If
        For Each kv In outTargets
            Assign(kv.Value, kv.Key.Value)
        Next
        If statusVar IsNot Nothing Then Assign(statusVar, callScope.ReturnStatus)
    End Sub

    ''' <summary>sp_executesql @stmt, @params, values...: the statement runs with the values bound.</summary>
    Private Sub ExecuteSql(params As List(Of RpcParam), scope As Scope)
        If params.Count = 0 OrElse IsDBNull(params(0).Value) Then Throw New SqlErr(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.")
        Dim sql = TdsType.ToText(params(0).Value)
        Dim declaredTypes As New Dictionary(Of String, TdsType)(StringComparer.OrdinalIgnoreCase)
        If params.Count > 1 AndAlso Not IsDBNull(params(1).Value) Then
            For Each item In SplitTop(Words(TdsType.ToText(params(1).Value)))
                If item.Count > 1 AndAlso item(0).Kind = TokKind.Var Then
                    Dim typeToks = item.Skip(1).TakeWhile(Function(x) Not x.IsWord("OUTPUT", "OUT") AndAlso Not x.Is_("=")).ToList()
                    declaredTypes(item(0).Text) = TdsType.FromDeclared(Join(typeToks))
                End If
            Next
        End If
        Dim values = params.Skip(2).ToList()
        Dim declaredNames = declaredTypes.Keys.ToList()
        For i = 0 To values.Count - 1
            Dim p = values(i)
            Dim name = If(String.IsNullOrEmpty(p.Name), If(i < declaredNames.Count, declaredNames(i), "@p" & i), p.Name)
            Dim dt As TdsType = Nothing
            declaredTypes.TryGetValue(name, dt)
            scope.Vars(name) = New Variable With {.Name = name, .Type = If(p.Type, dt), .Value = If(p.Value, DBNull.Value)}
        Next
        ExecList(TSql.Parse(sql), scope)
        For i = 0 To values.Count - 1
            Dim p = values(i)
            If p.IsOutput Then
                Dim name = If(String.IsNullOrEmpty(p.Name), declaredNames(i), p.Name)
                p.Value = scope.Vars(name).Value
            End If
        Next
    End Sub

    Private Class ProcParam
        Public Name As String
        Public TypeText As String
        Public DefaultToks As List(Of Tok)
        Public IsOutput As Boolean
    End Class

    ''' <summary>Splits "CREATE PROCEDURE name params AS body" into its name, parameters and body.</summary>
    Private Shared Sub ParseProcedure(t As List(Of Tok), ByRef name As String, ByRef params As List(Of ProcParam), ByRef body As List(Of Tok))
        Dim i = t.FindIndex(Function(x) x.IsWord("PROC", "PROCEDURE")) + 1
        name = t(i).Name
        i += 1
        While i + 1 < t.Count AndAlso t(i).Is_(".")
            ' Only the last part of a dotted name is kept, so dbo.p and another schema's p are one
            ' procedure here. SQL Server keeps procedures apart by schema.
            name = t(i + 1).Name : i += 2
        End While
        Dim asAt = -1
        Dim level = 0
        For j = i To t.Count - 1
            If t(j).Is_("(") Then level += 1
            If t(j).Is_(")") Then level -= 1
            If level = 0 AndAlso t(j).IsWord("AS") Then asAt = j : Exit For
        Next
        If asAt < 0 Then Throw New SqlErr(156, "Incorrect syntax near the keyword 'PROCEDURE': AS expected.", 15)
        Dim head = t.GetRange(i, asAt - i)
        Dim withAt = head.FindIndex(Function(x) x.IsWord("WITH"))
        ' Procedure options after WITH, such as RECOMPILE or EXECUTE AS, are dropped here and have
        ' no effect, unlike in SQL Server.
        If withAt >= 0 Then head = head.GetRange(0, withAt)
        If head.Count > 0 AndAlso head(0).Is_("(") AndAlso head(head.Count - 1).Is_(")") Then head = head.GetRange(1, head.Count - 2)
        params = New List(Of ProcParam)
        For Each item In SplitTop(head)
            If item.Count = 0 Then Continue For
            Dim p As New ProcParam With {.Name = item(0).Text}
            Dim rest = item.GetRange(1, item.Count - 1)
            rest.RemoveAll(Function(x) x.IsWord("READONLY"))
            If rest.Count > 0 AndAlso rest(rest.Count - 1).IsWord("OUTPUT", "OUT") Then p.IsOutput = True : rest.RemoveAt(rest.Count - 1)
            Dim eq = rest.FindIndex(Function(x) x.Is_("="))
            If eq >= 0 Then p.DefaultToks = rest.GetRange(eq + 1, rest.Count - eq - 1) : rest = rest.GetRange(0, eq)
            If rest.Count > 0 AndAlso rest(0).IsWord("AS") Then rest.RemoveAt(0)
            p.TypeText = Join(rest)
            params.Add(p)
        Next
        body = t.GetRange(asAt + 1, t.Count - asAt - 1)
    End Sub

    Private Sub DefineProcedure(t As List(Of Tok))
        If FmtOnly Then Return
        Dim name As String = Nothing, params As List(Of ProcParam) = Nothing, body As List(Of Tok) = Nothing
        ParseProcedure(t, name, params, body)
        TSql.Parse(Join(body)) ' the body must read as T-SQL now, as SQL Server checks it
        Dim isAlter = t(0).IsWord("ALTER") OrElse (t.Count > 2 AndAlso t(1).IsWord("OR"))
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "SELECT COUNT(*) FROM __procedures WHERE name = @n"
            cmd.Parameters.Add(New SqliteParameter("@n", name))
            Dim exists = Convert.ToInt64(cmd.ExecuteScalar()) > 0
            If exists AndAlso t(0).IsWord("CREATE") AndAlso Not isAlter Then Throw New SqlErr(2714, "There is already an object named '" & name & "' in the database.")
            If Not exists AndAlso t(0).IsWord("ALTER") Then Throw New SqlErr(208, "Invalid object name '" & name & "'.")
            cmd.CommandText = "INSERT OR REPLACE INTO __procedures (name, definition) VALUES (@n, @d)"
            cmd.Parameters.Add(New SqliteParameter("@d", Join(t)))
            cmd.ExecuteNonQuery()
        End Using
        WriteDone(TOKEN_DONE, DONE_MORE, 0, 0)
    End Sub

    Private Sub DropProcedure(t As List(Of Tok))
        Dim ifExists = t.Count > 3 AndAlso t(2).IsWord("IF") AndAlso t(3).IsWord("EXISTS")
        Dim name = t(t.Count - 1).Name
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "DELETE FROM __procedures WHERE name = @n"
            cmd.Parameters.Add(New SqliteParameter("@n", name))
            If cmd.ExecuteNonQuery() = 0 AndAlso Not ifExists Then Throw New SqlErr(3701, "Cannot drop the procedure '" & name & "', because it does not exist or you do not have permission.", 11)
        End Using
        WriteDone(TOKEN_DONE, DONE_MORE, 0, 0)
    End Sub

    ''' <summary>Runs a stored procedure of the catalog with the given arguments; output values are written back into them.</summary>
    Private Sub CallProcedure(procName As String, args As List(Of RpcParam), scope As Scope)
        Dim bare = procName.Split("."c).Last().Trim("["c, "]"c)
        Dim definition As String
        Using cmd = Db.CreateCommand()
            cmd.CommandText = "SELECT definition FROM __procedures WHERE name = @n"
            cmd.Parameters.Add(New SqliteParameter("@n", bare))
            definition = TryCast(cmd.ExecuteScalar(), String)
        End Using
        If definition Is Nothing Then Throw New SqlErr(2812, "Could not find stored procedure '" & procName & "'.")
        scope.ProcName = bare
        Dim name As String = Nothing, params As List(Of ProcParam) = Nothing, body As List(Of Tok) = Nothing
        ParseProcedure(Words(definition), name, params, body)
        Dim given As New Dictionary(Of ProcParam, RpcParam)
        Dim position = 0
        For Each a In args
            Dim target As ProcParam
            If String.IsNullOrEmpty(a.Name) Then
                ' A positional argument after a named one still goes to the next unused position
                ' here. For example, EXEC p @b = 1, 2 gives 2 to the first parameter, while SQL
                ' Server refuses such a call with an error.
                If position >= params.Count Then Throw New SqlErr(8144, "Procedure or function " & bare & " has too many arguments specified.")
                target = params(position)
                position += 1
            Else
                target = params.FirstOrDefault(Function(p) p.Name.Equals(a.Name, StringComparison.OrdinalIgnoreCase))
                If target Is Nothing Then Throw New SqlErr(8145, a.Name & " is not a parameter for procedure " & bare & ".")
            End If
            given(target) = a
        Next
        For Each p In params
            Dim v As New Variable With {.Name = p.Name, .Type = TdsType.FromDeclared(p.TypeText)}
            If given.ContainsKey(p) Then
                Assign(v, given(p).Value)
            ElseIf p.DefaultToks IsNot Nothing Then
                Assign(v, Scalar(p.DefaultToks, scope))
            Else
                Throw New SqlErr(201, "Procedure or function '" & bare & "' expects parameter '" & p.Name & "', which was not supplied.")
            End If
            scope.Vars(p.Name) = v
        Next
        ExecList(TSql.Parse(Join(body)), scope)
        For Each kv In given
            ' When the caller marks an argument OUTPUT but the procedure does not declare it
            ' OUTPUT, the call goes on here and the argument keeps its value. SQL Server raises an
            ' error for that call.
            If kv.Key.IsOutput AndAlso kv.Value.IsOutput Then kv.Value.Value = scope.Vars(kv.Key.Name).Value
        Next
    End Sub
#End Region

#Region "CREATE/DROP DATABASE, USE"
    Private Sub CreateDatabase(name As String)
        If DatabaseExists(name) Then Throw New SqlErr(1801, "Database '" & name & "' already exists. Choose a different database name.")
        OpenFile(DatabaseFile(name)).Close()
        WriteDone(TOKEN_DONE, DONE_MORE, 0, 0)
    End Sub

    Private Sub DropDatabase(name As String)
        If Not DatabaseExists(name) Then Throw New SqlErr(3701, "Cannot drop the database '" & name & "', because it does not exist or you do not have permission.", 11)
        If name.Equals(DbName, StringComparison.OrdinalIgnoreCase) Then Throw New SqlErr(3702, "Cannot drop database """ & name & """ because it is currently in use.")
        SqliteConnection.ClearAllPools()
        For Each suffix In {"", "-wal", "-shm"}
            If File.Exists(DatabaseFile(name) & suffix) Then File.Delete(DatabaseFile(name) & suffix)
        Next
        WriteDone(TOKEN_DONE, DONE_MORE, 0, 0)
    End Sub

    Private Sub Use(name As String)
        If Not DatabaseExists(name) Then Throw New SqlErr(911, "Database '" & name & "' does not exist. Make sure that the name is entered correctly.")
        ' USE rolls back an open transaction here, and OpenDatabase sets the count to zero,
        ' because each database is its own SQLite file. SQL Server keeps the transaction open
        ' across USE.
        If TranCount > 0 Then Exec("ROLLBACK") : TranCount = 0
        Dim old = DbName
        OpenDatabase(name)
        WriteEnvChange(1, DbName, old)
        WriteDone(TOKEN_DONE, DONE_MORE, 0, 0)
    End Sub
#End Region
End Class
