// Stand-in for SQL Server used for running and testing this code base: a TDS 7.4 server on 127.0.0.1 that hands
// each statement to SQLite (Microsoft.Data.Sqlite); the T-SQL is parsed with ScriptDom and rewritten (Engine.cs).
//
// Usage: dotnet SqlServer.dll --port 14330 --schema database/schema.sql [--db file.sqlite]   (prints "listening")
//        bash stubs/SqlServer/run.sh start|stop ; TDS_DUMP=1 logs requests/responses to stderr.
// Clients connect with Encrypt=False (PRELOGIN answers ENCRYPT_NOT_SUP); any login is accepted.
// Covered (tested with Microsoft.Data.SqlClient 5.1.6 and Mono's System.Data.SqlClient): LOGIN7 (ENVCHANGE database/
// language/collation/packet size, LOGINACK), MARS=0, SQL batches with several statements and result sets, RPC
// sp_executesql / sp_prepexec / sp_prepare / sp_execute / sp_unprepare with typed parameters (tinyint..bigint, bit,
// decimal/numeric, money, float/real, (small)datetime/datetime2/date/time, uniqueidentifier, (n)(var)char incl. MAX/PLP,
// text/ntext/image, (var)binary, xml, NULLs), COLMETADATA/ROW, DONE/DONEINPROC/DONEPROC counts, ERROR/INFO tokens
// (number, class, state; RAISERROR(..,16,1) arrives as SqlException Class 16 State 1), ATTENTION, pooled connection
// reset, transactions through TM requests (begin/commit/rollback/save/rollback to savepoint) and T-SQL text, browse-mode
// metadata (TABNAME/COLINFO: base table, key columns, identity, rowversion) for FillSchema/SqlCommandBuilder/KeyInfo,
// FMTONLY/SchemaOnly (SET options inside sp_executesql end with it), @@IDENTITY/SCOPE_IDENTITY().
// All sessions share one SQLite connection; a transaction is a SAVEPOINT, so other sessions read its uncommitted rows
// (the READ UNCOMMITTED the code relies on). A rollback that would also undo another session's later work keeps it
// (a warning is printed). Results: strings always go out as nvarchar, datetimes with millisecond precision.
// Not covered: TLS, SSPI, bulk copy, table-valued or sql_variant parameters, XML methods, table variables, #temp
// scoping, SELECT INTO, MERGE, OUTPUT, cursors, divide-by-zero errors, LIKE [..] classes, UPDATE..FROM with joins;
// an error ends the batch (RAISERROR excepted); HASHBYTES hashes strings as code page 1252 (varchar) bytes.
using System.Net;
using System.Net.Sockets;
using System.Text;

/// <summary>
/// Accepts loopback connections and serves each on a background thread, where a Session reassembles
/// request packets, dispatches them by message type and writes the reply through a TdsWriter. The
/// Session reads typed parameters with TdsReader, and every request that touches the shared Engine
/// holds a lock on it, so statements from all sessions run one at a time. Session ids start at 51
/// and also go out in every packet header.
/// </summary>
static class Program
{
    static int Main(string[] args)
    {
        int port = 14330; string schema = null, db = null;
        for (int i = 0; i < args.Length - 1; i++)
            switch (args[i]) { case "--port": port = int.Parse(args[++i]); break; case "--schema": schema = args[++i]; break; case "--db": db = args[++i]; break; }
        Encoding.RegisterProvider(CodePagesEncodingProvider.Instance);
        var engine = new Engine(db, schema);
        var listener = new TcpListener(IPAddress.Loopback, port);
        listener.Start();
        Console.WriteLine($"listening on 127.0.0.1:{port}");
        int ids = 50;
        while (true)
        {
            var client = listener.AcceptTcpClient();
            var s = new Session(client, engine, Interlocked.Increment(ref ids));
            new Thread(s.Run) { IsBackground = true }.Start();
        }
    }
}

/// <summary>Token stream of a response, cut into packets when sent.</summary>
class TdsWriter
{
    public readonly MemoryStream Ms = new();
    public void B(int v) => Ms.WriteByte((byte)v);
    public void U16(int v) { B(v); B(v >> 8); }
    public void I32(int v) { U16(v); U16(v >> 16); }
    public void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
    public void Bytes(byte[] b) => Ms.Write(b, 0, b.Length);
    public void BVarchar(string s) { s ??= ""; B(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarchar(string s) { s ??= ""; U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

    public void EnvChange(int type, byte[] newV, byte[] oldV)
    {
        B(0xE3); U16(1 + 1 + newV.Length + 1 + oldV.Length); B(type);
        B(newV.Length); Bytes(newV); B(oldV.Length); Bytes(oldV);
    }
    public void EnvChange(int type, string newV, string oldV)
    {
        B(0xE3); U16(1 + 1 + newV.Length * 2 + 1 + oldV.Length * 2); B(type); BVarchar(newV); BVarchar(oldV);
    }
    public void EnvTran(int type, long desc)
    {
        var d = BitConverter.GetBytes(desc);
        if (type == 8) EnvChange(8, d, Array.Empty<byte>()); else EnvChange(type, Array.Empty<byte>(), d);
    }
    public void Message(bool error, int number, int state, int cls, string msg, int line = 1)
    {
        msg ??= ""; const string server = "127.0.0.1";
        B(error ? 0xAA : 0xAB);
        U16(4 + 1 + 1 + 2 + msg.Length * 2 + 1 + server.Length * 2 + 1 + 4);
        I32(number); B(state); B(cls); UsVarchar(msg); BVarchar(server); BVarchar(""); I32(line);
    }
    public void Done(int token, int status, long count, int curCmd = 0xC1) { B(token); U16(status); U16(curCmd); I64(count); }
    public const int DoneMore = 1, DoneError = 2, DoneInXact = 4, DoneCount = 0x10, DoneAttn = 0x20;

    public void ColMetadata(List<Col> cols)
    {
        B(0x81); U16(cols.Count);
        foreach (var c in cols)
        {
            I32(c.Type.Name is "timestamp" or "rowversion" ? 0x50 : 0);
            int flags = (c.Nullable ? 1 : 0) | (c.Identity ? 0x10 : 0) | (c.Expression || c.Identity || c.Type.IsRowVersion ? 0 : 0x08);
            U16(flags);
            TypeInfo(c.Type);
            BVarchar(c.Name);
        }
    }
    void TypeInfo(SqlType t)
    {
        switch (t.Tds)
        {
            case 0x26: case 0x6D: case 0x68: case 0x6E: case 0x6F: case 0x24: B(t.Tds); B(t.FixedLen); break;
            // Decimal TYPE_INFO always declares the 17-byte length, and Value always sends 17
            // bytes, whereas SQL Server uses 5, 9, 13 or 17 bytes depending on the precision.
            case 0x6A: B(0x6A); B(17); B(t.Prec); B(t.Scale); break;
            case 0x28: B(0x28); break;
            // Time and datetime2 columns always go out with scale 7 (a 5-byte time part), whatever
            // scale they were declared with; SQL Server sends the declared scale.
            case 0x29: case 0x2A: B(t.Tds); B(7); break;
            case 0xE7: B(0xE7); U16(t.IsMax ? 0xFFFF : t.Len * 2); Bytes(Collation); break;
            case 0xA5: B(0xA5); U16(t.IsMax ? 0xFFFF : t.Len); break;
            case 0xAD: B(0xAD); U16(8); break;
        }
    }

    public void TabName(List<string> tables)
    {
        var body = new TdsWriter();
        foreach (var t in tables) { body.B(1); body.UsVarchar(t); }
        B(0xA4); U16((int)body.Ms.Length); Bytes(body.Ms.ToArray());
    }
    public void ColInfo(List<Col> cols, List<string> tables)
    {
        var body = new TdsWriter();
        for (int i = 0; i < cols.Count; i++)
        {
            var c = cols[i];
            int tn = c.BaseTable == null ? 0 : tables.IndexOf(c.BaseTable) + 1;
            bool diff = c.BaseColumn != null && c.BaseColumn != c.Name;
            body.B(i + 1); body.B(tn); body.B((c.Expression ? 0x04 : 0) | (c.Key ? 0x08 : 0) | (diff ? 0x20 : 0));
            if (diff) body.BVarchar(c.BaseColumn);
        }
        B(0xA5); U16((int)body.Ms.Length); Bytes(body.Ms.ToArray());
    }

    public void Row(List<Col> cols, object[] row)
    {
        B(0xD1);
        for (int i = 0; i < cols.Count; i++)
        {
            // a column sent as NOT NULL is read by the client in the fixed-length form (no length byte)
            if (!cols[i].Nullable && cols[i].Type.Tds is 0x26 or 0x68 or 0x6D or 0x6E or 0x6F)
            {
                var pos = Ms.Position; Value(cols[i].Type, row[i] is null or DBNull ? 0L : row[i]);
                var bytes = Ms.ToArray()[(int)pos..]; Ms.SetLength(pos); Ms.Write(bytes, 1, bytes.Length - 1);
            }
            else Value(cols[i].Type, row[i]);
        }
    }
    public void Value(SqlType t, object v)
    {
        bool isNull = v == null || v is DBNull;
        switch (t.Tds)
        {
            case 0x26:
                if (isNull) { B(0); break; }
                long l = Conv.ToLong(v); B(t.FixedLen);
                if (t.FixedLen == 1) B((int)l); else if (t.FixedLen == 2) U16((int)l); else if (t.FixedLen == 4) I32((int)l); else I64(l);
                break;
            case 0x68: if (isNull) B(0); else { B(1); B(Conv.ToLong(v) != 0 ? 1 : 0); } break;
            case 0x6D:
                if (isNull) { B(0); break; }
                if (t.FixedLen == 4) { B(4); Bytes(BitConverter.GetBytes((float)Conv.ToDouble(v))); }
                else { B(8); Bytes(BitConverter.GetBytes(Conv.ToDouble(v))); }
                break;
            case 0x6E:
                if (isNull) { B(0); break; }
                long m = (long)Math.Round(Conv.ToDecimal(v) * 10000m); B(8); I32((int)(m >> 32)); I32((int)m);
                break;
            case 0x6A:
                {
                    if (isNull) { B(0); break; }
                    decimal d = Math.Round(Conv.ToDecimal(v), t.Scale);
                    var bi = new System.Numerics.BigInteger(Math.Abs(d) * Pow10(t.Scale));
                    var mag = new byte[16]; var raw = bi.ToByteArray(isUnsigned: true, isBigEndian: false);
                    Array.Copy(raw, mag, Math.Min(16, raw.Length));
                    B(17); B(d < 0 ? 0 : 1); Bytes(mag);
                    break;
                }
            case 0x6F:
                {
                    if (isNull) { B(0); break; }
                    var dt = Conv.ToDate(v); var day0 = new DateTime(1900, 1, 1);
                    int days = (int)(dt.Date - day0).TotalDays;
                    long ticks = (long)Math.Round((dt - dt.Date).TotalMilliseconds * 0.3);
                    if (ticks >= 25920000) { days++; ticks = 0; }
                    B(8); I32(days); I32((int)ticks);
                    break;
                }
            case 0x28:
                {
                    if (isNull) { B(0); break; }
                    int days = (int)(Conv.ToDate(v).Date - DateTime.MinValue).TotalDays; B(3); B(days); U16(days >> 8);
                    break;
                }
            case 0x29: case 0x2A:
                {
                    if (isNull) { B(0); break; }
                    var dt = Conv.ToDate(v); long tt = (dt - dt.Date).Ticks;
                    B(t.Tds == 0x29 ? 5 : 8); B((int)tt); I32((int)(tt >> 8));
                    if (t.Tds == 0x2A) { int days = (int)(dt.Date - DateTime.MinValue).TotalDays; B(days); U16(days >> 8); }
                    break;
                }
            case 0x24: if (isNull) B(0); else { B(16); Bytes(Conv.ToGuid(v).ToByteArray()); } break;
            case 0xE7:
                {
                    byte[] b = isNull ? null : Encoding.Unicode.GetBytes(Conv.ToStr(v));
                    if (t.IsMax) Plp(b);
                    else if (b == null) U16(0xFFFF);
                    else { if (b.Length > t.Len * 2) Array.Resize(ref b, t.Len * 2); U16(b.Length); Bytes(b); }
                    break;
                }
            case 0xA5: case 0xAD:
                {
                    byte[] b = isNull ? null : Conv.ToBytes(v);
                    if (t.IsMax) Plp(b);
                    else if (b == null) U16(0xFFFF);
                    else
                    {
                        if (t.Tds == 0xAD) { var f = new byte[8]; Array.Copy(b, 0, f, Math.Max(0, 8 - b.Length), Math.Min(8, b.Length)); b = f; }
                        else if (b.Length > t.Len) Array.Resize(ref b, t.Len);
                        U16(b.Length); Bytes(b);
                    }
                    break;
                }
            default: throw new InvalidOperationException("type " + t.Name);
        }
    }
    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }
    void Plp(byte[] b)
    {
        if (b == null) { I64(-1); return; }
        I64(b.Length);
        if (b.Length > 0) { I32(b.Length); Bytes(b); }
        I32(0);
    }
}

/// <summary>Reads request payloads (RPC parameters, LOGIN7).</summary>
class TdsReader
{
    readonly byte[] d; public int P;
    public TdsReader(byte[] data, int pos = 0) { d = data; P = pos; }
    public bool Eof => P >= d.Length;
    public int B() => d[P++];
    public int U16() { int v = d[P] | d[P + 1] << 8; P += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(d, P); P += 4; return v; }
    public long I64() { long v = BitConverter.ToInt64(d, P); P += 8; return v; }
    public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(d, P, r, 0, n); P += n; return r; }
    public string BVarchar() => Encoding.Unicode.GetString(Bytes(B() * 2));
    public void SkipAllHeaders() { if (d.Length >= 4) { int len = BitConverter.ToInt32(d, 0); if (len >= 4 && len <= d.Length) P = len; } }

    byte[] Plp()
    {
        long total = I64(); if (total == -1) return null;
        var ms = new MemoryStream();
        for (int n; (n = I32()) != 0;) ms.Write(Bytes(n));
        return ms.ToArray();
    }

    /// <summary>One parameter: TYPE_INFO then its value, as a SqlType and a .NET value.</summary>
    public (SqlType type, object value) TypedValue()
    {
        int tds = B(); var t = new SqlType { Name = "int" }; object v = null;
        Encoding enc = Encoding.Unicode;
        switch (tds)
        {
            case 0x30: v = (long)B(); t.Name = "tinyint"; break;
            case 0x32: v = (long)B(); t.Name = "bit"; break;
            case 0x34: v = (long)(short)U16(); t.Name = "smallint"; break;
            case 0x38: v = (long)I32(); break;
            case 0x7F: v = I64(); t.Name = "bigint"; break;
            case 0x3B: v = (double)BitConverter.ToSingle(Bytes(4)); t.Name = "real"; break;
            case 0x3E: v = BitConverter.ToDouble(Bytes(8)); t.Name = "float"; break;
            case 0x3D: v = DateTimeValue(8); t.Name = "datetime"; break;
            case 0x3A: v = DateTimeValue(4); t.Name = "smalldatetime"; break;
            case 0x3C: v = MoneyValue(8); t.Name = "money"; break;
            case 0x7A: v = MoneyValue(4); t.Name = "smallmoney"; break;
            case 0x26:
                {
                    int max = B(); int len = B(); t.Name = max switch { 1 => "tinyint", 2 => "smallint", 8 => "bigint", _ => "int" };
                    if (len == 1) v = (long)B(); else if (len == 2) v = (long)(short)U16(); else if (len == 4) v = (long)I32(); else if (len == 8) v = I64();
                    break;
                }
            case 0x68: B(); t.Name = "bit"; if (B() == 1) v = (long)B(); break;
            case 0x6D: { B(); int len = B(); t.Name = "float"; if (len == 4) v = (double)BitConverter.ToSingle(Bytes(4)); else if (len == 8) v = BitConverter.ToDouble(Bytes(8)); break; }
            case 0x6E: { B(); int len = B(); t.Name = "money"; if (len > 0) v = MoneyValue(len); break; }
            case 0x6F: { B(); int len = B(); t.Name = "datetime"; if (len > 0) v = DateTimeValue(len); break; }
            case 0x6A: case 0x6C:
                {
                    B(); t.Name = "decimal"; t.Prec = (byte)B(); t.Scale = (byte)B(); int len = B();
                    if (len > 0)
                    {
                        int sign = B(); var mag = Bytes(len - 1);
                        var bi = new System.Numerics.BigInteger(mag, isUnsigned: true, isBigEndian: false);
                        decimal dv = (decimal)bi; for (int i = 0; i < t.Scale; i++) dv /= 10;
                        v = sign == 0 ? -dv : dv;
                    }
                    break;
                }
            case 0x24: { B(); int len = B(); t.Name = "uniqueidentifier"; if (len == 16) v = new Guid(Bytes(16)); break; }
            case 0x28: { int len = B(); t.Name = "date"; if (len == 3) v = DateTime.MinValue.AddDays(B() | U16() << 8); break; }
            case 0x29: case 0x2A: case 0x2B:
                {
                    int scale = B(); int len = B(); t.Name = tds == 0x29 ? "time" : "datetime2";
                    if (len > 0)
                    {
                        int tl = scale <= 2 ? 3 : scale <= 4 ? 4 : 5; var tb = new byte[8]; Array.Copy(Bytes(tl), tb, tl);
                        long ticks = BitConverter.ToInt64(tb); for (int i = scale; i < 7; i++) ticks *= 10;
                        var dt = DateTime.MinValue;
                        if (tds != 0x29) dt = dt.AddDays(B() | U16() << 8);
                        if (tds == 0x2B) U16();
                        v = dt.AddTicks(ticks);
                    }
                    break;
                }
            case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xA5: case 0xAD:
                {
                    int max = U16(); bool chars = tds is 0xA7 or 0xAF or 0xE7 or 0xEF;
                    if (chars) { var coll = Bytes(5); if (tds is 0xA7 or 0xAF) enc = CodePage(coll); }
                    t.Name = tds switch { 0xA7 => "varchar", 0xAF => "char", 0xE7 => "nvarchar", 0xEF => "nchar", 0xA5 => "varbinary", _ => "binary" };
                    t.Len = max == 0xFFFF ? -1 : (tds is 0xE7 or 0xEF ? max / 2 : max);
                    byte[] b;
                    if (max == 0xFFFF) b = Plp();
                    else { int len = U16(); b = len == 0xFFFF ? null : Bytes(len); }
                    if (b != null) v = chars ? enc.GetString(b) : b;
                    break;
                }
            case 0x23: case 0x63: case 0x22:
                {
                    I32(); if (tds != 0x22) { var coll = Bytes(5); if (tds == 0x23) enc = CodePage(coll); }
                    t.Name = tds == 0x23 ? "text" : tds == 0x63 ? "ntext" : "image"; t.Len = -1;
                    int len = I32();
                    if (len != -1) { var b = Bytes(len); v = tds == 0x22 ? b : enc.GetString(b); }
                    break;
                }
            case 0xF1:
                {
                    // The XML schema collection named in the TYPE_INFO is read past and ignored,
                    // so a typed xml parameter is not checked against it as SQL Server would check
                    // it.
                    if (B() == 1) { BVarchar(); BVarchar(); Bytes(U16() * 2); }
                    t.Name = "xml"; t.Len = -1; var b = Plp(); if (b != null) v = Encoding.Unicode.GetString(b).TrimStart('\uFEFF');
                    break;
                }
            default: throw new SqlErr(8016, 16, 1, $"The incoming tabular data stream (TDS) remote procedure call (RPC) protocol stream is incorrect. Type 0x{tds:X2} is not supported.");
        }
        return (t, v);
    }
    static Encoding CodePage(byte[] coll)
    {
        int lcid = coll[0] | coll[1] << 8 | (coll[2] & 0x0F) << 16;
        try { return lcid is 0x0409 or 0x0816 or 0x0416 or 0 ? Encoding.GetEncoding(1252) : Encoding.GetEncoding(new System.Globalization.CultureInfo(lcid).TextInfo.ANSICodePage); }
        catch { return Encoding.GetEncoding(1252); }
    }
    DateTime DateTimeValue(int len)
    {
        if (len == 4) { int days = U16(); int mins = U16(); return new DateTime(1900, 1, 1).AddDays(days).AddMinutes(mins); }
        int d = I32(); uint ticks = (uint)I32();
        return new DateTime(1900, 1, 1).AddDays(d).AddMilliseconds(Math.Round(ticks * 10 / 3.0));
    }
    decimal MoneyValue(int len)
    {
        long raw = len == 4 ? I32() : ((long)I32() << 32) | (uint)I32();
        return raw / 10000m;
    }
}

/// <summary>One client connection: packets, login, requests.</summary>
class Session
{
    readonly TcpClient client; readonly NetworkStream ns; readonly Engine eng;
    public readonly int Id;
    int packetSize = 4096;
    public string Database = "master";
    // session state used by the engine
    public long? Identity; public long RowCount; public int TranCount; public TxEntry Tran; public long TranDesc;
    public bool FmtOnly, NoBrowse, NoCount;
    public readonly Dictionary<int, (string sql, string defs)> Prepared = new();
    static long descriptors;

    public Session(TcpClient c, Engine e, int id) { client = c; ns = c?.GetStream(); eng = e; Id = id; if (c != null) c.NoDelay = true; }
    public long NewDescriptor() => Interlocked.Increment(ref descriptors) + 0x1000;

    public void Run()
    {
        try
        {
            while (true)
            {
                var (type, status, payload) = ReadMessage();
                if (type < 0) break;
                var w = new TdsWriter();
                if ((status & 0x18) != 0) lock (eng) eng.Reset(this, w, (status & 0x10) != 0);
                switch (type)
                {
                    case 0x12: PreLogin(w); break;
                    case 0x10: Login(payload, w); break;
                    case 0x01:
                        {
                            var r = new TdsReader(payload); r.SkipAllHeaders();
                            string sql = Encoding.Unicode.GetString(payload, r.P, payload.Length - r.P);
                            if (Environment.GetEnvironmentVariable("TDS_DUMP") != null) Console.Error.WriteLine(">> SQL " + sql);
                            lock (eng) eng.Batch(this, w, sql, null, false);
                            break;
                        }
                    case 0x03: lock (eng) Rpc(payload, w); break;
                    case 0x0E: lock (eng) TransactionManager(payload, w); break;
                    case 0x06: w.Done(0xFD, TdsWriter.DoneAttn, 0, 0); break;
                    default: w.Message(true, 4002, 1, 20, "The incoming tabular data stream (TDS) protocol stream is incorrect."); w.Done(0xFD, TdsWriter.DoneError, 0, 0); break;
                }
                Send(w);
            }
        }
        catch (IOException) { }
        catch (SocketException) { }
        catch (ObjectDisposedException) { }
        catch (Exception ex) { Console.Error.WriteLine($"session {Id}: {ex}"); }
        finally
        {
            lock (eng) eng.Reset(this, null, false);
            client.Close();
        }
    }

    (int type, int status, byte[] payload) ReadMessage()
    {
        var ms = new MemoryStream(); int type = -1, status0 = 0; var hdr = new byte[8];
        while (true)
        {
            if (!ReadFull(hdr, 8)) return (-1, 0, null);
            int len = hdr[2] << 8 | hdr[3];
            var body = new byte[len - 8];
            if (!ReadFull(body, body.Length)) return (-1, 0, null);
            if (type < 0) { type = hdr[0]; status0 = hdr[1]; }
            ms.Write(body);
            if ((hdr[1] & 1) != 0) return (type, status0, ms.ToArray());
        }
    }
    bool ReadFull(byte[] b, int n)
    {
        for (int got = 0; got < n;) { int k = ns.Read(b, got, n - got); if (k <= 0) return false; got += k; }
        return true;
    }
    void Send(TdsWriter w)
    {
        var data = w.Ms.ToArray(); if (Environment.GetEnvironmentVariable("TDS_DUMP") != null) Console.Error.WriteLine("<< " + Convert.ToHexString(data)); int max = packetSize - 8, pos = 0; byte id = 1;
        var outp = new MemoryStream();
        do
        {
            int n = Math.Min(max, data.Length - pos); bool last = pos + n >= data.Length;
            outp.Write(new byte[] { 0x04, (byte)(last ? 1 : 0), (byte)((n + 8) >> 8), (byte)(n + 8), 0, (byte)Id, id++, 0 });
            outp.Write(data, pos, n); pos += n;
        } while (pos < data.Length);
        var all = outp.ToArray(); ns.Write(all, 0, all.Length);
    }

    void PreLogin(TdsWriter w)
    {
        // VERSION, ENCRYPTION (ENCRYPT_NOT_SUP), INSTOPT, THREADID, MARS, terminator
        var opts = new (int token, byte[] data)[] { (0, new byte[] { 16, 0, 0x10, 0x5A, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }), (3, BitConverter.GetBytes(Id)), (4, new byte[] { 0 }) };
        // The client's PRELOGIN options are never read, so the same reply goes back whatever
        // encryption or MARS setting it asked for; SQL Server answers according to what the client
        // sent.
        int off = opts.Length * 5 + 1;
        foreach (var (token, data) in opts) { w.B(token); w.B(off >> 8); w.B(off); w.B(0); w.B(data.Length); off += data.Length; }
        w.B(0xFF);
        foreach (var (_, data) in opts) w.Bytes(data);
    }

    void Login(byte[] p, TdsWriter w)
    {
        var r = new TdsReader(p);
        r.P = 8; int size = r.I32();
        if (size >= 512 && size <= 32767) packetSize = size;
        // The database named in LOGIN7 is taken as given, with no check that it exists; SQL Server
        // refuses the login with error 4060 when it cannot open that database.
        int dbOff = p[68] | p[69] << 8, dbLen = p[70] | p[71] << 8;
        if (dbLen > 0) Database = Encoding.Unicode.GetString(p, dbOff, dbLen * 2);
        w.EnvChange(1, Database, "master");
        w.Message(false, 5701, 2, 0, $"Changed database context to '{Database}'.");
        w.EnvChange(7, TdsWriter.Collation, Array.Empty<byte>());
        w.EnvChange(2, "us_english", "");
        w.Message(false, 5703, 1, 0, "Changed language setting to us_english.");
        // LOGINACK: interface 1, TDS 7.4, program name, version 16.0.4186
        const string prog = "Microsoft SQL Server";
        // No FEATUREEXTACK token follows, so any feature extension the client requests in LOGIN7
        // (session recovery, for instance) goes unacknowledged, and the client treats it as
        // unsupported.
        w.B(0xAD); w.U16(1 + 4 + 1 + prog.Length * 2 + 4); w.B(1);
        w.Bytes(new byte[] { 0x74, 0, 0, 4 }); w.BVarchar(prog); w.Bytes(new byte[] { 16, 0, 0x10, 0x5A });
        w.EnvChange(4, packetSize.ToString(), "4096");
        w.Done(0xFD, 0, 0, 0);
    }

    void Rpc(byte[] p, TdsWriter w)
    {
        var r = new TdsReader(p); r.SkipAllHeaders();
        while (!r.Eof)
        {
            int nameLen = r.U16(); string proc; int procId = 0;
            if (nameLen == 0xFFFF) { procId = r.U16(); proc = procId switch { 10 => "sp_executesql", 11 => "sp_prepare", 12 => "sp_execute", 13 => "sp_prepexec", 15 => "sp_unprepare", _ => "#" + procId }; }
            else proc = Encoding.Unicode.GetString(r.Bytes(nameLen * 2));
            r.U16(); // option flags
            var pars = new List<(string name, bool output, SqlType type, object value)>();
            while (!r.Eof && r.P < p.Length && p[r.P] != 0x80 && p[r.P] != 0xFF)
            {
                string name = r.BVarchar(); int status = r.B();
                var (t, v) = r.TypedValue();
                pars.Add((name, (status & 1) != 0, t, v));
            }
            if (!r.Eof) r.B(); // batch separator
            bool last = r.Eof;
            if (Environment.GetEnvironmentVariable("TDS_DUMP") != null) Console.Error.WriteLine($">> RPC {proc} " + string.Join(", ", pars.Select(x => x.name + "=" + x.value)));
            RunProc(proc.ToLowerInvariant().Replace("[", "").Replace("]", "").Replace("dbo.", "").Replace("sys.", ""), pars, w, last);
        }
    }

    void RunProc(string proc, List<(string name, bool output, SqlType type, object value)> pars, TdsWriter w, bool last)
    {
        Dictionary<string, (SqlType, object)> Named(int skip)
        {
            var d = new Dictionary<string, (SqlType, object)>(StringComparer.OrdinalIgnoreCase);
            for (int i = skip; i < pars.Count; i++) { var n = pars[i].name; if (!n.StartsWith("@")) n = "@" + n; d[n] = (pars[i].type, pars[i].value); }
            return d;
        }
        int status = 0;
        switch (proc)
        {
            case "sp_executesql":
                eng.Batch(this, w, pars.Count > 0 ? Conv.ToStr(pars[0].value) : "", Named(2), true);
                break;
            case "sp_prepexec": case "sp_prepare":
                {
                    int handle = Prepared.Count + 1; while (Prepared.ContainsKey(handle)) handle++;
                    Prepared[handle] = (Conv.ToStr(pars[2].value), Conv.ToStr(pars[1].value));
                    if (proc == "sp_prepexec") eng.Batch(this, w, Prepared[handle].sql, Named(3), true);
                    ReturnValue(w, pars[0].name, handle);
                    break;
                }
            case "sp_execute":
                {
                    int handle = (int)Conv.ToLong(pars[0].value);
                    if (Prepared.TryGetValue(handle, out var pr)) eng.Batch(this, w, pr.sql, Named(1), true);
                    else { w.Message(true, 8179, 4, 16, $"Could not find prepared statement with handle {handle}."); status = 1; }
                    break;
                }
            case "sp_unprepare": Prepared.Remove((int)Conv.ToLong(pars[0].value)); break;
            default:
                {
                    // a stored procedure called by name: run "EXEC name @p = @p, ..." as a batch
                    var args = string.Join(", ", pars.Select(x => { var n = x.name.StartsWith("@") ? x.name : "@" + x.name; return $"{n} = {n}"; }));
                    eng.Batch(this, w, $"EXEC {proc} {args}", Named(0), true);
                    break;
                }
        }
        w.B(0x79); w.I32(status);
        w.Done(0xFE, (Tran != null ? TdsWriter.DoneInXact : 0) | (last ? 0 : TdsWriter.DoneMore), 0, 0xE0);
    }

    void ReturnValue(TdsWriter w, string name, int value)
    {
        w.B(0xAC); w.U16(0); // ordinal
        w.BVarchar(name); w.B(1); w.I32(0); w.U16(0);
        w.B(0x26); w.B(4); w.B(4); w.I32(value);
    }

    static string TmName(TdsReader r) => r.Eof ? "" : Encoding.Unicode.GetString(r.Bytes(r.B()));
    void TransactionManager(byte[] p, TdsWriter w)
    {
        var r = new TdsReader(p); r.SkipAllHeaders();
        int req = r.U16();
        if (Environment.GetEnvironmentVariable("TDS_DUMP") != null) Console.Error.WriteLine(">> TM " + Convert.ToHexString(p));
        try
        {
            switch (req)
            {
                // The isolation-level byte of the begin request is skipped and never applied; SQL
                // Server switches the session to that level.
                case 5: r.B(); eng.BeginTran(this, w, TmName(r)); break;
                // Only the request type is used here: the name and the fBeginXact flag that follow
                // are not read, so a commit that asks for a new transaction starts none, unlike in
                // SQL Server.
                case 7: eng.CommitTran(this, w, true); break;
                case 8:
                    {
                        // The rollback request's fBeginXact flag is likewise not read, so no new
                        // transaction is begun after the rollback.
                        string name = TmName(r);
                        if (name.Length > 0) eng.RollbackTo(this, name); else eng.RollbackTran(this, w);
                        break;
                    }
                case 9: eng.SaveTran(this, TmName(r)); break;
                // Distributed-transaction requests (types 0 to 4, and promote, 6) end up here and
                // are answered with error 4002 instead of being carried out.
                default: throw new SqlErr(4002, 16, 1, $"Transaction manager request {req} is not supported.");
            }
            w.Done(0xFD, 0, 0, 0);
        }
        catch (SqlErr e) { w.Message(true, e.Number, e.State, e.Class, e.Message); w.Done(0xFD, TdsWriter.DoneError, 0, 0); }
    }
}
