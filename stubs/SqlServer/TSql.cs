// Stand-in for Microsoft SQL Server: reading T-SQL (tokens, statements, IF/BEGIN/DECLARE/SET/EXEC,
// procedures) and rewriting the parts SQLite does not take (TOP, ISNULL, [names], #temp tables,
// GETDATE/DATEADD/DATEDIFF, UPDATE ... FROM JOIN, DELETE alias FROM, types, IDENTITY, ...).
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;

namespace SqlServerStandIn;

public enum TK { Word, QIdent, Str, Num, Hex, Var, Op }

public class Tok
{
    public TK K; public string T; public int S, E;
    public string U => K == TK.Word ? T.ToUpperInvariant() : K == TK.Op ? T : null;
    public bool Is(string w) => K == TK.Word && T.Equals(w, StringComparison.OrdinalIgnoreCase);
    public bool IsOp(string o) => K == TK.Op && T == o;
    public bool IsName => K == TK.Word || K == TK.QIdent;
    public override string ToString() => T;
    public Tok With(TK k, string t) => new Tok { K = k, T = t, S = S, E = E };
    public static Tok W(string t) => new Tok { K = TK.Word, T = t };
    public static Tok O(string t) => new Tok { K = TK.Op, T = t };
    public static Tok Q(string t) => new Tok { K = TK.QIdent, T = t };
    public static Tok Str(string t) => new Tok { K = TK.Str, T = t };
}

public static class Lexer
{
    public static List<Tok> Lex(string s)
    {
        var r = new List<Tok>(); int i = 0, n = s.Length;
        while (i < n)
        {
            char c = s[i];
            if (char.IsWhiteSpace(c)) { i++; continue; }
            if (c == '-' && i + 1 < n && s[i + 1] == '-') { while (i < n && s[i] != '\n') i++; continue; }
            if (c == '/' && i + 1 < n && s[i + 1] == '*')
            {
                int depth = 0;
                while (i < n)
                {
                    if (i + 1 < n && s[i] == '/' && s[i + 1] == '*') { depth++; i += 2; }
                    else if (i + 1 < n && s[i] == '*' && s[i + 1] == '/') { depth--; i += 2; if (depth == 0) break; }
                    else i++;
                }
                continue;
            }
            int st = i;
            if ((c == 'N' || c == 'n') && i + 1 < n && s[i + 1] == '\'') { i++; c = '\''; }
            if (c == '\'')
            {
                var sb = new StringBuilder(); i++;
                while (i < n) { if (s[i] == '\'') { if (i + 1 < n && s[i + 1] == '\'') { sb.Append('\''); i += 2; } else { i++; break; } } else sb.Append(s[i++]); }
                r.Add(new Tok { K = TK.Str, T = sb.ToString(), S = st, E = i }); continue;
            }
            if (c == '[' || c == '"')
            {
                char close = c == '[' ? ']' : '"'; var sb = new StringBuilder(); i++;
                while (i < n) { if (s[i] == close) { if (i + 1 < n && s[i + 1] == close) { sb.Append(close); i += 2; } else { i++; break; } } else sb.Append(s[i++]); }
                r.Add(new Tok { K = TK.QIdent, T = sb.ToString(), S = st, E = i }); continue;
            }
            if (c == '0' && i + 1 < n && (s[i + 1] == 'x' || s[i + 1] == 'X'))
            {
                i += 2; while (i < n && Uri.IsHexDigit(s[i])) i++;
                r.Add(new Tok { K = TK.Hex, T = s.Substring(st + 2, i - st - 2), S = st, E = i }); continue;
            }
            if (char.IsDigit(c) || (c == '.' && i + 1 < n && char.IsDigit(s[i + 1])))
            {
                while (i < n && (char.IsDigit(s[i]) || s[i] == '.')) i++;
                if (i < n && (s[i] == 'e' || s[i] == 'E') && i + 1 < n && (char.IsDigit(s[i + 1]) || ((s[i + 1] == '+' || s[i + 1] == '-') && i + 2 < n && char.IsDigit(s[i + 2]))))
                { i += 2; while (i < n && char.IsDigit(s[i])) i++; }
                r.Add(new Tok { K = TK.Num, T = s.Substring(st, i - st), S = st, E = i }); continue;
            }
            if (c == '@')
            {
                i++; while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '@' || s[i] == '#' || s[i] == '$')) i++;
                r.Add(new Tok { K = TK.Var, T = s.Substring(st, i - st), S = st, E = i }); continue;
            }
            if (char.IsLetter(c) || c == '_' || c == '#')
            {
                while (i < n && (char.IsLetterOrDigit(s[i]) || s[i] == '_' || s[i] == '#' || s[i] == '$' || s[i] == '@')) i++;
                r.Add(new Tok { K = TK.Word, T = s.Substring(st, i - st), S = st, E = i }); continue;
            }
            string two = i + 1 < n ? s.Substring(i, 2) : "";
            if (two is "<=" or ">=" or "<>" or "!=" or "!<" or "!>" or "||" or "+=" or "-=" or "*=" or "/=" or "::")
            { r.Add(new Tok { K = TK.Op, T = two, S = st, E = i + 2 }); i += 2; continue; }
            r.Add(new Tok { K = TK.Op, T = c.ToString(), S = st, E = i + 1 }); i++;
        }
        return r;
    }
}

// ---- statement tree ----
public abstract class Node { public int S, E; }
public class SqlNode : Node { public List<Tok> Toks; }
public class IfNode : Node { public List<Tok> Cond; public Node Then, Else; }
public class WhileNode : Node { public List<Tok> Cond; public Node Body; }
public class BlockNode : Node { public List<Node> Items = new(); }
public class TryNode : Node { public BlockNode Try, Catch; }
public class DeclareNode : Node { public List<(string name, string type, List<Tok> init)> Vars = new(); }
public class SetVarNode : Node { public string Name, Op; public List<Tok> Expr; }
public class SetOptNode : Node { public List<Tok> Toks; }
public class TranNode : Node { public string Kind; }
public class ExecNode : Node { public List<Tok> Toks; }
public class ProcDefNode : Node { public bool Alter; public string Name; public string Text; }
public class SimpleNode : Node { public string Kind; public List<Tok> Toks; }   // RETURN, PRINT, USE, RAISERROR, BREAK, CONTINUE

public class Parser
{
    readonly List<Tok> t; readonly string src; int p;
    public Parser(string source) { src = source; t = Lexer.Lex(source); }
    public Parser(List<Tok> toks, string source) { src = source; t = toks; }

    static readonly HashSet<string> StartKw = new(StringComparer.OrdinalIgnoreCase) {
        "SELECT","INSERT","UPDATE","DELETE","DECLARE","SET","IF","WHILE","BEGIN","END","ELSE","EXEC","EXECUTE","CREATE","ALTER",
        "DROP","TRUNCATE","RETURN","PRINT","COMMIT","ROLLBACK","USE","RAISERROR","BREAK","CONTINUE","GO","SAVE","MERGE","WITH","GRANT","DENY","REVOKE","WAITFOR" };

    public List<Node> ParseAll()
    {
        var r = new List<Node>();
        while (true) { Skip(); if (p >= t.Count) break; r.Add(Statement()); }
        return r;
    }

    void Skip() { while (p < t.Count && t[p].IsOp(";")) p++; }
    Tok Peek(int k = 0) => p + k < t.Count ? t[p + k] : null;

    SqlError Syntax(string near) => new SqlError(102, $"Incorrect syntax near '{near}'.");

    int FindEnd(int i0, string kind)
    {
        int depth = 0, caseDepth = 0; bool seenSet = false, seenSelVal = false;
        for (int i = i0 + 1; i < t.Count; i++)
        {
            var k = t[i];
            if (k.IsOp("(")) { depth++; continue; }
            if (k.IsOp(")")) { depth--; if (depth < 0) return i; continue; }
            if (depth > 0) continue;
            if (k.IsOp(";")) return i;
            if (k.K != TK.Word) continue;
            string u = k.U;
            if (u == "CASE") { caseDepth++; continue; }
            if (u == "END") { if (caseDepth > 0) { caseDepth--; continue; } return i; }
            if (caseDepth > 0) continue;
            if (u == "VALUES" && kind == "INSERT") { seenSelVal = true; continue; }
            if (!StartKw.Contains(u)) continue;
            string prev = t[i - 1].U;
            if (kind == "ALTER" && (u == "ALTER" || u == "DROP") && i + 1 < t.Count && (t[i + 1].Is("COLUMN") || t[i + 1].Is("CONSTRAINT"))) continue;
            if (kind == "DROP" && u == "IF" && i + 1 < t.Count && t[i + 1].Is("EXISTS")) continue; // DROP TABLE IF EXISTS x
            switch (u)
            {
                case "SELECT":
                    if (prev is "UNION" or "ALL" or "EXCEPT" or "INTERSECT" or "DISTINCT") continue;
                    if ((kind == "INSERT" || kind == "WITH") && !seenSelVal) { seenSelVal = true; continue; }
                    if ((kind == "CREATE" || kind == "ALTER") && prev == "AS") continue;
                    return i;
                case "SET":
                    if (kind == "UPDATE" && !seenSet) { seenSet = true; continue; }
                    return i;
                case "DELETE": case "UPDATE":
                    if (prev == "ON") continue;
                    return i;
                case "WITH":
                    continue; // table hints and options, never a new statement here
                case "EXEC": case "EXECUTE":
                    if (kind == "INSERT" && !seenSelVal) { seenSelVal = true; continue; }
                    return i;
                default: return i;
            }
        }
        return t.Count;
    }

    List<Tok> Range(int a, int b) => t.GetRange(a, b - a);

    Node Statement()
    {
        Skip();
        var k = Peek(); int s0 = p;
        if (k == null) throw Syntax("end of batch");
        Node n = StatementInner(k);
        n.S = k.S; n.E = p > s0 ? t[p - 1].E : k.E;
        return n;
    }

    Node StatementInner(Tok k)
    {
        string u = k.K == TK.Word ? k.U : "";
        switch (u)
        {
            case "IF":
            {
                int e = FindEnd(p, "IF"); var cond = Range(p + 1, e); p = e;
                if (cond.Count == 0) throw Syntax("IF");
                var n = new IfNode { Cond = cond, Then = Statement() };
                Skip();
                if (Peek() != null && Peek().Is("ELSE")) { p++; n.Else = Statement(); }
                return n;
            }
            case "WHILE":
            {
                int e = FindEnd(p, "WHILE"); var cond = Range(p + 1, e); p = e;
                return new WhileNode { Cond = cond, Body = Statement() };
            }
            case "BEGIN":
            {
                var nx = Peek(1);
                if (nx != null && (nx.Is("TRAN") || nx.Is("TRANSACTION")))
                {
                    p += 2; SkipTranName(); return new TranNode { Kind = "BEGIN" };
                }
                if (nx != null && nx.Is("DISTRIBUTED")) { p += 3; SkipTranName(); return new TranNode { Kind = "BEGIN" }; }
                if (nx != null && nx.Is("TRY"))
                {
                    p += 2; var tryB = Block("TRY");
                    if (!(Peek()?.Is("BEGIN") == true && Peek(1)?.Is("CATCH") == true)) throw Syntax("END TRY");
                    p += 2; var catchB = Block("CATCH");
                    return new TryNode { Try = tryB, Catch = catchB };
                }
                p++;
                return Block(null);
            }
            case "DECLARE": return Declare();
            case "SET":
            {
                var nx = Peek(1);
                int e = FindEnd(p, "SET");
                if (nx != null && nx.K == TK.Var && !nx.T.StartsWith("@@") && p + 2 < e && t[p + 2].K == TK.Op)
                {
                    var n = new SetVarNode { Name = nx.T, Op = t[p + 2].T, Expr = Range(p + 3, e) };
                    if (n.Op == "=" && p + 3 < e && t[p + 3].IsOp("=")) throw Syntax("=");
                    p = e; return n;
                }
                var o = new SetOptNode { Toks = Range(p + 1, e) }; p = e; return o;
            }
            case "COMMIT": case "ROLLBACK":
            {
                p++;
                if (Peek() != null && (Peek().Is("TRAN") || Peek().Is("TRANSACTION") || Peek().Is("WORK"))) p++;
                SkipTranName();
                return new TranNode { Kind = u };
            }
            case "SAVE":
            {
                p++; if (Peek() != null && (Peek().Is("TRAN") || Peek().Is("TRANSACTION"))) p++; SkipTranName();
                return new TranNode { Kind = "SAVE" };
            }
            case "EXEC": case "EXECUTE":
            {
                int e = FindEnd(p, "EXEC"); var n = new ExecNode { Toks = Range(p + 1, e) }; p = e; return n;
            }
            case "CREATE": case "ALTER":
            {
                var nx = Peek(1); int at = 1;
                if (nx != null && nx.Is("OR") && Peek(2)?.Is("ALTER") == true) { at = 3; nx = Peek(3); }
                if (nx != null && (nx.Is("PROC") || nx.Is("PROCEDURE")))
                {
                    int nameAt = p + at + 1; var name = new StringBuilder();
                    int q = nameAt;
                    string last = null;
                    while (q < t.Count && (t[q].IsName || t[q].IsOp(".")))
                    {
                        if (t[q].IsName) last = t[q].T;
                        q++;
                        if (q < t.Count && !t[q].IsOp(".") && !t[q - 1].IsOp(".")) break;
                    }
                    if (last == null) throw Syntax(u);
                    var n = new ProcDefNode { Alter = u == "ALTER" || at == 3, Name = StripNumber(last), Text = src.Substring(k.S) };
                    p = t.Count; return n;
                }
                break;
            }
            case "RETURN": case "PRINT": case "USE": case "RAISERROR": case "THROW":
            {
                int e = u == "RETURN" && (Peek(1) == null || StartKw.Contains(Peek(1).T) || Peek(1).IsOp(";")) ? p + 1 : FindEnd(p, u);
                var n = new SimpleNode { Kind = u, Toks = Range(p + 1, e) }; p = e; return n;
            }
            case "BREAK": case "CONTINUE": p++; return new SimpleNode { Kind = u, Toks = new() };
            // GO is taken here as an empty statement. SQL Server itself does not know GO; only
            // client tools such as sqlcmd and SSMS treat it as a batch separator, and they never
            // send it to the server.
            case "GO": p++; return new BlockNode();
            case "END": case "ELSE": throw Syntax(k.T);
        }
        {
            int e = FindEnd(p, u);
            if (e == p) e = p + 1;
            var n = new SqlNode { Toks = Range(p, e) }; p = e; return n;
        }
    }

    /// <summary>
    /// The procedure number after ';' (as in name;2) is cut off here, although SQL Server keeps the
    /// numbered procedures of one group apart.
    /// </summary>
    static string StripNumber(string name) { int i = name.IndexOf(';'); return i >= 0 ? name[..i] : name; }

    void SkipTranName()
    {
        var k = Peek();
        if (k != null && (k.K == TK.Var || (k.IsName && !StartKw.Contains(k.T)))) p++;
    }

    BlockNode Block(string tryOrCatch)
    {
        var b = new BlockNode();
        while (true)
        {
            Skip();
            var k = Peek();
            if (k == null) throw new SqlError(102, "Incorrect syntax: missing END.");
            if (k.Is("END"))
            {
                p++;
                if (tryOrCatch != null && Peek()?.Is(tryOrCatch) == true) p++;
                return b;
            }
            b.Items.Add(Statement());
        }
    }

    Node Declare()
    {
        var n = new DeclareNode();
        int e = FindEnd(p, "DECLARE"); p++;
        while (p < e)
        {
            var v = t[p++];
            if (v.K != TK.Var) throw Syntax(v.T);
            if (p < e && t[p].Is("AS")) p++;
            int ts = p, depth = 0;
            while (p < e && !(depth == 0 && (t[p].IsOp(",") || t[p].IsOp("="))))
            { if (t[p].IsOp("(")) depth++; if (t[p].IsOp(")")) depth--; p++; }
            string type = string.Join("", Range(ts, p).Select(x => x.K == TK.Op ? x.T : x.T + " ")).Trim();
            // Table variables and cursors are refused here with error 50000, while SQL Server
            // accepts DECLARE @t TABLE (...) and DECLARE c CURSOR.
            if (type.StartsWith("TABLE", StringComparison.OrdinalIgnoreCase) || type.StartsWith("CURSOR", StringComparison.OrdinalIgnoreCase))
                throw new SqlError(50000, $"DECLARE {v.T} {type}: table variables and cursors are not supported by this server.");
            List<Tok> init = null;
            if (p < e && t[p].IsOp("="))
            {
                p++; int is0 = p; depth = 0;
                while (p < e && !(depth == 0 && t[p].IsOp(","))) { if (t[p].IsOp("(")) depth++; if (t[p].IsOp(")")) depth--; p++; }
                init = Range(is0, p);
            }
            n.Vars.Add((v.T, type, init));
            if (p < e && t[p].IsOp(",")) p++;
        }
        p = e;
        return n;
    }
}

/// <summary>Token-level rewriting of one T-SQL statement (or expression) into SQLite SQL.</summary>
public static class Rewrite
{
    static readonly Dictionary<string, string> SysViews = new(StringComparer.OrdinalIgnoreCase)
    {
        ["information_schema.columns"] = "information_schema.columns", ["information_schema.tables"] = "information_schema.tables",
        ["information_schema.routines"] = "information_schema.routines", ["information_schema.views"] = "information_schema.views",
        ["sys.objects"] = "sys.objects", ["sys.tables"] = "sys.tables", ["sys.procedures"] = "sys.procedures",
        ["sys.columns"] = "sys.columns", ["sys.views"] = "sys.views", ["sys.sysobjects"] = "sysobjects", ["sysobjects"] = "sysobjects",
        ["syscolumns"] = "syscolumns", ["sys.syscolumns"] = "syscolumns",
    };

    public static string Render(IEnumerable<Tok> toks)
    {
        var sb = new StringBuilder(); Tok prev = null;
        foreach (var k in toks)
        {
            bool glue = prev != null && (k.IsOp(".") || prev.IsOp(".") || (k.IsOp("(") && prev.K == TK.Word) || prev.IsOp("@"));
            if (prev != null && !glue) sb.Append(' ');
            sb.Append(k.K switch
            {
                TK.Str => "'" + k.T.Replace("'", "''") + "'",
                TK.QIdent => "\"" + k.T.TrimEnd().Replace("\"", "\"\"") + "\"",
                TK.Word when k.T.StartsWith("#") => "\"" + k.T + "\"",
                TK.Hex => "X'" + (k.T.Length % 2 == 1 ? "0" + k.T : k.T) + "'",
                _ => k.T
            });
            prev = k;
        }
        return sb.ToString();
    }

    public static int Close(List<Tok> t, int open)
    {
        int d = 0;
        for (int i = open; i < t.Count; i++)
        {
            if (t[i].IsOp("(")) d++;
            else if (t[i].IsOp(")")) { d--; if (d == 0) return i; }
        }
        return t.Count - 1;
    }

    /// <summary>Splits the arguments of a call whose '(' is at open; returns (start,end) ranges.</summary>
    public static List<(int a, int b)> Args(List<Tok> t, int open, int close)
    {
        var r = new List<(int, int)>(); int d = 0, s = open + 1;
        for (int i = open + 1; i < close; i++)
        {
            if (t[i].IsOp("(")) d++; else if (t[i].IsOp(")")) d--;
            else if (d == 0 && t[i].IsOp(",")) { r.Add((s, i)); s = i + 1; }
        }
        if (close > open + 1) r.Add((s, close));
        return r;
    }

    static readonly Regex UsDate = new(@"^\s*(\d{1,2})/(\d{1,2})/(\d{4})(?:\s+(\d{1,2}):(\d{2})(?::(\d{2})(?:\.(\d{1,3}))?)?\s*(AM|PM)?)?\s*$", RegexOptions.IgnoreCase);

    /// <summary>A date literal in month/day/year form (us_english) becomes yyyy-MM-dd HH:mm:ss.</summary>
    public static string NormDateLiteral(string s)
    {
        var m = UsDate.Match(s);
        if (!m.Success) return s;
        int mo = int.Parse(m.Groups[1].Value), d = int.Parse(m.Groups[2].Value), y = int.Parse(m.Groups[3].Value);
        if (mo < 1 || mo > 12 || d < 1 || d > DateTime.DaysInMonth(y, mo)) return s;
        int h = m.Groups[4].Success ? int.Parse(m.Groups[4].Value) : 0, mi = m.Groups[5].Success ? int.Parse(m.Groups[5].Value) : 0;
        int sec = m.Groups[6].Success ? int.Parse(m.Groups[6].Value) : 0;
        int ms = m.Groups[7].Success ? int.Parse(m.Groups[7].Value.PadRight(3, '0')) : 0;
        if (m.Groups[8].Success) { bool pm = m.Groups[8].Value.ToUpperInvariant() == "PM"; if (h == 12) h = 0; if (pm) h += 12; }
        // Hour, minute and second above their range are clamped here, so 25:70 gives 23:59. SQL
        // Server instead raises a conversion error when such a string is converted to a date or
        // datetime.
        return Session.DateText(new DateTime(y, mo, d, Math.Min(h, 23), Math.Min(mi, 59), Math.Min(sec, 59), ms));
    }

    static readonly HashSet<string> StrFuncs = new(StringComparer.OrdinalIgnoreCase) { "RTRIM", "LTRIM", "TRIM", "UPPER", "LOWER", "SUBSTRING", "SUBSTR", "REPLACE", "LEFT", "RIGHT", "__LEFT", "__RIGHT", "CONVERT", "__CONVERT", "STR", "SPACE", "REPLICATE", "DB_NAME", "NEWID", "CHAR", "NCHAR" };

    /// <summary>The general rewrite applied to every statement before SQLite sees it.</summary>
    public static List<Tok> Apply(List<Tok> src, Session s)
    {
        var t = new List<Tok>(src);
        // names: drop catalog/dbo prefixes, map system views, #temp names, trailing-space names
        for (int i = 0; i < t.Count; i++)
        {
            var k = t[i];
            if (k.IsName && i + 2 < t.Count && t[i + 1].IsOp(".") && t[i + 2].IsOp("."))
            {   // catalog..name
                string cat = k.T;
                t.RemoveRange(i, 3);
                if (cat.Equals("tempdb", StringComparison.OrdinalIgnoreCase)) { i--; continue; }
                if (!cat.Equals(s.Catalog, StringComparison.OrdinalIgnoreCase)) { t.Insert(i, Tok.Q(s.Attach(cat))); t.Insert(i + 1, Tok.O(".")); i++; }
                i--; continue;
            }
            if (k.IsName && i + 4 < t.Count && t[i + 1].IsOp(".") && t[i + 2].IsName && t[i + 3].IsOp(".") && t[i + 4].IsName
                && (i == 0 || !t[i - 1].IsOp(".")))
            {   // catalog.schema.name
                string cat = k.T;
                t.RemoveRange(i, 4);
                if (!cat.Equals(s.Catalog, StringComparison.OrdinalIgnoreCase) && !cat.Equals("tempdb", StringComparison.OrdinalIgnoreCase))
                { t.Insert(i, Tok.Q(s.Attach(cat))); t.Insert(i + 1, Tok.O(".")); i++; }
                i--; continue;
            }
            if (k.IsName && (k.T.Equals("dbo", StringComparison.OrdinalIgnoreCase)) && i + 2 < t.Count && t[i + 1].IsOp(".") && t[i + 2].IsName
                && (i == 0 || !t[i - 1].IsOp(".")))
            { t.RemoveRange(i, 2); i--; continue; }
            if (k.IsName && i + 2 < t.Count && t[i + 1].IsOp(".") && t[i + 2].IsName && SysViews.TryGetValue(k.T + "." + t[i + 2].T, out var v))
            { t[i] = Tok.Q(v); t.RemoveRange(i + 1, 2); continue; }
            if (k.K == TK.Word && SysViews.TryGetValue(k.T, out var v2) && !k.T.Contains('.') && (i + 1 >= t.Count || !t[i + 1].IsOp("(")))
            { t[i] = Tok.Q(v2); continue; }
            if (k.K == TK.Word && k.T.StartsWith("#")) { t[i] = Tok.Q(k.T); continue; }
            if (k.K == TK.QIdent && k.T != k.T.TrimEnd()) t[i] = Tok.Q(k.T.TrimEnd());
        }
        // table hints WITH (NOLOCK ...) / (NOLOCK)
        for (int i = 0; i < t.Count; i++)
        {
            // Locking and index hints are simply removed here and have no effect, whereas SQL
            // Server applies them to locking and plan choice.
            if (t[i].IsOp("(") && i + 1 < t.Count && t[i + 1].K == TK.Word && t[i + 1].U is "NOLOCK" or "ROWLOCK" or "UPDLOCK" or "HOLDLOCK" or "READPAST" or "TABLOCK" or "TABLOCKX" or "XLOCK" or "READUNCOMMITTED" or "PAGLOCK" or "NOWAIT" or "INDEX")
            {
                int c = Close(t, i); int from = i > 0 && t[i - 1].Is("WITH") ? i - 1 : i;
                t.RemoveRange(from, c - from + 1); i = from - 1;
            }
        }
        // functions and special values
        for (int i = 0; i < t.Count; i++)
        {
            var k = t[i];
            if (k.K == TK.Var && k.T.StartsWith("@@"))
            {
                // Only these @@ names are known here, and several give fixed values: @@VERSION and
                // @@SERVERNAME are constant text and @@FETCH_STATUS is always -1. Other @@
                // functions that SQL Server has, such as @@OPTIONS, fail here with error 137.
                t[i] = k.T.ToUpperInvariant() switch
                {
                    "@@ROWCOUNT" => Num(s.LastRowCount), "@@TRANCOUNT" => Num(s.TranCount), "@@ERROR" => Num(s.LastError),
                    "@@IDENTITY" => Num(s.LastIdentity), "@@SPID" => Num(s.Spid), "@@VERSION" => Tok.Str("Microsoft SQL Server 2016 (stand-in on SQLite)"),
                    "@@SERVERNAME" => Tok.Str("SQLSTANDIN"), "@@FETCH_STATUS" => Num(-1), "@@LANGUAGE" => Tok.Str("us_english"),
                    _ => throw new SqlError(137, $"Must declare the scalar variable \"{k.T}\".")
                };
                continue;
            }
            if (k.K == TK.Str) { var nd = NormDateLiteral(k.T); if (nd != k.T) t[i] = Tok.Str(nd); continue; }
            if (k.K != TK.Word || i + 1 >= t.Count || !t[i + 1].IsOp("(")) continue;
            if (i > 0 && t[i - 1].IsOp(".")) continue;
            int open = i + 1, close = Close(t, open);
            switch (k.U)
            {
                case "ISNULL": t[i] = Tok.W("IFNULL"); break;
                case "LEN": t[i] = Tok.W("__len"); break;
                case "LEFT": t[i] = Tok.W("__left"); break;
                case "RIGHT": t[i] = Tok.W("__right"); break;
                case "SUBSTRING": t[i] = Tok.W("SUBSTR"); break;
                case "GETDATE": case "SYSDATETIME":
                    t[i] = Tok.W("__getdate"); break;
                case "GETUTCDATE": case "SYSUTCDATETIME": t[i] = Tok.W("__getutcdate"); break;
                case "DB_NAME": t.RemoveRange(i, close - i + 1); t.Insert(i, Tok.Str(s.Catalog)); break;
                case "SCOPE_IDENTITY": t.RemoveRange(i, close - i + 1); t.Insert(i, Num(s.LastIdentity)); break;
                case "DATEADD": case "DATEDIFF": case "DATEPART": case "DATENAME":
                    if (open + 1 < t.Count && t[open + 1].IsName) t[open + 1] = Tok.Str(t[open + 1].T.ToLowerInvariant());
                    t[i] = Tok.W("__" + k.U.ToLowerInvariant());
                    break;
                case "CONVERT":
                {
                    var a = Args(t, open, close);
                    if (a.Count >= 2)
                    {
                        string type = string.Join("", t.GetRange(a[0].a, a[0].b - a[0].a).Select(x => x.T));
                        t.RemoveRange(a[0].a, a[0].b - a[0].a); t.Insert(a[0].a, Tok.Str(type));
                        t[i] = Tok.W("__convert");
                    }
                    break;
                }
                case "CAST":
                {   // CAST(x AS type) -> __convert('type', x)
                    int d = 0, asAt = -1;
                    for (int j = open + 1; j < close; j++) { if (t[j].IsOp("(")) d++; else if (t[j].IsOp(")")) d--; else if (d == 0 && t[j].Is("AS")) asAt = j; }
                    if (asAt > 0)
                    {
                        string type = string.Join("", t.GetRange(asAt + 1, close - asAt - 1).Select(x => x.T));
                        t.RemoveRange(asAt, close - asAt);
                        t.Insert(open + 1, Tok.Str(type)); t.Insert(open + 2, Tok.O(","));
                        t[i] = Tok.W("__convert");
                    }
                    break;
                }
                case "OBJECT_ID":
                {
                    var a = Args(t, open, close);
                    var arg = t.GetRange(a[0].a, a[0].b - a[0].a);
                    var typ = a.Count > 1 ? t.GetRange(a[1].a, a[1].b - a[1].a) : null;
                    var rep = Lexer.Lex("(SELECT object_id FROM \"sys.objects\" WHERE name = __objname(");
                    rep.AddRange(arg); rep.Add(Tok.O(")"));
                    if (typ != null) { rep.AddRange(Lexer.Lex("AND type = rtrim(")); rep.AddRange(typ); rep.Add(Tok.O(")")); }
                    rep.Add(Tok.O(")"));
                    t.RemoveRange(i, close - i + 1); t.InsertRange(i, rep);
                    break;
                }
                case "CHARINDEX": t[i] = Tok.W("__charindex"); break;
                case "NEWID": t[i] = Tok.W("__newid"); break;
                case "YEAR": case "MONTH": case "DAY": t[i] = Tok.W("__" + k.U.ToLowerInvariant()); break;
                case "ISNUMERIC": t[i] = Tok.W("__isnumeric"); break;
                case "SPACE": t[i] = Tok.W("__space"); break;
                case "REPLICATE": t[i] = Tok.W("__replicate"); break;
                case "STR": t[i] = Tok.W("__str"); break;
                case "OBJECTPROPERTY": t[i] = Tok.W("__objectproperty"); break;
                case "CEILING": t[i] = Tok.W("__ceiling"); break;
                case "FLOOR": t[i] = Tok.W("__floor"); break;
                case "ROUND": t[i] = Tok.W("__round"); break;
                case "SQUARE": t[i] = Tok.W("__square"); break;
                case "POWER": t[i] = Tok.W("__power"); break;
            }
        }
        // '+' between strings becomes '||'
        for (int i = 1; i + 1 < t.Count; i++)
        {
            if (!t[i].IsOp("+")) continue;
            // This stub chooses concatenation from the neighbouring tokens, not from data types.
            // So '1' + 1 becomes '11' here, whereas SQL Server converts '1' to int by type
            // precedence and returns 2.
            if (IsStringy(t, i - 1, true) || IsStringy(t, i + 1, false)) t[i] = Tok.O("||");
        }
        // '+' next to a text column of a table named in the statement
        if (s != null) TextColumnConcat(t, s);
        // a string literal compared with '=', '<>', ... compares as SQL Server's default collation does
        for (int i = 0; i < t.Count; i++)
        {
            if (t[i].K != TK.Str) continue;
            bool cmp = (i > 0 && IsCmp(t[i - 1])) || (i + 1 < t.Count && IsCmp(t[i + 1]));
            // COLLATE NOCASE folds only ASCII letters and still counts trailing spaces, so 'abc '
            // = 'ABC' is false here. SQL Server with a case-insensitive collation pads for
            // equality and finds it true. A comparison with no string literal beside its operator
            // keeps SQLite's binary comparison.
            if (cmp && !(i + 1 < t.Count && t[i + 1].Is("COLLATE"))) { t.Insert(i + 1, Tok.W("COLLATE")); t.Insert(i + 2, Tok.W("NOCASE")); i += 2; }
        }
        TopToLimit(t);
        return t;
    }

    static bool IsCmp(Tok k) => k.K == TK.Op && k.T is "=" or "<>" or "!=" or "<" or ">" or "<=" or ">=";

    static readonly HashSet<string> TableIntro = new(StringComparer.OrdinalIgnoreCase) { "FROM", "JOIN", "UPDATE", "INTO" };

    static void TextColumnConcat(List<Tok> t, Session s)
    {
        List<ColDef> cols = null;
        for (int i = 1; i + 1 < t.Count; i++)
        {
            if (!t[i].IsOp("+")) continue;
            if (cols == null)
            {
                cols = new List<ColDef>();
                for (int j = 0; j + 1 < t.Count; j++)
                    if (t[j].K == TK.Word && TableIntro.Contains(t[j].T) && t[j + 1].IsName)
                    {
                        int k = j + 1; while (k + 2 < t.Count && t[k + 1].IsOp(".") && t[k + 2].IsName) k += 2;
                        try { cols.AddRange(s.TableInfo(t[k].T)); } catch (Exception) { }
                    }
            }
            bool Text(int at) => at >= 0 && at < t.Count && t[at].IsName && !(at + 1 < t.Count && t[at + 1].IsOp("("))
                && cols.Any(c => c.Name.Equals(t[at].T, StringComparison.OrdinalIgnoreCase) && IsTextType(c.Type));
            int right = i + 1; while (right + 2 < t.Count && t[right + 1].IsOp(".") && t[right + 2].IsName) right += 2;
            if (Text(i - 1) || Text(right)) t[i] = Tok.O("||");
        }
    }

    static Tok Num(long v) => new Tok { K = TK.Num, T = v.ToString(CultureInfo.InvariantCulture) };

    static bool IsStringy(List<Tok> t, int i, bool left)
    {
        var k = t[i];
        if (k.K == TK.Str) return true;
        if (k.IsOp("||")) return true;
        if (left && k.IsOp(")"))
        {   // function call ending here?
            int d = 0;
            for (int j = i; j >= 0; j--)
            {
                if (t[j].IsOp(")")) d++; else if (t[j].IsOp("(")) { d--; if (d == 0) return j > 0 && t[j - 1].K == TK.Word && StrFuncs.Contains(t[j - 1].T); }
            }
            return false;
        }
        if (!left && k.K == TK.Word && StrFuncs.Contains(k.T) && i + 1 < t.Count && t[i + 1].IsOp("(")) return true;
        if (left && i >= 2 && t[i - 1].IsOp("||")) return false;
        return false;
    }

    /// <summary>SELECT [DISTINCT] TOP n ... -> SELECT ... LIMIT n (per select, at its own depth).</summary>
    static void TopToLimit(List<Tok> t)
    {
        for (int i = 0; i < t.Count; i++)
        {
            if (!t[i].Is("SELECT")) continue;
            int j = i + 1;
            if (j < t.Count && (t[j].Is("DISTINCT") || t[j].Is("ALL"))) j++;
            if (j >= t.Count || !t[j].Is("TOP")) continue;
            List<Tok> n; int after;
            if (t[j + 1].IsOp("(")) { int c = Close(t, j + 1); n = t.GetRange(j + 2, c - j - 2); after = c + 1; }
            else { n = new List<Tok> { t[j + 1] }; after = j + 2; }
            // TOP n PERCENT becomes LIMIT -1, which SQLite reads as no limit, so every row is
            // returned instead of n percent of them.
            bool percent = after < t.Count && t[after].Is("PERCENT"); if (percent) { after++; n = new List<Tok> { new Tok { K = TK.Num, T = "-1" } }; }
            // WITH TIES is dropped, so output stops at exactly n rows. SQL Server would also
            // return the rows that tie with the last one on the ORDER BY.
            if (after < t.Count && t[after].Is("WITH") && after + 1 < t.Count && t[after + 1].Is("TIES")) after += 2;
            // end of this select: unmatched ')' or end, or UNION at depth 0
            int d = 0, end = t.Count;
            for (int q = after; q < t.Count; q++)
            {
                if (t[q].IsOp("(")) d++;
                else if (t[q].IsOp(")")) { if (d == 0) { end = q; break; } d--; }
                else if (d == 0 && (t[q].Is("UNION") || t[q].Is("EXCEPT") || t[q].Is("INTERSECT") || t[q].IsOp(";"))) { end = q; break; }
            }
            var lim = new List<Tok> { Tok.W("LIMIT") }; lim.AddRange(n);
            t.InsertRange(end, lim);
            t.RemoveRange(j, after - j);
        }
    }

    /// <summary>Column type in CREATE TABLE / ALTER TABLE: keeps the declared name SQLite can parse, (max) -> (-1).</summary>
    public static string TypeText(List<Tok> ty)
    {
        var sb = new StringBuilder();
        foreach (var k in ty)
        {
            if (k.Is("max")) sb.Append("-1");
            else if (k.IsOp("(") || k.IsOp(")") || k.IsOp(",")) sb.Append(k.T);
            else { if (sb.Length > 0 && sb[^1] != '(' && sb[^1] != ',') sb.Append(' '); sb.Append(k.K == TK.QIdent ? k.T : k.T); }
        }
        return sb.ToString();
    }

    public static bool IsTextType(string type)
    {
        var l = type.ToLowerInvariant();
        return l.Contains("char") || l.Contains("text") || l == "sysname" || l.StartsWith("xml");
    }
}
