' Stand-in for SQL Server: reads the fields of one TDS message sent by the client (login, RPC
' parameters, transaction requests).
Imports System.Numerics
Imports System.Text

''' <summary>The TYPE_INFO of a parameter or column.</summary>
Friend Class TdsType
    Public Const IntN As Byte = &H26, BitN As Byte = &H68, FltN As Byte = &H6D, MoneyN As Byte = &H6E
    Public Const DateTimN As Byte = &H6F, DecimalN As Byte = &H6A, NumericN As Byte = &H6C, Guid As Byte = &H24
    Public Const DateN As Byte = &H28, TimeN As Byte = &H29, DateTime2N As Byte = &H2A, DateTimeOffsetN As Byte = &H2B
    Public Const BigVarChar As Byte = &HA7, BigChar As Byte = &HAF, NVarChar As Byte = &HE7, NChar As Byte = &HEF
    Public Const BigVarBinary As Byte = &HA5, BigBinary As Byte = &HAD

    ''' <summary>SQL_Latin1_General_CP1_CI_AS: code page 1252.</summary>
    Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Code As Byte
    Public Length As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Collation As Byte()

    Public ReadOnly Property IsPlp As Boolean
        Get
            Return Length = &HFFFF AndAlso (IsText OrElse Code = BigVarBinary OrElse Code = BigBinary)
        End Get
    End Property

    Public ReadOnly Property IsText As Boolean
        Get
            Return Code = BigVarChar OrElse Code = BigChar OrElse Code = NVarChar OrElse Code = NChar
        End Get
    End Property

    Public ReadOnly Property IsUnicode As Boolean
        Get
            Return Code = NVarChar OrElse Code = NChar
        End Get
    End Property

    Public Sub New(code As Byte, Optional length As Integer = 0, Optional precision As Byte = 0, Optional scale As Byte = 0)
        Me.Code = code
        Me.Length = length
        Me.Precision = precision
        Me.Scale = scale
        If IsText Then Collation = DefaultCollation
    End Sub

    ''' <summary>Decimal and numeric carry a sign byte and 4, 8, 12 or 16 bytes by precision.</summary>
    Public Shared Function ForDecimal(precision As Integer, scale As Integer) As TdsType
        precision = Math.Max(1, Math.Min(38, precision))
        ' Scale is capped at 28, the most a .NET Decimal holds, unlike SQL Server, which allows
        ' decimal and numeric scales up to 38.
        scale = Math.Max(0, Math.Min(Math.Min(scale, precision), 28))
        Dim len As Integer = If(precision <= 9, 5, If(precision <= 19, 9, If(precision <= 28, 13, 17)))
        Return New TdsType(DecimalN, len, CByte(precision), CByte(scale))
    End Function

    ''' <summary>The TDS type a MariaDB result column is sent as.</summary>
    Public Shared Function ForColumn(col As MySqlConnector.MySqlDbColumn) As TdsType
        Dim size As Integer = If(col.ColumnSize, 0)
        Dim name As String = If(col.DataTypeName, "").ToUpperInvariant()
        Dim t As Type = col.DataType
        If t Is GetType(Boolean) OrElse (name = "BIT" AndAlso size = 1) Then Return New TdsType(BitN, 1)
        If t Is GetType(Byte) Then Return New TdsType(IntN, 1)
        If t Is GetType(SByte) OrElse t Is GetType(Short) Then Return New TdsType(IntN, 2)
        If t Is GetType(UShort) OrElse t Is GetType(Integer) Then Return New TdsType(IntN, 4)
        If t Is GetType(UInteger) OrElse t Is GetType(Long) Then Return New TdsType(IntN, 8)
        If t Is GetType(ULong) Then Return ForDecimal(20, 0)
        If t Is GetType(Decimal) Then Return ForDecimal(If(col.NumericPrecision, 38), If(col.NumericScale, 0))
        If t Is GetType(Single) Then Return New TdsType(FltN, 4)
        If t Is GetType(Double) Then Return New TdsType(FltN, 8)
        If t Is GetType(DateTime) Then Return If(name = "DATE", New TdsType(DateN), New TdsType(DateTime2N, 0, 0, 7))
        If t Is GetType(TimeSpan) Then Return New TdsType(TimeN, 0, 0, 7)
        If t Is GetType(DateTimeOffset) Then Return New TdsType(DateTimeOffsetN, 0, 0, 7)
        If t Is GetType(System.Guid) Then Return New TdsType(Guid, 16)
        If t Is GetType(Byte()) Then Return New TdsType(BigVarBinary, If(size > 0 AndAlso size <= 8000, size, &HFFFF))
        Return New TdsType(NVarChar, If(size > 0 AndAlso size <= 4000, size * 2, &HFFFF))
    End Function
End Class

''' <summary>Reads little-endian TDS fields from one message.</summary>
Friend Class TdsReader
    Private ReadOnly _data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        _data = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= _data.Length
        End Get
    End Property

    Public Function Peek() As Byte
        Return _data(Pos)
    End Function

    Public Function ReadByte() As Byte
        Pos += 1
        Return _data(Pos - 1)
    End Function

    Public Function ReadUInt16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(_data, Pos - 2)
    End Function

    Public Function ReadInt32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(_data, Pos - 4)
    End Function

    Public Function ReadBytes(count As Integer) As Byte()
        Dim b(count - 1) As Byte
        Buffer.BlockCopy(_data, Pos, b, 0, count)
        Pos += count
        Return b
    End Function

    Public Function ReadUnicode(chars As Integer) As String
        Pos += chars * 2
        Return Encoding.Unicode.GetString(_data, Pos - chars * 2, chars * 2)
    End Function

    ''' <summary>B_VARCHAR: a length in characters (one byte), then UCS-2.</summary>
    Public Function ReadBVarChar() As String
        Return ReadUnicode(ReadByte())
    End Function

    ''' <summary>ALL_HEADERS (TDS 7.2 and later) lead every batch, RPC and transaction request.</summary>
    Public Sub SkipAllHeaders()
        Dim total As Integer = ReadInt32()
        ' The header contents, including the transaction descriptor, are skipped unread, while SQL
        ' Server reads them and uses the descriptor to pick the transaction a request runs in.
        Pos += total - 4
    End Sub

    Public Function ReadTypeInfo() As TdsType
        Dim t As New TdsType(ReadByte())
        Select Case t.Code
            Case TdsType.IntN, TdsType.BitN, TdsType.FltN, TdsType.MoneyN, TdsType.DateTimN, TdsType.Guid
                t.Length = ReadByte()
            Case TdsType.DecimalN, TdsType.NumericN
                t.Length = ReadByte()
                t.Precision = ReadByte()
                t.Scale = ReadByte()
            Case TdsType.DateN
            Case TdsType.TimeN, TdsType.DateTime2N, TdsType.DateTimeOffsetN
                t.Scale = ReadByte()
            Case TdsType.BigVarChar, TdsType.BigChar, TdsType.NVarChar, TdsType.NChar
                t.Length = ReadUInt16()
                t.Collation = ReadBytes(5)
            Case TdsType.BigVarBinary, TdsType.BigBinary
                t.Length = ReadUInt16()
            Case Else
                ' Types outside this list are refused here, such as the fixed-length integer
                ' types, TEXT, NTEXT, IMAGE, XML and table-valued parameters, though SQL Server
                ' accepts them.
                Throw New NotSupportedException(String.Format("TDS type 0x{0:X2} is not served by the stand-in.", t.Code))
        End Select
        Return t
    End Function

    ''' <summary>One value of the given type; DBNull for NULL.</summary>
    Public Function ReadValue(t As TdsType) As Object
        If t.IsText OrElse t.Code = TdsType.BigVarBinary OrElse t.Code = TdsType.BigBinary Then
            Dim bytes As Byte()
            If t.IsPlp Then
                bytes = ReadPlp()
            Else
                Dim len As Integer = ReadUInt16()
                bytes = If(len = &HFFFF, Nothing, ReadBytes(len))
            End If
            If bytes Is Nothing Then Return DBNull.Value
            If Not t.IsText Then Return bytes
            ' Single-byte text is always decoded as code page 1252, whatever collation its
            ' TYPE_INFO carried, unlike SQL Server, which decodes by the code page of that
            ' collation.
            Return If(t.IsUnicode, Encoding.Unicode, Encoding.GetEncoding(1252)).GetString(bytes)
        End If

        Dim n As Integer = ReadByte()
        If n = 0 Then Return DBNull.Value
        Dim v As Byte() = ReadBytes(n)
        Select Case t.Code
            Case TdsType.IntN
                Select Case n
                    Case 1 : Return v(0)
                    Case 2 : Return BitConverter.ToInt16(v, 0)
                    Case 4 : Return BitConverter.ToInt32(v, 0)
                    Case Else : Return BitConverter.ToInt64(v, 0)
                End Select
            Case TdsType.BitN
                Return v(0) <> 0
            Case TdsType.FltN
                Return If(n = 4, CDbl(BitConverter.ToSingle(v, 0)), BitConverter.ToDouble(v, 0))
            Case TdsType.MoneyN
                Dim raw As Long = If(n = 4, BitConverter.ToInt32(v, 0),
                    (CLng(BitConverter.ToInt32(v, 0)) << 32) Or BitConverter.ToUInt32(v, 4))
                Return raw / 10000D
            Case TdsType.DateTimN
                If n = 4 Then Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(v, 0)).AddMinutes(BitConverter.ToUInt16(v, 2))
                Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(v, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(v, 4) * 100000.0R / 3)))
            Case TdsType.DecimalN, TdsType.NumericN
                Dim mag(11) As Byte
                ' Only the low 12 bytes of the magnitude are kept, so a 17-byte value beyond the
                ' 96-bit Decimal range loses its high bytes, while SQL Server holds all 38 digits.
                Buffer.BlockCopy(v, 1, mag, 0, Math.Min(12, n - 1))
                Return New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), v(0) = 0, t.Scale)
            Case TdsType.Guid
                Return New System.Guid(v)
            Case TdsType.DateN
                Return New DateTime(LittleEndian(v, 0, 3) * TimeSpan.TicksPerDay)
            Case TdsType.TimeN
                Return New TimeSpan(LittleEndian(v, 0, n) * TimeUnit(t.Scale))
            Case TdsType.DateTime2N
                Return New DateTime(LittleEndian(v, n - 3, 3) * TimeSpan.TicksPerDay + LittleEndian(v, 0, n - 3) * TimeUnit(t.Scale))
            Case TdsType.DateTimeOffsetN
                Dim offset As New TimeSpan(0, BitConverter.ToInt16(v, n - 2), 0)
                Dim utcTicks As Long = LittleEndian(v, n - 5, 3) * TimeSpan.TicksPerDay + LittleEndian(v, 0, n - 5) * TimeUnit(t.Scale)
                Return New DateTimeOffset(utcTicks + offset.Ticks, offset)
        End Select
        Return DBNull.Value
    End Function

    ''' <summary>PLP: total length (8 bytes, all ones for NULL), then chunks up to a zero length.</summary>
    Private Function ReadPlp() As Byte()
        Dim total As Long = BitConverter.ToInt64(_data, Pos)
        Pos += 8
        If total = -1 Then Return Nothing
        Dim ms As New IO.MemoryStream
        Do
            Dim chunk As Integer = ReadInt32()
            If chunk = 0 Then Exit Do
            ms.Write(_data, Pos, chunk)
            Pos += chunk
        Loop
        Return ms.ToArray()
    End Function

    Friend Shared Function LittleEndian(v As Byte(), start As Integer, count As Integer) As Long
        Dim result As Long = 0
        For i As Integer = count - 1 To 0 Step -1
            result = (result << 8) Or v(start + i)
        Next
        Return result
    End Function

    ''' <summary>100 ns ticks in one unit of a time of the given scale.</summary>
    Friend Shared Function TimeUnit(scale As Integer) As Long
        Return CLng(Math.Pow(10, 7 - scale))
    End Function
End Class
