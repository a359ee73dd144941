// Stand-in for Microsoft SQL Server: one login session running T-SQL on SQLite (one file per catalog):
// variables, IF/WHILE, transactions, stored procedures kept in the catalog, #temp tables, SELECT INTO,
// system views (information_schema, sys.objects, sysobjects), bulk load and browse-mode key info.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public class Var { public string Type; public object Value; }
public class Scope
{
    public Dictionary<string, Var> Vars = new(StringComparer.OrdinalIgnoreCase);
    public int? ReturnValue;
}
class ReturnEx : Exception { public int? Value; }
class RaisedError : SqlError { public RaisedError(int n, string m, int c = 16) : base(n, m, c) { } }
class LoopEx : Exception { public bool Break; }

public partial class Session : IDisposable
{
    readonly Server srv;
    public string Catalog, LoginCatalog;
    public int Spid;
    public int TranCount, LastError;
    public long LastRowCount, LastIdentity;
    bool nocount, fmtonly, browse;
    readonly Dictionary<string, SqliteConnection> conns = new(StringComparer.OrdinalIgnoreCase);
    readonly Dictionary<string, List<ColDef>> tableInfo = new(StringComparer.OrdinalIgnoreCase);
    (string table, List<string> cols)? pendingBulk;
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;

    public Session(Server s, string catalog)
    {
        srv = s; Catalog = LoginCatalog = catalog; Spid = Interlocked.Increment(ref s.SpidCounter);
        Conn();
    }

    public void Dispose()
    {
        lock (this)
        {
            EndWrites();
            foreach (var c in conns.Values) try { c.Dispose(); } catch { }
            conns.Clear();
        }
    }

    // SQLite lets one connection at a time write to a catalog; SQL Server locks rows, so there a
    // session outside any transaction writes other rows while another session's transaction is
    // open. To let it proceed, its requests run on the connection of the session whose open
    // transaction writes to the catalog: it reads that transaction's uncommitted rows (where SQL
    // Server would wait for them), and its writes are kept when that transaction commits.
    Session host;

    /// <summary>Picks the session whose connection the next request uses (this one or the writer it joins); the caller holds its lock while the request runs.</summary>
    public Session Host()
    {
        host = TranCount == 0 && srv.Writers.TryGetValue(Catalog, out var w) && w != this ? w : null;
        return host ?? this;
    }

    bool Writes(string catalog) => srv.Writers.TryGetValue(catalog, out var w) && w == this && conns.TryGetValue(catalog, out var c) && SQLitePCL.raw.sqlite3_get_autocommit(c.Handle) == 0;

    void EndWrites() => srv.Writers.TryRemove(new KeyValuePair<string, Session>(Catalog, this));

    public volatile bool Cancelled;

    /// <summary>Stops the running request (client attention): SQLite statements are interrupted, loops stop.</summary>
    public void Interrupt()
    {
        Cancelled = true;
        foreach (var c in conns.Values.ToList()) try { SQLitePCL.raw.sqlite3_interrupt(c.Handle); } catch { }
    }

    public void Reset()
    {
        Dispose(); TranCount = 0; Catalog = LoginCatalog; nocount = fmtonly = browse = false; tableInfo.Clear(); pendingBulk = null;
    }

    // ---------------- SQLite connections ----------------

    public SqliteConnection Conn()
    {
        if (host != null && TranCount == 0 && host.Writes(Catalog)) return host.conns[Catalog];
        if (conns.TryGetValue(Catalog, out var c)) return c;
        c = new SqliteConnection(new SqliteConnectionStringBuilder { DataSource = srv.CatalogPath(Catalog), Pooling = false, DefaultTimeout = 60 }.ToString());
        c.Open();
        Functions.Register(c, this);
        // SQL Server's default collation: case-insensitive, trailing spaces ignored
        Comparison<string> ci = (a, b) => string.Compare(a.TrimEnd(' '), b.TrimEnd(' '), StringComparison.OrdinalIgnoreCase);
        c.CreateCollation("NOCASE", ci);
        Raw(c, "PRAGMA journal_mode=WAL; PRAGMA busy_timeout=60000;");
        Raw(c, "CREATE TABLE IF NOT EXISTS __procedures(name TEXT PRIMARY KEY COLLATE NOCASE, definition TEXT, created TEXT);" +
               "CREATE TABLE IF NOT EXISTS __identity(tbl TEXT COLLATE NOCASE, col TEXT COLLATE NOCASE, seed INTEGER, incr INTEGER, cur INTEGER, PRIMARY KEY(tbl));");
        Raw(c, SystemViews(Catalog));
        var cat = Catalog;
        SQLitePCL.raw.sqlite3_update_hook(c.Handle, (SQLitePCL.strdelegate_update)((_, _, db, _, _) =>
        {
            if (db == "main" && TranCount > 0 && SQLitePCL.raw.sqlite3_get_autocommit(c.Handle) == 0) srv.Writers[cat] = this;
        }), null);
        conns[Catalog] = c;
        return c;
    }

    static void Raw(SqliteConnection c, string sql) { using var cmd = c.CreateCommand(); cmd.CommandText = sql; cmd.ExecuteNonQuery(); }

    public string Attach(string cat)
    {
        var c = Conn();
        using var cmd = c.CreateCommand();
        cmd.CommandText = "SELECT count(*) FROM pragma_database_list WHERE name = @n COLLATE NOCASE";
        cmd.Parameters.AddWithValue("@n", cat);
        if (Convert.ToInt64(cmd.ExecuteScalar()) == 0)
        {
            if (host != null && c != conns.GetValueOrDefault(Catalog)) { host = null; return Attach(cat); } // a transaction can't attach: go on on this session's own connection
            cmd.CommandText = $"ATTACH DATABASE @p AS \"{cat.Replace("\"", "")}\"";
            cmd.Parameters.AddWithValue("@p", srv.CatalogPath(cat));
            cmd.ExecuteNonQuery();
        }
        return cat;
    }

    static string SystemViews(string cat)
    {
        string q = cat.Replace("'", "''");
        const string notInternal = "name NOT LIKE '\\_\\_%' ESCAPE '\\' AND name NOT LIKE 'sqlite\\_%' ESCAPE '\\'";
        const string mNotInternal = "m.name NOT LIKE '\\_\\_%' ESCAPE '\\' AND m.name NOT LIKE 'sqlite\\_%' ESCAPE '\\'";
        // Every object here has schema dbo and an object id built from its SQLite rowid, and
        // tables and views have null create and modify dates. SQL Server assigns its own ids and
        // always records those dates.
        return $@"
CREATE TEMP VIEW ""information_schema.columns"" AS SELECT '{q}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, m.name AS TABLE_NAME, p.name AS COLUMN_NAME,
 p.cid + 1 AS ORDINAL_POSITION, p.dflt_value AS COLUMN_DEFAULT, CASE WHEN p.""notnull"" THEN 'NO' ELSE 'YES' END AS IS_NULLABLE,
 __typename(p.type) AS DATA_TYPE, __charlen(p.type) AS CHARACTER_MAXIMUM_LENGTH, __charlen(p.type) AS CHARACTER_OCTET_LENGTH,
 __numprec(p.type) AS NUMERIC_PRECISION, __numscale(p.type) AS NUMERIC_SCALE,
 CASE WHEN __charlen(p.type) IS NOT NULL THEN 'SQL_Latin1_General_CP1_CI_AS' END AS COLLATION_NAME
 FROM main.sqlite_master m JOIN pragma_table_info(m.name, 'main') p WHERE m.type IN ('table','view') AND {mNotInternal};
CREATE TEMP VIEW ""information_schema.tables"" AS SELECT '{q}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME,
 CASE type WHEN 'view' THEN 'VIEW' ELSE 'BASE TABLE' END AS TABLE_TYPE FROM main.sqlite_master WHERE type IN ('table','view') AND {notInternal};
CREATE TEMP VIEW ""information_schema.views"" AS SELECT '{q}' AS TABLE_CATALOG, 'dbo' AS TABLE_SCHEMA, name AS TABLE_NAME, sql AS VIEW_DEFINITION
 FROM main.sqlite_master WHERE type = 'view';
CREATE TEMP VIEW ""information_schema.routines"" AS SELECT name AS SPECIFIC_NAME, '{q}' AS ROUTINE_CATALOG, 'dbo' AS ROUTINE_SCHEMA, name AS ROUTINE_NAME,
 'PROCEDURE' AS ROUTINE_TYPE, definition AS ROUTINE_DEFINITION, created AS CREATED, created AS LAST_ALTERED FROM main.__procedures;
CREATE TEMP VIEW ""sys.objects"" AS
 SELECT name, rowid * 10 + 1 AS object_id, 'U' AS type, 'USER_TABLE' AS type_desc, 1 AS schema_id, 0 AS parent_object_id, 0 AS is_ms_shipped, NULL AS create_date, NULL AS modify_date
  FROM main.sqlite_master WHERE type = 'table' AND {notInternal}
 UNION ALL SELECT name, rowid * 10 + 3, 'V', 'VIEW', 1, 0, 0, NULL, NULL FROM main.sqlite_master WHERE type = 'view'
 UNION ALL SELECT name, rowid * 10 + 2, 'P', 'SQL_STORED_PROCEDURE', 1, 0, 0, created, created FROM main.__procedures
 UNION ALL SELECT name, rowid * 10 + 4, 'U', 'USER_TABLE', 1, 0, 0, NULL, NULL FROM temp.sqlite_master WHERE type = 'table';
CREATE TEMP VIEW ""sys.tables"" AS SELECT * FROM ""sys.objects"" WHERE type = 'U' AND object_id % 10 = 1;
CREATE TEMP VIEW ""sys.views"" AS SELECT * FROM ""sys.objects"" WHERE type = 'V';
CREATE TEMP VIEW ""sys.procedures"" AS SELECT * FROM ""sys.objects"" WHERE type = 'P';
CREATE TEMP VIEW ""sys.columns"" AS SELECT o.object_id AS object_id, p.name AS name, p.cid + 1 AS column_id, __typename(p.type) AS type_name,
 __charlen(p.type) AS max_length, CASE WHEN p.""notnull"" THEN 0 ELSE 1 END AS is_nullable,
 CASE WHEN EXISTS(SELECT 1 FROM main.__identity i WHERE i.tbl = o.name AND i.col = p.name) THEN 1 ELSE 0 END AS is_identity
 FROM ""sys.objects"" o JOIN pragma_table_info(o.name) p WHERE o.type IN ('U','V');
CREATE TEMP VIEW ""sysobjects"" AS SELECT name, object_id AS id, type AS xtype, type, 1 AS uid, 0 AS parent_obj, create_date AS crdate FROM ""sys.objects"";
CREATE TEMP VIEW ""syscolumns"" AS SELECT object_id AS id, name, column_id AS colid FROM ""sys.columns"";
";
    }

    // ---------------- entry points ----------------

    public void RunBatch(string sql, Scope scope, IOutput o)
    {
        List<Node> nodes;
        try { nodes = new Parser(sql).ParseAll(); }
        catch (SqlError) { throw; }
        catch (Exception e) { throw new SqlError(102, "Incorrect syntax: " + e.Message); }
        scope ??= new Scope();
        try { foreach (var n in nodes) Exec(n, scope, o); }
        catch (ReturnEx) { }
        catch (LoopEx) { }
        catch (SqlError) { throw; }
        catch (SqliteException e) { throw new SqlError(50000, e.Message); }
        catch (Exception e) when (e is ArgumentException || e is InvalidOperationException || e is FormatException || e is OverflowException || e is NullReferenceException || e is InvalidCastException)
        { throw new SqlError(50000, "The server could not run the batch (" + e.Message + "): " + (sql.Length > 300 ? sql.Substring(0, 300) + "..." : sql)); }
    }

    /// <summary>Runs an RPC; returns the procedure's return value and the values of its output parameters.</summary>
    public int RunRpc(string proc, List<(string name, object val, string type, bool output)> pars, IOutput o, Dictionary<string, object> outputs)
    {
        string p = proc.Trim();
        var parts = SplitName(p);
        string name = parts[^1];
        if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            if (pars.Count == 0) throw new SqlError(201, "Procedure or function 'sp_executesql' expects parameter '@statement', which was not supplied.");
            string sql = pars[0].val as string ?? "";
            var sc = new Scope();
            var decl = pars.Count > 1 ? ParseParamDecl(pars[1].val as string ?? "") : new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            foreach (var x in pars.Skip(2))
            {
                decl.TryGetValue(x.name, out var ty);
                sc.Vars[x.name] = new Var { Type = ty ?? x.type, Value = Coerce(ty ?? x.type, x.val) };
            }
            foreach (var d in decl) if (!sc.Vars.ContainsKey(d.Key)) sc.Vars[d.Key] = new Var { Type = d.Value };
            RunBatch(sql, sc, o);
            foreach (var x in pars.Skip(2)) if (x.output && sc.Vars.TryGetValue(x.name, out var v)) outputs[x.name] = v.Value;
            return 0;
        }
        var args = pars.Select(x => (x.name, (object)x.val, x.output)).ToList();
        var outs = CallProc(name, args, o, out int ret);
        foreach (var x in pars) if (x.output && x.name != null && outs.TryGetValue(x.name, out var v)) outputs[x.name] = v;
        return ret;
    }

    static List<string> SplitName(string p)
    {
        var toks = Lexer.Lex(p);
        var parts = toks.Where(t => t.IsName).Select(t => t.T).ToList();
        if (parts.Count == 0) parts.Add(p);
        return parts;
    }

    static Dictionary<string, string> ParseParamDecl(string decl)
    {
        var r = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        var t = Lexer.Lex(decl); int i = 0;
        while (i < t.Count)
        {
            if (t[i].K != TK.Var) { i++; continue; }
            string name = t[i++].T; int s = i, d = 0;
            while (i < t.Count && !(d == 0 && t[i].IsOp(","))) { if (t[i].IsOp("(")) d++; if (t[i].IsOp(")")) d--; i++; }
            var ty = t.GetRange(s, i - s).Where(x => !x.Is("OUTPUT") && !x.Is("OUT") && !x.Is("AS")).ToList();
            r[name] = Rewrite.TypeText(ty).Replace("-1", "max");
        }
        return r;
    }

    // ---------------- transactions ----------------

    bool InSqliteTran => SQLitePCL.raw.sqlite3_get_autocommit(Conn().Handle) == 0;

    public void BeginTran()
    {
        host = null;
        if (TranCount == 0 || !InSqliteTran) { if (!InSqliteTran) Raw(Conn(), "BEGIN"); TranCount = 0; }
        TranCount++;
    }

    public void CommitTran(bool fromClient)
    {
        if (TranCount == 0)
        {
            if (fromClient) return;
            throw new SqlError(3902, "The COMMIT TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        }
        TranCount--;
        if (TranCount == 0 && InSqliteTran) { Raw(Conn(), "COMMIT"); EndWrites(); }
    }

    public void RollbackTran(bool fromClient = true)
    {
        if (TranCount == 0 && !fromClient) throw new SqlError(3903, "The ROLLBACK TRANSACTION request has no corresponding BEGIN TRANSACTION.");
        TranCount = 0; host = null;
        if (InSqliteTran) Raw(Conn(), "ROLLBACK");
        EndWrites();
        tableInfo.Clear();
    }

    // ---------------- interpreter ----------------

    void Exec(Node n, Scope sc, IOutput o)
    {
        if (Cancelled) throw new SqlError(0, "Operation cancelled by user.");
        switch (n)
        {
            case SqlNode s:
                try { ExecSql(s.Toks, sc, o); }
                catch (SqlError e) when (!(e is RaisedError) && !e.Message.Contains("Statement: "))
                {
                    string st = Rewrite.Render(s.Toks); if (st.Length > 400) st = st.Substring(0, 400) + "...";
                    throw new SqlError(e.Number, e.Message + " Statement: " + st, e.Class);
                }
                break;
            case BlockNode b: foreach (var x in b.Items) Exec(x, sc, o); break;
            case IfNode f:
                if (Cond(f.Cond, sc)) Exec(f.Then, sc, o); else if (f.Else != null) Exec(f.Else, sc, o);
                break;
            case WhileNode w:
                for (int guard = 0; Cond(w.Cond, sc); guard++)
                {
                    // This stub stops a loop after ten million passes with error 50000; SQL Server
                    // sets no such limit.
                    if (guard > 10_000_000) throw new SqlError(50000, "WHILE loop did not end.");
                    try { Exec(w.Body, sc, o); } catch (LoopEx le) { if (le.Break) break; }
                }
                break;
            case TryNode tn:
                try { Exec(tn.Try, sc, o); }
                catch (SqlError e) { LastError = e.Number; lastErrorMessage = e.Message; Exec(tn.Catch, sc, o); }
                break;
            case DeclareNode d:
                foreach (var (name, type, init) in d.Vars)
                    sc.Vars[name] = new Var { Type = type, Value = init == null ? null : Coerce(type, Eval(init, sc)) };
                break;
            case SetVarNode sv:
            {
                if (!sc.Vars.TryGetValue(sv.Name, out var v)) throw new SqlError(137, $"Must declare the scalar variable \"{sv.Name}\".");
                var expr = sv.Expr;
                if (sv.Op != "=")
                {
                    expr = new List<Tok> { new Tok { K = TK.Var, T = sv.Name }, Tok.O(sv.Op.Substring(0, 1)), Tok.O("(") };
                    expr.AddRange(sv.Expr); expr.Add(Tok.O(")"));
                }
                v.Value = Coerce(v.Type, Eval(expr, sc));
                break;
            }
            case SetOptNode so: SetOption(so.Toks); break;
            case TranNode tr:
                switch (tr.Kind)
                {
                    case "BEGIN": BeginTran(); break;
                    case "COMMIT": CommitTran(false); break;
                    case "ROLLBACK": RollbackTran(false); break;
                }
                break;
            case ExecNode en: ExecStatement(en.Toks, sc, o); break;
            case ProcDefNode pd: DefineProc(pd, o); break;
            case SimpleNode sn: Simple(sn, sc, o); break;
            default: throw new SqlError(50000, "Statement not supported.");
        }
    }

    string lastErrorMessage;

    void Simple(SimpleNode sn, Scope sc, IOutput o)
    {
        switch (sn.Kind)
        {
            case "RETURN": throw new ReturnEx { Value = sn.Toks.Count > 0 ? (int?)Convert.ToInt32(Eval(sn.Toks, sc) ?? 0, Inv) : null };
            case "BREAK": throw new LoopEx { Break = true };
            case "CONTINUE": throw new LoopEx { Break = false };
            // PRINT evaluates its expression but sends nothing, whereas SQL Server returns the
            // text to the client as an informational message.
            case "PRINT": Eval(sn.Toks, sc); break;
            case "USE":
            {
                string db = sn.Toks.Count > 0 ? sn.Toks[0].T : "";
                if (db.Length == 0) throw new SqlError(102, "Incorrect syntax near 'USE'.");
                if (TranCount > 0) throw new SqlError(3930, "USE is not allowed inside a transaction in this server.");
                string old = Catalog; Catalog = db; tableInfo.Clear(); Conn();
                o.Database(db, old);
                break;
            }
            case "RAISERROR": case "THROW":
            {
                var t = sn.Toks;
                if (t.Count > 0 && t[0].IsOp("(")) t = t.GetRange(1, Rewrite.Close(t, 0) - 1);
                var a = Rewrite.Args(new List<Tok>(t.Prepend(Tok.O("(")).Append(Tok.O(")"))), 0, t.Count + 1);
                var all = new List<Tok>(t.Prepend(Tok.O("(")).Append(Tok.O(")")));
                object Arg(int k) => k < a.Count ? Eval(all.GetRange(a[k].a, a[k].b - a[k].a), sc) : null;
                if (sn.Kind == "THROW")
                {
                    // Without arguments, THROW here re-raises the last caught error, or 50000,
                    // wherever it appears; SQL Server allows that form only inside a CATCH block.
                    if (a.Count < 2) throw new SqlError(LastError == 0 ? 50000 : LastError, lastErrorMessage ?? "THROW");
                    // The state argument is not read, and error numbers below 50000 are accepted,
                    // which SQL Server refuses for THROW.
                    throw new RaisedError(Convert.ToInt32(Arg(0), Inv), Convert.ToString(Arg(1), Inv));
                }
                string msg = Convert.ToString(Arg(0), Inv) ?? "";
                int sev = a.Count > 1 ? Convert.ToInt32(Arg(1), Inv) : 16;
                var fmtArgs = Enumerable.Range(3, Math.Max(0, a.Count - 3)).Select(Arg).ToArray();
                int ai = 0;
                msg = Regex.Replace(msg, @"%[-+ 0#]*\d*(?:\.\d+)?[dsiuxXo]", m => ai < fmtArgs.Length ? Convert.ToString(fmtArgs[ai++], Inv) : m.Value);
                // Severities below 11 send nothing here, where SQL Server returns an informational
                // message. The state argument is never read, and severity is capped at 18, so high
                // severities do not end the connection as they can in SQL Server.
                if (sev >= 11) throw new RaisedError(50000, msg, Math.Min(sev, 18));
                break;
            }
        }
    }

    void SetOption(List<Tok> t)
    {
        if (t.Count == 0) return;
        bool on = t.Any(x => x.Is("ON"));
        for (int i = 0; i < t.Count; i++)
        {
            switch (t[i].U)
            {
                case "NOCOUNT": nocount = on; break;
                case "FMTONLY": fmtonly = on; break;
                case "NO_BROWSETABLE": browse = on; break;
            }
        }
    }

    bool Cond(List<Tok> cond, Scope sc)
    {
        var t = new List<Tok> { Tok.W("CASE"), Tok.W("WHEN"), Tok.O("(") };
        t.AddRange(cond); t.AddRange(new[] { Tok.O(")"), Tok.W("THEN"), new Tok { K = TK.Num, T = "1" }, Tok.W("ELSE"), new Tok { K = TK.Num, T = "0" }, Tok.W("END") });
        return Convert.ToInt64(Eval(t, sc) ?? 0L, Inv) == 1;
    }

    object Eval(List<Tok> expr, Scope sc)
    {
        if (expr.Count == 1 && expr[0].K == TK.Var && !expr[0].T.StartsWith("@@"))
        {
            if (sc.Vars.TryGetValue(expr[0].T, out var v)) return v.Value;
            throw new SqlError(137, $"Must declare the scalar variable \"{expr[0].T}\".");
        }
        if (expr.Count == 1 && expr[0].K == TK.Str) return Rewrite.NormDateLiteral(expr[0].T) is var d && d != expr[0].T ? d : expr[0].T;
        var t = new List<Tok> { Tok.W("SELECT") }; t.AddRange(expr);
        var rw = Rewrite.Apply(t, this);
        using var cmd = Cmd(rw, sc);
        try { var r = cmd.ExecuteScalar(); return r is DBNull ? null : r; }
        catch (SqliteException e) { throw Translate(e, expr); }
    }

    SqliteCommand Cmd(List<Tok> rewritten, Scope sc)
    {
        var used = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        var t = new List<Tok>(rewritten.Count);
        foreach (var k in rewritten)
        {
            if (k.K == TK.Var)
            {
                if (!sc.Vars.TryGetValue(k.T, out _)) throw new SqlError(137, $"Must declare the scalar variable \"{k.T}\".");
                string canon = "@" + Canon(sc, k.T);
                used.Add(k.T); t.Add(k.With(TK.Var, canon));
            }
            else t.Add(k);
        }
        var cmd = Conn().CreateCommand();
        cmd.CommandText = Rewrite.Render(t);
        cmd.CommandTimeout = 30;
        foreach (var u in used)
        {
            var v = sc.Vars[u];
            cmd.Parameters.AddWithValue("@" + Canon(sc, u), Bind(v.Value));
        }
        if (srv.Log) Console.Error.WriteLine("  [sqlite] " + cmd.CommandText);
        return cmd;
    }

    static string Canon(Scope sc, string name)
    {
        var key = sc.Vars.Keys.First(k => k.Equals(name, StringComparison.OrdinalIgnoreCase));
        var sb = new StringBuilder("v_");
        foreach (char c in key.TrimStart('@').ToLowerInvariant()) sb.Append(char.IsLetterOrDigit(c) ? c : '_');
        return sb.ToString();
    }

    /// <summary>
    /// Decimals with a fraction are bound as doubles, so unlike SQL Server's exact decimals they
    /// can lose digits; whole decimals within long range become long.
    /// </summary>
    public static object Bind(object v) => v switch
    {
        null => DBNull.Value,
        DBNull => v,
        DateTime d => DateText(d),
        bool b => b ? 1L : 0L,
        Guid g => g.ToString().ToUpperInvariant(),
        decimal m => m == Math.Truncate(m) && Math.Abs(m) < long.MaxValue ? (object)(long)m : (double)m,
        float f => (double)f,
        int i => (long)i,
        short s => (long)s,
        byte b => (long)b,
        _ => v
    };

    /// <summary>A time at SQL Server datetime precision (1/300 s), as it comes back over TDS.</summary>
    public static DateTime SqlDateTime(DateTime d)
    {
        long ticks300 = (long)Math.Round((d - d.Date).TotalMilliseconds * 0.3);
        return d.Date.AddMilliseconds(Math.Round(ticks300 * 10 / 3.0));
    }

    public static string DateText(DateTime d) =>
        d.Millisecond == 0 ? d.ToString("yyyy-MM-dd HH:mm:ss", Inv) : d.ToString("yyyy-MM-dd HH:mm:ss.fff", Inv);

    static readonly string[] DateFormats = {
        "yyyy-MM-dd HH:mm:ss.FFFFFFF", "yyyy-MM-dd HH:mm:ss", "yyyy-MM-dd HH:mm", "yyyy-MM-dd", "yyyy-MM-ddTHH:mm:ss.FFFFFFF", "yyyy-MM-ddTHH:mm:ss",
        "yyyyMMdd", "yyyyMMdd HH:mm:ss", "yyyyMMdd HH:mm:ss.FFF", "yyyy/MM/dd", "yyyy/MM/dd HH:mm:ss", "HH:mm:ss", "HH:mm:ss.FFFFFFF" };

    public static DateTime? ToDate(object v)
    {
        switch (v)
        {
            case null: case DBNull: return null;
            case DateTime d: return d;
            case long l: return new DateTime(1900, 1, 1).AddDays(l);
            case double x: return new DateTime(1900, 1, 1).AddDays(x);
            case string s:
            {
                s = s.Trim();
                if (s.Length == 0) return new DateTime(1900, 1, 1);
                var n = Rewrite.NormDateLiteral(s);
                // Strings are read with fixed formats and the invariant culture, so SET DATEFORMAT
                // and SET LANGUAGE, which decide how SQL Server reads ambiguous dates, have no
                // effect here.
                if (DateTime.TryParseExact(n, DateFormats, Inv, DateTimeStyles.AllowWhiteSpaces, out var r)) return r;
                if (DateTime.TryParse(n, Inv, DateTimeStyles.AllowWhiteSpaces, out r)) return r;
                throw new SqlError(241, $"Conversion failed when converting date and/or time from character string '{s}'.");
            }
        }
        return null;
    }

    /// <summary>A value assigned to a variable or parameter of a declared type.</summary>
    public static object Coerce(string type, object v)
    {
        if (v == null || v is DBNull) return null;
        string t = (type ?? "").ToLowerInvariant();
        string bn = Regex.Match(t, @"^\s*([a-z_0-9]+)").Groups[1].Value;
        try
        {
            switch (bn)
            {
                case "int": case "bigint": case "smallint": case "tinyint":
                    // No range check is made for smallint, tinyint or int, so values that SQL
                    // Server rejects with an arithmetic overflow are kept as they are.
                    return v switch { long l => l, double d => (long)Math.Truncate(d), decimal m => (long)Math.Truncate(m), bool b => b ? 1L : 0L, string s => long.Parse(s.Trim(), Inv), _ => Convert.ToInt64(v, Inv) };
                case "bit":
                    return v switch { bool b => b ? 1L : 0L, string s => s.Trim() == "1" || s.Trim().Equals("true", StringComparison.OrdinalIgnoreCase) ? 1L : 0L, _ => Convert.ToDouble(v, Inv) != 0 ? 1L : 0L };
                case "numeric": case "decimal": case "dec":
                {
                    var m = Regex.Match(t, @"\(\s*\d+\s*(?:,\s*(\d+))?");
                    int scale = m.Success && m.Groups[1].Success ? int.Parse(m.Groups[1].Value) : 0;
                    decimal dv = v switch { string s => decimal.Parse(s.Trim(), NumberStyles.Float, Inv), double d => (decimal)d, _ => Convert.ToDecimal(v, Inv) };
                    dv = Math.Round(dv, scale);
                    // Numeric and decimal values come back as long or double rather than exact
                    // decimals. Precision is not checked, so a value too large for the declared
                    // precision gives no overflow error as it would in SQL Server.
                    return scale == 0 ? (object)(long)dv : (double)dv;
                }
                case "float": case "real": case "money": case "smallmoney":
                    // Money and smallmoney become doubles here, while SQL Server keeps them as
                    // exact fixed-point values with four decimal places.
                    return v switch { string s => double.Parse(s.Trim(), NumberStyles.Float, Inv), _ => Convert.ToDouble(v, Inv) };
                case "datetime": case "date": case "smalldatetime": case "datetime2": case "datetimeoffset": case "time":
                {
                    var d = ToDate(v);
                    if (d == null) return null;
                    // Values are not rounded to the type's precision here, and a time value comes
                    // back with a date part, unlike SQL Server's time type.
                    return bn == "date" ? DateText(d.Value.Date) : DateText(d.Value);
                }
                case "char": case "varchar": case "nchar": case "nvarchar": case "text": case "ntext": case "sysname":
                    // The declared length is not applied, whereas SQL Server truncates a string
                    // assigned to a char or varchar variable to that length.
                    return v switch { string s => s, byte[] b => Encoding.Latin1.GetString(b), DateTime d => DateText(d), double d => d.ToString("R", Inv), Guid g => g.ToString().ToUpperInvariant(), _ => Convert.ToString(Bind(v), Inv) };
                case "uniqueidentifier": return v is byte[] gb && gb.Length == 16 ? new Guid(gb).ToString().ToUpperInvariant() : Convert.ToString(Bind(v), Inv).ToUpperInvariant();
                case "varbinary": case "binary": case "image": return v is string s2 ? Encoding.Latin1.GetBytes(s2) : Bind(v);
            }
        }
        catch (SqlError) { throw; }
        catch (Exception) { throw new SqlError(245, $"Conversion failed when converting the value '{v}' to data type {bn}."); }
        return Bind(v);
    }

    SqlError Translate(SqliteException e, List<Tok> stmt)
    {
        string m = e.Message.Replace("SQLite Error " + e.SqliteErrorCode + ": ", "").Trim('\'', ' ', '.');
        int num = 50000; string text = m;
        var mt = Regex.Match(m, @"no such table: (?:\w+\.)?(.+)$");
        if (mt.Success) { num = 208; text = $"Invalid object name '{mt.Groups[1].Value}'."; }
        else if ((mt = Regex.Match(m, @"no such column: (.+)$")).Success) { num = 207; text = $"Invalid column name '{mt.Groups[1].Value}'."; }
        else if (m.Contains("UNIQUE constraint failed")) { num = 2627; text = "Violation of PRIMARY KEY or UNIQUE KEY constraint. Cannot insert duplicate key (" + m + ")."; }
        else if (m.Contains("NOT NULL constraint failed")) { num = 515; text = "Cannot insert the value NULL into column (" + m + "); column does not allow nulls."; }
        else if ((mt = Regex.Match(m, @"table (.+) already exists")).Success) { num = 2714; text = $"There is already an object named '{mt.Groups[1].Value.Trim('"')}' in the database."; }
        else if ((mt = Regex.Match(m, @"duplicate column name: (.+)$")).Success) { num = 2705; text = $"Column names in each table must be unique. Column name '{mt.Groups[1].Value}' is specified more than once."; }
        else if ((mt = Regex.Match(m, @"has no column named (.+)$")).Success) { num = 207; text = $"Invalid column name '{mt.Groups[1].Value}'."; }
        else if (m.Contains("syntax error")) { num = 102; text = "Incorrect syntax (" + m + ")."; }
        else if ((mt = Regex.Match(m, @"no such function: (.+)$")).Success) { num = 195; text = $"'{mt.Groups[1].Value}' is not a recognized built-in function name."; }
        string st = Rewrite.Render(stmt);
        if (st.Length > 400) st = st.Substring(0, 400) + "...";
        // Every error text here ends with the statement it came from. Errors 2627 and 515 carry
        // SQLite's message instead of the constraint, table and column names that SQL Server
        // reports.
        return new SqlError(num, text + " Statement: " + st);
    }
}
