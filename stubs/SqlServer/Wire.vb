' Stand-in for Microsoft SQL Server (see Program.vb): byte-level reading and writing of the
' TDS stream (little-endian integers, UCS-2 text, TDS type descriptions and values).
Imports System.IO
Imports System.Text
Imports System.Globalization

''' <summary>Reads a request message (all its packets joined).</summary>
Friend Class WireReader
    Public ReadOnly Data As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        Me.Data = data
    End Sub

    Public ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= Data.Length
        End Get
    End Property

    Public Function U8() As Byte
        Pos += 1
        Return Data(Pos - 1)
    End Function
    ''' <summary>Moves past the size bytes of a value just read at Pos and returns that value.</summary>
    Private Function Passed(Of T)(value As T, size As Integer) As T
        Pos += size
        Return value
    End Function
    Public Function U16() As Integer
        Return Passed(BitConverter.ToUInt16(Data, Pos), 2)
    End Function
    Public Function I32() As Integer
        Return Passed(BitConverter.ToInt32(Data, Pos), 4)
    End Function
    Public Function U32() As UInteger
        Return Passed(BitConverter.ToUInt32(Data, Pos), 4)
    End Function
    Public Function I64() As Long
        Return Passed(BitConverter.ToInt64(Data, Pos), 8)
    End Function
    Public Function U64() As ULong
        Return Passed(BitConverter.ToUInt64(Data, Pos), 8)
    End Function
    Public Function Bytes(n As Integer) As Byte()
        Dim b(n - 1) As Byte
        Array.Copy(Data, Pos, b, 0, n)
        Return Passed(b, n)
    End Function
    Public Function Ucs2(chars As Integer) As String
        Return Passed(Encoding.Unicode.GetString(Data, Pos, chars * 2), chars * 2)
    End Function
    Public Function BVarChar() As String
        Return Ucs2(U8())
    End Function
    Public Function UsVarChar() As String
        Return Ucs2(U16())
    End Function

    ''' <summary>Skips ALL_HEADERS at the start of a batch, RPC or transaction request.</summary>
    Public Sub SkipAllHeaders()
        If Data.Length - Pos >= 4 Then
            Dim total = BitConverter.ToInt32(Data, Pos)
            If total >= 4 AndAlso total <= Data.Length - Pos Then Pos += total
        End If
    End Sub
End Class

''' <summary>Builds a token stream for a reply.</summary>
Friend Class WireWriter
    Public ReadOnly Buf As New MemoryStream

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(Buf.Length)
        End Get
    End Property

    Public Sub U8(v As Integer)
        Buf.WriteByte(CByte(v And &HFF))
    End Sub
    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub
    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub U32(v As UInteger)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub
    Public Sub Bytes(b As Byte())
        Buf.Write(b, 0, b.Length)
    End Sub
    Public Sub Ucs2(s As String)
        Bytes(Encoding.Unicode.GetBytes(s))
    End Sub
    ''' <summary>The text to write, empty for Nothing, cut to the most characters its length field can count.</summary>
    Private Shared Function Clipped(s As String, most As Integer) As String
        If s Is Nothing Then s = ""
        If s.Length > most Then s = s.Substring(0, most)
        Return s
    End Function
    Public Sub BVarChar(s As String)
        s = Clipped(s, 255)
        U8(s.Length) : Ucs2(s)
    End Sub
    Public Sub UsVarChar(s As String)
        s = Clipped(s, 65535)
        U16(s.Length) : Ucs2(s)
    End Sub
    ''' <summary>Overwrites a 16-bit value already written (used to patch lengths and DONE flags).</summary>
    Public Sub PatchU16(at As Long, v As Integer)
        Dim keep = Buf.Position
        Buf.Position = at
        U16(v)
        Buf.Position = keep
    End Sub
    Public Function ToArray() As Byte()
        Return Buf.ToArray()
    End Function
End Class

''' <summary>A TDS data type: the TYPE_INFO of a column, parameter or return value.</summary>
Friend Class TdsType
    Public Code As Byte
    Public MaxLen As Integer
    Public Precision As Byte
    Public Scale As Byte
    Public Collation As Byte()

    ' SQL_Latin1_General_CP1_CI_AS: LCID 1033, ignore case/kana/width, sort id 52 (code page 1252)
    Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}

    Public Const INTN As Byte = &H26, BITN As Byte = &H68, FLTN As Byte = &H6D, MONEYN As Byte = &H6E
    Public Const DATETIMN As Byte = &H6F, DECIMALN As Byte = &H6A, NUMERICN As Byte = &H6C, GUIDTYPE As Byte = &H24
    Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF, BIGVARCHAR As Byte = &HA7, BIGCHAR As Byte = &HAF
    Public Const BIGVARBINARY As Byte = &HA5, BIGBINARY As Byte = &HAD
    Public Const DATEN As Byte = &H28, TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DATETIMEOFFSETN As Byte = &H2B

    Public Shared Function Make(code As Byte, Optional maxLen As Integer = 0, Optional precision As Byte = 0, Optional scale As Byte = 0) As TdsType
        Dim t As New TdsType With {.Code = code, .MaxLen = maxLen, .Precision = precision, .Scale = scale}
        If t.IsCharType Then t.Collation = DefaultCollation
        Return t
    End Function

    Public ReadOnly Property IsCharType As Boolean
        Get
            Return Code = NVARCHAR OrElse Code = NCHAR OrElse Code = BIGVARCHAR OrElse Code = BIGCHAR OrElse Code = &H23 OrElse Code = &H63
        End Get
    End Property
    Public ReadOnly Property IsUShortLen As Boolean
        Get
            Return Code = NVARCHAR OrElse Code = NCHAR OrElse Code = BIGVARCHAR OrElse Code = BIGCHAR OrElse Code = BIGVARBINARY OrElse Code = BIGBINARY
        End Get
    End Property
    Public ReadOnly Property IsPlp As Boolean
        Get
            Return IsUShortLen AndAlso MaxLen = &HFFFF
        End Get
    End Property

    Private Shared Function FixedSize(code As Byte) As Integer
        Select Case code
            Case &H1F : Return 0
            Case &H30, &H32 : Return 1
            Case &H34 : Return 2
            Case &H38, &H3A, &H3B, &H7A : Return 4
            Case &H3C, &H3D, &H3E, &H7F : Return 8
        End Select
        Return -1
    End Function

    ''' <summary>Bytes that a decimal of this precision takes after its sign byte.</summary>
    Public Shared Function DecimalBytes(precision As Integer) As Integer
        If precision <= 9 Then Return 4
        If precision <= 19 Then Return 8
        If precision <= 28 Then Return 12
        Return 16
    End Function

    ''' <summary>Reads TYPE_INFO as a client sends it for an RPC parameter.</summary>
    Public Shared Function Read(r As WireReader) As TdsType
        Dim t As New TdsType With {.Code = r.U8()}
        Select Case t.Code
            Case &H1F, &H30, &H32, &H34, &H38, &H3A, &H3B, &H3C, &H3D, &H3E, &H7A, &H7F, DATEN
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                t.Scale = r.U8()
            Case GUIDTYPE, INTN, BITN, FLTN, MONEYN, DATETIMN, &H2F, &H27, &H2D, &H25
                t.MaxLen = r.U8()
            Case DECIMALN, NUMERICN, &H37, &H3F
                t.MaxLen = r.U8() : t.Precision = r.U8() : t.Scale = r.U8()
            Case NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR, BIGVARBINARY, BIGBINARY
                t.MaxLen = r.U16()
                If t.IsCharType Then t.Collation = r.Bytes(5)
            Case &H22, &H23, &H63, &H62
                t.MaxLen = r.I32()
                If t.IsCharType Then t.Collation = r.Bytes(5)
            Case Else
                Throw New NotSupportedException("data type 0x" & t.Code.ToString("X2") & " is not supported")
        End Select
        Return t
    End Function

    ''' <summary>Writes TYPE_INFO (COLMETADATA and RETURNVALUE use the same form for these types).</summary>
    Public Sub Write(w As WireWriter)
        w.U8(Code)
        Select Case Code
            Case &H1F, &H30, &H32, &H34, &H38, &H3A, &H3B, &H3C, &H3D, &H3E, &H7A, &H7F, DATEN
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                w.U8(Scale)
            Case DECIMALN, NUMERICN, &H37, &H3F
                w.U8(MaxLen) : w.U8(Precision) : w.U8(Scale)
            Case NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR, BIGVARBINARY, BIGBINARY
                w.U16(MaxLen)
                If IsCharType Then w.Bytes(If(Collation, DefaultCollation))
            Case Else
                w.U8(MaxLen)
        End Select
    End Sub

    Private Function CharEncoding() As Encoding
        If Code = NVARCHAR OrElse Code = NCHAR OrElse Code = &H63 Then Return Encoding.Unicode
        ' Non-Unicode text is always read and written with code page 1252 here (Latin-1 when that
        ' code page is unavailable), whatever collation the type carries. SQL Server instead takes
        ' the code page for char and varchar data from the collation.
        Try
            Return Encoding.GetEncoding(1252)
        Catch
            Return Encoding.GetEncoding(28591)
        End Try
    End Function

    ''' <summary>Reads a value of this type (an RPC parameter value). DBNull for NULL.</summary>
    Public Function ReadValue(r As WireReader) As Object
        Dim len As Integer
        Dim fixedLen = FixedSize(Code)
        If fixedLen >= 0 Then
            len = fixedLen
            If len = 0 Then Return DBNull.Value
        ElseIf IsPlp Then
            Dim total = r.U64()
            If total = ULong.MaxValue Then Return DBNull.Value
            Dim ms As New MemoryStream
            Do
                Dim chunk = CInt(r.U32())
                If chunk = 0 Then Exit Do
                ms.Write(r.Data, r.Pos, chunk)
                r.Pos += chunk
            Loop
            Return Decode(ms.ToArray())
        ElseIf IsUShortLen Then
            len = r.U16()
            If len = &HFFFF Then Return DBNull.Value
            Return Decode(r.Bytes(len))
        ElseIf Code = &H22 OrElse Code = &H23 OrElse Code = &H63 OrElse Code = &H62 Then
            len = r.I32()
            If len = -1 OrElse (Code = &H62 AndAlso len = 0) Then Return DBNull.Value
            If Code = &H62 Then Return ReadVariant(r, len)
            Return Decode(r.Bytes(len))
        Else
            len = r.U8()
            If len = 0 Then Return DBNull.Value
        End If
        Dim b = r.Bytes(len)
        Return DecodeFixed(b)
    End Function

    Private Function ReadVariant(r As WireReader, len As Integer) As Object
        Dim baseType = r.U8()
        Dim propBytes = r.U8()
        Dim inner As New TdsType With {.Code = baseType}
        Select Case baseType
            Case DECIMALN, NUMERICN, &H37, &H3F : inner.Precision = r.U8() : inner.Scale = r.U8()
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN : inner.Scale = r.U8()
            Case NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR : inner.Collation = r.Bytes(5) : r.U16()
            Case BIGVARBINARY, BIGBINARY : r.U16()
            Case Else : r.Pos += propBytes
        End Select
        Dim valueLen = len - 2 - propBytes
        Dim b = r.Bytes(valueLen)
        If inner.IsUShortLen Then Return inner.Decode(b)
        Return inner.DecodeFixed(b)
    End Function

    Private Function Decode(b As Byte()) As Object
        If Code = BIGVARBINARY OrElse Code = BIGBINARY OrElse Code = &H22 OrElse Code = &H2D OrElse Code = &H25 Then Return b
        Return CharEncoding().GetString(b)
    End Function

    Private Function DecodeFixed(b As Byte()) As Object
        Select Case Code
            Case &H30 : Return b(0)
            Case &H32, BITN : Return b(0) <> 0
            Case &H34 : Return BitConverter.ToInt16(b, 0)
            Case &H38 : Return BitConverter.ToInt32(b, 0)
            Case &H7F : Return BitConverter.ToInt64(b, 0)
            Case &H3B : Return BitConverter.ToSingle(b, 0)
            Case &H3E : Return BitConverter.ToDouble(b, 0)
            Case INTN
                Select Case b.Length
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case FLTN
                If b.Length = 4 Then Return BitConverter.ToSingle(b, 0)
                Return BitConverter.ToDouble(b, 0)
            Case &H3C, &H7A, MONEYN
                If b.Length = 4 Then Return BitConverter.ToInt32(b, 0) / 10000D
                Dim v = (CLng(BitConverter.ToInt32(b, 0)) << 32) Or CLng(BitConverter.ToUInt32(b, 4))
                Return v / 10000D
            Case &H3D, &H3A, DATETIMN
                If b.Length = 4 Then
                    Return New DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
                End If
                Dim days = BitConverter.ToInt32(b, 0)
                Dim ticks = BitConverter.ToUInt32(b, 4)
                Return New DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0))
            Case DECIMALN, NUMERICN, &H37, &H3F
                Dim mag(11) As Byte
                Array.Copy(b, 1, mag, 0, Math.Min(12, b.Length - 1))
                Return New Decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), b(0) = 0, Scale)
            Case GUIDTYPE : Return New Guid(b)
            Case DATEN : Return New DateTime(1, 1, 1).AddDays(ReadUInt(b, 0, 3))
            Case TIMEN : Return TimeSpan.FromTicks(CLng(ReadUInt(b, 0, b.Length) * Math.Pow(10, 7 - Scale)))
            Case DATETIME2N, DATETIMEOFFSETN
                Dim timeLen = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim t = CLng(ReadUInt(b, 0, timeLen) * Math.Pow(10, 7 - Scale))
                Dim d = New DateTime(1, 1, 1).AddDays(ReadUInt(b, timeLen, 3)).AddTicks(t)
                If Code = DATETIMEOFFSETN Then
                    Dim offset = BitConverter.ToInt16(b, timeLen + 3)
                    Return New DateTimeOffset(d.AddMinutes(offset), TimeSpan.FromMinutes(offset))
                End If
                Return d
            Case &H2F, &H27 : Return CharEncoding().GetString(b)
            Case &H2D, &H25 : Return b
        End Select
        Throw New NotSupportedException("data type 0x" & Code.ToString("X2") & " is not supported")
    End Function

    Private Shared Function ReadUInt(b As Byte(), at As Integer, n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or b(at + i)
        Next
        Return v
    End Function

    ''' <summary>Writes a value of this type (ROW data or RETURNVALUE); converts it first.</summary>
    Public Sub WriteValue(w As WireWriter, value As Object)
        Dim isNull = value Is Nothing OrElse TypeOf value Is DBNull
        Select Case Code
            Case INTN
                If isNull Then w.U8(0) : Return
                Dim v = ToLong(value)
                w.U8(MaxLen)
                Select Case MaxLen
                    Case 1 : w.U8(CInt(v))
                    Case 2 : w.U16(CInt(v))
                    Case 4 : w.I32(CInt(v))
                    Case Else : w.I64(v)
                End Select
            Case BITN
                If isNull Then w.U8(0) : Return
                w.U8(1) : w.U8(If(ToBool(value), 1, 0))
            Case FLTN
                If isNull Then w.U8(0) : Return
                Dim d = Convert.ToDouble(value, CultureInfo.InvariantCulture)
                w.U8(MaxLen)
                If MaxLen = 4 Then w.Bytes(BitConverter.GetBytes(CSng(d))) Else w.Bytes(BitConverter.GetBytes(d))
            Case MONEYN
                If isNull Then w.U8(0) : Return
                Dim m = CLng(Math.Round(ToDecimal(value) * 10000D))
                w.U8(MaxLen)
                If MaxLen = 4 Then
                    w.I32(CInt(m))
                Else
                    w.I32(CInt(m >> 32)) : w.U32(CUInt(m And &HFFFFFFFFL))
                End If
            Case DATETIMN
                If isNull Then w.U8(0) : Return
                Dim d = ToDate(value)
                w.U8(MaxLen)
                If MaxLen = 4 Then
                    Dim mins = CInt(Math.Round(d.TimeOfDay.TotalMinutes))
                    w.U16(CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)) : w.U16(mins)
                Else
                    Dim days = CInt((d.Date - New DateTime(1900, 1, 1)).TotalDays)
                    Dim ticks = CLng(Math.Round(d.TimeOfDay.Ticks / 10000.0 * 0.3))
                    If ticks >= 25920000L Then days += 1 : ticks = 0
                    w.I32(days) : w.U32(CUInt(ticks))
                End If
            Case DECIMALN, NUMERICN
                If isNull Then w.U8(0) : Return
                Dim d = Math.Round(ToDecimal(value), Scale, MidpointRounding.AwayFromZero)
                Dim scaled = Decimal.Truncate(Math.Abs(d) * CDec(Math.Pow(10, Scale)))
                Dim bits = Decimal.GetBits(scaled)
                Dim n = DecimalBytes(Precision)
                w.U8(n + 1)
                w.U8(If(d < 0, 0, 1))
                Dim mag As New List(Of Byte)
                mag.AddRange(BitConverter.GetBytes(bits(0)))
                mag.AddRange(BitConverter.GetBytes(bits(1)))
                mag.AddRange(BitConverter.GetBytes(bits(2)))
                mag.AddRange({0, 0, 0, 0})
                w.Bytes(mag.GetRange(0, n).ToArray())
            Case GUIDTYPE
                If isNull Then w.U8(0) : Return
                Dim g = If(TypeOf value Is Guid, CType(value, Guid), New Guid(value.ToString()))
                w.U8(16) : w.Bytes(g.ToByteArray())
            Case DATEN, DATETIME2N, TIMEN, DATETIMEOFFSETN
                If isNull Then w.U8(0) : Return
                WriteNewDate(w, value)
            Case NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR, BIGVARBINARY, BIGBINARY
                Dim b As Byte() = Nothing
                If Not isNull Then
                    If Code = BIGVARBINARY OrElse Code = BIGBINARY Then
                        ' A value that is not a byte array is turned into text and encoded as
                        ' UTF-8 in this stub. SQL Server converts nvarchar to varbinary as its
                        ' UTF-16 bytes, so N'abc' gives 0x610062006300 there, but 0x616263 here.
                        b = If(TypeOf value Is Byte(), CType(value, Byte()), Encoding.UTF8.GetBytes(ToText(value)))
                    Else
                        Dim s = ToText(value)
                        If Not IsPlp AndAlso Code <> NVARCHAR AndAlso Code <> NCHAR AndAlso s.Length > MaxLen Then s = s.Substring(0, MaxLen)
                        If Not IsPlp AndAlso (Code = NVARCHAR OrElse Code = NCHAR) AndAlso s.Length * 2 > MaxLen Then s = s.Substring(0, MaxLen \ 2)
                        b = CharEncoding().GetBytes(s)
                    End If
                    If Not IsPlp AndAlso b.Length > MaxLen Then ReDim Preserve b(MaxLen - 1)
                End If
                If IsPlp Then
                    If b Is Nothing Then w.I64(-1) : Return
                    w.I64(b.Length)
                    If b.Length > 0 Then w.I32(b.Length) : w.Bytes(b)
                    w.I32(0)
                Else
                    If b Is Nothing Then w.U16(&HFFFF) : Return
                    w.U16(b.Length) : w.Bytes(b)
                End If
            Case &H30, &H34, &H38, &H7F, &H32, &H3B, &H3E, &H7A, &H3C, &H3A, &H3D
                ' fixed-length form (a column that allows no NULL): the nullable form without its length byte
                If isNull Then Throw New InvalidCastException("NULL in a column that does not allow nulls")
                Dim twin As New WireWriter
                NullableTwin().WriteValue(twin, value)
                Dim b = twin.ToArray()
                w.Buf.Write(b, 1, b.Length - 1)
            Case Else
                Throw New NotSupportedException("data type 0x" & Code.ToString("X2") & " is not supported for results")
        End Select
    End Sub

    ''' <summary>
    ''' The fixed-length type SQL Server sends for a column that allows no NULL (the client reads
    ''' such values without a length byte); other types stay as they are.
    ''' </summary>
    Public Function FixedTwin() As TdsType
        Dim c As Byte = 0
        Select Case Code
            Case INTN : c = CByte(Select1(MaxLen, &H30, &H34, &H38, &H7F))
            Case BITN : c = &H32
            Case FLTN : c = CByte(If(MaxLen = 4, &H3B, &H3E))
            Case MONEYN : c = CByte(If(MaxLen = 4, &H7A, &H3C))
            Case DATETIMN : c = CByte(If(MaxLen = 4, &H3A, &H3D))
        End Select
        If c = 0 Then Return Me
        Return New TdsType With {.Code = c, .MaxLen = MaxLen}
    End Function

    Private Shared Function Select1(size As Integer, one As Integer, two As Integer, four As Integer, eight As Integer) As Integer
        Select Case size
            Case 1 : Return one
            Case 2 : Return two
            Case 4 : Return four
        End Select
        Return eight
    End Function

    Private Function NullableTwin() As TdsType
        Select Case Code
            Case &H30 : Return Make(INTN, 1)
            Case &H34 : Return Make(INTN, 2)
            Case &H38 : Return Make(INTN, 4)
            Case &H7F : Return Make(INTN, 8)
            Case &H32 : Return Make(BITN, 1)
            Case &H3B : Return Make(FLTN, 4)
            Case &H3E : Return Make(FLTN, 8)
            Case &H7A : Return Make(MONEYN, 4)
            Case &H3C : Return Make(MONEYN, 8)
            Case &H3A : Return Make(DATETIMN, 4)
        End Select
        Return Make(DATETIMN, 8)
    End Function

    Private Sub WriteNewDate(w As WireWriter, value As Object)
        Dim d As DateTime
        Dim offset As Integer = 0
        If TypeOf value Is DateTimeOffset Then
            Dim dto = CType(value, DateTimeOffset)
            d = dto.UtcDateTime : offset = CInt(dto.Offset.TotalMinutes)
        ElseIf TypeOf value Is TimeSpan Then
            d = New DateTime(1, 1, 1).Add(CType(value, TimeSpan))
        Else
            d = ToDate(value)
        End If
        Dim timeLen = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
        Dim timeVal = CLng(d.TimeOfDay.Ticks / Math.Pow(10, 7 - Scale))
        Dim dateVal = CLng((d.Date - New DateTime(1, 1, 1)).TotalDays)
        Dim parts As New List(Of Byte)
        If Code <> DATEN Then parts.AddRange(BitConverter.GetBytes(timeVal).Take(timeLen))
        If Code <> TIMEN Then parts.AddRange(BitConverter.GetBytes(dateVal).Take(3))
        If Code = DATETIMEOFFSETN Then parts.AddRange(BitConverter.GetBytes(CShort(offset)))
        w.U8(parts.Count) : w.Bytes(parts.ToArray())
    End Sub

    ' Conversions between what SQLite returns and what a column or parameter declares.
    Public Shared Function ToLong(v As Object) As Long
        If TypeOf v Is Boolean Then Return If(CBool(v), 1, 0)
        ' A string such as "2.7" is parsed as a decimal and truncated to 2 here. SQL Server
        ' refuses to convert varchar text holding a fraction to an integer type and raises a
        ' conversion error.
        If TypeOf v Is String Then Return CLng(Decimal.Parse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture))
        If TypeOf v Is Double OrElse TypeOf v Is Single OrElse TypeOf v Is Decimal Then Return CLng(Math.Truncate(Convert.ToDecimal(v)))
        Return Convert.ToInt64(v, CultureInfo.InvariantCulture)
    End Function
    Public Shared Function ToBool(v As Object) As Boolean
        If TypeOf v Is String Then
            Dim s = CStr(v).Trim()
            If s.Equals("true", StringComparison.OrdinalIgnoreCase) Then Return True
            If s.Equals("false", StringComparison.OrdinalIgnoreCase) Then Return False
            Return Decimal.Parse(s, NumberStyles.Float, CultureInfo.InvariantCulture) <> 0
        End If
        Return Convert.ToDecimal(v, CultureInfo.InvariantCulture) <> 0
    End Function
    Public Shared Function ToDecimal(v As Object) As Decimal
        If TypeOf v Is Boolean Then Return If(CBool(v), 1D, 0D)
        If TypeOf v Is String Then Return Decimal.Parse(CStr(v), NumberStyles.Float, CultureInfo.InvariantCulture)
        Return Convert.ToDecimal(v, CultureInfo.InvariantCulture)
    End Function
    Public Shared Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return CDate(v)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime
        If TypeOf v Is String Then Return DateTime.Parse(CStr(v), CultureInfo.InvariantCulture)
        ' a number is a day count from 1900-01-01, as SQL Server converts it
        Return New DateTime(1900, 1, 1).AddDays(Convert.ToDouble(v, CultureInfo.InvariantCulture))
    End Function
    Public Shared Function ToText(v As Object) As String
        ' SQL Server's default conversion (style 0) differs from this stub in two ways. It turns
        ' datetime into the month-name form without seconds, not this ISO-like form with
        ' milliseconds. It also copies binary data into character data byte for byte, giving
        ' 0x-prefixed hex only with style 1.
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is Byte() Then Return "0x" & BitConverter.ToString(CType(v, Byte())).Replace("-", "")
        Return Convert.ToString(v, CultureInfo.InvariantCulture)
    End Function

    ''' <summary>The wire type for a declared SQL type name (as SQLite keeps it); Nothing if unknown.</summary>
    Public Shared Function FromDeclared(decl As String) As TdsType
        If String.IsNullOrWhiteSpace(decl) Then Return Nothing
        Dim s = decl.Trim().ToLowerInvariant()
        Dim args As String() = {}
        Dim p = s.IndexOf("("c)
        If p >= 0 Then
            Dim q = s.IndexOf(")"c, p)
            args = s.Substring(p + 1, If(q > p, q, s.Length) - p - 1).Split(","c).Select(Function(a) a.Trim()).ToArray()
            s = s.Substring(0, p).Trim()
        End If
        Dim n As Integer = -1
        If args.Length > 0 AndAlso Not Integer.TryParse(args(0), n) Then n = -1
        Select Case s
            Case "int", "integer" : Return Make(INTN, 4)
            Case "bigint" : Return Make(INTN, 8)
            Case "smallint" : Return Make(INTN, 2)
            Case "tinyint" : Return Make(INTN, 1)
            Case "bit", "bool", "boolean" : Return Make(BITN, 1)
            ' The float(n) argument is ignored here, so the value is always eight bytes. SQL
            ' Server stores float(1) to float(24) as the four-byte real.
            Case "float", "double", "double precision" : Return Make(FLTN, 8)
            Case "real" : Return Make(FLTN, 4)
            Case "money" : Return Make(MONEYN, 8)
            Case "smallmoney" : Return Make(MONEYN, 4)
            Case "decimal", "numeric", "dec"
                Dim prec = If(n > 0, Math.Min(n, 38), 18)
                Dim sc As Integer = 0
                If args.Length > 1 Then Integer.TryParse(args(1), sc)
                Return Make(If(s = "numeric", NUMERICN, DECIMALN), 1 + DecimalBytes(prec), CByte(prec), CByte(sc))
            ' Here date, datetime2 and timestamp all become the eight-byte datetime, losing their
            ' own precision and range. In SQL Server, date and datetime2 are separate types, and
            ' timestamp is a synonym for rowversion, an eight-byte binary value.
            Case "datetime", "date", "datetime2", "timestamp" : Return Make(DATETIMN, 8)
            Case "smalldatetime" : Return Make(DATETIMN, 4)
            Case "uniqueidentifier", "guid" : Return Make(GUIDTYPE, 16)
            ' Every character type is sent as Unicode nvarchar with two bytes per character,
            ' including non-Unicode varchar and char. Fixed-length char and nchar are not padded.
            ' Any length over 4000 falls back to nvarchar(max). SQL Server rejects nvarchar(n)
            ' above 4000 but allows varchar up to 8000.
            Case "nvarchar", "nchar", "varchar", "char", "character", "sysname", "nvarchar2", "varchar2"
                If n > 0 AndAlso n <= 4000 Then Return Make(NVARCHAR, n * 2)
                Return Make(NVARCHAR, &HFFFF)
            ' These names are sent as nvarchar(max) here. SQL Server describes text, ntext and xml
            ' columns with their own TEXT, NTEXT and XML wire types.
            Case "text", "ntext", "xml", "string", "clob"
                Return Make(NVARCHAR, &HFFFF)
            ' binary(n) becomes varbinary here, so values are not padded to n bytes as SQL Server
            ' pads fixed-length binary. image is sent as varbinary(max) rather than as its own
            ' wire type.
            Case "varbinary", "binary", "image", "blob"
                If n > 0 AndAlso n <= 8000 Then Return Make(BIGVARBINARY, n)
                Return Make(BIGVARBINARY, &HFFFF)
        End Select
        Return Nothing
    End Function

    ''' <summary>The wire type for a column with no declared type, from the values it holds.</summary>
    Public Shared Function FromValues(values As IEnumerable(Of Object)) As TdsType
        Dim kind As String = Nothing
        Dim big = False
        For Each v In values
            If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
            Dim k As String
            If TypeOf v Is Long OrElse TypeOf v Is Integer OrElse TypeOf v Is Short OrElse TypeOf v Is Byte Then
                k = "int"
                Dim l = Convert.ToInt64(v)
                If l > Integer.MaxValue OrElse l < Integer.MinValue Then big = True
            ElseIf TypeOf v Is Double OrElse TypeOf v Is Single Then
                k = "float"
            ElseIf TypeOf v Is Decimal Then
                k = "decimal"
            ElseIf TypeOf v Is Boolean Then
                k = "bit"
            ElseIf TypeOf v Is DateTime Then
                k = "datetime"
            ElseIf TypeOf v Is Byte() Then
                k = "varbinary"
            ElseIf TypeOf v Is Guid Then
                k = "guid"
            Else
                k = "text"
            End If
            If kind Is Nothing Then
                kind = k
            ElseIf kind <> k Then
                If (kind = "int" OrElse kind = "float") AndAlso (k = "int" OrElse k = "float") Then kind = "float" Else kind = "text"
            End If
        Next
        Select Case kind
            Case Nothing, "int" : Return Make(INTN, If(big, 8, 4))
            Case "float" : Return Make(FLTN, 8)
            Case "decimal" : Return Make(DECIMALN, 17, 38, 10)
            Case "bit" : Return Make(BITN, 1)
            Case "datetime" : Return Make(DATETIMN, 8)
            Case "varbinary" : Return Make(BIGVARBINARY, &HFFFF)
            Case "guid" : Return Make(GUIDTYPE, 16)
        End Select
        Return Make(NVARCHAR, &HFFFF)
    End Function

    ''' <summary>Converts a value to what a variable or parameter of this type holds.</summary>
    Public Function Coerce(v As Object) As Object
        If v Is Nothing OrElse TypeOf v Is DBNull Then Return DBNull.Value
        Select Case Code
            Case INTN, &H30, &H34, &H38, &H7F
                Dim l = ToLong(v)
                Select Case If(Code = INTN, MaxLen, FixedSize(Code))
                    Case 1 : Return CByte(l)
                    Case 2 : Return CShort(l)
                    Case 4 : Return CInt(l)
                End Select
                Return l
            Case BITN, &H32 : Return ToBool(v)
            Case FLTN, &H3E, &H3B : Return Convert.ToDouble(v, CultureInfo.InvariantCulture)
            Case MONEYN, &H3C, &H7A, DECIMALN, NUMERICN, &H37, &H3F : Return ToDecimal(v)
            Case DATETIMN, &H3D, &H3A, DATEN, DATETIME2N : Return ToDate(v)
            Case NVARCHAR, NCHAR, BIGVARCHAR, BIGCHAR, &H23, &H63, &H27, &H2F : Return ToText(v)
            Case GUIDTYPE : Return If(TypeOf v Is Guid, v, New Guid(v.ToString()))
        End Select
        Return v
    End Function
End Class
