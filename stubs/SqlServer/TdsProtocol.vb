' Stand-in for Microsoft SQL Server (not the real product): TDS 7.4 wire helpers (MS-TDS) used by the
' front end: a little-endian token writer, a payload reader, and TYPE_INFO with value encoding/decoding.
Imports System.IO
Imports System.Numerics
Imports System.Text
Imports System.Globalization

''' <summary>Token stream under construction (little-endian, as TDS wants).</summary>
Friend Class TdsBuffer
    ''' <summary>
    ''' Builds and parses the byte layouts a TDS front end needs. TdsBuffer appends little-endian
    ''' integers and UCS-2 strings to an in-memory stream. TdsReader walks a received payload and
    ''' throws InvalidDataException when it runs short. TdsType reads or writes a TYPE_INFO and
    ''' converts single values between .NET objects and wire bytes. ReadValue decodes with the
    ''' fields that Read filled from the same TYPE_INFO. WriteValue encodes each row value with the
    ''' type that FromColumn chose for its column.
    ''' </summary>
    Private ReadOnly _ms As New MemoryStream()

    Public ReadOnly Property Length As Integer
        Get
            Return CInt(_ms.Length)
        End Get
    End Property

    Public Sub U8(v As Integer)
        _ms.WriteByte(CByte(v And &HFF))
    End Sub

    Public Sub U16(v As Integer)
        U8(v) : U8(v >> 8)
    End Sub

    Public Sub I32(v As Integer)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub I64(v As Long)
        Bytes(BitConverter.GetBytes(v))
    End Sub

    Public Sub Bytes(b As Byte())
        _ms.Write(b, 0, b.Length)
    End Sub

    Public Sub Ucs2(s As String)
        Bytes(Encoding.Unicode.GetBytes(If(s, "")))
    End Sub

    ''' <summary>B_VARCHAR: one byte of character count, then UCS-2.</summary>
    Public Sub BVarChar(s As String)
        s = If(s, "")
        If s.Length > 255 Then s = s.Substring(0, 255)
        U8(s.Length) : Ucs2(s)
    End Sub

    ''' <summary>US_VARCHAR: two bytes of character count, then UCS-2.</summary>
    Public Sub UsVarChar(s As String)
        s = If(s, "")
        If s.Length > 65535 Then s = s.Substring(0, 65535)
        U16(s.Length) : Ucs2(s)
    End Sub

    Public Sub Append(other As TdsBuffer)
        Bytes(other.ToArray())
    End Sub

    Public Function ToArray() As Byte()
        Return _ms.ToArray()
    End Function
End Class

''' <summary>Reads a request payload.</summary>
Friend Class TdsReader
    Private ReadOnly _b As Byte()
    Public Pos As Integer

    Public Sub New(b As Byte(), Optional pos As Integer = 0)
        _b = b : Me.Pos = pos
    End Sub

    Public ReadOnly Property Remaining As Integer
        Get
            Return _b.Length - Pos
        End Get
    End Property

    Public Function U8() As Integer
        If Pos >= _b.Length Then Throw New InvalidDataException("TDS payload ends early")
        Dim v = _b(Pos) : Pos += 1 : Return v
    End Function

    Public Function U16() As Integer
        Dim v = BitConverter.ToUInt16(Take(2), 0) : Return v
    End Function

    Public Function I32() As Integer
        Return BitConverter.ToInt32(Take(4), 0)
    End Function

    Public Function U32() As UInteger
        Return BitConverter.ToUInt32(Take(4), 0)
    End Function

    Public Function I64() As Long
        Return BitConverter.ToInt64(Take(8), 0)
    End Function

    Public Function Take(n As Integer) As Byte()
        If n < 0 OrElse Pos + n > _b.Length Then Throw New InvalidDataException("TDS payload ends early")
        Dim r(n - 1) As Byte
        Array.Copy(_b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Public Function Ucs2(chars As Integer) As String
        Return Encoding.Unicode.GetString(Take(chars * 2))
    End Function

    Public Function BVarChar() As String
        Return Ucs2(U8())
    End Function

    Public Function UsVarChar() As String
        Return Ucs2(U16())
    End Function
End Class

''' <summary>A TDS TYPE_INFO (data type, length, precision/scale, collation) with its value codec.</summary>
Friend Class TdsType
    ' Fixed-length types
    Public Const NULLTYPE As Byte = &H1F, INT1 As Byte = &H30, BIT As Byte = &H32, INT2 As Byte = &H34, INT4 As Byte = &H38
    Public Const DATETIM4 As Byte = &H3A, FLT4 As Byte = &H3B, MONEY As Byte = &H3C, DATETIM8 As Byte = &H3D
    Public Const FLT8 As Byte = &H3E, MONEY4 As Byte = &H7A, INT8 As Byte = &H7F
    ' Byte-length types
    Public Const GUIDTYPE As Byte = &H24, INTN As Byte = &H26, BITN As Byte = &H68, DECIMALN As Byte = &H6A
    Public Const NUMERICN As Byte = &H6C, FLTN As Byte = &H6D, MONEYN As Byte = &H6E, DATETIMN As Byte = &H6F
    Public Const DATEN As Byte = &H28, TIMEN As Byte = &H29, DATETIME2N As Byte = &H2A, DATETIMEOFFSETN As Byte = &H2B
    Public Const LEGACY_VARBINARY As Byte = &H25, LEGACY_VARCHAR As Byte = &H27, LEGACY_BINARY As Byte = &H2D
    Public Const LEGACY_CHAR As Byte = &H2F, LEGACY_DECIMAL As Byte = &H37, LEGACY_NUMERIC As Byte = &H3F
    ' Ushort-length types
    Public Const BIGVARBIN As Byte = &HA5, BIGVARCHR As Byte = &HA7, BIGBINARY As Byte = &HAD, BIGCHAR As Byte = &HAF
    Public Const NVARCHAR As Byte = &HE7, NCHAR As Byte = &HEF
    ' Long-length types
    Public Const IMAGE As Byte = &H22, TEXT As Byte = &H23, NTEXT As Byte = &H63, SSVARIANT As Byte = &H62, XML As Byte = &HF1

    ''' <summary>Collation Latin1_General_CI_AS (LCID 1033, case/kana/width insensitive, sort id 52).</summary>
    Public Shared ReadOnly DefaultCollation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Private Shared ReadOnly BaseDate1900 As New DateTime(1900, 1, 1)
    Private Shared ReadOnly Latin1 As Encoding = Encoding.Latin1

    Public Type As Byte
    ''' <summary>Declared length in bytes (&HFFFF for MAX types sent as PLP).</summary>
    Public MaxLen As Integer
    Public Precision As Integer
    Public Scale As Integer
    Public Collation As Byte() = DefaultCollation

    Public ReadOnly Property IsPlp As Boolean
        Get
            Select Case Type
                Case NVARCHAR, BIGVARCHR, BIGVARBIN : Return MaxLen = &HFFFF
                Case XML : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Private Shared Function DecimalBytes(precision As Integer) As Integer
        If precision <= 9 Then Return 5
        If precision <= 19 Then Return 9
        If precision <= 28 Then Return 13
        Return 17
    End Function

    ''' <summary>The type a result column is sent as.</summary>
    Public Shared Function FromColumn(c As ColumnInfo) As TdsType
        Dim t As New TdsType()
        Dim dt = c.DataType
        If dt Is Nothing Then dt = GetType(String)
        If dt Is GetType(Integer) Then
            t.Type = INTN : t.MaxLen = 4
        ElseIf dt Is GetType(Long) Then
            t.Type = INTN : t.MaxLen = 8
        ElseIf dt Is GetType(Short) Then
            t.Type = INTN : t.MaxLen = 2
        ElseIf dt Is GetType(Byte) Then
            t.Type = INTN : t.MaxLen = 1
        ElseIf dt Is GetType(Boolean) Then
            t.Type = BITN : t.MaxLen = 1
        ElseIf dt Is GetType(Decimal) Then
            If c.IsMoney Then
                t.Type = MONEYN : t.MaxLen = 8
            Else
                t.Type = DECIMALN
                t.Precision = If(c.Precision < 1 OrElse c.Precision > 38, 18, c.Precision)
                t.Scale = Math.Max(0, Math.Min(c.Scale, t.Precision))
                t.MaxLen = DecimalBytes(t.Precision)
            End If
        ElseIf dt Is GetType(Double) Then
            t.Type = FLTN : t.MaxLen = 8
        ElseIf dt Is GetType(Single) Then
            t.Type = FLTN : t.MaxLen = 4
        ElseIf dt Is GetType(Date) Then
            If c.IsDateOnly Then
                t.Type = DATEN
            Else
                t.Type = DATETIMN : t.MaxLen = 8
            End If
        ElseIf dt Is GetType(Byte()) Then
            t.Type = BIGVARBIN
            t.MaxLen = If(c.MaxLength > 0 AndAlso c.MaxLength <= 8000, c.MaxLength, &HFFFF)
        ElseIf dt Is GetType(Guid) Then
            t.Type = GUIDTYPE : t.MaxLen = 16
        Else
            t.Type = NVARCHAR
            t.MaxLen = If(c.MaxLength > 0 AndAlso c.MaxLength <= 4000, c.MaxLength * 2, &HFFFF)
        End If
        If Not c.AllowNull Then
            ' As SQL Server does, NOT NULL columns of these types are sent with the fixed-length type
            ' (clients such as Mono's SqlClient read them so).
            Select Case t.Type
                Case INTN : t.Type = If(t.MaxLen = 1, INT1, If(t.MaxLen = 2, INT2, If(t.MaxLen = 4, INT4, INT8)))
                Case BITN : t.Type = BIT
                Case FLTN : t.Type = If(t.MaxLen = 4, FLT4, FLT8)
                Case MONEYN : t.Type = MONEY
                Case DATETIMN : t.Type = DATETIM8
            End Select
        End If
        Return t
    End Function

    ' ------------------------------------------------------------------ TYPE_INFO

    Public Shared Function Read(r As TdsReader) As TdsType
        Dim t As New TdsType With {.Type = CByte(r.U8())}
        Select Case t.Type
            Case NULLTYPE, INT1, BIT, INT2, INT4, DATETIM4, FLT4, MONEY, DATETIM8, FLT8, MONEY4, INT8
                t.MaxLen = FixedLength(t.Type)
            Case GUIDTYPE, INTN, BITN, FLTN, MONEYN, DATETIMN, LEGACY_VARBINARY, LEGACY_VARCHAR, LEGACY_BINARY, LEGACY_CHAR
                t.MaxLen = r.U8()
            Case DECIMALN, NUMERICN, LEGACY_DECIMAL, LEGACY_NUMERIC
                t.MaxLen = r.U8() : t.Precision = r.U8() : t.Scale = r.U8()
            Case DATEN
                t.MaxLen = 3
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                t.Scale = r.U8()
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR
                t.MaxLen = r.U16() : t.Collation = r.Take(5)
            Case BIGVARBIN, BIGBINARY
                t.MaxLen = r.U16()
            Case TEXT, NTEXT
                t.MaxLen = r.I32() : t.Collation = r.Take(5)
            Case IMAGE, SSVARIANT
                t.MaxLen = r.I32()
            Case XML
                Dim schemaPresent = r.U8()
                If schemaPresent <> 0 Then
                    r.BVarChar() : r.BVarChar() : r.UsVarChar()
                End If
            Case Else
                ' Codes not listed here are refused, including those for CLR user-defined types
                ' and table-valued parameters, although SQL Server accepts them.
                Throw New NotSupportedException(String.Format("TDS data type 0x{0:X2} is not supported by the stand-in", t.Type))
        End Select
        Return t
    End Function

    Private Shared Function FixedLength(type As Byte) As Integer
        Select Case type
            Case NULLTYPE : Return 0
            Case INT1, BIT : Return 1
            Case INT2 : Return 2
            Case INT4, DATETIM4, FLT4, MONEY4 : Return 4
            Case Else : Return 8
        End Select
    End Function

    Public Sub Write(b As TdsBuffer)
        b.U8(Type)
        Select Case Type
            Case NULLTYPE, INT1, BIT, INT2, INT4, DATETIM4, FLT4, MONEY, DATETIM8, FLT8, MONEY4, INT8, DATEN
            Case GUIDTYPE, INTN, BITN, FLTN, MONEYN, DATETIMN, LEGACY_VARBINARY, LEGACY_VARCHAR, LEGACY_BINARY, LEGACY_CHAR
                b.U8(MaxLen)
            Case DECIMALN, NUMERICN, LEGACY_DECIMAL, LEGACY_NUMERIC
                b.U8(MaxLen) : b.U8(Precision) : b.U8(Scale)
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN
                b.U8(Scale)
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR
                b.U16(MaxLen) : b.Bytes(Collation)
            Case BIGVARBIN, BIGBINARY
                b.U16(MaxLen)
            Case TEXT, NTEXT
                b.I32(MaxLen) : b.Bytes(Collation)
            Case IMAGE, SSVARIANT
                b.I32(MaxLen)
            Case XML
                b.U8(0)
        End Select
    End Sub

    ''' <summary>The T-SQL name of the type, e.g. "nvarchar(4000)", "decimal(18,2)".</summary>
    Public Function SqlName() As String
        Select Case Type
            Case INT1 : Return "tinyint"
            Case BIT, BITN : Return "bit"
            Case INT2 : Return "smallint"
            Case INT4 : Return "int"
            Case INT8 : Return "bigint"
            Case INTN
                Select Case MaxLen
                    Case 1 : Return "tinyint"
                    Case 2 : Return "smallint"
                    Case 8 : Return "bigint"
                    Case Else : Return "int"
                End Select
            Case FLT4 : Return "real"
            Case FLT8 : Return "float"
            Case FLTN : Return If(MaxLen = 4, "real", "float")
            Case MONEY : Return "money"
            Case MONEY4 : Return "smallmoney"
            Case MONEYN : Return If(MaxLen = 4, "smallmoney", "money")
            Case DATETIM8 : Return "datetime"
            Case DATETIM4 : Return "smalldatetime"
            Case DATETIMN : Return If(MaxLen = 4, "smalldatetime", "datetime")
            Case DECIMALN, LEGACY_DECIMAL : Return String.Format("decimal({0},{1})", Precision, Scale)
            Case NUMERICN, LEGACY_NUMERIC : Return String.Format("numeric({0},{1})", Precision, Scale)
            Case GUIDTYPE : Return "uniqueidentifier"
            Case DATEN : Return "date"
            Case TIMEN : Return String.Format("time({0})", Scale)
            Case DATETIME2N : Return String.Format("datetime2({0})", Scale)
            Case DATETIMEOFFSETN : Return String.Format("datetimeoffset({0})", Scale)
            Case NVARCHAR : Return If(IsPlp, "nvarchar(max)", String.Format("nvarchar({0})", Math.Max(1, MaxLen \ 2)))
            Case NCHAR : Return String.Format("nchar({0})", Math.Max(1, MaxLen \ 2))
            Case BIGVARCHR, LEGACY_VARCHAR : Return If(IsPlp, "varchar(max)", String.Format("varchar({0})", Math.Max(1, MaxLen)))
            Case BIGCHAR, LEGACY_CHAR : Return String.Format("char({0})", Math.Max(1, MaxLen))
            Case BIGVARBIN, LEGACY_VARBINARY : Return If(IsPlp, "varbinary(max)", String.Format("varbinary({0})", Math.Max(1, MaxLen)))
            Case BIGBINARY, LEGACY_BINARY : Return String.Format("binary({0})", Math.Max(1, MaxLen))
            Case TEXT : Return "text"
            Case NTEXT : Return "ntext"
            Case IMAGE : Return "image"
            Case XML : Return "xml"
            Case SSVARIANT : Return "sql_variant"
            Case Else : Return "nvarchar(max)"
        End Select
    End Function

    ' ------------------------------------------------------------------ values: reading (RPC parameters)

    Public Function ReadValue(r As TdsReader) As Object
        Select Case Type
            Case NULLTYPE : Return DBNull.Value
            Case INT1, BIT, INT2, INT4, DATETIM4, FLT4, MONEY, DATETIM8, FLT8, MONEY4, INT8
                Return DecodeFixed(Type, r.Take(MaxLen))
            Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDTYPE, DECIMALN, NUMERICN, DATEN, TIMEN, DATETIME2N, DATETIMEOFFSETN,
                 LEGACY_DECIMAL, LEGACY_NUMERIC
                Dim len = r.U8()
                If len = 0 Then Return DBNull.Value
                Return DecodeByteLen(r.Take(len))
            Case LEGACY_VARBINARY, LEGACY_VARCHAR, LEGACY_BINARY, LEGACY_CHAR
                Dim len = r.U8()
                If len = &HFF Then Return DBNull.Value
                Return DecodeBytes(r.Take(len))
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR, BIGVARBIN, BIGBINARY, XML
                If IsPlp Then
                    Dim total = r.I64()
                    If total = -1 Then Return DBNull.Value
                    Dim ms As New MemoryStream()
                    Do
                        Dim chunk = r.I32()
                        If chunk = 0 Then Exit Do
                        Dim part = r.Take(chunk)
                        ms.Write(part, 0, part.Length)
                    Loop
                    Return DecodeBytes(ms.ToArray())
                End If
                Dim l = r.U16()
                If l = &HFFFF Then Return DBNull.Value
                Return DecodeBytes(r.Take(l))
            Case TEXT, NTEXT, IMAGE
                Dim l = r.I32()
                If l = -1 Then Return DBNull.Value
                Return DecodeBytes(r.Take(l))
            Case SSVARIANT
                Dim l = r.I32()
                If l = 0 Then Return DBNull.Value
                Return DecodeVariant(r.Take(l))
            Case Else
                Throw New NotSupportedException(String.Format("TDS data type 0x{0:X2} is not supported by the stand-in", Type))
        End Select
    End Function

    Private Function DecodeBytes(b As Byte()) As Object
        Select Case Type
            Case NVARCHAR, NCHAR, NTEXT, XML : Return Encoding.Unicode.GetString(b)
            ' The collation carried in TYPE_INFO is ignored, and single-byte text is always
            ' decoded as Latin-1. SQL Server uses the code page of the collation instead.
            Case BIGVARCHR, BIGCHAR, TEXT, LEGACY_VARCHAR, LEGACY_CHAR : Return Latin1.GetString(b)
            Case Else : Return b
        End Select
    End Function

    Private Shared Function DecodeFixed(type As Byte, b As Byte()) As Object
        Select Case type
            Case INT1 : Return b(0)
            Case BIT : Return b(0) <> 0
            Case INT2 : Return BitConverter.ToInt16(b, 0)
            Case INT4 : Return BitConverter.ToInt32(b, 0)
            Case INT8 : Return BitConverter.ToInt64(b, 0)
            Case FLT4 : Return BitConverter.ToSingle(b, 0)
            Case FLT8 : Return BitConverter.ToDouble(b, 0)
            Case MONEY4 : Return BitConverter.ToInt32(b, 0) / 10000D
            Case MONEY
                Dim hi As Long = BitConverter.ToInt32(b, 0), lo As Long = BitConverter.ToUInt32(b, 4)
                Return ((hi << 32) Or lo) / 10000D
            Case DATETIM8
                Dim days = BitConverter.ToInt32(b, 0), ticks300 = BitConverter.ToUInt32(b, 4)
                ' to the millisecond, as SQL Server shows a datetime (.000/.003/.007), so it matches a value read back
                Return BaseDate1900.AddDays(days).AddMilliseconds(Math.Round(ticks300 * 10.0R / 3.0R))
            Case DATETIM4
                Return BaseDate1900.AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2))
        End Select
        Return DBNull.Value
    End Function

    Private Function DecodeByteLen(b As Byte()) As Object
        Select Case Type
            Case INTN
                Select Case b.Length
                    Case 1 : Return b(0)
                    Case 2 : Return BitConverter.ToInt16(b, 0)
                    Case 4 : Return BitConverter.ToInt32(b, 0)
                    Case Else : Return BitConverter.ToInt64(b, 0)
                End Select
            Case BITN : Return b(0) <> 0
            Case FLTN : Return If(b.Length = 4, CObj(BitConverter.ToSingle(b, 0)), CObj(BitConverter.ToDouble(b, 0)))
            Case MONEYN : Return DecodeFixed(If(b.Length = 4, MONEY4, MONEY), b)
            Case DATETIMN : Return DecodeFixed(If(b.Length = 4, DATETIM4, DATETIM8), b)
            Case GUIDTYPE : Return New Guid(b)
            Case DECIMALN, NUMERICN, LEGACY_DECIMAL, LEGACY_NUMERIC
                Dim mag(b.Length - 1) As Byte   ' little-endian magnitude plus a zero sign byte
                Array.Copy(b, 1, mag, 0, b.Length - 1)
                Dim v As New BigInteger(mag)
                If b(0) = 0 Then v = -v
                Return BigToDecimal(v, Scale)
            Case DATEN : Return DateFromDays(b, 0)
            Case TIMEN : Return TimeFromBytes(b, 0, b.Length, Scale)
            Case DATETIME2N
                Dim tl = b.Length - 3
                Return DateFromDays(b, tl).Add(TimeFromBytes(b, 0, tl, Scale))
            Case DATETIMEOFFSETN
                Dim tl = b.Length - 5
                Dim utc = DateFromDays(b, tl).Add(TimeFromBytes(b, 0, tl, Scale))
                Dim offMin = BitConverter.ToInt16(b, b.Length - 2)
                Return New DateTimeOffset(utc.AddMinutes(offMin).Ticks, TimeSpan.FromMinutes(offMin))
        End Select
        Return DBNull.Value
    End Function

    Private Shared Function DecodeVariant(b As Byte()) As Object
        ' sql_variant: base type, property count, properties, value.
        Dim r As New TdsReader(b)
        Dim t As New TdsType With {.Type = CByte(r.U8())}
        Dim propLen = r.U8()
        Select Case t.Type
            Case DECIMALN, NUMERICN : t.Precision = r.U8() : t.Scale = r.U8()
            Case TIMEN, DATETIME2N, DATETIMEOFFSETN : t.Scale = r.U8()
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR : t.Collation = r.Take(5) : t.MaxLen = r.U16()
            Case BIGVARBIN, BIGBINARY : t.MaxLen = r.U16()
            Case Else : r.Take(propLen)
        End Select
        Dim rest = r.Take(r.Remaining)
        Select Case t.Type
            Case INT1, BIT, INT2, INT4, DATETIM4, FLT4, MONEY, DATETIM8, FLT8, MONEY4, INT8 : Return DecodeFixed(t.Type, rest)
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR, BIGVARBIN, BIGBINARY : Return t.DecodeBytes(rest)
            Case Else : Return t.DecodeByteLen(rest)
        End Select
    End Function

    Private Shared Function BigToDecimal(v As BigInteger, scale As Integer) As Decimal
        Dim neg = v.Sign < 0
        Dim m = BigInteger.Abs(v)
        ' SQL Server keeps up to 38 digits in a decimal, but a .NET Decimal holds only 96 bits.
        ' Here the lowest digits of a wider value are dropped by truncating division for as long
        ' as scale remains.
        Do While m.GetByteCount(True) > 12 AndAlso scale > 0   ' too big for Decimal: drop digits
            m = BigInteger.Divide(m, 10) : scale -= 1
        Loop
        Dim bytes(11) As Byte
        Dim raw = m.ToByteArray(True, False)
        Array.Copy(raw, bytes, Math.Min(12, raw.Length))
        Return New Decimal(BitConverter.ToInt32(bytes, 0), BitConverter.ToInt32(bytes, 4), BitConverter.ToInt32(bytes, 8), neg, CByte(Math.Min(28, scale)))
    End Function

    Private Shared Function DateFromDays(b As Byte(), offset As Integer) As DateTime
        Dim days = b(offset) Or (CInt(b(offset + 1)) << 8) Or (CInt(b(offset + 2)) << 16)
        Return New DateTime(1, 1, 1).AddDays(days)
    End Function

    Private Shared Function TimeFromBytes(b As Byte(), offset As Integer, len As Integer, scale As Integer) As TimeSpan
        Dim v As Long = 0
        For i = len - 1 To 0 Step -1
            v = (v << 8) Or b(offset + i)
        Next
        For i = scale To 6
            v *= 10
        Next
        Return New TimeSpan(v)
    End Function

    ' ------------------------------------------------------------------ values: writing (ROW, RETURNVALUE)

    Public Sub WriteValue(b As TdsBuffer, value As Object)
        Dim isNull = value Is Nothing OrElse TypeOf value Is DBNull
        Select Case Type
            Case INTN, BITN, FLTN, MONEYN, DATETIMN, GUIDTYPE, DECIMALN, NUMERICN, DATEN, TIMEN, DATETIME2N, DATETIMEOFFSETN
                If isNull Then b.U8(0) : Return
                Dim data = EncodeByteLen(value)
                b.U8(data.Length) : b.Bytes(data)
            Case NVARCHAR, NCHAR, BIGVARCHR, BIGCHAR, BIGVARBIN, BIGBINARY, XML
                If IsPlp Then
                    If isNull Then b.I64(-1) : Return
                    Dim data = EncodeBytes(value)
                    b.I64(data.Length)
                    If data.Length > 0 Then b.I32(data.Length) : b.Bytes(data)
                    b.I32(0)
                Else
                    If isNull Then b.U16(&HFFFF) : Return
                    Dim data = EncodeBytes(value)
                    If data.Length > 65534 Then ReDim Preserve data(65533)
                    b.U16(data.Length) : b.Bytes(data)
                End If
            Case TEXT, NTEXT, IMAGE
                If isNull Then b.U8(0) : Return
                Dim data = EncodeBytes(value)
                ' The 16-byte text pointer and 8-byte timestamp go out as zeros, where SQL Server
                ' sends real ones with text, ntext and image values.
                b.U8(16) : b.Bytes(New Byte(15) {}) : b.Bytes(New Byte(7) {}) : b.I32(data.Length) : b.Bytes(data)
            Case INT1, BIT, INT2, INT4, DATETIM4, FLT4, MONEY, DATETIM8, FLT8, MONEY4, INT8
                ' A null in a fixed-length type is sent as MaxLen zero bytes, so the client reads
                ' 0, false or the 1900 base date. SQL Server uses these types only for NOT NULL
                ' columns and never has such a null to send.
                If isNull Then b.Bytes(New Byte(MaxLen - 1) {}) : Return
                Dim asN As New TdsType With {.Type = NullableOf(Type), .MaxLen = MaxLen}
                b.Bytes(asN.EncodeByteLen(value))
            Case Else
                Throw New NotSupportedException(String.Format("cannot send values of TDS type 0x{0:X2}", Type))
        End Select
    End Sub

    Private Shared Function NullableOf(type As Byte) As Byte
        Select Case type
            Case INT1, INT2, INT4, INT8 : Return INTN
            Case BIT : Return BITN
            Case FLT4, FLT8 : Return FLTN
            Case MONEY, MONEY4 : Return MONEYN
            Case Else : Return DATETIMN
        End Select
    End Function

    Private Function EncodeBytes(value As Object) As Byte()
        Select Case Type
            Case BIGVARBIN, BIGBINARY, IMAGE
                If TypeOf value Is Byte() Then Return DirectCast(value, Byte())
                If TypeOf value Is Guid Then Return DirectCast(value, Guid).ToByteArray()
                Return Encoding.UTF8.GetBytes(ToText(value))
            Case BIGVARCHR, BIGCHAR, TEXT
                ' Encoding ignores Collation too and always writes Latin-1, where SQL Server would
                ' use the collation's code page.
                Return Latin1.GetBytes(ToText(value))
            Case Else
                Return Encoding.Unicode.GetBytes(ToText(value))
        End Select
    End Function

    Private Shared Function ToText(value As Object) As String
        If TypeOf value Is String Then Return DirectCast(value, String)
        If TypeOf value Is DateTime Then Return DirectCast(value, DateTime).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf value Is Boolean Then Return If(DirectCast(value, Boolean), "1", "0")
        If TypeOf value Is Byte() Then Return BitConverter.ToString(DirectCast(value, Byte())).Replace("-", "")
        Return Convert.ToString(value, CultureInfo.InvariantCulture)
    End Function

    Private Function EncodeByteLen(value As Object) As Byte()
        Dim inv = CultureInfo.InvariantCulture
        Select Case Type
            Case INTN
                Select Case MaxLen
                    Case 1 : Return {CByte(Convert.ToInt32(value, inv) And &HFF)}
                    Case 2 : Return BitConverter.GetBytes(Convert.ToInt16(value, inv))
                    Case 4 : Return BitConverter.GetBytes(Convert.ToInt32(value, inv))
                    Case Else : Return BitConverter.GetBytes(Convert.ToInt64(value, inv))
                End Select
            Case BITN
                Dim v As Boolean
                If TypeOf value Is String Then
                    Dim s = DirectCast(value, String).Trim()
                    v = s = "1" OrElse s.Equals("true", StringComparison.OrdinalIgnoreCase)
                Else
                    v = Convert.ToBoolean(value, inv)
                End If
                Return {CByte(If(v, 1, 0))}
            Case FLTN
                If MaxLen = 4 Then Return BitConverter.GetBytes(Convert.ToSingle(value, inv))
                Return BitConverter.GetBytes(Convert.ToDouble(value, inv))
            Case MONEYN
                Dim units = CLng(Math.Round(Convert.ToDecimal(value, inv) * 10000D))
                If MaxLen = 4 Then Return BitConverter.GetBytes(CInt(units))
                Dim r(7) As Byte
                Array.Copy(BitConverter.GetBytes(CInt(units >> 32)), 0, r, 0, 4)
                Array.Copy(BitConverter.GetBytes(CUInt(units And &HFFFFFFFFL)), 0, r, 4, 4)
                Return r
            Case DATETIMN
                Dim d = ToDate(value)
                If MaxLen = 4 Then
                    Dim dd = CInt((d.Date - BaseDate1900).TotalDays)
                    Dim r4(3) As Byte
                    Array.Copy(BitConverter.GetBytes(CUShort(Math.Max(0, dd))), 0, r4, 0, 2)
                    Array.Copy(BitConverter.GetBytes(CUShort(d.TimeOfDay.TotalMinutes)), 0, r4, 2, 2)
                    Return r4
                End If
                Dim days = CInt(Math.Floor((d.Date - BaseDate1900).TotalDays))
                Dim t300 = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0R / 10000000.0R))
                ' A time that rounds up to midnight is held at the day's last 1/300-second tick.
                ' SQL Server instead rounds such a datetime up to midnight of the next day.
                If t300 >= 25920000L Then t300 = 25919999L
                Dim r(7) As Byte
                Array.Copy(BitConverter.GetBytes(days), 0, r, 0, 4)
                Array.Copy(BitConverter.GetBytes(CUInt(t300)), 0, r, 4, 4)
                Return r
            Case GUIDTYPE
                If TypeOf value Is Guid Then Return DirectCast(value, Guid).ToByteArray()
                If TypeOf value Is Byte() Then Return DirectCast(value, Byte())
                Return Guid.Parse(ToText(value)).ToByteArray()
            Case DECIMALN, NUMERICN
                Dim d = Convert.ToDecimal(value, inv)
                Dim bits = Decimal.GetBits(d)
                Dim exp = (bits(3) >> 16) And &HFF
                Dim neg = bits(3) < 0
                Dim mb(12) As Byte
                Array.Copy(BitConverter.GetBytes(bits(0)), 0, mb, 0, 4)
                Array.Copy(BitConverter.GetBytes(bits(1)), 0, mb, 4, 4)
                Array.Copy(BitConverter.GetBytes(bits(2)), 0, mb, 8, 4)
                Dim m As New BigInteger(mb)
                If exp < Scale Then
                    m *= BigInteger.Pow(10, Scale - exp)
                ElseIf exp > Scale Then
                    m = BigInteger.Divide(m + BigInteger.Pow(10, exp - Scale) / 2, BigInteger.Pow(10, exp - Scale))
                End If
                Dim len = If(MaxLen > 0, MaxLen, 17)
                Dim r(len - 1) As Byte
                ' The value is not checked against Precision, and magnitude bytes beyond MaxLen
                ' are silently dropped. SQL Server refuses a value that does not fit the declared
                ' decimal with an arithmetic overflow error.
                r(0) = CByte(If(neg AndAlso Not m.IsZero, 0, 1))
                Dim mag = m.ToByteArray(True, False)
                Array.Copy(mag, 0, r, 1, Math.Min(mag.Length, len - 1))
                Return r
            Case DATEN
                Return DaysBytes(ToDate(value))
            Case DATETIME2N, TIMEN, DATETIMEOFFSETN
                Dim d As DateTime, off As Integer = 0
                Dim ts As TimeSpan
                If TypeOf value Is TimeSpan Then
                    ts = DirectCast(value, TimeSpan) : d = New DateTime(1900, 1, 1)
                ElseIf TypeOf value Is DateTimeOffset Then
                    Dim dto = DirectCast(value, DateTimeOffset)
                    d = dto.UtcDateTime : off = CInt(dto.Offset.TotalMinutes) : ts = d.TimeOfDay
                Else
                    d = ToDate(value) : ts = d.TimeOfDay
                End If
                Dim units = ts.Ticks
                For i = Scale To 6
                    units \= 10
                Next
                Dim tl = If(Scale <= 2, 3, If(Scale <= 4, 4, 5))
                Dim ms As New MemoryStream()
                ms.Write(BitConverter.GetBytes(units), 0, tl)
                If Type <> TIMEN Then ms.Write(DaysBytes(d), 0, 3)
                If Type = DATETIMEOFFSETN Then ms.Write(BitConverter.GetBytes(CShort(off)), 0, 2)
                Return ms.ToArray()
        End Select
        Throw New NotSupportedException(String.Format("cannot send values of TDS type 0x{0:X2}", Type))
    End Function

    Private Shared Function DaysBytes(d As DateTime) As Byte()
        Dim days = CInt((d.Date - New DateTime(1, 1, 1)).TotalDays)
        Return {CByte(days And &HFF), CByte((days >> 8) And &HFF), CByte((days >> 16) And &HFF)}
    End Function

    Private Shared Function ToDate(value As Object) As DateTime
        If TypeOf value Is DateTime Then Return DirectCast(value, DateTime)
        If TypeOf value Is DateTimeOffset Then Return DirectCast(value, DateTimeOffset).DateTime
        If TypeOf value Is System.DateOnly Then Return DirectCast(value, System.DateOnly).ToDateTime(New System.TimeOnly(0, 0))
        Return DateTime.Parse(ToText(value), CultureInfo.InvariantCulture)
    End Function
End Class
