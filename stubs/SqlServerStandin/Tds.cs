// Stand-in for SQL Server, used because SQL Server can't be had here.
// TDS 7.4 framing (packets, readers, writers) and the type codec for parameters and columns.
using System.Numerics;
using System.Text;

namespace SqlServerStandin;

public static class Pkt
{
    public const byte SqlBatch = 0x01, Rpc = 0x03, Reply = 0x04, Attention = 0x06, TmRequest = 0x0E, Login7 = 0x10, PreLogin = 0x12;
    public const byte StatusEom = 0x01, StatusReset = 0x08, StatusResetSkipTran = 0x10;
}

public static class Tok
{
    public const byte ReturnStatus = 0x79, ColMetadata = 0x81, Error = 0xAA, Info = 0xAB, ReturnValue = 0xAC, LoginAck = 0xAD,
        Row = 0xD1, EnvChange = 0xE3, Done = 0xFD, DoneProc = 0xFE, DoneInProc = 0xFF;
    public const ushort DoneFinal = 0, DoneMore = 0x01, DoneError = 0x02, DoneCount = 0x10, DoneAttn = 0x20;
    public const ushort CmdSelect = 0xC1, CmdInsert = 0xC3, CmdUpdate = 0xC5, CmdExec = 0xE0;
}

/// <summary>Reads one whole client message (all packets up to EOM).</summary>
public sealed class MessageIn
{
    public byte Type;
    public byte Status;
    public byte[] Data;

    public static MessageIn Read(Stream s)
    {
        var hdr = new byte[8];
        var body = new MemoryStream();
        MessageIn m = null;
        while (true)
        {
            if (!ReadFull(s, hdr, 8)) return null;
            int len = (hdr[2] << 8) | hdr[3];
            if (len < 8) throw new IOException("bad TDS packet length");
            var buf = new byte[len - 8];
            if (!ReadFull(s, buf, buf.Length)) return null;
            body.Write(buf, 0, buf.Length);
            if (m == null) m = new MessageIn { Type = hdr[0], Status = hdr[1] };
            if ((hdr[1] & Pkt.StatusEom) != 0) break;
        }
        m.Data = body.ToArray();
        return m;
    }

    static bool ReadFull(Stream s, byte[] b, int n)
    {
        int got = 0;
        while (got < n)
        {
            int r = s.Read(b, got, n - got);
            if (r <= 0) return false;
            got += r;
        }
        return true;
    }
}

public sealed class TdsReader
{
    readonly byte[] _b;
    public int Pos;
    public TdsReader(byte[] b, int pos = 0) { _b = b; Pos = pos; }
    public int Length => _b.Length;
    public bool Eof => Pos >= _b.Length;
    public byte U8() => _b[Pos++];
    public ushort U16() { var v = BitConverter.ToUInt16(_b, Pos); Pos += 2; return v; }
    public uint U32() { var v = BitConverter.ToUInt32(_b, Pos); Pos += 4; return v; }
    public int I32() { var v = BitConverter.ToInt32(_b, Pos); Pos += 4; return v; }
    public long I64() { var v = BitConverter.ToInt64(_b, Pos); Pos += 8; return v; }
    public ulong U64() { var v = BitConverter.ToUInt64(_b, Pos); Pos += 8; return v; }
    public byte[] Bytes(int n) { var r = new byte[n]; Buffer.BlockCopy(_b, Pos, r, 0, n); Pos += n; return r; }
    public string Ucs2(int chars) { var s = Encoding.Unicode.GetString(_b, Pos, chars * 2); Pos += chars * 2; return s; }
    public string BVarchar() => Ucs2(U8());
    public string UsVarchar() => Ucs2(U16());
    public string Ucs2At(int offset, int chars) => chars == 0 ? "" : Encoding.Unicode.GetString(_b, offset, chars * 2);

    /// <summary>Skips ALL_HEADERS (TDS 7.2+), returning the transaction descriptor if any.</summary>
    public long SkipAllHeaders()
    {
        int start = Pos;
        if (_b.Length - Pos < 4) return 0;
        uint total = U32();
        long descriptor = 0;
        while (Pos < start + total)
        {
            int hstart = Pos;
            uint hlen = U32();
            ushort htype = U16();
            if (htype == 2) descriptor = I64();
            Pos = hstart + (int)hlen;
        }
        Pos = start + (int)total;
        return descriptor;
    }
}

public sealed class TdsWriter
{
    readonly MemoryStream _m = new MemoryStream();
    readonly Stream _net;
    readonly ushort _spid;
    byte _packetId = 1;
    public int PacketSize = 4096;

    public TdsWriter(Stream net, ushort spid) { _net = net; _spid = spid; }
    public long Length => _m.Length;

    public void U8(byte v) => _m.WriteByte(v);
    public void U16(int v) { _m.WriteByte((byte)v); _m.WriteByte((byte)(v >> 8)); }
    public void U32(uint v) { Span<byte> s = stackalloc byte[4]; BitConverter.TryWriteBytes(s, v); _m.Write(s); }
    public void I32(int v) => U32((uint)v);
    public void I64(long v) { Span<byte> s = stackalloc byte[8]; BitConverter.TryWriteBytes(s, v); _m.Write(s); }
    public void Bytes(byte[] b) => _m.Write(b, 0, b.Length);
    public void Bytes(ReadOnlySpan<byte> b) => _m.Write(b);
    public void Ucs2(string s) => Bytes(Encoding.Unicode.GetBytes(s));
    public void BVarchar(string s) { s ??= ""; if (s.Length > 255) s = s.Substring(0, 255); U8((byte)s.Length); Ucs2(s); }
    public void UsVarchar(string s) { s ??= ""; if (s.Length > 65535) s = s.Substring(0, 65535); U16(s.Length); Ucs2(s); }

    /// <summary>Writes a token whose body starts with a 2-byte length.</summary>
    public void LenToken(byte token, Action<TdsWriter> body)
    {
        U8(token);
        long at = _m.Position;
        U16(0);
        body(this);
        long end = _m.Position;
        _m.Position = at;
        U16((int)(end - at - 2));
        _m.Position = end;
    }

    /// <summary>Sends whole packets while more than one packet of data is buffered (keeps the rest).</summary>
    public void FlushPartial()
    {
        int data = PacketSize - 8;
        if (_m.Length <= data * 4) return;
        var all = _m.ToArray();
        int pos = 0;
        while (all.Length - pos > data)
        {
            SendPacket(all, pos, data, false);
            pos += data;
        }
        _m.SetLength(0);
        _m.Write(all, pos, all.Length - pos);
    }

    /// <summary>Sends everything buffered, the last packet with EOM.</summary>
    public void Flush(byte type = Pkt.Reply)
    {
        if (_m.Length == 0) return;
        var all = _m.ToArray();
        _m.SetLength(0);
        int data = PacketSize - 8;
        int pos = 0;
        do
        {
            int n = Math.Min(data, all.Length - pos);
            SendPacket(all, pos, n, pos + n >= all.Length, type);
            pos += n;
        } while (pos < all.Length);
        _net.Flush();
    }

    public void Discard() => _m.SetLength(0);
    public void Truncate(long length) { _m.SetLength(length); _m.Position = length; }

    void SendPacket(byte[] b, int off, int n, bool eom, byte type = Pkt.Reply)
    {
        var p = new byte[n + 8];
        p[0] = type;
        p[1] = eom ? Pkt.StatusEom : (byte)0;
        p[2] = (byte)((n + 8) >> 8);
        p[3] = (byte)(n + 8);
        p[4] = (byte)(_spid >> 8);
        p[5] = (byte)_spid;
        p[6] = _packetId++;
        Buffer.BlockCopy(b, off, p, 8, n);
        _net.Write(p, 0, p.Length);
    }
}

/// <summary>A TDS TYPE_INFO, with the codec for values of that type.</summary>
public sealed class TdsType
{
    public const byte Null = 0x1F, Int1 = 0x30, Bit = 0x32, Int2 = 0x34, Int4 = 0x38, DateTim4 = 0x3A, Flt4 = 0x3B, Money = 0x3C,
        DateTime = 0x3D, Flt8 = 0x3E, Money4 = 0x7A, Int8 = 0x7F,
        Guid = 0x24, IntN = 0x26, DecimalN = 0x6A, NumericN = 0x6C, BitN = 0x68, FltN = 0x6D, MoneyN = 0x6E, DateTimN = 0x6F,
        DateN = 0x28, TimeN = 0x29, DateTime2N = 0x2A, DateTimeOffsetN = 0x2B,
        BigVarBinary = 0xA5, BigVarChar = 0xA7, BigBinary = 0xAD, BigChar = 0xAF, NVarChar = 0xE7, NChar = 0xEF,
        Text = 0x23, Image = 0x22, NText = 0x63, Variant = 0x62, Tvp = 0xF3;

    // SQL_Latin1_General_CP1_CI_AS
    public static readonly byte[] DefaultCollation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };
    static readonly System.DateTime Base1900 = new System.DateTime(1900, 1, 1);
    static Encoding _ansi;
    static Encoding Ansi => _ansi ??= Encoding.GetEncoding(1252);

    public byte Code;
    public int MaxLen;        // byte length for fixed/byte-len types, 0xFFFF = max for ushort types
    public byte Prec, Scale;
    public byte[] Collation;
    public List<(TdsType Type, bool Default)> Columns;   // a table-valued parameter's columns, in order (SqlClient sends no names)

    public bool IsUShortLen => Code is BigVarBinary or BigVarChar or BigBinary or BigChar or NVarChar or NChar;
    public bool IsPlp => IsUShortLen && MaxLen == 0xFFFF;
    public bool IsLongLen => Code is Text or Image or NText or Variant;
    public bool IsText => Code is BigVarChar or BigChar or NVarChar or NChar or Text or NText;

    public static TdsType IntType(int n) => new TdsType { Code = IntN, MaxLen = n };
    public static TdsType BitType() => new TdsType { Code = BitN, MaxLen = 1 };
    public static TdsType Float(int n) => new TdsType { Code = FltN, MaxLen = n };
    public static TdsType DateTimeType() => new TdsType { Code = DateTimN, MaxLen = 8 };
    public static TdsType DateType() => new TdsType { Code = DateN };
    public static TdsType TimeType(int scale) => new TdsType { Code = TimeN, Scale = (byte)scale };
    public static TdsType Numeric(int p, int s) => new TdsType { Code = NumericN, MaxLen = p <= 9 ? 5 : p <= 19 ? 9 : p <= 28 ? 13 : 17, Prec = (byte)p, Scale = (byte)s };
    public static TdsType NVarCharType(int chars) => new TdsType { Code = NVarChar, MaxLen = chars <= 0 || chars > 4000 ? 0xFFFF : chars * 2, Collation = DefaultCollation };
    public static TdsType VarBinary(int bytes) => new TdsType { Code = BigVarBinary, MaxLen = bytes <= 0 || bytes > 8000 ? 0xFFFF : bytes };
    public static TdsType GuidType() => new TdsType { Code = Guid, MaxLen = 16 };

    public static TdsType ReadTypeInfo(TdsReader r)
    {
        var t = new TdsType { Code = r.U8() };
        switch (t.Code)
        {
            case Null: break;
            case Int1: case Bit: t.MaxLen = 1; break;
            case Int2: t.MaxLen = 2; break;
            case Int4: case DateTim4: case Flt4: case Money4: t.MaxLen = 4; break;
            case Int8: case DateTime: case Flt8: case Money: t.MaxLen = 8; break;
            case Guid: case IntN: case BitN: case FltN: case MoneyN: case DateTimN: t.MaxLen = r.U8(); break;
            case DecimalN: case NumericN: t.MaxLen = r.U8(); t.Prec = r.U8(); t.Scale = r.U8(); break;
            case DateN: break;
            case TimeN: case DateTime2N: case DateTimeOffsetN: t.Scale = r.U8(); break;
            case BigVarBinary: case BigBinary: t.MaxLen = r.U16(); break;
            case BigVarChar: case BigChar: case NVarChar: case NChar: t.MaxLen = r.U16(); t.Collation = r.Bytes(5); break;
            case Image: t.MaxLen = r.I32(); break;
            case Text: case NText: t.MaxLen = r.I32(); t.Collation = r.Bytes(5); break;
            case Tvp: t.ReadTvpMetadata(r); break;
            default: throw new NotSupportedException($"TDS type 0x{t.Code:X2} is not supported by the stand-in");
        }
        return t;
    }

    /// <summary>The nullable type with the same meaning (fixed types become their N form).</summary>
    public TdsType Nullable()
    {
        switch (Code)
        {
            case Int1: case Int2: case Int4: case Int8: return IntType(MaxLen);
            case Bit: return BitType();
            case Flt4: case Flt8: return Float(MaxLen);
            case DateTim4: case DateTime: return new TdsType { Code = DateTimN, MaxLen = MaxLen };
            case Money: case Money4: return new TdsType { Code = MoneyN, MaxLen = MaxLen };
            case Null: return NVarCharType(1);
            case Text: return new TdsType { Code = BigVarChar, MaxLen = 0xFFFF, Collation = Collation };
            case NText: return NVarCharType(-1);
            case Image: return VarBinary(-1);
            default: return this;
        }
    }

    public void WriteTypeInfo(TdsWriter w)
    {
        w.U8(Code);
        switch (Code)
        {
            case Guid: case IntN: case BitN: case FltN: case MoneyN: case DateTimN: w.U8((byte)MaxLen); break;
            case DecimalN: case NumericN: w.U8((byte)MaxLen); w.U8(Prec); w.U8(Scale); break;
            case TimeN: case DateTime2N: case DateTimeOffsetN: w.U8(Scale); break;
            case BigVarBinary: case BigBinary: w.U16(MaxLen); break;
            case BigVarChar: case BigChar: case NVarChar: case NChar: w.U16(MaxLen); w.Bytes(Collation ?? DefaultCollation); break;
        }
    }

    // ---- reading values (client parameters) ----

    /// <summary>TVP_TYPENAME (database, schema, name), TVP_COLMETADATA and the optional ordering tokens.</summary>
    void ReadTvpMetadata(TdsReader r)
    {
        r.BVarchar(); r.BVarchar(); r.BVarchar();
        Columns = new();
        ushort n = r.U16();                                     // 0xFFFF: no columns (an empty table)
        for (int i = 0; n != 0xFFFF && i < n; i++)
        {
            r.U32();
            ushort flags = r.U16();
            Columns.Add((ReadTypeInfo(r), (flags & 0x0200) != 0));   // fDefault: the rows carry no value
            r.BVarchar();
        }
        for (byte tok; (tok = r.U8()) != 0;) r.Pos += r.U16() * (tok == 0x10 ? 3 : 2);
    }

    /// <summary>The rows of a table-valued parameter as a JSON array, one array of column values per row.</summary>
    string ReadTvpRows(TdsReader r)
    {
        var ms = new MemoryStream();
        using (var j = new System.Text.Json.Utf8JsonWriter(ms))
        {
            j.WriteStartArray();
            while (r.U8() == 0x01)
            {
                j.WriteStartArray();
                foreach (var c in Columns)
                {
                    // A column flagged default gets null here, where SQL Server fills in the table
                    // type's default for that column.
                    object v = c.Default ? DBNull.Value : c.Type.ReadValue(r);
                    switch (v)
                    {
                        case DBNull: j.WriteNullValue(); break;
                        case bool b: j.WriteNumberValue(b ? 1 : 0); break;
                        case byte or short or int or long: j.WriteNumberValue(Convert.ToInt64(v)); break;
                        case double d: j.WriteNumberValue(d); break;
                        case decimal m: j.WriteNumberValue(m); break;
                        default: j.WriteStringValue(ToText(v)); break;
                    }
                }
                j.WriteEndArray();
            }
            j.WriteEndArray();
        }
        return Encoding.UTF8.GetString(ms.ToArray());
    }

    public object ReadValue(TdsReader r)
    {
        if (Code == Tvp) return ReadTvpRows(r);
        switch (Code)
        {
            case Null: return DBNull.Value;
            case Int1: case Bit: case Int2: case Int4: case Int8: case DateTim4: case DateTime: case Flt4: case Flt8: case Money: case Money4:
                return Decode(r.Bytes(MaxLen));
        }
        if (IsPlp)
        {
            ulong total = r.U64();
            if (total == ulong.MaxValue) return DBNull.Value;
            var ms = new MemoryStream();
            while (true)
            {
                uint chunk = r.U32();
                if (chunk == 0) break;
                ms.Write(r.Bytes((int)chunk));
            }
            return Decode(ms.ToArray());
        }
        if (IsUShortLen)
        {
            ushort n = r.U16();
            return n == 0xFFFF ? DBNull.Value : Decode(r.Bytes(n));
        }
        if (IsLongLen)
        {
            int n = r.I32();
            return n < 0 ? DBNull.Value : Decode(r.Bytes(n));
        }
        byte len = r.U8();
        return len == 0 ? DBNull.Value : Decode(r.Bytes(len));
    }

    object Decode(byte[] b)
    {
        switch (Code)
        {
            case Int1: case Int2: case Int4: case Int8: case IntN:
                return b.Length switch { 1 => (object)b[0], 2 => BitConverter.ToInt16(b), 4 => BitConverter.ToInt32(b), _ => BitConverter.ToInt64(b) };
            case Bit: case BitN: return b[0] != 0;
            case Flt4: case Flt8: case FltN: return b.Length == 4 ? (double)BitConverter.ToSingle(b) : BitConverter.ToDouble(b);
            case Money: case Money4: case MoneyN:
                long units = b.Length == 4 ? BitConverter.ToInt32(b) : ((long)BitConverter.ToInt32(b, 0) << 32) | BitConverter.ToUInt32(b, 4);
                return units / 10000m;
            case DateTim4: case DateTime: case DateTimN:
                if (b.Length == 4) return Base1900.AddDays(BitConverter.ToUInt16(b)).AddMinutes(BitConverter.ToUInt16(b, 2));
                return Base1900.AddDays(BitConverter.ToInt32(b)).AddTicks((long)Math.Round(BitConverter.ToUInt32(b, 4) * (10_000_000.0 / 300)));
            case DateN: return System.DateTime.MinValue.AddDays(Int24(b, 0));
            case TimeN: return TimeSpan.FromTicks(TimeTicks(b, b.Length));
            case DateTime2N: return System.DateTime.MinValue.AddDays(Int24(b, b.Length - 3)).AddTicks(TimeTicks(b, b.Length - 3));
            case DateTimeOffsetN:
                // The wire value is a UTC date and time plus an offset in minutes, which SQL
                // Server keeps as one value. Here it becomes a plain DateTime of the local clock
                // time and the offset is dropped, so 10:00 UTC at +120 comes back as 12:00 with no
                // offset.
                var utc = System.DateTime.MinValue.AddDays(Int24(b, b.Length - 5)).AddTicks(TimeTicks(b, b.Length - 5));
                return utc.AddMinutes(BitConverter.ToInt16(b, b.Length - 2));
            case DecimalN: case NumericN: return DecodeDecimal(b, Scale);
            case Guid: return new System.Guid(b).ToString();
            case NVarChar: case NChar: case NText: return Encoding.Unicode.GetString(b);
            case BigVarChar: case BigChar: case Text: return Ansi.GetString(b);
            default: return b;
        }
    }

    static int Int24(byte[] b, int off) => b[off] | (b[off + 1] << 8) | (b[off + 2] << 16);

    long TimeTicks(byte[] b, int n)
    {
        long v = 0;
        for (int i = n - 1; i >= 0; i--) v = (v << 8) | b[i];
        for (int s = Scale; s < 7; s++) v *= 10;
        return v;
    }

    static decimal DecodeDecimal(byte[] b, int scale)
    {
        var mag = new BigInteger(b.AsSpan(1), isUnsigned: true, isBigEndian: false);
        if (b[0] == 0) mag = -mag;
        return ScaledToDecimal(mag, scale);
    }

    static decimal ScaledToDecimal(BigInteger mag, int scale)
    {
        // A numeric with more significant digits than decimal can hold loses its lowest digits
        // here, truncated toward zero. SQL Server keeps up to 38 digits.
        while (scale > 0 && BigInteger.Abs(mag) > new BigInteger(decimal.MaxValue)) { mag /= 10; scale--; }
        while (scale > 28) { mag /= 10; scale--; }
        bool neg = mag.Sign < 0;
        var bytes = BigInteger.Abs(mag).ToByteArray(isUnsigned: true);
        Array.Resize(ref bytes, 12);
        return new decimal(BitConverter.ToInt32(bytes, 0), BitConverter.ToInt32(bytes, 4), BitConverter.ToInt32(bytes, 8), neg, (byte)scale);
    }

    // ---- writing values (columns, return values) ----

    public void WriteValue(TdsWriter w, object v)
    {
        if (v == null || v is DBNull) { WriteNull(w); return; }
        switch (Code)
        {
            case IntN:
                long l = ToInt64(v);
                w.U8((byte)MaxLen);
                if (MaxLen == 1) w.U8((byte)l); else if (MaxLen == 2) w.U16((short)l); else if (MaxLen == 4) w.I32((int)l); else w.I64(l);
                return;
            case BitN: w.U8(1); w.U8(ToBool(v) ? (byte)1 : (byte)0); return;
            case FltN:
                double d = Convert.ToDouble(v, System.Globalization.CultureInfo.InvariantCulture);
                if (MaxLen == 4) { w.U8(4); w.Bytes(BitConverter.GetBytes((float)d)); } else { w.U8(8); w.Bytes(BitConverter.GetBytes(d)); }
                return;
            case MoneyN:
                long units = (long)Math.Round(Convert.ToDecimal(v, System.Globalization.CultureInfo.InvariantCulture) * 10000m);
                if (MaxLen == 4) { w.U8(4); w.I32((int)units); } else { w.U8(8); w.I32((int)(units >> 32)); w.U32((uint)units); }
                return;
            case DateTimN:
            {
                var dt = ToDateTime(v);
                // A date before 1753-01-01 is sent as NULL here. SQL Server's datetime has no such
                // value, and converting to it fails with an out-of-range error.
                if (dt < new System.DateTime(1753, 1, 1)) { w.U8(0); return; }
                // Seconds are cut off for smalldatetime, so 10:15:45 goes out as 10:15. SQL Server
                // rounds smalldatetime to the nearest minute and would give 10:16.
                if (MaxLen == 4) { w.U8(4); w.U16((dt - Base1900).Days); w.U16((int)dt.TimeOfDay.TotalMinutes); return; }
                int days = (dt.Date - Base1900).Days;
                long t300 = (long)Math.Round(dt.TimeOfDay.Ticks * 300.0 / 10_000_000.0);
                if (t300 >= 300L * 86400) { days++; t300 = 0; }
                w.U8(8); w.I32(days); w.U32((uint)t300);
                return;
            }
            case DateN: w.U8(3); WriteInt24(w, (ToDateTime(v).Date - System.DateTime.MinValue).Days); return;
            case TimeN:
            {
                var ts = v is TimeSpan x ? x : ToDateTime(v).TimeOfDay;
                int n = TimeLen();
                w.U8((byte)n); WriteTime(w, ts.Ticks, n);
                return;
            }
            case DateTime2N:
            case DateTimeOffsetN:
            {
                var dt = ToDateTime(v);
                int n = TimeLen();
                w.U8((byte)(n + 3 + (Code == DateTimeOffsetN ? 2 : 0)));
                WriteTime(w, dt.TimeOfDay.Ticks, n);
                WriteInt24(w, (dt.Date - System.DateTime.MinValue).Days);
                // The offset is always sent as zero and the clock time is written as the UTC part.
                // A DateTimeOffset of 12:00 +02:00 therefore arrives as 12:00 +00:00, not as 10:00
                // UTC with +120 minutes as SQL Server would send it.
                if (Code == DateTimeOffsetN) w.U16(0);
                return;
            }
            case DecimalN:
            case NumericN: WriteDecimal(w, Convert.ToDecimal(v, System.Globalization.CultureInfo.InvariantCulture)); return;
            case Guid:
                var g = v is System.Guid gg ? gg : v is byte[] gb && gb.Length == 16 ? new System.Guid(gb) : System.Guid.Parse(Convert.ToString(v));
                w.U8(16); w.Bytes(g.ToByteArray());
                return;
        }
        byte[] data;
        if (IsText)
        {
            string s = ToText(v);
            data = Code is NVarChar or NChar or NText ? Encoding.Unicode.GetBytes(s) : Ansi.GetBytes(s);
        }
        else data = v is byte[] bb ? bb : v is System.Guid gu ? gu.ToByteArray() : Encoding.UTF8.GetBytes(ToText(v));
        if (IsPlp)
        {
            w.I64(data.Length);
            if (data.Length > 0) { w.I32(data.Length); w.Bytes(data); }
            w.I32(0);
        }
        else
        {
            int max = Math.Min(MaxLen, 8000);
            if (data.Length > max) Array.Resize(ref data, Code is NVarChar or NChar ? max & ~1 : max);
            w.U16(data.Length); w.Bytes(data);
        }
    }

    void WriteNull(TdsWriter w)
    {
        if (IsPlp) w.I64(-1);
        else if (IsUShortLen) w.U16(0xFFFF);
        else w.U8(0);
    }

    int TimeLen() => Scale <= 2 ? 3 : Scale <= 4 ? 4 : 5;

    void WriteTime(TdsWriter w, long ticks, int n)
    {
        for (int s = Scale; s < 7; s++) ticks /= 10;
        for (int i = 0; i < n; i++) { w.U8((byte)ticks); ticks >>= 8; }
    }

    static void WriteInt24(TdsWriter w, int v) { w.U8((byte)v); w.U8((byte)(v >> 8)); w.U8((byte)(v >> 16)); }

    void WriteDecimal(TdsWriter w, decimal v)
    {
        int[] bits = decimal.GetBits(v);
        int srcScale = (bits[3] >> 16) & 0xFF;
        bool neg = bits[3] < 0;
        var mag = new BigInteger((uint)bits[0]) | (new BigInteger((uint)bits[1]) << 32) | (new BigInteger((uint)bits[2]) << 64);
        int target = Scale;
        if (srcScale < target) mag *= BigInteger.Pow(10, target - srcScale);
        else if (srcScale > target) mag = BigInteger.Divide(mag + BigInteger.Pow(10, srcScale - target) / 2, BigInteger.Pow(10, srcScale - target));
        int size = MaxLen - 1;
        var bytes = mag.ToByteArray(isUnsigned: true);
        if (bytes.Length > size) { size = 16; }
        Array.Resize(ref bytes, size);
        w.U8((byte)(size + 1));
        w.U8(neg && !mag.IsZero ? (byte)0 : (byte)1);
        w.Bytes(bytes);
    }

    public static long ToInt64(object v) => v switch
    {
        bool b => b ? 1 : 0,
        string s => long.Parse(s.Trim(), System.Globalization.CultureInfo.InvariantCulture),
        ulong u => unchecked((long)u),
        double or float or decimal => (long)Math.Round(Convert.ToDecimal(v)),
        _ => Convert.ToInt64(v, System.Globalization.CultureInfo.InvariantCulture),
    };

    public static bool ToBool(object v) => v switch
    {
        bool b => b,
        string s => s.Trim() == "1" || s.Trim().Equals("true", StringComparison.OrdinalIgnoreCase),
        byte[] bs => bs.Any(x => x != 0),
        _ => Convert.ToDouble(v, System.Globalization.CultureInfo.InvariantCulture) != 0,
    };

    public static System.DateTime ToDateTime(object v) => v switch
    {
        System.DateTime d => d,
        DateTimeOffset o => o.DateTime,
        DateOnly d => d.ToDateTime(TimeOnly.MinValue),
        _ => Convert.ToDateTime(v, System.Globalization.CultureInfo.InvariantCulture),
    };

    public static string ToText(object v) => v switch
    {
        string s => s,
        byte[] b => Encoding.UTF8.GetString(b),
        bool b => b ? "1" : "0",
        System.DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss.fff"),
        IFormattable f => f.ToString(null, System.Globalization.CultureInfo.InvariantCulture),
        _ => Convert.ToString(v),
    };
}
