// Stand-in for Microsoft SQL Server: the statements themselves on SQLite - SELECT (also INTO, @v =),
// INSERT/UPDATE/DELETE in their T-SQL forms, CREATE/ALTER/DROP TABLE with IDENTITY, TRUNCATE,
// stored procedures (CREATE/ALTER PROCEDURE, EXEC, RPC), INSERT BULK and T-SQL functions.
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using Microsoft.Data.Sqlite;

namespace SqlServerStandIn;

public class ColDef { public string Name, Type; public bool NotNull, Pk, Identity; }

public partial class Session
{
    const ushort CmdSelect = 0xC1, CmdInsert = 0xC3, CmdDelete = 0xC4, CmdUpdate = 0xC5;

    void Count(IOutput o, long n, ushort cmd)
    {
        LastRowCount = n;
        o.Done(nocount ? null : n, cmd);
    }

    static int TopLevel(List<Tok> t, int from, params string[] words)
    {
        int d = 0;
        for (int i = from; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) d++; else if (t[i].IsOp(")")) d--;
            else if (d == 0 && t[i].K == TK.Word && words.Contains(t[i].U)) return i;
        }
        return -1;
    }

    void ExecSql(List<Tok> toks, Scope sc, IOutput o)
    {
        string u = toks[0].K == TK.Word ? toks[0].U : toks[0].T;
        try
        {
            switch (u)
            {
                case "SELECT": case "(": case "WITH": Select(toks, sc, o); return;
                case "INSERT": Insert(toks, sc, o); return;
                case "UPDATE": Update(toks, sc, o); return;
                case "DELETE": Delete(toks, sc, o); return;
                case "CREATE": Create(toks, sc, o); return;
                case "ALTER": Alter(toks, sc, o); return;
                case "DROP": Drop(toks, sc, o); return;
                case "TRUNCATE": Truncate(toks, sc, o); return;
                // GRANT, DENY and REVOKE change no permissions here, and WAITFOR returns at once.
                // SQL Server applies the permission change, or pauses the batch until the given
                // delay or time.
                case "GRANT": case "DENY": case "REVOKE": case "WAITFOR": return;
                default: throw new SqlError(102, $"Incorrect syntax near '{toks[0].T}'. Statement: {Rewrite.Render(toks)}");
            }
        }
        catch (SqliteException e) { LastError = 1; throw Translate(e, toks); }
    }

    int NonQuery(List<Tok> rewritten, Scope sc)
    {
        using var cmd = Cmd(rewritten, sc);
        return cmd.ExecuteNonQuery();
    }

    // ---------------- SELECT ----------------

    void Select(List<Tok> toks, Scope sc, IOutput o)
    {
        if (toks[0].Is("SELECT"))
        {
            int i = 1;
            if (toks[i].Is("DISTINCT") || toks[i].Is("ALL")) i++;
            if (toks[i].Is("TOP")) { i += toks[i + 1].IsOp("(") ? Rewrite.Close(toks, i + 1) - i + 1 : 2; if (toks[i].Is("PERCENT")) i++; }
            if (i + 1 < toks.Count && toks[i].K == TK.Var && !toks[i].T.StartsWith("@@") && toks[i + 1].IsOp("=")) { SelectAssign(toks, i, sc); return; }
            int into = TopLevel(toks, 1, "INTO", "FROM");
            if (into > 0 && toks[into].Is("INTO")) { SelectInto(toks, into, sc, o); return; }
        }
        var rw = Rewrite.Apply(toks, this);
        var (cols, rows) = Query(rw, sc, fmtonly);
        o.Result(cols, rows, browse);
        Count(o, rows.Count, CmdSelect);
    }

    void SelectAssign(List<Tok> toks, int start, Scope sc)
    {
        int end = TopLevel(toks, start, "FROM", "WHERE", "GROUP", "ORDER", "HAVING", "UNION");
        if (end < 0) end = toks.Count;
        var items = Rewrite.Args(new List<Tok>(toks.GetRange(start, end - start).Prepend(Tok.O("(")).Append(Tok.O(")"))), 0, end - start + 1);
        var body = new List<Tok>(toks.GetRange(start, end - start).Prepend(Tok.O("(")).Append(Tok.O(")")));
        var q = new List<Tok>(toks.GetRange(0, start));
        var targets = new List<string>();
        for (int k = 0; k < items.Count; k++)
        {
            var (a, b) = items[k];
            if (k > 0) q.Add(Tok.O(","));
            if (body[a].K == TK.Var && a + 1 < b && body[a + 1].IsOp("="))
            { targets.Add(body[a].T); q.AddRange(body.GetRange(a + 2, b - a - 2)); }
            else throw new SqlError(141, "A SELECT statement that assigns a value to a variable must not be combined with data-retrieval operations.");
        }
        q.AddRange(toks.GetRange(end, toks.Count - end));
        var (_, rows) = Query(Rewrite.Apply(q, this), sc, false);
        if (rows.Count > 0)
        {
            var last = rows[^1];
            for (int k = 0; k < targets.Count; k++)
            {
                if (!sc.Vars.TryGetValue(targets[k], out var v)) throw new SqlError(137, $"Must declare the scalar variable \"{targets[k]}\".");
                v.Value = Coerce(v.Type, last[k]);
            }
        }
        LastRowCount = rows.Count;
    }

    void SelectInto(List<Tok> toks, int into, Scope sc, IOutput o)
    {
        int nameEnd = into + 1;
        while (nameEnd < toks.Count && (toks[nameEnd].IsName || toks[nameEnd].IsOp("."))) { nameEnd++; if (nameEnd < toks.Count && toks[nameEnd - 1].IsName && !toks[nameEnd].IsOp(".")) break; }
        var nameToks = Rewrite.Apply(toks.GetRange(into + 1, nameEnd - into - 1), this);
        var q = new List<Tok>(toks.GetRange(0, into)); q.AddRange(toks.GetRange(nameEnd, toks.Count - nameEnd));
        var (cols, rows) = Query(Rewrite.Apply(q, this), sc, false);
        string table = Rewrite.Render(nameToks);
        bool temp = nameToks[^1].T.StartsWith("#");
        var defs = new List<string>();
        var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        for (int i = 0; i < cols.Count; i++)
        {
            string n = cols[i].Name.Length == 0 ? "Column" + (i + 1) : cols[i].Name;
            if (!seen.Add(n)) throw new SqlError(2705, $"Column names in each table must be unique. Column name '{n}' is specified more than once.");
            string ty = cols[i].DeclType ?? InferType(rows, i);
            defs.Add($"\"{n.Replace("\"", "\"\"")}\" {ty}{(Rewrite.IsTextType(ty) ? " COLLATE NOCASE" : "")}");
        }
        // The new table gets no IDENTITY tracking and no NOT NULL from its source columns. SQL
        // Server's SELECT INTO keeps the source columns' nullability and, in the simple
        // single-source case, carries an identity column's property into the new table.
        Raw(Conn(), $"CREATE {(temp ? "TEMP " : "")}TABLE {table} ({string.Join(", ", defs)})");
        tableInfo.Clear();
        InsertRows(table, cols.Select((c, i) => c.Name.Length == 0 ? "Column" + (i + 1) : c.Name).ToList(), rows);
        Count(o, rows.Count, CmdSelect);
    }

    /// <summary>
    /// A column with no declared base type gets its type from the values seen. Any long makes
    /// bigint, and no rows at all makes nvarchar(-1). So SELECT 1 AS x INTO t gives a bigint column
    /// here, where SQL Server derives int from the literal's type.
    /// </summary>
    static string InferType(List<object[]> rows, int i)
    {
        bool anyInt = false, anyReal = false, anyText = false, anyBlob = false;
        foreach (var r in rows) switch (r[i]) { case long: anyInt = true; break; case double: anyReal = true; break; case string: anyText = true; break; case byte[]: anyBlob = true; break; }
        return anyText ? "nvarchar(-1)" : anyBlob ? "varbinary(-1)" : anyReal ? "float" : anyInt ? "bigint" : "nvarchar(-1)";
    }

    void InsertRows(string table, List<string> cols, List<object[]> rows)
    {
        if (rows.Count == 0) return;
        using var cmd = Conn().CreateCommand();
        cmd.CommandText = $"INSERT INTO {table} ({string.Join(", ", cols.Select(c => "\"" + c.Replace("\"", "\"\"") + "\""))}) VALUES ({string.Join(", ", cols.Select((_, i) => "@p" + i))})";
        var ps = cols.Select((_, i) => cmd.Parameters.Add("@p" + i, SqliteType.Text)).ToArray();
        bool own = !InSqliteTran;
        if (own) Raw(Conn(), "BEGIN");
        try
        {
            foreach (var r in rows)
            {
                for (int i = 0; i < ps.Length; i++) { ps[i].Value = Bind(r[i]); ps[i].SqliteType = ps[i].Value is long ? SqliteType.Integer : ps[i].Value is double ? SqliteType.Real : ps[i].Value is byte[] ? SqliteType.Blob : SqliteType.Text; }
                cmd.ExecuteNonQuery();
            }
            if (own) Raw(Conn(), "COMMIT");
        }
        catch { if (own && InSqliteTran) Raw(Conn(), "ROLLBACK"); throw; }
    }

    /// <summary>Runs a rewritten query; columns carry the declared types of the table columns they come from.</summary>
    (List<Col>, List<object[]>) Query(List<Tok> rw, Scope sc, bool noRows)
    {
        using var cmd = Cmd(rw, sc);
        using var r = cmd.ExecuteReader();
        var cols = new List<Col>();
        System.Data.DataTable schema = null;
        try { schema = r.GetSchemaTable(); } catch { }
        for (int i = 0; i < r.FieldCount; i++)
        {
            var c = new Col { Name = r.GetName(i) };
            string bt = schema?.Rows[i]["BaseTableName"] as string, bc = schema?.Rows[i]["BaseColumnName"] as string;
            if (!string.IsNullOrEmpty(bt) && !string.IsNullOrEmpty(bc))
            {
                var def = TableInfo(bt).FirstOrDefault(x => x.Name.Equals(bc, StringComparison.OrdinalIgnoreCase));
                if (def != null)
                {
                    c.DeclType = def.Type; c.BaseTable = bt; c.BaseColumn = def.Name; c.IsKey = def.Pk; c.IsIdentity = def.Identity; c.Nullable = !def.NotNull && !def.Identity;
                }
            }
            else if (c.Name.Contains('(') || c.Name.Contains(' ') && !c.Name.Contains('"')) c.Name = Regex.IsMatch(c.Name, @"^[\w ]+$") ? c.Name : "";
            cols.Add(c);
        }
        var rows = new List<object[]>();
        if (!noRows)
            while (r.Read())
            {
                var row = new object[r.FieldCount];
                for (int i = 0; i < row.Length; i++) row[i] = r.IsDBNull(i) ? null : r.GetValue(i);
                rows.Add(row);
            }
        return (cols, rows);
    }

    public List<ColDef> TableInfo(string table)
    {
        if (tableInfo.TryGetValue(table, out var l)) return l;
        l = new List<ColDef>();
        using (var cmd = Conn().CreateCommand())
        {
            cmd.CommandText = "SELECT name, type, \"notnull\", pk FROM pragma_table_info(@t)";
            cmd.Parameters.AddWithValue("@t", table);
            using var r = cmd.ExecuteReader();
            while (r.Read()) l.Add(new ColDef { Name = r.GetString(0), Type = r.GetString(1), NotNull = r.GetInt64(2) != 0, Pk = r.GetInt64(3) != 0 });
        }
        if (!l.Any(c => c.Pk))
        {   // no primary key: the first unique index stands for it (ALTER TABLE ADD CONSTRAINT ... PRIMARY KEY / UNIQUE)
            using var cmd = Conn().CreateCommand();
            cmd.CommandText = "SELECT ii.name FROM pragma_index_list(@t) il JOIN pragma_index_info(il.name) ii WHERE il.\"unique\" = 1 AND il.seq = (SELECT min(seq) FROM pragma_index_list(@t) WHERE \"unique\" = 1)";
            cmd.Parameters.AddWithValue("@t", table);
            try
            {
                using var r = cmd.ExecuteReader();
                while (r.Read()) { var n = r.GetString(0); var c = l.FirstOrDefault(x => x.Name.Equals(n, StringComparison.OrdinalIgnoreCase)); if (c != null) c.Pk = true; }
            }
            catch (SqliteException) { }
        }
        using (var cmd = Conn().CreateCommand())
        {
            cmd.CommandText = "SELECT col FROM main.__identity WHERE tbl = @t";
            cmd.Parameters.AddWithValue("@t", table);
            var id = cmd.ExecuteScalar() as string;
            if (id != null) foreach (var c in l) if (c.Name.Equals(id, StringComparison.OrdinalIgnoreCase)) c.Identity = true;
        }
        tableInfo[table] = l;
        return l;
    }

    // ---------------- INSERT / UPDATE / DELETE ----------------

    void Insert(List<Tok> toks, Scope sc, IOutput o)
    {
        var t = new List<Tok>(toks);
        if (t.Count > 1 && t[1].Is("BULK")) { InsertBulk(t); return; }
        if (!t[1].Is("INTO")) t.Insert(1, Tok.W("INTO"));
        int nameEnd = 2;
        while (nameEnd < t.Count && (t[nameEnd].IsName || t[nameEnd].IsOp(".")) && !t[nameEnd].Is("VALUES") && !t[nameEnd].Is("SELECT") && !t[nameEnd].Is("DEFAULT")) nameEnd++;
        var table = Rewrite.Apply(t.GetRange(2, nameEnd - 2), this);
        int ex = TopLevel(t, nameEnd, "EXEC", "EXECUTE");
        if (ex > 0)
        {   // INSERT INTO t [(cols)] EXEC proc ...: the procedure's result rows go into the table
            var cap = new Capture();
            ExecStatement(t.GetRange(ex + 1, t.Count - ex - 1), sc, cap);
            List<string> cl = nameEnd < ex && t[nameEnd].IsOp("(") ? Rewrite.Args(t, nameEnd, Rewrite.Close(t, nameEnd)).Select(a => t[a.a].T).ToList()
                : TableInfo(table[^1].T).Where(c => !c.Identity).Select(c => c.Name).ToList();
            var rows = cap.Rows ?? new List<object[]>();
            if (fmtonly) return;
            InsertRows(Rewrite.Render(table), cl, rows);
            Count(o, rows.Count, CmdInsert);
            return;
        }
        if (fmtonly) return;
        var rw = Rewrite.Apply(t, this);
        int n = NonQuery(rw, sc);
        var id = TableInfo(table[^1].T).FirstOrDefault(c => c.Identity);
        if (id != null)
        {
            using var cmd = Conn().CreateCommand();
            cmd.CommandText = "SELECT cur FROM main.__identity WHERE tbl = @t";
            cmd.Parameters.AddWithValue("@t", table[^1].T);
            if (cmd.ExecuteScalar() is long l) LastIdentity = l;
        }
        Count(o, n, CmdInsert);
    }

    class Capture : IOutput
    {
        public List<object[]> Rows;
        /// <summary>
        /// Only the first result set the procedure returns is kept for INSERT ... EXEC. SQL Server
        /// inserts the rows of every result set the procedure produces.
        /// </summary>
        public void Result(List<Col> cols, List<object[]> rows, bool browse) { Rows ??= rows; }
        public void Done(long? count, ushort curCmd) { }
        public void Database(string n, string o) { }
    }

    /// <summary>A FROM clause split into its table references and join conditions.</summary>
    class FromItem { public List<Tok> Table; public string Alias; public List<Tok> JoinKw; public List<Tok> On; }

    static List<FromItem> ParseFrom(List<Tok> f)
    {
        var r = new List<FromItem>(); int i = 0;
        while (i < f.Count)
        {
            var it = new FromItem { JoinKw = new List<Tok>() };
            while (i < f.Count && (f[i].IsOp(",") || f[i].Is("INNER") || f[i].Is("LEFT") || f[i].Is("RIGHT") || f[i].Is("FULL") || f[i].Is("OUTER") || f[i].Is("CROSS") || f[i].Is("JOIN")))
                it.JoinKw.Add(f[i++]);
            int s = i;
            if (i < f.Count && f[i].IsOp("(")) i = Rewrite.Close(f, i) + 1;
            else while (i < f.Count && (f[i].IsName || f[i].IsOp(".")) && !IsFromKw(f[i])) { i++; if (i < f.Count && f[i - 1].IsName && !f[i].IsOp(".")) break; }
            it.Table = f.GetRange(s, i - s);
            if (i < f.Count && f[i].Is("AS")) i++;
            if (i < f.Count && f[i].IsName && !IsFromKw(f[i])) it.Alias = f[i++].T;
            if (i < f.Count && f[i].Is("ON"))
            {
                int s2 = ++i, d = 0;
                while (i < f.Count && !(d == 0 && (f[i].IsOp(",") || IsFromKw(f[i]) && !f[i].Is("ON")))) { if (f[i].IsOp("(")) d++; if (f[i].IsOp(")")) d--; i++; }
                it.On = f.GetRange(s2, i - s2);
            }
            if (it.Table.Count == 0) throw new SqlError(102, "Incorrect syntax in FROM clause: " + Rewrite.Render(f));
            r.Add(it);
        }
        return r;
    }

    static bool IsFromKw(Tok t) => t.K == TK.Word && t.U is "INNER" or "LEFT" or "RIGHT" or "FULL" or "OUTER" or "CROSS" or "JOIN" or "ON" or "WHERE";

    static List<Tok> RenderFrom(List<FromItem> items)
    {
        var r = new List<Tok>();
        foreach (var it in items)
        {
            r.AddRange(it.JoinKw); r.AddRange(it.Table);
            if (it.Alias != null) { r.Add(Tok.W("AS")); r.Add(Tok.Q(it.Alias)); }
            if (it.On != null) { r.Add(Tok.W("ON")); r.AddRange(it.On); }
        }
        return r;
    }

    static bool Names(FromItem it, string n) =>
        (it.Alias != null && it.Alias.Equals(n, StringComparison.OrdinalIgnoreCase)) || (it.Table.Count > 0 && it.Table[^1].T.Equals(n, StringComparison.OrdinalIgnoreCase));

    void Update(List<Tok> toks, Scope sc, IOutput o)
    {
        var t = Rewrite.Apply(toks, this);
        int setAt = TopLevel(t, 1, "SET");
        if (setAt < 0) throw new SqlError(102, "Incorrect syntax near UPDATE: " + Rewrite.Render(toks));
        var target = t.GetRange(1, setAt - 1);
        int fromAt = TopLevel(t, setAt + 1, "FROM");
        int whereAt = TopLevel(t, fromAt > 0 ? fromAt : setAt + 1, "WHERE");
        int setEnd = fromAt > 0 ? fromAt : whereAt > 0 ? whereAt : t.Count;
        var sets = t.GetRange(setAt + 1, setEnd - setAt - 1);
        // SET a.col = ... -> SET col = ...
        var setItems = Rewrite.Args(new List<Tok>(sets.Prepend(Tok.O("(")).Append(Tok.O(")"))), 0, sets.Count + 1);
        var sb = new List<Tok>(); var body = new List<Tok>(sets.Prepend(Tok.O("(")).Append(Tok.O(")")));
        foreach (var (a, b) in setItems)
        {
            if (sb.Count > 0) sb.Add(Tok.O(","));
            var item = body.GetRange(a, b - a);
            while (item.Count > 3 && item[0].IsName && item[1].IsOp(".") && item[2].IsName) item.RemoveRange(0, 2);
            // SET @variable = ... inside an UPDATE is refused here. SQL Server assigns the
            // variable for each updated row.
            if (item.Count > 1 && item[0].K == TK.Var && item[1].IsOp("=")) throw new SqlError(50000, "UPDATE ... SET @variable = ... is not supported by this server. Statement: " + Rewrite.Render(toks));
            if (item.Count > 2 && item[1].K == TK.Op && item[1].T is "+=" or "-=" or "*=" or "/=")
            { var op = item[1].T[..1]; var lhs = item[0]; item.RemoveAt(1); item.InsertRange(1, new[] { Tok.O("="), lhs, Tok.O(op) }); }
            sb.AddRange(item);
        }
        var where = whereAt > 0 ? t.GetRange(whereAt + 1, t.Count - whereAt - 1) : null;
        var q = new List<Tok> { Tok.W("UPDATE") };
        if (fromAt < 0) { q.AddRange(target); q.Add(Tok.W("SET")); q.AddRange(sb); }
        else
        {
            var items = ParseFrom(t.GetRange(fromAt + 1, (whereAt > 0 ? whereAt : t.Count) - fromAt - 1));
            string tn = target[^1].T;
            int ti = items.FindIndex(x => Names(x, tn));
            var extraConds = new List<List<Tok>>();
            if (ti < 0) { q.AddRange(target); }
            else
            {
                var tgt = items[ti];
                q.AddRange(tgt.Table);
                if (tgt.Alias != null) { q.Add(Tok.W("AS")); q.Add(Tok.Q(tgt.Alias)); }
                if (tgt.On != null) extraConds.Add(tgt.On);
                items.RemoveAt(ti);
                if (items.Count > 0 && ti == 0)
                {
                    if (items[0].On != null) extraConds.Add(items[0].On);
                    items[0].On = null; items[0].JoinKw.Clear();
                }
            }
            q.Add(Tok.W("SET")); q.AddRange(sb);
            if (items.Count > 0) { q.Add(Tok.W("FROM")); q.AddRange(RenderFrom(items)); }
            foreach (var c in extraConds)
            {
                var w = new List<Tok> { Tok.O("(") }; w.AddRange(c); w.Add(Tok.O(")"));
                if (where != null) { w.Add(Tok.W("AND")); w.Add(Tok.O("(")); w.AddRange(where); w.Add(Tok.O(")")); }
                where = w;
            }
        }
        if (where != null) { q.Add(Tok.W("WHERE")); q.AddRange(where); }
        if (fmtonly) return;
        Count(o, NonQuery(q, sc), CmdUpdate);
    }

    void Delete(List<Tok> toks, Scope sc, IOutput o)
    {
        var t = Rewrite.Apply(toks, this);
        int i = 1; List<Tok> target = null;
        if (!t[i].Is("FROM"))
        {
            int s = i; while (i < t.Count && (t[i].IsName || t[i].IsOp(".")) && !t[i].Is("FROM") && !t[i].Is("WHERE")) i++;
            target = t.GetRange(s, i - s);
        }
        var q = new List<Tok>();
        if (i < t.Count && t[i].Is("FROM"))
        {
            int whereAt = TopLevel(t, i + 1, "WHERE");
            var items = ParseFrom(t.GetRange(i + 1, (whereAt > 0 ? whereAt : t.Count) - i - 1));
            if (target == null && items.Count == 1 && items[0].Alias == null) { q.AddRange(t); }
            else
            {
                var tn = target != null ? target[^1].T : items[0].Alias ?? items[0].Table[^1].T;
                var tgt = items.FirstOrDefault(x => Names(x, tn)) ?? throw new SqlError(208, $"Invalid object name '{tn}'.");
                string alias = tgt.Alias ?? tgt.Table[^1].T;
                q.Add(Tok.W("DELETE")); q.Add(Tok.W("FROM")); q.AddRange(tgt.Table);
                q.AddRange(Lexer.Lex("WHERE rowid IN (SELECT")); q.Add(Tok.Q(alias)); q.AddRange(Lexer.Lex(". rowid FROM"));
                q.AddRange(RenderFrom(items));
                if (whereAt > 0) q.AddRange(t.GetRange(whereAt, t.Count - whereAt));
                q.Add(Tok.O(")"));
            }
        }
        else
        {
            q.Add(Tok.W("DELETE")); q.Add(Tok.W("FROM")); q.AddRange(target ?? new List<Tok>()); q.AddRange(t.GetRange(i, t.Count - i));
        }
        if (fmtonly) return;
        Count(o, NonQuery(q, sc), CmdDelete);
    }

    // ---------------- DDL ----------------

    void Create(List<Tok> toks, Scope sc, IOutput o)
    {
        var t = Rewrite.Apply(toks, this);
        int i = 1;
        bool unique = false;
        while (i < t.Count && (t[i].Is("UNIQUE") || t[i].Is("CLUSTERED") || t[i].Is("NONCLUSTERED"))) { if (t[i].Is("UNIQUE")) unique = true; i++; }
        if (t[i].Is("TABLE")) { CreateTable(t, i + 1); tableInfo.Clear(); o.Done(null, 0); return; }
        if (t[i].Is("INDEX"))
        {   // CREATE [UNIQUE] INDEX name ON table (cols) [INCLUDE (...)] [WITH (...)] [ON fg]
            string name = t[i + 1].T; int on = i + 2;
            if (!t[on].Is("ON")) throw new SqlError(102, "Incorrect syntax near CREATE INDEX.");
            int open = on + 1; while (open < t.Count && !t[open].IsOp("(")) open++;
            var table = t.GetRange(on + 1, open - on - 1); int close = Rewrite.Close(t, open);
            var cols = t.GetRange(open, close - open + 1);
            int wAt = TopLevel(t, close + 1, "WHERE");
            var q = new List<Tok> { Tok.W("CREATE") }; if (unique) q.Add(Tok.W("UNIQUE"));
            q.Add(Tok.W("INDEX")); q.Add(Tok.Q(table[^1].T + "__" + name)); q.Add(Tok.W("ON")); q.AddRange(table); q.AddRange(cols);
            if (wAt > 0) q.AddRange(t.GetRange(wAt, t.Count - wAt));
            NonQuery(q, sc); tableInfo.Clear(); o.Done(null, 0); return;
        }
        if (t[i].Is("VIEW"))
        {
            Raw(Conn(), Rewrite.Render(t)); o.Done(null, 0); return;
        }
        throw new SqlError(102, "Incorrect syntax near 'CREATE': " + Rewrite.Render(toks));
    }

    static readonly HashSet<string> ConstraintStart = new(StringComparer.OrdinalIgnoreCase) { "CONSTRAINT", "PRIMARY", "UNIQUE", "FOREIGN", "CHECK", "INDEX" };

    void CreateTable(List<Tok> t, int at)
    {
        int open = at; while (open < t.Count && !t[open].IsOp("(")) open++;
        var nameToks = t.GetRange(at, open - at);
        string name = nameToks[^1].T; bool temp = name.StartsWith("#");
        int close = Rewrite.Close(t, open);
        var defs = new List<string>(); (string col, long seed, long incr)? ident = null;
        foreach (var (a, b) in Rewrite.Args(t, open, close))
        {
            var d = t.GetRange(a, b - a);
            if (d.Count == 0) continue;
            if (ConstraintStart.Contains(d[0].T) && d[0].K == TK.Word)
            {
                var tc = TableConstraint(d);
                if (tc != null) defs.Add(tc);
                continue;
            }
            var (def, id) = ColumnDef(d);
            defs.Add(def);
            if (id != null) ident = (d[0].T, id.Value.seed, id.Value.incr);
        }
        Raw(Conn(), $"CREATE {(temp ? "TEMP " : "")}TABLE {Rewrite.Render(nameToks)} ({string.Join(", ", defs)})");
        // IDENTITY on a # temporary table is parsed but not tracked. Because ColumnDef also drops
        // NOT NULL for identity columns, an insert without a value leaves NULL in it. SQL Server
        // numbers identity columns in temporary tables as it does in permanent ones.
        if (ident != null && !temp) AddIdentity(name, ident.Value.col, ident.Value.seed, ident.Value.incr);
        DateTriggers(name);
    }

    static bool IsDateType(string type) => Regex.IsMatch(type ?? "", @"^\s*(datetime|date|smalldatetime|datetime2|datetimeoffset)\b", RegexOptions.IgnoreCase);

    /// <summary>Date columns hold one text form (yyyy-MM-dd HH:mm:ss[.fff]) whatever literal was written, as SQL Server converts on write.</summary>
    void DateTriggers(string table)
    {
        tableInfo.Remove(table);
        var cols = TableInfo(table).Where(c => IsDateType(c.Type)).Select(c => "\"" + c.Name.Replace("\"", "\"\"") + "\"").ToList();
        string qt = table.Replace("\"", "\"\"");
        Raw(Conn(), $"DROP TRIGGER IF EXISTS \"__dti_{qt}\"; DROP TRIGGER IF EXISTS \"__dtu_{qt}\";");
        if (cols.Count == 0) return;
        string when = string.Join(" OR ", cols.Select(c => $"NEW.{c} IS NOT __normdate(NEW.{c})"));
        string body = string.Join(" ", cols.Select(c => $"UPDATE \"{qt}\" SET {c} = __normdate({c}) WHERE rowid = NEW.rowid AND {c} IS NOT __normdate({c});"));
        Raw(Conn(), $"CREATE TRIGGER \"__dti_{qt}\" AFTER INSERT ON \"{qt}\" FOR EACH ROW WHEN {when} BEGIN {body} END; " +
                    $"CREATE TRIGGER \"__dtu_{qt}\" AFTER UPDATE ON \"{qt}\" FOR EACH ROW WHEN {when} BEGIN {body} END;");
    }

    static string TableConstraint(List<Tok> d)
    {
        var r = new List<Tok>();
        for (int i = 0; i < d.Count; i++)
        {
            if (d[i].Is("CLUSTERED") || d[i].Is("NONCLUSTERED")) continue;
            if (d[i].Is("WITH") && i + 1 < d.Count && d[i + 1].IsOp("(")) { i = Rewrite.Close(d, i + 1); continue; }
            if (d[i].Is("ON") && i + 1 < d.Count && (d[i + 1].IsName && !d[i + 1].Is("DELETE") && !d[i + 1].Is("UPDATE"))) { i++; continue; }
            if (d[i].Is("INDEX")) return null;
            r.Add(d[i]);
        }
        return Rewrite.Render(r);
    }

    /// <summary>A column definition as SQLite takes it; IDENTITY is returned apart and kept by triggers.</summary>
    static (string def, (long seed, long incr)? ident) ColumnDef(List<Tok> d)
    {
        var sb = new StringBuilder(Rewrite.Render(new[] { d[0].K == TK.Word ? Tok.Q(d[0].T) : d[0] }));
        int i = 1; var ty = new List<Tok>();
        if (i < d.Count && d[i].Is("AS"))
        {   // computed column
            throw new SqlError(50000, $"Computed column '{d[0].T}' is not supported by this server.");
        }
        while (i < d.Count && (d[i].IsName || d[i].K == TK.Word) && !IsColKw(d[i])) ty.Add(d[i++]);
        if (i < d.Count && d[i].IsOp("(")) { int c = Rewrite.Close(d, i); ty.AddRange(d.GetRange(i, c - i + 1)); i = c + 1; }
        string type = Rewrite.TypeText(ty);
        if (type.Length == 0) type = "sql_variant";
        sb.Append(' ').Append(type);
        (long, long)? ident = null; bool notNull = false; bool collate = Rewrite.IsTextType(type);
        var rest = new StringBuilder();
        for (; i < d.Count; i++)
        {
            var k = d[i];
            if (k.Is("IDENTITY"))
            {
                long seed = 1, incr = 1;
                if (i + 1 < d.Count && d[i + 1].IsOp("("))
                {
                    int c = Rewrite.Close(d, i + 1); var args = Rewrite.Args(d, i + 1, c);
                    if (args.Count > 0) seed = long.Parse(Rewrite.Render(d.GetRange(args[0].a, args[0].b - args[0].a)).Replace(" ", ""), CultureInfo.InvariantCulture);
                    if (args.Count > 1) incr = long.Parse(Rewrite.Render(d.GetRange(args[1].a, args[1].b - args[1].a)).Replace(" ", ""), CultureInfo.InvariantCulture);
                    i = c;
                }
                ident = (seed, incr); continue;
            }
            if (k.Is("NOT") && i + 1 < d.Count && d[i + 1].Is("NULL")) { notNull = true; i++; continue; }
            if (k.Is("NULL")) continue;
            // A declared COLLATE clause is dropped, and every text column gets NOCASE further
            // down. So a case-sensitive collation such as Latin1_General_CS_AS still compares
            // case-insensitively here, unlike SQL Server, which honors the declared collation.
            if (k.Is("COLLATE")) { i++; continue; }
            if (k.Is("CLUSTERED") || k.Is("NONCLUSTERED") || k.Is("ROWGUIDCOL") || k.Is("SPARSE") || k.Is("FILESTREAM")) continue;
            if (k.Is("CONSTRAINT")) { i++; continue; }
            if (k.Is("DEFAULT"))
            {
                int s = ++i;
                if (i < d.Count && d[i].IsOp("(")) i = Rewrite.Close(d, i);
                else if (i < d.Count && (d[i].IsOp("-") || d[i].IsOp("+"))) i++;
                var ex = d.GetRange(s, i - s + 1);
                rest.Append(" DEFAULT (").Append(Rewrite.Render(ex)).Append(')');
                continue;
            }
            if (k.Is("WITH") && i + 1 < d.Count && d[i + 1].IsOp("(")) { i = Rewrite.Close(d, i + 1); continue; }
            rest.Append(' ').Append(Rewrite.Render(new[] { k }));
        }
        if (collate) sb.Append(" COLLATE NOCASE");
        if (notNull && ident == null) sb.Append(" NOT NULL");
        sb.Append(rest);
        return (sb.ToString(), ident);
    }

    static bool IsColKw(Tok t) => t.K == TK.Word && t.U is "NOT" or "NULL" or "IDENTITY" or "DEFAULT" or "CONSTRAINT" or "PRIMARY" or "UNIQUE" or "COLLATE" or "REFERENCES" or "CHECK" or "ROWGUIDCOL" or "CLUSTERED" or "NONCLUSTERED" or "FOREIGN" or "SPARSE" or "WITH";

    void AddIdentity(string table, string col, long seed, long incr)
    {
        string qt = table.Replace("\"", "\"\""), qc = col.Replace("\"", "\"\""), lt = table.Replace("'", "''");
        using var cmd = Conn().CreateCommand();
        cmd.CommandText = "INSERT OR REPLACE INTO main.__identity(tbl, col, seed, incr, cur) VALUES (@t, @c, @s, @i, NULL)";
        cmd.Parameters.AddWithValue("@t", table); cmd.Parameters.AddWithValue("@c", col); cmd.Parameters.AddWithValue("@s", seed); cmd.Parameters.AddWithValue("@i", incr);
        cmd.ExecuteNonQuery();
        Raw(Conn(), $@"CREATE TRIGGER ""__ident_{qt}"" AFTER INSERT ON ""{qt}"" FOR EACH ROW WHEN NEW.""{qc}"" IS NULL BEGIN
 UPDATE __identity SET cur = CASE WHEN cur IS NULL THEN seed ELSE cur + incr END WHERE tbl = '{lt}';
 UPDATE ""{qt}"" SET ""{qc}"" = (SELECT cur FROM __identity WHERE tbl = '{lt}') WHERE rowid = NEW.rowid; END;
CREATE TRIGGER ""__identx_{qt}"" AFTER INSERT ON ""{qt}"" FOR EACH ROW WHEN NEW.""{qc}"" IS NOT NULL AND NOT EXISTS(SELECT 1 FROM __identity WHERE tbl = '{lt}' AND cur IS NOT NULL AND cur >= NEW.""{qc}"") BEGIN
 UPDATE __identity SET cur = NEW.""{qc}"" WHERE tbl = '{lt}'; END;");
    }

    void Alter(List<Tok> toks, Scope sc, IOutput o)
    {
        var t = Rewrite.Apply(toks, this);
        if (!t[1].Is("TABLE")) throw new SqlError(102, "Incorrect syntax near 'ALTER': " + Rewrite.Render(toks));
        int i = 2; int s = i;
        while (i < t.Count && (t[i].IsName || t[i].IsOp(".")) && !(t[i].K == TK.Word && t[i].U is "ADD" or "ALTER" or "DROP" or "WITH" or "NOCHECK" or "CHECK")) i++;
        var nameToks = t.GetRange(s, i - s); string table = nameToks[^1].T;
        string tn = Rewrite.Render(nameToks);
        if (t[i].Is("WITH")) i += 2; // WITH CHECK / NOCHECK
        tableInfo.Clear();
        switch (t[i].U)
        {
            case "ADD":
            {
                var rest = new List<Tok> { Tok.O("(") }; rest.AddRange(t.GetRange(i + 1, t.Count - i - 1)); rest.Add(Tok.O(")"));
                foreach (var (a, b) in Rewrite.Args(rest, 0, rest.Count - 1))
                {
                    var d = rest.GetRange(a, b - a);
                    if (d[0].Is("COLUMN")) d.RemoveAt(0);
                    if (d[0].K == TK.Word && ConstraintStart.Contains(d[0].T)) { AddConstraint(table, tn, d); continue; }
                    var (def, ident) = ColumnDef(d);
                    string col = d[0].T;
                    var m = Regex.Match(def, @"^(""(?:[^""]|"""")*""\s+\S+(?:\([^)]*\))?(?: COLLATE NOCASE)?)(.*)$");
                    string plain = m.Success ? m.Groups[1].Value : def, extra = m.Success ? m.Groups[2].Value : "";
                    Raw(Conn(), $"ALTER TABLE {tn} ADD COLUMN {plain}");
                    if (extra.Trim().Length > 0)
                    {
                        var dm = Regex.Match(extra, @"DEFAULT (\((?>[^()]+|\((?<d>)|\)(?<-d>))*\))");
                        // rows already there get NULL (or the default when NOT NULL), stored in the row before the default goes into the schema
                        Raw(Conn(), $"UPDATE {tn} SET \"{col.Replace("\"", "\"\"")}\" = {(dm.Success && extra.Contains("NOT NULL") ? dm.Groups[1].Value : "NULL")}");
                        PatchColumn(table, col, def);
                    }
                    if (IsDateType(def.Substring(def.IndexOf(' ') + 1))) { tableInfo.Clear(); DateTriggers(table); }
                    if (ident != null) { Raw(Conn(), $"UPDATE {tn} SET \"{col}\" = {ident.Value.seed - ident.Value.incr} + rowid * {ident.Value.incr}"); AddIdentity(table, col, ident.Value.seed, ident.Value.incr); Raw(Conn(), $"UPDATE __identity SET cur = (SELECT max(\"{col}\") FROM {tn}) WHERE tbl = '{table.Replace("'", "''")}'"); }
                }
                break;
            }
            case "ALTER":
            {
                int c = i + 1; if (t[c].Is("COLUMN")) c++;
                var d = t.GetRange(c, t.Count - c);
                var cur = TableInfo(table).FirstOrDefault(x => x.Name.Equals(d[0].T, StringComparison.OrdinalIgnoreCase))
                    ?? throw new SqlError(4924, $"ALTER TABLE ALTER COLUMN failed because column '{d[0].T}' does not exist in table '{table}'.");
                var (def, _) = ColumnDef(d);
                PatchColumn(table, cur.Name, def, keepDefault: true);
                tableInfo.Clear(); DateTriggers(table);
                break;
            }
            case "DROP":
            {
                int c = i + 1;
                if (t[c].Is("CONSTRAINT"))
                {
                    string cn = t[c + 1].T;
                    // Only an index named after the constraint is dropped, so a default added by
                    // ADD CONSTRAINT ... DEFAULT stays in the column definition. SQL Server's DROP
                    // CONSTRAINT also removes default, check and foreign key constraints.
                    try { Raw(Conn(), $"DROP INDEX IF EXISTS \"{(table + "__" + cn).Replace("\"", "\"\"")}\""); } catch (SqliteException) { }
                    break;
                }
                if (t[c].Is("COLUMN")) c++;
                var rest = new List<Tok> { Tok.O("(") }; rest.AddRange(t.GetRange(c, t.Count - c)); rest.Add(Tok.O(")"));
                foreach (var (a, b) in Rewrite.Args(rest, 0, rest.Count - 1)) Raw(Conn(), $"ALTER TABLE {tn} DROP COLUMN {Rewrite.Render(rest.GetRange(a, b - a))}");
                break;
            }
            // CHECK CONSTRAINT and NOCHECK CONSTRAINT do nothing here. In SQL Server they enable
            // or disable checking of foreign key and check constraints.
            case "CHECK": case "NOCHECK": break;
            default: throw new SqlError(102, "Incorrect syntax near ALTER TABLE: " + Rewrite.Render(toks));
        }
        tableInfo.Clear();
        o.Done(null, 0);
    }

    void AddConstraint(string table, string tn, List<Tok> d)
    {
        int i = 0; string cname = null;
        if (d[0].Is("CONSTRAINT")) { cname = d[1].T; i = 2; }
        if (d[i].Is("PRIMARY") || d[i].Is("UNIQUE"))
        {
            int open = i; while (open < d.Count && !d[open].IsOp("(")) open++;
            int close = Rewrite.Close(d, open);
            var cols = Rewrite.Args(d, open, close).Select(x => Rewrite.Render(d.GetRange(x.a, x.b - x.a).Where(k => !k.Is("ASC") && !k.Is("DESC")))).ToList();
            Raw(Conn(), $"CREATE UNIQUE INDEX \"{(table + "__" + (cname ?? "pk")).Replace("\"", "\"\"")}\" ON {tn} ({string.Join(", ", cols)})");
        }
        else if (d[i].Is("DEFAULT"))
        {   // DEFAULT (expr) FOR col
            int forAt = d.FindIndex(x => x.Is("FOR"));
            var ex = d.GetRange(i + 1, forAt - i - 1); string col = d[forAt + 1].T;
            var cur = TableInfo(table).FirstOrDefault(x => x.Name.Equals(col, StringComparison.OrdinalIgnoreCase)) ?? throw new SqlError(1752, $"Column '{col}' in table '{table}' is invalid for creating a default constraint.");
            PatchColumn(table, cur.Name, $"\"{cur.Name.Replace("\"", "\"\"")}\" {cur.Type}{(Rewrite.IsTextType(cur.Type) ? " COLLATE NOCASE" : "")}{(cur.NotNull ? " NOT NULL" : "")} DEFAULT ({Rewrite.Render(ex)})", keepDefault: false);
        }
        // FOREIGN KEY / CHECK constraints are accepted without being enforced
    }

    /// <summary>Replaces one column's definition in the stored CREATE TABLE text (SQLite has no ALTER COLUMN).</summary>
    void PatchColumn(string table, string col, string newDef, bool keepDefault = false)
    {
        var c = Conn();
        string schema = "main";
        using var cmd = c.CreateCommand();
        cmd.CommandText = "SELECT sql, 'main' FROM main.sqlite_master WHERE type='table' AND name = @t COLLATE NOCASE UNION ALL SELECT sql, 'temp' FROM temp.sqlite_master WHERE type='table' AND name = @t COLLATE NOCASE";
        cmd.Parameters.AddWithValue("@t", table);
        string sql = null;
        using (var r = cmd.ExecuteReader()) if (r.Read()) { sql = r.GetString(0); schema = r.GetString(1); }
        if (sql == null) throw new SqlError(4902, $"Cannot find the object \"{table}\" because it does not exist or you do not have permissions.");
        var t = Lexer.Lex(sql); int open = t.FindIndex(x => x.IsOp("(")); int close = Rewrite.Close(t, open);
        foreach (var (a, b) in Rewrite.Args(t, open, close))
        {
            if (!t[a].IsName || !t[a].T.Equals(col, StringComparison.OrdinalIgnoreCase)) continue;
            string def = newDef;
            if (keepDefault)
            {
                for (int k = a; k < b; k++)
                    if (t[k].Is("DEFAULT")) { def += " " + sql.Substring(t[k].S, t[b - 1].E - t[k].S); break; }
                for (int k = a; k < b; k++) if (t[k].Is("PRIMARY")) { def += " PRIMARY KEY"; break; }
            }
            string newSql = sql.Substring(0, t[a].S) + def + sql.Substring(t[b - 1].E);
            long ver;
            using (var v = c.CreateCommand()) { v.CommandText = $"PRAGMA {schema}.schema_version"; ver = Convert.ToInt64(v.ExecuteScalar()); }
            using var up = c.CreateCommand();
            up.CommandText = $"PRAGMA writable_schema=ON; UPDATE {schema}.sqlite_master SET sql = @s WHERE type='table' AND name = @t COLLATE NOCASE; PRAGMA {schema}.schema_version = {ver + 1}; PRAGMA writable_schema=OFF;";
            up.Parameters.AddWithValue("@s", newSql); up.Parameters.AddWithValue("@t", table);
            up.ExecuteNonQuery();
            using (var chk = c.CreateCommand()) { chk.CommandText = $"SELECT count(*) FROM {schema}.\"{table.Replace("\"", "\"\"")}\" LIMIT 0"; chk.ExecuteScalar(); }
            return;
        }
        throw new SqlError(4924, $"Column '{col}' does not exist in table '{table}'.");
    }

    void Drop(List<Tok> toks, Scope sc, IOutput o)
    {
        var t = Rewrite.Apply(toks, this);
        string what = t[1].U; int i = 2;
        bool ifExists = i + 1 < t.Count && t[i].Is("IF") && t[i + 1].Is("EXISTS"); if (ifExists) i += 2;
        var rest = new List<Tok> { Tok.O("(") }; rest.AddRange(t.GetRange(i, t.Count - i)); rest.Add(Tok.O(")"));
        foreach (var (a, b) in Rewrite.Args(rest, 0, rest.Count - 1))
        {
            var n = rest.GetRange(a, b - a); string name = n.Count > 0 ? n[^1].T : "";
            switch (what)
            {
                case "TABLE":
                    if (!ObjectExists(name, "table")) { if (ifExists) continue; throw new SqlError(3701, $"Cannot drop the table '{name}', because it does not exist or you do not have permission."); }
                    Raw(Conn(), "DROP TABLE " + Rewrite.Render(n));
                    using (var cmd = Conn().CreateCommand()) { cmd.CommandText = "DELETE FROM main.__identity WHERE tbl = @t"; cmd.Parameters.AddWithValue("@t", name); cmd.ExecuteNonQuery(); }
                    break;
                case "VIEW":
                    if (!ObjectExists(name, "view")) { if (ifExists) continue; throw new SqlError(3701, $"Cannot drop the view '{name}', because it does not exist or you do not have permission."); }
                    Raw(Conn(), "DROP VIEW " + Rewrite.Render(n)); break;
                case "PROC": case "PROCEDURE":
                {
                    using var cmd = Conn().CreateCommand(); cmd.CommandText = "DELETE FROM main.__procedures WHERE name = @n"; cmd.Parameters.AddWithValue("@n", name);
                    if (cmd.ExecuteNonQuery() == 0 && !ifExists) throw new SqlError(3701, $"Cannot drop the procedure '{name}', because it does not exist or you do not have permission.");
                    break;
                }
                case "INDEX":
                {   // DROP INDEX table.name | name ON table
                    string idx; int on = n.FindIndex(x => x.Is("ON"));
                    if (on > 0) idx = n[on + 1 < n.Count ? n.Count - 1 : 0].T + "__" + n[on - 1].T;
                    else idx = n.Count >= 3 ? n[^3].T + "__" + n[^1].T : name;
                    Raw(Conn(), $"DROP INDEX {(ifExists ? "IF EXISTS " : "")}\"{idx.Replace("\"", "\"\"")}\"");
                    break;
                }
                default: throw new SqlError(102, $"Incorrect syntax near 'DROP {what}'.");
            }
        }
        tableInfo.Clear();
        o.Done(null, 0);
    }

    bool ObjectExists(string name, string type)
    {
        using var cmd = Conn().CreateCommand();
        cmd.CommandText = "SELECT count(*) FROM (SELECT name, type FROM main.sqlite_master UNION ALL SELECT name, type FROM temp.sqlite_master) WHERE type = @y AND name = @n COLLATE NOCASE";
        cmd.Parameters.AddWithValue("@n", name); cmd.Parameters.AddWithValue("@y", type);
        return Convert.ToInt64(cmd.ExecuteScalar()) > 0;
    }

    void Truncate(List<Tok> toks, Scope sc, IOutput o)
    {
        var t = Rewrite.Apply(toks, this);
        int i = t[1].Is("TABLE") ? 2 : 1;
        var n = t.GetRange(i, t.Count - i);
        if (!ObjectExists(n[^1].T, "table")) throw new SqlError(4701, $"Cannot find the object \"{n[^1].T}\" because it does not exist or you do not have permissions.");
        if (fmtonly) return;
        Raw(Conn(), "DELETE FROM " + Rewrite.Render(n));
        using (var cmd = Conn().CreateCommand()) { cmd.CommandText = "UPDATE main.__identity SET cur = NULL WHERE tbl = @t"; cmd.Parameters.AddWithValue("@t", n[^1].T); cmd.ExecuteNonQuery(); }
        o.Done(null, 0);
    }

    // ---------------- procedures ----------------

    void DefineProc(ProcDefNode pd, IOutput o)
    {
        using var cmd = Conn().CreateCommand();
        cmd.CommandText = "SELECT count(*) FROM main.__procedures WHERE name = @n";
        cmd.Parameters.AddWithValue("@n", pd.Name);
        bool exists = Convert.ToInt64(cmd.ExecuteScalar()) > 0;
        bool createOrAlter = Regex.IsMatch(pd.Text, @"^\s*CREATE\s+OR\s+ALTER", RegexOptions.IgnoreCase);
        if (!pd.Alter && exists) throw new SqlError(2714, $"There is already an object named '{pd.Name}' in the database.");
        if (pd.Alter && !exists && !createOrAlter) throw new SqlError(208, $"Invalid object name '{pd.Name}'.");
        ParseProc(pd.Text); // syntax check now, as SQL Server does at CREATE time
        cmd.CommandText = "INSERT OR REPLACE INTO main.__procedures(name, definition, created) VALUES (@n, @d, @c)";
        cmd.Parameters.AddWithValue("@d", pd.Text); cmd.Parameters.AddWithValue("@c", DateText(DateTime.Now));
        cmd.ExecuteNonQuery();
        o.Done(null, 0);
    }

    class ProcInfo { public List<(string name, string type, List<Tok> def, bool output)> Params = new(); public List<Node> Body; }

    static ProcInfo ParseProc(string text)
    {
        var t = Lexer.Lex(text);
        int i = t.FindIndex(x => x.Is("PROC") || x.Is("PROCEDURE")) + 1;
        while (i < t.Count && (t[i].IsName || t[i].IsOp(".") || t[i].IsOp(";") || t[i].K == TK.Num) && !t[i].Is("AS")) i++;
        var pi = new ProcInfo();
        bool paren = i < t.Count && t[i].IsOp("("); if (paren) i++;
        while (i < t.Count && t[i].K == TK.Var)
        {
            string name = t[i++].T; if (t[i].Is("AS")) i++;
            int s = i, d = 0;
            while (i < t.Count && !(d == 0 && (t[i].IsOp(",") || t[i].IsOp("=") || t[i].Is("AS") || t[i].Is("WITH") || t[i].Is("OUTPUT") || t[i].Is("OUT") || t[i].Is("READONLY") || t[i].Is("VARYING") || (paren && t[i].IsOp(")")))))
            { if (t[i].IsOp("(")) d++; if (t[i].IsOp(")")) d--; i++; }
            string type = Rewrite.TypeText(t.GetRange(s, i - s)).Replace("(-1)", "(max)");
            List<Tok> def = null; bool output = false;
            if (i < t.Count && t[i].IsOp("="))
            {
                int ds = ++i; if (i < t.Count && (t[i].IsOp("-") || t[i].IsOp("+"))) i++;
                i++; def = t.GetRange(ds, i - ds);
            }
            while (i < t.Count && (t[i].Is("OUTPUT") || t[i].Is("OUT") || t[i].Is("READONLY") || t[i].Is("VARYING"))) { if (!t[i].Is("READONLY") && !t[i].Is("VARYING")) output = true; i++; }
            pi.Params.Add((name, type, def, output));
            if (i < t.Count && t[i].IsOp(",")) i++;
        }
        if (paren && i < t.Count && t[i].IsOp(")")) i++;
        if (i < t.Count && t[i].Is("WITH")) { i++; while (i < t.Count && !t[i].Is("AS")) i++; }
        if (i >= t.Count || !t[i].Is("AS")) throw new SqlError(102, "Incorrect syntax in CREATE PROCEDURE: AS expected.");
        i++;
        pi.Body = new Parser(t.GetRange(i, t.Count - i), text).ParseAll();
        return pi;
    }

    /// <summary>EXEC text: procedure call with positional/named arguments, or EXEC('dynamic sql').</summary>
    void ExecStatement(List<Tok> t, Scope sc, IOutput o)
    {
        int i = 0; string retVar = null;
        if (t.Count > 1 && t[0].K == TK.Var && t[1].IsOp("=")) { retVar = t[0].T; i = 2; }
        if (t[i].IsOp("("))
        {
            int c = Rewrite.Close(t, i);
            var parts = Rewrite.Args(t, i, c).Select(a => t.GetRange(a.a, a.b - a.a)).ToList();
            var sql = new StringBuilder();
            var cat = new List<Tok>(); foreach (var p in parts) { if (cat.Count > 0) cat.Add(Tok.O("+")); cat.AddRange(p); }
            sql.Append(Convert.ToString(Eval(cat, sc), CultureInfo.InvariantCulture));
            RunBatch(sql.ToString(), new Scope(), o);
            return;
        }
        int s = i;
        while (i < t.Count && (t[i].IsName || t[i].IsOp(".")) ) { i++; if (i < t.Count && t[i - 1].IsName && !t[i].IsOp(".")) break; }
        if (i == s && t[i].K == TK.Var) { var pn = Eval(new List<Tok> { t[i] }, sc) as string; i++; t = new List<Tok>(Lexer.Lex(pn).Concat(t.Skip(i))); i = Lexer.Lex(pn).Count; s = 0; }
        string name = t[i - 1].T;
        var args = new List<(string name, object val, bool output)>();
        var outMap = new List<(string param, string var)>();
        if (i < t.Count)
        {
            var all = new List<Tok> { Tok.O("(") }; all.AddRange(t.GetRange(i, t.Count - i)); all.Add(Tok.O(")"));
            foreach (var (a, b) in Rewrite.Args(all, 0, all.Count - 1))
            {
                var x = all.GetRange(a, b - a);
                bool output = x.Count > 1 && (x[^1].Is("OUTPUT") || x[^1].Is("OUT")); if (output) x.RemoveAt(x.Count - 1);
                string pname = null;
                if (x.Count > 2 && x[0].K == TK.Var && x[1].IsOp("=")) { pname = x[0].T; x = x.GetRange(2, x.Count - 2); }
                object v = x.Count == 1 && x[0].Is("DEFAULT") ? DefaultMarker : x.Count == 1 && x[0].K == TK.Word && !x[0].Is("NULL") ? x[0].T : Eval(x, sc);
                args.Add((pname, v, output));
                if (output && x.Count == 1 && x[0].K == TK.Var) outMap.Add((pname, x[0].T));
            }
        }
        if (name.Equals("sp_executesql", StringComparison.OrdinalIgnoreCase))
        {
            var ns = new Scope();
            var decl = args.Count > 1 ? ParseParamDecl(args[1].val as string ?? "") : new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
            var dk = decl.Keys.ToList();
            for (int k = 2; k < args.Count; k++)
            {
                string pn = args[k].name ?? (k - 2 < dk.Count ? dk[k - 2] : "@p" + k);
                decl.TryGetValue(pn, out var ty);
                ns.Vars[pn] = new Var { Type = ty, Value = Coerce(ty, args[k].val) };
            }
            foreach (var d in decl) if (!ns.Vars.ContainsKey(d.Key)) ns.Vars[d.Key] = new Var { Type = d.Value };
            // This branch returns before the output mapping below, so values the batch leaves in
            // OUTPUT parameters are not copied back to the caller's variables. SQL Server's
            // sp_executesql returns them to the caller.
            RunBatch(args.Count > 0 ? args[0].val as string ?? "" : "", ns, o);
            return;
        }
        var outs = CallProc(name, args, o, out int ret);
        if (retVar != null && sc.Vars.TryGetValue(retVar, out var rv)) rv.Value = (long)ret;
        foreach (var (param, v) in outMap)
            if (param != null && outs.TryGetValue(param, out var val) && sc.Vars.TryGetValue(v, out var tv)) tv.Value = Coerce(tv.Type, val);
    }

    static readonly object DefaultMarker = new object();

    Dictionary<string, object> CallProc(string name, List<(string name, object val, bool output)> args, IOutput o, out int ret)
    {
        ret = 0;
        if (name.StartsWith("sp_tablecollations", StringComparison.OrdinalIgnoreCase)) { TableCollations(args.Count > 0 ? args[0].val as string : "", o); return new(); }
        string def;
        using (var cmd = Conn().CreateCommand())
        {
            cmd.CommandText = "SELECT definition FROM main.__procedures WHERE name = @n";
            cmd.Parameters.AddWithValue("@n", name);
            def = cmd.ExecuteScalar() as string;
        }
        if (def == null) throw new SqlError(2812, $"Could not find stored procedure '{name}'.");
        var pi = ParseProc(def);
        var sc = new Scope();
        for (int k = 0; k < pi.Params.Count; k++) sc.Vars[pi.Params[k].name] = new Var { Type = pi.Params[k].type };
        var given = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
        for (int k = 0; k < args.Count; k++)
        {
            var a = args[k];
            string pn = a.name ?? (k < pi.Params.Count ? pi.Params[k].name : null);
            if (pn == null) throw new SqlError(8144, $"Procedure or function {name} has too many arguments specified.");
            if (!sc.Vars.TryGetValue(pn, out var v))
            {
                if (pn.Equals("@RETURN_VALUE", StringComparison.OrdinalIgnoreCase)) continue;
                throw new SqlError(8145, $"{pn} is not a parameter for procedure {name}.");
            }
            if (a.val == DefaultMarker) continue;
            v.Value = Coerce(v.Type, a.val); given.Add(pn);
        }
        foreach (var p in pi.Params)
        {
            if (given.Contains(p.name)) continue;
            if (p.def == null)
            {
                // An OUTPUT parameter with no default may be left out here, and it starts as NULL.
                // SQL Server raises error 201 for it, as for any other parameter without a
                // default.
                if (p.output) continue;
                throw new SqlError(201, $"Procedure or function '{name}' expects parameter '{p.name}', which was not supplied.");
            }
            sc.Vars[p.name].Value = Coerce(p.type, p.def.Count == 1 && p.def[0].Is("NULL") ? null : Eval(p.def, sc));
        }
        bool nc = nocount;
        try { foreach (var n in pi.Body) Exec(n, sc, o); }
        catch (ReturnEx r) { ret = r.Value ?? 0; }
        finally { nocount = nc; }
        return pi.Params.Where(p => p.output).ToDictionary(p => p.name, p => sc.Vars[p.name].Value, StringComparer.OrdinalIgnoreCase);
    }

    // ---------------- SqlBulkCopy ----------------

    void TableCollations(string table, IOutput o)
    {
        var n = SplitName(table ?? "");
        var cols = new List<Col> { new Col { Name = "colid", DeclType = "int" }, new Col { Name = "name", DeclType = "nvarchar(128)" },
            new Col { Name = "tds_collation", DeclType = "varbinary(5)" }, new Col { Name = "collation", DeclType = "nvarchar(128)" } };
        // Every text column reports SQL_Latin1_General_CP1_CI_AS and the same fixed collation
        // bytes, whatever collation it was declared with. SQL Server reports each column's actual
        // collation.
        var rows = TableInfo(n[^1]).Select((c, i) => new object[] { (long)(i + 1), c.Name,
            Rewrite.IsTextType(c.Type) ? new byte[] { 0x09, 0x04, 0xD0, 0x00, 0x34 } : null,
            Rewrite.IsTextType(c.Type) ? "SQL_Latin1_General_CP1_CI_AS" : null }).ToList();
        o.Result(cols, rows, false);
        Count(o, rows.Count, CmdSelect);
    }

    void InsertBulk(List<Tok> t)
    {   // INSERT BULK table (col type, ...) [WITH (...)]
        int i = 2; int s = i;
        while (i < t.Count && (t[i].IsName || t[i].IsOp("."))) i++;
        var name = Rewrite.Apply(t.GetRange(s, i - s), this);
        var cols = new List<string>();
        if (i < t.Count && t[i].IsOp("("))
            foreach (var (a, _) in Rewrite.Args(t, i, Rewrite.Close(t, i))) cols.Add(t[a].T);
        pendingBulk = (Rewrite.Render(name), cols);
    }

    public void BulkLoad(byte[] data, IOutput o)
    {
        if (pendingBulk == null) throw new SqlError(4022, "Bulk load data was expected but not sent.");
        var (table, names) = pendingBulk.Value; pendingBulk = null;
        var r = new Rd(data);
        var metas = new List<(string name, TypeInfo ti)>();
        var rows = new List<object[]>();
        while (!r.End)
        {
            byte tok = r.B();
            if (tok == 0x81)
            {
                int n = r.U16();
                if (n == 0xFFFF) continue;
                for (int k = 0; k < n; k++) { r.I32(); r.U16(); var ti = TdsConnection.ReadTypeInfo(r, true); metas.Add((r.BVarChar(), ti)); }
            }
            else if (tok == 0xD1)
            {
                var row = new object[metas.Count];
                for (int k = 0; k < metas.Count; k++) row[k] = TdsConnection.ReadValue(r, metas[k].ti, true);
                rows.Add(row);
            }
            else if (tok == 0xFD) break;
            else throw new SqlError(4022, $"Unexpected token 0x{tok:X2} in bulk load data.");
        }
        var cols = metas.Select(m => m.name).ToList();
        var target = TableInfo(SplitName(table)[^1]);
        var conv = rows.Select(row => row.Select((v, k) => { var def = target.FirstOrDefault(c => c.Name.Equals(cols[k], StringComparison.OrdinalIgnoreCase)); return def != null ? Coerce(def.Type, v) : Bind(v); }).ToArray()).ToList();
        InsertRows(table, cols, conv);
        Count(o, rows.Count, CmdInsert);
    }
}

/// <summary>T-SQL built-in functions that SQLite lacks, registered on every connection.</summary>
static class Functions
{
    static readonly CultureInfo Inv = CultureInfo.InvariantCulture;
    static object N(object v) => v is DBNull ? null : v;

    static void F(SqliteConnection c, string name, Func<object[], object> f, bool det = true) =>
        c.CreateFunction<object>(name, args => f(args.Select(N).ToArray()) ?? DBNull.Value, det);

    static string S(object v) => v switch { null => null, string s => s, double d => d.ToString("R", Inv), byte[] b => Encoding.Latin1.GetString(b), _ => Convert.ToString(v, Inv) };
    static long L(object v) => v switch { long l => l, double d => (long)d, string s => long.Parse(s.Trim(), Inv), _ => Convert.ToInt64(v, Inv) };
    static double D(object v) => v switch { long l => l, double d => d, string s => double.Parse(s.Trim(), Inv), _ => Convert.ToDouble(v, Inv) };

    public static void Register(SqliteConnection c, Session s)
    {
        F(c, "__len", a => a[0] == null ? null : (object)(long)S(a[0]).TrimEnd(' ').Length);
        // A negative length is clamped to 0 and gives an empty string here, both in this function
        // and in __right below. SQL Server's LEFT and RIGHT raise an invalid length error for a
        // negative length.
        F(c, "__left", a => a[0] == null || a[1] == null ? null : S(a[0]).Substring(0, (int)Math.Clamp(L(a[1]), 0, S(a[0]).Length)));
        F(c, "__right", a => { if (a[0] == null || a[1] == null) return null; var x = S(a[0]); int n = (int)Math.Clamp(L(a[1]), 0, x.Length); return x.Substring(x.Length - n); });
        F(c, "__charindex", a =>
        {
            if (a[0] == null || a[1] == null) return null;
            int start = a.Length > 2 && a[2] != null ? Math.Max(0, (int)L(a[2]) - 1) : 0;
            var hay = S(a[1]); if (start > hay.Length) return 0L;
            return (long)(hay.IndexOf(S(a[0]), start, StringComparison.OrdinalIgnoreCase) + 1);
        });
        F(c, "__getutcdate", a => Session.DateText(Session.SqlDateTime(DateTime.UtcNow)), false);
        c.CreateFunction<object, object, object>("like", (p, v) => Like(S(N(p)), S(N(v)), null) ?? DBNull.Value, true);
        c.CreateFunction<object, object, object, object>("like", (p, v, e) => Like(S(N(p)), S(N(v)), S(N(e))) ?? DBNull.Value, true);
        F(c, "__normdate", a =>
        {
            if (a[0] is string x) { var d = Session.ToDate(x); return d == null ? x : Session.DateText(d.Value); } // text that is no date is refused, as SQL Server does
            if (a[0] is long || a[0] is double) return Session.DateText(Session.ToDate(a[0]).Value);
            return a[0];
        });
        F(c, "__getdate", a => Session.DateText(Session.SqlDateTime(DateTime.Now)), false);
        F(c, "__newid", a => Guid.NewGuid().ToString().ToUpperInvariant(), false);
        F(c, "__dateadd", a =>
        {
            var d = Session.ToDate(a[2]); if (d == null || a[1] == null) return null;
            double n = D(a[1]);
            return Session.DateText(Unit(S(a[0])) switch
            {
                "year" => d.Value.AddYears((int)n), "quarter" => d.Value.AddMonths(3 * (int)n), "month" => d.Value.AddMonths((int)n),
                "week" => d.Value.AddDays(7 * (int)n), "hour" => d.Value.AddHours((long)n), "minute" => d.Value.AddMinutes((long)n),
                "second" => d.Value.AddSeconds((long)n), "millisecond" => d.Value.AddMilliseconds((long)n), _ => d.Value.AddDays((long)n)
            });
        });
        F(c, "__datediff", a =>
        {
            var x = Session.ToDate(a[1]); var y = Session.ToDate(a[2]); if (x == null || y == null) return null;
            DateTime p = x.Value, q = y.Value;
            return Unit(S(a[0])) switch
            {
                "year" => (long)(q.Year - p.Year), "quarter" => (long)((q.Year * 4 + (q.Month - 1) / 3) - (p.Year * 4 + (p.Month - 1) / 3)),
                "month" => (long)(q.Year * 12 + q.Month - p.Year * 12 - p.Month),
                "week" => (long)Math.Floor(((q.Date - q.Date.AddDays(-(int)q.DayOfWeek)) - (p.Date - p.Date.AddDays(-(int)p.DayOfWeek))).TotalDays / 7 + (q.Date.AddDays(-(int)q.DayOfWeek) - p.Date.AddDays(-(int)p.DayOfWeek)).TotalDays / 7),
                "hour" => (long)((q.Date - p.Date).TotalHours + q.Hour - p.Hour), "minute" => (long)Math.Floor((Trunc(q, 60) - Trunc(p, 60)).TotalMinutes),
                "second" => (long)Math.Floor((Trunc(q, 1) - Trunc(p, 1)).TotalSeconds), "millisecond" => (long)(q - p).TotalMilliseconds,
                _ => (long)(q.Date - p.Date).TotalDays
            };
        });
        F(c, "__datepart", a =>
        {
            var d = Session.ToDate(a[1]); if (d == null) return null; var v = d.Value;
            return Unit(S(a[0])) switch
            {
                "year" => (long)v.Year, "quarter" => (long)((v.Month - 1) / 3 + 1), "month" => (long)v.Month, "dayofyear" => (long)v.DayOfYear,
                "week" => (long)(CultureInfo.InvariantCulture.Calendar.GetWeekOfYear(v, CalendarWeekRule.FirstDay, DayOfWeek.Sunday)),
                "weekday" => (long)v.DayOfWeek + 1, "hour" => (long)v.Hour, "minute" => (long)v.Minute, "second" => (long)v.Second,
                "millisecond" => (long)v.Millisecond, _ => (long)v.Day
            };
        });
        F(c, "__datename", a =>
        {
            var d = Session.ToDate(a[1]); if (d == null) return null;
            // For any unit other than month, weekday or year, this returns the day number, so
            // DATENAME(hour, ...) gives the day. SQL Server returns the named part, for example
            // the hour.
            return Unit(S(a[0])) switch { "month" => d.Value.ToString("MMMM", Inv), "weekday" => d.Value.DayOfWeek.ToString(), "year" => d.Value.Year.ToString(Inv), _ => d.Value.Day.ToString(Inv) };
        });
        F(c, "__year", a => Session.ToDate(a[0]) is DateTime d ? d.Year : (object)null);
        F(c, "__month", a => Session.ToDate(a[0]) is DateTime d ? d.Month : (object)null);
        F(c, "__day", a => Session.ToDate(a[0]) is DateTime d ? d.Day : (object)null);
        F(c, "__convert", a => Convert_(S(a[0]), a[1], a.Length > 2 && a[2] != null ? (int)L(a[2]) : 0));
        F(c, "__objname", a =>
        {
            if (a[0] == null) return null;
            var parts = Lexer.Lex(S(a[0])).Where(t => t.IsName).Select(t => t.T).ToList();
            return parts.Count == 0 ? S(a[0]) : parts[^1];
        });
        F(c, "__objectproperty", a =>
        {
            if (a[0] == null || a[1] == null) return null;
            long k = L(a[0]) % 10; string p = S(a[1]).ToLowerInvariant();
            return p switch { "isusertable" or "istable" => k == 1 || k == 4 ? 1L : 0L, "isprocedure" => k == 2 ? 1L : 0L, "isview" => k == 3 ? 1L : 0L, _ => null };
        });
        // Only text that parses as a float counts as numeric here. SQL Server's ISNUMERIC also
        // returns 1 for forms with currency symbols or thousands separators, such as '$' or
        // '1,000'.
        F(c, "__isnumeric", a => a[0] is long or double ? 1L : a[0] is string x && double.TryParse(x.Trim(), NumberStyles.Float, Inv, out _) ? 1L : 0L);
        // A negative count gives an empty string here, for both SPACE and REPLICATE below. SQL
        // Server returns NULL for a negative count.
        F(c, "__space", a => a[0] == null ? null : new string(' ', (int)Math.Max(0, L(a[0]))));
        F(c, "__replicate", a => a[0] == null || a[1] == null ? null : string.Concat(Enumerable.Repeat(S(a[0]), (int)Math.Max(0, L(a[1])))));
        F(c, "__str", a =>
        {
            if (a[0] == null) return null;
            int len = a.Length > 1 ? (int)L(a[1]) : 10, dec = a.Length > 2 ? (int)L(a[2]) : 0;
            var txt = Math.Round(D(a[0]), dec).ToString("F" + dec, Inv);
            return txt.Length > len ? new string('*', len) : txt.PadLeft(len);
        });
        F(c, "__ceiling", a => a[0] == null ? null : a[0] is long ? a[0] : Math.Ceiling(D(a[0])));
        F(c, "__floor", a => a[0] == null ? null : a[0] is long ? a[0] : Math.Floor(D(a[0])));
        F(c, "__round", a =>
        {
            if (a[0] == null) return null;
            int n = a.Length > 1 && a[1] != null ? (int)L(a[1]) : 0; bool trunc = a.Length > 2 && a[2] != null && L(a[2]) != 0;
            double x = D(a[0]), f = Math.Pow(10, n);
            double r = trunc ? Math.Truncate(x * f) / f : Math.Round(x * f, MidpointRounding.AwayFromZero) / f;
            return a[0] is long && n >= 0 ? (object)(long)x : r;
        });
        F(c, "__square", a => a[0] == null ? null : D(a[0]) * D(a[0]));
        F(c, "__power", a => a[0] == null || a[1] == null ? null : a[0] is long && a[1] is long ? (object)(long)Math.Pow(D(a[0]), D(a[1])) : Math.Pow(D(a[0]), D(a[1])));
        F(c, "__typename", a => a[0] == null ? null : TypeBase(S(a[0])));
        F(c, "__charlen", a =>
        {
            if (a[0] == null) return null; var t = S(a[0]).ToLowerInvariant(); var b = TypeBase(t);
            if (b is "text" or "ntext" or "image") return 2147483647L;
            if (!(b.Contains("char") || b.Contains("binary"))) return null;
            var m = Regex.Match(t, @"\(\s*(-?\d+|max)\s*\)");
            return !m.Success ? 1L : m.Groups[1].Value is "max" or "-1" ? -1L : long.Parse(m.Groups[1].Value, Inv);
        });
        F(c, "__numprec", a =>
        {
            if (a[0] == null) return null; var t = S(a[0]).ToLowerInvariant(); var b = TypeBase(t);
            var m = Regex.Match(t, @"\(\s*(\d+)");
            return b switch { "int" => 10L, "bigint" => 19L, "smallint" => 5L, "tinyint" => 3L, "float" => 53L, "real" => 24L, "money" => 19L, "decimal" or "numeric" => m.Success ? long.Parse(m.Groups[1].Value, Inv) : 18L, _ => null };
        });
        F(c, "__numscale", a =>
        {
            if (a[0] == null) return null; var t = S(a[0]).ToLowerInvariant(); var b = TypeBase(t);
            var m = Regex.Match(t, @"\(\s*\d+\s*,\s*(\d+)");
            return b switch { "int" or "bigint" or "smallint" or "tinyint" => 0L, "money" => 4L, "decimal" or "numeric" => m.Success ? long.Parse(m.Groups[1].Value, Inv) : 0L, _ => null };
        });
    }

    static readonly Dictionary<string, Regex> likeCache = new();

    /// <summary>T-SQL LIKE: % _ [set] [^set], case-insensitive, optional ESCAPE character.</summary>
    static object Like(string pattern, string value, string esc)
    {
        if (pattern == null || value == null) return null;
        string key = pattern + "\u0001" + esc;
        Regex re;
        lock (likeCache)
        {
            if (!likeCache.TryGetValue(key, out re))
            {
                var sb = new StringBuilder("^");
                for (int i = 0; i < pattern.Length; i++)
                {
                    char ch = pattern[i];
                    if (esc != null && esc.Length > 0 && ch == esc[0] && i + 1 < pattern.Length) { sb.Append(Regex.Escape(pattern[++i].ToString())); continue; }
                    if (ch == '%') sb.Append(".*");
                    else if (ch == '_') sb.Append('.');
                    else if (ch == '[')
                    {
                        int close = pattern.IndexOf(']', i + 1);
                        if (close < 0) { sb.Append("\\["); continue; }
                        var set = pattern.Substring(i + 1, close - i - 1);
                        bool neg = set.StartsWith("^"); if (neg) set = set.Substring(1);
                        sb.Append('[').Append(neg ? "^" : "").Append(set.Replace("\\", "\\\\").Replace("[", "\\[")).Append(']');
                        i = close;
                    }
                    else sb.Append(Regex.Escape(ch.ToString()));
                }
                sb.Append("$");
                re = new Regex(sb.ToString(), RegexOptions.IgnoreCase | RegexOptions.Singleline | RegexOptions.CultureInvariant);
                if (likeCache.Count > 2000) likeCache.Clear();
                likeCache[key] = re;
            }
        }
        return re.IsMatch(value) ? 1L : 0L;
    }

    static DateTime Trunc(DateTime d, int seconds) => new DateTime(d.Ticks - d.Ticks % (TimeSpan.TicksPerSecond * seconds));

    static string TypeBase(string t) => Regex.Match(t.Trim().ToLowerInvariant(), @"^[a-z_0-9 ]*?(?=\s*\(|$)").Value.Trim();

    /// <summary>
    /// Units this map does not know, such as microsecond, nanosecond or iso_week, count as day
    /// here. SQL Server treats them as their own units in DATEADD, DATEDIFF and DATEPART.
    /// </summary>
    static string Unit(string u) => (u ?? "").ToLowerInvariant() switch
    {
        "yy" or "yyyy" or "year" => "year", "qq" or "q" or "quarter" => "quarter", "mm" or "m" or "month" => "month",
        "dy" or "y" or "dayofyear" => "dayofyear", "wk" or "ww" or "week" => "week", "dw" or "w" or "weekday" => "weekday",
        "hh" or "hour" => "hour", "mi" or "n" or "minute" => "minute", "ss" or "s" or "second" => "second", "ms" or "millisecond" => "millisecond",
        _ => "day"
    };

    static object Convert_(string type, object v, int style)
    {
        if (v == null) return null;
        string t = TypeBase(type ?? "");
        if ((t.Contains("char") || t.Contains("text")) && style != 0 && (v is string || v is long || v is double))
        {
            DateTime? d = null;
            try { if (v is string sv && Regex.IsMatch(sv, @"^\d{4}-\d{2}-\d{2}")) d = Session.ToDate(v); } catch (SqlError) { }
            if (d != null)
            {
                // Styles not listed here, among them 100, 109 and 113, fall back to yyyy-MM-dd
                // HH:mm:ss. SQL Server formats each with its own pattern; style 100, for example,
                // gives mon dd yyyy hh:miAM.
                string f = style switch
                {
                    1 => "MM/dd/yy", 101 => "MM/dd/yyyy", 3 => "dd/MM/yy", 103 => "dd/MM/yyyy", 4 => "dd.MM.yy", 104 => "dd.MM.yyyy", 5 => "dd-MM-yy", 105 => "dd-MM-yyyy",
                    10 => "MM-dd-yy", 110 => "MM-dd-yyyy", 11 => "yy/MM/dd", 111 => "yyyy/MM/dd", 12 => "yyMMdd", 112 => "yyyyMMdd", 108 or 8 or 24 => "HH:mm:ss",
                    120 or 20 => "yyyy-MM-dd HH:mm:ss", 121 or 21 => "yyyy-MM-dd HH:mm:ss.fff", 126 => "yyyy-MM-ddTHH:mm:ss.fff", 23 => "yyyy-MM-dd", _ => "yyyy-MM-dd HH:mm:ss"
                };
                string r = d.Value.ToString(f, Inv);
                var lm = Regex.Match(type, @"\(\s*(\d+)\s*\)");
                if (lm.Success && int.Parse(lm.Groups[1].Value) < r.Length) r = r.Substring(0, int.Parse(lm.Groups[1].Value));
                return r;
            }
        }
        var res = Session.Coerce(type, v);
        // A char type written without a length is neither cut nor padded here, and the same holds
        // for the date-style branch above. SQL Server gives CONVERT and CAST to char and varchar
        // types a default length of 30 and truncates longer values.
        if (res is string str && (t.Contains("char")))
        {
            var lm = Regex.Match(type, @"\(\s*(\d+)\s*\)");
            if (lm.Success && int.Parse(lm.Groups[1].Value) < str.Length) str = str.Substring(0, int.Parse(lm.Groups[1].Value));
            if (t is "char" or "nchar" && lm.Success) str = str.PadRight(int.Parse(lm.Groups[1].Value));
            return str;
        }
        return res;
    }
}
