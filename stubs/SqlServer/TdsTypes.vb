' SQL Server stand-in: TDS data types (TYPE_INFO and values, read from requests and written in replies) for the
' TDS 7.4 listener that hands each statement, translated, to MariaDB.
Imports System.Globalization
Imports System.Numerics

''' <summary>Reads the little-endian fields of a TDS message.</summary>
Public Class TdsReader
    ReadOnly b As Byte()
    Public Pos As Integer

    Public Sub New(data As Byte())
        b = data
    End Sub

    Public ReadOnly Property Left As Integer
        Get
            Return b.Length - Pos
        End Get
    End Property

    Public Function Peek() As Byte
        Return b(Pos)
    End Function

    Public Function Bytes(n As Integer) As Byte()
        If n > Left Then Throw New EndOfStreamException("TDS message too short")
        Dim r(n - 1) As Byte
        Array.Copy(b, Pos, r, 0, n)
        Pos += n
        Return r
    End Function

    Public Function U8() As Byte
        Pos += 1
        Return b(Pos - 1)
    End Function

    Public Function U16() As Integer
        Pos += 2
        Return BitConverter.ToUInt16(b, Pos - 2)
    End Function

    Public Function I32() As Integer
        Pos += 4
        Return BitConverter.ToInt32(b, Pos - 4)
    End Function

    Public Function Str(chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function

    ''' <summary>Skips ALL_HEADERS, which starts every SQLBatch, RPC and TM request.</summary>
    Public Sub SkipAllHeaders()
        Dim total = I32()
        Pos += total - 4
    End Sub

    ''' <summary>A partially length-prefixed value (MAX types): total, chunks, zero terminator.</summary>
    Public Function Plp() As Byte()
        Dim total = BitConverter.ToUInt64(Bytes(8), 0)
        If total = ULong.MaxValue Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Exit Do
            ms.Write(Bytes(n), 0, n)
        Loop
        Return ms.ToArray()
    End Function
End Class

''' <summary>A TDS type as sent back: always the nullable variant (INTN, BITN, FLTN, DECIMALN, DATETIMN, NVARCHAR...).</summary>
Public Class TdsType
    Public Const MaxLen As Integer = &HFFFF
    ''' <summary>
    ''' Every character column or OUTPUT parameter this stub describes carries these same five
    ''' collation bytes. SQL Server sends each column's own collation instead.
    ''' </summary>
    Public Shared ReadOnly Collation As Byte() = {&H9, &H4, &HD0, &H0, &H34}
    Shared ReadOnly Ansi As Encoding = Encoding.GetEncoding(1252)
    Shared ReadOnly Day0 As New DateTime(1900, 1, 1)

    Public Code As Byte, Len As Integer, Prec As Byte, Scale As Byte
    ''' <summary>Marks a select item that is a SUM: a scale-0 decimal from MariaDB is SQL Server's int.</summary>
    Public IsSum As Boolean

    Public Sub New(code As Byte, len As Integer, Optional prec As Integer = 0, Optional scale As Integer = 0)
        Me.Code = code : Me.Len = len : Me.Prec = CByte(prec) : Me.Scale = CByte(scale)
    End Sub

    Public Shared Function Int(n As Integer) As TdsType
        Return New TdsType(&H26, n)
    End Function
    Public Shared Function Bit() As TdsType
        Return New TdsType(&H68, 1)
    End Function
    Public Shared Function Flt(n As Integer) As TdsType
        Return New TdsType(&H6D, n)
    End Function
    Public Shared Function Dec(p As Integer, s As Integer) As TdsType
        p = Math.Max(1, Math.Min(38, p)) : s = Math.Min(s, p)
        Return New TdsType(&H6A, 17, p, s)
    End Function
    Public Shared Function DateTime8() As TdsType
        Return New TdsType(&H6F, 8)
    End Function
    Public Shared Function NVarChar(chars As Integer) As TdsType
        Return New TdsType(&HE7, If(chars > 0 AndAlso chars <= 4000, chars * 2, MaxLen))
    End Function

    ReadOnly Property HasCollation As Boolean
        Get
            Return Code = &HE7 OrElse Code = &HEF OrElse Code = &HA7 OrElse Code = &HAF
        End Get
    End Property

    Public Sub WriteInfo(w As BinaryWriter)
        w.Write(Code)
        Select Case Code
            Case &H6A, &H6C
                w.Write(CByte(Len)) : w.Write(Prec) : w.Write(Scale)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD
                w.Write(CUShort(Len))
                If HasCollation Then w.Write(Collation)
            Case Else
                w.Write(CByte(Len))
        End Select
    End Sub

    ''' <summary>Writes one value (Nothing or DBNull = NULL) in this type's wire format.</summary>
    Public Sub WriteValue(w As BinaryWriter, v As Object)
        If v Is DBNull.Value Then v = Nothing
        Select Case Code
            Case &H26
                If v Is Nothing Then w.Write(CByte(0)) : Return
                Dim l As Long = If(TypeOf v Is Boolean, If(CBool(v), 1L, 0L), Convert.ToInt64(v, CultureInfo.InvariantCulture))
                w.Write(CByte(Len))
                Select Case Len
                    Case 1 : w.Write(CByte(l))
                    Case 2 : w.Write(CShort(l))
                    Case 4 : w.Write(CInt(l))
                    Case Else : w.Write(l)
                End Select
            Case &H68
                If v Is Nothing Then w.Write(CByte(0)) : Return
                w.Write(CByte(1))
                w.Write(CByte(If(If(TypeOf v Is Boolean, CBool(v), Convert.ToDecimal(v, CultureInfo.InvariantCulture) <> 0), 1, 0)))
            Case &H6D
                If v Is Nothing Then w.Write(CByte(0)) : Return
                w.Write(CByte(Len))
                If Len = 4 Then w.Write(Convert.ToSingle(v, CultureInfo.InvariantCulture)) Else w.Write(Convert.ToDouble(v, CultureInfo.InvariantCulture))
            Case &H6A, &H6C
                If v Is Nothing Then w.Write(CByte(0)) : Return
                WriteDecimal(w, Convert.ToDecimal(v, CultureInfo.InvariantCulture))
            Case &H6F
                If v Is Nothing Then w.Write(CByte(0)) : Return
                Dim d = ToDate(v)
                w.Write(CByte(Len))
                If Len = 4 Then
                    Dim m = CInt(Math.Round(d.TimeOfDay.TotalMinutes))
                    w.Write(CUShort((d.Date - Day0).Days + m \ 1440)) : w.Write(CUShort(m Mod 1440))
                Else
                    Dim t = CLng(Math.Round(d.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond))
                    w.Write((d.Date - Day0).Days + CInt(t \ 25920000)) : w.Write(CUInt(t Mod 25920000))
                End If
            Case Else
                Dim data As Byte() = Nothing
                If TypeOf v Is Byte() Then
                    data = DirectCast(v, Byte())
                ElseIf v IsNot Nothing Then
                    data = If(Code = &HA7 OrElse Code = &HAF, Ansi, Encoding.Unicode).GetBytes(ToStr(v))
                End If
                If Len = MaxLen Then
                    If data Is Nothing Then w.Write(ULong.MaxValue) : Return
                    w.Write(CULng(data.Length))
                    If data.Length > 0 Then w.Write(data.Length) : w.Write(data)
                    w.Write(0)
                ElseIf data Is Nothing Then
                    w.Write(UShort.MaxValue)
                Else
                    w.Write(CUShort(data.Length)) : w.Write(data)
                End If
        End Select
    End Sub

    Sub WriteDecimal(w As BinaryWriter, d As Decimal)
        d = Math.Round(d, Math.Min(CInt(Scale), 28), MidpointRounding.AwayFromZero)
        Dim bits = Decimal.GetBits(d)
        Dim mant = (New BigInteger(CUInt(bits(2))) << 64) Or (New BigInteger(CUInt(bits(1))) << 32) Or New BigInteger(CUInt(bits(0)))
        Dim sc = (bits(3) >> 16) And &HFF
        If sc < Scale Then mant *= BigInteger.Pow(10, Scale - sc) Else mant /= BigInteger.Pow(10, sc - Scale)
        Dim mag(15) As Byte, raw = mant.ToByteArray()
        Array.Copy(raw, mag, Math.Min(16, raw.Length))
        w.Write(CByte(17)) : w.Write(CByte(If(d < 0, 0, 1))) : w.Write(mag)
    End Sub

    Shared Function ToDate(v As Object) As DateTime
        If TypeOf v Is DateTime Then Return CDate(v)
        If TypeOf v Is TimeSpan Then Return Day0 + CType(v, TimeSpan)
        If TypeOf v Is DateTimeOffset Then Return CType(v, DateTimeOffset).DateTime
        Return DateTime.Parse(ToStr(v), CultureInfo.InvariantCulture)
    End Function

    Shared Function ToStr(v As Object) As String
        If TypeOf v Is String Then Return CStr(v)
        If TypeOf v Is Boolean Then Return If(CBool(v), "1", "0")
        If TypeOf v Is DateTime Then Return CDate(v).ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
        If TypeOf v Is IFormattable Then Return DirectCast(v, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
        Return v.ToString()
    End Function

    ''' <summary>Reads a parameter's TYPE_INFO and value (RPC); returns the type to answer an OUTPUT with.</summary>
    Public Shared Function Read(r As TdsReader, ByRef v As Object) As TdsType
        Dim code = r.U8()
        v = Nothing
        Select Case code
            Case &H1F ' NULLTYPE
                Return Int(4)
            Case &H30, &H32, &H34, &H38, &H7F, &H3B, &H3E, &H3D, &H3A ' fixed-length types
                Dim n = If(code = &H30 OrElse code = &H32, 1, If(code = &H34, 2, If(code = &H7F OrElse code = &H3E OrElse code = &H3D, 8, 4)))
                Dim t = If(code = &H32, &H68, If(code = &H3B OrElse code = &H3E, &H6D, If(code = &H3D OrElse code = &H3A, &H6F, &H26)))
                Return Fixed(CByte(t), n, r.Bytes(n), v)
            Case &H26, &H68, &H6D, &H6F ' INTN BITN FLTN DATETIMN
                Dim ml = r.U8(), n = r.U8()
                If n > 0 Then Fixed(code, n, r.Bytes(n), v)
                Return Fixed(code, ml, Nothing, Nothing)
            Case &H6A, &H6C ' DECIMALN NUMERICN
                r.U8()
                Dim p = r.U8(), s = r.U8(), n = r.U8()
                If n > 0 Then
                    Dim pos = r.U8() = 1, raw = r.Bytes(n - 1)
                    Dim mag = New BigInteger(raw.Concat({CByte(0)}).ToArray())
                    v = CDec(mag) / CDec(BigInteger.Pow(10, s))
                    If Not pos Then v = -CDec(v)
                End If
                Return Dec(p, s)
            Case &HE7, &HEF, &HA7, &HAF, &HA5, &HAD ' NVARCHAR NCHAR VARCHAR CHAR VARBINARY BINARY
                Dim ml = r.U16()
                ' The five collation bytes that come with a character parameter are skipped, so
                ' VARCHAR and CHAR values are always decoded with code page 1252 here. SQL Server
                ' decodes them by the collation the client sends.
                If code <> &HA5 AndAlso code <> &HAD Then r.Bytes(5)
                Dim raw As Byte()
                If ml = MaxLen Then
                    raw = r.Plp()
                Else
                    Dim n = r.U16()
                    raw = If(n = MaxLen, Nothing, r.Bytes(n))
                End If
                Dim t = New TdsType(If(code = &HEF, &HE7, If(code = &HAF, &HA7, If(code = &HAD, &HA5, code))), ml)
                If raw IsNot Nothing Then
                    v = If(code = &HE7 OrElse code = &HEF, Encoding.Unicode.GetString(raw), If(code = &HA7 OrElse code = &HAF, Ansi.GetString(raw), CObj(raw)))
                End If
                Return t
        End Select
        ' Only the parameter types in the cases above are read. Other types SQL Server accepts,
        ' such as DATETIME2N, DATEN, MONEYN or GUID, end the call here with NotSupportedException.
        Throw New NotSupportedException("TDS parameter type 0x" & code.ToString("X2") & " is not handled")
    End Function

    ''' <summary>Decodes an integer, bit, float or datetime value of n bytes (raw may be Nothing).</summary>
    Shared Function Fixed(code As Byte, n As Integer, raw As Byte(), ByRef v As Object) As TdsType
        Select Case code
            Case &H26
                If raw IsNot Nothing Then v = If(n = 1, CObj(raw(0)), If(n = 2, CObj(BitConverter.ToInt16(raw, 0)), If(n = 4, CObj(BitConverter.ToInt32(raw, 0)), CObj(BitConverter.ToInt64(raw, 0)))))
                Return Int(n)
            Case &H68
                If raw IsNot Nothing Then v = raw(0) <> 0
                Return Bit()
            Case &H6D
                If raw IsNot Nothing Then v = If(n = 4, CObj(BitConverter.ToSingle(raw, 0)), CObj(BitConverter.ToDouble(raw, 0)))
                Return Flt(n)
            Case Else ' &H6F
                If raw IsNot Nothing Then
                    If n = 4 Then
                        v = Day0.AddDays(BitConverter.ToUInt16(raw, 0)).AddMinutes(BitConverter.ToUInt16(raw, 2))
                    Else
                        v = Day0.AddDays(BitConverter.ToInt32(raw, 0)).AddTicks(CLng(Math.Round(BitConverter.ToUInt32(raw, 4) * TimeSpan.TicksPerSecond / 300.0)))
                    End If
                End If
                Return New TdsType(&H6F, n)
        End Select
    End Function

    ''' <summary>The type SQL Server would give a MariaDB result column; hint = the T-SQL type of the select item, if any.</summary>
    Public Shared Function FromColumn(c As MySqlDbColumn, hint As TdsType, realBigint As Boolean) As TdsType
        If hint IsNot Nothing AndAlso Not hint.IsSum Then Return hint
        Select Case c.ProviderType
            Case MySqlDbType.Bool : Return Bit()
            Case MySqlDbType.Bit : Return If(c.ColumnSize.GetValueOrDefault() = 1, Bit(), Int(8))
            Case MySqlDbType.Byte, MySqlDbType.UByte : Return Int(1)
            Case MySqlDbType.Int16, MySqlDbType.Year : Return Int(2)
            Case MySqlDbType.UInt16, MySqlDbType.Int24, MySqlDbType.UInt24, MySqlDbType.Int32, MySqlDbType.Null : Return Int(4)
            ' Unsigned 32-bit and all 64-bit columns come back as a 4-byte int unless realBigint
            ' is set. SQL Server describes a bigint column as an 8-byte integer.
            Case MySqlDbType.UInt32, MySqlDbType.Int64, MySqlDbType.UInt64 : Return Int(If(realBigint, 8, 4))
            Case MySqlDbType.Float : Return Flt(4)
            Case MySqlDbType.Double : Return Flt(8)
            Case MySqlDbType.Decimal, MySqlDbType.NewDecimal
                Dim s = c.NumericScale.GetValueOrDefault()
                If hint IsNot Nothing AndAlso s = 0 Then Return Int(4)
                Return Dec(If(c.NumericPrecision, 38), s)
            Case MySqlDbType.DateTime, MySqlDbType.Date, MySqlDbType.Newdate, MySqlDbType.Timestamp : Return DateTime8()
            Case MySqlDbType.Binary, MySqlDbType.VarBinary, MySqlDbType.TinyBlob, MySqlDbType.Blob, MySqlDbType.MediumBlob, MySqlDbType.LongBlob, MySqlDbType.Geometry
                Return New TdsType(&HA5, MaxLen)
        End Select
        Return NVarChar(c.ColumnSize.GetValueOrDefault())
    End Function

    ''' <summary>The type of a T-SQL type name as written in CONVERT/CAST (e.g. "Int", "decimal(19,2)"); Nothing for strings.</summary>
    Public Shared Function FromName(name As String) As TdsType
        Dim m = RegularExpressions.Regex.Match(name, "^\s*(\w+)\s*(?:\(\s*(\d+)\s*(?:,\s*(\d+)\s*)?\))?")
        Select Case m.Groups(1).Value.ToLowerInvariant()
            Case "int", "integer" : Return Int(4)
            Case "smallint" : Return Int(2)
            Case "tinyint" : Return Int(1)
            Case "bigint" : Return Int(8)
            Case "bit" : Return Bit()
            ' float(n) is always the 8-byte type here and the precision is ignored. SQL Server
            ' makes float(1) to float(24) the 4-byte real.
            Case "float" : Return Flt(8)
            Case "real" : Return Flt(4)
            Case "decimal", "numeric"
                Return Dec(If(m.Groups(2).Success, CInt(m.Groups(2).Value), 18), If(m.Groups(3).Success, CInt(m.Groups(3).Value), 0))
            ' A CAST to date or datetime2 is described here as the 8-byte datetime. SQL Server
            ' answers it with its own date and datetime2 types.
            Case "datetime", "smalldatetime", "datetime2", "date" : Return DateTime8()
        End Select
        Return Nothing
    End Function
End Class
