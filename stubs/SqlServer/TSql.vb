' Stand-in for Microsoft SQL Server (see Program.vb): reads T-SQL text into statements and
' rewrites the parts SQLite lacks (TOP n, GETDATE(), ISNULL, CONCAT, IDENTITY(1,1), SCOPE_IDENTITY(),
' N'' literals, the dbo. prefix, table hints, select items alias = expr, DELETE alias FROM ... JOIN)
' into SQLite's dialect.
Imports System.Text

Friend Enum TokKind
    Space
    Word
    Quoted
    Str
    Number
    Var
    Punct
End Enum

Friend Class Tok
    Public Kind As TokKind
    Public Text As String

    Public ReadOnly Property Upper As String
        Get
            Return If(Kind = TokKind.Word, Text.ToUpperInvariant(), Text)
        End Get
    End Property
    Public Function IsWord(ParamArray words As String()) As Boolean
        Return Kind = TokKind.Word AndAlso words.Contains(Text.ToUpperInvariant())
    End Function
    Public Function Is_(p As String) As Boolean
        Return Kind = TokKind.Punct AndAlso Text = p
    End Function
    ''' <summary>Identifier without its brackets or quotes.</summary>
    Public ReadOnly Property Name As String
        Get
            If Kind = TokKind.Quoted Then Return Text.Substring(1, Text.Length - 2).Replace("]]", "]").Replace("""""", """")
            Return Text
        End Get
    End Property
    Public Overrides Function ToString() As String
        Return Text
    End Function
End Class

''' <summary>One statement, or a BEGIN...END block, IF or WHILE with their parts.</summary>
Friend Class Stmt
    Public Kind As String            ' first keyword (upper case), BLOCK, IF or WHILE
    Public Toks As New List(Of Tok)  ' significant tokens of a simple statement or the condition
    Public Body As List(Of Stmt)
    Public ElseBody As List(Of Stmt)
    Public Source As String          ' the text, for CREATE PROCEDURE
End Class

Friend Class SqlSyntaxError
    Inherits Exception
    Public Sub New(msg As String)
        MyBase.New(msg)
    End Sub
End Class

Friend Module TSql

    Public Function Lex(sql As String) As List(Of Tok)
        Dim res As New List(Of Tok)
        Dim i = 0
        Dim n = sql.Length
        While i < n
            Dim c = sql(i)
            Dim start = i
            Dim kind As TokKind
            If Char.IsWhiteSpace(c) Then
                While i < n AndAlso Char.IsWhiteSpace(sql(i)) : i += 1 : End While
                kind = TokKind.Space
            ElseIf c = "-"c AndAlso i + 1 < n AndAlso sql(i + 1) = "-"c Then
                While i < n AndAlso sql(i) <> vbLf : i += 1 : End While
                kind = TokKind.Space
            ElseIf c = "/"c AndAlso i + 1 < n AndAlso sql(i + 1) = "*"c Then
                Dim e = sql.IndexOf("*/", i + 2, StringComparison.Ordinal)
                i = If(e < 0, n, e + 2)
                kind = TokKind.Space
            ElseIf c = "'"c OrElse ((c = "N"c OrElse c = "n"c) AndAlso i + 1 < n AndAlso sql(i + 1) = "'"c) Then
                i = SkipQuoted(sql, If(c = "'"c, i + 1, i + 2), "'"c, start)
                kind = TokKind.Str
            ElseIf c = "["c OrElse c = """"c Then
                Dim close = If(c = "["c, "]"c, """"c)
                i = SkipQuoted(sql, i + 1, close, start)
                kind = TokKind.Quoted
            ElseIf c = "@"c Then
                i += 1
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_@#$".IndexOf(sql(i)) >= 0) : i += 1 : End While
                kind = TokKind.Var
            ElseIf Char.IsDigit(c) OrElse (c = "."c AndAlso i + 1 < n AndAlso Char.IsDigit(sql(i + 1))) Then
                If c = "0"c AndAlso i + 1 < n AndAlso (sql(i + 1) = "x"c OrElse sql(i + 1) = "X"c) Then
                    i += 2
                    While i < n AndAlso Uri.IsHexDigit(sql(i)) : i += 1 : End While
                Else
                    While i < n AndAlso (Char.IsDigit(sql(i)) OrElse sql(i) = "."c) : i += 1 : End While
                    If i < n AndAlso (sql(i) = "e"c OrElse sql(i) = "E"c) AndAlso i + 1 < n AndAlso (Char.IsDigit(sql(i + 1)) OrElse sql(i + 1) = "-"c OrElse sql(i + 1) = "+"c) Then
                        i += 2
                        While i < n AndAlso Char.IsDigit(sql(i)) : i += 1 : End While
                    End If
                End If
                kind = TokKind.Number
            ElseIf Char.IsLetter(c) OrElse c = "_"c OrElse c = "#"c Then
                While i < n AndAlso (Char.IsLetterOrDigit(sql(i)) OrElse "_#$@".IndexOf(sql(i)) >= 0) : i += 1 : End While
                kind = TokKind.Word
            Else
                Dim two = If(i + 1 < n, sql.Substring(i, 2), "")
                If {"<=", ">=", "<>", "!=", "!<", "!>", "||", "+=", "-=", "*=", "/="}.Contains(two) Then i += 2 Else i += 1
                kind = TokKind.Punct
            End If
            res.Add(New Tok With {.Kind = kind, .Text = sql.Substring(start, i - start)})
        End While
        Return res
    End Function

    ''' <summary>
    ''' The index just past the closing quote of a string or quoted name whose text goes on at i (a
    ''' doubled closing quote stays inside); start is where the token began, for the error.
    ''' </summary>
    Private Function SkipQuoted(sql As String, i As Integer, close As Char, start As Integer) As Integer
        Dim n = sql.Length
        While i < n
            If sql(i) = close Then
                If i + 1 < n AndAlso sql(i + 1) = close Then
                    i += 2
                Else
                    Return i + 1
                End If
            Else
                i += 1
            End If
        End While
        Throw New SqlSyntaxError("Unclosed quotation mark after the character string '" & sql.Substring(start) & "'.")
    End Function

    ' Words that start a statement; a simple statement ends before one of them (see EndsBefore).
    Private ReadOnly Starters As String() = {"SELECT", "INSERT", "UPDATE", "DELETE", "SET", "DECLARE", "EXEC", "EXECUTE",
        "RETURN", "IF", "WHILE", "PRINT", "RAISERROR", "CREATE", "DROP", "ALTER", "TRUNCATE", "BEGIN", "COMMIT",
        "ROLLBACK", "USE", "BREAK", "CONTINUE", "SAVE"}

    ''' <summary>Reads a batch into statements.</summary>
    Public Function Parse(sql As String) As List(Of Stmt)
        Dim p As New Parser(sql)
        Return p.Block(False)
    End Function

    Private Class Parser
        ReadOnly T As List(Of Tok)
        ReadOnly Src As String
        Dim I As Integer

        Sub New(sql As String)
            Src = sql
            T = Words(sql)
        End Sub

        Function Peek(Optional k As Integer = 0) As Tok
            Return If(I + k < T.Count, T(I + k), Nothing)
        End Function

        Function Block(untilEnd As Boolean) As List(Of Stmt)
            Dim res As New List(Of Stmt)
            While True
                While Peek() IsNot Nothing AndAlso Peek().Is_(";") : I += 1 : End While
                If Peek() Is Nothing Then
                    If untilEnd Then Throw New SqlSyntaxError("Incorrect syntax near the end of the batch: END expected.")
                    Return res
                End If
                If Peek().IsWord("END") Then
                    If Not untilEnd Then Throw New SqlSyntaxError("Incorrect syntax near the keyword 'END'.")
                    I += 1
                    Return res
                End If
                res.Add(Statement())
            End While
            Return res
        End Function

        Function Statement() As Stmt
            Dim first = Peek()
            Dim second = Peek(1)
            If first.IsWord("BEGIN") AndAlso Not (second IsNot Nothing AndAlso second.IsWord("TRAN", "TRANSACTION", "DISTRIBUTED")) Then
                I += 1
                Return New Stmt With {.Kind = "BLOCK", .Body = Block(True)}
            End If
            If first.IsWord("IF", "WHILE") Then
                I += 1
                Dim s As New Stmt With {.Kind = first.Upper}
                s.Toks = Simple(True)
                If s.Toks.Count = 0 OrElse Peek() Is Nothing Then Throw New SqlSyntaxError("Incorrect syntax near '" & first.Text & "'.")
                s.Body = New List(Of Stmt) From {Statement()}
                If s.Kind = "IF" Then
                    While Peek() IsNot Nothing AndAlso Peek().Is_(";") : I += 1 : End While
                    If Peek() IsNot Nothing AndAlso Peek().IsWord("ELSE") Then
                        I += 1
                        s.ElseBody = New List(Of Stmt) From {Statement()}
                    End If
                End If
                Return s
            End If
            ' CREATE/ALTER PROCEDURE takes the rest of the batch
            Dim k = 1
            If first.IsWord("CREATE") AndAlso second IsNot Nothing AndAlso second.IsWord("OR") Then k = 3
            ' Here CREATE or ALTER PROCEDURE is accepted after other statements and takes the rest
            ' of the tokens, unlike SQL Server, which requires it to be the first statement in its
            ' batch.
            If first.IsWord("CREATE", "ALTER") AndAlso Peek(k) IsNot Nothing AndAlso Peek(k).IsWord("PROC", "PROCEDURE") Then
                Dim st As New Stmt With {.Kind = "PROCEDURE", .Toks = T.GetRange(I, T.Count - I)}
                I = T.Count
                Return st
            End If
            Dim toks = Simple(False)
            If toks.Count = 0 Then Throw New SqlSyntaxError("Incorrect syntax near '" & Peek().Text & "'.")
            Return New Stmt With {.Kind = toks(0).Upper, .Toks = toks}
        End Function

        ''' <summary>Tokens of one simple statement (or of an IF/WHILE condition).</summary>
        Function Simple(condition As Boolean) As List(Of Tok)
            Dim res As New List(Of Tok)
            Dim depth = 0
            Dim caseDepth = 0
            Dim firstWord As String = If(condition, "IF", Nothing)
            Dim seenSet = False, seenValues = False
            While Peek() IsNot Nothing
                Dim tk = Peek()
                If depth = 0 Then
                    If tk.Is_(";") Then I += 1 : Exit While
                    If tk.Kind = TokKind.Word AndAlso caseDepth = 0 AndAlso (res.Count > 0) Then
                        If tk.IsWord("END", "ELSE") Then Exit While
                        If EndsBefore(tk.Upper, firstWord, res(res.Count - 1), seenSet, seenValues, condition) Then Exit While
                    End If
                End If
                If tk.Is_("(") Then depth += 1
                If tk.Is_(")") Then depth -= 1
                If tk.IsWord("CASE") Then caseDepth += 1
                If tk.IsWord("END") AndAlso caseDepth > 0 Then caseDepth -= 1
                If depth = 0 AndAlso tk.IsWord("SET") Then seenSet = True
                If tk.IsWord("VALUES") OrElse (depth = 0 AndAlso tk.IsWord("SELECT")) Then seenValues = True ' an INSERT's rows began: a later SELECT starts anew
                If firstWord Is Nothing Then firstWord = tk.Upper
                res.Add(tk)
                I += 1
            End While
            Return res
        End Function

        Function EndsBefore(word As String, first As String, prev As Tok, seenSet As Boolean, seenValues As Boolean, condition As Boolean) As Boolean
            If Not Starters.Contains(word) Then Return False
            ' ON DELETE/UPDATE (a foreign key), FOR UPDATE, CREATE OR ALTER continue the statement
            If prev.IsWord("ON") AndAlso (word = "DELETE" OrElse word = "UPDATE") AndAlso first <> "SET" Then Return False
            If prev.IsWord("FOR") AndAlso word = "UPDATE" Then Return False
            If prev.IsWord("OR") AndAlso word = "ALTER" Then Return False
            If condition Then Return word <> "SELECT" OrElse Not prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "EXISTS", "NOT")
            Select Case word
                Case "SELECT"
                    If prev.IsWord("UNION", "ALL", "EXCEPT", "INTERSECT", "AS") Then Return False
                    If first = "INSERT" AndAlso Not seenValues Then Return False
                    If first = "WITH" OrElse first = "CREATE" OrElse first = "ALTER" OrElse (first = "DECLARE" AndAlso prev.IsWord("FOR")) Then Return False
                Case "SET"
                    If first = "UPDATE" AndAlso Not seenSet Then Return False
                Case "DELETE", "UPDATE", "INSERT"
                    If first = "CREATE" OrElse first = "ALTER" Then Return prev.Is_(";")
                Case "BEGIN", "COMMIT", "ROLLBACK", "SAVE"
                    If first = "BEGIN" OrElse first = "COMMIT" OrElse first = "ROLLBACK" OrElse first = "SAVE" Then
                        Return Not prev.IsWord("BEGIN", "COMMIT", "ROLLBACK", "SAVE")
                    End If
            End Select
            Return True
        End Function
    End Class

    ''' <summary>Joins tokens back into text with single spaces where needed.</summary>
    Public Function Join(toks As IEnumerable(Of Tok)) As String
        Dim sb As New StringBuilder
        Dim prev As Tok = Nothing
        For Each t In toks
            If prev IsNot Nothing AndAlso NeedsSpace(prev, t) Then sb.Append(" "c)
            sb.Append(t.Text)
            prev = t
        Next
        Return sb.ToString()
    End Function

    Private Function NeedsSpace(a As Tok, b As Tok) As Boolean
        If a.Is_(".") OrElse b.Is_(".") OrElse b.Is_(",") OrElse b.Is_(")") OrElse a.Is_("(") Then Return False
        If b.Is_("(") AndAlso (a.Kind = TokKind.Word OrElse a.Kind = TokKind.Quoted) Then Return Not a.IsWord("IN", "AS", "AND", "OR", "NOT", "VALUES", "EXISTS", "ON", "WHERE", "SELECT", "THEN", "ELSE", "WHEN", "FROM", "JOIN", "KEY", "TABLE", "CHECK", "DEFAULT", "RETURN", "IF", "WHILE")
        Return True
    End Function

    ''' <summary>Significant tokens of a text (no spaces or comments).</summary>
    Public Function Words(sql As String) As List(Of Tok)
        Return Lex(sql).Where(Function(x) x.Kind <> TokKind.Space).ToList()
    End Function

    Public Function MakeTok(kind As TokKind, text As String) As Tok
        Return New Tok With {.Kind = kind, .Text = text}
    End Function

    ''' <summary>
    ''' Rewrites one statement's tokens into SQLite's dialect. rowCount and tranCount answer
    ''' @@ROWCOUNT and @@TRANCOUNT; @@IDENTITY becomes last_insert_rowid().
    ''' </summary>
    Public Function Translate(src As List(Of Tok), rowCount As Long, tranCount As Integer) As List(Of Tok)
        Dim t As New List(Of Tok)(src)
        SelectAliases(t)
        Dim i = 0
        Dim isCreateTable = t.Count > 1 AndAlso t(0).IsWord("CREATE") AndAlso t(1).IsWord("TABLE")
        While i < t.Count
            Dim k = t(i)
            Dim nxt = If(i + 1 < t.Count, t(i + 1), Nothing)
            ' N'text' -> 'text'
            If k.Kind = TokKind.Str AndAlso (k.Text(0) = "N"c OrElse k.Text(0) = "n"c) Then
                t(i) = MakeTok(TokKind.Str, k.Text.Substring(1))
            ElseIf k.Kind = TokKind.Number AndAlso k.Text.StartsWith("0x", StringComparison.OrdinalIgnoreCase) Then
                ' An odd digit count gets a zero appended on the right, so 0x123 becomes X'1230',
                ' whereas SQL Server pads on the left and reads 0x123 as 0x0123.
                t(i) = MakeTok(TokKind.Str, "X'" & k.Text.Substring(2) & If(k.Text.Length Mod 2 = 1, "0", "") & "'")
            ElseIf (k.Kind = TokKind.Word OrElse k.Kind = TokKind.Quoted) AndAlso k.Name.Equals("dbo", StringComparison.OrdinalIgnoreCase) AndAlso nxt IsNot Nothing AndAlso nxt.Is_(".") Then
                ' dbo.name -> name
                t.RemoveRange(i, 2)
                Continue While
            ElseIf k.Kind = TokKind.Var AndAlso k.Text.StartsWith("@@") Then
                Select Case k.Text.ToUpperInvariant()
                    ' @@IDENTITY maps to the same last_insert_rowid() as SCOPE_IDENTITY(), so it
                    ' does not see rows inserted by triggers, unlike SQL Server, where @@IDENTITY
                    ' reflects the last insert in any scope of the session.
                    Case "@@IDENTITY" : t(i) = MakeTok(TokKind.Word, "last_insert_rowid()")
                    Case "@@ROWCOUNT" : t(i) = MakeTok(TokKind.Number, rowCount.ToString())
                    Case "@@TRANCOUNT" : t(i) = MakeTok(TokKind.Number, tranCount.ToString())
                    ' @@ERROR is always 0 in this stub, whereas SQL Server gives the error number
                    ' of the previous statement.
                    Case "@@ERROR" : t(i) = MakeTok(TokKind.Number, "0")
                    ' @@SPID is always 51 here, whereas SQL Server returns the current session's
                    ' own id.
                    Case "@@SPID" : t(i) = MakeTok(TokKind.Number, "51")
                    Case "@@VERSION" : t(i) = MakeTok(TokKind.Str, "'SQL Server stand-in over SQLite'")
                    Case "@@SERVERNAME" : t(i) = MakeTok(TokKind.Str, "'" & Environment.MachineName & "'")
                End Select
            ElseIf k.Kind = TokKind.Word AndAlso nxt IsNot Nothing AndAlso nxt.Is_("(") Then
                Select Case k.Upper
                    Case "GETDATE", "SYSDATETIME", "CURRENT_TIMESTAMP"
                        ' whole seconds, so the value reads back equal through datetime's 1/300 s steps
                        If i + 2 < t.Count AndAlso t(i + 2).Is_(")") Then
                            t.RemoveRange(i, 3)
                            t.Insert(i, MakeTok(TokKind.Word, "strftime('%Y-%m-%d %H:%M:%S.000','now','localtime')"))
                        End If
                    Case "GETUTCDATE", "SYSUTCDATETIME"
                        If i + 2 < t.Count AndAlso t(i + 2).Is_(")") Then
                            t.RemoveRange(i, 3)
                            t.Insert(i, MakeTok(TokKind.Word, "strftime('%Y-%m-%d %H:%M:%S.000','now')"))
                        End If
                    Case "SCOPE_IDENTITY"
                        If i + 2 < t.Count AndAlso t(i + 2).Is_(")") Then
                            t.RemoveRange(i, 3)
                            t.Insert(i, MakeTok(TokKind.Word, "last_insert_rowid()"))
                        End If
                    Case "ISNULL" : t(i) = MakeTok(TokKind.Word, "IFNULL")
                    ' SQLite's LENGTH counts trailing spaces, while SQL Server's LEN leaves them
                    ' out, so 'ab  ' gives 4 here and 2 in SQL Server.
                    Case "LEN" : t(i) = MakeTok(TokKind.Word, "LENGTH")
                    Case "CONCAT"
                        ' CONCAT(a, b) -> (IFNULL(a,'')||IFNULL(b,'')): NULL joins as ''
                        Dim e = CloseOf(t, i + 1)
                        Dim r = New List(Of Tok) From {MakeTok(TokKind.Punct, "(")}
                        For Each arg In SplitTop(t.GetRange(i + 2, e - i - 2))
                            If r.Count > 1 Then r.Add(MakeTok(TokKind.Punct, "||"))
                            r.AddRange(Words("IFNULL(")) : r.AddRange(arg) : r.AddRange(Words(",'')"))
                        Next
                        r.Add(MakeTok(TokKind.Punct, ")"))
                        t.RemoveRange(i, e - i + 1)
                        t.InsertRange(i, r)
                    Case "NEWID" : t(i) = MakeTok(TokKind.Word, "lower(hex(randomblob(4))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(2))||'-'||hex(randomblob(6)))") : t.RemoveRange(i + 1, 2)
                    Case "IDENTITY"
                        If isCreateTable Then TranslateIdentity(t, i) : Continue While
                    Case "WITH"
                        ' table hints: WITH (NOLOCK) etc.
                        If i + 2 < t.Count AndAlso t(i + 2).IsWord("NOLOCK", "ROWLOCK", "UPDLOCK", "HOLDLOCK", "READPAST", "READUNCOMMITTED", "TABLOCK", "TABLOCKX", "XLOCK", "PAGLOCK", "NOWAIT", "SERIALIZABLE", "READCOMMITTED") Then
                            Dim e = t.FindIndex(i, Function(x) x.Is_(")"))
                            t.RemoveRange(i, e - i + 1)
                            Continue While
                        End If
                End Select
            ElseIf k.IsWord("CURRENT_TIMESTAMP") Then
                t(i) = MakeTok(TokKind.Word, "strftime('%Y-%m-%d %H:%M:%S.000','now','localtime')")
            ElseIf k.IsWord("IDENTITY") AndAlso isCreateTable Then
                TranslateIdentity(t, i)
                Continue While
            ElseIf k.IsWord("CLUSTERED", "NONCLUSTERED") AndAlso isCreateTable Then
                t.RemoveAt(i)
                Continue While
            ElseIf k.IsWord("ON") AndAlso isCreateTable AndAlso nxt IsNot Nothing AndAlso (nxt.Name.Equals("PRIMARY", StringComparison.OrdinalIgnoreCase)) AndAlso Depth(t, i) = 0 Then
                t.RemoveRange(i, 2)
                Continue While
            ElseIf k.IsWord("TOP") AndAlso i > 0 AndAlso t(i - 1).IsWord("SELECT", "DISTINCT", "ALL") Then
                ' SELECT TOP n ... -> SELECT ... LIMIT n (at the end of that SELECT)
                Dim count As String
                Dim take As Integer
                If nxt IsNot Nothing AndAlso nxt.Is_("(") Then
                    Dim e = t.FindIndex(i, Function(x) x.Is_(")"))
                    count = Join(t.GetRange(i + 2, e - i - 2))
                    take = e - i + 1
                Else
                    count = nxt.Text
                    take = 2
                End If
                ' TOP n PERCENT becomes LIMIT -1, which in SQLite returns every row, whereas SQL
                ' Server returns only that percentage of the rows.
                If i + take < t.Count AndAlso t(i + take).IsWord("PERCENT") Then take += 1 : count = "-1"
                ' WITH TIES is dropped, so exactly n rows come back, whereas SQL Server also
                ' returns the rows that tie with the last one on the ORDER BY values.
                If i + take < t.Count AndAlso t(i + take).IsWord("WITH") AndAlso i + take + 1 < t.Count AndAlso t(i + take + 1).IsWord("TIES") Then take += 2
                Dim d = Depth(t, i)
                t.RemoveRange(i, take)
                ' end of this SELECT: the ')' closing its level, or the end
                Dim endAt = t.Count
                Dim level = 0
                For j = i To t.Count - 1
                    If t(j).Is_("(") Then level += 1
                    If t(j).Is_(")") Then
                        If level = 0 Then endAt = j : Exit For
                        level -= 1
                    End If
                    If level = 0 AndAlso t(j).IsWord("UNION", "EXCEPT", "INTERSECT") Then endAt = j : Exit For
                Next
                t.Insert(endAt, MakeTok(TokKind.Word, "LIMIT " & count))
                Continue While
            End If
            i += 1
        End While
        If t.Count > 3 AndAlso t(0).IsWord("DELETE") AndAlso t(2).IsWord("FROM") Then DeleteFromJoin(t)
        Return t
    End Function

    ''' <summary>The index of the ')' that closes the '(' at open.</summary>
    Private Function CloseOf(t As List(Of Tok), open As Integer) As Integer
        Dim level = 0
        For j = open To t.Count - 1
            If t(j).Is_("(") Then level += 1
            If t(j).Is_(")") Then level -= 1
            If level = 0 Then Return j
        Next
        Throw New SqlSyntaxError("Incorrect syntax near '" & t(open).Text & "'.")
    End Function

    ''' <summary>
    ''' Select items written alias = expr (alias a name or [name]) become expr AS alias, in every
    ''' SELECT's list (after DISTINCT/ALL and TOP n).
    ''' </summary>
    Private Sub SelectAliases(t As List(Of Tok))
        Dim i = 0
        While i < t.Count
            If t(i).IsWord("SELECT") Then
                Dim s = i + 1
                While s < t.Count AndAlso t(s).IsWord("DISTINCT", "ALL") : s += 1 : End While
                If s + 1 < t.Count AndAlso t(s).IsWord("TOP") Then s = If(t(s + 1).Is_("("), CloseOf(t, s + 1), s + 1) + 1
                While s < t.Count AndAlso t(s).IsWord("PERCENT", "WITH", "TIES") : s += 1 : End While
                ' the list ends at FROM/INTO/WHERE... of its level, or the ')' closing it
                Dim e = s
                Dim level = 0
                While e < t.Count AndAlso Not (level = 0 AndAlso t(e).IsWord("FROM", "INTO", "WHERE", "GROUP", "HAVING", "ORDER", "UNION", "EXCEPT", "INTERSECT"))
                    If t(e).Is_("(") Then level += 1
                    If t(e).Is_(")") Then level -= 1
                    If level < 0 Then Exit While
                    e += 1
                End While
                Dim list As New List(Of Tok)
                For Each item In SplitTop(t.GetRange(s, e - s))
                    If list.Count > 0 Then list.Add(MakeTok(TokKind.Punct, ","))
                    If item.Count > 2 AndAlso (item(0).Kind = TokKind.Word OrElse item(0).Kind = TokKind.Quoted) AndAlso item(1).Is_("=") Then
                        list.AddRange(item.Skip(2)) : list.Add(MakeTok(TokKind.Word, "AS")) : list.Add(item(0))
                    Else
                        list.AddRange(item)
                    End If
                Next
                t.RemoveRange(s, e - s)
                t.InsertRange(s, list)
            End If
            i += 1
        End While
    End Sub

    ''' <summary>
    ''' DELETE target FROM table [AS] alias JOIN ... WHERE ... (target the alias or the table) becomes
    ''' DELETE FROM table WHERE rowid IN (SELECT target.rowid FROM table [AS] alias JOIN ... WHERE ...).
    ''' </summary>
    Private Sub DeleteFromJoin(t As List(Of Tok))
        Dim target = t(1).Name
        ' its first mention in the FROM clause that is not part of a dotted name
        Dim j = Enumerable.Range(3, t.Count - 3).FirstOrDefault(Function(x) (t(x).Kind = TokKind.Word OrElse t(x).Kind = TokKind.Quoted) AndAlso
            t(x).Name.Equals(target, StringComparison.OrdinalIgnoreCase) AndAlso Not t(x - 1).Is_(".") AndAlso Not (x + 1 < t.Count AndAlso t(x + 1).Is_(".")))
        If j = 0 Then Throw New SqlSyntaxError("The object name '" & target & "' is not found in the FROM clause.")
        Dim table = t(j)
        Dim ref = t(j)
        If Not t(j - 1).IsWord("FROM", "JOIN") Then
            table = t(If(t(j - 1).IsWord("AS"), j - 2, j - 1)) ' target is the alias
        ElseIf j + 1 < t.Count AndAlso (t(j + 1).Kind = TokKind.Word OrElse t(j + 1).Kind = TokKind.Quoted) AndAlso Not t(j + 1).IsWord("ON", "INNER", "LEFT", "RIGHT", "FULL", "CROSS", "OUTER", "JOIN", "WHERE") Then
            ref = t(If(t(j + 1).IsWord("AS"), j + 2, j + 1)) ' target is the table; its alias names it
        End If
        Dim res = Words("DELETE FROM")
        res.Add(table)
        res.AddRange(Words("WHERE rowid IN (SELECT"))
        res.Add(ref)
        res.AddRange(Words(".rowid"))
        res.AddRange(t.GetRange(2, t.Count - 2))
        res.Add(MakeTok(TokKind.Punct, ")"))
        t.Clear()
        t.AddRange(res)
    End Sub

    Private Function Depth(t As List(Of Tok), at As Integer) As Integer
        Dim d = 0
        For j = 0 To at - 1
            If t(j).Is_("(") Then d += 1
            If t(j).Is_(")") Then d -= 1
        Next
        Return d
    End Function

    ''' <summary>
    ''' In CREATE TABLE, "type IDENTITY(1,1) ... PRIMARY KEY" becomes "INTEGER PRIMARY KEY AUTOINCREMENT"
    ''' (SQLite's counter column); a table-level PRIMARY KEY naming that column is dropped.
    ''' </summary>
    Private Sub TranslateIdentity(t As List(Of Tok), i As Integer)
        ' column name and type start after the previous ',' or '(' at the same level
        Dim colStart = i - 1
        Dim level = 0
        While colStart > 0
            If t(colStart).Is_(")") Then level += 1
            If t(colStart).Is_("(") Then
                If level = 0 Then Exit While
                level -= 1
            End If
            If level = 0 AndAlso t(colStart).Is_(",") Then Exit While
            colStart -= 1
        End While
        Dim colName = t(colStart + 1).Name
        ' replace the type (tokens between the name and IDENTITY) and IDENTITY(seed, step)
        Dim identEnd = i
        If i + 1 < t.Count AndAlso t(i + 1).Is_("(") Then identEnd = t.FindIndex(i, Function(x) x.Is_(")"))
        t.RemoveRange(colStart + 2, identEnd - colStart - 1)
        t.Insert(colStart + 2, MakeTok(TokKind.Word, "INTEGER PRIMARY KEY AUTOINCREMENT"))
        ' drop a PRIMARY KEY in the same column definition
        Dim j = colStart + 3
        level = 0
        While j < t.Count
            If t(j).Is_("(") Then level += 1
            If t(j).Is_(")") Then
                If level = 0 Then Exit While
                level -= 1
            End If
            If level = 0 AndAlso t(j).Is_(",") Then Exit While
            If t(j).IsWord("PRIMARY") AndAlso j + 1 < t.Count AndAlso t(j + 1).IsWord("KEY") Then
                t.RemoveRange(j, 2)
                Continue While
            End If
            j += 1
        End While
        ' drop "[CONSTRAINT name] PRIMARY KEY (colName)" at table level
        For j = 0 To t.Count - 4
            If t(j).IsWord("PRIMARY") AndAlso t(j + 1).IsWord("KEY") AndAlso t(j + 2).Is_("(") AndAlso
               t(j + 3).Name.Equals(colName, StringComparison.OrdinalIgnoreCase) AndAlso j + 4 < t.Count AndAlso t(j + 4).Is_(")") Then
                Dim s = j
                If s >= 2 AndAlso t(s - 2).IsWord("CONSTRAINT") Then s -= 2
                Dim e = j + 4
                ' with its comma
                If s > 0 AndAlso t(s - 1).Is_(",") Then
                    s -= 1
                ElseIf e + 1 < t.Count AndAlso t(e + 1).Is_(",") Then
                    e += 1
                End If
                t.RemoveRange(s, e - s + 1)
                Exit For
            End If
        Next
    End Sub

    ''' <summary>Splits tokens at the commas of their own level.</summary>
    Public Function SplitTop(toks As List(Of Tok), Optional sep As String = ",") As List(Of List(Of Tok))
        Dim res As New List(Of List(Of Tok))
        Dim cur As New List(Of Tok)
        Dim level = 0
        For Each k In toks
            If k.Is_("(") Then level += 1
            If k.Is_(")") Then level -= 1
            If level = 0 AndAlso k.Is_(sep) Then
                res.Add(cur) : cur = New List(Of Tok)
            Else
                cur.Add(k)
            End If
        Next
        If cur.Count > 0 OrElse res.Count > 0 Then res.Add(cur)
        Return res
    End Function
End Module
