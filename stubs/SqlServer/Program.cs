// SqlServer stand-in.
//
// Microsoft SQL Server cannot be had on these machines. The sites keep their own data code
// (System.Data.SqlClient under Mono, inline T-SQL, stored procedures) unchanged; this small
// program speaks the TDS protocol (7.4) on 127.0.0.1 as if it were SQL Server and hands every
// SQL batch, parameterized statement (sp_executesql) and stored procedure call on to MariaDB
// through MySqlConnector, translating the few T-SQL forms the project uses (see Rewrite).
//
// Settings (environment):
//   STANDIN_PORT  TCP port to listen on (default 1433)
//   MARIADB       MySqlConnector connection string without Database (default below);
//                 the database named in the client's login selects the MariaDB database
//   STANDIN_LOG   1 = print every statement sent to MariaDB
// Schema conventions: stored procedure parameters are named p_<Name>; the code's @Name maps
// to p_Name (or to Name), case-insensitively.
using System.Buffers.Binary;
using System.Data;
using System.Data.Common;
using System.Net;
using System.Net.Sockets;
using System.Numerics;
using System.Text;
using System.Text.RegularExpressions;
using MySqlConnector;

static class Program
{
    public const string DefaultMariaDb = "Server=127.0.0.1;Port=3306;User ID=root;Password=;AllowUserVariables=true;" +
        "GuidFormat=None;ConvertZeroDateTime=true;UseAffectedRows=false";
    public static bool Log;

    static async Task Main()
    {
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        int port = int.Parse(Environment.GetEnvironmentVariable("STANDIN_PORT") ?? "1433");
        string maria = Environment.GetEnvironmentVariable("MARIADB") ?? DefaultMariaDb;
        Log = Environment.GetEnvironmentVariable("STANDIN_LOG") == "1";
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"SQL Server stand-in listening on 127.0.0.1:{port}, forwarding to MariaDB");
        while (true)
        {
            var client = await listener.AcceptTcpClientAsync();
            _ = Task.Run(() => new Session(client, maria).RunAsync());
        }
    }
}

/// <summary>Growing buffer for TDS tokens, little-endian unless the name says BE.</summary>
sealed class W : MemoryStream
{
    public void U8(int v) => WriteByte((byte)v);
    public void U16(int v) { U8(v); U8(v >> 8); }
    public void U16BE(int v) { U8(v >> 8); U8(v); }
    public void I32(int v) { Span<byte> b = stackalloc byte[4]; BinaryPrimitives.WriteInt32LittleEndian(b, v); Write(b); }
    public void I64(long v) { Span<byte> b = stackalloc byte[8]; BinaryPrimitives.WriteInt64LittleEndian(b, v); Write(b); }
    public void Str(string s) => Write(Encoding.Unicode.GetBytes(s));
    public void BVarChar(string s) { U8(s.Length); Str(s); }   // B_VARCHAR: char count byte + UTF-16
    public void UsVarChar(string s) { U16(s.Length); Str(s); } // US_VARCHAR: char count ushort + UTF-16
}

/// <summary>Reader over one request message.</summary>
sealed class R(byte[] p, int pos = 0)
{
    public int Pos = pos;
    public bool More => Pos < p.Length;
    public byte Peek => p[Pos];
    public byte U8() => p[Pos++];
    public ushort U16() { var v = BinaryPrimitives.ReadUInt16LittleEndian(p.AsSpan(Pos)); Pos += 2; return v; }
    public int I32() { var v = BinaryPrimitives.ReadInt32LittleEndian(p.AsSpan(Pos)); Pos += 4; return v; }
    public uint U32() => (uint)I32();
    public ulong U64() { var v = BinaryPrimitives.ReadUInt64LittleEndian(p.AsSpan(Pos)); Pos += 8; return v; }
    public byte[] Bytes(int n) { var b = p.AsSpan(Pos, n).ToArray(); Pos += n; return b; }
    public string Str(int chars) => Encoding.Unicode.GetString(Bytes(chars * 2));
    public string BVarChar() => Str(U8());
    /// <summary>PLP value: UINT64 total (all ones = NULL), chunks of u32 length + bytes, u32 0.</summary>
    public byte[] Plp()
    {
        if (U64() == ulong.MaxValue) return null;
        var ms = new MemoryStream();
        for (uint n; (n = U32()) != 0;) ms.Write(Bytes((int)n));
        return ms.ToArray();
    }
}

/// <summary>Column / value type as sent to the client.</summary>
enum K { Int, Bit, Flt, Dec, Date, Str, Bin }
readonly record struct Col(K Kind, int Len = 0, byte Prec = 0, byte Scale = 0) // Len: bytes (Int, Flt) or chars (Str, -1 = max)
{
    public static readonly byte[] Collation = [0x09, 0x04, 0xD0, 0x00, 0x34]; // en-US, CI_AS, CP1252
    static readonly DateTime Epoch = new(1900, 1, 1), MinDate = new(1753, 1, 1), MaxDate = new(9999, 12, 31, 23, 59, 59, 997);

    public void WriteTypeInfo(W w)
    {
        switch (Kind)
        {
            case K.Int: w.U8(0x26); w.U8(Len); break;                 // INTN
            case K.Bit: w.U8(0x68); w.U8(1); break;                   // BITN
            case K.Flt: w.U8(0x6D); w.U8(Len); break;                 // FLTN
            case K.Dec: w.U8(0x6A); w.U8(17); w.U8(Prec); w.U8(Scale); break; // DECIMALN
            case K.Date: w.U8(0x6F); w.U8(8); break;                  // DATETIMN
            case K.Str: w.U8(0xE7); w.U16(Len < 0 ? 0xFFFF : Math.Max(Len, 1) * 2); w.Write(Collation); break; // NVARCHAR
            case K.Bin: w.U8(0xA5); w.U16(0xFFFF); break;             // VARBINARY(MAX)
        }
    }

    public void WriteValue(W w, object v)
    {
        bool isNull = v is null or DBNull;
        switch (Kind)
        {
            case K.Int:
                if (isNull) { w.U8(0); break; }
                long x = Convert.ToInt64(v);
                w.U8(Len);
                for (int i = 0; i < Len; i++) w.U8((int)(x >> (8 * i)));
                break;
            case K.Bit:
                if (isNull) w.U8(0); else { w.U8(1); w.U8(Convert.ToBoolean(v) ? 1 : 0); }
                break;
            case K.Flt:
                if (isNull) { w.U8(0); break; }
                w.U8(Len);
                if (Len == 4) w.I32(BitConverter.SingleToInt32Bits(Convert.ToSingle(v)));
                else w.I64(BitConverter.DoubleToInt64Bits(Convert.ToDouble(v)));
                break;
            case K.Dec:
                if (isNull) { w.U8(0); break; }
                // length 17, sign byte (1 = positive), 16-byte magnitude of value * 10^scale
                decimal d = Math.Round(Convert.ToDecimal(v), Scale);
                int[] bits = decimal.GetBits(d);
                var m = ((BigInteger)(uint)bits[2] << 64) | ((BigInteger)(uint)bits[1] << 32) | (uint)bits[0];
                m *= BigInteger.Pow(10, Scale - ((bits[3] >> 16) & 0xFF));
                var mag = new byte[16];
                m.ToByteArray(isUnsigned: true).CopyTo(mag, 0);
                w.U8(17); w.U8(d < 0 ? 0 : 1); w.Write(mag);
                break;
            case K.Date:
                if (isNull) { w.U8(0); break; }
                // int32 days since 1900-01-01, uint32 ticks of 1/300 s
                var dt = v is DateTimeOffset o ? o.DateTime : Convert.ToDateTime(v);
                dt = dt < MinDate ? MinDate : dt > MaxDate ? MaxDate : dt;
                int days = (dt.Date - Epoch).Days;
                long ticks = (long)Math.Round(dt.TimeOfDay.Ticks * 300.0 / TimeSpan.TicksPerSecond);
                if (ticks >= 300L * 86400) { days++; ticks = 0; }
                w.U8(8); w.I32(days); w.I32((int)ticks);
                break;
            case K.Str:
                string s = isNull ? null : AsText(v);
                if (Len < 0) WritePlp(w, s == null ? null : Encoding.Unicode.GetBytes(s));
                else if (s == null) w.U16(0xFFFF);
                else { var b = Encoding.Unicode.GetBytes(s); w.U16(b.Length); w.Write(b); }
                break;
            case K.Bin:
                WritePlp(w, isNull ? null : v as byte[] ?? Encoding.UTF8.GetBytes(AsText(v)));
                break;
        }
    }

    public static string AsText(object v) => v switch
    {
        string s => s,
        byte[] b => Encoding.UTF8.GetString(b),
        DateTime d => d.ToString("yyyy-MM-dd HH:mm:ss"),
        _ => Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture),
    };

    static void WritePlp(W w, byte[] b)
    {
        if (b == null) { w.I64(-1); return; }
        w.I64(b.Length);
        if (b.Length > 0) { w.I32(b.Length); w.Write(b); }
        w.I32(0);
    }
}

/// <summary>One RPC parameter: name, status (0x01 = output), incoming TYPE_INFO and value.</summary>
sealed class Param
{
    public string Name;
    public bool Output;
    public byte Type, Prec, Scale;
    public int MaxLen;
    public object Value;

    /// <summary>The type an output value goes back as, so SqlParameter.Value keeps its CLR type.</summary>
    public Col ReplyType => Type switch
    {
        0x26 => new Col(K.Int, MaxLen),
        0x68 => new Col(K.Bit),
        0x6D => new Col(K.Flt, MaxLen),
        0x6A or 0x6C => new Col(K.Dec, 0, Prec, Scale),
        0x6E => new Col(K.Dec, 0, 19, 4),
        0x6F => new Col(K.Date),
        0xA5 or 0xAD or 0x22 => new Col(K.Bin),
        0xE7 or 0xEF or 0xA7 or 0xAF when MaxLen != 0xFFFF => new Col(K.Str, Math.Min(Type < 0xC0 ? MaxLen : MaxLen / 2, 4000)),
        _ => new Col(K.Str, -1),
    };

    public static Param Read(R r)
    {
        var p = new Param { Name = r.BVarChar(), Output = (r.U8() & 1) != 0, Type = r.U8() };
        // TYPE_INFO
        switch (p.Type)
        {
            case 0x26 or 0x68 or 0x6D or 0x6E or 0x6F or 0x24: p.MaxLen = r.U8(); break; // INTN BITN FLTN MONEYN DATETIMN GUID
            case 0x6A or 0x6C: p.MaxLen = r.U8(); p.Prec = r.U8(); p.Scale = r.U8(); break; // DECIMALN NUMERICN
            case 0xE7 or 0xEF or 0xA7 or 0xAF: p.MaxLen = r.U16(); r.Bytes(5); break;      // N/VARCHAR N/CHAR + collation
            case 0xA5 or 0xAD: p.MaxLen = r.U16(); break;                                    // VARBINARY BINARY
            case 0x23 or 0x63: p.MaxLen = r.I32(); r.Bytes(5); break;                        // TEXT NTEXT + collation
            case 0x22: p.MaxLen = r.I32(); break;                                            // IMAGE
            default: throw new NotSupportedException($"parameter {p.Name}: TDS type 0x{p.Type:X2} is not supported by the stand-in");
        }
        p.Value = p.ReadValue(r);
        return p;
    }

    object ReadValue(R r)
    {
        var cp1252 = Encoding.GetEncoding(1252);
        switch (Type)
        {
            case 0x26:
                return r.U8() switch { 0 => null, 1 => r.U8(), 2 => (short)r.U16(), 4 => r.I32(), _ => (long)r.U64() };
            case 0x68: return r.U8() == 0 ? null : r.U8() != 0;
            case 0x6D:
                return r.U8() switch { 0 => null, 4 => BitConverter.Int32BitsToSingle(r.I32()), _ => BitConverter.Int64BitsToDouble((long)r.U64()) };
            case 0x6A or 0x6C:
            {
                int n = r.U8();
                if (n == 0) return null;
                bool pos = r.U8() == 1;
                var mag = new byte[16];
                r.Bytes(n - 1).CopyTo(mag, 0);
                return new decimal(BitConverter.ToInt32(mag, 0), BitConverter.ToInt32(mag, 4), BitConverter.ToInt32(mag, 8), !pos, Scale);
            }
            case 0x6E: // money: int64 * 10^-4, high half first
                return r.U8() switch { 0 => null, 4 => r.I32() / 10000m, _ => ((long)r.I32() << 32 | r.U32()) / 10000m };
            case 0x6F:
                switch (r.U8())
                {
                    case 0: return null;
                    case 4: return new DateTime(1900, 1, 1).AddDays(r.U16()).AddMinutes(r.U16());
                    default:
                        int days = r.I32(); uint ticks = r.U32();
                        return new DateTime(1900, 1, 1).AddDays(days).AddMilliseconds(Math.Round(ticks * 10 / 3.0));
                }
            case 0x24: return r.U8() == 0 ? null : new Guid(r.Bytes(16)).ToString();
            case 0xE7 or 0xEF or 0xA7 or 0xAF or 0xA5 or 0xAD:
            {
                byte[] b;
                if (MaxLen == 0xFFFF) b = r.Plp();
                else { int n = r.U16(); b = n == 0xFFFF ? null : r.Bytes(n); }
                return b == null ? null : Type >= 0xE0 ? Encoding.Unicode.GetString(b) : Type == 0xA7 || Type == 0xAF ? cp1252.GetString(b) : b;
            }
            default: // TEXT NTEXT IMAGE: LONG length (-1 = NULL) + bytes
            {
                int n = r.I32();
                if (n < 0) return null;
                var b = r.Bytes(n);
                return Type == 0x63 ? Encoding.Unicode.GetString(b) : Type == 0x23 ? cp1252.GetString(b) : b;
            }
        }
    }
}

/// <summary>One client connection: one MariaDB connection, requests handled in order.</summary>
sealed class Session(TcpClient client, string mariaBase)
{
    const int DONE = 0xFD, DONEPROC = 0xFE, DONEINPROC = 0xFF;
    const int MORE = 0x01, ERROR = 0x02, COUNT = 0x10, ATTN = 0x20, SELECT = 0xC1;
    static int nextSpid = 51;
    static long nextTxn;

    readonly NetworkStream net = client.GetStream();
    readonly int spid = Interlocked.Increment(ref nextSpid);
    readonly Dictionary<string, (string Name, List<(string Name, string Mode)> Params)> procs = new(StringComparer.OrdinalIgnoreCase);
    MySqlConnection db;
    string database = "";
    int packetSize = 4096;
    byte[] txn; // current transaction descriptor, null when none

    public async Task RunAsync()
    {
        try
        {
            while (await ReadMessage() is (int type, int status, byte[] data))
            {
                if ((status & 0x08) != 0 && txn != null) await Rollback(); // pooled connection reused: reset session
                W reply;
                try
                {
                    reply = type switch
                    {
                        0x12 => PreLogin(),
                        0x10 => await Login(data),
                        0x01 => await Batch(data),
                        0x03 => await Rpc(data),
                        0x0E => await TransactionManager(data),
                        0x06 => Done(new W(), DONE, ATTN, 0, 0),
                        _ => throw new NotSupportedException($"TDS packet type 0x{type:X2}"),
                    };
                }
                catch (Exception e)
                {
                    Console.Error.WriteLine($"[{spid}] {e.GetType().Name}: {e.Message}");
                    reply = Done(Error(new W(), 50000, e.Message), DONE, ERROR, 0, 0);
                }
                if (reply == null) break; // login refused
                await Send(reply);
            }
        }
        catch (Exception e) when (e is IOException or SocketException or ObjectDisposedException) { }
        finally
        {
            if (db != null) await db.DisposeAsync();
            client.Dispose();
        }
    }

    // ---------- packets ----------

    async Task<(int Type, int Status, byte[] Data)?> ReadMessage()
    {
        var header = new byte[8];
        var body = new MemoryStream();
        int type = -1, status0 = 0;
        while (true)
        {
            try { await net.ReadExactlyAsync(header); } catch (EndOfStreamException) { return null; }
            int len = header[2] << 8 | header[3];
            var chunk = new byte[len - 8];
            await net.ReadExactlyAsync(chunk);
            if (type < 0) { type = header[0]; status0 = header[1]; }
            body.Write(chunk);
            if ((header[1] & 0x01) != 0) return (type, status0, body.ToArray());
        }
    }

    /// <summary>Sends a reply message (type 0x04), split at the negotiated packet size.</summary>
    async Task Send(W reply)
    {
        var data = reply.ToArray();
        var outp = new MemoryStream();
        int max = packetSize - 8, off = 0;
        byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off), len = n + 8;
            bool last = off + n >= data.Length;
            outp.Write([0x04, (byte)(last ? 1 : 0), (byte)(len >> 8), (byte)len, (byte)(spid >> 8), (byte)spid, id++, 0]);
            outp.Write(data, off, n);
            off += n;
        } while (off < data.Length);
        await net.WriteAsync(outp.GetBuffer().AsMemory(0, (int)outp.Length));
    }

    // ---------- tokens ----------

    static W Done(W w, int token, int status, int curCmd, long count)
    {
        w.U8(token); w.U16(status); w.U16(curCmd); w.I64(count);
        return w;
    }

    static W Error(W w, int number, string msg)
    {
        if (msg.Length > 4000) msg = msg[..4000];
        const string server = "standin";
        w.U8(0xAA);
        w.U16(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4);
        w.I32(number); w.U8(1); w.U8(16); // state 1, class 16: SqlException
        w.UsVarChar(msg); w.BVarChar(server); w.BVarChar(""); w.I32(1);
        return w;
    }

    /// <summary>ERROR for a failed statement; MariaDB numbers the code may test map to SQL Server's.</summary>
    static W Error(W w, Exception e)
    {
        int n = e is MySqlException me ? me.Number switch
        {
            1062 => 2627,          // duplicate key
            1146 => 208,           // invalid object name
            1054 => 207,           // invalid column name
            1451 or 1452 => 547,   // foreign key conflict
            1048 => 515,           // cannot insert NULL
            1064 => 102,           // syntax error
            1305 => 2812,          // unknown procedure
            var x => x,
        } : 50000;
        return Error(w, n, e.Message);
    }

    static void EnvChange(W w, int type, string now, string old)
    {
        w.U8(0xE3); w.U16(1 + 1 + now.Length * 2 + 1 + old.Length * 2);
        w.U8(type); w.BVarChar(now); w.BVarChar(old);
    }

    static void EnvChange(W w, int type, byte[] now, byte[] old)
    {
        w.U8(0xE3); w.U16(1 + 1 + now.Length + 1 + old.Length);
        w.U8(type); w.U8(now.Length); w.Write(now); w.U8(old.Length); w.Write(old);
    }

    // ---------- login ----------

    static W PreLogin()
    {
        // option table (token, BE offset, BE length), 0xFF, then the data
        var w = new W();
        (int Token, byte[] Data)[] opts =
        [
            (0, [11, 0, 0x08, 0x34, 0, 0]), // VERSION 11.0.2100
            (1, [2]),                         // ENCRYPTION: not supported
            (2, [0]),                         // INSTOPT
            (3, []),                          // THREADID
            (4, [0]),                         // MARS off
        ];
        int off = opts.Length * 5 + 1;
        foreach (var (t, d) in opts) { w.U8(t); w.U16BE(off); w.U16BE(d.Length); off += d.Length; }
        w.U8(0xFF);
        foreach (var (_, d) in opts) w.Write(d);
        return w;
    }

    async Task<W> Login(byte[] p)
    {
        var r = new R(p);
        int size = BitConverter.ToInt32(p, 8);
        packetSize = size is >= 512 and <= 32767 ? size : 4096;
        r.Pos = 68; int off = r.U16(), len = r.U16();
        database = Encoding.Unicode.GetString(p, off, len * 2);
        var w = new W();
        try { await OpenDb(); }
        catch (Exception e)
        {
            Console.Error.WriteLine($"[{spid}] login to '{database}' failed: {e.Message}");
            await Send(Done(Error(w, 4060, $"Cannot open database \"{database}\" requested by the login. The login failed. ({e.Message})"), DONE, ERROR, 0, 0));
            return null;
        }
        EnvChange(w, 1, database, "master");
        EnvChange(w, 7, Col.Collation, []);
        const string prog = "Microsoft SQL Server";
        w.U8(0xAD); w.U16(1 + 4 + 1 + prog.Length * 2 + 4); // LOGINACK
        w.U8(1); w.U8(0x74); w.U8(0); w.U8(0); w.U8(4);       // interface, TDS 7.4 big-endian
        w.BVarChar(prog); w.Write([11, 0, 0x08, 0x34]);
        EnvChange(w, 4, packetSize.ToString(), "4096");
        return Done(w, DONE, 0, 0, 0);
    }

    async Task OpenDb()
    {
        if (db != null) await db.DisposeAsync();
        // NO_BACKSLASH_ESCAPES (set below) must be known to MySqlConnector too, or it doubles '\' in parameters
        var csb = new MySqlConnectionStringBuilder(mariaBase) { Database = database, NoBackslashEscapes = true };
        db = new MySqlConnection(csb.ConnectionString);
        await db.OpenAsync();
        txn = null;
        // MariaDB keeps backslashes in literals as T-SQL does; strict like SQL Server about bad values
        await new MySqlCommand("SET SESSION sql_mode='STRICT_TRANS_TABLES,ERROR_FOR_DIVISION_BY_ZERO," +
            "NO_ENGINE_SUBSTITUTION,NO_BACKSLASH_ESCAPES'", db).ExecuteNonQueryAsync();
    }

    async Task<MySqlCommand> Command(string sql)
    {
        if (db.State != ConnectionState.Open) await OpenDb(); // MariaDB went away: reconnect
        return new MySqlCommand(sql, db);
    }

    // ---------- requests ----------

    async Task<W> Batch(byte[] p)
    {
        int headers = BitConverter.ToInt32(p, 0); // ALL_HEADERS, skipped by its length
        string sql = Encoding.Unicode.GetString(p, headers, p.Length - headers);
        var w = new W();
        var (count, failed) = await Run(w, await Command(await InsertColumns(Rewrite(sql))), DONE);
        return Done(w, DONE, (count >= 0 ? COUNT : 0) | (failed ? ERROR : 0), 0, Math.Max(count, 0));
    }

    async Task<W> Rpc(byte[] p)
    {
        var r = new R(p, BitConverter.ToInt32(p, 0));
        var w = new W();
        while (true)
        {
            int nameLen = r.U16();
            string name = nameLen == 0xFFFF ? (r.U16() == 10 ? "sp_executesql" : "#proc") : r.Str(nameLen);
            r.U16(); // option flags
            var ps = new List<Param>();
            while (r.More && r.Peek != 0x80 && r.Peek != 0xFF) ps.Add(Param.Read(r));
            bool more = r.More; // batched RPCs are separated by 0x80 / 0xFF
            if (more) r.U8();
            if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase)) await ExecuteSql(w, ps);
            else if (name == "#proc") { Error(w, 2812, "the stand-in only knows sp_executesql among system procedures"); w.U8(0x79); w.I32(0); Done(w, DONEPROC, ERROR, 0, 0); }
            else await CallProcedure(w, name, ps);
            if (!more) return w;
            w.GetBuffer()[w.Length - 12] |= MORE; // every DONEPROC but the last carries MORE
        }
    }

    /// <summary>sp_executesql: statement, declarations, values; outputs travel in MariaDB user variables.</summary>
    async Task ExecuteSql(W w, List<Param> ps)
    {
        string sql = await InsertColumns(Rewrite((string)ps[0].Value));
        var values = ps.Skip(2).ToList();
        var outs = values.Where(x => x.Output).ToList();
        bool failed = false;
        if (outs.Count > 0)
        {
            var set = await Command("SET " + string.Join(",", outs.Select((o, i) => $"{o.Name}=@__o{i}")));
            for (int i = 0; i < outs.Count; i++) set.Parameters.AddWithValue($"@__o{i}", outs[i].Value ?? DBNull.Value);
            await set.ExecuteNonQueryAsync();
            // T-SQL assigns with SELECT @x = expr; MariaDB wants SELECT @x := expr
            foreach (var o in outs)
                sql = Regex.Replace(sql, $@"(\bSELECT\s+|,\s*){Regex.Escape(o.Name)}\s*=(?!=)", $"$1{o.Name} :=", RegexOptions.IgnoreCase);
        }
        var cmd = await Command(sql);
        foreach (var v in values.Where(x => !x.Output)) cmd.Parameters.AddWithValue(v.Name, v.Value ?? DBNull.Value);
        var (count, err) = await Run(w, cmd, DONEINPROC);
        failed |= err;
        var results = new object[outs.Count];
        if (outs.Count > 0 && !failed)
        {
            await using var rd = await (await Command("SELECT " + string.Join(",", outs.Select(o => o.Name)))).ExecuteReaderAsync();
            await rd.ReadAsync();
            rd.GetValues(results);
        }
        EndProc(w, ps, count, failed, p => results[outs.IndexOf(p)]);
    }

    /// <summary>Stored procedure by name: CALL with the procedure's own parameter list; @Name maps to p_Name.</summary>
    async Task CallProcedure(W w, string name, List<Param> ps)
    {
        name = name.Split('.')[^1].Trim('[', ']', '`');
        var proc = await LookupProcedure(name);
        if (proc.Name == null)
        {
            Error(w, 2812, $"Could not find stored procedure '{name}'.");
            w.U8(0x79); w.I32(0);
            Done(w, DONEPROC, ERROR, 0, 0);
            return;
        }
        var cmd = await Command(proc.Name);
        cmd.CommandType = CommandType.StoredProcedure;
        var map = new Dictionary<Param, MySqlParameter>();
        foreach (var (pname, mode) in proc.Params)
        {
            var given = ps.FirstOrDefault(x => Matches(x.Name, pname));
            var mp = new MySqlParameter(pname, given?.Value ?? DBNull.Value)
            {
                Direction = mode == "OUT" ? ParameterDirection.Output : mode == "INOUT" ? ParameterDirection.InputOutput : ParameterDirection.Input,
            };
            cmd.Parameters.Add(mp);
            if (given != null) map[given] = mp;
        }
        if (Program.Log) Console.Error.WriteLine($"[{spid}] CALL {proc.Name}({string.Join(", ", ps.Select(x => $"{x.Name}={x.Value}"))})");
        var (count, failed) = await Run(w, cmd, DONEINPROC);
        EndProc(w, ps, count, failed, p => map.TryGetValue(p, out var mp) ? mp.Value : null);
    }

    static bool Matches(string given, string procParam)
    {
        string n = given.TrimStart('@');
        return procParam.Equals("p_" + n, StringComparison.OrdinalIgnoreCase) || procParam.Equals(n, StringComparison.OrdinalIgnoreCase);
    }

    async Task<(string Name, List<(string, string)> Params)> LookupProcedure(string name)
    {
        if (procs.TryGetValue(name, out var known)) return known;
        var cmd = await Command(
            "SELECT r.ROUTINE_NAME, p.PARAMETER_NAME, p.PARAMETER_MODE FROM information_schema.ROUTINES r " +
            "LEFT JOIN information_schema.PARAMETERS p ON p.SPECIFIC_SCHEMA = r.ROUTINE_SCHEMA AND p.SPECIFIC_NAME = r.ROUTINE_NAME " +
            "AND p.ROUTINE_TYPE = 'PROCEDURE' AND p.ORDINAL_POSITION > 0 " +
            "WHERE r.ROUTINE_SCHEMA = DATABASE() AND r.ROUTINE_NAME = @n AND r.ROUTINE_TYPE = 'PROCEDURE' ORDER BY p.ORDINAL_POSITION");
        cmd.Parameters.AddWithValue("@n", name);
        (string Name, List<(string, string)> Params) found = (null, []);
        await using (var rd = await cmd.ExecuteReaderAsync())
            while (await rd.ReadAsync())
            {
                found.Name = rd.GetString(0);
                if (!rd.IsDBNull(1)) found.Params.Add((rd.GetString(1), rd.GetString(2)));
            }
        if (found.Name != null) procs[name] = found;
        return found;
    }

    /// <summary>Closes an RPC: DML count, RETURNSTATUS 0, RETURNVALUE per output parameter, DONEPROC.</summary>
    static void EndProc(W w, List<Param> ps, long count, bool failed, Func<Param, object> output)
    {
        if (count >= 0) Done(w, DONEINPROC, MORE | COUNT, 0, count);
        w.U8(0x79); w.I32(0); // T-SQL RETURN n has no MariaDB form: status 0
        for (int i = 0; i < ps.Count && !failed; i++)
        {
            if (!ps[i].Output) continue;
            var t = ps[i].ReplyType;
            w.U8(0xAC); w.U16(i); w.BVarChar(ps[i].Name); w.U8(1); w.I32(0); w.U16(0x0001);
            t.WriteTypeInfo(w);
            t.WriteValue(w, output(ps[i]));
        }
        Done(w, DONEPROC, failed ? ERROR : 0, 0, 0);
    }

    async Task<W> TransactionManager(byte[] p)
    {
        var r = new R(p, BitConverter.ToInt32(p, 0));
        var w = new W();
        switch (r.U16())
        {
            case 5: // begin
                await (await Command("START TRANSACTION")).ExecuteNonQueryAsync();
                txn = BitConverter.GetBytes(Interlocked.Increment(ref nextTxn));
                EnvChange(w, 8, txn, []);
                break;
            case 7: // commit
                await (await Command("COMMIT")).ExecuteNonQueryAsync();
                EnvChange(w, 9, [], txn ?? new byte[8]);
                txn = null;
                break;
            case 8: // rollback
                var old = txn;
                await Rollback();
                EnvChange(w, 10, [], old ?? new byte[8]);
                break;
            case var x: throw new NotSupportedException($"transaction manager request {x}");
        }
        return Done(w, DONE, 0, 0, 0);
    }

    async Task Rollback()
    {
        await (await Command("ROLLBACK")).ExecuteNonQueryAsync();
        txn = null;
    }

    // ---------- running statements ----------

    /// <summary>Runs a command, writing each result set (COLMETADATA, ROWs, DONE with SELECT count).
    /// Returns the DML row count (-1 if none) and whether an ERROR was written.</summary>
    async Task<(long Count, bool Failed)> Run(W w, MySqlCommand cmd, int doneToken)
    {
        if (cmd.CommandType == CommandType.Text && string.IsNullOrWhiteSpace(cmd.CommandText)) return (-1, false);
        if (Program.Log && cmd.CommandType == CommandType.Text) Console.Error.WriteLine($"[{spid}] {cmd.CommandText}");
        try
        {
            var rd = await cmd.ExecuteReaderAsync();
            try
            {
                do if (rd.FieldCount > 0) await ResultSet(w, rd, doneToken);
                while (await rd.NextResultAsync());
            }
            finally { await rd.DisposeAsync(); } // output parameters are read on close
            return (rd.RecordsAffected, false);
        }
        catch (Exception e) when (e is MySqlException or InvalidCastException or OverflowException or FormatException or NotSupportedException)
        {
            Console.Error.WriteLine($"[{spid}] error: {e.Message}\n  in: {cmd.CommandText}");
            Error(w, e);
            return (-1, true);
        }
    }

    static async Task ResultSet(W w, MySqlDataReader rd, int doneToken)
    {
        var schema = rd.GetColumnSchema();
        var rows = new List<object[]>();
        while (await rd.ReadAsync())
        {
            var row = new object[rd.FieldCount];
            rd.GetValues(row);
            rows.Add(row);
        }
        var cols = schema.Select((c, i) => ColumnType((MySqlDbColumn)c, rows, i)).ToArray();
        w.U8(0x81); w.U16(cols.Length); // COLMETADATA
        for (int i = 0; i < cols.Length; i++)
        {
            w.I32(0); w.U16(0x0009); // UserType; flags: nullable, updatable unknown
            cols[i].WriteTypeInfo(w);
            string name = schema[i].ColumnName ?? "";
            w.BVarChar(name.Length > 128 ? name[..128] : name);
        }
        foreach (var row in rows)
        {
            w.U8(0xD1);
            for (int i = 0; i < cols.Length; i++) cols[i].WriteValue(w, row[i]);
        }
        Done(w, doneToken, MORE | COUNT, SELECT, rows.Count);
    }

    /// <summary>Maps a MariaDB result column to a TDS type. Computed BIGINT / DECIMAL(n,0) columns
    /// (COUNT(*), LAST_INSERT_ID(), SUM) become int where every value fits, as SQL Server gives int.</summary>
    static Col ColumnType(MySqlDbColumn c, List<object[]> rows, int i)
    {
        bool computed = string.IsNullOrEmpty(c.BaseTableName);
        bool FitsInt() => rows.All(r => r[i] is DBNull || Convert.ToDecimal(r[i]) is var d && d == decimal.Truncate(d) && d >= int.MinValue && d <= int.MaxValue);
        switch (c.ProviderType)
        {
            case MySqlDbType.Bool:
            case MySqlDbType.Bit when c.ColumnSize == 1:
                return new Col(K.Bit);
            case MySqlDbType.Byte or MySqlDbType.UByte or MySqlDbType.Int16 or MySqlDbType.UInt16 or MySqlDbType.Int24
                or MySqlDbType.UInt24 or MySqlDbType.Int32 or MySqlDbType.Year:
                return new Col(K.Int, 4);
            case MySqlDbType.UInt32 or MySqlDbType.Int64 or MySqlDbType.UInt64 or MySqlDbType.Bit:
                return new Col(K.Int, computed && FitsInt() ? 4 : 8);
            case MySqlDbType.Decimal or MySqlDbType.NewDecimal:
                if (computed && c.NumericScale == 0 && FitsInt()) return new Col(K.Int, 4);
                byte prec = (byte)Math.Clamp(c.NumericPrecision ?? 38, 1, 38);
                return new Col(K.Dec, 0, prec, (byte)Math.Min(Math.Min(c.NumericScale ?? 0, 28), prec));
            case MySqlDbType.Float: return new Col(K.Flt, 4);
            case MySqlDbType.Double: return new Col(K.Flt, 8);
            case MySqlDbType.DateTime or MySqlDbType.Timestamp or MySqlDbType.Date or MySqlDbType.Newdate:
                return new Col(K.Date);
            case MySqlDbType.Binary or MySqlDbType.VarBinary or MySqlDbType.TinyBlob or MySqlDbType.Blob
                or MySqlDbType.MediumBlob or MySqlDbType.LongBlob or MySqlDbType.Geometry:
                return new Col(K.Bin);
            default: // strings, TIME, ENUM, JSON, NULL: nvarchar(n), or nvarchar(max) past 4000 characters
                int size = c.ColumnSize ?? -1;
                bool max = size is <= 0 or > 4000 || rows.Any(r => r[i] is string s && s.Length > 4000);
                return new Col(K.Str, max ? -1 : size);
        }
    }

    // ---------- T-SQL to MariaDB ----------

    /// <summary>T-SQL's INSERT INTO t VALUES (...) without a column list skips the identity column;
    /// MariaDB wants every column, so the list of the other visible columns is put in.</summary>
    async Task<string> InsertColumns(string sql)
    {
        var m = Regex.Match(sql, @"^\s*insert\s+into\s+`?(\w+)`?(?=\s*values\s*\()", RegexOptions.IgnoreCase);
        if (!m.Success) return sql;
        var q = await Command("SELECT GROUP_CONCAT('`', column_name, '`' ORDER BY ordinal_position) FROM information_schema.columns " +
            "WHERE table_schema = DATABASE() AND table_name = @t AND extra NOT LIKE '%auto_increment%' AND extra NOT LIKE '%INVISIBLE%'");
        q.Parameters.AddWithValue("@t", m.Groups[1].Value.ToLowerInvariant());
        return await q.ExecuteScalarAsync() is string columns ? sql.Insert(m.Index + m.Length, $" ({columns})") : sql;
    }

    /// <summary>Rewrites the T-SQL forms the project's statements use, and no more.
    /// String literals are set aside first so nothing inside '...' is touched.</summary>
    public static string Rewrite(string sql)
    {
        const RegexOptions I = RegexOptions.IgnoreCase;
        var literals = new List<string>();
        string s = Regex.Replace(sql, "'(?:[^']|'')*'", m => { literals.Add(m.Value); return $"\x01{literals.Count - 1}\x02"; });
        // N'..' unicode literals are plain literals
        s = Regex.Replace(s, @"\bN(?=\x01)", "", I);
        // [name] quoting -> `name`
        s = Regex.Replace(s, @"\[([^\]\x01]*)\]", "`$1`");
        // dbo. owner prefix
        s = Regex.Replace(s, @"`?\bdbo`?\.", "", I);
        // SET NOCOUNT ON/OFF (and the NO_BROWSETABLE SqlClient adds for KeyInfo readers): no MariaDB form, dropped
        s = Regex.Replace(s, @"\bSET\s+(NOCOUNT|NO_BROWSETABLE)\s+(ON|OFF)\s*;?", "", I);
        // isnull(a,b) -> ifnull(a,b)
        s = Regex.Replace(s, @"\bisnull\s*\(", "ifnull(", I);
        // getdate() -> now()
        s = Regex.Replace(s, @"\bgetdate\s*\(\s*\)", "now()", I);
        // NEWID() -> UUID()
        s = Regex.Replace(s, @"\bnewid\s*\(\s*\)", "uuid()", I);
        // CHARINDEX(a,b) -> LOCATE(a,b), same argument order; an empty a is found nowhere (0), where LOCATE gives 1
        s = Regex.Replace(s, @"\bcharindex\s*\(([^,()]+),([^()]+)\)", "if(char_length($1)=0,0,locate($1,$2))", I);
        // convert(nvarchar(12),d,106) -> DATE_FORMAT(d,'%d %b %Y'), style 106 is "dd mon yyyy"
        s = Regex.Replace(s, @"\bconvert\s*\(\s*n?varchar\s*\(\s*\d+\s*\)\s*,\s*([^,]+?)\s*,\s*106\s*\)", "DATE_FORMAT($1,'%d %b %Y')", I);
        // FROM(table) -> FROM table
        s = Regex.Replace(s, @"\bFROM\s*\(\s*(\w+)\s*\)", "FROM $1", I);
        // MATCH is a reserved word in MariaDB: the tournament's column Match is quoted
        s = Regex.Replace(s, @"(?<![@\w`])\bMatch\b(?!\s*\()", "`Match`", I);
        // TOP n -> LIMIT n at the end of that SELECT
        s = RewriteTop(s);
        return Regex.Replace(s, @"\x01(\d+)\x02", m => literals[int.Parse(m.Groups[1].Value)]);
    }

    /// <summary>SELECT TOP n ... -> SELECT ... LIMIT n, where the SELECT ends at its closing
    /// parenthesis, a ';' or the end. MariaDB refuses LIMIT right inside IN (...), so such a
    /// subquery is wrapped in a derived table.</summary>
    static string RewriteTop(string s)
    {
        var top = new Regex(@"\bSELECT(\s+DISTINCT)?\s+TOP\s*(\(\s*(\d+)\s*\)|(\d+))", RegexOptions.IgnoreCase);
        for (Match m; (m = top.Match(s)).Success;)
        {
            string n = m.Groups[3].Success ? m.Groups[3].Value : m.Groups[4].Value;
            int start = m.Index + m.Length, end = start, depth = 0;
            for (; end < s.Length; end++)
            {
                char c = s[end];
                if (c == '(') depth++;
                else if (c == ')' && depth-- == 0) break;
                else if (c == ';' && depth == 0) break;
            }
            string select = "SELECT" + m.Groups[1].Value + s[start..end].TrimEnd() + " LIMIT " + n;
            if (end < s.Length && s[end] == ')' && Regex.IsMatch(s[..m.Index], @"\bIN\s*\(\s*$", RegexOptions.IgnoreCase))
                select = $"SELECT * FROM ({select}) AS top_{m.Index}";
            s = s[..m.Index] + select + (end < s.Length && s[end] == ';' ? "" : " ") + s[end..];
        }
        return s;
    }
}
