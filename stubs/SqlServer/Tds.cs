// Stand-in for Microsoft SQL Server: its wire protocol (TDS 7.x) as System.Data.SqlClient speaks it -
// pre-login without encryption, login with SQL user/password, SQL batches, RPC (sp_executesql and
// stored procedures), transaction-manager requests, bulk load (SqlBulkCopy), result sets and errors.
using System.Net.Sockets;
using System.Text;

namespace SqlServerStandIn;

/// <summary>A column of a result set as the engine hands it to the protocol layer.</summary>
public class Col
{
    public string Name = "";
    public string DeclType;          // declared SQL type, e.g. "nvarchar(50)", "int", "datetime"; null = unknown
    public bool Nullable = true, IsKey, IsIdentity, Hidden;
    public string BaseTable, BaseColumn;
}

/// <summary>Where the engine sends results; the TDS connection implements it.</summary>
public interface IOutput
{
    void Result(List<Col> cols, List<object[]> rows, bool browse);
    void Done(long? count, ushort curCmd);
    void Database(string newDb, string oldDb);
}

public class SqlError : Exception
{
    public int Number, Class;
    public SqlError(int number, string msg, int cls = 16) : base(msg) { Number = number; Class = cls; }
}

/// <summary>Growable little-endian buffer for tokens.</summary>
class Buf
{
    public MemoryStream Ms = new MemoryStream();
    public void B(int v) => Ms.WriteByte((byte)v);
    public void U16(int v) { B(v); B(v >> 8); }
    public void I32(int v) { U16(v); U16(v >> 16); }
    public void I64(long v) { I32((int)v); I32((int)(v >> 32)); }
    public void Bytes(byte[] b) => Ms.Write(b, 0, b.Length);
    public void BVarChar(string s) { s ??= ""; B(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public void UsVarChar(string s) { s ??= ""; U16(s.Length); Bytes(Encoding.Unicode.GetBytes(s)); }
    public byte[] ToArray() => Ms.ToArray();
    public long Len => Ms.Length;
}

/// <summary>Little-endian reader over a request payload.</summary>
class Rd
{
    public byte[] D; public int P;
    public Rd(byte[] d, int p = 0) { D = d; P = p; }
    public bool End => P >= D.Length;
    public byte B() => D[P++];
    public int U16() { int v = D[P] | D[P + 1] << 8; P += 2; return v; }
    public int I32() { int v = BitConverter.ToInt32(D, P); P += 4; return v; }
    public long I64() { long v = BitConverter.ToInt64(D, P); P += 8; return v; }
    public byte[] Bytes(int n) { var r = new byte[n]; Array.Copy(D, P, r, 0, n); P += n; return r; }
    public string Uni(int chars) { var s = Encoding.Unicode.GetString(D, P, chars * 2); P += chars * 2; return s; }
    public string BVarChar() => Uni(B());
    public string UsVarChar() => Uni(U16());
}

/// <summary>TYPE_INFO of a parameter or bulk column sent by the client.</summary>
class TypeInfo
{
    public byte Type; public int Len, Prec, Scale; public bool Plp; public int Lcid = 0x0409;
    public string SqlName()
    {
        switch (Type)
        {
            case 0x26: return Len == 8 ? "bigint" : Len == 2 ? "smallint" : Len == 1 ? "tinyint" : "int";
            case 0x30: return "tinyint"; case 0x34: return "smallint"; case 0x38: return "int"; case 0x7F: return "bigint";
            case 0x32: case 0x68: return "bit";
            case 0x3B: return "real"; case 0x3E: return "float"; case 0x6D: return Len == 4 ? "real" : "float";
            case 0x6A: case 0x6C: return $"decimal({Prec},{Scale})";
            case 0x3C: case 0x7A: case 0x6E: return "money";
            case 0x3A: case 0x3D: case 0x6F: case 0x2A: case 0x2B: return "datetime";
            case 0x28: return "date"; case 0x29: return "time";
            case 0x24: return "uniqueidentifier";
            case 0xE7: case 0xEF: case 0x63: return Plp || Type == 0x63 ? "nvarchar(max)" : $"nvarchar({Len / 2})";
            case 0xA7: case 0xAF: case 0x23: case 0x27: case 0x2F: return Plp || Type == 0x23 ? "varchar(max)" : $"varchar({Len})";
            case 0xA5: case 0xAD: case 0x22: case 0x25: case 0x2D: return Plp || Type == 0x22 ? "varbinary(max)" : $"varbinary({Len})";
            default: return "sql_variant";
        }
    }
}

/// <summary>One client connection: reads TDS messages, hands them to a Session, writes the replies.</summary>
class TdsConnection : IOutput
{
    readonly Socket sock; readonly NetworkStream ns; readonly Server server;
    Session session; int packetSize = 4096; byte[] tdsVersion = { 0x74, 0, 0, 4 };
    Buf outBuf = new Buf(); byte[] pendingDone; bool inProc; long tranId;
    volatile bool busy, attention;
    static readonly byte[] Collation = { 0x09, 0x04, 0xD0, 0x00, 0x34 };

    public TdsConnection(Socket s, Server srv) { sock = s; ns = new NetworkStream(s, true); server = srv; }

    bool ReadExact(byte[] b, int n)
    {
        int o = 0;
        while (o < n) { int r = ns.Read(b, o, n - o); if (r <= 0) return false; o += r; }
        return true;
    }

    (byte type, byte status, byte[] data) ReadMessage()
    {
        var ms = new MemoryStream(); byte type = 0, status0 = 0; bool first = true;
        var h = new byte[8];
        while (true)
        {
            if (!ReadExact(h, 8)) return (0, 0, null);
            int len = h[2] << 8 | h[3];
            var d = new byte[len - 8];
            if (!ReadExact(d, d.Length)) return (0, 0, null);
            if (first) { type = h[0]; status0 = h[1]; first = false; }
            ms.Write(d, 0, d.Length);
            if ((h[1] & 1) != 0) break;
        }
        return (type, status0, ms.ToArray());
    }

    void Send(byte[] data, byte type = 4)
    {
        int max = packetSize - 8, off = 0; byte id = 1;
        do
        {
            int n = Math.Min(max, data.Length - off);
            var p = new byte[n + 8];
            p[0] = type; p[1] = (byte)(off + n >= data.Length ? 1 : 0);
            p[2] = (byte)((n + 8) >> 8); p[3] = (byte)(n + 8); p[6] = id++;
            Array.Copy(data, off, p, 8, n);
            ns.Write(p, 0, p.Length);
            off += n;
        } while (off < data.Length);
    }

    public void Run()
    {
        try
        {
            var (t, _, d) = ReadMessage();
            if (d == null) return;
            if (t == 0x12) { Send(PreLoginReply()); (t, _, d) = ReadMessage(); if (d == null) return; }
            if (t != 0x10) return;
            if (!Login(d)) return;
            // a reader thread takes requests off the socket so that an attention (cancel) can stop a running one
            var inbox = new System.Collections.Concurrent.BlockingCollection<(byte, byte, byte[])>();
            new Thread(() =>
            {
                try
                {
                    while (true)
                    {
                        var m = ReadMessage();
                        if (m.data == null) break;
                        if (m.type == 0x06 && busy) { attention = true; session.Interrupt(); continue; }
                        inbox.Add(m);
                    }
                }
                catch (Exception) { }
                session.Interrupt(); // client gone: stop whatever still runs for it
                inbox.CompleteAdding();
            }) { IsBackground = true }.Start();
            foreach (var (type, status, data) in inbox.GetConsumingEnumerable())
            {
                if ((status & 0x08) != 0 || (status & 0x10) != 0) ResetSession();
                outBuf = new Buf(); pendingDone = null; inProc = false;
                if (type == 0x06) { WriteDone(0x20, 0, 0, 0xFD); Send(outBuf.ToArray()); continue; }
                busy = true; session.Cancelled = false;
                try
                {
                    lock (session.Host())
                        switch (type)
                        {
                            case 0x01: Batch(data); break;
                            case 0x03: Rpc(data); break;
                            case 0x0E: TransMgr(data); break;
                            case 0x07: session.BulkLoad(data, this); break;
                            default: throw new SqlError(50000, $"Unsupported TDS message type {type}.");
                        }
                }
                catch (Exception e) when (attention) { if (server.Log) Console.Error.WriteLine("[attention] " + e.Message); }
                catch (SqlError e) { WriteError(e.Number, e.Class, e.Message); FlushDone(true, 0x02); }
                catch (Exception e) { WriteError(50000, 16, e.Message); FlushDone(true, 0x02); }
                busy = false;
                inProc = false;
                FlushDone(true, 0);
                if (attention) { attention = false; WriteDone(0x20, 0, 0, 0xFD); }
                Send(outBuf.ToArray());
            }
        }
        catch (IOException) { }
        catch (SocketException) { }
        catch (Exception e) { Console.Error.WriteLine("connection error: " + e); }
        finally { session?.Dispose(); try { sock.Close(); } catch { } }
    }

    byte[] PreLoginReply()
    {
        // options: VERSION(6) ENCRYPTION(1)=NOT_SUP INSTOPT(1) THREADID(0) MARS(1)
        var opts = new (byte tok, byte[] val)[] {
            (0, new byte[] { 13, 0, 0x07, 0xD0, 0, 0 }), (1, new byte[] { 2 }), (2, new byte[] { 0 }),
            (3, new byte[0]), (4, new byte[] { 0 }) };
        var b = new Buf(); int off = opts.Length * 5 + 1;
        foreach (var (tok, val) in opts) { b.B(tok); b.B(off >> 8); b.B(off); b.B(val.Length >> 8); b.B(val.Length); off += val.Length; }
        b.B(0xFF);
        foreach (var (_, val) in opts) b.Bytes(val);
        return b.ToArray();
    }

    bool Login(byte[] d)
    {
        var r = new Rd(d);
        tdsVersion = new[] { d[7], d[6], d[5], d[4] };
        // A client that asks for a TDS version below 7.2 is still answered with 7.2 in LOGINACK,
        // and the batch, RPC and done-token code then uses the 7.2 layout. SQL Server instead
        // acknowledges the lower of its own version and the client's, and speaks that older
        // layout.
        if (tdsVersion[0] < 0x72) tdsVersion = new byte[] { 0x72, 0x09, 0x00, 0x02 };
        int ps = BitConverter.ToInt32(d, 8); if (ps >= 512 && ps <= 32767) packetSize = ps;
        string Field(int at) { int o = d[at] | d[at + 1] << 8, l = d[at + 2] | d[at + 3] << 8; return Encoding.Unicode.GetString(d, o, l * 2); }
        string user = Field(40), app = Field(48), db = Field(68);
        int po = d[44] | d[45] << 8, pl = d[46] | d[47] << 8;
        var pw = new byte[pl * 2];
        for (int i = 0; i < pw.Length; i++) { int x = d[po + i] ^ 0xA5; pw[i] = (byte)((x << 4 | x >> 4) & 0xFF); }
        string password = Encoding.Unicode.GetString(pw);
        outBuf = new Buf();
        // When the integrated-security flag is set and no user name is given, this stub rejects
        // the login at once with error 18452. SQL Server instead starts an SSPI exchange for
        // Windows authentication.
        if ((d[25] & 0x80) != 0 && user.Length == 0)
        {
            WriteError(18452, 14, "Login failed. The login is from an untrusted domain and cannot be used with Integrated authentication.");
            WriteDone(0x02, 0, 0, 0xFD); Send(outBuf.ToArray()); return false;
        }
        if (!string.Equals(user, server.User, StringComparison.OrdinalIgnoreCase) || password != server.Password)
        {
            WriteError(18456, 14, $"Login failed for user '{user}'.");
            WriteDone(0x02, 0, 0, 0xFD); Send(outBuf.ToArray()); return false;
        }
        if (string.IsNullOrEmpty(db)) db = "master";
        session = new Session(server, db);
        Env(1, db, "master");
        WriteInfo(5701, $"Changed database context to '{db}'.");
        var ce = new Buf(); ce.B(7); ce.B(5); ce.Bytes(Collation); ce.B(0);
        outBuf.B(0xE3); outBuf.U16((int)ce.Len); outBuf.Bytes(ce.ToArray());
        Env(2, "us_english", "");
        Env(4, packetSize.ToString(), packetSize.ToString());
        var la = new Buf(); la.B(1); la.Bytes(tdsVersion); la.BVarChar("Microsoft SQL Server"); la.Bytes(new byte[] { 13, 0, 0x07, 0xD0 });
        outBuf.B(0xAD); outBuf.U16((int)la.Len); outBuf.Bytes(la.ToArray());
        WriteDone(0, 0, 0, 0xFD);
        Send(outBuf.ToArray());
        return true;
    }

    void ResetSession()
    {
        var old = session.Catalog;
        session.Reset();
        if (!string.Equals(old, session.Catalog, StringComparison.OrdinalIgnoreCase)) pendingEnvDb = (session.Catalog, old);
    }
    (string, string)? pendingEnvDb;

    void Env(int type, string nv, string ov)
    {
        var b = new Buf(); b.B(type); b.BVarChar(nv); b.BVarChar(ov);
        outBuf.B(0xE3); outBuf.U16((int)b.Len); outBuf.Bytes(b.ToArray());
    }

    void EnvTran(int type, long id)
    {
        var b = new Buf(); b.B(type);
        if (type == 8) { b.B(8); b.I64(id); b.B(0); } else { b.B(0); b.B(8); b.I64(id); }
        outBuf.B(0xE3); outBuf.U16((int)b.Len); outBuf.Bytes(b.ToArray());
    }

    static int SkipAllHeaders(byte[] d) => BitConverter.ToInt32(d, 0);

    void StartReply()
    {
        if (pendingEnvDb is (string n, string o)) { Env(1, n, o); pendingEnvDb = null; }
    }

    void Batch(byte[] d)
    {
        StartReply();
        int p = tdsVersion[0] >= 0x72 ? SkipAllHeaders(d) : 0;
        string sql = Encoding.Unicode.GetString(d, p, d.Length - p);
        if (server.Log) Console.Error.WriteLine("[batch] " + sql);
        session.RunBatch(sql, null, this);
    }

    void TransMgr(byte[] d)
    {
        StartReply();
        var r = new Rd(d, SkipAllHeaders(d));
        int req = r.U16();
        if (server.Log) Console.Error.WriteLine("[tm] " + req);
        switch (req)
        {
            case 5: session.BeginTran(); tranId = ++server.TranCounter; EnvTran(8, tranId); break;
            case 7:
                session.CommitTran(true); EnvTran(9, tranId);
                if (!r.End) { r.BVarChar(); if (!r.End && (r.B() & 1) != 0) { session.BeginTran(); tranId = ++server.TranCounter; EnvTran(8, tranId); } }
                break;
            case 8:
                session.RollbackTran(); EnvTran(10, tranId);
                // The name read here is skipped, so a rollback always undoes the whole
                // transaction. SQL Server rolls back only to the savepoint when a savepoint name
                // is given.
                if (!r.End) { r.BVarChar(); if (!r.End && (r.B() & 1) != 0) { session.BeginTran(); tranId = ++server.TranCounter; EnvTran(8, tranId); } }
                break;
            case 9: break; // save point: nothing to keep
            default: throw new SqlError(50000, $"Unsupported transaction request {req}.");
        }
        WriteDone(0, 0, 0, 0xFD);
    }

    void Rpc(byte[] d)
    {
        StartReply();
        var r = new Rd(d, tdsVersion[0] >= 0x72 ? SkipAllHeaders(d) : 0);
        while (!r.End)
        {
            string proc; int nl = r.U16();
            // Only procedure id 10 is mapped to a system procedure; every other fixed id gets a
            // placeholder name. SQL Server maps each of its fixed ids to a system procedure, such
            // as those for prepared statements and cursors.
            if (nl == 0xFFFF) { int id = r.U16(); proc = id == 10 ? "sp_executesql" : "#proc" + id; }
            else proc = r.Uni(nl);
            r.U16();
            var pars = new List<(string name, object val, string type, bool output)>();
            while (!r.End && r.D[r.P] != 0x80 && r.D[r.P] != 0xFF && r.D[r.P] != 0xFE)
            {
                string name = r.BVarChar(); byte st = r.B();
                var ti = ReadTypeInfo(r, false);
                object v = ReadValue(r, ti, false);
                pars.Add((name, v, ti.SqlName(), (st & 1) != 0));
            }
            if (server.Log) Console.Error.WriteLine($"[rpc] {proc} " + string.Join(", ", pars.Select(x => $"{x.name}={Show(x.val)}")));
            inProc = true;
            try
            {
                var outs = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
                int ret = session.RunRpc(proc, pars, this, outs);
                FlushDone(false, 0); WriteRetStatus(ret);
                for (int k = 0; k < pars.Count; k++)
                    if (pars[k].output && outs.TryGetValue(pars[k].name, out var ov)) WriteReturnValue(k, pars[k].name, pars[k].type, ov);
                WriteDone(0, 0, 0, 0xFE, more: !r.End);
            }
            finally { inProc = false; }
            if (!r.End) r.B();
        }
    }

    static string Show(object v) => v == null ? "NULL" : v is byte[] b ? $"<{b.Length} bytes>" : v.ToString() is var t && t.Length > 200 ? t.Substring(0, 200) + "..." : v.ToString();

    // ---- reading TYPE_INFO and values (RPC parameters, bulk rows) ----

    public static TypeInfo ReadTypeInfo(Rd r, bool colMeta)
    {
        var t = new TypeInfo { Type = r.B() };
        switch (t.Type)
        {
            case 0x1F: t.Len = 0; break;
            case 0x30: case 0x32: t.Len = 1; break;
            case 0x34: t.Len = 2; break;
            case 0x38: case 0x3A: case 0x3B: case 0x7A: t.Len = 4; break;
            case 0x3C: case 0x3D: case 0x3E: case 0x7F: t.Len = 8; break;
            case 0x24: case 0x26: case 0x68: case 0x6D: case 0x6E: case 0x6F: case 0x25: case 0x2D: t.Len = r.B(); break;
            case 0x27: case 0x2F: t.Len = r.B(); break;
            case 0x6A: case 0x6C: t.Len = r.B(); t.Prec = r.B(); t.Scale = r.B(); break;
            case 0x28: break;
            case 0x29: case 0x2A: case 0x2B: t.Scale = r.B(); break;
            case 0xA5: case 0xAD: t.Len = r.U16(); t.Plp = t.Len == 0xFFFF; break;
            case 0xA7: case 0xAF: case 0xE7: case 0xEF:
                t.Len = r.U16(); t.Plp = t.Len == 0xFFFF; var c = r.Bytes(5); t.Lcid = c[0] | c[1] << 8 | (c[2] & 0x0F) << 16; break;
            case 0x22: case 0x23: case 0x63:
                t.Len = r.I32();
                if (t.Type != 0x22) r.Bytes(5);
                if (colMeta) { int parts = r.B(); for (int i = 0; i < parts; i++) r.UsVarChar(); }
                break;
            case 0xF1:
                t.Plp = true; if (r.B() != 0) { r.BVarChar(); r.BVarChar(); r.UsVarChar(); }
                break;
            // A type with no case above, such as a table-valued or user-defined-type parameter, is
            // rejected with error 50000. SQL Server accepts table-valued parameters.
            default: throw new SqlError(50000, $"Unsupported parameter type 0x{t.Type:X2}.");
        }
        return t;
    }

    static byte[] ReadPlp(Rd r)
    {
        long total = r.I64();
        if (total == -1) return null;
        var ms = new MemoryStream();
        while (true) { int n = r.I32(); if (n == 0) break; ms.Write(r.D, r.P, n); r.P += n; }
        return ms.ToArray();
    }

    public static object ReadValue(Rd r, TypeInfo t, bool bulkRow)
    {
        byte[] raw; int len;
        switch (t.Type)
        {
            case 0x1F: return null;
            case 0x30: case 0x32: case 0x34: case 0x38: case 0x3A: case 0x3B: case 0x7A: case 0x3C: case 0x3D: case 0x3E: case 0x7F:
                raw = r.Bytes(t.Len); break;
            case 0x28: len = r.B(); if (len == 0) return null; raw = r.Bytes(len); break;
            case 0xA5: case 0xAD: case 0xA7: case 0xAF: case 0xE7: case 0xEF: case 0xF1:
                if (t.Plp) { raw = ReadPlp(r); if (raw == null) return null; }
                else { len = r.U16(); if (len == 0xFFFF) return null; raw = r.Bytes(len); }
                break;
            case 0x22: case 0x23: case 0x63:
                if (bulkRow) { int tp = r.B(); if (tp == 0) return null; r.Bytes(tp + 8); }
                len = r.I32(); if (len == -1) return null; raw = r.Bytes(len); break;
            default: len = r.B(); if (len == 0) return null; raw = r.Bytes(len); break;
        }
        return Decode(t, raw);
    }

    static object Decode(TypeInfo t, byte[] b)
    {
        switch (t.Type)
        {
            case 0x30: return (long)b[0];
            case 0x32: case 0x68: return b[0] != 0;
            case 0x34: case 0x38: case 0x7F: case 0x26:
                return b.Length switch { 1 => (long)b[0], 2 => (long)BitConverter.ToInt16(b, 0), 4 => (long)BitConverter.ToInt32(b, 0), _ => BitConverter.ToInt64(b, 0) };
            case 0x3B: return (double)BitConverter.ToSingle(b, 0);
            case 0x3E: return BitConverter.ToDouble(b, 0);
            case 0x6D: return b.Length == 4 ? BitConverter.ToSingle(b, 0) : BitConverter.ToDouble(b, 0);
            case 0x3C: case 0x7A: case 0x6E:
                if (b.Length == 4) return BitConverter.ToInt32(b, 0) / 10000m;
                return ((long)BitConverter.ToInt32(b, 0) << 32 | BitConverter.ToUInt32(b, 4)) / 10000m;
            case 0x3A: case 0x3D: case 0x6F:
                if (b.Length == 4) return new DateTime(1900, 1, 1).AddDays(BitConverter.ToUInt16(b, 0)).AddMinutes(BitConverter.ToUInt16(b, 2));
                return new DateTime(1900, 1, 1).AddDays(BitConverter.ToInt32(b, 0)).AddMilliseconds(Math.Round(BitConverter.ToUInt32(b, 4) * 10 / 3.0));
            case 0x6A: case 0x6C:
            {
                var mag = new System.Numerics.BigInteger(b.AsSpan(1), isUnsigned: true);
                decimal v = (decimal)mag;
                for (int i = 0; i < t.Scale; i++) v /= 10;
                return b[0] == 1 ? v : -v;
            }
            case 0x24: return new Guid(b);
            case 0x28: return new DateTime(1, 1, 1).AddDays(b[0] | b[1] << 8 | b[2] << 16);
            case 0x29: case 0x2A: case 0x2B:
            {
                int tl = t.Scale <= 2 ? 3 : t.Scale <= 4 ? 4 : 5;
                long ticks = 0; for (int i = tl - 1; i >= 0; i--) ticks = ticks << 8 | b[i];
                for (int i = t.Scale; i < 7; i++) ticks *= 10;
                if (t.Type == 0x29) return new DateTime(1900, 1, 1).AddTicks(ticks);
                var dt = new DateTime(1, 1, 1).AddDays(b[tl] | b[tl + 1] << 8 | b[tl + 2] << 16).AddTicks(ticks);
                if (t.Type == 0x2B) dt = dt.AddMinutes(BitConverter.ToInt16(b, tl + 3));
                return dt;
            }
            case 0xE7: case 0xEF: case 0x63: case 0xF1: return Encoding.Unicode.GetString(b);
            // Single-byte text is always decoded as Latin-1, and the Lcid read with its collation
            // is ignored. SQL Server uses the code page of the collation that was sent.
            case 0xA7: case 0xAF: case 0x23: case 0x27: case 0x2F: return Encoding.Latin1.GetString(b);
            default: return b;
        }
    }

    // ---- writing tokens ----

    void FlushDone(bool final, int extraStatus)
    {
        if (pendingDone != null)
        {
            var pd = pendingDone; pendingDone = null;
            int st = pd[1] | pd[2] << 8;
            if (!final || inProc) st |= 1;
            st |= extraStatus;
            pd[1] = (byte)st; pd[2] = (byte)(st >> 8);
            outBuf.Bytes(pd);
        }
        else if (final && !inProc) WriteDone(extraStatus, 0, 0, 0xFD);
    }

    void WriteDone(int status, ushort curCmd, long count, byte token, bool more = false)
    {
        if (more) status |= 1;
        outBuf.B(token); outBuf.U16(status); outBuf.U16(curCmd);
        if (tdsVersion[0] >= 0x72) outBuf.I64(count); else outBuf.I32((int)count);
    }

    void WriteRetStatus(int v) { outBuf.B(0x79); outBuf.I32(v); }

    void WriteReturnValue(int ordinal, string name, string type, object v)
    {
        var rows = new List<object[]> { new[] { v is DateTime || v is bool || v is Guid || v is decimal ? Session.Bind(v) : v } };
        var t = Choose(new Col { DeclType = type }, rows, 0);
        var b = outBuf;
        b.B(0xAC); b.U16(ordinal); b.BVarChar(name); b.B(1); b.I32(0); b.U16(1); b.B(t.T);
        switch (t.T)
        {
            case 0x6A: b.B(t.Len); b.B(t.Prec); b.B(t.Scale); break;
            case 0xE7: b.U16(t.Len); b.Bytes(Collation); break;
            case 0xA5: b.U16(t.Len); break;
            default: b.B(t.Len); break;
        }
        WriteValue(b, t, rows[0][0]);
    }

    void WriteError(int number, int cls, string msg)
    {
        if (pendingDone != null) FlushDone(false, 0);
        // The server name is a fixed string, the procedure name is empty and the line number is
        // always 1. SQL Server reports its instance name, the procedure name and the line within
        // the batch where the error arose.
        var b = new Buf(); b.I32(number); b.B(1); b.B(cls); b.UsVarChar(msg); b.BVarChar("SQLSTANDIN"); b.BVarChar(""); b.I32(1);
        outBuf.B(0xAA); outBuf.U16((int)b.Len); outBuf.Bytes(b.ToArray());
        if (server.Log) Console.Error.WriteLine($"[error {number}] {msg}");
    }

    void WriteInfo(int number, string msg)
    {
        var b = new Buf(); b.I32(number); b.B(1); b.B(0); b.UsVarChar(msg); b.BVarChar("SQLSTANDIN"); b.BVarChar(""); b.I32(1);
        outBuf.B(0xAB); outBuf.U16((int)b.Len); outBuf.Bytes(b.ToArray());
    }

    public void Done(long? count, ushort curCmd)
    {
        FlushDone(false, 0);
        var b = new Buf(); b.B(inProc ? 0xFF : 0xFD); b.U16(count.HasValue ? 0x10 : 0); b.U16(curCmd);
        if (tdsVersion[0] >= 0x72) b.I64(count ?? 0); else b.I32((int)(count ?? 0));
        pendingDone = b.ToArray();
    }

    public void Database(string newDb, string oldDb) { FlushDone(false, 0); Env(1, newDb, oldDb); }

    /// <summary>TDS type chosen for a column: from its declared type, else from the values it holds.</summary>
    class OutType { public byte T; public int Len, Prec, Scale; public bool Plp; public string Kind; }

    static OutType Choose(Col c, List<object[]> rows, int i)
    {
        string dt = c.DeclType?.Trim().ToLowerInvariant() ?? "";
        string baseName = dt; int n1 = -1, n2 = -1;
        int par = dt.IndexOf('(');
        if (par >= 0)
        {
            baseName = dt.Substring(0, par).Trim();
            var inner = dt.Substring(par + 1).TrimEnd(')', ' ').Split(',');
            if (inner[0].Trim() == "max") n1 = -1; else if (int.TryParse(inner[0].Trim(), out var a)) n1 = a;
            if (inner.Length > 1 && int.TryParse(inner[1].Trim(), out var b2)) n2 = b2;
            if (inner[0].Trim() == "max" || n1 < 0) n1 = -2;
        }
        switch (baseName)
        {
            case "int": case "integer": case "mediumint": return new OutType { T = 0x26, Len = 4, Kind = "int" };
            case "smallint": return new OutType { T = 0x26, Len = 2, Kind = "int" };
            case "tinyint": return new OutType { T = 0x26, Len = 1, Kind = "int" };
            case "bigint": return new OutType { T = 0x26, Len = 8, Kind = "int" };
            case "bit": case "boolean": return new OutType { T = 0x68, Len = 1, Kind = "bit" };
            case "float": case "double": return new OutType { T = 0x6D, Len = 8, Kind = "float" };
            case "real": return new OutType { T = 0x6D, Len = 4, Kind = "float" };
            case "decimal": case "numeric": case "dec":
                return new OutType { T = 0x6A, Len = 17, Prec = n1 > 0 ? Math.Min(n1, 38) : 18, Scale = n2 > 0 ? n2 : 0, Kind = "dec" };
            case "money": case "smallmoney": return new OutType { T = 0x6E, Len = 8, Kind = "money" };
            case "datetime": case "smalldatetime": case "date": case "datetime2": case "time": case "datetimeoffset":
                // Every date and time type goes out as an 8-byte DATETIMN. SQL Server sends date,
                // time, datetime2 and datetimeoffset columns as their own TDS types, with their
                // own precision and range.
                return new OutType { T = 0x6F, Len = 8, Kind = "date" };
            case "uniqueidentifier": return new OutType { T = 0x24, Len = 16, Kind = "guid" };
            case "varbinary": case "binary": case "image": case "blob": case "timestamp": case "rowversion":
            {
                int mx = baseName == "image" || n1 == -2 ? -1 : n1 > 0 ? n1 : 8000;
                if (mx > 0) foreach (var row in rows) if (row[i] is byte[] bb && bb.Length > mx) mx = bb.Length > 8000 ? -1 : bb.Length;
                return mx < 0 ? new OutType { T = 0xA5, Len = 0xFFFF, Plp = true, Kind = "bin" } : new OutType { T = 0xA5, Len = mx, Kind = "bin" };
            }
            case "char": case "nchar": case "varchar": case "nvarchar": case "text": case "ntext": case "sysname": case "xml": case "clob":
            {
                int mx = baseName.EndsWith("text") || baseName == "xml" || n1 == -2 ? -1 : n1 > 0 ? n1 : baseName == "sysname" ? 128 : 4000;
                if (mx > 0) foreach (var row in rows) if (row[i] != null) { int l = ToText(row[i]).Length; if (l > mx) mx = l > 4000 ? -1 : l; if (mx < 0) break; }
                // Every character type, including char, varchar, text and xml, goes out as
                // nvarchar with one fixed collation. SQL Server sends single-byte types as varchar
                // or char with the column's own collation, and sends xml as its own type.
                return mx < 0 ? new OutType { T = 0xE7, Len = 0xFFFF, Plp = true, Kind = "str" } : new OutType { T = 0xE7, Len = mx * 2, Kind = "str" };
            }
        }
        if (dt.Contains("int")) return new OutType { T = 0x26, Len = 8, Kind = "int" };
        if (dt.Contains("char") || dt.Contains("text")) return Choose(new Col { DeclType = "nvarchar" }, rows, i);
        // no usable declared type: look at the values
        bool anyInt = false, anyReal = false, anyText = false, anyBlob = false, big = false;
        foreach (var row in rows)
        {
            var v = row[i];
            if (v is long l) { anyInt = true; if (l > int.MaxValue || l < int.MinValue) big = true; }
            else if (v is double) anyReal = true;
            else if (v is string) anyText = true;
            else if (v is byte[]) anyBlob = true;
        }
        if (anyBlob && !anyText) return Choose(new Col { DeclType = "varbinary" }, rows, i);
        if (anyText && !anyInt && !anyReal && !anyBlob && rows.All(r => r[i] == null || DateLike.IsMatch((string)r[i])))
            return new OutType { T = 0x6F, Len = 8, Kind = "date" };
        if (anyText) return Choose(new Col { DeclType = "nvarchar" }, rows, i);
        if (anyReal) return new OutType { T = 0x6D, Len = 8, Kind = "float" };
        if (anyInt) return new OutType { T = 0x26, Len = big ? 8 : 4, Kind = "int" };
        if (baseName == "" && dt == "") return new OutType { T = 0x26, Len = 4, Kind = "int" };
        return Choose(new Col { DeclType = "nvarchar" }, rows, i);
    }

    static readonly System.Text.RegularExpressions.Regex DateLike = new(@"^\d{4}-\d{2}-\d{2} \d{2}:\d{2}:\d{2}(\.\d{1,3})?$");

    static string ToText(object v) => v switch
    {
        null => null, string s => s, byte[] b => Convert.ToHexString(b),
        double d => d.ToString("R", System.Globalization.CultureInfo.InvariantCulture),
        _ => Convert.ToString(v, System.Globalization.CultureInfo.InvariantCulture)
    };

    public void Result(List<Col> cols, List<object[]> rows, bool browse)
    {
        FlushDone(false, 0);
        long start = outBuf.Len; // a value that can't be sent drops the whole result set, so the error after it stays readable
        try { ResultTokens(cols, rows, browse); } catch (SqlError) { outBuf.Ms.SetLength(start); throw; }
    }

    void ResultTokens(List<Col> cols, List<object[]> rows, bool browse)
    {
        var types = new OutType[cols.Count];
        for (int i = 0; i < cols.Count; i++) types[i] = Choose(cols[i], rows, i);
        var b = outBuf;
        b.B(0x81); b.U16(cols.Count);
        for (int i = 0; i < cols.Count; i++)
        {
            var c = cols[i]; var t = types[i];
            b.I32(0);
            int flags = 1 | (c.IsIdentity ? 0x10 : 0) | (c.BaseColumn != null && !c.IsIdentity ? 0x08 : 0) | (c.Hidden ? 0x2000 : 0) | (c.IsKey ? 0x4000 : 0);
            b.U16(flags);
            b.B(t.T);
            switch (t.T)
            {
                case 0x6A: b.B(t.Len); b.B(t.Prec); b.B(t.Scale); break;
                case 0xE7: b.U16(t.Len); b.Bytes(Collation); break;
                case 0xA5: b.U16(t.Len); break;
                default: b.B(t.Len); break;
            }
            b.BVarChar(c.Name);
        }
        if (browse)
        {
            var tables = cols.Where(c => c.BaseTable != null).Select(c => c.BaseTable).Distinct(StringComparer.OrdinalIgnoreCase).ToList();
            var tb = new Buf();
            foreach (var t in tables) { tb.B(1); tb.UsVarChar(t); }
            b.B(0xA4); b.U16((int)tb.Len); b.Bytes(tb.ToArray());
            var ci = new Buf();
            for (int i = 0; i < cols.Count; i++)
            {
                var c = cols[i];
                int tn = c.BaseTable == null ? 0 : tables.FindIndex(x => string.Equals(x, c.BaseTable, StringComparison.OrdinalIgnoreCase)) + 1;
                bool diff = c.BaseColumn != null && c.BaseColumn != c.Name;
                int st = (tn == 0 ? 0x04 : 0) | (c.IsKey ? 0x08 : 0) | (c.Hidden ? 0x10 : 0) | (diff ? 0x20 : 0);
                ci.B(i + 1); ci.B(tn); ci.B(st); if (diff) ci.BVarChar(c.BaseColumn);
            }
            b.B(0xA5); b.U16((int)ci.Len); b.Bytes(ci.ToArray());
        }
        foreach (var row in rows)
        {
            b.B(0xD1);
            for (int i = 0; i < cols.Count; i++) WriteValue(b, types[i], row[i]);
        }
    }

    static void WriteValue(Buf b, OutType t, object v)
    {
        var inv = System.Globalization.CultureInfo.InvariantCulture;
        try
        {
            switch (t.Kind)
            {
                case "int":
                {
                    if (v == null) { b.B(0); return; }
                    long l = v switch { long x => x, double d => (long)Math.Round(d), string s => long.TryParse(s.Trim(), out var p) ? p : (long)Math.Round(double.Parse(s, inv)), byte[] _ => throw new FormatException(), _ => Convert.ToInt64(v, inv) };
                    if (t.Len == 4 && (l > int.MaxValue || l < int.MinValue)) { b.B(8); b.I64(l); return; }
                    b.B(t.Len);
                    if (t.Len == 1) b.B((int)l); else if (t.Len == 2) b.U16((int)l); else if (t.Len == 4) b.I32((int)l); else b.I64(l);
                    return;
                }
                case "bit":
                    if (v == null) { b.B(0); return; }
                    b.B(1); b.B(v switch { long x => x != 0 ? 1 : 0, double d => d != 0 ? 1 : 0, string s => s.Trim() == "1" || s.Trim().Equals("true", StringComparison.OrdinalIgnoreCase) ? 1 : 0, _ => 0 });
                    return;
                case "float":
                {
                    if (v == null) { b.B(0); return; }
                    double d = v is string s ? double.Parse(s, inv) : Convert.ToDouble(v, inv);
                    if (t.Len == 4) { b.B(4); b.Bytes(BitConverter.GetBytes((float)d)); } else { b.B(8); b.Bytes(BitConverter.GetBytes(d)); }
                    return;
                }
                case "dec": case "money":
                {
                    if (v == null) { b.B(0); return; }
                    decimal m = v switch { long x => x, double d => (decimal)d, string s => decimal.Parse(s.Trim(), System.Globalization.NumberStyles.Float, inv), _ => Convert.ToDecimal(v, inv) };
                    if (t.Kind == "money")
                    {
                        long u = (long)Math.Round(m * 10000m);
                        b.B(8); b.I32((int)(u >> 32)); b.I32((int)u); return;
                    }
                    m = Math.Round(m, t.Scale);
                    var bi = new System.Numerics.BigInteger(Math.Abs(m) * Pow10(t.Scale));
                    var mag = bi.ToByteArray(isUnsigned: true);
                    var outb = new byte[16]; Array.Copy(mag, outb, Math.Min(16, mag.Length));
                    b.B(17); b.B(m < 0 ? 0 : 1); b.Bytes(outb); return;
                }
                case "date":
                {
                    DateTime? dt = Session.ToDate(v);
                    if (dt == null) { b.B(0); return; }
                    // A value before the earliest datetime is raised to that earliest value rather
                    // than sent as it is, because every date kind is written as datetime. SQL
                    // Server would send date or datetime2 columns in their own types, which reach
                    // back to year 1.
                    var x = dt.Value; if (x < new DateTime(1753, 1, 1)) x = new DateTime(1753, 1, 1);
                    int days = (int)(x.Date - new DateTime(1900, 1, 1)).TotalDays;
                    uint ticks = (uint)Math.Round((x - x.Date).TotalMilliseconds * 0.3);
                    b.B(8); b.I32(days); b.I32((int)ticks); return;
                }
                case "guid":
                {
                    if (v == null) { b.B(0); return; }
                    Guid g = v is byte[] gb && gb.Length == 16 ? new Guid(gb) : Guid.Parse(ToText(v).Trim());
                    b.B(16); b.Bytes(g.ToByteArray()); return;
                }
                case "bin":
                {
                    byte[] data = v == null ? null : v is byte[] bb ? bb : Encoding.UTF8.GetBytes(ToText(v));
                    WriteVar(b, t, data); return;
                }
                default:
                    WriteVar(b, t, v == null ? null : Encoding.Unicode.GetBytes(ToText(v)));
                    return;
            }
        }
        catch (Exception e) when (e is FormatException || e is OverflowException || e is InvalidCastException)
        {
            throw new SqlError(245, $"Conversion failed when converting the value '{ToText(v)}' to data type {t.Kind}.");
        }
    }

    static decimal Pow10(int n) { decimal r = 1; for (int i = 0; i < n; i++) r *= 10; return r; }

    static void WriteVar(Buf b, OutType t, byte[] data)
    {
        if (t.Plp)
        {
            if (data == null) { b.I64(-1); return; }
            b.I64(data.Length);
            if (data.Length > 0) { b.I32(data.Length); b.Bytes(data); }
            b.I32(0);
            return;
        }
        if (data == null) { b.U16(0xFFFF); return; }
        b.U16(data.Length); b.Bytes(data);
    }
}
