' Stand-in for Microsoft SQL Server (see Program.vb): one client connection speaking TDS 7.4
' (pre-login without encryption, LOGIN7, SQL batches, RPC calls, transaction-manager requests,
' attention), answering with SQL Server's tokens.
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports Mono.Data.Sqlite

Partial Friend Class Session
    ReadOnly Client As TcpClient
    ReadOnly Net As NetworkStream
    ReadOnly Folder As String
    Dim PacketSize As Integer = 4096
    Dim PacketId As Integer
    Dim Out As WireWriter
    Dim LastDoneStatusAt As Long = -1
    Dim LastDoneEnd As Long = -1

    Dim Db As SqliteConnection
    Dim DbName As String
    Dim LoginDbName As String
    Dim UserName As String

    Const TOKEN_DONE As Byte = &HFD, TOKEN_DONEPROC As Byte = &HFE, TOKEN_DONEINPROC As Byte = &HFF
    Const DONE_MORE = &H1, DONE_ERROR = &H2, DONE_INXACT = &H4, DONE_COUNT = &H10, DONE_ATTN = &H20

    Public Sub New(client As TcpClient, folder As String)
        Me.Client = client
        Me.Folder = folder
        Net = client.GetStream()
    End Sub

    Public Sub Run()
        Try
            Do
                Dim type As Byte, status As Byte
                Dim msg = ReadMessage(type, status)
                If msg Is Nothing Then Exit Do
                Out = New WireWriter
                LastDoneStatusAt = -1
                If (status And &H8) <> 0 OrElse (status And &H10) <> 0 Then ResetSession((status And &H10) <> 0)
                Dim closeAfter = False
                Select Case type
                    Case 18 : PreLogin(New WireReader(msg))
                    Case 16 : closeAfter = Not Login(New WireReader(msg))
                    Case 1 : Batch(New WireReader(msg))
                    Case 3 : Rpc(New WireReader(msg))
                    Case 14 : TransactionRequest(New WireReader(msg))
                    Case 6 : WriteDone(TOKEN_DONE, DONE_ATTN, 0, 0)
                    Case Else
                        WriteError(4014, 20, "A fatal error occurred while reading the input stream from the network: packet type " & type & " is not supported.")
                        WriteDone(TOKEN_DONE, DONE_ERROR, 0, 0)
                        closeAfter = True
                End Select
                Send()
                If closeAfter Then Exit Do
            Loop
        Catch ex As IOException
        Catch ex As SocketException
        Catch ex As ObjectDisposedException
        Catch ex As Exception
            Console.Error.WriteLine("session error: " & ex.ToString())
        Finally
            Try
                If Db IsNot Nothing Then Db.Close()
            Catch
            End Try
            Client.Close()
        End Try
    End Sub

#Region "Packets"
    Private Function ReadFully(buf As Byte(), count As Integer) As Boolean
        Dim got = 0
        While got < count
            Dim n = Net.Read(buf, got, count - got)
            If n <= 0 Then Return False
            got += n
        End While
        Return True
    End Function

    ''' <summary>Reads one message (its packets up to end-of-message); Nothing when the client has gone.</summary>
    Private Function ReadMessage(ByRef type As Byte, ByRef status As Byte) As Byte()
        Dim ms As New MemoryStream
        Dim first = True
        Do
            Dim header(7) As Byte
            If Not ReadFully(header, 8) Then Return Nothing
            Dim length = (CInt(header(2)) << 8) Or header(3)
            Dim body(length - 9) As Byte
            If length > 8 AndAlso Not ReadFully(body, length - 8) Then Return Nothing
            If first Then type = header(0) : status = header(1) : first = False
            ms.Write(body, 0, body.Length)
            If (header(1) And 1) <> 0 Then Exit Do
        Loop
        Return ms.ToArray()
    End Function

    ''' <summary>Sends the reply built in Out as tabular-result packets.</summary>
    Private Sub Send()
        Dim data = Out.ToArray()
        Dim room = PacketSize - 8
        Dim offset = 0
        Do
            Dim n = Math.Min(room, data.Length - offset)
            Dim last = offset + n >= data.Length
            Dim packet(n + 7) As Byte
            packet(0) = 4
            packet(1) = CByte(If(last, 1, 0))
            packet(2) = CByte((n + 8) >> 8) : packet(3) = CByte((n + 8) And &HFF)
            ' Every session puts the same SPID, 51, in its packet headers. SQL Server puts each
            ' session's own SPID there.
            packet(4) = 0 : packet(5) = 51
            PacketId = (PacketId + 1) And &HFF
            packet(6) = CByte(PacketId)
            Array.Copy(data, offset, packet, 8, n)
            Net.Write(packet, 0, packet.Length)
            offset += n
            If last Then Exit Do
        Loop
        Net.Flush()
    End Sub
#End Region

#Region "Tokens"
    Private Sub WriteDone(token As Byte, status As Integer, curCmd As Integer, count As Long)
        Out.U8(token)
        LastDoneStatusAt = Out.Length
        Out.U16(status) : Out.U16(curCmd) : Out.I64(count)
        LastDoneEnd = Out.Length
    End Sub

    ''' <summary>Ends a reply: the last DONE loses its "more" flag, or a final DONE is added.</summary>
    Private Sub FinishDone(failed As Boolean)
        If Not failed AndAlso LastDoneStatusAt >= 0 AndAlso LastDoneEnd = Out.Length Then
            Dim bytes = Out.ToArray()
            Dim st = bytes(LastDoneStatusAt) Or (CInt(bytes(LastDoneStatusAt + 1)) << 8)
            Out.PatchU16(LastDoneStatusAt, st And Not DONE_MORE)
        Else
            WriteDone(TOKEN_DONE, If(failed, DONE_ERROR, 0), 0, 0)
        End If
    End Sub

    Private Sub WriteMessage(token As Byte, number As Integer, severity As Integer, text As String, Optional procName As String = "", Optional state As Integer = 1)
        Dim body As New WireWriter
        body.I32(number) : body.U8(state) : body.U8(severity)
        body.UsVarChar(text) : body.BVarChar(Environment.MachineName) : body.BVarChar(procName)
        ' The line number in every error and info message is always 1. SQL Server reports the line
        ' of the batch or procedure that raised the message.
        body.I32(1)
        Out.U8(token) : Out.U16(body.Length) : Out.Bytes(body.ToArray())
    End Sub

    Private Sub WriteError(number As Integer, severity As Integer, text As String, Optional procName As String = "", Optional state As Integer = 1)
        WriteMessage(&HAA, number, severity, text, procName, state)
    End Sub

    Private Sub WriteEnvChange(type As Integer, newValue As String, oldValue As String)
        Dim body As New WireWriter
        body.U8(type) : body.BVarChar(newValue) : body.BVarChar(oldValue)
        Out.U8(&HE3) : Out.U16(body.Length) : Out.Bytes(body.ToArray())
    End Sub

    Private Sub WriteEnvChangeBytes(type As Integer, newValue As Byte(), oldValue As Byte())
        Dim body As New WireWriter
        body.U8(type)
        body.U8(newValue.Length) : body.Bytes(newValue)
        body.U8(oldValue.Length) : body.Bytes(oldValue)
        Out.U8(&HE3) : Out.U16(body.Length) : Out.Bytes(body.ToArray())
    End Sub

    ''' <summary>COLMETADATA (with TABNAME and COLINFO in browse mode) and the rows.</summary>
    Private Sub WriteResult(rs As ResultSet, withRows As Boolean)
        Out.U8(&H81)
        Out.U16(rs.Columns.Count)
        For Each c In rs.Columns
            If Not c.Nullable Then c.Type = c.Type.FixedTwin()
            Out.U32(0)
            Dim flags = If(c.Nullable, 1, 0)
            If c.Identity Then
                flags = flags Or &H10
            ElseIf Not c.IsExpression Then
                flags = flags Or &H8
            End If
            Out.U16(flags)
            c.Type.Write(Out)
            Out.BVarChar(c.Name)
        Next
        If Browse Then
            Dim tables = rs.Columns.Where(Function(c) Not String.IsNullOrEmpty(c.BaseTable)).Select(Function(c) c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList()
            Dim tab As New WireWriter
            For Each t In tables
                ' Every base table is sent as a two-part name with schema "dbo". SQL Server sends
                ' the schema each table really belongs to.
                tab.U8(2) : tab.UsVarChar("dbo") : tab.UsVarChar(t)
            Next
            Out.U8(&HA4) : Out.U16(tab.Length) : Out.Bytes(tab.ToArray())
            Dim info As New WireWriter
            For i = 0 To rs.Columns.Count - 1
                Dim c = rs.Columns(i)
                info.U8(i + 1)
                Dim tableNum = tables.FindIndex(Function(t) t.Equals(c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1
                info.U8(tableNum)
                Dim st = 0
                If tableNum = 0 Then st = st Or &H4
                If c.IsKey Then st = st Or &H8
                Dim different = tableNum > 0 AndAlso Not String.IsNullOrEmpty(c.BaseColumn) AndAlso Not c.BaseColumn.Equals(c.Name, StringComparison.Ordinal)
                If different Then st = st Or &H20
                info.U8(st)
                If different Then info.BVarChar(c.BaseColumn)
            Next
            Out.U8(&HA5) : Out.U16(info.Length) : Out.Bytes(info.ToArray())
        End If
        If withRows Then
            For Each row In rs.Rows
                Out.U8(&HD1)
                For i = 0 To rs.Columns.Count - 1
                    rs.Columns(i).Type.WriteValue(Out, row(i))
                Next
            Next
        End If
    End Sub
#End Region

#Region "Login"
    Private Sub PreLogin(r As WireReader)
        ' VERSION 11.0.3000, ENCRYPTION = not supported (the session stays plain), INSTOPT ok, MARS off
        Dim options = New(Byte, Byte())() {
            (0, New Byte() {11, 0, &HB, &HB8, 0, 0}),
            (1, New Byte() {2}),
            (2, New Byte() {0}),
            (4, New Byte() {0})}
        Dim offset = options.Length * 5 + 1
        For Each o In options
            Out.U8(o.Item1)
            Out.U8(offset >> 8) : Out.U8(offset And &HFF)
            Out.U8(0) : Out.U8(o.Item2.Length)
            offset += o.Item2.Length
        Next
        Out.U8(&HFF)
        For Each o In options
            Out.Bytes(o.Item2)
        Next
    End Sub

    ''' <summary>
    ''' Any user name and password are accepted here: the password in the LOGIN7 record is never
    ''' read, and only a database with no file fails the login. SQL Server instead checks the
    ''' credentials and fails a bad login with error 18456.
    ''' </summary>
    Private Function Login(r As WireReader) As Boolean
        Dim d = r.Data
        Dim requested = BitConverter.ToInt32(d, 8)
        Dim field = Function(at As Integer) As String
                        Dim off = BitConverter.ToUInt16(d, at)
                        Dim len = BitConverter.ToUInt16(d, at + 2)
                        Return Encoding.Unicode.GetString(d, off, len * 2)
                    End Function
        UserName = field(40)
        Dim database = field(68)
        If String.IsNullOrEmpty(database) Then database = "master"
        If Not DatabaseExists(database) Then
            WriteError(4060, 11, "Cannot open database """ & database & """ requested by the login. The login failed.")
            WriteError(18456, 14, "Login failed for user '" & UserName & "'.")
            WriteDone(TOKEN_DONE, DONE_ERROR, 0, 0)
            Return False
        End If
        OpenDatabase(database)
        LoginDbName = DbName
        WriteEnvChange(1, DbName, "master")
        WriteMessage(&HAB, 5701, 0, "Changed database context to '" & DbName & "'.")
        WriteEnvChangeBytes(7, TdsType.DefaultCollation, New Byte() {})
        WriteEnvChange(2, "us_english", "")
        Dim ack As New WireWriter
        ack.U8(1) : ack.Bytes(New Byte() {&H74, 0, 0, 4})
        ack.BVarChar("Microsoft SQL Server") : ack.Bytes(New Byte() {11, 0, &HB, &HB8})
        Out.U8(&HAD) : Out.U16(ack.Length) : Out.Bytes(ack.ToArray())
        If requested >= 512 AndAlso requested <= 32767 Then PacketSize = requested
        WriteEnvChange(4, PacketSize.ToString(), "4096")
        WriteDone(TOKEN_DONE, 0, 0, 0)
        Return True
    End Function

    ''' <summary>A pooled connection handed to a new user: its transaction and options are reset.</summary>
    Private Sub ResetSession(keepTransaction As Boolean)
        ' This reset only clears these three flags, rolls back the transaction (unless it is kept)
        ' and returns to the login's database. SQL Server's connection reset also drops temporary
        ' tables and restores all SET options.
        NoCount = False : FmtOnly = False : Browse = False
        If Not keepTransaction AndAlso TranCount > 0 Then
            Try
                Exec("ROLLBACK")
            Catch
            End Try
            TranCount = 0
        End If
        If LoginDbName IsNot Nothing AndAlso Not LoginDbName.Equals(DbName, StringComparison.OrdinalIgnoreCase) AndAlso DatabaseExists(LoginDbName) Then
            Dim old = DbName
            OpenDatabase(LoginDbName)
            WriteEnvChange(1, DbName, old)
        End If
    End Sub
#End Region

#Region "Requests"
    Private Sub Batch(r As WireReader)
        r.SkipAllHeaders()
        Dim sql = Encoding.Unicode.GetString(r.Data, r.Pos, r.Data.Length - r.Pos)
        Dim scope As New Scope
        Dim failed = False
        Try
            ExecList(TSql.Parse(sql), scope)
        Catch ex As Exception
            ReportError(ex, scope)
            failed = True
        End Try
        FinishDone(failed)
    End Sub

    Private Sub Rpc(r As WireReader)
        r.SkipAllHeaders()
        While Not r.AtEnd
            Dim name As String
            Dim nameLen = r.U16()
            If nameLen = &HFFFF Then
                Dim procId = r.U16()
                ' Of the well-known RPC procedure IDs, only 10 is mapped to a name. SQL Server
                ' also accepts the others by ID, such as sp_prepare or sp_execute, but here they
                ' become names like "#12" and are passed on as ordinary procedure names.
                name = If(procId = 10, "sp_executesql", "#" & procId)
            Else
                name = r.Ucs2(nameLen)
            End If
            r.U16() ' option flags
            Dim params As New List(Of RpcParam)
            Dim failed = False
            Try
                While Not r.AtEnd AndAlso r.Data(r.Pos) <> &HFF AndAlso r.Data(r.Pos) <> &H80
                    Dim p As New RpcParam With {.Name = r.BVarChar()}
                    Dim st = r.U8()
                    p.IsOutput = (st And 1) <> 0
                    p.Type = TdsType.Read(r)
                    p.Value = p.Type.ReadValue(r)
                    params.Add(p)
                End While
                If Not r.AtEnd Then r.Pos += 1
            Catch ex As Exception
                WriteError(8009, 16, "The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. " & ex.Message)
                WriteDone(TOKEN_DONEPROC, DONE_ERROR, 0, 0)
                Return
            End Try
            Dim scope As New Scope With {.InProc = True, .ProcName = name}
            Try
                If name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase) OrElse name.EndsWith(".sp_executesql", StringComparison.OrdinalIgnoreCase) Then
                    ExecuteSql(params, scope)
                Else
                    CallProcedure(name, params, scope)
                End If
                Out.U8(&H79) : Out.I32(scope.ReturnStatus)
                For i = 0 To params.Count - 1
                    Dim p = params(i)
                    If Not p.IsOutput Then Continue For
                    Out.U8(&HAC) : Out.U16(i) : Out.BVarChar(p.Name) : Out.U8(1) : Out.U32(0) : Out.U16(1)
                    p.Type.Write(Out)
                    p.Type.WriteValue(Out, p.Type.Coerce(p.Value))
                Next
            Catch ex As Exception
                ReportError(ex, scope)
                failed = True
            End Try
            WriteDone(TOKEN_DONEPROC, If(failed, DONE_ERROR, 0) Or If(r.AtEnd, 0, DONE_MORE), 0, 0)
        End While
    End Sub

    Private Sub TransactionRequest(r As WireReader)
        r.SkipAllHeaders()
        Dim request = r.U16()
        Dim failed = False
        Try
            Select Case request
                Case 5 : BeginTran()
                Case 7 : CommitTran(True)
                Case 8 : RollbackTran()
                Case 9 ' save point: SQLite keeps one level, nothing to record
                Case Else : Throw New SqlErr(8509, "Distributed transactions are not supported by this server.")
            End Select
        Catch ex As Exception
            ReportError(ex, Nothing)
            failed = True
        End Try
        FinishDone(failed)
    End Sub

    Private Sub ReportError(ex As Exception, scope As Scope)
        Dim e = SqlErr.From(ex)
        WriteError(e.Number, e.Severity, e.Message, If(scope IsNot Nothing AndAlso scope.InProc AndAlso scope.ProcName IsNot Nothing AndAlso Not scope.ProcName.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase), scope.ProcName, ""), e.State)
    End Sub
#End Region

End Class

Friend Class RpcParam
    Public Name As String
    Public IsOutput As Boolean
    Public Type As TdsType
    Public Value As Object
End Class
