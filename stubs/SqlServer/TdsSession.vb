' Stand-in for SQL Server: one client connection. Reads its TDS requests (pre-login, login, SQL
' batches, RPC calls, transaction requests, attention) and carries each out on the connection's
' own MariaDB session; every answer comes from MariaDB.
Imports System.Collections.Concurrent
Imports System.IO
Imports System.Net.Sockets
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Threading
Imports MySqlConnector

Friend Class TdsMessage
    Public Type As Byte
    Public Status As Byte
    Public Data As Byte()
End Class

Friend Class RpcParam
    Public Ordinal As Integer
    Public Name As String
    Public IsOutput As Boolean
    Public Type As TdsType
    Public Value As Object
End Class

Friend Class TdsSession
    Private Const SqlBatch As Byte = 1, Rpc As Byte = 3, Attention As Byte = 6, TransactionManager As Byte = 14, Login7 As Byte = 16, PreLogin As Byte = 18

    Private ReadOnly _client As TcpClient
    Private ReadOnly _stream As NetworkStream
    Private ReadOnly _out As TdsWriter
    Private ReadOnly _spid As Integer
    Private ReadOnly _queue As New BlockingCollection(Of TdsMessage)
    Private _db As MySqlConnection
    Private _user As String
    Private _transaction As Long
    Private _transactionCount As Integer
    ' Set by the reading thread when the client sends an attention; cleared when it is answered.
    Private _attention As Boolean
    Private _running As MySqlCommand
    ' Declared parameters (name, mode) by schema, procedure and the time it was created and altered.
    Private Shared ReadOnly Parameters As New ConcurrentDictionary(Of String, List(Of KeyValuePair(Of String, String)))

    Public Sub New(client As TcpClient, spid As Integer)
        _client = client
        _client.NoDelay = True
        _stream = client.GetStream()
        _spid = spid
        _out = New TdsWriter(_stream, spid)
    End Sub

    Public Sub Run()
        Dim reader As New Thread(AddressOf ReadMessages) With {.IsBackground = True}
        reader.Start()
        Try
            For Each message As TdsMessage In _queue.GetConsumingEnumerable()
                If message.Type = Attention Then
                    Volatile.Write(_attention, False)
                    _out.WriteDone(TdsWriter.TokenDone, TdsWriter.DoneAttention, 0)
                    _out.Send(True)
                ElseIf Not Handle(message) Then
                    Exit For
                End If
            Next
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is SocketException OrElse TypeOf ex Is ObjectDisposedException
        Catch ex As Exception
            Console.WriteLine("session {0}: {1}", _spid, ex)
        Finally
            _client.Close()
            _db?.Dispose()
        End Try
    End Sub

#Region "Packets in"
    ''' <summary>
    ''' Runs on its own thread so that an attention is seen while a request is being carried out:
    ''' it cancels the running MariaDB statement and is queued to be answered.
    ''' </summary>
    Private Sub ReadMessages()
        Try
            Dim header(7) As Byte
            Dim body As New MemoryStream
            Dim type As Byte = 0, status As Byte = 0
            Dim started As Boolean = False
            Do While ReadExact(header, 8)
                Dim payload((CInt(header(2)) << 8 Or header(3)) - 9) As Byte
                If Not ReadExact(payload, payload.Length) Then Exit Do
                If Not started Then
                    type = header(0)
                    status = header(1)
                    body.SetLength(0)
                    started = True
                End If
                body.Write(payload, 0, payload.Length)
                If (header(1) And 1) <> 0 Then
                    started = False
                    If type = Attention Then
                        Volatile.Write(_attention, True)
                        Try
                            Volatile.Read(_running)?.Cancel()
                        Catch ex As Exception
                        End Try
                    End If
                    _queue.Add(New TdsMessage With {.Type = type, .Status = status, .Data = body.ToArray()})
                End If
            Loop
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is ObjectDisposedException
        Finally
            _queue.CompleteAdding()
        End Try
    End Sub

    Private Function ReadExact(buffer As Byte(), count As Integer) As Boolean
        Dim pos As Integer = 0
        While pos < count
            Dim n As Integer = _stream.Read(buffer, pos, count - pos)
            If n <= 0 Then Return False
            pos += n
        End While
        Return True
    End Function
#End Region

    ''' <summary>Answers one request; False ends the connection.</summary>
    Private Function Handle(message As TdsMessage) As Boolean
        Select Case message.Type
            Case PreLogin
                SendPreLogin()
                Return True
            Case Login7
                Return Login(message.Data)
        End Select
        If _db Is Nothing Then Return False

        ' A pooled connection taken up again resets its session first.
        If (message.Status And &H8) <> 0 Then ResetSession()
        Dim r As New TdsReader(message.Data)
        Select Case message.Type
            Case SqlBatch
                r.SkipAllHeaders()
                RunBatch(r.ReadUnicode((message.Data.Length - r.Pos) \ 2))
            Case Rpc
                RunRpc(r)
            Case TransactionManager
                RunTransactionRequest(r)
            Case Else
                ' Bulk load requests (packet type 7) get this error too, though SQL Server accepts
                ' them.
                _out.WriteMessage(0, 1, 16, String.Format("TDS request type {0} is not served by the SQL Server stand-in.", message.Type), "")
                _out.WriteDone(TdsWriter.TokenDone, TdsWriter.DoneError, 0)
        End Select
        _out.Send(True)
        Return True
    End Function

#Region "Pre-login and login"
    ''' <summary>Version, encryption not supported (so nothing is encrypted), instance OK, no MARS.</summary>
    Private Sub SendPreLogin()
        ' The client's pre-login packet is not read: the answer is always version 11.0, encryption
        ' not supported and no MARS, so no TLS handshake follows, whereas SQL Server can encrypt
        ' at least the login.
        Dim tokens As Byte() = {0, 1, 2, 4}
        Dim values As Byte()() = {New Byte() {11, 0, 0, 0, 0, 0}, New Byte() {2}, New Byte() {0}, New Byte() {0}}
        Dim offset As Integer = tokens.Length * 5 + 1
        For i As Integer = 0 To tokens.Length - 1
            _out.WriteByte(tokens(i))
            _out.WriteByte(offset >> 8)
            _out.WriteByte(offset)
            _out.WriteByte(0)
            _out.WriteByte(values(i).Length)
            offset += values(i).Length
        Next
        _out.WriteByte(&HFF)
        For Each v As Byte() In values
            _out.WriteBytes(v)
        Next
        _out.Send(True)
    End Sub

    ''' <summary>
    ''' Logs in to MariaDB with the login's own user name, password and database (master, the
    ''' server's own database, is the session without a default database). A refused
    ''' login is answered as SQL Server does (18456, after 4060 for a database that can't be
    ''' opened) and ends the connection.
    ''' </summary>
    Private Function Login(data As Byte()) As Boolean
        Dim field As Func(Of Integer, Byte()) =
            Function(at As Integer)
                Dim b(BitConverter.ToUInt16(data, at + 2) * 2 - 1) As Byte
                Buffer.BlockCopy(data, BitConverter.ToUInt16(data, at), b, 0, b.Length)
                Return b
            End Function
        Dim user As String = Encoding.Unicode.GetString(field(40))
        Dim password As Byte() = field(44)
        For i As Integer = 0 To password.Length - 1
            Dim b As Integer = password(i) Xor &HA5
            password(i) = CByte(((b << 4) And &HF0) Or (b >> 4))
        Next
        Dim database As String = Encoding.Unicode.GetString(field(68))
        Dim packetSize As Integer = BitConverter.ToInt32(data, 8)

        Dim csb As New MySqlConnectionStringBuilder With {
            .Server = MariaDbServer, .Port = CUInt(MariaDbPort), .UserID = user,
            .Password = Encoding.Unicode.GetString(password),
            .Database = If(String.Equals(database, "master", StringComparison.OrdinalIgnoreCase), "", database),
            .AllowUserVariables = True, .Pooling = False, .ConvertZeroDateTime = True,
            .DefaultCommandTimeout = 0, .IgnoreCommandTransaction = True}
        Dim db As New MySqlConnection(csb.ConnectionString)
        Try
            db.Open()
        Catch ex As MySqlException
            db.Dispose()
            Console.WriteLine("session {0}: login refused for '{1}': {2}", _spid, user, ex.Message)
            If ex.Number = 1049 OrElse ex.Number = 1044 Then
                _out.WriteMessage(4060, 1, 11, String.Format("Cannot open database ""{0}"" requested by the login. The login failed.", database), "")
            End If
            _out.WriteMessage(18456, 1, 14, String.Format("Login failed for user '{0}'.", user), "")
            _out.WriteDone(TdsWriter.TokenDone, TdsWriter.DoneError, 0)
            _out.Send(True)
            Return False
        End Try
        _db = db
        _user = user

        If database <> "" Then _out.WriteEnvChange(1, database, "master")
        _out.WriteEnvChange(7, TdsType.DefaultCollation, Nothing)
        _out.WriteLoginAck("SQL Server stand-in on MariaDB", 11, 0, 0)
        If packetSize >= 512 AndAlso packetSize <= 32767 Then _out.WriteEnvChange(4, packetSize.ToString(), _out.PacketSize.ToString())
        _out.WriteDone(TdsWriter.TokenDone, 0, 0)
        _out.Send(True)
        If packetSize >= 512 AndAlso packetSize <= 32767 Then _out.PacketSize = packetSize
        Return True
    End Function

    ''' <summary>What a reset leaves of the session: no open transaction.</summary>
    Private Sub ResetSession()
        ' Only an open transaction is undone; temporary tables, SET options and the current
        ' database stay as they were, unlike the reset SQL Server carries out for a pooled
        ' connection.
        If _transaction <> 0 Then
            _transaction = 0
            Execute("ROLLBACK")
        End If
    End Sub
#End Region

#Region "Running on MariaDB"
    Private Sub Execute(sql As String)
        Using cmd As New MySqlCommand(sql, _db)
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    ''' <summary>
    ''' Runs the command and sends each of its result sets (COLMETADATA, ROW..., DONE). False
    ''' when MariaDB answered with an error, which is sent as an ERROR token.
    ''' </summary>
    Private Function StreamResults(cmd As MySqlCommand, doneToken As Byte, ByRef recordsAffected As Long, procName As String) As Boolean
        cmd.CommandTimeout = 0
        Volatile.Write(_running, cmd)
        Try
            Using reader As MySqlDataReader = cmd.ExecuteReader()
                Do
                    If reader.FieldCount > 0 Then
                        Dim columns = reader.GetColumnSchema()
                        Dim types As List(Of TdsType) = columns.Select(Function(c) TdsType.ForColumn(DirectCast(c, MySqlDbColumn))).ToList()
                        _out.WriteColMetadata(types, columns.Select(Function(c) c.ColumnName).ToList())
                        Dim rows As Long = 0
                        Dim values(types.Count - 1) As Object
                        While Not Volatile.Read(_attention) AndAlso reader.Read()
                            reader.GetValues(values)
                            _out.WriteRow(types, values)
                            rows += 1
                            _out.SendIfFull()
                        End While
                        _out.WriteDone(doneToken, TdsWriter.DoneMore Or TdsWriter.DoneCount, rows)
                    End If
                Loop While Not Volatile.Read(_attention) AndAlso reader.NextResult()
                recordsAffected = reader.RecordsAffected
            End Using
            Return True
        Catch ex As Exception When TypeOf ex Is MySqlException OrElse TypeOf ex Is InvalidCastException OrElse
                                  TypeOf ex Is OverflowException OrElse TypeOf ex Is FormatException OrElse TypeOf ex Is NotSupportedException
            WriteError(ex, procName)
            Return False
        Finally
            Volatile.Write(_running, Nothing)
            cmd.Dispose()
        End Try
    End Function

    ''' <summary>A MariaDB error goes with its own number and text.</summary>
    Private Sub WriteError(ex As Exception, procName As String)
        Dim number As Integer = If(TryCast(ex, MySqlException)?.Number, 0)
        _out.WriteMessage(number, 1, 16, ex.Message, procName)
    End Sub

    ''' <summary>
    ''' MariaDB's warnings and notes for the last statement, as INFO tokens; the error itself and
    ''' its trace through the procedures (note 4094, "At line N in ...") went as the ERROR token.
    ''' </summary>
    Private Sub WriteWarnings()
        Using cmd As New MySqlCommand("SHOW WARNINGS", _db), reader As MySqlDataReader = cmd.ExecuteReader()
            While reader.Read()
                If Not String.Equals(reader.GetString(0), "Error", StringComparison.OrdinalIgnoreCase) AndAlso Convert.ToInt32(reader.GetValue(1)) <> 4094 Then
                    _out.WriteMessage(Convert.ToInt32(reader.GetValue(1)), 1, 0, reader.GetString(2), "")
                End If
            End While
        End Using
    End Sub
#End Region

#Region "SQL batch"
    Private Sub RunBatch(sql As String)
        ' An empty batch does nothing, as on SQL Server (MariaDB would call it an error).
        If String.IsNullOrWhiteSpace(sql) Then
            _out.WriteDone(TdsWriter.TokenDone, 0, 0)
            Return
        End If
        Dim login As Match = TSql.AlterLoginPassword.Match(sql)
        If login.Success Then
            AlterLoginPassword(login.Groups("name").Value.Replace("]]", "]"), login.Groups("new").Value.Replace("''", "'"),
                               If(login.Groups("old").Success, login.Groups("old").Value.Replace("''", "'"), Nothing))
            Return
        End If
        Dim args As List(Of RpcParam) = Nothing
        Dim procedure As String = TSql.ProcedureCall(sql, args)
        If procedure IsNot Nothing Then
            RunProcedure(procedure, args, TdsWriter.DoneMore)
            _out.WriteDone(TdsWriter.TokenDone, 0, 0)
            Return
        End If
        Dim count As Long = -1
        Dim ok As Boolean = StreamResults(TSql.Command(sql, _db), TdsWriter.TokenDone, count, "")
        WriteWarnings()
        _out.WriteDone(TdsWriter.TokenDone, If(ok, If(count >= 0, TdsWriter.DoneCount, 0), TdsWriter.DoneError), Math.Max(count, 0))
    End Sub

    ''' <summary>
    ''' A new password for a login (a MariaDB user); with OLD_PASSWORD, only when MariaDB accepts
    ''' the old one for that user. A user sets its own password; another user's needs the right to
    ''' alter users.
    ''' </summary>
    Private Sub AlterLoginPassword(name As String, newPassword As String, oldPassword As String)
        If oldPassword IsNot Nothing Then
            Dim csb As New MySqlConnectionStringBuilder With {
                .Server = MariaDbServer, .Port = CUInt(MariaDbPort), .UserID = name, .Password = oldPassword, .Pooling = False}
            Try
                Using check As New MySqlConnection(csb.ConnectionString)
                    check.Open()
                End Using
            Catch ex As MySqlException
                _out.WriteMessage(15151, 1, 16, String.Format("Cannot alter the login '{0}', because it does not exist or you do not have permission.", name), "")
                _out.WriteDone(TdsWriter.TokenDone, TdsWriter.DoneError, 0)
                Return
            End Try
        End If
        Dim cmd As New MySqlCommand(If(String.Equals(name, _user, StringComparison.Ordinal),
                                       "SET PASSWORD = PASSWORD(@password)",
                                       "ALTER USER " & TSql.Account(name) & " IDENTIFIED BY @password"), _db)
        cmd.Parameters.AddWithValue("@password", newPassword)
        Dim count As Long = -1
        Dim ok As Boolean = StreamResults(cmd, TdsWriter.TokenDone, count, "")
        _out.WriteDone(TdsWriter.TokenDone, If(ok, 0, TdsWriter.DoneError), 0)
    End Sub
#End Region

#Region "RPC"
    Private Sub RunRpc(r As TdsReader)
        Dim calls As New List(Of KeyValuePair(Of String, List(Of RpcParam)))
        Try
            r.SkipAllHeaders()
            Do
                Dim nameLength As Integer = r.ReadUInt16()
                ' A procedure given by ID becomes a name such as #10, which no MariaDB procedure
                ' has, so the special procedures SQL Server serves by ID (sp_executesql,
                ' sp_prepare, sp_execute and the like) end in error 2812 here.
                Dim name As String = If(nameLength = &HFFFF, "#" & r.ReadUInt16(), r.ReadUnicode(nameLength))
                ' The option flags are ignored, so asking for no metadata or for a recompile
                ' changes nothing, unlike SQL Server.
                r.ReadUInt16() ' option flags
                Dim params As New List(Of RpcParam)
                While Not r.AtEnd AndAlso r.Peek() <> &HFF AndAlso r.Peek() <> &HFE
                    Dim p As New RpcParam With {.Ordinal = params.Count, .Name = r.ReadBVarChar()}
                    p.IsOutput = (r.ReadByte() And 1) <> 0
                    p.Type = r.ReadTypeInfo()
                    p.Value = r.ReadValue(p.Type)
                    params.Add(p)
                End While
                calls.Add(New KeyValuePair(Of String, List(Of RpcParam))(name, params))
                If r.AtEnd Then Exit Do
                r.ReadByte() ' batch separator
            Loop
        Catch ex As NotSupportedException
            _out.WriteMessage(0, 1, 16, ex.Message, "")
            _out.WriteDone(TdsWriter.TokenDoneProc, TdsWriter.DoneError, 0)
            Return
        End Try
        For i As Integer = 0 To calls.Count - 1
            RunProcedure(calls(i).Key, calls(i).Value, If(i < calls.Count - 1, TdsWriter.DoneMore, 0))
            If Volatile.Read(_attention) Then Exit For
        Next
    End Sub

    ''' <summary>
    ''' CALL of the procedure of that name (schema prefix dropped), its parameters in declared
    ''' order matched by name (missing ones NULL); INOUT and OUT values of output parameters go
    ''' back as RETURNVALUE tokens.
    ''' </summary>
    Private Sub RunProcedure(name As String, params As List(Of RpcParam), more As Integer)
        ' Any schema or database prefix is dropped and the procedure is looked up only in the
        ' session's current database, unlike SQL Server, which honours the prefix.
        Dim bare As String = name.Substring(name.LastIndexOf("."c) + 1).Trim("["c, "]"c)
        Dim routine As String = Nothing
        Dim declared As List(Of KeyValuePair(Of String, String)) = Nothing
        Try
            Dim key As String = Nothing
            Using cmd As New MySqlCommand("SELECT ROUTINE_SCHEMA, ROUTINE_NAME, CREATED, LAST_ALTERED FROM information_schema.ROUTINES " &
                    "WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE'", _db)
                cmd.Parameters.AddWithValue("@name", bare)
                Using reader As MySqlDataReader = cmd.ExecuteReader()
                    If reader.Read() Then
                        routine = reader.GetString(1)
                        key = String.Join("|", reader.GetString(0), routine, reader.GetValue(2), reader.GetValue(3))
                    End If
                End Using
            End Using
            ' information_schema.PARAMETERS is slow to read, so each procedure's parameters are
            ' read once for each version of it.
            If routine IsNot Nothing AndAlso Not Parameters.TryGetValue(key, declared) Then
                declared = New List(Of KeyValuePair(Of String, String))
                Using cmd As New MySqlCommand("SELECT PARAMETER_NAME, PARAMETER_MODE FROM information_schema.PARAMETERS " &
                        "WHERE SPECIFIC_SCHEMA = DATABASE() AND SPECIFIC_NAME = @name AND ROUTINE_TYPE = 'PROCEDURE' ORDER BY ORDINAL_POSITION", _db)
                    cmd.Parameters.AddWithValue("@name", routine)
                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        While reader.Read()
                            declared.Add(New KeyValuePair(Of String, String)(reader.GetString(0), reader.GetString(1)))
                        End While
                    End Using
                End Using
                Parameters(key) = declared
            End If
        Catch ex As MySqlException
            WriteError(ex, bare)
            _out.WriteDone(TdsWriter.TokenDoneProc, more Or TdsWriter.DoneError, 0)
            Return
        End Try
        If routine Is Nothing Then
            _out.WriteMessage(2812, 62, 16, String.Format("Could not find stored procedure '{0}'.", name), "")
            _out.WriteDone(TdsWriter.TokenDoneProc, more Or TdsWriter.DoneError, 0)
            Return
        End If

        Dim matches As Func(Of RpcParam, Integer, Boolean) =
            Function(p, i) If(p.Name = "", p.Ordinal = i, String.Equals(p.Name.TrimStart("@"c), declared(i).Key, StringComparison.OrdinalIgnoreCase))
        For Each p As RpcParam In params
            If Not Enumerable.Range(0, declared.Count).Any(Function(i) matches(p, i)) Then
                _out.WriteMessage(8145, 2, 16, String.Format("{0} is not a parameter for procedure {1}.", p.Name, bare), bare)
                _out.WriteDone(TdsWriter.TokenDoneProc, more Or TdsWriter.DoneError, 0)
                Return
            End If
        Next

        Dim cmdCall As New MySqlCommand With {.Connection = _db}
        Dim setOutputs As New StringBuilder
        Dim args As New List(Of String)
        Dim outputs As New List(Of KeyValuePair(Of RpcParam, String))
        For i As Integer = 0 To declared.Count - 1
            Dim index As Integer = i
            Dim p As RpcParam = params.FirstOrDefault(Function(x) matches(x, index))
            Dim arg As String = "@p" & i
            ' A declared parameter the call leaves out is passed as NULL; SQL Server instead uses
            ' the parameter's default, or raises error 201 when it has none.
            cmdCall.Parameters.AddWithValue(arg, If(p Is Nothing, DBNull.Value, p.Value))
            If declared(i).Value <> "IN" Then
                Dim variable As String = "@standin_out" & i
                setOutputs.AppendFormat("SET {0} = {1}; ", variable, arg)
                arg = variable
                If p IsNot Nothing AndAlso p.IsOutput Then outputs.Add(New KeyValuePair(Of RpcParam, String)(p, variable))
            End If
            args.Add(arg)
        Next
        cmdCall.CommandText = setOutputs.ToString() & "CALL `" & routine.Replace("`", "``") & "`(" & String.Join(", ", args) & ")"

        Dim count As Long = -1
        Dim ok As Boolean = StreamResults(cmdCall, TdsWriter.TokenDoneInProc, count, bare)
        WriteWarnings()
        If ok AndAlso outputs.Count > 0 AndAlso Not Volatile.Read(_attention) Then
            Try
                Using cmd As New MySqlCommand("SELECT " & String.Join(", ", outputs.Select(Function(o) o.Value)), _db),
                      reader As MySqlDataReader = cmd.ExecuteReader()
                    reader.Read()
                    For j As Integer = 0 To outputs.Count - 1
                        _out.WriteReturnValue(outputs(j).Key.Ordinal, outputs(j).Key.Name, outputs(j).Key.Type, reader.GetValue(j))
                    Next
                End Using
            Catch ex As Exception When TypeOf ex Is MySqlException OrElse TypeOf ex Is InvalidCastException OrElse
                                      TypeOf ex Is OverflowException OrElse TypeOf ex Is FormatException
                WriteError(ex, bare)
                ok = False
            End Try
        End If
        ' No RETURNSTATUS token comes before this DONEPROC, unlike SQL Server, which reports a
        ' procedure's return status after each RPC call.
        _out.WriteDone(TdsWriter.TokenDoneProc, more Or If(ok, If(count >= 0, TdsWriter.DoneCount, 0), TdsWriter.DoneError), Math.Max(count, 0))
    End Sub
#End Region

#Region "Transaction manager requests"
    Private Sub RunTransactionRequest(r As TdsReader)
        Try
            r.SkipAllHeaders()
            Dim request As Integer = r.ReadUInt16()
            Select Case request
                Case 5 ' begin
                    BeginTransaction(r)
                Case 7, 8 ' commit, rollback
                    Dim name As String = ReadTransactionName(r)
                    Dim flags As Integer = r.ReadByte()
                    If request = 8 AndAlso name <> "" Then
                        Execute("ROLLBACK TO SAVEPOINT `" & name.Replace("`", "``") & "`")
                    Else
                        Execute(If(request = 7, "COMMIT", "ROLLBACK"))
                        _out.WriteEnvChange(If(request = 7, 9, 10), Nothing, BitConverter.GetBytes(_transaction))
                        _transaction = 0
                    End If
                    If (flags And 1) <> 0 Then BeginTransaction(r)
                Case 9 ' save
                    Execute("SAVEPOINT `" & ReadTransactionName(r).Replace("`", "``") & "`")
                Case Else
                    ' Other requests, such as promoting the transaction to a distributed one, are
                    ' refused, though SQL Server serves them.
                    Throw New NotSupportedException(String.Format("Transaction request {0} is not served by the SQL Server stand-in.", request))
            End Select
            _out.WriteDone(TdsWriter.TokenDone, 0, 0)
        Catch ex As Exception When TypeOf ex Is MySqlException OrElse TypeOf ex Is NotSupportedException
            WriteError(ex, "")
            _out.WriteDone(TdsWriter.TokenDone, TdsWriter.DoneError, 0)
        End Try
    End Sub

    Private Sub BeginTransaction(r As TdsReader)
        Dim level As Integer = r.ReadByte()
        ReadTransactionName(r)
        ' Snapshot isolation (level 5) runs as MariaDB's REPEATABLE READ, unlike SQL Server's
        ' row-versioned snapshot isolation.
        Dim levels As String() = {"", "READ UNCOMMITTED", "READ COMMITTED", "REPEATABLE READ", "SERIALIZABLE", "REPEATABLE READ"}
        If level > 0 AndAlso level < levels.Length Then Execute("SET TRANSACTION ISOLATION LEVEL " & levels(level))
        Execute("START TRANSACTION")
        _transactionCount += 1
        _transaction = (CLng(_spid) << 32) Or _transactionCount
        _out.WriteEnvChange(8, BitConverter.GetBytes(_transaction), Nothing)
    End Sub

    ''' <summary>The name's length is given in bytes.</summary>
    Private Function ReadTransactionName(r As TdsReader) As String
        Return r.ReadUnicode(r.ReadByte() \ 2)
    End Function
#End Region
End Class
