' Stand-in for SQL Server: writes the TDS tokens of one reply and sends them to the client as
' packets of the negotiated size.
Imports System.Globalization
Imports System.IO
Imports System.Numerics
Imports System.Text

Friend Class TdsWriter
    Public Const DoneMore As Integer = &H1, DoneError As Integer = &H2, DoneCount As Integer = &H10, DoneAttention As Integer = &H20
    Public Const TokenDone As Byte = &HFD, TokenDoneProc As Byte = &HFE, TokenDoneInProc As Byte = &HFF

    Private ReadOnly _stream As Stream
    Private ReadOnly _buf As New MemoryStream
    Private ReadOnly _spid As Integer
    Private _packetId As Byte
    Public PacketSize As Integer = 4096

    Public Sub New(stream As Stream, spid As Integer)
        _stream = stream
        _spid = spid
    End Sub

#Region "Fields"
    Public Sub WriteByte(b As Integer)
        _buf.WriteByte(CByte(b And &HFF))
    End Sub

    Public Sub WriteBytes(b As Byte())
        _buf.Write(b, 0, b.Length)
    End Sub

    Public Sub WriteUInt16(v As Integer)
        WriteByte(v)
        WriteByte(v >> 8)
    End Sub

    Public Sub WriteInt32(v As Integer)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub WriteInt64(v As Long)
        WriteBytes(BitConverter.GetBytes(v))
    End Sub

    Private Sub WriteLittleEndian(v As Long, count As Integer)
        For i As Integer = 0 To count - 1
            WriteByte(CInt((v >> (8 * i)) And &HFF))
        Next
    End Sub

    Public Sub WriteUnicode(s As String)
        WriteBytes(Encoding.Unicode.GetBytes(s))
    End Sub

    Public Sub WriteBVarChar(s As String)
        s = If(s, "")
        If s.Length > 128 Then s = s.Substring(0, 128)
        WriteByte(s.Length)
        WriteUnicode(s)
    End Sub

    Public Sub WriteUsVarChar(s As String)
        s = If(s, "")
        If s.Length > 32000 Then s = s.Substring(0, 32000)
        WriteUInt16(s.Length)
        WriteUnicode(s)
    End Sub

    Private Sub WriteBVarByte(b As Byte())
        If b Is Nothing Then
            WriteByte(0)
        Else
            WriteByte(b.Length)
            WriteBytes(b)
        End If
    End Sub
#End Region

#Region "Types and values"
    Public Sub WriteTypeInfo(t As TdsType)
        WriteByte(t.Code)
        Select Case t.Code
            Case TdsType.IntN, TdsType.BitN, TdsType.FltN, TdsType.MoneyN, TdsType.DateTimN, TdsType.Guid
                WriteByte(t.Length)
            Case TdsType.DecimalN, TdsType.NumericN
                WriteByte(t.Length)
                WriteByte(t.Precision)
                WriteByte(t.Scale)
            Case TdsType.TimeN, TdsType.DateTime2N, TdsType.DateTimeOffsetN
                WriteByte(t.Scale)
            Case TdsType.BigVarChar, TdsType.BigChar, TdsType.NVarChar, TdsType.NChar
                WriteUInt16(t.Length)
                WriteBytes(If(t.Collation, TdsType.DefaultCollation))
            Case TdsType.BigVarBinary, TdsType.BigBinary
                WriteUInt16(t.Length)
        End Select
    End Sub

    ''' <summary>Writes a value (DBNull or Nothing for NULL) as the given type.</summary>
    Public Sub WriteValue(t As TdsType, value As Object)
        Dim isNull As Boolean = value Is Nothing OrElse TypeOf value Is DBNull
        Dim inv As CultureInfo = CultureInfo.InvariantCulture

        If t.IsText OrElse t.Code = TdsType.BigVarBinary OrElse t.Code = TdsType.BigBinary Then
            Dim bytes As Byte() = Nothing
            If Not isNull Then
                If t.IsText Then
                    Dim s As String = If(TypeOf value Is Byte(), Encoding.UTF8.GetString(DirectCast(value, Byte())), Convert.ToString(value, inv))
                    ' Non-Unicode text is always encoded with code page 1252 in this stub, even
                    ' when the type carries a collation of its own; SQL Server encodes char data
                    ' in the code page of the column's collation.
                    bytes = If(t.IsUnicode, Encoding.Unicode, Encoding.GetEncoding(1252)).GetBytes(s)
                Else
                    bytes = If(TypeOf value Is Byte(), DirectCast(value, Byte()), Encoding.UTF8.GetBytes(Convert.ToString(value, inv)))
                End If
            End If
            If t.IsPlp Then
                If bytes Is Nothing Then
                    WriteInt64(-1)
                Else
                    WriteInt64(bytes.Length)
                    If bytes.Length > 0 Then
                        WriteInt32(bytes.Length)
                        WriteBytes(bytes)
                    End If
                    WriteInt32(0)
                End If
            ElseIf bytes Is Nothing Then
                WriteUInt16(&HFFFF)
            Else
                WriteUInt16(bytes.Length)
                WriteBytes(bytes)
            End If
            Return
        End If

        If isNull Then
            WriteByte(0)
            Return
        End If

        Select Case t.Code
            Case TdsType.IntN
                WriteByte(t.Length)
                WriteLittleEndian(Convert.ToInt64(value, inv), t.Length)
            Case TdsType.BitN
                WriteByte(1)
                WriteByte(If(Convert.ToBoolean(value, inv), 1, 0))
            Case TdsType.FltN
                WriteByte(t.Length)
                If t.Length = 4 Then WriteBytes(BitConverter.GetBytes(Convert.ToSingle(value, inv))) Else WriteBytes(BitConverter.GetBytes(Convert.ToDouble(value, inv)))
            Case TdsType.MoneyN
                Dim raw As Long = CLng(Decimal.Round(Convert.ToDecimal(value, inv) * 10000D))
                WriteByte(t.Length)
                If t.Length = 4 Then
                    WriteInt32(CInt(raw))
                Else
                    WriteInt32(CInt(raw >> 32))
                    WriteLittleEndian(raw And &HFFFFFFFFL, 4)
                End If
            Case TdsType.DateTimN
                Dim d As DateTime = Convert.ToDateTime(value, inv)
                Dim days As Integer = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                If t.Length = 4 Then
                    WriteByte(4)
                    WriteUInt16(days)
                    WriteUInt16(CInt(d.TimeOfDay.TotalMinutes))
                Else
                    Dim ticks As Long = CLng(Math.Round(d.TimeOfDay.Ticks * 3 / 100000.0R))
                    If ticks >= 300L * 86400 Then days += 1 : ticks = 0
                    WriteByte(8)
                    WriteInt32(days)
                    WriteLittleEndian(ticks, 4)
                End If
            Case TdsType.DecimalN, TdsType.NumericN
                WriteDecimal(t, Convert.ToDecimal(value, inv))
            Case TdsType.Guid
                WriteByte(16)
                WriteBytes(If(TypeOf value Is Guid, DirectCast(value, Guid), New Guid(Convert.ToString(value, inv))).ToByteArray())
            Case TdsType.DateN
                WriteByte(3)
                WriteLittleEndian(Convert.ToDateTime(value, inv).Ticks \ TimeSpan.TicksPerDay, 3)
            Case TdsType.TimeN
                Dim ts As TimeSpan = If(TypeOf value Is TimeSpan, DirectCast(value, TimeSpan), TimeSpan.Parse(Convert.ToString(value, inv), inv))
                WriteByte(TimeLength(t.Scale))
                WriteLittleEndian(ts.Ticks \ TdsReader.TimeUnit(t.Scale), TimeLength(t.Scale))
            Case TdsType.DateTime2N
                Dim d As DateTime = Convert.ToDateTime(value, inv)
                WriteByte(TimeLength(t.Scale) + 3)
                WriteLittleEndian(d.TimeOfDay.Ticks \ TdsReader.TimeUnit(t.Scale), TimeLength(t.Scale))
                WriteLittleEndian(d.Ticks \ TimeSpan.TicksPerDay, 3)
            Case TdsType.DateTimeOffsetN
                Dim dto As DateTimeOffset = If(TypeOf value Is DateTimeOffset, DirectCast(value, DateTimeOffset), New DateTimeOffset(Convert.ToDateTime(value, inv)))
                Dim utc As DateTime = dto.UtcDateTime
                WriteByte(TimeLength(t.Scale) + 5)
                WriteLittleEndian(utc.TimeOfDay.Ticks \ TdsReader.TimeUnit(t.Scale), TimeLength(t.Scale))
                WriteLittleEndian(utc.Ticks \ TimeSpan.TicksPerDay, 3)
                WriteUInt16(CInt(dto.Offset.TotalMinutes))
            Case Else
                ' Any type code this Select does not handle throws NotSupportedException in this
                ' stub, whereas SQL Server sends the value.
                Throw New NotSupportedException(String.Format("TDS type 0x{0:X2} is not served by the stand-in.", t.Code))
        End Select
    End Sub

    Private Shared Function TimeLength(scale As Integer) As Integer
        Return If(scale <= 2, 3, If(scale <= 4, 4, 5))
    End Function

    ''' <summary>Sign byte (1 = positive), then the unscaled magnitude, little-endian.</summary>
    Private Sub WriteDecimal(t As TdsType, d As Decimal)
        d = Decimal.Round(d, Math.Min(CInt(t.Scale), 28))
        Dim bits As Integer() = Decimal.GetBits(d)
        Dim scale As Integer = (bits(3) >> 16) And &HFF
        Dim mag As BigInteger = (New BigInteger(CLng(bits(2)) And &HFFFFFFFFL) << 64) Or
                                (New BigInteger(CLng(bits(1)) And &HFFFFFFFFL) << 32) Or
                                New BigInteger(CLng(bits(0)) And &HFFFFFFFFL)
        mag *= BigInteger.Pow(10, t.Scale - scale)
        Dim raw As Byte() = mag.ToByteArray()
        Dim len As Integer = t.Length - 1
        If raw.Length > len AndAlso raw.Skip(len).Any(Function(b) b <> 0) Then
            Throw New OverflowException(String.Format("The value {0} does not fit decimal({1},{2}).", d, t.Precision, t.Scale))
        End If
        WriteByte(len + 1)
        WriteByte(If(d < 0, 0, 1))
        For i As Integer = 0 To len - 1
            WriteByte(If(i < raw.Length, raw(i), 0))
        Next
    End Sub
#End Region

#Region "Tokens"
    Public Sub WriteColMetadata(types As IList(Of TdsType), names As IList(Of String))
        WriteByte(&H81)
        WriteUInt16(types.Count)
        For i As Integer = 0 To types.Count - 1
            ' Every column is sent with user type 0 and flags fixed at nullable in this stub; SQL
            ' Server sends each column's actual flags, so a NOT NULL column would not be reported
            ' as nullable there.
            WriteInt32(0)      ' user type
            WriteUInt16(&H1)   ' nullable
            WriteTypeInfo(types(i))
            WriteBVarChar(names(i))
        Next
    End Sub

    ''' <summary>A whole ROW token, or nothing when one of its values can't be written.</summary>
    Public Sub WriteRow(types As IList(Of TdsType), values As Object())
        Dim mark As Long = _buf.Length
        Try
            WriteByte(&HD1)
            For i As Integer = 0 To types.Count - 1
                WriteValue(types(i), values(i))
            Next
        Catch
            _buf.SetLength(mark)
            Throw
        End Try
    End Sub

    Public Sub WriteDone(token As Byte, status As Integer, count As Long)
        WriteByte(token)
        WriteUInt16(status)
        ' The current-command field of DONE, DONEPROC and DONEINPROC is always 0 in this stub; SQL
        ' Server fills it with the kind of statement that finished.
        WriteUInt16(0)
        WriteInt64(count)
    End Sub

    ''' <summary>ERROR (class 11 and up) or INFO token.</summary>
    Public Sub WriteMessage(number As Integer, state As Integer, severity As Integer, text As String, procName As String)
        text = If(text, "")
        If text.Length > 32000 Then text = text.Substring(0, 32000)
        Dim server As String = Environment.MachineName
        procName = If(procName, "")
        If procName.Length > 128 Then procName = procName.Substring(0, 128)
        If server.Length > 128 Then server = server.Substring(0, 128)
        WriteByte(If(severity > 10, &HAA, &HAB))
        WriteUInt16(4 + 1 + 1 + 2 + text.Length * 2 + 1 + server.Length * 2 + 1 + procName.Length * 2 + 4)
        WriteInt32(number)
        WriteByte(state)
        WriteByte(severity)
        WriteUsVarChar(text)
        WriteBVarChar(server)
        WriteBVarChar(procName)
        ' The line number is always 1 in this stub; SQL Server reports the line of the batch or
        ' procedure that raised the message.
        WriteInt32(1)
    End Sub

    Public Sub WriteEnvChange(type As Integer, newValue As String, oldValue As String)
        WriteByte(&HE3)
        WriteUInt16(1 + 1 + newValue.Length * 2 + 1 + oldValue.Length * 2)
        WriteByte(type)
        WriteBVarChar(newValue)
        WriteBVarChar(oldValue)
    End Sub

    Public Sub WriteEnvChange(type As Integer, newValue As Byte(), oldValue As Byte())
        WriteByte(&HE3)
        WriteUInt16(1 + 1 + If(newValue?.Length, 0) + 1 + If(oldValue?.Length, 0))
        WriteByte(type)
        WriteBVarByte(newValue)
        WriteBVarByte(oldValue)
    End Sub

    Public Sub WriteLoginAck(progName As String, major As Integer, minor As Integer, build As Integer)
        WriteByte(&HAD)
        WriteUInt16(1 + 4 + 1 + progName.Length * 2 + 4)
        WriteByte(1)                          ' T-SQL
        ' The TDS version in the login acknowledgement is fixed at 7.4 in this stub, whatever the
        ' client asked for; SQL Server answers with the version it agreed on from the client's
        ' LOGIN7 request.
        WriteBytes(New Byte() {&H74, 0, 0, 4}) ' TDS 7.4
        WriteBVarChar(progName)
        WriteByte(major)
        WriteByte(minor)
        WriteByte(build >> 8)
        WriteByte(build)
    End Sub

    ''' <summary>A whole RETURNVALUE token (an output parameter), or nothing when its value can't be written.</summary>
    Public Sub WriteReturnValue(ordinal As Integer, name As String, t As TdsType, value As Object)
        Dim mark As Long = _buf.Length
        Try
            WriteByte(&HAC)
            WriteUInt16(ordinal)
            WriteBVarChar(name)
            ' The status is always 1 (output parameter) in this stub; SQL Server sends 2 when the
            ' value is the return value of a user-defined function.
            WriteByte(1)       ' output parameter
            WriteInt32(0)      ' user type
            WriteUInt16(&H1)   ' nullable
            WriteTypeInfo(t)
            WriteValue(t, value)
        Catch
            _buf.SetLength(mark)
            Throw
        End Try
    End Sub
#End Region

#Region "Packets"
    ''' <summary>
    ''' Sends what is written so far: all of it, the last packet marked end of message, when
    ''' final; otherwise only whole packets.
    ''' </summary>
    Public Sub Send(final As Boolean, Optional type As Byte = 4)
        Dim data As Byte() = _buf.ToArray()
        Dim room As Integer = PacketSize - 8
        Dim pos As Integer = 0
        Do
            Dim count As Integer = Math.Min(room, data.Length - pos)
            Dim last As Boolean = (pos + count = data.Length)
            If last AndAlso Not final Then Exit Do
            Dim header As Byte() = {type, CByte(If(last, 1, 0)), CByte((count + 8) >> 8), CByte((count + 8) And &HFF),
                                    CByte((_spid >> 8) And &HFF), CByte(_spid And &HFF), _packetId, 0}
            _packetId = CByte((_packetId + 1) And &HFF)
            _stream.Write(header, 0, 8)
            _stream.Write(data, pos, count)
            pos += count
            If last Then Exit Do
        Loop
        _buf.SetLength(0)
        _buf.Write(data, pos, data.Length - pos)
        If final Then _stream.Flush()
    End Sub

    ''' <summary>Sends whole packets once enough is written for them.</summary>
    Public Sub SendIfFull()
        If _buf.Length >= PacketSize * 4 Then Send(False)
    End Sub
#End Region
End Class
